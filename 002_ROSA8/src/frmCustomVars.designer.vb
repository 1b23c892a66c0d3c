<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomVars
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
        Me.rb61 = New System.Windows.Forms.RadioButton
        Me.rb70 = New System.Windows.Forms.RadioButton
        Me.rbCustom = New System.Windows.Forms.RadioButton
        Me.btnClose = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMao = New System.Windows.Forms.TextBox
        Me.txtMth = New System.Windows.Forms.TextBox
        Me.txtMtl = New System.Windows.Forms.TextBox
        Me.txtKip = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'rb61
        '
        Me.rb61.AutoSize = True
        Me.rb61.Location = New System.Drawing.Point(38, 56)
        Me.rb61.Name = "rb61"
        Me.rb61.Size = New System.Drawing.Size(97, 17)
        Me.rb61.TabIndex = 1
        Me.rb61.TabStop = True
        Me.rb61.Text = "Use 6.1 Values"
        Me.rb61.UseVisualStyleBackColor = True
        '
        'rb70
        '
        Me.rb70.AutoSize = True
        Me.rb70.Location = New System.Drawing.Point(38, 33)
        Me.rb70.Name = "rb70"
        Me.rb70.Size = New System.Drawing.Size(97, 17)
        Me.rb70.TabIndex = 0
        Me.rb70.TabStop = True
        Me.rb70.Text = "Use 7.0 Values"
        Me.rb70.UseVisualStyleBackColor = True
        '
        'rbCustom
        '
        Me.rbCustom.AutoSize = True
        Me.rbCustom.Location = New System.Drawing.Point(38, 79)
        Me.rbCustom.Name = "rbCustom"
        Me.rbCustom.Size = New System.Drawing.Size(123, 17)
        Me.rbCustom.TabIndex = 2
        Me.rbCustom.TabStop = True
        Me.rbCustom.Text = "Enter Custom Values"
        Me.rbCustom.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(63, 231)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(39, 115)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Mao:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(38, 142)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "MTH:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 169)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "MTL:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(40, 196)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(25, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Kip:"
        '
        'txtMao
        '
        Me.txtMao.Location = New System.Drawing.Point(75, 112)
        Me.txtMao.Name = "txtMao"
        Me.txtMao.Size = New System.Drawing.Size(60, 20)
        Me.txtMao.TabIndex = 3
        Me.txtMao.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMth
        '
        Me.txtMth.Location = New System.Drawing.Point(75, 139)
        Me.txtMth.Name = "txtMth"
        Me.txtMth.Size = New System.Drawing.Size(60, 20)
        Me.txtMth.TabIndex = 4
        Me.txtMth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMtl
        '
        Me.txtMtl.Location = New System.Drawing.Point(75, 166)
        Me.txtMtl.Name = "txtMtl"
        Me.txtMtl.Size = New System.Drawing.Size(60, 20)
        Me.txtMtl.TabIndex = 5
        Me.txtMtl.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtKip
        '
        Me.txtKip.Location = New System.Drawing.Point(75, 192)
        Me.txtKip.Name = "txtKip"
        Me.txtKip.Size = New System.Drawing.Size(60, 20)
        Me.txtKip.TabIndex = 6
        Me.txtKip.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(35, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(130, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "(Applies only to seawater!)"
        '
        'frmCustomVars
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(201, 266)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtKip)
        Me.Controls.Add(Me.txtMtl)
        Me.Controls.Add(Me.txtMth)
        Me.Controls.Add(Me.txtMao)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.rbCustom)
        Me.Controls.Add(Me.rb70)
        Me.Controls.Add(Me.rb61)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCustomVars"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "A-Value Constants"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rb61 As System.Windows.Forms.RadioButton
    Friend WithEvents rb70 As System.Windows.Forms.RadioButton
    Friend WithEvents rbCustom As System.Windows.Forms.RadioButton
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMao As System.Windows.Forms.TextBox
    Friend WithEvents txtMth As System.Windows.Forms.TextBox
    Friend WithEvents txtMtl As System.Windows.Forms.TextBox
    Friend WithEvents txtKip As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
