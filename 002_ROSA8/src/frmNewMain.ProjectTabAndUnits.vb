' Handles main-form events for the project title fields, case list, help and unit menus, and
' switching between flow, pressure and temperature units. Project data lives in oProject, where
' cases are numbered from 1, and most handlers act on the case named by cState.nCurrentCase.
' Handlers that change data return early until bFormLoaded is set, so loading the form does not
' write back into the project. A temperature unit change first converts the batch and hysteresis
' limits and cState.dTemperature. RecalcTemp then walks every case's feeds, system, passes and
' stages, converting each stream and storing its new unit through AssignWaterTemp. A unit-set
' change goes through UnitsChanged, which reconverts flows or pressures only when their index
' actually changes.
Imports System
Imports System.IO
Imports Dart.PowerTCP.Zip
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region " --- Private Globals ---"
    '================================================================
    'set each stage PD that is above zero to 5 psi
    'pd data must be in current unit ( PD is stored in PSI internally)  vs
    'does this on current case only
    '================================================================
    Private Sub UpdateStagePD(ByVal nUnit As Integer)
        ' Unit indices above 2 scale the 5 psi value by cState.dPSItoBAR, while indices 1 and 2
        ' keep it as 5.
        Dim dMultiplier As Double = 1

        If nUnit > 2 Then dMultiplier = cState.dPSItoBAR

        ' Passes and stages are numbered from 1. A stage whose plumbing drop is 12 becomes 5 (or 5
        ' times the factor), and a drop of 0 or below is left as it is, so stages without a drop
        ' still have none.
        For p As Int16 = 1 To oProject.Item(cState.nCurrentCase).RO_System.Passes.Count
            For s As Int16 = 1 To oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(p).Stages.Count
                If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(p).Stages.Item(s).PressDropInPlumbing.Value > 0 Then
                    oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(p).Stages.Item(s).PressDropInPlumbing.Value = 5 * dMultiplier
                End If
            Next
        Next
    End Sub
#End Region

#Region "  Help Menu"
    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim oForm As New frmAboutNew
        oForm.Show()
    End Sub
    Private Sub mnuZentaVikWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZentaVikWeb.Click
        ' Tab index 4 is selected first so the browser control is on screen when navigation
        ' starts.
        TabControl1.SelectedIndex = 4
        WebBrowser1.Navigate(cState.sZentaVikURL)
    End Sub
    Private Sub mnuHelpForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpForm.Click
        ' The help file is looked up beside the executable, so it must sit in the application
        ' startup folder.
        System.Windows.Forms.Help.ShowHelp(Me, System.Windows.Forms.Application.StartupPath & "\rosa61.chm")
    End Sub

#End Region

#Region "  Units Menu"
    Private Sub mnuUnits_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUnits.Click
        Dim oForm As New frmCalculator
        oForm.Show()
    End Sub
#End Region

#Region " --- Title Info Tab --- "
    Private Sub txtProjectName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectName.TextChanged
        Dim J As Int16, I As Int16
        Dim str As String

        'chars not allowed.
        ' \ / . , ; : & ? % * ^ ~ @ # $ < > | "
        If Not bFormLoaded Then Exit Sub
        ' The warning is hidden on each change and shown again only if a forbidden character is
        ' found.
        lblInvalidChar.Visible = False
        str = txtProjectName.Text
        I = str.Length
        ' Only the first forbidden character is removed before exiting. Assigning Text raises
        ' TextChanged again, so each later character is stripped by the next call. For "a/b.c" the
        ' first pass gives "ab.c" and the second gives "abc", and only that last pass reaches the
        ' project name.
        For J = 0 To I - 1
            ' Chr(34) is the double-quote character, which cannot be written as a plain literal
            ' among the others.
            If str.Chars(J) = "\" Or str.Chars(J) = "/" Or _
                 str.Chars(J) = "." Or str.Chars(J) = "," Or _
                 str.Chars(J) = ";" Or str.Chars(J) = ":" Or _
                 str.Chars(J) = "&" Or str.Chars(J) = "?" Or _
                 str.Chars(J) = "%" Or str.Chars(J) = "*" Or _
                 str.Chars(J) = "^" Or str.Chars(J) = "~" Or _
                 str.Chars(J) = "@" Or str.Chars(J) = "#" Or _
                 str.Chars(J) = "$" Or str.Chars(J) = "<" Or _
                 str.Chars(J) = ">" Or str.Chars(J) = "|" Or _
                 str.Chars(J) = Chr(34) Then
                txtProjectName.Text = str.Remove(J, 1)
                lblInvalidChar.Visible = True
                Exit Sub
            End If
        Next J
        ' The project name and title bar are updated only once no forbidden character remains.
        oProject.Proj_Name = txtProjectName.Text
        UpdateTitleBar(oProject.Proj_Name)
    End Sub
    Private Sub txtProjectInfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectInfo.TextChanged
        oProject.Proj_Info = txtProjectInfo.Text
    End Sub
    Private Sub txtDesignNotes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesignNotes.TextChanged
        ' Design notes belong to the current case, while the name and info fields belong to the
        ' whole project.
        oProject.Item(cState.nCurrentCase).Note = txtDesignNotes.Text
    End Sub
