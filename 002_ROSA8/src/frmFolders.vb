''' <summary>
''' Lets the user view and change the folder preferences held in the shared cState object: where
''' input files are opened and saved, where output files go, the default folder and the water
''' library folder. Load copies cState into the radio buttons and labels, then sets bFormLoaded so
''' that the CheckedChanged handlers ignore the checks made during load. After that, each handler
''' and each browse dialog writes its choice straight into cState. Save writes the nine cState
''' values to the registry through SaveSetting and closes the form, while Cancel only closes it, so
''' any cState changes already made stay in memory without being stored.
''' </summary>
Public Class frmFolders
    Private bFormLoaded As Boolean
    'Folder shown in lblPath, kept so it can be restored when rbSaveIn is checked again
    Private sSpecifiedOutputFolder As String
    'bFormLoaded used to determine whether form has fully loaded, so that
    'the radio button changed event doesn't get called as needed

    Private Sub frmFolders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Appends a space and the current default folder to each button's existing text, so the
        ' path shows beside the option.
        rbDef1.Text += " " + cState.sDefaultFolder
        rbDef2.Text += " " + cState.sDefaultFolder
        rbSaveDef.Text += " " + cState.sDefaultFolder

        lblDefaultFolderOverride.Text = cState.sDefaultFolder
        lblWaterLibPath.Text = cState.sWaterLibFolder

        If cState.bOpenInputFilesInDefaultFolder Then
            rbDef1.Checked = True
        Else
            rbRecent1.Checked = True
        End If

        If cState.bSaveInputFilesInDefaultFolder Then
            rbDef2.Checked = True
        Else
            rbRecent2.Checked = True
        End If

        ' The three output checks are independent; if no output flag is true, none of these three
        ' buttons is checked on load.
        If cState.bSaveOutputFilesInDefaultFolder Then
            rbSaveDef.Checked = True
        End If

        If cState.bSaveOutputFilesInSameAsInputFileFolder Then
            rbSaveSame.Checked = True
        End If

        If cState.bSaveOutputFilesInSpecifiedFolder Then
            rbSaveIn.Checked = True
            ' lblPath and sSpecifiedOutputFolder are filled only in specified-folder mode;
            ' otherwise sSpecifiedOutputFolder stays Nothing until btnBrowse1 is used.
            lblPath.Text = cState.sCurrentTargetOutputFolder
            sSpecifiedOutputFolder = cState.sCurrentTargetOutputFolder
        End If

        ' Set last, so the Checked assignments above do not run handlers that rewrite cState; for
        ' example, rbSaveDef's handler would overwrite sCurrentTargetOutputFolder.
        bFormLoaded = True
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub SaveSettings()
        'Input file location
        SaveSetting(RosaMain.sRegKey, "UserInfo", "OpenInputFileSetting", cState.bOpenInputFilesInDefaultFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "SaveInputFileSetting", cState.bSaveInputFilesInDefaultFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "SaveOutputDefaultFileSetting", cState.bSaveOutputFilesInDefaultFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "SaveOutputSameFileSetting", cState.bSaveOutputFilesInSameAsInputFileFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "SaveOutputSpecFileSetting", cState.bSaveOutputFilesInSpecifiedFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "CurrentTargetInputFolder", cState.sCurrentTargetInputFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "CurrentTargetOutputFolder", cState.sCurrentTargetOutputFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "DefaultFolder", cState.sDefaultFolder)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "WaterLibFolder", cState.sWaterLibFolder)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'Some procedures if they hit the save button
        SaveSettings()
        Me.Close()
    End Sub

    Private Sub btnBrowse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse1.Click
        'Browse button for saving files to custom location
        Dim fdlg1 As New FolderBrowserDialog()
        Dim res As DialogResult
        res = fdlg1.ShowDialog()
        ' On Cancel or close the label, cState and the kept folder all stay as they were.
        If res = Windows.Forms.DialogResult.OK Then
            lblPath.Text = fdlg1.SelectedPath
            ' The target output folder changes at once, even if rbSaveIn is not the checked
            ' option.
            cState.sCurrentTargetOutputFolder = fdlg1.SelectedPath
            sSpecifiedOutputFolder = fdlg1.SelectedPath
        End If
    End Sub

    Private Sub rbRecent1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbRecent1.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbRecent1.Checked Then
            cState.bOpenInputFilesInDefaultFolder = False
        End If
    End Sub

    Private Sub rbDef1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDef1.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbDef1.Checked Then
            cState.bOpenInputFilesInDefaultFolder = True
        End If
    End Sub

    Private Sub rbRecent2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbRecent2.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbRecent2.Checked Then
            cState.bSaveInputFilesInDefaultFolder = False
        End If
    End Sub

    Private Sub rbDef2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDef2.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbDef2.Checked Then
            cState.bSaveInputFilesInDefaultFolder = True
        End If
    End Sub

    Private Sub rbSaveDef_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSaveDef.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbSaveDef.Checked Then
            cState.bSaveOutputFilesInDefaultFolder = True
            cState.bSaveOutputFilesInSameAsInputFileFolder = False
            cState.bSaveOutputFilesInSpecifiedFolder = False
            ' The output target is copied from the default folder only when this button becomes
            ' checked. A later change to the default through btnBrowse2 does not update it unless
            ' this option is checked again.
            cState.sCurrentTargetOutputFolder = cState.sDefaultFolder
        End If
    End Sub

    Private Sub rbSaveSame_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSaveSame.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbSaveSame.Checked Then
            cState.bSaveOutputFilesInDefaultFolder = False
            cState.bSaveOutputFilesInSameAsInputFileFolder = True
            cState.bSaveOutputFilesInSpecifiedFolder = False
        End If
    End Sub

    ''' <summary>
    ''' A new folder is chosen only through btnBrowse1. Here sCurrentTargetOutputFolder is set back
    ''' to the folder shown in lblPath, if one was loaded or chosen.
    ''' </summary>
    Private Sub rbSaveIn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSaveIn.CheckedChanged
        If bFormLoaded = False Then Exit Sub
        If rbSaveIn.Checked Then
            cState.bSaveOutputFilesInDefaultFolder = False
            cState.bSaveOutputFilesInSameAsInputFileFolder = False
            cState.bSaveOutputFilesInSpecifiedFolder = True
            ' If neither load nor btnBrowse1 supplied a folder, the target keeps whatever value an
            ' earlier option left in it.
            If sSpecifiedOutputFolder IsNot Nothing Then
                cState.sCurrentTargetOutputFolder = sSpecifiedOutputFolder
            End If
        End If
        ' Runs both when the button becomes checked and when it is unchecked, once the form has
        ' loaded.
        btnBrowse1.Focus()
    End Sub

    Private Sub btnBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse2.Click
        Dim fdlg1 As New FolderBrowserDialog()
        Dim res As DialogResult
        res = fdlg1.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then
            lblDefaultFolderOverride.Text = fdlg1.SelectedPath
            cState.sDefaultFolder = fdlg1.SelectedPath
            ' Replaces the whole text with a fixed prefix rather than appending, so repeated
            ' browsing does not stack up paths.
            rbDef1.Text = "Open the default folder: " + cState.sDefaultFolder
            rbDef2.Text = "Save in the default folder: " + cState.sDefaultFolder
            rbSaveDef.Text = "Save output files in the default folder: " + cState.sDefaultFolder
        End If
    End Sub

    Private Sub btnBrowse3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse3.Click
        Dim fdlg1 As New FolderBrowserDialog()
        Dim res As DialogResult
        res = fdlg1.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then
            lblWaterLibPath.Text = fdlg1.SelectedPath
            ' The water library folder changes only here and reaches the registry only when Save
            ' is pressed.
            cState.sWaterLibFolder = fdlg1.SelectedPath
        End If
    End Sub
End Class
