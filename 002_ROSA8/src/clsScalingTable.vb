''' <summary>
''' Rows of the Scaling tab grid: a quantity (pH, LSI, TDS, a saturation...) and its formatted
''' values for the feed, the adjusted feed and the concentrate. The grid addresses the columns by
''' position (0 to 4); the fifth is hidden.
''' </summary>
Public Class clsScalingTable
    Public ScalingTable As New DataTable("Scaling")
    Public Sub New()
        Dim sName As Object
        Dim col1 As DataColumn
        For Each sName In New String() {"Parameter", "Feed", "Adj. Feed", "Concentrate", "Flag"}
            col1 = New DataColumn
            col1.DataType = System.Type.GetType("System.String")
            col1.ColumnName = sName
            ScalingTable.Columns.Add(col1)
        Next
    End Sub

    Public Sub AddRow(ByVal sParameter As String, ByVal sFeed As String, ByVal sAdjFeed As String, ByVal sConcentrate As String, ByVal sFlag As String)
        Dim row As DataRow = ScalingTable.NewRow()
        row("Parameter") = sParameter
        row("Feed") = sFeed
        row("Adj. Feed") = sAdjFeed
        row("Concentrate") = sConcentrate
        row("Flag") = sFlag
        ScalingTable.Rows.Add(row)
    End Sub

End Class