#End Region
#Region " ---  System Tab --- "
#End Region
#Region "  Case Tab"
    Private Sub btnAddCase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddCase.Click
        AddCase()
    End Sub
    Private Sub btnDeleteCase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteCase.Click
        DeleteCase()
    End Sub
    Private Sub txtPD_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPD.KeyPress
        Dim KeyAscii As Int16 = Asc(e.KeyChar)
        ' Enter (code 13) is turned into Tab so focus moves on and the Leave handler below commits
        ' the value.
        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If

    End Sub
    Private Sub txtPD_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPD.Leave
        ' The pressure drop is committed when focus leaves the box, not on each keystroke.
        UpdatePressureDrop()
    End Sub

    '====================================================================================
    '   chemicals list 
    '====================================================================================
    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged

    End Sub
    Private Sub txtCompany_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCompany.TextChanged

    End Sub
    Private Sub cboBalChem_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBalChem.SelectedIndexChanged
        Dim strT As String
        If Not bFormLoaded Then Exit Sub

        ' The selected item is taken as the chemical's display name, and its ID is then looked up
        ' by that name in goBanChems.
        strT = cboBalChem.SelectedItem

        oProject.Item(cState.nCurrentCase).Balance_Chem.RName = strT
        oProject.Item(cState.nCurrentCase).Balance_Chem.ID = RosaMain.goRosa.GetDescID(goBanChems, strT)

        ' The chosen chemical and the two module fields for its cation and anion are handed to
        ' GetIonsFromChemical.
        GetIonsFromChemical(oProject.Item(cState.nCurrentCase).Balance_Chem, mstrBalCatIon, mstrBalAnion)
    End Sub

#End Region


