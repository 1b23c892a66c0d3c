Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the grid values of one column back into the water's impurities. intTyp picks the
    ''' column that drives the update. Returns True when done, or False after logging a runtime
    ''' error.
    ''' </summary>
    Private Function ReCalcSolution(ByRef o As cWater, ByRef intTyp As Short) As Boolean
        Dim bValueChanged, bReCalConc As Boolean
        Dim intDegas As Integer
        Dim dblOldConc As Double
        Dim dblValue As Single
        Dim EquiValue As Double
        Dim Index, I, J, intIndexH3BO3, intIndexH2BO3, intLoop As Short
        Dim dblConc As Double '---Ion Concentration (mg/l)
        Dim dblM As Double '---Molarity or mg/l to eq/l factor (M)
        Dim dblB As Double
        Dim intIndexCO3, intIndexHCO3 As Short
        Dim strError As String

        ' 20070607: Add "On Error GoTo L1" to recover from variant coversion error in COL_MAT_CONC, PPM_CACO3 or MEQ_L..
        On Error GoTo L1
        ' Any runtime error in the loop jumps to L1, so some impurities may already be updated
        ' when False comes back.
        Dim OFD As New cROSAFeed
        intIndexH3BO3 = o.fdSoluteIndex("H3BO3")
        intIndexCO3 = o.fdSoluteIndex("CO3")
        intIndexHCO3 = o.fdSoluteIndex("HCO3")
        For I = 0 To IonT.IonTable.Rows.Count - 1
            ' Grid rows are matched to impurities by component ID, not by position.
            J = CShort(IonT.IonTable.Rows(I)("COL_MAT_ID"))
            bValueChanged = False
            If IsNumeric(IonT.IonTable.Rows(I)("COL_MAT_CONC")) Then
                dblConc = CDbl(IonT.IonTable.Rows(I)("COL_MAT_CONC"))
            Else
                dblConc = 0
            End If

            ' GoTo L0 leaves this inner loop and moves on to the next grid row.
            For Index = 1 To o.Impurities.Count
                dblOldConc = o.Impurities.Item(Index).Concentration.Value
                If o.Impurities.Item(Index).Component.ID = J Then
                    Select Case intTyp
                        Case 3
                            Select Case Index
                                Case intIndexH3BO3
                                    intIndexH2BO3 = o.fdSoluteIndex("H2BO3")
                                    dblB = OFD.BoronNeutralFraction(o.pH, mstrBalCatIon, mstrBalAnion, o)    'neutral fraction of H3BO3

                                    ' 20080410: Add dblB (reflecting the addition of B(OH)4- for Boron chemical removal techonology)
                                    o.Impurities.Item(Index).Concentration.Value = dblB * dblConc * 5.719703977798335
                                    ' The entered boron value is split between H3BO3 and H2BO3 by
                                    ' the neutral fraction, so the two always add up to dblConc
                                    ' times the same factor. With dblB = 0.9, H3BO3 gets 90 % and
                                    ' H2BO3 gets 10 %.
                                    o.Impurities.Item(intIndexH2BO3).Concentration.Value = (1 - dblB) * dblConc * 5.719703977798335

                                    ' A zero boron entry still overwrites both species but does
                                    ' not count as a change.
                                    If dblConc > 0 Then
                                        bValueChanged = True
                                    End If
                                    '20050825 - Remove CO3 and HCO3 ReCal as it causes dCO3, dCO2 value change in the Sol. Ch. due to duplicate calculation in the grid entry.
                                Case intIndexCO3
                                ' CO3 falls into the empty case above and is left untouched on
                                ' mg/L entry. HCO3 is taken exactly as typed and then rebalanced
                                ' against the other carbonate forms.
                                Case intIndexHCO3
                                    ' 20060516: To maintain unchanged of the HCO3 concentration entered from the table in recalcsolution.
                                    ' Added to fix the error due to determination of HCO3 by COD and CO2 at pH=4.5 if the user
                                    ' just hits the calculation button without enter any new value, then the HCO3 value gets increased.
                                    o.Impurities.Item(Index).Concentration.Value = dblConc
                                    ' if the CO2 gassing is not allowed, TotCarbon will not be calculated in cwater.BalanceCarbonates.
                                    ' 20060622: Remove the check gassing option as HCO3 may also be used for CO2 gassing after adjusting pH.
                                    o.BalanceCarbonates("frmMain:ReCalcSolution")
                                    bValueChanged = True
                                Case Else
                                    ' 20061114, add rounding for intTyp=3, otherwise HCO3, CO3, Ca etc. with dblConc = 0.000009 to be recalcgrid_conc_combo and clccmbo twice.
                                    ' This is for processing on value = 0.00001, which is equivalent to 0.00000999898.
                                    ' Without it, clearing H3BO3 without ReCalConc results in Boron = -4.1381...E-08
                                    If Math.Round(dblConc, 2) = Math.Round(dblOldConc, 2) Then GoTo L0
                                    ' Changes that round to the same two decimals are ignored. For
                                    ' example, 0.004 against 0.001 both give 0.00, so the row is
                                    ' skipped. While a CO3 rebalance is pending (bReCalConc), the
                                    ' typed value is not written.
                                    If Not bReCalConc Then o.Impurities.Item(Index).Concentration.Value = dblConc

                                    bValueChanged = True
                            End Select
                        Case 4
                            ' Only ions with a nonzero CaCO3 factor take a ppm CaCO3 entry. Rows
                            ' whose text is unchanged are skipped.
                            If o.Impurities.Item(Index).CACO3_Factor <> 0 Then
                                If IsNumeric(IonT.IonTable.Rows(I)("COL_MAT_PPM_CACO3")) Then

                                    dblValue = IonT.IonTable.Rows(I)("COL_MAT_PPM_CACO3")
                                    If Trim(IonT.IonTable.Rows(I)("COL_MAT_PPM_CACO3")) = Trim(mstrppMCaCO3(I)) Then GoTo L0
                                    ' EquiValue is mg CaCO3 equivalent per mg of ion. For charge 2
                                    ' and WM 40, EquiValue = 50*2/40 = 2.5, so 100 ppm as CaCO3
                                    ' gives 40 mg/L.
                                    EquiValue = 50 * Math.Abs(o.Impurities.Item(Index).Component.Charge) / o.Impurities.Item(Index).Component.WM.Value 'gCaCO3/eq
                                    dblConc = dblValue / EquiValue
                                    o.Impurities.Item(Index).Concentration.Value = dblConc
                                    bValueChanged = True
                                End If
                            End If
                        Case 6
                            'Equivalency Concentration (meq/L)
                            ' 20080425: Remove check charge of eq. conc because it is already checked in LoadStandardIon, otherwise eq. concentration will be zero for BO2-.
                            If o.Impurities.Item(Index).Component.Charge <> 0 Then
                                ' dblM is mg per meq. For WM 40 and charge 2, dblM = 20, so 3
                                ' meq/L gives 60 mg/L. A neutral species is skipped to avoid
                                ' dividing by zero.
                                dblM = o.Impurities.Item(Index).Component.WM.Value / Math.Abs(o.Impurities.Item(Index).Component.Charge)
                                If Trim(mstrEqConc(I)) = Trim(IonT.IonTable.Rows(I)("COL_MAT_CONC_MEGL")) Then GoTo L0
                                If IsNumeric(IonT.IonTable.Rows(I)("COL_MAT_CONC_MEGL")) Then
                                    dblValue = IonT.IonTable.Rows(I)("COL_MAT_CONC_MEGL")
                                    dblConc = dblValue * dblM
                                    o.Impurities.Item(Index).Concentration.Value = dblConc
                                    bValueChanged = True
                                End If
                            End If
                    End Select

                    ' 20080801: Replace dblConc = 0 with dblOldConc = 0 as ReCalcConc is added and changed dblConc is assigned un calculation in cwater class module.
                    If UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = ("CO3") Or _
                       UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = ("HCO3") Or _
                       UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = ("CA") Then
                        ' CO3, HCO3 and Ca are never left at exactly zero after this step. A zero
                        ' is raised to 0.00001 mg/L.
                        If o.Impurities.Item(Index).Concentration.Value = 0 Then
                            ' 20060622 Set a positive value in adding carbonate for aerator calculation
                            o.Impurities.Item(Index).Concentration.Value = 0.00001
                        End If
                    End If


                    ' 20080801: This is coded in the developtment of Ionic Strength ReCal after a concentration change.
                    If ((UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = "CO3") Or (UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = "HCO3")) And bValueChanged Then
                        ' 20080801: Replace "Dim All" and "Dim ppm_dCO3" by "Dim ppm_dCO3, ppm_dHCO3"
                        Dim ppm_dCO3, ppm_dHCO3 As Double

                        ' 20080801: Assign TraceCarbonate and TraceBicarbonate to ppm_dCO3 and ppm_dHCO3, respectively for first passb of loop index = 1
                        ppm_dCO3 = RosaMain.gdblTraceCarbonate
                        ' Both values start at the trace limits. If CO3 or HCO3 is not in the
                        ' list, its value stays at the trace limit.
                        ppm_dHCO3 = RosaMain.gdblTraceBicarbonate
                        ' The scan stops early once both carbonate species are above trace.
                        For intLoop = 1 To o.Impurities.Count
                            ' 20071207: Replace direct call o.Impurities.CO3 & HCO3 with o.Impurities.Item(Index).
                            If UCase(Trim(o.Impurities.Item(intLoop).Component.Short_Name)) = "CO3" Then
                                ' 20080801: Store the CO3 value to ppm_dCO3
                                ppm_dCO3 = o.Impurities.Item(intLoop).Concentration.Value
                            ElseIf UCase(Trim(o.Impurities.Item(intLoop).Component.Short_Name)) = "HCO3" Then
                                ' 20080801: Store the HCO3 value to ppm_dHCO3
                                ppm_dHCO3 = o.Impurities.Item(intLoop).Concentration.Value
                            End If

                            ' 20080801: Exit the loop once both ppm_dCO3 and ppm_dHCO3 are above trace
                            If ppm_dCO3 > RosaMain.gdblTraceCarbonate And ppm_dHCO3 > RosaMain.gdblTraceBicarbonate Then
                                Exit For
                            End If
                        Next intLoop

                        ' A CO3 change rebalances ionic concentration and derives HCO3 from
                        ' equilibrium. It then sets bReCalConc so that the HCO3 row in the same
                        ' pass does not rebalance again. dblM is only scratch here.
                        If UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = "CO3" Then
                            bReCalConc = True
                            ' 20070613: Add ionic conc.balancing after reset charge balancing due to column correction in RecalConc
                            o.CalBalancedConc(cWater.CalBase.IonicConc, "", "")
                            dblM = o.CalcGasEquilibrium(cWater.CalEquilibrium.calHCO3, intDegas, strError, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
                            ' Calculate Equilibruim Concentration
                            o.Equi_CO2 = o.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, intDegas, strError, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
                        ElseIf UCase(Trim(o.Impurities.Item(Index).Component.Short_Name)) = "HCO3" Then
                            ' The flag is cleared only here. Its effect therefore depends on the
                            ' CO3 row coming before the HCO3 row. It also stays set across rows
                            ' until an HCO3 row is reached.
                            If Not bReCalConc Then
                                o.CalBalancedConc(cWater.CalBase.IonicConc, "", "")
                                dblM = o.CalcGasEquilibrium(cWater.CalEquilibrium.calCO3, intDegas, strError, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
                            Else
                                bReCalConc = False
                            End If
                            ' 20060622: Calculate dEquilibruim Concentration for CO2
                            o.Equi_CO2 = o.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, intDegas, strError, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
                        End If
                    End If
                End If
            Next
L0:
        Next

        Return True
L1:
        ReCalcSolution = False
        RosaMain.EH.LogError(Err, "frmMain:ReCalcSolution")
    End Function

    ''' <summary>
    ''' Reads txtFeedTemp, validates it, and applies it through ChangeFeedTempEntry. An unchanged
    ''' value exits at once.
    ''' </summary>
    Private Sub UpdateFeedTemp()  'For ref case calculation
        Dim blnError As Boolean
        Dim dblOldTemp, dblValue As Double
        Dim strError As String
        On Error GoTo L0
        strError = txtFeedTemp.Text
        dblOldTemp = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Temperature.Value

        ' 20070319: Compare values to avoid 10.0001 <> 10.0000 due to ex: 10.1 saved in .fdp file will be read as 10.0999985.
        dblValue = CDbl(strError)
        ' An exact match with the stored temperature means nothing to do.
        If dblValue = dblOldTemp Then Exit Sub

        ' Need to check temperature as RO system at 65C will not stand
        strError = RosaMain.chkTemperature(dblValue, oProject.Temperature_Unit, blnError)
        ' chkTemperature returns text for both cases. blnError = False is treated as a rejection:
        ' the text is reset, a message is shown, and focus goes back to the box. blnError = True
        ' is only a warning, and the new value is still applied.
        If strError > "" Then
            If blnError = False Then
                txtFeedTemp.Text = CStr(dblValue) ' 20070319: wrong value displayed when entering ,=,
                MsgBox(strError, MsgBoxStyle.OkOnly, "Wrong Temperature")
                txtFeedTemp.Focus()
                Exit Sub
            Else ' if blnError = True, then warning
                MsgBox(strError, MsgBoxStyle.OkOnly, "Temperature Warning")
            End If
        End If
        ' Feeds are addressed from 1, so a current feed index of 0 is moved to 1 before the change
        ' is applied.
        If cState.nCurrentFeed = 0 Then cState.nCurrentFeed = 1
        'Change feed temperature to make conductivity corrected to 25C
        Call ChangeFeedTempEntry(dblValue)
        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:UpdateFeedTemp")
    End Sub
    ''' <summary>
    ''' Stores a new feed temperature for the current case and feed. In ion-entry mode it also
    ''' recalculates the solution and the mixture.
    ''' </summary>
    Private Sub ChangeFeedTempEntry(ByVal dblNewEntry As Double)
        Dim blnTemp As Boolean
        Dim dblEntry, dblOldTemp As Double
        ' This is to change the feed temp. and recalculate the conductivity at the current temp 25,(dblNewEntry)C

        ' 20061111: only check changes in total ion conc. and load ions in grid if the cState.intIonEntry = 1 to possibly exit in debug mood 11/08/06
        ' 20061030: Correct calculation chain for Temp entry change along with SDI/LSI Calculation. It only calls calmixtemperature after ReCalcSolutionOnpH & CalWaterMixture and 
        ' return true from UpdatePHTempWarning to avoid mistyped multiplication with ratio of tds base on comparing synthesized tds with table input.
        ' This will render the final feed temperature adjusted to 25C conductivity same as the synthesized feed conductivity, e.g. 8000 uS/cm.
        ' 20060604 If IonEntry mode, recalculate solution based on tempremperature changes
        ' 20071206 If IonEntry mode, then IonEntry cannot be mixed with TDS only entered feed, thus cState.intIonEntry test is removed.
        On Error GoTo L0
        ' The new temperature must be stored before ReCalcSolutionOnpH, because the recalculation
        ' works on the feed object.
        If oProject.Item(CStr(cState.nCurrentCase)).EnterIons = True Then
            ' 20070319: Add a dblOldTemp to avoid accepting 10.0001 <> 10.0000 due to ex: 10.1 saved in .fdp file will be read as 10.0999985.
            dblOldTemp = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Temperature.Value
            oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Temperature.Value = dblNewEntry

            ' If the recalculation fails, the previous temperature is put back. UpdateTemperatures
            ' still runs afterwards.
            If ReCalcSolutionOnpH(oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed), blnTemp) Then
                ' When blnTemp is True, the mixture and grid reload are skipped, but CalcMixTemp
                ' still runs.
                If blnTemp = False Then
                    Call oProject.Item(CStr(cState.nCurrentCase)).CalWaterMixture("frmMain:ChangeFeedTempEntry") '20061003: add message for tracking error
                    Call LoadCalIonConc2Grid(oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed), "frmMain:ChangeFeedTempEntry")   'Load calibrated Ions to Ion Grid for mixed feed
                    dblEntry = LoadTotalIons()
                End If
                ' 20061030: Call CalcMixTemp(oProject) for both tempwarning and no warning cases to reevaluate SigmaA and SigmaB for cation and anion,
                ' even for the tdsUSF entered case, there is no available numbers for both cation and anion (Sigma(1) and Sigma(2)).
                Call CalcMixTemp(oProject.Item(CStr(cState.nCurrentCase)))
            ' Retrieve the initial feed temperature if the ReCalcSolutionOnpH resulted in a pH > 8 or SDI = 15 .
            Else
                oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Temperature.Value = dblOldTemp
            End If

        Else
            ' 20071206 The else will only be triggered if lIoncase never be true, but do not assigned to a variable entered as tds only for feed selected.
            oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Temperature.Value = dblNewEntry
            ' Without ion entry, nothing is recalculated. The value is copied to the feed, the
            ' mixed feed and the global state so they agree.
            oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Temperature.Value = dblNewEntry
            cState.dTemperature = dblNewEntry
        End If
        Call UpdateTemperatures("ChangeFeedTempEntry")
        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:ChangeFeedTempEntry")
    End Sub

    ''' <summary>
    ''' Scales ion concentrations so that total cations and anions match. Totals are read once
    ''' before the loop, so every ion uses the same factor.
    ''' </summary>
    Private Sub AdjustIons(ByVal Index As Short)
        ' Index = 1 equals both ions, = 2 Cation ION Adjust, = 3 Anion Adjust, 4 equals fraction by TDS (current charge concentration)
        On Error GoTo L0
        Dim TotConcPos, TotConcNeg, Ionconc As Double
        Dim intLoop As Short

        TotConcPos = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).TotalCations
        TotConcNeg = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).TotalAnions

        For intLoop = 1 To oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Count 'index adjust ions
            ' Cations are scaled by anions/cations. With cations 10 and anions 8, each cation is
            ' multiplied by 0.8.
            If Index = 2 And oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Component.Charge > 0 Then
                Ionconc = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value
                If TotConcPos > 0 Then
                    oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value = Ionconc * TotConcNeg / TotConcPos
                End If
            End If
            ' Anions are scaled by cations/anions. A zero total leaves that side unchanged.
            If Index = 3 And oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Component.Charge < 0 Then
                Ionconc = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value
                If TotConcNeg > 0 Then
                    oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value = Ionconc * TotConcPos / TotConcNeg
                End If
            End If
            ' Both sides move to the average. With 10 and 8, the average is 9, so cations are
            ' multiplied by 0.9 and anions by 1.125. Neutral species fall in the cation branch and
            ' get the cation factor.
            If Index = 4 Then
                Ionconc = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value
                If oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Component.Charge < 0 Then
                    If TotConcNeg > 0 Then
                        oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value = Ionconc * ((TotConcPos + TotConcNeg) / 2) / TotConcNeg
                    End If
                Else
                    If TotConcPos > 0 Then
                        oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value = Ionconc * ((TotConcPos + TotConcNeg) / 2) / TotConcPos
                    End If
                End If
            End If
        Next
        ' 20090916: Change absolute conunt to relative count for the case when tds balance is set to anion.
        Call LoadIonConc2Grid(oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed))
        ' Rebinding the grid shows the reloaded ion table.
        TDBGridIons.DataSource = IonT.IonTable
        Call UpdateFeedTabControls(3, "frmMain:AdjustIons")
        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:AdjustIons")
    End Sub
    ''' <summary>
    ''' Closes the charge gap by changing one ion. Index 0 changes Na or Cl, and Index 1 changes Ca
    ''' or SO4. Which ion is chosen depends on which side is larger.
    ''' </summary>
    Private Sub AdjustChems(ByVal Index As Short)
        ' Index = 0 equals adj. anion, 1 Adj. cation
        On Error GoTo L0
        Dim TotConcPos, TotConcNeg, Conc As Double

        Dim intLoop As Short
        TotConcPos = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).TotalCations
        TotConcNeg = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).TotalAnions
        Select Case Index
            Case 0, 1
                If Index = 0 Then
                    If TotConcNeg > TotConcPos Then
                        intLoop = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).fdSoluteIndex("NA")
                    Else
                        intLoop = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).fdSoluteIndex("CL")
                    End If

                Else
                    If TotConcNeg > TotConcPos Then
                        intLoop = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).fdSoluteIndex("CA")
                    Else
                        intLoop = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).fdSoluteIndex("SO4")
                    End If
                End If
                ' Converts to per-WM units and adds the gap divided by the charge, then converts
                ' back. For Na with WM 23, charge 1, 46 mg/L and a gap of 1: 46/23 + 1 = 3, which
                ' gives 69 mg/L. With an anion, the negative charge flips the sign, so the anion
                ' grows when cations exceed anions.
                Conc = oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value
                Conc = Conc / oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Component.WM.Value
                Conc = Conc + (TotConcNeg - TotConcPos) / oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Component.Charge
                Conc = Conc * oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Component.WM.Value
                oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).Impurities.Item(intLoop).Concentration.Value = Conc
                ' Zero, values above 0.1 and values below 0.001 use two decimals, so anything
                ' under 0.001 shows as 0.00.
                If Conc = 0 Or Conc > 0.1 Or Conc < 0.001 Then
                    ' Impurities are counted from 1 and table rows from 0. This assumes both lists
                    ' are in the same order.
                    IonT.IonTable.Rows(intLoop - 1)("COL_MAT_CONC") = Format(Conc, "#0.00")
                Else
                    IonT.IonTable.Rows(intLoop - 1)("COL_MAT_CONC") = RosaMain.getFormatedNum(Conc)
                End If

        End Select
        TDBGridIons.DataSource = IonT.IonTable
        Call UpdateFeedTabControls(3, "frmMain:AdjustChems")
        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:AdjustChems")
    End Sub

    ''' <summary>
    ''' CheckedChanged also fires on unchecking and during form load. Only a checked button on a
    ''' loaded form is acted on.
    ''' </summary>
    Private Sub rbNoChem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNoChem.CheckedChanged
        Dim strError As String
        Dim intIndexCa As Short
        On Error GoTo L0
        If Not bFormLoaded Then Exit Sub
        If Not rbNoChem.Checked Then Exit Sub
        oProject.Item(CStr(cState.nCurrentCase)).ScalingType = 0
        ' 20070803, ScalingNoChemical in ScalingType=0 is applied only when recovery=0 as the low solubility lime/acid feed has to be used to achieve SDI/LSI solubility for the lowest pH (Partial impurity in both adjusted and feed solutions), otherwise migh be scaling.
        oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes(1).SideFeed.DegasOption = cSideFeed.eDegasType.NoDegas

        AdjPhControls(False)

        intIndexCa = 0
        txtCaLeak.Enabled = False
        txtMgLeak.Enabled = False
        ' 20070209, resets the frame back to Click2DoseOption = 0 without chemical generated from Cal_>ScaleUnPrecip.
        oProject.Item(CStr(cState.nCurrentCase)).Dosing_Chem.RName = "" ' Set dosing chemical to no chemical dosing
        strError = ChkScaleNOChem(intIndexCa)
        ' On a check failure, the temperature or recovery named by the check is cleared and focus
        ' moves there, and no calculation runs. The scaling message is refreshed either way.
        If Trim(strError) > "" Then
            If intIndexCa = 1 Then txtScalingTemp.Text = "" Else txtScalingRecovery.Text = ""
            MsgBox(strError)
            If intIndexCa = 1 Then txtScalingTemp.Focus() Else txtScalingRecovery.Focus()
        Else
            CalScaleNoChem()
        End If
        ShwScaleMsg()

        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:rbNoChem_CheckedChanged")
    End Sub

    Private Sub rbUserAdjPh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbUserAdjPh.Click
    End Sub
    Private Sub rbUserAdjPh_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbUserAdjPh.CheckedChanged
        'the skip is true twice due to two click and execute this routine twice
        If Not bFormLoaded Then Exit Sub
        If Not rbUserAdjPh.Checked Then Exit Sub

        On Error GoTo L0

        oProject.Item(CStr(cState.nCurrentCase)).ScalingType = 1
        ' An existing dosing chemical is kept. Only an empty one is taken from the combo box.
        If oProject.Item(CStr(cState.nCurrentCase)).Dosing_Chem.RName = "" Then 'rbUserAdjPh.Click then set Dosing chem to last selected chemical
            oProject.Item(CStr(cState.nCurrentCase)).Dosing_Chem.RName = cboScalingDosingChem.Text ' when no dosing chemical is set
        End If
        AdjPhControls(True)
        txtMgLeak.Enabled = False
        txtCaLeak.Enabled = False
        ' Checking rbAdjFeed also sets ScalingAcidWater through its own handler. The next line
        ' sets it directly as well.
        rbAdjFeed.Checked = True
        oProject.Item(CStr(cState.nCurrentCase)).ScalingAcidWater = True

        ' Switch to pH precipitation LSI/SDI calculation base, thus calcation result display goes back to caption.
        ShwSDI_LSICaption(oProject.Item(CStr(cState.nCurrentCase)))

        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:rbUserAdjPh_CheckedChanged")
    End Sub

    ''' <summary>
    ''' Enables or disables every input that belongs to pH adjustment, in one place.
    ''' </summary>
    Private Sub AdjPhControls(ByVal bON As Boolean)
        cboScalingDosingChem.Enabled = bON
        txtScalePh.Enabled = bON
        txtScaleConc.Enabled = bON ' 20090908: Move to AdjPhControls to disable conc. edit and calculation when no PH adjustment is used.
        btnCalScaleConc.Enabled = bON ' 20090908: Move to AdjPhControls to disable conc. edit and calculation when no PH adjustment is used.
        btnCalScalePh.Enabled = bON ' 20100204: Move to AdjPhControls to disable conc. edit and calculation when no PH adjustment is used.
    End Sub

    Private Sub rbIonExch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbIonExch.CheckedChanged
        '20050615 This subroutine checks for Scaling chem. dosing and enters the result message into lblScalingInfo
        ' 20070802: Replace IndexCa & IndexSO4 by intIndexCa.
        Dim intIndexCa As Short
        Dim strError As String
        On Error GoTo L0
        If Not bFormLoaded Then Exit Sub
        If rbIonExch.Checked Then
            oProject.Item(CStr(cState.nCurrentCase)).ScalingType = 2
            ' 20070723: calculate ionexchanger first ptimize selection after the summary and element tabpage disply for ScalingIonEx
            cState.bDraw = True

            AdjPhControls(False)
            lblMgLeak.Enabled = True
            lblMgLeakUnit.Enabled = True
            lblCaLeak.Enabled = True
            lblCaLeakUnit.Enabled = True
            txtMgLeak.Enabled = True ' 20100201 Move here to enable the Mg leak txtbox when Ionex. is chosen.
            txtCaLeak.Enabled = True ' 20100201 Move here to enable the Ca leak txtbox when Ionex. is chosen.
            ' 20070209, Check that ion exchanger has been selected and resets the frame back to Click2DoseOption = 0 without chemical generated from Cal_>ScaleUnPrecip.
            oProject.Item(CStr(cState.nCurrentCase)).Dosing_Chem.RName = "" ' Set dosing chemical to no chemical dosing
            strError = ChkScaleSoftening(intIndexCa) ' 20091016: remove intIndexMg in ChkScaleSoftening as it is already included in Ca.
            '20070412 or user could select this chemical but it does not matter
            '20080815 Change MsgBox to frmMain.txtScaleInfo.txt
            Dim strTitle As String
            strTitle = "Scaling"
            ' Only the zh-CN culture gets a translated title. All others keep the English text.
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                strTitle = RosaMain.rm.GetString("Scaling")
            End If
            ' On a check failure, the info label is hidden and no softening calculation runs.
            If Trim(strError) > "" Then
                lblScalingInfo.Visible = False

                MessageBox.Show(strError, strTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)

            Else
                CalScaleSoftening()
            End If
            ShwScaleMsg()

        End If

        Exit Sub
