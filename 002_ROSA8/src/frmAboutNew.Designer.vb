<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAboutNew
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAboutNew))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMsg = New System.Windows.Forms.TextBox
        Me.lblDB = New System.Windows.Forms.Label
        Me.lblLanguageCode = New System.Windows.Forms.Label
        Me.lblMachineName = New System.Windows.Forms.Label
        Me.lblDomain = New System.Windows.Forms.Label
        Me.lnkClose = New System.Windows.Forms.LinkLabel
        Me.lblUserName = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(117, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 20)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "ROSA"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(247, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(151, 43)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Reverse Osmosis System Analysis "
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!)
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblVersion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblVersion.Location = New System.Drawing.Point(65, 61)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(280, 19)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblCopyright.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCopyright.Location = New System.Drawing.Point(84, 84)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(242, 13)
        Me.lblCopyright.TabIndex = 6
        Me.lblCopyright.Text = "Copyright © Northwind Membranes Company (2010). "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(159, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "All rights reserved."
        '
        'txtMsg
        '
        Me.txtMsg.Location = New System.Drawing.Point(27, 132)
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ReadOnly = True
        Me.txtMsg.Size = New System.Drawing.Size(357, 74)
        Me.txtMsg.TabIndex = 16
        '
        'lblDB
        '
        Me.lblDB.ForeColor = System.Drawing.Color.Black
        Me.lblDB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDB.Location = New System.Drawing.Point(29, 227)
        Me.lblDB.Name = "lblDB"
        Me.lblDB.Size = New System.Drawing.Size(327, 16)
        Me.lblDB.TabIndex = 20
        '
        'lblLanguageCode
        '
        Me.lblLanguageCode.ForeColor = System.Drawing.Color.Black
        Me.lblLanguageCode.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblLanguageCode.Location = New System.Drawing.Point(29, 291)
        Me.lblLanguageCode.Name = "lblLanguageCode"
        Me.lblLanguageCode.Size = New System.Drawing.Size(224, 16)
        Me.lblLanguageCode.TabIndex = 19
        '
        'lblMachineName
        '
        Me.lblMachineName.ForeColor = System.Drawing.Color.Black
        Me.lblMachineName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblMachineName.Location = New System.Drawing.Point(29, 275)
        Me.lblMachineName.Name = "lblMachineName"
        Me.lblMachineName.Size = New System.Drawing.Size(224, 16)
        Me.lblMachineName.TabIndex = 18
        '
        'lblDomain
        '
        Me.lblDomain.ForeColor = System.Drawing.Color.Black
        Me.lblDomain.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDomain.Location = New System.Drawing.Point(29, 259)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(224, 16)
        Me.lblDomain.TabIndex = 17
        '
        'lnkClose
        '
        Me.lnkClose.AutoSize = True
        Me.lnkClose.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lnkClose.LinkArea = New System.Windows.Forms.LinkArea(0, 5)
        Me.lnkClose.Location = New System.Drawing.Point(351, 291)
        Me.lnkClose.Name = "lnkClose"
        Me.lnkClose.Size = New System.Drawing.Size(33, 13)
        Me.lnkClose.TabIndex = 1
        Me.lnkClose.TabStop = True
        Me.lnkClose.Text = "Close"
        '
        'lblUserName
        '
        Me.lblUserName.ForeColor = System.Drawing.Color.Black
        Me.lblUserName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblUserName.Location = New System.Drawing.Point(29, 243)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(339, 16)
        Me.lblUserName.TabIndex = 22
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(2, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(225, 49)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 23
        Me.PictureBox1.TabStop = False
        '
        'frmAboutNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(410, 328)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lnkClose)
        Me.Controls.Add(Me.lblDB)
        Me.Controls.Add(Me.lblLanguageCode)
        Me.Controls.Add(Me.lblMachineName)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.txtMsg)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAboutNew"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About ROSA"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents lblDB As System.Windows.Forms.Label
    Friend WithEvents lblLanguageCode As System.Windows.Forms.Label
    Friend WithEvents lblMachineName As System.Windows.Forms.Label
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents lnkClose As System.Windows.Forms.LinkLabel
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