#Region " --- Design Tab --- "
    Private Sub cboUnits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUnits.SelectedIndexChanged
        Dim sUnit As String, iUnit As Short
        If Not bFormLoaded Then Exit Sub
        '...detemine what the new unit is...
        sUnit = cboUnits.SelectedItem.Text
        iUnit = cboUnits.SelectedItem.Value
        UnitsChanged(sUnit, iUnit)
    End Sub
    Private Sub cboTempUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTempUnit.SelectedIndexChanged
        Dim sTempUnit As String, iTempUnitPrevious As Short, nCase As Short
        If Not bFormLoaded Then Exit Sub

        sTempUnit = cboTempUnit.SelectedItem
        ' The previous unit must be read before the branches below overwrite Temperature_Unit,
        ' because it decides which way every conversion goes.
        iTempUnitPrevious = oProject.Temperature_Unit
        ' Only the first character of the item is tested. Text starting with "C" selects Celsius
        ' (index 1), and anything else selects Fahrenheit (index 2).
        If sTempUnit.Chars(0) = "C" Then
            lblFeedTempUnit.Text = "°C"
            lblOpTempUnit.Text = "°C"
            lblScalingTempUnit.Text = "°C"
            lblSysTempUnit.Text = "°C"
            cState.sTemperatureUnit = "°C"
            oProject.Temperature_Unit = 1
            oProject.sTemperatureUnit = "°C"
            ' Only the current case's feed, adjusted feed and limit fields get the new unit index
            ' here; streams of every case are relabelled later by RecalcTemp.
            oProject.Item(cState.nCurrentCase).WaterFed.Temperature.Unit_Index = 1
            oProject.Item(cState.nCurrentCase).Fed_Adjusted.Temperature.Unit_Index = 1
            oProject.Item(cState.nCurrentCase).HysteresisMaxTemp.Unit_Index = 1
            oProject.Item(cState.nCurrentCase).BatchMinTemp.Unit_Index = 1
            oProject.Item(cState.nCurrentCase).BatchMaxTemp.Unit_Index = 1


            cState.nTemperatureUnitIndex = 1      'from unit order

        Else
            lblFeedTempUnit.Text = "°F"
            lblOpTempUnit.Text = "°F"
            lblScalingTempUnit.Text = "°F"
            lblSysTempUnit.Text = "°F"
            cState.sTemperatureUnit = "°F"
            oProject.Temperature_Unit = 2
            oProject.sTemperatureUnit = "°F"
            oProject.Item(cState.nCurrentCase).WaterFed.Temperature.Unit_Index = 2
            oProject.Item(cState.nCurrentCase).Fed_Adjusted.Temperature.Unit_Index = 2
            oProject.Item(cState.nCurrentCase).HysteresisMaxTemp.Unit_Index = 2
            oProject.Item(cState.nCurrentCase).BatchMinTemp.Unit_Index = 2
            oProject.Item(cState.nCurrentCase).BatchMaxTemp.Unit_Index = 2

            cState.nTemperatureUnitIndex = 2      'from unit order
        End If
        '   end caption change
        'need to convert..  Convert the previous to feed. then feed to Fed stream

        ' Every case's batch limits and hysteresis maximum, and cState.dTemperature, are converted
        ' here, before RecalcTemp converts the stream temperatures of every case and shows them.
        For nCase = 1 To oProject.GetMaxCaseNum
            ' Conversion runs only for a real change, 1 to 2 or 2 to 1, so picking the unit
            ' already in use leaves values untouched. On the way to Fahrenheit, a hysteresis
            ' maximum of 0 is first replaced by the feed temperature, still in Celsius, so it is
            ' converted along with the batch limits.
            If iTempUnitPrevious = 1 And cState.nTemperatureUnitIndex = 2 Then
                'hys value changed after retrieve of hyset value by unit change retrieval   10/18/07
                If oProject.Item(nCase).HysteresisMaxTemp.Value = 0 Then oProject.Item(nCase).HysteresisMaxTemp.Value = oProject.Item(nCase).WaterFed.Temperature.Value
                oProject.Item(nCase).BatchMinTemp.Value = cState.CtoF(oProject.Item(nCase).BatchMinTemp.Value)
                oProject.Item(nCase).BatchMaxTemp.Value = cState.CtoF(oProject.Item(nCase).BatchMaxTemp.Value)
                oProject.Item(nCase).HysteresisMaxTemp.Value = cState.CtoF(oProject.Item(nCase).HysteresisMaxTemp.Value)
            End If
            If iTempUnitPrevious = 2 And cState.nTemperatureUnitIndex = 1 Then
                oProject.Item(nCase).BatchMinTemp.Value = cState.FtoC(oProject.Item(nCase).BatchMinTemp.Value)
                oProject.Item(nCase).BatchMaxTemp.Value = cState.FtoC(oProject.Item(nCase).BatchMaxTemp.Value)
                oProject.Item(nCase).HysteresisMaxTemp.Value = cState.FtoC(oProject.Item(nCase).HysteresisMaxTemp.Value)
            End If
        Next
        ' The shared cState.dTemperature is converted once, outside the case loop, so it is not
        ' converted again for each case.
        If iTempUnitPrevious = 1 And cState.nTemperatureUnitIndex = 2 Then cState.dTemperature = cState.CtoF(cState.dTemperature)
        If iTempUnitPrevious = 2 And cState.nTemperatureUnitIndex = 1 Then cState.dTemperature = cState.FtoC(cState.dTemperature)

        ' RecalcTemp runs only when the unit index really changed.
        If oProject.Temperature_Unit <> iTempUnitPrevious Then
            RecalcTemp(oProject.Temperature_Unit, iTempUnitPrevious)
        End If
        ' When hysteresis is on for the current case, the label shows the converted maximum with
        ' the new unit symbol.
        If oProject.Item(cState.nCurrentCase).bHysteresis Then lblHysTemp.Text = "(" & oProject.Item(cState.nCurrentCase).HysteresisMaxTemp.Value & " " & lblFeedTempUnit.Text & ")"
    End Sub
    Private Sub RecalcTemp(ByVal intTo As Short, ByVal intFrom As Short)
        'calls assign stream temp to assign temp and unit based on from and to to assign unit even for same temp



        Dim nCase As Int16, nFeed As Int16, nPass As Int16, nStage As Int16
        Dim dblTemp As Double
        Dim dblConvTemp As Double

        ' Any error jumps to the log call and ends the walk, so streams not yet reached keep their
        ' old values and units.
        On Error GoTo Errhandl
        '************** work in absolute values for water feed and feed! **************
        For nCase = 1 To oProject.GetMaxCaseNum
            ' Each stream is read, converted from intFrom to intTo by goRosa.ConvertUnit, then
            ' written back with the new unit, and each stream's conversion carries its own letter
            ' tag.
            For nFeed = 1 To oProject.Item(nCase).WaterFeeds.Count
                dblTemp = oProject.Item(nCase).WaterFeeds.Item(nFeed).Temperature.Value
                dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "A")
                AssignWaterTemp(oProject.Item(nCase).WaterFeeds.Item(nFeed), dblConvTemp, intTo, "A")
                ' The display is refreshed when the shown feed or the current case's fed streams
                ' have just been converted.
                If nCase = cState.nCurrentCase And nFeed = cState.nCurrentFeed Then UpdateTemperatures("RecalcTemp")
            Next

            dblTemp = oProject.Item(nCase).WaterFed.Temperature.Value
            dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "B")
            AssignWaterTemp(oProject.Item(nCase).WaterFed, dblConvTemp, intTo, "B")
            If nCase = cState.nCurrentCase Then UpdateTemperatures("RecalcTemp")

            dblTemp = oProject.Item(nCase).Fed_Adjusted.Temperature.Value
            dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "C")
            AssignWaterTemp(oProject.Item(nCase).Fed_Adjusted, dblConvTemp, intTo, "C")
            If nCase = cState.nCurrentCase Then UpdateTemperatures("RecalcTemp")

            dblTemp = oProject.Item(nCase).RO_System.feed_stream.Temperature.Value
            dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "D")
            AssignWaterTemp(oProject.Item(nCase).RO_System.feed_stream, dblConvTemp, intTo, "D")

            dblTemp = oProject.Item(nCase).RO_System.Concentrate_Stream.Temperature.Value
            dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "E")
            AssignWaterTemp(oProject.Item(nCase).RO_System.Concentrate_Stream, dblConvTemp, intTo, "E")

            dblTemp = oProject.Item(nCase).RO_System.permeate_stream.Temperature.Value
            dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "F")
            AssignWaterTemp(oProject.Item(nCase).RO_System.permeate_stream, dblConvTemp, intTo, "F")

            ' Pass and stage streams are converted the same way, with the stages nested inside
            ' each pass.
            For nPass = 1 To oProject.Item(nCase).RO_System.Passes.Count
                dblTemp = oProject.Item(nCase).RO_System.Passes(nPass).feed_stream.Temperature.Value
                dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "G")
                AssignWaterTemp(oProject.Item(nCase).RO_System.Passes(nPass).feed_stream, dblConvTemp, intTo, "G")

                dblTemp = oProject.Item(nCase).RO_System.Passes(nPass).Concentrate_Stream.Temperature.Value
                dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "H")
                AssignWaterTemp(oProject.Item(nCase).RO_System.Passes(nPass).Concentrate_Stream, dblConvTemp, intTo, "H")

                dblTemp = oProject.Item(nCase).RO_System.Passes(nPass).permeate_stream.Temperature.Value
                dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "I")
                AssignWaterTemp(oProject.Item(nCase).RO_System.Passes(nPass).permeate_stream, dblConvTemp, intTo, "I")

                For nStage = 1 To oProject.Item(nCase).RO_System.Passes(nPass).Stages.Count
                    dblTemp = oProject.Item(nCase).RO_System.Passes(nPass).Stages(nStage).feed_stream.Temperature.Value
                    dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "J")
                    AssignWaterTemp(oProject.Item(nCase).RO_System.Passes(nPass).Stages(nStage).feed_stream, dblConvTemp, intTo, "J")

                    dblTemp = oProject.Item(nCase).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream.Temperature.Value
                    dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "K")
                    AssignWaterTemp(oProject.Item(nCase).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream, dblConvTemp, intTo, "K")

                    dblTemp = oProject.Item(nCase).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Temperature.Value
                    dblConvTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.TemperatureUnit, dblTemp, intFrom, "L")
                    AssignWaterTemp(oProject.Item(nCase).RO_System.Passes(nPass).Stages(nStage).permeate_stream, dblConvTemp, intTo, "L")
                Next
            Next nPass
        Next
        Exit Sub
