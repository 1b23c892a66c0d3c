' Models one membrane element. It removes a bypass fraction from the Feed stream, then solves for
' the permeate flux and the solute passage that make the flux agree with the net driving pressure,
' the osmotic pressures at mid-element and the pressure drop. The Permeate and Concentrate streams
' are then filled by mass balance. perform_calculations drives all of this: it builds a membrane
' constant from effective_A_value3 and temperature_correction_factor, seeds the flux with a simple
' B-value loop, then runs a bracketed search whose inner step calls either the Membrane object or
' DoComplexIonicCalc, with GetPolarTempExp and Element_Pressure_Drop recomputed on each pass.
' Stream, membrane and geometry fields must be set through the properties first, and
' Permeate.Pressure must already hold the permeate back pressure. With hysteresis on, run 1 stores
' compaction values in the shared colAvals, keyed by stage and element, and run 2 reads them back.
Option Strict Off
Option Explicit On
''' <summary>
''' One element's state: its three external streams, its construction geometry, its membrane, and a
''' working copy of the feed that is rebuilt on every calculation.
''' </summary>
Public Class Element

    ''' <summary>
    ''' Inlet stream as supplied by the caller. perform_calculations reads it but does not change
    ''' its flow, so the bypass split starts from the full feed on every call.
    ''' </summary>
    Private Feed As New Stream("Element.Feed")
    ''' <summary>
    ''' Filled with flow, solute concentrations, temperature and pH by perform_calculations. Its
    ''' Pressure is read as an input: it is the back pressure subtracted from the feed to get net
    ''' driving pressure, and it is added back to give gauge values at the end.
    ''' </summary>
    Private Permeate As New Stream("Element.Permeate")
    ''' <summary>
    ''' Receives the element's concentrate plus the bypass stream, merged together after the mass
    ''' balance.
    ''' </summary>
    Private Concentrate As New Stream("Element.Concentrate")
    ''' <summary>
    ''' Geometry and hydraulic constants (surface area, brine thickness, path length, leaf length,
    ''' pressure-drop and polarization coefficients) used in every flux, velocity and pressure-drop
    ''' formula.
    ''' </summary>
    Private Construction As New ElementType
    ''' <summary>
    ''' Membrane model. It supplies A and B values, temperature coefficients and diffusion
    ''' parameters, and it runs its own permeate calculation in the Model2 inner loop.
    ''' </summary>
    Private eMembrane As New Membrane
    ''' <summary>
    ''' Working feed: Feed minus the bypass flow, with pressure expressed as net pressure over the
    ''' permeate. It is replaced with a fresh object at the start of each perform_calculations call,
    ''' and the helper functions read its temperature and viscosity.
    ''' </summary>
    Private CurFeed As New Stream("Element.CurFeed")
    ''' <summary>
    ''' Set and read only through the DPFlow property in this class.
    ''' </summary>
    Private mvarDPFlow As Double 'Pressure Drop in Flow Through Element (psi)
    Private mvarDPConnector As Double 'Pressure Drop at O-ring Connectors (psi)

    'export this variable for others to read or set
    Public Property Membrane() As Membrane
        Get
            Membrane = eMembrane
        End Get
        Set(ByVal Value As Membrane)
            eMembrane = Value
        End Set
    End Property

    'export this variable for others to read or set
    Public Property ElementType() As ElementType
        Get
            ElementType = Construction
        End Get
        Set(ByVal Value As ElementType)
            Construction = Value
        End Set
    End Property

    'export this variable for others to read or set
    Public Property Concentrate_Stream() As Stream
        Get
            Concentrate_Stream = Concentrate
        End Get
        Set(ByVal Value As Stream)
            Concentrate = Value
        End Set
    End Property

    'export this variable for others to read or set
    Public Property Permeate_Stream() As Stream
        Get
            Permeate_Stream = Permeate
        End Get
        Set(ByVal Value As Stream)
            Permeate = Value
        End Set
    End Property

    'export this variable for others to read or set
    Public Property Feed_Stream() As Stream
        Get
            Feed_Stream = Feed
        End Get
        Set(ByVal Value As Stream)
            Feed = Value
        End Set
    End Property

    'export this variable for others to read or set
    Public Property DPFlow() As Double
        Get
            DPFlow = mvarDPFlow
        End Get
        Set(ByVal Value As Double)
            mvarDPFlow = Value
        End Set
    End Property

    'export this variable for others to read or set
    Public Property DPconnector() As Double
        Get
            DPconnector = mvarDPConnector
        End Get
        Set(ByVal Value As Double)
            mvarDPConnector = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns ERRORCODE_NO_PERMEATE_STREAM or ERRORCODE_NO_CONCENTRATE_STREAM on the early exits
    ''' and on the low-concentrate bailout, and leaves a message in EH.colMsg when a loop cap or an
    ''' exception ends the run. ComplexCalc enables the multi-ion path, but only when the membrane
    ''' ID starts with "NF 2".
    ''' </summary>
    Public Function perform_calculations(ByRef ComplexCalc As Boolean) As Short
        ' Description: Performs membrane calculations.
        ' Description:  Output Permeate and Concentrate are calculated from Feed.

        ' This uses the "Model2" calculation schema, which iterates on a mid-membrane solution to
        ' get a midfeed flow, and then back-solves to find permeate flow and init_flux that give this midfeed flow.

        'common routine variables
        Dim iCntrCalcMax, iCntrCalc3 As Integer
        Dim MembraneConstant As Double
        Dim bypass_stream As New Stream("Element.bypass_stream")
        Dim j As Integer
        Dim bStayInLoop As Boolean
        Dim iOutput As Short
        ' IntTempMidFeedCond and IntTempFeedCond are the running low and high bounds on the flux
        ' (flow per unit area) bracketed by the searches below. IntTempPermeateConcentration and
        ' IntTempPermeateFlow hold the initial low and high bounds, so the bracket can be reset or
        ' widened later.
        Dim DPPath, sngrej, MidMembMidFlow, IntTempMidFeedFlow, IntTempFeedCond, IntTempPermeateFlow, IntTempMidFeedCond, IntTempPermeateConcentration As Double
        Dim lC As Short
        Dim midfeed As New Stream("Element.midfeed")
        Dim MidMembrane As New Stream("Element.MidMembrane")
        Dim iCntrCalc3Tot, iCntrCalc2 As Integer
        Dim bComplexCalc As Boolean
        Dim osmolalP, osmolalF, osmolality As Double
        Dim convergence, NonConvergent As Boolean
        Dim PolarizationFactors() As Double
        Dim PolarTempExp() As Double
        Dim MidMembFlow, oldCrossFlux As Double
        Dim prevPerm As New Stream("Element.prevPerm")
        ' Keeps, for each solute, the last two permeate concentration changes from the Model2
        ' inner loop. Column 1 is the newest change and column 2 the one before it; solute indexes
        ' above 40 would not fit.
        Dim PolarTempExp_Old(40, 2) As Double
        Dim PrevOsmolalF, IntTempSum, FlowLimit As Double
        Dim bCapped As Boolean

        ' Main Body
        On Error GoTo ErrorHandler

        ' Adds one to the module-level count of element calculations on every call, including
        ' calls that return early.
        BasRosaCal.lElementCnt = lElementCnt + 1

        'Set Default Solver Variables if Necessary
        If iCntrCalc3 = 0 Then iCntrCalc3 = 3
        ' Both counters are local, so these defaults apply on every call: 3 is the floor that the
        ' Model2 inner-iteration count is compared against, and 20 the floor for the
        ' outer-iteration count.
        If iCntrCalcMax = 0 Then iCntrCalcMax = 20

        ' Solute collections are 1-based, so the arrays are sized to Count and element 0 goes
        ' unused.
        ReDim PolarizationFactors(Feed.Solute.Count)
        ReDim PolarTempExp(Feed.Solute.Count)

        iOutput = 0
        oldCrossFlux = 0

        'Assign bypass properties
        bypass_stream.copy_from(Feed, "Element.perform_calcs")
        ' The bypass keeps feed composition and pressure but carries only Bypass_Flow_Factor of
        ' the flow. For example, a feed of 50 with factor 0.02 sends 1 past the membrane and
        ' leaves 49 for CurFeed.
        bypass_stream.flow = Feed.flow * Construction.Bypass_Flow_Factor

        'Assign CurFeed Properties
        CurFeed = New Stream("Element.CurFeed")
        CurFeed.copy_from(Feed, "Element.perform_calcs")

        'Reduce flow for bypass
        CurFeed.flow = CurFeed.flow - bypass_stream.flow

        'Net driving pressure over the permeate pressure
        CurFeed.Pressure = CurFeed.Pressure - Permeate.Pressure

        'Check for negative pressure / 0.0 or negative flow
        If CurFeed.Pressure < 0 Then
            ' Net pressure below zero: nothing permeates, and the concentrate becomes an unchanged
            ' copy of the whole feed.
            Permeate.flow = 0
            Concentrate.copy_from(Feed, "Element.perform_calcs")
            perform_calculations = ERRORCODE_NO_PERMEATE_STREAM
            Exit Function
        End If
        If CurFeed.flow <= 0 Then
            ' Zero or negative flow after the bypass leaves nothing to process, so both outlet
            ' flows are zeroed.
            Permeate.flow = 0
            Concentrate.flow = 0
            perform_calculations = ERRORCODE_NO_CONCENTRATE_STREAM
            Exit Function
        End If

        'Check for exceed 1,000,000 TDS
        sngrej = 0
        ' sngrej first totals every solute concentration to give the feed TDS. It is reused below
        ' as the divisor for osmotic pressure per unit TDS.
        For lC = 1 To CurFeed.Solute.Count
            sngrej = sngrej + CurFeed.Solute.Item(lC).Concentration
        Next lC

        ' Feeds whose summed concentration exceeds 1,000,000 are refused and passed through as
        ' concentrate, with a message, without solving.
        If sngrej > 1000000 Then
            EH.colMsg.Add("FeedTDS > 1000000")
            Permeate.flow = 0
            Concentrate.copy_from(Feed, "Element.perform_calcs")
            perform_calculations = ERRORCODE_NO_PERMEATE_STREAM
            Exit Function
        End If

        For lC = 1 To CurFeed.Solute.Count
            ' Starting polarization factor for every solute. The Model2 and complex-ion branches
            ' overwrite it once mid-membrane concentrations exist.
            PolarizationFactors(lC) = 1.12
        Next lC

        ' The membrane constant converts net driving pressure into flux: fouling factor times the
        ' compaction- and pressure-adjusted A value at the inlet osmotic pressure and net
        ' pressure, times the temperature correction. It is fixed for the rest of the call.
        MembraneConstant = Membrane.Fouling_Factor * effective_A_value3(CurFeed.osmotic_pressure(), CurFeed.Pressure) * temperature_correction_factor(Feed.temperature)
        ' The membrane must see CurFeed before CalculateDms, so its transport parameters come from
        ' the post-bypass feed.
        Membrane.Feed_Stream = CurFeed
        Membrane.CalculateDms()

        'Set low and high solve bounds
        IntTempPermeateConcentration = 0

        ' The upper flux bound starts as the pure-water flux at full net pressure with no osmotic
        ' back pressure. It is then lowered by the flow limit and the fixed cap below.
        IntTempPermeateFlow = CurFeed.Pressure * MembraneConstant

        'Set high bound
        FlowLimit = CurFeed.flow * 0.99 / (Construction.Effective_Surface_Area * 10.764)

        ' FlowLimit is the flux at which 99% of the feed would permeate. For example, a CurFeed
        ' flow of 50 with Effective_Surface_Area 37 gives 49.5 / (37 * 10.764) = 0.1243, so a
        ' pressure-derived flux of 0.04 stays as it is.
        If FlowLimit < IntTempPermeateFlow Then
            IntTempPermeateFlow = FlowLimit
        End If

        '0.0694 = init_flux limit
        If (0.0694 < IntTempPermeateFlow) Then
            IntTempPermeateFlow = 0.0694
        End If

        Permeate.temperature = CurFeed.temperature

        ' The low bound starts at 0 and the high bound at the capped flux from above.
        IntTempMidFeedCond = IntTempPermeateConcentration
        IntTempFeedCond = IntTempPermeateFlow

        osmolalP = CurFeed.osmotic_pressure()
        ' Osmotic pressure per unit of summed concentration. Multiplying a permeate TDS by it
        ' gives a permeate osmotic pressure, on the assumption that permeate has the same ion mix
        ' as the feed.
        osmolality = osmolalP / sngrej

        IntTempSum = 0

        'Estimate init_flux
        For lC = 1 To CurFeed.Solute.Count
            ' The first flux estimate uses whatever concentrations Permeate already holds from
            ' earlier use of this object.
            IntTempSum = IntTempSum + Permeate.Solute.Item(lC).Concentration
        Next lC
        osmolalF = IntTempSum * osmolality
        ' Flux = (net pressure - half the inlet pressure drop - feed osmotic + permeate osmotic) *
        ' membrane constant. Half the drop approximates the pressure at mid-element.
        MidMembMidFlow = (CurFeed.Pressure - Element_Pressure_Drop(CurFeed) / 2 - osmolalP + osmolalF) * MembraneConstant

        ' The estimate is clamped into the bracket: above the high bound it becomes the high
        ' bound, and below the low bound it becomes the bracket midpoint.
        If MidMembMidFlow > IntTempFeedCond Then MidMembMidFlow = IntTempFeedCond
        If MidMembMidFlow < IntTempMidFeedCond Then MidMembMidFlow = (IntTempMidFeedCond + IntTempFeedCond) / 2

        iCntrCalc3Tot = 0
        ' Loop A makes a first, cheap solution. Permeate concentrations come from the B values
        ' alone (Cp = Cf * B / (J + B)), and the flux is recomputed from the resulting permeate
        ' osmotic pressure until that pressure changes by less than 0.5%.
        Do
            iCntrCalc3Tot = iCntrCalc3Tot + 1

            MidMembFlow = MidMembMidFlow

            PrevOsmolalF = osmolalF

            'Calculate newest init_flux and permeate solute concentrations
            For lC = 1 To CurFeed.Solute.Count
                'C2=C1*Bi/(Jw+Bi)
                Permeate.Solute(lC).Concentration = CurFeed.Solute(lC).Concentration * eMembrane.B_value_Na_stream(lC).Value / (MidMembMidFlow + eMembrane.B_value_Na_stream(lC).Value)
            Next lC

            'force CO2 to equal feed
            Permeate.Solute.Item("H2CO3").Concentration = CurFeed.Solute.Item("H2CO3").Concentration
            ' H2CO3 is first set equal to the feed value, then charges are rebalanced, so the
            ' osmotic sum below uses an electrically neutral permeate.
            Permeate.correct_charge_imbalance()

            IntTempSum = 0
            For lC = 1 To CurFeed.Solute.Count
                IntTempSum = IntTempSum + Permeate.Solute.Item(lC).Concentration
            Next lC

            osmolalF = IntTempSum * osmolality

            'Calculate another init_flux
            MidMembMidFlow = (CurFeed.Pressure - Element_Pressure_Drop(CurFeed) / 2 - osmolalP + osmolalF) * MembraneConstant

            'Set new low and high solve bounds
            If MidMembMidFlow < MidMembFlow And MidMembFlow < IntTempFeedCond Then IntTempFeedCond = MidMembFlow
            ' Tightens the bracket. If the new flux fell below the previous one, the previous one
            ' becomes the high bound; if it rose, the previous one becomes the low bound. Either
            ' way the solution is trapped between them.
            If MidMembMidFlow > MidMembFlow And MidMembFlow > IntTempMidFeedCond Then IntTempMidFeedCond = MidMembFlow

            'Determine appropriate element midflow
            If (MidMembMidFlow <= IntTempMidFeedCond) Or (MidMembMidFlow >= IntTempFeedCond) Then
                ' A new flux on or outside the bracket is replaced by the bracket midpoint, so the
                ' search bisects instead of jumping out.
                MidMembMidFlow = (IntTempFeedCond + IntTempMidFeedCond) / 2
            End If

            ' After 1000 passes the function leaves with a message and does not set a return code.
            ' The streams keep whatever partial values they hold.
            If iCntrCalc3Tot > 1000 Then
                EH.colMsg.Add("Loop A exceeded 1000 in cElement:perform_calculations.")
                Exit Function
            End If

        Loop Until System.Math.Abs(PrevOsmolalF - osmolalF) < 0.005 * osmolalF

        'Reset low and high solve bounds
        IntTempMidFeedCond = IntTempPermeateConcentration
        ' Loop C begins again from the original bracket, and Loop A's last flux serves as its
        ' starting guess.
        IntTempFeedCond = IntTempPermeateFlow

        'Calculate final permeate osmotic pressure
        osmolalF = Permeate.osmotic_pressure()

        'Don't bypass complex ion calc if first pass here.
        'Bypass if we're doing nanofiltration and we're having troubles converging
        j = 1
        ' The multi-ion path is used only when the caller asks for it and the membrane ID begins
        ' with "NF 2". j counts how many times that path has widened a collapsed bracket.
        bComplexCalc = ComplexCalc And Left(eMembrane.ID, 4) = "NF 2"
        bStayInLoop = bComplexCalc

        iCntrCalc3Tot = 0
        ' Loop C is the outer search on flux. Each pass derives flows from the current flux,
        ' solves solute passage for those flows, recomputes the flux from the pressures, and
        ' narrows the bracket. It ends when passage has converged and the bracket is within 0.05%
        ' of its high bound.
        Do

            'Set midfeed with feed solute concentrations.  Flow will be changed below.
            midfeed.copy_from(CurFeed, "Element.perform_calcs")

            'Set permeate flow
            Permeate.flow = MidMembMidFlow * Construction.Effective_Surface_Area * 10.764

            'Set concentrate flow
            Concentrate.flow = CurFeed.flow - Permeate.flow
            ' A flux high enough to take more than the feed flow would make concentrate negative,
            ' so concentrate is floored at zero. Midfeed flow is then half the feed flow.
            If Concentrate.flow < 0.0 Then Concentrate.flow = 0.0

            'Initialize midfeed flow
            midfeed.flow = (CurFeed.flow + Concentrate.flow) / 2

            ' Polarization exponentials depend on the current flux and on the mean channel flow,
            ' which is the average of inlet and concentrate flows, so they are recomputed on every
            ' pass.
            GetPolarTempExp(PolarTempExp, MidMembMidFlow, midfeed.flow, Feed)

            ' Multi-ion branch: permeate concentrations come from DoComplexIonicCalc on the first
            ' two widenings, and are then held while midfeed and polarization are updated.
            ' Convergence is declared at once, so this branch ends only on bracket width.
            If bStayInLoop Then
                'NF's use the Multi-ion approach for the membrane calculations
                'and a single-ion approach for the Polarization.
                Select Case j
                    Case 1
                        DoComplexIonicCalc(MidMembMidFlow, PolarTempExp)
                    Case 2
                        DoComplexIonicCalc(MidMembMidFlow, PolarTempExp)
                End Select
                convergence = True
                For lC = 1 To CurFeed.Solute.Count

                    ' Solute mass balance at mid-element: (Qf*Cf - (Qf-Qm)*Cp) / Qm. For example,
                    ' Qf 50, Qp 10, so Qc 40 and Qm 45; with Cf 1000 and Cp 20 this gives (50000 -
                    ' 5*20) / 45 = 1108.9.
                    midfeed.Solute.Item(lC).Concentration = ((CurFeed.flow _
                     * CurFeed.Solute.Item(lC).Concentration) - ((CurFeed.flow _
                     - midfeed.flow) * Permeate.Solute.Item(lC).Concentration)) _
                     / midfeed.flow

                    'Don't allow negative concentrations
                    If midfeed.Solute.Item(lC).Concentration < 0.0 Then
                        ' A negative result, when permeate is richer than the feed, is replaced by
                        ' half the feed concentration to keep later divisions and logs valid.
                        midfeed.Solute.Item(lC).Concentration = CurFeed.Solute.Item(lC).Concentration / 2
                    End If

                Next lC

                'Calculate midmembrane stream
                MidMembrane.copy_from(midfeed, "Element.perform_calcs")

                'Configure for polarization
                For lC = 1 To MidMembrane.Solute.Count
                    If MidMembrane.Solute.Item(lC).Concentration > 0.0 Then
                        ' Wall-to-bulk factor = Cp/Cm + E*(Cm-Cp)/Cm, where E is the polarization
                        ' exponential. For example, Cm 1108.9, Cp 20 and E 1.1 give 0.018 +
                        ' 1.1*0.982 = 1.098, so the wall concentration is about 1217.6.
                        PolarizationFactors(lC) = _
                         (Permeate.Solute.Item(lC).Concentration / _
                         MidMembrane.Solute.Item(lC).Concentration) _
                         + (PolarTempExp(lC) * (MidMembrane.Solute.Item(lC).Concentration - Permeate.Solute.Item(lC).Concentration)) / MidMembrane.Solute.Item(lC).Concentration

                        ' Factors below 1 would put the wall below the bulk, so they are floored
                        ' at 1.
                        If PolarizationFactors(lC) < 1.0 Then
                            PolarizationFactors(lC) = 1.0
                        End If

                        'adjust ion concentration for polarization
                        MidMembrane.Solute.Item(lC).Concentration = midfeed.Solute.Item(lC).Concentration _
                         * PolarizationFactors(lC)
                    End If
                Next lC
            Else
                'Flow Model2
                iCntrCalc2 = 0
                ' Model2 inner loop: at fixed flux it alternates polarized mid-membrane conditions
                ' with the membrane's permeate calculation until permeate concentrations settle or
                ' the loop is released.
                Do
                    iCntrCalc2 = iCntrCalc2 + 1

                    'Save old permeate osmotic pressure
                    PrevOsmolalF = osmolalF

                    'Reset all old stream values to new values
                    prevPerm.copy_from(Permeate, "Element.perform_calcs")

                    'Calculate midfeed conditions
                    For lC = 1 To CurFeed.Solute.Count
                        ' Same mid-element mass balance and negative guard as the multi-ion
                        ' branch, here recomputed from the newest permeate each inner pass.
                        midfeed.Solute.Item(lC).Concentration = ((CurFeed.flow _
                        * CurFeed.Solute.Item(lC).Concentration) - ((CurFeed.flow _
                        - midfeed.flow) * Permeate.Solute.Item(lC).Concentration)) _
                        / midfeed.flow

                        'Don't allow negative concentrations
                        If midfeed.Solute.Item(lC).Concentration < 0.0 Then
                            midfeed.Solute.Item(lC).Concentration = CurFeed.Solute.Item(lC).Concentration / 2
                        End If

                    Next lC

                    'Calculate midmembrane stream
                    MidMembrane.copy_from(midfeed, "Element.perform_calcs")

                    'Configure for polarization
                    For lC = 1 To MidMembrane.Solute.Count
                        If MidMembrane.Solute.Item(lC).Concentration > 0.0 Then
                            PolarizationFactors(lC) = _
                             (Permeate.Solute.Item(lC).Concentration / _
                             MidMembrane.Solute.Item(lC).Concentration) _
                             + (PolarTempExp(lC) * (MidMembrane.Solute.Item(lC).Concentration - Permeate.Solute.Item(lC).Concentration)) / MidMembrane.Solute.Item(lC).Concentration

                            If PolarizationFactors(lC) < 1.0 Then
                                PolarizationFactors(lC) = 1.0
                            End If

                            'adjust ion concentration for polarization
                            MidMembrane.Solute.Item(lC).Concentration = midfeed.Solute.Item(lC).Concentration _
                             * PolarizationFactors(lC)
                        End If
                    Next lC

                    ' The polarized mid-membrane stream is charge-balanced before the membrane
                    ' model receives it as its feed, with Permeate as its permeate stream and the
                    ' current flux as the argument.
                    MidMembrane.correct_charge_imbalance()

                    'Set Membrane constant to midfeed stream value
                    Membrane.Feed_Stream = MidMembrane

                    'Set Membrane permeate to current permeate value
                    Membrane.Permeate_Stream = Permeate

                    'Calculate new membrane permeate
                    Membrane.perform_calculations(MidMembMidFlow)

                    'Force CO2 permeate = feed
                    Permeate.Solute.Item("H2CO3").Concentration = CurFeed.Solute.Item("H2CO3").Concentration

                    ' After the membrane calculation, H2CO3 is forced back to the feed value, and
                    ' any solute whose permeate exceeds its feed concentration is capped at the
                    ' feed value before charges are rebalanced.
                    bCapped = False

                    For lC = 1 To CurFeed.Solute.Count
                        If Permeate.Solute.Item(lC).Concentration > CurFeed.Solute.Item(lC).Concentration Then
                            bCapped = True
                            Permeate.Solute.Item(lC).Concentration = CurFeed.Solute.Item(lC).Concentration
                        End If
                    Next lC

                    Permeate.correct_charge_imbalance()

                    ' NonConvergent = True means leave the inner loop. Each solute not yet
                    ' converged can set it False, and so keep looping, when its concentration rose
                    ' by more than 1, or when the outer bracket is already within 5% of its high
                    ' bound.
                    NonConvergent = True
                    convergence = True
                    For lC = 1 To Permeate.Solute.Count
                        PolarTempExp_Old(lC, 2) = PolarTempExp_Old(lC, 1)
                        'Keep the concentration differences of the last iterations
                        PolarTempExp_Old(lC, 1) = Permeate.Solute.Item(lC).Concentration - prevPerm.Solute.Item(lC).Concentration

                        ' A solute has not converged when its change exceeds 0.5% of the sum of
                        ' new and previous values. For example, 20 versus 19.5 gives a change of
                        ' 0.5 against a limit of 0.1975. Solutes at or below 0.00001 are ignored.
                        If Math.Abs(Permeate.Solute.Item(lC).Concentration _
                         - prevPerm.Solute.Item(lC).Concentration) > (0.005 _
                         * (Permeate.Solute.Item(lC).Concentration + prevPerm.Solute.Item(lC).Concentration)) _
                         AndAlso (Permeate.Solute.Item(lC).Concentration > 0.00001) Then

                            'Not Converged
                            convergence = False

                            If Permeate.Solute.Item(lC).Concentration - prevPerm.Solute.Item(lC).Concentration > 1 Then
                                NonConvergent = False
                            Else
                                'The concentration difference is not great but the search
                                'bounds are narrow, so we need to stabilize the process
                                If (IntTempFeedCond - IntTempMidFeedCond) < (0.05 * IntTempFeedCond) Then
                                    NonConvergent = False
                                End If
                            End If
                            'Relaxation
                            If (IntTempFeedCond - IntTempMidFeedCond) < (0.005 * IntTempFeedCond) Then
                                'Take the average of the concentrations from this iteration
                                'and the previous iteration.
                                Permeate.Solute.Item(lC).Concentration = 0.5 * Permeate.Solute.Item(lC).Concentration _
                                + 0.5 * prevPerm.Solute.Item(lC).Concentration

                            Else

                                ' Under-relaxation: 75% new plus 25% old. Once the bracket is
                                ' within 0.5% of its high bound the mix is 50/50, which damps
                                ' oscillation when flux hardly changes.
                                Permeate.Solute.Item(lC).Concentration = 0.75 * Permeate.Solute.Item(lC).Concentration _
                                + 0.25 * prevPerm.Solute.Item(lC).Concentration

                            End If
                            '
                            'Additional relaxation on every 10th iteration
                            '
                            If ((iCntrCalc3Tot + iCntrCalc2) Mod 10) = 9 Then
                                ' Whenever the combined outer and inner count ends in 9 (9, 19,
                                ' 29, ...), the already-relaxed value is averaged again with the
                                ' previous one, damping cycles further.
                                Permeate.Solute.Item(lC).Concentration = 0.5 * Permeate.Solute.Item(lC).Concentration _
                                 + 0.5 * prevPerm.Solute.Item(lC).Concentration
                            End If
                        End If
                    Next lC

                    ' Relaxation may have moved H2CO3, so it is reset to the feed value. Charges
                    ' are rebalanced only if some solute was relaxed.
                    Permeate.Solute.Item("H2CO3").Concentration = CurFeed.Solute.Item("H2CO3").Concentration

                    If Not convergence Then
                        Permeate.correct_charge_imbalance()
                    End If

                    'Limit the total number of iterations
                    If ((iCntrCalc3Tot + iCntrCalc2) > 1000) Then
                        ' When outer plus inner passes exceed 1000, both flags are forced true, so
                        ' neither loop blocks on passage convergence.
                        NonConvergent = True
                        convergence = True
                    End If
                Loop Until NonConvergent
                ' iCntrCalc3 keeps the largest inner-iteration count seen in this call.
                If (iCntrCalc2 > iCntrCalc3) Then iCntrCalc3 = iCntrCalc2
            End If

            'Recalculate membrane permeate osmotic pressure
            osmolalP = MidMembrane.osmotic_pressure()
            ' Osmotic pressures are now taken from the polarized mid-membrane stream and the
            ' converged permeate, replacing the TDS-ratio estimates from Loop A.
            osmolalF = Permeate.osmotic_pressure()

            'Recalculate PD
            DPPath = Element_Pressure_Drop(MidMembrane)

            ' A pressure drop larger than the net feed pressure would make the driving force
            ' negative, so it is dropped from the flux formula.
            If (DPPath > CurFeed.Pressure) Then
                'Element is Being Squeezed
                DPPath = 0.0
            End If

            ' New flux from the same driving-pressure formula, evaluated at mid-membrane
            ' conditions.
            IntTempMidFeedFlow = (CurFeed.Pressure - DPPath / 2 - osmolalP + osmolalF) * MembraneConstant

            iCntrCalc3Tot = iCntrCalc3Tot + 1

            MidMembFlow = IntTempMidFeedFlow

            ' Compares the recomputed flux with the flux this pass assumed. Equal values collapse
            ' the bracket onto the solution; a lower result makes the assumed flux the high bound,
            ' and a higher result makes it the low bound.
            If IntTempMidFeedFlow = MidMembMidFlow Then
                IntTempFeedCond = MidMembMidFlow
                IntTempMidFeedCond = MidMembMidFlow
            ElseIf IntTempMidFeedFlow < MidMembMidFlow Then
                'Lower the high bound
                IntTempFeedCond = MidMembMidFlow
                ' A high bound collapsing to nearly zero is replaced by the low bound, so the
                ' bracket cannot invert.
                If IntTempFeedCond < 0.0000001 Then
                    IntTempFeedCond = IntTempMidFeedCond
                End If
            Else
                'Raise the low bound
                IntTempMidFeedCond = MidMembMidFlow
            End If
            ' sngA43 is a tenth of the bracket width. For example, with bounds 0.01 and 0.03 it is
            ' 0.002: a new flux of 0.0285 lies in the top tenth and is replaced by the midpoint
            ' 0.02, while 0.02 itself would be taken as is.
            Dim sngA43 As Double = (IntTempFeedCond - IntTempMidFeedCond) / 10
            If (IntTempMidFeedFlow <= (IntTempMidFeedCond + sngA43)) Or _
             (IntTempMidFeedFlow >= (IntTempFeedCond - sngA43)) Then

                MidMembMidFlow = (IntTempFeedCond + IntTempMidFeedCond) / 2
            Else
                MidMembMidFlow = IntTempMidFeedFlow
            End If

            'NF's use the Multi-ion approach for the membrane calculations
            'and a single-ion approach for the Polarization.  If the search
            'bounds have collapsed, widen them again.
            If bStayInLoop And ((IntTempFeedCond - IntTempMidFeedCond) <= (0.0005 * IntTempFeedCond)) Then
                ' Multi-ion path with a collapsed bracket: j advances, and for the first such
                ' event the bracket is reopened by doubling the high bound and halving the low
                ' one, clipped to the initial bounds, so the multi-ion solve is retried from wider
                ' limits.
                j = j + 1
                If j <= 2 Then
                    IntTempFeedCond = IntTempFeedCond * 2
                    If IntTempFeedCond > IntTempPermeateFlow Then IntTempFeedCond = IntTempPermeateFlow
                    IntTempMidFeedCond = IntTempMidFeedCond / 2
                    If IntTempMidFeedCond < IntTempPermeateConcentration Then IntTempMidFeedCond = IntTempPermeateConcentration
                End If
            End If

            ' The same widening, but it also switches the multi-ion path on when it had not been
            ' active for an eligible NF membrane.
            If bComplexCalc And (Not bStayInLoop) And ((IntTempFeedCond - IntTempMidFeedCond) <= (0.0005 * IntTempFeedCond)) Then
                IntTempFeedCond = IntTempFeedCond * 2
                If IntTempFeedCond > IntTempPermeateFlow Then IntTempFeedCond = IntTempPermeateFlow
                IntTempMidFeedCond = IntTempMidFeedCond / 2
                If IntTempMidFeedCond < IntTempPermeateConcentration Then IntTempMidFeedCond = IntTempPermeateConcentration
                bStayInLoop = True
            End If

            ' Loop C gives up after 1000 passes, with a message and without setting a return code.
            If (iCntrCalc3Tot > 1000) Then
                EH.colMsg.Add("Loop C exceeded 1000 in cElement:perform_calculations.")
                Exit Function
            End If

        Loop Until convergence And IntTempFeedCond - IntTempMidFeedCond <= (0.0005 * IntTempFeedCond)
        ' iCntrCalcMax keeps the largest outer-iteration count seen in this call.
        If iCntrCalc3Tot > iCntrCalcMax Then iCntrCalcMax = iCntrCalc3Tot

        'Calculate final permeate flux
        MidMembMidFlow = (IntTempMidFeedCond + IntTempFeedCond) / 2

        'Calculate Concentrate stream pressure
        If DPPath < CurFeed.Pressure Then
            ' The concentrate leaves at net pressure minus the last pressure drop, floored at
            ' zero. Permeate pressure is added back further down.
            Concentrate.Pressure = CurFeed.Pressure - DPPath
        Else
            Concentrate.Pressure = 0.0
        End If

        'return code
        perform_calculations = ERRORCODE_NONE

        ' If permeate takes more than about 95% of the feed (feed < 1.05 * permeate), the element
        ' is treated as having run out of water: the permeate becomes the whole post-bypass feed
        ' and only the bypass leaves as concentrate.
        If CurFeed.flow < (Permeate.flow * 1.05) Then
            Permeate.copy_from(CurFeed, "Element.perform_calcs")
            Concentrate.copy_from(bypass_stream, "Element.perform_calcs")
            perform_calculations = ERRORCODE_NO_CONCENTRATE_STREAM
            ' The log line is written only when the run is not read-only.
            If Not BasRosaCal.bReadOnly Then
                PrintLine(LogFile, " *Bailed out of Element at permeate flow test [feed.flow(" & CurFeed.flow.ToString("0.00") & ") < perm.flow(" & Permeate.flow.ToString("0.00") & ") * 1.05]")
                PrintLine(LogFile, " (This means that we have run out of water and pressure is too high.) " & "Permeate.flow=" & Permeate.flow)
            End If
            Exit Function
        End If

        If DPPath > CurFeed.Pressure Then
            perform_calculations = 99
        End If

        ' Permeate and concentrate take the feed's temperature and pH; solutes are handled
        ' separately.
        Permeate.temperature = CurFeed.temperature
        Permeate.pH = CurFeed.pH

        ' Concentrate flow is recomputed from the final permeate flow so that the flows add up to
        ' the feed exactly.
        Concentrate.flow = CurFeed.flow - Permeate.flow
        Concentrate.temperature = CurFeed.temperature
        Concentrate.pH = CurFeed.pH

        If Concentrate.flow > 0.0 Then
            ' Solute mass balance for the concentrate: (Cf*Qf - Cp*Qp) / Qc. For example, Cf 1000,
            ' Qf 50, Cp 20 and Qp 10 give (50000 - 200) / 40 = 1245. This is skipped when
            ' concentrate flow is zero.
            For lC = 1 To CurFeed.Solute.Count

                'Set Concentrate Values
                Concentrate.Solute.Item(lC).Concentration = _
                 ((CurFeed.Solute.Item(lC).Concentration * CurFeed.flow) - _
                 (Permeate.Solute.Item(lC).Concentration * Permeate.flow)) / Concentrate.flow
            Next lC
        End If

        'Rebalance permeate stream
        Permeate.Rebalance("Element.perform_calculations")

        'convert to absolute gauge pressures
        CurFeed.Pressure = CurFeed.Pressure + Permeate.Pressure
        ' Both streams go back to gauge pressure by adding the permeate back pressure subtracted
        ' at the start.
        Concentrate.Pressure = Concentrate.Pressure + Permeate.Pressure

        'Add bypass
        Concentrate.merge_streams(Concentrate, bypass_stream)

        ' Normal completion: the bypass has been merged into Concentrate and the function returns
        ' 0.
        Return 0
