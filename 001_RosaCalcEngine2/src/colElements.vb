Public Class colElements
    Implements System.Collections.IEnumerable

    Dim mCol As New Collection
''' <summary>
''' Elements have no key, so they are reached only by position from 1.
''' </summary>
Public Function Add(ByRef ElementType As ElementType, ByRef Membrane As Membrane) As Element
    ' create a new object
    Dim objNewMember As Element
    On Error GoTo lb
    objNewMember = New Element


    ' set the properties passed into the method
    objNewMember.ElementType = ElementType
    objNewMember.Membrane = Membrane

    ' Adding before the Count check makes Count include the new element, so Count - 1 is the
    ' element before it.
    mCol.Add(objNewMember)
    objNewMember.Permeate_Stream = New Stream("colElements.Permeate")
    objNewMember.Concentrate_Stream = New Stream("colElements.Concentrate")

    ' Elements are chained: each later element's feed is the previous element's concentrate stream
    ' object itself. Example: for the third element Count is 3, so the feed comes from Item(2).
    If mCol.Count = 1 Then
        objNewMember.Feed_Stream = New Stream("colElements.Feed")
    Else
        objNewMember.Feed_Stream = mCol.Item(mCol.Count - 1).Concentrate_Stream
    End If
    'return the object created
    Add = objNewMember
    Exit Function
lb:
EH.colMsg.Add("*Exception in colElements:Add: " & Err.Description)

End Function
Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As Element
    Get
        'used when referencing an element in the collection
        'vntIndexKey contains either the Index or Key to the collection,
        'this is why it is declared As a Variant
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

Public Function GetEnumerator() As system.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    
Try
    Return mCol.GetEnumerator
Catch ex As Exception
EH.colMsg.Add("*Exception in colElements:GetEnumerator " & ex.Message)
End Try

End Function

''' <summary>
''' Removal does not relink the feed of the element that followed.
''' </summary>
Public Sub Remove(ByRef vntIndexKey As Object)
    'used when removing an element from the collection
    'vntIndexKey contains either the Index or Key, which is why
    'it is declared As a Variant
    'Syntax: x.Remove(xyz)

    mCol.Remove(vntIndexKey)


End Sub
End Class
