''' <summary>
''' Cases as a user saves, reopens, reorders and converts them, and what a save or a run reports
''' after an earlier mistake.
''' </summary>
<Collection("RosaMain")>
Public Class CaseSaveTests
    Inherits MainWindowTest

    <Fact>
    Public Sub SavedCasesKeepTheirOwnTemperatureWaterTypeAndBalanceChemical()
        ' case 1: water type, CaCl2, 18 °C and a pressure drop of 3; case 2 is added as its copy
        ' and gets 30 °C and 7.5
        EnterFeed()
        f.cboBalChem.SelectedIndex = f.cboBalChem.FindStringExact("CaCl2")
        f.txtFeedTemp.Text = "18"
        CallForm("UpdateFeedTemp")
        ' text that is no number changes nothing
        f.txtFeedTemp.Text = "abc"
        CallForm("UpdateFeedTemp")
        f.txtPD.Text = "3"
        CallForm("UpdatePressureDrop")
        f.btnAddCase.PerformClick()
        Assert.Equal(1, f.cboWater.SelectedIndex)
        f.txtFeedTemp.Text = "30"
        CallForm("UpdateFeedTemp")
        f.txtPD.Text = "7.5"
        CallForm("UpdatePressureDrop")

        Dim sFile As String = Path.Combine(sOutDir, "cases.rosa")
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        Dim oOpened As cROSAProject = New clsGetProject().GetProject(sFile, f.ToolStripProgressBar1)

        Assert.Equal(18.0, oOpened.Item("1").WaterFed.Temperature.Value, 6)
        Assert.Equal(30.0, oOpened.Item("2").WaterFed.Temperature.Value, 6)
        Assert.Equal(3.0, oOpened.Item("1").RO_System.Passes(1).Stages("1").PressDropInPlumbing.Value, 6)
        Assert.Equal(7.5, oOpened.Item("2").RO_System.Passes(1).Stages("1").PressDropInPlumbing.Value, 6)
        For Each sCase As String In {"1", "2"}
            Assert.Equal(Project().Item("1").WaterFed.Water_Type_ID, oOpened.Item(sCase).WaterFeeds(1).Water_Type_ID)
            Assert.Equal("CaCl2", oOpened.Item(sCase).Balance_Chem.RName)
        Next
    End Sub

    <Fact>
    Public Sub SaveAndRunReportOnlyTheirOwnErrors()
        EnterFeed()
        Project().bHasBeenSaved = True
        cState.sCurrentFileName = Path.Combine(sOutDir, "saved.rosa")
        cState.bHasChanged = True
        ' an error left from an earlier mistake (a Save As into a missing folder)
        RosaMain.EH.colMsg.Add("earlier")

        f.mnuSaveProject.PerformClick()

        ' only a confirmed save clears the change flag
        Assert.True(File.Exists(cState.sCurrentFileName))
        Assert.False(cState.bHasChanged)

        RosaMain.EH.colMsg.Add("earlier")
        ClickTab(4)
        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
    End Sub

    Private Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    <Fact>
    Public Sub FailedSaveAsKeepsTheProjectsNameAndFolder()
        EnterFeed()
        ' the reports follow the project's folder
        cState.bSaveOutputFilesInDefaultFolder = False
        cState.bSaveOutputFilesInSameAsInputFileFolder = True
        cState.sCurrentTargetInputFolder = sOutDir
        ' File > Save As into a folder that doesn't exist
        Answer("Save As",
            Sub(o)
                AllControls(o).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Path.Combine(sOutDir, "nosuch", "wrongA.rosa")
                AllControls(o).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
            End Sub)
        f.mnuSaveAs.PerformClick()

        Assert.Contains("Rosa File Manager", sCaptions)
        Assert.Equal("MyProject", Project().Proj_Name)
        ClickTab(4)
        Assert.True(File.Exists(Path.Combine(sOutDir, "MyProject01Overview.html")))
    End Sub

    <Fact>
    Public Sub ManageCasesShowsTheCaseNowAtTheCurrentPlace()
        f.btnAddCase.PerformClick()
        f.txtDesignNotes.Text = "second"
        f.cboCase.SelectedIndex = 0
        Assert.Equal("", f.txtDesignNotes.Text)

        ' what Move Up on case 2 does in the dialog, which works on the same project; the test
        ' closes the dialog as the user's Close would
        Project().ReorderCases(2, True)
        f.btnManage.PerformClick()

        Assert.Equal("second", f.txtDesignNotes.Text)
    End Sub

    <Fact>
    Public Sub TemperatureUnitChangeConvertsEveryCaseAndTheSystemTemperature()
        ' new cases start at 25 °C with batch temperatures 25 to 40 °C
        f.btnAddCase.PerformClick()
        f.cboCase.SelectedIndex = 0

        f.cboTempUnit.SelectedIndex = 1

        For Each sCase As String In {"1", "2"}
            Assert.Equal(77.0, Project().Item(sCase).BatchMinTemp.Value, 6)
            Assert.Equal(104.0, Project().Item(sCase).BatchMaxTemp.Value, 6)
            Assert.Equal(77.0, Project().Item(sCase).HysteresisMaxTemp.Value, 6)
        Next
        Assert.Equal("77.0", f.lblSystemTemp.Text)
    End Sub

    <Fact>
    Public Sub NewProjectUnderAMetricPreferenceStartsWithTheDefaultFlowsConverted()
        ' the preference m³/d, then File > New; 1 gpm is 5.450993 m³/d
        cState.nUnitIndex = 4
        CallForm("ResetProject")

        Assert.Equal(1.3333333 * 5.450993, CurrentCase().WaterFed.Flow.Value, 5)
        Assert.Equal(RosaMain.getFormatedNum(1.3333333 * 5.450993) & " m³/d", f.lblSysFeedFlowData.Text)
        Assert.Equal(RosaMain.getFormatedNum(0.2 * 5.450993) & " m³/d", f.lblSysPermFlowData.Text)
        Assert.Equal(0.2 * 5.450993, CurrentCase().RO_System.Passes(1).permeate_stream.Flow.Value, 5)
    End Sub

    <Fact>
    Public Sub OpenedProjectKeepsTheSpecifiedOutputFolder()
        Dim sFile As String = Path.Combine(sOutDir, "input", "plant.rosa")
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Assert.True(New clsSaveProject().SaveProject(Project(), sFile))
        ' Options > Files and Folders: reports go to a specified folder
        cState.bSaveOutputFilesInDefaultFolder = False
        cState.bSaveOutputFilesInSpecifiedFolder = True
        cState.sCurrentTargetOutputFolder = sOutDir

        CallForm("OpenByIcon", "ROSA8.exe """ & sFile & """")

        Assert.Equal("Opened project 'MyProject'", f.ToolStripStatusLabel3.Text)
        Assert.Equal(sOutDir, cState.sCurrentTargetOutputFolder)
    End Sub

End Class
