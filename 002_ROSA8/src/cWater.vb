Option Strict Off
Option Explicit On
''' <summary>
''' One water of the program: a feed, the mixed feed, the adjusted feed, a permeate, concentrate or
''' recycle stream. Quantities carry their unit (cQty); the solutes are the config database's
''' component list (cSolute in Impurities, filled by cROSAMain.GetWaterImpurityDataXML), found by
''' Short_Name through fdSoluteIndex. Concentration is mg/l, Equiv_Conc meq/l and Balance_Conc the
''' mg/l after charge balancing with the balance ions. Carbonate and borate speciation and the
''' ionic strength follow the calculation engine (RosaCalcEngine2 Stream: Rebalance, pKaH2CO3,
''' pKaHCO3, pKaB, osmotic_pressure); H2CO3 holds the dissolved CO2, Equi_CO2 the same in mmol/l.
''' </summary>
Public Class cWater

    Public Enum CalBase
        IonicConc
    End Enum

    ''' <summary>
    ''' What CalcGasEquilibrium solves: CO3 from HCO3, HCO3 from CO3, or the equilibrium CO2.
    ''' </summary>
    Public Enum CalEquilibrium
        calCO3
        calHCO3
        calCOO
    End Enum

    Private mvarOwner As String
    Private mvarID As Short
    Private mvarFlow As New cQty
    Private mvarPressure As New cQty
    Private mvarTemperature As New cQty
    Private mvarTDS As New cQty
    Private mvarOsmoticPressure As New cQty
    Private mvarpH As Double
    Private mvarImpurities As New colSolutes
    Private mvarSaturatedChems As New colSolutes
    Private mvarWarnings As New Collection
    Private mvarEqui_CO2 As Double
    Private mvarIonStrength As Double
    Private mvarLsi As Double
    Private mvarStiffDavis As Double
    Private mvarAddBalanceIon As Double
    Private mvarWater_Type As String = ""
    Private mvarWater_Type_ID As Short
    Private mvarFeedNum As Short
    Private mvarFeeding_Fraction As Double
    Private mvarSolute_Count As Short

    ''' <summary>
    ''' sOwner names the creator (for example "cROSAProjItem:WaterFed"); the solute list starts
    ''' empty.
    ''' </summary>
    Public Sub New(ByVal sOwner As String)
        mvarOwner = sOwner
    End Sub

