<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHysteresis
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHysteresis))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.chkOn = New System.Windows.Forms.CheckBox()
        Me.txtTemp = New System.Windows.Forms.TextBox()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.SuspendLayout()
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
        'chkOn
        '
        Me.chkOn.AccessibleDescription = Nothing
        Me.chkOn.AccessibleName = Nothing
        resources.ApplyResources(Me.chkOn, "chkOn")
        Me.chkOn.BackgroundImage = Nothing
        Me.chkOn.Font = Nothing
        Me.chkOn.Name = "chkOn"
        Me.chkOn.UseVisualStyleBackColor = True
        '
        'txtTemp
        '
        Me.txtTemp.AccessibleDescription = Nothing
        Me.txtTemp.AccessibleName = Nothing
        resources.ApplyResources(Me.txtTemp, "txtTemp")
        Me.txtTemp.BackgroundImage = Nothing
        Me.txtTemp.Font = Nothing
        Me.txtTemp.Name = "txtTemp"
        '
        'lblUnit
        '
        Me.lblUnit.AccessibleDescription = Nothing
        Me.lblUnit.AccessibleName = Nothing
        resources.ApplyResources(Me.lblUnit, "lblUnit")
        Me.lblUnit.Font = Nothing
        Me.lblUnit.Name = "lblUnit"
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = Nothing
        Me.Label2.AccessibleName = Nothing
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Font = Nothing
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        'lblMsg
        '
        Me.lblMsg.AccessibleDescription = Nothing
        Me.lblMsg.AccessibleName = Nothing
        resources.ApplyResources(Me.lblMsg, "lblMsg")
        Me.lblMsg.Font = Nothing
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Name = "lblMsg"
        '
        'frmHysteresis
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblUnit)
        Me.Controls.Add(Me.txtTemp)
        Me.Controls.Add(Me.chkOn)
        Me.Controls.Add(Me.btnClose)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHysteresis"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents chkOn As System.Windows.Forms.CheckBox
    Friend WithEvents txtTemp As System.Windows.Forms.TextBox
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
End Class
