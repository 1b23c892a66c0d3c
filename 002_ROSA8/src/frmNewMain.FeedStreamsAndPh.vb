' Keeps the current case's feed waters consistent when the user changes the number of feeds, a
' feed's percentage, pH or TDS, or an ion value on the feed tab. Adding a feed builds a new water
' and shifts the other feeds' fractions so that all fractions still sum to one; removing a feed
' folds its fraction into the new last feed. After either change the mixture, summed TDS and mix
' temperature are recomputed before the display is refreshed. A pH change passes through
' ReDisplayDataonNewpH, which calls ReCalcSolutionOnpH to redistribute carbonate and boron species
' and then rebalances the ions. Each method logs its errors through EH instead of raising them.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Math
Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region "Form Declaration"

#End Region

#Region "Recalculation of Feed Percentages"

    ''' <summary>
    ''' Runs after the feed-count control changes and compares the new count with the number of
    ''' stored feeds. A higher count adds one feed; otherwise, when more than one feed exists, the
    ''' last feed is removed.
    ''' </summary>
    Private Sub UpdateFeedStreams()
        Dim sPct As Double
        Dim vPct As Object
        On Error GoTo L0
        Dim pct2C As Double
        Dim pct2F As Double
        Dim nNewTot As Short
        Dim nOldTot As Short
        ' The stored count is the reference value, and the control is set back to it whenever the
        ' user declines or cancels.
        nOldTot = oProject(cState.nCurrentCase).WaterFeeds.Count
        If udFeedStreams.Value > nOldTot Then
            Dim intRes As Integer
            intRes = MsgBox("Do you want to add another feed to the system?", MsgBoxStyle.YesNo, "ADD WATER")
            If intRes = MsgBoxResult.Yes Then
                ' Entries outside 0 to 100 prompt again; a non-numeric entry, including Cancel,
                ' leaves without adding a feed and puts the previous number back, as No does.
                Do While IsNothing(vPct) Or (CDbl(vPct) > 100 Or CDbl(vPct) <= 0)
                    ' vPct starts as Nothing, so the loop runs at least once. The prompt's default
                    ' of 10 becomes a fraction of 0.1.
                    vPct = InputBox("Enter feed percentage.", "NEW FEED", 10)
                    If Not (IsNumeric(vPct)) Then udFeedStreams.Value = nOldTot : Exit Sub
                    sPct = CDbl(vPct) / 100
                Loop
                intRes = MsgBox("Carry ion concentration over?", MsgBoxStyle.YesNo, "WATER CONCENTRATION")
                ' The new water is created with the entered fraction. The returned count is then
                ' used as the new feed's position in every later lookup.
                nNewTot = AddWater2Feeds(Trim(TextAfterDelimiter(cboWater.Text, ":")), sPct)
                If intRes = MsgBoxResult.Yes Then
                    ' Copies the ion data of the feed shown at the moment into the new feed, so
                    ' the new feed begins as a copy of that water and not with default
                    ' concentrations.
                    oProject(cState.nCurrentCase).CpWaterData(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed), oProject(cState.nCurrentCase).WaterFeeds.Item(nNewTot), False)
                End If
                oProject(cState.nCurrentCase).WaterFeeds.Item(nNewTot).FeedNum = nNewTot    'Temporary set as assigned Water Import Setup as Feednum
                ' The new feed is excluded from the total, so the other feeds give up its share
                ' evenly. For example, feeds of 0.6 and 0.4 plus a new 10% feed become 0.55, 0.35
                ' and 0.1.
                RecalcFeedPct(sPct * 100, nNewTot)
            Else
                udFeedStreams.Value = nOldTot   'Put the previous number back to the value
                Exit Sub
            End If
            FillFeeds(oProject(cState.nCurrentCase).WaterFeeds)
            oProject(cState.nCurrentCase).CalWaterMixture("udFeedStreams_ValueChanged")
            DisplayConcSum()
            pct2F = LoadTotalIons()
            ' The mixed water's TDS is replaced by the sum over all feeds, and its ionic strength
            ' is reset to zero along with it, as in the other update paths.
            pct2C = FeedsTDSSum()
            txtFeedTDS.Text = getFormatedNum(pct2C)
            oProject(cState.nCurrentCase).WaterFed.TDS.Value = pct2C
            oProject(cState.nCurrentCase).WaterFed.IonStrength = 0
            CalcMixTemp(oProject(cState.nCurrentCase))
            DisplayFeedingData(True, "frmMain:UpdateFeedStreams")
            ' The combo lists positions starting at 1 while SelectedIndex starts at 0, so the new
            ' feed, which is last, is selected at nNewTot - 1.
            cboFeedNo.SelectedIndex = nNewTot - 1
        ElseIf nOldTot > 1 Then
            Dim nCurFeedPct As Short
            nNewTot = nOldTot - 1
            nCurFeedPct = oProject(cState.nCurrentCase).WaterFeeds.Count
            ' The removed feed's fraction is added to the feed that becomes last, so the total
            ' stays the same. For example, 0.5, 0.3 and 0.2 become 0.5 and 0.5.
            sPct = oProject(cState.nCurrentCase).WaterFeeds.Item(nCurFeedPct).Feeding_Fraction
            oProject(cState.nCurrentCase).WaterFeeds.Remove(nCurFeedPct)
            nCurFeedPct = oProject(cState.nCurrentCase).WaterFeeds.Count
            oProject(cState.nCurrentCase).WaterFeeds.Item(nCurFeedPct).Feeding_Fraction += sPct
            FillFeeds(oProject(cState.nCurrentCase).WaterFeeds)
            ' The current feed index is clamped because the feed it pointed at may have been the
            ' one removed.
            If cState.nCurrentFeed > nCurFeedPct Then cState.nCurrentFeed = nCurFeedPct
            cboFeedNo.Text = oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).FeedNum
            oProject(cState.nCurrentCase).CalWaterMixture("udFeeds")
            DisplayConcSum()
            pct2F = LoadTotalIons()
            pct2C = FeedsTDSSum()
            txtFeedTDS.Text = getFormatedNum(pct2C)
            oProject(cState.nCurrentCase).WaterFed.TDS.Value = pct2C
            oProject(cState.nCurrentCase).WaterFed.IonStrength = 0
            CalcMixTemp(oProject(cState.nCurrentCase))
            UpdateFeedPH()
        End If
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:UpdateFeedStreams")
    End Sub

    ''' <summary>
    ''' Applies the pH typed for the current feed. A value that is non-numeric or unchanged does
    ''' nothing, and a value outside the open range 0 to 14 puts the stored pH back, or 7.4 when the
    ''' case or feed index is out of range.
    ''' </summary>
    Private Sub UpdateFeedPH()
        On Error GoTo L0

        Dim dblPH As Double
        Dim dblTDS As Double

        If Not IsNumeric(txtFeedPh.Text) Then Exit Sub
        dblPH = CDbl(txtFeedPh.Text)
        ' dblTDS holds the feed's current pH here, not a TDS value, and is compared with the entry
        ' and later used to restore it.
        dblTDS = oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH
        If dblPH = dblTDS Then Exit Sub
        If dblPH >= 14 Or dblPH <= 0 Then
            If cState.nCurrentCase > 0 And cState.nCurrentCase <= oProject.GetMaxCaseNum Then
                If cState.nCurrentFeed > 0 And cState.nCurrentFeed <= oProject(cState.nCurrentCase).WaterFeeds.Count Then
                    Me.txtFeedPh.Text = CStr(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH)
                Else
                    Me.txtFeedPh.Text = "7.4"
                End If
            Else
                Me.txtFeedPh.Text = "7.4"
            End If
            Exit Sub
        End If

        ' When ions are entered, the new pH is applied to the feed, the mixture is recomputed, and
        ' the species are redistributed through ReDisplayDataonNewpH.
        If cState.nCurrentCase > 0 And cState.nCurrentCase <= oProject.GetMaxCaseNum And oProject(cState.nCurrentCase).EnterIons Then
            If cState.nCurrentFeed > 0 And cState.nCurrentFeed <= oProject(cState.nCurrentCase).WaterFeeds.Count Then
                dblTDS = oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH
                oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH = dblPH
                oProject(cState.nCurrentCase).CalWaterMixture("ChangeFeedPH")

                mblnEnableScaling = ChkScaling()

                'Change pH for soluble calcium, reverify ion balance and recalculate all parameters
                If ReDisplayDataonNewpH(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed), dblPH, "frmMain:UpdateFeedPH") Then
                    LoadCalIonConc2Grid(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed), "frmMain:ChangeFeedPH")
                    oProject(cState.nCurrentCase).CalWaterMixture("ChangeFeedPH")
                    lblSystemPh.Text = oProject(cState.nCurrentCase).WaterFed.pH.ToString("0.00")
                    ' The adjusted feed takes the blended pH that the mixture produces, so the
                    ' scaling pH shown follows the system pH rather than the single feed.
                    oProject(cState.nCurrentCase).Fed_Adjusted.pH = oProject(cState.nCurrentCase).WaterFed.pH
                    txtScalePh.Text = getFormatedNum(oProject(cState.nCurrentCase).Fed_Adjusted.pH)
                    dblTDS = LoadTotalIons()
                Else
                    ' On failure the saved pH is put back and the mixture recomputed, so that the
                    ' blend matches the restored feed again.
                    oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH = dblTDS
                    oProject(cState.nCurrentCase).CalWaterMixture("ChangeFeedPH")
                    txtFeedPh.Text = oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH
                End If
            End If
        ElseIf Not oProject(cState.nCurrentCase).EnterIons Then    'If directly change water's pH then set fed and blended water's pH as directly converted into double value. Relavant changes in other water data is not concerned here.
            ' Without entered ions, only the pH values of the feed and the mixed water change; the
            ' ion data is left as it is.
            oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH = dblPH
            oProject(cState.nCurrentCase).WaterFed.pH = dblPH
        End If
        ' Both labels are rewritten from the stored values, so the text box always shows the pH
        ' that was actually kept, with one decimal.
        lblSystemPh.Text = oProject(cState.nCurrentCase).WaterFed.pH.ToString("0.00")
        txtFeedPh.Text = oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).pH.ToString("0.0")
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:UpdateFeedPH")
    End Sub

    ''' <summary>
    ''' Sets the new pH on the water, then redistributes its species and rebalances the ions with
    ''' the named balancing cation and anion before refreshing the grid, sums and TDS. Returns False
    ''' when the water is Nothing or the recalculation fails.
    ''' </summary>
    Private Function ReDisplayDataonNewpH(ByRef o As cWater, ByVal newPH As Double, ByVal sFrom As String) As Boolean
        Dim defblnAdjpH As Boolean
        On Error GoTo L0

        Dim oldOH As Double

        Dim blnCal As Boolean = False
        'Check whether the solution has only one pH or not . Here for some special kinds of water (such as ultra pure water from uf)
        'the pH of this water type will not be changed.  This technique is specially applied for RO
        If o Is Nothing Then Exit Function
        ' The old pH is kept so it can be restored if the recalculation fails.
        oldOH = o.pH

        'It's no need to convert solube calcium to Ca+ before adjusting pH
        o.pH = newPH

        ' defblnAdjpH is passed by reference and set inside when both carbonate species are at
        ' trace level. It decides below whether the new pH stays after a failure.
        blnCal = ReCalcSolutionOnpH(o, defblnAdjpH)


        If blnCal Then

            'Adjust the value of molecular in each impurity
            o.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
            gblnDataChanged = True
            LoadCalIonConc2Grid(o, "ReDisplayDataonNewpH")
            DisplayConcSum()

            ' Unlike the other paths, the TDS sum is shown with no decimals here.
            txtFeedTDS.Text = Format(FeedsTDSSum(), "0")

            ReDisplayDataonNewpH = True
        Else
            'If return value is false, it may be blnAdjpH = False or both blnAdjpH and caltoolMSgbox = FALSE (the latter case include fdTDS has not been defined)
            'In latter case, only restore the old pH value. We should keep the old data untouched
            If Not defblnAdjpH Then o.pH = oldOH
        End If
        Exit Function
L0:
        Call EH.LogError(Err(), "frmMain:ReDisplayDataonNewpH")
        ' After an error the result is the recalculation flag as far as it had been set, so a
        ' failure inside the balancing step still returns True.
        ReDisplayDataonNewpH = blnCal
    End Function


    'Function is to recalculate absolute values for the given concentrations and the vaule of pH adjusted.
    Private Function ReCalcSolutionOnpH(ByRef o As cWater, ByRef blnNoCal As Boolean) As Boolean
        ' Returns True whenever it finishes and False only after an error. blnNoCal becomes True
        ' only when both carbonate and bicarbonate are below their trace levels.
        Dim CO3 As Double
        Dim HCO3 As Double
        Dim intErrIon As Integer
        Dim BoronInd As Short
        Dim BorateInd As Short
        Dim TotB As Double
        Dim OH As Double
        Dim sngFra As Double
        Dim oFed As cROSAFeed
        Dim blnCalculated As Boolean
        Dim s1 As String = ""
        On Error GoTo L0

        oFed = New cROSAFeed

        BoronInd = o.fdSoluteIndex("H3BO3")
        BorateInd = o.fdSoluteIndex("H2BO3")
        TotB = 0
        ' Boric acid and borate are added into one boron total that is split again later, and
        ' carbonate and bicarbonate are matched by short name without regard to case or spaces.
        For i As Short = 1 To o.Impurities.Count
            If BoronInd = i Then
                TotB += o.Impurities.Item(i).Concentration.Value

            ElseIf BorateInd = i Then
                TotB += o.Impurities.Item(i).Concentration.Value
            End If
            If UCase(Trim(o.Impurities.Item(i).Component.Short_Name)) = "CO3" Then
                CO3 = o.Impurities.Item(i).Concentration.Value
            ElseIf UCase(Trim(o.Impurities.Item(i).Component.Short_Name)) = "HCO3" Then
                HCO3 = o.Impurities.Item(i).Concentration.Value
            End If
        Next  'i
        If CO3 < gdblTraceCarbonate And HCO3 < gdblTraceBicarbonate Then
            blnNoCal = True
        Else
            ' When both carbonate species are present, a pH of 10.5 or more solves for bicarbonate
            ' and a lower pH solves for carbonate. When only one is present, the absent one is
            ' solved for. A value exactly at its trace level counts as absent.
            If CO3 > gdblTraceCarbonate And HCO3 > gdblTraceBicarbonate Then
                If o.pH >= 10.5 Then
                    OH = o.CalcGasEquilibrium(cWater.CalEquilibrium.calHCO3, intErrIon, s1, gdblTraceCarbonate, gdblTraceBicarbonate)
                Else
                    OH = o.CalcGasEquilibrium(cWater.CalEquilibrium.calCO3, intErrIon, s1, gdblTraceCarbonate, gdblTraceBicarbonate)
                End If
            ElseIf HCO3 <= gdblTraceBicarbonate Then
                OH = o.CalcGasEquilibrium(cWater.CalEquilibrium.calHCO3, intErrIon, s1, gdblTraceCarbonate, gdblTraceBicarbonate)
            ElseIf CO3 <= gdblTraceCarbonate Then
                OH = o.CalcGasEquilibrium(cWater.CalEquilibrium.calCO3, intErrIon, s1, gdblTraceCarbonate, gdblTraceBicarbonate)
            End If
            blnCalculated = True
        End If
        ' The neutral fraction at the new pH splits the boron total. For example, a total of 2
        ' with a fraction of 0.9 gives 1.8 boric acid and 0.2 borate.
        sngFra = oFed.BoronNeutralFraction(o.pH, mstrBalCatIon, mstrBalAnion, o)
        o.Impurities.Item(BoronInd).Concentration.Value = sngFra * TotB     ' Boric acid
        o.Impurities.Item(BorateInd).Concentration.Value = (1 - sngFra) * TotB 'Borate

        Return True
L0:
        blnCalculated = False
        Call EH.LogError(Err(), "frmMain:ReCalcSolutionOnpH")
        Return blnCalculated

    End Function

    ''' <summary>
    ''' Builds a new feed water from the configured impurity data, with the given fraction, the
    ''' form's temperature and unit, and a feed number one above the highest existing FeedNum.
    ''' Returns the new feed count, or 0 after an error.
    ''' </summary>
    Private Function AddWater2Feeds(ByVal WTyp As String, Optional ByVal dblFraction As Double = 1) As Short
        Dim cMaxFeedNo As Short
        On Error GoTo L0
        Dim FeedNo As Short
        For FeedNo = 1 To oProject(cState.nCurrentCase).WaterFeeds.Count
            ' Taking the highest FeedNum instead of the count keeps the collection key unique
            ' after removals. For example, feeds numbered 1 and 3 give a new feed number 4.
            If cMaxFeedNo < oProject(cState.nCurrentCase).WaterFeeds.Item(FeedNo).FeedNum Then
                cMaxFeedNo = oProject(cState.nCurrentCase).WaterFeeds.Item(FeedNo).FeedNum
            End If
        Next
        Dim srcWater As New cWater("frmMain:AddWater2Feeds")

        goRosa.GetWaterImpurityDataXML(srcWater, goConfigDB)

        With srcWater
            .Feeding_Fraction = dblFraction
            .FeedNum = cMaxFeedNo + 1
            ' The pH given to a feed without one, so an empty feed dilutes the mix and brings no acid.
            .pH = 7.6
            .Water_Type = WTyp
            If IsNumeric(Me.txtFeedTemp.Text) Then
                .Temperature.Value = CDbl(txtFeedTemp.Text)
            End If

            ' Unit index 1 is Celsius when the first unit is selected, and 2 is Fahrenheit
            ' otherwise. The temperature value is kept as typed and not converted.
            If cboTempUnit.SelectedIndex = 0 Then
                .Temperature.Unit_Index = 1
                .Temperature.Unit = "°C"
            Else
                .Temperature.Unit_Index = 2
                .Temperature.Unit = "°F"
            End If
        End With

        oProject(cState.nCurrentCase).WaterFeeds.Add(srcWater, CStr(srcWater.FeedNum))
        AddWater2Feeds = oProject(cState.nCurrentCase).WaterFeeds.Count           'Do not need to set the feednum here again

        Exit Function
