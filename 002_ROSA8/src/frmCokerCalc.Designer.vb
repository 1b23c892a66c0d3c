<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCokerCalc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCokerCalc))
        Me.btnClose = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkBlend = New System.Windows.Forms.CheckBox
        Me.lblBlendUnit = New System.Windows.Forms.Label
        Me.txtBlend = New System.Windows.Forms.TextBox
        Me.chkLockP1P = New System.Windows.Forms.CheckBox
        Me.lblP1FluxUnit = New System.Windows.Forms.Label
        Me.lblP1PermFlowUnit = New System.Windows.Forms.Label
        Me.lblP1FeedFlowUnit = New System.Windows.Forms.Label
        Me.lblP1Note = New System.Windows.Forms.Label
        Me.chkLockP1R = New System.Windows.Forms.CheckBox
        Me.chkLockP1F = New System.Windows.Forms.CheckBox
        Me.lblPermSplitFlow = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblPS = New System.Windows.Forms.Label
        Me.txtP1PermSplit = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtP1Flux = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtP1Perm = New System.Windows.Forms.TextBox
        Me.txtP1Rec = New System.Windows.Forms.TextBox
        Me.txtP1Feed = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblFinalPermFlowUnit = New System.Windows.Forms.Label
        Me.lblP2FluxUnit = New System.Windows.Forms.Label
        Me.lblP2PermFlowUnit = New System.Windows.Forms.Label
        Me.lblP2FeedFlowUnit = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtFinalPerm = New System.Windows.Forms.TextBox
        Me.lblP2Note = New System.Windows.Forms.Label
        Me.chkLockP2P = New System.Windows.Forms.CheckBox
        Me.chkLockP2R = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtP2Flux = New System.Windows.Forms.TextBox
        Me.txtP2Perm = New System.Windows.Forms.TextBox
        Me.txtP2Rec = New System.Windows.Forms.TextBox
        Me.txtP2Feed = New System.Windows.Forms.TextBox
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkBlend)
        Me.GroupBox1.Controls.Add(Me.lblBlendUnit)
        Me.GroupBox1.Controls.Add(Me.txtBlend)
        Me.GroupBox1.Controls.Add(Me.chkLockP1P)
        Me.GroupBox1.Controls.Add(Me.lblP1FluxUnit)
        Me.GroupBox1.Controls.Add(Me.lblP1PermFlowUnit)
        Me.GroupBox1.Controls.Add(Me.lblP1FeedFlowUnit)
        Me.GroupBox1.Controls.Add(Me.lblP1Note)
        Me.GroupBox1.Controls.Add(Me.chkLockP1R)
        Me.GroupBox1.Controls.Add(Me.chkLockP1F)
        Me.GroupBox1.Controls.Add(Me.lblPermSplitFlow)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.lblPS)
        Me.GroupBox1.Controls.Add(Me.txtP1PermSplit)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtP1Flux)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtP1Perm)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtP1Rec)
        Me.GroupBox1.Controls.Add(Me.txtP1Feed)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'chkBlend
        '
        resources.ApplyResources(Me.chkBlend, "chkBlend")
        Me.chkBlend.Name = "chkBlend"
        Me.chkBlend.UseVisualStyleBackColor = True
        '
        'lblBlendUnit
        '
        resources.ApplyResources(Me.lblBlendUnit, "lblBlendUnit")
        Me.lblBlendUnit.Name = "lblBlendUnit"
        '
        'txtBlend
        '
        resources.ApplyResources(Me.txtBlend, "txtBlend")
        Me.txtBlend.Name = "txtBlend"
        '
        'chkLockP1P
        '
        resources.ApplyResources(Me.chkLockP1P, "chkLockP1P")
        Me.chkLockP1P.Name = "chkLockP1P"
        Me.chkLockP1P.UseVisualStyleBackColor = True
        '
        'lblP1FluxUnit
        '
        resources.ApplyResources(Me.lblP1FluxUnit, "lblP1FluxUnit")
        Me.lblP1FluxUnit.Name = "lblP1FluxUnit"
        '
        'lblP1PermFlowUnit
        '
        resources.ApplyResources(Me.lblP1PermFlowUnit, "lblP1PermFlowUnit")
        Me.lblP1PermFlowUnit.Name = "lblP1PermFlowUnit"
        '
        'lblP1FeedFlowUnit
        '
        resources.ApplyResources(Me.lblP1FeedFlowUnit, "lblP1FeedFlowUnit")
        Me.lblP1FeedFlowUnit.Name = "lblP1FeedFlowUnit"
        '
        'lblP1Note
        '
        Me.lblP1Note.ForeColor = System.Drawing.SystemColors.ActiveCaption
        resources.ApplyResources(Me.lblP1Note, "lblP1Note")
        Me.lblP1Note.Name = "lblP1Note"
        '
        'chkLockP1R
        '
        resources.ApplyResources(Me.chkLockP1R, "chkLockP1R")
        Me.chkLockP1R.Name = "chkLockP1R"
        Me.chkLockP1R.UseVisualStyleBackColor = True
        '
        'chkLockP1F
        '
        resources.ApplyResources(Me.chkLockP1F, "chkLockP1F")
        Me.chkLockP1F.Name = "chkLockP1F"
        Me.chkLockP1F.UseVisualStyleBackColor = True
        '
        'lblPermSplitFlow
        '
        resources.ApplyResources(Me.lblPermSplitFlow, "lblPermSplitFlow")
        Me.lblPermSplitFlow.Name = "lblPermSplitFlow"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'lblPS
        '
        resources.ApplyResources(Me.lblPS, "lblPS")
        Me.lblPS.Name = "lblPS"
        '
        'txtP1PermSplit
        '
        resources.ApplyResources(Me.txtP1PermSplit, "txtP1PermSplit")
        Me.txtP1PermSplit.Name = "txtP1PermSplit"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtP1Flux
        '
        resources.ApplyResources(Me.txtP1Flux, "txtP1Flux")
        Me.txtP1Flux.Name = "txtP1Flux"
        Me.txtP1Flux.ReadOnly = True
        Me.txtP1Flux.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'txtP1Perm
        '
        resources.ApplyResources(Me.txtP1Perm, "txtP1Perm")
        Me.txtP1Perm.Name = "txtP1Perm"
        Me.txtP1Perm.ReadOnly = True
        '
        'txtP1Rec
        '
        resources.ApplyResources(Me.txtP1Rec, "txtP1Rec")
        Me.txtP1Rec.Name = "txtP1Rec"
        Me.txtP1Rec.ReadOnly = True
        '
        'txtP1Feed
        '
        resources.ApplyResources(Me.txtP1Feed, "txtP1Feed")
        Me.txtP1Feed.Name = "txtP1Feed"
        Me.txtP1Feed.ReadOnly = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblFinalPermFlowUnit)
        Me.GroupBox2.Controls.Add(Me.lblP2FluxUnit)
        Me.GroupBox2.Controls.Add(Me.lblP2PermFlowUnit)
        Me.GroupBox2.Controls.Add(Me.lblP2FeedFlowUnit)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.txtFinalPerm)
        Me.GroupBox2.Controls.Add(Me.lblP2Note)
        Me.GroupBox2.Controls.Add(Me.chkLockP2P)
        Me.GroupBox2.Controls.Add(Me.chkLockP2R)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtP2Flux)
        Me.GroupBox2.Controls.Add(Me.txtP2Perm)
        Me.GroupBox2.Controls.Add(Me.txtP2Rec)
        Me.GroupBox2.Controls.Add(Me.txtP2Feed)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'lblFinalPermFlowUnit
        '
        resources.ApplyResources(Me.lblFinalPermFlowUnit, "lblFinalPermFlowUnit")
        Me.lblFinalPermFlowUnit.Name = "lblFinalPermFlowUnit"
        '
        'lblP2FluxUnit
        '
        resources.ApplyResources(Me.lblP2FluxUnit, "lblP2FluxUnit")
        Me.lblP2FluxUnit.Name = "lblP2FluxUnit"
        '
        'lblP2PermFlowUnit
        '
        resources.ApplyResources(Me.lblP2PermFlowUnit, "lblP2PermFlowUnit")
        Me.lblP2PermFlowUnit.Name = "lblP2PermFlowUnit"
        '
        'lblP2FeedFlowUnit
        '
        resources.ApplyResources(Me.lblP2FeedFlowUnit, "lblP2FeedFlowUnit")
        Me.lblP2FeedFlowUnit.Name = "lblP2FeedFlowUnit"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'txtFinalPerm
        '
        resources.ApplyResources(Me.txtFinalPerm, "txtFinalPerm")
        Me.txtFinalPerm.Name = "txtFinalPerm"
        Me.txtFinalPerm.ReadOnly = True
        Me.txtFinalPerm.TabStop = False
        '
        'lblP2Note
        '
        Me.lblP2Note.ForeColor = System.Drawing.SystemColors.ActiveCaption
        resources.ApplyResources(Me.lblP2Note, "lblP2Note")
        Me.lblP2Note.Name = "lblP2Note"
        '
        'chkLockP2P
        '
        resources.ApplyResources(Me.chkLockP2P, "chkLockP2P")
        Me.chkLockP2P.Name = "chkLockP2P"
        Me.chkLockP2P.UseVisualStyleBackColor = True
        '
        'chkLockP2R
        '
        resources.ApplyResources(Me.chkLockP2R, "chkLockP2R")
        Me.chkLockP2R.Name = "chkLockP2R"
        Me.chkLockP2R.UseVisualStyleBackColor = True
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtP2Flux
        '
        resources.ApplyResources(Me.txtP2Flux, "txtP2Flux")
        Me.txtP2Flux.Name = "txtP2Flux"
        Me.txtP2Flux.ReadOnly = True
        Me.txtP2Flux.TabStop = False
        '
        'txtP2Perm
        '
        resources.ApplyResources(Me.txtP2Perm, "txtP2Perm")
        Me.txtP2Perm.Name = "txtP2Perm"
        Me.txtP2Perm.ReadOnly = True
        '
        'txtP2Rec
        '
        resources.ApplyResources(Me.txtP2Rec, "txtP2Rec")
        Me.txtP2Rec.Name = "txtP2Rec"
        Me.txtP2Rec.ReadOnly = True
        '
        'txtP2Feed
        '
        resources.ApplyResources(Me.txtP2Feed, "txtP2Feed")
        Me.txtP2Feed.Name = "txtP2Feed"
        Me.txtP2Feed.ReadOnly = True
        '
        'btnReset
        '
        resources.ApplyResources(Me.btnReset, "btnReset")
        Me.btnReset.Name = "btnReset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        resources.ApplyResources(Me.btnUpdate, "btnUpdate")
        Me.btnUpdate.ForeColor = System.Drawing.Color.Red
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.lblMsg, "lblMsg")
        Me.lblMsg.Name = "lblMsg"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'frmCokerCalc
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnClose)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.Name = "frmCokerCalc"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtP1Flux As System.Windows.Forms.TextBox
    Friend WithEvents txtP1Perm As System.Windows.Forms.TextBox
    Friend WithEvents txtP1Rec As System.Windows.Forms.TextBox
    Friend WithEvents txtP1Feed As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtP2Flux As System.Windows.Forms.TextBox
    Friend WithEvents txtP2Perm As System.Windows.Forms.TextBox
    Friend WithEvents txtP2Rec As System.Windows.Forms.TextBox
    Friend WithEvents txtP2Feed As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtP1PermSplit As System.Windows.Forms.TextBox
    Friend WithEvents lblPS As System.Windows.Forms.Label
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblPermSplitFlow As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents chkLockP1R As System.Windows.Forms.CheckBox
    Friend WithEvents chkLockP1F As System.Windows.Forms.CheckBox
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblP1Note As System.Windows.Forms.Label
    Friend WithEvents chkLockP2R As System.Windows.Forms.CheckBox
    Friend WithEvents lblP2Note As System.Windows.Forms.Label
    Friend WithEvents chkLockP2P As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtFinalPerm As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblP1FeedFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblP1PermFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblP1FluxUnit As System.Windows.Forms.Label
    Friend WithEvents lblP2FluxUnit As System.Windows.Forms.Label
    Friend WithEvents lblP2PermFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblP2FeedFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblFinalPermFlowUnit As System.Windows.Forms.Label
    Friend WithEvents chkLockP1P As System.Windows.Forms.CheckBox
    Friend WithEvents lblBlendUnit As System.Windows.Forms.Label
    Friend WithEvents txtBlend As System.Windows.Forms.TextBox
    Friend WithEvents chkBlend As System.Windows.Forms.CheckBox
End Class
