''' <summary>
''' Models one stage of a membrane system as a bank of identical pressure vessels sharing one feed.
''' perform_calculations splits the stage feed evenly across the vessels, adds any pump boost and
''' subtracts plumbing loss to set the vessel inlet pressure, then runs one shared Pressure_Vessel
''' and multiplies its permeate and concentrate flows back up to stage totals. It reads and writes
''' module-level state (bPermeateSplit, bSplitOverride, dCurrentP1S1PermFlow, sCurrentStage,
''' lStageCnt), so results can depend on the order stages are calculated. Error codes from the
''' vessel are passed back to the caller.
''' </summary>
Public Class Stage

    Private mvarFeed_Stream As Stream
    Private mvarPermeate_Stream As Stream
    Private mvarConcentrate_Stream As Stream
    Private mvarPump As Pump
    Private mvarID As String
    Private mvarBooster_Pump_Pressure As Double
    Private mvarCalcFlag As Integer = 0
    Private mvarPermeate_Backpressure As Double
    Private mvarNumber_of_Pressure_Vessels As Short
    ''' <summary>
    ''' One vessel object stands for every vessel in the stage, and its streams hold per-vessel
    ''' values.
    ''' </summary>
    Private mvarPressure_Vessel As New Pressure_Vessel
    Private mvarPressure_Drop_In_Plumbing As Double
    Private calcs_performed As Boolean
    ''' <summary>
    ''' A value of zero means unset, and PumpPower then substitutes 0.8.
    ''' </summary>
    Private mvarPumpEfficiency As Double

    Public Sub New()
        mvarFeed_Stream = New Stream("Stage.Feed")
        mvarPermeate_Stream = New Stream("Stage.Permeate")
        mvarConcentrate_Stream = New Stream("Stage.Concentrate")
    End Sub

    Public Property Pressure_Vessel() As Pressure_Vessel
        Get
            Pressure_Vessel = mvarPressure_Vessel
        End Get
        Set(ByVal Value As Pressure_Vessel)
            mvarPressure_Vessel = Value
        End Set
    End Property
    Public Property Number_of_Pressure_Vessels() As Short
        Get
            Number_of_Pressure_Vessels = mvarNumber_of_Pressure_Vessels
        End Get
        Set(ByVal Value As Short)
            mvarNumber_of_Pressure_Vessels = Value
        End Set
    End Property
    Public Property Permeate_Backpressure() As Double
        Get
            Permeate_Backpressure = mvarPermeate_Backpressure
        End Get
        Set(ByVal Value As Double)
            mvarPermeate_Backpressure = Value
        End Set
    End Property
    Public ReadOnly Property LoopClosed() As Boolean
        Get
            ' Throws if no pump is attached, so check InLoop first.
            LoopClosed = mvarPump.LoopClosed
        End Get
    End Property
    Public ReadOnly Property InLoop() As Boolean
        Get
            InLoop = Not mvarPump Is Nothing
        End Get
    End Property
    Public Property ID() As String
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As String)
            mvarID = Value
            ' Takes the text after the first "S" as the stage number; "P1 S2" gives Len 5 minus
            ' InStr 4, so Right$ returns "2" and StageNumber becomes 2. Assign Pressure_Vessel
            ' before ID, because replacing the vessel afterwards drops this number.
            mvarPressure_Vessel.StageNumber = CInt(Val(Right$(Value, Len(Value) - InStr(Value, "S"))))
        End Set
    End Property
    Public Property Pump() As Pump
        Get
            Pump = mvarPump
        End Get
        Set(ByVal Value As Pump)
            mvarPump = Value
        End Set
    End Property
    Public Property Concentrate_Stream() As Stream
        Get
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal Value As Stream)
            mvarConcentrate_Stream = Value
        End Set
    End Property
    Public Property Permeate_Stream() As Stream
        Get
            Permeate_Stream = mvarPermeate_Stream
        End Get
        Set(ByVal Value As Stream)
            mvarPermeate_Stream = Value
        End Set
    End Property
    Public Property Feed_Stream() As Stream
        Get
            Feed_Stream = mvarFeed_Stream
        End Get
        Set(ByVal Value As Stream)
            mvarFeed_Stream = Value
        End Set
    End Property
    Public Property Booster_Pump_Pressure() As Double
        Get
            Booster_Pump_Pressure = mvarBooster_Pump_Pressure
        End Get
        Set(ByVal Value As Double)
            mvarBooster_Pump_Pressure = Value
        End Set
    End Property
    Public Property Pressure_Drop_In_Plumbing() As Double
        Get
            Pressure_Drop_In_Plumbing = mvarPressure_Drop_In_Plumbing
        End Get
        Set(ByVal Value As Double)
            mvarPressure_Drop_In_Plumbing = Value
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
    Public ReadOnly Property PumpPower() As Double
        Get
            ' Writes the 0.8 default into the field, so PumpEfficiency also returns 0.8 after this
            ' getter has run once.
            If mvarPumpEfficiency = 0 Then mvarPumpEfficiency = 0.8
            ' With 200 boost, 100 feed flow and efficiency 0.8: 200 × 100 / (1714 × 0.8 × 1.341) =
            ' 20000 / 1838.78 ≈ 10.88.
            PumpPower = mvarBooster_Pump_Pressure * mvarFeed_Stream.flow / (1714 * mvarPumpEfficiency * 1.341)
        End Get
    End Property
    Public Property PumpEfficiency() As Double
        Get
            PumpEfficiency = mvarPumpEfficiency
        End Get
        Set(ByVal Value As Double)
            mvarPumpEfficiency = Value
        End Set
    End Property
    Public Function perform_calculations(ByRef ComplexCalc As Boolean) As Short
        On Error GoTo ErrHandler
        Dim PermeateValue As Double
        Dim L As Short
        ' With permeate split on, stage "P1 S1" publishes the permeate flow left from its previous
        ' calculation, and any "P2" stage resets that shared value to 0.
        If bPermeateSplit = True And mvarID = "P1 S1" Then
            dCurrentP1S1PermFlow = mvarPermeate_Stream.flow
        End If
        If bPermeateSplit = True And mvarID.StartsWith("P2") Then
            dCurrentP1S1PermFlow = 0
        End If
        ' The first "P2 S1" calculation after bSplitOverride is cleared replaces its feed flow
        ' with dP2FeedOverride, and setting the flag stops later calls from reapplying it.
        If bPermeateSplit = True And bSplitOverride = False Then
            If mvarID = "P2 S1" Then
                mvarFeed_Stream.flow = dP2FeedOverride
                bSplitOverride = True
            End If
        End If
        sCurrentStage = Me.mvarID
        lStageCnt = lStageCnt + 1
        ' Zero feed skips the vessel entirely and empties both outputs before returning the
        ' no-feed code.
        If mvarFeed_Stream.flow = 0 Then
            mvarPermeate_Stream.flow = 0
            mvarConcentrate_Stream.flow = 0
            calcs_performed = True
            perform_calculations = ERRORCODE_NO_FEED_STREAM
            Exit Function
        End If
        mvarPressure_Vessel.Feed_Stream.copy_from(Me.Feed_Stream, "Stage.perform_calcs_A")
        ' The vessel receives its share of the feed, for example 120 over 6 vessels gives 20 per
        ' vessel.
        mvarPressure_Vessel.Feed_Stream.flow = mvarFeed_Stream.flow / mvarNumber_of_Pressure_Vessels
        PermeateValue = 0
        ' Under permeate split, P1 stages pass their previous permeate flow to the pump
        ' calculation, and every other stage passes 0.
        If bPermeateSplit = True And mvarID.StartsWith("P1") Then
            PermeateValue = mvarPermeate_Stream.flow
        End If
        ' Only a stage in a pump loop recomputes its boost; otherwise the value set through
        ' Booster_Pump_Pressure is used.
        If Not mvarPump Is Nothing Then mvarBooster_Pump_Pressure = mvarPump.Pressure(ComplexCalc, PermeateValue, "Stage.pc")
        ' For example, 150 feed pressure plus 50 boost minus 5 plumbing drop gives 195 at the
        ' vessel inlet.
        mvarPressure_Vessel.Feed_Stream.Pressure = mvarFeed_Stream.Pressure + mvarBooster_Pump_Pressure - mvarPressure_Drop_In_Plumbing
        mvarPressure_Vessel.Permeate_Stream.Pressure = mvarPermeate_Backpressure
        L = mvarPressure_Vessel.perform_calculations(ComplexCalc)
        ' A no-permeate result sends the whole feed to concentrate, and a no-concentrate result
        ' sends it to permeate. Any other error code leaves the stage streams as they were.
        If L <> ERRORCODE_NONE Then
            If L = ERRORCODE_NO_PERMEATE_STREAM Then
                mvarPermeate_Stream.flow = 0
                mvarConcentrate_Stream.copy_from(mvarFeed_Stream, "Stage.perform_calcs_B")
            ElseIf L = ERRORCODE_NO_CONCENTRATE_STREAM Then
                mvarPermeate_Stream.copy_from(mvarFeed_Stream, "Stage.perform_calcs_C")
                mvarConcentrate_Stream.flow = 0
            End If
            perform_calculations = L
            calcs_performed = True
            Exit Function
        End If
        ' The stream is copied first and the flow overwritten afterwards, so composition comes
        ' from one vessel while flow is the total: 5 per vessel times 6 vessels gives 30.
        mvarPermeate_Stream.copy_from(mvarPressure_Vessel.Permeate_Stream, "Stage.perform_calcs_D")
        mvarPermeate_Stream.flow = mvarPressure_Vessel.Permeate_Stream.flow * mvarNumber_of_Pressure_Vessels
        mvarConcentrate_Stream.copy_from(mvarPressure_Vessel.Concentrate_Stream, "Stage.perform_calcs_E")
        mvarConcentrate_Stream.flow = mvarPressure_Vessel.Concentrate_Stream.flow * mvarNumber_of_Pressure_Vessels
        perform_calculations = ERRORCODE_NONE
        calcs_performed = True
        Exit Function
' After an error the function returns -1, and calcs_performed is not set.
ErrHandler:
        ' The error message is added to EH.colMsg instead of being raised to the caller.
        EH.colMsg.Add("*Exception in Stage:perform_calculations: " & Err.Description)
        perform_calculations = -1
        Exit Function
    End Function
End Class
