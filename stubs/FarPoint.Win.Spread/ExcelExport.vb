' Stand-in for FarPoint Spread's SaveExcel, written for this project: writes the sheets to an
' Excel 97-2003 (.xls, BIFF8) workbook through NPOI's HSSFWorkbook. Formulas are written as formulas
' with their current result cached; number formats, bold fonts and colours are carried over.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Friend Module ExcelExport

    ''' <summary>Saves every sheet; column header labels of their own (data headings) go in a first row
    ''' when <paramref name="headers"/> asks for custom headers.</summary>
    Friend Sub Save(ByVal sheets As IEnumerable(Of SheetView), ByVal fileName As String, ByVal headers As Model.IncludeHeaders)
        Dim wb As New HSSFWorkbook()
        Dim styles As New Dictionary(Of String, ICellStyle)
        Dim n As Integer = 0
        For Each sv As SheetView In sheets
            n += 1
            Dim name As String = If(sv.SheetName, "")
            If name = "" OrElse wb.GetSheet(name) IsNot Nothing Then name = "Sheet" & n
            Dim ws As ISheet = wb.CreateSheet(name)
            Dim top As Integer = 0
            If headers <> Model.IncludeHeaders.None AndAlso sv.HasColumnLabels() Then
                Dim hr As IRow = ws.CreateRow(0)
                For c As Integer = 0 To sv.ColumnCount - 1
                    hr.CreateCell(c).SetCellValue(If(sv.Columns(c).Label, ""))
                Next
                top = 1
            End If
            For c As Integer = 0 To sv.ColumnCount - 1
                ws.SetColumnWidth(c, Math.Min(255 * 256, CInt(sv.Columns(c).Width * 256 / 7)))
            Next
            For Each cell As Cell In sv.UsedCells
                Dim v As Object = cell.Value
                Dim styled As Boolean = cell.Font IsNot Nothing OrElse Not cell.BackColor.IsEmpty OrElse cell.CellType IsNot Nothing
                If v Is Nothing AndAlso cell.Formula = "" AndAlso Not styled Then Continue For
                Dim row As IRow = If(ws.GetRow(top + cell.Row), ws.CreateRow(top + cell.Row))
                Dim xc As ICell = row.CreateCell(cell.Column)
                WriteValue(xc, cell, v)
                xc.CellStyle = StyleFor(wb, styles, cell, sv.Columns(cell.Column).HorizontalAlignment = CellHorizontalAlignment.Center)
            Next
        Next
        Using fs As New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write)
            wb.Write(fs)
        End Using
    End Sub

    ''' <summary>Formula (with its cached result), number (numeric text counts), or text.</summary>
    Private Sub WriteValue(ByVal xc As ICell, ByVal cell As Cell, ByVal v As Object)
        If cell.Formula <> "" Then
            Try
                xc.SetCellFormula(cell.Formula)
                If Cell.IsNumber(v) Then xc.SetCellValue(CDbl(v))
                Return
            Catch ex As Exception
                ' A formula NPOI cannot parse is written as its result.
            End Try
        End If
        If v Is Nothing Then Return
        If Cell.IsNumber(v) Then
            xc.SetCellValue(CDbl(v))
        ElseIf TypeOf v Is Boolean Then
            xc.SetCellValue(CBool(v))
        Else
            Dim d As Object = CellType.NumberCellType.ParseNumber(CStr(v), "")
            If d IsNot Nothing Then xc.SetCellValue(CDbl(d)) Else xc.SetCellValue(CStr(v))
        End If
    End Sub

    ''' <summary>One shared style per combination of number format, font, colours and alignment.</summary>
    Private Function StyleFor(ByVal wb As HSSFWorkbook, ByVal styles As Dictionary(Of String, ICellStyle), ByVal cell As Cell, ByVal centered As Boolean) As ICellStyle
        Dim fmt As String = If(cell.CellType Is Nothing, "", cell.CellType.ExcelFormat())
        Dim key As String = String.Join("|", fmt, If(cell.Font Is Nothing, "", cell.Font.Name & cell.Font.SizeInPoints & cell.Font.Bold),
                                        cell.BackColor.ToArgb(), cell.ForeColor.ToArgb(), centered)
        Dim st As ICellStyle = Nothing
        If styles.TryGetValue(key, st) Then Return st
        st = wb.CreateCellStyle()
        Dim palette As HSSFPalette = wb.GetCustomPalette()
        If fmt <> "" Then st.DataFormat = wb.CreateDataFormat().GetFormat(fmt)
        If cell.Font IsNot Nothing OrElse Not cell.ForeColor.IsEmpty Then
            Dim f As IFont = wb.CreateFont()
            If cell.Font IsNot Nothing Then
                f.FontName = cell.Font.Name
                f.FontHeightInPoints = cell.Font.SizeInPoints
                f.IsBold = cell.Font.Bold
            End If
            If Not cell.ForeColor.IsEmpty Then f.Color = palette.FindSimilarColor(cell.ForeColor.R, cell.ForeColor.G, cell.ForeColor.B).Indexed
            st.SetFont(f)
        End If
        If Not cell.BackColor.IsEmpty Then
            st.FillForegroundColor = palette.FindSimilarColor(cell.BackColor.R, cell.BackColor.G, cell.BackColor.B).Indexed
            st.FillPattern = FillPattern.SolidForeground
        End If
        If centered Then st.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        styles.Add(key, st)
        Return st
    End Function
End Module
