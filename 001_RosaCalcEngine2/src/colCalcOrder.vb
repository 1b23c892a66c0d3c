
Public Class colCalcOrder
    Implements System.Collections.IEnumerable

    Dim mCol As New Collection
''' <summary>
''' Units keep the order they were added in, and enumeration follows that order.
''' </summary>
Public Function Add(ByRef LoopDepth As Short, ByRef Cobject As Object, _
ByRef LoopCount As Integer, Optional ByRef sKey As String = "") _
As CalcUnit
    ' create a new object
    Dim objNewMember As CalcUnit
    On Error GoTo lb
    objNewMember = New CalcUnit


    ' set the properties passed into the method
    objNewMember.LoopDepth = LoopDepth
    If IsReference(Cobject) Then
        objNewMember.Cobject = Cobject
    Else
        objNewMember.Cobject = Cobject
    End If
    objNewMember.LoopCount = LoopCount

    ' Without a key, a unit can be reached only by position or by enumeration. A duplicate key is
    ' logged to EH.colMsg and Nothing is returned.
    If Len(sKey) = 0 Then
        mCol.Add(objNewMember)
    Else
        mCol.Add(objNewMember, sKey)
    End If


    'return the object created
    Add = objNewMember
    Exit Function
lb:
EH.colMsg.Add("colCalcOrder:Add: " & Err.Description)

End Function
''' <summary>
''' Unlike colBvalues, a missing index or key raises to the caller.
''' </summary>
Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As CalcUnit
    Get
        'used when referencing an element in the collection
        'vntIndexKey contains either the Index or Key to the collection,
        'this is why it is declared as a Variant
        'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
        Item = mCol(vntIndexKey)
    End Get
End Property

Public ReadOnly Property Count() As Integer
    Get
        'used when retrieving the number of elements in the
        'collection. Syntax: Debug.Print x.Count
        Count = mCol.Count
    End Get
End Property

Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator


Try
    Return mCol.GetEnumerator
Catch ex As Exception
EH.colMsg.Add("*Exception in colCalcOrder:GetEnumerator " & ex.Message)
End Try

End Function

Public Sub Remove(ByRef vntIndexKey As Object)
    'used when removing an element from the collection
    'vntIndexKey contains either the Index or Key, which is why
    'it is declared As a Variant
    'Syntax: x.Remove(xyz)

    mCol.Remove(vntIndexKey)


End Sub
End Class
