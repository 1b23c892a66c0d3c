''' <summary>
''' Pairs a display text with a value and a type string. The two-argument constructor reuses the
''' value as the type. The properties declare no type, so callers receive Object.
''' </summary>
Public Class clsListItem
    Private strText As String
    Private strValue As String
    Private strType As String

    Public Sub New(ByVal sText As String, ByVal sValue As String)
        strText = sText
        strValue = sValue
        strType = sValue
    End Sub

    Public Sub New(ByVal sText As String, ByVal sValue As String, ByVal sType As String)
        strText = sText
        strValue = sValue
        strType = sType
    End Sub

    Public ReadOnly Property Text()
        Get
            Text = strText
        End Get
    End Property

    Public ReadOnly Property Value()
        Get
            Value = strValue
        End Get
    End Property

    Public ReadOnly Property Type()
        Get
            Type = strType
        End Get
    End Property
End Class
