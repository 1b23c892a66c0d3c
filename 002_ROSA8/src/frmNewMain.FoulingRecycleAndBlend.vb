Option Strict Off
Option Explicit On

Imports ROSA8.ROSAspec
Imports RosaCalcEngine2
Imports Dart.PowerTCP.Zip

Partial Public Class frmNewMain
	Inherits System.Windows.Forms.Form
	
	'Flag for selected and changed from combo
	'********************************************
	
	Private Sub txtFoulingFactor_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFoulingFactor.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		
		' Enter is turned into Tab so focus moves on and the Leave handler applies the value.
		If KeyAscii = 13 Then
			System.Windows.Forms.SendKeys.Send("{TAB}")
		End If
	End Sub
	
	Private Sub txtFoulingFactor_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFoulingFactor.Leave
		'************************************************************************************************
		'PURPOSE:   To update fouling factor of project when any change in the textbox
		
		UpdateFoulingFactor()
		
	End Sub
	
	Private Sub txtOpTemp_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtOpTemp.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii = 13 Then
			System.Windows.Forms.SendKeys.Send("{TAB}")
		End If
	End Sub
	
	Private Sub txtOpTemp_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtOpTemp.Leave
		UpdateConfigTemp()
	End Sub
	
	''' <summary>
	''' Sets one fouling factor on the pass and on each membrane in its stages.
	''' </summary>
	Private Sub AssignFoulingFactor(ByVal o As cSystemPass, ByVal f As Double)
		'************************************************************************************************
		'PURPOSE: Assign fouling factor to all membranes in all pressure vessels in all
		' elements in all stages.
		'INPUT:    o - Pass object
		'          f - fouling factor value
		'OUTPUT:
		
		Dim S, E As Integer
		
		On Error GoTo Err_Renamed
		
		'assign the fouling factor to the pass object
		o.fouling_factor = f
		'loop thru all stages/pvs/memb
		For S = 1 To o.Stages.Count
			'iterate through the stages
			
			'iterate thru each element assuming a single PV
			For E = 1 To o.Stages.Item(CStr(S)).PressureVessels.Item(CStr(1)).Elements.Count
				
				'assign the fouling factor to each membrane
				o.Stages.Item(CStr(S)).PressureVessels.Item(CStr(1)).Elements.Item(E).Membrane.fouling_factor = f
				
			Next E
			
		Next S
		Exit Sub
		
Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:ChangeCaOrMgLeakValue")
	End Sub
	
	Private Sub UpdateFoulingFactor()
		'************************************************************************************************
		'PURPOSE:   To update fouling factor of project when any change in the textbox
		'INPUT:
		'OUTPUT:
		'
		'CALLED BY: frmMain txtFoulingFactor_Leave
		
		'This procedure checks txtFoulingFactor.Text against the valid range,
		'then passes that to the Pass object, then updates the screen
		
		Dim dFoulingFactor As Double
		If IsNumeric(txtFoulingFactor.Text) Then
			dFoulingFactor = CDbl(txtFoulingFactor.Text)
			' Accepted range is above 0 and up to 2. For example, "1" is stored and redisplayed as
			' "1.00", while "0", "2.5" or non-numeric text brings back the pass's stored factor
			' without changing anything.
			If dFoulingFactor > 0 And dFoulingFactor <= 2 Then
				' Writes the factor to the current pass and to every membrane reached through its
				' stages.
				AssignFoulingFactor(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), dFoulingFactor)
				txtFoulingFactor.Text = Format(dFoulingFactor, "0.00")


			Else
				txtFoulingFactor.Text = CStr(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).fouling_factor)
			End If
		Else
			txtFoulingFactor.Text = CStr(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).fouling_factor)
		End If
	End Sub
	
	
	Private Sub UpdateConfigTemp()
		Dim dCurTmp_DialogBox As Double
		Dim dTempBeforeChange As Double
		Dim sErr As String
		Dim IsItWarning As Boolean
	
		On Error GoTo Err_Renamed
	
		' Non-numeric text is left in the box and nothing is changed.
		If Not IsNumeric(txtOpTemp.Text) Then Exit Sub
	
		dCurTmp_DialogBox = CDbl(txtOpTemp.Text)
		' Compare the user input against the current feed temperature.
		dTempBeforeChange = oProject.Item(cState.nCurrentCase).WaterFed.Temperature.Value
		' Leaving the box with the current feed temperature unchanged skips validation and any
		' message box.
		If dCurTmp_DialogBox = dTempBeforeChange Then Exit Sub
	
		sErr = chkTemperature(dCurTmp_DialogBox, (oProject.Temperature_Unit), IsItWarning)
	
		If sErr > "" Then
			If IsItWarning = False Then
				txtScalingTemp.Text = CStr(dTempBeforeChange)
				MsgBox(sErr,  , "Wrong Temperature")
				txtOpTemp.Text = txtScalingTemp.Text
				Exit Sub
			Else
				MsgBox(sErr,  , "Temperature Warning")
			End If
		End If
		
		ChangeFeedTempEntry(dCurTmp_DialogBox)
	
		Exit Sub

Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:UpdateConfigTemp")
	End Sub
	
	Private Sub chkRecirc1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkRecirc1.Click
		'PURPOSE: To verify that user wishes to allow recirculation to the next stage
		
		Dim oS As cStage
		
		On Error GoTo Err_Renamed
		
		oS = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage)
		' Unchecking clears the pass's stage recirculation and zeroes the current stage, then also
		' zeroes stage 1's recycle flow and its flag for pass 1 or 2. Checking only enables entry;
		' the flow is stored when txtPass1ConcFlow loses focus.
		If chkRecirc1.Checked = False Then
			If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).StageRecirc = True Then
				oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).StageRecirc = False
			End If
			
			'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
			txtPass1ConcFlow.Enabled = False
			
			shwStageRecirculation(oS, False)
				
			'Pass 1: reset the recycle stream flow of stage 1
			'and set bP1C_P1F to False
			'***************************
			If cState.nCurrentPass = 1 Then
				oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).Stages.Item(1).RecircleStream.Flow.Value = 0#
				cState.bP1C_P1F = False
			End If
			
			'Pass 2: reset the recycle stream flow of stage 1
			'and set bP2C_P2F to False
			'***************************
			If cState.nCurrentPass = 2 Then
				oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(2).Stages.Item(1).RecircleStream.Flow.Value = 0#
				cState.bP2C_P2F = False
			End If
			
			' bDraw is set before every DrawConfiguration call in this file.
			cState.bDraw = True
			DrawConfiguration("chkRecirc1_Click")
		Else
			If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).StageRecirc = False Then
				oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).StageRecirc = True
			End If
			
			'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
			lblPass1ConcFlowUnit.Enabled = True
			
			'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
			txtPass1ConcFlow.Enabled = True
			txtPass1ConcFlow.Focus()
			
			shwStageRecirculation(oS, True)
		End If
		
		Exit Sub
		
Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:chkRecirc1_Click")
	End Sub
	
	Private Sub chkRecirc2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkRecirc2.Click
		'PURPOSE: If the recirc2 checkbox is cleared, the pass recirculation is removed:
		' the side stream and the recirc option of pass 1 are set to 0.
		' If it is checked, the pass recycle flow can be entered.
		' INPUT: None (access to module level variables)
		' OUTPUT: None (access to module level variables)
		' CALLED BY: VB framework event:chkRecirc2_Click
		
		
		On Error GoTo Err_Renamed
		
		If chkRecirc2.Checked = False Then
			
			'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
			txtPass2ConcFlow.Enabled = False
			btnSetMaxPassRecycle.Enabled = False
			
			' Clearing always targets pass 1's side stream and option. UpdateRecirc2 then runs
			' with "0" in the box and so also zeroes the current pass's side stream.
			oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).SideStream = 0.0#
			oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).RecircOption = 0
			txtPass2ConcFlow.Text = CStr(0)
			UpdateRecirc2()
		Else
			
			'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
			txtPass2ConcFlow.Enabled = True
			txtPass2ConcFlow.Focus()
			btnSetMaxPassRecycle.Enabled = True
			
			cState.bP2C_P1F = True
			
		End If
		
		Exit Sub

Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:chkRecirc2_Click")
	End Sub
	
	''' <summary>
	''' Reads the pass recycle flow from txtPass2ConcFlow, clamps it to CalcRecircleFlow and stores
	''' it as the current pass's side stream, with RecircOption 2 when it is above 0 and 0
	''' otherwise.
	''' </summary>
	Private Sub UpdateRecirc2()
		'PURPOSE: Checks the pass recycle flow entered for the current pass against
		' the maximum recycle flow and updates the pass objects and the drawing.

		Dim d As Double
		Dim N As Short
		Dim s_2 As String
		Dim dMaxConc As Double
		
		On Error GoTo Err_Renamed
		
		N = cState.nCurrentPass
		s_2 = txtPass2ConcFlow.Text
		If IsNumeric(s_2) Then
			' CalcRecircleFlow is the upper limit. For example, with a limit of 10 an entry of 12
			' is replaced by 10 and the Max button is disabled because the maximum is already in
			' use.
			dMaxConc = CalcRecircleFlow
			
			If dMaxConc < CDbl(s_2) Then 
				txtPass2ConcFlow.Text = getFormatedNum(dMaxConc)
				btnSetMaxPassRecycle.Enabled = False
			Else
				dMaxConc = CDbl(s_2)
				btnSetMaxPassRecycle.Enabled = True
			End If
			
			'assign value of pass recycle; if flow > 0 then display values
			oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).SideStream = dMaxConc
			
			If dMaxConc > 0 Then
				oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).RecircOption = 2
				ShwPassRecirculation(True, N, "frmMain:UpdateRecirc2")
				cState.bP2C_P1F = True
				
			Else
				oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).RecircOption = 0
				ShwPassRecirculation(False, N, "frmMain:UpdateRecirc2")
				cState.bP2C_P1F = False
				
				'if user sets flow to zero
				'then we will delete the max pass recycle flow
				'and empty the box so we will not have an issue that
				'the % of recycle flow rate % and max pass recycle flow will still display
				'if the user later selects not to include recirculation
				'When the value is zero must empty the box
				If s_2 = "0" Then
					txtPass2ConcFlow.Text = sNone 'blank is interpreted as "no recycle exists".
				End If
				
			End If
			
			' Conc_Ratio is set only for pass 1, as side stream divided by pass feed flow; for
			' example, 5 / 50 gives 0.1. It is skipped when feed flow is 0 to avoid dividing by
			' zero.
			If N = 1 Then
				d = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).feed_stream.Flow.Value
				If d > 0 Then
					d = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).SideStream / d
					oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).Conc_Ratio = d
				End If
			ElseIf N = 2 Then
			End If
			
		ElseIf s_2 > "" Then
			txtPass2ConcFlow.Text = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(N).SideStream
		End If
		
		cState.bDraw = True
		DrawConfiguration("frmMain:UpdateRecirc2")
		
		Exit Sub

Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:UpdateRecirc2")
	End Sub
	
	''' <summary>
	''' With shw False, the stage's recycle flow, ratio and source are zeroed in the model. With shw
	''' True, the stored flow is only displayed and nothing is written.
	''' </summary>
	Private Sub shwStageRecirculation(ByRef oS As cStage, ByVal shw As Boolean)

		If shw = False Then
			'PURPOSE: This function is called to clear the stage recirculation information.
			' If the user specifies not to execute recirculation then the stage
			' recirculation flow and ratio are set to zero.
			' INPUT: oS - stage object
			'          shw - boolean flag with recirc configuration: TRUE shows recirc info otherwise clears information
			' OUTPUT: Stage object
			
			txtPass1ConcFlow.Text = "0"
			oS.RecircleStream.Flow.Value = 0
			oS.RecircleRatio = 0
			oS.RecircleFrom = 0
		Else
			'******************************************************************************
			'When shw is True, the recirculation configuration information is displayed in
			' the UI.
			'******************************************************************************
			txtPass1ConcFlow.Text = CStr(IIf(oS.RecircleStream.Flow.Value > 0, getFormatedNum(oS.RecircleStream.Flow.Value), "0"))
		End If
	End Sub
	
	
	''' <summary>
	''' Stores the stage recycle flow typed in txtPass1ConcFlow for the current stage and sets the
	''' pass 1 or pass 2 stage recycle flag to match.
	''' </summary>
	Private Sub UpdateRecirc1()
		Dim nStageNum As Short
		Dim nPassNum As Short
		Dim nCaseNum As Short
		Dim sFlow As String
		
		Dim dFeedPlusMax As Double
		
		nPassNum = cState.nCurrentPass
		nStageNum = cState.nCurrentStage
		nCaseNum = cState.nCurrentCase
		
		On Error GoTo Err_Renamed
		
		sFlow = txtPass1ConcFlow.Text
		If IsNumeric(sFlow) Then
			dFeedPlusMax = oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).feed_stream.Flow.Value + oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).SideStream - oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).permeate_stream.Flow.Value
			' A negative flow only returns focus to the box and stores nothing. Zero clears the
			' stage recycle flow, its source and its ratio and blanks the box. Both paths still
			' redraw.
			If CDbl(sFlow) <= 0 Then
				
				'a negative value is not accepted - return to the box
				If CDbl(sFlow) < 0 Then
					txtPass1ConcFlow.Focus()
				Else
					'allow and set recycle to 0
					oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleStream.Flow.Value = 0
					txtPass1ConcFlow.Text = sNone
					oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleFrom = 0
					oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleRatio = 0
					If nPassNum = 1 Then cState.bP1C_P1F = False
					If nPassNum = 2 Then cState.bP2C_P2F = False
				End If
			Else
				'Stage level recirculation
				'Note: the RecircleRatio = % of flow recirculated and is used in the calc engine
				'STAGE RECIRCULATION
				oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleStream.Flow.Value = CDbl(sFlow)
				If nPassNum = 1 Then cState.bP1C_P1F = True
				If nPassNum = 2 Then cState.bP2C_P2F = True
				' The recycle is always taken from the last stage of the pass, so RecircleFrom is
				' the stage count.
				oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleFrom = oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Count
				
				oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleRatio = RecycleRatio
				
			End If
		Else
			oProject.Item(nCaseNum).RO_System.Passes.Item(nPassNum).Stages.Item(nStageNum).RecircleStream.Flow.Value = 0
			txtPass1ConcFlow.Text = sNone
		End If
			
		cState.bDraw = True
		DrawConfiguration("frmMain:Recirc1")

		Exit Sub
		
Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:UpdateRecirc1")
	End Sub
	
	''' <summary>
	''' Returns 1 / (1 - recovery) only when recovery is above 0 and below 0.99. For example, a
	''' recovery of 0.75 gives 4. Any other recovery returns 0.
	''' </summary>
	Private Function RecycleRatio() As Double
		Dim dRecovery As Double
		
		dRecovery = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Recovery
		If dRecovery > 0 AndAlso oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Recovery < 0.99 Then
			RecycleRatio = 1 / (1 - dRecovery)
		End If
	End Function
	
	Private Sub txtPass1ConcFlow_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPass1ConcFlow.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		If KeyAscii = 13 Then
			System.Windows.Forms.SendKeys.Send("{TAB}")
		End If
	End Sub
	
	Private Sub txtPass1ConcFlow_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPass1ConcFlow.Leave
		UpdateRecirc1()
	End Sub
	
	Private Sub chkBlendPerm_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBlendPerm.Click
		' Checking only enables entry; the blend is stored when txtBlendPermFlow loses focus.
		' Unchecking takes a blend that is on out of the feed and permeate.
		If chkBlendPerm.Checked Then
			txtBlendPermFlow.Enabled = True
			txtBlendPermFlow.Focus()
		ElseIf oProject.Item(cState.nCurrentCase).RO_System.bBlendPermeate Then
			ResetUI()
			cState.bDraw = True
			DrawConfiguration("frmMain:chkBlendPerm_Click")
		End If
	End Sub
	
	Private Sub txtBlendPermFlow_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtBlendPermFlow.KeyPress
		If Asc(eventArgs.KeyChar) = 13 Then
			System.Windows.Forms.SendKeys.Send("{TAB}")
		End If
	End Sub
	
	Private Sub txtBlendPermFlow_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBlendPermFlow.Leave
		' A flow typed with the box checked turns the blend on, or changes the blend that is on.
		' Text that is not a number stores nothing.
		If chkBlendPerm.Checked And IsNumeric(txtBlendPermFlow.Text) Then
			If oProject.Item(cState.nCurrentCase).RO_System.bBlendPermeate Then
				ChangeBlendFlow(m_Blend.Change, CDbl(txtBlendPermFlow.Text))
			Else
				oProject.Item(cState.nCurrentCase).RO_System.bBlendPermeate = True
				' The flow is typed in the unit of the system flows, which a run converts it from.
				oProject.Item(cState.nCurrentCase).RO_System.BlendPermeateFlow.Unit_Index = oProject.Item(cState.nCurrentCase).RO_System.permeate_stream.Flow.Unit_Index
				ChangeBlendFlow(m_Blend.Enable, CDbl(txtBlendPermFlow.Text))
			End If
			cState.bDraw = True
			DrawConfiguration("frmMain:txtBlendPermFlow_Leave")
		End If
	End Sub
	
	Private Sub txtPass2ConcFlow_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPass2ConcFlow.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		
		If KeyAscii = 13 Then
			System.Windows.Forms.SendKeys.Send("{TAB}")
		End If
	End Sub
	
	Private Sub txtPass2ConcFlow_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPass2ConcFlow.Leave
		UpdateRecirc2()
	End Sub
	
	Private Sub btnSetMaxPassRecycle_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSetMaxPassRecycle.Click
		'*****************************************
		'PURPOSE: This function sets the max recirculation for 2 pass projects only
		'INPUT: none
		'OUTPUT: none
		'CALLED BY: btnSetMaxPassRecycle (commandbutton)
		'******************************************
		
		Dim MaxPassFlow As Double
		
		On Error GoTo Err_Renamed
		
		'get current pass
		'get position of previous pass concentrate stream
		'get value of pass concentrate stream and display in UI
		'
		MaxPassFlow = CalcRecircleFlow
		'assign it to the current pass flow to recycle
		txtPass2ConcFlow.Text = getFormatedNum(MaxPassFlow)
		' Always writes pass 1's side stream, whichever pass is current.
		oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).SideStream = MaxPassFlow
		oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(1).RecircOption = 2
		btnSetMaxPassRecycle.Enabled = False
		
		ShwPassRecirculation(True, 1, "frmMain:CommandSetMaxPassRecycle_Click")
		cState.bDraw = True
		DrawConfiguration("frmMain:btnSetMaxPassRecycle_Click")



		Exit Sub
		
Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:btnSetMaxPassRecycle_Click")
	End Sub
	
	Private Sub cboStageInPass_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboStageInPass.Click
		bDirectClickOnStageCombo = True
	End Sub
	
	Private Sub cboStageInPass_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboStageInPass.SelectedIndexChanged
		Dim i, l As Short
		Dim j As Short
		Dim m As Integer
		Dim N As Integer
		Dim go_Pass As cSystemPass
		Dim sControlId As String
		
		On Error GoTo Err_Renamed
		
		' Index changes raised while the form is still loading are ignored.
		If Not bFormLoaded Then Exit Sub
		
		' Recolouring happens only after a real click on the combo. Index changes made from code
		' leave the panel colours alone, and the flag is cleared here so the next programmatic
		' change is not mistaken for a click.
		If bDirectClickOnStageCombo Then
			'user clicked on combo to change to new stage
			j = cboStageInPass.SelectedIndex + 1
			
			'Set control ID
			
			sControlId = "P" & CStr(cState.nCurrentPass) & "S" & CStr(j)
			
			' Two passes in this order: first every control named P1* or P2* is reset to the
			' inactive colour, then only the one named P<pass>S<stage> (for example "P2S3") is
			' highlighted. Highlighting first would be wiped out by the reset.
			For i = 0 To Panel1.Controls.Count - 1
				If Panel1.Controls.Item(i).Name.StartsWith("P1") Or Panel1.Controls.Item(i).Name.StartsWith("P2") Then
					Panel1.Controls.Item(i).BackColor = cState.rgbInActiveColor
				End If
			Next 
			For i = 0 To Panel1.Controls.Count - 1
				If Panel1.Controls.Item(i).Name = sControlId Then
					Panel1.Controls.Item(i).BackColor = cState.rgbActiveColor
				End If
			Next 
			bDirectClickOnStageCombo = False
		End If
		
		i = cboStageInPass.SelectedIndex
		' A SelectedIndex of -1 (nothing selected) keeps the previous current stage.
		If i > -1 Then
			cState.nCurrentStage = i + 1
		End If
		
		go_Pass = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass)
		
		'Pass object ID
		N = go_Pass.ID
		
		' Labels are rewritten only for zh-CN and en-US. Under any other culture the group titles
		' and the feed pressure label keep their previous text.
		If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
			sControlId = "#" & CStr(cState.nCurrentStage) & rm.GetString("StagePassConfigA")
			sControlId = sControlId & "#" & CStr(cState.nCurrentPass) & rm.GetString("StagePassConfigB")
			grpStageConfig.Text = sControlId
			grpPassConfig.Text = rm.GetString("PassConfigNum") & "#" & CStr(cState.nCurrentPass)
			If cState.nCurrentStage = 1 Then
				CfgFeedPonScreen(cState.nCurrentPass)
				lblFeedPress.Text = rm.GetString("FeedPressure")
			Else
				lblFeedPress.Text = rm.GetString("Boost")
			End If
			
			lblRecirc2.Text = rm.GetString("P2ConcP1Feed")
		End If
		If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
			grpStageConfig.Text = "Configuration for Stage " & CStr(cState.nCurrentStage) & " in Pass " & CStr(cState.nCurrentPass)
			grpPassConfig.Text = "Configuration for Pass " & CStr(cState.nCurrentPass)
			If cState.nCurrentStage = 1 Then
				CfgFeedPonScreen(cState.nCurrentPass)
				lblFeedPress.Text = "Feed Pressure:"
			Else
				lblFeedPress.Text = "Boost:"
			End If
		End If
		
		If cState.nCurrentStage = 1 And cState.nCurrentPass = 1 Then
			UpdateFeedPressureControls(True)
			Call UpdateBoostControls(False)
		ElseIf cState.nCurrentStage = 1 And cState.nCurrentPass = 2 Then
			UpdateBoostControls(True)
			' For stage 1 of pass 2, feed pressure can be edited only while the boost combo reads
			' "Spec".
			If cboBoost.Text = "Spec" Then
				UpdateFeedPressureControls(True)
			Else
				UpdateFeedPressureControls(False)
			End If
		Else
			UpdateFeedPressureControls(True)
			UpdateBoostControls(False)
		End If
		
		' For two-pass systems, the blend, recycle and feed pressure controls are enabled by pass
		' and stage. Pass recycle entry is open only in pass 1.
		If cState.nPasses = 2 Then
			'--------------------------------
			If cState.nCurrentStage = 1 And cState.nCurrentPass = 1 Then
				chkBlendPerm.Enabled = False
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtBlendPermFlow.Enabled = False
				chkRecirc1.Enabled = True
				If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
					lblRecirc1.Text = rm.GetString("P1ConcP1Feed")
				Else
					lblRecirc1.Text = "Pass 1 Conc to Pass 1 Feed"
				End If
				
				chkRecirc2.Enabled = True
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtPass2ConcFlow.Enabled = True
				txtFeedPress.Enabled = True
			End If
			If cState.nCurrentStage > 1 And cState.nCurrentPass = 1 Then
				chkBlendPerm.Enabled = False
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtBlendPermFlow.Enabled = False
				chkRecirc1.Enabled = False
				chkRecirc2.Enabled = True
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtPass2ConcFlow.Enabled = True
				txtFeedPress.Enabled = True
			End If
			
			If cState.nCurrentStage = 1 And cState.nCurrentPass = 2 Then
				chkRecirc1.Enabled = True
				' Setting Checked from code does not raise Click, so chkRecirc1_Click does not run
				' and the stored recycle flow is not cleared here.
				If oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(2).Stages.Item(1).RecircleStream.Flow.Value > 0 Then
					chkRecirc1.Checked = True
				Else
					chkRecirc1.Checked = False
				End If

				If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
					lblRecirc1.Text = rm.GetString("P2ConcP2Feed")
				Else
					lblRecirc1.Text = "Pass 2 Conc to Pass 2 Feed"
				End If
				
				chkRecirc2.Enabled = False
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtPass2ConcFlow.Enabled = False
				txtFeedPress.Enabled = False
			End If
			If cState.nCurrentStage > 1 And cState.nCurrentPass = 2 Then
				chkRecirc1.Enabled = False
				chkRecirc2.Enabled = False
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtPass2ConcFlow.Enabled = False
				txtFeedPress.Enabled = True
			End If
			
		Else 'for single pass systems
			If cState.nCurrentStage = 1 Then
				chkRecirc1.Enabled = True
				If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
					lblRecirc1.Text = rm.GetString("P1ConcP1Feed")
				Else
					lblRecirc1.Text = "Pass 1 Conc to Pass 1 Feed"
				End If
				chkRecirc2.Enabled = False
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtPass2ConcFlow.Enabled = False
				txtFeedPress.Enabled = True
			End If
			If cState.nCurrentStage > 1 Then
				chkRecirc1.Enabled = False
				chkRecirc2.Enabled = False
				'VB6 UPGRADE NOTE: ENABLE property is enabled instead (Visible)
				txtPass2ConcFlow.Enabled = False
				txtFeedPress.Enabled = True
			End If
		End If
		
		'------------------------------------------------------
		'Call Processes to display pressure vessels in pass and
		'initialize the number of PV and Elements in the stage
		'when a stage is selected from the stage combo.
		'------------------------------------------------------
		
		l = 12
		DisplayPVStagesinPass(go_Pass, l, cState.nCurrentStage, m, "cboStageInPass_SelectedIndexChanged")
		
		j = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).Num_PVs
		
		'---------------------------------------------
		'Assign PV value if found in the stage object
		'---------------------------------------------
		If j = 0 Then j = 1
		
		txtNumPV.Text = CStr(j)
		
		' The element count is read from vessel "1" only, the same single-vessel view that
		' AssignFoulingFactor uses.
		j = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).PressureVessels.Item(CStr(1)).Elements.Count
		
		If j = 0 Then j = 1
		txtNumElements.Text = CStr(j)
		
		
		CheckHybridState()
		
		UpdateSmartStageInfo("cboStageInPass")
		
		Exit Sub
		
Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:cboStageInPass_SelectedIndexChanged")
	End Sub
	
	Private Sub CheckHybridState()
		' Enables the hybrid checkbox only when this stage and the one before it match in vessel
		' count, back pressure and booster pressure. For stage 1 the enabled state is left as it
		' was. Whether the box is checked then decides the feed pressure, back pressure and vessel
		' controls. This runs after the caller's stage-based enabling, so its feed-pressure
		' setting is the one that stands.
		Dim Num_PVs(2) As Integer
		Dim BackPressure(2) As Double
		Dim Boost(2) As Double
		On Error GoTo Err_Renamed
		
		If cState.nCurrentStage > 1 Then
			Num_PVs(0) = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage - 1).Num_PVs
			Num_PVs(1) = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).Num_PVs
			
			BackPressure(0) = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage - 1).BackPressure.Value
			BackPressure(1) = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).BackPressure.Value
			
			Boost(0) = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage - 1).BoosterPump.Pressure.Value
			Boost(1) = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage).BoosterPump.Pressure.Value
			
			If Num_PVs(0) <> Num_PVs(1) Or BackPressure(0) <> BackPressure(1) Or Boost(0) <> Boost(1) Then
				chkHybrid.Enabled = False
			Else
				chkHybrid.Enabled = True
			End If
		End If
		
		If chkHybrid.Checked Then
			'if hybrid, feed pressure, back pressure and PV controls are disabled
			UpdateFeedPressureControls(False)
			UpdateBackPressureControls(False)
			UpdatePVControls(False)
		Else
			UpdateFeedPressureControls(True)
			UpdateBackPressureControls(True)
			UpdatePVControls(True)
		End If
		'****************************************************************************************************
		Exit Sub
		
Err_Renamed: 
		RosaMain.EH.LogError(Err, "frmMain:CheckHybridState")
	End Sub
End Class
