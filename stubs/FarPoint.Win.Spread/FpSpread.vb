' Stand-in for the FarPoint Spread control (FarPoint.Win.Spread.FpSpread and its small helper types),
' written for this project. The control shows its active sheet in a DataGridView in virtual mode:
' the grid asks the sheet for each cell's text and look, and typed text goes back into the sheet.

''' <summary>Spreadsheet control holding sheets; shows the active one, saves to .xls and prints.</summary>
Public Class FpSpread
    Inherits Control
    Implements System.ComponentModel.ISupportInitialize

    Private ReadOnly mGrid As New DataGridView
    Private ReadOnly mSheets As SheetViewCollection
    Private ReadOnly mInputMaps As New Dictionary(Of InputMapMode, InputMap)
    Private mActiveSheetIndex As Integer
    Private mInitializing As Boolean
    ' SetActiveCell came before the grid had a window; applied once it has one.
    Private mActivePending As Boolean

    Public Property About As String
    Public Property TextTipAppearance As New TipAppearance
    Public Property EditMode As Boolean
    Public Property EditModeReplace As Boolean

    Public Sub New()
        mSheets = New SheetViewCollection(Me)
        mGrid.Dock = DockStyle.Fill
        mGrid.VirtualMode = True
        mGrid.AllowUserToAddRows = False
        mGrid.AllowUserToDeleteRows = False
        mGrid.AllowUserToResizeRows = False
        mGrid.BackgroundColor = SystemColors.Window
        mGrid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        AddHandler mGrid.CellValueNeeded, AddressOf Grid_CellValueNeeded
        AddHandler mGrid.CellValuePushed, AddressOf Grid_CellValuePushed
        AddHandler mGrid.CellFormatting, AddressOf Grid_CellFormatting
        AddHandler mGrid.RowPostPaint, AddressOf Grid_RowPostPaint
        AddHandler mGrid.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
        AddHandler mGrid.HandleCreated, Sub() mGrid.BeginInvoke(New MethodInvoker(AddressOf ApplyPendingActiveCell))
        Controls.Add(mGrid)
    End Sub

    Public ReadOnly Property Sheets As SheetViewCollection
        Get
            Return mSheets
        End Get
    End Property

    ''' <summary>Index of the shown sheet; -1 (or any index without a sheet) shows nothing.</summary>
    Public Property ActiveSheetIndex As Integer
        Get
            Return mActiveSheetIndex
        End Get
        Set(ByVal value As Integer)
            mActiveSheetIndex = value
            SyncGrid()
        End Set
    End Property

    Public ReadOnly Property ActiveSheet As SheetView
        Get
            If mActiveSheetIndex < 0 OrElse mActiveSheetIndex >= mSheets.Count Then Return Nothing
            Return mSheets(mActiveSheetIndex)
        End Get
    End Property

    ''' <summary>Stored; the grid shows its scroll bars whenever the sheet is larger than the control.</summary>
    Public Property HorizontalScrollBarPolicy As ScrollBarPolicy

    ''' <summary>The key map of the given mode; Enter already moves to the next row in the grid.</summary>
    Public Function GetInputMap(ByVal mode As InputMapMode) As InputMap
        If Not mInputMaps.ContainsKey(mode) Then mInputMaps(mode) = New InputMap
        Return mInputMaps(mode)
    End Function

    ''' <summary>Writes all sheets to an Excel 97-2003 (.xls) workbook.</summary>
    Public Function SaveExcel(ByVal fileName As String, ByVal headers As Model.IncludeHeaders) As Boolean
        ExcelExport.Save(mSheets, fileName, headers)
        Return True
    End Function

    ''' <summary>Prints sheet number <paramref name="sheet"/> of <paramref name="spread"/>, first showing the
    ''' print dialog when its PrintInfo asks for it.</summary>
    Public Sub SafePrint(ByVal spread As FpSpread, ByVal sheet As Integer)
        SheetPrinter.Print(spread.Sheets(sheet), spread.Font)
    End Sub

    Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        mInitializing = True
    End Sub

    Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        mInitializing = False
        SyncGrid()
    End Sub

    ''' <summary>Called by a sheet after a change: a new layout or just a repaint.</summary>
    Friend Sub SheetChanged(ByVal sheet As SheetView, ByVal layout As Boolean)
        If sheet IsNot ActiveSheet Then Return
        If layout Then SyncGrid() Else mGrid.Invalidate()
    End Sub

    ''' <summary>Lays the grid out from the active sheet: row/column counts, headers, widths, alignment, grid colour.</summary>
    Friend Sub SyncGrid()
        If mInitializing Then Return
        Dim sheet As SheetView = ActiveSheet
        Dim cols As Integer = If(sheet Is Nothing, 0, sheet.ColumnCount)
        Dim rows As Integer = If(sheet Is Nothing OrElse cols = 0, 0, sheet.RowCount)
        If mGrid.RowCount > rows Then mGrid.RowCount = rows
        If mGrid.ColumnCount <> cols Then mGrid.ColumnCount = cols
        If mGrid.RowCount <> rows Then mGrid.RowCount = rows
        If sheet Is Nothing Then Return
        For c As Integer = 0 To cols - 1
            Dim gc As DataGridViewColumn = mGrid.Columns(c)
            Dim col As Column = sheet.Columns(c)
            gc.SortMode = DataGridViewColumnSortMode.NotSortable
            gc.HeaderText = If(col.Label, ColumnLetter(c))
            gc.Width = Math.Max(gc.MinimumWidth, CInt(col.Width))
            gc.DefaultCellStyle.Alignment = If(col.HorizontalAlignment = CellHorizontalAlignment.Center,
                                               DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.NotSet)
        Next
        mGrid.RowHeadersWidth = Math.Max(4, CInt(sheet.RowHeader.Columns(0).Width))
        If sheet.HorizontalGridLine IsNot Nothing Then mGrid.GridColor = sheet.HorizontalGridLine.Color
        mGrid.Invalidate()
    End Sub

    ''' <summary>Column name in A1 style: A..Z, AA..</summary>
    Friend Shared Function ColumnLetter(ByVal index As Integer) As String
        Dim s As String = ""
        index += 1
        While index > 0
            s = ChrW(AscW("A"c) + (index - 1) Mod 26) & s
            index = (index - 1) \ 26
        End While
        Return s
    End Function

    Friend Sub ShowActiveCell(ByVal sheet As SheetView)
        If sheet Is Nothing OrElse sheet IsNot ActiveSheet Then Return
        mActivePending = Not mGrid.IsHandleCreated
        If mActivePending Then Return
        If sheet.ActiveRow < mGrid.RowCount AndAlso sheet.ActiveColumn < mGrid.ColumnCount Then
            mGrid.CurrentCell = mGrid(sheet.ActiveColumn, sheet.ActiveRow)
        End If
    End Sub

    ''' <summary>Bounds of the grid's selection when it shows this sheet (unchanged otherwise).</summary>
    Friend Sub GetSelection(ByVal sheet As SheetView, ByRef r0 As Integer, ByRef c0 As Integer, ByRef r1 As Integer, ByRef c1 As Integer)
        If sheet IsNot ActiveSheet OrElse mGrid.SelectedCells.Count = 0 Then Return
        r0 = Integer.MaxValue : c0 = Integer.MaxValue : r1 = -1 : c1 = -1
        For Each gc As DataGridViewCell In mGrid.SelectedCells
            r0 = Math.Min(r0, gc.RowIndex) : r1 = Math.Max(r1, gc.RowIndex)
            c0 = Math.Min(c0, gc.ColumnIndex) : c1 = Math.Max(c1, gc.ColumnIndex)
        Next
    End Sub

    Private Sub Grid_CellValueNeeded(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs)
        Dim cell As Cell = ActiveSheet?.PeekCell(e.RowIndex, e.ColumnIndex)
        e.Value = If(cell Is Nothing, "", cell.Text)
    End Sub

    ''' <summary>Typed text replaces the cell's content; text starting with "=" becomes a formula.</summary>
    Private Sub Grid_CellValuePushed(ByVal sender As Object, ByVal e As DataGridViewCellValueEventArgs)
        Dim cell As Cell = ActiveSheet.Cells(e.RowIndex, e.ColumnIndex)
        Dim s As String = If(e.Value Is Nothing, "", CStr(e.Value))
        If s.StartsWith("=") Then
            cell.Value = Nothing
            cell.Formula = s.Substring(1)
        Else
            cell.Formula = ""
            cell.Text = s
        End If
    End Sub

    Private Sub Grid_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        Dim cell As Cell = ActiveSheet?.PeekCell(e.RowIndex, e.ColumnIndex)
        If cell Is Nothing Then Return
        If Not cell.BackColor.IsEmpty Then e.CellStyle.BackColor = cell.BackColor
        If Not cell.ForeColor.IsEmpty Then e.CellStyle.ForeColor = cell.ForeColor
        If cell.Font IsNot Nothing Then e.CellStyle.Font = cell.Font
    End Sub

    ''' <summary>Row headers show 1-based row numbers.</summary>
    Private Sub Grid_RowPostPaint(ByVal sender As Object, ByVal e As DataGridViewRowPostPaintEventArgs)
        Dim r As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, mGrid.RowHeadersWidth, e.RowBounds.Height)
        TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), mGrid.Font, r, SystemColors.ControlText,
                              TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub

    Private Sub ApplyPendingActiveCell()
        If mActivePending Then ShowActiveCell(ActiveSheet)
    End Sub

    Private Sub Grid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        If mActivePending OrElse ActiveSheet Is Nothing OrElse mGrid.CurrentCell Is Nothing Then Return
        ActiveSheet.ActiveRow = mGrid.CurrentCell.RowIndex
        ActiveSheet.ActiveColumn = mGrid.CurrentCell.ColumnIndex
    End Sub
End Class

''' <summary>The sheets of a spread: Sheets(i) and Sheets.AddRange.</summary>
Public Class SheetViewCollection
    Implements IEnumerable(Of SheetView)

    Private ReadOnly mOwner As FpSpread
    Private ReadOnly mList As New List(Of SheetView)

    Friend Sub New(ByVal owner As FpSpread)
        mOwner = owner
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As SheetView
        Get
            Return mList(index)
        End Get
    End Property

    Friend ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    ''' <summary>Adds the sheets to the spread; the first one becomes active if none is.</summary>
    Public Sub AddRange(ByVal sheets As SheetView())
        For Each s As SheetView In sheets
            s.Owner = mOwner
            mList.Add(s)
        Next
        If mOwner.ActiveSheetIndex < 0 Then mOwner.ActiveSheetIndex = 0
        mOwner.SyncGrid()
    End Sub

    Private Function GetEnumerator() As IEnumerator(Of SheetView) Implements IEnumerable(Of SheetView).GetEnumerator
        Return mList.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mList.GetEnumerator()
    End Function
End Class

''' <summary>Look of the text tips (stored only).</summary>
Public Class TipAppearance
    Public Property BackColor As Color
    Public Property Font As Font
    Public Property ForeColor As Color
