Option Strict Off
Option Explicit On

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dosing type of each pass (index = pass number). Going back to one pass clears pass 2.
    ''' </summary>
    Private DoseType(2) As String

#Region "Cases"
    ''' <summary>
    ''' Picking a case in the list (or with the case buttons and the case bar, which select it in
    ''' the list) shows it. Index changes while the form loads and the -1 of a list being rebuilt
    ''' are ignored.
    ''' </summary>
    Private Sub cboCase_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCase.SelectedIndexChanged
        If bFormLoaded And cboCase.SelectedIndex >= 0 Then CaseChanged()
    End Sub

    ''' <summary>
    ''' Case buttons, the case bar and its label are shown only while the project has more than one
    ''' case; there are buttons for cases 1 to 9.
    ''' </summary>
    Private Sub ShowCaseControls()
        Dim nCases As Short = CShort(oProject.GetMaxCaseNum())
        Dim rbCases() As RadioButton = {rbCase1, rbCase2, rbCase3, rbCase4, rbCase5, rbCase6, rbCase7, rbCase8, rbCase9}
        Dim i As Short

        For i = 0 To 8
            rbCases(i).Visible = (nCases > 1 And i < nCases)
        Next
        CaseBar.Maximum = nCases
        CaseBar.Visible = (nCases > 1)
        lblCase2.Visible = (nCases > 1)
    End Sub

    ''' <summary>
    ''' Adds a case that starts as a copy of the current case and shows it (selected in the list).
    ''' </summary>
    Private Sub AddCase()
        Dim oNewCase As New cROSAProjItem
        Dim nNewCase As Short

        On Error GoTo ErrHandler

        nNewCase = CShort(oProject.GetMaxCaseNum() + 1)
        CpCaseData(oProject.Item(cState.nCurrentCase), oNewCase)
        ' CpCaseData copies the source's number; the new case is numbered after the last one.
        oNewCase.ItemNum = nNewCase
        If oProject.Add(oNewCase, CStr(nNewCase)) Then
            cboCase.Items.Add(CStr(nNewCase))
            ShowCaseControls()
            cboCase.SelectedIndex = nNewCase - 1
        End If
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:AddCase")
    End Sub

    ''' <summary>
    ''' Removes the current case; the only case of a project is kept. The cases after it move up
    ''' one number, and the case that now has the removed case's number (or the new last case) is
    ''' shown.
    ''' </summary>
    Private Sub DeleteCase()
        Dim nCase As Short

        On Error GoTo ErrHandler

        If oProject.GetMaxCaseNum() < 2 Then Exit Sub
        oProject.RemoveCase(CStr(cState.nCurrentCase))

        cboCase.Items.Clear()
        For nCase = 1 To CShort(oProject.GetMaxCaseNum())
            cboCase.Items.Add(CStr(nCase))
        Next
        ShowCaseControls()
        cboCase.SelectedIndex = Math.Min(cState.nCurrentCase, oProject.GetMaxCaseNum()) - 1
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:DeleteCase")
    End Sub

    ''' <summary>
    ''' Stores the pressure drop typed in txtPD for the current case. Text that is not a number,
    ''' or a negative number, is not taken and the stored drop is shown again.
    ''' </summary>
    Private Sub UpdatePressureDrop()
        On Error GoTo ErrHandler

        With oProject.Item(cState.nCurrentCase)
            If IsNumeric(txtPD.Text) AndAlso CDbl(txtPD.Text) >= 0 Then
                .PressureDrop.Value = CDbl(txtPD.Text)
            End If
            txtPD.Text = .PressureDrop.Value.ToString("0.000")
        End With
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:UpdatePressureDrop")
    End Sub
#End Region

