' The code keeps the form's controls and its session state in step with the selected case of the
' project, and writes the user's feed-water edits back into that case. CaseChanged is the hub. It
' makes the chosen case current, resets pass, stage and feed to 1, and derives the pass count and
' permeate-split flag. It then refreshes the feed, project-level and pass-1 panels and rebuilds
' the feed-number list. While it runs, bCaseChanging is set, so handlers that read it, such as the
' water-type handler, can skip work meant only for a user edit. The event handlers return early
' until bFormLoaded is set, and a feed-count change waits on a short timer until the mouse button
' is released.
Option Strict Off
Option Explicit On

Imports rosa.RosaCalcEngine
Imports System.Globalization
Imports System.Resources

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form
#Region "variables"

#End Region

#Region "controls"
#End Region

    ''' <summary>
    ''' Every later step indexes oProject with cState.nCurrentCase, so the case number taken from
    ''' cboCase must be stored before anything else is read. Pass 1 is the starting point for all
    ''' per-pass display.
    ''' </summary>
    Private Sub CaseChanged()
        Dim i As Short
        Dim sCfgPrintOut As String = ""
        On Error GoTo ErrHandler
        Dim sFile2Read As String

        ' Raised before any control is touched, so handlers fired by the updates below see a case
        ' change in progress. Both the normal exit and the error handler clear it.
        bCaseChanging = True

        ' The selection is written to the log file only when the state is not read-only.
        If cState.bReadOnly = False Then PrintLine(RosaMain.LogFile, "Case #" & cboCase.SelectedItem & " selected.")

        cState.nCurrentCase = cboCase.SelectedItem
        cState.dTemperature = oProject(cState.nCurrentCase).WaterFed.Temperature.Value
        cState.nCurrentPass = 1
        cState.nCurrentStage = 1
        cState.nCurrentFeed = 1
        ' The stage key matches the pass 1 and stage 1 set just above; the water-type handler
        ' resets the same pair.
        cState.sCurrentActiveStage = "P1S1"

        cState.bDraw = True

        cState.nPasses = oProject(cState.nCurrentCase).RO_System.Passes.Count

        ' The same-element result is computed from pass 1 only.
        mblnUseSameElement = bSameElement(oProject(cState.nCurrentCase).RO_System.Passes(1), "cboCase")
        ' A single-pass case cannot split permeate, so its split flow and percent are zeroed in
        ' the model itself, not just on screen. The test below therefore always leaves
        ' bPermeateSplit False for such a case.
        If cState.nPasses = 1 Then
            oProject(cState.nCurrentCase).RO_System.Passes(CType(1, Object)).PermeateSplitFlow.Value = 0
            oProject(cState.nCurrentCase).RO_System.Passes(CType(1, Object)).PermeateSplitPercent = 0

        End If

        ' VB's And does not short-circuit, so all three operands are evaluated. The split counts
        ' only when flow and percent are both positive and there are exactly two passes; for
        ' example, flow 5 with percent 0 gives False. Fluxes are recomputed only in the split
        ' case.
        If oProject(cState.nCurrentCase).RO_System.Passes(CType(1, Object)).PermeateSplitFlow.Value > 0 And oProject(cState.nCurrentCase).RO_System.Passes(CType(1, Object)).PermeateSplitPercent > 0 And cState.nPasses = 2 Then
            cState.bPermeateSplit = True
            RunFluxCalcs(cState.nCurrentCase, "case changed")
        Else
            cState.bPermeateSplit = False
        End If


        ' With a pass count other than 1 or 2, neither block runs and the pass radio buttons keep
        ' their previous state.
        If cState.nPasses = 1 Then
            rb1Pass.Checked = True
            rbCurrentPass1.Checked = True
            rbCurrentPass2.Enabled = False
        End If

        If cState.nPasses = 2 Then
            rb2Pass.Checked = True
            rbCurrentPass1.Checked = True
            rbCurrentPass2.Enabled = True
        End If

        ' The CheckedChanged handler of this box runs EnterSolutes only when the value actually
        ' changes and the form is loaded.
        chkEnterSolutes.Checked = oProject(cState.nCurrentCase).EnterIons

        Scaling(False, "cboCase")

        DisplayFeedingData(oProject(cState.nCurrentCase).EnterIons, "CaseChanged")
        ' Pass configuration inputs start disabled and greyed for every newly selected case.
        PassConfigControls(False, "cboCase_SelectedIndexChanged") 'disable all pass config control
        DisplayProjCaseData(oProject(cState.nCurrentCase), "CaseChanged")


        DisplayPassData(oProject(cState.nCurrentCase).RO_System.Passes(1), "CaseChanged")
        ' The scaling recovery is copied from pass 1's recovery, after pass 1 has been displayed.
        oProject(cState.nCurrentCase).ScalingRecovery = oProject(cState.nCurrentCase).RO_System.Passes(CType(1, Object)).Recovery


        ' The scaling tab is not left open for a case that does not enter ions.
        If TabControl1.SelectedIndex = m_Tab.Scaling And oProject(cState.nCurrentCase).EnterIons = False Then
            TabControl1.SelectedIndex = m_Tab.feed
        End If

        ' Status text is built only for en-US and zh-CN. Any other culture leaves sCfgPrintOut
        ' empty, which blanks the label. Example: case 2 of 3 reads "Case 2 of 3" in en-US.
        If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
            sCfgPrintOut = "Case " & cState.nCurrentCase & " of " & oProject.GetMaxCaseNum()
        End If

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sCfgPrintOut = rm.GetString("ThisCase") & " " & cState.nCurrentCase & " / " & oProject.GetMaxCaseNum()
        End If

        ToolStripStatusLabel4.Text = sCfgPrintOut

        ' Only the upper bound is checked before the case number is pushed into the bar.
        If cState.nCurrentCase <= CaseBar.Maximum Then
            CaseBar.Value = cState.nCurrentCase
        End If


        ' Only nine case radio buttons exist, so for case 10 or above all are unchecked rather
        ' than showing a wrong case.
        Select Case cState.nCurrentCase
            Case 1 : rbCase1.Checked = True
            Case 2 : rbCase2.Checked = True
            Case 3 : rbCase3.Checked = True
            Case 4 : rbCase4.Checked = True
            Case 5 : rbCase5.Checked = True
            Case 6 : rbCase6.Checked = True
            Case 7 : rbCase7.Checked = True
            Case 8 : rbCase8.Checked = True
            Case 9 : rbCase9.Checked = True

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

        'here after changing case.
        Me.cboFeedNo.Items.Clear()

        ' The list holds 1 to Count as strings. A case with no feeds leaves it empty and
        ' unselected; otherwise selecting index 0 raises cboFeedNo_SelectedIndexChanged for feed
        ' 1.
        For i = 1 To CType(oProject(cState.nCurrentCase).WaterFeeds.Count, Short)
            Me.cboFeedNo.Items.Add(CStr(i))
        Next
        If Me.cboFeedNo.Items.Count > 0 Then
            Me.cboFeedNo.SelectedIndex = 0
        End If

        ' logo.html is loaded from the startup folder only if it exists; a missing file is skipped
        ' silently.
        sFile2Read = Application.StartupPath & "\logo.html"
        If System.IO.File.Exists(sFile2Read) = True Then
            WebBrowser1.Navigate(sFile2Read)
        End If
        Me.UpdateSystemValues()

        bCaseChanging = False

        Exit Sub

' Any error skips the remaining steps, clears bCaseChanging and is logged.
ErrHandler:
        bCaseChanging = False
        RosaMain.EH.LogError(Err, "frmMain:CaseChanged")


    End Sub
    ''' <summary>
    ''' Copies the case-level values of oP into the configuration controls and derives cState's
    ''' three recirculation flags from its pass streams. A Nothing case leaves everything untouched.
    ''' </summary>
    Private Sub DisplayProjCaseData(ByVal oP As cROSAProjItem, ByVal sFrom As String, Optional ByVal intFeedIdx As Integer = 1)
        On Error GoTo ErrHandler

        If oP Is Nothing = False Then
            With oP
                ' FindStringExact returns -1 when the name is not in the list, which clears the
                ' selection.
                Me.cboBalChem.SelectedIndex = cboBalChem.FindStringExact(.Balance_Chem.RName)
                Me.cboScalingDosingChem.SelectedIndex = cboScalingDosingChem.FindStringExact(.Dosing_Chem.RName)
                Me.txtPD.Text = .PressureDrop.Value.ToString("0.000")
                Me.lblPdUnit.Text = .PressureDrop.Unit
                Me.txtDesignNotes.Text = .Note
                Me.txtConfigFeedFlow.Text = getFormatedNum(.WaterFed.Flow.Value)
                Me.txtConfigPermFlow.Text = getFormatedNum(.RO_System.permeate_stream.Flow.Value)
                ' Recovery is held as a fraction, so 0.75 displays as 75.
                Me.txtConfigRecovery.Text = getFormatedNum(.RO_System.Recovery * 100)

                UpdateElementsList("DisplayProjCaseData")
                Me.mblnEnableScaling = Me.ChkScaling()

                UpdateTemperatures("DisplayProjCaseData")

                'set BlendPermeateFlow as output variable
                Me.chkBlendPerm.Checked = .RO_System.bBlendPermeate

                ' A blend flow of zero or less is shown as sNone instead of a number.
                If .RO_System.BlendPermeateFlow.Value > 0 Then
                    Me.txtBlendPermFlow.Text = getFormatedNum(.RO_System.BlendPermeateFlow.Value)
                Else
                    Me.txtBlendPermFlow.Text = Me.sNone
                End If

                Me.chkSmallComm.Checked = .SmallCommercial
                .RO_System.EnablePWTdP = True

                ' The recirculation check box is usable only when the case has more than one pass.
                If .RO_System.Passes.Count > 1 Then
                    Me.chkRecirc1.Enabled = True
                Else
                    Me.chkRecirc1.Enabled = False
                End If

                ' With zero feeds the spinner shows 1. That differs from the count, so if this
                ' changes the spinner's value, the timer tick will call UpdateFeedStreams.
                If oP.WaterFeeds.Count > 0 Then
                    Me.udFeedStreams.Value = CType(oP.WaterFeeds.Count, Decimal)
                Else
                    Me.udFeedStreams.Value = 1
                End If

                ' This tests cState.nPasses, not oP's own pass count, so it relies on the caller
                ' having set nPasses for the same case, as CaseChanged does.
                If cState.nPasses = 2 Then 'feed to pass 2
                    Me.cboDosingChem.SelectedIndex = Me.cboDosingChem.FindStringExact(.RO_System.Passes.Item(CType(2, Object)).SideFeed.Dosing_Chem.RName)
                End If

                ' When called from CaseChanged, cboFeedNo still holds the previous case's feed
                ' list. CaseChanged selects the first feed again after rebuilding it.
                If Me.cboFeedNo.Items.Count > 0 Then
                    Me.cboFeedNo.SelectedIndex = 0
                End If

                ' The two pass-2 flags are recomputed only for exactly two passes; with any other
                ' count they keep their previous values.
                If oP.RO_System.Passes.Count = 2 Then
                    If oP.RO_System.Passes.Item(CType(1, Object)).SideStream > 0 Then
                        cState.bP2C_P1F = True
                    Else
                        cState.bP2C_P1F = False
                    End If

                    If oP.RO_System.Passes.Item(CType(2, Object)).Stages.Item(CType(1, Object)).RecircleStream.Flow.Value > 0 Then
                        cState.bP2C_P2F = True
                    Else
                        cState.bP2C_P2F = False
                    End If
                End If

                ' The pass 1 flag is always recomputed, from the recirculation flow of pass 1
                ' stage 1.
                If oP.RO_System.Passes.Item(CType(1, Object)).Stages.Item(CType(1, Object)).RecircleStream.Flow.Value > 0 Then
                    cState.bP1C_P1F = True
                Else
                    cState.bP1C_P1F = False
                End If

                cState.bDraw = True

            End With
        End If

        Exit Sub

ErrHandler:
        RosaMain.EH.LogError(Err, "frmMain:DisplayProjCaseData")


    End Sub

    ''' <summary>
    ''' For pass 1, and for pass 2 when the case has exactly two passes, the average flux is cleared
    ''' and the pass's own current feed flow is fed back through ChangePassFlow as a feed change.
    ''' Flux is thereby recomputed with the flow unchanged.
    ''' </summary>
    Private Sub RunFluxCalcs(ByVal nCase As Short, ByVal sFrom As String)

        Dim currentPass As Integer = 1

        Dim PassFlow As Double

        On Error GoTo ErrHandler

        oProject(nCase).RO_System.Passes.Item(CType(1, Object)).Ave_Flux.Value = 0
        PassFlow = oProject(nCase).RO_System.Passes.Item(CType(1, Object)).feed_stream.Flow.Value
        ChangePassFlow(currentPass, PassFlow, m_PassOpt.feed, "frmMain:RunFluxCalcs")

        If oProject(nCase).RO_System.Passes.Count = 2 Then
            currentPass = 2
            oProject(nCase).RO_System.Passes.Item(CType(2, Object)).Ave_Flux.Value = 0
            PassFlow = oProject(nCase).RO_System.Passes.Item(CType(2, Object)).feed_stream.Flow.Value
            ChangePassFlow(currentPass, PassFlow, m_PassOpt.feed, "frmMain:RunFluxCalcs")


        End If

        Exit Sub

