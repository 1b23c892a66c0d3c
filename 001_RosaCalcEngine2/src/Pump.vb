''' <summary>
''' Searches for the boost pressure at which the control stream flow, plus any split flow, reaches
''' Setpoint. Iteration counts reads of BoostPressure since the last convergence; LoopClosed resets
''' it.
''' </summary>
Public Class Pump

    Private bReset As Boolean
    Private mvarControlStream As Stream

    Private mvarSetpoint As Double
    Private mvarTolerance As Double
    Private mvarP As Double               'P parameters
    Private mvarI As Double               'I parameters
    Private mvarD As Double                'Dparameters

    Private mvarPreviousFlow As Double
    Private mvarPreviousError As Double
    Private mvarPreviousDeltaFlow As Double
    Private mvarControllerOutput As Double

    Private mvarIFactor As Double       'integrator factor
    Private mvarLagErr(5) As Double     'lagged error array

    Private GuessPress(5) As Double
    Private GuessFlow(5) As Double
    Private MinFlow As Double
    Private MaxPress As Double
    Private MinPress As Double
    Private MaxFlow As Double
    Private Iteration As Integer
    Private InitialPress As Double
    Private ReSpread As Boolean

    ''' <summary>
    ''' Upper bound on any pressure the search returns.
    ''' </summary>
    Private Const MaximumAppliedPressure = 2000.0

    Public Sub New()
        Iteration = 0
        InitialPress = 0.0
        mvarControlStream = New Stream("Pump")
    End Sub

    ''' <summary>
    ''' Each read advances the search: it records the flow produced by the previously returned
    ''' pressure and returns a new one, so it must be read exactly once per pass. Index 0 of
    ''' GuessPress and GuessFlow holds the newest point, and five older ones are kept.
    ''' </summary>
    Default Public ReadOnly Property BoostPressure(ByVal ComplexCalc As Boolean, ByVal dSplitFlow As Double, ByVal sFrom As String) As Double
        Get
            ' Returns the next boost pressure to try, searching for the pressure
            ' at which the control stream flow meets the setpoint.
            Dim shtRetVal As Short  ' Short return value
            Dim sngRetVal As Double ' return value
            Dim BP As Double
            Dim BP0 As Double
            Dim BP1 As Double
            Dim BPLS As Double


            On Error GoTo BoostPressure_err
            Iteration = Iteration + 1
            If Iteration = 1 Then
                'inital guess logic
                ReSpread = False
                MinPress = 0.0
                MinFlow = 0.0
                MaxPress = -1.0
                MaxFlow = -1.0
                'Shift the guessed flow values
                GuessFlow(1) = MinFlow
                GuessPress(1) = MinPress
                ' A pressure stored at the last convergence becomes the first guess; otherwise the
                ' search starts at 400.
                If (InitialPress > 0) Then
                    sngRetVal = InitialPress
                Else
                    sngRetVal = 400

                End If

            Else
                'Shift the guessed flow values
                GuessFlow(0) = mvarControlStream.flow + dSplitFlow
                ' After the shift, index 1 pairs the new flow with the pressure returned last
                ' time.
                For shtRetVal = 5 To 1 Step -1
                    GuessPress(shtRetVal) = GuessPress(shtRetVal - 1)
                    GuessFlow(shtRetVal) = GuessFlow(shtRetVal - 1)
                Next

                BP0 = GuessFlow(1)
                BP1 = GuessPress(1)
                ' MinPress is the highest pressure seen whose flow fell short of Setpoint, and
                ' MaxPress the lowest whose flow exceeded it. MaxPress below 0 means no upper
                ' bracket yet.
                If BP0 < mvarSetpoint And BP1 > MinPress Then
                    '*** Collect this point as a minimum
                    MinPress = BP1
                    MinFlow = BP0
                End If
                If BP0 > mvarSetpoint And (BP1 < MaxPress Or MaxPress < 0) Then
                    '*** Collect this point as a maximum
                    MaxPress = BP1
                    MaxFlow = BP0
                End If
                ' Example: 400, 600, 900, 1350, then 2025 is capped at 2000. That cap also becomes
                ' MaxPress, so the next call has a bracket.
                If MaxPress < 0 Then
                    '** never exceeded "set point" so raise the last pressure by half
                    sngRetVal = BP1 * 1.5
                    If sngRetVal > MaximumAppliedPressure Then
                        sngRetVal = MaximumAppliedPressure
                        MaxPress = MaximumAppliedPressure
                    End If
                Else
                    ' NOTE: This is the point that should be linearized for building the control system.
                    BPLS = 0.0
                    BP = 0.0
                    ' Three-point Lagrange fit of pressure against flow, evaluated at Setpoint.
                    ' The three flows must differ, or the denominators are zero.
                    If Iteration > 2 Then
                        'only use the last three to regress
                        If GuessFlow(1) <> GuessFlow(2) And GuessFlow(2) <> GuessFlow(3) And GuessFlow(1) <> GuessFlow(3) Then
                            BPLS = GuessPress(1) * (mvarSetpoint - GuessFlow(2)) * (mvarSetpoint - GuessFlow(3)) / _
                        ((GuessFlow(1) - GuessFlow(2)) * (GuessFlow(1) - GuessFlow(3))) + _
                                GuessPress(2) * (mvarSetpoint - GuessFlow(1)) * (mvarSetpoint - GuessFlow(3)) / _
                        ((GuessFlow(2) - GuessFlow(1)) * (GuessFlow(2) - GuessFlow(3))) + _
                                GuessPress(3) * (mvarSetpoint - GuessFlow(1)) * (mvarSetpoint - GuessFlow(2)) / _
                        ((GuessFlow(3) - GuessFlow(1)) * (GuessFlow(3) - GuessFlow(2)))
                        End If
                    End If
                    ' Straight line through the two bracket points. Example: 200 gives 80 and 300
                    ' gives 120, so Setpoint 100 gives 250.
                    If MaxFlow > MinFlow Then
                        'Reasonable solution should be within the range of the last two.
                        BP = MinPress * (mvarSetpoint - MaxFlow) / (MinFlow - MaxFlow) + _
                              MaxPress * (mvarSetpoint - MinFlow) / (MaxFlow - MinFlow)
                    End If
                    'default to average
                    sngRetVal = (MinPress + MaxPress) / 2.0
                    ' A result is accepted only strictly inside the bracket; otherwise the
                    ' midpoint stands. When the Lagrange value is inside, it overrides the linear
                    ' one. With no stored InitialPress, the linear value is used only while the
                    ' newest flow is below MaxFlow.
                    If (MinPress < BP And BP < MaxPress) Then
                        'Avoid extraneous extrapolation on the first
                        'build
                        If InitialPress = 0.0 Then
                            'never run on the first big iteration of a run
                            If GuessFlow(0) < MaxFlow Then
                                sngRetVal = BP 'linear interpolation
                            End If
                        Else
                            sngRetVal = BP 'linear interpolation
                        End If
                    End If
                    If (MinPress < BPLS And BPLS < MaxPress) Then
                        sngRetVal = BPLS 'Lagrange Extrapolation or Interpolator
                    End If
                End If
            End If

            ' Return value
            GuessPress(0) = sngRetVal
            BoostPressure = sngRetVal

            Exit Property


BoostPressure_err:
            EH.colMsg.Add("*Exception in Pump:BoostPressure: " & Err.Description)

        End Get

    End Property

    ''' <summary>
    ''' The boost (added to the stage feed pressure) of the next search step: one read of
    ''' BoostPressure, so it too must be read exactly once per pass.
    ''' </summary>
    Public ReadOnly Property Pressure(ByVal ComplexCalc As Boolean, ByVal dSplitFlow As Double, ByVal sFrom As String) As Double
        Get
            Pressure = BoostPressure(ComplexCalc, dSplitFlow, sFrom)
        End Get
    End Property

    ''' <summary>
    ''' Compares the relative error |S - F| / (S + F) with Tolerance in percent, where F includes
    ''' dCurrentP1S1PermFlow. Example: S 100 and F 99 give 1/199, about 0.5%, which is closed for
    ''' Tolerance 1.
    ''' </summary>
    Public ReadOnly Property LoopClosed() As Boolean
        Get
            ' Indicates that the control stream flow is within the tolerance of the setpoint
            On Error GoTo LoopClosed_err
            ' mvarSetpoint is a target determined by the sizing.
            LoopClosed = Math.Abs(mvarSetpoint - (mvarControlStream.flow + dCurrentP1S1PermFlow)) / _
                (mvarSetpoint + (mvarControlStream.flow + dCurrentP1S1PermFlow)) < mvarTolerance / 100.0

            If Not LoopClosed Then
                If Iteration > 2 Then
                    ' A collapsed bracket also counts as closed. The first time per search,
                    ' though, it is widened by 10% each way and the loop is kept open. Example:
                    ' 500 and 520 become 450 and 572.
                    LoopClosed = Math.Abs(MaxPress - MinPress) / (MaxPress + MinPress) < mvarTolerance / 100.0
                    If LoopClosed Then
                        If Not ReSpread Then
                            'Retry looking for MaxPress and MinPress
                            MinPress = MinPress * 0.9
                            MaxPress = MaxPress * 1.1
                            If MaxPress > MaximumAppliedPressure Then
                                MaxPress = MaximumAppliedPressure
                            End If
                            LoopClosed = False
                            ReSpread = True
                        End If
                    End If
                End If
            End If

            If LoopClosed Then
                ' Reading this property while closed ends the search and stores the last pressure
                ' as the next starting guess, so reads have side effects.
                Iteration = 0
                InitialPress = GuessPress(0)
                If Not bReadOnly Then
                    PrintLine(LogFile, " CONVERGED! Iteration reset to 0, InitialPress reset to " & InitialPress.ToString("0.00") & ", Flow is " & mvarControlStream.flow.ToString("0.00"))
                End If

            End If


            Exit Property

LoopClosed_err:
            EH.colMsg.Add("Pump:LoopClosed: " & Err.Description)
        End Get
    End Property

    Public Property D() As Double
        Get
            D = mvarD
        End Get

        Set(ByVal Value As Double)
            mvarD = Value
        End Set
    End Property

    Public Property i() As Double
        Get
            i = mvarI
        End Get

        Set(ByVal value As Double)
            mvarI = value
            mvarIFactor = 1.0
        End Set
    End Property

    Public Property P() As Double
        Get
            P = mvarP
        End Get

        Set(ByVal Value As Double)
            mvarP = Value
        End Set
    End Property

    Public Property Tolerance() As Double
        Get
            Tolerance = mvarTolerance
        End Get

        Set(ByVal Value As Double)
            mvarTolerance = Value
        End Set
    End Property

    Public Property Setpoint() As Double
        Get
            Setpoint = mvarSetpoint
        End Get

        Set(ByVal Value As Double)
            mvarSetpoint = Value
        End Set
    End Property

    Public Property ControlStream() As Stream
        Get
            ControlStream = mvarControlStream
        End Get

        Set(ByVal value As Stream)
            mvarControlStream = value
        End Set
    End Property

End Class
