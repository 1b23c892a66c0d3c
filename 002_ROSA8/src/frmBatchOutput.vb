''' <summary>
''' Shows the batch result table held in cBatch.dtMatrix on the first sheet of FpSpread2 when the
''' form loads, and lets the user save that sheet as an Excel file, print it, or close the form.
''' Each button handler only calls one private routine, and export and print both work on whatever
''' the grid holds after loading. Every routine catches its own errors and shows them in a message
''' box instead of raising them.
''' </summary>
Public Class frmBatchOutput

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmBatchOutput_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call LoadDataTable()
    End Sub

    ''' <summary>
    ''' Binding with auto headings and auto-sized columns builds the grid's columns from the table,
    ''' so the width loop must run after the DataSource assignment and then sets every column to 80.
    ''' </summary>
    Private Sub LoadDataTable()
        On Error GoTo DBErr

        FpSpread2.Sheets(0).DataAutoSizeColumns = True
        FpSpread2.Sheets(0).DataAutoHeadings = True
        FpSpread2.Sheets(0).DataSource = cBatch.dtMatrix

        For iCol As Short = 0 To FpSpread2.Sheets(0).ColumnCount - 1
            FpSpread2.Sheets(0).Columns(iCol).Width = 80
        Next

        Exit Sub ' Exit to avoid error handler   
DBErr:
        MessageBox.Show(Err.Description, "Batch Output Form", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub ExportSS()
        Dim DLG As New SaveFileDialog
        Dim sMsg, sCap As String

        On Error GoTo DBErr

        DLG.DefaultExt = ".xls"
        DLG.Filter = "Excel files (*.xls)|*.xls"
        DLG.FilterIndex = 2
        DLG.RestoreDirectory = True

        ' If the dialog is cancelled, nothing is written and no message appears.
        If DLG.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FpSpread2.SaveExcel(DLG.FileName, FarPoint.Win.Spread.Model.IncludeHeaders.BothCustomOnly)
            sMsg = "Export completed."
            sCap = "Export Spreadsheet"
            MessageBox.Show(sMsg, sCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Exit Sub ' Exit to avoid error handler   

DBErr:
        MessageBox.Show(Err.Description, "Export Spreadsheet", MessageBoxButtons.OK, MessageBoxIcon.Error)


    End Sub

    Private Sub btnSaveAsExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAsExcel.Click
        ExportSS()
    End Sub

    Private Sub PrintSS()
        Dim PInfo As FarPoint.Win.Spread.PrintInfo
        Dim sMsg As String = ""
        Dim sCap As String = ""

        On Error GoTo DBErr

        ' The PrintInfo must be assigned before SafePrint so the print dialog appears first; the
        ' confirmation message follows only when SafePrint returns without error.
        PInfo = New FarPoint.Win.Spread.PrintInfo
        PInfo.ShowPrintDialog = True
        FpSpread2.Sheets(0).PrintInfo = PInfo
        FpSpread2.SafePrint(FpSpread2, 0)

        sMsg = "The sheet has been sent to the printer."
        sCap = "Print Spreadsheet"
        MessageBox.Show(sMsg, sCap, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Exit Sub ' Exit to avoid error handler   
DBErr:
        MessageBox.Show(Err.Description, "Print Spreadsheet", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        PrintSS()
    End Sub
End Class
