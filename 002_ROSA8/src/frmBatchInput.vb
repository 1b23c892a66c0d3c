''' <summary>
''' Lets the user set up a batch of simulation runs for one project case: a temperature range with a
''' step count, low/high feed factors for each pass, an optional high-temperature (hysteresis) run,
''' and which of 29 result columns to report. The case object passed to the constructor is edited in
''' place. Each result checkbox writes its flag into oCase.bOutputs at once, and each feed-factor or
''' high-temperature box writes to the case when focus leaves it. The temperature range is held in
''' the dMinT/dMaxT/dStep/dInc fields and only copied back to the case by the Close button. Load
''' fills the controls from global cState and the case, and ComputeInc is rerun after every edit to
''' show the increment and the number of runs.
''' </summary>
Public Class frmBatchInput
    Private bFormLoaded As Boolean = False
    ''' <summary>
    ''' Replaced in the constructor by the caller's case, so every write through oCase below lands
    ''' on that caller's object, not on a copy.
    ''' </summary>
    Dim oCase As New cROSAProjItem
    ''' <summary>
    ''' Working copies of the temperature range, step count and increment, filled by GetParameters
    ''' and ComputeInc; only CollectValues pushes them into the case.
    ''' </summary>
    Dim dMinT As Double
    Dim dMaxT As Double
    Dim dStep As Double
    Dim dInc As Double
    ''' <summary>
    ''' Run count shown in txtNruns; it is only displayed and never stored in the case.
    ''' </summary>
    Dim nRuns As Integer
    Public Sub New(ByVal _oCase As cROSAProjItem)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        oCase = _oCase
    End Sub
    ''' <summary>
    ''' Enables or disables the high-temperature checkbox, its label and its text box together; it
    ''' does not change their values.
    ''' </summary>
    Private Sub Hysteresis(ByVal bOn As Boolean)
        Me.chkHighTemp.Enabled = bOn
        Me.lblHighTemp.Enabled = bOn
        Me.txtHighTemp.Enabled = bOn
    End Sub
    ''' <summary>
    ''' Setting chkBatchMode and chkHighTemp here fires their CheckedChanged handlers, which write
    ''' the same values back into cState and oCase. GetParameters runs before ComputeInc so the text
    ''' boxes hold the case values before anything is parsed. The queued TAB moves focus on from the
    ''' first control, so its Leave validation runs.
    ''' </summary>
    Private Sub frmBatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkBatchMode.Checked = cState.bBatchMode
        If cState.bBatchModeHysteresis Then
            Hysteresis(True)
            Me.chkHighTemp.Checked = True
            ' The stored Double is converted implicitly to text for display.
            Me.txtHighTemp.Text = cState.dHysteresisRunTempC
        End If
        GetParameters()
        System.Windows.Forms.SendKeys.Send("{TAB}")
        Call ComputeInc()
        bFormLoaded = True
    End Sub
    ''' <summary>
    ''' Any runtime error, for example a bOutputs array shorter than 29 entries, jumps to L0, shows
    ''' a message box and leaves the rest of the form unfilled.
    ''' </summary>
    Private Sub GetParameters()
        On Error GoTo L0
        ' Snapshot of the 29 output flags. SysCheckAll, P1CheckAll and P2CheckAll set checkboxes,
        ' and their CheckedChanged handlers overwrite oCase.bOutputs with True, so the saved
        ' choice has to be copied first and restored afterwards.
        Dim bSaved(28) As Boolean
        Dim i As Integer
        For i = 0 To 28
            bSaved(i) = oCase.bOutputs(i)
        Next
        SysCheckAll()
        ' With one pass the pass-2 fields and group are disabled and only pass-1 results get the
        ' checked-all default. With more passes only the pass-2 results get it, and the pass-1
        ' boxes keep their previous state.
        If oCase.RO_System.Passes.Count = 1 Then
            lblP2FF.Enabled = False
            txtP2FFHi.Enabled = False
            txtP2FFLow.Enabled = False
            grpP2.Enabled = False
            txtP1FFHi.Text = oCase.BatchP1FFHi
            txtP1FFLow.Text = oCase.BatchP1FFLow
            P1CheckAll()
        Else
            txtP1FFHi.Text = oCase.BatchP1FFHi
            txtP1FFLow.Text = oCase.BatchP1FFLow
            txtP2FFHi.Text = oCase.BatchP2FFHi
            txtP2FFLow.Text = oCase.BatchP2FFLow
            P2CheckAll()
        End If

        ' The front/rear permeate result boxes can only be ticked when the permeate-split option
        ' is on.
        chkP1FrontPermFlow.Enabled = cState.bPermeateSplit
        chkP1FrontPermTDS.Enabled = cState.bPermeateSplit
        chkP1FrontPermBoron.Enabled = cState.bPermeateSplit
        chkP1RearPermFlow.Enabled = cState.bPermeateSplit
        chkP1RearPermTDS.Enabled = cState.bPermeateSplit
        chkP1RearPermBoron.Enabled = cState.bPermeateSplit

        txtMinTemp.Text = oCase.BatchMinTemp.Value
        txtMaxTemp.Text = oCase.BatchMaxTemp.Value
        txtTempStep.Text = oCase.BatchTempStep
        txtIncrement.Text = oCase.BatchTempIncrement
        ' This parses the freshly loaded text to fill txtIncrement and txtNruns. The four fields
        ' are then reset from the case, so the stored increment wins over the one just computed.
        ' For example, a stored increment of 4 stays in dInc even if the box shows 5.00.
        ComputeInc()
        dMinT = oCase.BatchMinTemp.Value
        dMaxT = oCase.BatchMaxTemp.Value
        dInc = oCase.BatchTempIncrement
        dStep = oCase.BatchTempStep
        ' A case with no saved selection keeps the checked-all defaults.
        If Array.IndexOf(bSaved, True) >= 0 Then
            For i = 0 To 28
                oCase.bOutputs(i) = bSaved(i)
            Next
        End If
        ' Feed temperature and pass-1 feed factor are always reported, whatever was saved.
        oCase.bOutputs(0) = True ' feed temperature
        oCase.bOutputs(7) = True ' P1 FF
        ' get the values of bOutputs and display the same in batch input frm 
        'BEGIN COMMON
        chkFeedTemp.Checked = oCase.bOutputs(0) 'Feed Temp
        chkFeedTDS.Checked = oCase.bOutputs(1) 'Feed TDS
        chkFeedBoron.Checked = oCase.bOutputs(2) 'Feed Boron
        chkSysPermFlow.Checked = oCase.bOutputs(3) 'System Permeate Flow
        chkSysPermTDS.Checked = oCase.bOutputs(4) 'System Permeate TDS
        chkSysPermBoron.Checked = oCase.bOutputs(5) 'System Permeate Boron
        chkSysRec.Checked = oCase.bOutputs(6) 'System Recovery
        'Stage 1 inputs
        chkP1FF.Checked = oCase.bOutputs(7) 'Stage 1 Feed Factor
        chkP1Rec.Checked = oCase.bOutputs(8) 'Stage 1 Recovery
        chkP1FeedP.Checked = oCase.bOutputs(9) 'Stage 1 Feed Pressure
        chkP1AvgFlux.Checked = oCase.bOutputs(10) 'Stage 1 Avg Flux
        chkP1pH.Checked = oCase.bOutputs(11) 'Stage 1 pH
        chkP1PermFlow.Checked = oCase.bOutputs(12) 'Stage 1 Permeate Flow
        chkP1TDS.Checked = oCase.bOutputs(13) 'Stage 1 Permeate TDS
        chkP1BoronPerm.Checked = oCase.bOutputs(14) 'Stage 1 Boron Permeate
        'Stage 1 Split Pass
        chkP1FrontPermFlow.Checked = oCase.bOutputs(15) 'Stage 1 Front Permeate Flow
        chkP1FrontPermTDS.Checked = oCase.bOutputs(16) 'Stage 1 Front Permeate TDS
        chkP1FrontPermBoron.Checked = oCase.bOutputs(17) 'Stage 1 Front Permeate Boron
        chkP1RearPermFlow.Checked = oCase.bOutputs(18) 'Stage 1 Rear Permeate Flow
        chkP1RearPermTDS.Checked = oCase.bOutputs(19) 'Stage 1 Rear Permeate TDS
        chkP1RearPermBoron.Checked = oCase.bOutputs(20) 'Stage 1 Rear Permeate Boron
        'Stage 2 inputs
        chkP2FF.Checked = oCase.bOutputs(21) 'Stage 2 Feed Factor
        chkP2Rec.Checked = oCase.bOutputs(22) 'Stage 2 Recover
        chkP2FeedP.Checked = oCase.bOutputs(23) 'Stage 2 Feed Pressure
        chkP2AvgFlux.Checked = oCase.bOutputs(24) 'Stage 2 Avg Flux
        chkP2pH.Checked = oCase.bOutputs(25) 'Stage 2 pH
        chkP2PermFlow.Checked = oCase.bOutputs(26) 'Stage 2 Permeate Flow
        chkP2TDS.Checked = oCase.bOutputs(27) 'Stage 2 Permeate TDS
        chkP2BoronPerm.Checked = oCase.bOutputs(28) 'Stage 2 Boron Permeate
        'END COMMON
        If oCase.RO_System.Passes.Count = 2 Then chkP2FF.Checked = True
        Exit Sub
L0:
        MessageBox.Show(Err.Description, "frmBatchInput:GetParameters", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Takes effect in the global state at once, not when the form is closed.
    ''' </summary>
    Private Sub chkBatchMode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBatchMode.CheckedChanged
        cState.bBatchMode = chkBatchMode.Checked
    End Sub
    ''' <summary>
    ''' Turns batch mode off. Output flags, feed factors and high-temperature values already written
    ''' into the case by the other handlers stay as they are; only the temperature fields are
    ''' skipped.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        cState.bBatchMode = False
        Me.Close()
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Call CollectValues()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Copies only the temperature settings. Everything else on the form was written into the case
    ''' as it was edited.
    ''' </summary>
    Private Sub CollectValues()
        ' Saves values back to app
        oCase.BatchMinTemp.Value = dMinT
        oCase.BatchMaxTemp.Value = dMaxT
        oCase.BatchTempIncrement = dInc
        oCase.BatchTempStep = dStep
    End Sub
    ''' <summary>
    ''' Enter (code 13) is turned into a TAB so focus moves on and the Leave handler validates the
    ''' value. The other KeyPress handlers below work the same way.
    ''' </summary>
    Private Sub txtTempStep_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTempStep.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub txtTempStep_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTempStep.Leave
        Call ComputeInc()
    End Sub
    ''' <summary>
    ''' Parses min, max and step in that order. A non-numeric min or max silently skips everything
    ''' after it. A non-numeric step clears its box and takes focus back. The fields parsed so far
    ''' are updated even when the method exits early.
    ''' </summary>
    Private Sub ComputeInc()
        If IsNumeric(txtMinTemp.Text) Then
            dMinT = CDbl(txtMinTemp.Text)
            If IsNumeric(txtMaxTemp.Text) Then
                dMaxT = CDbl(txtMaxTemp.Text)
                If IsNumeric(txtTempStep.Text) Then
                    dStep = CDbl(txtTempStep.Text)
                Else
                    txtTempStep.Text = ""
                    txtTempStep.Focus()
                    Exit Sub
                End If
                ' When max is not above min, the increment and run count keep their previous
                ' values.
                If dMaxT <= dMinT Then
                    Exit Sub
                End If
                ' The step count is the number of temperatures between the two ends. For example,
                ' min 10, max 30 and step 3 give 20 / 4 = 5.00, so the runs are at 10, 15, 20, 25
                ' and 30.
                dInc = (dMaxT - dMinT) / (dStep + 1)
                txtIncrement.Text = dInc.ToString("0.00")
                ' Val gives 0 for empty or non-numeric text, so two blank feed-factor boxes count
                ' as equal. Equal factors need one run per temperature (step + 2, here 5).
                ' Different factors need a run at each factor for every temperature (here 10).
                ' CInt rounds a fractional step.
                If Val(txtP1FFHi.Text) = Val(txtP1FFLow.Text) Then
                    nRuns = CInt(dStep + 2)
                Else
                    nRuns = CInt((dStep + 2) * 2)
                End If
                txtNruns.Text = nRuns.ToString
            End If
        End If
    End Sub
    Private Sub txtMinTemp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMinTemp.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub txtMaxTemp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMaxTemp.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub txtMaxTemp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxTemp.Leave
        ' Invalid text is cleared and focus returned. A valid value recomputes the increment.
        If Not IsNumeric(txtMaxTemp.Text) Then
            txtMaxTemp.Text = ""
            txtMaxTemp.Focus()
            Exit Sub
        End If
        Call ComputeInc()
    End Sub
    ''' <summary>
    ''' Same rule as the max-temperature handler: a bad value is cleared and focus returned, and a
    ''' valid one recomputes.
    ''' </summary>
    Private Sub txtMinTemp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinTemp.Leave
        If Not IsNumeric(txtMinTemp.Text) Then
            txtMinTemp.Text = ""
            txtMinTemp.Focus()
            Exit Sub
        End If
        Call ComputeInc()
    End Sub
    ''' <summary>
    ''' Each checkbox set to True fires its handler, so bOutputs(0) to bOutputs(6) become True too.
    ''' Boxes that are already checked raise no event.
    ''' </summary>
    Private Sub SysCheckAll()
        chkFeedTemp.Checked = True
        chkFeedTDS.Checked = True
        chkFeedBoron.Checked = True
        chkSysPermFlow.Checked = True
        chkSysPermTDS.Checked = True
        chkSysPermBoron.Checked = True
        chkSysRec.Checked = True
    End Sub
    Private Sub btnSysCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysCheckAll.Click
        Call SysCheckAll()
    End Sub
    ''' <summary>
    ''' Clears the system result flags bOutputs(0) to bOutputs(6) through the CheckedChanged
    ''' handlers.
    ''' </summary>
    Private Sub btnSysUncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysUncheckAll.Click
        chkFeedTemp.Checked = False
        chkFeedTDS.Checked = False
        chkFeedBoron.Checked = False
        chkSysPermFlow.Checked = False
        chkSysPermTDS.Checked = False
        chkSysPermBoron.Checked = False
        chkSysRec.Checked = False
    End Sub
    ''' <summary>
    ''' Sets pass-1 flags 7 to 14, plus the split permeate flags 15 to 20 only when permeate split
    ''' is on.
    ''' </summary>
    Private Sub P1CheckAll()
        chkP1FF.Checked = True
        chkP1Rec.Checked = True
        chkP1FeedP.Checked = True
        chkP1AvgFlux.Checked = True
        chkP1pH.Checked = True
        chkP1PermFlow.Checked = True
        chkP1TDS.Checked = True
        chkP1BoronPerm.Checked = True
        If cState.bPermeateSplit Then
            chkP1FrontPermFlow.Checked = True
            chkP1FrontPermTDS.Checked = True
            chkP1FrontPermBoron.Checked = True
            chkP1RearPermFlow.Checked = True
            chkP1RearPermTDS.Checked = True
            chkP1RearPermBoron.Checked = True
        End If
    End Sub
    Private Sub btnP1CheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP1CheckAll.Click
        Call P1CheckAll()
    End Sub
    ''' <summary>
    ''' Unlike P1CheckAll, this clears the split permeate boxes even when they are disabled.
    ''' </summary>
    Private Sub btnP1UncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP1UncheckAll.Click
        chkP1FF.Checked = False
        chkP1Rec.Checked = False
        chkP1FeedP.Checked = False
        chkP1AvgFlux.Checked = False
        chkP1pH.Checked = False
        chkP1PermFlow.Checked = False
        chkP1TDS.Checked = False
        chkP1BoronPerm.Checked = False
        chkP1FrontPermFlow.Checked = False
        chkP1FrontPermTDS.Checked = False
        chkP1FrontPermBoron.Checked = False
        chkP1RearPermFlow.Checked = False
        chkP1RearPermTDS.Checked = False
        chkP1RearPermBoron.Checked = False
    End Sub
    ''' <summary>
    ''' Sets pass-2 flags bOutputs(21) to bOutputs(28) through the handlers.
    ''' </summary>
    Private Sub P2CheckAll()
        chkP2FF.Checked = True
        chkP2Rec.Checked = True
        chkP2FeedP.Checked = True
        chkP2AvgFlux.Checked = True
        chkP2pH.Checked = True
        chkP2PermFlow.Checked = True
        chkP2TDS.Checked = True
        chkP2BoronPerm.Checked = True
    End Sub
    Private Sub btnP2CheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP2CheckAll.Click
        Call P2CheckAll()
    End Sub
    Private Sub btnP2UncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP2UncheckAll.Click
        chkP2FF.Checked = False
        chkP2Rec.Checked = False
        chkP2FeedP.Checked = False
        chkP2AvgFlux.Checked = False
        chkP2pH.Checked = False
        chkP2PermFlow.Checked = False
        chkP2TDS.Checked = False
        chkP2BoronPerm.Checked = False
    End Sub
    ''' <summary>
    ''' The handlers below fix the layout of bOutputs: 0 to 6 are system results, 7 to 14 pass-1
    ''' results, 15 to 20 pass-1 front/rear permeate, and 21 to 28 pass-2 results. GetParameters
    ''' relies on the same layout.
    ''' </summary>
    Private Sub chkFeedTemp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFeedTemp.CheckedChanged
        oCase.bOutputs(0) = chkFeedTemp.Checked
    End Sub
    Private Sub chkFeedTDS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFeedTDS.CheckedChanged
        oCase.bOutputs(1) = chkFeedTDS.Checked
    End Sub
    Private Sub chkFeedBoron_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFeedBoron.CheckedChanged
        oCase.bOutputs(2) = chkFeedBoron.Checked
    End Sub
    Private Sub chkSysPermFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSysPermFlow.CheckedChanged
        oCase.bOutputs(3) = chkSysPermFlow.Checked
    End Sub
    Private Sub chkSysPermTDS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSysPermTDS.CheckedChanged
        oCase.bOutputs(4) = chkSysPermTDS.Checked
    End Sub
    Private Sub chkSysPermBoron_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSysPermBoron.CheckedChanged
        oCase.bOutputs(5) = chkSysPermBoron.Checked
    End Sub
    Private Sub chkSysRec_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSysRec.CheckedChanged
        oCase.bOutputs(6) = chkSysRec.Checked
    End Sub
    Private Sub chkP1FF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1FF.CheckedChanged
        oCase.bOutputs(7) = chkP1FF.Checked
    End Sub
    Private Sub chkP1Rec_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1Rec.CheckedChanged
        oCase.bOutputs(8) = chkP1Rec.Checked
    End Sub
    Private Sub chkP1FeedP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1FeedP.CheckedChanged
        oCase.bOutputs(9) = chkP1FeedP.Checked
    End Sub
    Private Sub chkP1AvgFlux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1AvgFlux.CheckedChanged
        oCase.bOutputs(10) = chkP1AvgFlux.Checked
    End Sub
    Private Sub chkP1pH_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1pH.CheckedChanged
        oCase.bOutputs(11) = chkP1pH.Checked
    End Sub
    Private Sub chkP1PermFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1PermFlow.CheckedChanged
        oCase.bOutputs(12) = chkP1PermFlow.Checked
    End Sub
    Private Sub chkP1TDS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1TDS.CheckedChanged
        oCase.bOutputs(13) = chkP1TDS.Checked
    End Sub
    Private Sub chkP1BoronPerm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1BoronPerm.CheckedChanged
        oCase.bOutputs(14) = chkP1BoronPerm.Checked
    End Sub
    Private Sub chkP1FrontPermFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1FrontPermFlow.CheckedChanged
        oCase.bOutputs(15) = chkP1FrontPermFlow.Checked
    End Sub
    Private Sub chkP1FrontPermTDS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1FrontPermTDS.CheckedChanged
        oCase.bOutputs(16) = chkP1FrontPermTDS.Checked
    End Sub
    Private Sub chkP1FrontPermBoron_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1FrontPermBoron.CheckedChanged
        oCase.bOutputs(17) = chkP1FrontPermBoron.Checked
    End Sub
    Private Sub chkP1RearPermFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1RearPermFlow.CheckedChanged
        oCase.bOutputs(18) = chkP1RearPermFlow.Checked
    End Sub
    Private Sub chkP1RearPermTDS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1RearPermTDS.CheckedChanged
        oCase.bOutputs(19) = chkP1RearPermTDS.Checked
    End Sub
    Private Sub chkP1RearPermBoron_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP1RearPermBoron.CheckedChanged
        oCase.bOutputs(20) = chkP1RearPermBoron.Checked
    End Sub
    Private Sub chkP2FF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2FF.CheckedChanged
        oCase.bOutputs(21) = chkP2FF.Checked
    End Sub
    Private Sub chkP2Rec_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2Rec.CheckedChanged
        oCase.bOutputs(22) = chkP2Rec.Checked
    End Sub
    Private Sub chkP2FeedP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2FeedP.CheckedChanged
        oCase.bOutputs(23) = chkP2FeedP.Checked
    End Sub
    Private Sub chkP2AvgFlux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2AvgFlux.CheckedChanged
        oCase.bOutputs(24) = chkP2AvgFlux.Checked
    End Sub
    Private Sub chkP2pH_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2pH.CheckedChanged
        oCase.bOutputs(25) = chkP2pH.Checked
    End Sub
    Private Sub chkP2PermFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2PermFlow.CheckedChanged
        oCase.bOutputs(26) = chkP2PermFlow.Checked
    End Sub
    Private Sub chkP2TDS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2TDS.CheckedChanged
        oCase.bOutputs(27) = chkP2TDS.Checked
    End Sub
    Private Sub chkP2BoronPerm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkP2BoronPerm.CheckedChanged
        oCase.bOutputs(28) = chkP2BoronPerm.Checked
    End Sub
    Private Sub txtP1FFHi_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP1FFHi.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub txtP1FFLow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP1FFLow.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub txtP2FFHi_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP2FFHi.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub txtP2FFLow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP2FFLow.KeyPress
        Dim keyascii As Short = Asc(e.KeyChar)
        If keyascii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
    ''' <summary>
    ''' The high factor is stored in the case immediately. ComputeInc then reruns because whether
    ''' high equals low changes the run count.
    ''' </summary>
    Private Sub txtP1FFHi_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP1FFHi.Leave
        If Not IsNumeric(txtP1FFHi.Text) Then
            txtP1FFHi.Text = ""
            txtP1FFHi.Focus()
            Exit Sub
        End If
        oCase.BatchP1FFHi = CDbl(txtP1FFHi.Text)
        Call ComputeInc()
    End Sub
    ''' <summary>
    ''' A non-numeric value, or a low factor above the high one, clears the box, takes focus back
    ''' and disables the high-temperature controls. A low factor equal to the high one is accepted.
    ''' </summary>
    Private Sub txtP1FFLow_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP1FFLow.Leave
        If Not IsNumeric(txtP1FFLow.Text) Then
            txtP1FFLow.Text = ""
            txtP1FFLow.Focus()
            Call Hysteresis(False)
            Exit Sub
        End If
        If IsNumeric(txtP1FFHi.Text) AndAlso CDbl(txtP1FFLow.Text) > CDbl(txtP1FFHi.Text) Then
            txtP1FFLow.Text = ""
            txtP1FFLow.Focus()
            Call Hysteresis(False)
            Exit Sub
        End If

        ' And is evaluated before Or here. The controls are enabled when low is below high and the
        ' pass-1 feed water type is 7, or whenever the type is 8. In any other case they stay in
        ' their current state.
        If (IsNumeric(txtP1FFHi.Text) AndAlso CDbl(txtP1FFLow.Text) < CDbl(txtP1FFHi.Text)) And (oCase.RO_System.Passes.Item(1).feed_stream.Water_Type_ID = 7) Or _
                                                              (oCase.RO_System.Passes.Item(1).feed_stream.Water_Type_ID = 8) Then Call Hysteresis(True) ' seawater
        oCase.BatchP1FFLow = CDbl(txtP1FFLow.Text)

        Call ComputeInc()
    End Sub
    Private Sub txtP2FFHi_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP2FFHi.Leave
        If Not IsNumeric(txtP2FFHi.Text) Then
            txtP2FFHi.Text = ""
            txtP2FFHi.Focus()
            Exit Sub
        End If
        oCase.BatchP2FFHi = CDbl(txtP2FFHi.Text)
        Call ComputeInc()
    End Sub
    ''' <summary>
    ''' Same checks as pass 1, but with no effect on the high-temperature controls.
    ''' </summary>
    Private Sub txtP2FFLow_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP2FFLow.Leave
        If Not IsNumeric(txtP2FFLow.Text) Then
            txtP2FFLow.Text = ""
            txtP2FFLow.Focus()
            Exit Sub
        End If
        If IsNumeric(txtP2FFHi.Text) AndAlso CDbl(txtP2FFLow.Text) > CDbl(txtP2FFHi.Text) Then
            txtP2FFLow.Text = ""
            txtP2FFLow.Focus()
            Exit Sub
        End If
        oCase.BatchP2FFLow = CDbl(txtP2FFLow.Text)
        Call ComputeInc()
    End Sub
    ''' <summary>
    ''' Sets both the global flag and the case flag. Unchecking clears the text box but leaves
    ''' HysteresisMaxTemp at its last value.
    ''' </summary>
    Private Sub chkHighTemp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHighTemp.CheckedChanged
        cState.bBatchModeHysteresis = Me.chkHighTemp.Checked
        oCase.bHysteresis = Me.chkHighTemp.Checked
        If Not chkHighTemp.Checked Then Me.txtHighTemp.Text = ""
    End Sub
    ''' <summary>
    ''' A valid number goes straight into the case. Invalid text is only cleared, focus is not taken
    ''' back, and the previously stored temperature remains.
    ''' </summary>
    Private Sub txtHighTemp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHighTemp.Leave
        If IsNumeric(txtHighTemp.Text) Then
            oCase.HysteresisMaxTemp.Value = CDbl(txtHighTemp.Text)
        Else
            txtHighTemp.Text = ""
        End If
    End Sub
End Class
