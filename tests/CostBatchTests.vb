''' <summary>
''' The jobs that read a projection's results: the cost analysis (Cost tab, a FarPoint sheet
''' filled by modSpreadControl) and the batch (sensitivity) runs of the Report tab, after the feed
''' is entered as RunTests enters it.
''' </summary>
<Collection("RosaMain")>
Public Class CostBatchTests
    Inherits MainWindowTest

    Public Sub New()
        EnterFeed()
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
