' Keeps the stage-level pressure, hybrid (ISD) and element display of the main form in step with
' the project model at oProject(cState.nCurrentCase).RO_System, for the pass and stage chosen in
' cState. Feed and back pressure edits are committed when the text box is left. UpdateFeedPressure
' hands the value to FeedPressureInput, which stores it, may call ModifyStageData and
' CfgFeedPonScreen, and sets the system-value state. UpdateBackPressure writes to the current
' stage, to every stage in the pass, or down the run of hybrid stages that follow. After a model
' change, cState.bDraw is set and DrawConfiguration redraws the diagram, while the display
' routines copy model values back into controls, showing sNone for zero. Smart-stage controls in
' Panel1 are found by the name "P<pass>S<stage>".
Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region "frmMain Declarations"
    'Private variables to hold reference to oProject

#End Region

#Region "Screen Update/Display Functions"

    'The purpose of this routine is to update the variables associated with the selected smartstage.
    'This routine is called from UpdateStageInfo and UpdatePassInfo.  UpdatePassInfo is called when
    'the number of stages in the smartstage chagnes in a pass.
    Private Sub UpdateSmartStageInfo(ByVal sFrom As String)
        Dim I As Short

        Dim ss As cSmartStage
        Dim sEle As String
        Dim sSSName As String
        Dim sTemplateEle As String = ""

        ss = Nothing
        sSSName = ""
        sEle = ""

        On Error GoTo UpdateError

        ' The smart-stage control is found by name, e.g. pass 2 stage 1 gives "P2S1"; if no
        ' control in Panel1 has that name, ss stays Nothing and the element list is not refreshed.
        sSSName = "P" & cState.nCurrentPass & "S" & cState.nCurrentStage
        ' The template element is the product name of the first element in the first pressure
        ' vessel of the current stage; it is used when the smart stage has no element of its own.
        sTemplateEle = oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).PressureVessels(1).Elements(1).ProdName
        For I = 0 To Panel1.Controls.Count - 1
            If Panel1.Controls(I).Name = sSSName Then
                ss = Panel1.Controls(I)
                Exit For
            End If
        Next I

        'Get the element name
        If Not (ss Is Nothing) Then
            If ss.sElement = "" Then
                'get the default element from the stage
                sEle = sTemplateEle
            Else
                sEle = ss.sElement
            End If

            UpdateElementsList("UpdateSmartStageInfo")
        End If
        Exit Sub
