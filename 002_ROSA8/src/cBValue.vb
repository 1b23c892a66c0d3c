' Pairs a component with a quantity under an integer ID, and both objects are created with the
' instance.
Option Strict Off
Option Explicit On
Public Class cBValue

    Private mvarID As Integer
    Private mvarComponent As New cComponent
    Private mvarValue As New cQty


    Public Property Qty() As cQty
        Get
            ' If Nothing is set through the setter, the next read replaces it with a fresh
            ' quantity, so callers never receive Nothing.
            If mvarValue Is Nothing Then
                mvarValue = New cQty
            End If
            Return mvarValue
        End Get
        Set(value As cQty)
            mvarValue = value
        End Set
    End Property


    Public Property Component() As cComponent
        Get
            If mvarComponent Is Nothing Then
                mvarComponent = New cComponent
            End If
            Return mvarComponent
        End Get
        Set(value As cComponent)
            mvarComponent = value
        End Set
    End Property


    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(value As Integer)
            mvarID = value
        End Set
    End Property

End Class