#Region "Units"
    ''' <summary>
    ''' Converts every flow of every case from flow unit intFrom to the project's flow unit, works
    ''' the pass fluxes out again in the flux unit of the new unit set and shows the converted
    ''' flows of the current case.
    ''' </summary>
    Private Sub RecalcFlow(ByVal intFrom As Short, ByVal sUnit As String)
        Dim nCase As Short, nPass As Short

        On Error GoTo ErrHandler

        For nCase = 1 To CShort(oProject.GetMaxCaseNum())
            goRosa.ReCalcProjOnConvUnit(oProject.Item(nCase), intFrom, oProject.Flow_Unit_Idx, sUnit, cROSAMain.QtyType.flowunit)
            For nPass = 1 To CShort(oProject.Item(nCase).RO_System.Passes.Count)
                CalcPassFlux(oProject.Item(nCase).RO_System.Passes.Item(nPass), True, "frmMain:RecalcFlow")
            Next
        Next

        With oProject.Item(cState.nCurrentCase)
            FormatFeedFlow(.WaterFed.Flow.Value)
            lblFeedFlowUnit.Text = .WaterFed.Flow.Unit
            txtBlendPermFlow.Text = IIf(.RO_System.BlendPermeateFlow.Value > 0, getFormatedNum(.RO_System.BlendPermeateFlow.Value), sNone)
            cState.bDraw = True
            DisplayPassData(.RO_System.Passes.Item(cState.nCurrentPass), "frmMain:RecalcFlow")
        End With
        UpdateSystemValues()
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:RecalcFlow")
    End Sub

    ''' <summary>
    ''' Converts every pressure of every case (pumps, stages, streams and the case pressure drop)
    ''' from pressure unit intFrom to the project's pressure unit and shows the converted values.
    ''' </summary>
    Private Sub RecalcPressure(ByVal intFrom As Short, ByVal sUnit As String)
        Dim nCase As Short

        On Error GoTo ErrHandler

        For nCase = 1 To CShort(oProject.GetMaxCaseNum())
            goRosa.ReCalcProjOnConvUnit(oProject.Item(nCase), intFrom, oProject.Press_Unit_Idx, sUnit, cROSAMain.QtyType.PressureUnit)
        Next

        With oProject.Item(cState.nCurrentCase)
            txtPD.Text = .PressureDrop.Value.ToString("0.000")
            lblPdUnit.Text = .PressureDrop.Unit
            DisplayStageData(.RO_System.Passes.Item(cState.nCurrentPass).Stages.Item(cState.nCurrentStage), "frmMain:RecalcPressure")
        End With
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:RecalcPressure")
    End Sub
#End Region

#Region "Files"
    ''' <summary>
    ''' Opens the .rosa file named on the command line the way File > Open does. The command line
    ''' holds the program path and then the file, either of them possibly in quotes.
    ''' </summary>
    Private Sub OpenByIcon(ByVal sCommandLine As String)
        Dim sFile As String
        Dim sFolder As String
        Dim nStart As Integer

        On Error GoTo ErrHandler

        ' The file name ends with the extension and starts after the quote or the program path
        ' before it.
        sFile = sCommandLine.Substring(0, sCommandLine.ToLower.LastIndexOf(".rosa") + 5)
        nStart = sFile.LastIndexOf(Chr(34))
        If nStart < 0 Then nStart = sFile.ToLower.IndexOf(".exe") + 3
        sFile = Trim(sFile.Substring(nStart + 1))

        Cursor.Current = Cursors.WaitCursor
        ResetProject()
        ResetUI()

        ' The input folder follows the file (the output folder only when the user chose that
        ' option), and Save As starts there.
        sFolder = sFile.Substring(0, Math.Max(sFile.LastIndexOfAny(New Char() {"\"c, "/"c}), 0))
        If cState.bSaveOutputFilesInSameAsInputFileFolder Then cState.sCurrentTargetOutputFolder = sFolder
        cState.sCurrentTargetInputFolder = sFolder
        cState.sFileOpenedByIcon = sFolder

        Dim objGetProject As New clsGetProject
        oProject = objGetProject.GetProject(sFile, Me.ToolStripProgressBar1)
        cState.bOpenedFile = True
        Me.ToolStripProgressBar1.Value = 0

        If EH.colMsg.Count = 0 Then
            ToolStripStatusLabel3.Text = "Opened project '" & oProject.Proj_Name & "'"
            Call UpdateUIOpenedProject()
            cState.sCurrentFileName = sFile
            oProject.bHasBeenSaved = True
        Else
            ResetProject()
        End If

        Cursor.Current = Cursors.Default
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:OpenByIcon")
    End Sub

    ''' <summary>
    ''' Shows a project just read from a file: name, notes and units on the Project tab, its case
    ''' list, and case 1 on every tab (CaseChanged fills the feed, scaling and configuration tabs).
    ''' </summary>
    Private Sub UpdateUIOpenedProject()
        Dim nCase As Short

        On Error GoTo ErrHandler

        txtProjectName.Text = oProject.Proj_Name
        txtProjectInfo.Text = oProject.Proj_Info
        UpdateTitleBar(oProject.Proj_Name)

        ' The file's units are kept: unit set IDs equal the flow unit indices (1 to 4), so selecting
        ' them converts nothing.
        cState.nTemperatureUnitIndex = oProject.Temperature_Unit
        cState.sTemperatureUnit = oProject.sTemperatureUnit
        cboTempUnit.SelectedIndex = oProject.Temperature_Unit - 1
        cboUnits.SelectedIndex = oProject.Unit.ID - 1
        oProject.Unit.RName = goRosa.GetDescName(goUnitSets, oProject.Unit.ID)

        cboCase.Items.Clear()
        For nCase = 1 To CShort(oProject.GetMaxCaseNum())
            cboCase.Items.Add(CStr(nCase))
        Next
        ShowCaseControls()

        If cState.bSpecialElements Then LoadSpecialElements()

        cboCase.SelectedIndex = 0
        ' A file given on the command line is opened while the form loads, before the list shows
        ' the case it selects.
        If Not bFormLoaded Then CaseChanged()
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:UpdateUIOpenedProject")
    End Sub
#End Region

#Region "Special elements"
    ''' <summary>
    ''' Lists the experimental elements of the special elements database above the standard
    ''' elements. While they are in use, cases cannot be added, the water type stays as it is and
    ''' the project is not saved (ProcessSpecialElements turns these back on).
    ''' </summary>
    Private Sub LoadSpecialElements()
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim r As System.Data.OleDb.OleDbDataReader
        Dim i As Short

        On Error GoTo ErrHandler

        Call FillElementTypes(1, "LoadSpecialElements")
        If clsAppDB.GetConnection(conn) Then
            cmd = New System.Data.OleDb.OleDbCommand("SELECT Element FROM tExperimentalElements", conn)
            r = cmd.ExecuteReader()
            While r.Read
                cboElements.Items.Insert(i, r(0))
                i = i + 1
            End While
            r.Close()
            conn.Close()
        End If
        Call UpdateElementsList("LoadSpecialElements")

        btnAddCase.Enabled = False
        cboWater.Enabled = False
        mnuSaveProject.Enabled = False
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:LoadSpecialElements")
    End Sub