UpdateError:
        EH.LogError(Err(), "frmMain:UpdateSmartStageInfo")
    End Sub

    ''' <summary>
    ''' The pass flow inputs that stay editable depend on where booster pressures are set:
    ''' dblTotalPass sums the stage 1 booster pressure of every pass, and dblPressure is that of
    ''' iCurPass.
    ''' </summary>
    Private Sub CfgFeedPonScreen(ByVal iCurPass As Short)
        Dim I As Short
        Dim dblTotalPass As Double
        Dim dblPressure As Double
        On Error GoTo CfgFeedPonScreenErr
        dblTotalPass = 0.0#
        dblPressure = oProject(cState.nCurrentCase).RO_System.Passes(iCurPass).Stages(1).BoosterPump.Pressure.Value
        For I = 1 To oProject(cState.nCurrentCase).RO_System.Passes.Count
            dblTotalPass = dblTotalPass + oProject(cState.nCurrentCase).RO_System.Passes(I).Stages(1).BoosterPump.Pressure.Value
        Next I

        ' When no pass has a first-stage pressure, all three inputs show, e.g. two passes with 0
        ' and 0.
        If dblTotalPass > 0 Then
            If oProject(cState.nCurrentCase).RO_System.Passes.Count > 1 Then
                If dblPressure > 0 Then
                    ' With non-negative pressures, equality means the current pass holds the only
                    ' nonzero first-stage pressure, e.g. passes 200 and 0 viewed on pass 1: only
                    ' feed flow is entered, permeate and recovery show as calculated.
                    If dblTotalPass = dblPressure Then
                        ShwPassFeed(True)
                        ShwPassPerm(False)
                        ShwPassRecovery(False)
                    Else
                        If iCurPass = 1 Then
                            ShwPassFeed(True)
                        Else
                            ShwPassFeed(False)
                        End If
                        ShwPassPerm(False)
                        ShwPassRecovery(False)
                    End If
                Else
                    ' The current pass has no pressure but another pass does: permeate stays
                    ' editable, and only pass 1 also exposes feed and recovery, e.g. passes 0 and
                    ' 150 viewed on pass 1.
                    ShwPassPerm(True)
                    If iCurPass = 1 Then
                        ShwPassFeed(True)
                        ShwPassRecovery(True)
                    Else
                        ShwPassFeed(False)
                        ShwPassRecovery(False)
                    End If
                End If
            Else
                ' A single pass with a pressure set takes only feed flow as input; permeate and
                ' recovery are calculated.
                ShwPassFeed(True)
                ShwPassPerm(False)
                ShwPassRecovery(False)
            End If
        Else
            ShwPassFeed(True)
            ShwPassPerm(True)
            ShwPassRecovery(True)
        End If

        Exit Sub
CfgFeedPonScreenErr:
        EH.LogError(Err(), "frmMain:CfgFeedPonScreen")
    End Sub

    ''' <summary>
    ''' Each Shw* helper makes the input box, caption and unit label follow shw, and shows the
    ''' matching lblCalc* label exactly when those inputs are hidden, so one of the two is always on
    ''' screen.
    ''' </summary>
    Private Sub ShwPassFeed(ByVal shw As Boolean)
        txtConfigFeedFlow.Visible = shw
        lblCfgFeedFlow.Visible = shw
        lblCfgFeedFlowUnit.Visible = shw

        If Not shw Then
            lblCalcFeed.Visible = True
        Else
            lblCalcFeed.Visible = False
        End If
    End Sub
    Private Sub ShwPassPerm(ByVal shw As Boolean)
        txtConfigPermFlow.Visible = shw
        lblCfgPermFlow.Visible = shw
        lblCfgPermFlowUnit.Visible = shw

        txtConfigPermFlux.Visible = shw
        lblCfgPermFlux.Visible = shw
        lblPermFluxUnit.Visible = shw

        If Not shw Then
            lblCalcPerm.Visible = True
        Else
            lblCalcPerm.Visible = False
        End If
    End Sub
    Private Sub ShwPassRecovery(ByVal shw As Boolean)
        txtConfigRecovery.Visible = shw
        lblCfgRecUnit.Visible = shw
        lblCfgRecovery.Visible = shw
        If Not shw Then
            lblCalcRecovery.Visible = True
        Else
            lblCalcRecovery.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' intIdx selects what is refreshed: 6 redisplays the whole pass, 12 the current stage, 7 the
    ''' pressure vessel data, and any other value only the element combo box. Stages are matched by
    ''' their ID against cState.nCurrentStage, not by loop position.
    ''' </summary>
    Private Sub DisplayPVStagesinPass(ByRef oPass As cSystemPass, ByVal intIdx As Short, ByVal nCurrentStage As Integer, ByVal lngPVID As Integer, ByVal sFrom As String)
        Dim I As Short

        On Error GoTo DisplayPVStagesError

        If Not oPass Is Nothing Then
            If intIdx = 6 Then
                DisplayPassData(oPass, "frmMain:DisplayPVStagesinPass")
            Else
                For I = 1 To oPass.Stages.Count
                    If oPass.Stages.Item(I).ID = cState.nCurrentStage Then
                        ' Any stage after the first has its recirculation source, ratio and flow
                        ' cleared whenever it is matched here, before the intIdx branch is taken.
                        If cState.nCurrentStage > 1 Then
                            oPass.Stages(I).RecircleFrom = 0
                            oPass.Stages(I).RecircleRatio = 0.0#
                            oPass.Stages(I).RecircleStream.Flow.Value = 0.0
                        End If
                        If intIdx = 12 Then
                            Me.DisplayStageData(oPass.Stages.Item(cState.nCurrentStage), "frmMain:DisplayPVStagesinPass")
                            ' After the stage is shown, the shared-element and same-back-pressure
                            ' check boxes are restored from the form's flags.
                            chkUseSameElement.Checked = mblnUseSameElement
                            chkSameBackPressure.Checked = mblnSameBackPressure
                            Exit Sub
                        Else
                            'Make sure the current PV is being displayed
                            If oPass.Stages.Item(I).PressureVessels.Item(1).ID = lngPVID Then
                                If intIdx = 7 Then
                                    Me.DisplayPVData(oPass.Stages.Item(I).PressureVessels.PVs)
                                    Exit Sub
                                Else
                                    ' The element combo is only set when the first vessel has at
                                    ' least one element, so an empty vessel leaves the previous
                                    ' text in place.
                                    If oPass.Stages.Item(I).PressureVessels.Item(1).Elements.Count > 0 Then
                                        cboElements.Text = oPass.Stages.Item(I).PressureVessels.Item(1).Elements.Element.ProdName
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next I
            End If
        End If

        Exit Sub
DisplayPVStagesError:
        EH.LogError(Err(), "frmMain:DisplayPVStagesinPass")
    End Sub

    Private Sub DisplayPVData(ByRef oPV As cPV)
        If Not oPV Is Nothing Then
            With oPV
                ' The element count of the vessel is shown whether or not it has elements.
                txtNumElements.Text = CStr(.Elements.Count)
                If .Elements.Count > 0 Then
                    UpdateElementsList("DisplayPVData")
                Else
                    UpdateElementsList("DisplayPVData")
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Zero pressures display as sNone instead of 0. Pump efficiency is held as a fraction and
    ''' shown as a percent with one decimal, e.g. 0.85 shows "85.0"; a zero efficiency shows the
    ''' 80.0 default without writing it to the model.
    ''' </summary>
    Private Sub DisplayStageData(ByRef oStage As cStage, ByVal sfrom As String)
        On Error GoTo DisplayStageDataErr
        Dim sPumpEff As Single
        Dim sPumpEff1 As Single

        If Not oStage Is Nothing Then
            With oStage
                chkHybrid.Checked = .bHybrid
                ' Hybrid can only be toggled on stages after the first.
                If cState.nCurrentStage > 1 Then
                    chkHybrid.Enabled = True
                Else
                    chkHybrid.Enabled = False
                End If
                ' The total takes every vessel in the stage to hold as many elements as vessel 1,
                ' e.g. 6 elements in each of 4 vessels shows 24.
                lblTotalElementsInStage.Text = CStr(oStage.PressureVessels(1).Elements.Count * oStage.Num_PVs)

                lblConfigFeedPressUnit.Text = oProject.sPressUnit
                lblBackPressUnit.Text = oProject.sPressUnit

                txtFeedPress.Text = IIf(.BoosterPump.Pressure.Value <> 0, getFormatedNum(.BoosterPump.Pressure.Value), sNone)
                sPumpEff = CSng(.BoosterPump.Efficiency * 100)
                sPumpEff1 = 80
                If .ID = 1 Then
                    'first stage must always have a pump eff -- until a pump-pass is determined
                    UpdatePumpEffControls(True)
                    txtPumpEff.Text = IIf(.BoosterPump.Efficiency <> 0, sPumpEff.ToString("#.0"), sPumpEff1.ToString("#.0"))
                Else
                    ' Later stages enable the efficiency controls only when they have their own
                    ' booster pressure; the text is filled either way, so the value reappears when
                    ' the controls are enabled.
                    If .BoosterPump.Pressure.Value > 0 Then
                        UpdatePumpEffControls(True)
                        txtPumpEff.Text = IIf(.BoosterPump.Efficiency <> 0, sPumpEff.ToString("#.0"), sPumpEff1.ToString("#.0"))
                    Else
                        UpdatePumpEffControls(False)
                        txtPumpEff.Text = IIf(.BoosterPump.Efficiency <> 0, sPumpEff.ToString("#.0"), sPumpEff1.ToString("#.0"))
                    End If
                End If

                txtBackPress.Text = IIf(.BackPressure.Value <> 0, getFormatedNum(.BackPressure.Value), sNone)
                txtPass1ConcFlow.Text = IIf((.RecircleStream.Flow.Value > 0), getFormatedNum(.RecircleStream.Flow.Value), sNone)


            End With 'oStage
        End If

        ' Recirculation controls are refreshed even when oStage is Nothing.
        Me.FinalRecircControlsState()

        ' The combo box is zero-based while stage numbers start at 1.
        cboStageInPass.SelectedIndex = cState.nCurrentStage - 1

        Exit Sub
