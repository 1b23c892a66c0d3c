''' <summary>
''' Holds one entry of a calculation order: an object to evaluate, loop depth and count, an end
''' stream, and up to ten begin-loop values kept sorted from largest to smallest. colCalcOrder.Add
''' sets depth, object and count.
''' </summary>
Public Class CalcUnit
    Private mvarLoopDepth As Integer ' local copy
    Private mvarCobject As Object 'local copy
    Private mvarLoopCount As Integer 'local copy
Public Property LoopCount() As Integer
    Get
        LoopCount = mvarLoopCount
    End Get
    Set(ByVal vData As Integer)
        mvarLoopCount = vData
    End Set
End Property

Public Property Cobject() As Object
    Get
        Cobject = mvarCobject
    End Get
    Set(ByVal vData As Object)
        mvarCobject = vData
    End Set
End Property

''' <summary>
''' The value is stored as Integer but only ever set from a Short, so the CShort on read cannot
''' overflow.
''' </summary>
Public Property LoopDepth() As Short
    Get
        LoopDepth = CShort(mvarLoopDepth)
    End Get
    Set(ByVal vData As Short)
        mvarLoopDepth = vData
    End Set
End Property
    Private mvarBeginLoopCount As Integer 'local copy
    Private mvarEndStream As Stream 'local copy
    ''' <summary>
    ''' Slot 0 is never used; slots 1 to BeginCount hold the values.
    ''' </summary>
    Private mvarBeginLoopCol(10) As Integer 'local copy
Public Property EndStream() As Stream
    Get
        EndStream = mvarEndStream
    End Get
    Set(ByVal vData As Stream)
        mvarEndStream = vData
    End Set
End Property
''' <summary>
''' The setter ignores idx and inserts Value into the sorted list instead of writing to that slot.
''' </summary>
Default Public Property BeginLoop(ByVal idx As Short) As Short
    Get
        If idx > 0 And idx < 11 Then
            BeginLoop = CShort(mvarBeginLoopCol(idx))
        Else
            BeginLoop = 0  ' index range: 1 to 10
        End If
    End Get
    Set(ByVal Value As Short)
        Dim i As Short, temp
        ' Walks the list and carries each smaller entry downward. With [5,3], setting 4 gives
        ' [5,4] and carries 3, which is then appended to give [5,4,3].
        For i = 1 To mvarBeginLoopCount
            If mvarBeginLoopCol(i) < Value Then
                temp = mvarBeginLoopCol(i)
                mvarBeginLoopCol(i) = Value
                Value = CShort(temp)
            End If
        Next i
        ' Once ten values are held, whatever is still carried (the smallest) is dropped.
        If mvarBeginLoopCount < 10 Then
            mvarBeginLoopCount = mvarBeginLoopCount + 1
            mvarBeginLoopCol(mvarBeginLoopCount) = Value
        End If
    End Set
End Property
Public ReadOnly Property BeginCount() As Short
    Get
        BeginCount = CShort(mvarBeginLoopCount)
    End Get
End Property
End Class
