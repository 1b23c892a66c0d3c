''' <summary>
''' Mixes Feed1 and Feed2 into OutFlow. A convergence whose returning feed is torn by
''' ROSystem.SetCalcOrder starts a recycle loop, which DoCalc tests through LoopClosed.
''' </summary>
Public Class Convergence
    Private mvarID As String
    Private mvarFeed1 As Stream
    Private mvarFeed2 As Stream
    Private mvarOutFlow As Stream
    Private mvarCalcFlag As Integer = 0
    ' Flow, pressure and summed concentrations of Feed1 (0-2) and Feed2 (3-5) at the last
    ' perform_calculations.
    Private mvarLastFeeds(5) As Double

    ''' <summary>
    ''' Flow-weighted mix through Stream.merge_streams. A feed with zero flow is left out, so a
    ''' recycle not yet calculated does not pull the mix down to its zero pressure.
    ''' </summary>
    Public Function perform_calculations() As Short
        On Error GoTo ErrHandler
        If mvarFeed2.flow = 0 Then
            mvarOutFlow.copy_from(mvarFeed1, "Convergence.perform_calcs")
        ElseIf mvarFeed1.flow = 0 Then
            mvarOutFlow.copy_from(mvarFeed2, "Convergence.perform_calcs")
        Else
            mvarOutFlow.merge_streams(mvarFeed1, mvarFeed2)
        End If
        mvarLastFeeds = FeedState()
        perform_calculations = ERRORCODE_NONE
        Exit Function
ErrHandler:
        EH.colMsg.Add("*Exception in Convergence:perform_calculations: " & Err.Description)
    End Function

    ''' <summary>
    ''' True when neither feed's flow, pressure or summed concentrations moved by more than 1e-4
    ''' relative (at least 1e-6, and 0.001 for pressure) since the last perform_calculations.
    ''' </summary>
    Public ReadOnly Property LoopClosed() As Boolean
        Get
            On Error GoTo LoopClosed_err
            Dim dNow() As Double = FeedState()
            Dim i As Short
            Dim dFloor As Double
            LoopClosed = True
            For i = 0 To 5
                dFloor = IIf(i Mod 3 = 1, 0.001, 0.000001)
                If Math.Abs(dNow(i) - mvarLastFeeds(i)) > Math.Max(0.0001 * Math.Abs(mvarLastFeeds(i)), dFloor) Then LoopClosed = False
            Next
            Exit Property
LoopClosed_err:
            EH.colMsg.Add("*Exception in Convergence:LoopClosed: " & Err.Description)
        End Get
    End Property

    Private Function FeedState() As Double()
        Dim dState(5) As Double
        Dim St As Stream
        Dim i As Short, j As Short
        For j = 0 To 1
            St = IIf(j = 0, mvarFeed1, mvarFeed2)
            dState(3 * j) = St.flow
            dState(3 * j + 1) = St.Pressure
            For i = 1 To St.Solute.Count
                dState(3 * j + 2) += St.Solute.Item(i).Concentration
            Next
        Next
        FeedState = dState
    End Function

    Public Property ID() As String
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As String)
            mvarID = Value
        End Set
    End Property

    Public Property Feed1() As Stream
        Get
            Feed1 = mvarFeed1
        End Get
        Set(ByVal Value As Stream)
            mvarFeed1 = Value
        End Set
    End Property

    Public Property Feed2() As Stream
        Get
            Feed2 = mvarFeed2
        End Get
        Set(ByVal Value As Stream)
            mvarFeed2 = Value
        End Set
    End Property

    Public Property OutFlow() As Stream
        Get
            OutFlow = mvarOutFlow
        End Get
        Set(ByVal Value As Stream)
            mvarOutFlow = Value
        End Set
    End Property

    Public Property CalcFlag() As Integer
        Get
            CalcFlag = mvarCalcFlag
        End Get
        Set(ByVal Value As Integer)
            mvarCalcFlag = Value
        End Set
    End Property
End Class
