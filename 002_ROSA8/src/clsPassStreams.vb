''' <summary>
''' Holds a name with raw and adjusted feed text as auto-properties.
''' </summary>
Public Class clsPassStreams
    Public Property Name() As String
    Public Property RawFeed() As String
    Public Property AdjFeed() As String
End Class