Errhandl:
        EH.LogError(Err, "frmMain:RecalcTemp")
    End Sub
    Private Sub AssignWaterTemp(ByRef o As cWater, ByRef dblTemp As Double, ByVal idx As Int16, ByVal sFrom As String)
        Dim sUnit As String = ""
        ' The value is stored even when idx is negative; only the unit fields are skipped then.
        o.Temperature.Value = dblTemp
        If idx >= 0 Then
            Select Case idx
                ' Index 0 is labelled Celsius just like index 1, and any index above 2 leaves the
                ' label empty.
                Case 0, 1 : sUnit = "°C"
                Case 2 : sUnit = "°F"
            End Select
            o.Temperature.Unit_Index = idx
            o.Temperature.Unit = sUnit
            ' The current case's fed-water unit label is overwritten on every call, whichever
            ' stream is being assigned.
            oProject.Item(cState.nCurrentCase).WaterFed.Temperature.Unit = sUnit
        End If
    End Sub
    Private Sub UnitsChanged(ByVal strName As String, ByVal nID As Short)
        On Error GoTo Errhandl

        Dim intFlowOld As Short, intPressOld As Short
        ' Whether or not a name is already stored, RName ends up equal to strName.
        If Trim(oProject.Unit.RName) > "" Then
            If strName <> Trim(oProject.Unit.RName) Then
                oProject.Unit.RName = strName
            End If
        Else
            oProject.Unit.RName = strName
        End If

        ' An unset index (0 or below) is treated as 1, so a first selection that maps to index 1
        ' triggers no recalculation.
        If oProject.Flow_Unit_Idx > 0 Then
            intFlowOld = oProject.Flow_Unit_Idx
        Else
            intFlowOld = 1
        End If

        If oProject.Press_Unit_Idx > 0 Then
            intPressOld = oProject.Press_Unit_Idx
        Else
            intPressOld = 1
        End If
        ' The new indexes come from the unit-set ID and their labels from cState. Both are set
        ' before RecalcFlow or RecalcPressure run with the old index and the new label.
        oProject.Unit.ID = nID
        oProject.Flow_Unit_Idx = FlowIdxOnUnitSet(nID)
        oProject.Press_Unit_Idx = PressureIdxOnUnitSet(nID)
        oProject.sFlowUnit = cState.FlowUnit(oProject.Flow_Unit_Idx)
        oProject.sPressUnit = cState.PressUnit(oProject.Press_Unit_Idx)
        ' Flow and pressure are checked separately. A set that keeps flow at 1 but moves pressure
        ' from 1 to 3 reconverts only pressures.
        If oProject.Flow_Unit_Idx <> intFlowOld Then
            RecalcFlow(intFlowOld, oProject.sFlowUnit)
        End If
        If oProject.Press_Unit_Idx <> intPressOld Then
            RecalcPressure(intPressOld, oProject.sPressUnit)
        End If

        Exit Sub
Errhandl:
        ' Errors are logged with the routine name and not rethrown, so whatever was assigned
        ' before the failure stays in the project.
        EH.LogError(Err, "frmMain:UnitsChanged")
    End Sub


#End Region

End Class
