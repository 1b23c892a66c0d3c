' Shows and edits the user's stored preferences: name, company, unit set, temperature unit,
' balancing chemical, color scheme, and interface and report languages. Load builds an in-memory
' language table, fills the combo boxes, reads the stored values into private fields, selects the
' matching entries, and only then sets bFormLoaded. After that, each SelectedIndexChanged handler
' copies the user's choice into its field. SaveSettings writes the fields and text boxes back with
' SaveSetting and applies both languages; Cancel just closes.
Option Strict Off
Option Explicit On

Imports ROSA8.RosaMain
Imports ROSA8.clsAppRegistry

Public Class frmPreferences

    ''' <summary>
    ''' Working copies of the stored settings: filled by GetRegistryInfo, updated by the combo
    ''' handlers, and written out by SaveSettings.
    ''' </summary>
    Private sBalChem As String
	Private sUnits As String
	Public nUnitsID As Short
    Private sDir As String
	Private sCompany As String
	Private sName As String
	Private sTempUnit As String
    Private sReportLanguage As String
    ''' <summary>
    ''' Set only at the end of Load, so selection events raised while the combos are being filled
    ''' and preselected don't overwrite the fields.
    ''' </summary>
    Private bFormLoaded As Boolean

    ''' <summary>
    ''' Culture codes such as "en-US" taken from the Value of the language combos, and passed to
    ''' SetUILanguage and SetReportLanguage on save.
    ''' </summary>
    Private strUILang As String
    Private strReportLang As String
    Private tLanguages As DataTable


    ''' <summary>
    ''' The order matters: tLanguages must exist before GetItemsUI and GetItemsReport select from
    ''' it, and the unit list must be filled before GetRegistryInfo searches it for the stored unit
    ''' ID.
    ''' </summary>
    Private Sub frmPreferences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BuildTable()
        Call GetUnits()
        Call GetBalChem()
        GetRegistryInfo()
        Call GetItemsUI()
        Call GetItemsReport()
        Call GetItemsColors()
        bFormLoaded = True
    End Sub

	''' <summary>
	''' Nothing is written to the registry here, but a color choice has already been put into
	''' cState.nColorScheme by its handler.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' As written, SaveSettings returns True every time, so the form always closes after
        ' saving.
        If SaveSettings() Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The Interface and Report flags decide which combo lists a language; Code becomes the item
    ''' value and Description becomes the display text or resource key.
    ''' </summary>
    Private Sub BuildTable()
        Dim column As DataColumn
        Dim row As DataRow

        tLanguages = New DataTable("Languages")
        column = New DataColumn()
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "Index"
        tLanguages.Columns.Add(column)

        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "Description"
        tLanguages.Columns.Add(column)

        column = New DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "Code"
        tLanguages.Columns.Add(column)

        column = New DataColumn()
        column.DataType = System.Type.GetType("System.Boolean")
        column.ColumnName = "Interface"
        tLanguages.Columns.Add(column)

        column = New DataColumn()
        column.DataType = System.Type.GetType("System.Boolean")
        column.ColumnName = "Report"
        tLanguages.Columns.Add(column)

        row = tLanguages.NewRow()
        row.Item("Index") = 1
        row.Item("Description") = "English"
        row.Item("Code") = "en-US"
        row.Item("Interface") = True
        row.Item("Report") = True
        tLanguages.Rows.Add(row)

        row = tLanguages.NewRow()
        row.Item("Index") = 2
        row.Item("Description") = "Chinese"
        row.Item("Code") = "zh-CN"
        row.Item("Interface") = True
        row.Item("Report") = True
        tLanguages.Rows.Add(row)

        ' Spanish has Interface False, so it appears only in the report language list.
        row = tLanguages.NewRow()
        row.Item("Index") = 3
        row.Item("Description") = "Spanish"
        row.Item("Code") = "es"
        row.Item("Interface") = False
        row.Item("Report") = True
        tLanguages.Rows.Add(row)
    End Sub


	''' <summary>
	''' Errors jump to ErrHandler and skip the remaining steps, so a failure in the temperature step
	''' also leaves the unit set unselected.
	''' </summary>
	Private Sub GetRegistryInfo()

		On Error GoTo ErrHandler
		
        Call GetUserValues(sName, sCompany, sDir, nUnitsID, sBalChem, sTempUnit, sReportLanguage)
        
		txtName.Text = sName
		txtCompany.Text = sCompany
        cboBalChem.Text = sBalChem
        cboTempUnits.Text = sTempUnit

        ' Only the first character is tested: a value starting with "C" selects item 0, anything
        ' else item 1. An empty sTempUnit makes the indexing fail and go to ErrHandler.
        If sTempUnit(0) = "C" Then
            cboTempUnits.SelectedIndex = 0
        Else
            cboTempUnits.SelectedIndex = 1
        End If

        ' Some unit sets may be left out of the list, so the item whose value equals the ID is selected.
        Dim i As Integer
        If IsNumeric(nUnitsID) Then
            For i = 0 To cboUnits.Items.Count - 1
                ' The loop does not stop at a match, so the last matching item wins. If no item
                ' has this ID, the combo keeps its default selection.
                If CShort(cboUnits.Items(i).Value) = nUnitsID Then cboUnits.SelectedIndex = i
            Next
        End If

        Exit Sub

