Public Class colSolutes
    Implements System.Collections.IEnumerable

    Dim mCol As New Collection
''' <summary>
''' The ID is the key, and a duplicate raises to the caller.
''' </summary>
Public Function Add(ByRef ID As String, ByRef ThisComponent As Component, ByRef Concentration As Double) As Solute
    ' create a new object
    Dim objNewMember As Solute
    objNewMember = New Solute


    ' set the properties passed into the method
    objNewMember.ID = ID

    objNewMember.Concentration = Concentration
    ' The solute holds a reference to the passed Component, so several solutes may share one and
    ' see its later changes.
    objNewMember.Component = ThisComponent
    mCol.Add(objNewMember, ID)

    'return the object created
    Add = objNewMember


End Function
Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As Solute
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
EH.colMsg.Add("*Exception in colSolutes:GetEnumerator " & ex.Message)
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
