Option Strict Off
Option Explicit On
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports ROSA8.cW

Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form


#Region "Members"

    Public Enum m_Tab As Integer
        Project = 0
        feed = 1
        Scaling = 2
        Cnfg = 3
    End Enum
    ''' <summary>
    ''' The values do not follow declaration order, since Perm is 3 and Total is 4. Any code that
    ''' compares these as integers depends on these exact numbers.
    ''' </summary>
    Public Enum m_PassOpt As Integer
        Perm = 3
        Concentrate = 0
        feed = 1
        Recovery = 2
        Total = 4
    End Enum
    Private Enum m_Blend As Integer
        Disable = 0
        Enable = 1
        Change = 2
    End Enum


#End Region

    ''' <summary>
    ''' With bOn True the feed pressure box is enabled and both labels take the scheme colour. With
    ''' False the box is disabled and both labels turn gray.
    ''' </summary>
    Private Sub UpdateFeedPressureControls(ByVal bOn As Boolean)
        If bOn = True Then
            txtFeedPress.Enabled = True
            If cState.nColorScheme = 0 Then
                lblFeedPress.ForeColor = Color.LightBlue
                lblConfigFeedPressUnit.ForeColor = Color.LightBlue
            Else
                lblFeedPress.ForeColor = Color.Blue
                lblConfigFeedPressUnit.ForeColor = Color.Blue
            End If
        Else
            txtFeedPress.Enabled = False
            lblFeedPress.ForeColor = Color.Gray
            lblConfigFeedPressUnit.ForeColor = Color.Gray
        End If
    End Sub


    ''' <summary>
    ''' Unlike the other helpers, this one only recolours labels; no input is enabled or disabled
    ''' here.
    ''' </summary>
    Private Sub UpdateBackPressureControls(ByVal bOn As Boolean)
        If bOn = True Then
            If cState.nColorScheme = 0 Then
                lblBackPress.ForeColor = Color.LightBlue
                lblBackPressUnit.ForeColor = Color.LightBlue
            Else
                lblBackPress.ForeColor = Color.Blue
                lblBackPressUnit.ForeColor = Color.Blue
            End If
        Else
            lblBackPress.ForeColor = Color.Gray
            lblBackPressUnit.ForeColor = Color.Gray
        End If
    End Sub


    Private Sub UpdateBoostControls(ByVal bOn As Boolean)
        If bOn = True Then
            cboBoost.Enabled = True
            If cState.nColorScheme = 0 Then
                lblBoost.ForeColor = Color.LightBlue
            Else
                lblBoost.ForeColor = Color.Blue
            End If
        Else
            lblBoost.ForeColor = Color.Gray
            cboBoost.Enabled = False
        End If
    End Sub

    Private Sub UpdatePVControls(ByVal bOn As Boolean)
        If bOn = True Then
            txtNumPV.Enabled = True
            If cState.nColorScheme = 0 Then
                lblNumPressVes.ForeColor = Color.LightBlue
            Else
                lblNumPressVes.ForeColor = Color.Blue
            End If
        Else
            lblNumPressVes.ForeColor = Color.Gray
            txtNumPV.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Both the efficiency label and its percent sign label are recoloured together, so they always
    ''' match the state of txtPumpEff.
    ''' </summary>
    Private Sub UpdatePumpEffControls(ByVal bOn As Boolean)
        If bOn = True Then
            txtPumpEff.Enabled = True
            If cState.nColorScheme = 0 Then
                lblPumpEff.ForeColor = Color.LightBlue
                lblPumpPct.ForeColor = Color.LightBlue
            Else
                lblPumpEff.ForeColor = Color.Blue
                lblPumpPct.ForeColor = Color.Blue
            End If
        Else
            lblPumpEff.ForeColor = Color.Gray
            lblPumpPct.ForeColor = Color.Gray
            txtPumpEff.Enabled = False
        End If
    End Sub

    Private Sub chkSmallComm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSmallComm.CheckedChanged
        If chkSmallComm.Checked = True Then
            ' The flag is stored as 1 or 0 rather than as a Boolean, in the project entry for the
            ' current case.
            oProject(CStr(cState.nCurrentCase)).SmallCommercial = 1
        Else
            oProject(CStr(cState.nCurrentCase)).SmallCommercial = 0
        End If
        ' Water types are reloaded only after the flag is stored, so the list is built from the
        ' new setting.
        FillWaterTypesXML()
    End Sub

    ''' <summary>
    ''' Both unit buttons rebuild the cost grid on click; neither handler checks which unit is now
    ''' selected.
    ''' </summary>
    Private Sub rbEnglish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEnglish.Click
        BuildCostGrid()
    End Sub

    Private Sub rbMetric_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbMetric.Click
        BuildCostGrid()
    End Sub

    Private Sub txtCaLeak_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCaLeak.KeyPress
        ' Enter (code 13) is turned into a Tab press, which moves focus on, fires Leave and so
        ' commits the value.
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then

            System.Windows.Forms.SendKeys.Send("{TAB}")

        End If
    End Sub

    ''' <summary>
    ''' The calcium and magnesium boxes share UpdateCaOrMgLeakValue, so leaving either one runs the
    ''' same update.
    ''' </summary>
    Private Sub txtCaLeak_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCaLeak.Leave
        UpdateCaOrMgLeakValue()
    End Sub

    Private Sub txtMgLeak_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMgLeak.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then

            System.Windows.Forms.SendKeys.Send("{TAB}")

        End If
    End Sub

    Private Sub txtMgLeak_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMgLeak.Leave
        UpdateCaOrMgLeakValue()
    End Sub

    Private Sub btnManage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnManage.Click
        Dim formMgr As frmCaseMgr
        ' ShowDialog blocks until the case manager closes, so the form is disposed and the display
        ' refreshed only after all its changes to oProject are made.
        formMgr = New frmCaseMgr(oProject)
        formMgr.ShowDialog()
        formMgr.Dispose()
        ' Moved cases change places: the case now at the current place is shown.
        CaseChanged()

    End Sub

    Private Sub rbPctCarbonRem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbPctCarbonRem.Click

        ' Either degassing option moves focus to txtPctDegas so the matching value can be typed
        ' next.
        txtPctDegas.Focus()

    End Sub

    Private Sub rbCO2Press_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCO2Press.Click

        txtPctDegas.Focus()

    End Sub

End Class