ErrHandler:
        ' The error text is queued on EH.colMsg rather than shown here.
        EH.colMsg.Add(Err.Description)
    End Sub
    
    ''' <summary>
    ''' All values go under the "UserInfo" section of sRegKey. Name and Company are read straight
    ''' from the text boxes, the rest from fields that change only after the user picks in a combo.
    ''' </summary>
    Private Function SaveSettings() As Boolean
        Dim bFlag As Boolean = True

        SaveSetting(sRegKey, "UserInfo", "Name", txtName.Text)
        SaveSetting(sRegKey, "UserInfo", "Company", txtCompany.Text)
        SaveSetting(sRegKey, "UserInfo", "Units", CStr(nUnitsID))
        SaveSetting(sRegKey, "UserInfo", "Temp", sTempUnit)
        SaveSetting(sRegKey, "UserInfo", "Directory", sDir)
        SaveSetting(sRegKey, "UserInfo", "BalChem", sBalChem)
        ' The color scheme is stored as its list index, matching the item order set in
        ' GetItemsColors.
        SaveSetting(sRegKey, "UserInfo", "ColorScheme", cState.nColorScheme.ToString())

        Call SetReportLanguage(strReportLang)
        Call SetUILanguage(strUILang)

        Return bFlag
    End Function

    ''' <summary>
    ''' The list depends on the current culture. Under en-US every unit set is listed. Under zh-CN
    ''' only sets that have a resource string "uid" &amp; ID are listed, so ID 4 needs key "uid4".
    ''' Any other culture gets an empty list.
    ''' </summary>
    Private Sub GetUnits()

        ' PURPOSE: Fill the combo box with the List of Unit Sets

        Dim i As Integer
        Dim sItemID As String
        Dim ItemList As New ArrayList()

        On Error GoTo ErrHandler

        ' The DataSource is released first because a bound ComboBox does not allow its Items
        ' collection to be changed.
        cboUnits.DataSource = Nothing
        cboUnits.Items.Clear()

        ' goUnitSets is walked from 1 to Count.
        For i = 1 To goUnitSets.Count

            If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                ItemList.Add(New clsListItem(goUnitSets(i).RName, goUnitSets(i).ID))
            End If

            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                sItemID = "uid" & goUnitSets(i).ID
                If rm.GetString(sItemID) IsNot Nothing Then
                    ItemList.Add(New clsListItem(goUnitSets(i).RName, goUnitSets(i).ID))
                End If
            End If

        Next

        Me.cboUnits.DataSource = ItemList
        Me.cboUnits.DisplayMember = "Text"
        Me.cboUnits.ValueMember = "Value"

        Exit Sub

ErrHandler:
        EH.colMsg.Add(Err.Description)

	End Sub

	''' <summary>
	''' Items are added as plain strings, so the handler's SelectedItem is the chemical's RName.
	''' </summary>
	Private Sub GetBalChem()
		'PURPOSE: Fill the combobox with the list of balancing chemicals
		
		Dim i As Integer
		
		For i = 1 To goBanChems.Count
			cboBalChem.Items.Add(goBanChems.Item(i).RName)
		Next 
		
	End Sub

    ''' <summary>
    ''' Lists rows flagged Interface. Under zh-CN the display text is looked up in rm using the
    ''' English Description as the key; the Value is always the culture code.
    ''' </summary>
    Private Sub GetItemsUI()

        Dim dr As DataRow
        Dim strText As String

        Dim strSelected As String = ""
        Dim ItemList As New ArrayList()

        On Error GoTo ErrHandler

        cboUILanguages.DataSource = Nothing

        Dim rows() As DataRow = tLanguages.Select("Interface=True")

        For Each dr In rows
            If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                ItemList.Add(New clsListItem(dr.Item("Description"), dr.Item("Code")))
            End If
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                strText = rm.GetString(dr.Item("Description"))
                ItemList.Add(New clsListItem(strText, dr.Item("Code")))
            End If
        Next

        Me.cboUILanguages.DataSource = ItemList
        Me.cboUILanguages.DisplayMember = "Text"
        Me.cboUILanguages.ValueMember = "Value"

        '' select the current UI language
        strUILang = GetUILanguage()
        Select Case strUILang
            Case "en-US"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    strSelected = rm.GetString("English")
                End If
                If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                    strSelected = "English"
                End If
            Case "zh-CN"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    strSelected = rm.GetString("Chinese")
                End If
                If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                    strSelected = "Chinese"
                End If

        End Select

        cboUILanguages.Text = strSelected

        Exit Sub

