' Builds an in-memory DataTable named Ions with thirteen typed columns and fills it one row at a
' time. The constructor fixes the schema first. AddRow then writes each argument to the column of
' the same name and type. Rows are kept in call order, and nothing checks for repeated IDs.
Imports System.Data
Public Class clsIonTable
    Public IonTable As New DataTable("Ions")
    ''' <summary>
    ''' The order of columns here sets each column's index in IonTable, so reordering them shifts
    ''' any positional access. Identifiers are Int32, amounts are Single, and several derived values
    ''' are String.
    ''' </summary>
    Public Sub New()
        Dim col1 As New DataColumn 'Values
        ' GetType resolves the type from its full name. The Single columns hold 32-bit floats with
        ' about seven significant digits.
        col1.DataType = System.Type.GetType("System.Int32")
        col1.ColumnName = "COL_MAT_ID"
        IonTable.Columns.Add(col1)
        ' A new DataColumn is needed for each column because a column that already belongs to a
        ' table cannot be added again.
        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "COL_MAT_NAME"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.Single")
        col1.ColumnName = "COL_CHARGE"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.Single")
        col1.ColumnName = "COL_MAT_CONC"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        ' Stored as text, so sorting on it is by characters and not by number: "10" comes before
        ' "9".
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "COL_MAT_PPM_CACO3"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.Single")
        col1.ColumnName = "COL_CONC_UNIT"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "COL_MAT_CONC_MEGL"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "COL_CA_FACTOR"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.Single")
        col1.ColumnName = "COL_MAT_WM"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "COL_MAT_EQWM"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.Single")
        col1.ColumnName = "COL_MAT_ION_STRENGTH"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.Single")
        col1.ColumnName = "COL_MAT_BALANCED_CONC"
        IonTable.Columns.Add(col1)

        col1 = New DataColumn 'Values
        col1.DataType = System.Type.GetType("System.String")
        col1.ColumnName = "COL_TOTAL_CONC"
        IonTable.Columns.Add(col1)

    End Sub

    Public Sub AddRow(ByVal nID As Integer, ByVal strMAT_NAME As String, ByVal sngCHARGE As Single, ByVal sngMAT_CONC As Single, ByVal strMAT_PPM_CACO3 As String, ByVal sngCONC_UNIT As Single, ByVal strMAT_CONC_MEGL As String, ByVal strCA_FACTOR As String, ByVal sngMAT_WM As Single, ByVal strMAT_EQWM As String, ByVal sngMAT_ION_STRENGTH As Single, ByVal sngMAT_BALANCED_CONC As Single, ByVal strTOTAL_CONC As String)
        ' NewRow gives a detached row with the table's schema. If an assignment throws before
        ' Rows.Add, the table is left unchanged.
        Dim row As DataRow = IonTable.NewRow()
        row("COL_MAT_ID") = nID
        row("COL_MAT_NAME") = strMAT_NAME
        row("COL_CHARGE") = sngCHARGE
        row("COL_MAT_CONC") = sngMAT_CONC
        row("COL_MAT_PPM_CACO3") = strMAT_PPM_CACO3
        row("COL_CONC_UNIT") = sngCONC_UNIT
        row("COL_MAT_CONC_MEGL") = strMAT_CONC_MEGL
        row("COL_CA_FACTOR") = strCA_FACTOR
        row("COL_MAT_WM") = sngMAT_WM
        row("COL_MAT_EQWM") = strMAT_EQWM
        row("COL_MAT_ION_STRENGTH") = sngMAT_ION_STRENGTH
        row("COL_MAT_BALANCED_CONC") = sngMAT_BALANCED_CONC
        row("COL_TOTAL_CONC") = strTOTAL_CONC
        ' The row is appended last, so after three AddRow calls the newest is Rows(2).
        IonTable.Rows.Add(row)
    End Sub

    Public Sub List(ByVal sFrom As String)
        Dim i As Short
        For i = 0 To IonTable.Rows.Count - 1

        Next
    End Sub
End Class
