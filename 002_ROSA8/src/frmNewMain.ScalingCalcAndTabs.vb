' Drives the scaling tab and the tab switching of the main form. The handlers read text boxes,
' write the values into the current case (oProject.Item(cState.nCurrentCase)), call RunScalingCal
' or Scaling, and then refresh the grid and text boxes from the case's results. A dosing-chemical
' change or the concentration button runs CalcScaleConc. If the resulting pH fails ChkpHOnDosing,
' CalcScaleConc hands off to the pH calculation. A tab click dispatches on the selected index. The
' report tab either runs the calculations once or, in batch mode, sweeps temperatures and fouling
' factors, then restores the pass values it changed.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports C1.Win.C1TrueDBGrid
Imports System.Globalization

Partial Public Class frmNewMain
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Stores the chosen chemical's name, ID and ions on the current case. In UserEntry mode, if
    ''' ChkpHOnDosing returns a message for the current adjusted pH, the user is warned and the
    ''' adjusted pH is reset to the feed pH before CalcScaleConc reruns. Otherwise CalcScaleConc
    ''' reruns directly. In other modes the chemical is only rewritten when its name changes, and
    ''' the adjusted pH is reset to the feed pH without recalculating.
    ''' </summary>
    Private Sub cboScalingDosingChem_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScalingDosingChem.SelectedIndexChanged
        Dim lChemID As Long
        Dim sMsg As String
        Dim oChem As cDesc
        Dim sChem As String

        ' Ignores events raised while the form loads or a case switch refills the combo, so that
        ' filling the list does not write into the project.
        If Not bFormLoaded Then
            Exit Sub
        End If
        If bCaseChanging Then
            Exit Sub
        End If

        ' Runtime errors jump to the handler, which logs them under a fixed label and leaves the
        ' method.
        On Error GoTo ERROR_HANDLER

        sChem = cboScalingDosingChem.SelectedItem
        If oProject.Item(cState.nCurrentCase).ScalingType = cROSAFeed.TypeScaling.UserEntry Then
            sMsg = ChkpHOnDosing(oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH, sChem)
            If sMsg > "" Then
                sMsg = sMsg & vbCrLf & vbCrLf & "pH value in adjusted feed will be changed to the same value as the original feed."
                MessageBox.Show(sMsg, "pH", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH = oProject.Item(cState.nCurrentCase).WaterFed.pH
                oProject.Item(cState.nCurrentCase).Dosing_Chem.RName = sChem
                ' The ID is found by name in the goDosingChems list.
                lChemID = RosaMain.goRosa.GetDescID(goDosingChems, sChem)
                oProject.Item(cState.nCurrentCase).Dosing_Chem.ID = lChemID
                With oProject.Item(cState.nCurrentCase)
                    ' The descriptor is read into oChem and passed to GetIonsFromChemical with the
                    ' module-level ion strings. It is then assigned back so the case holds the
                    ' updated descriptor.
                    oChem = .Dosing_Chem
                    Call GetIonsFromChemical(oChem, mstrDosingCatIon, mstrDosingAnion)
                    .Dosing_Chem = oChem
                End With
                txtScalePh.Text = oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH
                Call CalcScaleConc("cboScalingDosingChem")
            Else
                oProject.Item(cState.nCurrentCase).Dosing_Chem.RName = sChem
                ' lChemID starts at 0 on each call, so the ID is looked up by name here.
                If lChemID <= 0 Then
                    lChemID = RosaMain.goRosa.GetDescID(goDosingChems, sChem)
                End If
                oProject.Item(cState.nCurrentCase).Dosing_Chem.ID = lChemID
                With oProject.Item(cState.nCurrentCase)
                    oChem = .Dosing_Chem
                    Call GetIonsFromChemical(oChem, mstrDosingCatIon, mstrDosingAnion)
                    .Dosing_Chem = oChem
                End With

                Call CalcScaleConc("cboScalingDosingChem")
            End If
        Else
            ' Names are compared case-insensitively, so selecting the same chemical again leaves
            ' the stored descriptor untouched.
            If UCase(oProject.Item(cState.nCurrentCase).Dosing_Chem.RName) <> UCase(sChem) Then
                oProject.Item(cState.nCurrentCase).Dosing_Chem.RName = sChem
                If lChemID <= 0 Then
                    lChemID = RosaMain.goRosa.GetDescID(goDosingChems, sChem)
                End If

                oProject.Item(cState.nCurrentCase).Dosing_Chem.ID = lChemID
                With oProject.Item(cState.nCurrentCase)
                    oChem = .Dosing_Chem
                    Call GetIonsFromChemical(oChem, mstrDosingCatIon, mstrDosingAnion)
                    .Dosing_Chem = oChem
                End With
            End If

            ' Outside user-entry mode, any selection puts the adjusted pH back to the original
            ' feed pH.
            oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH = oProject.Item(cState.nCurrentCase).WaterFed.pH
            txtScalePh.Text = oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH
        End If
        ' Flags that the display needs redrawing.
        cState.bDraw = True
        Exit Sub

ERROR_HANDLER:
        EH.LogError(Err, "frmMain:cboScalingDosingChem_SelectedIndexChanged")
    End Sub
    ''' <summary>
    ''' Delegates to CalcScalePh. CalcScaleConc also calls this handler directly when its computed
    ''' pH fails the dosing check.
    ''' </summary>
    Private Sub btnCalScalePh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalScalePh.Click
        Call CalcScalePh()
    End Sub


    Private Sub btnCalScaleConc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalScaleConc.Click
        Call CalcScaleConc("btnCalScaleConc_Click")
    End Sub
    ''' <summary>
    ''' Reruns the acid-water scaling calculation with new calcium and magnesium leakage values,
    ''' then reloads the scaling grid. Non-numeric leakage text falls back to 0.1 for calcium and 1
    ''' for magnesium. The feed pH is passed as the pH and 0 as the target index, with 20 and 0.02
    ''' as the last arguments where CalcScaleConc passes 20 and 0.01.
    ''' </summary>
    Private Sub UpdateCaOrMgLeakValue()

        Dim i As Long
        Dim dCaLeak As Double, dMgLeak As Double, sMsg As String, sngTemp As Single

        On Error GoTo ERROR_HANDLER

        If IsNumeric(txtCaLeak.Text) Then
            dCaLeak = CDbl(txtCaLeak.Text)
        Else
            dCaLeak = 0.1
        End If

        If IsNumeric(txtMgLeak.Text) Then
            dMgLeak = CDbl(txtMgLeak.Text)
        Else
            dMgLeak = 1
        End If

        ' Marks the case as using acid-water scaling before the calculation runs.
        oProject.Item(cState.nCurrentCase).ScalingAcidWater = True

        If IsNumeric(txtOpTemp.Text) = True Then
            ' The text is converted implicitly to Single. If the box is not numeric, sngTemp stays
            ' 0.
            sngTemp = txtOpTemp.Text
        End If
        Call RunScalingCal("frmMain:ChangeCaOrMgLeakValue", oProject.Item(cState.nCurrentCase), cROSAFeed.TypeScaling.AcidWater, sngTemp, oProject.Item(cState.nCurrentCase).WaterFed.pH, 0, dCaLeak, dMgLeak, oProject.Temperature_Unit, i, sMsg, 20, 0.02)

        Call LoadScalingConc2Grid(oProject.Item(cState.nCurrentCase), "ChangeCaOrMgLeakValue")
        Exit Sub

ERROR_HANDLER:
        EH.LogError(Err, "frmMain:ChangeCaOrMgLeakValue")
    End Sub
    ''' <summary>
    ''' Accepts a recovery percentage from the scaling tab. Values above 100 or below 0 are
    ''' rejected, and the box is restored from the stored fraction times 100, rounded to one
    ''' decimal: 0.7543 shows as 75.4. A valid entry such as 75 is stored as 0.75, then Scaling
    ''' refreshes the tab. Non-numeric text is ignored.
    ''' </summary>
    Private Sub UpdateScalingRecovery()
        Dim sNewRecovery As String

        On Error GoTo ERROR_HANDLER



        sNewRecovery = txtScalingRecovery.Text
        If IsNumeric(sNewRecovery) Then
            If CDbl(txtScalingRecovery.Text) > 100 Then
                MsgBox("Recovery can not be greater than 100%.")
                txtScalingRecovery.Text = getFormatedNum(System.Math.Round(oProject.Item(cState.nCurrentCase).ScalingRecovery * 100, 1))
            ElseIf CDbl(txtScalingRecovery.Text) < 0 Then
                MsgBox("Recovery must be greater than 0.")
                txtScalingRecovery.Text = getFormatedNum(System.Math.Round(oProject.Item(cState.nCurrentCase).ScalingRecovery * 100, 1))
            Else

                oProject.Item(cState.nCurrentCase).ScalingRecovery = CDbl(sNewRecovery) / 100
                Scaling(False, "UpdateScalingRecovery")  ' also set up gets the recovery from the change made in config tab
                ' Only pass 1 takes the scaling recovery here. When pass 2 is current, the pass
                ' flows are not changed.
                If cState.nCurrentPass = 1 Then
                    ChangePassFlow(1, oProject.Item(cState.nCurrentCase).ScalingRecovery, m_PassOpt.Recovery, "UpdateScalingRecovery")
                End If
            End If
        End If

        Exit Sub

ERROR_HANDLER:
        EH.LogError(Err, "frmMain:UpdateScalingRecovery")
    End Sub
    ''' <summary>
    ''' Applies a feed temperature typed on the scaling tab. Non-numeric or unchanged values are
    ''' ignored. chkTemperature returns a message and the bChanged flag, and these three outcomes
    ''' decide whether the value is refused, accepted with a warning, or accepted silently.
    ''' </summary>
    Private Sub UpdateScalingTemp()
        If IsNumeric(txtScalingTemp.Text) = False Then
            Exit Sub
        End If
        Dim bChanged As Boolean
        Dim newTemp As Double = CDbl(txtScalingTemp.Text)
        Dim oldTemp As Double = oProject.Item(cState.nCurrentCase).WaterFed.Temperature.Value

        ' Exact comparison: retyping the stored value triggers no recalculation.
        If newTemp = oldTemp Then
            Exit Sub
        End If

        ' An empty message means the value passed the check for the project's temperature unit.
        Dim sMsg As String = RosaMain.chkTemperature(newTemp, oProject.Temperature_Unit, bChanged)
        If sMsg > "" Then
            ' Refused: the box shows the value, the message is shown, and focus returns to the box
            ' so the user can correct it. Nothing is stored.
            If bChanged = False Then
                txtScalingTemp.Text = Format(newTemp, "0.0")
                MsgBox(sMsg, , "Wrong Temperature")
                txtScalingTemp.Focus()
                Exit Sub
            Else
                ' Accepted with a warning: the operating-temperature box is mirrored. Only
                ' ChangeFeedTempEntry receives the value here, and the case fields are not written
                ' directly as in the silent branch.
                txtScalingTemp.Text = newTemp.ToString("0.0")
                txtOpTemp.Text = txtScalingTemp.Text
                Call ChangeFeedTempEntry(newTemp)
                Call Scaling(False, "UpdateScalingTemp")
                MsgBox(sMsg, , "Temperature Warning")
            End If
        Else
            ' Accepted silently: the feed, the adjusted feed and the global state temperature all
            ' take the new value before the feed entry and scaling views refresh.
            oProject.Item(cState.nCurrentCase).WaterFed.Temperature.Value = newTemp
            oProject.Item(cState.nCurrentCase).Fed_Adjusted.Temperature.Value = newTemp
            cState.dTemperature = newTemp

            Call ChangeFeedTempEntry(newTemp)
            Call Scaling(False, "UpdateScalingTemp")

        End If
    End Sub
    ''' <summary>
    ''' Solves the scaling calculation for a target saturation index typed in txtScaleConc, using
    ''' the pH, temperature and recovery boxes. Scaling must be enabled and ions entered. On
    ''' success, and if the pH passes the dosing check, the grid, the pH box and the index box are
    ''' refreshed from the case. A failed pH check switches to the pH calculation instead.
    ''' </summary>
    Private Sub CalcScaleConc(ByVal sFrom As String)
        Dim i As Short
        Dim sMsg As String
        Dim dLSISDI As Double, dPh As Double
        Dim sngTemp As Single, sErrMsg As String
        Dim lNumIterations As Integer

        On Error GoTo ERROR_HANDLER

        Cursor.Current = Cursors.WaitCursor

        i = 1
        ' No calculation without scaling enabled and ions entered for the case.
        If mblnEnableScaling = False Or oProject.Item(cState.nCurrentCase).EnterIons = False Then
            Exit Sub
        End If

        If IsNumeric(txtScaleConc.Text) = False Then
            ' The index type depends on TDS. When both the feed and the concentrate are below
            ' 10000, LSI is used. Otherwise Stiff Davis is used. For example, a feed of 5000 with
            ' a concentrate of 12000 uses Stiff Davis. The same test is repeated before the call
            ' and when the result is shown, so all three must stay alike.
            If oProject.Item(cState.nCurrentCase).WaterFed.TDS.Value < 10000 And oProject.Item(cState.nCurrentCase).Fed_Rejected.TDS.Value < 10000 Then
                MsgBox("Enter LSI value for calculation.", , "Scaling data")
            Else
                MsgBox("Enter Stiff Davis value for calculation.", , "Scaling data")
            End If
            txtScaleConc.Text = ""
            txtScaleConc.Focus()
            Exit Sub
        End If

        If IsNumeric(txtScaleConc.Text) = True Then
            dLSISDI = CDbl(txtScaleConc.Text)
        End If

        If IsNumeric(txtScalePh.Text) = True Then
            dPh = CDbl(txtScalePh.Text)
        End If

        If IsNumeric(txtScalingTemp.Text) = True Then
            sngTemp = txtScalingTemp.Text
        End If

        ' The recovery percentage is stored as a fraction before the calculation: 80 becomes 0.8.
        If IsNumeric(txtScalingRecovery.Text) = True Then
            oProject.Item(cState.nCurrentCase).ScalingRecovery = CDbl(txtScalingRecovery.Text) / 100
        End If

        If oProject.Item(cState.nCurrentCase).WaterFed.TDS.Value < 10000 And oProject.Item(cState.nCurrentCase).Fed_Rejected.TDS.Value < 10000 Then
            Call RunScalingCal("frmMain:CalcScaleConc", oProject.Item(cState.nCurrentCase), cROSAFeed.TypeScaling.intLSI, sngTemp, dPh, dLSISDI, 0, 0, oProject.Temperature_Unit, lNumIterations, sErrMsg, 20, 0.01)
        Else
            Call RunScalingCal("frmMain:CalcScaleConc", oProject.Item(cState.nCurrentCase), cROSAFeed.TypeScaling.intStiffDavis, sngTemp, dPh, dLSISDI, 0, 0, oProject.Temperature_Unit, lNumIterations, sErrMsg, 20, 0.01)
        End If

        ' RunScalingCal reports success with 0 in lNumIterations. Any other value is shown as an
        ' error number with sErrMsg.
        If lNumIterations = 0 Then
            sMsg = ChkpHOnDosing(oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH, oProject.Item(cState.nCurrentCase).Dosing_Chem.RName)
            If sMsg > "" Then
                MessageBox.Show(sMsg, "pH", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' The handler is called with placeholder arguments. It only runs CalcScalePh.
                btnCalScalePh_Click(New Object, New System.EventArgs)
                Exit Sub
            Else
                Call LoadScalingConc2Grid(oProject.Item(cState.nCurrentCase), "frmMain:CalcScaleConc")

                TDBGridScaling.Refresh()

                ' "0.0#" keeps one or two decimals: 7.1 shows as 7.1 and 7.138 as 7.14. The index
                ' box uses three decimals.
                txtScalePh.Text = Format(oProject.Item(cState.nCurrentCase).Fed_Adjusted.pH, "0.0#")
                If oProject.Item(cState.nCurrentCase).WaterFed.TDS.Value < 10000 And oProject.Item(cState.nCurrentCase).Fed_Rejected.TDS.Value < 10000 Then
                    txtScaleConc.Text = Format(oProject.Item(cState.nCurrentCase).Fed_Rejected.Lsi, "0.000")
                Else
                    txtScaleConc.Text = Format(oProject.Item(cState.nCurrentCase).Fed_Rejected.StiffDavis, "0.000")
                End If
            End If
        Else
            MsgBox("Error on scaling calculation (Error #:" & lNumIterations & ")" & vbCrLf & sErrMsg)
        End If

        ' Runs after both success and the error message, but not after the pH-check exit above.
        Call ShwScaleMsg()
        Cursor.Current = Cursors.Default


        Exit Sub

ERROR_HANDLER:
        EH.LogError(Err, "frmMain:CalcScaleConc")

    End Sub
    ''' <summary>
    ''' Refreshes whichever tab was just selected. The tooltips are Static so they survive between
    ''' clicks, letting RemoveAll clear a tooltip set on an earlier visit. Any click after loading
    ''' marks the project as changed and reloads the logo page if the file exists.
    ''' </summary>
    Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        Static tip As New ToolTip
        Static tip2 As New ToolTip
        Static tip3 As New ToolTip
        Dim scaleAdjustmentExplaination As String = ""
        Dim strLogo As String
        Dim strText As String = ""
        Dim strCaption As String = ""

        On Error GoTo ERROR_HANDLER

        If bFormLoaded = False Then
            Exit Sub
        End If

        strLogo = Application.StartupPath & "\logo.html"
        If IO.File.Exists(strLogo) Then
            Me.WebBrowser1.Navigate(strLogo)
        End If

        cState.bHasChanged = True
        Dim dPassFoulingFactors(,) As Double
        Dim i, k As Short, nCount As Short, nPasses As Short
        Dim m As Short, nNumBatchRows As Short, nNumFFCombos As Short
        Dim oBatchOutput As frmBatchOutput
        Dim bBatchCanceled As Boolean

        Select Case Me.TabControl1.SelectedIndex

            Case m_Tab.feed
                Call UpdateTemperatures("FeedTabClicked")

            Case m_Tab.Scaling
                Me.txtScalingRecovery.Focus()
                ' Temperature is editable on this tab only with exactly one feed stream. With
                ' several streams the box is read-only and explains why.
                If oProject.Item(cState.nCurrentCase).WaterFeeds.Count = 1 Then
                    txtScalingTemp.ReadOnly = False
                    tip.RemoveAll()
                Else
                    txtScalingTemp.ReadOnly = True
                    tip.SetToolTip(txtScalingTemp, "Temperature cannot be changed here because there is more than one feed stream.")
                End If
                Call Scaling(True, "Scaling Tab_Click")

            Case m_Tab.Cnfg
                Call UpdateTemperatures("tab_click")  ' Set the configuration option setting on the form
                ' The radio buttons mirror the pass count and the current pass. Any value other
                ' than 1 selects the pass-2 button.
                If cState.nPasses = 1 Then
                    rb1Pass.Checked = True
                Else
                    rb2Pass.Checked = True
                End If

                If cState.nCurrentPass = 1 Then
                    rbCurrentPass1.Checked = True
                Else
                    rbCurrentPass2.Checked = True
                End If

                If oProject.Item(cState.nCurrentCase).WaterFeeds.Count = 1 Then
                    txtOpTemp.ReadOnly = False
                    tip2.RemoveAll()
                Else
                    txtOpTemp.ReadOnly = True
                    tip2.SetToolTip(txtOpTemp, "Temperature cannot be changed here because there is more than one feed stream.")
                End If

                Call SetHybridTooltip()

                cState.bDraw = True
                Call DisplayPassData(oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(cState.nCurrentPass), "ConfigTabClick")

            Case 4

                ' A Water_Type_ID of 0 blocks the report: the user is warned and sent to TabPage2.
                ' A zh-CN culture takes its text from the resource manager.
                If oProject.Item(cState.nCurrentCase).WaterFed.Water_Type_ID = 0 Then
                    If String.Compare(CultureInfo.CurrentCulture.Name, "zh-CN") = 0 Then

                        strText = rm.GetString("WaterTypeWarning")
                        strCaption = rm.GetString("wid0")
                    Else

                        strText = "A water type has not been selected for this projection." & vbCrLf & "Please select the water type " & "from the Feedwater Data tab."

                        strCaption = "Select Water Type"

                    End If
                    MessageBox.Show(strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.TabControl1.SelectedTab = Me.TabPage2
                    Exit Sub
                End If

                ' Each report visit gets a new run number, which is written to the log unless the
                ' project is read-only.
                cState.lRunNumber = cState.lRunNumber + 1
                ' The run reports only its own errors, not those logged before it.
                EH.colMsg.Clear()

                If cState.bReadOnly = False Then
                    PrintLine(LogFile, "Report tab clicked. Run #" & cState.lRunNumber)
                End If

                If cState.bBatchMode Then ' report tab clicked, run batch calcs, set up batch data and display it in a report

                    nPasses = oProject.Item(cState.nCurrentCase).RO_System.Passes.Count
                    ' Each RunCalcs overwrites the temperature and the pass flows, recovery and
                    ' flux. These values are saved here and restored after the loop, including
                    ' after a cancel.
                    dRestoreOriginalTemp = cState.dTemperature

                    dRestoreOriginalP1FeedFlow = oProject.Item(cState.nCurrentCase).RO_System.Passes(1).feed_stream.Flow.Value
                    dRestoreOriginalP1PermFlow = oProject.Item(cState.nCurrentCase).RO_System.Passes(1).permeate_stream.Flow.Value
                    dRestoreOriginalP1Recovery = oProject.Item(cState.nCurrentCase).RO_System.Passes(1).Recovery
                    dRestoreOriginalP1PermFlux = oProject.Item(cState.nCurrentCase).RO_System.Passes(1).Ave_Flux.Value
                    If nPasses = 2 Then
                        dRestoreOriginalP2FeedFlow = oProject.Item(cState.nCurrentCase).RO_System.Passes(2).feed_stream.Flow.Value
                        dRestoreOriginalP2PermFlow = oProject.Item(cState.nCurrentCase).RO_System.Passes(2).permeate_stream.Flow.Value
                        dRestoreOriginalP2Recovery = oProject.Item(cState.nCurrentCase).RO_System.Passes(2).Recovery
                        dRestoreOriginalP2PermFlux = oProject.Item(cState.nCurrentCase).RO_System.Passes(2).Ave_Flux.Value
                    End If

                    Call cBatch.MakeTable(oProject.Item(cState.nCurrentCase).bOutputs)

                    ReDim dPassFoulingFactors(2, 2)
                    dPassFoulingFactors(1, 1) = oProject.Item(cState.nCurrentCase).BatchP1FFLow
                    dPassFoulingFactors(1, 2) = oProject.Item(cState.nCurrentCase).BatchP1FFHi

                    dPassFoulingFactors(2, 1) = oProject.Item(cState.nCurrentCase).BatchP2FFLow
                    dPassFoulingFactors(2, 2) = oProject.Item(cState.nCurrentCase).BatchP2FFHi

                    ' A second combination is added when the low and high factors of any
                    ' pass in use differ.
                    nNumFFCombos = 1
                    If dPassFoulingFactors(1, 1) <> dPassFoulingFactors(1, 2) OrElse (nPasses = 2 AndAlso dPassFoulingFactors(2, 1) <> dPassFoulingFactors(2, 2)) Then
                        nNumFFCombos = 2
                    End If

                    ' Rows are (BatchTempStep + 2) temperatures times the fouling-factor
                    ' combinations. A step of 3 with two combinations gives 5 × 2 = 10 rows and a
                    ' progress increment of 100 / 10 = 10. With 7 rows the increment is 100 / 7,
                    ' converted to 14.
                    nNumBatchRows = CShort(oProject.Item(cState.nCurrentCase).BatchTempStep + 2) * nNumFFCombos
                    nCount = 1


                    Dim incrementAvailable As Short
                    incrementAvailable = 100 / nNumBatchRows

                    ' The sweep starts at BatchMinTemp and adds BatchTempIncrement after each
                    ' temperature. A minimum of 20, an increment of 5 and a step of 3 run 20, 25,
                    ' 30, 35 and 40.
                    cState.dTemperature = oProject.Item(cState.nCurrentCase).BatchMinTemp.Value
                    For m = 1 To CShort(oProject.Item(cState.nCurrentCase).BatchTempStep + 2)
                        ' Cancel is checked only between temperatures. Leaving here still runs
                        ' the restore below.
                        If bCancelBatch Then
                            Me.ToolStripStatusLabel3.Text = "Batch run canceled."
                            Me.ToolStripProgressBar1.Value = 0
                            bCancelBatch = False
                            bBatchCanceled = True
                            Exit For
                        End If
                        ' Combination 1 gives each pass its low factor and combination 2 its high
                        ' factor, from dPassFoulingFactors(pass, combination).
                        For i = 1 To nNumFFCombos
                            For k = 1 To nPasses
                                oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(k).fouling_factor = dPassFoulingFactors(k, i)
                                Call AssignFoulingFactor(oProject.Item(cState.nCurrentCase).RO_System.Passes(k), dPassFoulingFactors(k, i))
                            Next

                            Me.ToolStripStatusLabel3.Text = "Running batch #" & nCount & " of " & nNumBatchRows & "  [Esc] to cancel."
                            Me.ToolStripStatusLabel3.Invalidate()

                            Call RunCalcs()

                            ' The bar only advances while the sum stays below 100, so it never
                            ' overflows. It is reset to 0 when the batch ends.
                            If ToolStripProgressBar1.Value + incrementAvailable < 100 Then
                                Me.ToolStripProgressBar1.Value = Me.ToolStripProgressBar1.Value + incrementAvailable
                            End If


                            nCount = nCount + 1
                            ' The counter is advanced before AddBatchRow, so the first row is
                            ' added with nCurrentBatchNum equal to 2.
                            cState.nCurrentBatchNum = nCount
                            Call AddBatchRow()
                        Next
                        cState.dTemperature = cState.dTemperature + oProject.Item(cState.nCurrentCase).BatchTempIncrement
                    Next
                    ' The saved temperature is put back and pushed to the controls before the pass
                    ' values are restored.
                    cState.dTemperature = dRestoreOriginalTemp
                    Call UpdateTemperatures("Batch run")

                    oProject.Item(cState.nCurrentCase).RO_System.Passes(1).feed_stream.Flow.Value = dRestoreOriginalP1FeedFlow
                    oProject.Item(cState.nCurrentCase).RO_System.Passes(1).permeate_stream.Flow.Value = dRestoreOriginalP1PermFlow
                    oProject.Item(cState.nCurrentCase).RO_System.Passes(1).Recovery = dRestoreOriginalP1Recovery
                    oProject.Item(cState.nCurrentCase).RO_System.Passes(1).Ave_Flux.Value = dRestoreOriginalP1PermFlux
                    If nPasses = 2 Then
                        oProject.Item(cState.nCurrentCase).RO_System.Passes(2).feed_stream.Flow.Value = dRestoreOriginalP2FeedFlow
                        oProject.Item(cState.nCurrentCase).RO_System.Passes(2).permeate_stream.Flow.Value = dRestoreOriginalP2PermFlow
                        oProject.Item(cState.nCurrentCase).RO_System.Passes(2).Recovery = dRestoreOriginalP2Recovery
                        oProject.Item(cState.nCurrentCase).RO_System.Passes(2).Ave_Flux.Value = dRestoreOriginalP2PermFlux
                    End If
                    ' After a cancel, the values are restored but no output window opens. The
                    ' status text and progress bar were already set when the cancel was handled.
                    If bBatchCanceled Then
                        Exit Sub
                    End If
                    Me.ToolStripProgressBar1.Value = 0
                    Me.ToolStripStatusLabel3.Text = "Ready..."
                    oBatchOutput = New frmBatchOutput
                    oBatchOutput.Show()
                Else
                    'make sure pump results are up to date.
                    Call RunCalcs()
                    Call UpdateSystemValues()
                End If


            ' Rebuilds the cost spreadsheet.
            Case 5
                Call BuildCostGrid()

        End Select
        Exit Sub

ERROR_HANDLER:
        EH.LogError(Err, "frmMain:TabClicked")

    End Sub
    ''' <summary>
    ''' Rebuilds the cost sheet with a progress bar shown. It clears the rows written by the last
    ''' build, whose count is kept in nCostGridRows, and formats the sheet through FormatCostGrid.
    ''' FormatCostGrid returns the new row count for the next clear.
    ''' </summary>
    Private Sub BuildCostGrid()

        On Error GoTo ERROR_HANDLER

        FpSpread1.Enabled = True
        pbSpread.Value = 0
        pbSpread.Visible = True
        lblPB2.Visible = True
        If nCostGridRows > 0 Then
            ' Clears the first two columns of the rows filled by the previous build. Nothing is
            ' cleared before the first build, when the count is 0.
            FpSpread1.Sheets(0).ClearRange(0, 0, nCostGridRows, 2, False)
        End If

        If bFirstLoad = True Then
            ' Only on the first build, a unit ID of 2 or less selects English units and any other
            ' ID selects metric. Later builds keep the user's choice.
            If oProject.Unit.ID <= 2 Then
                rbEnglish.Checked = True
            Else
                rbMetric.Checked = True
            End If
        End If

        nCostGridRows = modSpreadControl.FormatCostGrid(True, FpSpread1, oProject, pbSpread, rbEnglish, rbMetric)

        ' The active cell is set with zero-based indexes, so this is the ninth row of the second
        ' column.
        FpSpread1.Sheets(0).SetActiveCell(8, 1)

        ' The frmEvaMsg dialog is shown modally when cState.bShowEvaMsg is set, so it blocks until
        ' closed before the progress controls are hidden.
        If cState.bShowEvaMsg Then
            Dim frmEvaMsg As New frmEvaMsg
            frmEvaMsg.ShowDialog()
        End If

        pbSpread.Visible = False
        lblPB2.Visible = False
        bFirstLoad = False
        Exit Sub
ERROR_HANDLER:
        EH.LogError(Err, "frmMain:BuildCostGrid")
    End Sub

End Class
