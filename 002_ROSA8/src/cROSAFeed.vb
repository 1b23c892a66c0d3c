Option Strict Off
Option Explicit On
''' <summary>
''' Feed chemistry for the Scaling tab: the adjusted feed (no chemicals, a pH set by dosing, a
''' target concentrate LSI or S&amp;DSI reached by dosing, or softening), its concentrate, and their
''' LSI, S&amp;DSI and saturations. Carbonate is treated as a closed system: the total carbonate of
''' the feed is kept and split into CO2, HCO3 and CO3 by pH with the temperature-dependent K1, K2.
''' </summary>
Public Class cROSAFeed

    ''' <summary>
    ''' The calculation CalcScaling runs. The numbers follow cROSAProjItem.ScalingType (0 no
    ''' chemicals, 1 user pH adjustment, 2 softening), which UserEntry is compared with.
    ''' </summary>
    Public Enum TypeScaling
        SItoSD = 0
        UserEntry = 1
        LExcess = 2
        pHonly = 3
        intLSI = 4
        intStiffDavis = 5
        AcidWater = 6
    End Enum

    ''' <summary>
    ''' Fills oProjItem.Fed_Adjusted and Fed_Rejected (concentrate at ScalingRecovery) and the
    ''' indices of the feed, adjusted feed and concentrate. TempC is in degrees C. PH is the target
    ''' pH for pHonly and the feed pH otherwise; RejLSI_SD is the target concentrate LSI (intLSI) or
    ''' S&amp;DSI (intStiffDavis), reached within LSAllowrance in at most MaxLoop halvings of the pH
    ''' range 1 to 13. DblCa and dblMg are the softener leakages (LExcess, AcidWater). lngErrNum is
    ''' 0 on success.
    ''' </summary>
    Public Sub CalcScaling(ByVal sFrom As String, ByRef oProjItem As cROSAProjItem, ByVal CalOption As TypeScaling, ByVal TempC As Single, ByVal PH As Double, ByVal RejLSI_SD As Double, ByVal DblCa As Double, ByVal dblMg As Double, ByVal sBalCat As String, ByVal sBalAn As String, ByRef lngErrNum As Integer, ByRef strErrDesc As String, ByVal MaxLoop As Short, ByVal LSAllowrance As Double, ByVal TUnitIdx As Short)
        On Error GoTo eh
        Dim Mf, dLo, dHi, dPh, dIdx As Double
        Dim i As Short

        lngErrNum = 0
        strErrDesc = ""
        If oProjItem.ScalingRecovery < 0 Or oProjItem.ScalingRecovery >= 1 Then
            lngErrNum = 1
            strErrDesc = "Recovery must be at least 0 and below 100%."
            Exit Sub
        End If
        ' Concentration factor of the concentrate: recovery 0.75 gives 4.
        Mf = 1 / (1 - oProjItem.ScalingRecovery)

        Select Case CalOption
            Case TypeScaling.pHonly, TypeScaling.UserEntry
                priAdjustFeed(oProjItem, TempC, PH, Mf)
            Case TypeScaling.intLSI, TypeScaling.intStiffDavis
                ' The concentrate index rises with the feed pH, so the pH range is halved until the
                ' index is within LSAllowrance of the target.
                dLo = 1 : dHi = 13
                For i = 1 To MaxLoop
                    dPh = (dLo + dHi) / 2
                    priAdjustFeed(oProjItem, TempC, dPh, Mf)
                    If CalOption = TypeScaling.intLSI Then
                        dIdx = oProjItem.Fed_Rejected.Lsi
                    Else
                        dIdx = oProjItem.Fed_Rejected.StiffDavis
                    End If
                    If Math.Abs(dIdx - RejLSI_SD) <= LSAllowrance Then Exit For
                    If dIdx > RejLSI_SD Then dHi = dPh Else dLo = dPh
                Next i
                If i > MaxLoop Then
                    lngErrNum = 2
                    strErrDesc = "The target index " & CStr(RejLSI_SD) & " cannot be reached by pH adjustment (last " & Format(dIdx, "0.000") & " at pH " & Format(dPh, "0.00") & ")."
                End If
            Case TypeScaling.LExcess, TypeScaling.AcidWater
                priAdjustFeed(oProjItem, TempC, oProjItem.WaterFed.pH, Mf, True, DblCa, dblMg)
            Case Else
                priAdjustFeed(oProjItem, TempC, oProjItem.WaterFed.pH, Mf)
        End Select

        oProjItem.WaterFed.Lsi = CalcLSIonWaterConc(oProjItem.WaterFed, 1.0#, TempC, lngErrNum, strErrDesc)
        oProjItem.WaterFed.StiffDavis = oProjItem.CalStiffDavis(-1, TempC, oProjItem.WaterFed.pH, oProjItem.WaterFed)
        oProjItem.CalcSaturation(oProjItem.WaterFed, sFrom)
        oProjItem.CalcSaturation(oProjItem.Fed_Adjusted, sFrom)
        oProjItem.CalcSaturation(oProjItem.Fed_Rejected, sFrom)
        Exit Sub
eh:
        lngErrNum = Err.Number
        strErrDesc = Err.Description
        RosaMain.EH.LogError(Err(), "cROSAFeed:CalcScaling from " & sFrom)
    End Sub

    ''' <summary>
    ''' Langelier index of oW at TempC (degrees C) with its Ca, alkalinity and TDS multiplied by
    ''' dFactor: pH - pHs, pHs = 9.3 + (log10 TDS - 1) / 10 - 13.12 log10(T + 273.15) + 34.55 -
    ''' (log10 Ca as CaCO3 - 0.4) - log10 alkalinity as CaCO3. Returns 0 when Ca, alkalinity or TDS
    ''' is not positive.
    ''' </summary>
    Public Function CalcLSIonWaterConc(ByVal oW As cWater, ByVal dFactor As Double, ByVal TempC As Double, ByRef lRetVal As Integer, ByRef sMsg As String) As Double
        On Error GoTo eh
        Dim dCa, dAlk, dTDS, pHs As Double

        dCa = priConc(oW, "Ca") * 2.497 * dFactor
        dAlk = (priConc(oW, "HCO3") * 0.8202 + priConc(oW, "CO3") * 1.6667) * dFactor
        dTDS = oW.TDS.Value * dFactor
        If dTDS <= 0 Then dTDS = priSumConc(oW) * dFactor
        If dCa <= 0 Or dAlk <= 0 Or dTDS <= 0 Then Exit Function

        pHs = 9.3 + (Math.Log10(dTDS) - 1) / 10 + (-13.12 * Math.Log10(TempC + 273.15) + 34.55) - (Math.Log10(dCa) - 0.4) - Math.Log10(dAlk)
        CalcLSIonWaterConc = oW.pH - pHs
        Exit Function
eh:
        lRetVal = Err.Number
        sMsg = Err.Description
        RosaMain.EH.LogError(Err(), "cROSAFeed:CalcLSIonWaterConc")
    End Function

    ''' <summary>
    ''' Fraction of boron present as neutral boric acid at pH: 1 / (1 + 10^(pH - pKa)), with pKa
    ''' 9.24 at 25 degrees C falling 0.008 per degree and lowered by the Davies activity term of
    ''' the borate ion at oW's ionic strength.
    ''' </summary>
    Public Function BoronNeutralFraction(ByVal pH As Double, ByVal sBalCat As String, ByVal sBalAn As String, ByVal oW As cWater) As Double
        Dim dT, dI, pKa As Double

        dT = oW.Temperature.Value
        If oW.Temperature.Unit_Index = 2 Then dT = cState.FtoC(dT)
        If dT = 0 Then dT = 25
        dI = oW.IonStrength
        pKa = 9.24 - 0.008 * (dT - 25)
        If dI > 0 Then pKa = pKa - 0.51 * (Math.Sqrt(dI) / (1 + Math.Sqrt(dI)) - 0.3 * dI)
        BoronNeutralFraction = 1 / (1 + 10 ^ (pH - pKa))
    End Function

    ''' <summary>
    ''' Builds Fed_Adjusted from WaterFed (softened first when bSoften) at pH dPh, dosing
    ''' Dosing_Chem for the alkalinity change, then Fed_Rejected concentrated by Mf, and the LSI
    ''' and S&amp;DSI of both.
    ''' </summary>
    Private Sub priAdjustFeed(ByRef oProjItem As cROSAProjItem, ByVal TempC As Double, ByVal dPh As Double, ByVal Mf As Double, Optional ByVal bSoften As Boolean = False, Optional ByVal DblCa As Double = 0, Optional ByVal dblMg As Double = 0)
        Dim oA As cWater
        Dim dTK, K1, K2, Kw, h0, h, CT, dDose, dEqWt, dChemWt, dSum0 As Double
        Dim iHCO3, iCO3, iIon As Short
        Dim sChem As String
        Dim lRet As Integer, sMsg As String

        oA = oProjItem.Fed_Adjusted
        oProjItem.CpWaterData(oProjItem.WaterFed, oA)
        If bSoften Then oProjItem.WaterSoftening(DblCa, dblMg)
        oA.Temperature.Value = TempC
        dSum0 = priSumConc(oProjItem.WaterFed)

        ' Carbonate constants of the water at its temperature and ionic strength, as the feed's own
        ' carbonates are balanced (cWater.CalcGasEquilibrium); pKw 14.00 at 25 degrees C.
        dTK = TempC + 273.15
        K1 = 10 ^ -oA.pKaH2CO3()
        K2 = 10 ^ -oA.pKaHCO3()
        Kw = 10 ^ -(4470.99 / dTK - 6.0875 + 0.01706 * dTK)
        h0 = 10 ^ -oA.pH
        h = 10 ^ -dPh
        iHCO3 = oA.fdSoluteIndex("HCO3")
        iCO3 = oA.fdSoluteIndex("CO3")

        ' Total carbonate (mol/L) from HCO3 at the present pH, or from CO3 when there is no HCO3.
        If iHCO3 > 0 Then CT = oA.Impurities(iHCO3).Concentration.Value / 61017 * (1 + h0 / K1 + K2 / h0)
        If CT = 0 And iCO3 > 0 Then CT = oA.Impurities(iCO3).Concentration.Value / 60009 * (1 + h0 / K2 + h0 * h0 / (K1 * K2))

        ' Acid (positive) or base (negative) needed in eq/L: the fall in alkalinity.
        dDose = priAlk(CT, h0, K1, K2, Kw) - priAlk(CT, h, K1, K2, Kw)
        If iHCO3 > 0 Then oA.Impurities(iHCO3).Concentration.Value = CT * h * K1 / (h * h + h * K1 + K1 * K2) * 61017
        If iCO3 > 0 Then oA.Impurities(iCO3).Concentration.Value = CT * K1 * K2 / (h * h + h * K1 + K1 * K2) * 60009
        If iCO3 > 0 Then oA.Impurities(iCO3).Balance_Conc.Value = oA.Impurities(iCO3).Concentration.Value
        oA.Equi_CO2 = CT * h * h / (h * h + h * K1 + K1 * K2) * 1000
        oA.pH = dPh

        ' The dosed chemical adds its counter-ion: SO4 for sulfuric acid, Cl for hydrochloric
        ' acid, Na for caustic soda. AcidAdded is the chemical in mg/L.
        sChem = UCase(oProjItem.Dosing_Chem.RName)
        If dDose > 0 Then
            If InStr(sChem, "SO4") > 0 Then
                iIon = oA.fdSoluteIndex("SO4") : dEqWt = 48.03 : dChemWt = 49.04
            Else
                iIon = oA.fdSoluteIndex("Cl") : dEqWt = 35.453 : dChemWt = 36.46
            End If
        ElseIf dDose < 0 Then
            iIon = oA.fdSoluteIndex("Na") : dEqWt = 22.99 : dChemWt = 40.0
        End If
        If iIon > 0 Then oA.Impurities(iIon).Concentration.Value = oA.Impurities(iIon).Concentration.Value + Math.Abs(dDose) * 1000 * dEqWt
        oProjItem.AcidAdded.Value = Math.Abs(dDose) * 1000 * dChemWt

        oA.CalEquivConc()
        oA.TDS.Value = oProjItem.WaterFed.TDS.Value + priSumConc(oA) - dSum0
        oA.IonStrength = 0 ' worked out again by cWater from the dosed solutes
        oA.Lsi = CalcLSIonWaterConc(oA, 1.0#, TempC, lRet, sMsg)
        oA.StiffDavis = oProjItem.CalStiffDavis(-1, TempC, oA.pH, oA)

        oProjItem.CpWaterData(oA, oProjItem.Fed_Rejected)
        oProjItem.CalcIPRejectFromAdj(Mf, "cROSAFeed:priAdjustFeed")
        With oProjItem.Fed_Rejected
            .Temperature.Value = TempC
            .IonStrength = 0
            .Lsi = CalcLSIonWaterConc(oProjItem.Fed_Rejected, 1.0#, TempC, lRet, sMsg)
            .StiffDavis = oProjItem.CalStiffDavis(-1, TempC, .pH, oProjItem.Fed_Rejected)
        End With
    End Sub

    ''' <summary>
    ''' Alkalinity in eq/L of total carbonate CT at hydrogen ion h: HCO3 + 2 CO3 + OH - H.
    ''' </summary>
    Private Function priAlk(ByVal CT As Double, ByVal h As Double, ByVal K1 As Double, ByVal K2 As Double, ByVal Kw As Double) As Double
        priAlk = CT * (h * K1 + 2 * K1 * K2) / (h * h + h * K1 + K1 * K2) + Kw / h - h
    End Function

    Private Function priConc(ByVal oW As cWater, ByVal sName As String) As Double
        Dim i As Short
        i = oW.fdSoluteIndex(sName)
        If i > 0 Then priConc = oW.Impurities(i).Concentration.Value
    End Function

    Private Function priSumConc(ByVal oW As cWater) As Double
        Dim oS As cSolute
        For Each oS In oW.Impurities
            priSumConc = priSumConc + oS.Concentration.Value
        Next
    End Function

End Class
