' Stand-ins for the column objects of C1 TrueDBGrid (namespace C1.Win.C1TrueDBGrid): grid.Columns
' (C1DataColumnCollection of C1DataColumn: caption) and grid.Splits(0).DisplayColumns
' (C1DisplayColumnCollection of C1DisplayColumn: width, lock, visibility, style, AutoSize), plus
' grid.SelectedRows. Each column wraps one column of the DataGridView inside the grid; columns are
' found by index (the bound DataTable's column order) or by data field (the DataTable column name).

Public Class C1DataColumn

    Friend ReadOnly GridColumn As DataGridViewColumn

    Friend Sub New(ByVal gridColumn As DataGridViewColumn)
        Me.GridColumn = gridColumn
    End Sub

    ' Header text.
    Public Property Caption() As String
        Get
            Return GridColumn.HeaderText
        End Get
        Set(ByVal value As String)
            GridColumn.HeaderText = value
        End Set
    End Property

End Class

Public Class C1DataColumnCollection

    Private ReadOnly mColumns As New List(Of C1DataColumn)

    Friend Sub Add(ByVal column As C1DataColumn)
        mColumns.Add(column)
    End Sub

    Friend Sub Clear()
        mColumns.Clear()
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As C1DataColumn
        Get
            Return mColumns(index)
        End Get
    End Property

    ' By data field (the DataTable column name); the caption is tried after that.
    Default Public ReadOnly Property Item(ByVal name As String) As C1DataColumn
        Get
            Return mColumns(IndexOfField(mColumns.ConvertAll(Function(c) c.GridColumn), name))
        End Get
    End Property

    Friend Shared Function IndexOfField(ByVal columns As List(Of DataGridViewColumn), ByVal name As String) As Integer
        Dim i As Integer
        For i = 0 To columns.Count - 1
            If String.Equals(columns(i).DataPropertyName, name, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        For i = 0 To columns.Count - 1
            If String.Equals(columns(i).HeaderText, name, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Throw New ArgumentException("No column with data field '" & name & "'.", "name")
    End Function

End Class

Public Class C1DisplayColumn

    Private ReadOnly mOwner As C1TrueDBGrid
    Friend ReadOnly GridColumn As DataGridViewColumn
    Private ReadOnly mStyle As New Style

    Friend Sub New(ByVal owner As C1TrueDBGrid, ByVal gridColumn As DataGridViewColumn)
        mOwner = owner
        Me.GridColumn = gridColumn
        mStyle.Target = gridColumn.DefaultCellStyle
    End Sub

    ' Width in pixels.
    Public Property Width() As Integer
        Get
            Return GridColumn.Width
        End Get
        Set(ByVal value As Integer)
            mOwner.SetColumnWidth(GridColumn, value)
        End Set
    End Property

    ' A locked column can't be edited.
    Public Property Locked() As Boolean
        Get
            Return GridColumn.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            GridColumn.ReadOnly = value
        End Set
    End Property

    ' A hidden column keeps its index.
    Public Property Visible() As Boolean
        Get
            Return GridColumn.Visible
        End Get
        Set(ByVal value As Boolean)
            GridColumn.Visible = value
            mOwner.ApplyExtendRightColumn()
        End Set
    End Property

    Public ReadOnly Property Style() As Style
        Get
            Return mStyle
        End Get
    End Property

    ' Sizes the column to fit its header and the text of its cells.
    Public Sub AutoSize()
        mOwner.AutoSizeColumn(GridColumn)
    End Sub

End Class

Public Class C1DisplayColumnCollection

    Private ReadOnly mColumns As New List(Of C1DisplayColumn)

    Friend Sub Add(ByVal column As C1DisplayColumn)
        mColumns.Add(column)
    End Sub

    Friend Sub Clear()
        mColumns.Clear()
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As C1DisplayColumn
        Get
            Return mColumns(index)
        End Get
    End Property

    ' By data field (the DataTable column name).
    Default Public ReadOnly Property Item(ByVal name As String) As C1DisplayColumn
        Get
            Return mColumns(C1DataColumnCollection.IndexOfField(mColumns.ConvertAll(Function(c) c.GridColumn), name))
        End Get
    End Property

End Class

' The grid has one split; it holds the display columns.
Public Class Split
    Public ReadOnly Property DisplayColumns As New C1DisplayColumnCollection
End Class

Public Class SplitCollection

    Private ReadOnly mSplits As New List(Of Split)

    Friend Sub Add(ByVal split As Split)
        mSplits.Add(split)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Split
        Get
            Return mSplits(index)
        End Get
    End Property

End Class

Public Class SelectedRowCollection

    Private ReadOnly mOwner As C1TrueDBGrid

    Friend Sub New(ByVal owner As C1TrueDBGrid)
        mOwner = owner
    End Sub

    ' Selects (highlights) the row.
    Public Sub Add(ByVal row As Integer)
        mOwner.SelectRow(row)
    End Sub

End Class
