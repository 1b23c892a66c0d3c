' Part of the main form that returns the project to a one-case, one-pass starting state, moves
' blend and pass flows while keeping pass, system and recovery figures consistent, and shows the
' selected pass in the configuration controls. ChangeBlendFlow either shifts system feed and
' permeate directly on one pass or hands a new pass 1 permeate to ChangePassFlow. ChangePassFlow
' updates the other pass, system feed, permeate, recovery and pump set points, then calls
' DisplayPassData and DrawConfiguration. DisplayPassData fills the controls and ends with
' UpdateElementsList, DrawConfiguration and FinalRecircControlsState. All of them read the current
' case, pass and stage from cState and the case from oProject, keyed by the case number as a
' string, and they log errors through EH.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmNewMain
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Resets cState to case, pass and stage 1 with all recirc and special-element flags off,
    ''' rebuilds oProject through NewProject, and then refreshes the lists and controls. Everything
    ''' after NewProject expects case "1" to exist.
    ''' </summary>
    Private Sub ResetProject()
        ' Any failure jumps to bad, which logs it and skips every remaining reset step, so a
        ' partial reset is possible.
        On Error GoTo bad

        cState.nCurrentStage = 1
        cState.nPasses = 1
        cState.nStagesInCurrentPass = 1
        cState.nCurrentCase = 1
        cState.nCurrentPass = 1
        cState.bSpecialElements = False
        cState.bSpecialElementsFromFile = False
        cState.bP1C_P1F = False
        cState.bP2C_P1F = False
        cState.bP2C_P2F = False

        oProject = Nothing
        NewProject()
        UpdateWaterTypeList("ResetProject")
        FillElementTypes(1, "frmMain:Reset")
        UpdateElementsList("Reset")
        txtProjectInfo.Text = ""
        txtDesignNotes.Text = ""

        mblnEnableScaling = False
        chkEnterSolutes.Checked = False
        chkBlendPerm.Checked = False
        chkRecirc1.Checked = False
        chkRecirc2.Checked = False
        lblMsg.Text = ""

        ' Needs NewProject to have created case "1". If it has not, the error handler skips the
        ' case list, tab, message and radio button resets below.
        oProject.Item(CStr(1)).EnterIons = False
        udFeedStreams.Value = 1
        udFeedStreams.Enabled = False
        ' The case combo is rebuilt to the single entry "1" only when it lists more than one case.
        ' With zero or one item it is left as it is.
        If cboCase.Items.Count > 1 Then
            cboCase.SelectedIndex = -1
            cboCase.Items.Clear()
            cboCase.Items.Add("1")
            cboCase.SelectedIndex = 0
        End If
        UpdateTemperatures("Reset")
        TabControl1.SelectedTab = TabPage1
        btnAddCase.Enabled = True
        mnuSaveProject.Enabled = True
        ToolStripStatusLabel3.Text = "Ready..."

        Dim a As Integer
        ' The loop bounds are fixed when the loop starts, and each pass removes the first item of
        ' the 1-based collection. With 3 messages, item 1 is removed three times and the list ends
        ' empty.
        For a = 1 To EH.colMsg.Count
            EH.colMsg.Remove(1)
        Next
        CaseBar.Visible = False
        rbCase1.Visible = False
        rbCase2.Visible = False
        rbCase3.Visible = False
        rbCase4.Visible = False
        rbCase5.Visible = False
        rbCase6.Visible = False
        rbCase7.Visible = False
        rbCase8.Visible = False
        rbCase9.Visible = False
        lblCase2.Visible = False
        ' nUnitIndex is 1-based and is not reset above, so the chosen unit system survives a
        ' reset. A value of 2 selects combo index 1.
        cboUnits.SelectedIndex = cState.nUnitIndex - 1
        Exit Sub

bad:
        EH.LogError(Err, "frmMain:ResetProject")
    End Sub
    ''' <summary>
    ''' Turns blending off in both the check box and the current case. The flag is cleared before
    ''' ChangeBlendFlow runs, so on several passes ChangePassFlow treats the blend as 0 while the
    ''' Disable delta removes the old blend flow.
    ''' </summary>
    Private Sub ResetUI()
        chkBlendPerm.Checked = False
        oProject.Item(CStr(cState.nCurrentCase)).RO_System.bBlendPermeate = False
        ChangeBlendFlow(m_Blend.Disable, 0)
    End Sub
    ''' <summary>
    ''' Works out a flow delta from the stored blend flow and pushes it into the flows. If the
    ''' current blend is 10, Change to 15 gives +5, Disable gives -10, and Enable uses NewBlend as
    ''' the whole delta.
    ''' </summary>
    Private Sub ChangeBlendFlow(ByRef Opt As m_Blend, ByVal NewBlend As Double)
        On Error GoTo bad

        Dim dblNewF As Double
        Dim dblChange As Double
        Dim lngNumPasses As Integer
        Dim dblCurrentBlend As Double
        lngNumPasses = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Count
        dblCurrentBlend = oProject.Item(CStr(cState.nCurrentCase)).RO_System.BlendPermeateFlow.Value
        Select Case Opt
            Case m_Blend.Enable
                dblChange = NewBlend
            Case m_Blend.Disable
                dblChange = -dblCurrentBlend
            Case m_Blend.Change
                dblChange = NewBlend - dblCurrentBlend
        End Select
        ' Disable only blanks the text box and leaves BlendPermeateFlow.Value as it was. Enable
        ' and Change store NewBlend before the flows are adjusted.
        If Opt = m_Blend.Disable Then
            txtBlendPermFlow.Text = " "
        Else
            oProject.Item(CStr(cState.nCurrentCase)).RO_System.BlendPermeateFlow.Value = NewBlend
            txtBlendPermFlow.Text = getFormatedNum(oProject.Item(CStr(cState.nCurrentCase)).RO_System.BlendPermeateFlow.Value)
        End If


        ' On one pass the blend adds straight to system feed and permeate. Feed 100 and permeate
        ' 75 with a +5 delta become 105 and 80, and recovery is reset to 80 / 105, about 0.762.
        If lngNumPasses = 1 Then
            'Change system feed flow
            dblNewF = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Flow.Value + dblChange
            Call ChangeSystemFeed(dblNewF, "ChangeBlendFlow")

            'Change system perm flow
            dblNewF = oProject.Item(CStr(cState.nCurrentCase)).RO_System.permeate_stream.Flow.Value + dblChange
            Call ChangeSystemPerm(dblNewF, "frmMain:ChangeBlendFlow")

            'reset system recovery
            dblNewF = oProject.Item(CStr(cState.nCurrentCase)).RO_System.permeate_stream.Flow.Value / oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Flow.Value
            oProject.Item(CStr(cState.nCurrentCase)).RO_System.Recovery = dblNewF
            Call UpdateSystemValues()
        Else
            ' On several passes the OrderFlux, OrderRec and OrderFeed entries are set to 1, 2 and
            ' 3 before pass 1 permeate is raised by the delta. ChangePassFlow then carries the
            ' change on to pass 2 and to the system totals.
            OrderFlux(0) = 1
            OrderRec(0) = 2
            OrderFeed(0) = 3
            dblNewF = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(1).permeate_stream.Flow.Value + dblChange
            ChangePassFlow(1, dblNewF, m_PassOpt.Perm, "ChangeBlendFlow")
        End If


        Exit Sub

bad:
        EH.LogError(Err, "frmMain:ChangeBlendFlow")
    End Sub

    ''' <summary>
    ''' Sets one pass flow of the current case according to iOpt, keeps a two-pass case in step, and
    ''' then recomputes the system feed, permeate, recovery, recirc ratios and pump set points. The
    ''' result is set to True at the start and is not changed afterwards, including when an error is
    ''' logged.
    ''' </summary>
    Private Function ChangePassFlow(ByVal lngPassNum As Integer, _
    ByVal dblF As Double, ByVal iOpt As m_PassOpt, _
    ByVal sFrom As String) As Boolean

        On Error GoTo bad

        Dim bln As Boolean
        Dim dblConc As Double
        Dim dblRe As Double
        Dim dblRecircFlow As Double
        Dim dblNewF As Double
        Dim b As Double
        Dim i As Short
        Dim lngNumPasses As Integer
        ChangePassFlow = True
        ' bln is never cleared, so the system recompute block below runs on every call that gets
        ' that far.
        bln = True
        lngNumPasses = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Count
        'Change pass flow of lngPassNum
        Call ModifyPassFlow(iOpt, oProject(CStr(cState.nCurrentCase)).RO_System.Passes(lngPassNum), dblF, _
           "ChangePassFlowA", True)
        ' Only a two-pass case is kept in step here. Changing pass 1 sets pass 2 feed to pass 1
        ' permeate minus the system blend flow and its permeate split (80 - 10 gives 70). Changing
        ' pass 2 sets the pass 1 total to pass 2 feed plus the blend flow (and the split).
        If lngNumPasses = 2 Then

            'get System level blend that if passed to the ModifyPassFlow Sub
            'will set the proper pass 2 flow for the current Passfed
            If oProject.Item(CStr(cState.nCurrentCase)).RO_System.bBlendPermeate Then
                dblNewF = oProject.Item(CStr(cState.nCurrentCase)).RO_System.BlendPermeateFlow.Value
            Else
                dblNewF = 0.0#
            End If
            If lngPassNum = 1 Then
                'change flow of pass2.
                Call ModifyPassFlow(m_PassOpt.Feed, oProject(CStr(cState.nCurrentCase)).RO_System.Passes(2), oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).permeate_stream.Flow.Value - dblNewF - oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).PermeateSplitFlow.Value, "ChangePassFlowB", False)
            Else
                Call ModifyPassFlow(m_PassOpt.Total, oProject(CStr(cState.nCurrentCase)).RO_System.Passes(1), oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).feed_stream.Flow.Value + dblNewF, "ChangePassFlowC", False)
            End If
        End If

        ' The text boxes are refreshed only when the changed pass is the one on screen.
        ' DisplayPassData later redraws the current pass in any case.
        If lngPassNum = cState.nCurrentPass Then
            txtConfigPermFlow.Text = getFormatedNum(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).permeate_stream.Flow.Value)
            txtConfigFeedFlow.Text = getFormatedNum(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).feed_stream.Flow.Value)
            txtConfigRecovery.Text = getFormatedNum(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).Recovery * 100)
        End If

        ' Checks the recovery of the displayed pass, not necessarily of lngPassNum. A value over
        ' 100% only raises a message box and processing continues.
        If oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(cState.nCurrentPass).Recovery * 100 > 100 Then
            MessageBox.Show("Recovery > 100%", "ChangePassFlow", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        If bln Then
            'when stages have recirc ratio and we change system flow
            'recirc ratio for all stages that are recirclating
            'and is less than one stays at the starting ratio.  In other
            'words if pass is 50% recovery and we change the system
            'flow so the stages recoveries increase, the recirc ratio
            'for the stage will decrease and will be proportional
            'to the decrease of recirc streams flow of the stage.
            For i = 1 To oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngNumPasses).Stages.Count
                If oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngNumPasses).Stages.Item(CStr(i)).RecircleStream.Flow.Value > 0 And _
                oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).Recovery < 1 Then
                    oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngNumPasses).Stages.Item(CStr(i)).RecircleRatio = 1 / (1 - oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).Recovery)
                End If
            Next

            ' When pass 1 uses recirc option 2, the recirculated flow from CalcRecircleFlow caps
            ' the stored side stream and is subtracted from the system feed. Pass 1 feed 120 with
            ' 20 recirculated and no blend gives a system feed of 100.
            If oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(1).RecircOption = 2 Then
                dblRecircFlow = CalcRecircleFlow()
                If dblRecircFlow < oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(1).SideStream Then
                    oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(1).SideStream = dblRecircFlow
                    txtPass2ConcFlow.Text = getFormatedNum(dblRecircFlow)
                End If
                b = dblRecircFlow
            Else
                b = 0
            End If

            ' The blend flow adds to the system feed only on a one-pass system, but it adds to the
            ' system permeate below whenever blending is on.
            If oProject.Item(CStr(cState.nCurrentCase)).RO_System.bBlendPermeate And lngNumPasses = 1 Then
                dblNewF = oProject.Item(CStr(cState.nCurrentCase)).RO_System.BlendPermeateFlow.Value
            Else
                dblNewF = 0.0#
            End If
            ChangeSystemFeed(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(1).feed_stream.Flow.Value + dblNewF - b, "ChangePassFlow")

            'calc new system permeate 
            If oProject.Item(CStr(cState.nCurrentCase)).RO_System.bBlendPermeate Then
                dblNewF = oProject.Item(CStr(cState.nCurrentCase)).RO_System.BlendPermeateFlow.Value
            Else
                dblNewF = 0.0#
            End If

            ' The system permeate is the last pass's permeate plus the permeate split, whichever pass changed.
            dblRe = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngNumPasses).permeate_stream.Flow.Value + oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(1).PermeateSplitFlow.Value
            ChangeSystemPerm(dblRe + dblNewF, "frmMain:ChangePassFlow")

            'reset system value.
            If oProject.Item(CStr(cState.nCurrentCase)).RO_System.feed_stream.Flow.Value > 0 Then dblConc = oProject.Item(CStr(cState.nCurrentCase)).RO_System.permeate_stream.Flow.Value / oProject.Item(CStr(cState.nCurrentCase)).RO_System.feed_stream.Flow.Value
            oProject.Item(CStr(cState.nCurrentCase)).RO_System.Recovery = dblConc
            Call UpdateSystemValues()
            ' ScalingRecovery is taken from the changed pass only while pass 1 is on screen.
            If cState.nCurrentPass = 1 Then
                oProject.Item(CStr(cState.nCurrentCase)).ScalingRecovery = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(lngPassNum).Recovery
            End If
            ' Pump set points are recomputed for every pass only after all the flows above are
            ' final.
            For i = 1 To oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Count
                oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(i).CalcPumpSetPoint()
            Next
        End If
        Call DisplayPassData(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes(cState.nCurrentPass), "frmMain:ChangePassFlow")
        Call DrawConfiguration("frmMain:ChangePassFlow")

        Exit Function
bad:

        EH.LogError(Err, "frmMain:ChangePassFlow")
        Exit Function


    End Function

    ''' <summary>
    ''' Creates the drawing object on first use and draws the current case only when cState.bDraw is
    ''' set. The flag is then cleared, so later calls skip drawing until something sets it again.
    ''' The status bar still reports any logged messages.
    ''' </summary>
    Private Sub DrawConfiguration(ByVal sFrom As String)
        On Error GoTo bad

        If oDrawing Is Nothing Then
            oDrawing = New cDrawing
        End If

        If cState.bDraw Then
            oDrawing.DrawSystem(Panel1, oProject.Item(CStr(cState.nCurrentCase)))
        End If
        cState.bDraw = False
        ' The count covers messages logged since the last ResetProject, save or run, which empty the list.
        If EH.colMsg.Count > 0 Then
            ToolStripStatusLabel3.Text = CStr(EH.colMsg.Count) & " error(s) occurred. See log file."
        End If
        Exit Sub