End Class

''' <summary>Print settings of a sheet, read by SafePrint.</summary>
Public Class PrintInfo
    Public Property ShowPrintDialog As Boolean
End Class

''' <summary>Grid line style and colour of a sheet; the colour is used for the grid.</summary>
Public Class GridLine
    Friend ReadOnly Type As GridLineType
    Friend ReadOnly Color As Color

    Public Sub New(ByVal type As GridLineType, ByVal color As Color)
        Me.Type = type
        Me.Color = color
    End Sub
End Class

''' <summary>Key-to-action map (recorded; the grid's own keys already do what the program maps).</summary>
Public Class InputMap
    Private ReadOnly mMap As New Dictionary(Of Keys, Object)

    Public Sub Put(ByVal keystroke As Keystroke, ByVal action As Object)
        mMap(keystroke.KeyData) = action
    End Sub
End Class

''' <summary>A key with modifiers.</summary>
Public Class Keystroke
    Friend ReadOnly KeyData As Keys

    Public Sub New(ByVal keyCode As Keys, ByVal modifiers As Keys)
        KeyData = keyCode Or modifiers
    End Sub
End Class

''' <summary>Actions an input map can bind a key to.</summary>
Public Class SpreadActions
    Public Shared ReadOnly MoveToNextRow As Object = "MoveToNextRow"
End Class

Public Enum ScrollBarPolicy
    AsNeeded = 0
    Always = 1
End Enum

Public Enum GridLineType
    None = 0
    Flat = 1
End Enum

Public Enum CellHorizontalAlignment
    General = 0
    Center = 2
End Enum

Public Enum InputMapMode
    WhenFocused = 0
    WhenAncestorOfFocused = 1
End Enum
