Option Strict Off
Option Explicit On
''' <summary>
''' The person who made the analysis (cROSAProject.Analyzer).
''' </summary>
Public Class cPerson
    ''' <summary>
    ''' Both fields stay Nothing until set. The &amp; operator treats Nothing as an empty string, so
    ''' joining them into text works before either one is assigned.
    ''' </summary>
    Private mvarPersonName As String
    Private mvarCompany As String

    Public Property PersonName() As String
        Get
            PersonName = mvarPersonName
        End Get
        Set(ByVal Value As String)
            mvarPersonName = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Company = mvarCompany
        End Get
        Set(ByVal Value As String)
            mvarCompany = Value
        End Set
    End Property

End Class
