Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports ROSA8

''' <summary>
''' The jobs that read a projection's results: the cost analysis (Cost tab, a FarPoint sheet
''' filled by modSpreadControl) and the batch (sensitivity) runs of the Report tab. Set up as in
''' RunTests: data files copied into Application.StartupPath, message boxes closed by a timer.
''' </summary>
<Collection("RosaMain")>
Public Class CostBatchTests
    Implements IDisposable

    Private ReadOnly f As frmNewMain
    Private ReadOnly tClose As New Timer With {.Interval = 100}
    Private ReadOnly sCopied As New List(Of String)
    Private ReadOnly sOutDir As String = Path.Combine(Path.GetTempPath(), "CostBatchTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        For Each sName As String In {"ROSACFG.ROSADB", "urls.xml", "ROSAProjectv2.xdr", "ROSACFGv2.xdr", "ROSADetailedEN.xslt", "ROSAOverviewEN.xslt", "ROSA.log", "CalcEngine.Log"}
            Dim sTarget As String = Path.Combine(Application.StartupPath, sName)
            If Not File.Exists(sTarget) Then
                If Not sName.EndsWith(".log", StringComparison.OrdinalIgnoreCase) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName), sTarget)
                sCopied.Add(sTarget)
            End If
        Next
        clsAppRegistry.SetShowWelcome("False")
        AddHandler tClose.Tick, Sub()
                                    For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If TypeOf o IsNot frmNewMain AndAlso TypeOf o IsNot frmBatchOutput Then o.Close()
                                    Next
                                End Sub
        tClose.Start()
        f = New frmNewMain
        f.Show()
        Application.DoEvents()
        Directory.CreateDirectory(sOutDir)
        cState.bSaveOutputFilesInDefaultFolder = True
        cState.sDefaultFolder = sOutDir
        ' water type 1 and a brackish feed in the ion grid, as RunTests enters it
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
        GetType(frmNewMain).GetMethod("UpdateFeedTabControls", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {3, "CostBatchTests"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cState.bHasChanged = False
        cState.bBatchMode = False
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

    Private Function CurrentCase() As cROSAProjItem
        Dim oProject As cROSAProject = CType(GetType(frmNewMain).GetField("oProject", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), cROSAProject)
        Return oProject.Item(CStr(cState.nCurrentCase))
    End Function

    Private Sub ClickTab(ByVal nTab As Integer)
        f.TabControl1.SelectedIndex = nTab
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.TabControl1, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub CostTabShowsTheRunsPermeateAndRecomputesCapitalOnEdit()
        ClickTab(4)
        ClickTab(5)

        Dim oSheet As FarPoint.Win.Spread.SheetView = f.FpSpread1.Sheets(0)
        ' B6 is the system permeate of the run (gpm for the default unit set)
        Assert.Equal(CurrentCase().RO_System.permeate_stream.Flow.Value, CDbl(oSheet.Cells(5, 1).Value), 2)
        Assert.Equal(0.0, CDbl(oSheet.Cells(27, 1).Value))

        ' an element price typed into B25 flows into B26 = B24*B25, and the pass cost NPV B48 is
        ' the pass capital B27 plus the operating expense NPV B45
        oSheet.Cells(24, 1).Text = "500"
        Dim nElements As Double = CDbl(oSheet.Cells(23, 1).Value)
        Assert.True(nElements > 0)
        Assert.Equal(nElements * 500, CDbl(oSheet.Cells(25, 1).Value), 2)
        Assert.True(CDbl(oSheet.Cells(44, 1).Value) > 0)
        Assert.Equal(nElements * 500 + CDbl(oSheet.Cells(44, 1).Value), CDbl(oSheet.Cells(47, 1).Value), 2)
        ' the brine energy credit B33 takes the pass recovery B17, a percentage, as a fraction
        oSheet.Cells(17, 1).Text = "90"
        Assert.Equal(137.5 * 0.9 * (1 - CDbl(oSheet.Cells(16, 1).Value) / 100) / 9.510198, CDbl(oSheet.Cells(32, 1).Value), 6)
    End Sub

    <Fact>
    Public Sub BatchModeRunsOneRowPerTemperature()
        ' Options > Batch Mode: 20 to 30 °C with one step between gives three runs
        Dim oInput As New frmBatchInput(CurrentCase())
        oInput.Show()
        oInput.chkBatchMode.Checked = True
        oInput.txtMinTemp.Text = "20"
        oInput.txtMaxTemp.Text = "30"
        oInput.txtTempStep.Text = "1"
        GetType(frmBatchInput).GetMethod("ComputeInc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oInput, Nothing)
        oInput.btnClose.PerformClick()

        ClickTab(4)

        Assert.Equal(3, cBatch.dtMatrix.Rows.Count)
        Assert.Equal({20.0, 25.0, 30.0}, cBatch.dtMatrix.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("FeedTemp"))).ToArray())
        Dim oOut As frmBatchOutput = Application.OpenForms.OfType(Of frmBatchOutput).Single()
        Assert.Equal(3, oOut.FpSpread2.Sheets(0).RowCount)
    End Sub

End Class
