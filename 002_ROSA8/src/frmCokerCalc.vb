' Edits the flow balance of a one- or two-pass reverse osmosis case, with an optional pass 1
' permeate split and an optional permeate blend. The constructor copies pass flows, recoveries,
' fluxes, split percent and first-stage booster pressures from the case, and Load shows them and
' restores the lock checkboxes. The user checks locks to mark the inputs they give; NumChecked
' counts them to enable Update. btnUpdate_Click then picks an Update routine by whether each pass
' feed pressure is zero or positive. Those routines read the text boxes, derive the missing value
' of feed, recovery or permeate (permeate = recovery × feed), refresh flux and total the final
' permeate. Lock flags and split values go straight back into the case, and bAccept tells the
' caller whether Close or Cancel ended the form.
Imports ROSA8.cStateClass
Public Class frmCokerCalc
    ''' <summary>
    ''' Pass 1 first-stage booster pump pressure, captured once in the constructor; whether it is
    ''' zero or positive selects the calculation mode in FieldSettings, btnUpdate_Click, NumChecked
    ''' and ReupdateSplitFlow.
    ''' </summary>
    Private dP1FeedPress As Double
    ''' <summary>
    ''' Pass 2 counterpart; it is only set when a second pass exists, so a single-pass case always
    ''' sees zero here.
    ''' </summary>
    Private dP2FeedPress As Double
    ''' <summary>
    ''' Becomes True only at the end of a Load that ran without error.
    ''' </summary>
    Private bFormLoaded As Boolean = False

    ''' <summary>
    ''' Must run before Load, because Load displays the fields filled here; passes are read through
    ''' Item(1) and Item(2).
    ''' </summary>
    Public Sub New(ByVal _oCase As cROSAProjItem)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.oCase = _oCase

        dP1Feed = oCase.RO_System.Passes.Item(1).feed_stream.Flow.Value
        dP1Perm = oCase.RO_System.Passes.Item(1).permeate_stream.Flow.Value
        dP1Rec = oCase.RO_System.Passes.Item(1).Recovery
        dP1Flux = oCase.RO_System.Passes.Item(1).Ave_Flux.Value

        ' Pass 2 values and bTwoPass are set only when a second pass exists; otherwise the pass 2
        ' fields keep their default of 0 and Load shows them as "0.00".
        If oCase.RO_System.Passes.Count > 1 Then
            dP2Feed = oCase.RO_System.Passes.Item(2).feed_stream.Flow.Value
            dP2Perm = oCase.RO_System.Passes.Item(2).permeate_stream.Flow.Value
            dP2Rec = oCase.RO_System.Passes.Item(2).Recovery
            dP2Flux = oCase.RO_System.Passes.Item(2).Ave_Flux.Value
            bTwoPass = True
        End If

        dSplitPct = oCase.RO_System.Passes.Item(1).PermeateSplitPercent
        ' The split flow adopts the case feed flow unit, so the value ReupdateSplitFlow stores
        ' there is in the same unit as the flows on this form.
        oCase.RO_System.Passes.Item(1).PermeateSplitFlow.Unit = oCase.WaterFed.Flow.Unit
        oCase.RO_System.Passes.Item(1).PermeateSplitFlow.Unit_Index = oCase.WaterFed.Flow.Unit_Index
        ' A positive first-stage booster pressure marks the pass as pressure-driven, so its flows
        ' are no longer balanced from lock combinations here.
        dP1FeedPress = oCase.RO_System.Passes.Item(1).Stages.Item(1).BoosterPump.Pressure.Value
        If oCase.RO_System.Passes.Count > 1 Then
            dP2FeedPress = oCase.RO_System.Passes.Item(2).Stages.Item(1).BoosterPump.Pressure.Value
        End If

    End Sub

