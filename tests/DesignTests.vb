''' <summary>
''' Design rules checked through a projection run as a user runs it, the way RunTests does it: a
''' stage recycle still balances the raw feed against permeate and concentrate, and a second pass
''' added before the Configuration tab was ever shown carries its element's fouling factor, and a
''' permeate-split run splits pass 1 permeate as asked and sends the rest to pass 2.
''' </summary>
<Collection("RosaMain")>
Public Class DesignTests
    Inherits MainWindowTest

    ''' <summary>
    ''' Finds the overview row whose cells hold the stream name, then the id (trailing non-word
    ''' characters allowed), then a numeric cell of class n, and returns that number. sName is a
    ''' regex fragment, so callers escape parentheses. Only digits and dots are captured, and when
    ''' no row matches, the empty group makes CDbl throw, which fails the test.
    ''' </summary>
    Private Function StreamFlow(ByVal sOverview As String, ByVal sName As String, ByVal sId As String) As Double
        Return CDbl(Regex.Match(sOverview, "<td>" & sName & "</td><td>" & sId & "\W*</td><td class=""n"">([\d.]+)</td>").Groups(1).Value)
    End Function

    <Fact>
    Public Sub StageRecycleProjectionClosesItsMassBalance()
        EnterFeed()
        ClickTab(3)
        f.chkRecirc1.Checked = True
        ' Setting Checked raises no Click, so the click handler is invoked by name; the recycle
        ' flow of 1 typed next is taken in by UpdateRecirc1.
        CallForm("chkRecirc1_Click", f.chkRecirc1, EventArgs.Empty)
        f.txtPass1ConcFlow.Text = "1"
        CallForm("UpdateRecirc1")

        ' Showing tab 4 runs the projection whose status text and MyProject01Overview.html the
        ' checks read.
        ClickTab(4)

        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        Dim s As String = File.ReadAllText(Path.Combine(sOutDir, "MyProject01Overview.html"))
        Dim dRaw As Double = StreamFlow(s, "Raw water", "1")
        Assert.Equal(1.0, StreamFlow(s, "Recycle", "4"), 2)
        ' the stage takes the raw feed plus the recycle; what leaves the system is the raw feed
        Assert.Equal(dRaw + 1.0, StreamFlow(s, "Feed to stage 1", "3"), 2)
        ' For example, a raw flow of 100 with a recycle of 1 gives a stage feed of 101, yet
        ' concentrate plus permeate must come back to 100, to one decimal.
        Assert.Equal(dRaw, StreamFlow(s, "Concentrate", "6") + StreamFlow(s, "Permeate", "7"), 1)
    End Sub

    <Fact>
    Public Sub SecondPassAddedBeforeConfigurationTabKeepsItsElementsFoulingFactor()
        EnterFeed()
        ' The second pass is added while the Configuration tab has never been shown, so the checks
        ' below see only what adding the pass set.
        f.rb2Pass.PerformClick()

        With CurrentCase().RO_System.Passes(2)
            Assert.NotEqual("", .Stages(1).PressureVessels(1).Elements(1).ProdName)
            Assert.True(.fouling_factor > 0)
            Assert.Equal(.Stages(1).PressureVessels(1).Elements(1).Membrane.fouling_factor, .fouling_factor)
        End With
        ClickTab(4)
        ' The overview has one Fouling factor heading per pass; m(1) is the second match, so it
        ' belongs to pass 2.
        Dim m As MatchCollection = Regex.Matches(File.ReadAllText(Path.Combine(sOutDir, "MyProject01Overview.html")), "Fouling factor</th><td[^>]*>([\d.]+)")
        Assert.Equal(2, m.Count)
        Assert.Equal(CurrentCase().RO_System.Passes(2).fouling_factor, CDbl(m(1).Groups(1).Value), 2)
    End Sub

    <Fact>
    Public Sub PermeateSplitRunSendsTheRestOfPass1PermeateToPass2()
        EnterFeed()
        f.rb2Pass.PerformClick()
        ClickTab(3)
        ' Pass 1 is made current so the vessel and element counts typed next, 3 and 6, go to it.
        cState.nCurrentPass = 1
        f.txtNumPV.Text = "3"
        f.txtNumElements.Text = "6"
        ' what the flow calculator leaves: 20 gpm at 50 % recovery on pass 1, 30 % of its permeate split off
        With CurrentCase().RO_System.Passes(1)
            ' For example, 20 gpm at 0.5 recovery gives 10 gpm of permeate, and 30 % of it is the
            ' 3.0 split flow, kept in the feed's flow unit.
            .Recovery = 0.5
            .PermeateSplitPercent = 0.3
            .PermeateSplitFlow.Value = 3.0
            .PermeateSplitFlow.Unit_Index = CurrentCase().WaterFed.Flow.Unit_Index
        End With
        CallForm("ChangePassFlow", 1, 20.0, frmNewMain.m_PassOpt.feed, "DesignTests")
        ' The split flag is a shared global, so it is set only for the run and cleared right
        ' after, before the other tests of the collection use the same state.
        cState.bPermeateSplit = True

        ClickTab(4)
        cState.bPermeateSplit = False

        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        ' No caption recorded during the run may be CalcEngine.
        Assert.DoesNotContain("CalcEngine", sCaptions)
        Dim s As String = File.ReadAllText(Path.Combine(sOutDir, "MyProject01Overview.html"))
        Dim dPerm1 As Double = StreamFlow(s, "Permeate", "7")
        Assert.Equal(20.0, StreamFlow(s, "Raw water", "1"), 2)
        Assert.Equal(20.0, StreamFlow(s, "Concentrate", "5") + dPerm1, 1)
        ' With 10 gpm of pass 1 permeate, 3 leaves as the front split and 7 feeds pass 2's first
        ' stage, stream 3A.
        Assert.Equal(0.3 * dPerm1, StreamFlow(s, "Permeate split \(front\)", "S"), 1)
        Assert.Equal(0.7 * dPerm1, StreamFlow(s, "Feed to stage 1", "3A"), 1)
    End Sub

    <Fact>
    Public Sub BlendRowOfTheConfigurationTabAddsTheBlendToFeedAndPermeate()
        EnterFeed()
        ClickTab(3)
        ' The flows are taken before the blend so the expected values can be built from them.
        Dim dFeed As Double = CurrentCase().RO_System.feed_stream.Flow.Value
        Dim dPerm As Double = CurrentCase().RO_System.permeate_stream.Flow.Value
        f.chkBlendPerm.Checked = True
        CallForm("chkBlendPerm_Click", f.chkBlendPerm, EventArgs.Empty)
        f.txtBlendPermFlow.Text = "5"
        CallForm("txtBlendPermFlow_Leave", f.txtBlendPermFlow, EventArgs.Empty)

        ClickTab(4)

        Dim s As String = File.ReadAllText(Path.Combine(sOutDir, "MyProject01Overview.html"))
        Assert.Equal(5.0, StreamFlow(s, "Bypass \(blend\) stream", "B"), 2)
        Assert.Equal(dFeed + 5, StreamFlow(s, "Raw water", "1"), 2)
        ' For example, a feed of 100 and a permeate of 75 with a blend of 5 give a recovery of 80
        ' / 105, about 0.762, reported as 76.2 %.
        Assert.Equal((dPerm + 5) / (dFeed + 5), CurrentCase().RO_System.Recovery, 6)
        Assert.Equal((dPerm + 5) / (dFeed + 5) * 100, CDbl(Regex.Match(s, "System recovery</th><td class=""n"">([\d.]+)").Groups(1).Value), 1)
        ' a new flow replaces the blend, text that is not a number stores nothing, unchecking takes it out
        ClickTab(3)
        f.txtBlendPermFlow.Text = "3"
        CallForm("txtBlendPermFlow_Leave", f.txtBlendPermFlow, EventArgs.Empty)
        ' The blend of 3 replaces the earlier 5 rather than adding to it.
        Assert.Equal(dFeed + 3, CurrentCase().RO_System.feed_stream.Flow.Value, 3)
        f.txtBlendPermFlow.Text = "abc"
        CallForm("txtBlendPermFlow_Leave", f.txtBlendPermFlow, EventArgs.Empty)
        ' After abc, the stored blend is still 3.
        Assert.Equal(dPerm + 3, CurrentCase().RO_System.permeate_stream.Flow.Value, 3)
        ' and so it reads after a save and reopening
        Dim sFile As String = Path.Combine(sOutDir, "blend.rosa")
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        ' The file is reopened from a command line that names the program and the quoted path, and
        ' it must still carry the blend of 3.
        CallForm("OpenByIcon", "ROSA8.exe """ & sFile & """")
        Assert.Equal(dFeed + 3, CurrentCase().RO_System.feed_stream.Flow.Value, 3)
        ' Unticking takes the blend out of the feed, the permeate and the recovery alike.
        f.chkBlendPerm.Checked = False
        CallForm("chkBlendPerm_Click", f.chkBlendPerm, EventArgs.Empty)
        Assert.False(CurrentCase().RO_System.bBlendPermeate)
        Assert.Equal(dFeed, CurrentCase().RO_System.feed_stream.Flow.Value, 3)
        Assert.Equal(dPerm / dFeed, CurrentCase().RO_System.Recovery, 3)
    End Sub

    <Fact>
    Public Sub PassCountChangedWithABlendOnTakesTheBlendOut()
        EnterFeed()
        ClickTab(3)
        Dim dFeed As Double = CurrentCase().RO_System.feed_stream.Flow.Value
        ' Each round sets a blend of 2 and then picks a pass count. Either change must switch the
        ' blend off, clear its box and leave pass 1 fed with the unblended flow.
        For Each rbPasses As RadioButton In {f.rb2Pass, f.rb1Pass}
            f.chkBlendPerm.Checked = True
            CallForm("chkBlendPerm_Click", f.chkBlendPerm, EventArgs.Empty)
            f.txtBlendPermFlow.Text = "2"
            CallForm("txtBlendPermFlow_Leave", f.txtBlendPermFlow, EventArgs.Empty)
            rbPasses.PerformClick()
            Assert.False(CurrentCase().RO_System.bBlendPermeate)
            Assert.Equal("", f.txtBlendPermFlow.Text.Trim())
            Assert.Equal(dFeed, CurrentCase().RO_System.Passes(1).feed_stream.Flow.Value, 3)
        Next
        Assert.Equal(dFeed, CurrentCase().RO_System.feed_stream.Flow.Value, 3)
        ClickTab(4)
        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        Dim s As String = File.ReadAllText(Path.Combine(sOutDir, "MyProject01Overview.html"))
        Assert.DoesNotContain("Bypass", s)
        Assert.Equal(dFeed, StreamFlow(s, "Raw water", "1"), 2)
    End Sub

    <Fact>
    Public Sub BlendRowIsGreyedOnlyOnThePass1ViewOfTwoPasses()
        EnterFeed()
        ClickTab(3)
        For Each rbView As RadioButton In {f.rb2Pass, f.rbCurrentPass1, f.rbCurrentPass2, f.rb1Pass}
            rbView.PerformClick()
            ' Only the pass 1 view of a two-pass system greys the blend box and its flow field.
            Assert.Equal(rbView IsNot f.rbCurrentPass1, f.chkBlendPerm.Enabled)
            Assert.Equal(rbView IsNot f.rbCurrentPass1, f.txtBlendPermFlow.Enabled)
        Next
        ' with a permeate split, an unticked box on the pass 2 view stays greyed
        f.rb2Pass.PerformClick()
        ' The split flag is set before the pass 2 view is picked, so that view is drawn with the
        ' flag on.
        cState.bPermeateSplit = True
        f.rbCurrentPass2.PerformClick()
        Assert.False(f.chkBlendPerm.Enabled)
    End Sub

End Class

