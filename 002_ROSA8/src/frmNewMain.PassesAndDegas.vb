' Handles the main form's pass and degassing controls: choosing one or two passes, switching which
' pass is being edited, setting the stage count, the pass 2 dosing chemical and adjusted pH, the
' degas option and its value, and flows coming back from the frmCokerCalc dialog. Each handler
' writes into the current case's RO_System under oProject(cState.nCurrentCase) and picks the pass
' by cState.nCurrentPass, so cState must be set before the model is touched. Most handlers then
' set cState.bDraw and call DrawConfiguration to redraw the diagram. Pass count changes go through
' AddRemovePass, which asks RosaMain to add or remove passes and then refreshes through
' UpdateSystemValues and DisplayPassData. Several change handlers return early while bFormLoaded
' is False, so filling controls during load does not write to the project.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports System.Data.OleDb

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created the first time a degas option needs a hint and reused afterwards, so txtPctDegas
    ''' carries one tooltip whose text is replaced when the option switches between carbon removal
    ''' and CO2 pressure.
    ''' </summary>
    Private m_DegasTip As System.Windows.Forms.ToolTip


    ''' <summary>
    ''' Copies the chosen dosing chemical into the current pass's SideFeed, but only for pass 2 or
    ''' higher; for pass 1 only the dosing unit is reset. Choosing a degasifier disables pH entry,
    ''' choosing sNone clears pH, name, ID and amount, and any other choice looks up its ID by name.
    ''' </summary>
    Private Sub cboDosingChem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDosingChem.SelectedIndexChanged
        Dim IDNum As Long
        Dim CurrPass As Long
        Dim DosingChemName As String

        DosingChemName = CType(cboDosingChem.SelectedItem, String)
        ' Selection changes raised while the form is loading and filling the list stop here so
        ' they do not rewrite the project.
        If bFormLoaded = False Then Exit Sub
        On Error GoTo ErrHandler
        'Get current Dosing_Amt.Unit since it can get flubbered by a current passes units
        CurrPass = cState.nCurrentPass
        ' Runs for any pass above 0, so pass 1 also has its unit reset even though its chemical is
        ' left alone below.
        If CurrPass > 0 Then
            oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.Dosing_Amt.Unit = oProject(cState.nCurrentCase).WaterFed.TDS.Unit
        End If
        If CurrPass > 1 Then
            oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.Dosing_Chem.RName = DosingChemName
            ' UCase makes the match ignore case, so any capitalisation of the list entry disables
            ' pH entry.
            If UCase(DosingChemName) = "DEGASIFIER" Then
                txtAdjPh.Enabled = False
            Else
                txtAdjPh.Enabled = True
                If DosingChemName = sNone Then
                    txtAdjPh.Text = sNone
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.PH = 0.0#
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.Dosing_Chem.RName = ""
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.Dosing_Chem.ID = 0
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.Dosing_Amt.Value = 0.0#
                Else
                    'Find the id of the selected chem
                    IDNum = RosaMain.goRosa.GetDescID(RosaMain.goDosingChems, DosingChemName)
                    ' GetDescID returns a Long looked up by name in goDosingChems; CInt narrows it
                    ' to fit the ID field.
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(CurrPass).SideFeed.Dosing_Chem.ID = CInt(IDNum)
                End If
            End If
        End If
        ' Redraws only for pass 2, and only when a numeric pH is already in the enabled box; a
        ' degasifier choice, or a chemical with no pH typed yet, waits for UpdateAdjPh to redraw.
        If cState.nCurrentPass = 2 And txtAdjPh.Enabled = True And IsNumeric(txtAdjPh.Text) Then
            cState.bDraw = True
            DrawConfiguration("cboDosingChem_SelectedIndexChanged")
        End If
        ' Clearing the chemical to sNone on pass 2 always redraws, since pH and dose were just
        ' zeroed above.
        If cState.nCurrentPass = 2 And DosingChemName = sNone Then
            cState.bDraw = True
            DrawConfiguration("cboDosingChem_SelectedIndexChanged")
        End If

        Exit Sub

