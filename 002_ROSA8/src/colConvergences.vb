Option Strict Off
Option Explicit On
''' <summary>
''' The convergences of a system or a pass.
''' Reached by position from 1 or by key; an empty key adds without a key. A failed Add (a key
''' already there) is noted in EH.colMsg and leaves the collection as it was.
''' </summary>
Public Class colConvergences
    Implements System.Collections.IEnumerable

    Private mCol As New Collection

    Public Sub Add(ByVal objNewMember As cConvergence, ByVal sKey As String)
        On Error GoTo lb
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
        Exit Sub
lb:
        EH.colMsg.Add("colConvergences:Add: " & Err.Description)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cConvergence
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public Sub Remove(ByVal vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

End Class
