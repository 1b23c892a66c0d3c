''' <summary>
''' Holds the system streams and lists, and the CalcOrder that DoCalc walks.
''' </summary>
Partial Public Class ROSystem
    Private mvarFeed As Stream
    Private mvarPermeate As Stream
    Private mvarConcentrate As Stream
    Private mFilePath As String

    Private mvarStreamList As colStreams
    Private mvarSoluteList As colComponents
    Private mvarMembraneList As colMembranes
    Private mvarElementTypeList As colElementTypes
    Private mvarCalcOrder As colCalcOrder
    Private mvarSystemName As String
    Private mvarNF As Boolean 'Nano-filtration mode

    Public Sub New()
        MyBase.New()
        mvarSoluteList = SysSoluteList
        mvarStreamList = New colStreams
        mvarMembraneList = New colMembranes
        mvarElementTypeList = New colElementTypes
        mvarCalcOrder = New colCalcOrder
    End Sub

    Public ReadOnly Property MembraneList() As colMembranes
        Get
            MembraneList = mvarMembraneList
        End Get
    End Property

    Public ReadOnly Property ElementTypeList() As colElementTypes
        Get
            ElementTypeList = mvarElementTypeList
        End Get
    End Property

    Public ReadOnly Property SoluteList() As colComponents
        Get
            SoluteList = mvarSoluteList
        End Get
    End Property

    Public ReadOnly Property StreamList() As colStreams
        Get
            StreamList = mvarStreamList
        End Get
    End Property

    Public ReadOnly Property CalcOrder() As colCalcOrder
        Get
            CalcOrder = mvarCalcOrder
        End Get
    End Property

    Public Property SystemName() As String
        Get
            SystemName = mvarSystemName
        End Get
        Set(ByVal value As String)
            mvarSystemName = value
        End Set
    End Property

    Public Property Concentrate() As Stream
        Get
            Concentrate = mvarConcentrate
        End Get
        Set(ByVal Value As Stream)
            mvarConcentrate = Value
        End Set
    End Property

    Public Property Permeate() As Stream
        Get
            Permeate = mvarPermeate
        End Get
        Set(ByVal Value As Stream)
            mvarPermeate = Value
        End Set
    End Property

    Public Property Feed() As Stream
        Get
            Feed = mvarFeed
        End Get
        Set(ByVal Value As Stream)
            mvarFeed = Value
        End Set
    End Property

    Public Property FilePath() As String
        Get
            FilePath = mFilePath
        End Get
        Set(ByVal value As String)
            mFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Walks CalcOrder from entry 1 and calculates each entry in order. A Stream entry lists
    ''' earlier entries whose LoopClosed is tested, and the first one not closed sends the walk back
    ''' to it.
    ''' </summary>
    Public Sub DoCalc()

        'Group is a group of stages controlled by a Pump or set of pressure control blocks.
        'The Group syntax should work even for a single stage system.

        Dim bMore As Boolean                'loop control Boolean
        Dim Ugh As CalcUnit                 'Ugh is the current entry of the CalcOrder.
        Dim oCalcObj As Object              'the stream or stage held by the current entry.
        Dim nSysErr As Short                'Err=0 for convergence
        Dim i As Short, j As Short, k As Short
        Dim sObjectType As String
        Dim MsgString As String
        Dim sngTime1 As Single
        Dim sngTime2 As Single
        Dim sngTimeElapsed As Single

        On Error GoTo DoCalc_err
        sngTime1 = CSng(Timer)
        bMore = False
        nSysErr = 0                     'Continue allowing PerformCalculations of each CalcUnit in CalcOrder
        'until nErr = 0 (System Convergence).
        i = 1

        '* Maximum iteration count is 2000
        j = 1
        nCurrentIteration = 0
        bDesignHosed = False

        ' j counts those jumps back. The walk ends past the last entry or after 2000 jumps.
        Do While ((i <= mvarCalcOrder.Count) And (j < 2000))
            Ugh = mvarCalcOrder.Item(i)
            oCalcObj = Ugh.Cobject       'oCalcObj is individual stream or stage as it cycles through the CalcOrder.

            ' Dispatch is on the exact class name returned by TypeName. An entry of any other type
            ' is passed over without calculation.
            sObjectType = TypeName(oCalcObj)

            'perform tests on the index of calcobject
            Select Case (sObjectType)
                Case "Stream"
                    ' If the CalcOrder entry is a stream, test for loop convergence
                    ' and "jump" back to the beginning part of the loop.
                    For k = 1 To Ugh.BeginCount
                        'if the loop is not converged then restart the calculation
                        'from the entry of the CalcOrder that it refers to.
                        If Not mvarCalcOrder.Item(Ugh(k)).Cobject.LoopClosed Then
                            ' One less than the target because i is incremented below before the
                            ' next entry is read.
                            i = Ugh(k) - 1
                            j = j + 1
                            nCurrentIteration = j
                            Exit For
                        End If
                    Next

                Case "Stage"
                    ' bMore is passed as the ComplexCalc flag. It is False on the first pass and
                    ' becomes True only through the refinement prompt.
                    nSysErr = oCalcObj.perform_calculations(bMore)
                Case "Convergence"
                    nSysErr = oCalcObj.perform_calculations
                Case "Divergence"
                    nSysErr = oCalcObj.perform_calculations
                Case "pHadjust"
                    nSysErr = oCalcObj.perform_calculations
            End Select

            i = i + 1

            'In nano-filtration mode ask whether to refine the rough calculation
            If i > mvarCalcOrder.Count And mvarNF And bMore = False Then
                ' In nano-filtration mode the user is asked after the rough pass whether to
                ' refine. Yes restarts from entry 1 with bMore True and restarts the timer. j is
                ' not reset, so the 2000 limit covers both passes, and later passes never prompt
                ' because bMore stays True.
                If MsgBox("A rough calculation has been completed.  Would you " & _
                "like to continue refinement of the system calculations? ", MsgBoxStyle.YesNo) _
                = MsgBoxResult.Yes Then
                    i = 1
                    bMore = True
                    sngTime1 = CSng(Timer)
                End If
            End If
        Loop
        If j >= 2000 Then
            ' Raised while DoCalc_err is the active handler, so it is logged to EH.colMsg rather
            ' than thrown to the caller.
            Err.Raise(vbObjectError + 1000, "DoCalc", "The ROSA calculation engine" & " failed to converge in " & CStr(2000) & " iterations." _
            & vbCrLf & "Please review your design and make changes" _
            & " to allow ROSA to complete the calculation.")
        End If
        ' Appended on every call, so SystemName grows with each run.
        mvarSystemName = mvarSystemName & "  iter: " & j & "  err: " & nSysErr
        sngTime2 = CSng(Timer)
        sngTimeElapsed = sngTime2 - sngTime1
        MsgString = "Converged in " & j & " iterations. Max set at " & 2000 & ". Elapsed: " & sngTimeElapsed
        EH.colMsg.Add(MsgString)

        Exit Sub

DoCalc_err:
        EH.colMsg.Add(Err.Description)

    End Sub

End Class