ErrHandler:

        RosaMain.EH.LogError(Err, "frmMain:cboDosingChem_SelectedIndexChanged")

    End Sub


    Private Sub txtAdjPh_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAdjPh.KeyPress
        ' Enter (ASCII 13) is turned into Tab so focus moves on, which raises Leave and so runs
        ' UpdateAdjPh; txtPctDegas uses the same pattern.
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then System.Windows.Forms.SendKeys.Send("{TAB}")
    End Sub

    Private Sub txtAdjPh_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAdjPh.Leave
        UpdateAdjPh()
    End Sub

    ''' <summary>
    ''' Reduces the system to one pass: state goes to pass 1 stage 1, permeate split and the P2C
    ''' flags are cleared, pass 1's side stream and split values are zeroed, and the controls are
    ''' set up before AddRemovePass removes the extra passes, so its closing DisplayPassData shows
    ''' pass 1.
    ''' </summary>
    Private Sub rb1Pass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb1Pass.Click

        If rb1Pass.Checked = True Then

            'Set up controls for a one pass system
            cState.nPasses = 1
            cState.nCurrentPass = 1
            cState.nCurrentStage = 1
            cState.bPermeateSplit = False
            cState.bP2C_P1F = False
            cState.bP2C_P2F = False
            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).SideStream = 0.0#

            ' Only recirculation option 2 is reset to 0; any other option on pass 1 is kept.
            If oProject(cState.nCurrentCase).RO_System.Passes.Item(1).RecircOption = 2 Then oProject(cState.nCurrentCase).RO_System.Passes.Item(1).RecircOption = 0
            cState.bPermeateSplit = False
            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).PermeateSplitFlow.Value = 0.0#
            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).PermeateSplitPercent = 0.0#
            cState.bDraw = True
            rbCurrentPass2.Enabled = False
            rbCurrentPass1.Checked = True

            ' Index 2 of DoseType is emptied as the second pass goes away.
            DoseType(2) = ""

            PassConfigControls(False, "rbPass1")

            'Set dosing chem to none for pass 1, set cbo selection
            cboDosingChem.SelectedIndex = 0
            ' nPasses is 1 here, so AddRemovePass trims every pass above the first.
            AddRemovePass(cState.nPasses)

        End If
    End Sub

    ''' <summary>
    ''' Sets state to two passes and moves editing to pass 2 stage 1 before AddRemovePass adds the
    ''' pass; its closing DisplayPassData then reads Passes.Item(2) after it exists, and
    ''' rbCurrentPass2 is checked only once the pass count is 2.
    ''' </summary>
    Private Sub rb2Pass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb2Pass.Click
        If rb2Pass.Checked = True Then

            cState.nPasses = 2
            cState.nCurrentPass = 2
            cState.nCurrentStage = 1
            cState.nStagesInCurrentPass = 1
            cState.bDraw = True
            PassConfigControls(True, "rbPass2")
            AddRemovePass(cState.nPasses)
            rbCurrentPass2.Enabled = True

            rbCurrentPass2.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Brings the current case's pass count to intNum. A smaller intNum above 0 calls
    ''' RmPassInSystem; a larger one calls AddPass2System repeatedly, one pass per call, until the
    ''' count reaches intNum or a call returns a message. An equal count or 0 changes nothing, yet
    ''' the active-stage name and pass display are still refreshed. A blend permeate is reset before
    ''' either change. Example: one pass and intNum 2 gives one AddPass2System call, the count
    ''' becomes 2 and the loop ends.
    ''' </summary>
    Private Sub AddRemovePass(ByVal intNum As Short)
        On Error GoTo ErrHandler
        Dim sModel As String
        Dim tmpErrMsg As String
        Dim intPassCount As Short
        Dim intNumberOfPasses As Short
        intPassCount = CShort(oProject(cState.nCurrentCase).RO_System.Passes.Count)
        intNumberOfPasses = cState.nPasses

        If intNum > 0 And intNum < intPassCount Then
            'If we cut out pass 2 in a blend perm case, need to uncheck blend perm box
            If oProject(cState.nCurrentCase).RO_System.bBlendPermeate = True Then
                ResetUI()
                oProject(cState.nCurrentCase).RO_System.BlendPermeateFlow.Value = 0.0#
            End If

            ' RmPassInSystem returns an empty string on success and a message otherwise;
            ' AddPass2System below follows the same convention.
            tmpErrMsg = RosaMain.RmPassInSystem(oProject(cState.nCurrentCase).RO_System, intNum)

            If tmpErrMsg = "" Then
                'Only change when deleting passes. Remember
                'if an n pass problem w/recirc to pass 1 is changed to n-1
                'passes and n-6 still has recirc to 1.
                'Parameter is passed to a function here, but there are  more calls made
                'directly to recirc in a recursive manner
                If intNumberOfPasses > oProject(cState.nCurrentCase).RO_System.Passes.Count Then _
                            intNumberOfPasses = CShort(oProject(cState.nCurrentCase).RO_System.Passes.Count)

                Call UpdateSystemValues()
                gblnDataChanged = True
            Else
                'display error
                MsgBox(tmpErrMsg, , "CONFIGURATION")
            End If
        ElseIf intNum > intPassCount Then

            sModel = Trim(cboElements.Text)
            ' A new water type empties the element list's selection until the Configuration tab shows a
            ' stage; the new pass then takes the last pass's element, and with it its fouling factor.
            If sModel = "" Then sModel = oProject(cState.nCurrentCase).RO_System.Passes.Item(intPassCount).Stages.Item(1).PressureVessels.Item(1).Elements.Item(1).ProdName

            ' Adding a pass also resets the blend permeate, as removing one does above.
            If oProject(cState.nCurrentCase).RO_System.bBlendPermeate = True Then
                ResetUI()
                oProject(cState.nCurrentCase).RO_System.BlendPermeateFlow.Value = 0.0#
            End If

            ' The loop body runs at least once and stops on the first error message, leaving any
            ' passes already added in place.
            Do
                tmpErrMsg = RosaMain.AddPass2System(oProject(cState.nCurrentCase).RO_System, sModel)
                intPassCount = CShort(oProject(cState.nCurrentCase).RO_System.Passes.Count)
            Loop While intNum > intPassCount AndAlso tmpErrMsg = ""

            If Trim(tmpErrMsg) = "" Then
                Call UpdateSystemValues()
                gblnDataChanged = True
            Else
                'error
                MsgBox(tmpErrMsg, , "CONFIGURATION")
            End If

        End If
        ' Builds the name from pass and stage numbers, e.g. pass 2 stage 1 gives "P2S1", the same
        ' form the pass radio handlers write directly.
        cState.sCurrentActiveStage = "P" & cState.nCurrentPass & "S" & cState.nCurrentStage
        ' Uses cState.nCurrentPass, so callers must have set it to a pass that still exists after
        ' the change.
        DisplayPassData(oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), "AddRemovePass")
        Exit Sub

ErrHandler:

        RosaMain.EH.LogError(Err, "frmMain:AddRemovePass")

    End Sub


    ''' <summary>
    ''' Switches editing to pass 1: boost pump controls off, feed pressure controls on, element
    ''' types refilled from pass 1's feed water type, then PassChange refreshes headings and stage
    ''' controls.
    ''' </summary>
    Private Sub rbCurrentPass1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCurrentPass1.Click

        If rbCurrentPass1.Checked = True Then
            cState.bDraw = True
            'Set to pass one and stage one
            cState.nCurrentPass = 1
            cState.nCurrentStage = 1
            cState.sCurrentActiveStage = "P1S1"
            'Disable boost pump controls
            UpdateBoostControls(False)

            UpdateFeedPressureControls(True)

            'Update element types
            FillElementTypes(oProject(cState.nCurrentCase).RO_System.Passes.Item(1).feed_stream.Water_Type_ID, "rbCurrentPass1")

            PassConfigControls(False, "rbCurrentPass1_Click")

            Call PassChange()
        End If
    End Sub

    ''' <summary>
    ''' Switches editing to pass 2, the reverse of pass 1: boost pump controls on, feed pressure
    ''' controls off, element types taken from pass 2's feed water type.
    ''' </summary>
    Private Sub rbCurrentPass2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCurrentPass2.Click

        If rbCurrentPass2.Checked = True Then
            ' Passes.Item(2) below needs a second pass. Without one, pass 1 stays chosen as it was.
            If oProject(cState.nCurrentCase).RO_System.Passes.Count = 1 Then
                MsgBox("Need to add a pass.")
                rbCurrentPass1.Checked = True
                Exit Sub
            End If
            cState.bDraw = True
            cState.nCurrentPass = 2
            cState.nCurrentStage = 1
            cState.sCurrentActiveStage = "P2S1"


            'Enable boost pump controls
            UpdateBoostControls(True)

            UpdateFeedPressureControls(False)

            FillElementTypes(oProject(cState.nCurrentCase).RO_System.Passes.Item(2).feed_stream.Water_Type_ID, "rbCurrentPass2")
            PassConfigControls(True, "rbCurrentPass2_Click")
            Call PassChange()

        End If
    End Sub


    ''' <summary>
    ''' Refreshes the stage and pass group headings, selects "Stage 1" when the current pass holds
    ''' one stage, syncs udStagesInPass to the pass's stage count and shows the pass data. Only
    ''' zh-CN and en-US set headings; under other cultures the headings keep their earlier text.
    ''' Example: pass 2 stage 1 under en-US gives "Configuration for Stage 1 in Pass 2".
    ''' </summary>
    Private Sub PassChange()
        On Error GoTo ErrHandler
        Dim nNumStagesInCurrentPass As Short
        Dim sStagePass As String

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            ' Joins "#", the number and a resource string for the stage, then the same for the
            ' pass, e.g. "#1" + A + "#2" + B.
            sStagePass = "#" & CStr(cState.nCurrentStage) & RosaMain.rm.GetString("StagePassConfigA")
            sStagePass = sStagePass & "#" & CStr(cState.nCurrentPass) & RosaMain.rm.GetString("StagePassConfigB")
            grpStageConfig.Text = sStagePass
            grpPassConfig.Text = RosaMain.rm.GetString("PassConfigNum") & "#" & CStr(cState.nCurrentPass)
        End If

        If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
            'Update panel heading
            grpStageConfig.Text = "Configuration for Stage " & CStr(cState.nCurrentStage) & " in Pass " & CStr(cState.nCurrentPass)
            grpPassConfig.Text = "Configuration for Pass " & cState.nCurrentPass
        End If
        'Update # stages in pass to highlight number of stages when change pass
        If cState.nCurrentPass = 1 And cState.nStagesInCurrentPass = 1 Then
            cState.sCurrentActiveStage = "P1S1"
            cboStageInPass.SelectedIndex = cboStageInPass.FindStringExact("Stage 1")
        End If

        If cState.nCurrentPass = 2 And cState.nStagesInCurrentPass = 1 Then
            cState.sCurrentActiveStage = "P2S1"
            cboStageInPass.SelectedIndex = cboStageInPass.FindStringExact("Stage 1")
        End If

        nNumStagesInCurrentPass = CShort(oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count)

        ' Only a count above zero is pushed to the spinner. When this changes its value,
        ' udStagesInPass_ValueChanged sets cState.nCurrentStage to the stage count, but since that
        ' equals Stages.Count it does not call AddRemoveStage.
        If nNumStagesInCurrentPass > 0 Then udStagesInPass.Value = oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count
        DisplayPassData(oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), "frmMain:PassChange")
        Exit Sub