#End Region

#Region "Feed, scaling and system"
    ''' <summary>
    ''' Shows the current case's scaling recovery and temperature on the Scaling tab and works the
    ''' scaling out for the case's scaling option. bShowTab (the tab was clicked) also sets the
    ''' option buttons to the case's option; checking a button that was off runs its own handler,
    ''' which works the scaling out for no chemicals and for softening.
    ''' </summary>
    Private Sub Scaling(ByVal bShowTab As Boolean, ByVal sFrom As String)
        Dim bDone As Boolean

        On Error GoTo ErrHandler

        With oProject.Item(cState.nCurrentCase)
            txtScalingRecovery.Text = getFormatedNum(Math.Round(.ScalingRecovery * 100, 1))
            txtScalingTemp.Text = cState.dTemperature.ToString("0.0")
            mblnEnableScaling = ChkScaling()

            If bShowTab Then
                Select Case .ScalingType
                    Case 1
                        rbUserAdjPh.Checked = True
                    Case 2
                        bDone = Not rbIonExch.Checked
                        rbIonExch.Checked = True
                    Case Else
                        bDone = Not rbNoChem.Checked
                        rbNoChem.Checked = True
                End Select
                If bDone Then Exit Sub
            End If

            ' Scaling needs entered ions with carbonate and a feed TDS (ChkScaling); without it
            ' the grid still shows the current feed.
            If Not mblnEnableScaling Or Not .EnterIons Then
                lblScalingInfo.Visible = False
                LoadScalingConc2Grid(oProject.Item(cState.nCurrentCase), "frmMain:Scaling")
                Exit Sub
            End If

            Select Case .ScalingType
                Case 1
                    ' Until a target pH is entered, the adjusted feed is worked out at its own pH.
                    If Not IsNumeric(txtScalePh.Text) Then txtScalePh.Text = Format(.Fed_Adjusted.pH, "0.0#")
                    CalcScalePh()
                Case 2
                    If ChkScaleSoftening() = "" Then CalScaleSoftening()
                Case Else
                    CalScaleNoChem()
            End Select
        End With
        ShwScaleMsg()
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:Scaling")
    End Sub

    ''' <summary>
    ''' Shows the system feed flow, permeate flow and recovery of the current case.
    ''' </summary>
    Private Sub UpdateSystemValues()
        On Error GoTo ErrHandler

        With oProject.Item(cState.nCurrentCase).RO_System
            lblSysFeedFlowData.Text = getFormatedNum(.feed_stream.Flow.Value) & " " & .feed_stream.Flow.Unit
            lblSysPermFlowData.Text = getFormatedNum(.permeate_stream.Flow.Value) & " " & .permeate_stream.Flow.Unit
            ' Recovery is a fraction shown as a percent, e.g. 0.75 shows "75.0 %".
            lblSysRecoveryData.Text = Format(.Recovery * 100, "0.0") & " %"
        End With
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:UpdateSystemValues")
    End Sub

    ''' <summary>
    ''' Lists the stages 1 to nStages of the current pass in cboStageInPass.
    ''' </summary>
    Private Sub FillStages(ByVal nStages As Short, ByVal sFrom As String)
        Dim i As Short

        On Error GoTo ErrHandler

        cboStageInPass.Items.Clear()
        For i = 1 To nStages
            cboStageInPass.Items.Add(CStr(i))
        Next
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:FillStages")
    End Sub

    ''' <summary>
    ''' With shw True the pass recycle box is opened and shows the recycle flow (side stream) of
    ''' pass nPass; the Max button stays available while that flow is below the most that can be
    ''' recycled. With shw False the box and the button are closed.
    ''' </summary>
    Private Sub ShwPassRecirculation(ByVal shw As Boolean, ByVal nPass As Short, ByVal sFrom As String)
        Dim dSideStream As Double

        On Error GoTo ErrHandler

        If shw Then
            dSideStream = oProject.Item(cState.nCurrentCase).RO_System.Passes.Item(nPass).SideStream
            txtPass2ConcFlow.Enabled = True
            txtPass2ConcFlow.Text = getFormatedNum(dSideStream)
            btnSetMaxPassRecycle.Enabled = (dSideStream < CalcRecircleFlow())
        Else
            txtPass2ConcFlow.Enabled = False
            btnSetMaxPassRecycle.Enabled = False
        End If
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:ShwPassRecirculation")
    End Sub

    ''' <summary>
    ''' The most that the pass recycle can return to the feed of pass 1: the whole concentrate of
    ''' the last pass, its feed flow minus its permeate flow (e.g. 50 - 40 = 10). A single pass has
    ''' no pass recycle and gives 0.
    ''' </summary>
    Private Function CalcRecircleFlow() As Double
        Dim nLastPass As Short

        On Error GoTo ErrHandler

        With oProject.Item(cState.nCurrentCase).RO_System
            nLastPass = CShort(.Passes.Count)
            If nLastPass > 1 Then
                CalcRecircleFlow = .Passes.Item(nLastPass).feed_stream.Flow.Value - .Passes.Item(nLastPass).permeate_stream.Flow.Value
            End If
        End With
        Exit Function