L0:
        Call EH.LogError(Err(), "frmMain:AddWater2Feeds")
    End Function

    ''' <summary>
    ''' Sets feed intFeed to pctEntry percent and spreads the excess over 100 evenly across the
    ''' other feeds, clamping each at zero. The target then takes 1 minus the others, so the total
    ''' is exactly 1.
    ''' </summary>
    Private Sub RecalcFeedPct(ByVal pctEntry As Double, ByVal intFeed As Short)
        'pctEntry as changed percentage
        Dim pctTot As Double
        Dim intFd As Short
        On Error GoTo L0
        Dim i As Short
        Dim pctRes As Double
        Dim pctThis As Double
        For i = 1 To oProject(cState.nCurrentCase).WaterFeeds.Count
            If i <> intFeed Then
                pctTot += oProject(cState.nCurrentCase).WaterFeeds.Item(i).Feeding_Fraction * 100
                intFd += 1
            End If
        Next
        ' pctRes is the excess in percent. For example, feeds 0.5, 0.3 and 0.2 with feed 3 set to
        ' 40 give 80 + 40 - 100 = 20, so each other feed loses 0.10.
        pctRes = pctTot + pctEntry - 100
        pctTot = 0
        For i = 1 To oProject(cState.nCurrentCase).WaterFeeds.Count
            If i <> intFeed Then
                pctThis = oProject(cState.nCurrentCase).WaterFeeds.Item(i).Feeding_Fraction - (pctRes / 100 / intFd)
                ' Clamping can leave the target short of its entry. For example, others of 0.9 and
                ' 0.05 with an entry of 50 become 0.675 and 0, and the target gets 0.325. With a
                ' single feed both loops are skipped and the target gets 1.
                oProject(cState.nCurrentCase).WaterFeeds.Item(i).Feeding_Fraction = IIf(pctThis >= 0, pctThis, 0)
                pctTot = pctTot + oProject(cState.nCurrentCase).WaterFeeds.Item(i).Feeding_Fraction
            End If
        Next
        oProject(cState.nCurrentCase).WaterFeeds.Item(intFeed).Feeding_Fraction = 1 - pctTot

        If pctRes <> 0 Then gblnDataChanged = True
        CalcMixTemp(oProject(cState.nCurrentCase))
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:RecalcFeedPct")
    End Sub

    ''' <summary>
    ''' Lists the positions 1 to Count, not the FeedNum values. An empty collection still lists "1",
    ''' so the combo is never empty.
    ''' </summary>
    Private Sub FillFeeds(ByRef oW As colStream)
        On Error GoTo L0
        Dim lIndex As Short
        cboFeedNo.Items.Clear()
        If oW.Count > 0 Then
            For lIndex = 1 To oW.Count
                cboFeedNo.Items.Add(CStr(lIndex))
            Next
        Else
            cboFeedNo.Items.Add("1")
        End If
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:FillFeeds")
    End Sub

    ''' <summary>
    ''' Applies the percentage typed for the current feed. With one feed the fraction is forced to
    ''' 1, and text that is non-numeric or out of range is replaced by the stored value.
    ''' </summary>
    Private Sub UpdateFeedPct()
        On Error GoTo L0
        Dim strPct As String
        strPct = Me.txtFeedPct.Text
        If IsNumeric(strPct) Then
            If oProject(cState.nCurrentCase).WaterFeeds.Count > 1 Then
                If CDbl(strPct) <= 100 And CDbl(strPct) > 0 Then
                    RecalcFeedPct(strPct, cState.nCurrentFeed)
                Else
                    MessageBox.Show("Feed percentage must be greater than 0 and not more than 100.", "Feed Water", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            ElseIf oProject(cState.nCurrentCase).WaterFeeds.Count = 1 Then
                oProject(cState.nCurrentCase).WaterFeeds.Item(1).Feeding_Fraction = 1.0
            End If
        End If
        ' Always rewrites the text from the stored fraction, so the value shown is the one
        ' RecalcFeedPct actually kept. For example, 0.4 shows as 40.0.
        txtFeedPct.Text = Format(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).Feeding_Fraction * 100, "#.0#")
        DisplayFeedingData(oProject(cState.nCurrentCase).EnterIons, "frmMain:UpdateFeedPct")
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:UpdateFeedPct")
    End Sub

    Private Sub UpdateFeedTDS()
        On Error GoTo L0
        Dim dblTDS As Double
        Dim strTDS As String
        strTDS = Me.txtFeedTDS.Text
        If IsNumeric(strTDS) Then
            dblTDS = CDbl(strTDS)
            ' A typed TDS is used only when ions are not entered. It replaces the mixed water's
            ' TDS, and the ions are then derived from it. When ions are entered, TDS is the sum of
            ' the ions, so the entry is ignored.
            If oProject(cState.nCurrentCase).EnterIons = False Then
                oProject(cState.nCurrentCase).WaterFed.TDS.Value = dblTDS
                oProject(cState.nCurrentCase).WaterFed.IonStrength = 0
                LoadIonsFromTDS(dblTDS)
                LoadCalIonConc2Grid(oProject(cState.nCurrentCase).WaterFed, "frmMain:txtTDS_KeyPress")
                LoadTotalIons()
            Else
                Exit Sub
            End If
        End If
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:UpdateFeedTDS")
    End Sub

    ''' <summary>
    ''' Runs after an ion cell in column nColIndex changes. When ReCalcSolution reports a change,
    ''' the carbonate and boron species are re-equilibrated at the feed's pH, the ions are
    ''' rebalanced, and the mixture, grid and TDS sum are refreshed. The scaling display is updated
    ''' in every case.
    ''' </summary>
    Private Sub UpdateFeedTabControls(ByVal nColIndex As Integer, sfrom As String)
        Dim blnAdjpH As Boolean
        On Error GoTo L0
        Dim lnNeedCal As Boolean
        Dim dblTDS As Double
        Dim TotalTDS As Double
        lnNeedCal = ReCalcSolution(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed), nColIndex)

        If lnNeedCal Then
            lnNeedCal = ReCalcSolutionOnpH(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed), blnAdjpH)

            oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed).CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
            gblnDataChanged = True
            oProject(cState.nCurrentCase).CalWaterMixture("UpdateFeedTabControls")

            LoadCalIonConc2Grid(oProject(cState.nCurrentCase).WaterFeeds.Item(cState.nCurrentFeed), "UpdateFeedTabControls")
            DisplayConcSum()
            dblTDS = LoadTotalIons()
            mblnEnableScaling = ChkScaling()
            Ctls4EnterIons(oProject(cState.nCurrentCase).EnterIons, "UpdateFeedTabControls")
            TotalTDS = FeedsTDSSum()
            txtFeedTDS.Text = getFormatedNum(TotalTDS)
            oProject(cState.nCurrentCase).WaterFed.TDS.Value = TotalTDS
            oProject(cState.nCurrentCase).WaterFed.IonStrength = 0
        End If
        Scaling(False, "frmMain:UpdateFeedTabControls")
        Exit Sub
L0:
        Call EH.LogError(Err(), "frmMain:UpdateFeedTabControls")
    End Sub

#End Region


End Class
