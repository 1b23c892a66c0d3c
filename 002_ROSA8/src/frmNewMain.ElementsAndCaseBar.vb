' Event handlers on the main form that copy user edits into the current case, pass and stage of
' oProject, which cState's indices select. The edits covered are the booster pump option, pump
' efficiency, back pressure, element and vessel counts, and element type. Most handlers return
' early while bFormLoaded is false, so filling the controls during load does not write to the
' model. After a model change, CalcPassFlux recalculates the pass. The drawing is then updated,
' either through the cSmartStage tile that GetCurrentSmartStage finds in Panel1 or through
' DrawConfiguration. The case selection is kept in step across CaseBar, cboCase and nine radio
' buttons, and some label colours follow the enabled state of their checkboxes.
Imports System
Imports System.Data
Imports C1.Win.C1TrueDBGrid
Imports RosaCalcEngine2
Imports FarPoint.Win.Spread
Imports System.Runtime.InteropServices
Imports System.Globalization

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Stores the chosen option's Text on the current stage, then branches on its Value ("0", "1"
    ''' or "2") to show or hide pass feed, recovery and permeate inputs. The pressure test always
    ''' reads pass 1, stage 1 of the current case, whatever pass or stage is being edited. For
    ''' example, with value "1" and that pressure at 0, feed is shown, recovery and permeate are
    ''' hidden, and the feed pressure box is enabled and focused.
    ''' </summary>
    Private Sub cboBoost_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBoost.SelectedIndexChanged
        'do nothing else if a boost option was not selected
        If Not bFormLoaded Then
            Exit Sub
        End If
        If cboBoost.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If Not cboBoost.Enabled Then
            Exit Sub
        End If

        ' Any runtime error from here on jumps to PROC_ERR, which shows and logs it. The option
        ' text may already be stored by then, because nothing is undone.
        On Error GoTo PROC_ERR
        ' The model keeps the item's Text, while the branching below tests its Value.
        oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).BoosterPumpOption = cboBoost.SelectedItem.Text

        ' Option "2" always shows permeate and turns the feed pressure controls off. Feed and
        ' recovery are shown only when the pass 1 booster pressure is not positive.
        If cboBoost.SelectedItem.Value = "2" Then
            If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).Stages.Item(1).BoosterPump.Pressure.Value > 0 Then
                ShwPassFeed(False)
                ShwPassRecovery(False)
                ShwPassPerm(True)
            Else
                ShwPassFeed(True)
                ShwPassRecovery(True)
                ShwPassPerm(True)
            End If


            UpdateFeedPressureControls(False)
        End If
        ' Option "1" is the only one that enables the feed pressure controls and moves focus to
        ' txtFeedPress. Recovery and permeate stay hidden in both branches.
        If cboBoost.SelectedItem.Value = "1" Then
            UpdateFeedPressureControls(True)
            txtFeedPress.Focus()
            If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).Stages.Item(1).BoosterPump.Pressure.Value > 0 Then
                ShwPassFeed(False)
                ShwPassRecovery(False)
                ShwPassPerm(False)
            Else
                ShwPassFeed(True)
                ShwPassRecovery(False)
                ShwPassPerm(False)
            End If

        End If
        ' Option "0" gives the same visibility as "1" but leaves the feed pressure controls off.
        If cboBoost.SelectedItem.Value = "0" Then
            UpdateFeedPressureControls(False)
            If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).Stages.Item(1).BoosterPump.Pressure.Value > 0 Then
                ShwPassFeed(False)
                ShwPassRecovery(False)
                ShwPassPerm(False)
            Else
                ShwPassFeed(True)
                ShwPassRecovery(False)
                ShwPassPerm(False)
            End If
        End If
        'structure out changes if tab not coming in from user
        If oProject.Item(cState.nCurrentCase).RO_System.passes.Count > 1 Then
            ' SystemValuesState is called only while pass 2 is current: options "0" and "1" pass
            ' False, and any other value passes True.
            If cState.nCurrentPass = 2 Then
                If (cboBoost.SelectedItem.Value = "0") Or (cboBoost.SelectedItem.Value = "1") Then
                    SystemValuesState(False)
                Else
                    SystemValuesState(True)
                End If
            End If
            ' sP2BoosterPump receives the selected value whenever the case has more than one pass,
            ' not only when pass 2 is current.
            sP2BoosterPump = cboBoost.SelectedItem.Value
        End If

        Exit Sub
' The error text is shown to the user before it is logged.
PROC_ERR:
        MsgBox(Err.Description)
        EH.LogError(Err, "frmMain:cboBoost_SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' Enter (character code 13) is sent on as Tab, so focus leaves the box and the Leave handler
    ''' below applies the value.
    ''' </summary>
    Private Sub txtPumpEff_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPumpEff.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Turns a percentage into a fraction, so "85" is stored as 0.85. Non-numeric text, or a number
    ''' outside the range above 0 up to 100, falls back to DEFAULT_PUMP_EFFICIENCY, which is stored
    ''' as it is without the division by 100. The text in the box is not changed.
    ''' </summary>
    Private Sub txtPumpEff_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPumpEff.Leave
        Dim Effic As Double
        Dim EffString As String

        'DEFAULT_PUMP_EFFICIENCY
        EffString = Me.txtPumpEff.Text
        If Not IsNumeric(EffString) Then
            Effic = DEFAULT_PUMP_EFFICIENCY
        Else
            If CDbl(EffString) <= 0 Or CDbl(EffString) > 100 Then
                MsgBox("Value must be greater then 0 and less than 100")
                Effic = DEFAULT_PUMP_EFFICIENCY
            Else
                Effic = CDbl(EffString) / 100
            End If
        End If
        ' Only on stage 1 does the pass's main pump also take the efficiency. The current stage's
        ' booster pump takes it on every stage.
        If cState.nCurrentStage = 1 Then
            oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Pump.Efficiency = Effic
        End If
        oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).BoosterPump.Efficiency = Effic
        ' Redraws so the new efficiency shows in the configuration drawing.
        DrawConfiguration("UpdatePumpEff")
    End Sub

    ''' <summary>
    ''' Checking the box copies the back pressure from txtBackPress to every stage of the current
    ''' pass; non-numeric text copies 0. Unchecking only clears mblnSameBackPressure, and the stages
    ''' keep the values they already hold.
    ''' </summary>
    Private Sub chkSameBackPressure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSameBackPressure.CheckedChanged
        Dim BackPressure As Double
        Dim i As Short

        On Error GoTo PROC_ERR
        If Not bFormLoaded Then
            Exit Sub
        End If
        If chkSameBackPressure.Checked Then
            If IsNumeric(txtBackPress.Text) Then
                BackPressure = CDbl(txtBackPress.Text)
            Else
                BackPressure = 0
            End If
            For i = 1 To CShort(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count)
                oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(i).BackPressure.Value = BackPressure
            Next i
            mblnSameBackPressure = True
        Else
            mblnSameBackPressure = False
        End If
        Exit Sub

PROC_ERR:
        EH.LogError(Err, "frmMain:chkSameBackPressure")
    End Sub

    ''' <summary>
    ''' Keeps the element count per vessel between 1 and 8 and checks the Internally Staged Design
    ''' limit before the model changes. Writing a clamped value into txtNumElements.Text raises
    ''' TextChanged again when the text differs. Typing "9", for example, shows the warning and sets
    ''' "8", and the handler then reruns with 8 and applies it.
    ''' </summary>
    Private Sub txtNumElements_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumElements.TextChanged
        Dim s As String = ""
        Dim sCaption As String = ""
        Dim cstg As cSmartStage
        Dim sMsg As String = ""

        On Error GoTo PROC_ERR
        If Not bFormLoaded Then : Exit Sub : End If
        ' Empty or non-numeric text is ignored, so a half-typed entry changes nothing.
        If Not IsNumeric(txtNumElements.Text) Then : Exit Sub : End If
        Dim num_elements As Integer = CInt(txtNumElements.Text)

        'Check to see if there are too many elements.
        If num_elements > 8 Then
            sMsg = "The maximum number of elements per pressure vessel is 8."
            sCaption = "Element Count"
            ' Under the ja-JP culture, the message comes from rm.GetString and the caption is left
            ' empty.
            If CultureInfo.CurrentCulture.Name = "ja-JP" Then
                sMsg = rm.GetString("MaxElements")
                sCaption = ""
            End If
            MessageBox.Show(sMsg, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNumElements.Text = "8"
            Exit Sub
        End If

        If num_elements < 1 Then
            sMsg = "The minimum number of elements per pressure vessel is 1."
            sCaption = "Element Count"
            If CultureInfo.CurrentCulture.Name = "ja-JP" Then
                sMsg = rm.GetString("MinElements")
                sCaption = ""
            End If
            MessageBox.Show(sMsg, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNumElements.Text = "1"
            Exit Sub
        End If

        'Check to see if the sum of the elements in the parts of an ISD take are > 8.
        If chkHybrid.Checked And cState.nCurrentStage > 1 Then
            Dim totalIsdElements As Short = 0
            For i As Short = (cState.nCurrentStage - 1) To 1 Step -1
                totalIsdElements += oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(i).PressureVessels.Item(1).Elements.Count
                If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(i).bHybrid = False Then : Exit For : End If
            Next
            If totalIsdElements + num_elements > 8 Then
                s = "This stage is part of an Internally Staged Design." & vbCrLf & "Changing the number of elements in this stage to " & num_elements & " exceeds the limit of 8 elements per real-world stage. Please adjust your design."
                If CultureInfo.CurrentCulture.Name = "ja-JP" Then
                    s = rm.GetString("MaxPressErr")
                End If
                MessageBox.Show(s, "ISD Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtNumElements.Text = "1"
                Exit Sub
            End If
        End If

        ' A non-hybrid stage with later stages walks forward through the following hybrid stages.
        ' It stops at the first non-hybrid one without adding it. If stage 3 is hybrid with 4
        ' elements, for example, entering 5 on stage 2 gives 9 and is rejected.
        If Not chkHybrid.Checked And oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count > cState.nCurrentStage Then
            Dim totalIsdElements As Short = 0
            Dim ctr As Short

            For ctr = CShort(cState.nCurrentStage + 1) To oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count
                If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(ctr).bHybrid = False Then : Exit For : End If
                totalIsdElements += oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(ctr).PressureVessels.Item(1).Elements.Count
            Next
            If totalIsdElements + num_elements > 8 Then
                s = "This stage is part of an Internally Staged Design." & vbCrLf & "Changing the number of elements in this stage to " & num_elements & " exceeds the limit of 8 elements per real-world stage. Please adjust your design."
                sCaption = "ISD Warning"
                If CultureInfo.CurrentCulture.Name = "ja-JP" Then
                    s = rm.GetString("ISDLimit")
                    sCaption = rm.GetString("ISDWarning")
                End If
                MessageBox.Show(s, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtNumElements.Text = "1"
                Exit Sub
            End If
        End If

        ' The model is changed only after every limit check has passed. The flux is then
        ' recalculated for the whole pass, not only the edited stage.
        AddRemoveElements(cState.nCurrentPass, cState.nCurrentStage, num_elements)

        CalcPassFlux(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), True, "txtNumElements")

        ' The stage tile is refreshed only when a control in Panel1 matches the active stage name;
        ' otherwise only the model changes.
        cstg = GetCurrentSmartStage()
        If cstg IsNot Nothing Then
            cstg.nElements = num_elements
            cstg.BuildTooltipInfo()
            cstg.Refresh()
        End If
        Exit Sub

PROC_ERR:
        EH.LogError(Err, "frmMain:txtNumElements_TextChanged: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Searches Panel1's direct child controls for the name in cState.sCurrentActiveStage and
    ''' returns the first match, or Nothing if no control matches. A match that is not a cSmartStage
    ''' makes the CType throw.
    ''' </summary>
    Private Function GetCurrentSmartStage() As cSmartStage
        Dim i As Short
        Dim stage As cSmartStage = Nothing

        For i = 0 To CShort(Panel1.Controls.Count - 1)
            If Panel1.Controls(i).Name = cState.sCurrentActiveStage Then
                stage = CType(Panel1.Controls(i), cSmartStage)
                Exit For
            End If
        Next i
        GetCurrentSmartStage = stage
    End Function

    ''' <summary>
    ''' The loading and numeric checks run before On Error is set, so they return without logging.
    ''' </summary>
    Private Sub txtNumPV_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumPV.TextChanged
        Dim s As String

        If Not bFormLoaded Then
            Exit Sub
        End If
        If Not IsNumeric(txtNumPV.Text) Then
            Exit Sub
        End If
        On Error GoTo PROC_ERR
        s = Me.txtNumPV.Text
        Dim iValue As Integer = CInt(s)
        ' Zero or negative counts change nothing: not the model, the drawing or the hybrid stages.
        If iValue > 0 Then
            AddRemovePVs(cState.nCurrentPass, cState.nCurrentStage, iValue)
            CalcPassFlux(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), True, "txtNumPV")
        Else
            Exit Sub
        End If

        Dim stage As cSmartStage
        stage = GetCurrentSmartStage()
        If stage IsNot Nothing Then
            stage.nPVs = iValue
            stage.BuildTooltipInfo()
            stage.Refresh()
        End If
        ' Copies the vessel count to the stages that follow, up to the first non-hybrid one. For
        ' example, with stage 2 current, stage 3 hybrid and stage 4 not, only stage 3 changes.
        ' These stages are written directly, so their element totals and tiles are not refreshed
        ' here.
        Dim iStg As Short
        Dim iNextActiveStage As Short = CShort(cState.nCurrentStage + 1)
        Dim iStageCount As Short = CShort(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count())
        Dim cstg As cStage
        If iStageCount >= iNextActiveStage Then
            For iStg = iNextActiveStage To iStageCount
                cstg = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(iStg)
                If cstg.bHybrid = False Then : Exit For : End If
                cstg.Num_PVs = CShort(iValue)
            Next iStg
        End If

        'ISD is only possible when the previous stage has the same number of vessels
        If cState.nCurrentStage > 1 Then
            ' For stage 1, chkHybrid's enabled state is left as it was. Changing Enabled raises
            ' chkHybrid_EnabledChanged, which recolours lblISD.
            If iValue <> oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage - 1).Num_PVs Then
                chkHybrid.Enabled = False
            Else
                chkHybrid.Enabled = True
            End If
        End If
        Exit Sub

PROC_ERR:
        EH.LogError(Err, "frmMain:txtNumPV_TextChanged" & Err.Description)
    End Sub

    ''' <summary>
    ''' Marks that the drawing needs updating when the user opens the element list.
    ''' </summary>
    Private Sub cboElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboElements.Click
        cState.bDraw = True
    End Sub
    ''' <summary>
    ''' Assigns the selected element to the current stage, or to every stage of the pass when
    ''' mblnUseSameElement is set. It then recalculates flux, runs Scaling and redraws, in that
    ''' order.
    ''' </summary>
    Private Sub cboElements_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboElements.SelectedIndexChanged
        Dim sElement As String = ""
        Dim iStage As Short
        Dim sReturnError As String = ""

        On Error GoTo PROC_ERR
        If Not bFormLoaded Or cboElements.SelectedItem Is Nothing Then
            Exit Sub
        End If

        sElement = CStr(cboElements.SelectedItem)

        sReturnError = chkValidElement(sElement)
        ' Any non-empty message is shown, but the element is still assigned below.
        If sReturnError > "" Then
            MsgBox(sReturnError)
        End If

        ' The pass's fouling factor is read once and passed to every AssignElements call.
        Dim dFoulingFactor As Double = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).fouling_factor
        If mblnUseSameElement Then    'all stages would have the same element
            For iStage = 1 To oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count
                AssignElements(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(iStage), sElement, "cboElements_SelectedIndexChanged", dFoulingFactor)
            Next iStage
        Else    'elements for current stage only
            AssignElements(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage), sElement, "cboElements_SelectedIndexChanged", dFoulingFactor)
        End If


        CalcPassFlux(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), True, "cboElements")

        Scaling(False, "cboElements")
        DrawConfiguration("frmMain:cboElements")
        Exit Sub

PROC_ERR:
        EH.LogError(Err, "frmMain:cboElements_SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' Copies the element list into an array sized to the item count (empty when the list is empty)
    ''' and opens frmSpecs modally with the current text.
    ''' </summary>
    Private Sub btnSpecs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpecs.Click
        Dim sList(cboElements.Items.Count - 1) As String
        Dim frm As frmSpecs

        cboElements.Items.CopyTo(sList, 0)
        frm = New frmSpecs(cboElements.Text, sList)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Checking the box with non-blank element text assigns that element to every stage of the
    ''' current pass. mblnUseSameElement follows the check state even when the text is blank, and
    ''' the drawing is refreshed in every case.
    ''' </summary>
    Private Sub chkUseSameElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseSameElement.Click
        Dim i As Short
        Dim sElement As String

        On Error GoTo PROC_ERR
        If Not bFormLoaded Then
            Exit Sub
        End If
        If chkUseSameElement.Checked Then
            sElement = Trim(cboElements.Text)
            If sElement > "" Then
                For i = 1 To CShort(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Count)
                    'the stage is not a reference into the collection, so it has to be written back
                    AssignElements(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(i), sElement, "frmMain:chkUseSameElement", oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).fouling_factor)
                Next i
            End If
            mblnUseSameElement = True
        Else
            mblnUseSameElement = False
        End If
        cState.bDraw = True

        DrawConfiguration("chkUseSameElement")
        Exit Sub

