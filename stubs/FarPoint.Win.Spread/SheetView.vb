' Stand-in for the FarPoint Spread sheet model (SheetView, Cell, Column, RowHeader), written for this project.
' A sheet keeps its cells sparsely; Cells(row, col) hands out a live cell, created on first use.
' Formula cells are evaluated on demand and cached until any cell of the sheet changes, so every
' change (from code or typed by the user) recalculates the formulas that read it.
Imports FarPoint.Win.Spread.CellType

''' <summary>One sheet of a spread: cells, columns, row/column counts, data binding and clipboard copy.</summary>
Public Class SheetView
    Implements System.ComponentModel.ISupportInitialize

    Private ReadOnly mCells As New Dictionary(Of Long, Cell)
    Private ReadOnly mCellAccess As Cells
    Private mColumns As Columns
    Private mRowHeader As RowHeader
    Private mRowCount As Integer
    Private mColumnCount As Integer
    Private mDataSource As Object
    ''' <summary>The spread that shows this sheet (set by Sheets.AddRange).</summary>
    Friend Owner As FpSpread
    ''' <summary>Raised on every change; formula results cached under an older version are stale.</summary>
    Friend CalcVersion As Integer
    Friend ActiveRow As Integer
    Friend ActiveColumn As Integer

    Public Property SheetName As String
    Public Property ReferenceStyle As Model.ReferenceStyle
    Public Property AutoCalculation As Boolean
    Public Property PrintInfo As PrintInfo
    Public Property DataAutoSizeColumns As Boolean
    Public Property DataAutoHeadings As Boolean

    Public Sub New()
        mCellAccess = New Cells(Me)
        Reset()
    End Sub

    ''' <summary>Back to an empty 3 x 3 sheet named Sheet1.</summary>
    Public Sub Reset()
        mCells.Clear()
        mColumns = New Columns(Me)
        mRowHeader = New RowHeader()
        mRowHeader.Columns.Get(0).Width = 39
        mRowCount = 3
        mColumnCount = 3
        mDataSource = Nothing
        SheetName = "Sheet1"
        ReferenceStyle = Model.ReferenceStyle.A1
        AutoCalculation = True
        PrintInfo = New PrintInfo
        mVerticalGridLine = Nothing
        mHorizontalGridLine = Nothing
        Changed(True)
    End Sub

    Public ReadOnly Property Cells As Cells
        Get
            Return mCellAccess
        End Get
    End Property

    Public ReadOnly Property Columns As Columns
        Get
            Return mColumns
        End Get
    End Property

    Public ReadOnly Property RowHeader As RowHeader
        Get
            Return mRowHeader
        End Get
    End Property

    ''' <summary>Number of rows; shrinking drops the cells below the new count.</summary>
    Public Property RowCount As Integer
        Get
            Return mRowCount
        End Get
        Set(ByVal value As Integer)
            mRowCount = Math.Max(0, value)
            DropCellsOutside()
        End Set
    End Property

    ''' <summary>Number of columns; shrinking drops the cells right of the new count.</summary>
    Public Property ColumnCount As Integer
        Get
            Return mColumnCount
        End Get
        Set(ByVal value As Integer)
            mColumnCount = Math.Max(0, value)
            DropCellsOutside()
        End Set
    End Property

    Private mVerticalGridLine As GridLine
    Public Property VerticalGridLine As GridLine
        Get
            Return mVerticalGridLine
        End Get
        Set(ByVal value As GridLine)
            mVerticalGridLine = value
            Changed(True)
        End Set
    End Property

    Private mHorizontalGridLine As GridLine
    Public Property HorizontalGridLine As GridLine
        Get
            Return mHorizontalGridLine
        End Get
        Set(ByVal value As GridLine)
            mHorizontalGridLine = value
            Changed(True)
        End Set
    End Property

    ''' <summary>Binding to a DataTable copies it in: one column per DataColumn (headed by its name when
    ''' DataAutoHeadings is set, sized to the content when DataAutoSizeColumns is set), one row per DataRow.</summary>
    Public Property DataSource As Object
        Get
            Return mDataSource
        End Get
        Set(ByVal value As Object)
            mDataSource = value
            Dim t As System.Data.DataTable = TryCast(value, System.Data.DataTable)
            If t Is Nothing Then Return
            mCells.Clear()
            mColumns = New Columns(Me)
            mColumnCount = t.Columns.Count
            mRowCount = t.Rows.Count
            Dim font As Font = If(Owner IsNot Nothing, Owner.Font, Control.DefaultFont)
            For c As Integer = 0 To mColumnCount - 1
                If DataAutoHeadings Then mColumns(c).Label = t.Columns(c).ColumnName
                Dim widest As Integer = TextRenderer.MeasureText(If(mColumns(c).Label, "W"), font).Width
                For r As Integer = 0 To mRowCount - 1
                    Dim cell As Cell = GetCell(r, c)
                    cell.Value = t.Rows(r)(c)
                    If DataAutoSizeColumns Then widest = Math.Max(widest, TextRenderer.MeasureText(cell.Text, font).Width)
                Next
                If DataAutoSizeColumns Then mColumns(c).Width = widest + 8
            Next
            Changed(True)
        End Set
    End Property

    ''' <summary>Clears the cells of the range; dataOnly = False also drops cell type, font and colours.</summary>
    Public Sub ClearRange(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer, ByVal dataOnly As Boolean)
        For r As Integer = row To row + rowCount - 1
            For c As Integer = column To column + columnCount - 1
                Dim cell As Cell = PeekCell(r, c)
                If cell IsNot Nothing Then cell.Clear(dataOnly)
            Next
        Next
        Changed(False)
    End Sub

    ''' <summary>Makes the cell the current one (and shows it when the sheet is on screen).</summary>
    Public Sub SetActiveCell(ByVal row As Integer, ByVal column As Integer)
        ActiveRow = row
        ActiveColumn = column
        If Owner IsNot Nothing Then Owner.ShowActiveCell(Me)
    End Sub

    ''' <summary>Copies the selected range (or the active cell) as tab/newline separated text.</summary>
    Public Sub ClipboardCopy()
        Dim r0 As Integer = ActiveRow, r1 As Integer = ActiveRow, c0 As Integer = ActiveColumn, c1 As Integer = ActiveColumn
        If Owner IsNot Nothing Then Owner.GetSelection(Me, r0, c0, r1, c1)
        Dim sb As New System.Text.StringBuilder
        For r As Integer = r0 To r1
            For c As Integer = c0 To c1
                If c > c0 Then sb.Append(vbTab)
                Dim cell As Cell = PeekCell(r, c)
                If cell IsNot Nothing Then sb.Append(cell.Text)
            Next
            sb.Append(vbCrLf)
        Next
        Clipboard.SetDataObject(sb.ToString(), True)
    End Sub

    Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        Changed(True)
    End Sub

    Private Shared Function Key(ByVal row As Integer, ByVal column As Integer) As Long
        Return CLng(row) * 65536L + column
    End Function

    ''' <summary>The cell at (row, column), created when first asked for.</summary>
    Friend Function GetCell(ByVal row As Integer, ByVal column As Integer) As Cell
        Dim cell As Cell = Nothing
        If Not mCells.TryGetValue(Key(row, column), cell) Then
            cell = New Cell(Me, row, column)
            mCells.Add(Key(row, column), cell)
        End If
        Return cell
    End Function

    ''' <summary>The cell at (row, column) if it was ever used, else Nothing.</summary>
    Friend Function PeekCell(ByVal row As Integer, ByVal column As Integer) As Cell
        Dim cell As Cell = Nothing
        mCells.TryGetValue(Key(row, column), cell)
        Return cell
    End Function

    ''' <summary>All cells in use, in no particular order.</summary>
    Friend ReadOnly Property UsedCells As IEnumerable(Of Cell)
        Get
            Return mCells.Values
        End Get
    End Property

    ''' <summary>Index of the last row holding a value or formula, -1 when the sheet is empty.</summary>
    Friend Function LastDataRow() As Integer
        Dim last As Integer = -1
        For Each cell As Cell In mCells.Values
            If cell.Row > last AndAlso (cell.Formula <> "" OrElse cell.Value IsNot Nothing) Then last = cell.Row
        Next
        Return last
    End Function

    ''' <summary>True when some column carries a header label of its own (data headings).</summary>
    Friend Function HasColumnLabels() As Boolean
        For c As Integer = 0 To mColumnCount - 1
            If mColumns(c).Label IsNot Nothing Then Return True
        Next
        Return False
    End Function

    ''' <summary>The number a formula reads from a cell: empty = 0, numeric text counts as a number,
    ''' other text gives #VALUE!, an error of a formula cell passes on.</summary>
    Friend Function NumberAt(ByVal row As Integer, ByVal column As Integer) As Double
        Dim cell As Cell = PeekCell(row, column)
        If cell Is Nothing Then Return 0
        Dim v As Object = cell.Value
        If v Is Nothing Then Return 0
        If Cell.IsNumber(v) Then Return CDbl(v)
        If cell.Formula <> "" Then Throw New FormulaError(CStr(v))
        Dim s As String = CStr(v)
        If s.Trim() = "" Then Return 0
        Dim d As Object = NumberCellType.ParseNumber(s, "")
        If d Is Nothing Then Throw New FormulaError("#VALUE!")
        Return CDbl(d)
    End Function

    ''' <summary>Marks cached formula results stale and tells the spread to repaint (or re-lay out).</summary>
    Friend Sub Changed(ByVal layout As Boolean)
        CalcVersion += 1
        If Owner IsNot Nothing Then Owner.SheetChanged(Me, layout)
    End Sub

    Private Sub DropCellsOutside()
        Dim gone As New List(Of Long)
        For Each kv As KeyValuePair(Of Long, Cell) In mCells
            If kv.Value.Row >= mRowCount OrElse kv.Value.Column >= mColumnCount Then gone.Add(kv.Key)
        Next
        For Each k As Long In gone
            mCells.Remove(k)
        Next
        Changed(True)
    End Sub
End Class

''' <summary>Cells(row, column) of a sheet.</summary>
Public Class Cells
    Private ReadOnly mSheet As SheetView

    Friend Sub New(ByVal sheet As SheetView)
        mSheet = sheet
    End Sub

    Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Cell
        Get
            Return mSheet.GetCell(row, column)
        End Get
    End Property
