Option Explicit On
Imports System.Math
''' <summary>
''' Solver state lives in module-level arrays, so only one membrane calculation can run at a time.
''' Arrays hold NumIonsMax + 1 entries (indices 0 to 20), and only the first NumIonsNotZero are
''' used.
''' </summary>
Module ComplexIonicCalc

    ''' <summary>
    ''' Set only by FindConvergence after 1000 outer iterations; nothing in this module clears it.
    ''' </summary>
    Public bAbort As Boolean        'Flag telling the calcs whether or not to terminate due to error.

    ''' <summary>
    ''' Globals and arrays declared here
    ''' </summary>
    Private Const RequiredConvergence As Double = 0.001  ' per cent convergennce required
    ''' <summary>
    ''' Floor applied wherever a concentration would fall below zero during the search or the
    ''' integration.
    ''' </summary>
    Private Const NominalZeroConcentration As Double = 0.0000001  'default zero concentration
    ''' <summary>
    ''' With 25 steps, one full integration step is 1/25 = 0.04 of the path.
    ''' </summary>
    Private Const IntegrationSteps As Short = 25
    Private Const NumIonsMax As Short = 20
    Private Cm(NumIonsMax) As Double    'Concentration at surface
    Private Cf(NumIonsMax) As Double    'Concentration in bulk
    Private Cp(NumIonsMax) As Double    'Concentration in permeate
    ''' <summary>
    ''' The caller fills CfEnter, Dm, Charge, Area and PolarTempExp3 before MembCalc2Flux. CfEnter
    ''' and Dm entries must be nonzero, because residuals divide by CfEnter and the flux term
    ''' divides by Dm.
    ''' </summary>
    Public CfEnter(NumIonsMax) As Double  'Concentration in bulk entering membrane
    Private DiffCp(NumIonsMax) As Double    'difference in permeate concentrations between iterations
    Private NumIonsNotZero As Integer                  'Number of non-zero ions supplied with concentrations
    Public CpTemp(NumIonsMax) As Double    'Concentration in permeate fef. intermediate
    Public Dm(NumIonsMax) As Double     'membrane surface diffusion constant
    Private LastCalcCp(NumIonsMax) As Double    'Last feed permeate concentations
    Private Flux As Double              'Water flux to permeate
    Private flow As Double
    Public Charge(NumIonsMax) As Double   'ion charge
    Public Area As Double       'membrane area filtration
    Public DiffConst(NumIonsMax) As Double  'ion diffusion constants
    Public PolarTempExp3(NumIonsMax) As Double  'Concentration polarization temperature x exponent

    ''' <summary>
    ''' Solves permeate concentrations for Count ions at the given feed flow and water flux. A Count
    ''' of 0 or less does nothing. Results come back in CpTemp and LastCalcCp.
    ''' </summary>
    Public Sub MembCalc2Flux(ByVal Count As Short, ByVal FlowIn As Double, ByVal FluxIn As Double)
        Dim bSaveIonSize As Boolean
        Dim i As Short
        On Error GoTo ErrHandler
        If Count <= 0 Then
        Else
            bSaveIonSize = True
            ' A different ion count means LastCalcCp belongs to another ion set, so only CpTemp
            ' seeds the solve.
            If Count <> NumIonsNotZero Then bSaveIonSize = False
            NumIonsNotZero = Count
            flow = FlowIn
            Flux = FluxIn

            For i = 0 To (NumIonsNotZero - 1)
                Cf(i) = CfEnter(i)
            Next

            Call CorrectImbalance(Cf)

            'Populate our initial working values of Cp.
            If bSaveIonSize Then
                'Use the previous valid values of Cp.
                Call AssignBestCp(LastCalcCp, CpTemp)
            Else
                ' Use the current permeate concentration (Cp) from the previous stage as the first guess.
                For i = 0 To (NumIonsNotZero - 1)
                    Cp(i) = CpTemp(i)
                Next
            End If

            Call FindConvergence()

            For i = 0 To (NumIonsNotZero - 1)
                CpTemp(i) = Cp(i)
                LastCalcCp(i) = Cp(i)
            Next
        End If

ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:MembCalc2Flux: " & Err.Description)
        GoTo ExitHere


    End Sub

    Public Sub AssignBestCp(ByRef CpGuess() As Double, ByRef CpTemp() As Double)
        On Error GoTo ErrHandler
        Dim i As Short
        ' OurFunction overwrites Cp while scoring each candidate, and both branches then copy the
        ' winner over it. On a tie CpTemp wins.
        If OurFunction(CpGuess) < OurFunction(CpTemp) Then
            For i = 0 To (NumIonsNotZero - 1)
                Cp(i) = CpGuess(i)
            Next
        Else
            For i = 0 To (NumIonsNotZero - 1)
                Cp(i) = CpTemp(i)
            Next
        End If

ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:AssignBestCp: " & Err.Description)
        GoTo ExitHere


    End Sub

    Public Sub FindConvergence()
        'Find the converged permeate concentrations.

        'Dimension the variables for the search
        Dim iTimeout, iNC As Integer
        Dim ActualConvergence, CurrentFunctionValue, TargetFunctionValue As Double
        Dim SumChange As Double
        Dim PrevCp(NumIonsMax) As Double
        Dim DeltaCp(NumIonsMax) As Double
        Dim A1, A2 As Double


        On Error GoTo ErrHandler
        ' Each pass runs one local solve, then a line search along the change that solve made.
        iTimeout = 0
        For iNC = 0 To (NumIonsNotZero - 1)
            PrevCp(iNC) = 0
        Next

        Do
            iTimeout = iTimeout + 1
            Call SolveMultiVariableCp(RequiredConvergence)

            ActualConvergence = 0
            For iNC = 0 To (NumIonsNotZero - 1)
                ' Relative change since the previous pass. For example, one ion moving 0.0004 with
                ' CfEnter 1 gives 0.0008, under the 0.001 target. On the first pass PrevCp is
                ' zero, so the whole Cp counts as change.
                ActualConvergence = ActualConvergence + Abs(2 * (Cp(iNC) - PrevCp(iNC)) / CfEnter(iNC))
                DeltaCp(iNC) = Cp(iNC) - PrevCp(iNC)
                PrevCp(iNC) = Cp(iNC)
            Next

            CurrentFunctionValue = OurFunction(Cp)

            TargetFunctionValue = 0
            A1 = 0
            ' TargetFunctionValue starts at 0, so at least one trial step is taken. Steps of 1, 2,
            ' 4... times DeltaCp are added while the residual does not rise. The first worse trial
            ' is undone and ends the search.
            Do While (TargetFunctionValue <= CurrentFunctionValue)
                For iNC = 0 To (NumIonsNotZero - 1)
                    PrevCp(iNC) = Cp(iNC)       'PrevCp has the next lowest guess for Cp
                    Cp(iNC) = Cp(iNC) + DeltaCp(iNC) * (2 ^ A1)
                    If Cp(iNC) < 0 Then Cp(iNC) = NominalZeroConcentration
                Next
                Call CorrectImbalance(Cp)
                TargetFunctionValue = OurFunction(Cp)
                If TargetFunctionValue > CurrentFunctionValue Then
                    For iNC = 0 To (NumIonsNotZero - 1)
                        Cp(iNC) = PrevCp(iNC)
                    Next
                Else
                    CurrentFunctionValue = TargetFunctionValue
                    A1 = A1 + 1
                End If
            Loop

            'Changed AND to OR, because entered sub with SumChange=0
        Loop Until ActualConvergence < RequiredConvergence Or iTimeout = 1000

        ' On timeout the last Cp stays in place and bAbort is raised for the caller.
        If iTimeout >= 1000 Then
            EH.colMsg.Add("Failed to converge in 1000 iterations in modComplexIonCalc:FindConvergence.")
            bAbort = True
        End If


ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("*Exception in modComplexIonCalc:FindConvergence: " & Err.Description)
        GoTo ExitHere


    End Sub

    ''' <summary>
    ''' Damped fixed-point search that steps Cp along DiffCp from IntegrateToPermeate. It hands off
    ''' to Amoeba if the residual is still above RequiredConvergence. The parameter shadows the
    ''' module constant of the same name.
    ''' </summary>
    Public Sub SolveMultiVariableCp(ByRef RequiredConvergence As Double)
        'Find Concentrations in Terms of Cp
        ' find the permeate rate flow

        'Dimension local variables
        Dim Cp0(NumIonsMax + 10) As Double
        Dim DiffCp0(NumIonsMax + 10) As Double
        Dim DeltaCp(NumIonsMax + 10) As Double
        Dim MinConvergence As Double
        Dim CountMessages As Boolean
        Dim CountDown As Boolean
        Dim csize As Double
        Dim iC As Short
        Dim iTest As Integer
        Dim csizemin As Short
        Dim jC As Short
        Dim CpMatrix(NumIonsMax + 11, NumIonsMax + 10) As Double
        Dim ConvMatrix(NumIonsMax + 11) As Double
        Dim MatrixSize As Integer
        Dim SumChange As Double
        Dim iCountMatrix As Long
        Dim StepScale As Double
        Dim iBest As Integer


        On Error GoTo ErrHandler

        Call CorrectImbalance(Cp)
        Call IntegrateToPermeate()

        SumChange = 0

        iCountMatrix = 0


        MatrixSize = NumIonsNotZero
        For iC = 0 To (NumIonsNotZero - 1)
            If Cp(iC) < NominalZeroConcentration Then
                Cp(iC) = NominalZeroConcentration
            End If
            Cp0(iC) = Cp(iC)                'current value of conc. in permeate
            ' Row MatrixSize of CpMatrix holds the best point so far. Rows 0 to N-1 are filled
            ' below as perturbed vertices, giving Amoeba N + 1 simplex points.
            CpMatrix(MatrixSize, iC) = Cp(iC)
            DeltaCp(iC) = DiffCp(iC)       'change in permeate concentration for the nth ion
            SumChange = SumChange + Abs(DeltaCp(iC)) / CfEnter(iC)
        Next
        ConvMatrix(MatrixSize) = SumChange

        CountMessages = False
        ' The step fraction is 1/2^iTest and starts at 1/2. A rejected trial halves it; an
        ' accepted one doubles it only while iTest is above 2.
        iTest = 1
        Do Until CountMessages = True
            For iC = 0 To (NumIonsNotZero - 1)

                ' calc conc in permeate using half method
                Cp(iC) = Cp0(iC) + DeltaCp(iC) / Pow(2, iTest)


                'if conc in permeate is less than 0 try again
                If Cp(iC) < 0 Then
                    ' Scales the whole step so this ion lands exactly on NominalZeroConcentration.
                    ' Only ions up to iC are recomputed here; later ions use the scaled step in
                    ' their own pass.
                    StepScale = (NominalZeroConcentration - Cp0(iC)) / (DeltaCp(iC) / Pow(2, iTest))
                    For jC = 0 To (NumIonsNotZero - 1)
                        DeltaCp(jC) = DeltaCp(jC) * StepScale
                    Next
                    For jC = 0 To iC
                        Cp(jC) = Cp0(jC) + DeltaCp(jC) / Pow(2, iTest)
                    Next
                End If

                'if change in permeate concentration is greater than 3 times try again
                If Cp(iC) > Cp0(iC) * 3 Then
                    ' Shrinks the whole step when this ion would exceed three times its starting
                    ' value. Ions are recomputed the same way as above.
                    StepScale = 3 * Cp0(iC) / DeltaCp(iC) / Pow(2, iTest)
                    For jC = 0 To (NumIonsNotZero - 1)
                        DeltaCp(jC) = DeltaCp(jC) * StepScale
                    Next
                    For jC = 0 To iC
                        Cp(jC) = Cp0(jC) + DeltaCp(jC) / Pow(2, iTest)
                    Next
                End If
            Next
            ' if the guess has been averaged too many times abort
            If iTest > 10 Then CountMessages = True
            ' The loop ends after more than 100 accepted steps, once iTest passes 10 (1/2048 of
            ' the residual), or when the residual drops below target. The current trial is still
            ' evaluated first.
            If iCountMatrix > 100 Then CountMessages = True
            Call CorrectImbalance(Cp)
            Call IntegrateToPermeate()
            csize = 0
            For iC = 0 To (NumIonsNotZero - 1)
                csize = csize + Abs(DiffCp(iC)) / CfEnter(iC)
            Next
            ' Only a strictly lower residual is accepted. The new point becomes the base, and its
            ' DiffCp becomes the next direction.
            If csize < SumChange Then
                iCountMatrix = iCountMatrix + 1
                SumChange = csize
                For iC = 0 To (NumIonsNotZero - 1)
                    Cp0(iC) = Cp(iC)
                    DeltaCp(iC) = DiffCp(iC)
                    CpMatrix(MatrixSize, iC) = Cp(iC)
                Next
                ConvMatrix(MatrixSize) = SumChange
                If iTest > 2 Then iTest = iTest - 1
                If SumChange < RequiredConvergence Then CountMessages = True
            Else
                iTest = iTest + 1
            End If
        Loop

        'find convergence condition
        'uses amoeba nms

        If SumChange > RequiredConvergence Then
            For iC = 0 To (NumIonsNotZero - 1)
                For jC = 0 To (NumIonsNotZero - 1)
                    Cp(jC) = Cp0(jC)
                Next
                ' Each vertex moves one ion, by half its pending step. When that step is
                ' relatively tiny, the ion moves by RequiredConvergence of its value instead, e.g.
                ' 0.5 becomes 0.5005, so vertices never coincide.
                If Abs(DeltaCp(iC) / Cp0(iC)) > RequiredConvergence Then
                    Cp(iC) = Cp0(iC) + 0.5 * DeltaCp(iC)

                    If Cp(iC) < NominalZeroConcentration Then Cp(iC) = NominalZeroConcentration
                Else
                    Cp(iC) = Cp0(iC) + Abs(Cp0(iC) * RequiredConvergence)
                End If
                Call CorrectImbalance(Cp)
                Call IntegrateToPermeate()
                MinConvergence = 0
                For jC = 0 To (NumIonsNotZero - 1)
                    CpMatrix(iC, jC) = Cp(jC)
                    MinConvergence = MinConvergence + Abs(DiffCp(jC)) / CfEnter(jC)
                Next
                ConvMatrix(iC) = MinConvergence

            Next

            Call Amoeba(CpMatrix, ConvMatrix, CShort(NumIonsNotZero), RequiredConvergence)
            iBest = MatrixSize
            For iC = 0 To (NumIonsNotZero - 1)
                If ConvMatrix(iC) < ConvMatrix(iBest) Then iBest = iC
            Next
            For iC = 0 To (NumIonsNotZero - 1)
                Cp(iC) = CpMatrix(iBest, iC)
            Next
        End If

ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:SolveMultiVariableCp: " & Err.Description)
        GoTo ExitHere


    End Sub


    ''' <summary>
    ''' Downhill simplex minimisation of OurFunction. P holds Ndim + 1 vertices as rows with ion
    ''' concentrations as columns, and Y holds their residuals. Ndim must be at least 1 because Y(0)
    ''' and Y(1) are read. It stops when twice the gap between worst and best residual is below
    ''' Ftol, or when NFunk reaches 50.
    ''' </summary>
    Public Sub Amoeba(ByRef P(,) As Double, ByRef Y() As Double, ByVal Ndim As Short, ByVal Ftol As Double)
        'Functions used:
        'Amotry
        'OurFunction

        Dim iC, iCp, ILo, INhi As Short
        Dim ISum As Short
        Dim NFunk As Double
        Dim MPTS, IHi As Short
        Dim RTOL, DUMMY, YNEW, YLO, YNHI As Double
        Dim tempcalc As Double
        Dim PSum(NumIonsMax + 10) As Double

        On Error GoTo ErrHandler

        'set size of sum
        ISum = CShort(Ndim + 1)

        ' NFunk counts expansion and contraction trials plus Ndim per shrink; the reflection trial
        ' is not counted.
        NFunk = 0.0#
        'sum non-zero ions columns
        For iC = 0 To (Ndim - 1)
            ' PSum holds column sums over all vertices, which Amotry uses to form the centroid.
            DUMMY = 0.0#
            For iCp = 0 To (ISum - 1)
                DUMMY = DUMMY + P(iCp, iC)
            Next
            PSum(iC) = DUMMY
        Next