ErrorHandler:
        ' Any runtime error in the body is logged with its description, and the function returns
        ' its current value.
        EH.colMsg.Add("*Exception in Element:perform_calculations: " & Err.Description)
    End Function

    ' calculates due to complex mix
    Private Sub DoComplexIonicCalc(ByRef Flux As Double, ByRef PolarTempExp2() As Double)
        ' iComplexPtr maps calculator slots 0..15 to solute indexes. ComplexDms is indexed by
        ' solute number, up to 30.
        Dim iComplexPtr(15) As Integer
        Dim ComplexDms(30) As Double
        Dim iSolutesToCalc, ii As Integer
        On Error GoTo ErrorHandler

        'Move ionic Dms into local Dms array
        Membrane.RetrieveIonicDms(ComplexDms)

        'iSolutesToCalc is the relative number of charged solutes.
        iSolutesToCalc = 0

        ' Only charged solutes above concentration 1 go to the ionic solver; the others keep their
        ' current permeate values. Qualifying solutes fill consecutive slots from 0.
        For ii = 1 To CurFeed.Solute.Count
            If CurFeed.Solute.Item(ii).Ionic_Charge <> 0 And
             CurFeed.Solute.Item(ii).Concentration > 1 Then
                'Pass the solute to the ionic calculator since the ionic charge is not zero
                'and the concentration is larger than 1.0.
                iSolutesToCalc = iSolutesToCalc + 1

                'Set pointer from the calculator slot to the solute
                iComplexPtr(iSolutesToCalc - 1) = ii

                'Set charge
                ComplexIonicCalc.Charge(iSolutesToCalc - 1) = CurFeed.Solute.Item(ii).Ionic_Charge
                'Set the Diffusion Constant
                ComplexIonicCalc.DiffConst(iSolutesToCalc - 1) = CurFeed.Solute.Item(ii).Diffusion_Constant

                'Ion-membrane transport factor, converted per day
                ComplexIonicCalc.Dm(iSolutesToCalc - 1) = ComplexDms(ii) * 60 * 24

                ' The solver works in molar terms, so concentrations are divided by molecular
                ' weight and, at the end, results are multiplied by it again.
                ComplexIonicCalc.CfEnter(iSolutesToCalc - 1) = CurFeed.Solute.Item(ii).Concentration / Feed.Solute.Item(ii).Molecular_Weight
                ComplexIonicCalc.PolarTempExp3(iSolutesToCalc - 1) = PolarTempExp2(ii)
                ComplexIonicCalc.CpTemp(iSolutesToCalc - 1) = Permeate.Solute.Item(ii).Concentration / Permeate.Solute.Item(ii).Molecular_Weight
            End If
        Next ii

        'Solve the simultaneous equations for
        'permeate solute concentration.
        'The calculation is performed only if the # of ions greater than 0.
        'Flows are converted from per minute to per day.
        If iSolutesToCalc > 0 Then
            ComplexIonicCalc.Area = Construction.Effective_Surface_Area * 10.764
            ' Feed flow and flux are multiplied by 60 * 24 to match the per-day Dm units set
            ' above. Flux is scaled per unit area, consistent with the Area value.
            ComplexIonicCalc.MembCalc2Flux(iSolutesToCalc, CurFeed.flow * 60 * 24, Flux * 60 * 24)
            ' Solver results are copied back through the slot map. Solutes not sent to the solver
            ' are left as they were.
            For ii = 0 To iSolutesToCalc - 1
                'Assign the results of the ionic flow calculator
                Permeate.Solute.Item(iComplexPtr(ii)).Concentration = ComplexIonicCalc.CpTemp(ii) * Permeate.Solute.Item(iComplexPtr(ii)).Molecular_Weight
            Next ii
        End If
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:DoComplexIonicCalc: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Fills polartempexp(i) = exp(flux * constant / (k * D^(2/3))), where k is a mass-transfer
    ''' coefficient from a Reynolds-number correlation for the channel. A higher flux or a lower
    ''' channel velocity raises the exponential and hence the polarization. Feed here is the
    ''' parameter, not the field.
    ''' </summary>
    Private Sub GetPolarTempExp(ByRef polartempexp() As Double, ByRef Flux As Double, ByRef MidFlow As Double, ByRef Feed As Stream)
        'This routine gives "flux * time on the membrane" that is needed for CpTemp calc.
        Dim diffusion_constant(Feed.Solute.Count) As Double
        Dim udim, tmcond As Double
        Dim lC As Short
        Dim cip, scdm As Double
        Dim polardiff(Feed.Solute.Count) As Double
        On Error GoTo ErrorHandler

        cip = 0.0
        Dim reynold As Double
        Dim pslo As Double = 0
        ' Molar concentrations, ionic strength-like sum cip = sum of z^2*c, and pslo = sum of
        ' c*z/D are gathered over all solutes to correct the diffusivity of charged species.
        For lC = 1 To Feed.Solute.Count
            With Feed.Solute.Item(lC)
                polardiff(lC) = .Concentration / .Molecular_Weight
                cip = cip + (.Ionic_Charge * .Ionic_Charge) * polardiff(lC)
                pslo = pslo + polardiff(lC) * .Ionic_Charge / .Diffusion_Constant
            End With
        Next lC

        ' Each charged solute's diffusion constant is replaced by 1 / (1/D - pslo * z / cip),
        ' which couples ions to the rest of the mix. When the solute's concentration or cip is
        ' zero the solute's own D is kept, which avoids dividing by zero.
        For lC = 1 To Feed.Solute.Count
            With Feed.Solute.Item(lC)
                If (polardiff(lC) * cip) = 0 Then
                    diffusion_constant(lC) = .Diffusion_Constant
                Else
                    diffusion_constant(lC) = 1 / (1 / .Diffusion_Constant - pslo * .Ionic_Charge / cip)
                End If
            End With
        Next lC

        'Determine Mass Transfer Coefficient
        tmcond = 2 * Construction.Brine_Thickness
        ' Channel velocity = mid flow over the channel cross-section (brine thickness * area /
        ' path length), times the conversion factor. The hydraulic diameter is twice the brine
        ' thickness, and the Reynolds number is velocity * diameter / viscosity.
        udim = MidFlow / (Construction.Brine_Thickness _
         * Construction.Effective_Surface_Area / Construction.Path_Length) _
         * 0.0001261666
        'udim is in m/s
        reynold = udim * tmcond / Feed.kinematic_viscosity  'Reynolds number

        'mass transfer coefficient
        scdm = 0.000001 * Construction.Polarization_Coefficient / 1 * (reynold ^ Construction.Polarization_Exponent) * Feed.kinematic_viscosity ^ (1 / 3) / tmcond

        'Calculate polartempexp
        For lC = 1 To Feed.Solute.Count
            If Feed.Solute.Item(lC).Ionic_Charge <> 0 Then
                ' Charged solutes use the coupled diffusivity and neutral ones their own. With a
                ' zero mass-transfer coefficient the exponent divides by zero and the error
                ' handler logs it.
                polartempexp(lC) = Math.Exp(Flux * 1440 * 4.71596E-07 / (scdm * diffusion_constant(lC) ^ (2 / 3)))
            Else
                polartempexp(lC) = Math.Exp(Flux * 1440 * 4.71596E-07 / (scdm * Feed.Solute.Item(lC).Diffusion_Constant ^ (2 / 3)))
            End If
        Next lC
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:GetPolarTempExp: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Same wall-to-bulk polarization formula as perform_calculations, but applied to molar
    ''' concentrations. A zero feed concentration gives a factor of 1, and every result is floored
    ''' at 1.
    ''' </summary>
    Private Sub IonicPolarization(ByRef polarization_factor() As Double, ByRef polartempexp() As Double, ByRef Feed As Stream, ByRef perm As Stream)
        On Error GoTo ErrorHandler
        Dim concentration, csol As Double
        Dim lC As Integer
        For lC = 1 To Feed.Solute.Count
            concentration = Feed.Solute.Item(lC).Concentration / Feed.Solute.Item(lC).Molecular_Weight
            csol = perm.Solute.Item(lC).Concentration / perm.Solute.Item(lC).Molecular_Weight
            If concentration = 0 Then
                polarization_factor(lC) = 1
            Else
                polarization_factor(lC) = csol / concentration + polartempexp(lC) * (concentration - csol) / concentration
            End If
            If polarization_factor(lC) < 1 Then polarization_factor(lC) = 1
        Next lC
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:IonicPolarization: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Pressure drop over the element, using the mean channel flow: inlet flow minus half the
    ''' permeate flow. Drop = constant * coefficient * Re^exponent * L / Dh * v^2, and zero when
    ''' velocity is not positive.
    ''' </summary>
    Private Function pressure_drop_within_element() As Double
        ' This function returns only a function value.
        ' There are no output identifiers as in other functions.

        'Pressure drop equation in SI metric
        ' Dh = 2 * BrineThickness (m)
        ' Vel = (Flow * 1.261666 * (10 ^ -4)) / (BrineThickness * Effective_Surface_Area / PathLength) (m/sec)
        On Error GoTo ErrorHandler
        Dim sngFLOW, sngVEL, sngREYNOLDS As Double
        Dim sngDH As Object
        With Construction
            sngFLOW = CurFeed.flow - (Permeate.flow / 2.0)
            sngDH = 2.0 * .Brine_Thickness
            sngVEL = sngFLOW / (.Brine_Thickness * .Effective_Surface_Area / .Path_Length) * 0.0001261666
            If sngVEL > 0 Then
                sngREYNOLDS = (sngVEL * sngDH) / CurFeed.kinematic_viscosity
                pressure_drop_within_element = (0.28962934199999996 * .Pressure_Drop_Coefficient * (sngREYNOLDS ^ .Pressure_Drop_Exponent) * .Path_Length) / sngDH * sngVEL ^ 2
            Else
                pressure_drop_within_element = 0
            End If
        End With
        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:pressure_drop_within_element: " & Err.Description)
    End Function

    ''' <summary>
    ''' Same pressure-drop correlation, but using the full flow and viscosity of the given stream.
    ''' perform_calculations passes CurFeed (inlet flow) for estimates and MidMembrane (mean of
    ''' inlet and concentrate flows) inside Loop C.
    ''' </summary>
    Private Function Element_Pressure_Drop(ByRef Feed As Stream) As Double
        ' This function returns only a function value.
        ' There are no output identifiers as in other functions.

        'Pressure drop equation in SI metric
        ' Dh = 2 * BrineThickness (m)
        ' Vel = (Flow * 1.261666 * (10 ^ -4)) / (BrineThickness * Effective_Surface_Area / PathLength) (m/sec)
        On Error GoTo ErrorHandler
        Dim Reynolds As Double
        Dim Velocity As Double
        Dim sngFLOW As Double
        Dim PressureDrop As Double

        sngFLOW = Feed.flow
        With Construction
            Dim Dh As Double = 2.0 * .Brine_Thickness
            Velocity = sngFLOW / (.Brine_Thickness * .Effective_Surface_Area / .Path_Length) * 0.0001261666
            ' Zero or reverse flow gives no drop and avoids a zero Reynolds number being raised to
            ' a power.
            If Velocity > 0 Then
                Reynolds = (Velocity * Dh) / Feed.kinematic_viscosity
                PressureDrop = (0.28962934199999996 * .Pressure_Drop_Coefficient * (Reynolds ^ .Pressure_Drop_Exponent) * .Path_Length) / Dh * Velocity ^ 2
            Else
                PressureDrop = 0
            End If
        End With
        Element_Pressure_Drop = PressureDrop
        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:Element_Pressure_Drop: " & Err.Description)
    End Function

    ''' <summary>
    ''' Combines a fixed resistance (constant below 300 osmotic, rising linearly above) with the
    ''' membrane's reciprocal A value, scaled by an osmotic term, into a series conductance. It then
    ''' corrects that conductance for flow along a leaf of Leaf_Length.
    ''' </summary>
    Private Function effective_A_value(ByRef FeedTDS As Double, ByRef FeedOsmoticPressure As Double) As Double
        On Error GoTo ErrorHandler
        Dim K_d As Double = 40.0      'units = 1/m
        Dim junk1 As Double
        Dim A_nj As Double
        Dim coth1 As Double
        Dim pressure_diff2 As Double
        Dim bshi As Double
        Dim conductance As Double

        If FeedOsmoticPressure < 300 Then
            junk1 = 59.017941454202074
        Else
            junk1 = (1 + (0.812 * (FeedOsmoticPressure - 300))) / 0.016944
        End If
        ' Membrane resistance grows with osmotic pressure through exp((pi - 1400) / 392); at pi =
        ' 1400 that term equals 1.
        A_nj = (1 - Math.Exp(-100 / 28) + Math.Exp((FeedOsmoticPressure - 1400) / 392)) / eMembrane.A_value
        pressure_diff2 = 1 / (junk1 + A_nj)
        bshi = Math.Sqrt(pressure_diff2 * K_d * Construction.Leaf_Length * Construction.Leaf_Length * 82.81)
        ' (e^x - e^-x) / (e^x + e^-x) is tanh(x). tanh(x)/x approaches 1 for short leaves and
        ' falls as x grows, so longer leaves lower the effective permeability.
        coth1 = (Math.Exp(bshi) - Math.Exp(-bshi)) / (Math.Exp(bshi) + Math.Exp(-bshi))
        ' The leaf correction is weighted by the feed viscosity relative to a fixed reference; at
        ' that viscosity the result is exactly tanh(x)/x.
        conductance = 1 - ((1 - (coth1 / bshi)) * CurFeed.kinematic_viscosity / 1.037413244E-06)
        effective_A_value = pressure_diff2 * conductance
        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:effective_A_value: " & Err.Description)
    End Function

    ''' <summary>
    ''' Effective A value from compaction and osmotic aging. The result is floored at 0.00000001 and
    ''' forced to that floor when feed osmotic pressure is 2000 or more.
    ''' </summary>
    Private Function effective_A_value2(ByRef FeedTDS As Double, ByRef FeedOsmoticPressure As Double, ByRef AppliedPressure As Double) As Double
        On Error GoTo ErrorHandler
        Dim A_nj As Double

        'Set up a compaction constant for use in the membrane constant
        'and see if we are polysulfone or acetate (AcValue).
        Dim AcValue As Double
        Dim Junk5, APDP, FPDP, Avalue As Double
        ' AcValue is the membrane's reciprocal A value minus a fixed base resistance. It is scaled
        ' by the osmotic aging term and the base is added back to give Avalue.
        AcValue = (1.0 / eMembrane.A_value) - 59.017941454202074
        'Check for a relevant value of osmotic pressure
        If FeedOsmoticPressure < 2000 Then
            'Simulate the normal DP of an old membrane
            FPDP = (1 - Math.Exp(-100 / 28) + _
             Math.Exp((FeedOsmoticPressure - 1400) / 392)) * AcValue
            '
            'Compaction and viscosity correction
            '
            Avalue = FPDP + 59.017941454202074
            Dim PermeatePD As Object
            Dim aExponential As Double
            ' Compaction slope per unit pressure: the polysulfone formula when
            ' PercentPolysulfoneSolids exceeds 15, the acetate formula otherwise. The slope is
            ' clamped so it never increases permeability.
            If eMembrane.PercentPolysulfoneSolids > 15 Then
                aExponential = -0.000772 * (1440 / Avalue) + 0.0000277
                If aExponential > 0 Then aExponential = 0
            Else
                'acetate membrane
                aExponential = -0.000425 * (1440 / Avalue) + 0.0000114
                If aExponential > 0 Then aExponential = 0
            End If
            'Temperature correction
            aExponential = (1 + (0.014 * (CurFeed.temperature - 25))) * aExponential

            ' A zero slope means no compaction. Otherwise permeability falls linearly with
            ' pressure up to the breakpoint -(1440/Avalue)/(2*slope); above it, the breakpoint
            ' value is scaled down by breakpoint / applied pressure.
            If aExponential = 0 Then
                A_nj = 1 / Avalue
            Else
                FPDP = ((-1440 / Avalue)) / (2 * aExponential)
                If FPDP > AppliedPressure Then
                    A_nj = (aExponential * AppliedPressure + 1440 / Avalue) / 60 / 24
                Else
                    A_nj = (aExponential * FPDP + 1440 / Avalue) / 60 / 24
                    A_nj = A_nj * FPDP / AppliedPressure
                End If
            End If

            ' Values this small leave early at the floor, before the square root and division in
            ' the leaf correction.
            If A_nj < 0.00000001 Then
                effective_A_value2 = 0.00000001
                Exit Function
            End If

            PermeatePD = StandardPermeatePD(AppliedPressure)
            ' Leaf-length correction: x = sqrt(PD * L^2 * 82.81 * A), and the result is A *
            ' tanh(x) / x.
            Junk5 = Math.Sqrt(PermeatePD * Construction.Leaf_Length * Construction.Leaf_Length * 82.81 * A_nj)
            APDP = (Math.Exp(Junk5) - Math.Exp(-Junk5)) / (Math.Exp(Junk5) + Math.Exp(-Junk5))
            FPDP = 1 - (1 - (APDP / Junk5))
            effective_A_value2 = FPDP * A_nj
        Else
            effective_A_value2 = 0.00000001
        End If
        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:effective_A_value2: " & Err.Description)
    End Function

    ''' <summary>
    ''' Main A-value model used by perform_calculations. It applies pressure compaction with
    ''' temperature-adjusted slope and breakpoint, optionally substitutes a hysteresis value from
    ''' run 1, combines the result with a pressure-dependent base and an osmotic aging term, and
    ''' finally corrects for leaf length. The result is floored at 0.00000001.
    ''' </summary>
    Private Function effective_A_value3(ByRef FeedOsmoticPressure As Double, ByRef AppliedPressure As Double) As Double
        'Initialize variables with Polysulfone standard values (POLY71)
        Dim sngMao As Double = 0.00042535
        Dim sngMTH As Double = 0.00503
        Dim sngMTL As Double = 0.01611
        Dim sngKip As Double = 2
        Dim sngShrinkageFactor2, sngParaDenom3, sngOsmPress2, sngFPA2, sngAReciproc2, sngAvalue2 As Double
        Dim sngBeckerDMolyr As Double
        Dim APDP, FPDP As Double
        Dim JollyPress2, sngExponential As Double
        Dim sngPSFSplit, sngTemperatureC3 As Double
        Dim sExponential As String
        'Set up a compaction constant for use in the membrane constant
        'and see if we are polysulfone or acetate.
        On Error GoTo ErrorHandler

        ' The polysulfone compaction slope is -0.000772 per (A * 1440) plus an offset, clamped at
        ' 0. For example, A = 0.0001 gives -0.000772*0.144 + 0.0000277 = -0.0000835.
        If eMembrane.PercentPolysulfoneSolids > 15 Then
            'polysulfone membrane
            sngPSFSplit = -0.000772 * (eMembrane.A_value * 60 * 24) + 0.0000277
            'The 0 is the reference exponential solution
            If sngPSFSplit > 0 Then sngPSFSplit = 0
        Else
            ' Acetate membranes use the second constant set unless bUse61Constants is set.
            If Not bUse61Constants Then
                sngMao = 0.00048355
                sngMTH = 0.027
                sngMTL = 0.0172
                sngKip = 1.4
            End If
            'acetate membrane
            sngPSFSplit = -sngMao * (eMembrane.A_value * 60 * 24) + 0.0000114
            If sngPSFSplit > 0 Then sngPSFSplit = 0
        End If

        'Temperature correction of the compaction
        sngTemperatureC3 = CurFeed.temperature
        ' Compaction scales by 1 + MTH*(T-25) above 25 C and by 1 + MTL*(T-25) at or below, so at
        ' exactly 25 C the slope is unchanged.
        If sngTemperatureC3 > 25 Then
            sngPSFSplit = (1 + sngMTH * (sngTemperatureC3 - 25)) * sngPSFSplit
        Else
            sngPSFSplit = (1 + sngMTL * (sngTemperatureC3 - 25)) * sngPSFSplit
        End If

        'Express the compaction in terms of the A value
        If sngPSFSplit = 0 Then
            sngShrinkageFactor2 = eMembrane.A_value
        Else
            ' Breakpoint pressure = -(1440*A) / (Kip*slope). With A = 0.0001, slope -0.0000835 and
            ' Kip 2 it is about 862. At 200 psi, below the breakpoint, the compacted A is
            ' (-0.0000835*200 + 0.144) / 1440 = 0.0000884.
            sngExponential = -(1440 * eMembrane.A_value) / (sngKip * sngPSFSplit)
            If sngExponential > AppliedPressure Then
                sngShrinkageFactor2 = ((sngPSFSplit * AppliedPressure) + (1440 * eMembrane.A_value)) / 60 / 24
            Else
                sngShrinkageFactor2 = ((sngPSFSplit * sngExponential) + (1440 * eMembrane.A_value)) / 60 / 24
                sngShrinkageFactor2 = sngShrinkageFactor2 * sngExponential / AppliedPressure
            End If
        End If

        'Hysteresis: reuse the value stored on the first run
        If bHysteresisON And nRunNumber = 2 And eMembrane.PercentPolysulfoneSolids < 15 Then
            ' Run 2 of a hysteresis study replaces the compacted value for acetate membranes with
            ' the one stored in run 1 under "stage-element". A missing key raises an error, and
            ' the handler reports that key.
            sExponential = sCurrentStage & "-" & nCurrentElement
            ' For permeate-split stages starting with "P1", the fifth character must be a digit.
            ' When that digit is above 1, the key is rebuilt from the first four characters plus
            ' the digit minus one, so the value comes from the preceding stage's entry for the
            ' same element.
            If bPermeateSplit AndAlso sCurrentStage.StartsWith("P1") Then
                Dim iStage As Short
                Dim sStage As String = sCurrentStage(4)
                iStage = CInt(sStage)
                If iStage > 1 Then
                    iStage = iStage - 1
                    sExponential = sCurrentStage.Substring(0, 4)
                    sExponential += iStage.ToString()
                    sExponential = sExponential & "-" & nCurrentElement
                End If
            End If
            sngShrinkageFactor2 = colAvals(sExponential)
        End If

        ' Base permeability term: 1 / (base + 0.0035455*P^2) up to 800 psi, and a fixed value
        ' above that.
        If AppliedPressure > 800 Then
            sngOsmPress2 = 0.00042952781370651067
        Else
            sngOsmPress2 = 1.0 / (59.017941454202074 + 0.0035455 * AppliedPressure * AppliedPressure)
        End If

        ' sngParaDenom3 is what remains of the membrane's permeability once the base term is
        ' removed in reciprocal form. The compacted value is then expressed relative to it through
        ' sngAReciproc2.
        sngParaDenom3 = 1 / (1 / eMembrane.A_value - 1 / sngOsmPress2)
        sngAReciproc2 = 1 / sngShrinkageFactor2 - 1 / sngParaDenom3

        ' Osmotic aging factor: 0.1 + 0.9 / (1 - e^-6 + e^((pi-900)/150)). At pi = 0 the two
        ' exponentials cancel, the factor is exactly 1, and sngAvalue2 equals the compacted value;
        ' at pi = 900 the factor is 0.1 + 0.9/1.9975 = 0.551.
        If FeedOsmoticPressure < 2000 Then
            'Simulate the normal DP of an old membrane
            sngFPA2 = sngParaDenom3 * (0.1 + (0.9 / (1 - Math.Exp(-6) + Math.Exp((FeedOsmoticPressure - 900) / 150))))
            sngAvalue2 = 1 / (sngAReciproc2 + (1 / sngFPA2))
            If sngAvalue2 > 0.00000001 Then
                sngBeckerDMolyr = StandardPermeatePD(AppliedPressure)
                ' The leaf-length correction uses the same tanh(x)/x form as effective_A_value2,
                ' with the permeate-side term from StandardPermeatePD at the applied pressure.
                JollyPress2 = Math.Sqrt(sngBeckerDMolyr * Construction.Leaf_Length * Construction.Leaf_Length * 82.81 * sngAvalue2)
                APDP = (Math.Exp(JollyPress2) - Math.Exp(-JollyPress2)) / (Math.Exp(JollyPress2) + Math.Exp(-JollyPress2))
                FPDP = 1 - (1 - (APDP / JollyPress2))
                effective_A_value3 = FPDP * sngAvalue2
            Else
                effective_A_value3 = 0.00000001
            End If
        Else
            effective_A_value3 = 0.00000001
        End If
        ' Run 1 of a hysteresis study saves the compacted value for acetate membranes under
        ' "stage-element", replacing any earlier entry with that key. It always uses the plain
        ' key, whatever the permeate-split setting.
        If bHysteresisON AndAlso (nRunNumber = 1 And eMembrane.PercentPolysulfoneSolids < 15) Then
            'Store the value for the second run
            sExponential = sCurrentStage & "-" & nCurrentElement
            If Not colAvals.Contains(sExponential) Then
                colAvals.Add(sngShrinkageFactor2, sExponential)
            Else
                colAvals.Remove(sExponential)
                colAvals.Add(sngShrinkageFactor2, sExponential)
            End If
        End If
        Exit Function