ErrHandler:
        EH.LogError(Err, "frmMain:CalcRecircleFlow")
    End Function

    ''' <summary>
    ''' Sets the system feed flow of the current case: the system feed, the fed water and each feed
    ''' stream by its share (Feeding_Fraction), and shows it on the Feedwater tab.
    ''' </summary>
    Private Sub ChangeSystemFeed(ByVal dblFeed As Double, ByVal sFrom As String)
        Dim i As Short

        On Error GoTo ErrHandler

        With oProject.Item(cState.nCurrentCase)
            .RO_System.feed_stream.Flow.Value = dblFeed
            .WaterFed.Flow.Value = dblFeed
            ' with a scaling option the run feeds the engine from the adjusted feed (clsRunCalcs)
            .Fed_Adjusted.Flow.Value = dblFeed
            For i = 1 To CShort(.WaterFeeds.Count)
                .WaterFeeds.Item(i).Flow.Value = dblFeed * .WaterFeeds.Item(i).Feeding_Fraction
            Next
        End With
        FormatFeedFlow(dblFeed)
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:ChangeSystemFeed")
    End Sub

    ''' <summary>
    ''' Sets the system permeate flow of the current case. Callers set the recovery and show the
    ''' system values.
    ''' </summary>
    Private Sub ChangeSystemPerm(ByVal dblPerm As Double, ByVal sFrom As String)
        On Error GoTo ErrHandler

        oProject.Item(cState.nCurrentCase).RO_System.permeate_stream.Flow.Value = dblPerm
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:ChangeSystemPerm")
    End Sub

    ''' <summary>
    ''' Sets one flow value of a pass and works the others out:
    ''' feed - feed flow, recovery kept (permeate = feed × recovery);
    ''' Perm - permeate flow, recovery kept (feed = permeate / recovery);
    ''' Recovery - recovery (a fraction), feed kept (permeate = feed × recovery);
    ''' Total - the permeate the pass gives to the next pass and the blend; its permeate split is
    ''' added, feed kept (recovery = permeate / feed).
    ''' The concentrate is feed minus permeate. The pass flux is then worked out again;
    ''' bCalcArea also works the membrane area out again first (CalcPassFlux).
    ''' </summary>
    Private Sub ModifyPassFlow(ByVal iOpt As m_PassOpt, ByVal oPass As cSystemPass, ByVal dblValue As Double, ByVal sFrom As String, ByVal bCalcArea As Boolean)
        On Error GoTo ErrHandler

        With oPass
            Select Case iOpt
                Case m_PassOpt.feed
                    .feed_stream.Flow.Value = dblValue
                    .permeate_stream.Flow.Value = dblValue * .Recovery
                Case m_PassOpt.Perm
                    .permeate_stream.Flow.Value = dblValue
                    If .Recovery > 0 Then .feed_stream.Flow.Value = dblValue / .Recovery
                Case m_PassOpt.Recovery
                    .Recovery = dblValue
                    .permeate_stream.Flow.Value = .feed_stream.Flow.Value * dblValue
                Case m_PassOpt.Total
                    .permeate_stream.Flow.Value = dblValue + .PermeateSplitFlow.Value
                    If .feed_stream.Flow.Value > 0 Then .Recovery = .permeate_stream.Flow.Value / .feed_stream.Flow.Value
            End Select
            .Concentrate_Stream.Flow.Value = .feed_stream.Flow.Value - .permeate_stream.Flow.Value
        End With
        CalcPassFlux(oPass, bCalcArea, sFrom)
        Exit Sub

