''' <summary>
''' The projection as a user runs it: a new project in the main window, a water type and a feed
''' entered ion by ion, then a click on the Report tab, which runs the engine and writes the
''' Detail and Overview reports.
''' </summary>
<Collection("RosaMain")>
Public Class RunTests
    Inherits MainWindowTest

    <Theory>
    <InlineData(1, 1)>
    <InlineData(2, 2)>
    Public Sub ReportTabRunWritesReportsWithTheEnginePermeate(ByVal nPasses As Integer, ByVal nStages As Integer)
        EnterFeed()
        ClickTab(3)
        f.udStagesInPass.Value = nStages
        If nPasses = 2 Then f.rb2Pass.PerformClick()
        Assert.Equal(nStages, CurrentCase().RO_System.Passes(1).Stages.Count)

        ClickTab(4)

        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        Assert.Contains(Application.OpenForms.Cast(Of Form), Function(o) TypeOf o Is frmReport)
        Dim sBase As String = Path.Combine(sOutDir, "MyProject01")
        Assert.True(File.Exists(sBase & "Detail.html"))
        Dim sOverview As String = File.ReadAllText(sBase & "Overview.html")
        Assert.Equal(nPasses, Regex.Matches(sOverview, "<h2>Pass").Count)

        ' the system permeate is the last pass's permeate stream, 7 or 7A
        Dim m As Match = Regex.Match(sOverview, "<td>Permeate</td><td>7" & If(nPasses = 2, "A", "") & "\W*</td><td class=""n"">([\d.]+)</td><td class=""n"">[^<]*</td><td class=""n"">([\d.]+)</td>")
        Assert.True(m.Success)

        ' the engine run again on the system as it stands gives the same permeate
        Dim oResult As New XmlDocument
        Dim oCalc As New cROSASysCalc
        oCalc.RunSysCalc(CurrentCase().RO_System, oResult, False, 0)
        Dim oPerm As XmlNode = oResult.SelectSingleNode("/system/stream[@id=/system/permeate/@stream]")
        Dim dTDS As Double = 0
        For Each oSolute As XmlNode In oPerm.SelectNodes("solutes/solute[@name!='H2CO3']")
            dTDS += Val(oSolute.Attributes("concentration").Value)
        Next
        Dim dFlow As Double = Val(oPerm.SelectSingleNode("flow").InnerText)
        Assert.Equal(dFlow, CDbl(m.Groups(1).Value), 2)
        Assert.InRange(CDbl(m.Groups(2).Value), dTDS * 0.995, dTDS * 1.005)
        ' a real desalting: the permeate is 15 % of the pass feed, with a small part of its 2037 mg/l
        Assert.Equal(0.15 * CurrentCase().RO_System.Passes(nPasses).feed_stream.Flow.Value, dFlow, 3)
        Assert.InRange(dTDS, 10, 300)
    End Sub

    <Fact>
    Public Sub ReportTabRunIntoAFolderThatCantBeWrittenIsCanceled()
        EnterFeed()
        cState.sDefaultFolder = Path.Combine(sOutDir, "missing")

        ClickTab(4)

        Assert.Contains("ROSA File Manager", sCaptions)
        Assert.StartsWith("Run canceled.", f.ToolStripStatusLabel3.Text)
    End Sub

    <Fact>
    Public Sub FeedNeedingMoreThan2000PsiIsReported()
        EnterFeed(140)

        ClickTab(4)

        Assert.Contains("CalcEngine", sCaptions)
    End Sub

    <Fact>
    Public Sub ReportTabWithoutWaterTypeAsksForItAndShowsFeedTab()
        ClickTab(4)

        Assert.Contains("Select Water Type", sCaptions)
        Assert.Same(f.TabPage2, f.TabControl1.SelectedTab)
        Assert.False(File.Exists(Path.Combine(sOutDir, "MyProject01Overview.html")))
    End Sub

End Class
