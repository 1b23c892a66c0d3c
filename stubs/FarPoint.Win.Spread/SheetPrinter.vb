' Stand-in for FarPoint Spread's printing (FpSpread.SafePrint), written for this project: prints a
' sheet through System.Drawing.Printing as a ruled table of the cells' shown text, up to the last row
' holding data, scaled down to the page width and continued over as many pages as needed.
Imports System.Drawing.Printing

Friend Class SheetPrinter
    Private ReadOnly mSheet As SheetView
    Private ReadOnly mFont As Font
    Private ReadOnly mLastRow As Integer
    Private mNextRow As Integer

    Private Sub New(ByVal sheet As SheetView, ByVal font As Font)
        mSheet = sheet
        mFont = font
        mLastRow = Math.Min(sheet.RowCount - 1, sheet.LastDataRow())
    End Sub

    ''' <summary>Prints the sheet; with PrintInfo.ShowPrintDialog the print dialog comes first and Cancel
    ''' prints nothing. Without any installed printer it raises InvalidPrinterException.</summary>
    Friend Shared Sub Print(ByVal sheet As SheetView, ByVal font As Font)
        Using doc As New PrintDocument()
            If PrinterSettings.InstalledPrinters.Count = 0 Then Throw New InvalidPrinterException(doc.PrinterSettings)
            doc.DocumentName = sheet.SheetName
            If sheet.PrintInfo IsNot Nothing AndAlso sheet.PrintInfo.ShowPrintDialog Then
                Using dlg As New PrintDialog()
                    dlg.Document = doc
                    dlg.UseEXDialog = True
                    If dlg.ShowDialog() <> DialogResult.OK Then Return
                End Using
            End If
            Dim printer As New SheetPrinter(sheet, font)
            AddHandler doc.PrintPage, AddressOf printer.PrintPage
            doc.Print()
        End Using
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim area As Rectangle = e.MarginBounds
        Dim cols As Integer = mSheet.ColumnCount
        Dim total As Single = 0
        For c As Integer = 0 To cols - 1
            total += mSheet.Columns(c).Width
        Next
        ' Pixel widths at 100 dpi, the page unit; shrink when the sheet is wider than the page.
        Dim scale As Single = If(total > area.Width, area.Width / total, 1.0F)
        Dim rowHeight As Single = mFont.GetHeight(g) + 4
        Dim y As Single = area.Top
        If mSheet.HasColumnLabels() Then
            PrintRow(g, -1, area.Left, y, rowHeight, scale)
            y += rowHeight
        End If
        While mNextRow <= mLastRow AndAlso y + rowHeight <= area.Bottom
            PrintRow(g, mNextRow, area.Left, y, rowHeight, scale)
            y += rowHeight
            mNextRow += 1
        End While
        e.HasMorePages = mNextRow <= mLastRow
    End Sub

    ''' <summary>One ruled row: background, text in the cell's font and colour, border. Row -1 is the header.</summary>
    Private Sub PrintRow(ByVal g As Graphics, ByVal row As Integer, ByVal x As Single, ByVal y As Single, ByVal height As Single, ByVal scale As Single)
        Dim lineColor As Color = If(mSheet.HorizontalGridLine Is Nothing, Color.Gray, mSheet.HorizontalGridLine.Color)
        Using pen As New Pen(lineColor), fmt As New StringFormat()
            fmt.LineAlignment = StringAlignment.Center
            fmt.Trimming = StringTrimming.EllipsisCharacter
            fmt.FormatFlags = StringFormatFlags.NoWrap
            For c As Integer = 0 To mSheet.ColumnCount - 1
                Dim col As Column = mSheet.Columns(c)
                Dim r As New RectangleF(x, y, col.Width * scale, height)
                Dim text As String, font As Font = mFont, fore As Color = Color.Black
                If row < 0 Then
                    text = If(col.Label, "")
                Else
                    Dim cell As Cell = mSheet.PeekCell(row, c)
                    text = If(cell Is Nothing, "", cell.Text)
                    If cell IsNot Nothing Then
                        If Not cell.BackColor.IsEmpty Then
                            Using b As New SolidBrush(cell.BackColor)
                                g.FillRectangle(b, r)
                            End Using
                        End If
                        If cell.Font IsNot Nothing Then font = cell.Font
                        If Not cell.ForeColor.IsEmpty Then fore = cell.ForeColor
                    End If
                End If
                fmt.Alignment = If(col.HorizontalAlignment = CellHorizontalAlignment.Center, StringAlignment.Center, StringAlignment.Near)
                Using b As New SolidBrush(fore)
                    g.DrawString(text, font, b, r, fmt)
                End Using
                g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height)
                x += r.Width
            Next
        End Using
    End Sub
End Class
