' Runs the scaling calculations on the main form's scaling page and fills several lookup lists.
' Each scaling action checks its text boxes, stores recovery as a fraction on the current case and
' calls RunScalingCal. RunScalingCal switches the case's temperatures to unit index 1 around
' cROSAFeed.CalcScaling and switches them back afterwards. On success the scaling grid is
' reloaded; on failure the error number and description are shown. The remaining routines fill the
' booster pump, dosing chemical, element and water type lists, and check whether the Windows user
' name appears in a zipped list. Most routines work on the case picked by cState.nCurrentCase and
' send errors to EH.LogError.
Imports System.IO
Imports Dart.PowerTCP.Zip
Imports C1.Win.C1TrueDBGrid
Imports System.Globalization
Imports System.Resources

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form


    '--------------------
    'For scaling pH adjusting
    '--------------------

    Private Sub CalScaleSoftening()

        On Error Resume Next
        ' This handler replaces the Resume Next set just above, so any run-time error in the rest
        ' of the routine jumps to EH.
        On Error GoTo EH

        Dim MgIn, CaIn As Double
        Dim T As Single
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim idx As Short
        Dim sMsg As String


        ' On a message the routine stops before touching the project. Later checks can also reset
        ' a bad leakage value in its text box and return no message, and then the run goes ahead
        ' with the corrected value.
        sMsg = ChkScaleSoftening(idx)
        If sMsg > "" Then
            MsgBox(sMsg)
            Exit Sub
        End If

        CaIn = CDbl(txtCaLeak.Text)
        MgIn = CDbl(txtMgLeak.Text)

        T = CSng(txtScalingTemp.Text)
        ' Recovery is typed as a percentage and stored as a fraction, so 75 in the box becomes
        ' 0.75.
        oProject(CStr(cState.nCurrentCase)).ScalingRecovery = CDbl(txtScalingRecovery.Text) / 100
        ' The softening run is based on the adjusted feed, so the radio button and the
        ' ScalingAcidWater flag below are both set to match it.
        rbAdjFeed.Checked = True
        'Set object variable flag
        oProject(CStr(cState.nCurrentCase)).ScalingAcidWater = True

        'Make sure to set adjusted feed pH
        'As the case that temperature got changed from main interface, when
        'Enter key pressed and scaling page pH should be updated.
        Call RunScalingCal("frmMain:CalScaleSoftening", CType(oProject(CStr(cState.nCurrentCase)), cROSAProjItem), cROSAFeed.TypeScaling.LExcess, T, oProject(CStr(cState.nCurrentCase)).WaterFed.pH, 0, CaIn, MgIn, oProject.Temperature_Unit, lngErrNum, strErrDesc, , 0.02)

        If lngErrNum = 0 Then
            ' The grid is reloaded only when the calculation returns error number 0, so a failed
            ' run leaves the old grid values in place.
            LoadScalingConc2Grid(CType(oProject(CStr(cState.nCurrentCase)), cROSAProjItem), "frmMain:CalScaleSoftening")
            TDBGridScaling.Refresh()
        Else
            MsgBox("Error on scaling calculation (Error #:" & lngErrNum & ")" & vbNewLine & strErrDesc)
        End If

        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:CalScaleSoftening")
    End Sub

    'Calculation
    Private Sub CalcScalePh()
        On Error GoTo EH

        Dim PHr, PHin As Double
        Dim TBefore, T As Single
        Dim Ca, Mg, Ba, Sr, SiO2, F As Double
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim idx As Short
        Dim sMsg As String

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Nothing is calculated until scaling is enabled and the case has ion data. A failed run
        ' clears mblnEnableScaling, which also blocks later calls.
        If Not mblnEnableScaling Or Not oProject(CStr(cState.nCurrentCase)).EnterIons Then Exit Sub

        If IsNumeric(txtScalePh.Text) = False Then
            MsgBox("Enter pH value for calculation.", MsgBoxStyle.OkOnly, "Scaling data")
            txtScalePh.Text = ""
            txtScalePh.Focus()
            Exit Sub
        Else
            ' An entry of 0 is replaced with the current adjusted feed pH, so the run recalculates
            ' at the existing pH.
            If CDbl(txtScalePh.Text) = 0 Then
                txtScalePh.Text = Format(oProject(CStr(cState.nCurrentCase)).Fed_Adjusted.pH, "0.0#")
            End If
        End If

        ' The dosing chemical decides which way the pH may move. If the check fails, the box goes
        ' back to the adjusted pH and no calculation runs.
        sMsg = ChkpHOnDosing(CDbl(txtScalePh.Text), oProject(CStr(cState.nCurrentCase)).Dosing_Chem.RName)
        If sMsg > "" Then
            txtScalePh.Text = Format(oProject(CStr(cState.nCurrentCase)).Fed_Adjusted.pH, "0.0#")
            MessageBox.Show(sMsg, "pH", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        T = CSng(txtScalingTemp.Text)
        If IsNumeric(txtScaleConc.Text) Then
            Ca = CDbl(txtScaleConc.Text)
        End If
        If IsNumeric(txtScalePh.Text) Then
            PHin = CDbl(txtScalePh.Text)
        End If
        oProject(CStr(cState.nCurrentCase)).ScalingRecovery = CDbl(txtScalingRecovery.Text) / 100


        ' pHonly mode passes 0 for the target index, Ca and Mg, and only the entered pH drives the
        ' run.
        Call RunScalingCal("frmMain:CalcScalePh", CType(oProject(CStr(cState.nCurrentCase)), cROSAProjItem), cROSAFeed.TypeScaling.pHonly, T, PHin, 0, 0, 0, oProject.Temperature_Unit, lngErrNum, strErrDesc)

        If lngErrNum = 0 Then
            LoadScalingConc2Grid(CType(oProject(CStr(cState.nCurrentCase)), cROSAProjItem), "frmMain:CalcScalePh_Click")
            TDBGridScaling.Refresh()

            txtScalePh.Text = Format(oProject(CStr(cState.nCurrentCase)).Fed_Adjusted.pH, "0.0#")
            ' The reject index is chosen by TDS. When both feed and reject are below 10000, LSI is
            ' shown. If either is 10000 or more, for example feed 8000 and reject 12000, the Stiff
            ' and Davis index is shown.
            If oProject(CStr(cState.nCurrentCase)).WaterFed.TDS.Value < 10000 And oProject(CStr(cState.nCurrentCase)).Fed_Rejected.TDS.Value < 10000 Then
                txtScaleConc.Text = Format(oProject(CStr(cState.nCurrentCase)).Fed_Rejected.Lsi, "0.000")
            Else
                txtScaleConc.Text = Format(oProject(CStr(cState.nCurrentCase)).Fed_Rejected.StiffDavis, "0.000")
            End If
        Else
            MsgBox("Error on scaling calculation (Error #:" & lngErrNum & ")" & vbNewLine & strErrDesc)
            mblnEnableScaling = False
        End If
        ' Runs after both success and failure, so the warning label always reflects the case
        ' values as they are after this run.
        ShwScaleMsg()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:CalcScalePh_Click")
    End Sub

    Private Function ChkpHOnDosing(ByVal Entry As Double, ByVal Chem As String) As String
        Dim strMsg As String = ""
        On Error GoTo EH
        Dim d As Short, idx As Short

        ' The loop does not stop at a match, so the last chemical whose name matches (case
        ' ignored) sets the direction code. If no name matches, or its first description is not
        ' numeric, d stays 0 and the chemical is treated as code 0.
        For idx = 1 To goDosingChems.Count
            If UCase(goDosingChems.Item(idx).RName) = UCase(Chem) Then
                If goDosingChems.Item(idx).Descs.Count > 0 Then
                    If IsNumeric(goDosingChems.Item(idx).Descs(1)) Then
                        d = CShort(goDosingChems.Item(idx).Descs(1))
                    End If
                End If

            End If
        Next
        Select Case d
            Case 0 'Acid
                ' Both pH values are rounded to two decimals before comparing. With feed 7.004 and
                ' entry 6.999, both round to 7.00, so no message is produced.
                If Math.Round(Entry, 2) < Math.Round(oProject(CStr(cState.nCurrentCase)).WaterFed.pH, 2) Then
                    If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
                        strMsg = rm.GetString("PhNoLower")
                    Else
                        strMsg = "pH value cannot be lower than the pH of the original feed when adjusting pH with " & Chem & "."
                    End If
                End If
            Case 1 'Base
                If Math.Round(Entry, 2) > Math.Round(oProject(CStr(cState.nCurrentCase)).WaterFed.pH, 2) Then
                    If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
                        strMsg = rm.GetString("PhNoHigher")
                    Else
                        strMsg = "pH value cannot be higher than the pH of the original feed when adjusting pH with " & Chem & "."
                    End If
                End If
        End Select
        Return strMsg

EH:
        EH.LogError(Err(), "frmMain:ChkpHOnDosing")
    End Function

    ''' <summary>
    ''' Returns an empty message when input is usable. idx tells the caller which field failed: 6
    ''' for calcium and 5 for magnesium, or the values from ChkScaleNOChem.
    ''' </summary>
    Private Function ChkScaleSoftening(Optional ByRef idx As Short = 0) As String
        On Error GoTo EH

        If Not IsNumeric(txtCaLeak.Text) Then
            ChkScaleSoftening = "Enter leakage value for calcium ion."
            If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
                ChkScaleSoftening = rm.GetString("CalcIonMsg")
            End If
            idx = 6
            Exit Function
        Else
            ' A zero or negative calcium leakage is replaced by 0.1 and the function returns right
            ' away with no message. The magnesium, temperature and recovery checks do not run on
            ' this call.
            If CDbl(txtCaLeak.Text) <= 0 Then
                txtCaLeak.Text = "0.1" 'revised, Jan 5, 2004
                Exit Function
            End If
        End If
        If Not IsNumeric(txtMgLeak.Text) Then
            ChkScaleSoftening = "Enter leakage value for magnesium ion."
            If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
                ChkScaleSoftening = rm.GetString("MagIonMsg")
            End If
            idx = 5
            Exit Function
        Else
            ' A negative magnesium leakage is set to 0, and the function again returns early
            ' without the temperature and recovery checks.
            If CDbl(txtMgLeak.Text) < 0 Then
                txtMgLeak.Text = "0"
                Exit Function
            End If
        End If
        ChkScaleSoftening = ChkScaleNOChem(idx)

        Exit Function
EH:
        EH.LogError(Err(), "frmMain:ChkScaleSoftening")
    End Function

    Private Sub ShwScaleMsg()
        On Error GoTo EH

        Dim SISDI As Double, TotChem As Double
        Dim idx As Short

        ' Adds up the equivalent concentrations of every saturated compound in the reject stream.
        ' This total is one of the two triggers for the warning label.
        For idx = 1 To oProject(CStr(cState.nCurrentCase)).Fed_Rejected.SaturatedChems.Count
            TotChem = TotChem + oProject(CStr(cState.nCurrentCase)).Fed_Rejected.SaturatedChems.Item(idx).Equiv_Conc.Value
        Next

        If oProject(CStr(cState.nCurrentCase)).WaterFed.TDS.Value < 10000 And oProject(CStr(cState.nCurrentCase)).Fed_Rejected.TDS.Value < 10000 Then
            SISDI = oProject(CStr(cState.nCurrentCase)).Fed_Rejected.Lsi
        Else
            SISDI = oProject(CStr(cState.nCurrentCase)).Fed_Rejected.StiffDavis
        End If
        ' The label shows when the chosen index is positive or the total is above 100. For
        ' example, LSI of -0.2 with a total of 120 still shows it.
        If SISDI > 0 Or TotChem > 100 Then
            lblScalingInfo.Visible = True
        Else
            lblScalingInfo.Visible = False
        End If
        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:ShwScaleMsg")
    End Sub

    Private Sub CalScaleNoChem()
        On Error GoTo EH

        Dim T As Single
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim idx As Short
        Dim sMsg As String

        sMsg = ChkScaleNOChem(idx)
        If sMsg > "" Then
            ' idx 1 means temperature failed. Any other value means recovery failed, and that
            ' field is the one cleared and focused.
            If idx = 1 Then txtScalingTemp.Text = "" Else txtScalingRecovery.Text = ""
            MsgBox(sMsg)
            If idx = 1 Then txtScalingTemp.Focus() Else txtScalingRecovery.Focus()
            Exit Sub
        End If

        T = CSng(txtScalingTemp.Text)
        oProject(CStr(cState.nCurrentCase)).ScalingRecovery = CDbl(txtScalingRecovery.Text) / 100
        ' The no-chemical run is based on the original feed, so the radio button and the
        ' ScalingAcidWater flag are set to match it.
        rbOrigFeed.Checked = True
        'Set object variable flag
        oProject(CStr(cState.nCurrentCase)).ScalingAcidWater = False

        'Make sure to set adjusted feed pH
        'As the case that temperature got changed from main interface, when
        'Enter key pressed and scaling page pH should be updated.
        Call RunScalingCal("frmMain:CalScaleNoChem", CType(oProject(CStr(cState.nCurrentCase)), cROSAProjItem), cROSAFeed.TypeScaling.SItoSD, T, oProject(CStr(cState.nCurrentCase)).WaterFed.pH, 0, 0, 0, oProject.Temperature_Unit, lngErrNum, strErrDesc, , 0.02)

        If lngErrNum = 0 Then
            LoadScalingConc2Grid(CType(oProject(CStr(cState.nCurrentCase)), cROSAProjItem), "frmMain:CalScaleNoChem")
            TDBGridScaling.Refresh()
        Else
            mblnEnableScaling = False
            MsgBox("Error on scaling calculation (Error #:" & lngErrNum & ")" & vbNewLine & strErrDesc)
        End If

        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:CalScaleNoChem")
    End Sub


    ''' <summary>
    ''' Results are written into oProjItem. lngErrNum and strErrDesc carry the calculation's error
    ''' back to the caller, which treats 0 as success. MaxLoop and LSAllowrance are passed through
    ''' to CalcScaling, with defaults of 20 and 0.02.
    ''' </summary>
    Private Sub RunScalingCal(ByVal sFrom As String, ByRef oProjItem As cROSAProjItem, ByVal CalOption As cROSAFeed.TypeScaling, ByVal T As Single, ByVal PH As Double, ByVal RejLSI_SD As Double, ByVal DblCa As Double, ByVal dblMg As Double, ByVal TUnitIdx As Short, ByRef lngErrNum As Integer, ByRef strErrDesc As String, Optional ByVal MaxLoop As Short = 20, Optional ByRef LSAllowrance As Double = 0.02)
        On Error GoTo EH

        Dim IntObj As New cROSAFeed
        Dim TempC As Single

        ' The entered temperature is converted from the project's unit index to unit index 1
        ' before it is handed to the calculation.
        TempC = goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, T, TUnitIdx, "RunScalingCal")

        ' Before the call, only the feed temperature value is converted. The adjusted and reject
        ' streams just get unit index 1, and the conversion back below treats all three values as
        ' being in unit 1.
        oProjItem.WaterFed.Temperature.Value = goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, oProjItem.WaterFed.Temperature.Value, TUnitIdx, "RunScalingCal")
        oProjItem.WaterFed.Temperature.Unit_Index = 1
        oProjItem.Fed_Adjusted.Temperature.Unit_Index = 1
        oProjItem.Fed_Rejected.Temperature.Unit_Index = 1

        Call IntObj.CalcScaling("frmMain.RunScalingCal", oProjItem, CalOption, TempC, PH, RejLSI_SD, DblCa, dblMg, mstrBalCatIon, mstrBalAnion, lngErrNum, strErrDesc, MaxLoop, LSAllowrance, TUnitIdx)

        ' This reverses the earlier switch so the case goes back to the project's display unit.
        ' Each conversion to unit 1 above needs this matching conversion back.
        oProjItem.WaterFed.Temperature.Value = goRosa.ConvertUnit(TUnitIdx, cROSAMain.QtyType.TemperatureUnit, oProjItem.WaterFed.Temperature.Value, 1, "RunScalingCal")
        oProjItem.Fed_Adjusted.Temperature.Value = goRosa.ConvertUnit(TUnitIdx, cROSAMain.QtyType.TemperatureUnit, oProjItem.Fed_Adjusted.Temperature.Value, 1, "RunScalingCal")
        oProjItem.Fed_Rejected.Temperature.Value = goRosa.ConvertUnit(TUnitIdx, cROSAMain.QtyType.TemperatureUnit, oProjItem.Fed_Rejected.Temperature.Value, 1, "RunScalingCal")
        oProjItem.WaterFed.Temperature.Unit_Index = TUnitIdx
        oProjItem.Fed_Adjusted.Temperature.Unit_Index = TUnitIdx
        oProjItem.Fed_Rejected.Temperature.Unit_Index = TUnitIdx

        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:RunScalingCal")
    End Sub

    ''' <summary>
    ''' Both checks always run. If both fields are bad, the recovery message and idx 3 win. If both
    ''' are numeric, no message is returned.
    ''' </summary>
    Private Function ChkScaleNOChem(Optional ByRef idx As Short = 0) As String
        If Not IsNumeric(txtScalingTemp.Text) Then
            ChkScaleNOChem = "Enter temperature for scaling calculation."
            idx = 1
        End If
        If Not IsNumeric(txtScalingRecovery.Text) Then
            ChkScaleNOChem = "Enter recovery for scaling calculation."
            idx = 3
        End If
    End Function


    Private Function ReadSpecialUsersFile() As Boolean
        On Error GoTo EH

        Dim r As StreamReader
        Dim Usr As String
        Dim EndPos As Int16
        Dim sKey As String 'password encryption file
        Dim s As String 'text file
        Dim strUserName As String

        ' The key file is a zip archive. Unpacking it into the startup folder produces the sf.txt
        ' list that is read next.
        sKey = Application.StartupPath & "\sf.key"
        s = Application.StartupPath & "\sf.txt"

        ReadSpecialUsersFile = False
        ' With no key file the result stays False, so the user is not on the list.
        If File.Exists(sKey) = False Then Exit Function
        UnZip(sKey)
        'Open file to Read
        r = File.OpenText(s)

        'read first line in the special user file
        Usr = r.ReadLine
        ' A user name is the text before the first "[" on each line. A line without "[" makes
        ' Substring fail and goes to the error handler, which returns the value set so far.
        EndPos = Usr.IndexOf("[")
        strUserName = Usr.Substring(0, EndPos)

        'Do until end of file
        Do While Not Usr Is Nothing
            ' The name comparison ignores case. The loop ends on the first match or when ReadLine
            ' returns Nothing at the end of the file.
            If System.Environment.UserName.ToUpper = strUserName.ToUpper Then
                ReadSpecialUsersFile = True
                Exit Do
            Else
                Usr = r.ReadLine
                If Not Usr Is Nothing Then
                    EndPos = Usr.IndexOf("[")
                    strUserName = Usr.Substring(0, EndPos)
                End If
            End If
        Loop
        r.Close()
        ' The unpacked list is deleted after reading, so only the zipped key file stays in the
        ' startup folder.
        File.Delete(s)

        Exit Function
EH:
        EH.LogError(Err(), "frmMain:ReadSpecialUsersFile")
        Return ReadSpecialUsersFile
    End Function

    'Help Function from the Zip Vendor
    Private Sub UnZip(ByVal sFile As String)
        ' Uses the PowerTCP Zip Archive to extract every entry of sFile into the application
        ' startup folder.
        Dim myArchive As New Archive
        Dim s As System.IO.Stream

        On Error GoTo EH
        s = File.Open(sFile, FileMode.Open)
        myArchive.Open(s)
        myArchive.Unzip(Application.StartupPath)
        s.Close()
        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:UnZip")
    End Sub

    Private Sub LoadBoosterPumpOptions()
        Dim oList As New ArrayList

        On Error GoTo EH
        ' The old binding is cleared before the new list is bound, so the combo box takes the new
        ' item list.
        cboBoost.DataSource = Nothing

        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            oList.Add(New clsListItem(rm.GetString("None"), "0"))
            oList.Add(New clsListItem(rm.GetString("Specify"), "1"))
            oList.Add(New clsListItem(rm.GetString("Calculate"), "2"))

        Else
            oList.Add(New clsListItem("None", "0"))
            oList.Add(New clsListItem("Spec", "1"))
            oList.Add(New clsListItem("Calc", "2"))
        End If
        cboBoost.DataSource = oList
        cboBoost.DisplayMember = "Text"
        cboBoost.ValueMember = "Value"
        'ID=1 is "Spec" (previously 1 was "Calc" in pre-CSM version)
        cboBoost.SelectedIndex = 2
        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:LoadBoosterPumpOptions")
    End Sub

    Private Sub LoadDosingChems()
        Dim OptionID As Short

        On Error GoTo EH
        ' Only cboDosingChem gets the leading none entry. Its indexes are one higher than those of
        ' cboScalingDosingChem for the same chemical.
        cboDosingChem.Items.Add(sNone)
        For OptionID = 1 To goDosingChems.Count
            cboDosingChem.Items.Add(goDosingChems.Item(OptionID).RName)
            cboScalingDosingChem.Items.Add(goDosingChems.Item(OptionID).RName)
        Next OptionID

        cboDosingChem.SelectedIndex = 0
        ' Index 0 in the scaling combo is the first chemical in goDosingChems. That is why ID 1 is
        ' stored below. If goDosingChems is empty, this assignment fails and goes to the error
        ' handler.
        cboScalingDosingChem.SelectedIndex = 0
        'Post the current dosing chemical to the current project
        oProject(CStr(cState.nCurrentCase)).Dosing_Chem.RName = CStr(cboScalingDosingChem.SelectedItem)
        oProject(CStr(cState.nCurrentCase)).Dosing_Chem.ID = 1 'Option ID
        Exit Sub

EH:
        EH.LogError(Err(), "frmMain:LoadDosingChems")
    End Sub

    Private Sub FillElementTypes(ByVal WaterID As Short, ByVal sFrom As String)
        On Error GoTo EH

        ' A water type of 0 or less lists every element product. A real water type instead loads
        ' the guide product list for that type and size class, along with its recovery limit.
        If WaterID <= 0 Then
            FillListValues(cboElements, goElementProd)
        Else
            goGLEleProd = goRosa.GetProdGuideXML(WaterID, oProject(CStr(cState.nCurrentCase)).SmallCommercial, goConfigDB)
            FillListValues(cboElements, goGLEleProd)
            'Get Max Recovery Here using goRosa.
            gdblGLEleRecovery = goRosa.GetEleRecoveryLimitXML(oProject(CStr(cState.nCurrentCase)).SmallCommercial, WaterID, goConfigDB)
        End If
        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:FillElementTypes")
    End Sub

    Private Sub FillWaterTypesXML()
        Dim dr() As DataRow
        Dim idx As Short
        Dim nID As Short
        Dim strDesc, strRes As String
        Dim oList As New ArrayList
        Dim sWaterTypeName As String = ""
        Dim strWaterType As String = ""

        On Error GoTo EH
        WatersT = New clsWaterTypes
        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            strWaterType = rm.GetString("wid0")
        Else

            strWaterType = "SELECT"
        End If
        ' Adds a placeholder row with Index 0 ahead of the real water types. Under zh-CN its text
        ' comes from resource wid0, matching the wid plus Index pattern used below.
        WatersT.AddRow(0, strWaterType, -1, -1)

        For idx = 1 To goWaterType.Count
            WatersT.AddRow(goWaterType(idx).ID, goWaterType(idx).RName, goWaterType(idx).Descs(1), goWaterType(idx).seq)
        Next idx

        cboWater.DataSource = Nothing
        cboWater.Items.Clear()

        ' Rows are filtered by sys_idx. When SmallCommercial is 0, values below 2 are kept.
        ' Otherwise only rows whose sys_idx is 1 are dropped. A row with sys_idx 0 appears in both
        ' cases, and rows keep their seq order.
        If oProject(CStr(cState.nCurrentCase)).SmallCommercial = 0 Then
            dr = WatersT.WatersTable.Select("sys_idx < 2", "seq ASC")
        Else
            dr = WatersT.WatersTable.Select("sys_idx <> 1", "seq ASC")
        End If

        ' The name of the case's current water type is taken from the filtered rows. If its ID is
        ' filtered out, the stored name becomes an empty string while the ID is kept.
        nID = oProject(CStr(cState.nCurrentCase)).WaterFed.Water_Type_ID

        ' zh-CN uses the resource names. Every other culture uses the en-US descriptions.
        Select Case (If(System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN", "zh-CN", "en-US"))
            Case "en-US" ' Select branch on language.
                For Each drWaterType As DataRow In dr
                    oList.Add(New clsListItem(CStr(drWaterType("Description")), CStr(drWaterType("Index"))))
                    If nID = CInt(drWaterType("Index")) Then
                        sWaterTypeName = drWaterType("Description")
                    End If
                Next
            Case "zh-CN"
                For Each drWaterType As DataRow In dr
                    ' Under zh-CN each description is looked up in the resources by "wid" plus the
                    ' row Index, for example wid3 for Index 3.
                    strRes = "wid" & drWaterType("Index")
                    strDesc = rm.GetString(strRes)
                    oList.Add(New clsListItem(strDesc, CStr(drWaterType("Index"))))
                    If nID = CInt(drWaterType("Index")) Then
                        sWaterTypeName = strDesc
                    End If
                Next

        End Select
        cboWater.DataSource = oList
        cboWater.DisplayMember = "Text"
        cboWater.ValueMember = "Value"

        ' The name and ID are written to the current feed and the fed water so they match the
        ' rebuilt list before UpdateWaterTypeList runs.
        oProject(CStr(cState.nCurrentCase)).WaterFeeds(cState.nCurrentFeed).Water_Type = sWaterTypeName
        oProject(CStr(cState.nCurrentCase)).WaterFeeds(cState.nCurrentFeed).Water_Type_ID = nID
        oProject(CStr(cState.nCurrentCase)).WaterFed.Water_Type_ID = nID
        UpdateWaterTypeList("FillWaterTypesXML")
        Exit Sub
EH:
        EH.LogError(Err(), "frmMain:FillWaterTypesXML")
    End Sub

End Class
