' Runs the system calculation for the current case, shows or logs its outcome, and records
' selected results as rows of a batch table. When a permeate split is requested, RunCalcs calls
' DoPermSplit. DoPermSplit rebuilds pass 1 as a front stage and a rear stage split at a chosen
' element, and re-derives the pass 2 flows from the rear permeate. RunCalcs then reruns the
' calculation on that layout and swaps back the pass copies that DoPermSplit kept in PassClone.
' DoPermSplit relies on AddRemoveStage and AddRemoveElements, which act on the pass chosen through
' cState, so it sets the current pass before calling them. All methods read the current case
' through cState.nCurrentCase and send trapped errors to RosaMain.EH.LogError instead of raising
' them.
Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Builds one row of cBatch.dtMatrix for the current case, filling only the columns whose
    ''' bOutputs flag is set. Flag indexes follow no column order: index 21 feeds P2FF, while 18 to
    ''' 20 feed the rear permeate columns. Values come either straight from the RO system passes or
    ''' from per-pass figures already held in cBatch.
    ''' </summary>
    Private Sub AddBatchRow()
        Dim nCase As Integer = cState.nCurrentCase
        On Error GoTo ErrorHandler
        Dim dr As DataRow = cBatch.dtMatrix.NewRow()
        If oProject(nCase).bOutputs()(0) Then
            dr("FeedTemp") = cState.dTemperature
        End If
        If oProject(nCase).bOutputs()(7) Then
            dr("P1FF") = oProject(nCase).RO_System.Passes(1).fouling_factor
        End If
        If oProject(nCase).bOutputs()(21) Then
            dr("P2FF") = oProject(nCase).RO_System.Passes(2).fouling_factor
        End If
        If oProject(nCase).bOutputs()(1) Then
            dr("FeedTDS") = oProject(nCase).RO_System.feed_stream.TDS.Value
        End If
        If oProject(nCase).bOutputs()(2) Then
            dr("FeedBoron") = oProject(nCase).RO_System.FeedBoron
        End If
        If oProject(nCase).bOutputs()(3) Then
            dr("SysPermFlow") = oProject(nCase).RO_System.permeate_stream.Flow.Value
        End If
        If oProject(nCase).bOutputs()(4) Then
            dr("SysPermTDS") = oProject(nCase).RO_System.permeate_stream.TDS.Value
        End If
        If oProject(nCase).bOutputs()(5) Then
            dr("SysPermB") = oProject(nCase).RO_System.PermeateBoron
        End If
        ' Recovery is permeate flow over feed flow, so 75 / 100 gives 0.75. With zero feed the
        ' column is left unset instead of dividing by zero.
        If oProject(nCase).bOutputs()(6) AndAlso oProject(nCase).RO_System.feed_stream.Flow.Value > 0 Then
            dr("SysRec") = oProject(nCase).RO_System.permeate_stream.Flow.Value / oProject(nCase).RO_System.feed_stream.Flow.Value
        End If
        If oProject(nCase).bOutputs()(8) Then
            dr("P1Rec") = oProject(nCase).RO_System.Passes(1).Recovery
        End If
        If oProject(nCase).bOutputs()(9) Then
            dr("FeedP") = cBatch.dPassFeedPressure(1)
        End If
        If oProject(nCase).bOutputs()(10) Then
            dr("P1Flux") = cBatch.dPassAvgFlux(1)
        End If
        If oProject(nCase).bOutputs()(11) Then
            dr("P1pH") = oProject(nCase).RO_System.Passes(1).feed_stream.pH
        End If
        If oProject(nCase).bOutputs()(12) Then
            dr("P1Perm") = oProject(nCase).RO_System.Passes(1).permeate_stream.Flow.Value
        End If
        If oProject(nCase).bOutputs()(13) Then
            dr("P1PermTDS") = oProject(nCase).RO_System.Passes(1).permeate_stream.TDS.Value
        End If
        If oProject(nCase).bOutputs()(14) Then
            dr("P1Boron") = cBatch.dPassPermBoron(1)
        End If
        If oProject(nCase).bOutputs()(15) Then
            dr("FrontPermFlow") = cBatch.dFrontPermSplitFlow
        End If
        If oProject(nCase).bOutputs()(16) Then
            dr("FrontPermTDS") = cBatch.dFrontPermSplitTDS
        End If
        If oProject(nCase).bOutputs()(17) Then
            dr("FrontPermBoron") = cBatch.dFrontPermSplitBoron
        End If
        If oProject(nCase).bOutputs()(18) Then
            dr("RearPermFlow") = oProject(nCase).RO_System.Passes(2).feed_stream.Flow.Value
        End If
        If oProject(nCase).bOutputs()(19) Then
            dr("RearPermTDS") = cBatch.dRearPermSplitTDS
        End If
        If oProject(nCase).bOutputs()(20) Then
            dr("RearPermBoron") = cBatch.dRearPermSplitBoron
        End If
        If oProject(nCase).bOutputs()(22) Then
            dr("P2Rec") = oProject(nCase).RO_System.Passes(2).Recovery
        End If
        If oProject(nCase).bOutputs()(23) Then
            dr("FeedP2") = cBatch.dPassFeedPressure(2)
        End If
        If oProject(nCase).bOutputs()(24) Then
            dr("P2Flux") = cBatch.dPassAvgFlux(2)
        End If
        If oProject(nCase).bOutputs()(25) Then
            dr("P2pH") = oProject(nCase).RO_System.Passes(2).feed_stream.pH
        End If
        If oProject(nCase).bOutputs()(26) Then
            dr("P2Perm") = cBatch.dPassPermFlow(2)
        End If
        If oProject(nCase).bOutputs()(27) Then
            dr("P2PermTDS") = cBatch.dPassPermTDS(2)
        End If
        If oProject(nCase).bOutputs()(28) Then
            dr("P2Boron") = cBatch.dPassPermBoron(2)
        End If
        ' FileName is written whatever the flags say, so every row can be traced to its result
        ' file.
        dr("FileName") = oProject(nCase).ResultFileName
        cBatch.dtMatrix.Rows.Add(dr)
        Exit Sub