L0:
        RosaMain.EH.LogError(Err, "frmMain:rbIonExch_CheckedChanged")
    End Sub

    Private Sub txtScalingRecovery_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtScalingRecovery.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter is turned into Tab so that focus leaves the box and the Leave handler commits the
        ' value.
        If KeyAscii = 13 Then SendKeys.Send("{TAB}")
    End Sub


    Private Sub txtScalingRecovery_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScalingRecovery.Leave
        Call UpdateScalingRecovery()
    End Sub

    Private Sub txtScalingTemp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtScalingTemp.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Same Enter-to-Tab handling, so that UpdateScalingTemp runs on Leave.
        If KeyAscii = 13 Then SendKeys.Send("{TAB}")
    End Sub


    Private Sub txtScalingTemp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScalingTemp.Leave
        Call UpdateScalingTemp()
    End Sub

    ' 20070803: Change the dosing option back when the acid in feed or anti&acid in the product is selected and then apply LSI/SDI for no appropriate choice.
    Private Sub rbOrigFeed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOrigFeed.CheckedChanged
        If Not bFormLoaded Then Exit Sub
        ' ScalingAcidWater records which feed the scaling result is based on: False for the
        ' original feed, True for the adjusted one.
        If rbOrigFeed.Checked Then
            oProject.Item(CStr(cState.nCurrentCase)).ScalingAcidWater = False
        End If
    End Sub

    Private Sub rbAdjFeed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAdjFeed.CheckedChanged
        If Not bFormLoaded Then Exit Sub
        If rbAdjFeed.Checked Then
            oProject.Item(CStr(cState.nCurrentCase)).ScalingAcidWater = True
        End If
    End Sub
End Class
