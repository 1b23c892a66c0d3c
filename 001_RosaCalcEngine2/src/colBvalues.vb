Public Class colBvalues
    Implements System.Collections.IEnumerable

    Dim mCol As New Collection
''' <summary>
''' A duplicate ID makes the keyed add fail. The message is logged to EH.colMsg and Nothing is
''' returned.
''' </summary>
Public Function Add(ByRef ID As String, ByRef Value As Double, ByRef Component As Component) As Bvalue
    ' create a new object
    Dim objNewMember As Bvalue
    On Error GoTo lb
    objNewMember = New Bvalue


    ' set the properties passed into the method

    objNewMember.ID = ID
    objNewMember.Value = Value

    objNewMember.Component = Component
    mCol.Add(objNewMember, ID)

    'return the object created
    Add = objNewMember
    Exit Function
lb:
    EH.colMsg.Add("colBvalues:Add: " & Err.Description)

End Function
''' <summary>
''' A number selects by position from 1, a string selects by ID. A missing entry is logged and
''' Nothing is returned instead of raising.
''' </summary>
Public Default Property Item(ByVal vntIndexKey As Object) As Bvalue
    Get
        'used when referencing an element in the collection
        'vntIndexKey contains either the Index or Key to the collection,
        'this is why it is declared as a Variant
        'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
        Try
            Item = mCol(vntIndexKey)
        Catch ex As Exception
            EH.colMsg.Add("*Exception in colBvalues:Item(" & vntIndexKey & "): " & ex.Message)
        End Try
    End Get
    Set(ByVal value As Bvalue)
        'nothing to do for this collection
    End Set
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
EH.colMsg.Add("*Exception in colBvalue:GetEnumerator " & ex.Message)
End Try

End Function

''' <summary>
''' An unknown index or key raises to the caller, and nothing is logged here.
''' </summary>
Public Sub Remove(ByRef vntIndexKey As Object)
    'used when removing an element from the collection
    'vntIndexKey contains either the Index or Key, which is why
    'it is declared As a Variant
    'Syntax: x.Remove(xyz)

    mCol.Remove(vntIndexKey)


End Sub
End Class
