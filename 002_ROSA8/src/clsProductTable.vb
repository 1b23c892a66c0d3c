' Builds a DataTable named Products whose eight columns all hold strings. AddRow fills one row,
' looking up each column by its exact name. Because every value is text, numbers keep whatever
' formatting the caller gave them.
Imports System.Data
Public Class clsProductTable
    Public ProductTable As New DataTable("Products")
    Public Sub New()
        ' The order in which columns are added here sets each column's index, not the order of
        ' AddRow's parameters.
        Dim col1 As New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Element"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Active Area"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Pressure"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Flow"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Rejection(%)"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Conc(ppm)"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Salt"
        ProductTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "Recovery(%)"
        ProductTable.Columns.Add(col1)

    End Sub

    ''' <summary>
    ''' Arguments do not match the columns by position. sFP fills Pressure, sPF fills Flow, sSalt
    ''' fills Rejection(%) and sSolute fills Salt, so callers must follow the parameter names.
    ''' </summary>
    Public Sub AddRow(ByVal sProductName As String, ByVal sPF As String, ByVal sSalt As String, ByVal sFP As String, ByVal sActiveArea As String, ByVal sRecovery As String, ByVal sSolute As String, ByVal sConc As String)
        Dim row As DataRow = ProductTable.NewRow()
        row("Element") = sProductName
        row("Pressure") = sFP
        row("Rejection(%)") = sSalt
        row("Flow") = sPF
        row("Active Area") = sActiveArea
        row("Recovery(%)") = sRecovery
        row("Salt") = sSolute
        row("Conc(ppm)") = sConc

        ' The row becomes part of ProductTable only here; until then it is detached.
        ProductTable.Rows.Add(row)
    End Sub

End Class
