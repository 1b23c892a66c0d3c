Imports System.Data
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports ROSA8

''' <summary>
''' The projection as a user runs it: a new project in the main window, a water type and a feed
''' entered ion by ion, then a click on the Report tab, which runs the engine and writes the
''' Detail and Overview reports. The program reads its data files and stylesheets from
''' Application.StartupPath, the test host's folder: files missing there are copied from the test
''' output folder for the test and removed after it. Message boxes are closed as a user would
''' close them, and their captions noted.
''' </summary>
<Collection("RosaMain")>
Public Class RunTests
    Implements IDisposable

    Private ReadOnly f As frmNewMain
    Private ReadOnly tClose As New Timer With {.Interval = 100}
    Private ReadOnly sCopied As New List(Of String)
    Private ReadOnly sCaptions As New List(Of String)
    Private ReadOnly sOutDir As String = Path.Combine(Path.GetTempPath(), "RunTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        For Each sName As String In {"ROSACFG.ROSADB", "urls.xml", "ROSAProjectv2.xdr", "ROSACFGv2.xdr", "ROSADetailedEN.xslt", "ROSAOverviewEN.xslt", "ROSA.log", "CalcEngine.Log"}
            Dim sTarget As String = Path.Combine(Application.StartupPath, sName)
            If Not File.Exists(sTarget) Then
                ' the program and the engine write their logs there themselves
                If Not sName.EndsWith(".log", StringComparison.OrdinalIgnoreCase) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName), sTarget)
                sCopied.Add(sTarget)
            End If
        Next
        clsAppRegistry.SetShowWelcome("False")
        AddHandler tClose.Tick, Sub()
                                    For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If TypeOf o IsNot frmNewMain AndAlso TypeOf o IsNot frmReport Then
                                            sCaptions.Add(o.Text)
                                            o.Close()
                                        End If
                                    Next
                                End Sub
        tClose.Start()
        f = New frmNewMain
        f.Show()
        Application.DoEvents()
        ' reports go to a folder of the test's own
        Directory.CreateDirectory(sOutDir)
        cState.bSaveOutputFilesInDefaultFolder = True
        cState.sDefaultFolder = sOutDir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cState.bHasChanged = False
        For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
            o.Close()
            o.Dispose()
        Next
        tClose.Stop()
        For Each sFile As String In sCopied
            File.Delete(sFile)
        Next
        Directory.Delete(sOutDir, True)
    End Sub

    Private Function CallForm(ByVal sName As String, ByVal ParamArray args() As Object) As Object
        Return GetType(frmNewMain).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Function

    Private Function CurrentCase() As cROSAProjItem
        Dim oProject As cROSAProject = CType(GetType(frmNewMain).GetField("oProject", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), cROSAProject)
        Return oProject.Item(CStr(cState.nCurrentCase))
    End Function

    Private Sub ClickTab(ByVal nTab As Integer)
        f.TabControl1.SelectedIndex = nTab
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.TabControl1, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Water type 1 and a brackish feed typed into the ion grid of the Feedwater tab.</summary>
    Private Sub EnterFeed()
        f.cboWater.SelectedIndex = 1
        f.chkEnterSolutes.Checked = True
        Dim oFeed As cWater = CurrentCase().WaterFeeds(1)
        Dim dConc As New Dictionary(Of String, Double) From {{"NA", 605}, {"CL", 900}, {"CA", 80}, {"MG", 30}, {"SO4", 200}, {"HCO3", 200}, {"SIO2", 20}}
        Dim oIons As clsIonTable = CType(GetType(frmNewMain).GetField("IonT", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), clsIonTable)
        For Each r As DataRow In oIons.IonTable.Rows
            For i As Short = 1 To oFeed.Impurities.Count
                If oFeed.Impurities(i).Component.ID = CInt(r("COL_MAT_ID")) AndAlso dConc.ContainsKey(oFeed.Impurities(i).Component.Short_Name) Then
                    r("COL_MAT_CONC") = dConc(oFeed.Impurities(i).Component.Short_Name)
                End If
            Next
        Next
        ' what the grid's AfterColUpdate does for the concentration column
        CallForm("UpdateFeedTabControls", 3, "RunTests")
    End Sub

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
    Public Sub ReportTabWithoutWaterTypeAsksForItAndShowsFeedTab()
        ClickTab(4)

        Assert.Contains("Select Water Type", sCaptions)
        Assert.Same(f.TabPage2, f.TabControl1.SelectedTab)
        Assert.False(File.Exists(Path.Combine(sOutDir, "MyProject01Overview.html")))
    End Sub

End Class