ErrHandler:
        RosaMain.EH.LogError(Err, "frmMain:RunFluxCalcs")
    End Sub
    ''' <summary>
    ''' Enables or disables the pass-level dosing, pH and degassing inputs together. Their labels
    ''' turn yellow under colour scheme 0, blue under any other scheme, and grey when disabled.
    ''' </summary>
    Private Sub PassConfigControls(ByVal bState As Boolean, ByVal sFrom As String)
        Me.cboDosingChem.Enabled = bState
        Me.txtAdjPh.Enabled = bState
        Me.rbNoDegas.Enabled = bState
        Me.rbPctCarbonRem.Enabled = bState
        Me.rbCO2Press.Enabled = bState
        Me.txtPctDegas.Enabled = bState

        If bState Then
            If cState.nColorScheme = 0 Then
                Me.lblDosingChem.ForeColor = System.Drawing.Color.Yellow
                Me.lblAdjPh.ForeColor = System.Drawing.Color.Yellow
                Me.lblNoDegas.ForeColor = System.Drawing.Color.Yellow
                Me.lblPctCarbon.ForeColor = System.Drawing.Color.Yellow
                Me.lblCo2Press.ForeColor = System.Drawing.Color.Yellow
            Else
                Me.lblDosingChem.ForeColor = System.Drawing.Color.Blue
                Me.lblAdjPh.ForeColor = System.Drawing.Color.Blue
                Me.lblNoDegas.ForeColor = System.Drawing.Color.Blue
                Me.lblPctCarbon.ForeColor = System.Drawing.Color.Blue
                Me.lblCo2Press.ForeColor = System.Drawing.Color.Blue
            End If
        Else
            Me.lblDosingChem.ForeColor = System.Drawing.Color.Gray
            Me.lblAdjPh.ForeColor = System.Drawing.Color.Gray
            Me.lblNoDegas.ForeColor = System.Drawing.Color.Gray
            Me.lblPctCarbon.ForeColor = System.Drawing.Color.Gray
            Me.lblCo2Press.ForeColor = System.Drawing.Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen water type name and ID into the case feed, the system feed, pass 1's feed
    ''' and every feed stream. It then refreshes the element types and the hysteresis button.
    ''' </summary>
    Private Sub cboWater_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWater.SelectedIndexChanged
        Dim IStream As Short
        Dim m_IStage As Short
        Dim sWaterType As String
        Dim lSelectedWater As Long
        Dim oldWaterType As Short

        ' These early exits come before the error handler is installed.
        If Not bFormLoaded Then Exit Sub
        If Me.cboWater.SelectedItem Is Nothing Then Exit Sub
        On Error GoTo ErrHandler

        ' Because the current pass is reset to 1 here, the pass writes near the end of this
        ' handler target pass 1 again.
        cState.nCurrentPass = 1
        cState.nCurrentStage = 1
        cState.sCurrentActiveStage = "P1S1"

        sWaterType = Me.cboWater.SelectedItem.Text
        oProject(cState.nCurrentCase).WaterFed.Water_Type = sWaterType

        lSelectedWater = Me.cboWater.SelectedItem.Value
        ' The old ID is captured before it is overwritten, for the stage refresh test below.
        oldWaterType = oProject(cState.nCurrentCase).WaterFed.Water_Type_ID
        oProject(cState.nCurrentCase).WaterFed.Water_Type_ID = CType(lSelectedWater, Integer)
        oProject(cState.nCurrentCase).RO_System.feed_stream.Water_Type_ID = CType(lSelectedWater, Integer)
        oProject(cState.nCurrentCase).RO_System.Passes(1).feed_stream.Water_Type_ID = CType(lSelectedWater, Integer)

        ' A current feed of 0 is treated as feed 1.
        If cState.nCurrentFeed = 0 Then cState.nCurrentFeed = 1

        ' The current feed is written only when its index is in range. The loop below then writes
        ' the same values into every feed, so with zero feeds neither step changes anything.
        If oProject(cState.nCurrentCase).WaterFeeds.Count > 0 And cState.nCurrentFeed <= oProject(cState.nCurrentCase).WaterFeeds.Count Then
            oProject(cState.nCurrentCase).WaterFeeds.Item(CType(cState.nCurrentFeed, Object)).Water_Type = sWaterType
            oProject(cState.nCurrentCase).WaterFeeds.Item(CType(cState.nCurrentFeed, Object)).Water_Type_ID = CType(lSelectedWater, Integer)
        End If

        For IStream = 1 To CType(oProject(cState.nCurrentCase).WaterFeeds.Count, Short)
            oProject(cState.nCurrentCase).WaterFeeds.Item(CType(IStream, Object)).Water_Type = sWaterType
            oProject(cState.nCurrentCase).WaterFeeds.Item(CType(IStream, Object)).Water_Type_ID = CType(lSelectedWater, Integer)
        Next

        oProject(cState.nCurrentCase).RO_System.feed_stream.Water_Type = oProject(cState.nCurrentCase).WaterFed.Water_Type
        oProject(cState.nCurrentCase).RO_System.feed_stream.Water_Type_ID = oProject(cState.nCurrentCase).WaterFed.Water_Type_ID
        oProject(cState.nCurrentCase).RO_System.Passes.Item(CType(cState.nCurrentPass, Object)).feed_stream.Water_Type = sWaterType
        oProject(cState.nCurrentCase).RO_System.Passes.Item(CType(cState.nCurrentPass, Object)).feed_stream.Water_Type_ID = CType(lSelectedWater, Integer)

        ' Element types are refilled only when special elements are off.
        If Not cState.bSpecialElements Then
            FillElementTypes(CType(lSelectedWater, Short), "cboWater")

            ' For IDs 7, 8 or 13, and only outside file opening and case changes, every pass-1
            ' stage is redisplayed unless the old ID was 7 or 8. The inner test does not depend on
            ' the stage, so it is all stages or none. Example: 13 to 7 refreshes them; 8 to 13
            ' skips them.
            If (lSelectedWater = 7 Or lSelectedWater = 8 Or lSelectedWater = 13) And Not bFileOpening And Not bCaseChanging Then

                For m_IStage = 1 To CType(oProject(cState.nCurrentCase).RO_System.Passes(1).Stages.Count, Short)

                    If Not oldWaterType = 7 And Not oldWaterType = 8 Then


                        DisplayProduct(oProject(cState.nCurrentCase).RO_System.Passes(1), m_IStage, sWaterType, False)
                    End If

                Next
            End If
        End If

        ' The hysteresis button follows the same three IDs, whatever the special-element, file or
        ' case state.
        If lSelectedWater = 7 Or lSelectedWater = 8 Or lSelectedWater = 13 Then
            Me.btnHysteresis.Visible = True
        Else
            Me.btnHysteresis.Visible = False
        End If

        Exit Sub