' An error anywhere before Rows.Add leaves the row out of the table, and the error is only logged.
ErrorHandler:
        RosaMain.EH.LogError(Err, "frmMain:AddBatchRow")
    End Sub

    ''' <summary>
    ''' Returns True only when the calculation succeeds and its result file exists. On a cancel or a
    ''' trapped error the function keeps its default of False. Composite values are reset and any
    ''' open report is closed before the run, since a new report replaces it.
    ''' </summary>
    Private Function RunCalcs() As Boolean
        Dim bOk As Boolean
        Dim i As Short, nWaterType1 As Short, nWaterType2 As Short
        Dim xmlDoc As System.Xml.XmlDocument
        Dim oCalc As clsRunCalcs
        Dim sResultFile As String = ""
        Dim sHtmlFile As String = ""
        Dim sMsg As String = ""
        xmlDoc = New System.Xml.XmlDocument
        nWaterType1 = 1
        nWaterType2 = 1
        On Error GoTo ErrorHandler
        Cursor.Current = Cursors.WaitCursor
        cState.colCompositeAValue = New Collection
        If ReportForm IsNot Nothing Then
            ReportForm.Close()
        End If
        ' The run takes the analyzer name and company from the form's current text.
        oProject.Analyzer.PersonName = txtName.Text
        oProject.Analyzer.Company = txtCompany.Text
        oCalc = New clsRunCalcs
        bOk = oCalc.RunCalcs(oProject, mstrBalCatIon, mstrBalAnion, sResultFile, sHtmlFile, xmlDoc)
        Dim sLogo As String
        ' A split run is made only after a successful first run. DoPermSplit reshapes the case in
        ' place, and the second RunCalcs reports on that reshaped layout, overwriting sResultFile
        ' and sHtmlFile.
        If bOk And cState.bPermeateSplitComputed Then
            oCalc = Nothing
            DoPermSplit()
            oCalc = New clsRunCalcs
            bOk = oCalc.RunCalcs(oProject, mstrBalCatIon, mstrBalAnion, sResultFile, sHtmlFile, xmlDoc)
            ' Once the flag is cleared, a later call takes this branch only if something sets it
            ' again.
            cState.bPermeateSplitComputed = False
            ' Water types are read from the split run so they can be put back on the restored
            ' passes below.
            nWaterType1 = CShort(oProject(cState.nCurrentCase).RO_System.Passes(1).feed_stream.Water_Type_ID)
            nWaterType2 = CShort(oProject(cState.nCurrentCase).RO_System.Passes(2).feed_stream.Water_Type_ID)
            ' So are the pump power, specific energy and feed and concentrate pressures of the split
            ' run, whose report is made and which the cost sheet reads.
            For i = 1 To 2
                PassClone(i).Pump.PumpPower.Value = oProject(cState.nCurrentCase).RO_System.Passes(i).Pump.PumpPower.Value
                PassClone(i).SpecificEnergy = oProject(cState.nCurrentCase).RO_System.Passes(i).SpecificEnergy
                PassClone(i).Stages(1).PressureVessels(1).feed_stream.Pressure.Value = oProject(cState.nCurrentCase).RO_System.Passes(i).Stages(1).PressureVessels(1).feed_stream.Pressure.Value
                PassClone(i).Concentrate_Stream.Pressure.Value = oProject(cState.nCurrentCase).RO_System.Passes(i).Concentrate_Stream.Pressure.Value
            Next
            ' Pass 2 is removed before pass 1 because Collection indexes shift down on removal, so
            ' removing 1 first would leave no item at index 2. The clones are re-added under keys
            ' "1" and "2" in that order, so index and key lookups both find the matching pass.
            oProject(cState.nCurrentCase).RO_System.Passes.Remove(2)
            oProject(cState.nCurrentCase).RO_System.Passes.Remove(1)
            oProject(cState.nCurrentCase).RO_System.Passes.Add(PassClone(1), "1")
            oProject(cState.nCurrentCase).RO_System.Passes.Add(PassClone(2), "2")
            oProject(cState.nCurrentCase).RO_System.Passes(1).feed_stream.Water_Type_ID = nWaterType1
            oProject(cState.nCurrentCase).RO_System.Passes(2).feed_stream.Water_Type_ID = nWaterType2
            ' The restored pass 1 no longer has the stage the split added, so the current stage
            ' goes back to 1. The active stage label is rebuilt as well, for example "P1S1" when
            ' the current pass is 1.
            cState.nCurrentStage = 1
            cState.sCurrentActiveStage = "P" & cState.nCurrentPass & "S" & cState.nCurrentStage
        End If
        ' A missing result file is treated like a failed run: the status reads "Run canceled." and
        ' the logo page is shown if it exists. In batch mode the browser and report window are
        ' skipped.
        If System.IO.File.Exists(sResultFile) And bOk Then
            If Not cState.bBatchMode Then
                WebBrowser1.Navigate(sHtmlFile)
                ReportForm = New frmReport(sResultFile, sHtmlFile)
                ReportForm.Show()
            End If
            RunCalcs = True
        Else
            sLogo = Application.StartupPath & "\logo.html"
            If System.IO.File.Exists(sLogo) Then
                WebBrowser1.Navigate(sLogo)
            End If
            sMsg = "Run canceled."
        End If
        Cursor.Current = Cursors.Default
        ' With 3 logged errors the status ends as "Run complete: 3 error(s). See log file." In
        ' batch mode the first part is skipped, so only " See log file." is written, and only when
        ' errors exist.
        If sMsg = "" And Not cState.bBatchMode Then
            sMsg = "Run complete: " & RosaMain.EH.colMsg.Count & " error(s)."
            ToolStripStatusLabel3.Text = sMsg
        End If
        If RosaMain.EH.colMsg.Count > 0 Then
            sMsg &= " See log file."
            ToolStripStatusLabel3.Text = sMsg
        End If
        ' Nothing is written to the log file in read-only state. Otherwise the message is followed
        ' by numbered error lines such as "1) ...". In batch mode with no errors, the line written
        ' is empty.
        If Not cState.bReadOnly Then
            PrintLine(RosaMain.LogFile, sMsg)
            For i = 1 To RosaMain.EH.colMsg.Count
                PrintLine(RosaMain.LogFile, CStr(i) & ") " & RosaMain.EH.colMsg(i))
            Next
        End If
        Exit Function
ErrorHandler:
        RosaMain.EH.LogError(Err, "frmMain:RunCalcs")
    End Function

    ''' <summary>
    ''' Works on the live pass objects of the current case. Passes 1 and 2 are first copied into
    ''' PassClone, which RunCalcs puts back after the split run, so PassClone must be filled here
    ''' before RunCalcs reads it.
    ''' </summary>
    Private Sub DoPermSplit()
        Dim bMoreStages As Boolean
        Dim colRearStages As Collection
        On Error GoTo ErrorHandler
        PassClone(1) = New cSystemPass
        PassClone(2) = New cSystemPass
        Dim dRearFeed As Double, dRecovery As Double
        Dim i As Short, nStageID As Short, nElements As Short, nRearElements As Short, nStages As Short
        Dim oStage As cStage
        RosaMain.CpSysPasses(oProject(cState.nCurrentCase).RO_System.Passes(1), PassClone(1))
        RosaMain.CpSysPasses(oProject(cState.nCurrentCase).RO_System.Passes(2), PassClone(2))
        ' Stages after the first are parked in colRearStages under keys "1", "2" and so on. They
        ' are then removed back to front so each Remove index stays valid, leaving pass 1 with the
        ' single stage that the split divides.
        If PassClone(1).Stages.Count > 1 Then
            colRearStages = New Collection
            For i = 2 To PassClone(1).Stages.Count
                colRearStages.Add(oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(i), CStr(i - 1))
            Next
            For i = PassClone(1).Stages.Count To 2 Step -1
                oProject(cState.nCurrentCase).RO_System.Passes(1).Stages.Remove(i)
            Next
            bMoreStages = True
        End If
        ' The current pass and stage are set first because AddRemoveStage works on
        ' cState.nCurrentPass. Asking for one more stage than the pass holds adds the rear stage
        ' as stage 2.
        nStages = oProject(cState.nCurrentCase).RO_System.Passes(1).Stages.Count
        cState.nCurrentPass = 1
        cState.nCurrentStage = 1
        AddRemoveStage(nStages + 1)
        ' The new rear stage is fed straight from the front stage, so any booster pressure it was
        ' given is cleared.
        If oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(2).BoosterPump.Pressure.Value > 0 Then
            oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(2).BoosterPump.Pressure.Value = 0
        End If
        ' nElements is counted before the front stage is cut down. For example, 7 elements split
        ' at element 3 gives a front stage of 3 and a rear stage of 7 - 3 + 1 = 5. Flux is
        ' recalculated after each resize so the pass reflects its new element counts.
        nElements = oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(1).PressureVessels(1).Elements.Count
        AddRemoveElements(1, 1, cState.nElementThatSplitOccurs)
        CalcPassFlux(oProject(cState.nCurrentCase).RO_System.Passes(1), True, "DoPermSplit")
        nRearElements = nElements - cState.nElementThatSplitOccurs + 1
        AddRemoveElements(1, 2, nRearElements)
        CalcPassFlux(oProject(cState.nCurrentCase).RO_System.Passes(1), True, "DoPermSplit")
        ' No plumbing pressure drop is taken between the front and rear stages.
        oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(2).PressDropInPlumbing.Value = 0
        ' Rear feed is the pass 1 permeate minus the part split off at the front, and pass 2 keeps
        ' its recovery. For example, 100 permeate, 40 split off and a recovery of 0.9 give a rear
        ' feed of 60, a permeate of 54 and a concentrate of 6.
        dRearFeed = oProject(cState.nCurrentCase).RO_System.Passes(1).permeate_stream.Flow.Value - oProject(cState.nCurrentCase).RO_System.Passes(1).PermeateSplitFlow.Value
        dRecovery = oProject(cState.nCurrentCase).RO_System.Passes(2).Recovery
        oProject(cState.nCurrentCase).RO_System.Passes(2).permeate_stream.Flow.Value = dRearFeed * dRecovery
        oProject(cState.nCurrentCase).RO_System.Passes(2).Concentrate_Stream.Flow.Value = dRearFeed - oProject(cState.nCurrentCase).RO_System.Passes(2).permeate_stream.Flow.Value
        oProject(cState.nCurrentCase).RO_System.Passes(2).feed_stream.Flow.Value = dRearFeed
        ' The copy put back after the split run keeps this feed and its permeate, not those of the first run.
        PassClone(2).feed_stream.Flow.Value = dRearFeed
        PassClone(2).permeate_stream.Flow.Value = oProject(cState.nCurrentCase).RO_System.Passes(2).permeate_stream.Flow.Value
        ' The pump set point is recomputed only after the new pass 2 flows are in place.
        oProject(cState.nCurrentCase).RO_System.Passes(2).CalcPumpSetPoint()
        ' Parked stages return after the rear stage with IDs, names and keys from 3 on, so two
        ' parked stages become "Stage 3" and "Stage 4".
        If bMoreStages Then
            nStageID = 3
            For i = 1 To colRearStages.Count
                oStage = New cStage
                oStage = CType(colRearStages(i), cStage)
                oStage.ID = nStageID
                oStage.Stage_Name = "Stage " & nStageID.ToString()
                oProject(cState.nCurrentCase).RO_System.Passes(1).Stages.Add(oStage, nStageID.ToString())
                nStageID += 1
            Next
        End If
        Exit Sub
