' Converts a typed flow or pressure value between two units, with each button handler reading its
' own text box and its pair of unit combo boxes. A result is written only for the two supported
' directions of each quantity, formatted to four decimals. Any other pairing, including the same
' unit on both sides, leaves the result box showing its previous text. The conversion factors come
' from shared members of cState.
Partial Public Class frmCalculator

    Private Sub frmCalculator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnGoFlow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoFlow.Click
        ' Compute the flow conversion
        Dim dtemp As Double = 0
        ' Non-numeric input returns silently and keeps the old result, so CDbl below only sees
        ' text that IsNumeric accepted.
        If Not IsNumeric(txtFlowFrom.Text) Then
            Return
        End If

        ' From GPM to M3
        If (cboFlowFromUnit.SelectedIndex = 0 And cboFlowToUnit.SelectedIndex = 1) Then
            ' The units are chosen by combo position, 0 for GPM and 1 for M3, so reordering the
            ' combo items changes the meaning; entering 10 shows 10 times cState.dGPMtoM3.
            dtemp = CDbl(txtFlowFrom.Text) * cState.dGPMtoM3
            txtFlowResult.Text = dtemp.ToString("0.0000")
        End If

        ' From M3 to GPM
        If (cboFlowFromUnit.SelectedIndex = 1 And cboFlowToUnit.SelectedIndex = 0) Then
            dtemp = CDbl(txtFlowFrom.Text) * cState.dM3toGPM
            txtFlowResult.Text = dtemp.ToString("0.0000")
        End If
    End Sub

    Private Sub btnGoPress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGoPress.Click
        ' Compute the pressure conversion
        Dim dtemp As Double = 0
        If Not IsNumeric(txtPressFrom.Text) Then
            Return
        End If

        ' From PSI to BAR
        If (cboPressFromUnit.SelectedIndex = 0 And cboPressToUnit.SelectedIndex = 1) Then
            dtemp = CDbl(txtPressFrom.Text) * cState.dPSItoBAR
            txtPressResult.Text = dtemp.ToString("0.0000")
        End If

        ' From BAR to PSI
        If (cboPressFromUnit.SelectedIndex = 1 And cboPressToUnit.SelectedIndex = 0) Then
            dtemp = CDbl(txtPressFrom.Text) * cState.dBARtoPSI
            txtPressResult.Text = dtemp.ToString("0.0000")
        End If
    End Sub
End Class
