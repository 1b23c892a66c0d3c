' Groups a named entry with an integer ID, a sequence number and a collection of descriptions.
Option Strict Off
Option Explicit On
Public Class cDesc
    Private mvarID As Integer
    ''' <summary>
    ''' The collection exists from construction, but the setter accepts any collection, including
    ''' Nothing, which Descs then returns as is.
    ''' </summary>
    Private mvarDescription As New Collection
    Private mvarRName As String
    Private mvarSeq As Integer

    Public Property RName() As String
        Get
            RName = mvarRName
        End Get
        Set(value As String)
            mvarRName = value
        End Set
    End Property

    Public Property Descs() As Collection
        Get
            Descs = mvarDescription
        End Get
        Set(value As Collection)
            mvarDescription = value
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


    Public Property seq() As Integer
        Get
            seq = mvarSeq
        End Get
        Set(value As Integer)
            mvarSeq = value
        End Set
    End Property

End Class
