Option Strict Off
Option Explicit On
''' <summary>
''' The stages of a pass (cSystemPass.Stages), keyed by stage number as text.
''' Reached by position from 1 or by key; an empty key adds without a key. A failed Add (a key
''' already there) is noted in EH.colMsg and leaves the collection as it was.
''' </summary>
Public Class colStages
    Implements System.Collections.IEnumerable

    Private mCol As New Collection

    Public Sub Add(ByVal objNewMember As cStage, ByVal sKey As String)
        On Error GoTo lb
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
        Exit Sub
lb:
        EH.colMsg.Add("colStages:Add: " & Err.Description)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cStage
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Short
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