PROC_ERR:
        EH.LogError(Err, "frmMain:chkUseSameElement")
    End Sub

    ''' <summary>
    ''' The case comes from cState, while the pass and stage come from the arguments. The label
    ''' shows elements per vessel, taken from vessel 1, times the vessel count; for example, 6
    ''' elements in 5 vessels gives 30.
    ''' </summary>
    Private Sub AddRemovePVs(ByVal PassNum As Integer, ByVal StageNum As Integer, ByVal nPV As Integer)
        Dim cstg As cStage = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(PassNum).Stages.Item(StageNum)
        cstg.Num_PVs = CShort(nPV)
        Me.lblTotalElementsInStage.Text = CStr(cstg.PressureVessels.Item(1).Elements.Count * cstg.Num_PVs)
        cstg = Nothing
    End Sub

    ''' <summary>
    ''' The case number comes from the bar's value. The combo is zero-based, so case 3 selects index
    ''' 2. A value outside 1 to 9 unchecks all nine radio buttons.
    ''' </summary>
    Private Sub CaseBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles CaseBar.Scroll
        cState.nCurrentCase = CShort(CaseBar.Value)
        'Display case button highlighted
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        Select Case cState.nCurrentCase
            Case 1
                rbCase1.Checked = True
            Case 2
                rbCase2.Checked = True
            Case 3
                rbCase3.Checked = True
            Case 4
                rbCase4.Checked = True
            Case 5
                rbCase5.Checked = True
            Case 6
                rbCase6.Checked = True
            Case 7
                rbCase7.Checked = True
            Case 8
                rbCase8.Checked = True
            Case 9
                rbCase9.Checked = True
            Case Else
                rbCase1.Checked = False
                rbCase2.Checked = False
                rbCase3.Checked = False
                rbCase4.Checked = False
                rbCase5.Checked = False
                rbCase6.Checked = False
                rbCase7.Checked = False
                rbCase8.Checked = False
                rbCase9.Checked = False
        End Select
    End Sub

    ''' <summary>
    ''' Shows frmEvaMsg modally.
    ''' </summary>
    Private Sub btnEvaHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvaHelp.Click
        Dim f As frmEvaMsg
        f = New frmEvaMsg
        f.ShowDialog()
    End Sub


    ''' <summary>
    ''' Prints the FpSpread1 grid through PrintSS.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        PrintSS(FpSpread1)
    End Sub

    ''' <summary>
    ''' Passes the grid and nCostGridRows to ExportSS.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ExportSS(FpSpread1, nCostGridRows)
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        ' Copies the first sheet of the grid to the clipboard.
        FpSpread1.Sheets(0).ClipboardCopy()
    End Sub

    Private Sub mnuWelcomeScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWelcomeScreen.Click
        ' Stores the menu item's check state as the string "True" or "False".
        clsAppRegistry.SetShowWelcome(CStr(mnuWelcomeScreen.Checked))
    End Sub

    ''' <summary>
    ''' Each case radio button sets the case number and then moves cboCase (zero-based) and CaseBar
    ''' to it, so all three show the same case.
    ''' </summary>
    Private Sub rbCase1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase1.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 1
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase2.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 2
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase3.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 3
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase4.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 4
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase5.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 5
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase6.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 6
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase7.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 7
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    Private Sub rbCase8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase8.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 8
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    ''' <summary>
    ''' The ninth case follows the same pattern as rbCase1_Click.
    ''' </summary>
    Private Sub rbCase9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCase9.Click
        If Not bFormLoaded Then
            Exit Sub
        End If
        cState.nCurrentCase = 9
        cboCase.SelectedIndex = (cState.nCurrentCase - 1)
        CaseBar.Value = cState.nCurrentCase
    End Sub

    ''' <summary>
    ''' lblISD turns light blue under colour scheme 0 and blue under any other scheme while
    ''' chkHybrid is enabled, and grey when it is disabled.
    ''' </summary>
    Private Sub chkHybrid_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHybrid.EnabledChanged
        If chkHybrid.Enabled Then
            If cState.nColorScheme = 0 Then
                lblISD.ForeColor = Color.LightBlue
            Else
                lblISD.ForeColor = Color.Blue
            End If
        Else
            lblISD.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' The pass 1 recirculation label and concentrate flow unit turn light green under scheme 0,
    ''' blue under other schemes, and grey while chkRecirc1 is disabled.
    ''' </summary>
    Private Sub chkRecirc1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRecirc1.EnabledChanged
        If chkRecirc1.Enabled Then
            If cState.nColorScheme = 0 Then
                lblRecirc1.ForeColor = Color.LightGreen
                lblPass1ConcFlowUnit.ForeColor = Color.LightGreen
            Else
                lblRecirc1.ForeColor = Color.Blue
                lblPass1ConcFlowUnit.ForeColor = Color.Blue
            End If
        Else
            lblRecirc1.ForeColor = Color.Gray
            lblPass1ConcFlowUnit.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' Pass 2 counterpart of chkRecirc1_EnabledChanged, driven by chkRecirc2.
    ''' </summary>
    Private Sub chkRecirc2_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRecirc2.EnabledChanged
        If chkRecirc2.Enabled Then
            If cState.nColorScheme = 0 Then
                lblRecirc2.ForeColor = Color.LightGreen
                lblPass2ConcFlowUnit.ForeColor = Color.LightGreen
            Else
                lblRecirc2.ForeColor = Color.Blue
                lblPass2ConcFlowUnit.ForeColor = Color.Blue
            End If
        Else
            lblRecirc2.ForeColor = Color.Gray
            lblPass2ConcFlowUnit.ForeColor = Color.Gray
        End If

    End Sub

End Class