nexttry:

        'series of program steps to find ihi, ilo and inhi in the following block
        ILo = 0
        If (Y(0) > Y(1)) Then
            IHi = 0
            INhi = 1
        Else
            IHi = 1
            INhi = 0
        End If
        For iCp = 0 To ISum - 1
            If (Y(iCp) < Y(ILo)) Then ILo = iCp
            If (Y(iCp) > Y(IHi)) Then
                INhi = IHi
                IHi = iCp
            ElseIf (Y(iCp) > Y(INhi)) Then
                If (iCp <> IHi) Then
                    INhi = iCp
                End If
            End If
        Next
        ' now find convergence and exit if no loop required
        RTOL = 2.0 * Abs(Y(IHi) - Y(ILo))

        ' if the sum of errors is less than the requested function concentration, we are done.
        If (RTOL < Ftol) Then Exit Sub

        If (NFunk >= 50) Then Exit Sub

        DUMMY = -1#
        ' Reflect the worst vertex through the centroid of the others.
        YNEW = Amotry(P, Y, PSum, Ndim, IHi, DUMMY)

        'if good reflection, then try the reflection for a better point.
        If (YNEW <= Y(ILo)) Then
            DUMMY = 2.0

            'if improved point then try for  another  not reflected 0 x over the face of the simplex
            YNEW = Amotry(P, Y, PSum, Ndim, IHi, DUMMY)
            NFunk = NFunk + 1
        Else
            'i.e is not less than ylo
            YLO = Y(IHi)
            ' YLO holds the worst residual after the reflection. A contraction that fails to beat
            ' it shrinks every vertex halfway toward the best one.
            DUMMY = 0.5
            'if the values since the max are still lower than the lowest, then contract the system by 1/2
            YNEW = Amotry(P, Y, PSum, Ndim, IHi, DUMMY)
            'yNew is the error of the midpoint between high and low points.  If yNew<yLo it is the new lowest point and
            NFunk = NFunk + 1
            If (YNEW >= YLO) Then
                'yNew is the new lowest point and
                'this contraction is supposed to be adjusted so that it will not take as many steps
                'that is, it is OK to go down from the present value by 1/2
                For iCp = 0 To (ISum - 1)
                    If (iCp <> ILo) Then
                        For iC = 0 To (Ndim - 1)
                            ' PSum doubles as scratch for each midpoint, so the column sums are
                            ' rebuilt after the shrink.
                            PSum(iC) = 0.5 * (P(iCp, iC) + P(ILo, iC))
                            P(iCp, iC) = PSum(iC)
                        Next
                        Y(iCp) = OurFunction(PSum)
                    End If
                Next
                NFunk = NFunk + Ndim
                For iC = 0 To (Ndim - 1)
                    tempcalc = 0.0#
                    For iCp = 0 To (ISum - 1)
                        tempcalc = tempcalc + P(iCp, iC)
                    Next
                    PSum(iC) = tempcalc
                Next
            End If
        End If
        GoTo nexttry

ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:Amoeba: " & Err.Description)
        GoTo ExitHere
    End Sub

    ''' <summary>
    ''' Tries a point on the line from the worst vertex through the centroid of the others: Fac -1
    ''' reflects, 2 extends, 0.5 goes halfway. Example with Ndim 1, vertices 3 and 4, worst 4: Sum
    ''' 7, Fac1 2, Fac2 3, Ptry 14 - 12 = 2. The worst vertex is replaced only if the trial scores
    ''' lower.
    ''' </summary>
    Public Function Amotry(ByRef P(,) As Double, ByRef Y() As Double, ByRef Sum() As Double, ByVal Ndim As Short, ByVal Ihi As Short, ByRef Fac As Double) As Double
        Dim iC As Short
        Dim Fac1, Fac2 As Double
        Dim Test As Double
        Dim Ptry(NumIonsMax + 10) As Double

        On Error GoTo ErrHandler

        Fac1 = (1.0# - Fac) / Ndim
        Fac2 = Fac1 - Fac
        For iC = 0 To (Ndim - 1)
            Ptry(iC) = Sum(iC) * Fac1 - P(Ihi, iC) * Fac2
            If Ptry(iC) < 0.0# Then Ptry(iC) = NominalZeroConcentration
        Next
        ' The stored vertex is the charge-balanced trial, not the raw one.
        Call CorrectImbalance(Ptry)
        Test = OurFunction(Ptry)

        If (Test < Y(Ihi)) Then
            Y(Ihi) = Test
            For iC = 0 To (Ndim - 1)
                Sum(iC) = Sum(iC) + Ptry(iC) - P(Ihi, iC)
                P(Ihi, iC) = Ptry(iC)
            Next
        End If
        Amotry = Test

ExitHere:
        Exit Function
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:Amotry: " & Err.Description)
        GoTo ExitHere
    End Function


    ''' <summary>
    ''' Residual of a trial: the sum of |Cm - Cp| / CfEnter after integrating. Afterwards Cp and
    ''' DiffCp hold the trial's values. Example: CfEnter 10 and 20 with DiffCp 0.01 and -0.04 give
    ''' 0.001 + 0.002 = 0.003.
    ''' </summary>
    Public Function OurFunction(ByRef CpTrialValues() As Double) As Double
        Dim iC As Short
        Dim Sum As Double

        On Error GoTo ErrHandler
        For iC = 0 To (NumIonsNotZero - 1)
            Cp(iC) = CpTrialValues(iC)
        Next
        Call IntegrateToPermeate()
        Sum = 0
        For iC = 0 To (NumIonsNotZero - 1)
            Sum = Sum + Abs(DiffCp(iC)) / CfEnter(iC)
        Next
        OurFunction = Sum

ExitHere:
        Exit Function
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:OurFunction: " & Err.Description)
        GoTo ExitHere


    End Function


    ''' <summary>
    ''' Bulk Cf is a mass balance with half the permeate withdrawn: (flow*CfEnter -
    ''' Flux*Area*Cp/2)/(flow - Flux*Area/2). For example, flow 10, Flux*Area 2, CfEnter 100 and Cp
    ''' 5 give 995/9, about 110.6. flow must exceed Flux*Area/2.
    ''' </summary>
    Public Sub IntegrateToPermeate()
        ' This routine integrates the flux from the face of the membrane to the permeate so the change in concentration over that space can be evaluated.
        Dim sum1 As Double
        Dim sum2 As Double
        Dim delta As Double
        Dim StepCount As Double
        Dim iT As Integer
        Dim iC As Short
        Dim iCk As Short
        Dim DeltaCk As Double
        Dim ExitValue As Double
        Dim TimeValue As Double

        On Error GoTo ErrHandler
        StepCount = IntegrationSteps
        ' The first loop adds steps from delta/2048 up to delta/4, about 0.5 delta in all. The
        ' middle loop adds 23 full steps. The last loop adds delta down to delta/512, about 2
        ' delta.
        delta = 1 / StepCount
        '******************************** Rectangular Second Order Calculation ************************************
        'Variables:  iT>> Iteration counter for the integration steps.
        '            iC>>Iteration counter for the ion calculations.
        For iC = 0 To (NumIonsNotZero - 1)
            'Estimate the concentration in the bulk on the membrane surface and to calculate the concentration gradient effect and temperature effect.
            Cf(iC) = (flow * CfEnter(iC) - Flux * Area * Cp(iC) / 2) / (flow - Flux * Area / 2)
            ' A negative bulk value falls back to half of CfEnter, and Cp is recomputed from it.
            If Cf(iC) < 0 Then
                Cf(iC) = CfEnter(iC) / 2
                Cp(iC) = CfEnter(iC) / 2 * (flow + Flux * Area / 2) / (Flux * Area / 2)
            End If
            TimeValue = Cp(iC) / Cf(iC) + PolarTempExp3(iC) * (Cf(iC) - Cp(iC)) / Cf(iC)
            ' The polarization factor is floored at 1, so the surface concentration Cm never
            ' starts below the bulk.
            If TimeValue < 1 Then
                TimeValue = 1
            End If
            Cm(iC) = Cf(iC) * TimeValue 'correction
        Next

        Call CorrectImbalance(Cm)

        'The 'iT' loops:: the first and last loops run 10 times with step sizes scaled by powers of 2,
        '                 the middle loop runs the remaining full integration steps.

        For iT = 0 To 9
            sum1 = 0
            sum2 = 0
            For iCk = 0 To (NumIonsNotZero - 1)
                sum1 = sum1 + Charge(iCk) * Charge(iCk) * Cm(iCk)
                sum2 = sum2 + Charge(iCk) * Flux * -Cp(iCk) / Dm(iCk)
            Next
            ' ExitValue makes the sum of Charge * DeltaCk zero, so before the zero floor each step
            ' keeps the charge balance of Cm. sum1 must be nonzero, so at least one charged ion
            ' needs nonzero Cm.
            ExitValue = sum2 / sum1
            For iC = 0 To (NumIonsNotZero - 1)
                DeltaCk = Flux * -Cp(iC) / Dm(iC) - Charge(iC) * Cm(iC) * ExitValue
                Cm(iC) = Cm(iC) + DeltaCk * (delta / 2 ^ (11 - iT))
                If Cm(iC) < 0 Then Cm(iC) = NominalZeroConcentration
            Next
        Next iT
        For iT = 2 To StepCount - 1
            sum1 = 0
            sum2 = 0
            For iCk = 0 To NumIonsNotZero - 1
                sum1 = sum1 + Charge(iCk) * Charge(iCk) * Cm(iCk)
                sum2 = sum2 + Charge(iCk) * Flux * -Cp(iCk) / Dm(iCk)
            Next iCk
            ExitValue = sum2 / sum1
            For iC = 0 To (NumIonsNotZero - 1)
                DeltaCk = Flux * -Cp(iC) / Dm(iC) - Charge(iC) * Cm(iC) * ExitValue
                Cm(iC) = Cm(iC) + DeltaCk * delta
                If Cm(iC) < 0 Then Cm(iC) = NominalZeroConcentration
            Next
        Next
        For iT = 0 To 9
            sum1 = 0
            sum2 = 0
            For iCk = 0 To (NumIonsNotZero - 1)
                sum1 = sum1 + Charge(iCk) * Charge(iCk) * Cm(iCk)
                sum2 = sum2 + Charge(iCk) * Flux * -Cp(iCk) / Dm(iCk)
            Next iCk
            ExitValue = sum2 / sum1

            For iC = 0 To (NumIonsNotZero - 1)
                DeltaCk = Flux * -Cp(iC) / Dm(iC) - Charge(iC) * Cm(iC) * ExitValue
                Cm(iC) = Cm(iC) + DeltaCk * (delta / 2 ^ iT)
                If Cm(iC) < 0 Then Cm(iC) = NominalZeroConcentration
            Next iC
        Next iT
        For iT = 0 To (NumIonsNotZero - 1)
            ' Residual: Cm reached at the permeate face minus the assumed Cp. Zero means the guess
            ' is self-consistent.
            DiffCp(iT) = Cm(iT) - Cp(iT)
        Next iT


ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:IntegrateToPermeate: " & Err.Description)
        GoTo ExitHere
    End Sub

    ''' <summary>
    ''' Rescales cation and anion totals so they meet at their mean. Example: cation charge 1.2 and
    ''' anion -1.0 give percent = 2*0.2/2.2, about 0.182, and both totals become 1.1. Neutral ions
    ''' are unchanged. With only cations or only anions present, percent is 2 or -2 and every
    ''' charged ion is halved.
    ''' </summary>
    Public Sub CorrectImbalance(ByRef ctemp() As Double)
        ' Determines the percentage of charge imbalance for each stream
        Dim iC As Short
        Dim percent As Double

        On Error GoTo ErrHandler
        percent = GetChargeImbalance(ctemp)

        For iC = 0 To (NumIonsNotZero - 1)

            Select Case Charge(iC)

                Case Is < 0
                    ctemp(iC) = ctemp(iC) / (1 - percent / 2)
                Case Is > 0
                    ctemp(iC) = ctemp(iC) / (1 + percent / 2)
                Case Else

            End Select
        Next iC