ErrorHandler:
        RosaMain.EH.LogError(Err, "frmMain:DoPermSplit")
    End Sub

    ''' <summary>
    ''' Rebuilds vessel 1 of the given stage with nE copies of its first element. That element must
    ''' exist, since it serves as the template, and it is copied before the removal loop clears the
    ''' vessel. New elements get IDs and keys 1 to nE, and an nE of 0 leaves the vessel empty.
    ''' </summary>
    Private Sub AddRemoveElements(ByVal PassNum As Integer, ByVal StageNum As Integer, ByVal nE As Integer)
        Dim i As Short, nCount As Short
        Dim oElement As cElement
        Dim oTemplate As New cElement
        On Error GoTo ErrorHandler
        With oProject(cState.nCurrentCase).RO_System.Passes(PassNum).Stages(StageNum)
            RosaMain.CpElements("AddRemoveElements", .PressureVessels(1).Elements(1), oTemplate, True)
            nCount = .PressureVessels(1).Elements.Count
            For i = nCount To 1 Step -1
                .PressureVessels(1).Elements.Remove(i)
            Next
            For i = 1 To nE
                oElement = New cElement
                RosaMain.CpElements("AddRemoveElements", oTemplate, oElement, True)
                oElement.ID = i
                .PressureVessels(1).Elements.Add(oElement, CStr(i))
            Next
            ' The label shows elements across all vessels of the stage, so 5 per vessel in 4
            ' vessels gives 20. Only vessel 1's Num_Elements is updated.
            lblTotalElementsInStage.Text = CStr(nE * .Num_PVs)
            .PressureVessels(1).Num_Elements = nE
        End With
        Exit Sub
ErrorHandler:
        RosaMain.EH.LogError(Err, "frmMain:AddRemoveElements")
    End Sub

    ''' <summary>
    ''' Moves the current pass's stage count to intNum one stage at a time. Each loop ends when the
    ''' target is reached or the RosaMain helper returns a message, which is then shown instead of
    ''' refreshing the stages. An equal count changes nothing but still runs the refresh below.
    ''' </summary>
    Private Sub AddRemoveStage(ByVal intNum As Short)
        On Error GoTo ErrorHandler
        Dim nStages As Short = oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
        Dim sElement As String, sMsg As String
        If intNum < nStages Then
            Do
                sMsg = RosaMain.RmStageinPass(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass), nStages)
                nStages = oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
            Loop While intNum < nStages AndAlso sMsg = ""
            If sMsg = "" Then
                ' After removal the current stage is clamped into the range 1 to nStages.
                If cState.nCurrentStage > nStages Then
                    cState.nCurrentStage = nStages
                End If
                If cState.nCurrentStage = 0 Then
                    cState.nCurrentStage = 1
                End If
                FillStages(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count, "AddRemoveStage")
                CalcPassFlux(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass), True, "frmMain.AddRemoveStage")
            Else
                MsgBox(sMsg, MsgBoxStyle.OkOnly, "CONFIGURATION")
            End If
        ElseIf intNum > nStages Then
            ' New stages use the element name shown in cboElements, trimmed.
            sElement = Trim(cboElements.Text)
            Do
                sMsg = RosaMain.AddStage2Pass(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass), sElement)
                nStages = oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
            Loop While intNum > nStages AndAlso sMsg = ""
            If Trim(sMsg) = "" Then
                FillStages(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count, "AddRemoveStage")
                CalcPassFlux(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass), True, "frmMain.AddRemoveStage")
            Else
                MsgBox(sMsg, MsgBoxStyle.OkOnly, "CONFIGURATION")
            End If
        End If
        ' The active stage becomes the last stage of the pass, for example "P2S3" for three stages
        ' in pass 2. The combo box index is zero-based, so it is set to the count minus 1.
        cState.nStagesInCurrentPass = oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass).Stages.Count
        cState.sCurrentActiveStage = "P" & cState.nCurrentPass & "S" & cState.nStagesInCurrentPass
        cboStageInPass.SelectedIndex = cState.nStagesInCurrentPass - 1
        DrawConfiguration("frmMain:AddRemoveStage")
        Exit Sub
