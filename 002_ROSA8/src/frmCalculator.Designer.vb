<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalculator
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalculator))
        Me.txtFlowFrom = New System.Windows.Forms.TextBox
        Me.cboFlowFromUnit = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboFlowToUnit = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cboPressToUnit = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cboPressFromUnit = New System.Windows.Forms.ComboBox
        Me.txtPressFrom = New System.Windows.Forms.TextBox
        Me.btnGoFlow = New System.Windows.Forms.Button
        Me.btnGoPress = New System.Windows.Forms.Button
        Me.txtFlowResult = New System.Windows.Forms.TextBox
        Me.txtPressResult = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'txtFlowFrom
        '
        Me.txtFlowFrom.AccessibleDescription = Nothing
        Me.txtFlowFrom.AccessibleName = Nothing
        resources.ApplyResources(Me.txtFlowFrom, "txtFlowFrom")
        Me.txtFlowFrom.BackgroundImage = Nothing
        Me.txtFlowFrom.Font = Nothing
        Me.txtFlowFrom.Name = "txtFlowFrom"
        '
        'cboFlowFromUnit
        '
        Me.cboFlowFromUnit.AccessibleDescription = Nothing
        Me.cboFlowFromUnit.AccessibleName = Nothing
        resources.ApplyResources(Me.cboFlowFromUnit, "cboFlowFromUnit")
        Me.cboFlowFromUnit.BackgroundImage = Nothing
        Me.cboFlowFromUnit.Font = Nothing
        Me.cboFlowFromUnit.FormattingEnabled = True
        Me.cboFlowFromUnit.Items.AddRange(New Object() {resources.GetString("cboFlowFromUnit.Items"), resources.GetString("cboFlowFromUnit.Items1")})
        Me.cboFlowFromUnit.Name = "cboFlowFromUnit"
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        'cboFlowToUnit
        '
        Me.cboFlowToUnit.AccessibleDescription = Nothing
        Me.cboFlowToUnit.AccessibleName = Nothing
        resources.ApplyResources(Me.cboFlowToUnit, "cboFlowToUnit")
        Me.cboFlowToUnit.BackgroundImage = Nothing
        Me.cboFlowToUnit.Font = Nothing
        Me.cboFlowToUnit.FormattingEnabled = True
        Me.cboFlowToUnit.Items.AddRange(New Object() {resources.GetString("cboFlowToUnit.Items"), resources.GetString("cboFlowToUnit.Items1")})
        Me.cboFlowToUnit.Name = "cboFlowToUnit"
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = Nothing
        Me.Label4.AccessibleName = Nothing
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Font = Nothing
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = Nothing
        Me.Label5.AccessibleName = Nothing
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Font = Nothing
        Me.Label5.Name = "Label5"
        '
        'btnClose
        '
        Me.btnClose.AccessibleDescription = Nothing
        Me.btnClose.AccessibleName = Nothing
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackgroundImage = Nothing
        Me.btnClose.Font = Nothing
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = Nothing
        Me.Label2.AccessibleName = Nothing
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Font = Nothing
        Me.Label2.Name = "Label2"
        '
        'Label6
        '
        Me.Label6.AccessibleDescription = Nothing
        Me.Label6.AccessibleName = Nothing
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Font = Nothing
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = Nothing
        Me.Label7.AccessibleName = Nothing
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Font = Nothing
        Me.Label7.Name = "Label7"
        '
        'cboPressToUnit
        '
        Me.cboPressToUnit.AccessibleDescription = Nothing
        Me.cboPressToUnit.AccessibleName = Nothing
        resources.ApplyResources(Me.cboPressToUnit, "cboPressToUnit")
        Me.cboPressToUnit.BackgroundImage = Nothing
        Me.cboPressToUnit.Font = Nothing
        Me.cboPressToUnit.FormattingEnabled = True
        Me.cboPressToUnit.Items.AddRange(New Object() {resources.GetString("cboPressToUnit.Items"), resources.GetString("cboPressToUnit.Items1")})
        Me.cboPressToUnit.Name = "cboPressToUnit"
        '
        'Label9
        '
        Me.Label9.AccessibleDescription = Nothing
        Me.Label9.AccessibleName = Nothing
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Font = Nothing
        Me.Label9.Name = "Label9"
        '
        'cboPressFromUnit
        '
        Me.cboPressFromUnit.AccessibleDescription = Nothing
        Me.cboPressFromUnit.AccessibleName = Nothing
        resources.ApplyResources(Me.cboPressFromUnit, "cboPressFromUnit")
        Me.cboPressFromUnit.BackgroundImage = Nothing
        Me.cboPressFromUnit.Font = Nothing
        Me.cboPressFromUnit.FormattingEnabled = True
        Me.cboPressFromUnit.Items.AddRange(New Object() {resources.GetString("cboPressFromUnit.Items"), resources.GetString("cboPressFromUnit.Items1")})
        Me.cboPressFromUnit.Name = "cboPressFromUnit"
        '
        'txtPressFrom
        '
        Me.txtPressFrom.AccessibleDescription = Nothing
        Me.txtPressFrom.AccessibleName = Nothing
        resources.ApplyResources(Me.txtPressFrom, "txtPressFrom")
        Me.txtPressFrom.BackgroundImage = Nothing
        Me.txtPressFrom.Font = Nothing
        Me.txtPressFrom.Name = "txtPressFrom"
        '
        'btnGoFlow
        '
        Me.btnGoFlow.AccessibleDescription = Nothing
        Me.btnGoFlow.AccessibleName = Nothing
        resources.ApplyResources(Me.btnGoFlow, "btnGoFlow")
        Me.btnGoFlow.BackgroundImage = Nothing
        Me.btnGoFlow.Font = Nothing
        Me.btnGoFlow.Name = "btnGoFlow"
        Me.btnGoFlow.UseVisualStyleBackColor = True
        '
        'btnGoPress
        '
        Me.btnGoPress.AccessibleDescription = Nothing
        Me.btnGoPress.AccessibleName = Nothing
        resources.ApplyResources(Me.btnGoPress, "btnGoPress")
        Me.btnGoPress.BackgroundImage = Nothing
        Me.btnGoPress.Font = Nothing
        Me.btnGoPress.Name = "btnGoPress"
        Me.btnGoPress.UseVisualStyleBackColor = True
        '
        'txtFlowResult
        '
        Me.txtFlowResult.AccessibleDescription = Nothing
        Me.txtFlowResult.AccessibleName = Nothing
        resources.ApplyResources(Me.txtFlowResult, "txtFlowResult")
        Me.txtFlowResult.BackgroundImage = Nothing
        Me.txtFlowResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFlowResult.Font = Nothing
        Me.txtFlowResult.Name = "txtFlowResult"
        Me.txtFlowResult.ReadOnly = True
        '
        'txtPressResult
        '
        Me.txtPressResult.AccessibleDescription = Nothing
        Me.txtPressResult.AccessibleName = Nothing
        resources.ApplyResources(Me.txtPressResult, "txtPressResult")
        Me.txtPressResult.BackgroundImage = Nothing
        Me.txtPressResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPressResult.Font = Nothing
        Me.txtPressResult.Name = "txtPressResult"
        Me.txtPressResult.ReadOnly = True
        '
        'frmCalculator
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.txtPressResult)
        Me.Controls.Add(Me.txtFlowResult)
        Me.Controls.Add(Me.btnGoPress)
        Me.Controls.Add(Me.btnGoFlow)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cboPressToUnit)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cboPressFromUnit)
        Me.Controls.Add(Me.txtPressFrom)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboFlowToUnit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboFlowFromUnit)
        Me.Controls.Add(Me.txtFlowFrom)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.Name = "frmCalculator"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtFlowFrom As System.Windows.Forms.TextBox
    Friend WithEvents cboFlowFromUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboFlowToUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboPressToUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cboPressFromUnit As System.Windows.Forms.ComboBox
    Friend WithEvents txtPressFrom As System.Windows.Forms.TextBox
    Friend WithEvents btnGoFlow As System.Windows.Forms.Button
    Friend WithEvents btnGoPress As System.Windows.Forms.Button
    Friend WithEvents txtFlowResult As System.Windows.Forms.TextBox
    Friend WithEvents txtPressResult As System.Windows.Forms.TextBox
End Class
