' Stand-in for the C1TrueDBGrid control of C1 TrueDBGrid for WinForms (namespace
' C1.Win.C1TrueDBGrid), built on a DataGridView inside a Control. Used by frmNewMain (TDBGridIons,
' edited, AfterColUpdate; TDBGridScaling), frmRosaData, frmSpecs and frmPermSplit: a DataTable is
' bound through DataSource; the code then sets captions, widths, locks, visibility and alignment
' through Columns and Splits(0).DisplayColumns, reads cells with Item(row, col) and edits through
' UpdateData / Delete. The many designer-only properties are stored; a few map onto the
' DataGridView (AllowAddNew, AllowDelete, AllowUpdate, ColumnHeaders, RecordSelectors, Caption).
Public Class C1TrueDBGrid
    Inherits Control
    Implements System.ComponentModel.ISupportInitialize

    ' Raised after the user changed a cell and the new value is in the bound DataTable.
    Public Event AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs)

    Private WithEvents mView As New DataGridView
    Private ReadOnly mCaption As New Label
    Private mTable As DataTable
    Private ReadOnly mColumns As New C1DataColumnCollection
    Private ReadOnly mSplits As New SplitCollection
    Private ReadOnly mSelectedRows As SelectedRowCollection
    Private mRowHeight As Integer
    Private mExtendRightColumn As Boolean
    Private mCellFont As Font
    ' Value of the cell being edited, to tell whether the edit changed it.
    Private mEditValue As Object

    Public Sub New()
        mView.Dock = DockStyle.Fill
        mView.AutoGenerateColumns = False
        mView.AllowUserToAddRows = False
        mView.AllowUserToDeleteRows = False
        mView.AllowUserToResizeRows = False
        mCaption.Dock = DockStyle.Top
        mCaption.TextAlign = ContentAlignment.MiddleCenter
        mCaption.Visible = False
        Controls.Add(mView)
        Controls.Add(mCaption)
        mSplits.Add(New Split)
        mSelectedRows = New SelectedRowCollection(Me)
    End Sub

    Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub

#Region "Binding and columns"

    ' The bound DataTable. Assigning the table that is already bound keeps the column layout
    ' (captions, widths, locks, hidden columns); the grid follows the table's rows by itself.
    Public Property DataSource() As Object
        Get
            Return mTable
        End Get
        Set(ByVal value As Object)
            If value IsNot Nothing AndAlso value Is mTable Then Exit Property
            Bind(CType(value, DataTable))
        End Set
    End Property

    Private Sub Bind(ByVal table As DataTable)
        mView.DataSource = Nothing
        mView.Columns.Clear()
        mColumns.Clear()
        mSplits(0).DisplayColumns.Clear()
        mTable = table
        If table Is Nothing Then Exit Sub
        For Each dc As DataColumn In table.Columns
            Dim gc As New DataGridViewTextBoxColumn
            gc.Name = dc.ColumnName
            gc.DataPropertyName = dc.ColumnName
            gc.HeaderText = dc.ColumnName
            gc.SortMode = DataGridViewColumnSortMode.NotSortable
            mView.Columns.Add(gc)
            mColumns.Add(New C1DataColumn(gc))
            mSplits(0).DisplayColumns.Add(New C1DisplayColumn(Me, gc))
        Next
        mView.DataSource = table
        ApplyExtendRightColumn()
    End Sub

    ' Removes all columns; the grid shows nothing. The DataTable is left as it is.
    Public Sub ClearFields()
        Bind(Nothing)
    End Sub

    Public ReadOnly Property Columns() As C1DataColumnCollection
        Get
            Return mColumns
        End Get
    End Property

    Public ReadOnly Property Splits() As SplitCollection
        Get
            Return mSplits
        End Get
    End Property

    ' Value of the cell at row (display order) and column (DataTable column order).
    Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Return mTable.DefaultView(row)(col)
        End Get
    End Property

    Friend Sub SetColumnWidth(ByVal column As DataGridViewColumn, ByVal width As Integer)
        width = Math.Max(width, 5)
        ' The column that fills the rest of the grid keeps at least the width it is given.
        If column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
            column.MinimumWidth = width
        Else
            column.Width = width
        End If
    End Sub

    Friend Sub AutoSizeColumn(ByVal column As DataGridViewColumn)
        Dim font As Font = If(mCellFont, mView.Font)
        Dim width As Integer = TextRenderer.MeasureText(column.HeaderText, mView.ColumnHeadersDefaultCellStyle.Font).Width
        If mTable IsNot Nothing Then
            For Each rv As DataRowView In mTable.DefaultView
                width = Math.Max(width, TextRenderer.MeasureText(Convert.ToString(rv(column.DataPropertyName)), font).Width)
            Next
        End If
        SetColumnWidth(column, width + 12)
    End Sub

    ' With ExtendRightColumn the last visible column fills the width left over.
    Friend Sub ApplyExtendRightColumn()
        Dim last As DataGridViewColumn = Nothing
        For Each c As DataGridViewColumn In mView.Columns
            If c.Visible Then last = c
        Next
        For Each c As DataGridViewColumn In mView.Columns
            If mExtendRightColumn AndAlso c Is last Then
                If c.AutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill Then
                    c.MinimumWidth = c.Width
                    c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                End If
            ElseIf c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                Dim width As Integer = c.MinimumWidth
                c.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
                c.MinimumWidth = 5
                c.Width = width
            End If
        Next
    End Sub

    Public Property ExtendRightColumn() As Boolean
        Get
            Return mExtendRightColumn
        End Get
        Set(ByVal value As Boolean)
            mExtendRightColumn = value
            ApplyExtendRightColumn()
        End Set
    End Property

