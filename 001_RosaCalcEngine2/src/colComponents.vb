Public Class colComponents
    Implements System.Collections.IEnumerable

    Dim mCol As New Collection
''' <summary>
''' The ID is the key, so each ID must be unique. On a duplicate, the message is logged, the new
''' Component is dropped and Nothing is returned.
''' </summary>
Public Function Add(ByRef ID As String, ByRef IonicCharge As Short, ByRef MolecularWeight As Double, ByRef DiffusionConstant As Double) As Component
    ' create a new object
    Dim objNewMember As Component
    objNewMember = New Component


    ' set the properties passed into the method
    On Error GoTo lb
    objNewMember.ID = ID
    objNewMember.Ionic_Charge = IonicCharge
    objNewMember.Molecular_Weight = MolecularWeight
    objNewMember.Diffusion_Constant = DiffusionConstant
    mCol.Add(objNewMember, ID)


    'return the object created
    Add = objNewMember
    Exit Function
lb:
EH.colMsg.Add("*Exception in colComponents:Add " & Err.Description)

End Function
''' <summary>
''' A missing index or key raises to the caller, and nothing is logged.
''' </summary>
Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As Component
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
EH.colMsg.Add("*Exception in colComponents:GetEnumerator " & ex.Message)
End Try

End Function

''' <summary>
''' Removing a Component does not detach it from solutes or values that still refer to it.
''' </summary>
Public Sub Remove(ByRef vntIndexKey As Object)
    'used when removing an element from the collection
    'vntIndexKey contains either the Index or Key, which is why
    'it is declared As a Variant
    'Syntax: x.Remove(xyz)

    mCol.Remove(vntIndexKey)


End Sub
End Class