ErrHandler:
        EH.LogError(Err, "frmMain:ModifyPassFlow")
    End Sub

    ''' <summary>
    ''' Shows a feed flow in the Feedwater tab's feed flow box.
    ''' </summary>
    Private Sub FormatFeedFlow(ByVal dblFlow As Double)
        txtFeedFlow.Text = getFormatedNum(dblFlow)
    End Sub

    ''' <summary>
    ''' True when every element in vessel 1 of every stage of the pass is the same product as the
    ''' first element of stage 1 (names compared without case and outer spaces).
    ''' </summary>
    Private Function bSameElement(ByVal oPass As cSystemPass, ByVal sFrom As String) As Boolean
        Dim sProduct As String
        Dim i As Short, j As Short

        On Error GoTo ErrHandler

        bSameElement = True
        sProduct = Trim(UCase(oPass.Stages.Item(1).PressureVessels.Item(1).Elements.Item(1).ProdName))
        For i = 1 To CShort(oPass.Stages.Count)
            For j = 1 To CShort(oPass.Stages.Item(i).PressureVessels.Item(1).Elements.Count)
                If Trim(UCase(oPass.Stages.Item(i).PressureVessels.Item(1).Elements.Item(j).ProdName)) <> sProduct Then
                    Return False
                End If
            Next
        Next
        Exit Function

ErrHandler:
        EH.LogError(Err, "frmMain:bSameElement")
    End Function
#End Region

End Class