DisplayStageDataErr:
        EH.LogError(Err(), "frmMain:DisplayStageData")
    End Sub

    Private Sub chkHybrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHybrid.Click
        Dim I As Short, iNumElements As Short = Nothing
        Dim ss As cSmartStage
        Dim sMsg As String = ""

        'Purpose of the hybrid attribute:
        'A hybrid stage is a stage that houses multiple numbers of real physical stages.  Only one exists
        '(two with strait flow) however there can be an unlimited number of stages created.  It is similar
        'to the feature of having a smart stage and a target stage in the same smart stage.  In ROSA, however,
        'hybrid smart stages are created by setting the parameter.  ROSA will decide which elements are the
        'active elements, the quantity of elements, and neglect the back pressure that exists on the front
        'end and backpressure on the back end.

        'See if we created to many hybrid stages in smart stage.  Warn user 
        'and do not allow user to actually build model.

        oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).bHybrid = chkHybrid.Checked

        'loop back to see that we are not making to many stages into 1 
        For I = cState.nCurrentStage To 1 Step -1
            iNumElements = iNumElements + oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(I).PressureVessels(1).Elements.Count
            If oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(I).bHybrid = False Then Exit For
        Next I

        ' Going over 8 reverts both the model flag and the check box, and the method exits before
        ' touching the smart stage or redrawing.
        If iNumElements > 8 Then
            'display msg
            sMsg = "Defining this stage as an ISD exceeds the limit of 8 elements per real-world stage. Please adjust your design."
            MessageBox.Show(sMsg, "ISD Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).bHybrid = False
            chkHybrid.Checked = False
            Exit Sub
        End If

        sName = "P" & cState.nCurrentPass & "S" & cState.nCurrentStage
        For I = 0 To Panel1.Controls.Count - 1
            If Panel1.Controls(I).Name = sName Then
                ss = Panel1.Controls(I)
                ss.bHybrid = chkHybrid.Checked

                ' Turning hybrid on zeroes the stage's own booster pressure, and turning it off
                ' does not restore the earlier value.
                If ss.bHybrid Then
                    oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BoosterPump.Pressure.Value = 0.0
                End If

                ss.BuildTooltipInfo()
                Exit For
            End If
        Next

        ' Feed pressure, back pressure and vessel inputs are disabled while the stage is hybrid
        ' and enabled again when it is not.
        If chkHybrid.Checked Then
            UpdateFeedPressureControls(False)
            UpdateBackPressureControls(False)
            UpdatePVControls(False)
        Else
            UpdateFeedPressureControls(True)
            UpdateBackPressureControls(True)
            UpdatePVControls(True)
        End If

        cState.bDraw = True
        DrawConfiguration("frmMain:chkHybrid")
    End Sub

    Private Sub btnISDHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnISDHelp.Click
        'Show help
        Dim frmHelp As frmISDHelp

        frmHelp = New frmISDHelp
        frmHelp.ShowDialog()

    End Sub

    Private Sub txtFeedPress_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFeedPress.GotFocus
        txtFeedPress.SelectAll()
    End Sub

    ''' <summary>
    ''' Enter is turned into Tab, which moves focus away, fires Leave and commits the value through
    ''' UpdateFeedPressure.
    ''' </summary>
    Private Sub txtFeedPress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFeedPress.KeyPress
        Dim intKeyAscii As Short

        intKeyAscii = Asc(e.KeyChar)
        If intKeyAscii = 13 Then SendKeys.Send("{TAB}")
    End Sub

    ''' <summary>
    ''' The model is updated only when focus leaves the box, not on each keystroke.
    ''' </summary>
    Private Sub txtFeedPress_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFeedPress.Leave
        UpdateFeedPressure()
    End Sub

    Private Sub txtBackPress_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBackPress.GotFocus
        txtBackPress.SelectAll()
    End Sub

    Private Sub txtBackPress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBackPress.KeyPress
        Dim intKeyAscii As Short

        intKeyAscii = Asc(e.KeyChar)
        If intKeyAscii = 13 Then SendKeys.Send("{TAB}")
    End Sub

    Private Sub txtBackPress_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBackPress.Leave
        UpdateBackPressure()
    End Sub

    ''' <summary>
    ''' Non-numeric text, including empty, counts as zero. With mblnSameBackPressure set, the value
    ''' goes to every stage in the pass instead of only the current one.
    ''' </summary>
    Private Sub UpdateBackPressure()
        On Error GoTo txtBackPressErr
        Dim I As Short, n As Short, j As Short, nStages As Short
        Dim sPress As String


        sPress = txtBackPress.Text

        If Not IsNumeric(sPress) Then
            txtBackPress.Text = sNone
            If Not mblnSameBackPressure Then
                oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BackPressure.Value = 0.0#
            Else
                For I = 1 To oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
                    oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(I).BackPressure.Value = 0.0#
                Next I
            End If
        Else
            ' Zero displays as sNone while the model still gets 0; other values are reformatted to
            ' two decimals, e.g. "12.3" shows "12.30" and the model gets 12.3.
            If CDbl(sPress) = 0.0# Then
                txtBackPress.Text = sNone
            Else
                txtBackPress.Text = Format(CDbl(sPress), "0.00")
            End If


            If Not mblnSameBackPressure Then
                oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BackPressure.Value = CDbl(sPress)
            Else
                For I = 1 To oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
                    oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(I).BackPressure.Value = CDbl(sPress)
                Next I
            End If

        End If
        ' Hybrid is offered only on a stage after the first with both pressures blank, the same
        ' rule UpdateFeedPressure applies.
        If cState.nCurrentStage > 1 And txtBackPress.Text = sNone And txtFeedPress.Text = sNone Then

            'Raise the existing check box
            chkHybrid.Enabled = True
        Else
            chkHybrid.Enabled = False
        End If
        'check all stages after the current stage for hybrid
        j = cState.nCurrentStage + 1
        ' Following hybrid stages take this back pressure until the first non-hybrid stage, e.g.
        ' current stage 2 with stages 3 and 4 hybrid and stage 5 not: 3 and 4 are updated and 5 is
        ' untouched.
        nStages = oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
        If nStages >= j Then
            For n = j To nStages
                If oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(n).bHybrid = False Then Exit For
                If txtBackPress.Text = sNone Then
                    oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(n).BackPressure.Value = 0.0
                Else
                    oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(n).BackPressure.Value = CDbl(sPress)
                End If

            Next n
        End If
        cState.bDraw = True
        DrawConfiguration("frmMain:UpdateBackPressure")
        Exit Sub
txtBackPressErr:
        EH.LogError(Err(), "frmMain:UpdateBackPressure")
    End Sub

    ''' <summary>
    ''' Empty text clears the pressure. Non-numeric text that is not empty leaves the model
    ''' unchanged, but the hybrid and system-value states are still worked out with dblFeedP at 0.
    ''' </summary>
    Private Sub UpdateFeedPressure()
        On Error GoTo UFPErr

        Dim sText As String
        Dim dblFeedP As Double

        sText = txtFeedPress.Text

        If sText = "" Then
            txtFeedPress.Text = sNone
            Call FeedPressureInput(0)
        ElseIf IsNumeric(sText) Then
            dblFeedP = CDbl(sText)
            Call FeedPressureInput(dblFeedP)
            chkHybrid.Enabled = False
        End If

        If cState.nCurrentStage > 1 And txtBackPress.Text = sNone And txtFeedPress.Text = sNone Then

            'Raise the existing check box
            chkHybrid.Enabled = True
        Else
            chkHybrid.Enabled = False
        End If
        ' For a single-pass system this decides the system-value state after FeedPressureInput has
        ' set it: a feed pressure disables the system values and a blank one enables them.
        If oProject(cState.nCurrentCase).RO_System.Passes.Count = 1 Then
            If dblFeedP > 0 Then
                SystemValuesState(False)
            Else
                SystemValuesState(True)
            End If
        End If

        cState.bDraw = True
        DrawConfiguration("frmMain:UpdateFeedPressure")
        Exit Sub
UFPErr:
        ' Errors here are shown to the user in a message box instead of being logged.
        MessageBox.Show(Err.Description, "UpdateFeedPressure", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Stores the booster pressure of the current stage after a range check against 2000 psi, then
    ''' updates the pass flow inputs and the system-value state.
    ''' </summary>
    Private Sub FeedPressureInput(ByVal dblFeedP As Double)
        On Error GoTo FeedPressureInputErr

        ' A zero or negative pressure clears pump power and copies the form's current stage inputs
        ' into the model through ModifyStageData, before the new value is stored.
        If dblFeedP <= 0 Then
            oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BoosterPump.PumpPower.Value = 0.0#
            txtFeedPress.Text = sNone
            ModifyStageData(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage))
        End If

        ' The limit is in psi, so bar values are converted first, e.g. 150 bar is about 2175.6 psi
        ' and is rejected, while 130 bar is about 1885.5 psi and is accepted. On rejection the box
        ' shows the stored pressure again and nothing else changes.
        If PressureIdxOnUnitSet(oProject.Unit.ID) = 1 Then    'psi
            If dblFeedP > 2000 Then
                MsgBox("The requested applied pressure was substantially higher than maximum recommended operating pressure.")
                txtFeedPress.Text = Trim(Str(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BoosterPump.Pressure.Value))
                Exit Sub
            End If
        Else    'bar
            If dblFeedP * 14.5038 > 2000 Then
                MsgBox("The requested applied pressure was substantially higher than maximum recommended operating pressure.")
                txtFeedPress.Text = Trim(Str(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BoosterPump.Pressure.Value))
                Exit Sub
            End If
        End If

        ' Negative input is stored as 0.
        oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).BoosterPump.Pressure.Value = IIf(dblFeedP > 0, dblFeedP, 0)
        ' On the first stage the pressure also becomes the stage feed-stream pressure, and the
        ' pass pump pressure is set to 0.000001 when the booster pressure is blank and to 0 when
        ' it is set.
        If cState.nCurrentStage = 1 Then
            oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages(cState.nCurrentStage).feed_stream.Pressure.Value = IIf(dblFeedP > 0, dblFeedP, 0)
            If dblFeedP <= 0 Then
                oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Pump.Pressure.Value = 0.000001
            Else
                oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Pump.Pressure.Value = 0.0#
            End If
        Else
            ' On later stages, efficiency is editable only when the stage has its own pressure,
            ' matching DisplayStageData.
            txtPumpEff.Enabled = IIf(dblFeedP > 0, True, False)
        End If

        ' Only a first-stage change can alter the pass flow inputs, since CfgFeedPonScreen reads
        ' only the stage 1 pressures.
        If cState.nCurrentStage = 1 Then CfgFeedPonScreen((cState.nCurrentPass))

        ' Only pass 2 with a pressure disables the system values here, and every other case
        ' enables them.
        If cState.nCurrentPass = 2 And dblFeedP > 0 Then
            SystemValuesState(False)
        Else
            SystemValuesState(True)
        End If
        Exit Sub
FeedPressureInputErr:
        EH.LogError(Err(), "frmMain:FeedPressureInput")
    End Sub

    ''' <summary>
    ''' Numeric form fields are copied into oS, and non-numeric ones such as sNone leave the stage
    ''' value as it is. The vessel count is only lowered, never raised, e.g. a stage with 6 and a
    ''' box showing 4 gets 4, while a box showing 8 keeps 6.
    ''' </summary>
    Private Sub ModifyStageData(ByRef oS As cStage)
        On Error GoTo ModifyStageDataErr

        Dim intPVs As Short

        ' A non-numeric vessel count makes CInt fail, so the error is logged and none of the later
        ' fields are copied.
        intPVs = CInt(txtNumPV.Text)
        If oS.Num_PVs > intPVs Then oS.Num_PVs = intPVs


        If IsNumeric(txtBackPress.Text) Then
            oS.BackPressure.Value = CDbl(txtBackPress.Text)
        End If


        If IsNumeric(txtFeedPress.Text) Then
            oS.BoosterPump.Pressure.Value = CDbl(txtFeedPress.Text)
        End If

        ' The booster pump option is copied as text, even when it is empty.
        oS.BoosterPumpOption = cboBoost.Text

        If IsNumeric(txtPass1ConcFlow.Text) Then
            oS.RecircleStream.Flow.Value = CDbl(txtPass1ConcFlow.Text)
        End If


        Exit Sub
ModifyStageDataErr:
        EH.LogError(Err(), "frmMain:ModifyStageData")
    End Sub

#End Region

End Class
