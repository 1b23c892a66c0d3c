''' <summary>
''' The main window's start, its cases, its unit sets and its pass recycle.
''' </summary>
<Collection("RosaMain")>
Public Class MainFormTests
    Inherits MainWindowTest

    <Fact>
    Public Sub StartLoadsTheDatabaseAndReachesReady()
        ' The flag is read by reflection because it is non-public; the base constructor's Show has
        ' already run Load, so it should be set by now.
        Assert.True(CBool(GetType(frmNewMain).GetField("bFormLoaded", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
        Assert.Equal(0, RosaMain.EH.colMsg.Count)
        Assert.Equal("Ready...", f.ToolStripStatusLabel3.Text)
        Assert.True(f.cboWater.Items.Count > 1)
        Assert.True(f.cboElements.Items.Count > 0)
        ' with no report language the warning comes at one paint, not at every one
        clsAppRegistry.SetReportLanguage("")
        ' Each Refresh paints at once; the base class's timer records a dialog's caption in
        ' sCaptions when it closes it, so a single entry shows the second paint raised no warning.
        f.Refresh()
        f.Refresh()
        Assert.Equal(1, sCaptions.Where(Function(s) s = "Language Setting").Count)
    End Sub

    <Fact>
    Public Sub AddedCaseKeepsItsOwnValuesAndDeleteLeavesOneCase()
        f.txtPD.Text = "3"
        ' The handler is non-public, so it is called by reflection in place of the text box's own
        ' event.
        CallForm("UpdatePressureDrop")

        f.btnAddCase.PerformClick()
        Assert.Equal(2, f.cboCase.Items.Count)
        Assert.Equal("Case 2 of 2", f.ToolStripStatusLabel4.Text)
        Assert.True(f.CaseBar.Visible)
        ' The new case starts with a copy of the current case's drop, shown with three decimals.
        Assert.Equal("3.000", f.txtPD.Text)

        ' case 2 gets its own drop and note; case 1 keeps its values
        f.txtPD.Text = "7.5"
        CallForm("UpdatePressureDrop")
        f.txtDesignNotes.Text = "second"

        ' The combo box and the radio buttons are two separate ways to switch cases, and each one
        ' must reload that case's fields.
        f.cboCase.SelectedIndex = 0
        Assert.Equal("Case 1 of 2", f.ToolStripStatusLabel4.Text)
        Assert.Equal("3.000", f.txtPD.Text)
        Assert.Equal("", f.txtDesignNotes.Text)

        f.rbCase2.PerformClick()
        ' Case numbers start at 1.
        Assert.Equal(2, cState.nCurrentCase)
        Assert.Equal("7.500", f.txtPD.Text)
        Assert.Equal("second", f.txtDesignNotes.Text)

        ' Case 2 is deleted while it is current, so the form falls back to case 1 and shows its
        ' values.
        f.btnDeleteCase.PerformClick()
        Assert.Equal(1, f.cboCase.Items.Count)
        Assert.Equal("Case 1 of 1", f.ToolStripStatusLabel4.Text)
        Assert.Equal("3.000", f.txtPD.Text)
        Assert.False(f.CaseBar.Visible)

        ' the only case is kept
        f.btnDeleteCase.PerformClick()
        Assert.Equal(1, f.cboCase.Items.Count)
    End Sub

    <Fact>
    Public Sub UnitSetChangeConvertsTheFeedFlowShown()
        f.cboUnits.SelectedIndex = 0
        Dim dGpm As Double = CurrentCase().WaterFed.Flow.Value
        Assert.Equal(RosaMain.getFormatedNum(dGpm), f.txtFeedFlow.Text)

        ' unit set 3 gives m³/h: 1 gpm is 0.2271247 m³/h
        f.cboUnits.SelectedIndex = 2
        ' The stored value itself is converted, not just the text: 100 gpm becomes 22.71247 m³/h,
        ' checked to six decimals.
        Assert.Equal(dGpm * 0.2271247, CurrentCase().WaterFed.Flow.Value, 6)
        Assert.Equal(RosaMain.getFormatedNum(dGpm * 0.2271247), f.txtFeedFlow.Text)
        Assert.Equal("m³/h", f.lblFeedFlowUnit.Text)
        ' The configuration tab's pass 1 feed also shows in the new unit.
        Assert.Equal(RosaMain.getFormatedNum(CurrentCase().RO_System.Passes.Item(1).feed_stream.Flow.Value), f.txtConfigFeedFlow.Text)
    End Sub

    <Fact>
    Public Sub PassRecycleIsAtMostTheLastPassConcentrate()
        ' With one pass there is no later pass to recycle from, so the most is 0.
        Assert.Equal(0.0, CDbl(CallForm("CalcRecircleFlow")))

        f.rb2Pass.PerformClick()
        Assert.Equal(2, CurrentCase().RO_System.Passes.Count)
        With CurrentCase().RO_System.Passes.Item(2)
            .feed_stream.Flow.Value = 50
            .permeate_stream.Flow.Value = 40
        End With
        ' The most is pass 2's concentrate: a feed of 50 minus a permeate of 40 gives 10.
        Assert.Equal(10.0, CDbl(CallForm("CalcRecircleFlow")), 9)

        ' an entry above the most is replaced by it
        cState.nCurrentPass = 1
        ' 12 is more than the most of 10, so it is cut back to 10.
        f.txtPass2ConcFlow.Text = "12"
        CallForm("UpdateRecirc2")
        Assert.Equal(10.0, CurrentCase().RO_System.Passes.Item(1).SideStream, 9)
        Assert.Equal(2, CurrentCase().RO_System.Passes.Item(1).RecircOption)
        Assert.Equal(RosaMain.getFormatedNum(10), f.txtPass2ConcFlow.Text)
    End Sub

End Class
