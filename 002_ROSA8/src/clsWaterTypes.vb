''' <summary>
''' The water types of the config database (plus the "SELECT" entry) for the water-type list:
''' Index, Description, sys_idx (0 both system kinds, 1 standard only, 2 small commercial only)
''' and seq (sort key). The numeric columns make Select("sys_idx &lt; 2", "seq ASC") and
''' Select("Index=3") compare numbers.
''' </summary>
Public Class clsWaterTypes
    Public WatersTable As New DataTable("WaterTypes")
    Public Sub New()
        Dim col1 As New DataColumn
        col1.DataType = System.Type.GetType("System.Int32")
        col1.ColumnName = "Index"
        WatersTable.Columns.Add(col1)

        col1 = New DataColumn
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Description"
        WatersTable.Columns.Add(col1)

        col1 = New DataColumn
        col1.DataType = System.Type.GetType("System.Int32")
        col1.ColumnName = "sys_idx"
        WatersTable.Columns.Add(col1)

        col1 = New DataColumn
        col1.DataType = System.Type.GetType("System.Int32")
        col1.ColumnName = "seq"
        WatersTable.Columns.Add(col1)
    End Sub

    Public Sub AddRow(ByVal nIndex As Integer, ByVal sDescription As String, ByVal nSysIdx As Integer, ByVal nSeq As Integer)
        Dim row As DataRow = WatersTable.NewRow()
        row("Index") = nIndex
        row("Description") = sDescription
        row("sys_idx") = nSysIdx
        row("seq") = nSeq
        WatersTable.Rows.Add(row)
    End Sub

End Class
