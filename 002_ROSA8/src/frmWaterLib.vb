''' <summary>
''' The water profile library: the profiles (one file each) in the water library folder
''' (cState.sWaterLibFolder). Opened with cWaterProfile.bHasValues set, it shows the feed profile
''' handed over by the Feedwater tab and saves it under the name typed; opened without, a chosen
''' profile is loaded into cWaterProfile for the Feedwater tab. Closing without loading leaves
''' cWaterProfile cleared, so nothing is applied to the feed.
''' </summary>
Public Class frmWaterLib

    Private mbSaveMode As Boolean
    Private mbLoaded As Boolean

    Private Sub frmWaterLib_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo eh
        mbSaveMode = cWaterProfile.bHasValues
        txtName.Enabled = mbSaveMode
        btnSave.Enabled = mbSaveMode
        btnOpen.Enabled = False
        FillProfiles()
        If mbSaveMode Then ShowValues()
        Exit Sub
eh:
        EH.LogError(Err, "frmWaterLib:Load")
    End Sub

    Private Sub frmWaterLib_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If mbSaveMode Or Not mbLoaded Then cWaterProfile.Clear()
    End Sub

    ''' <summary>
    ''' Profile names (file names without ".xml") of the library folder; a missing folder gives an
    ''' empty list.
    ''' </summary>
    Private Sub FillProfiles()
        Dim sFile As String
        lstProfiles.Items.Clear()
        If System.IO.Directory.Exists(cState.sWaterLibFolder) Then
            For Each sFile In System.IO.Directory.GetFiles(cState.sWaterLibFolder, "*.xml")
                lstProfiles.Items.Add(System.IO.Path.GetFileNameWithoutExtension(sFile))
            Next
        End If
    End Sub

    Private Function ProfileFile(ByVal sName As String) As String
        ProfileFile = System.IO.Path.Combine(cState.sWaterLibFolder, sName & ".xml")
    End Function

    Private Sub ShowValues()
        Dim s As String
        s = "NH4" & vbTab & Format(cWaterProfile.dNH4, "0.000") & vbCrLf & _
            "K" & vbTab & Format(cWaterProfile.dK, "0.000") & vbCrLf & _
            "Na" & vbTab & Format(cWaterProfile.dNa, "0.000") & vbCrLf & _
            "Mg" & vbTab & Format(cWaterProfile.dMg, "0.000") & vbCrLf & _
            "Ca" & vbTab & Format(cWaterProfile.dCa, "0.000") & vbCrLf & _
            "Sr" & vbTab & Format(cWaterProfile.dSr, "0.000") & vbCrLf & _
            "Ba" & vbTab & Format(cWaterProfile.dBa, "0.000") & vbCrLf & _
            "CO3" & vbTab & Format(cWaterProfile.dCO3, "0.000") & vbCrLf & _
            "HCO3" & vbTab & Format(cWaterProfile.dHCO3, "0.000") & vbCrLf & _
            "NO3" & vbTab & Format(cWaterProfile.dNO3, "0.000") & vbCrLf & _
            "Cl" & vbTab & Format(cWaterProfile.dCl, "0.000") & vbCrLf & _
            "F" & vbTab & Format(cWaterProfile.dF, "0.000") & vbCrLf & _
            "SO4" & vbTab & Format(cWaterProfile.dSO4, "0.000") & vbCrLf & _
            "SiO2" & vbTab & Format(cWaterProfile.dSiO2, "0.000") & vbCrLf & _
            "H3BO3" & vbTab & Format(cWaterProfile.dH3BO3, "0.000") & vbCrLf & _
            "(mg/l)" & vbCrLf & _
            "pH" & vbTab & Format(cWaterProfile.dPh, "0.0#") & vbCrLf & _
            "T" & vbTab & Format(cWaterProfile.dTempC, "0.0") & " C / " & Format(cWaterProfile.dTempF, "0.0") & " F"
        txtValues.Text = s
    End Sub

    ''' <summary>
    ''' Open mode: the chosen profile is read and shown. Save mode: its name is taken as the name to
    ''' save under (replacing that profile).
    ''' </summary>
    Private Sub lstProfiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProfiles.SelectedIndexChanged
        On Error GoTo eh
        If lstProfiles.SelectedIndex < 0 Then Exit Sub
        If mbSaveMode Then
            txtName.Text = CStr(lstProfiles.SelectedItem)
        Else
            cWaterProfile.Load(ProfileFile(CStr(lstProfiles.SelectedItem)))
            ShowValues()
            btnOpen.Enabled = True
        End If
        Exit Sub
eh:
        btnOpen.Enabled = False
        txtValues.Text = ""
        MessageBox.Show(Err.Description, "Water Profile Library", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        EH.LogError(Err, "frmWaterLib:lstProfiles_SelectedIndexChanged")
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        mbLoaded = True
        Close()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        On Error GoTo eh
        Dim sName As String
        sName = Trim(txtName.Text)
        If sName = "" Or sName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Or sName.IndexOfAny(New Char() {"\"c, "/"c}) >= 0 Then
            MessageBox.Show("Please enter a profile name that can be used as a file name.", "Water Profile Library", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtName.Focus()
            Exit Sub
        End If
        If System.IO.File.Exists(ProfileFile(sName)) Then
            If MessageBox.Show("The profile " & sName & " exists already. Replace it?", "Water Profile Library", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub
        End If
        cWaterProfile.Save(ProfileFile(sName))
        FillProfiles()
        lstProfiles.SelectedItem = sName
        Exit Sub
eh:
        MessageBox.Show(Err.Description, "Water Profile Library", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        EH.LogError(Err, "frmWaterLib:btnSave_Click")
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class
