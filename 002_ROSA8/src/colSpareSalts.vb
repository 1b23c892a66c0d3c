Option Strict Off
Option Explicit On
''' <summary>
''' Spare-salt constants keyed by salt name. A name not in the list gives Nothing, so
''' callers can fall back to the "default" entry.
''' </summary>
Public Class colSpareSalts
    Private mCol As New Collection

    Public Sub Add(ByVal objNewMember As cSpareSalt, ByVal sKey As String)
        On Error GoTo lb
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
        Exit Sub
lb:
        EH.colMsg.Add("colSpareSalts:Add: " & Err.Description)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cSpareSalt
        Get
            If mCol.Contains(vntIndexKey) Then Item = mCol.Item(vntIndexKey)
        End Get
    End Property

End Class
