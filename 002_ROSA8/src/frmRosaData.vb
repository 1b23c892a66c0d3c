' Maintains user-defined experimental elements in the tExperimentalElements table, using one OleDb
' connection that lives as long as the form. On the first tab the user picks a base product and
' two ions. The form then shows that product's construction rows, its A-value rows and one B
' value. The export button copies these, the B-value matrix for primary ions 3 to 5 and the
' membrane's pH data into a new element row. On the second tab, stored elements can be browsed
' column by column in a grid, edited or deleted through a command builder on a shared dataset, or
' written to a small XML product file. Load must run first: it fills the lists, builds the two
' in-memory tables, creates the element table when a probe query fails, and only then lets the
' selection handlers act.
Imports System.IO
Imports System.ComponentModel
Imports C1.Win.C1TrueDBGrid
Imports System.Xml
Imports System.Data.OleDb

Public Class frmRosaData 

  ''' <summary>
  ''' Every query in the form runs on this connection. It is obtained at load and closed when the
  ''' form closes, and each method closes its reader before the next command runs on it.
  ''' </summary>
  Private conn As OleDbConnection

  ''' <summary>
  ''' Set by the three list-box handlers. GetBValue needs the membrane and both ions to be
  ''' non-empty, and the export reads the product and membrane from here.
  ''' </summary>
  Private sProduct, sMembrane, sType, sIon1, sIon2 As String
  Private bFormLoaded As Boolean
  ''' <summary>
  ''' Two-column Item/Data tables, built once at load and refilled on each product change. The
  ''' export reads the grids bound to them by row position, so row order matters.
  ''' </summary>
  Private ConTable, ATable As DataTable
  ''' <summary>
  ''' ds and da are replaced on every retrieve. Update and delete write back through whichever
  ''' adapter was built last, so both need a prior retrieve.
  ''' </summary>
  Private ds As New DataSet
  Private da As OleDbDataAdapter
  Private sCurrentElement As String


  Private Sub frmRosaData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Any failure below jumps to the log and leaves bFormLoaded False, so the selection handlers
    ' stay inert for this form instance.
    On Error GoTo ErrBlock
    bFormLoaded = False
    clsAppDB.GetConnection(conn)
    Call Products()
    Call Solutes1()
    Call Solutes2()
    MakeConTable()
    MakeATable()
    chkShowElements.Checked = cState.bSpecialElements

    ' TableExist returns 0 when its probe query succeeds and 1 when it fails, so any failed probe
    ' is taken to mean the table is missing.
    If TableExist() <> 0 Then
      MakeTable()
    End If

    ' This is a relative path, resolved against the process working directory; the product-file
    ' dialog opens here.
    If Not Directory.Exists("ExportedComponents") Then
      Directory.CreateDirectory("ExportedComponents")
    End If

    ' Set only after the lists and tables exist because the DataSource assignments above raise
    ' SelectedIndexChanged. The handlers ignore those events until then, so the ion selections
    ' shown after loading are applied here.
    bFormLoaded = True
    If ListBox2.SelectedIndex > -1 Then ListBox2_SelectedIndexChanged(ListBox2, EventArgs.Empty)
    If ListBox3.SelectedIndex > -1 Then ListBox3_SelectedIndexChanged(ListBox3, EventArgs.Empty)
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData_Load")
  End Sub

  Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.Click
    Dim index As Integer
    index = TabControl1.SelectedIndex
    ' Index 1 is the second tab. The list is reloaded on each click there, so elements exported
    ' from the first tab appear without reopening the form.
    If index = 1 Then 'TabPage 2
      LoadElementList()
    End If

  End Sub

  ''' <summary>
  ''' Refills lstElements with every stored element name, then rebuilds the list of columns
  ''' available for retrieval.
  ''' </summary>
  Private Sub LoadElementList()
    On Error GoTo ErrBlock
    lstElements.Items.Clear()
    Dim SQL As String = "SELECT Element FROM tExperimentalElements"
    Dim cmd As OleDbCommand = New OleDbCommand(SQL, conn)
    Dim r As OleDbDataReader = cmd.ExecuteReader()
    While r.Read
      lstElements.Items.Add(r(0))
    End While

    r.Close()
    cmd.Dispose()
    LoadDbFields()
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:LoadElementList")
  End Sub

  Private Sub LoadDbFields()
    On Error GoTo ErrBlock
    lstFrom.Items.Clear()
    Dim SQL As String = "SELECT * FROM tExperimentalElements"
    Dim cmd As OleDbCommand = New OleDbCommand(SQL, conn)
    Dim r As OleDbDataReader = cmd.ExecuteReader()
    r.Read()
    Dim i As Short
    ' Starts at 1 to leave out column 0, Element, because btnRetrieve always puts Element first
    ' itself. The other columns appear in table order.
    For i = 1 To r.FieldCount - 1
      lstFrom.Items.Add(CObj(r.GetName(i)))
    Next

    r.Close()
    cmd.Dispose()
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:LoadDbFields")
  End Sub

  ''' <summary>
  ''' Element is the table's primary key and is always the first selected column. This lets
  ''' OleDbCommandBuilder derive the UPDATE and DELETE commands that btnUpdate and DeleteRecord
  ''' later run through da.
  ''' </summary>
  Private Sub LoadDataGrid(ByVal SQL As String, ByVal sElement As String)
    ds = New DataSet
    da = New OleDbDataAdapter
    On Error GoTo ErrBlock
    Dim cmd As OleDbCommand = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@Element", sElement)
    da.SelectCommand = cmd
    Dim cb As OleDbCommandBuilder = New OleDbCommandBuilder(da)
    da.Fill(ds)
    ' If the element has no row, dsView(0) raises. The handler logs it and the grid keeps its
    ' previous source.
    Dim dsView() As DataRow = ds.Tables(0).Select()
    sCurrentElement = CStr(dsView(0).Item(0))
    grdElements.DataSource = ds.Tables(0)
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:LoadDataGrid")
  End Sub

  Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
    On Error GoTo ErrBlock
    ' UpdateData commits the grid's pending cell edit into the bound table first; without it the
    ' last edited cell would not reach da.Update.
    grdElements.UpdateData()
    da.Update(ds)
    MessageBox.Show("Updates complete.", "Update", MessageBoxButtons.OK, MessageBoxIcon.Information)
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:Update")
  End Sub

  Private Sub frmRosaData_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    conn.Close()
  End Sub

  Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
    Close()
  End Sub

  ''' <summary>
  ''' Each list item keeps the product name as Text, the membrane as Value and the element type as a
  ''' third field, which ListBox1's handler reads back.
  ''' </summary>
  Private Sub Products()
    Dim cmd As OleDbCommand
    Dim r As OleDbDataReader
    Dim arrProducts As ArrayList = New ArrayList()
    On Error GoTo ErrBlock
    Dim SQL As String = "SELECT ProductName, Membrane, Type FROM XREF_PRODUCT_MEMBRANE"
    cmd = New OleDbCommand(SQL, conn)
    r = cmd.ExecuteReader()

    While r.Read()
      arrProducts.Add(New clsListItem(CStr(r("ProductName")), CStr(r("Membrane")), CStr(r("Type"))))
    End While
    ListBox1.DataSource = arrProducts
    ListBox1.DisplayMember = "Text"
    ListBox1.ValueMember = "Value"
    r.Close()
    cmd.Dispose()

    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:Products")
  End Sub
  Private Sub Solutes1()
    Dim cmd As OleDbCommand
    Dim r As OleDbDataReader
    Dim arrSolutes As ArrayList = New ArrayList()
    On Error GoTo ErrBlock
    ' Only C_IDs 3, 4 and 5 are offered as primary ions. These are the same ION1 values from which
    ' the export reads its three B-value groups.
    Dim SQL As String = "SELECT C_ID, Long_Name FROM XREF_LST_SOLUTES WHERE C_ID > 2 AND C_ID < 6 ORDER BY Long_Name"
    cmd = New OleDbCommand(SQL, conn)
    r = cmd.ExecuteReader()

    While r.Read()
      arrSolutes.Add(New clsListItem(CStr(r("Long_Name")), CStr(r("C_ID"))))
    End While
    ListBox2.DataSource = arrSolutes
    ListBox2.DisplayMember = "Text"
    ListBox2.ValueMember = "Value"
    r.Close()
    cmd.Dispose()
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:Solutes1")
  End Sub

  Private Sub Solutes2()
    Dim cmd As OleDbCommand
    Dim r As OleDbDataReader
    Dim arrSolutes As ArrayList = New ArrayList()
    On Error GoTo ErrBlock
    ' Secondary ions come from the full solute list, unfiltered.
    Dim SQL As String = "SELECT C_ID, Long_Name FROM XREF_LST_SOLUTES ORDER BY Long_Name"
    cmd = New OleDbCommand(SQL, conn)
    r = cmd.ExecuteReader()

    While r.Read()
      arrSolutes.Add(New clsListItem(CStr(r("Long_Name")), CStr(r("C_ID"))))
    End While
    ListBox3.DataSource = arrSolutes
    ListBox3.DisplayMember = "Text"
    ListBox3.ValueMember = "Value"
    r.Close()
    cmd.Dispose()
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:Solutes2")
  End Sub

  Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
    If Not bFormLoaded Then Exit Sub
    On Error GoTo ErrBlock
    ' SelectedItem is late-bound here. Its Value is the membrane and its Type the element type;
    ' these key the A-value and construction lookups.
    sProduct = ListBox1.SelectedItem.Text
    sMembrane = ListBox1.SelectedItem.Value
    sType = ListBox1.SelectedItem.Type
    ' Default name for the new element. Stored names begin with '*', so product X becomes '*X'.
    txtName.Text = "*" + sProduct
    ' The construction and A tables are rebuilt before the export button is enabled, because the
    ' export reads them by row.
    GetConstructionData()
    GetAData()
    GetBValue()
    btnExport.Enabled = True

    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:ListBox1_SelectedIndexChanged")
  End Sub

  ''' <summary>
  ''' Rows 0 and 1 are always Membrane and Type. The remaining rows are the columns of the first
  ''' XREF_ELEMENT_DATA row for this type, skipping column 0. Nulls become empty strings rather than
  ''' being dropped, so each column keeps a fixed row; the export reads rows 2 to 22 as the 21
  ''' construction values.
  ''' </summary>
  Private Sub GetConstructionData()
    On Error GoTo ErrBlock
    With ConTable
      .Clear()
      AddConRow("Membrane", sMembrane)
      AddConRow("Type", sType)
    End With

    Dim SQL As String = "SELECT * FROM XREF_ELEMENT_DATA WHERE ELE_TYPE=?"

    Dim cmd As OleDbCommand = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@ELE_TYPE", Me.sType)
    Dim r As OleDbDataReader = cmd.ExecuteReader()
    r.Read()
    Dim i As Short

    ' With no matching row, only the two Membrane and Type rows are shown.
    If r.HasRows Then
      For i = 1 To r.FieldCount - 1
        If Not r.IsDBNull(i) Then
          AddConRow(r.GetName(i), CStr(r(i)))
        Else
          AddConRow(r.GetName(i), "")
        End If
      Next
    End If
    r.Close()
    cmd.Dispose()
    grdConstruction.DataSource = ConTable

    Exit Sub
ErrBlock:
    r.Close()
    RosaMain.EH.LogError(Err, "frmRosaData:GetConstructionData")
  End Sub

  ''' <summary>
  ''' Same layout as the construction table, but keyed by membrane. Null columns are skipped here,
  ''' so a null moves every later value up one row. The export takes rows 2 to 9 as the eight A-side
  ''' values.
  ''' </summary>
  Private Sub GetAData()
    On Error GoTo ErrBlock
    With ATable
      .Clear()
      AddARow("Membrane", sMembrane)
      AddARow("Type", sType)
    End With

    Dim SQL As String = "SELECT * FROM XREF_AVAL WHERE MEMBRANE=?"

    Dim cmd As OleDbCommand = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@MEMBRANE", Me.sMembrane)
    Dim r As OleDbDataReader = cmd.ExecuteReader()
    r.Read()
    Dim i As Short

    If r.HasRows Then
      For i = 1 To r.FieldCount - 1
        If Not r.IsDBNull(i) Then
          AddARow(r.GetName(i), CStr(r(i)))
        End If
      Next
    End If
    r.Close()
    cmd.Dispose()
    grdAValues.DataSource = ATable

    Exit Sub
