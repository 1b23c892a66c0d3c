''' <summary>
''' The Feedwater, Scaling and System Configuration tabs: feed streams, the waters the scaling
''' grid shows, a loaded water profile and the pass choice.
''' </summary>
<Collection("RosaMain")>
Public Class FeedWaterTests
    Inherits MainWindowTest

    ''' <summary>The Scaling tab's grid of the Feed, Adj. Feed and Concentrate columns.</summary>
    Private Function ScalingGrid() As clsScalingTable
        Return CType(GetType(frmNewMain).GetField("ScalingT", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), clsScalingTable)
    End Function

    <Fact>
    Public Sub FeedStreamSpinnerPromptsOnceThePressIsOverAndAddsOrRemovesOneFeed()
        f.udFeedStreams.Enabled = True
        ' an arrow steps the spinner on mouse-down: the prompt comes after it, once, and No puts the count back
        f.udFeedStreams.UpButton()
        Assert.DoesNotContain("ADD WATER", sCaptions)
        Pump()
        Assert.Single(sCaptions.Where(Function(s) s = "ADD WATER"))
        Assert.Equal(1, CurrentCase().WaterFeeds.Count)
        Assert.Equal(1D, f.udFeedStreams.Value)
        ' Yes, then Cancel in the percentage box: the count goes back as well
        Answer("ADD WATER", Sub(o) o.DialogResult = DialogResult.Yes)
        f.udFeedStreams.UpButton()
        Pump()
        Assert.Contains("NEW FEED", sCaptions)
        Assert.Equal(1, CurrentCase().WaterFeeds.Count)
        Assert.Equal(1D, f.udFeedStreams.Value)
        ' three feeds made by hand: one step down removes one feed
        CallForm("AddWater2Feeds", "", 0.3)
        CallForm("AddWater2Feeds", "", 0.2)
        f.udFeedStreams.Value = 3
        f.udFeedStreams.DownButton()
        Pump()
        Assert.Equal(2, CurrentCase().WaterFeeds.Count)
    End Sub

    <Fact>
    Public Sub FeedAddedWithoutItsIonsHasTheDefaultPhAndDilutesTheMix()
        EnterFeed()
        f.txtFeedPh.Text = "7.0"
        CallForm("UpdateFeedPH")
        Dim dTDS As Double = CurrentCase().WaterFed.TDS.Value
        Answer("ADD WATER", Sub(o) o.DialogResult = DialogResult.Yes)
        Answer("NEW FEED", Sub(o) o.DialogResult = DialogResult.OK)
        Answer("WATER CONCENTRATION", Sub(o) o.DialogResult = DialogResult.No)
        f.udFeedStreams.UpButton()
        Pump()

        ' 10 % of an empty feed at pH 7.6: it dilutes the mix and brings no acid
        Assert.Equal(7.6, CurrentCase().WaterFeeds(2).pH)
        Assert.InRange(CurrentCase().WaterFed.pH, 7.0, 7.6)
        Assert.InRange(CurrentCase().WaterFed.Equi_CO2 / (0.9 * CurrentCase().WaterFeeds(1).Equi_CO2), 0.999, 1.001)
        Assert.InRange(CurrentCase().WaterFed.TDS.Value / (0.9 * dTDS), 0.999, 1.001)
    End Sub

    <Fact>
    Public Sub SingleFeedMixtureKeepsTheFeedCO2()
        EnterFeed()
        Assert.True(CurrentCase().WaterFeeds(1).Equi_CO2 > 0)
        Assert.Equal(CurrentCase().WaterFeeds(1).Equi_CO2, CurrentCase().WaterFed.Equi_CO2)
        ' the file holds no CO2: a reopened feed has it again
        Dim sFile As String = Path.Combine(sOutDir, "co2.rosa")
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        Assert.Equal(CurrentCase().WaterFed.Equi_CO2, New clsGetProject().GetProject(sFile, f.ToolStripProgressBar1).Item("1").WaterFed.Equi_CO2, 4)
    End Sub

    <Fact>
    Public Sub AdjustedFeedCO3RowFollowsTheDosingPh()
        EnterFeed()
        ClickTab(2)
        Dim oGrid As clsScalingTable = ScalingGrid()
        Dim r As DataRow
        ' at the feed's own pH nothing is dosed: the adjusted feed's carbonates are the feed's
        f.txtScalePh.Text = CStr(CurrentCase().WaterFed.pH)
        CallForm("CalcScalePh")
        For Each sRow As String In {"CO3 (mg/l)", "CO2 (mg/l)"}
            r = oGrid.ScalingTable.Rows.Cast(Of DataRow).First(Function(x) CStr(x(0)) = sRow)
            Assert.Equal(CDbl(r(1)), CDbl(r(2)), 2)
        Next
        f.txtScalePh.Text = "6.5"
        CallForm("CalcScalePh")
        r = oGrid.ScalingTable.Rows.Cast(Of DataRow).First(Function(x) CStr(x(0)) = "CO3 (mg/l)")
        Dim oAdj As cWater = CurrentCase().Fed_Adjusted
        Assert.Equal(6.5, oAdj.pH)
        Assert.Equal(oAdj.Impurities(oAdj.fdSoluteIndex("CO3")).Concentration.Value.ToString("0.000"), CStr(r(2)))
        Assert.True(CDbl(r(2)) < CDbl(r(1)) / 5)
    End Sub

    <Fact>
    Public Sub ScalingTabShowsAFeedGivenOnlyByItsTds()
        f.cboWater.SelectedIndex = 1
        f.txtFeedTDS.Text = "1500"
        CallForm("UpdateFeedTDS")
        f.txtFeedPh.Text = "7.3"
        CallForm("UpdateFeedPH")
        ClickTab(2)
        Dim oGrid As clsScalingTable = ScalingGrid()
        Assert.Equal("7.3", CStr(oGrid.ScalingTable.Rows(0)(1)))
        Assert.Equal(1500.0, CDbl(oGrid.ScalingTable.Rows(3)(1)))
        ' the ionic strength is the NaCl's: 1500 / 58.443 mmol/l, then 900 / 58.443
        Assert.Equal("0.026", CStr(oGrid.ScalingTable.Rows(4)(1)))
        f.txtFeedTDS.Text = "900"
        CallForm("UpdateFeedTDS")
        ClickTab(2)
        Assert.Equal("0.015", CStr(oGrid.ScalingTable.Rows(4)(1)))
    End Sub

    <Fact>
    Public Sub MixOfFeedsShowsItsOwnSaturations()
        EnterFeed()
        Answer("ADD WATER", Sub(o) o.DialogResult = DialogResult.Yes)
        Answer("NEW FEED", Sub(o) o.DialogResult = DialogResult.OK)
        Answer("WATER CONCENTRATION", Sub(o) o.DialogResult = DialogResult.No)
        f.udFeedStreams.UpButton()
        Pump()
        ClickTab(2)
        f.rbNoChem.Checked = True
        ' with nothing dosed, the mix's saturations are the adjusted feed's
        Dim oGrid As clsScalingTable = ScalingGrid()
        Dim rSat As List(Of DataRow) = oGrid.ScalingTable.Rows.Cast(Of DataRow).Where(Function(x) CStr(x(0)).Contains("Saturation")).ToList()
        Assert.Equal(6, rSat.Count)
        Assert.True(CDbl(rSat(0)(1)) > 0)
        For Each r As DataRow In rSat
            Assert.Equal(CStr(r(2)), CStr(r(1)))
        Next
    End Sub

    <Fact>
    Public Sub LoadedWaterProfileSetsTheSystemPh()
        EnterFeed()
        Dim sLib As String = Path.Combine(sOutDir, "lib")
        Directory.CreateDirectory(sLib)
        cState.sWaterLibFolder = sLib
        cWaterProfile.Clear()
        cWaterProfile.dCa = 95 : cWaterProfile.dNa = 150 : cWaterProfile.dHCO3 = 250 : cWaterProfile.dCl = 200 : cWaterProfile.dPh = 7.8 : cWaterProfile.dTempC = 25 : cWaterProfile.dTempF = 77
        cWaterProfile.Save(Path.Combine(sLib, "well.xml"))
        cWaterProfile.Clear()
        ' the library window chooses the profile and opens it
        Dim tPick As New Timer With {.Interval = 10}
        AddHandler tPick.Tick, Sub()
                                   For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If TypeOf o Is frmWaterLib AndAlso o.Visible Then
                                           tPick.Stop()
                                           CType(o.Controls.Find("lstProfiles", True)(0), ListBox).SelectedIndex = 0
                                           CType(o.Controls.Find("btnOpen", True)(0), Button).PerformClick()
                                       End If
                                   Next
                               End Sub
        ClickTab(1)
        tClose.Stop()
        tPick.Start()
        f.btnOpenWaterProfileLibrary.PerformClick()
        tPick.Dispose()
        tClose.Start()
        Assert.Equal(7.8, CurrentCase().WaterFeeds(1).pH)
        Assert.Equal("7.80", f.lblSystemPh.Text)
    End Sub

    <Fact>
    Public Sub RefusedPass2LeavesPass1Chosen()
        ClickTab(3)
        Dim nShown As Integer = sCaptions.Count
        f.rbCurrentPass2.PerformClick()
        Application.DoEvents()
        Assert.Equal(nShown + 1, sCaptions.Count)
        Assert.True(f.rbCurrentPass1.Checked)
        Assert.Equal(1, cState.nCurrentPass)
        ' the next vessel count goes to pass 1
        f.txtNumPV.Text = "3"
        Assert.Equal(3, CurrentCase().RO_System.Passes(1).Stages("1").Num_PVs)
        ' a count of zero changes the drawing no more than the stage
        f.txtNumPV.Text = "0"
        Assert.Equal(3, CType(CallForm("GetCurrentSmartStage"), cSmartStage).nPVs)
        Assert.Equal(0, RosaMain.EH.colMsg.Count)
    End Sub

    <Fact>
    Public Sub NewProjectReopensWithItsDosingChemical()
        ' an opened case without its chemical checks an acid-lowered pH as if dosed with a base
        CallForm("ResetProject")
        Dim sFile As String = Path.Combine(sOutDir, "new.rosa")
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        Assert.Equal("H2SO4", New clsGetProject().GetProject(sFile, f.ToolStripProgressBar1).Item("1").Dosing_Chem.RName)
    End Sub

End Class
