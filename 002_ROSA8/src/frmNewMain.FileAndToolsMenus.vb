' Handles the main form's File and Tools menu commands, plus the colour, logo and tooltip
' refreshes that follow a preferences change. Opening a .rosa file resets the form, sets the
' current input and output folders from the file's location, and loads it through clsGetProject
' into the shared oProject. Save and Save As write oProject through clsSaveProject. Each counts as
' successful only when SaveProject returns True and EH.colMsg holds no messages. Save needs a
' project already marked as saved; otherwise it hands over to Save As. The Tools entries open
' modal dialogs and then read their results back from cState or from the closed form object.
Imports System.Data.OleDb
Imports System.IO
Imports System.Globalization
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing


Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region " File Menu handlers "

    ''' <summary>
    ''' Lets the user pick a .rosa file and clears the current project and UI. It then points the
    ''' input folder (and the output folder, when that option is set) at the file's folder and loads
    ''' the file through clsGetProject while driving the status-bar progress bar. The load is
    ''' accepted only when EH.colMsg is empty afterwards; the UI is then filled and the path becomes
    ''' the target of later Saves. Otherwise the project is reset again, so partly loaded data does
    ''' not stay on screen.
    ''' </summary>
    Private Sub mnuOpenProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenProject.Click

        Dim odoFileDialog As New OpenFileDialog
        Dim nIndex As Int16

        ' Any runtime error below jumps to ErrorHandler, is logged, and the handler ends there.
        On Error GoTo ErrorHandler

        Cursor.Current = Cursors.WaitCursor

        'set up to open file
        odoFileDialog.Filter = "Rosa files (*.rosa)|*.rosa"
        ' With the default-folder option on, the dialog starts in cState.sDefaultFolder. Otherwise
        ' RestoreDirectory makes the dialog put the process's current directory back after it
        ' closes.
        If cState.bOpenInputFilesInDefaultFolder = True Then
            odoFileDialog.InitialDirectory = cState.sDefaultFolder
        Else
            odoFileDialog.RestoreDirectory = True
        End If

        ' Cancelling the dialog leaves the open project untouched, because both resets happen only
        ' after a file has been chosen.
        If odoFileDialog.ShowDialog() = DialogResult.OK Then

            'reset project
            ResetProject()
            ResetUI()

            'set up to load project 
            Dim strProjectFolder As String = odoFileDialog.FileName

            'strip out folder name, make input folder the same
            nIndex = strProjectFolder.LastIndexOfAny("\/".ToCharArray())
            ' The folder is kept without its trailing backslash, e.g. "C:\Data\Plant A.rosa" gives
            ' "C:\Data"; the input folder follows the opened file, the output folder only when the
            ' user chose that option.
            strProjectFolder = strProjectFolder.Substring(0, nIndex)
            If cState.bSaveOutputFilesInSameAsInputFileFolder Then cState.sCurrentTargetOutputFolder = strProjectFolder
            cState.sCurrentTargetInputFolder = strProjectFolder

            'Get the project information
            Dim objGetProject As New clsGetProject
            ' GetProject returns the project object that replaces oProject and advances
            ' ToolStripProgressBar1, which is zeroed just after. The EH.colMsg check below is what
            ' decides whether this load is kept.
            oProject = objGetProject.GetProject(odoFileDialog.FileName, Me.ToolStripProgressBar1)

            'set flag to indicate an opened file
            cState.bOpenedFile = True

            'reset progress bar
            Me.ToolStripProgressBar1.Value = 0

            'populate UI from project class
            If EH.colMsg.Count = 0 Then
                ' The status text uses the project name read from the file, not the file name.
                ToolStripStatusLabel3.Text = "Opened project '" & oProject.Proj_Name & "'"

                Call UpdateUIOpenedProject()
                ' cState.sCurrentFileName is the path that mnuSaveProject_Click writes back to.
                cState.sCurrentFileName = odoFileDialog.FileName

                ' Because the flag is set, a later Save writes straight to this file instead of
                ' forwarding to Save As.
                oProject.bHasBeenSaved = True 'avoid re-saving brand new files
            Else
                ' A load that left messages in EH.colMsg is discarded here; sCurrentFileName keeps
                ' its earlier value.
                ResetProject()
            End If

        End If

        Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        ' The tag string passed to LogError is what identifies this handler in the error log.
        EH.LogError(Err, "frmMain:mnuOpenFile_Click")

    End Sub
    ''' <summary>
    ''' Asks for OK/Cancel before discarding the current project. OK calls ResetProject; Cancel
    ''' leaves everything as it was. Under the zh-CN culture, the caption and text come from the
    ''' resource manager rm; every other culture sees the English defaults.
    ''' </summary>
    Private Sub mnuCloseProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseProject.Click

        Dim dResult As DialogResult
        Dim strMethod As String = "ROSA Project Manager"
        Dim strMsg As String = "This action will close your current project. Continue?"

        If CultureInfo.CurrentCulture.Name = "zh-CN" Then
            strMethod = rm.GetString("ROSAProjectMgr")
            strMsg = rm.GetString("CloseProject")
        End If

        dResult = MessageBox.Show(strMsg, strMethod, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If dResult = DialogResult.OK Then
            ' they want to lose everything
            ResetProject()
        Else
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when cState.sDefaultFolder names a directory that still exists. For a
    ''' folder that has gone missing, it shows a warning (English, or rm strings under zh-CN) and
    ''' returns False.
    ''' </summary>
    Private Function CheckFolderStatus() As Boolean

        Dim strMsg, strTitle As String

        ' With no default folder set, Exit Function returns the Boolean default False without any
        ' message, so the caller stops just as it does for a missing folder.
        If cState.sDefaultFolder = "" Then Exit Function
        If Directory.Exists(cState.sDefaultFolder) = False Then

            strMsg = "Your default folder '" & cState.sDefaultFolder & "' no longer exists."
            strMsg &= vbCrLf
            strMsg &= "This must be corrected before performing any file operations."
            strMsg &= vbCrLf
            strMsg &= "From the Options menu, select Files and Folders."
            strTitle = "Invalid Folder"
            If CultureInfo.CurrentCulture.Name = "zh-CN" Then
                strMsg = rm.GetString("DefaultFolderErr1")
                strMsg &= vbCrLf
                strMsg &= rm.GetString("DefaultFolderErr2")
                strMsg &= vbCrLf
                strMsg &= rm.GetString("DefaultFolderErr3")
                strTitle = rm.GetString("InvalidFolder")
            End If
            MessageBox.Show(strMsg, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return (False)
        Else
            Return (True)
        End If

    End Function
    ''' <summary>
    ''' Checks the default folder first and forwards a project never saved to Save As. Otherwise it
    ''' writes oProject to cState.sCurrentFileName. Only a save that returns True and leaves
    ''' EH.colMsg empty clears cState.bHasChanged and marks the project saved.
    ''' </summary>
    Private Sub mnuSaveProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveProject.Click

        Dim objSaveProject As New clsSaveProject
        Dim bResult As Boolean
        Dim strTitle, strMsg As String

        On Error GoTo ErrorHandler

        ' A False result, including the case of an empty default folder, ends the save before
        ' anything is written.
        If CheckFolderStatus() = False Then
            Exit Sub
        End If

        If oProject.bHasBeenSaved = False Then

            'sometimes new projects get accidentially overwritten with old values
            ' add logic here to force them to do a save as on a new project
            Call mnuSaveAs_Click("", New System.EventArgs)
            Exit Sub

        End If

        ' Errors logged before this save are not this save's.
        EH.colMsg.Clear()
        bResult = objSaveProject.SaveProject(oProject, cState.sCurrentFileName)

        ' The VB And evaluates both sides here, and both the return value and an empty message
        ' collection are required.
        If bResult = True And EH.colMsg.Count = 0 Then
            ' Only en-US and zh-CN get a confirmation box. Under any other culture, a successful
            ' save shows nothing.
            If CultureInfo.CurrentCulture.Name = "en-US" Then
                strTitle = "Rosa File Manager"
                strMsg = oProject.Proj_Name & " has been saved."
                MessageBox.Show(strMsg, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            If CultureInfo.CurrentCulture.Name = "zh-CN" Then
                strTitle = rm.GetString("ROSAProjectMgr")
                strMsg = oProject.Proj_Name
                strMsg = strMsg & " " & rm.GetString("HasBeenSaved")
                MessageBox.Show(strMsg, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            cState.bHasChanged = False

            oProject.bHasBeenSaved = True

        Else
            ' The failure message is English under every culture, and cState.bHasChanged is left
            ' set, so the project still counts as changed.
            strMsg = "The file could not be saved. Please be sure you have write permissions on the target folder."
            MessageBox.Show(strMsg, "Rosa File Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Exit Sub

ErrorHandler:
        EH.LogError(Err, "frmMain:mnuSaveFile_Click")

    End Sub
    ''' <summary>
    ''' Copies the project info, analyzer name and company from the text boxes, plus the culture
    ''' name, into oProject before the dialog, so these are updated even if the user cancels. On OK,
    ''' it derives the folder and project name from the chosen path and saves. On success, that path
    ''' becomes the current file and the title bar and name box follow. On failure, the previous
    ''' name and folders are restored.
    ''' </summary>
    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click

        Dim odoSave As New System.Windows.Forms.SaveFileDialog
        Dim bSuccessFlag As Boolean
        Dim nIndex, nLen As Int16
        Dim strFilePath As String
        Dim strTitle As String
        Dim strMsg As String = ""

        On Error GoTo ErrorHandler

        ' The dialog proposes the current project name as the file name.
        odoSave.FileName = oProject.Proj_Name

        'back catch old project name -- may have changed
        oProject.Proj_Info = txtProjectInfo.Text

        'save user info
        oProject.Analyzer.PersonName = txtName.Text
        oProject.Analyzer.Company = txtCompany.Text
        ' Storing the culture name records in the file the language that was in use when it was
        ' saved.
        oProject.Language.RName = CultureInfo.CurrentCulture.Name

        ' DefaultExt appends ".rosa" to a name typed without an extension. Without a "." in the
        ' name, LastIndexOf below would give -1 and Substring would raise an error, sending
        ' control to ErrorHandler.
        odoSave.DefaultExt = "rosa"
        odoSave.Filter = "Rosa files (*.rosa)|*.rosa"

        If cState.bSaveInputFilesInDefaultFolder = True Then
            odoSave.InitialDirectory = cState.sDefaultFolder
        Else
            odoSave.RestoreDirectory = True
        End If

        ' A non-empty sFileOpenedByIcon overrides both folder settings above and is used as the
        ' starting directory. It is cleared after the dialog, so it affects only one Save As.
        If cState.sFileOpenedByIcon <> "" Then
            odoSave.RestoreDirectory = False
            odoSave.InitialDirectory = cState.sFileOpenedByIcon
        End If

        If odoSave.ShowDialog() = DialogResult.OK Then

            ' A save that fails puts the name and folders back.
            Dim sOldName As String = oProject.Proj_Name
            Dim sOldInputFolder As String = cState.sCurrentTargetInputFolder
            Dim sOldOutputFolder As String = cState.sCurrentTargetOutputFolder
            'determine folder name from user input
            nLen = odoSave.FileName.Length
            ' Example: "C:\Data\Plant A.rosa" has length 20 and its last separator at index 7, so
            ' the folder becomes "C:\Data".
            nIndex = odoSave.FileName.LastIndexOfAny("\/".ToCharArray())
            strFilePath = odoSave.FileName.Substring(0, nIndex)
            cState.sCurrentTargetInputFolder = strFilePath
            ' The output folder follows the chosen folder only when the same-folder option is on;
            ' otherwise it keeps its earlier value.
            If cState.bSaveOutputFilesInSameAsInputFileFolder = True Then
                cState.sCurrentTargetOutputFolder = strFilePath
            End If
            nIndex = nIndex + 1 ' this isto remove the "\" from the begining of project name
            ' Continuing the example, nIndex becomes 8 and Substring(8, 12) gives "Plant A.rosa".
            ' The "." at index 7 of that string then trims it to "Plant A".
            oProject.Proj_Name = odoSave.FileName.Substring(nIndex, nLen - nIndex)

            ' Store the project name. remove the extension
            nIndex = oProject.Proj_Name.LastIndexOf(".")
            oProject.Proj_Name = oProject.Proj_Name.Substring(0, nIndex)

            Dim objSaveProject2 As New clsSaveProject
            ' Clearing first means only messages raised by this save decide its result.
            EH.colMsg.Clear()
            bSuccessFlag = objSaveProject2.SaveProject(oProject, odoSave.FileName)

            If bSuccessFlag = True And EH.colMsg.Count = 0 Then
                MessageBox.Show(oProject.Proj_Name & " has been saved.", "Rosa File Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                cState.bHasChanged = False
                ' Save writes to the file saved last.
                cState.sCurrentFileName = odoSave.FileName
                oProject.bHasBeenSaved = True
                ' The title bar and project name box change only after a successful save, so they
                ' never show a name whose file was not written.
                Call UpdateTitleBar(oProject.Proj_Name)

                txtProjectName.Text = oProject.Proj_Name

            Else
                strMsg = "The file could not be saved. Please be sure you have write permissions on the target folder."
                MessageBox.Show(strMsg, "Rosa File Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Restoring the name and both folders leaves oProject and cState as they were
                ' before the dialog, apart from the fields copied from the text boxes above.
                oProject.Proj_Name = sOldName
                cState.sCurrentTargetInputFolder = sOldInputFolder
                cState.sCurrentTargetOutputFolder = sOldOutputFolder
            End If

        End If

        'reset global
        cState.sFileOpenedByIcon = ""

        Exit Sub
ErrorHandler:
        EH.LogError(Err, "frmMain:mnuSaveAs_Click")

    End Sub
    ''' <summary>
    ''' All the work happens in ProcessSpecialElements.
    ''' </summary>
    Private Sub mnuSpecialElements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSpecialElements.Click

        Dim strType As String = ""

        ProcessSpecialElements()

    End Sub
    ''' <summary>
    ''' Requires the database r61.mdb in the application's startup folder; without it, it shows an
    ''' English warning and stops. Otherwise it shows frmRosaData modally. If
    ''' cState.bSpecialElements is True afterwards, it loads the special elements; if not, it
    ''' refills the element types and list and re-enables Add Case, the water combo and Save. Both
    ''' paths end by redrawing the configuration.
    ''' </summary>
    Private Sub ProcessSpecialElements()

        Dim frm As frmRosaData
        Dim strTitle, strMsg As String
        Dim strDBFile As String

        On Error GoTo ErrorHandler

        ' The path is built by appending a backslash and the file name to StartupPath.
        strDBFile = System.Windows.Forms.Application.StartupPath & "\r61.mdb"

        ' first check for db existence
        strMsg = "Sorry. The database for this feature is missing. Please contact the ROSA project manager."
        If File.Exists(strDBFile) = False Then
            strTitle = "Special Elements"
            MessageBox.Show(strMsg, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'display dialog box
        frm = New frmRosaData
        frm.ShowDialog()

        ' The flag is read only after the modal dialog has closed, so whatever frmRosaData left in
        ' cState chooses the branch.
        If cState.bSpecialElements = True Then
            LoadSpecialElements()
        Else
            'clean up UI
            Call FillElementTypes(1, "mnuSpecialElements")
            Call UpdateElementsList("ProcessSpecialElements")
            btnAddCase.Enabled = True
            cboWater.Enabled = True
            mnuSaveProject.Enabled = True
        End If

        ' Both branches reach this point, so the configuration is redrawn whichever way the dialog
        ' ended.
        cState.bDraw = True
        Call DrawConfiguration("frmMain:ProcessSpecialElements")

        Exit Sub

ErrorHandler:
        EH.LogError(Err, "frmMain:ProcessSpecialElements")
    End Sub
    ''' <summary>
    ''' Sets the window caption to the prefix, a dash and the project name. For example, "Plant A"
    ''' gives "ROSA Control Panel - Plant A"; under zh-CN the prefix comes from rm.
    ''' </summary>
    Private Sub UpdateTitleBar(ByVal sProject As String)

        Dim strTitle As String = "ROSA Control Panel"

        If CultureInfo.CurrentCulture.Name = "zh-CN" Then
            strTitle = rm.GetString("ControlPanel")
        End If

        Me.Text = strTitle & " - " & sProject

    End Sub
    ''' <summary>
    ''' Opens the batch input dialog for the current case. The case number is turned into a string
    ''' key, so case 2 is looked up as oProject("2"). The status text afterwards reflects
    ''' cState.bBatchMode as it stands once the dialog has closed.
    ''' </summary>
    Private Sub mnuBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBatch.Click

        Dim objBatchInput As frmBatchInput = New frmBatchInput(oProject(CStr(cState.nCurrentCase)))
        objBatchInput.ShowDialog()

        If cState.bBatchMode = True Then
            Me.ToolStripStatusLabel3.Text = "Batch mode on."
        Else
            Me.ToolStripStatusLabel3.Text = "Ready..."
        End If

    End Sub
    ''' <summary>
    ''' Confirms with Yes/No under an empty caption; No leaves everything as it was. On Yes, the
    ''' project is reset before frmDB opens, so the reset stands even if that dialog changes
    ''' nothing. Afterwards the element combo is cleared and refilled, so its entries come from
    ''' whatever database is selected at that point.
    ''' </summary>
    Private Sub mnuDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDatabase.Click

        Dim frm As frmDB
        Dim dResult As DialogResult

        'changes require a new project
        Dim strPrompt As String = "Changing the database file will require closing your current project. Continue?"
        If CultureInfo.CurrentCulture.Name = "zh-CN" Then
            strPrompt = rm.GetString("ChangeDbMsg")
        End If
        dResult = MessageBox.Show(strPrompt, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If dResult = DialogResult.No Then
            Exit Sub
        End If

        'they agreed
        ResetProject()

        frm = New frmDB

        frm.ShowDialog()


        ' Clearing first keeps FillElementTypes from adding to entries left over from the previous
        ' database.
        cboElements.Items.Clear()
        Call FillElementTypes(1, "mnuDatabase_Click")

    End Sub
    ''' <summary>
    ''' Shows the folders dialog, then copies cState.sDefaultFolder into the label, whatever value
    ''' the dialog left there.
    ''' </summary>
    Private Sub mnuFilesAndFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilesAndFolders.Click

        Dim oFrm As frmFolders

        oFrm = New frmFolders
        oFrm.ShowDialog()
        lblDefaultDir.Text = cState.sDefaultFolder

    End Sub
    ''' <summary>
    ''' After the preferences dialog closes, it refreshes in order: the stage pressure-drop display,
    ''' using the units id read from the closed form (a form shown with ShowDialog is hidden, not
    ''' disposed, so its fields stay readable); the registry settings; the ISD tooltip; and the
    ''' colour scheme.
    ''' </summary>
    Private Sub mnuUserData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUserData.Click
        Dim oFrm As frmPreferences

        oFrm = New frmPreferences
        oFrm.ShowDialog()

        UpdateStagePD(oFrm.nUnitsID)
        GetRegistryInfo()
        SetHybridTooltip()
        ColorScheme()
    End Sub
    ''' <summary>
    ''' Shows frmCustomVars modally; nothing on this form is refreshed afterwards.
    ''' </summary>
    Private Sub mnuEngineConstants_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEngineConstants.Click
        Dim oFrm As frmCustomVars

        ' The choice is kept in cState, where the next run and the next opening read it.
        oFrm = New frmCustomVars
        oFrm.ShowDialog()
    End Sub
#End Region

#Region " UI Update functions "

    ''' <summary>
    ''' Applies one of two schemes chosen by cState.nColorScheme. Any value above 0 gives a
    ''' light-gray form with blue text, transparent group and label backgrounds, and the transparent
    ''' logo. A value of 0 gives a black form with light-gray, yellow, green and blue text and the
    ''' black logo. Every tab page then loses its background image and takes MyColor. A negative
    ''' value matches neither branch, so only the tab pages change, taking the form's current
    ''' BackColor.
    ''' </summary>
    Private Sub ColorScheme()
        'Initialize
        Dim MyColor As System.Drawing.Color = Me.BackColor
        Dim NewColor As System.Drawing.Color
        Dim i As Int16
        Dim LogoPath As String = ""

        ' A statement that raises an error is skipped and the rest still runs. For example, a
        ' missing logo file makes Image.FromFile in SetLogo fail, the previous logo stays, and all
        ' the colours are still applied.
        On Error Resume Next

        If cState.nColorScheme > 0 Then
            ' In the light scheme, Transparent becomes the back colour for the buttons and tab
            ' pages.
            MyColor = Color.Transparent
            NewColor = Color.Blue
            Me.BackColor = Color.LightGray
            LogoPath = Application.StartupPath & "\LogoTransparent.png"
            Call SetLogo(LogoPath)
            ToolStripStatusLabel1.ForeColor = NewColor
            ToolStripStatusLabel2.ForeColor = NewColor
            ToolStripStatusLabel3.ForeColor = NewColor
            ToolStripStatusLabel4.ForeColor = NewColor
            lblSysFeedFlow.ForeColor = NewColor
            lblSysFeedFlowData.ForeColor = NewColor
            lblSysPermFlow.ForeColor = NewColor
            lblSysPermFlowData.ForeColor = NewColor
            lblSysRecovery.ForeColor = NewColor
            lblSysRecoveryData.ForeColor = NewColor


            rbCase1.ForeColor = NewColor
            rbCase2.ForeColor = NewColor
            rbCase3.ForeColor = NewColor
            rbCase4.ForeColor = NewColor
            rbCase5.ForeColor = NewColor
            rbCase6.ForeColor = NewColor
            rbCase7.ForeColor = NewColor
            rbCase8.ForeColor = NewColor
            rbCase9.ForeColor = NewColor
            grpProjInfo.ForeColor = NewColor
            grpProjInfo.BackColor = Color.Transparent
            grpProjCases.ForeColor = NewColor
            grpProjCases.BackColor = Color.Transparent
            grpPref.ForeColor = NewColor
            grpPref.BackColor = Color.Transparent
            btnAddCase.BackColor = MyColor
            btnDeleteCase.BackColor = MyColor
            btnManage.BackColor = MyColor
            grpFeedParam.ForeColor = NewColor
            grpFeedParam.BackColor = Color.Transparent
            grpChargeBal.ForeColor = NewColor
            grpChargeBal.BackColor = Color.Transparent
            lblWaterType.ForeColor = NewColor
            lblFeedPct.ForeColor = NewColor
            lblFeedPctUnit.ForeColor = NewColor
            lblFNo.ForeColor = NewColor
            lblNFS.ForeColor = NewColor
            chkEnterSolutes.ForeColor = NewColor
            lblTDS.ForeColor = NewColor
            lblTDSUnit.ForeColor = NewColor
            btnHysteresis.BackColor = MyColor
            lblSysTemp.ForeColor = NewColor
            lblSystemTemp.ForeColor = NewColor
            lblSysTempUnit.ForeColor = NewColor
            lblSysPh.ForeColor = NewColor
            lblSystemPh.ForeColor = NewColor
            lblMsg.ForeColor = NewColor
            lblWaterType.BackColor = Color.Transparent
            lblFeedPct.BackColor = Color.Transparent
            lblFeedPctUnit.BackColor = Color.Transparent
            lblFNo.BackColor = Color.Transparent
            lblNFS.BackColor = Color.Transparent
            chkEnterSolutes.BackColor = Color.Transparent
            lblTDS.BackColor = Color.Transparent
            lblTDSUnit.BackColor = Color.Transparent
            btnHysteresis.BackColor = MyColor
            lblSysTemp.BackColor = Color.Transparent
            lblSystemTemp.BackColor = Color.Transparent
            lblSysTempUnit.BackColor = Color.Transparent
            lblSysPh.BackColor = Color.Transparent
            lblSystemPh.BackColor = Color.Transparent
            lblMsg.BackColor = Color.Transparent
            btnOpenWaterProfileLibrary.BackColor = MyColor
            btnSaveWaterProfile.BackColor = MyColor
            btnOpenWaterProfileLibrary.ForeColor = NewColor
            btnSaveWaterProfile.ForeColor = NewColor
            btnAdjAnions.BackColor = MyColor
            btnAdjBoth.BackColor = MyColor
            btnAdjCaOrSO4.BackColor = MyColor
            btnAdjCations.BackColor = MyColor
            btnAdjNaOrCl.BackColor = MyColor
            btnAdjAnions.ForeColor = NewColor
            btnAdjBoth.ForeColor = NewColor
            btnAdjCaOrSO4.ForeColor = NewColor
            btnAdjCations.ForeColor = NewColor
            btnAdjNaOrCl.ForeColor = NewColor
            grpScaling.ForeColor = NewColor
            grpLeakage.ForeColor = NewColor
            grpRecTemp.ForeColor = NewColor
            grpUserAdj.ForeColor = NewColor
            btnCalScaleConc.BackColor = MyColor
            btnCalScalePh.BackColor = MyColor
            grpScaling.BackColor = Color.Transparent
            grpLeakage.BackColor = Color.Transparent
            grpRecTemp.BackColor = Color.Transparent
            grpUserAdj.BackColor = Color.Transparent
            grpNoPasses.ForeColor = NewColor
            grpCP.ForeColor = NewColor
            grpPassConfig.ForeColor = NewColor
            grpStageConfig.ForeColor = NewColor
            grpRecir.ForeColor = NewColor
            grpCfg.ForeColor = NewColor
            grpNoPasses.BackColor = Color.Transparent
            grpCP.BackColor = Color.Transparent
            grpPassConfig.BackColor = Color.Transparent
            grpStageConfig.BackColor = Color.Transparent
            grpRecir.BackColor = Color.Transparent
            grpCfg.BackColor = Color.Transparent
            btnHysteresis.BackColor = MyColor
            btnSpecs.BackColor = MyColor
            btnISDHelp.BackColor = MyColor
            btnSetMaxPassRecycle.BackColor = MyColor
            lblDosingChem.ForeColor = NewColor
            lblAdjPh.ForeColor = NewColor
            lblNoDegas.ForeColor = NewColor
            lblPctCarbon.ForeColor = NewColor
            lblCo2Press.ForeColor = NewColor
            lblDosingChem.BackColor = Color.Transparent
            lblAdjPh.BackColor = Color.Transparent
            lblNoDegas.BackColor = Color.Transparent
            lblPctCarbon.BackColor = Color.Transparent
            lblCo2Press.BackColor = Color.Transparent
            rbNoDegas.BackColor = Color.Transparent
            rbCO2Press.BackColor = Color.Transparent
            rbPctCarbonRem.BackColor = Color.Transparent
            lblRecirc1.BackColor = Color.Transparent
            lblRecirc2.BackColor = Color.Transparent
            lblRecirc1.ForeColor = NewColor
            lblRecirc2.ForeColor = NewColor
            lblPass2ConcFlowUnit.BackColor = Color.Transparent
            lblPass2ConcFlowUnit.ForeColor = NewColor
            lblNumPressVes.ForeColor = NewColor
            lblBackPress.ForeColor = NewColor
            lblBackPressUnit.ForeColor = NewColor
            lblFeedPress.ForeColor = NewColor
            lblConfigFeedPressUnit.ForeColor = NewColor
            lblPumpEff.ForeColor = NewColor
            lblPumpPct.ForeColor = NewColor
            lblPB2.ForeColor = NewColor
            lblPB2.BackColor = Color.Transparent

            btnPrint.BackColor = MyColor
            btnExport.BackColor = MyColor
            btnCopy.BackColor = MyColor
            btnEvaHelp.BackColor = MyColor
            btnPrint.ForeColor = NewColor
            btnExport.ForeColor = NewColor
            btnCopy.ForeColor = NewColor
            grpUnitsSet.ForeColor = NewColor
            grpUnitsSet.BackColor = Color.Transparent
            btnEvaHelp.ForeColor = NewColor
        End If
        If cState.nColorScheme = 0 Then
            ' In the dark scheme, the buttons and tab pages share the black form colour.
            MyColor = Color.Black
            Me.BackColor = MyColor
            LogoPath = Application.StartupPath & "\LogoMainBlack.jpg"
            Call SetLogo(LogoPath)
            ToolStripStatusLabel1.ForeColor = Color.LightGray
            ToolStripStatusLabel2.ForeColor = Color.LightGray
            ToolStripStatusLabel3.ForeColor = Color.LightGray
            ToolStripStatusLabel4.ForeColor = Color.LightGray
            lblSysFeedFlow.ForeColor = Color.LightGray
            lblSysFeedFlowData.ForeColor = Color.LightGray
            lblSysPermFlow.ForeColor = Color.LightGray
            lblSysPermFlowData.ForeColor = Color.LightGray
            lblSysRecovery.ForeColor = Color.LightGray
            lblSysRecoveryData.ForeColor = Color.LightGray

            rbCase1.ForeColor = Color.LightGray
            rbCase2.ForeColor = Color.LightGray
            rbCase3.ForeColor = Color.LightGray
            rbCase4.ForeColor = Color.LightGray
            rbCase5.ForeColor = Color.LightGray
            rbCase6.ForeColor = Color.LightGray
            rbCase7.ForeColor = Color.LightGray
            rbCase8.ForeColor = Color.LightGray
            rbCase9.ForeColor = Color.LightGray
            grpProjInfo.ForeColor = Color.Yellow
            grpProjCases.ForeColor = Color.LightGreen
            grpPref.ForeColor = Color.LightBlue
            btnAddCase.BackColor = MyColor
            btnDeleteCase.BackColor = MyColor
            btnManage.BackColor = MyColor
            grpFeedParam.ForeColor = Color.Yellow
            grpChargeBal.ForeColor = Color.LightGreen

            lblWaterType.ForeColor = Color.LightBlue
            lblFeedPct.ForeColor = Color.LightBlue
            lblFeedPctUnit.ForeColor = Color.LightBlue
            lblFNo.ForeColor = Color.LightBlue
            lblNFS.ForeColor = Color.LightBlue
            chkEnterSolutes.ForeColor = Color.LightBlue
            lblTDS.ForeColor = Color.LightBlue
            lblTDSUnit.ForeColor = Color.LightBlue
            btnHysteresis.BackColor = Color.Black
            lblSysTemp.ForeColor = Color.LightGreen
            lblSystemTemp.ForeColor = Color.LightGreen
            lblSysTempUnit.ForeColor = Color.LightGreen
            lblSysPh.ForeColor = Color.LightGreen
            lblSystemPh.ForeColor = Color.LightGreen
            lblMsg.ForeColor = Color.Yellow

            btnOpenWaterProfileLibrary.BackColor = Color.Black
            btnSaveWaterProfile.BackColor = Color.Black
            btnOpenWaterProfileLibrary.ForeColor = Color.LightBlue
            btnSaveWaterProfile.ForeColor = Color.LightGreen

            btnAdjAnions.BackColor = Color.Black
            btnAdjBoth.BackColor = Color.Black
            btnAdjCaOrSO4.BackColor = Color.Black
            btnAdjCations.BackColor = Color.Black
            btnAdjNaOrCl.BackColor = Color.Black
            btnAdjAnions.ForeColor = Color.LightGreen
            btnAdjBoth.ForeColor = Color.LightGreen
            btnAdjCaOrSO4.ForeColor = Color.LightGreen
            btnAdjCations.ForeColor = Color.LightGreen
            btnAdjNaOrCl.ForeColor = Color.LightGreen
            grpScaling.ForeColor = Color.Yellow
            grpLeakage.ForeColor = Color.LightBlue
            grpRecTemp.ForeColor = Color.LightGreen
            grpUserAdj.ForeColor = Color.LightBlue

            btnCalScaleConc.BackColor = Color.Black
            btnCalScalePh.BackColor = Color.Black

            grpNoPasses.ForeColor = Color.Yellow
            grpCP.ForeColor = Color.Yellow
            grpPassConfig.ForeColor = Color.LightGreen
            grpStageConfig.ForeColor = Color.LightBlue
            btnHysteresis.BackColor = Color.Black
            btnSpecs.BackColor = Color.Black
            btnISDHelp.BackColor = Color.Black
            btnSetMaxPassRecycle.BackColor = Color.Black
            grpRecir.ForeColor = Color.LightGreen
            lblDosingChem.ForeColor = Color.Yellow
            lblAdjPh.ForeColor = Color.Yellow
            lblNoDegas.ForeColor = Color.Yellow
            lblPctCarbon.ForeColor = Color.Yellow
            lblCo2Press.ForeColor = Color.Yellow
            grpCfg.ForeColor = Color.LightGray
            lblRecirc1.ForeColor = Color.LightGreen
            lblRecirc2.ForeColor = Color.LightGreen
            lblPass2ConcFlowUnit.BackColor = Color.Transparent
            lblPass2ConcFlowUnit.ForeColor = Color.LightGreen
            lblNumPressVes.ForeColor = Color.LightBlue
            lblBackPress.ForeColor = Color.LightBlue
            lblBackPressUnit.ForeColor = Color.LightBlue
            lblFeedPress.ForeColor = Color.LightBlue
            lblConfigFeedPressUnit.ForeColor = Color.LightBlue
            lblPumpEff.ForeColor = Color.LightBlue
            lblPumpPct.ForeColor = Color.LightBlue
            lblPB2.ForeColor = Color.LightGreen
            btnPrint.BackColor = Color.Black
            btnExport.BackColor = Color.Black
            btnCopy.BackColor = Color.Black
            btnEvaHelp.BackColor = Color.Black
            btnPrint.ForeColor = Color.LightGreen
            btnExport.ForeColor = Color.LightGreen
            btnCopy.ForeColor = Color.LightGreen
            grpUnitsSet.ForeColor = Color.LightBlue
            btnEvaHelp.ForeColor = Color.LightBlue
        End If
        ' This loop runs for both schemes; MyColor is Transparent, Black, or the starting form
        ' colour, as described above.
        For i = 0 To TabControl1.TabPages.Count - 1

            TabControl1.TabPages(i).BackgroundImage = Nothing
            TabControl1.TabPages(i).BackColor = MyColor
        Next
    End Sub

    ''' <summary>
    ''' Loads the new image, swaps it into picLogo, and only then disposes the old one, so the
    ''' picture box never holds a disposed image. Disposing also releases the lock that
    ''' Image.FromFile keeps on the previous file.
    ''' </summary>
    Private Sub SetLogo(ByVal sPath As String)
        Dim oNew As Image = Image.FromFile(sPath)
        Dim oOld As Image = picLogo.Image
        picLogo.Image = oNew
        ' The first call finds no earlier image to dispose.
        If oOld IsNot Nothing Then oOld.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the ISD check box tooltip from English text plus the current case's pressure drop,
    ''' formatted with "0.00"; for example, 0.5 is shown as "0.50". The text is English under every
    ''' culture.
    ''' </summary>
    Private Sub SetHybridTooltip()

        Dim strMsg As String

        strMsg = "Internally Staged Design (ISD) allows mixing element types in the same real-world vessel."
        strMsg &= vbCrLf
        strMsg &= "Check this box to specify a different type of element from the previous stage."
        strMsg &= vbCrLf
        strMsg &= "ROSA will not assume the " & oProject(CStr(cState.nCurrentCase)).PressureDrop.Value.ToString("0.00") & " pressure drop in advance of this stage."

        If CultureInfo.CurrentCulture.Name = "zh-CN" Then

        End If

        ' Each call replaces the tooltip, so it tracks the current case's pressure drop at the
        ' time of the last call.
        sTT_ISD.SetToolTip(Me.chkHybrid, strMsg)


    End Sub

#End Region


End Class
