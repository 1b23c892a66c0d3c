' Lets the user choose between the rb61, rb70 and rbCustom constant options and enter four custom
' values. Every change is written straight into the shared cState object as it happens, not when
' the form closes. The radio buttons mirror their checked state into the three cState flags, and
' the text boxes commit their value when focus leaves them. Choosing either preset option zeroes
' the custom values.
Imports System.Windows.Forms.MessageBoxButtons
Imports System.Windows.Forms.MessageBoxIcon
Imports System.Windows.Forms.MessageBox

Public Class frmCustomVars

    ''' <summary>
    ''' Copies the saved choice into the radio buttons. The four boxes are filled from cState only
    ''' when the custom option is active; with a preset selected they are left as they are.
    ''' </summary>
    Private Sub frmCustomVars_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rb61.Checked = cState.bUse61Constants
        rb70.Checked = cState.bUse70Constants
        rbCustom.Checked = cState.bUseCustomConstants

        If cState.bUseCustomConstants Then
            txtKip.Text = CStr(cState.dKip)
            txtMao.Text = CStr(cState.dMao)
            txtMth.Text = CStr(cState.dMTH)
            txtMtl.Text = CStr(cState.dMTL)
        End If
    End Sub

    ''' <summary>
    ''' Each CheckedChanged handler copies its button's state into the matching cState flag, so both
    ''' checking and unchecking are recorded. Setting Checked in Load also triggers these handlers.
    ''' </summary>
    Private Sub rb70_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb70.CheckedChanged
        cState.bUse70Constants = rb70.Checked
    End Sub
    Private Sub rb61_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb61.CheckedChanged
        cState.bUse61Constants = rb61.Checked
    End Sub
    Private Sub rbCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCustom.CheckedChanged
        cState.bUseCustomConstants = rbCustom.Checked
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter arrives as character code 13, which equals Keys.Return, and is turned into a Tab
    ''' keystroke so the user can step through the boxes with Enter. All other keys pass through
    ''' untouched, and the three handlers below do the same.
    ''' </summary>
    Private Sub txtKip_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtKip.KeyPress
        Select Case (Asc(e.KeyChar))
            Case Keys.Return
                SendKeys.Send("{TAB}")
        End Select
    End Sub

    Private Sub txtMao_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMao.KeyPress
        Select Case (Asc(e.KeyChar))
            Case Keys.Return
                SendKeys.Send("{TAB}")
        End Select
    End Sub
    Private Sub txtMth_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMth.KeyPress
        Select Case (Asc(e.KeyChar))
            Case Keys.Return
                SendKeys.Send("{TAB}")
        End Select
    End Sub
    Private Sub txtMtl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMtl.KeyPress
        Select Case (Asc(e.KeyChar))
            Case Keys.Return
                SendKeys.Send("{TAB}")
        End Select
    End Sub

    ''' <summary>
    ''' A value is stored only when the text parses as a number. For example, "abc" or an empty box
    ''' leaves the previous cState.dKip in place while the box still shows that text. The other
    ''' three Leave handlers follow the same rule.
    ''' </summary>
    Private Sub txtKip_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKip.Leave
        If IsNumeric(txtKip.Text) Then cState.dKip = CDbl(txtKip.Text)
    End Sub
    Private Sub txtMao_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMao.Leave
        If IsNumeric(txtMao.Text) Then cState.dMao = CDbl(txtMao.Text)
    End Sub
    Private Sub txtMth_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMth.Leave
        If IsNumeric(txtMth.Text) Then cState.dMTH = CDbl(txtMth.Text)
    End Sub
    Private Sub txtMtl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMtl.Leave
        If IsNumeric(txtMtl.Text) Then cState.dMTL = CDbl(txtMtl.Text)
    End Sub


    ''' <summary>
    ''' Puts the cursor in txtMao as soon as the custom option is clicked.
    ''' </summary>
    Private Sub rbCustom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCustom.Click

        txtMao.Focus()

    End Sub

    ''' <summary>
    ''' Click fires even if rb61 was already checked. It blanks all four boxes and zeroes their
    ''' cState values, so custom numbers entered earlier are discarded rather than kept for a later
    ''' switch back.
    ''' </summary>
    Private Sub rb61_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rb61.Click
        txtMao.Text = ""
        cState.dMao = 0.0R
        txtKip.Text = ""
        cState.dKip = 0.0R
        txtMth.Text = ""
        cState.dMTH = 0.0R
        txtMtl.Text = ""
        cState.dMTL = 0.0R
    End Sub

    ''' <summary>
    ''' Performs the same reset as rb61_Click.
    ''' </summary>
    Private Sub rb70_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rb70.Click
        txtMao.Text = ""
        cState.dMao = 0.0R
        txtKip.Text = ""
        cState.dKip = 0.0R
        txtMth.Text = ""
        cState.dMTH = 0.0R
        txtMtl.Text = ""
        cState.dMTL = 0.0R
    End Sub
End Class