ExitHere:
        Exit Sub
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:CorrectImbalance: " & Err.Description)
        GoTo ExitHere
    End Sub

    ''' <summary>
    ''' Negative entries in ctemp are set to 0 as a side effect. anion sums to a negative value, so
    ''' cation - anion is the total charge magnitude and the result lies from -2 to 2. With no
    ''' charged ions the result is 0.
    ''' </summary>
    Public Function GetChargeImbalance(ByRef ctemp() As Double) As Double
        ' This sub was used to correct any charge imbalance on the current
        ' stream.  RoSA did that automatically.

        Dim iC As Short
        Dim anion As Double
        Dim cation As Double

        On Error GoTo ErrHandler
        anion = 0
        cation = 0
        For iC = 0 To (NumIonsNotZero - 1)
            If ctemp(iC) < 0 Then
                ctemp(iC) = 0
            End If
            Select Case Charge(iC)


                Case Is < 0
                    anion = anion + Charge(iC) * ctemp(iC)
                Case Is > 0
                    cation = cation + Charge(iC) * ctemp(iC)
            End Select
        Next iC
        If (cation - anion) > 0 Then
            GetChargeImbalance = (2 * (cation + anion) / (cation - anion))
        Else
            GetChargeImbalance = 0
        End If

ExitHere:
        Exit Function
ErrHandler:
        EH.colMsg.Add("modComplexIonCalc:GetChargeImbalance: " & Err.Description)
        GoTo ExitHere
    End Function


End Module