ErrHandler:
        RosaMain.EH.LogError(Err, "frmMain:cboWater_SelectedIndexChanged")
    End Sub

    Private Sub chkEnterSolutes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnterSolutes.CheckedChanged

        If Not bFormLoaded Then Exit Sub
        Me.EnterSolutes()

    End Sub
    ''' <summary>
    ''' Switches the current case between TDS-only and ion-by-ion feed entry, following
    ''' chkEnterSolutes. In both branches it ends by resetting the pass controls through
    ''' Ctls4EnterIons.
    ''' </summary>
    Private Sub EnterSolutes()
        Dim dbltotalIons As Double
        Dim i As Short
        On Error GoTo ErrHandler

        If Me.chkEnterSolutes.Checked = False Then

            Me.lblMsg.Text = ""
            oProject(cState.nCurrentCase).EnterIons = False
            Me.btnOpenWaterProfileLibrary.Visible = False
            Me.btnSaveWaterProfile.Visible = False
            Me.udFeedStreams.Enabled = False

            Me.mblnEnableScaling = False

            ' TDS passes through the text box into LoadIonsFromTDS. CStr and CDbl both use the
            ' current culture, so the value round-trips.
            Me.txtFeedTDS.Text = CStr(oProject(cState.nCurrentCase).WaterFed.TDS.Value)

            LoadIonsFromTDS(CDbl(Me.txtFeedTDS.Text))

            LoadCalIonConc2Grid(oProject(cState.nCurrentCase).WaterFed, "chkEnterSolutes")

            dbltotalIons = LoadTotalIons()
            LoadCalIonConc2Grid(oProject(cState.nCurrentCase).WaterFed, "chkEnterSolutes")

            ' TDS is shown again, formatted, after the ions are recomputed from it.
            Me.txtFeedTDS.Text = getFormatedNum(oProject(cState.nCurrentCase).WaterFed.TDS.Value)

        Else
            Me.btnOpenWaterProfileLibrary.Visible = True
            Me.btnSaveWaterProfile.Visible = True

            ' The warning is set only for en-US and zh-CN; other cultures keep whatever text
            ' lblMsg had.
            If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
                Me.lblMsg.Text = "Note: Any changes in raw feedwater composition will affect scaling calculations. Please review scaling calculations."
                Me.lblMsg.ForeColor = System.Drawing.Color.Red
            End If

            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                Me.lblMsg.Text = rm.GetString("FeedWaterMsg")
                Me.lblMsg.ForeColor = System.Drawing.Color.Red
            End If
            oProject(cState.nCurrentCase).EnterIons = True
            Dim nFeedNum As Short

            ' Non-numeric feed text is reset to "1". The loop then takes the last feed whose
            ' FeedNum matches; if none matches, nCurrentFeed keeps its previous value.
            If IsNumeric(Me.cboFeedNo.Text) Then
                nFeedNum = CType(Me.cboFeedNo.Text, Short)
            Else
                nFeedNum = 1
                Me.cboFeedNo.Text = CStr(nFeedNum)
            End If

            For i = 1 To CType(oProject(cState.nCurrentCase).WaterFeeds.Count, Short)
                If oProject(cState.nCurrentCase).WaterFeeds.Item(CType(i, Object)).FeedNum = nFeedNum Then cState.nCurrentFeed = i
            Next

            ' The case-level feed starts from a blank composition: every impurity concentration is
            ' zeroed.
            For i = 1 To CType(oProject(cState.nCurrentCase).WaterFed.Impurities.Count, Short)
                oProject(cState.nCurrentCase).WaterFed.Impurities.Item(CType(i, Object)).Concentration.Value = 0
            Next

            ' The selected feed's TDS is zeroed and its box greyed, since in this mode TDS comes
            ' from the entered ions.
            With oProject(cState.nCurrentCase).WaterFeeds.Item(CType(cState.nCurrentFeed, Object))
                .TDS.Value = 0
                Me.txtFeedPh.Text = CStr(Format(.pH, "#0.0#"))

                Me.lblTDSUnit.Text = .TDS.Unit
                UpdateTemperatures("chkEnterSolutes")

                Me.FormatFeedFlow(.Flow.Value)
                Me.lblFeedFlowUnit.Text = .Flow.Unit

                Me.txtFeedPct.Text = CStr(Format(.Feeding_Fraction * 100, "#0.0#"))
                Me.txtFeedTDS.Text = .TDS.Value.ToString("0.000")
                Me.txtFeedTDS.BackColor = Color.LightGray

            End With

            Me.mblnEnableScaling = Me.ChkScaling()

            ' If scaling is still off and there is a single feed, the case's water type is copied
            ' from feed 1 and that feed's fraction is set to 1 (100%) before the check is
            ' repeated.
            If Not Me.mblnEnableScaling And oProject(cState.nCurrentCase).WaterFeeds.Count = 1 Then
                oProject(cState.nCurrentCase).WaterFed.Water_Type = oProject(cState.nCurrentCase).WaterFeeds.Item(CType(1, Object)).Water_Type
                oProject(cState.nCurrentCase).WaterFeeds.Item(CType(1, Object)).Feeding_Fraction = 1
                Me.mblnEnableScaling = Me.ChkScaling()


            End If


            ' With an out-of-range feed index, the grid load and mixture calculation are skipped.
            If cState.nCurrentFeed <= oProject(cState.nCurrentCase).WaterFeeds.Count Then
                LoadCalIonConc2Grid(oProject(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed), "chkEnterSolutes")

                oProject(cState.nCurrentCase).CalWaterMixture("chkEnterSolutes_CheckedChanged")

                dbltotalIons = LoadTotalIons()
            End If

            Me.mblnEnableScaling = Me.ChkScaling()

            DisplayConcSum()
            Me.TDBGridIons.Focus()

        End If

        Call Ctls4EnterIons(oProject(cState.nCurrentCase).EnterIons, "chkEnterSolutes_CheckedChanged") ' to set pass control
        Exit Sub

ErrHandler:
        RosaMain.EH.LogError(Err, "frmMain:chkEnterSolutes_CheckedChanged")
    End Sub

    ''' <summary>
    ''' Shows the feed percentage for the selected feed number, once the form is loaded.
    ''' </summary>
    Private Sub cboFeedNo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFeedNo.SelectedIndexChanged
        If Not bFormLoaded Then Exit Sub
        DisplayFeedPct(Me.cboFeedNo.SelectedItem, "cboFeedNo_SelectedIndexChanged")

    End Sub

    ''' <summary>
    ''' A new count that differs from the case's feeds calls UpdateFeedStreams once the press of
    ''' the arrow is over: the spinner steps on mouse-down, and a prompt opened then would take the
    ''' release and leave the spinner's repeat stepping. Setting Value in code to the case's own
    ''' count, as DisplayProjCaseData does, therefore changes nothing.
    ''' </summary>
    Private Sub udFeedStreams_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udFeedStreams.ValueChanged
        ' The change is only recorded here by starting the timer; the count is compared when the
        ' tick fires.
        If Not bFormLoaded Then Exit Sub
        tmrFeedStreams.Start()
    End Sub

    ''' <summary>
    ''' A 50 ms interval gives fast polling while the arrow is held.
    ''' </summary>
    Private WithEvents tmrFeedStreams As New Timer With {.Interval = 50}

    Private Sub tmrFeedStreams_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrFeedStreams.Tick
        ' While any mouse button is down the tick returns and the timer keeps polling. It is
        ' stopped before UpdateFeedStreams runs, so no further tick can re-enter it.
        If Control.MouseButtons <> MouseButtons.None Then Exit Sub
        tmrFeedStreams.Stop()
        ' Example: spinner at 3 with two feeds calls UpdateFeedStreams; stepping back to 2 before
        ' release does nothing.
        If udFeedStreams.Value <> oProject(cState.nCurrentCase).WaterFeeds.Count Then Me.UpdateFeedStreams()
    End Sub

    ''' <summary>
    ''' Enter (13) is turned into Tab, so focus moves on and the Leave handler commits the
    ''' percentage.
    ''' </summary>
    Private Sub txtFeedPct_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFeedPct.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' The feed percentage is committed whenever focus leaves the box, whether by Tab, by Enter or
    ''' by a mouse click.
    ''' </summary>
    Private Sub txtFeedPct_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFeedPct.Leave
        Me.UpdateFeedPct()
    End Sub

    ''' <summary>
    ''' Enter (13) is turned into Tab, so leaving the box commits the TDS through the Leave handler.
    ''' </summary>
    Private Sub txtFeedTDS_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFeedTDS.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If

    End Sub

    ''' <summary>
    ''' The TDS value is committed whenever focus leaves the box.
    ''' </summary>
    Private Sub txtFeedTDS_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFeedTDS.Leave
        Me.UpdateFeedTDS()

    End Sub

End Class