ErrHandler:
        EH.colMsg.Add(Err.Description)

    End Sub

    ''' <summary>
    ''' Same scheme as GetItemsUI, but it filters on the Report flag, so Spanish is included and
    ''' gets its own case below.
    ''' </summary>
    Private Sub GetItemsReport()

        Dim dr As DataRow
        Dim strText As String = ""

        Dim strSelected As String = ""
        Dim ItemList As New ArrayList()


        On Error GoTo ErrHandler

        cboReportLanguages.DataSource = Nothing

        Dim rows() As DataRow = tLanguages.Select("Report=True")

        For Each dr In rows
            If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                ItemList.Add(New clsListItem(dr.Item("Description"), dr.Item("Code")))
            End If
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                strText = rm.GetString(dr.Item("Description"))
                ItemList.Add(New clsListItem(strText, dr.Item("Code")))
            End If
        Next

        Me.cboReportLanguages.DataSource = ItemList
        Me.cboReportLanguages.DisplayMember = "Text"
        Me.cboReportLanguages.ValueMember = "Value"


        ''select the current report language

        strReportLang = GetReportLanguage()
        Select Case strReportLang
            Case "en-US"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    strSelected = rm.GetString("English")
                End If
                If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                    strSelected = "English"
                End If
            Case "zh-CN"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    strSelected = rm.GetString("Chinese")
                End If
                If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                    strSelected = "Chinese"
                End If
            Case "es"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    strSelected = rm.GetString("Spanish")
                End If
                If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                    strSelected = "Spanish"
                End If
        End Select

        cboReportLanguages.Text = strSelected

        Exit Sub

ErrHandler:
        EH.colMsg.Add(Err.Description)

    End Sub

    ''' <summary>
    ''' Item order fixes the meaning of each index: 0 is Black and 1 is Classic.
    ''' </summary>
    Private Sub GetItemsColors()

        Dim strItem As String = ""

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            strItem = rm.GetString("cBlack")  ' index = 0
            cboColors.Items.Add(strItem)
            strItem = rm.GetString("cClassic")  ' index = 1
            cboColors.Items.Add(strItem)

        Else
            cboColors.Items.Add("Black")
            cboColors.Items.Add("Classic")
        End If

        ' cState.nColorScheme must be 0 or 1 here. This method has no error handler, so a failure
        ' would reach Load.
        cboColors.SelectedIndex = cState.nColorScheme


    End Sub


    Private Sub cboUILanguages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUILanguages.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        strUILang = CStr(cboUILanguages.SelectedValue)
    End Sub
    Private Sub cboReportLanguages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboReportLanguages.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        strReportLang = CStr(cboReportLanguages.SelectedValue)
    End Sub
    ''' <summary>
    ''' With Option Strict Off, SelectedItem is late-bound to the clsListItem entries, and its Value
    ''' is converted back to the Short unit ID.
    ''' </summary>
    Private Sub cboUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUnits.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        nUnitsID = CShort(cboUnits.SelectedItem.Value)
        sUnits = cboUnits.SelectedItem.Text
    End Sub
    Private Sub cboTempUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTempUnits.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        ' The selected item is the string "C…" or other text from the list, and GetRegistryInfo
        ' later tests its first character.
        sTempUnit = cboTempUnits.SelectedItem
    End Sub
    Private Sub cboBalChem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBalChem.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        sBalChem = cboBalChem.SelectedItem
    End Sub
     ''' <summary>
     ''' Unlike the other handlers, this one writes directly to shared state, so the new scheme is
     ''' in cState before anything is saved.
     ''' </summary>
     Private Sub cboColors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboColors.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        cState.nColorScheme = cboColors.SelectedIndex
    End Sub



End Class