ErrBlock:
    r.Close()
    RosaMain.EH.LogError(Err, "frmRosaData:GetAData")
  End Sub

  Private Sub ListBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox2.SelectedIndexChanged
    If Not bFormLoaded Then Exit Sub

    ' Value is the C_ID as a string; GetBValue converts it with CInt.
    sIon1 = ListBox2.SelectedItem.Value
    Label2.Text = "Primary Ion [" & sIon1 & "]"
    GetBValue()
  End Sub

  Private Sub ListBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox3.SelectedIndexChanged
    If Not bFormLoaded Then Exit Sub
    sIon2 = ListBox3.SelectedItem.Value
    Label3.Text = "Secondary Ion [" & sIon2 & "]"
    GetBValue()
  End Sub

  ''' <summary>
  ''' Does nothing until a product and both ions are chosen. If no XREF_BVAL row matches, lblBVal
  ''' keeps whatever value it showed before.
  ''' </summary>
  Private Sub GetBValue()
    On Error GoTo ErrBlock
    If sMembrane = "" Or sIon1 = "" Or sIon2 = "" Then Exit Sub

    Dim cmd As OleDbCommand
    Dim r As OleDbDataReader
    Dim SQL As String = "SELECT B_VAL FROM XREF_BVAL WHERE MEMBRANE=? AND ION1=? AND ION2=?"
    cmd = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@MEMBRANE", sMembrane)
    ' The ION columns are compared as integers, so the string C_IDs from the lists are converted.
    ' A non-numeric value raises and is logged.
    cmd.Parameters.AddWithValue("@ION1", CInt(sIon1))
    cmd.Parameters.AddWithValue("@ION2", CInt(sIon2))
    r = cmd.ExecuteReader()
    r.Read()
    If r.HasRows Then
      lblBVal.Text = CStr(r.Item(0))
    End If
    r.Close()
    cmd.Dispose()
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:GetBValue")
  End Sub

  ''' <summary>
  ''' Both columns are strings, so numeric values are held as text until the export passes them on
  ''' as parameters.
  ''' </summary>
  Private Sub MakeConTable()
    ConTable = New DataTable("Contruction")

    Dim c As DataColumn = New DataColumn()
    c.DataType = Type.GetType("System.String")
    c.ColumnName = "Item"
    ConTable.Columns.Add(c)

    c = New DataColumn()
    c.DataType = Type.GetType("System.String")
    c.ColumnName = "Data"
    ConTable.Columns.Add(c)
  End Sub

  ''' <summary>
  ''' Appends at the end; the export relies on row position.
  ''' </summary>
  Public Sub AddConRow(ByVal sItem As String, ByVal sData As String)
    Dim r As DataRow = ConTable.NewRow()
    r.Item("Item") = sItem
    r.Item("Data") = sData
    ConTable.Rows.Add(r)
  End Sub

  Private Sub MakeATable()
    ATable = New DataTable("Contruction")

    Dim c As DataColumn = New DataColumn()
    c.DataType = Type.GetType("System.String")
    c.ColumnName = "Item"
    ATable.Columns.Add(c)

    c = New DataColumn()
    c.DataType = Type.GetType("System.String")
    c.ColumnName = "Data"
    ATable.Columns.Add(c)
  End Sub

  Public Sub AddARow(ByVal sItem As String, ByVal sData As String)
    Dim r As DataRow = ATable.NewRow()
    r.Item("Item") = sItem
    r.Item("Data") = sData
    ATable.Rows.Add(r)
  End Sub

  Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
    CreateNewElementRecord()
  End Sub

  ''' <summary>
  ''' Fills a 100-slot array whose positions follow the INSERT column order. Slots 0 to 4 hold name,
  ''' base product, creator, membrane and type; 5 to 12 the A-side values; 13 to 66 the B values; 67
  ''' to 87 the construction values; 88 to 98 the pH and availability data. EntryDate is not kept in
  ''' the array but added directly as a parameter.
  ''' </summary>
  Private Sub CreateNewElementRecord()
    Dim cmd As OleDbCommand
    Dim r As OleDbDataReader
    Dim sFields(99) As Object
    Dim SQL As String
    Dim sMem As String
    Dim i As Short
    On Error GoTo ErrBlock
    ProgressBar1.Visible = True
    ProgressBar1.Value = 2
    Dim sName As String = txtName.Text
    ' Names are forced to start with '*', so 'Test' is saved as '*Test'. The product-file export
    ' strips this prefix and adds it back for its lookup.
    If Not sName.StartsWith("*") Then
      sName = "*" & sName
    End If
    sFields(0) = sName
    sFields(1) = sProduct
    sFields(2) = Environment.UserName
    ' In the A grid, row 0 is Membrane and row 1 Type, with column 1 holding the data. The
    ' membrane read here also keys every later lookup in this method.
    sMem = CStr(grdAValues.Item(0, 1))
    sFields(3) = sMem
    sFields(4) = grdAValues.Item(1, 1)
    sFields(5) = grdAValues.Item(2, 1)
    sFields(6) = grdAValues.Item(3, 1)
    sFields(7) = grdAValues.Item(4, 1)
    sFields(8) = grdAValues.Item(5, 1)
    sFields(9) = grdAValues.Item(6, 1)
    sFields(10) = grdAValues.Item(7, 1)
    sFields(11) = grdAValues.Item(8, 1)
    sFields(12) = grdAValues.Item(9, 1)

    ProgressBar1.Value = 3
    ' Rows for primary ion 3 fill the slots from 13 upward in ION2 order. The three groups assume
    ' 18 rows each, matching the Na_, Mg_ and Ca_ column groups, which puts ion 4 at 31 and ion 5
    ' at 49, ending at 66. A different count shifts every later B value. Beyond 87 rows in total,
    ' the index passes 99 and the resulting error abandons the insert.
    SQL = "SELECT B_Val FROM XREF_BVAL WHERE Membrane=? AND ION1=3 ORDER BY ION2"
    cmd = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@Membrane", sMem)
    r = cmd.ExecuteReader()
    i = 13
    While (r.Read())
      sFields(i) = r(0)
      i += 1
    End While

    r.Close()
    cmd.Dispose()
    ProgressBar1.Value = 4

    ' i is not reset, so this group continues from where the ION1=3 group stopped.
    SQL = "SELECT B_Val FROM XREF_BVAL WHERE Membrane=? AND ION1=4 ORDER BY ION2"
    cmd = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@Membrane", sMem)
    r = cmd.ExecuteReader()
    While r.Read()
      sFields(i) = r(0)
      i += 1
    End While
    r.Close()
    cmd.Dispose()
    ProgressBar1.Value = 5

    SQL = "SELECT B_Val FROM XREF_BVAL WHERE Membrane=? AND ION1=5 ORDER BY ION2"
    cmd = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@Membrane", sMem)
    r = cmd.ExecuteReader()
    While r.Read()
      sFields(i) = r(0)
      i += 1
    End While

    r.Close()
    cmd.Dispose()
    ProgressBar1.Value = 6

    ' Construction rows 2 to 22 map in order onto brineThickness through AvgLengthFactor.
    sFields(67) = grdConstruction.Item(2, 1)
    sFields(68) = grdConstruction.Item(3, 1)
    sFields(69) = grdConstruction.Item(4, 1)
    sFields(70) = grdConstruction.Item(5, 1)
    sFields(71) = grdConstruction.Item(6, 1)
    sFields(72) = grdConstruction.Item(7, 1)
    sFields(73) = grdConstruction.Item(8, 1)
    sFields(74) = grdConstruction.Item(9, 1)
    sFields(75) = grdConstruction.Item(10, 1)
    sFields(76) = grdConstruction.Item(11, 1)
    sFields(77) = grdConstruction.Item(12, 1)
    sFields(78) = grdConstruction.Item(13, 1)
    sFields(79) = grdConstruction.Item(14, 1)
    sFields(80) = grdConstruction.Item(15, 1)
    sFields(81) = grdConstruction.Item(16, 1)
    sFields(82) = grdConstruction.Item(17, 1)
    sFields(83) = grdConstruction.Item(18, 1)
    sFields(84) = grdConstruction.Item(19, 1)
    sFields(85) = grdConstruction.Item(20, 1)
    sFields(86) = grdConstruction.Item(21, 1)
    sFields(87) = grdConstruction.Item(22, 1)

    ProgressBar1.Value = 7
    'Get pH dependence data
    SQL = "SELECT * FROM XREF_MEM_DEPENDENCE WHERE Membrane=?"
    cmd = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@Membrane", sMem)
    r = cmd.ExecuteReader()
    r.Read()
    ' Without a pH row, slots 88 to 98 stay Nothing and become "0" in the loop below.
    If r.HasRows Then
      sFields(88) = r("PH_A")
      sFields(89) = r("PH_B")
      sFields(90) = r("PH_C")
      sFields(91) = r("PH_D")
      sFields(92) = r("PH_E")
      sFields(93) = r("PH_F")
      sFields(94) = r("PH_G")

      sFields(95) = r("Boron_Avail")
      sFields(96) = r("Phos_Avail")
      sFields(97) = r("Misc_Avail")
      sFields(98) = r("PH_CalcType")
    End If

    r.Close()
    cmd.Dispose()

    ProgressBar1.Value = 8
    ProgressBar1.Visible = False
    'Start the INSERT operation
    SQL = "INSERT INTO tExperimentalElements "
    SQL = SQL & "(Element, BaseElement, Creator, EntryDate, Membrane, Ele_Type, "
    SQL = SQL & "A_Val, Pct_Poly_Sulflon, Leakage_Factor, Unit_Idx, "
    SQL = SQL & "A_TCF_Factor_Lo, A_TCF_Factor_Hi, B_TCF_Factor_Lo, B_TCF_Factor_Hi, "
    SQL = SQL & "Na_NH4, Na_K, Na_Na, Na_Mg, Na_Ca, Na_Sr, Na_Ba, Na_CO3, Na_HCO3, Na_NO3, Na_Cl, Na_F, Na_SO4, Na_SiO2, Na_H3BO3, Na_H2BO3, Na_OH, Na_H2CO3, "
    SQL = SQL & "Mg_NH4, Mg_K, Mg_Na, Mg_Mg, Mg_Ca, Mg_Sr, Mg_Ba, Mg_CO3, Mg_HCO3, Mg_NO3, Mg_Cl, Mg_F, Mg_SO4, Mg_SiO2, Mg_H3BO3, Mg_H2BO3, Mg_OH, Mg_H2CO3, "
    SQL = SQL & "Ca_NH4, Ca_K, Ca_Na, Ca_Mg, Ca_Ca, Ca_Sr, Ca_Ba, Ca_CO3, Ca_HCO3, Ca_NO3, Ca_Cl, Ca_F, Ca_SO4, Ca_SiO2, Ca_H3BO3, Ca_H2BO3, Ca_OH, Ca_H2CO3, "
    SQL = SQL & "brineThickness, PressDropCo, PressDropExponent, "
    SQL = SQL & "PolarizationCo, PolarizationExpo, ByPassFlowFactor, Effective_SArea, "
    SQL = SQL & "Leaf_Len, PathLen, SArea_Unit, Len_Unit, Thickness_Unit, Fouling_Factor, "
    SQL = SQL & "PWTID, PWTLength, InterConnID, InterConnLength, AdapterID, AdapterLength, "
    SQL = SQL & "PermOutletID, AvgLengthFactor, PH_A, PH_B, PH_C, PH_D, PH_E, PH_F, PH_G, "
    SQL = SQL & "Boron_Avail, Phos_Avail, Misc_Avail, PH_CalcType) "
    'Start the VALUES clause
    SQL = SQL & "VALUES(?, ?, ?, ?, ?, ?, "

    ' Adds one placeholder for each slot from 5 to 98, 94 in all. Together with the six already
    ' written, they match the 100 listed columns. Missing or empty values are replaced by "0", so
    ' every numeric column receives a value.
    For i = 5 To 98 'Need to modify if the number of fields is changed.
      If sFields(i) Is Nothing Or CStr(sFields(i)) = "" Then sFields(i) = "0"
      If i < 98 Then
        SQL = SQL & "?, "
      Else
        SQL = SQL & "?)"
      End If
    Next

    ' OleDb binds '?' markers by position. The names given below are labels only, and the order of
    ' the Add calls must match the column list.
    cmd = New OleDbCommand(SQL, conn)
    cmd.Parameters.AddWithValue("@Element", CStr(sFields(0)))
    cmd.Parameters.AddWithValue("@BaseElement", CStr(sFields(1)))
    cmd.Parameters.AddWithValue("@Creator", CStr(sFields(2)))
    ' EntryDate is passed as the current local time in text form; the database converts it to the
    ' date column.
    cmd.Parameters.AddWithValue("@EntryDate", CStr(Now))
    cmd.Parameters.AddWithValue("@Membrane", CStr(sFields(3)))
    cmd.Parameters.AddWithValue("@Ele_Type", CStr(sFields(4)))
    For i = 5 To 98
      cmd.Parameters.AddWithValue("@F" & i, sFields(i))
    Next
    ' A name that already exists violates the Element primary key. The error is then logged and
    ' the completion message is not shown.
    cmd.ExecuteNonQuery()
    ProgressBar1.Value = 9
    lblMsg.Text = "Export Complete!"

    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:CreateNewElementRecord")
  End Sub


  ''' <summary>
  ''' Writes the flag straight back to the shared state that Load copied it from.
  ''' </summary>
  Private Sub chkShowElements_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowElements.CheckedChanged
    cState.bSpecialElements = chkShowElements.Checked
  End Sub

  Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
    If lstFrom.SelectedIndex > -1 Then
      ' Moves one column name across. The order of lstTo becomes the column order of the retrieve
      ' query.
      lstTo.Items.Add(lstFrom.SelectedItem)
      lstFrom.Items.RemoveAt(lstFrom.SelectedIndex)
    End If
  End Sub

  Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
    If lstTo.SelectedIndex > -1 Then
      lstFrom.Items.Add(lstTo.SelectedItem)
      lstTo.Items.RemoveAt(lstTo.SelectedIndex)
    End If
  End Sub

  Private Sub btnRetrieve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetrieve.Click
    Dim Fields As String
    Dim i As Integer

    On Error GoTo ErrBlock
    ' Builds, for example with lstTo holding A_Val and Na_Cl, "SELECT Element, A_Val, Na_Cl FROM
    ' tExperimentalElements WHERE Element = ?". The selected element name is bound to the
    ' placeholder.
    If lstTo.Items.Count = 0 Then Exit Sub
    Fields = "SELECT Element, "
    For i = 0 To lstTo.Items.Count - 1
      If i > 0 Then Fields = Fields & ", "
      Fields = Fields + lstTo.Items.Item(i)
    Next
    Fields = Fields & " FROM tExperimentalElements WHERE Element = ?"
    LoadDataGrid(Fields, CStr(lstElements.SelectedItem))
    btnUpdate.Enabled = True
    btnDelete.Enabled = True
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:Retrieve")
  End Sub

  ''' <summary>
  ''' Choosing another element clears the grid and the column picks, and disables update and delete
  ''' until the next retrieve. Edits therefore always target the element loaded last.
  ''' </summary>
  Private Sub lstElements_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstElements.SelectedIndexChanged
    btnRetrieve.Enabled = True
    Reset()
  End Sub

  Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
    Reset()
  End Sub

  ''' <summary>
  ''' Puts every column back into lstFrom and empties lstTo. Update and delete stay off until a new
  ''' retrieve rebuilds ds and da.
  ''' </summary>
  Private Sub Reset()
    grdElements.ClearFields()
    lstTo.Items.Clear()
    LoadDbFields()
    btnUpdate.Enabled = False
    btnDelete.Enabled = False
  End Sub

  Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
    DeleteRecord()
  End Sub

  ''' <summary>
  ''' Delete removes the current grid row from the bound table and UpdateData commits it. da.Update
  ''' then issues the DELETE built by the command builder. The list entry and the column picker are
  ''' cleared only after that succeeds; a failure leaves them as they were.
  ''' </summary>
  Private Sub DeleteRecord()
    On Error GoTo ErrBlock
    Dim msg As String = "Are you sure to delete experimental element '" & lstElements.SelectedItem & "'?"
    Dim result As DialogResult = MessageBox.Show(msg, "Delete Operation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

    If result = DialogResult.No Then
      MessageBox.Show("Delete operation canceled.", "Delete Operation", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    ElseIf result = DialogResult.Yes Then
      grdElements.Delete()
      grdElements.UpdateData()
      grdElements.ClearFields()
      da.Update(ds)
      lstElements.Items.RemoveAt(lstElements.SelectedIndex)
      lstTo.Items.Clear()
      LoadDbFields()
    End If
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:DeleteRecord")
  End Sub

  ''' <summary>
  ''' The column order here matches the INSERT list in CreateNewElementRecord. Element as primary
  ''' key is what the command builder needs for updates and deletes. Element names are limited to 32
  ''' characters, and base product, creator, membrane and type to 16.
  ''' </summary>
  Private Sub MakeTable()
    Dim cmd As OleDbCommand
    Dim SQL As String
    On Error GoTo ErrBlock

    SQL = "CREATE TABLE tExperimentalElements ("
    SQL = SQL & "Element varchar(32) primary key,"
    SQL = SQL & "BaseElement varchar(16),"
    SQL = SQL & "Creator varchar(16),"
    SQL = SQL & "EntryDate date,"
    SQL = SQL & "Membrane varchar(16),"
    SQL = SQL & "Ele_Type varchar(16),"
    SQL = SQL & "A_Val double,"
    SQL = SQL & "Pct_Poly_Sulflon double,"
    SQL = SQL & "Leakage_Factor double,"
    SQL = SQL & "Unit_Idx double,"
    SQL = SQL & "A_TCF_Factor_Lo double,"
    SQL = SQL & "A_TCF_Factor_Hi double,"
    SQL = SQL & "B_TCF_Factor_Lo double,"
    SQL = SQL & "B_TCF_Factor_Hi double,"
    SQL = SQL & "Na_NH4 double,"
    SQL = SQL & "Na_K double,"
    SQL = SQL & "Na_Na double,"
    SQL = SQL & "Na_Mg double,"
    SQL = SQL & "Na_Ca double,"
    SQL = SQL & "Na_Sr double,"
    SQL = SQL & "Na_Ba double,"
    SQL = SQL & "Na_CO3 double,"
    SQL = SQL & "Na_HCO3 double,"
    SQL = SQL & "Na_NO3 double,"
    SQL = SQL & "Na_Cl double,"
    SQL = SQL & "Na_F double,"
    SQL = SQL & "Na_SO4 double,"
    SQL = SQL & "Na_SiO2 double,"
    SQL = SQL & "Na_H3BO3 double,"
    SQL = SQL & "Na_H2BO3 double,"
    SQL = SQL & "Na_OH double,"
    SQL = SQL & "Na_H2CO3 double,"
    SQL = SQL & "Mg_NH4 double,"
    SQL = SQL & "Mg_K double,"
    SQL = SQL & "Mg_Na double,"
    SQL = SQL & "Mg_Mg double,"
    SQL = SQL & "Mg_Ca double,"
    SQL = SQL & "Mg_Sr double,"
    SQL = SQL & "Mg_Ba double,"
    SQL = SQL & "Mg_CO3 double,"
    SQL = SQL & "Mg_HCO3 double,"
    SQL = SQL & "Mg_NO3 double,"
    SQL = SQL & "Mg_Cl double,"
    SQL = SQL & "Mg_F double,"
    SQL = SQL & "Mg_SO4 double,"
    SQL = SQL & "Mg_SiO2 double,"
    SQL = SQL & "Mg_H3BO3 double,"
    SQL = SQL & "Mg_H2BO3 double,"
    SQL = SQL & "Mg_OH double,"
    SQL = SQL & "Mg_H2CO3 double,"
    SQL = SQL & "Ca_NH4 double,"
    SQL = SQL & "Ca_K double,"
    SQL = SQL & "Ca_Na double,"
    SQL = SQL & "Ca_Mg double,"
    SQL = SQL & "Ca_Ca double,"
    SQL = SQL & "Ca_Sr double,"
    SQL = SQL & "Ca_Ba double,"
    SQL = SQL & "Ca_CO3 double,"
    SQL = SQL & "Ca_HCO3 double,"
    SQL = SQL & "Ca_NO3 double,"
    SQL = SQL & "Ca_Cl double,"
    SQL = SQL & "Ca_F double,"
    SQL = SQL & "Ca_SO4 double,"
    SQL = SQL & "Ca_SiO2 double,"
    SQL = SQL & "Ca_H3BO3 double,"
    SQL = SQL & "Ca_H2BO3 double,"
    SQL = SQL & "Ca_OH double,"
    SQL = SQL & "Ca_H2CO3 double,"
    SQL = SQL & "brineThickness double,"
    SQL = SQL & "PressDropCo double,"
    SQL = SQL & "PressDropExponent double,"
    SQL = SQL & "PolarizationCo double,"
    SQL = SQL & "PolarizationExpo double,"
    SQL = SQL & "ByPassFlowFactor double,"
    SQL = SQL & "Effective_SArea double,"
    SQL = SQL & "Leaf_Len double,"
    SQL = SQL & "PathLen double,"
    SQL = SQL & "SArea_Unit double,"
    SQL = SQL & "Len_Unit double,"
    SQL = SQL & "Thickness_Unit double,"
    SQL = SQL & "Fouling_Factor double,"
    SQL = SQL & "PWTID double,"
    SQL = SQL & "PWTLength double,"
    SQL = SQL & "InterConnID double,"
    SQL = SQL & "InterConnLength double,"
    SQL = SQL & "AdapterID double,"
    SQL = SQL & "AdapterLength double,"
    SQL = SQL & "PermOutletID double,"
    SQL = SQL & "AvgLengthFactor double,"
    SQL = SQL & "PH_A double,"
    SQL = SQL & "PH_B double,"
    SQL = SQL & "PH_C double,"
    SQL = SQL & "PH_D double,"
    SQL = SQL & "PH_E double,"
    SQL = SQL & "PH_F double,"
    SQL = SQL & "PH_G double,"
    SQL = SQL & "Boron_Avail double,"
    SQL = SQL & "Phos_Avail double,"
    SQL = SQL & "Misc_Avail double,"
    SQL = SQL & "PH_CalcType integer)"

    cmd = New OleDbCommand(SQL, conn)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
    Exit Sub
