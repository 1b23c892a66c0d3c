<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBatchInput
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBatchInput))
        Me.btnClose = New System.Windows.Forms.Button
        Me.chkBatchMode = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.grpHighTemp = New System.Windows.Forms.GroupBox
        Me.chkHighTemp = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblHighTemp = New System.Windows.Forms.Label
        Me.txtHighTemp = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblP2FF = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtP2FFLow = New System.Windows.Forms.TextBox
        Me.txtP2FFHi = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtP1FFLow = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtP1FFHi = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtNruns = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtIncrement = New System.Windows.Forms.TextBox
        Me.lblSteps = New System.Windows.Forms.Label
        Me.lblMaxTemp = New System.Windows.Forms.Label
        Me.lblMinTemp = New System.Windows.Forms.Label
        Me.txtTempStep = New System.Windows.Forms.TextBox
        Me.txtMaxTemp = New System.Windows.Forms.TextBox
        Me.txtMinTemp = New System.Windows.Forms.TextBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.grpP2 = New System.Windows.Forms.GroupBox
        Me.chkP2PermFlow = New System.Windows.Forms.CheckBox
        Me.btnP2UncheckAll = New System.Windows.Forms.Button
        Me.btnP2CheckAll = New System.Windows.Forms.Button
        Me.chkP2AvgFlux = New System.Windows.Forms.CheckBox
        Me.chkP2pH = New System.Windows.Forms.CheckBox
        Me.chkP2FeedP = New System.Windows.Forms.CheckBox
        Me.chkP2Rec = New System.Windows.Forms.CheckBox
        Me.chkP2FF = New System.Windows.Forms.CheckBox
        Me.chkP2BoronPerm = New System.Windows.Forms.CheckBox
        Me.chkP2TDS = New System.Windows.Forms.CheckBox
        Me.grpP1 = New System.Windows.Forms.GroupBox
        Me.chkP1RearPermBoron = New System.Windows.Forms.CheckBox
        Me.chkP1RearPermTDS = New System.Windows.Forms.CheckBox
        Me.chkP1RearPermFlow = New System.Windows.Forms.CheckBox
        Me.chkP1FrontPermBoron = New System.Windows.Forms.CheckBox
        Me.chkP1FrontPermTDS = New System.Windows.Forms.CheckBox
        Me.chkP1FrontPermFlow = New System.Windows.Forms.CheckBox
        Me.chkP1PermFlow = New System.Windows.Forms.CheckBox
        Me.btnP1UncheckAll = New System.Windows.Forms.Button
        Me.btnP1CheckAll = New System.Windows.Forms.Button
        Me.chkP1AvgFlux = New System.Windows.Forms.CheckBox
        Me.chkP1pH = New System.Windows.Forms.CheckBox
        Me.chkP1FeedP = New System.Windows.Forms.CheckBox
        Me.chkP1Rec = New System.Windows.Forms.CheckBox
        Me.chkP1FF = New System.Windows.Forms.CheckBox
        Me.chkP1BoronPerm = New System.Windows.Forms.CheckBox
        Me.chkP1TDS = New System.Windows.Forms.CheckBox
        Me.grpSystem = New System.Windows.Forms.GroupBox
        Me.chkSysPermBoron = New System.Windows.Forms.CheckBox
        Me.chkSysPermTDS = New System.Windows.Forms.CheckBox
        Me.chkSysPermFlow = New System.Windows.Forms.CheckBox
        Me.btnSysUncheckAll = New System.Windows.Forms.Button
        Me.btnSysCheckAll = New System.Windows.Forms.Button
        Me.chkSysRec = New System.Windows.Forms.CheckBox
        Me.chkFeedTemp = New System.Windows.Forms.CheckBox
        Me.chkFeedTDS = New System.Windows.Forms.CheckBox
        Me.chkFeedBoron = New System.Windows.Forms.CheckBox
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.grpHighTemp.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpP2.SuspendLayout()
        Me.grpP1.SuspendLayout()
        Me.grpSystem.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'chkBatchMode
        '
        resources.ApplyResources(Me.chkBatchMode, "chkBatchMode")
        Me.chkBatchMode.Name = "chkBatchMode"
        Me.chkBatchMode.TabStop = False
        Me.chkBatchMode.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grpHighTemp)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grpHighTemp
        '
        Me.grpHighTemp.Controls.Add(Me.chkHighTemp)
        Me.grpHighTemp.Controls.Add(Me.Label13)
        Me.grpHighTemp.Controls.Add(Me.lblHighTemp)
        Me.grpHighTemp.Controls.Add(Me.txtHighTemp)
        resources.ApplyResources(Me.grpHighTemp, "grpHighTemp")
        Me.grpHighTemp.Name = "grpHighTemp"
        Me.grpHighTemp.TabStop = False
        '
        'chkHighTemp
        '
        resources.ApplyResources(Me.chkHighTemp, "chkHighTemp")
        Me.chkHighTemp.Name = "chkHighTemp"
        Me.chkHighTemp.UseVisualStyleBackColor = True
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'lblHighTemp
        '
        resources.ApplyResources(Me.lblHighTemp, "lblHighTemp")
        Me.lblHighTemp.Name = "lblHighTemp"
        '
        'txtHighTemp
        '
        resources.ApplyResources(Me.txtHighTemp, "txtHighTemp")
        Me.txtHighTemp.Name = "txtHighTemp"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.lblP2FF)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtP2FFLow)
        Me.GroupBox2.Controls.Add(Me.txtP2FFHi)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtP1FFLow)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtP1FFHi)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'lblP2FF
        '
        resources.ApplyResources(Me.lblP2FF, "lblP2FF")
        Me.lblP2FF.Name = "lblP2FF"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtP2FFLow
        '
        resources.ApplyResources(Me.txtP2FFLow, "txtP2FFLow")
        Me.txtP2FFLow.Name = "txtP2FFLow"
        '
        'txtP2FFHi
        '
        resources.ApplyResources(Me.txtP2FFHi, "txtP2FFHi")
        Me.txtP2FFHi.Name = "txtP2FFHi"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtP1FFLow
        '
        resources.ApplyResources(Me.txtP1FFLow, "txtP1FFLow")
        Me.txtP1FFLow.Name = "txtP1FFLow"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtP1FFHi
        '
        resources.ApplyResources(Me.txtP1FFHi, "txtP1FFHi")
        Me.txtP1FFHi.Name = "txtP1FFHi"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtNruns)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txtIncrement)
        Me.GroupBox1.Controls.Add(Me.lblSteps)
        Me.GroupBox1.Controls.Add(Me.lblMaxTemp)
        Me.GroupBox1.Controls.Add(Me.lblMinTemp)
        Me.GroupBox1.Controls.Add(Me.txtTempStep)
        Me.GroupBox1.Controls.Add(Me.txtMaxTemp)
        Me.GroupBox1.Controls.Add(Me.txtMinTemp)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtNruns
        '
        resources.ApplyResources(Me.txtNruns, "txtNruns")
        Me.txtNruns.Name = "txtNruns"
        Me.txtNruns.ReadOnly = True
        Me.txtNruns.TabStop = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txtIncrement
        '
        resources.ApplyResources(Me.txtIncrement, "txtIncrement")
        Me.txtIncrement.Name = "txtIncrement"
        Me.txtIncrement.ReadOnly = True
        Me.txtIncrement.TabStop = False
        '
        'lblSteps
        '
        resources.ApplyResources(Me.lblSteps, "lblSteps")
        Me.lblSteps.Name = "lblSteps"
        '
        'lblMaxTemp
        '
        resources.ApplyResources(Me.lblMaxTemp, "lblMaxTemp")
        Me.lblMaxTemp.Name = "lblMaxTemp"
        '
        'lblMinTemp
        '
        resources.ApplyResources(Me.lblMinTemp, "lblMinTemp")
        Me.lblMinTemp.Name = "lblMinTemp"
        '
        'txtTempStep
        '
        resources.ApplyResources(Me.txtTempStep, "txtTempStep")
        Me.txtTempStep.Name = "txtTempStep"
        '
        'txtMaxTemp
        '
        resources.ApplyResources(Me.txtMaxTemp, "txtMaxTemp")
        Me.txtMaxTemp.Name = "txtMaxTemp"
        '
        'txtMinTemp
        '
        resources.ApplyResources(Me.txtMinTemp, "txtMinTemp")
        Me.txtMinTemp.Name = "txtMinTemp"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.grpP2)
        Me.TabPage2.Controls.Add(Me.grpP1)
        Me.TabPage2.Controls.Add(Me.grpSystem)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'grpP2
        '
        Me.grpP2.Controls.Add(Me.chkP2PermFlow)
        Me.grpP2.Controls.Add(Me.btnP2UncheckAll)
        Me.grpP2.Controls.Add(Me.btnP2CheckAll)
        Me.grpP2.Controls.Add(Me.chkP2AvgFlux)
        Me.grpP2.Controls.Add(Me.chkP2pH)
        Me.grpP2.Controls.Add(Me.chkP2FeedP)
        Me.grpP2.Controls.Add(Me.chkP2Rec)
        Me.grpP2.Controls.Add(Me.chkP2FF)
        Me.grpP2.Controls.Add(Me.chkP2BoronPerm)
        Me.grpP2.Controls.Add(Me.chkP2TDS)
        resources.ApplyResources(Me.grpP2, "grpP2")
        Me.grpP2.Name = "grpP2"
        Me.grpP2.TabStop = False
        '
        'chkP2PermFlow
        '
        resources.ApplyResources(Me.chkP2PermFlow, "chkP2PermFlow")
        Me.chkP2PermFlow.Name = "chkP2PermFlow"
        Me.chkP2PermFlow.UseVisualStyleBackColor = True
        '
        'btnP2UncheckAll
        '
        resources.ApplyResources(Me.btnP2UncheckAll, "btnP2UncheckAll")
        Me.btnP2UncheckAll.Name = "btnP2UncheckAll"
        Me.btnP2UncheckAll.UseVisualStyleBackColor = True
        '
        'btnP2CheckAll
        '
        resources.ApplyResources(Me.btnP2CheckAll, "btnP2CheckAll")
        Me.btnP2CheckAll.Name = "btnP2CheckAll"
        Me.btnP2CheckAll.UseVisualStyleBackColor = True
        '
        'chkP2AvgFlux
        '
        resources.ApplyResources(Me.chkP2AvgFlux, "chkP2AvgFlux")
        Me.chkP2AvgFlux.Name = "chkP2AvgFlux"
        Me.chkP2AvgFlux.UseVisualStyleBackColor = True
        '
        'chkP2pH
        '
        resources.ApplyResources(Me.chkP2pH, "chkP2pH")
        Me.chkP2pH.Name = "chkP2pH"
        Me.chkP2pH.UseVisualStyleBackColor = True
        '
        'chkP2FeedP
        '
        resources.ApplyResources(Me.chkP2FeedP, "chkP2FeedP")
        Me.chkP2FeedP.Name = "chkP2FeedP"
        Me.chkP2FeedP.UseVisualStyleBackColor = True
        '
        'chkP2Rec
        '
        resources.ApplyResources(Me.chkP2Rec, "chkP2Rec")
        Me.chkP2Rec.Name = "chkP2Rec"
        Me.chkP2Rec.UseVisualStyleBackColor = True
        '
        'chkP2FF
        '
        resources.ApplyResources(Me.chkP2FF, "chkP2FF")
        Me.chkP2FF.Name = "chkP2FF"
        Me.chkP2FF.UseVisualStyleBackColor = True
        '
        'chkP2BoronPerm
        '
        resources.ApplyResources(Me.chkP2BoronPerm, "chkP2BoronPerm")
        Me.chkP2BoronPerm.Name = "chkP2BoronPerm"
        Me.chkP2BoronPerm.UseVisualStyleBackColor = True
        '
        'chkP2TDS
        '
        resources.ApplyResources(Me.chkP2TDS, "chkP2TDS")
        Me.chkP2TDS.Name = "chkP2TDS"
        Me.chkP2TDS.UseVisualStyleBackColor = True
        '
        'grpP1
        '
        Me.grpP1.Controls.Add(Me.chkP1RearPermBoron)
        Me.grpP1.Controls.Add(Me.chkP1RearPermTDS)
        Me.grpP1.Controls.Add(Me.chkP1RearPermFlow)
        Me.grpP1.Controls.Add(Me.chkP1FrontPermBoron)
        Me.grpP1.Controls.Add(Me.chkP1FrontPermTDS)
        Me.grpP1.Controls.Add(Me.chkP1FrontPermFlow)
        Me.grpP1.Controls.Add(Me.chkP1PermFlow)
        Me.grpP1.Controls.Add(Me.btnP1UncheckAll)
        Me.grpP1.Controls.Add(Me.btnP1CheckAll)
        Me.grpP1.Controls.Add(Me.chkP1AvgFlux)
        Me.grpP1.Controls.Add(Me.chkP1pH)
        Me.grpP1.Controls.Add(Me.chkP1FeedP)
        Me.grpP1.Controls.Add(Me.chkP1Rec)
        Me.grpP1.Controls.Add(Me.chkP1FF)
        Me.grpP1.Controls.Add(Me.chkP1BoronPerm)
        Me.grpP1.Controls.Add(Me.chkP1TDS)
        resources.ApplyResources(Me.grpP1, "grpP1")
        Me.grpP1.Name = "grpP1"
        Me.grpP1.TabStop = False
        '
        'chkP1RearPermBoron
        '
        resources.ApplyResources(Me.chkP1RearPermBoron, "chkP1RearPermBoron")
        Me.chkP1RearPermBoron.Name = "chkP1RearPermBoron"
        Me.chkP1RearPermBoron.UseVisualStyleBackColor = True
        '
        'chkP1RearPermTDS
        '
        resources.ApplyResources(Me.chkP1RearPermTDS, "chkP1RearPermTDS")
        Me.chkP1RearPermTDS.Name = "chkP1RearPermTDS"
        Me.chkP1RearPermTDS.UseVisualStyleBackColor = True
        '
        'chkP1RearPermFlow
        '
        resources.ApplyResources(Me.chkP1RearPermFlow, "chkP1RearPermFlow")
        Me.chkP1RearPermFlow.Name = "chkP1RearPermFlow"
        Me.chkP1RearPermFlow.UseVisualStyleBackColor = True
        '
        'chkP1FrontPermBoron
        '
        resources.ApplyResources(Me.chkP1FrontPermBoron, "chkP1FrontPermBoron")
        Me.chkP1FrontPermBoron.Name = "chkP1FrontPermBoron"
        Me.chkP1FrontPermBoron.UseVisualStyleBackColor = True
        '
        'chkP1FrontPermTDS
        '
        resources.ApplyResources(Me.chkP1FrontPermTDS, "chkP1FrontPermTDS")
        Me.chkP1FrontPermTDS.Name = "chkP1FrontPermTDS"
        Me.chkP1FrontPermTDS.UseVisualStyleBackColor = True
        '
        'chkP1FrontPermFlow
        '
        resources.ApplyResources(Me.chkP1FrontPermFlow, "chkP1FrontPermFlow")
        Me.chkP1FrontPermFlow.Name = "chkP1FrontPermFlow"
        Me.chkP1FrontPermFlow.UseVisualStyleBackColor = True
        '
        'chkP1PermFlow
        '
        resources.ApplyResources(Me.chkP1PermFlow, "chkP1PermFlow")
        Me.chkP1PermFlow.Name = "chkP1PermFlow"
        Me.chkP1PermFlow.UseVisualStyleBackColor = True
        '
        'btnP1UncheckAll
        '
        resources.ApplyResources(Me.btnP1UncheckAll, "btnP1UncheckAll")
        Me.btnP1UncheckAll.Name = "btnP1UncheckAll"
        Me.btnP1UncheckAll.UseVisualStyleBackColor = True
        '
        'btnP1CheckAll
        '
        resources.ApplyResources(Me.btnP1CheckAll, "btnP1CheckAll")
        Me.btnP1CheckAll.Name = "btnP1CheckAll"
        Me.btnP1CheckAll.UseVisualStyleBackColor = True
        '
        'chkP1AvgFlux
        '
        resources.ApplyResources(Me.chkP1AvgFlux, "chkP1AvgFlux")
        Me.chkP1AvgFlux.Name = "chkP1AvgFlux"
        Me.chkP1AvgFlux.UseVisualStyleBackColor = True
        '
        'chkP1pH
        '
        resources.ApplyResources(Me.chkP1pH, "chkP1pH")
        Me.chkP1pH.Name = "chkP1pH"
        Me.chkP1pH.UseVisualStyleBackColor = True
        '
        'chkP1FeedP
        '
        resources.ApplyResources(Me.chkP1FeedP, "chkP1FeedP")
        Me.chkP1FeedP.Name = "chkP1FeedP"
        Me.chkP1FeedP.UseVisualStyleBackColor = True
        '
        'chkP1Rec
        '
        resources.ApplyResources(Me.chkP1Rec, "chkP1Rec")
        Me.chkP1Rec.Name = "chkP1Rec"
        Me.chkP1Rec.UseVisualStyleBackColor = True
        '
        'chkP1FF
        '
        resources.ApplyResources(Me.chkP1FF, "chkP1FF")
        Me.chkP1FF.Checked = True
        Me.chkP1FF.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkP1FF.Name = "chkP1FF"
        Me.chkP1FF.UseVisualStyleBackColor = True
        '
        'chkP1BoronPerm
        '
        resources.ApplyResources(Me.chkP1BoronPerm, "chkP1BoronPerm")
        Me.chkP1BoronPerm.Name = "chkP1BoronPerm"
        Me.chkP1BoronPerm.UseVisualStyleBackColor = True
        '
        'chkP1TDS
        '
        resources.ApplyResources(Me.chkP1TDS, "chkP1TDS")
        Me.chkP1TDS.Name = "chkP1TDS"
        Me.chkP1TDS.UseVisualStyleBackColor = True
        '
        'grpSystem
        '
        Me.grpSystem.Controls.Add(Me.chkSysPermBoron)
        Me.grpSystem.Controls.Add(Me.chkSysPermTDS)
        Me.grpSystem.Controls.Add(Me.chkSysPermFlow)
        Me.grpSystem.Controls.Add(Me.btnSysUncheckAll)
        Me.grpSystem.Controls.Add(Me.btnSysCheckAll)
        Me.grpSystem.Controls.Add(Me.chkSysRec)
        Me.grpSystem.Controls.Add(Me.chkFeedTemp)
        Me.grpSystem.Controls.Add(Me.chkFeedTDS)
        Me.grpSystem.Controls.Add(Me.chkFeedBoron)
        resources.ApplyResources(Me.grpSystem, "grpSystem")
        Me.grpSystem.Name = "grpSystem"
        Me.grpSystem.TabStop = False
        '
        'chkSysPermBoron
        '
        resources.ApplyResources(Me.chkSysPermBoron, "chkSysPermBoron")
        Me.chkSysPermBoron.Name = "chkSysPermBoron"
        Me.chkSysPermBoron.UseVisualStyleBackColor = True
        '
        'chkSysPermTDS
        '
        resources.ApplyResources(Me.chkSysPermTDS, "chkSysPermTDS")
        Me.chkSysPermTDS.Name = "chkSysPermTDS"
        Me.chkSysPermTDS.UseVisualStyleBackColor = True
        '
        'chkSysPermFlow
        '
        resources.ApplyResources(Me.chkSysPermFlow, "chkSysPermFlow")
        Me.chkSysPermFlow.Name = "chkSysPermFlow"
        Me.chkSysPermFlow.UseVisualStyleBackColor = True
        '
        'btnSysUncheckAll
        '
        resources.ApplyResources(Me.btnSysUncheckAll, "btnSysUncheckAll")
        Me.btnSysUncheckAll.Name = "btnSysUncheckAll"
        Me.btnSysUncheckAll.UseVisualStyleBackColor = True
        '
        'btnSysCheckAll
        '
        resources.ApplyResources(Me.btnSysCheckAll, "btnSysCheckAll")
        Me.btnSysCheckAll.Name = "btnSysCheckAll"
        Me.btnSysCheckAll.UseVisualStyleBackColor = True
        '
        'chkSysRec
        '
        resources.ApplyResources(Me.chkSysRec, "chkSysRec")
        Me.chkSysRec.Name = "chkSysRec"
        Me.chkSysRec.UseVisualStyleBackColor = True
        '
        'chkFeedTemp
        '
        resources.ApplyResources(Me.chkFeedTemp, "chkFeedTemp")
        Me.chkFeedTemp.Checked = True
        Me.chkFeedTemp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFeedTemp.Name = "chkFeedTemp"
        Me.chkFeedTemp.UseVisualStyleBackColor = True
        '
        'chkFeedTDS
        '
        resources.ApplyResources(Me.chkFeedTDS, "chkFeedTDS")
        Me.chkFeedTDS.Name = "chkFeedTDS"
        Me.chkFeedTDS.UseVisualStyleBackColor = True
        '
        'chkFeedBoron
        '
        resources.ApplyResources(Me.chkFeedBoron, "chkFeedBoron")
        Me.chkFeedBoron.Name = "chkFeedBoron"
        Me.chkFeedBoron.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.CheckBox1, 0, 10)
        Me.TableLayoutPanel2.Controls.Add(Me.Label11, 0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'frmBatchInput
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.chkBatchMode)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "frmBatchInput"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.grpHighTemp.ResumeLayout(False)
        Me.grpHighTemp.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.grpP2.ResumeLayout(False)
        Me.grpP2.PerformLayout()
        Me.grpP1.ResumeLayout(False)
        Me.grpP1.PerformLayout()
        Me.grpSystem.ResumeLayout(False)
        Me.grpSystem.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents chkBatchMode As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinTemp As System.Windows.Forms.Label
    Friend WithEvents txtTempStep As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxTemp As System.Windows.Forms.TextBox
    Friend WithEvents txtMinTemp As System.Windows.Forms.TextBox
    Friend WithEvents lblSteps As System.Windows.Forms.Label
    Friend WithEvents lblMaxTemp As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtP1FFLow As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtP1FFHi As System.Windows.Forms.TextBox
    Friend WithEvents lblP2FF As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtP2FFLow As System.Windows.Forms.TextBox
    Friend WithEvents txtP2FFHi As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents grpSystem As System.Windows.Forms.GroupBox
    Friend WithEvents btnSysUncheckAll As System.Windows.Forms.Button
    Friend WithEvents btnSysCheckAll As System.Windows.Forms.Button
    Friend WithEvents chkSysRec As System.Windows.Forms.CheckBox
    Friend WithEvents chkFeedTemp As System.Windows.Forms.CheckBox
    Friend WithEvents chkFeedTDS As System.Windows.Forms.CheckBox
    Friend WithEvents chkFeedBoron As System.Windows.Forms.CheckBox
    Friend WithEvents grpP2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnP2UncheckAll As System.Windows.Forms.Button
    Friend WithEvents btnP2CheckAll As System.Windows.Forms.Button
    Friend WithEvents chkP2AvgFlux As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2pH As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2FeedP As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2Rec As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2FF As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2BoronPerm As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2TDS As System.Windows.Forms.CheckBox
    Friend WithEvents grpP1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnP1UncheckAll As System.Windows.Forms.Button
    Friend WithEvents btnP1CheckAll As System.Windows.Forms.Button
    Friend WithEvents chkP1AvgFlux As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1pH As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1FeedP As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1Rec As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1FF As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1BoronPerm As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1TDS As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtIncrement As System.Windows.Forms.TextBox
    Friend WithEvents chkSysPermFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkSysPermBoron As System.Windows.Forms.CheckBox
    Friend WithEvents chkSysPermTDS As System.Windows.Forms.CheckBox
    Friend WithEvents chkP2PermFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1PermFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1FrontPermFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1RearPermBoron As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1RearPermTDS As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1RearPermFlow As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1FrontPermBoron As System.Windows.Forms.CheckBox
    Friend WithEvents chkP1FrontPermTDS As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtNruns As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkHighTemp As System.Windows.Forms.CheckBox
    Friend WithEvents lblHighTemp As System.Windows.Forms.Label
    Friend WithEvents txtHighTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents grpHighTemp As System.Windows.Forms.GroupBox
End Class
