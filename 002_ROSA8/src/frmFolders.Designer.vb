<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolders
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rbDef1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbDef2 As System.Windows.Forms.RadioButton
    Friend WithEvents btnBrowse1 As System.Windows.Forms.Button
    Friend WithEvents rbRecent1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbRecent2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSaveSame As System.Windows.Forms.RadioButton
    Friend WithEvents rbSaveIn As System.Windows.Forms.RadioButton
    Friend WithEvents rbSaveDef As System.Windows.Forms.RadioButton
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDefaultFolderOverride As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse3 As System.Windows.Forms.Button
    Friend WithEvents lblWaterLibPath As System.Windows.Forms.Label
    Friend WithEvents btnBrowse2 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFolders))
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbDef1 = New System.Windows.Forms.RadioButton
        Me.rbRecent1 = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rbRecent2 = New System.Windows.Forms.RadioButton
        Me.rbDef2 = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.rbSaveDef = New System.Windows.Forms.RadioButton
        Me.lblPath = New System.Windows.Forms.Label
        Me.btnBrowse1 = New System.Windows.Forms.Button
        Me.rbSaveSame = New System.Windows.Forms.RadioButton
        Me.rbSaveIn = New System.Windows.Forms.RadioButton
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.btnBrowse2 = New System.Windows.Forms.Button
        Me.lblDefaultFolderOverride = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.btnBrowse3 = New System.Windows.Forms.Button
        Me.lblWaterLibPath = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.rbDef1)
        Me.GroupBox1.Controls.Add(Me.rbRecent1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'rbDef1
        '
        resources.ApplyResources(Me.rbDef1, "rbDef1")
        Me.rbDef1.Name = "rbDef1"
        '
        'rbRecent1
        '
        resources.ApplyResources(Me.rbRecent1, "rbRecent1")
        Me.rbRecent1.Name = "rbRecent1"
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.rbRecent2)
        Me.GroupBox2.Controls.Add(Me.rbDef2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'rbRecent2
        '
        resources.ApplyResources(Me.rbRecent2, "rbRecent2")
        Me.rbRecent2.Name = "rbRecent2"
        '
        'rbDef2
        '
        resources.ApplyResources(Me.rbDef2, "rbDef2")
        Me.rbDef2.Name = "rbDef2"
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.rbSaveDef)
        Me.GroupBox3.Controls.Add(Me.lblPath)
        Me.GroupBox3.Controls.Add(Me.btnBrowse1)
        Me.GroupBox3.Controls.Add(Me.rbSaveSame)
        Me.GroupBox3.Controls.Add(Me.rbSaveIn)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'rbSaveDef
        '
        resources.ApplyResources(Me.rbSaveDef, "rbSaveDef")
        Me.rbSaveDef.Name = "rbSaveDef"
        '
        'lblPath
        '
        resources.ApplyResources(Me.lblPath, "lblPath")
        Me.lblPath.Name = "lblPath"
        '
        'btnBrowse1
        '
        resources.ApplyResources(Me.btnBrowse1, "btnBrowse1")
        Me.btnBrowse1.Name = "btnBrowse1"
        '
        'rbSaveSame
        '
        resources.ApplyResources(Me.rbSaveSame, "rbSaveSame")
        Me.rbSaveSame.Name = "rbSaveSame"
        '
        'rbSaveIn
        '
        resources.ApplyResources(Me.rbSaveIn, "rbSaveIn")
        Me.rbSaveIn.Name = "rbSaveIn"
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.btnBrowse2)
        Me.GroupBox4.Controls.Add(Me.lblDefaultFolderOverride)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'btnBrowse2
        '
        resources.ApplyResources(Me.btnBrowse2, "btnBrowse2")
        Me.btnBrowse2.Name = "btnBrowse2"
        '
        'lblDefaultFolderOverride
        '
        resources.ApplyResources(Me.lblDefaultFolderOverride, "lblDefaultFolderOverride")
        Me.lblDefaultFolderOverride.Name = "lblDefaultFolderOverride"
        '
        'GroupBox5
        '
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Controls.Add(Me.btnBrowse3)
        Me.GroupBox5.Controls.Add(Me.lblWaterLibPath)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'btnBrowse3
        '
        resources.ApplyResources(Me.btnBrowse3, "btnBrowse3")
        Me.btnBrowse3.Name = "btnBrowse3"
        '
        'lblWaterLibPath
        '
        resources.ApplyResources(Me.lblWaterLibPath, "lblWaterLibPath")
        Me.lblWaterLibPath.Name = "lblWaterLibPath"
        '
        'frmFolders
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "frmFolders"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