#Region "Get Set"
    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property

    Public ReadOnly Property Flow() As cQty
        Get
            Flow = mvarFlow
        End Get
    End Property

    Public ReadOnly Property Pressure() As cQty
        Get
            Pressure = mvarPressure
        End Get
    End Property

    Public ReadOnly Property Temperature() As cQty
        Get
            Temperature = mvarTemperature
        End Get
    End Property

    Public ReadOnly Property OsmoticPressure() As cQty
        Get
            OsmoticPressure = mvarOsmoticPressure
        End Get
    End Property

    ''' <summary>
    ''' The callers set TDS.Value to 0 to have it worked out again: a zero value is replaced on
    ''' read by the sum of the solute concentrations (dissolved CO2, H2CO3, not counted). A water
    ''' without solutes keeps what was entered.
    ''' </summary>
    Public ReadOnly Property TDS() As cQty
        Get
            If mvarTDS.Value = 0 Then mvarTDS.Value = priSumConc()
            TDS = mvarTDS
        End Get
    End Property

    Public Property pH() As Double
        Get
            pH = mvarpH
        End Get
        Set(ByVal Value As Double)
            mvarpH = Value
        End Set
    End Property

    Public ReadOnly Property Impurities() As colSolutes
        Get
            Impurities = mvarImpurities
        End Get
    End Property

    Public ReadOnly Property SaturatedChems() As colSolutes
        Get
            SaturatedChems = mvarSaturatedChems
        End Get
    End Property

    Public ReadOnly Property Warnings() As Collection
        Get
            Warnings = mvarWarnings
        End Get
    End Property

    ''' <summary>
    ''' Equilibrium CO2 in mmol/l (the screens and reports show Equi_CO2 * 44 as mg/l).
    ''' </summary>
    Public Property Equi_CO2() As Double
        Get
            Equi_CO2 = mvarEqui_CO2
        End Get
        Set(ByVal Value As Double)
            mvarEqui_CO2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Ionic strength (molal). Like TDS, a zero value is worked out from the solutes on read.
    ''' </summary>
    Public Property IonStrength() As Double
        Get
            If mvarIonStrength = 0 Then mvarIonStrength = priIonStrength()
            IonStrength = mvarIonStrength
        End Get
        Set(ByVal Value As Double)
            mvarIonStrength = Value
        End Set
    End Property

    Public Property Lsi() As Double
        Get
            Lsi = mvarLsi
        End Get
        Set(ByVal Value As Double)
            mvarLsi = Value
        End Set
    End Property

    Public Property StiffDavis() As Double
        Get
            StiffDavis = mvarStiffDavis
        End Get
        Set(ByVal Value As Double)
            mvarStiffDavis = Value
        End Set
    End Property

    ''' <summary>
    ''' mg/l of balance ion added by the last charge balance: negative for the cation, positive
    ''' for the anion, 0 when nothing was added.
    ''' </summary>
    Public ReadOnly Property AddBalanceIon() As Double
        Get
            AddBalanceIon = mvarAddBalanceIon
        End Get
    End Property

    Public Property Water_Type() As String
        Get
            Water_Type = mvarWater_Type
        End Get
        Set(ByVal Value As String)
            mvarWater_Type = Value
        End Set
    End Property

    Public Property Water_Type_ID() As Short
        Get
            Water_Type_ID = mvarWater_Type_ID
        End Get
        Set(ByVal Value As Short)
            mvarWater_Type_ID = Value
        End Set
    End Property

    Public Property FeedNum() As Short
        Get
            FeedNum = mvarFeedNum
        End Get
        Set(ByVal Value As Short)
            mvarFeedNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Share of this feed in the mixed feed, 0 to 1.
    ''' </summary>
    Public Property Feeding_Fraction() As Double
        Get
            Feeding_Fraction = mvarFeeding_Fraction
        End Get
        Set(ByVal Value As Double)
            mvarFeeding_Fraction = Value
        End Set
    End Property

    Public Property Solute_Count() As Short
        Get
            Solute_Count = mvarSolute_Count
        End Get
        Set(ByVal Value As Short)
            mvarSolute_Count = Value
        End Set
    End Property

    ''' <summary>
    ''' Sum of the cations in meq/l, from the concentrations as entered.
    ''' </summary>
    Public ReadOnly Property TotalCations() As Double
        Get
            Dim oS As cSolute
            For Each oS In mvarImpurities
                If oS.Component.Charge > 0 Then TotalCations = TotalCations + priMeq(oS, oS.Concentration.Value)
            Next
        End Get
    End Property

    ''' <summary>
    ''' Sum of the anions in meq/l (a positive number), from the concentrations as entered.
    ''' </summary>
    Public ReadOnly Property TotalAnions() As Double
        Get
            Dim oS As cSolute
            For Each oS In mvarImpurities
                If oS.Component.Charge < 0 Then TotalAnions = TotalAnions + priMeq(oS, oS.Concentration.Value)
            Next
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Position (from 1) of the solute whose Short_Name matches sName, ignoring case and outer
    ''' blanks; 0 when there is none.
    ''' </summary>
    Public Function fdSoluteIndex(ByVal sName As Object) As Short
        Dim i As Short
        For i = 1 To mvarImpurities.Count
            If UCase(Trim(mvarImpurities(i).Component.Short_Name)) = UCase(Trim(CStr(sName))) Then
                Return i
            End If
        Next i
        Return 0
    End Function

    ''' <summary>
    ''' Equiv_Conc (meq/l) of every solute from its concentration: mg/l / WM * |charge|, so 100
    ''' mg/l Ca (40.08, 2+) gives 4.99. Neutral solutes get 0.
    ''' </summary>
    Public Sub CalEquivConc()
        Dim oS As cSolute
        For Each oS In mvarImpurities
            oS.Equiv_Conc.Value = priMeq(oS, oS.Concentration.Value)
        Next
    End Sub

    ''' <summary>
    ''' Balance_Conc of every solute is its concentration, with the charge gap closed by the
    ''' balance anion sAn (more cations) or cation sCat (more anions). Example: Na 100 (4.35 meq)
    ''' and Cl 100 (2.82 meq) balanced with Na/Cl add 1.53 meq Cl = 54.2 mg/l. A blank or unknown
    ''' ion adds nothing. Equiv_Conc is brought up to date as well.
    ''' </summary>
    Public Sub CalBalancedConc(ByVal Base As CalBase, ByVal sCat As String, ByVal sAn As String)
        priBalance(sCat, sAn, "cWater:CalBalancedConc")
    End Sub

    Public Sub CalBalanceIonConc(ByVal sCat As String, ByVal sAn As String, ByVal sFrom As String)
        priBalance(sCat, sAn, "cWater:CalBalanceIonConc from " & sFrom)
    End Sub

    Private Sub priBalance(ByVal sCat As String, ByVal sAn As String, ByVal sFrom As String)
        On Error GoTo eh
        Dim oS As cSolute
        Dim dGap, dAdd As Double
        Dim i As Short

        mvarAddBalanceIon = 0
        For Each oS In mvarImpurities
            oS.Balance_Conc.Value = oS.Concentration.Value
            dGap = dGap + Math.Sign(oS.Component.Charge) * priMeq(oS, oS.Concentration.Value)
        Next

        ' dGap is cations minus anions in meq/l; the added ion's mg/l is meq * WM / |charge|.
        If dGap > 0 Then
            i = fdSoluteIndex(sAn)
            If i > 0 Then
                If mvarImpurities(i).Component.Charge < 0 Then
                    dAdd = dGap * mvarImpurities(i).Component.WM.Value / Math.Abs(mvarImpurities(i).Component.Charge)
                    mvarImpurities(i).Balance_Conc.Value = mvarImpurities(i).Balance_Conc.Value + dAdd
                    mvarAddBalanceIon = dAdd
                End If
            End If
        ElseIf dGap < 0 Then
            i = fdSoluteIndex(sCat)
            If i > 0 Then
                If mvarImpurities(i).Component.Charge > 0 Then
                    dAdd = -dGap * mvarImpurities(i).Component.WM.Value / mvarImpurities(i).Component.Charge
                    mvarImpurities(i).Balance_Conc.Value = mvarImpurities(i).Balance_Conc.Value + dAdd
                    mvarAddBalanceIon = -dAdd
                End If
            End If
        End If

        CalEquivConc()
        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), sFrom)
    End Sub

    ''' <summary>
    ''' OH (mg/l) from pH: 10^(pH - 14) mol/l, so pH 9 gives 0.17 mg/l.
    ''' </summary>
    Public Sub CalOHonPH()
        Dim i As Short
        i = fdSoluteIndex("OH")
        If i > 0 Then
            mvarImpurities(i).Concentration.Value = 10 ^ (mvarpH - 14) * mvarImpurities(i).Component.WM.Value * 1000
        End If
    End Sub

    ''' <summary>
    ''' Carbonate equilibrium at the water's pH with the engine's apparent constants K1 (H2CO3)
    ''' and K2 (HCO3): calCO3 sets CO3 = HCO3 * K2 / H and returns it (mg/l); calHCO3 sets HCO3 =
    ''' CO3 * H / K2 and returns it; calCOO returns the CO2 in mmol/l (HCO3 * H / K1, HCO3 taken
    ''' from CO3 when it is below its trace) and stores it in Equi_CO2. Each also sets H2CO3 (mg/l,
    ''' Concentration and Balance_Conc, as CO2 takes no part in the charge balance) to the CO2. A
    ''' computed CO3 or HCO3 is not set below its trace (dTraceCO3, dTraceHCO3). A water without
    ''' the carbonate solutes is left as it is and 0 returned. An error is returned in nErr (0
    ''' when none) and sErr.
    ''' </summary>
    Public Function CalcGasEquilibrium(ByVal Calc As CalEquilibrium, ByRef nErr As Integer, ByRef sErr As String, ByVal dTraceCO3 As Double, ByVal dTraceHCO3 As Double) As Double
        On Error GoTo eh
        Dim iCO3, iHCO3, iH2CO3 As Short
        Dim H, K1, K2, dCO3, dHCO3 As Double

        nErr = 0
        sErr = ""
        iCO3 = fdSoluteIndex("CO3")
        iHCO3 = fdSoluteIndex("HCO3")
        iH2CO3 = fdSoluteIndex("H2CO3")
        If iCO3 = 0 Or iHCO3 = 0 Then Exit Function

        H = 10 ^ -mvarpH
        K1 = 10 ^ -pKaH2CO3()
        K2 = 10 ^ -pKaHCO3()
        ' mol/l
        dCO3 = priMol(iCO3)
        dHCO3 = priMol(iHCO3)

        Select Case Calc
            Case CalEquilibrium.calCO3
                dCO3 = dHCO3 * K2 / H
                mvarImpurities(iCO3).Concentration.Value = Math.Max(dCO3 * priWM(iCO3) * 1000, dTraceCO3)
                CalcGasEquilibrium = mvarImpurities(iCO3).Concentration.Value
            Case CalEquilibrium.calHCO3
                dHCO3 = dCO3 * H / K2
                mvarImpurities(iHCO3).Concentration.Value = Math.Max(dHCO3 * priWM(iHCO3) * 1000, dTraceHCO3)
                CalcGasEquilibrium = mvarImpurities(iHCO3).Concentration.Value
            Case CalEquilibrium.calCOO
                If mvarImpurities(iHCO3).Concentration.Value <= dTraceHCO3 Then dHCO3 = dCO3 * H / K2
        End Select

        mvarEqui_CO2 = dHCO3 * H / K1 * 1000
        If Calc = CalEquilibrium.calCOO Then CalcGasEquilibrium = mvarEqui_CO2
        If iH2CO3 > 0 Then
            mvarImpurities(iH2CO3).Concentration.Value = mvarEqui_CO2 * priWM(iH2CO3)
            mvarImpurities(iH2CO3).Balance_Conc.Value = mvarImpurities(iH2CO3).Concentration.Value
        End If
        Exit Function
eh:
        nErr = Err.Number
        sErr = Err.Description
        RosaMain.EH.LogError(Err(), "cWater:CalcGasEquilibrium")
    End Function

    ''' <summary>
    ''' Sets CO3 and the CO2 (H2CO3, Equi_CO2) that go with the HCO3 at the water's pH, so that
    ''' the three carbonate species hold the water's total carbonate; with no HCO3 above its
    ''' trace, HCO3 and CO2 come from CO3 instead.
    ''' </summary>
    Public Sub BalanceCarbonates(ByVal sFrom As String)
        Dim nErr As Integer, sErr As String = ""
        Dim i As Short
        i = fdSoluteIndex("HCO3")
        If i = 0 Then Exit Sub
        If mvarImpurities(i).Concentration.Value > RosaMain.gdblTraceBicarbonate Then
            CalcGasEquilibrium(CalEquilibrium.calCO3, nErr, sErr, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
        Else
            CalcGasEquilibrium(CalEquilibrium.calHCO3, nErr, sErr, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
        End If
    End Sub

    ''' <summary>
    ''' Zeroes every solute's concentrations; the solute list and the stream data stay.
    ''' </summary>
    Public Sub ResetWaterConc()
        Dim oS As cSolute
        For Each oS In mvarImpurities
            oS.Concentration.Value = 0
            oS.Balance_Conc.Value = 0
            oS.Equiv_Conc.Value = 0
        Next
        mvarEqui_CO2 = 0
        mvarAddBalanceIon = 0
    End Sub

    ''' <summary>
    ''' The engine's Stream.Rebalance: brings boron (H3BO3, H2BO3) and carbonate (H2CO3, HCO3, CO3)
    ''' to equilibrium at the pH that the proton balance gives, keeping total boron and total
    ''' carbonate; the start pH comes from OH when it holds at least 2e-6 mol/l, else from pH. pH,
    ''' the six species, Equi_CO2 and TDS are updated. All six solutes must be in the list; an error
    ''' is logged.
    ''' </summary>
    Public Sub Rebalance(ByVal sFrom As String)
        On Error GoTo ErrHand

        Dim HCO3, H2CO3, BOH2_, CO3, H3BO3, OH As Double
        Dim ne, ne_iter As Double
        Dim comp_num_H3BO3, comp_num_BOH2_, comp_num_H2CO3, comp_num_HCO3, comp_num_CO3, comp_num_OH As Short
        Dim Kapp_HCO3, Kapp_H2CO3, Kapp_B As Double
        Dim ProtonGuess_old, ProtonGuess_new As Double
        Dim B1, C1, B2, C2 As Double
        Dim pH_start, H_start As Double
        Dim OH1, H1, OHtotal, Htotal As Double
        Dim H_guess, Kw4_guess, OH_guess As Double
        Dim dH_new, H_next, OH_next As Double
        Dim pH_prev, pH_calc As Double
        Dim count As Integer

        Kapp_B = 10 ^ -pKaB()
        Dim Kw_old As Double = 10 ^ -14 / Kapp_B
        Kapp_HCO3 = 10 ^ -pKaHCO3()
        Dim Kw4 As Double = 10 ^ -14 / Kapp_HCO3
        Kapp_H2CO3 = 10 ^ -pKaH2CO3()
        Dim Kw_old2 As Double = 10 ^ -14 / Kapp_H2CO3

        comp_num_H3BO3 = fdSoluteIndex("H3BO3")
        comp_num_BOH2_ = fdSoluteIndex("H2BO3")
        comp_num_H2CO3 = fdSoluteIndex("H2CO3")
        comp_num_HCO3 = fdSoluteIndex("HCO3")
        comp_num_CO3 = fdSoluteIndex("CO3")
        comp_num_OH = fdSoluteIndex("OH")

        ' mol/kg(w)
        H3BO3 = priMol(comp_num_H3BO3)
        BOH2_ = priMol(comp_num_BOH2_)
        H2CO3 = priMol(comp_num_H2CO3)
        HCO3 = priMol(comp_num_HCO3)
        CO3 = priMol(comp_num_CO3)
        OH = priMol(comp_num_OH)

        If OH < 1.995262314968883E-06 Then
            pH_start = mvarpH
            OH = 10 ^ (pH_start - 14)
        Else
            pH_start = 14 + Math.Log(OH) / Math.Log(10)
        End If

        B1 = BOH2_ + H3BO3
        C1 = CO3 + HCO3 + H2CO3
        H_start = 10 ^ -pH_start
        OH1 = OH - 10 ^ -14 / OH
        OHtotal = OH1 + BOH2_ + CO3 - H2CO3
        H1 = H_start - 10 ^ -14 / H_start
        Htotal = H1 + H3BO3 + H2CO3 - CO3

        H_guess = 10 ^ -7
        Kw4_guess = H_guess - 10 ^ -14 / H_guess
        ProtonGuess_old = C1 * H_guess * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        ProtonGuess_new = C1 * Kapp_H2CO3 * Kapp_HCO3 / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        ' ne is evaluated once at pH 7: positive solves for H+ (acid side), else for OH-.
        ne = Htotal - H_guess * B1 / (H_guess + Kapp_B) - ProtonGuess_old + ProtonGuess_new - Kw4_guess

        pH_calc = pH_start
        count = 0
        Do
            pH_prev = pH_calc
            count += 1
            If ne > 0 Then
                H_guess = 10 ^ -pH_calc
                Kw4_guess = H_guess - 10 ^ -14 / H_guess
                ProtonGuess_old = C1 * H_guess * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
                ProtonGuess_new = C1 * Kapp_H2CO3 * Kapp_HCO3 / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
                B2 = C1 * (2 * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) - H_guess * H_guess * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess + Kapp_H2CO3))
                C2 = C1 * (-Kapp_H2CO3 * Kapp_HCO3 * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess + Kapp_H2CO3))
                ne_iter = Htotal - H_guess * B1 / (H_guess + Kapp_B) - ProtonGuess_old + ProtonGuess_new - Kw4_guess
                dH_new = -B1 * Kapp_B / (H_guess + Kapp_B) ^ 2 - B2 + C2 - 10 ^ -14 * H_guess ^ -2 - 1
                H_next = H_guess - ne_iter / dH_new
                If H_next > 0 Then
                    pH_calc = -Math.Log(H_next) / Math.Log(10)
                Else
                    pH_calc = (2 * (-Math.Log(H_guess) / Math.Log(10)) + 7) / 3
                End If
            Else
                OH_guess = 10 ^ (pH_calc - 14)
                Kw4_guess = OH_guess - 10 ^ -14 / OH_guess
                ProtonGuess_old = C1 / (1 + OH_guess / Kw_old2 + OH_guess * OH_guess / Kw_old2 / Kw4)
                ProtonGuess_new = C1 / (Kw_old2 * Kw4 / OH_guess / OH_guess + Kw4 / OH_guess + 1)
                B2 = -C1 * (1 + OH_guess / Kw_old2 + OH_guess * OH_guess / Kw_old2 / Kw4) ^ -2 * (1 / Kw_old2 + 2 * OH_guess / Kw_old2 / Kw4)
                C2 = C1 * (Kw_old2 * Kw4 / OH_guess / OH_guess + Kw4 / OH_guess + 1) ^ -2 * (Kw_old2 * Kw4 * (2 * OH_guess ^ -3) + Kw4 * OH_guess ^ -2)
                ne_iter = OHtotal - OH_guess * B1 / (OH_guess + Kw_old) - ProtonGuess_new + ProtonGuess_old - Kw4_guess
                dH_new = -B1 * Kw_old / (OH_guess + Kw_old) ^ 2 - C2 + B2 - 1 - 10 ^ -14 / OH_guess / OH_guess
                OH_next = OH_guess - ne_iter / dH_new
                If OH_next > 0 Then
                    pH_calc = 14 + Math.Log(OH_next) / Math.Log(10)
                Else
                    pH_calc = (2 * (14 + Math.Log(OH_guess) / Math.Log(10)) + 7) / 3
                End If
            End If
        Loop While Math.Abs(ne_iter) > 10 ^ -15 And Math.Abs(pH_prev - pH_calc) > 0.0001 And count < 200

        mvarpH = pH_calc
        Dim H_new As Double = 10 ^ -pH_calc
        Dim D As Double = H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3
        Dim H3BO3_eq As Double = (B1 * H_new) / (H_new + Kapp_B)
        mvarImpurities(comp_num_H3BO3).Concentration.Value = H3BO3_eq * priWM(comp_num_H3BO3) * 1000
        mvarImpurities(comp_num_BOH2_).Concentration.Value = (B1 - H3BO3_eq) * priWM(comp_num_BOH2_) * 1000
        mvarImpurities(comp_num_H2CO3).Concentration.Value = C1 * H_new * H_new / D * priWM(comp_num_H2CO3) * 1000
        mvarImpurities(comp_num_HCO3).Concentration.Value = C1 * H_new * Kapp_H2CO3 / D * priWM(comp_num_HCO3) * 1000
        mvarImpurities(comp_num_CO3).Concentration.Value = C1 * Kapp_H2CO3 * Kapp_HCO3 / D * priWM(comp_num_CO3) * 1000
        mvarImpurities(comp_num_OH).Concentration.Value = 10 ^ -14 / H_new * priWM(comp_num_OH) * 1000
        mvarEqui_CO2 = C1 * H_new * H_new / D * 1000
        mvarTDS.Value = priSumConc()
        Exit Sub