ErrBlock:
    RosaMain.EH.LogError(Err, "frmRosaData:MakeTable")
  End Sub

  ''' <summary>
  ''' The default return value is 0, and only a failing probe sets 1. Any failure counts, not just a
  ''' missing table, and it is logged even when the table is then created.
  ''' </summary>
  Private Function TableExist() As Short
    Dim cmd As OleDbCommand
    Dim SQL As String
    'Check if tExperimentalElements table exists. If not, create it.
    On Error GoTo ErrBlock
    SQL = "SELECT Element FROM tExperimentalElements"
    cmd = New OleDbCommand(SQL, conn)
    cmd.ExecuteNonQuery()
    cmd.Dispose()
    Exit Function
ErrBlock:
    TableExist = 1
    RosaMain.EH.LogError(Err, "frmRosaData:TableExist")
  End Function

  Private Sub SelectExportProduct()
    Dim sLabel, sName As String
    Dim fileDlg As SaveFileDialog = New SaveFileDialog()
    sLabel = "Export Product File"
    sName = ""
    ' sElement is read before the selection check; with nothing selected, the check exits before
    ' it is used. A stored '*Test' gives sName 'Test' and the suggested file 'Test.prd'.
    Dim sElement As String = lstElements.SelectedItem
    fileDlg.DefaultExt = ".prd"
    fileDlg.Filter = "Product Files (*.prd)|*.prd"
    fileDlg.InitialDirectory = "ExportedComponents"
    On Error GoTo ErrBlock
    If lstElements.SelectedIndex = -1 Then
      Exit Sub
    End If
    If sElement.StartsWith("*") Then
      sName = sElement.Remove(0, 1)
    End If
    fileDlg.FileName = sName & ".prd"
    If fileDlg.ShowDialog() = DialogResult.OK Then
      ' Only a True result shows the success message, because ExportProductFile reports its own
      ' failures.
      If ExportProductFile(sName, fileDlg.FileName) Then MessageBox.Show("Export completed!", sLabel, MessageBoxButtons.OK)
    Else
      MessageBox.Show("Export canceled.", sLabel, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If
    Exit Sub
ErrBlock:
    ' Errors here are shown to the user instead of being logged.
    MessageBox.Show(Err.Description, "SaveFileDlg", MessageBoxButtons.OK, MessageBoxIcon.Error)
  End Sub

  Private Sub btnExportFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportFile.Click
    SelectExportProduct()
  End Sub

  ''' <summary>
  ''' Writes an XML document containing a declaration, a comment with the creation time, and a
  ''' dataroot/PEM element. The PEM element has three children: the product name without '*', the
  ''' element type and the membrane. A missing row makes the first field read raise; the error path
  ''' closes the reader, reports the error and returns False, so no file is written.
  ''' </summary>
  Private Function ExportProductFile(ByVal sElement As String, ByVal sFileName As String) As Boolean
    Dim cmd As OleDbCommand
    Dim r As OleDbDataReader
    Dim node As XmlNode
    Dim root, rootElement As XmlElement

    Dim SQL As String = "SELECT * FROM tExperimentalElements WHERE Element=?"

    On Error GoTo ErrBlock
    'get element data
    cmd = New OleDbCommand(SQL, conn)
    ' Stored names keep their leading "*"; the product file holds the name without it.
    cmd.Parameters.AddWithValue("@Element", "*" & sElement)
    r = cmd.ExecuteReader()
    r.Read()

    Dim doc As XmlDocument = New XmlDocument
    node = doc.CreateXmlDeclaration("1.0", "UTF-8", "")

    doc.AppendChild(node)
    node = doc.CreateComment("Created by ROSA 6.2 " & Now)
    doc.AppendChild(node)

    node = doc.CreateElement("dataroot")
    doc.AppendChild(node)
    rootElement = doc.DocumentElement

    root = doc.CreateNode(XmlNodeType.Element, "PEM", "")
    rootElement.AppendChild(root)
    ' node is the PEM element just appended; the three children below go under it.
    node = rootElement.SelectSingleNode("/dataroot/PEM")

    'ProductName
    root = doc.CreateNode(XmlNodeType.Element, "ProductName", "")
    root.InnerText = sElement
    node.AppendChild(root)

    'Element_Type
    root = doc.CreateNode(XmlNodeType.Element, "Element_Type", "")
    root.InnerText = CStr(r("Ele_Type"))
    node.AppendChild(root)

    'Membrane
    root = doc.CreateNode(XmlNodeType.Element, "Membrane", "")
    root.InnerText = CStr(r("Membrane"))
    node.AppendChild(root)

    r.Close()
    cmd.Dispose()

    ' Replaces any existing file of that name. The save dialog has already asked the user before
    ' overwriting.
    doc.Save(sFileName)
    Return True
ErrBlock:
    If r IsNot Nothing Then r.Close()
    If cmd IsNot Nothing Then cmd.Dispose()
    MessageBox.Show(Err.Description, "ExportProductFile", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Return False
  End Function
End Class
