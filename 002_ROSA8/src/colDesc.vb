Option Strict Off
Option Explicit On
''' <summary>
''' A lookup list of cDesc rows (units, chemicals, water types, products).
''' Reached by position from 1 or by key; an empty key adds without a key. A failed Add (a key
''' already there) is noted in EH.colMsg and leaves the collection as it was.
''' Desc hands out a new empty cDesc.
''' </summary>
Public Class colDesc
    Private mCol As New Collection

    Public Sub Add(ByVal objNewMember As cDesc, Optional ByVal sKey As String = "")
        On Error GoTo lb
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If
        Exit Sub
lb:
        EH.colMsg.Add("colDesc:Add: " & Err.Description)
    End Sub

    Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As cDesc
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public ReadOnly Property Desc() As cDesc
        Get
            Desc = New cDesc
        End Get
    End Property

End Class
