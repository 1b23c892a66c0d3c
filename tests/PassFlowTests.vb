''' <summary>
''' Two-pass projections run as RunTests runs them, on a design of pass 1 = 2 vessels × 6
''' elements and pass 2 = 1 × 6 at 30 gpm: the pass recycle set by its Max button, a permeate split
''' as the flow calculator leaves it, the pump power of a later run and the metric cost sheet.
''' </summary>
<Collection("RosaMain")>
Public Class PassFlowTests
    Inherits MainWindowTest

    Public Sub New()
        EnterFeed()
        f.rb2Pass.PerformClick()
        ClickTab(3)
        f.rbCurrentPass2.PerformClick()
        f.txtNumElements.Text = "6"
        f.rbCurrentPass1.PerformClick()
        f.txtNumPV.Text = "2"
        f.txtNumElements.Text = "6"
        CallForm("ChangePassFlow", 1, 0.5, frmNewMain.m_PassOpt.Recovery, "PassFlowTests")
        CallForm("ChangePassFlow", 1, 30.0, frmNewMain.m_PassOpt.feed, "PassFlowTests")
    End Sub

    Private Function Overview() As String
        Return File.ReadAllText(Path.Combine(sOutDir, "MyProject01Overview.html"))
    End Function

    Private Function StreamFlow(ByVal sName As String, ByVal sId As String) As Double
        Return CDbl(Regex.Match(Overview(), "<td>" & sName & "</td><td>" & sId & "\W*</td><td class=""n"">([\d.]+)</td>").Groups(1).Value)
    End Function

    ''' <summary>Column B of the cost sheet's row whose column A starts with sLabel.</summary>
    Private Function SheetValue(ByVal sLabel As String) As Double
        Dim oSheet As FarPoint.Win.Spread.SheetView = f.FpSpread1.Sheets(0)
        For r As Integer = 0 To oSheet.RowCount - 1
            If oSheet.Cells(r, 0).Text.StartsWith(sLabel) Then Return CDbl(oSheet.Cells(r, 1).Value)
        Next
        Throw New ArgumentException(sLabel)
    End Function

    ''' <summary>What the flow calculator leaves on OK for 30 gpm, 50 % and 80 % with 30 % (4.5 gpm) split off.</summary>
    Private Sub SplitDesign()
        With CurrentCase().RO_System.Passes(1)
            .PermeateSplitPercent = 0.3
            .PermeateSplitFlow.Value = 4.5
            .PermeateSplitFlow.Unit_Index = CurrentCase().WaterFed.Flow.Unit_Index
        End With
        CurrentCase().RO_System.Passes(2).Recovery = 0.8
        cState.bPermeateSplit = True
        CallForm("ChangePassFlow", 1, 30.0, frmNewMain.m_PassOpt.feed, "PassFlowTests")
    End Sub

    <Fact>
    Public Sub MaxPassRecycleRunBalancesThePassFeedAndDrawsTheDiagram()
        f.chkRecirc2.Checked = True
        CallForm("chkRecirc2_Click", f.chkRecirc2, EventArgs.Empty)
        f.btnSetMaxPassRecycle.PerformClick()

        ClickTab(4)

        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        Dim dFeed As Double = StreamFlow("Raw water", "1") + StreamFlow("Concentrate recycle to pass 1", "R")
        Assert.True(dFeed > 30.5)
        Assert.Equal(dFeed, StreamFlow("Pass feed", "2"), 2)
        Assert.Equal(dFeed, StreamFlow("Feed to stage 1", "3"), 2)
        Assert.Equal(dFeed, StreamFlow("Concentrate", "5") + StreamFlow("Permeate", "7"), 1)
        Assert.True(File.Exists(Path.Combine(sOutDir, "img.gif")))
        ' the pass summary's FeedFlow is the raw water's, for both passes
        Assert.Equal(2, Regex.Matches(Overview(), "<th>Raw water flow</th><td class=""n"">30.00</td>").Count)
    End Sub

    <Fact>
    Public Sub PermeateSplitRunGivesTheFlowCalculatorsFlows()
        SplitDesign()
        Assert.Equal(10.5, CurrentCase().RO_System.Passes(2).feed_stream.Flow.Value, 9)
        CallForm("ChangePassFlow", 2, 10.5, frmNewMain.m_PassOpt.feed, "PassFlowTests")
        Assert.Equal(15.0, CurrentCase().RO_System.Passes(1).permeate_stream.Flow.Value, 9)

        ClickTab(4)
        cState.bPermeateSplit = False

        Assert.Equal(15.0, StreamFlow("Permeate", "7"), 1)
        Assert.Equal(4.5, StreamFlow("Permeate split \(front\)", "S"), 2)
        Assert.Equal(10.5, StreamFlow("Feed to stage 1", "3A"), 2)
        Assert.Equal(12.9, CDbl(Regex.Match(Overview(), "Total system product</th><td class=""n"">([\d.]+)").Groups(1).Value), 1)
        ' the cost sheet reads the split run's pump power and specific energy, which its report shows
        Dim mPower As MatchCollection = Regex.Matches(Overview(), "Power</th><td class=""n"">([\d.]+)")
        Dim mEnergy As MatchCollection = Regex.Matches(Overview(), "Specific energy</th><td class=""n"">([\d.]+)")
        For i As Integer = 1 To 2
            Assert.Equal(CDbl(mPower(i - 1).Groups(1).Value), CurrentCase().RO_System.Passes(i).Pump.PumpPower.Value, 2)
            Assert.Equal(CDbl(mEnergy(i - 1).Groups(1).Value), CurrentCase().RO_System.Passes(i).SpecificEnergy, 2)
        Next
        ' pass 2 keeps the split design's feed, and the cost sheet shows the split run's pressures
        Assert.Equal(10.5, CurrentCase().RO_System.Passes(2).feed_stream.Flow.Value, 2)
        ClickTab(5)
        Dim mFeedP As MatchCollection = Regex.Matches(Overview(), "Feed pressure</th><td class=""n"">([\d.]+)")
        For i As Integer = 1 To 2
            Dim sConcP As String = Regex.Match(Overview(), "<td>Concentrate</td><td>" & If(i = 1, "5", "5A") & "\W*</td><td class=""n"">[\d.]+</td><td class=""n"">([\d.]+)").Groups(1).Value
            Assert.Equal(CDbl(mFeedP(i - 1).Groups(1).Value), SheetValue("Pass " & i & " feed pressure"), 2)
            Assert.Equal(CDbl(sConcP), SheetValue("Pass " & i & " concentrate pressure"), 2)
        Next
        ' a second split run heads the booster column with its unit
        ClickTab(3)
        cState.bPermeateSplit = True
        ClickTab(4)
        cState.bPermeateSplit = False
        Assert.Contains("Booster pressure (psig)", File.ReadAllText(Path.Combine(sOutDir, "MyProject01Detail.html")))
    End Sub

    <Fact>
    Public Sub FlowCalculatorAndReopeningSetTheSystemRecoveryFromTheFinalPermeate()
        ' the flow calculator as a user fills it: 64 gpm, 70 % and 85 % locked, 25 % split off
        Answer("Two-Pass Flow Calculator",
            Sub(o)
                With CType(o, frmCokerCalc)
                    .chkLockP1F.Checked = True : .chkLockP1R.Checked = True : .chkLockP2R.Checked = True
                    .txtP1Feed.Text = "64" : .txtP1Rec.Text = "70" : .txtP2Rec.Text = "85" : .txtP1PermSplit.Text = "25"
                    .btnUpdate.PerformClick()
                    .btnClose.PerformClick()
                End With
            End Sub)
        CallForm("InvokeCokerCalc")
        ' 64 x 0.7 = 44.8, of which 11.2 is split off and 33.6 x 0.85 = 28.56 comes from pass 2
        Assert.Equal(39.76, CurrentCase().RO_System.permeate_stream.Flow.Value, 2)
        Assert.Equal(39.76 / 64, CurrentCase().RO_System.Recovery, 4)
        Assert.Equal("62.1 %", f.lblSysRecoveryData.Text)
        ' and so it reads again after a save and reopening
        Dim sFile As String = Path.Combine(sOutDir, "split.rosa")
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        CallForm("OpenByIcon", "ROSA8.exe """ & sFile & """")
        Assert.Equal(39.76, CurrentCase().RO_System.permeate_stream.Flow.Value, 2)
        Assert.Equal(39.76 / 64, CurrentCase().RO_System.Recovery, 4)
        Assert.Equal("62.1 %", f.lblSysRecoveryData.Text)
    End Sub

    <Fact>
    Public Sub FlowCalculatorBlendOnTwoPassesKeepsTheCalculatorsFlows()
        ' 50 gpm, 60 % and 80 % locked, 4 gpm of pass 1 permeate blended: pass 2 takes 26 and gives 20.8
        Dim aFill As Func(Of Boolean, Action(Of Form)) =
            Function(bBlend) Sub(o)
                                 With CType(o, frmCokerCalc)
                                     .chkLockP1F.Checked = True : .chkLockP1R.Checked = True : .chkLockP2R.Checked = True
                                     .txtP1Feed.Text = "50" : .txtP1Rec.Text = "60" : .txtP2Rec.Text = "80"
                                     .chkBlend.CheckState = If(bBlend, CheckState.Checked, CheckState.Unchecked)
                                     .btnUpdate.PerformClick()
                                     If bBlend Then
                                         .txtBlend.Text = "4"
                                         GetType(frmCokerCalc).GetMethod("CheckBlendFlow", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, Nothing)
                                     End If
                                     .btnClose.PerformClick()
                                 End With
                             End Sub
        ' and so on a second OK; unchecked in the calculator, the blend goes back to pass 2
        For Each bBlend As Boolean In {True, True, False}
            Answer("Two-Pass Flow Calculator", aFill(bBlend))
            CallForm("InvokeCokerCalc")
            Dim dBlend As Double = If(bBlend, 4.0, 0.0)
            With CurrentCase().RO_System
                Assert.Equal(50.0, .feed_stream.Flow.Value, 6)
                Assert.Equal(30.0, .Passes(1).permeate_stream.Flow.Value, 6)
                Assert.Equal(30.0 - dBlend, .Passes(2).feed_stream.Flow.Value, 6)
                Assert.Equal((30.0 - dBlend) * 0.8, .Passes(2).permeate_stream.Flow.Value, 6)
                Assert.Equal(((30.0 - dBlend) * 0.8 + dBlend) / 50, .Recovery, 6)
            End With
        Next
    End Sub

    <Fact>
    Public Sub SplitRunAfterTheSplitFlowChangedSetsTheRecoveryAndPass2PermeateItRan()
        SplitDesign()
        ' a Scaling recovery of 60 % keeps the split at 4.5; the flow calculator cancelled stores 30 % of 18
        ClickTab(2)
        f.txtScalingRecovery.Text = "60"
        CallForm("UpdateScalingRecovery")
        Answer("Two-Pass Flow Calculator", Sub(o) CType(o, frmCokerCalc).btnCancel.PerformClick())
        CallForm("InvokeCokerCalc")
        Assert.Equal(5.4, CurrentCase().RO_System.Passes(1).PermeateSplitFlow.Value, 6)

        ClickTab(4)
        cState.bPermeateSplit = False

        ' 18 - 5.4 = 12.6 to pass 2, 10.08 from it, 15.48 in all
        Dim dPerm As Double = StreamFlow("Permeate", "7A") + StreamFlow("Permeate split \(front\)", "S")
        Assert.Equal(15.48, dPerm, 1)
        With CurrentCase().RO_System
            Assert.Equal(12.6, .Passes(2).feed_stream.Flow.Value, 2)
            Assert.Equal(0.8 * .Passes(2).feed_stream.Flow.Value, .Passes(2).permeate_stream.Flow.Value, 6)
            Assert.Equal(dPerm, .permeate_stream.Flow.Value, 2)
            Assert.Equal(.permeate_stream.Flow.Value / 30, .Recovery, 6)
        End With
    End Sub

    <Fact>
    Public Sub ScalingRecoveryOnTwoPassesSetsTheSystemRecoveryFromPass2()
        ClickTab(2)
        f.txtScalingRecovery.Text = "60"
        CallForm("UpdateScalingRecovery")
        ' 30 gpm at 60 % gives pass 2 a feed of 18 gpm; the system's permeate is pass 2's
        Dim dPerm2 As Double = 18 * CurrentCase().RO_System.Passes(2).Recovery
        Assert.Equal(dPerm2, CurrentCase().RO_System.permeate_stream.Flow.Value, 6)
        Assert.Equal(dPerm2 / 30, CurrentCase().RO_System.Recovery, 6)
    End Sub

    <Fact>
    Public Sub RunWithAFeedPressureCountsNoEarlierPassPump()
        ClickTab(4)
        Assert.True(CurrentCase().RO_System.Passes(1).Pump.PumpPower.Value > 0)
        ClickTab(3)
        f.rbCurrentPass1.PerformClick()
        f.txtFeedPress.Text = "100"
        CallForm("UpdateFeedPressure")
        ' a pressure above 2000 psi is refused and the stage keeps 100
        f.txtFeedPress.Text = "3000"
        CallForm("UpdateFeedPressure")
        Assert.Equal(100.0, CurrentCase().RO_System.Passes(1).Stages(1).BoosterPump.Pressure.Value)

        ClickTab(4)

        Dim dBooster As Double = CurrentCase().RO_System.Passes(1).Stages(1).BoosterPump.PumpPower.Value
        Assert.True(dBooster > 0)
        Assert.Equal(dBooster, CDbl(Regex.Match(Overview(), "Power</th><td class=""n"">([\d.]+)").Groups(1).Value), 2)
    End Sub

    <Fact>
    Public Sub RunPutsTheDesignPassFeedBackInTheDisplayUnit()
        f.cboUnits.SelectedIndex = 1
        Dim dFeed As Double = CurrentCase().RO_System.Passes(1).feed_stream.Flow.Value
        ClickTab(4)
        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        Assert.Equal(dFeed, CurrentCase().RO_System.Passes(1).feed_stream.Flow.Value, 6)
    End Sub

    <Fact>
    Public Sub MetricCostSheetTakesEnergyPerCubicMetre()
        ClickTab(4)
        ClickTab(5)
        f.rbMetric.Checked = True
        CallForm("rbMetric_Click", f.rbMetric, EventArgs.Empty)

        Dim oSheet As FarPoint.Win.Spread.SheetView = f.FpSpread1.Sheets(0)
        ' B31 kW over B14 m³/h is kWh/m³, and a year of it (8760 h) at B11 $/kWh is the cost B35
        Dim dKW As Double = CDbl(oSheet.Cells(30, 1).Value)
        Assert.Equal(dKW / CDbl(oSheet.Cells(13, 1).Value), CDbl(oSheet.Cells(31, 1).Value), 2)
        Assert.InRange(CDbl(oSheet.Cells(34, 1).Value) / (dKW * 8760 * CDbl(oSheet.Cells(10, 1).Value)), 0.999, 1.001)
    End Sub

End Class