#Region "Form Data"
    ''' <summary>
    ''' True only when the Close button ended the form; Cancel sets it False.
    ''' </summary>
    Public bAccept As Boolean = False
    Public dP1Feed As Double
    Public dP1Perm As Double
    ''' <summary>
    ''' Recovery is held as a fraction and shown as a percent, so 0.755 displays as "75.50".
    ''' </summary>
    Public dP1Rec As Double
    Public dP1Flux As Double
    Public dP2Feed As Double
    Public dP2Perm As Double
    Public dP2Rec As Double
    Public dP2Flux As Double
    ''' <summary>
    ''' Blend flow added into every final permeate total; it is zero whenever blending is off.
    ''' </summary>
    Public dBlendFlow As Double    
    Private dOldBlendFlow As Double
    ''' <summary>
    ''' Split held as a fraction of pass 1 permeate; the split text box holds the same value as a
    ''' percent.
    ''' </summary>
    Private dSplitPct As Double
    ''' <summary>
    ''' Equals dSplitPct × dP1Perm; only ReupdateSplitFlow computes it, and only when pass 1 has no
    ''' feed pressure; turning blending on resets it to zero.
    ''' </summary>
    Private dSplitFlow As Double
    ''' <summary>
    ''' Total product flow: pass 2 permeate + split flow + blend for two passes, or pass 1 permeate
    ''' + blend for one pass.
    ''' </summary>
    Public dFinalPerm As Double
    Private oCase As cROSAProjItem
    Private bTwoPass As Boolean
    ''' <summary>
    ''' Filled on Load from the system feed stream unit and reused for every flow label and the
    ''' split flow text.
    ''' </summary>
    Private sFlowUnit As String = ""
#End Region

    ''' <summary>
    ''' The order matters: fields and lock checkboxes are set first, then the layout for one or two
    ''' passes, then FieldSettings, which may overwrite texts with "Calculated" and run a first
    ''' calculation, and finally NumChecked, which derives the Update button state from the
    ''' checkboxes as they now stand.
    ''' </summary>
    Private Sub frmCokerCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Fill form
        Dim msg As String = ""

        ' Any runtime error jumps to L0, so a failure leaves the form only partly filled.
        On Error GoTo L0

        txtP1Feed.Text = dP1Feed.ToString("0.00")
        txtP1Rec.Text = (dP1Rec * 100).ToString("0.00")
        txtP1Perm.Text = dP1Perm.ToString("0.00")
        txtP1Flux.Text = dP1Flux.ToString("0.00")
        txtP2Feed.Text = dP2Feed.ToString("0.00")
        txtP2Rec.Text = (dP2Rec * 100).ToString("0.00")
        txtP2Perm.Text = dP2Perm.ToString("0.00")
        txtP2Flux.Text = dP2Flux.ToString("0.00")
        txtP1PermSplit.Text = (dSplitPct * 100).ToString("0.00")

        'flow unit labels
        sFlowUnit = oCase.RO_System.feed_stream.Flow.Unit
        lblP1FeedFlowUnit.Text = sFlowUnit
        lblP1PermFlowUnit.Text = sFlowUnit
        lblP1FluxUnit.Text = oCase.RO_System.Passes.Item(1).Ave_Flux.Unit
        lblP2FeedFlowUnit.Text = sFlowUnit
        lblP2PermFlowUnit.Text = sFlowUnit
        lblP2FluxUnit.Text = oCase.RO_System.Passes.Item(1).Ave_Flux.Unit
        lblFinalPermFlowUnit.Text = sFlowUnit
        lblBlendUnit.Text = sFlowUnit

        'check what calcs were last performed
        chkLockP1F.Checked = oCase.bP1F
        chkLockP1R.Checked = oCase.bP1R
        chkLockP1P.Checked = oCase.bP1P
        chkLockP2R.Checked = oCase.bP2R
        chkLockP2P.Checked = oCase.bP2P
        'blending
        chkBlend.Checked = oCase.RO_System.bBlendPermeate
        ' The blend flow is loaded only when blending is on; otherwise dBlendFlow stays 0 and adds
        ' nothing to the totals.
        If chkBlend.Checked Then
            txtBlend.Enabled = True
            txtBlend.Text = oCase.RO_System.BlendPermeateFlow.Value
            dBlendFlow = oCase.RO_System.BlendPermeateFlow.Value
        End If

        ' Single pass: pass 2 and the split are disabled, and stale pass 2 locks are cleared on
        ' both the checkboxes and the case, so that the five-way count in NumChecked can settle on
        ' exactly two.
        If bTwoPass = False Then
            GroupBox2.Enabled = False
            lblPS.Enabled = False
            txtP1PermSplit.Enabled = False
            chkLockP1P.Visible = True
            'clear pass 2 boxes
            If oCase.bP2P = True Or oCase.bP2R = True Then
                chkLockP2R.Checked = False
                chkLockP2P.Checked = False
                oCase.bP2R = False
                oCase.bP2P = False
            End If
            ' The final permeate starts as the pass 1 permeate; the blend is added only when a
            ' calculation runs.
            dFinalPerm = dP1Perm
            msg = "Specify two of the three parameters."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msg = rm.GetString("SpecTwo")
            lblP1Note.Text = msg
        Else
            ' Two passes: pass 1 permeate is never a lock here, because it is derived from pass 2
            ' feed plus split or blend. Unchecking and hiding it and clearing the case flag keeps
            ' the required count at three.
            lblP2Note.Visible = True
            chkLockP1P.Checked = False
            chkLockP1P.Visible = False
            oCase.bP1P = False
            txtP1Perm.ReadOnly = True
            lblPS.Enabled = True
            txtP1PermSplit.Enabled = True
            ' The split percent stays disabled while blending is on or either cState flag is set;
            ' chkBlendUpdate also forces the split to zero, so split and blend are not edited
            ' together.
            If oCase.RO_System.bBlendPermeate = True Or cState.bP1C_P1F = True Or cState.bP2C_P2F = True Then
                lblPS.Enabled = False
                txtP1PermSplit.Enabled = False
            End If
            msg = "To calculate the system flows based on pass 1 feed, specify two parameters in pass 1, plus one parameter in pass 2."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msg = rm.GetString("TwoPlusOne")
            lblP1Note.Text = msg
        End If

        FieldSettings()

        NumChecked()

        bFormLoaded = True

        Exit Sub
' Logs the error under the routine name; the rest of Load is skipped, including NumChecked and
' setting bFormLoaded.
L0:
        EH.LogError(Err, "frmCokerCalc_Load")
    End Sub

    ''' <summary>
    ''' Single pass branches only on pass 1 pressure. For two passes, four independent If blocks
    ''' each test zero or positive on both pressures, so at most one of them runs.
    ''' </summary>
    Private Sub FieldSettings()
        If bTwoPass = False Then
            'SinglePass
            If dP1FeedPress > 0 Then
                chkLockP1P.Enabled = False
                chkLockP1R.Enabled = False
                ' Checking the feed lock fires its handler, which makes txtP1Feed editable.
                chkLockP1F.Checked = True
                lblP1Note.Text = "Enter the feed flow and press [Enter]."
                txtP1Rec.Text = "Calculated"
                txtP1Perm.Text = "Calculated"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    lblP1Note.Text = rm.GetString("EnterFeed")
                    txtP1Rec.Text = rm.GetString("Calculated")
                    txtP1Perm.Text = rm.GetString("Calculated")
                End If
                UpdateP1SystemWithFeedPressure()
            Else
                UpdateP1System()
            End If
        Else
            ' Neither pass has a pressure, so the full flow balance runs at once with the values
            ' loaded from the case.
            If dP1FeedPress = 0 And dP2FeedPress = 0 Then
                UpdateP2System()
            End If

            'Pass 1 feed pressure is specified and pass 2 feed pressure is not specified

            If dP1FeedPress > 0 And dP2FeedPress = 0 Then
                chkLockP1P.Enabled = False
                chkLockP1R.Enabled = False
                chkLockP1F.Checked = True
                chkLockP2R.Enabled = False
                chkLockP2P.Checked = True
                txtP1Rec.Text = "Calculated"
                txtP1Perm.Text = "Calculated"
                txtP1Flux.Text = "Calculated"
                txtP2Flux.Text = "Calculated"
                txtP2Rec.Text = "Calculated"
                txtP2Feed.Text = "Calculated"
                lblP1Note.Text = "Specify the pass 1 feed flow."
                lblP2Note.Text = "Specify the pass 2 permeate flow."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    txtP1Rec.Text = rm.GetString("Calculated")
                    txtP1Perm.Text = rm.GetString("Calculated")
                    txtP1Flux.Text = rm.GetString("Calculated")
                    txtP2Flux.Text = rm.GetString("Calculated")
                    txtP2Rec.Text = rm.GetString("Calculated")
                    txtP2Feed.Text = rm.GetString("Calculated")
                    lblP1Note.Text = rm.GetString("SpecP1Feed")
                    lblP2Note.Text = rm.GetString("SpecP2Perm")
                End If
                UpdateP2SystemWithP1FeedPressure()
            End If

            'Pass 1 feed pressure is not specified and pass 2 feed pressure is specified

            If dP1FeedPress = 0 And dP2FeedPress > 0 Then
                chkLockP1P.Visible = True
                chkLockP1P.Enabled = False
                chkLockP1R.Enabled = True
                chkLockP2R.Enabled = False
                chkLockP2P.Enabled = False
                chkLockP1F.Checked = True
                chkLockP1R.Checked = True
                txtP2Rec.Text = "Calculated"
                txtP2Perm.Text = "Calculated"
                txtP2Flux.Text = "Calculated"
                txtFinalPerm.Text = "Calculated"
                lblP1Note.Text = "Specify two of the inputs."
                lblP2Note.Text = ""
                lblMsg.Text = "Pass 2 feed pressure is specified. Compute pass 2 flow using pass 1 feed and recovery."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    txtP2Rec.Text = rm.GetString("Calculated")
                    txtP2Perm.Text = rm.GetString("Calculated")
                    txtP2Flux.Text = rm.GetString("Calculated")
                    txtFinalPerm.Text = rm.GetString("Calculated")
                    lblP1Note.Text = rm.GetString("SpecTwo")
                    lblMsg.Text = rm.GetString("P1FlowUsingP2")
                End If
                UpdateP1System()
            End If

            'Both pass 1 feed pressure and pass 2 feed pressure are specified.

            If dP1FeedPress > 0 And dP2FeedPress > 0 Then
                chkLockP1F.Enabled = True
                chkLockP1F.Checked = True
                chkLockP1P.Enabled = False
                chkLockP1R.Enabled = False
                chkLockP2R.Enabled = False
                chkLockP2P.Enabled = False
                txtP1Rec.Text = "Calculated"
                txtP1Perm.Text = "Calculated"
                txtP1Flux.Text = "Calculated"
                txtP2Flux.Text = "Calculated"
                txtP2Rec.Text = "Calculated"
                txtP2Feed.Text = "Calculated"
                txtP2Perm.Text = "Calculated"
                txtFinalPerm.Text = "Calculated"
                lblP1Note.Text = "Specify the pass 1 feed flow."
                lblP2Note.Text = "All values are calculated."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    lblP1Note.Text = rm.GetString("SpecP1Feed")
                    lblP2Note.Text = rm.GetString("AllValsCalc")
                    txtP1Rec.Text = rm.GetString("Calculated")
                    txtP1Perm.Text = rm.GetString("Calculated")
                    txtP1Flux.Text = rm.GetString("Calculated")
                    txtP2Flux.Text = rm.GetString("Calculated")
                    txtP2Rec.Text = rm.GetString("Calculated")
                    txtP2Feed.Text = rm.GetString("Calculated")
                    txtP2Perm.Text = rm.GetString("Calculated")
                    txtFinalPerm.Text = rm.GetString("Calculated")
                End If
                UpdateP2SystemWithBothFeedPressures()
            End If
        End If
    End Sub


    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        'Set values back to the way they were
        ResetAll()
    End Sub

    ''' <summary>
    ''' Rereads flows and recoveries from the case. The split percent also comes from the case, and
    ''' ReupdateSplitFlow writes to it, so Reset shows the last split that was applied rather than
    ''' the one present at construction.
    ''' </summary>
    Private Sub ResetAll()
        dP1Feed = oCase.RO_System.Passes.Item(1).feed_stream.Flow.Value
        dP1Perm = oCase.RO_System.Passes.Item(1).permeate_stream.Flow.Value
        dP1Rec = oCase.RO_System.Passes.Item(1).Recovery
        dP1Flux = oCase.RO_System.Passes.Item(1).Ave_Flux.Value
        If oCase.RO_System.Passes.Count > 1 Then
            dP2Feed = oCase.RO_System.Passes.Item(2).feed_stream.Flow.Value
            dP2Perm = oCase.RO_System.Passes.Item(2).permeate_stream.Flow.Value
            dP2Rec = oCase.RO_System.Passes.Item(2).Recovery
            dP2Flux = oCase.RO_System.Passes.Item(2).Ave_Flux.Value
        End If
        dSplitPct = oCase.RO_System.Passes.Item(1).PermeateSplitPercent
        txtP1Feed.Text = dP1Feed.ToString("0.00")
        txtP1Rec.Text = (dP1Rec * 100).ToString("0.00")
        txtP1Perm.Text = dP1Perm.ToString("0.00")
        txtP1Flux.Text = dP1Flux.ToString("0.00")
        txtP2Feed.Text = dP2Feed.ToString("0.00")
        txtP2Rec.Text = (dP2Rec * 100).ToString("0.00")
        txtP2Perm.Text = dP2Perm.ToString("0.00")
        txtP2Flux.Text = dP2Flux.ToString("0.00")
        txtP1PermSplit.Text = (dSplitPct * 100).ToString("0.00")
        lblPermSplitFlow.Text = ""
        If bTwoPass Then
            ' Example: pass 2 permeate 80, split 0.1, pass 1 permeate 100 and blend 0 give 80 + 10
            ' + 0 = 90.
            dFinalPerm = dP2Perm + dSplitPct * dP1Perm + dBlendFlow
        Else
            dFinalPerm = dP1Perm + dBlendFlow
        End If
        txtFinalPerm.Text = dFinalPerm.ToString("0.00")

        ' Unchecking every lock fires each handler, so NumChecked disables Update until the user
        ' locks enough inputs again.
        chkLockP1F.Checked = False
        chkLockP1R.Checked = False
        chkLockP1P.Checked = False
        chkLockP2R.Checked = False
        chkLockP2P.Checked = False

        lblMsg.Text = ""
        lblPermSplitFlow.Text = ""
    End Sub


    ''' <summary>
    ''' Feed and recovery locked: feed 100 with recovery text "75" gives 0.75 × 100 = 75. A
    ''' non-numeric text raises a conversion error, which reaches the calling routine's error
    ''' handler.
    ''' </summary>
    Private Sub CalcP1Permeate()
        'lock feed and recovery
        dP1Rec = CType(txtP1Rec.Text, Double) / 100
        dP1Feed = CType(txtP1Feed.Text, Double)
        dP1Perm = dP1Rec * dP1Feed
        txtP1Perm.Text = dP1Perm.ToString("0.00")
        ' Flux is recomputed from the new permeate, using the pass 1 membrane area.
        txtP1Flux.Text = CalcFlux(1, dP1Perm).ToString("0.00")
    End Sub

    ''' <summary>
    ''' Feed and permeate locked: feed 120 and permeate 90 give 0.75, shown as "75.00". When
    ''' permeate exceeds feed, only the message is set and recovery and flux keep their old values.
    ''' </summary>
    Private Sub CalcP1Recovery()
        'lock feed and pass 1 permeate
        Dim msg As String = ""

        dP1Feed = CType(txtP1Feed.Text, Double)
        dP1Perm = CType(txtP1Perm.Text, Double)
        If dP1Perm > dP1Feed Then
            msg = "Pass 1 permeate cannot be greater than pass 1 feed!"
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msg = rm.GetString("PermWarning")
            lblMsg.Text = msg
            Exit Sub
        End If

        ' A zero feed skips the division, leaving recovery unchanged, but the flux is still
        ' refreshed.
        If dP1Feed > 0 Then
            dP1Rec = dP1Perm / dP1Feed
            txtP1Rec.Text = (dP1Rec * 100).ToString("0.00")
        End If

        txtP1Flux.Text = CalcFlux(1, dP1Perm).ToString("0.00")
    End Sub

    ''' <summary>
    ''' Recovery and permeate locked: permeate 90 at recovery 75 gives feed 90 / 0.75 = 120. A zero
    ''' recovery leaves the feed unchanged instead of dividing by zero.
    ''' </summary>
    Private Sub CalcP1Feed()
        'lock recovery and pass 1 permeate
        dP1Rec = CType(txtP1Rec.Text, Double) / 100
        dP1Perm = CType(txtP1Perm.Text, Double)
        If dP1Rec > 0 Then
            dP1Feed = dP1Perm / dP1Rec
            txtP1Feed.Text = dP1Feed.ToString("0.00")
        End If
        txtP1Flux.Text = CalcFlux(1, dP1Perm).ToString("0.00")
    End Sub

    ''' <summary>
    ''' Same derivation for pass 2: permeate divided by recovery, skipped when recovery is zero;
    ''' flux uses the pass 2 area.
    ''' </summary>
    Private Sub CalcP2Feed()
        'lock recovery and pass2 permeate
        dP2Rec = CType(txtP2Rec.Text, Double) / 100
        dP2Perm = CType(txtP2Perm.Text, Double)
        If dP2Rec > 0 Then
            dP2Feed = dP2Perm / dP2Rec
            txtP2Feed.Text = dP2Feed.ToString("0.00")
        End If
        txtP2Flux.Text = CalcFlux(2, dP2Perm).ToString("0.00")
    End Sub

    ''' <summary>
    ''' Two passes: the two pressures choose one of four routines, and their zero or positive tests
    ''' exclude each other. One pass: only the pass 1 pressure decides.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        If bTwoPass = True Then

            If dP1FeedPress = 0 And dP2FeedPress = 0 Then
                UpdateP2System()
            End If

            If dP1FeedPress > 0 And dP2FeedPress = 0 Then
                UpdateP2SystemWithP1FeedPressure()
            End If

            If dP1FeedPress = 0 And dP2FeedPress > 0 Then
                UpdateP2SystemWithP2FeedPressure()
            End If

            If dP1FeedPress > 0 And dP2FeedPress > 0 Then
                UpdateP2SystemWithBothFeedPressures()
            End If

        Else

            If dP1FeedPress = 0 Then UpdateP1System() Else UpdateP1SystemWithFeedPressure()

        End If

        btnClose.Focus()

    End Sub

    ''' <summary>
    ''' Checks the three pass 1 boxes, then runs the derivation that matches the checked pair:
    ''' feed+recovery gives permeate, feed+permeate gives recovery, and recovery+permeate gives
    ''' feed. NumChecked enables Update only at a count that fits the mode.
    ''' </summary>
    Private Sub UpdateP1System()

        Dim msg As String = ""
        On Error GoTo L0
        msg = "Numeric value required."
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msg = rm.GetString("NumReq")
        'check if p1 feed flow is a number only if the feed pressure isn't specified
        If Not IsNumeric(txtP1Feed.Text) And dP1FeedPress = 0 Then
            txtP1Feed.Focus()
            lblMsg.Text = msg
            Exit Sub
        End If

        'check if p1 rec is a number
        If Not IsNumeric(txtP1Rec.Text) And dP1FeedPress = 0 Then
            txtP1Rec.Focus()
            lblMsg.Text = msg
            Exit Sub
        End If
        'check if p1 perm is a number
        If Not IsNumeric(txtP1Perm.Text) And dP1FeedPress = 0 Then
            txtP1Perm.Focus()
            lblMsg.Text = msg
            Exit Sub
        End If

        If chkLockP1F.Checked = True And chkLockP1R.Checked = True Then
            CalcP1Permeate()
        End If

        If chkLockP1F.Checked = True And chkLockP1P.Checked Then            'calculate p1 recovery
            ' This rejects equal flows as well (100% recovery), before CalcP1Recovery runs, which
            ' itself rejects only permeate strictly greater than feed.
            If CType(txtP1Perm.Text, Double) >= CType(txtP1Feed.Text, Double) Then
                lblMsg.Text = "Pass 1 permeate flow must be less than the feed flow."
                Exit Sub
            Else
                CalcP1Recovery()
            End If
        End If

        If chkLockP1R.Checked = True And chkLockP1P.Checked Then            'calculate p1 feed
            CalcP1Feed()
        End If

        'special condition
        If dP1FeedPress > 0 Then
            dP1Feed = CType(txtP1Feed.Text, Double)
        End If

        ' Example: permeate 75 with blend 7.5 gives 82.5.
        dFinalPerm = dP1Perm + dBlendFlow

        Exit Sub
L0:
        MessageBox.Show(Err.Description, "UpdateP1System", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Validates every box when pass 1 has no pressure, then checks that the split lies in 0 to
    ''' below 100. It then solves one of four lock combinations, either forward from pass 1 feed or
    ''' backward from pass 2 values, and ends with the final permeate total.
    ''' </summary>
    Private Sub UpdateP2System()

        Dim msg As String = ""
        Dim msgstart As String = ""

        On Error GoTo L0

        msgstart = "Numeric value required."
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msgstart = rm.GetString("NumReq")
        ' Cleared so that an early exit shows no stale split flow; ReupdateSplitFlow rewrites it
        ' only when the split flow is positive.
        lblPermSplitFlow.Text = "" 'will be recalculated later

        On Error GoTo L0

        'check if p1feed is a number
        If Not IsNumeric(txtP1Feed.Text) And dP1FeedPress = 0 Then
            txtP1Feed.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        'check if p1 rec is a number
        If Not IsNumeric(txtP1Rec.Text) And dP1FeedPress = 0 Then
            txtP1Rec.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        'check if p1 perm is a number
        If Not IsNumeric(txtP1Perm.Text) And dP1FeedPress = 0 Then
            txtP1Perm.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        'check if p2 feed is a number
        If Not IsNumeric(txtP2Feed.Text) And dP1FeedPress = 0 Then
            txtP2Feed.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        'check if p2 rec is a number
        If Not IsNumeric(txtP2Rec.Text) And dP1FeedPress = 0 Then
            txtP2Rec.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        If Not IsNumeric(txtP2Perm.Text) And dP1FeedPress = 0 Then
            txtP2Perm.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        If Not IsNumeric(txtP1PermSplit.Text) And dP1FeedPress = 0 Then
            txtP1PermSplit.Focus()
            lblMsg.Text = msgstart
            Exit Sub
        End If

        ' With pass 1 pressure, the only value taken from the boxes is pass 2 permeate.
        If dP1FeedPress > 0 Then
            If IsNumeric(txtP2Perm.Text) Then dP2Perm = CType(txtP2Perm.Text, Double)
        End If

        If Not IsNumeric(txtP1PermSplit.Text) Then
            msg = "Invalid entry for split percent."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msg = rm.GetString("InvalidSplit")
            lblMsg.Text = msg
            txtP1PermSplit.Focus()
            Exit Sub
        End If

        ' A split of 100 would leave no pass 2 feed and make 1 - dSplitPct zero in the backward
        ' combinations below, so the accepted range is 0 up to, but not including, 100.
        If CType(txtP1PermSplit.Text, Double) >= 100 Or CType(txtP1PermSplit.Text, Double) < 0 Then       'oct 12, 2006, <0 , not <=0
            msg = "Invalid entry for split percent."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then msg = rm.GetString("InvalidSplit")
            lblMsg.Text = msg
            txtP1PermSplit.Focus()
            Exit Sub
        End If

        ' Refreshes the split from the current dP1Perm, so combinations that do not recompute pass
        ' 1 permeate still use a current split flow.
        If dP1FeedPress = 0 Then ReupdateSplitFlow()

        ' Feed, recovery and pass 2 recovery locked, solved forward. Example: feed 100 at 75%
        ' gives 75; a 10% split takes 7.5, leaving pass 2 feed 67.5; at 85% that gives 57.375,
        ' shown "57.38".
        If chkLockP1F.Checked And chkLockP1R.Checked And chkLockP2R.Checked Then
            'all three locked
            'pass 1 perm
            CalcP1Permeate()

            'pass 2 feed = p1 perm
            dP2Feed = dP1Perm

            ' Recomputed because CalcP1Permeate has just changed dP1Perm.
            ReupdateSplitFlow()

            'minus split flow from p1 perm to get p2 feed
            If dSplitFlow > 0 Then dP2Feed = dP1Perm - dSplitFlow

            'blend flow
            If dBlendFlow > 0 Then
                'deduct blend first, then if there still is split flow, deduct split from blend
                dP2Feed = dP1Perm - dBlendFlow
            End If

            'calculate p2 perm
            txtP2Feed.Text = dP2Feed.ToString("0.00")

            CalcP2Permeate()
        End If

        ' Feed, recovery and pass 2 permeate locked: pass 2 feed is derived as above, then
        ' CalcP2Recovery computes pass 2 recovery from the entered permeate.
        If chkLockP1F.Checked = True And chkLockP1R.Checked = True And chkLockP2P.Checked = True Then
            'pass 1 perm
            CalcP1Permeate()

            'pass 2 feed = p1 perm
            dP2Feed = dP1Perm

            ReupdateSplitFlow()

            'minus split flow from p1 perm to get p2 feed
            If dSplitFlow > 0 Then dP2Feed = dP1Perm - dSplitFlow
            'minus blend from p1 perm to get p2 feed
            If dBlendFlow > 0 Then
                'deduct blend first, then if there still is split flow, deduct split from blend
                dP2Feed = dP1Perm - dBlendFlow
            End If

            'calculate p2 rec
            txtP2Feed.Text = dP2Feed.ToString("0.00")
            CalcP2Recovery()
            ReupdateSplitFlow()
        End If

        ' Pass 1 feed, pass 2 recovery and pass 2 permeate locked, solved backward. Pass 2 feed is
        ' permeate / recovery; pass 1 permeate is that feed / (1 - split), or feed + blend when
        ' blending. Example: 67.5 / 0.9 = 75, which must stay below pass 1 feed before
        ' CalcP1Recovery runs.
        If chkLockP1F.Checked = True And chkLockP2R.Checked = True And chkLockP2P.Checked = True Then
            'pass 2 feed
            CalcP2Feed()
            
            'pass 1 perm =p2 feed
            'dP2Feed  + split flow + blend flow
            dP1Feed = CType(txtP1Feed.Text, Double)
            Dim dNewP1Perm As Double = dP2Feed / (1 - dSplitPct)
            If dBlendFlow > 0 Then dNewP1Perm = dP2Feed + dBlendFlow
            ' Equality is rejected as well, since it would mean 100% pass 1 recovery.
            If dNewP1Perm >= dP1Feed Then
                lblMsg.Text = "Pass 1 permeate cannot exceed pass 1 feed!"
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then lblMsg.Text = rm.GetString("P1PermLessThanFeed")
                txtP2Perm.Focus()
                Exit Sub
            Else
                dP1Perm = dNewP1Perm
                txtP1Perm.Text = dP1Perm.ToString("0.00")
            End If

            'calc p1rec
            CalcP1Recovery()

            ReupdateSplitFlow()
        End If

        ' Pass 1 recovery and both pass 2 values locked: pass 1 permeate is rebuilt from pass 2
        ' feed, and CalcP1Feed then divides it by pass 1 recovery. Pass 2 permeate is recomputed
        ' from the feed text, so it can shift by the two-decimal rounding of that text.
        If chkLockP1R.Checked = True And chkLockP2R.Checked = True And _
            chkLockP2P.Checked = True Then
            'lock p1 rec, p2 rec and p2 perm
            'invalid.. So calculate p1 perm based on p2 feed
            CalcP2Feed()
            dP1Perm = dP2Feed / (1 - dSplitPct)
            If dBlendFlow > 0 Then dP1Perm = dP2Feed + dBlendFlow
            txtP1Perm.Text = dP1Perm.ToString("0.00")

            'calc p1 feed
            CalcP1Feed()

            ReupdateSplitFlow()

            'calc p2 perm
            txtP2Feed.Text = dP2Feed.ToString("0.00")
            CalcP2Permeate()
        End If

        ' Read back from the box, so the total uses the displayed two-decimal value. Example:
        ' 57.38 + split 7.5 + blend 0 = 64.88.
        dP2Perm = CType(txtP2Perm.Text, Double)
        If dSplitFlow > 0 Then
            dFinalPerm = dP2Perm + dSplitFlow
        Else
            dFinalPerm = dP2Perm
        End If
        dFinalPerm += dBlendFlow

        'write to field
        txtFinalPerm.Text = dFinalPerm.ToString("0.00")

        Exit Sub
