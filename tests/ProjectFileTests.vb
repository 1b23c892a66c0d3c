''' <summary>
''' Project files as File > Save As and File > Open handle them: clsSaveProject.SaveProject writes
''' the .rosa (a zip whose first entry is the project XML, staged in StartupPath\temp) and
''' clsGetProject.GetProject reads it back. The project is made in the main window as a user
''' makes it.
''' </summary>
<Collection("RosaMain")>
Public Class ProjectFileTests
    Inherits MainWindowTest

    Private Shared Function Conc(ByVal oFeed As cWater, ByVal sIon As String) As Double
        Return oFeed.Impurities(oFeed.fdSoluteIndex(sIon)).Concentration.Value
    End Function

    <Fact>
    Public Sub SavedProjectOpensAgainWithItsCasesFeedAndSystem()
        ' case 1: water type, sodium typed in the ion grid, 2 passes, 2 stages; stage 2 (now current)
        ' gets 3 vessels of 4 elements; then case 2 is added as its copy
        ' with a note of its own
        f.cboWater.SelectedIndex = 1
        f.chkEnterSolutes.Checked = True
        Dim oIons As clsIonTable = CType(GetType(frmNewMain).GetField("IonT", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), clsIonTable)
        Dim nNa As Integer = Project().Item("1").WaterFeeds(1).Impurities(Project().Item("1").WaterFeeds(1).fdSoluteIndex("NA")).Component.ID
        oIons.IonTable.Select("COL_MAT_ID = " & nNa)(0)("COL_MAT_CONC") = 605
        GetType(frmNewMain).GetMethod("UpdateFeedTabControls", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {3S, "ProjectFileTests"})
        f.TabControl1.SelectedIndex = 3
        f.rb2Pass.PerformClick()
        cState.nCurrentPass = 1
        f.udStagesInPass.Value = 2
        f.txtNumPV.Text = "3"
        f.txtNumElements.Text = "4"
        f.cboElements.SelectedIndex = 1
        Dim sElement As String = f.cboElements.Text
        f.TabControl1.SelectedIndex = 0
        f.btnAddCase.PerformClick()
        f.txtDesignNotes.Text = "second"

        Dim sFile As String = Path.Combine(sOutDir, "Plant A.rosa")
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        Assert.Equal(0, RosaMain.EH.colMsg.Count)

        Dim oOpened As cROSAProject = New clsGetProject().GetProject(sFile, f.ToolStripProgressBar1)

        Assert.Equal(0, RosaMain.EH.colMsg.Count)
        Assert.Equal(2, oOpened.GetMaxCaseNum())
        Assert.Equal("", oOpened.Item("1").Note)
        Assert.Equal("second", oOpened.Item("2").Note)
        For Each sCase As String In {"1", "2"}
            With oOpened.Item(sCase)
                Assert.Equal(605.0, Conc(.WaterFeeds(1), "NA"), 3)
                Assert.Equal(2, .RO_System.Passes.Count)
                Assert.Equal(2, .RO_System.Passes(1).Stages.Count)
                Assert.Equal(3, .RO_System.Passes(1).Stages("2").Num_PVs)
                Assert.Equal(4, .RO_System.Passes(1).Stages("2").PressureVessels("1").Elements.Count)
                Assert.Equal(sElement, .RO_System.Passes(1).Stages("2").PressureVessels("1").Elements(1).ProdName)
            End With
        Next
    End Sub

    <Fact>
    Public Sub DamagedFileIsReportedAndGivesAnEmptyProject()
        Dim sFile As String = Path.Combine(sOutDir, "damaged.rosa")
        File.WriteAllText(sFile, "not a zip archive")

        Dim oOpened As cROSAProject = New clsGetProject().GetProject(sFile, f.ToolStripProgressBar1)
        Application.DoEvents()

        Assert.Equal(0, oOpened.GetMaxCaseNum())
        Assert.Contains("ROSA File Manager", sCaptions)
        Assert.True(RosaMain.EH.colMsg.Count > 0)
        ' the file is not held open
        File.Delete(sFile)
    End Sub

End Class