ErrHand:
        RosaMain.EH.LogError(Err(), "cWater:Rebalance from " & sFrom)
    End Sub

#Region "Private"
    ''' <summary>
    ''' meq/l of d mg/l of the solute; 0 for a neutral solute or one without molecular weight.
    ''' </summary>
    Private Function priMeq(ByVal oS As cSolute, ByVal d As Double) As Double
        If oS.Component.WM.Value > 0 Then priMeq = d / oS.Component.WM.Value * Math.Abs(oS.Component.Charge)
    End Function

    ''' <summary>
    ''' mol/l of the solute at position i (0 for position 0).
    ''' </summary>
    Private Function priMol(ByVal i As Short) As Double
        If i > 0 Then
            If priWM(i) > 0 Then priMol = mvarImpurities(i).Concentration.Value / (priWM(i) * 1000)
        End If
    End Function

    Private Function priWM(ByVal i As Short) As Double
        priWM = mvarImpurities(i).Component.WM.Value
    End Function

    Private Function priSumConc() As Double
        Dim oS As cSolute
        For Each oS In mvarImpurities
            If UCase(Trim(oS.Component.Short_Name)) <> "H2CO3" Then priSumConc = priSumConc + oS.Concentration.Value
        Next
    End Function

    ''' <summary>
    ''' Temperature in degrees C (unit index 2 is Fahrenheit).
    ''' </summary>
    Private Function priTempC() As Double
        If mvarTemperature.Unit_Index = 2 Then
            priTempC = cState.FtoC(mvarTemperature.Value)
        Else
            priTempC = mvarTemperature.Value
        End If
    End Function

    ''' <summary>
    ''' Σ z² · mmol/l over the solutes, OH left out when bNoOH.
    ''' </summary>
    Private Function priChargeSum(ByVal bNoOH As Boolean) As Double
        Dim oS As cSolute
        For Each oS In mvarImpurities
            If oS.Component.WM.Value > 0 And Not (bNoOH And UCase(Trim(oS.Component.Short_Name)) = "OH") Then
                priChargeSum = priChargeSum + oS.Component.Charge * oS.Component.Charge * oS.Concentration.Value / oS.Component.WM.Value
            End If
        Next
    End Function

    ''' <summary>
    ''' Ionic strength in mol/kg water as the engine's osmotic_pressure takes it: half of Σ z² m,
    ''' per kg of water (1e6 / (1e6 - mg/l of ions)).
    ''' </summary>
    Private Function priIonStrength() As Double
        Dim oS As cSolute
        Dim dIons As Double
        For Each oS In mvarImpurities
            If oS.Component.Charge <> 0 Then dIons = dIons + oS.Concentration.Value
        Next
        If dIons < 1000000.0 Then priIonStrength = priChargeSum(False) / 2000 * 1000000.0 / (1000000.0 - dIons)
    End Function

    ''' <summary>
    ''' Engine Stream.pKaB: boric acid, by temperature and ionic strength (OH left out).
    ''' </summary>
    Private Function pKaB() As Double
        Dim Tc, I_org, T, B, C, D, E As Double
        Tc = priTempC()
        T = Tc + 273.15
        I_org = priChargeSum(True) / (2 * 1000)
        D = 1573.21 / T + 28.6059 + 0.012078 * T - 13.2258 * Math.Log(T) / Math.Log(10) + (0.325 - 0.00033 * T) * I_org - 0.0912 * I_org ^ (3 / 2)
        E = 4217.08490359625 / T - 4.38394037567627 + 0.0142187353625138 * T
        C = 0.0008424 * Tc * Tc - 0.3983 * Tc + 87.73
        B = -3628000 * Math.Sqrt(I_org) / (C * T) ^ (3 / 2)
        B = B / (1 + 181.08 * Math.Sqrt(I_org) / (C * T) ^ (1 / 2)) + (0.266 + 0.00052 * Tc) * I_org + (-0.035 - 0.000488 * Tc) * I_org ^ (3 / 2)
        pKaB = E + B - D
    End Function

    ''' <summary>
    ''' Engine Stream.pKaHCO3 (second carbonic acid constant, OH left out of the ionic strength).
    ''' </summary>
    Friend Function pKaHCO3() As Double
        Dim I_bicarb, A_HCO3, T_oC, T_K, I_eff As Double
        I_bicarb = priChargeSum(True) * 29.22
        T_oC = priTempC()
        T_K = T_oC + 273.15
        A_HCO3 = 1.00005143702176 - 0.00000737300817291169 * T_oC - 0.0000028158767373654 * (T_oC ^ 2) + (7.92342954016285E-07 - 0.00000000284895225565125 * T_oC + 0.0000000000284159531718951 * (T_oC ^ 2)) * I_bicarb + (-0.000000000000447519211620818 + 0.00000000000000387353879770305 * T_oC - 0.0000000000000000357340640226748 * (T_oC ^ 2)) * I_bicarb ^ 2
        I_eff = 0.001 * I_bicarb / A_HCO3
        pKaHCO3 = 2902.39 / T_K + 0.02379 * T_K - 6.416 - 0.38533 * I_eff ^ (1 / 3) - 0.000193433 * I_eff * T_K + 0.05121 * I_eff
        If I_eff > 34.99 Then
            pKaHCO3 = pKaHCO3 - 0.00006 * (T_oC - 25) ^ 2 - 0.0012 * (T_oC - 25) + (0.00018381 * (T_oC - 25) + 0.0085829) * (I_eff - 35) + (0.00000004 * (T_oC - 25) + 0.000102283) * (I_eff - 35) ^ 2
        End If
    End Function

    ''' <summary>
    ''' Engine Stream.pKaH2CO3 (first carbonic acid constant).
    ''' </summary>
    Friend Function pKaH2CO3() As Double
        Dim I_carbac, T_oC, T_K, A_H2CO3, I_eff As Double
        I_carbac = priChargeSum(False) * 29.22
        T_oC = priTempC()
        T_K = T_oC + 273.15
        A_H2CO3 = 1.00005143702176 - 0.00000737300817291169 * T_oC - 0.0000028158767373654 * (T_oC ^ 2) + (7.92342954016285E-07 - 0.00000000284895225565125 * T_oC + 0.0000000000284159531718951 * (T_oC ^ 2)) * I_carbac + (-0.000000000000447519211620818 + 0.00000000000000387353879770305 * T_oC - 0.0000000000000000357340640226748 * (T_oC ^ 2)) * I_carbac ^ 2
        I_eff = 0.001 * I_carbac / A_H2CO3
        pKaH2CO3 = 3404.71 / T_K + 0.032786 * T_K - 14.809 - 0.15747 * I_eff ^ (1 / 3)
        If I_eff > 34.99 Then
            pKaH2CO3 = pKaH2CO3 - 0.000095 * (T_oC - 25) ^ 2 - 0.00355 * (T_oC - 25) - 0.014 + 0.0000914286 * (I_eff - 35) ^ 2 + 0.0013143 * (I_eff - 35)
        End If
    End Function
#End Region

End Class