L0:
        MessageBox.Show(Err.Description, "UpdateP2System", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' The feed is read from its formatted text, so a feed rounded to two decimals feeds the
    ''' product.
    ''' </summary>
    Private Sub CalcP2Permeate()
        'Get user given values
        dP2Rec = CType(txtP2Rec.Text, Double) / 100
        dP2Feed = CType(txtP2Feed.Text, Double)

        dP2Perm = dP2Rec * dP2Feed

        txtP2Perm.Text = dP2Perm.ToString("0.00")
        txtP2Flux.Text = CalcFlux(2, dP2Perm).ToString("0.00")
    End Sub

    ''' <summary>
    ''' Always stores the split percent from the box into the case. With pass 1 pressure it returns
    ''' before the flow step, leaving dSplitFlow and the stored split flow unchanged. Example: "10"
    ''' with permeate 75 stores 0.1, and the flow 7.5 is shown as "7.50" plus the unit.
    ''' </summary>
    Private Sub ReupdateSplitFlow()
        'call this to make sure the splitflow is reserved.. also calculates the split flow rate

        dSplitPct = CType(txtP1PermSplit.Text, Double) / 100
        oCase.RO_System.Passes.Item(1).PermeateSplitPercent = dSplitPct
        'the calculation below is deferred to the part where the inputs are given
        If dP1FeedPress > 0 Then Exit Sub

        dSplitFlow = dSplitPct * dP1Perm
        oCase.RO_System.Passes.Item(1).PermeateSplitFlow.Value = dSplitFlow
        If dSplitFlow > 0 Then lblPermSplitFlow.Text = dSplitFlow.ToString("0.00") & " " & sFlowUnit

    End Sub

    ''' <summary>
    ''' When permeate exceeds feed, only the message is set, in either culture; recovery and flux
    ''' keep their old values.
    ''' </summary>
    Private Sub CalcP2Recovery()
        'lock pass 2 feed and pass 2 permeate

        dP2Feed = CType(txtP2Feed.Text, Double)
        dP2Perm = CType(txtP2Perm.Text, Double)
        If dP2Perm > dP2Feed Then
            lblMsg.Text = "Pass 2 permeate cannot be greater than pass 2 feed!"
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                lblMsg.Text = rm.GetString("P2PermLessThanFeed")
                Exit Sub
            End If
        Else
            ' A zero feed skips the recovery division, but the flux is still refreshed.
            If dP2Feed > 0 Then
                dP2Rec = dP2Perm / dP2Feed
                txtP2Rec.Text = (dP2Rec * 100).ToString("0.00")
            End If

            txtP2Flux.Text = CalcFlux(2, dP2Perm).ToString("0.00")
        End If
    End Sub

    ''' <summary>
    ''' The pass total area is recomputed in the unit index of the pass permeate flow, and the flux
    ''' is then taken from the permeate flow and that area; nPassNum selects pass 1 or 2.
    ''' </summary>
    Private Function CalcFlux(ByVal nPassNum As Int16, ByVal dPermFlow As Double) As Double
        Dim sMsg As String = ""
        Dim dFlux As Double = 0
        Dim nFlowUnit As Int16 = oCase.RO_System.Passes.Item(nPassNum).permeate_stream.Flow.Unit_Index
        RosaMain.CalcTotalAreainPass(oCase.RO_System.Passes.Item(nPassNum), nFlowUnit)
        dFlux = RosaMain.CalFlux(nFlowUnit, dPermFlow, oCase.RO_System.Passes.Item(nPassNum).TotalArea.Value, sMsg, "frmCokerCalc")
        Return dFlux
    End Function

    ''' <summary>
    ''' Opens the application's compiled help file, owned by this form.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Help.ShowHelp(Me, "Rosa62.chm")
    End Sub

    ''' <summary>
    ''' Checked makes the field editable and unchecked makes it read-only. The lock count is redone,
    ''' and the flag is written to the case at once, so Cancel does not restore it.
    ''' </summary>
    Private Sub chkLockP1R_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLockP1R.CheckedChanged
        'locks the pass 1 recovery field from editing. Also has a flag in oCase for this value that will be used during the calc engine run 
        If chkLockP1R.Checked Then
            txtP1Rec.ReadOnly = False
        Else
            txtP1Rec.ReadOnly = True
        End If
        NumChecked()
        oCase.bP1R = chkLockP1R.Checked
    End Sub

    ''' <summary>
    ''' Same pattern for the pass 1 feed lock.
    ''' </summary>
    Private Sub chkLockP1F_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLockP1F.CheckedChanged
        If chkLockP1F.Checked Then
            txtP1Feed.ReadOnly = False
        Else
            txtP1Feed.ReadOnly = True
        End If
        NumChecked()
        oCase.bP1F = chkLockP1F.Checked
    End Sub

    ''' <summary>
    ''' Same pattern for the pass 2 recovery lock.
    ''' </summary>
    Private Sub chkLockP2R_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLockP2R.CheckedChanged
        If chkLockP2R.Checked Then
            txtP2Rec.ReadOnly = False
        Else
            txtP2Rec.ReadOnly = True
        End If
        NumChecked()
        oCase.bP2R = chkLockP2R.Checked
    End Sub

    ''' <summary>
    ''' Same pattern for the pass 2 permeate lock.
    ''' </summary>
    Private Sub chkLockP2P_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLockP2P.CheckedChanged
        If chkLockP2P.Checked Then
            txtP2Perm.ReadOnly = False
        Else
            txtP2Perm.ReadOnly = True
        End If
        NumChecked()
        oCase.bP2P = chkLockP2P.Checked
    End Sub

    ''' <summary>
    ''' Same pattern for the pass 1 permeate lock, which Load unchecks and hides for two passes.
    ''' </summary>
    Private Sub chkLockP1P_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLockP1P.CheckedChanged
        If chkLockP1P.Checked Then
            txtP1Perm.ReadOnly = False
        Else
            txtP1Perm.ReadOnly = True
        End If
        NumChecked()
        oCase.bP1P = chkLockP1P.Checked
    End Sub

    ''' <summary>
    ''' Counts the five locks. Two passes need exactly 3 to enable Update, with 4 reported as
    ''' over-specified and fewer than 3 as under-specified; one pass needs exactly 2. The pressure
    ''' blocks at the end then override both the button state and the message for their modes.
    ''' </summary>
    Private Sub NumChecked()
        'keep a record of how many have been switched
        Dim nSwitchedNum As Int16 = 0
        Dim sOver As String = "Over-specified."
        Dim sUnder As String = "Under-specified."

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sOver = rm.GetString("OverSpec")
            sUnder = rm.GetString("UnderSpec")
        End If
        ' Cleared first so that the message always reflects the current count.
        lblMsg.Text = ""

        If chkLockP1F.Checked Then nSwitchedNum += 1
        If chkLockP1R.Checked Then nSwitchedNum += 1
        If chkLockP1P.Checked Then nSwitchedNum += 1
        If chkLockP2R.Checked Then nSwitchedNum += 1
        If chkLockP2P.Checked Then nSwitchedNum += 1

        If bTwoPass Then
            If nSwitchedNum = 3 Then
                btnUpdate.Enabled = True
            Else

                btnUpdate.Enabled = False
                'analyze whether u-spec or over-spec
                If nSwitchedNum = 4 Then
                    lblMsg.Text = sOver
                End If
                If nSwitchedNum < 3 Then
                    lblMsg.Text = sUnder
                End If
            End If
        End If

        If bTwoPass = False Then
            If nSwitchedNum = 2 Then
                btnUpdate.Enabled = True
            Else
                btnUpdate.Enabled = False
            End If

            'analyze whether u-spec or over-spec
            If nSwitchedNum = 1 Then
                lblMsg.Text = sUnder
            End If
            If nSwitchedNum = 3 Then
                lblMsg.Text = sOver
            End If
        End If

        ' With pass 1 pressure, the flows follow from that pressure rather than from a lock count,
        ' so Update is always enabled and the message explains which inputs remain.
        If dP1FeedPress > 0 And dP2FeedPress = 0 Then
            If Not bTwoPass Then
                lblMsg.Text = "Since the feed pressure has been specified, only the feed flow can be entered."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    lblMsg.Text = rm.GetString("P1FP")
                End If
            Else
                lblMsg.Text = "Since the feed pressure has been specified, only the feed flow and pass 2 permeate can be entered."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    lblMsg.Text = rm.GetString("P2FP")
                End If
            End If
            btnUpdate.Enabled = True
        End If

        'Pass 1 feed pressure is not specified and pass 2 feed pressure is specified

        If dP1FeedPress = 0 And dP2FeedPress > 0 Then
            If nSwitchedNum = 2 Then
                btnUpdate.Enabled = True
                lblMsg.Text = "Pass 2 feed pressure is specified. Compute pass 2 flow using pass 1 feed and recovery."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                    lblMsg.Text = rm.GetString("P2FPSpec")
                End If
            End If
        End If

        'Both pass 1 feed pressure and pass 2 feed pressure are specified.
        If dP1FeedPress > 0 And dP2FeedPress > 0 Then
            btnUpdate.Enabled = True
            lblMsg.Text = "Both pass feed pressures are specified. Enter pass 1 feed."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                lblMsg.Text = rm.GetString("BothFP")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Accepts the form and sets the shared cState split flag from whether the split fraction is
    ''' positive.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        bAccept = True
        'update state
        If dSplitPct > 0 Then
            cState.bPermeateSplit = True
        Else
            cState.bPermeateSplit = False
        End If
        Me.Close()
    End Sub

   
    ''' <summary>
    ''' The split and lock flags already written into the case are not rolled back here.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        bAccept = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Turns Enter into Tab so that focus leaves the box and txtP1Feed_Leave runs UpdateP1FeedFlow.
    ''' </summary>
    Private Sub txtP1Feed_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP1Feed.KeyPress
        Dim KeyAscii As Int16 = Asc(e.KeyChar)

        If KeyAscii = 13 Then 'enter keypress
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtP1Feed_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtP1Feed.Leave
        UpdateP1FeedFlow()
    End Sub

    ''' <summary>
    ''' A non-numeric feed is ignored and dP1Feed keeps its value. In feed-pressure modes, focus
    ''' then moves toward the next input the mode expects: Close when pass 2 has a pressure,
    ''' otherwise the pass 2 permeate box.
    ''' </summary>
    Private Sub UpdateP1FeedFlow()

        If IsNumeric(txtP1Feed.Text) Then
            dP1Feed = CType(txtP1Feed.Text, Double)
            If dP1FeedPress > 0 Then
                If bTwoPass = False Then
                    btnClose.Focus()
                End If

                If dP2FeedPress > 0 Then
                    btnClose.Focus()
                Else
                    txtP2Perm.Focus()
                End If
            End If
        End If

    End Sub

    Private Sub txtP2Perm_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP2Perm.KeyPress
        Dim KeyAscii As Int16 = Asc(e.KeyChar)

        If KeyAscii = 13 Then 'enter keypress
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtP2Perm_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtP2Perm.Leave
        UpdateP2PermFlow()
    End Sub

    ''' <summary>
    ''' Pass 2 permeate is stored on leaving the box only in pass-1-pressure modes, where it is one
    ''' of the user inputs.
    ''' </summary>
    Private Sub UpdateP2PermFlow()
        If dP1FeedPress > 0 Then
            If IsNumeric(txtP2Perm.Text) Then
                dP2Perm = CType(txtP2Perm.Text, Double)
                btnClose.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' In this mode only the feed flow is captured; placeholder or other non-numeric text gives 0.
    ''' </summary>
    Private Sub UpdateP1SystemWithFeedPressure()
        If IsNumeric(txtP1Feed.Text) Then
            dP1Feed = CType(txtP1Feed.Text, Double)
        Else 'from the button
            dP1Feed = 0
        End If

    End Sub

    ''' <summary>
    ''' Both pressures set: the pass 1 feed flow is the only value captured, and non-numeric text
    ''' gives 0.
    ''' </summary>
    Private Sub UpdateP2SystemWithBothFeedPressures()
        If IsNumeric(txtP1Feed.Text) Then
            dP1Feed = CType(txtP1Feed.Text, Double)
        Else 'from the button
            dP1Feed = 0
        End If
    End Sub

    ''' <summary>
    ''' Captures pass 1 feed and pass 2 permeate, with non-numeric text giving 0, then checks the
    ''' split text. ReupdateSplitFlow then stores only the split percent, because pass 1 pressure
    ''' makes it return before the flow step.
    ''' </summary>
    Private Sub UpdateP2SystemWithP1FeedPressure()
        If IsNumeric(txtP1Feed.Text) Then
            dP1Feed = CType(txtP1Feed.Text, Double)
        Else 'from the button
            dP1Feed = 0
        End If

        If IsNumeric(txtP2Perm.Text) Then
            dP2Perm = CType(txtP2Perm.Text, Double)
        Else 'from the button
            dP2Perm = 0
        End If

        If Not IsNumeric(txtP1PermSplit.Text) Then
            lblMsg.Text = "Invalid entry for split percent."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then lblMsg.Text = rm.GetString("InvalidSplit")
            txtP1PermSplit.Focus()
            Exit Sub
        End If

        ReupdateSplitFlow()
    End Sub

    ''' <summary>
    ''' Runs the pass 1 balance, then shows pass 2 feed as the whole pass 1 permeate, with no split
    ''' or blend deducted.
    ''' </summary>
    Private Sub UpdateP2SystemWithP2FeedPressure()
        UpdateP1System()
        txtP2Feed.Text = dP1Perm.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Turning blending on proposes a default blend and forces the split to zero, so blend and
    ''' split are not both active. Turning it off keeps the old blend in dOldBlendFlow, zeros
    ''' dBlendFlow and re-enables the split only for two passes.
    ''' </summary>
    Private Sub chkBlendUpdate(ByVal bOn As Boolean)

        On Error GoTo L0
        If bOn = True Then
            txtBlend.Enabled = True
            lblBlendUnit.Enabled = True
            ' Example: two passes with pass 1 permeate 75 propose a blend of 7.5, shown "7.50".
            dBlendFlow = CalcBlendFlow()
            txtBlend.Text = dBlendFlow.ToString("0.00")
            txtBlend.Focus()
            ' Assigning the integer 0 makes the split box read "0".
            txtP1PermSplit.Text = 0
            txtP1PermSplit.Enabled = False
            lblPermSplitFlow.Visible = False
            dSplitPct = 0
            dSplitFlow = 0
        Else
            dOldBlendFlow = dBlendFlow
            dBlendFlow = 0
            txtBlend.Text = ""
            txtBlend.Enabled = False
            lblBlendUnit.Enabled = False
            If bTwoPass Then
                txtP1PermSplit.Enabled = True
                lblPermSplitFlow.Visible = True
            End If
        End If

        Exit Sub
L0:
        MessageBox.Show(Err.Description)
    End Sub

    ''' <summary>
    ''' Default blend is 10% of pass 1 permeate for two passes, or of pass 1 feed for one pass;
    ''' permeate 75 gives 7.5.
    ''' </summary>
    Private Function CalcBlendFlow() As Double
        If bTwoPass Then
            Return 0.1 * dP1Perm
        Else
            Return 0.1 * dP1Feed
        End If
    End Function

    ''' <summary>
    ''' Turns Enter into Tab so that leaving the box runs CheckBlendFlow.
    ''' </summary>
    Private Sub txtBlend_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBlend.KeyPress
        Dim KeyAscii As Int16 = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtBlend_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBlend.Leave
        CheckBlendFlow()
    End Sub

    ''' <summary>
    ''' A numeric blend is stored and the balance for the pass count is rerun. For two passes, a
    ''' blend above pass 1 permeate is refused and the box cleared. Non-numeric text clears the box
    ''' and leaves dBlendFlow unchanged.
    ''' </summary>
    Private Sub CheckBlendFlow()
        Dim sTitle As String = ""
        Dim sMsg As String = ""

        If IsNumeric(txtBlend.Text) Then
            If bTwoPass Then
                If CType(txtBlend.Text, Double) > dP1Perm Then
                    'not possible
                    If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                        sMsg = rm.GetString("OverBlendMsg")
                        sTitle = ""
                    Else
                        sMsg = "Sorry, you can't blend more than the permeate flow from the previous pass."
                        sTitle = "Over-blending"
                    End If
                    MessageBox.Show(sMsg, sTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtBlend.Text = ""
                Else
                    dBlendFlow = CType(txtBlend.Text, Double)
                    ' The full pass 2 balance reruns whatever the pressure mode, so every total
                    ' includes the new blend.
                    UpdateP2System()
                End If
            Else
                dBlendFlow = CType(txtBlend.Text, Double)
                UpdateP1System()
            End If
        Else
            txtBlend.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Converting CheckState to Boolean maps Unchecked (0) to False, and both Checked and
    ''' Indeterminate to True.
    ''' </summary>
    Private Sub chkBlend_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBlend.CheckStateChanged
        '0 = off, 1=on, 2=indeterminate

        chkBlendUpdate(CType(chkBlend.CheckState, Boolean))
    End Sub

    Private Sub chkBlend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBlend.Click
    End Sub
End Class