ErrorHandler:
        EH.colMsg.Add("*Exception in Element:effective_A_value3: " & Err.Description & " key=" & sExponential)

    End Function

    ''' <summary>
    ''' Same model as effective_A_value3, except for how the acetate compaction constants are
    ''' chosen. bUse70Constants switches to the second set, which has no cold-temperature correction
    ''' (MTL 0), and bUseCustomConstants overrides all four with the global values.
    ''' </summary>
    Private Function _effective_A_value3(ByRef FeedOsmoticPressure As Double, ByRef AppliedPressure As Double) As Double
        'Initialize variables with Polysulfone standard values (POLY71)
        Dim sngMao As Double = 0.00042535
        Dim sngMTH As Double = 0.00503
        Dim sngMTL As Double = 0.01611
        Dim sngKip As Double = 2
        Dim sngShrinkageFactor2, sngParaDenom3, sngFPA2, sngOsmoticP, sngAReciproc2, sngAvalue2 As Double
        Dim sngBeckerDMolyr As Double
        Dim APDP, FPDP As Double
        Dim JollyPress2, sngExponential As Double
        Dim sngPSFSplit, sngTemperatureC3 As Double
        Dim sExponential As String
        'Set up a compaction constant for use in the membrane constant
        'and see if we are polysulfone or acetate.
        On Error GoTo ErrorHandler

        If eMembrane.PercentPolysulfoneSolids > 15 Then
            'polysulfone membrane
            sngPSFSplit = -0.000772 * (eMembrane.A_value * 60 * 24) + 0.0000277
            'The 0 is the reference exponential solution
            If sngPSFSplit > 0 Then sngPSFSplit = 0
        Else
            If bUse70Constants Then
                sngMao = 0.00048355
                sngMTH = 0.027
                sngMTL = 0#
                sngKip = 1.4
            End If
            'User defined constants for compaction and temperature correction
            If bUseCustomConstants Then
                ' Custom constants are applied after the bUse70Constants set, so they take
                ' precedence when both flags are on.
                sngMao = gdMao
                sngMTH = gdMTH
                sngMTL = gdMTL
                sngKip = gdKip
            End If
            'acetate membrane
            sngPSFSplit = -sngMao * (eMembrane.A_value * 60 * 24) + 0.0000114
            If sngPSFSplit > 0 Then sngPSFSplit = 0
        End If

        'Temperature correction of the compaction
        sngTemperatureC3 = CurFeed.temperature
        If sngTemperatureC3 > 25 Then
            sngPSFSplit = (1 + sngMTH * (sngTemperatureC3 - 25)) * sngPSFSplit
        Else
            sngPSFSplit = (1 + sngMTL * (sngTemperatureC3 - 25)) * sngPSFSplit
        End If

        'Express the compaction in terms of the A value
        If sngPSFSplit = 0 Then
            sngShrinkageFactor2 = eMembrane.A_value
        Else
            sngExponential = -(1440 * eMembrane.A_value) / (sngKip * sngPSFSplit)
            If sngExponential > AppliedPressure Then
                sngShrinkageFactor2 = ((sngPSFSplit * AppliedPressure) + (1440 * eMembrane.A_value)) / 60 / 24
            Else
                sngShrinkageFactor2 = ((sngPSFSplit * sngExponential) + (1440 * eMembrane.A_value)) / 60 / 24
                sngShrinkageFactor2 = sngShrinkageFactor2 * sngExponential / AppliedPressure
            End If
        End If

        'Hysteresis: reuse the value stored on the first run
        If bHysteresisON And nRunNumber = 2 And eMembrane.PercentPolysulfoneSolids < 15 Then
            sExponential = sCurrentStage & "-" & nCurrentElement
            If bPermeateSplit AndAlso sCurrentStage.StartsWith("P1") Then
                Dim iStage As Short
                Dim sStage As String = sCurrentStage(4)
                iStage = CInt(sStage)
                If iStage > 1 Then
                    iStage = iStage - 1
                    sExponential = sCurrentStage.Substring(0, 4)
                    sExponential += iStage.ToString()
                    sExponential = sExponential & "-" & nCurrentElement
                End If
            End If
            ' Hysteresis lookup and key rules are the same as in effective_A_value3.
            sngShrinkageFactor2 = colAvals(sExponential)
        End If

        If AppliedPressure > 800 Then
            sngOsmoticP = 0.00042952781370651067
        Else
            sngOsmoticP = 1.0 / (59.017941454202074 + 0.0035455 * AppliedPressure * AppliedPressure)
        End If

        sngParaDenom3 = 1 / (1 / eMembrane.A_value - 1 / sngOsmoticP)
        sngAReciproc2 = 1 / sngShrinkageFactor2 - 1 / sngParaDenom3

        If FeedOsmoticPressure < 2000 Then
            'Simulate the normal DP of an old membrane
            sngFPA2 = sngParaDenom3 * (0.1 + (0.9 / (1 - Math.Exp(-6) + Math.Exp((FeedOsmoticPressure - 900) / 150))))
            sngAvalue2 = 1 / (sngAReciproc2 + (1 / sngFPA2))
            If sngAvalue2 > 0.00000001 Then
                sngBeckerDMolyr = StandardPermeatePD(AppliedPressure)
                JollyPress2 = Math.Sqrt(sngBeckerDMolyr * Construction.Leaf_Length * Construction.Leaf_Length * 82.81 * sngAvalue2)
                APDP = (Math.Exp(JollyPress2) - Math.Exp(-JollyPress2)) / (Math.Exp(JollyPress2) + Math.Exp(-JollyPress2))
                FPDP = 1 - (1 - (APDP / JollyPress2))
                _effective_A_value3 = FPDP * sngAvalue2
            Else
                _effective_A_value3 = 0.00000001
            End If
        Else
            _effective_A_value3 = 0.00000001
        End If
        ' Hysteresis storage is the same as in effective_A_value3.
        If bHysteresisON AndAlso (nRunNumber = 1 And eMembrane.PercentPolysulfoneSolids < 15) Then
            'Store the value for the second run
            sExponential = sCurrentStage & "-" & nCurrentElement
            If Not colAvals.Contains(sExponential) Then
                colAvals.Add(sngShrinkageFactor2, sExponential)
            Else
                colAvals.Remove(sExponential)
                colAvals.Add(sngShrinkageFactor2, sExponential)
            End If
        End If
        Exit Function

ErrorHandler:
        EH.colMsg.Add("*Exception in Element:effective_A_value3: " & Err.Description & " key=" & sExponential)

    End Function

    ''' <summary>
    ''' Permeate-side term for the leaf-length correction, linear in applied pressure. At 200 psi it
    ''' gives 25.99 + 15 = 40.99 for polysulfone (PercentPolysulfoneSolids above 15) and 97.17 + 8.5
    ''' = 105.67 otherwise.
    ''' </summary>
    Private Function StandardPermeatePD(ByRef AppliedPressure As Object) As Object
        On Error GoTo ErrorHandler
        Dim Junk6 As Double
        If eMembrane.PercentPolysulfoneSolids > 15 Then
            Junk6 = 25.99 + (0.075 * AppliedPressure)
        Else
            Junk6 = 97.17 + (0.0425 * AppliedPressure)
        End If
        StandardPermeatePD = Junk6
        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:StandardPermeatePD: " & Err.Description)
    End Function

    ''' <summary>
    ''' Scales A down linearly above 800 psi for membranes with more than 14% polysulfone solids.
    ''' The slope grows with solids content, and a temperature factor applies above 25 C.
    ''' </summary>
    Private Function CompactionCorrection(ByRef Avalue As Double, ByRef PercentPSF As Double, ByRef Pressure As Double, ByRef temperature As Double) As Double
        Dim ShrinkageFactor As Double
        Dim UpperPressure, JunkTemperature As Double
        'Calculates Solvent Flux (or Mass Transfer Coeff) as a function of pressure
        'due to shrinkage of the polymer structure.
        On Error GoTo ErrorHandler

        If PercentPSF > 14 Then
            ' For example, 18% solids gives a slope of -0.0010146 + 0.00009288*18 = 0.000657. At
            ' 25 C the temperature factor is 1, so the threshold is exactly 800, and at 1000 psi A
            ' is multiplied by 1 - 0.000657*200 = 0.869.
            ShrinkageFactor = (-0.0010146) + (0.00009288 * PercentPSF)
            If temperature > 25 Then
                JunkTemperature = 1.13097 + (-0.0052388 * temperature)
            Else
                JunkTemperature = 1
            End If
            ' Above 25 C the temperature factor drops below 1, which moves the threshold at which
            ' compaction starts to apply.
            UpperPressure = 800 + ((JunkTemperature - 1) / (JunkTemperature * ShrinkageFactor))
            If Pressure > UpperPressure Then
                CompactionCorrection = JunkTemperature * (Avalue - (Avalue * ShrinkageFactor * (Pressure - 800)))
            Else
                CompactionCorrection = Avalue
            End If
        Else
            CompactionCorrection = Avalue
        End If
        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:CompactionCorrection: " & Err.Description)
    End Function

    ''' <summary>
    ''' Arrhenius-style correction from the 25 C reference: exp(factor * (1/298.15 - 1/(T+273.15))).
    ''' It equals 1 at 25 C; at 35 C with a factor of 3000 it gives exp(3000*0.0001088) = 1.386.
    ''' </summary>
    Private Function temperature_correction_factor(ByRef temperature As Double) As Double
        'Corrects membrane permeability from the 25 degree C reference temperature.
        Const Tinv As Double = 0.0033540164346805303 '1 / 298.15 K
        On Error GoTo ErrorHandler

        ' Above 25 C the high-temperature coefficient applies, and at or below 25 C the low one.
        If temperature > 25 Then
            temperature_correction_factor = Math.Exp(eMembrane.A_TCF_Factor_Hi * (Tinv - (1 / (temperature + 273.15))))
        Else
            temperature_correction_factor = Math.Exp(eMembrane.A_TCF_Factor_Lo * (Tinv - (1 / (temperature + 273.15))))
        End If

        Exit Function
ErrorHandler:
        EH.colMsg.Add("*Exception in Element:temperature_correction_factor: " & Err.Description)
    End Function
End Class