#End Region

#Region "Rows and editing"

    ' Index of the current row; -1 when there is none.
    Public Property Row() As Integer
        Get
            Return mView.CurrentCellAddress.Y
        End Get
        Set(ByVal value As Integer)
            If value < 0 OrElse value >= mView.Rows.Count Then Exit Property
            Dim col As Integer = mView.CurrentCellAddress.X
            If col < 0 OrElse Not mView.Columns(col).Visible Then
                col = -1
                For Each c As DataGridViewColumn In mView.Columns
                    If c.Visible Then
                        col = c.Index
                        Exit For
                    End If
                Next
                If col < 0 Then Exit Property
            End If
            mView.CurrentCell = mView.Rows(value).Cells(col)
        End Set
    End Property

    ' Row shown at the top; a value past the last row shows the last row.
    Public Property FirstRow() As Integer
        Get
            Return mView.FirstDisplayedScrollingRowIndex
        End Get
        Set(ByVal value As Integer)
            If mView.Rows.Count = 0 Then Exit Property
            mView.FirstDisplayedScrollingRowIndex = Math.Max(0, Math.Min(value, mView.Rows.Count - 1))
        End Set
    End Property

    Public ReadOnly Property SelectedRows() As SelectedRowCollection
        Get
            Return mSelectedRows
        End Get
    End Property

    Friend Sub SelectRow(ByVal row As Integer)
        mView.Rows(row).Selected = True
    End Sub

    Public Property RowHeight() As Integer
        Get
            Return mView.RowTemplate.Height
        End Get
        Set(ByVal value As Integer)
            ' Without a designer resource the value is 0; the default height stays then.
            If value <= 0 Then Exit Property
            mRowHeight = Math.Max(value, mView.RowTemplate.MinimumHeight)
            mView.RowTemplate.Height = mRowHeight
            For Each r As DataGridViewRow In mView.Rows
                r.Height = mRowHeight
            Next
        End Set
    End Property

    ' Applies style.Font to all data cells (the program always passes 15, all cell states).
    Public Sub AddCellStyle(ByVal condition As CellStyleFlag, ByVal style As Style)
        If style.Font IsNot Nothing Then
            mCellFont = style.Font
            mView.DefaultCellStyle.Font = style.Font
        End If
    End Sub

    Private Function Manager() As CurrencyManager
        Return CType(mView.BindingContext(mTable), CurrencyManager)
    End Function

    ' Commits a pending cell edit into the bound DataTable.
    Public Sub UpdateData()
        If mTable Is Nothing Then Exit Sub
        mView.EndEdit()
        Manager().EndCurrentEdit()
    End Sub

    ' Deletes the current record (its DataRow is marked Deleted).
    Public Sub Delete()
        Dim cm As CurrencyManager = Manager()
        cm.RemoveAt(cm.Position)
    End Sub

    Private Sub mView_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles mView.CellBeginEdit
        mEditValue = mView(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ' The AfterColUpdate handler may clear and refill the bound table, which the DataGridView does
    ' not allow while it is still ending the edit; so the event is raised once that is over.
    Private Sub mView_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles mView.CellEndEdit
        If Object.Equals(mView(e.ColumnIndex, e.RowIndex).Value, mEditValue) Then Exit Sub
        BeginInvoke(New Action(Of Integer)(AddressOf RaiseAfterColUpdate), e.ColumnIndex)
    End Sub

    Private Sub RaiseAfterColUpdate(ByVal colIndex As Integer)
        UpdateData()
        RaiseEvent AfterColUpdate(Me, New ColEventArgs(colIndex))
    End Sub

#End Region

#Region "Properties mapped onto the DataGridView"

    Public Property AllowAddNew() As Boolean
        Get
            Return mView.AllowUserToAddRows
        End Get
        Set(ByVal value As Boolean)
            mView.AllowUserToAddRows = value
        End Set
    End Property

    Public Property AllowDelete() As Boolean
        Get
            Return mView.AllowUserToDeleteRows
        End Get
        Set(ByVal value As Boolean)
            mView.AllowUserToDeleteRows = value
        End Set
    End Property

    Public Property AllowUpdate() As Boolean
        Get
            Return Not mView.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            mView.ReadOnly = Not value
        End Set
    End Property

    Public Property ColumnHeaders() As Boolean
        Get
            Return mView.ColumnHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            mView.ColumnHeadersVisible = value
        End Set
    End Property

    Public Property RecordSelectors() As Boolean
        Get
            Return mView.RowHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            mView.RowHeadersVisible = value
        End Set
    End Property

    Public Property BorderStyle() As BorderStyle
        Get
            Return mView.BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            mView.BorderStyle = value
        End Set
    End Property

    ' Text of a caption bar above the grid; no bar when empty.
    Public Property Caption() As String
        Get
            Return mCaption.Text
        End Get
        Set(ByVal value As String)
            mCaption.Text = value
            mCaption.Visible = Not String.IsNullOrEmpty(value)
        End Set
    End Property

    Public Property CaptionHeight() As Integer
        Get
            Return mCaption.Height
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then mCaption.Height = value
        End Set
    End Property

#End Region

#Region "Designer-only properties (stored)"

    Public ReadOnly Property PrintInfo As New PrintInfo
    Public ReadOnly Property PreviewInfo As New PrintPreviewWinSettings
    Public ReadOnly Property RowDivider As New GridLines
    Public ReadOnly Property Images As New GridImageCollection
    Public Property PropBag As String

    Public Property CaptionStyle As Style
    Public Property EditorStyle As Style
    Public Property EvenRowStyle As Style
    Public Property FilterBarStyle As Style
    Public Property FooterStyle As Style
    Public Property GroupStyle As Style
    Public Property HeadingStyle As Style
    Public Property HighLightRowStyle As Style
    Public Property InactiveStyle As Style
    Public Property OddRowStyle As Style
    Public Property RecordSelectorStyle As Style
    Public Property SelectedStyle As Style
    Public Property Style As Style

    Public Property MarqueeStyle As MarqueeEnum
    Public Property DirectionAfterEnter As DirectionAfterEnterEnum
    Public Property ExposeCellMode As ExposeCellModeEnum
    Public Property FlatStyle As FlatModeEnum
    Public Property ChildGrid As C1TrueDBGrid

    Public Property RecordSelectorWidth As Integer
    Public Property DefColWidth As Integer
    Public Property LinesPerRow As Integer
    Public Property CellTipsDelay As Integer
    Public Property CellTipsWidth As Integer
    Public Property ViewCaptionWidth As Integer
    Public Property ViewColumnWidth As Integer
    Public Property CollapseColor As Color
    Public Property ExpandColor As Color
    Public Property RowSubDividerColor As Color
    Public Property GroupByCaption As String

    Public Property PictureAddnewRow As Image
    Public Property PictureCurrentRow As Image
    Public Property PictureFilterBar As Image
    Public Property PictureFooterRow As Image
    Public Property PictureHeaderRow As Image
    Public Property PictureModifiedRow As Image
    Public Property PictureStandardRow As Image

    Public Property AllowArrows As Boolean
    Public Property AllowColMove As Boolean
    Public Property AllowColSelect As Boolean
    Public Property AllowDrag As Boolean
    Public Property AllowFilter As Boolean
    Public Property AllowHorizontalSplit As Boolean
    Public Property AllowRowSelect As Boolean
    Public Property AllowSort As Boolean
    Public Property AllowUpdateOnBlur As Boolean
    Public Property AllowVerticalSplit As Boolean
    Public Property AlternatingRows As Boolean
    Public Property ColumnFooters As Boolean
    Public Property EditDropDown As Boolean
    ' The DataGridView never draws empty rows below the data.
    Public Property EmptyRows As Boolean
    Public Property FetchRowStyles As Boolean
    Public Property FilterBar As Boolean
    Public Property GroupByAreaVisible As Boolean
    Public Property ScrollTips As Boolean
    Public Property ScrollTrack As Boolean
    Public Property SpringMode As Boolean
    Public Property TabAcrossSplits As Boolean
    Public Property WrapCellPointer As Boolean

#End Region

End Class
