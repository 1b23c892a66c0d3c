Option Strict Off
Option Explicit On


Imports System.Data.OleDb


Public Class clsAppDB

	''' <summary>
	''' sPath is joined to r61.mdb with a backslash. If opening fails, the message goes to EH.colMsg
	''' and the unopened connection is still returned.
	''' </summary>
	Public Shared Function GetConnection( ByVal sPath As String) As OleDbConnection
		Dim cn As OleDbConnection
		Dim sCn As String
        sCn = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & sPath &  "\r61.mdb; Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
		cn = New OleDbConnection(sCn)
        Try
            cn.Open()
        Catch ex As Exception
            EH.colMsg.Add(ex.Message)
        End Try

        Return cn
	End Function
End Class

Public Class clsErrors
    Public colMsg As New Collection
End Class
