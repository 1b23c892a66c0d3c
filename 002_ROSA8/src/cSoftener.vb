' Holds two rectangles, pos and Coordinate, each created empty at construction, so reading them
' returns an object unless a caller stores Nothing.
Option Strict Off
Option Explicit On
Public Class cSoftener
    Private mvarPos As New cRect
    Private mvarCoordinate As New cRect

    Public Property Coordinate() As cRect
        Get
            Coordinate = mvarCoordinate
        End Get
        Set(ByVal Value As cRect)
            mvarCoordinate = Value
        End Set
    End Property

    Public Property pos() As cRect
        Get
            pos = mvarPos
        End Get
        Set(ByVal Value As cRect)
            mvarPos = Value
        End Set
    End Property
End Class