ErrorHandler:
        RosaMain.EH.LogError(Err, "frmMain:AddRemoveStage")
    End Sub

    ''' <summary>
    ''' Runs only while cState.bOkPassUpdate is set and clears it on exit, so the flag must be set
    ''' again before the next update. Pass 1 configures the controls with False and pass 2 with
    ''' True, and mblnUseSameElement is recomputed for the pass being shown.
    ''' </summary>
    Private Sub rbCurrentPass1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCurrentPass1.CheckedChanged
        If Not cState.bOkPassUpdate Then Exit Sub

        If cState.nCurrentPass = 1 Then
            PassConfigControls(False, "rbCurrentPass1_CheckedChanged")
            mblnUseSameElement = bSameElement(oProject(cState.nCurrentCase).RO_System.Passes(1), "rbCurrentPass1_CheckedChanged")
        Else
            PassConfigControls(True, "rbCurrentPass1_CheckedChanged")
            mblnUseSameElement = bSameElement(oProject(cState.nCurrentCase).RO_System.Passes(2), "rbCurrentPass1_CheckedChanged")
        End If
        DisplayPassData(oProject(cState.nCurrentCase).RO_System.Passes(cState.nCurrentPass), "SmartStage")
        cState.bOkPassUpdate = False
    End Sub

    Private Sub rbCurrentPass2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCurrentPass2.CheckedChanged
    End Sub
End Class