ErrHandler:

        RosaMain.EH.LogError(Err, "frmMain:PassChange")

    End Sub


    ''' <summary>
    ''' Checks the adjusted pH typed for the current pass. Non-numeric text, or any text while the
    ''' chemical is sNone, clears pH, chemical and dose and resets both controls to sNone; only the
    ''' sNone case shows a message, and this branch leaves gblnDataChanged alone. A number outside
    ''' the range is cleared the same way and marked changed; one in range is stored and marked
    ''' changed only when it differs. Example: "7.5" over a stored 0 stores 7.5; "15" clears all.
    ''' The redraw runs in every case.
    ''' </summary>
    Private Sub UpdateAdjPh()
        Dim p As Long
        Dim s As String

        p = cState.nCurrentPass
        s = txtAdjPh.Text
        If Not IsNumeric(s) Or cboDosingChem.Text = sNone Then
            'set pH to zero
            If cboDosingChem.Text = sNone Then MsgBox("The dosing chemical must be chosen first.")
            txtAdjPh.Text = sNone
            oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.PH = 0.0#
            oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.Dosing_Chem.RName = ""
            oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.Dosing_Chem.ID = 0
            oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.Dosing_Amt.Value = 0.0#
            cboDosingChem.Text = sNone
        Else
            ' 0 and below fail and so does anything above 14, so 14 itself is accepted and 0 is
            ' not.
            If CDbl(s) <= 0 Or CDbl(s) > 14 Then
                'set pH to zero and make dosing chem empty
                txtAdjPh.Text = sNone
                oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.PH = 0.0#
                oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.Dosing_Chem.RName = ""
                oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.Dosing_Chem.ID = 0
                oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.Dosing_Amt.Value = 0.0#
                cboDosingChem.Text = sNone
                gblnDataChanged = True
            ElseIf CDbl(s) <> oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.PH Then
                oProject(cState.nCurrentCase).RO_System.Passes.Item(p).SideFeed.PH = CDbl(s)
                gblnDataChanged = True
            End If
        End If

        cState.bDraw = True
        DrawConfiguration("UpdateAdjPh")

    End Sub


    ''' <summary>
    ''' Only the checked state acts: it disables the value box, stores the no-degas option and
    ''' zeroes DegasData. Unlike the other two degas handlers, the redraw sits inside the If, so
    ''' unchecking this radio does not redraw.
    ''' </summary>
    Private Sub rbNoDegas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNoDegas.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        'Cleans old degasser data from project file
        If rbNoDegas.Checked = True Then
            txtPctDegas.Enabled = False
            oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasOption = MCC_OPT_NODEGAS
            oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasData = 0.0#
            cState.bDraw = True
            DrawConfiguration("rbNoDegas_CheckedChanged")
        End If
    End Sub


    ''' <summary>
    ''' On selection enables txtPctDegas and moves it 4 pixels above this radio's top, so one text
    ''' box serves both value options. The stored value is cleared only if the pass held another
    ''' option, so picking the same option again keeps it; the option is written after that test
    ''' because the test needs the old option. The redraw runs on uncheck as well.
    ''' </summary>
    Private Sub rbPctCarbonRem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPctCarbonRem.CheckedChanged
        On Error GoTo ErrHandler
        If bFormLoaded = False Then Exit Sub
        If rbPctCarbonRem.Checked = True Then
            txtPctDegas.Enabled = True
            txtPctDegas.Top = rbPctCarbonRem.Top - 4

            If oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasOption <> MCC_OPT_PCT_C_REMOVAL Then
                txtPctDegas.Text = sNone
                oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasData = 0.0#
            End If

            If m_DegasTip Is Nothing Then m_DegasTip = New ToolTip()
            m_DegasTip.SetToolTip(txtPctDegas, "Based on percent removal of total molar carbonate content (CO2 + HCO3 + CO3)")
            oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasOption = MCC_OPT_PCT_C_REMOVAL

        End If
        cState.bDraw = True
        DrawConfiguration("rbPctCarbonRem_CheckedChanged")
        Exit Sub

ErrHandler:

        RosaMain.EH.LogError(Err, "frmMain:rbPctCarbonRem_CheckedChanged")
    End Sub


    ''' <summary>
    ''' Same pattern as rbPctCarbonRem_CheckedChanged for the CO2 pressure option; here the error
    ''' handler is set only after the load check.
    ''' </summary>
    Private Sub rbCO2Press_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCO2Press.CheckedChanged

        If bFormLoaded = False Then Exit Sub

        On Error GoTo ErrHandler

        If rbCO2Press.Checked = True Then

            txtPctDegas.Enabled = True
            txtPctDegas.Top = rbCO2Press.Top - 4

            If oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasOption <> MCC_OPT_PCT_AIR_EQUI Then
                txtPctDegas.Text = sNone
                oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasData = 0.0#
            End If

            If m_DegasTip Is Nothing Then m_DegasTip = New ToolTip()
            m_DegasTip.SetToolTip(txtPctDegas, "The partial pressure of CO2 in air is about 0.00037 atm.")

            oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasOption = MCC_OPT_PCT_AIR_EQUI

        End If
        cState.bDraw = True
        DrawConfiguration("rbCO2Press_CheckedChanged")
        Exit Sub

ErrHandler:

        RosaMain.EH.LogError(Err, "frmMain:rbCO2Press_CheckedChanged")
    End Sub


    Private Sub txtPctDegas_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPctDegas.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then System.Windows.Forms.SendKeys.Send("{TAB}")
    End Sub


    Private Sub txtPctDegas_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPctDegas.Leave
        UpdatePctDegas()
    End Sub

    ''' <summary>
    ''' Reads txtPctDegas and stores it in DegasData according to the pass's DegasOption: the carbon
    ''' removal option stores a fraction, any other option stores the number as typed. Example: "25"
    ''' under carbon removal shows "25.00" and stores 0.25; under CO2 pressure it stores 25.
    ''' Non-numeric text zeroes DegasData and shows sNone.
    ''' </summary>
    Private Sub UpdatePctDegas()
        Dim sMessageText As String
        Dim sDialogHeading As String
        sMessageText = ""
        sDialogHeading = ""
        Dim d As Double

        sMessageText = txtPctDegas.Text
        If IsNumeric(sMessageText) Then
            d = CDbl(sMessageText)
            ' Values below 0 or above 100 warn and return before any write or redraw, so text and
            ' stored value stay as they were; 0 and 100 pass.
            If d > 100 Or d < 0 Then
                sMessageText = "Percent carbon removal must be greater than zero and less than 100."
                sDialogHeading = "Data Limit Warning"

                ' Under zh-CN the message comes from resources and the dialog heading is left
                ' empty.
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    sMessageText = RosaMain.rm.GetString("CarbonRemoval")
                    sDialogHeading = ""
                End If
                System.Windows.Forms.MessageBox.Show(sMessageText, sDialogHeading, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Exit Sub
            Else
                txtPctDegas.Text = Format(CDbl(sMessageText), "0.00")
                If oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasOption = MCC_OPT_PCT_C_REMOVAL Then
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasData = d / 100.0#
                Else
                    oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasData = d
                End If
            End If
        Else
            oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).SideFeed.DegasData = 0.0#
            txtPctDegas.Text = sNone
        End If
        cState.bDraw = True
        DrawConfiguration("UpdatePctDegas")
    End Sub


    ''' <summary>
    ''' Skips changes made while loading, opening a file or changing case, when the spinner is set
    ''' from stored data. Otherwise the value becomes the current stage and, when it differs from
    ''' the pass's stage count, AddRemoveStage is asked for that many stages. Example: a pass with 2
    ''' stages spun to 3 sets nCurrentStage 3 and calls AddRemoveStage(3).
    ''' </summary>
    Private Sub udStagesInPass_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles udStagesInPass.ValueChanged

        If bFormLoaded = False Then Exit Sub
        If bFileOpening = True Then Exit Sub
        If bCaseChanging = True Then Exit Sub
        cState.nCurrentStage = System.Convert.ToInt16(udStagesInPass.Value)

        If cState.nCurrentStage <> oProject(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count Then
            cState.bDraw = True
            AddRemoveStage(cState.nCurrentStage)
        End If

    End Sub


    ''' <summary>
    ''' Clicking any of the four configuration flow boxes opens the same calculator dialog instead
    ''' of editing the box.
    ''' </summary>
    Private Sub txtConfigFeedFlow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfigFeedFlow.Click
        InvokeCokerCalc()
    End Sub

    Private Sub txtConfigPermFlow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfigPermFlow.Click
        InvokeCokerCalc()
    End Sub

    Private Sub txtConfigPermFlux_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfigPermFlux.Click
        InvokeCokerCalc()
    End Sub

    Private Sub txtConfigRecovery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfigRecovery.Click
        InvokeCokerCalc()
    End Sub

    ''' <summary>
    ''' Opens frmCokerCalc modally for the current case and, if accepted, copies its figures into
    ''' the model: pass 1 feed (also into system feed and fed water), permeate and recovery, then
    ''' pass 2 when the system has exactly two passes, then the blend flow and final permeate.
    ''' Ave_Flux is zeroed on each updated pass and ChangePassFlow is called for it with the feed
    ''' option. The dialog is disposed on the normal and error paths, and the redraw runs whether or
    ''' not it was accepted.
    ''' </summary>
    Private Sub InvokeCokerCalc()

        Dim CokerCalcForm As frmCokerCalc
        Dim dFeedFlow As Double
        Dim iPassNumber As Short = 1

        On Error GoTo ErrHandler

        CokerCalcForm = New frmCokerCalc(oProject(cState.nCurrentCase))
        CokerCalcForm.ShowDialog()
        If CokerCalcForm.bAccept Then

            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).feed_stream.Flow.Value = CokerCalcForm.dP1Feed
            oProject(cState.nCurrentCase).RO_System.feed_stream.Flow.Value = CokerCalcForm.dP1Feed
            oProject(cState.nCurrentCase).WaterFed.Flow.Value = CokerCalcForm.dP1Feed

            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).permeate_stream.Flow.Value = CokerCalcForm.dP1Perm
            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).Recovery = CokerCalcForm.dP1Rec
            oProject(cState.nCurrentCase).RO_System.Passes.Item(1).Ave_Flux.Value = 0.0#
            'Reset p1f:bf ratio for 2 pass blend perm case
            '         must be done before changeblendflow called
            ' The blend is set before the pass flows change, so ChangePassFlow keeps the calculator's figures.
            oProject(cState.nCurrentCase).RO_System.bBlendPermeate = CokerCalcForm.dBlendFlow > 0
            oProject(cState.nCurrentCase).RO_System.BlendPermeateFlow.Value = CokerCalcForm.dBlendFlow
            dFeedFlow = CokerCalcForm.dP1Feed
            ChangePassFlow(iPassNumber, dFeedFlow, m_PassOpt.feed, "InvokeCokerCalc")

            If oProject(cState.nCurrentCase).RO_System.Passes.Count = 2 Then
                oProject(cState.nCurrentCase).RO_System.Passes.Item(2).feed_stream.Flow.Value = CokerCalcForm.dP2Feed


                oProject(cState.nCurrentCase).RO_System.Passes.Item(2).permeate_stream.Flow.Value = CokerCalcForm.dP2Perm
                oProject(cState.nCurrentCase).RO_System.Passes.Item(2).Recovery = CokerCalcForm.dP2Rec
                oProject(cState.nCurrentCase).RO_System.Passes.Item(2).Ave_Flux.Value = 0.0#

                dFeedFlow = CokerCalcForm.dP2Feed
                iPassNumber = 2
                ChangePassFlow(iPassNumber, dFeedFlow, m_PassOpt.feed, "InvokeCokerCalc")
            End If

            If CokerCalcForm.dBlendFlow > 0 Then
                ' ChangeBlendFlow with Change runs only while pass 1 feed still equals the system
                ' feed after ChangePassFlow; otherwise only the checkbox and text are set. A zero
                ' blend always calls Disable.
                If oProject(cState.nCurrentCase).RO_System.Passes.Item(1).feed_stream.Flow.Value = oProject(cState.nCurrentCase).RO_System.feed_stream.Flow.Value Then
                    ChangeBlendFlow(m_Blend.Change, CokerCalcForm.dBlendFlow)
                End If
                chkBlendPerm.Checked = True
                txtBlendPermFlow.Text = CokerCalcForm.dBlendFlow.ToString("0.00")
            Else
                ChangeBlendFlow(m_Blend.Disable, 0.0#)
                chkBlendPerm.Checked = False
                txtBlendPermFlow.Text = sNone
            End If

            'Name the system component here and change text to flow
            oProject(cState.nCurrentCase).RO_System.BlendPermeateFlow.Unit = oProject(cState.nCurrentCase).RO_System.permeate_stream.Flow.Unit
            oProject(cState.nCurrentCase).RO_System.BlendPermeateFlow.Unit_Index = oProject(cState.nCurrentCase).RO_System.permeate_stream.Flow.Unit_Index

            ' Written after the blend step and before UpdateSystemValues, so the refresh reads the
            ' calculator's final permeate.
            oProject(cState.nCurrentCase).RO_System.permeate_stream.Flow.Value = CokerCalcForm.dFinalPerm

            Call UpdateSystemValues()

            ' With two or more passes, the system total labels are hidden when pass 1 stage 1 has
            ' a booster pressure above zero and pass 2 stage 1 has none, and shown otherwise; a
            ' one-pass system leaves them as they were.
            If oProject(cState.nCurrentCase).RO_System.Passes.Count > 1 Then
                If oProject(cState.nCurrentCase).RO_System.Passes.Item(1).Stages.Item(1).BoosterPump.Pressure.Value > 0 And oProject(cState.nCurrentCase).RO_System.Passes.Item(2).Stages.Item(1).BoosterPump.Pressure.Value = 0 Then
                    Call SystemValuesState(False)
                Else
                    Call SystemValuesState(True)
                End If
            End If
            ' Runs after the test above, so an sP2BoosterPump of "1" or "0" hides the labels
            ' whatever that test chose.
            If sP2BoosterPump = "1" Or sP2BoosterPump = "0" Then Call SystemValuesState(False)

        End If
        CokerCalcForm.Dispose()
        cState.bDraw = True
        DrawConfiguration("InvokeCokerCalc")
        Exit Sub

ErrHandler:

        If Not CokerCalcForm Is Nothing Then CokerCalcForm.Dispose()
        RosaMain.EH.LogError(Err, "frmMain:InvokeCokerCalc")

    End Sub
    ''' <summary>
    ''' Shows or hides the system feed flow, permeate flow and recovery labels together with their
    ''' data labels, so captions and values never differ in visibility.
    ''' </summary>
    Private Sub SystemValuesState(ByVal bOn As Boolean)
        lblSysFeedFlowData.Visible = bOn
        lblSysPermFlowData.Visible = bOn
        lblSysRecoveryData.Visible = bOn
        lblSysFeedFlow.Visible = bOn
        lblSysPermFlow.Visible = bOn
        lblSysRecovery.Visible = bOn
    End Sub


End Class