End Class

''' <summary>One cell: a value (or formula), a cell type that formats it, and its look.</summary>
Public Class Cell
    Private ReadOnly mSheet As SheetView
    Friend ReadOnly Row As Integer
    Friend ReadOnly Column As Integer
    Private mValue As Object
    Private mFormula As String = ""
    Private mCellType As NumberCellType
    Private mFont As Font
    Private mBackColor As Color
    Private mForeColor As Color
    Private mCacheVersion As Integer = -1
    Private mCache As Object
    Private mBusy As Boolean

    Friend Sub New(ByVal sheet As SheetView, ByVal row As Integer, ByVal column As Integer)
        mSheet = sheet
        Me.Row = row
        Me.Column = column
    End Sub

    ''' <summary>The shown text: the value formatted by the cell type; a label comes back exactly as set.
    ''' Setting it parses the text with the cell type; text that is no number is kept as text.</summary>
    Public Property Text As String
        Get
            Dim v As Object = Value
            If v Is Nothing Then Return ""
            If mCellType IsNot Nothing AndAlso IsNumber(v) Then Return mCellType.Format(CDbl(v))
            Return CStr(v)
        End Get
        Set(ByVal value As String)
            Me.Value = value
        End Set
    End Property

    ''' <summary>The raw value; for a formula cell the calculated result (a number or an error text such as
    ''' "#DIV/0!"). A value set on a formula cell keeps the formula, which wins at the next calculation.</summary>
    Public Property Value As Object
        Get
            If mFormula = "" Then Return mValue
            If mCacheVersion <> mSheet.CalcVersion Then
                If mBusy Then Return "#REF!" ' circular reference
                mBusy = True
                Try
                    mCache = FormulaEvaluator.Evaluate(mSheet, mFormula)
                Finally
                    mBusy = False
                End Try
                mCacheVersion = mSheet.CalcVersion
            End If
            Return mCache
        End Get
        Set(ByVal value As Object)
            If TypeOf value Is DBNull OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then value = Nothing
            If TypeOf value Is String AndAlso mCellType IsNot Nothing Then
                Dim parsed As Object = mCellType.Parse(CStr(value))
                If parsed IsNot Nothing Then value = parsed
            End If
            mValue = value
            mSheet.Changed(False)
        End Set
    End Property

    ''' <summary>An A1 formula without the leading "=" ("" for none).</summary>
    Public Property Formula As String
        Get
            Return mFormula
        End Get
        Set(ByVal value As String)
            mFormula = If(value, "").Trim()
            mSheet.Changed(False)
        End Set
    End Property

    ''' <summary>Number, currency or percent format; set after the text, it re-reads that text as a number.</summary>
    Public Property CellType As NumberCellType
        Get
            Return mCellType
        End Get
        Set(ByVal value As NumberCellType)
            mCellType = value
            If TypeOf mValue Is String AndAlso mCellType IsNot Nothing Then
                Dim parsed As Object = mCellType.Parse(CStr(mValue))
                If parsed IsNot Nothing Then mValue = parsed
            End If
            mSheet.Changed(False)
        End Set
    End Property

    Public Property Font As Font
        Get
            Return mFont
        End Get
        Set(ByVal value As Font)
            mFont = value
            mSheet.Changed(False)
        End Set
    End Property

    Public Property BackColor As Color
        Get
            Return mBackColor
        End Get
        Set(ByVal value As Color)
            mBackColor = value
            mSheet.Changed(False)
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return mForeColor
        End Get
        Set(ByVal value As Color)
            mForeColor = value
            mSheet.Changed(False)
        End Set
    End Property

    ''' <summary>Empties value and formula; unless dataOnly also the cell type, font and colours.</summary>
    Friend Sub Clear(ByVal dataOnly As Boolean)
        mValue = Nothing
        mFormula = ""
        If dataOnly Then Return
        mCellType = Nothing
        mFont = Nothing
        mBackColor = Color.Empty
        mForeColor = Color.Empty
    End Sub

    Friend Shared Function IsNumber(ByVal v As Object) As Boolean
        Return TypeOf v Is Double OrElse TypeOf v Is Integer OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal OrElse
               TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte
    End Function
End Class

''' <summary>A sheet column (or the row-header column): width in pixels, alignment, header label.</summary>
Public Class Column
    Private ReadOnly mSheet As SheetView
    Private mWidth As Single = 64
    Private mAlignment As CellHorizontalAlignment
    ''' <summary>Header label of its own (data headings); Nothing shows the column letter.</summary>
    Friend Label As String

    Friend Sub New(ByVal sheet As SheetView)
        mSheet = sheet
    End Sub

    Public Property Width As Single
        Get
            Return mWidth
        End Get
        Set(ByVal value As Single)
            mWidth = value
            If mSheet IsNot Nothing Then mSheet.Changed(True)
        End Set
    End Property

    Public Property HorizontalAlignment As CellHorizontalAlignment
        Get
            Return mAlignment
        End Get
        Set(ByVal value As CellHorizontalAlignment)
            mAlignment = value
            If mSheet IsNot Nothing Then mSheet.Changed(True)
        End Set
    End Property
End Class

''' <summary>The columns of a sheet or of its row header; Columns(i) and Columns.Get(i) create on demand.</summary>
Public Class Columns
    Private ReadOnly mSheet As SheetView
    Private ReadOnly mList As New List(Of Column)

    Friend Sub New(ByVal sheet As SheetView)
        mSheet = sheet
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Column
        Get
            While mList.Count <= index
                mList.Add(New Column(mSheet))
            End While
            Return mList(index)
        End Get
    End Property

    Public Function [Get](ByVal index As Integer) As Column
        Return Item(index)
    End Function
End Class

''' <summary>The row-header area of a sheet (one column of row numbers).</summary>
Public Class RowHeader
    Public ReadOnly Property Columns As New Columns(Nothing)
End Class