bad:
        EH.LogError(Err, "frmMain:DrawConfiguration")
    End Sub
    ''' <summary>
    ''' Compares each stage's back pressure with stage 1's, not with its neighbour's, and stops at
    ''' the first exact mismatch. A pass with zero or one stage returns True.
    ''' </summary>
    Private Function SameBackP(ByVal oP As cSystemPass) As Boolean
        Dim Val As Integer
        Dim dblBcpBefore As Double
        Dim dblBcp As Double
        SameBackP = True
        For Val = 1 To oP.Stages.Count
            If Val = 1 Then
                dblBcpBefore = oP.Stages.Item(CStr(Val)).BackPressure.Value
            Else
                dblBcp = oP.Stages.Item(CStr(Val)).BackPressure.Value
                If dblBcp <> dblBcpBefore Then
                    SameBackP = False
                    Exit For
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' bBackPress is set when the case has more than one pass. It then makes the degas and dosing
    ''' controls show pass 2's side feed data, both on pass 2 and on pass 1. If oPass is Nothing,
    ''' only the control enabling, element list, drawing and recirc states are refreshed.
    ''' </summary>
    Private Sub DisplayPassData(ByRef oPass As cSystemPass, ByVal sFrom As String)
        'displays first time either current or first/second pass on selecting
        'passes item from Configuration and select number of passes
        'Displays everytime one of the following is re-selected. (passes)
        'lngCurrentPass, Degas Lbl, cbo, txtbox, Degas Opt,
        'Dosing Lbl, cbo, txtbox, SG, Conc, Temp.

        On Error GoTo bad

        Dim bBackPress As Boolean
        Dim p2PctDeg As Single
        Dim p2DegasOpt As Short
        Dim p2PH As Single
        Dim p2Chem As String
        Dim iWaterType As Short

        If oPass IsNot Nothing Then
            With oPass
                mblnSameBackPressure = SameBackP(oPass)
                ShwComboText(cboDosingChem, 0, .SideFeed.Dosing_Chem.RName)

                txtFoulingFactor.Text = Format(.fouling_factor, "0.00")
                ' With more than one pass and a positive pass 2 side stream, that value replaces
                ' the text. It is assigned unformatted and converted implicitly because Option
                ' Strict is off.
                txtPass2ConcFlow.Text = IIf(.SideStream <> 0, getFormatedNum(.SideStream), sNone)
                If cState.nPasses > 1 AndAlso oProject(CStr(cState.nCurrentCase)).RO_System.Passes(2).SideStream > 0 Then
                    txtPass2ConcFlow.Text = oProject(CStr(cState.nCurrentCase)).RO_System.Passes(2).SideStream
                End If
                Call FillStages(.Stages.Count, "DisplayPassData")
                txtConfigFeedFlow.Text = getFormatedNum(.feed_stream.Flow.Value)
                lblCfgFeedFlowUnit.Text = .feed_stream.Flow.Unit
                txtConfigPermFlow.Text = getFormatedNum(.permeate_stream.Flow.Value)
                lblCfgPermFlowUnit.Text = .permeate_stream.Flow.Unit
                lblBlendPermFlowUnit.Text = .permeate_stream.Flow.Unit
                lblPass1ConcFlowUnit.Text = .permeate_stream.Flow.Unit
                lblPass2ConcFlowUnit.Text = .permeate_stream.Flow.Unit
                txtConfigRecovery.Text = getFormatedNum(Math.Round(.Recovery * 100, 2))
                udStagesInPass.Text = CStr(.Stages.Count)

                Dim dblPumpEff As Single
                Dim dblDefPE As Single
                dblPumpEff = CSng(.Pump.Efficiency * 100)
                dblDefPE = 80.0#
                ' Efficiency is stored as a fraction: 0.75 shows "75.0", and 0 shows the default
                ' "80.0".
                txtPumpEff.Text = IIf(.Pump.Efficiency <> 0, dblPumpEff.ToString("#.0"), dblDefPE.ToString("#.0"))

                'enable/disable rsc1 and rsc2
                If .StageRecirc Then
                    txtPass1ConcFlow.Enabled = True
                    lblPass1ConcFlowUnit.Enabled = True
                Else
                    ' Only the text box is disabled here. The unit label keeps whatever enabled
                    ' state it already had.
                    txtPass1ConcFlow.Enabled = False
                End If


                'recirc option stuff for pass2.
                If .RecircOption = 2 Then
                    ShwPassRecirculation(True, oPass.PassNum, "frmMain:DisplayPassData")

                Else
                    ShwPassRecirculation(False, oPass.PassNum, "frmMain:DisplayPassData")
                End If


                ' When either the stored flux or the total area is zero, the area and flux are
                ' recomputed from the permeate flow. Otherwise the stored flux is shown as it is.
                If .Ave_Flux.Value = 0.0# Or .TotalArea.Value = 0.0# Then
                    '-------------CALCS FLUX
                    CalcPassFlux(oPass, True, "frmMain:DisplayPassData")
                Else
                    txtConfigPermFlux.Text = Format(.Ave_Flux.Value, "0.00")
                    lblPermFluxUnit.Text = .Ave_Flux.Unit
                End If
                ' On two or more passes, pass 2's degas figures are read and bBackPress skips the
                ' single-pass degas block below.
                If oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Count > 1 Then
                    p2PctDeg = CSng(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(2).SideFeed.DegasData)
                    p2DegasOpt = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(2).SideFeed.DegasOption
                    bBackPress = True
                End If
                ' Option 0 means no degas, 1 shows a fraction as a percent (0.85 becomes "85.00"),
                ' and 2 shows the raw value with the CO2 pressure button. Any other value leaves
                ' the controls untouched. The GoTo labels route each case to the shared code and
                ' then on to done.
                If Not bBackPress Then
                    Select Case .SideFeed.DegasOption
                        Case 0
                            txtPctDegas.Text = sNone
                            rbNoDegas.Checked = True
                            txtPctDegas.Enabled = False

                        Case 1
                            rbPctCarbonRem.Checked = True
                            txtPctDegas.Enabled = True
                            txtPctDegas.Text = IIf(.SideFeed.DegasData <> 0, Format(.SideFeed.DegasData * 100, "0.00"), sNone)
                        Case 2
                            GoTo third
                        Case Else
                            GoTo done

                    End Select
                    GoTo done
third:
                    txtPctDegas.Text = IIf(.SideFeed.DegasData <> 0, CStr(.SideFeed.DegasData), sNone)
                    rbCO2Press.Checked = True
                    txtPctDegas.Enabled = True
                End If

done:
                ' On pass 2 of a multi-pass case, that pass's own degas settings are shown with
                ' the same mapping as above.
                If bBackPress And .PassNum = 2 Then
                    Select Case .SideFeed.DegasOption
                        Case 0
                            txtPctDegas.Text = sNone
                            rbNoDegas.Checked = True
                            txtPctDegas.Enabled = False
                        Case 1
                            rbPctCarbonRem.Checked = True
                            txtPctDegas.Enabled = True
                            txtPctDegas.Text = IIf(.SideFeed.DegasData <> 0, Format(.SideFeed.DegasData * 100, "0.00"), sNone)
                        Case 2
                            GoTo seventh
                        Case Else
                            GoTo ninth

                    End Select
                    GoTo ninth
seventh:    txtPctDegas.Text = IIf(.SideFeed.DegasData <> 0, CStr(.SideFeed.DegasData), sNone)
                    rbCO2Press.Checked = True
                    txtPctDegas.Enabled = True
                End If

ninth:
                ' On pass 1 of a multi-pass case, pass 2's degas settings are shown. txtPctDegas
                ' is not enabled or disabled here, so it keeps its previous enabled state.
                If bBackPress And .PassNum = 1 Then
                    Select Case p2DegasOpt
                        Case 0
                            txtPctDegas.Text = sNone
                            rbNoDegas.Checked = True
                        Case 1
                            rbPctCarbonRem.Checked = True
                            txtPctDegas.Text = IIf(p2PctDeg <> 0, Format(p2PctDeg * 100, "0.00"), sNone)
                        Case 2
                            GoTo five
                        Case Else : GoTo six
                    End Select
                    GoTo six
five:                txtPctDegas.Text = IIf(p2PctDeg <> 0, CStr(p2PctDeg), sNone)
                    rbCO2Press.Checked = True
six:            End If
            End With

            ' Dosing follows the same rule as degas: with several passes, pass 2's chemical and pH
            ' are shown whichever pass is displayed. FindStringExact returns -1 for a name that is
            ' not listed, which clears the combo selection.
            If oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Count > 1 Then
                p2Chem = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(2).SideFeed.Dosing_Chem.RName
                p2PH = CSng(oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(2).SideFeed.PH)
                bBackPress = True
            End If


            'do not change
            If Not bBackPress And oPass.SideFeed.Dosing_Chem.RName = "" Then
                cboDosingChem.SelectedIndex = cboDosingChem.FindStringExact(sNone)
                txtAdjPh.Text = sNone
            End If


            If Not bBackPress And oPass.SideFeed.Dosing_Chem.RName <> "" Then
                cboDosingChem.SelectedIndex = cboDosingChem.FindStringExact(oPass.SideFeed.Dosing_Chem.RName)
                txtAdjPh.Text = CStr(oPass.SideFeed.PH)
            End If

            If bBackPress And p2Chem = "" Then
                cboDosingChem.SelectedIndex = cboDosingChem.FindStringExact(sNone)
                txtAdjPh.Text = sNone
                'display Dosing of pass 2
            End If
            If bBackPress And p2Chem <> "" Then
                cboDosingChem.SelectedIndex = cboDosingChem.FindStringExact(p2Chem)
                txtAdjPh.Text = CStr(p2PH)
                'display Dosing of pass 2
            End If
        End If
        ' Pass configuration controls are enabled only when there are several passes, and then
        ' disabled again while pass 1 of a multi-pass case is shown.
        If cState.nPasses = 1 Then
            PassConfigControls(False, "DisplayPassData")

        Else
            PassConfigControls(True, "DisplayPassData")

        End If
        If cState.nCurrentPass = 1 And bBackPress Then
            PassConfigControls(False, "DisplayPassData")
        End If
        iWaterType = CShort(oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Water_Type_ID)

        ' For water type IDs 7, 8 and 13, when special elements are off, the element type list is
        ' refilled: with type 1 on pass 2 and with the water type's own ID otherwise.
        If Not cState.bSpecialElements Then
            If iWaterType = 7 Or iWaterType = 8 Or iWaterType = 13 Then
                If cState.nCurrentPass = 2 Then
                    FillElementTypes(1, "frmMain:DisplayPassData (seawater special)")
                Else
                    FillElementTypes(iWaterType, "frmMain:DisplayPassData (seawater special)")
                End If
            End If
        End If
        Call UpdateElementsList("frmMain:DisplayPassData")
        ' nCurrentStage is 1-based and the combo is 0-based, so stage 2 selects index 1.
        cboStageInPass.SelectedIndex = cState.nCurrentStage - 1

        Call DrawConfiguration("frmMain:DisplayPassData")
        ' Runs last, so the recirc and blend control states set there override anything enabled
        ' earlier in this routine.
        Call FinalRecircControlsState()
        Exit Sub

bad:
        EH.LogError(Err, "frmMain:DisplayPassData")
    End Sub
    Private Sub FinalRecircControlsState()
        'Final State of recirc controls
        On Error GoTo bad
        ' The blend row is open on one pass and on pass 2; the pass 1 view of two passes greys it.
        chkBlendPerm.Enabled = True
        txtBlendPermFlow.Enabled = True
        ' On one pass, recirc 2 is always off and recirc 1 is offered only on stage 1. Its check
        ' state comes from bP1C_P1F.
        If cState.nPasses = 1 Then
            chkRecirc2.Enabled = False
            If cState.nCurrentStage > 1 Then
                chkRecirc1.Enabled = False
            Else
                chkRecirc1.Enabled = True
            End If
            chkRecirc1.Checked = cState.bP1C_P1F

            Exit Sub
        End If
        ' With several passes, recirc 1 is offered only on stage 1. It is also disabled when
        ' permeate split is on and recirc 1 is unchecked.
        Select Case cState.nCurrentPass
            Case 1
                'Note: chkRecirc2 not available in pass 2
                chkBlendPerm.Enabled = False
                txtBlendPermFlow.Enabled = False
                chkRecirc2.Enabled = True
                If cState.nCurrentStage > 1 Then
                    chkRecirc1.Enabled = False
                    chkRecirc1.Checked = cState.bP1C_P1F
                    chkRecirc2.Checked = cState.bP2C_P1F
                Else
                    chkRecirc1.Enabled = True
                    chkRecirc1.Checked = cState.bP1C_P1F
                    chkRecirc2.Checked = cState.bP2C_P1F
                End If
                If Not chkRecirc1.Checked Then
                    If cState.bPermeateSplit Then chkRecirc1.Enabled = False
                End If
            ' On pass 2, chkRecirc1.Checked is not set from cState, and chkRecirc2.Checked is set
            ' from bP2C_P2F only on stage 1.
            Case 2
                chkRecirc2.Enabled = False
                If cState.nCurrentStage > 1 Then
                    chkRecirc1.Enabled = False
                Else
                    chkRecirc1.Enabled = True
                    chkRecirc2.Checked = cState.bP2C_P2F
                End If
                If Not chkBlendPerm.Checked Then
                    If cState.bPermeateSplit Then chkBlendPerm.Enabled = False
                End If
                If Not chkRecirc1.Checked Then
                    If cState.bPermeateSplit Then chkRecirc1.Enabled = False
                End If

        End Select
        Exit Sub
bad:
        EH.LogError(Err, "frmMain:FinalRecircControlsState")
    End Sub


    ''' <summary>
    ''' Selects the product name of element 1 in vessel "1" of the current stage. An empty name
    ''' selects the first entry, and a name not in the list gives index -1. A missing case, pass,
    ''' stage or vessel raises an error that is only logged.
    ''' </summary>
    Private Sub UpdateElementsList(ByVal sFrom As String)
        On Error GoTo bad
        Dim s As String
        s = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(CStr(cState.nCurrentStage)).PressureVessels.Item("1").Elements(1).ProdName
        If s <> "" Then
            cboElements.SelectedIndex = cboElements.FindStringExact(s)
        Else
            cboElements.SelectedIndex = 0
        End If
        Exit Sub
bad:
        EH.LogError(Err, "frmMain:" & "UpdateElementsList")
    End Sub
    ''' <summary>
    ''' Flux depends on the pass total area, so the area is recomputed first when asked. sUnit
    ''' starts empty, and its value after CalFlux becomes the stored flux unit and the label text.
    ''' </summary>
    Private Sub CalcPassFlux(ByRef oP As cSystemPass, ByVal blnCalcTotalArea As Boolean, ByVal sFrom As String)
        Dim sUnit As String = ""
        On Error GoTo bad

        If blnCalcTotalArea Then
            Call CalcTotalAreainPass(oP, CType(oProject.Unit.ID, Short))
        End If
        oP.Ave_Flux.Value = CalFlux(oProject.Unit.ID, oP.permeate_stream.Flow.Value, oP.TotalArea.Value, sUnit, "frmMain:CalcPassFlux")
        oP.Ave_Flux.Unit = sUnit
        txtConfigPermFlux.Text = Format(oP.Ave_Flux.Value, "0.00")
        lblPermFluxUnit.Text = oP.Ave_Flux.Unit
        Exit Sub
bad:
        EH.LogError(Err, "frmMain:CalcPassFlux")
    End Sub

End Class
