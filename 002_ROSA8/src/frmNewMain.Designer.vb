Partial Class frmNewMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewMain))
        Dim Style1 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style34 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style2 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style3 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style4 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style5 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style6 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style7 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style8 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style9 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style10 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style11 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style12 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style13 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style14 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style15 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style20 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style21 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style22 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style23 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style24 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style25 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style26 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style16 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style17 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style18 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.grpPref = New System.Windows.Forms.GroupBox
        Me.chkSmallComm = New System.Windows.Forms.CheckBox
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.lblDefaultDir = New System.Windows.Forms.Label
        Me.cboTempUnit = New System.Windows.Forms.ComboBox
        Me.cboUnits = New System.Windows.Forms.ComboBox
        Me.cboBalChem = New System.Windows.Forms.ComboBox
        Me.txtCompany = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblDefaultFolder = New System.Windows.Forms.Label
        Me.lblTempUnit = New System.Windows.Forms.Label
        Me.lblUnits = New System.Windows.Forms.Label
        Me.lblBalanceChem = New System.Windows.Forms.Label
        Me.lblCompanyName = New System.Windows.Forms.Label
        Me.lblAnalysisBy = New System.Windows.Forms.Label
        Me.grpProjCases = New System.Windows.Forms.GroupBox
        Me.btnManage = New System.Windows.Forms.Button
        Me.cboCase = New System.Windows.Forms.ComboBox
        Me.lblPdUnit = New System.Windows.Forms.Label
        Me.txtPD = New System.Windows.Forms.TextBox
        Me.lblPD = New System.Windows.Forms.Label
        Me.btnDeleteCase = New System.Windows.Forms.Button
        Me.btnAddCase = New System.Windows.Forms.Button
        Me.lblCase = New System.Windows.Forms.Label
        Me.lblCaseNotes = New System.Windows.Forms.Label
        Me.txtDesignNotes = New System.Windows.Forms.TextBox
        Me.grpProjInfo = New System.Windows.Forms.GroupBox
        Me.lblInvalidChar = New System.Windows.Forms.Label
        Me.lblProjNotes = New System.Windows.Forms.Label
        Me.lblProjName = New System.Windows.Forms.Label
        Me.txtProjectName = New System.Windows.Forms.TextBox
        Me.txtProjectInfo = New System.Windows.Forms.TextBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lblSysTempUnit = New System.Windows.Forms.Label
        Me.grpChargeBal = New System.Windows.Forms.GroupBox
        Me.lblBalanceVal = New System.Windows.Forms.Label
        Me.lblAnionsVal = New System.Windows.Forms.Label
        Me.lblCationsVal = New System.Windows.Forms.Label
        Me.lblBalance = New System.Windows.Forms.Label
        Me.lblAnions = New System.Windows.Forms.Label
        Me.lblCations = New System.Windows.Forms.Label
        Me.btnAdjBoth = New System.Windows.Forms.Button
        Me.btnAdjAnions = New System.Windows.Forms.Button
        Me.btnAdjCations = New System.Windows.Forms.Button
        Me.btnAdjCaOrSO4 = New System.Windows.Forms.Button
        Me.btnAdjNaOrCl = New System.Windows.Forms.Button
        Me.grpFeedParam = New System.Windows.Forms.GroupBox
        Me.lblHysTemp = New System.Windows.Forms.Label
        Me.txtFeedPh = New System.Windows.Forms.TextBox
        Me.lblFeedPh = New System.Windows.Forms.Label
        Me.lblFeedFlowUnit = New System.Windows.Forms.Label
        Me.txtFeedFlow = New System.Windows.Forms.TextBox
        Me.lblFeedFlow = New System.Windows.Forms.Label
        Me.btnHysteresis = New System.Windows.Forms.Button
        Me.lblFeedTempUnit = New System.Windows.Forms.Label
        Me.txtFeedTemp = New System.Windows.Forms.TextBox
        Me.lblFeedTemp = New System.Windows.Forms.Label
        Me.lblTDSUnit = New System.Windows.Forms.Label
        Me.txtFeedTDS = New System.Windows.Forms.TextBox
        Me.lblTDS = New System.Windows.Forms.Label
        Me.chkEnterSolutes = New System.Windows.Forms.CheckBox
        Me.btnOpenWaterProfileLibrary = New System.Windows.Forms.Button
        Me.btnSaveWaterProfile = New System.Windows.Forms.Button
        Me.lblMsg = New System.Windows.Forms.Label
        Me.lblSystemPh = New System.Windows.Forms.Label
        Me.lblSystemTemp = New System.Windows.Forms.Label
        Me.lblSysPh = New System.Windows.Forms.Label
        Me.lblSysTemp = New System.Windows.Forms.Label
        Me.TDBGridIons = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.udFeedStreams = New System.Windows.Forms.NumericUpDown
        Me.cboFeedNo = New System.Windows.Forms.ComboBox
        Me.lblFeedPctUnit = New System.Windows.Forms.Label
        Me.txtFeedPct = New System.Windows.Forms.TextBox
        Me.lblNFS = New System.Windows.Forms.Label
        Me.lblFNo = New System.Windows.Forms.Label
        Me.lblFeedPct = New System.Windows.Forms.Label
        Me.cboWater = New System.Windows.Forms.ComboBox
        Me.lblWaterType = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.grpLeakage = New System.Windows.Forms.GroupBox
        Me.lblMgLeakUnit = New System.Windows.Forms.Label
        Me.lblCaLeakUnit = New System.Windows.Forms.Label
        Me.lblMgLeak = New System.Windows.Forms.Label
        Me.lblCaLeak = New System.Windows.Forms.Label
        Me.txtMgLeak = New System.Windows.Forms.TextBox
        Me.txtCaLeak = New System.Windows.Forms.TextBox
        Me.grpUserAdj = New System.Windows.Forms.GroupBox
        Me.btnCalScaleConc = New System.Windows.Forms.Button
        Me.btnCalScalePh = New System.Windows.Forms.Button
        Me.lblScalingConc = New System.Windows.Forms.Label
        Me.txtScaleConc = New System.Windows.Forms.TextBox
        Me.txtScalePh = New System.Windows.Forms.TextBox
        Me.lblScalingPh = New System.Windows.Forms.Label
        Me.cboScalingDosingChem = New System.Windows.Forms.ComboBox
        Me.lblScalingDosingChem = New System.Windows.Forms.Label
        Me.grpRecTemp = New System.Windows.Forms.GroupBox
        Me.lblScalingTempUnit = New System.Windows.Forms.Label
        Me.lblRecUnit = New System.Windows.Forms.Label
        Me.txtScalingTemp = New System.Windows.Forms.TextBox
        Me.txtScalingRecovery = New System.Windows.Forms.TextBox
        Me.rbAdjFeed = New System.Windows.Forms.RadioButton
        Me.rbOrigFeed = New System.Windows.Forms.RadioButton
        Me.lblTemp = New System.Windows.Forms.Label
        Me.lblRec = New System.Windows.Forms.Label
        Me.lblScalingInfo = New System.Windows.Forms.Label
        Me.TDBGridScaling = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.grpScaling = New System.Windows.Forms.GroupBox
        Me.rbIonExch = New System.Windows.Forms.RadioButton
        Me.rbUserAdjPh = New System.Windows.Forms.RadioButton
        Me.rbNoChem = New System.Windows.Forms.RadioButton
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.lblCo2Press = New System.Windows.Forms.Label
        Me.lblPctCarbon = New System.Windows.Forms.Label
        Me.lblNoDegas = New System.Windows.Forms.Label
        Me.grpCfg = New System.Windows.Forms.GroupBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.grpStageConfig = New System.Windows.Forms.GroupBox
        Me.lblISD = New System.Windows.Forms.Label
        Me.lblPumpPct = New System.Windows.Forms.Label
        Me.chkUseSameElement = New System.Windows.Forms.CheckBox
        Me.btnSpecs = New System.Windows.Forms.Button
        Me.cboElements = New System.Windows.Forms.ComboBox
        Me.lblProducts = New System.Windows.Forms.Label
        Me.lblTotalElementsInStage = New System.Windows.Forms.Label
        Me.txtNumElements = New System.Windows.Forms.TextBox
        Me.txtNumPV = New System.Windows.Forms.TextBox
        Me.lblTotalElements = New System.Windows.Forms.Label
        Me.lblNumElementsPer = New System.Windows.Forms.Label
        Me.lblNumPressVes = New System.Windows.Forms.Label
        Me.chkSameBackPressure = New System.Windows.Forms.CheckBox
        Me.txtPumpEff = New System.Windows.Forms.TextBox
        Me.lblPumpEff = New System.Windows.Forms.Label
        Me.lblBackPressUnit = New System.Windows.Forms.Label
        Me.txtBackPress = New System.Windows.Forms.TextBox
        Me.lblBackPress = New System.Windows.Forms.Label
        Me.cboBoost = New System.Windows.Forms.ComboBox
        Me.lblBoost = New System.Windows.Forms.Label
        Me.lblConfigFeedPressUnit = New System.Windows.Forms.Label
        Me.txtFeedPress = New System.Windows.Forms.TextBox
        Me.lblFeedPress = New System.Windows.Forms.Label
        Me.btnISDHelp = New System.Windows.Forms.Button
        Me.chkHybrid = New System.Windows.Forms.CheckBox
        Me.cboStageInPass = New System.Windows.Forms.ComboBox
        Me.lblStageInPass = New System.Windows.Forms.Label
        Me.grpPassConfig = New System.Windows.Forms.GroupBox
        Me.lblCalcFeed = New System.Windows.Forms.Label
        Me.lblCalcRecovery = New System.Windows.Forms.Label
        Me.lblCalcPerm = New System.Windows.Forms.Label
        Me.lblPermFluxUnit = New System.Windows.Forms.Label
        Me.lblCfgFeedFlowUnit = New System.Windows.Forms.Label
        Me.lblCfgRecUnit = New System.Windows.Forms.Label
        Me.lblCfgPermFlowUnit = New System.Windows.Forms.Label
        Me.grpRecir = New System.Windows.Forms.GroupBox
        Me.lblRecirc2 = New System.Windows.Forms.Label
        Me.lblBlend = New System.Windows.Forms.Label
        Me.lblRecirc1 = New System.Windows.Forms.Label
        Me.btnSetMaxPassRecycle = New System.Windows.Forms.Button
        Me.lblPass2ConcFlowUnit = New System.Windows.Forms.Label
        Me.lblPass1ConcFlowUnit = New System.Windows.Forms.Label
        Me.lblBlendPermFlowUnit = New System.Windows.Forms.Label
        Me.txtPass2ConcFlow = New System.Windows.Forms.TextBox
        Me.txtPass1ConcFlow = New System.Windows.Forms.TextBox
        Me.txtBlendPermFlow = New System.Windows.Forms.TextBox
        Me.chkRecirc2 = New System.Windows.Forms.CheckBox
        Me.chkRecirc1 = New System.Windows.Forms.CheckBox
        Me.chkBlendPerm = New System.Windows.Forms.CheckBox
        Me.txtConfigPermFlux = New System.Windows.Forms.TextBox
        Me.txtConfigFeedFlow = New System.Windows.Forms.TextBox
        Me.txtConfigRecovery = New System.Windows.Forms.TextBox
        Me.txtConfigPermFlow = New System.Windows.Forms.TextBox
        Me.lblCfgPermFlux = New System.Windows.Forms.Label
        Me.lblCfgRecovery = New System.Windows.Forms.Label
        Me.lblCfgFeedFlow = New System.Windows.Forms.Label
        Me.lblCfgPermFlow = New System.Windows.Forms.Label
        Me.lblOpTempUnit = New System.Windows.Forms.Label
        Me.txtOpTemp = New System.Windows.Forms.TextBox
        Me.txtFoulingFactor = New System.Windows.Forms.TextBox
        Me.udStagesInPass = New System.Windows.Forms.NumericUpDown
        Me.lblOpTemp = New System.Windows.Forms.Label
        Me.lblFF = New System.Windows.Forms.Label
        Me.lblStages = New System.Windows.Forms.Label
        Me.txtPctDegas = New System.Windows.Forms.TextBox
        Me.rbCO2Press = New System.Windows.Forms.RadioButton
        Me.rbPctCarbonRem = New System.Windows.Forms.RadioButton
        Me.rbNoDegas = New System.Windows.Forms.RadioButton
        Me.txtAdjPh = New System.Windows.Forms.TextBox
        Me.cboDosingChem = New System.Windows.Forms.ComboBox
        Me.lblAdjPh = New System.Windows.Forms.Label
        Me.lblDosingChem = New System.Windows.Forms.Label
        Me.grpCP = New System.Windows.Forms.GroupBox
        Me.rbCurrentPass2 = New System.Windows.Forms.RadioButton
        Me.rbCurrentPass1 = New System.Windows.Forms.RadioButton
        Me.grpNoPasses = New System.Windows.Forms.GroupBox
        Me.rb2Pass = New System.Windows.Forms.RadioButton
        Me.rb1Pass = New System.Windows.Forms.RadioButton
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.FpSpread1 = New FarPoint.Win.Spread.FpSpread
        Me.FpSpread1_Sheet1 = New FarPoint.Win.Spread.SheetView
        Me.lblPB2 = New System.Windows.Forms.Label
        Me.pbSpread = New System.Windows.Forms.ProgressBar
        Me.btnEvaHelp = New System.Windows.Forms.Button
        Me.grpUnitsSet = New System.Windows.Forms.GroupBox
        Me.rbEnglish = New System.Windows.Forms.RadioButton
        Me.rbMetric = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblGray = New System.Windows.Forms.Label
        Me.btnCopy = New System.Windows.Forms.Button
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNewProject = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenProject = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCloseProject = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveProject = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSpecialElements = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBatch = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDatabase = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFilesAndFolders = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUserData = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEngineConstants = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuZentaVikWeb = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpForm = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUnits = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuWelcomeScreen = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblSysPermFlow = New System.Windows.Forms.Label
        Me.lblSysPermFlowData = New System.Windows.Forms.Label
        Me.lblSysFeedFlow = New System.Windows.Forms.Label
        Me.lblSysFeedFlowData = New System.Windows.Forms.Label
        Me.lblSysRecoveryData = New System.Windows.Forms.Label
        Me.lblSysRecovery = New System.Windows.Forms.Label
        Me.rbCase1 = New System.Windows.Forms.RadioButton
        Me.rbCase2 = New System.Windows.Forms.RadioButton
        Me.rbCase3 = New System.Windows.Forms.RadioButton
        Me.rbCase4 = New System.Windows.Forms.RadioButton
        Me.rbCase5 = New System.Windows.Forms.RadioButton
        Me.rbCase6 = New System.Windows.Forms.RadioButton
        Me.rbCase7 = New System.Windows.Forms.RadioButton
        Me.rbCase8 = New System.Windows.Forms.RadioButton
        Me.rbCase9 = New System.Windows.Forms.RadioButton
        Me.CaseBar = New System.Windows.Forms.TrackBar
        Me.lblCase2 = New System.Windows.Forms.Label
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.grpPref.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpProjCases.SuspendLayout()
        Me.grpProjInfo.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpChargeBal.SuspendLayout()
        Me.grpFeedParam.SuspendLayout()
        CType(Me.TDBGridIons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udFeedStreams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.grpLeakage.SuspendLayout()
        Me.grpUserAdj.SuspendLayout()
        Me.grpRecTemp.SuspendLayout()
        CType(Me.TDBGridScaling, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpScaling.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.grpCfg.SuspendLayout()
        Me.grpStageConfig.SuspendLayout()
        Me.grpPassConfig.SuspendLayout()
        Me.grpRecir.SuspendLayout()
        CType(Me.udStagesInPass, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCP.SuspendLayout()
        Me.grpNoPasses.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.FpSpread1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FpSpread1_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpUnitsSet.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.CaseBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grpPref)
        Me.TabPage1.Controls.Add(Me.grpProjCases)
        Me.TabPage1.Controls.Add(Me.grpProjInfo)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grpPref
        '
        Me.grpPref.Controls.Add(Me.chkSmallComm)
        Me.grpPref.Controls.Add(Me.picLogo)
        Me.grpPref.Controls.Add(Me.lblDefaultDir)
        Me.grpPref.Controls.Add(Me.cboTempUnit)
        Me.grpPref.Controls.Add(Me.cboUnits)
        Me.grpPref.Controls.Add(Me.cboBalChem)
        Me.grpPref.Controls.Add(Me.txtCompany)
        Me.grpPref.Controls.Add(Me.txtName)
        Me.grpPref.Controls.Add(Me.lblDefaultFolder)
        Me.grpPref.Controls.Add(Me.lblTempUnit)
        Me.grpPref.Controls.Add(Me.lblUnits)
        Me.grpPref.Controls.Add(Me.lblBalanceChem)
        Me.grpPref.Controls.Add(Me.lblCompanyName)
        Me.grpPref.Controls.Add(Me.lblAnalysisBy)
        resources.ApplyResources(Me.grpPref, "grpPref")
        Me.grpPref.Name = "grpPref"
        Me.grpPref.TabStop = False
        '
        'chkSmallComm
        '
        resources.ApplyResources(Me.chkSmallComm, "chkSmallComm")
        Me.chkSmallComm.Name = "chkSmallComm"
        Me.chkSmallComm.UseVisualStyleBackColor = True
        '
        'picLogo
        '
        resources.ApplyResources(Me.picLogo, "picLogo")
        Me.picLogo.Name = "picLogo"
        Me.picLogo.TabStop = False
        '
        'lblDefaultDir
        '
        resources.ApplyResources(Me.lblDefaultDir, "lblDefaultDir")
        Me.lblDefaultDir.Name = "lblDefaultDir"
        '
        'cboTempUnit
        '
        Me.cboTempUnit.FormattingEnabled = True
        Me.cboTempUnit.Items.AddRange(New Object() {resources.GetString("cboTempUnit.Items"), resources.GetString("cboTempUnit.Items1")})
        resources.ApplyResources(Me.cboTempUnit, "cboTempUnit")
        Me.cboTempUnit.Name = "cboTempUnit"
        '
        'cboUnits
        '
        Me.cboUnits.FormattingEnabled = True
        resources.ApplyResources(Me.cboUnits, "cboUnits")
        Me.cboUnits.Name = "cboUnits"
        '
        'cboBalChem
        '
        Me.cboBalChem.FormattingEnabled = True
        Me.cboBalChem.Items.AddRange(New Object() {resources.GetString("cboBalChem.Items"), resources.GetString("cboBalChem.Items1"), resources.GetString("cboBalChem.Items2")})
        resources.ApplyResources(Me.cboBalChem, "cboBalChem")
        Me.cboBalChem.Name = "cboBalChem"
        '
        'txtCompany
        '
        resources.ApplyResources(Me.txtCompany, "txtCompany")
        Me.txtCompany.Name = "txtCompany"
        '
        'txtName
        '
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        '
        'lblDefaultFolder
        '
        resources.ApplyResources(Me.lblDefaultFolder, "lblDefaultFolder")
        Me.lblDefaultFolder.Name = "lblDefaultFolder"
        '
        'lblTempUnit
        '
        resources.ApplyResources(Me.lblTempUnit, "lblTempUnit")
        Me.lblTempUnit.Name = "lblTempUnit"
        '
        'lblUnits
        '
        resources.ApplyResources(Me.lblUnits, "lblUnits")
        Me.lblUnits.Name = "lblUnits"
        '
        'lblBalanceChem
        '
        resources.ApplyResources(Me.lblBalanceChem, "lblBalanceChem")
        Me.lblBalanceChem.Name = "lblBalanceChem"
        '
        'lblCompanyName
        '
        resources.ApplyResources(Me.lblCompanyName, "lblCompanyName")
        Me.lblCompanyName.Name = "lblCompanyName"
        '
        'lblAnalysisBy
        '
        resources.ApplyResources(Me.lblAnalysisBy, "lblAnalysisBy")
        Me.lblAnalysisBy.Name = "lblAnalysisBy"
        '
        'grpProjCases
        '
        Me.grpProjCases.Controls.Add(Me.btnManage)
        Me.grpProjCases.Controls.Add(Me.cboCase)
        Me.grpProjCases.Controls.Add(Me.lblPdUnit)
        Me.grpProjCases.Controls.Add(Me.txtPD)
        Me.grpProjCases.Controls.Add(Me.lblPD)
        Me.grpProjCases.Controls.Add(Me.btnDeleteCase)
        Me.grpProjCases.Controls.Add(Me.btnAddCase)
        Me.grpProjCases.Controls.Add(Me.lblCase)
        Me.grpProjCases.Controls.Add(Me.lblCaseNotes)
        Me.grpProjCases.Controls.Add(Me.txtDesignNotes)
        resources.ApplyResources(Me.grpProjCases, "grpProjCases")
        Me.grpProjCases.Name = "grpProjCases"
        Me.grpProjCases.TabStop = False
        '
        'btnManage
        '
        resources.ApplyResources(Me.btnManage, "btnManage")
        Me.btnManage.Name = "btnManage"
        Me.btnManage.UseVisualStyleBackColor = True
        '
        'cboCase
        '
        Me.cboCase.FormattingEnabled = True
        Me.cboCase.Items.AddRange(New Object() {resources.GetString("cboCase.Items")})
        resources.ApplyResources(Me.cboCase, "cboCase")
        Me.cboCase.Name = "cboCase"
        '
        'lblPdUnit
        '
        resources.ApplyResources(Me.lblPdUnit, "lblPdUnit")
        Me.lblPdUnit.Name = "lblPdUnit"
        '
        'txtPD
        '
        resources.ApplyResources(Me.txtPD, "txtPD")
        Me.txtPD.Name = "txtPD"
        '
        'lblPD
        '
        resources.ApplyResources(Me.lblPD, "lblPD")
        Me.lblPD.Name = "lblPD"
        '
        'btnDeleteCase
        '
        resources.ApplyResources(Me.btnDeleteCase, "btnDeleteCase")
        Me.btnDeleteCase.Name = "btnDeleteCase"
        Me.btnDeleteCase.UseVisualStyleBackColor = True
        '
        'btnAddCase
        '
        resources.ApplyResources(Me.btnAddCase, "btnAddCase")
        Me.btnAddCase.Name = "btnAddCase"
        Me.btnAddCase.UseVisualStyleBackColor = True
        '
        'lblCase
        '
        resources.ApplyResources(Me.lblCase, "lblCase")
        Me.lblCase.Name = "lblCase"
        '
        'lblCaseNotes
        '
        resources.ApplyResources(Me.lblCaseNotes, "lblCaseNotes")
        Me.lblCaseNotes.Name = "lblCaseNotes"
        '
        'txtDesignNotes
        '
        resources.ApplyResources(Me.txtDesignNotes, "txtDesignNotes")
        Me.txtDesignNotes.Name = "txtDesignNotes"
        '
        'grpProjInfo
        '
        Me.grpProjInfo.Controls.Add(Me.lblInvalidChar)
        Me.grpProjInfo.Controls.Add(Me.lblProjNotes)
        Me.grpProjInfo.Controls.Add(Me.lblProjName)
        Me.grpProjInfo.Controls.Add(Me.txtProjectName)
        Me.grpProjInfo.Controls.Add(Me.txtProjectInfo)
        resources.ApplyResources(Me.grpProjInfo, "grpProjInfo")
        Me.grpProjInfo.Name = "grpProjInfo"
        Me.grpProjInfo.TabStop = False
        '
        'lblInvalidChar
        '
        resources.ApplyResources(Me.lblInvalidChar, "lblInvalidChar")
        Me.lblInvalidChar.ForeColor = System.Drawing.Color.Red
        Me.lblInvalidChar.Name = "lblInvalidChar"
        '
        'lblProjNotes
        '
        resources.ApplyResources(Me.lblProjNotes, "lblProjNotes")
        Me.lblProjNotes.Name = "lblProjNotes"
        '
        'lblProjName
        '
        resources.ApplyResources(Me.lblProjName, "lblProjName")
        Me.lblProjName.Name = "lblProjName"
        '
        'txtProjectName
        '
        resources.ApplyResources(Me.txtProjectName, "txtProjectName")
        Me.txtProjectName.Name = "txtProjectName"
        '
        'txtProjectInfo
        '
        resources.ApplyResources(Me.txtProjectInfo, "txtProjectInfo")
        Me.txtProjectInfo.Name = "txtProjectInfo"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblSysTempUnit)
        Me.TabPage2.Controls.Add(Me.grpChargeBal)
        Me.TabPage2.Controls.Add(Me.grpFeedParam)
        Me.TabPage2.Controls.Add(Me.lblTDSUnit)
        Me.TabPage2.Controls.Add(Me.txtFeedTDS)
        Me.TabPage2.Controls.Add(Me.lblTDS)
        Me.TabPage2.Controls.Add(Me.chkEnterSolutes)
        Me.TabPage2.Controls.Add(Me.btnOpenWaterProfileLibrary)
        Me.TabPage2.Controls.Add(Me.btnSaveWaterProfile)
        Me.TabPage2.Controls.Add(Me.lblMsg)
        Me.TabPage2.Controls.Add(Me.lblSystemPh)
        Me.TabPage2.Controls.Add(Me.lblSystemTemp)
        Me.TabPage2.Controls.Add(Me.lblSysPh)
        Me.TabPage2.Controls.Add(Me.lblSysTemp)
        Me.TabPage2.Controls.Add(Me.TDBGridIons)
        Me.TabPage2.Controls.Add(Me.udFeedStreams)
        Me.TabPage2.Controls.Add(Me.cboFeedNo)
        Me.TabPage2.Controls.Add(Me.lblFeedPctUnit)
        Me.TabPage2.Controls.Add(Me.txtFeedPct)
        Me.TabPage2.Controls.Add(Me.lblNFS)
        Me.TabPage2.Controls.Add(Me.lblFNo)
        Me.TabPage2.Controls.Add(Me.lblFeedPct)
        Me.TabPage2.Controls.Add(Me.cboWater)
        Me.TabPage2.Controls.Add(Me.lblWaterType)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblSysTempUnit
        '
        resources.ApplyResources(Me.lblSysTempUnit, "lblSysTempUnit")
        Me.lblSysTempUnit.Name = "lblSysTempUnit"
        '
        'grpChargeBal
        '
        Me.grpChargeBal.Controls.Add(Me.lblBalanceVal)
        Me.grpChargeBal.Controls.Add(Me.lblAnionsVal)
        Me.grpChargeBal.Controls.Add(Me.lblCationsVal)
        Me.grpChargeBal.Controls.Add(Me.lblBalance)
        Me.grpChargeBal.Controls.Add(Me.lblAnions)
        Me.grpChargeBal.Controls.Add(Me.lblCations)
        Me.grpChargeBal.Controls.Add(Me.btnAdjBoth)
        Me.grpChargeBal.Controls.Add(Me.btnAdjAnions)
        Me.grpChargeBal.Controls.Add(Me.btnAdjCations)
        Me.grpChargeBal.Controls.Add(Me.btnAdjCaOrSO4)
        Me.grpChargeBal.Controls.Add(Me.btnAdjNaOrCl)
        resources.ApplyResources(Me.grpChargeBal, "grpChargeBal")
        Me.grpChargeBal.Name = "grpChargeBal"
        Me.grpChargeBal.TabStop = False
        '
        'lblBalanceVal
        '
        resources.ApplyResources(Me.lblBalanceVal, "lblBalanceVal")
        Me.lblBalanceVal.Name = "lblBalanceVal"
        '
        'lblAnionsVal
        '
        resources.ApplyResources(Me.lblAnionsVal, "lblAnionsVal")
        Me.lblAnionsVal.Name = "lblAnionsVal"
        '
        'lblCationsVal
        '
        resources.ApplyResources(Me.lblCationsVal, "lblCationsVal")
        Me.lblCationsVal.Name = "lblCationsVal"
        '
        'lblBalance
        '
        resources.ApplyResources(Me.lblBalance, "lblBalance")
        Me.lblBalance.Name = "lblBalance"
        '
        'lblAnions
        '
        resources.ApplyResources(Me.lblAnions, "lblAnions")
        Me.lblAnions.Name = "lblAnions"
        '
        'lblCations
        '
        resources.ApplyResources(Me.lblCations, "lblCations")
        Me.lblCations.Name = "lblCations"
        '
        'btnAdjBoth
        '
        resources.ApplyResources(Me.btnAdjBoth, "btnAdjBoth")
        Me.btnAdjBoth.Name = "btnAdjBoth"
        Me.btnAdjBoth.UseVisualStyleBackColor = True
        '
        'btnAdjAnions
        '
        resources.ApplyResources(Me.btnAdjAnions, "btnAdjAnions")
        Me.btnAdjAnions.Name = "btnAdjAnions"
        Me.btnAdjAnions.UseVisualStyleBackColor = True
        '
        'btnAdjCations
        '
        resources.ApplyResources(Me.btnAdjCations, "btnAdjCations")
        Me.btnAdjCations.Name = "btnAdjCations"
        Me.btnAdjCations.UseVisualStyleBackColor = True
        '
        'btnAdjCaOrSO4
        '
        resources.ApplyResources(Me.btnAdjCaOrSO4, "btnAdjCaOrSO4")
        Me.btnAdjCaOrSO4.Name = "btnAdjCaOrSO4"
        Me.btnAdjCaOrSO4.UseVisualStyleBackColor = True
        '
        'btnAdjNaOrCl
        '
        resources.ApplyResources(Me.btnAdjNaOrCl, "btnAdjNaOrCl")
        Me.btnAdjNaOrCl.Name = "btnAdjNaOrCl"
        Me.btnAdjNaOrCl.UseVisualStyleBackColor = True
        '
        'grpFeedParam
        '
        Me.grpFeedParam.Controls.Add(Me.lblHysTemp)
        Me.grpFeedParam.Controls.Add(Me.txtFeedPh)
        Me.grpFeedParam.Controls.Add(Me.lblFeedPh)
        Me.grpFeedParam.Controls.Add(Me.lblFeedFlowUnit)
        Me.grpFeedParam.Controls.Add(Me.txtFeedFlow)
        Me.grpFeedParam.Controls.Add(Me.lblFeedFlow)
        Me.grpFeedParam.Controls.Add(Me.btnHysteresis)
        Me.grpFeedParam.Controls.Add(Me.lblFeedTempUnit)
        Me.grpFeedParam.Controls.Add(Me.txtFeedTemp)
        Me.grpFeedParam.Controls.Add(Me.lblFeedTemp)
        resources.ApplyResources(Me.grpFeedParam, "grpFeedParam")
        Me.grpFeedParam.Name = "grpFeedParam"
        Me.grpFeedParam.TabStop = False
        '
        'lblHysTemp
        '
        resources.ApplyResources(Me.lblHysTemp, "lblHysTemp")
        Me.lblHysTemp.Name = "lblHysTemp"
        '
        'txtFeedPh
        '
        resources.ApplyResources(Me.txtFeedPh, "txtFeedPh")
        Me.txtFeedPh.Name = "txtFeedPh"
        '
        'lblFeedPh
        '
        resources.ApplyResources(Me.lblFeedPh, "lblFeedPh")
        Me.lblFeedPh.Name = "lblFeedPh"
        '
        'lblFeedFlowUnit
        '
        resources.ApplyResources(Me.lblFeedFlowUnit, "lblFeedFlowUnit")
        Me.lblFeedFlowUnit.Name = "lblFeedFlowUnit"
        '
        'txtFeedFlow
        '
        resources.ApplyResources(Me.txtFeedFlow, "txtFeedFlow")
        Me.txtFeedFlow.Name = "txtFeedFlow"
        Me.txtFeedFlow.ReadOnly = True
        '
        'lblFeedFlow
        '
        resources.ApplyResources(Me.lblFeedFlow, "lblFeedFlow")
        Me.lblFeedFlow.Name = "lblFeedFlow"
        '
        'btnHysteresis
        '
        resources.ApplyResources(Me.btnHysteresis, "btnHysteresis")
        Me.btnHysteresis.Name = "btnHysteresis"
        Me.btnHysteresis.UseVisualStyleBackColor = True
        '
        'lblFeedTempUnit
        '
        resources.ApplyResources(Me.lblFeedTempUnit, "lblFeedTempUnit")
        Me.lblFeedTempUnit.Name = "lblFeedTempUnit"
        '
        'txtFeedTemp
        '
        resources.ApplyResources(Me.txtFeedTemp, "txtFeedTemp")
        Me.txtFeedTemp.Name = "txtFeedTemp"
        '
        'lblFeedTemp
        '
        resources.ApplyResources(Me.lblFeedTemp, "lblFeedTemp")
        Me.lblFeedTemp.Name = "lblFeedTemp"
        '
        'lblTDSUnit
        '
        resources.ApplyResources(Me.lblTDSUnit, "lblTDSUnit")
        Me.lblTDSUnit.Name = "lblTDSUnit"
        '
        'txtFeedTDS
        '
        resources.ApplyResources(Me.txtFeedTDS, "txtFeedTDS")
        Me.txtFeedTDS.Name = "txtFeedTDS"
        '
        'lblTDS
        '
        resources.ApplyResources(Me.lblTDS, "lblTDS")
        Me.lblTDS.Name = "lblTDS"
        '
        'chkEnterSolutes
        '
        resources.ApplyResources(Me.chkEnterSolutes, "chkEnterSolutes")
        Me.chkEnterSolutes.Name = "chkEnterSolutes"
        Me.chkEnterSolutes.UseVisualStyleBackColor = True
        '
        'btnOpenWaterProfileLibrary
        '
        resources.ApplyResources(Me.btnOpenWaterProfileLibrary, "btnOpenWaterProfileLibrary")
        Me.btnOpenWaterProfileLibrary.Name = "btnOpenWaterProfileLibrary"
        Me.btnOpenWaterProfileLibrary.UseVisualStyleBackColor = True
        '
        'btnSaveWaterProfile
        '
        resources.ApplyResources(Me.btnSaveWaterProfile, "btnSaveWaterProfile")
        Me.btnSaveWaterProfile.Name = "btnSaveWaterProfile"
        Me.btnSaveWaterProfile.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        resources.ApplyResources(Me.lblMsg, "lblMsg")
        Me.lblMsg.Name = "lblMsg"
        '
        'lblSystemPh
        '
        resources.ApplyResources(Me.lblSystemPh, "lblSystemPh")
        Me.lblSystemPh.Name = "lblSystemPh"
        '
        'lblSystemTemp
        '
        resources.ApplyResources(Me.lblSystemTemp, "lblSystemTemp")
        Me.lblSystemTemp.Name = "lblSystemTemp"
        '
        'lblSysPh
        '
        resources.ApplyResources(Me.lblSysPh, "lblSysPh")
        Me.lblSysPh.Name = "lblSysPh"
        '
        'lblSysTemp
        '
        resources.ApplyResources(Me.lblSysTemp, "lblSysTemp")
        Me.lblSysTemp.Name = "lblSysTemp"
        '
        'TDBGridIons
        '
        resources.ApplyResources(Me.TDBGridIons, "TDBGridIons")
        Me.TDBGridIons.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TDBGridIons.CaptionStyle = Style1
        Me.TDBGridIons.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.TDBGridIons.EditorStyle = Style34
        Me.TDBGridIons.EvenRowStyle = Style2
        Me.TDBGridIons.FilterBarStyle = Style3
        Me.TDBGridIons.FooterStyle = Style4
        Me.TDBGridIons.GroupStyle = Style5
        Me.TDBGridIons.HeadingStyle = Style6
        Me.TDBGridIons.HighLightRowStyle = Style7
        Me.TDBGridIons.Images.Add(CType(resources.GetObject("TDBGridIons.Images"), System.Drawing.Image))
        Me.TDBGridIons.InactiveStyle = Style8
        Me.TDBGridIons.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.TDBGridIons.Name = "TDBGridIons"
        Me.TDBGridIons.OddRowStyle = Style9
        Me.TDBGridIons.PreviewInfo.AllowSizing = CType(resources.GetObject("TDBGridIons.PreviewInfo.AllowSizing"), Boolean)
        Me.TDBGridIons.PreviewInfo.Caption = resources.GetString("TDBGridIons.PreviewInfo.Caption")
        Me.TDBGridIons.PreviewInfo.Location = CType(resources.GetObject("TDBGridIons.PreviewInfo.Location"), System.Drawing.Point)
        Me.TDBGridIons.PreviewInfo.Size = CType(resources.GetObject("TDBGridIons.PreviewInfo.Size"), System.Drawing.Size)
        Me.TDBGridIons.PreviewInfo.ToolBars = CType(resources.GetObject("TDBGridIons.PreviewInfo.ToolBars"), Boolean)
        Me.TDBGridIons.PreviewInfo.ZoomFactor = CType(resources.GetObject("TDBGridIons.PreviewInfo.ZoomFactor"), Double)
        Me.TDBGridIons.PrintInfo.MaxRowHeight = CType(resources.GetObject("TDBGridIons.PrintInfo.MaxRowHeight"), Integer)
        Me.TDBGridIons.PrintInfo.PageFooter = resources.GetString("TDBGridIons.PrintInfo.PageFooter")
        Me.TDBGridIons.PrintInfo.PageFooterHeight = CType(resources.GetObject("TDBGridIons.PrintInfo.PageFooterHeight"), Integer)
        Me.TDBGridIons.PrintInfo.PageHeader = resources.GetString("TDBGridIons.PrintInfo.PageHeader")
        Me.TDBGridIons.PrintInfo.PageHeaderHeight = CType(resources.GetObject("TDBGridIons.PrintInfo.PageHeaderHeight"), Integer)
        Me.TDBGridIons.PrintInfo.PageSettings = CType(resources.GetObject("TDBGridIons.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.TDBGridIons.PrintInfo.ProgressCaption = resources.GetString("TDBGridIons.PrintInfo.ProgressCaption")
        Me.TDBGridIons.PrintInfo.RepeatColumnHeaders = CType(resources.GetObject("TDBGridIons.PrintInfo.RepeatColumnHeaders"), Boolean)
        Me.TDBGridIons.PrintInfo.ShowOptionsDialog = CType(resources.GetObject("TDBGridIons.PrintInfo.ShowOptionsDialog"), Boolean)
        Me.TDBGridIons.PrintInfo.ShowProgressForm = CType(resources.GetObject("TDBGridIons.PrintInfo.ShowProgressForm"), Boolean)
        Me.TDBGridIons.PrintInfo.ShowSelection = CType(resources.GetObject("TDBGridIons.PrintInfo.ShowSelection"), Boolean)
        Me.TDBGridIons.PrintInfo.UseGridColors = CType(resources.GetObject("TDBGridIons.PrintInfo.UseGridColors"), Boolean)
        Me.TDBGridIons.RecordSelectorStyle = Style10
        Me.TDBGridIons.RowDivider.Color = CType(resources.GetObject("resource.Color"), System.Drawing.Color)
        Me.TDBGridIons.RowDivider.Style = CType(resources.GetObject("resource.Style"), C1.Win.C1TrueDBGrid.LineStyleEnum)
        Me.TDBGridIons.SelectedStyle = Style11
        Me.TDBGridIons.Style = Style12
        '
        'udFeedStreams
        '
        resources.ApplyResources(Me.udFeedStreams, "udFeedStreams")
        Me.udFeedStreams.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.udFeedStreams.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udFeedStreams.Name = "udFeedStreams"
        Me.udFeedStreams.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboFeedNo
        '
        Me.cboFeedNo.FormattingEnabled = True
        resources.ApplyResources(Me.cboFeedNo, "cboFeedNo")
        Me.cboFeedNo.Name = "cboFeedNo"
        '
        'lblFeedPctUnit
        '
        resources.ApplyResources(Me.lblFeedPctUnit, "lblFeedPctUnit")
        Me.lblFeedPctUnit.Name = "lblFeedPctUnit"
        '
        'txtFeedPct
        '
        resources.ApplyResources(Me.txtFeedPct, "txtFeedPct")
        Me.txtFeedPct.Name = "txtFeedPct"
        '
        'lblNFS
        '
        resources.ApplyResources(Me.lblNFS, "lblNFS")
        Me.lblNFS.Name = "lblNFS"
        '
        'lblFNo
        '
        resources.ApplyResources(Me.lblFNo, "lblFNo")
        Me.lblFNo.Name = "lblFNo"
        '
        'lblFeedPct
        '
        resources.ApplyResources(Me.lblFeedPct, "lblFeedPct")
        Me.lblFeedPct.Name = "lblFeedPct"
        '
        'cboWater
        '
        Me.cboWater.FormattingEnabled = True
        resources.ApplyResources(Me.cboWater, "cboWater")
        Me.cboWater.Name = "cboWater"
        '
        'lblWaterType
        '
        resources.ApplyResources(Me.lblWaterType, "lblWaterType")
        Me.lblWaterType.Name = "lblWaterType"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.grpLeakage)
        Me.TabPage3.Controls.Add(Me.grpUserAdj)
        Me.TabPage3.Controls.Add(Me.grpRecTemp)
        Me.TabPage3.Controls.Add(Me.lblScalingInfo)
        Me.TabPage3.Controls.Add(Me.TDBGridScaling)
        Me.TabPage3.Controls.Add(Me.grpScaling)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'grpLeakage
        '
        Me.grpLeakage.Controls.Add(Me.lblMgLeakUnit)
        Me.grpLeakage.Controls.Add(Me.lblCaLeakUnit)
        Me.grpLeakage.Controls.Add(Me.lblMgLeak)
        Me.grpLeakage.Controls.Add(Me.lblCaLeak)
        Me.grpLeakage.Controls.Add(Me.txtMgLeak)
        Me.grpLeakage.Controls.Add(Me.txtCaLeak)
        resources.ApplyResources(Me.grpLeakage, "grpLeakage")
        Me.grpLeakage.Name = "grpLeakage"
        Me.grpLeakage.TabStop = False
        '
        'lblMgLeakUnit
        '
        resources.ApplyResources(Me.lblMgLeakUnit, "lblMgLeakUnit")
        Me.lblMgLeakUnit.Name = "lblMgLeakUnit"
        '
        'lblCaLeakUnit
        '
        resources.ApplyResources(Me.lblCaLeakUnit, "lblCaLeakUnit")
        Me.lblCaLeakUnit.Name = "lblCaLeakUnit"
        '
        'lblMgLeak
        '
        resources.ApplyResources(Me.lblMgLeak, "lblMgLeak")
        Me.lblMgLeak.Name = "lblMgLeak"
        '
        'lblCaLeak
        '
        resources.ApplyResources(Me.lblCaLeak, "lblCaLeak")
        Me.lblCaLeak.Name = "lblCaLeak"
        '
        'txtMgLeak
        '
        resources.ApplyResources(Me.txtMgLeak, "txtMgLeak")
        Me.txtMgLeak.Name = "txtMgLeak"
        '
        'txtCaLeak
        '
        resources.ApplyResources(Me.txtCaLeak, "txtCaLeak")
        Me.txtCaLeak.Name = "txtCaLeak"
        '
        'grpUserAdj
        '
        Me.grpUserAdj.Controls.Add(Me.btnCalScaleConc)
        Me.grpUserAdj.Controls.Add(Me.btnCalScalePh)
        Me.grpUserAdj.Controls.Add(Me.lblScalingConc)
        Me.grpUserAdj.Controls.Add(Me.txtScaleConc)
        Me.grpUserAdj.Controls.Add(Me.txtScalePh)
        Me.grpUserAdj.Controls.Add(Me.lblScalingPh)
        Me.grpUserAdj.Controls.Add(Me.cboScalingDosingChem)
        Me.grpUserAdj.Controls.Add(Me.lblScalingDosingChem)
        resources.ApplyResources(Me.grpUserAdj, "grpUserAdj")
        Me.grpUserAdj.Name = "grpUserAdj"
        Me.grpUserAdj.TabStop = False
        '
        'btnCalScaleConc
        '
        resources.ApplyResources(Me.btnCalScaleConc, "btnCalScaleConc")
        Me.btnCalScaleConc.Name = "btnCalScaleConc"
        Me.btnCalScaleConc.UseVisualStyleBackColor = True
        '
        'btnCalScalePh
        '
        resources.ApplyResources(Me.btnCalScalePh, "btnCalScalePh")
        Me.btnCalScalePh.Name = "btnCalScalePh"
        Me.btnCalScalePh.UseVisualStyleBackColor = True
        '
        'lblScalingConc
        '
        resources.ApplyResources(Me.lblScalingConc, "lblScalingConc")
        Me.lblScalingConc.Name = "lblScalingConc"
        '
        'txtScaleConc
        '
        resources.ApplyResources(Me.txtScaleConc, "txtScaleConc")
        Me.txtScaleConc.Name = "txtScaleConc"
        '
        'txtScalePh
        '
        resources.ApplyResources(Me.txtScalePh, "txtScalePh")
        Me.txtScalePh.Name = "txtScalePh"
        '
        'lblScalingPh
        '
        resources.ApplyResources(Me.lblScalingPh, "lblScalingPh")
        Me.lblScalingPh.Name = "lblScalingPh"
        '
        'cboScalingDosingChem
        '
        Me.cboScalingDosingChem.FormattingEnabled = True
        resources.ApplyResources(Me.cboScalingDosingChem, "cboScalingDosingChem")
        Me.cboScalingDosingChem.Name = "cboScalingDosingChem"
        '
        'lblScalingDosingChem
        '
        resources.ApplyResources(Me.lblScalingDosingChem, "lblScalingDosingChem")
        Me.lblScalingDosingChem.Name = "lblScalingDosingChem"
        '
        'grpRecTemp
        '
        Me.grpRecTemp.Controls.Add(Me.lblScalingTempUnit)
        Me.grpRecTemp.Controls.Add(Me.lblRecUnit)
        Me.grpRecTemp.Controls.Add(Me.txtScalingTemp)
        Me.grpRecTemp.Controls.Add(Me.txtScalingRecovery)
        Me.grpRecTemp.Controls.Add(Me.rbAdjFeed)
        Me.grpRecTemp.Controls.Add(Me.rbOrigFeed)
        Me.grpRecTemp.Controls.Add(Me.lblTemp)
        Me.grpRecTemp.Controls.Add(Me.lblRec)
        resources.ApplyResources(Me.grpRecTemp, "grpRecTemp")
        Me.grpRecTemp.Name = "grpRecTemp"
        Me.grpRecTemp.TabStop = False
        '
        'lblScalingTempUnit
        '
        resources.ApplyResources(Me.lblScalingTempUnit, "lblScalingTempUnit")
        Me.lblScalingTempUnit.Name = "lblScalingTempUnit"
        '
        'lblRecUnit
        '
        resources.ApplyResources(Me.lblRecUnit, "lblRecUnit")
        Me.lblRecUnit.Name = "lblRecUnit"
        '
        'txtScalingTemp
        '
        resources.ApplyResources(Me.txtScalingTemp, "txtScalingTemp")
        Me.txtScalingTemp.Name = "txtScalingTemp"
        '
        'txtScalingRecovery
        '
        resources.ApplyResources(Me.txtScalingRecovery, "txtScalingRecovery")
        Me.txtScalingRecovery.Name = "txtScalingRecovery"
        '
        'rbAdjFeed
        '
        resources.ApplyResources(Me.rbAdjFeed, "rbAdjFeed")
        Me.rbAdjFeed.Name = "rbAdjFeed"
        Me.rbAdjFeed.TabStop = True
        Me.rbAdjFeed.UseVisualStyleBackColor = True
        '
        'rbOrigFeed
        '
        resources.ApplyResources(Me.rbOrigFeed, "rbOrigFeed")
        Me.rbOrigFeed.Name = "rbOrigFeed"
        Me.rbOrigFeed.TabStop = True
        Me.rbOrigFeed.UseVisualStyleBackColor = True
        '
        'lblTemp
        '
        resources.ApplyResources(Me.lblTemp, "lblTemp")
        Me.lblTemp.Name = "lblTemp"
        '
        'lblRec
        '
        resources.ApplyResources(Me.lblRec, "lblRec")
        Me.lblRec.Name = "lblRec"
        '
        'lblScalingInfo
        '
        Me.lblScalingInfo.ForeColor = System.Drawing.Color.Red
        resources.ApplyResources(Me.lblScalingInfo, "lblScalingInfo")
        Me.lblScalingInfo.Name = "lblScalingInfo"
        '
        'TDBGridScaling
        '
        resources.ApplyResources(Me.TDBGridScaling, "TDBGridScaling")
        Me.TDBGridScaling.CaptionStyle = Style13
        Me.TDBGridScaling.EditorStyle = Style14
        Me.TDBGridScaling.EvenRowStyle = Style15
        Me.TDBGridScaling.FilterBarStyle = Style20
        Me.TDBGridScaling.FooterStyle = Style21
        Me.TDBGridScaling.GroupStyle = Style22
        Me.TDBGridScaling.HeadingStyle = Style23
        Me.TDBGridScaling.HighLightRowStyle = Style24
        Me.TDBGridScaling.Images.Add(CType(resources.GetObject("TDBGridScaling.Images"), System.Drawing.Image))
        Me.TDBGridScaling.InactiveStyle = Style25
        Me.TDBGridScaling.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.TDBGridScaling.Name = "TDBGridScaling"
        Me.TDBGridScaling.OddRowStyle = Style26
        Me.TDBGridScaling.PreviewInfo.AllowSizing = CType(resources.GetObject("TDBGridScaling.PreviewInfo.AllowSizing"), Boolean)
        Me.TDBGridScaling.PreviewInfo.Caption = resources.GetString("TDBGridScaling.PreviewInfo.Caption")
        Me.TDBGridScaling.PreviewInfo.Location = CType(resources.GetObject("TDBGridScaling.PreviewInfo.Location"), System.Drawing.Point)
        Me.TDBGridScaling.PreviewInfo.Size = CType(resources.GetObject("TDBGridScaling.PreviewInfo.Size"), System.Drawing.Size)
        Me.TDBGridScaling.PreviewInfo.ToolBars = CType(resources.GetObject("TDBGridScaling.PreviewInfo.ToolBars"), Boolean)
        Me.TDBGridScaling.PreviewInfo.ZoomFactor = CType(resources.GetObject("TDBGridScaling.PreviewInfo.ZoomFactor"), Double)
        Me.TDBGridScaling.PrintInfo.MaxRowHeight = CType(resources.GetObject("TDBGridScaling.PrintInfo.MaxRowHeight"), Integer)
        Me.TDBGridScaling.PrintInfo.PageFooter = resources.GetString("TDBGridScaling.PrintInfo.PageFooter")
        Me.TDBGridScaling.PrintInfo.PageFooterHeight = CType(resources.GetObject("TDBGridScaling.PrintInfo.PageFooterHeight"), Integer)
        Me.TDBGridScaling.PrintInfo.PageHeader = resources.GetString("TDBGridScaling.PrintInfo.PageHeader")
        Me.TDBGridScaling.PrintInfo.PageHeaderHeight = CType(resources.GetObject("TDBGridScaling.PrintInfo.PageHeaderHeight"), Integer)
        Me.TDBGridScaling.PrintInfo.PageSettings = CType(resources.GetObject("TDBGridScaling.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.TDBGridScaling.PrintInfo.ProgressCaption = resources.GetString("TDBGridScaling.PrintInfo.ProgressCaption")
        Me.TDBGridScaling.PrintInfo.RepeatColumnHeaders = CType(resources.GetObject("TDBGridScaling.PrintInfo.RepeatColumnHeaders"), Boolean)
        Me.TDBGridScaling.PrintInfo.ShowOptionsDialog = CType(resources.GetObject("TDBGridScaling.PrintInfo.ShowOptionsDialog"), Boolean)
        Me.TDBGridScaling.PrintInfo.ShowProgressForm = CType(resources.GetObject("TDBGridScaling.PrintInfo.ShowProgressForm"), Boolean)
        Me.TDBGridScaling.PrintInfo.ShowSelection = CType(resources.GetObject("TDBGridScaling.PrintInfo.ShowSelection"), Boolean)
        Me.TDBGridScaling.PrintInfo.UseGridColors = CType(resources.GetObject("TDBGridScaling.PrintInfo.UseGridColors"), Boolean)
        Me.TDBGridScaling.RecordSelectorStyle = Style16
        Me.TDBGridScaling.RowDivider.Color = CType(resources.GetObject("resource.Color1"), System.Drawing.Color)
        Me.TDBGridScaling.RowDivider.Style = CType(resources.GetObject("resource.Style1"), C1.Win.C1TrueDBGrid.LineStyleEnum)
        Me.TDBGridScaling.SelectedStyle = Style17
        Me.TDBGridScaling.Style = Style18
        '
        'grpScaling
        '
        Me.grpScaling.Controls.Add(Me.rbIonExch)
        Me.grpScaling.Controls.Add(Me.rbUserAdjPh)
        Me.grpScaling.Controls.Add(Me.rbNoChem)
        resources.ApplyResources(Me.grpScaling, "grpScaling")
        Me.grpScaling.Name = "grpScaling"
        Me.grpScaling.TabStop = False
        '
        'rbIonExch
        '
        resources.ApplyResources(Me.rbIonExch, "rbIonExch")
        Me.rbIonExch.Name = "rbIonExch"
        Me.rbIonExch.UseVisualStyleBackColor = True
        '
        'rbUserAdjPh
        '
        resources.ApplyResources(Me.rbUserAdjPh, "rbUserAdjPh")
        Me.rbUserAdjPh.Name = "rbUserAdjPh"
        Me.rbUserAdjPh.UseVisualStyleBackColor = True
        '
        'rbNoChem
        '
        resources.ApplyResources(Me.rbNoChem, "rbNoChem")
        Me.rbNoChem.Checked = True
        Me.rbNoChem.Name = "rbNoChem"
        Me.rbNoChem.TabStop = True
        Me.rbNoChem.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.lblCo2Press)
        Me.TabPage4.Controls.Add(Me.lblPctCarbon)
        Me.TabPage4.Controls.Add(Me.lblNoDegas)
        Me.TabPage4.Controls.Add(Me.grpCfg)
        Me.TabPage4.Controls.Add(Me.grpStageConfig)
        Me.TabPage4.Controls.Add(Me.grpPassConfig)
        Me.TabPage4.Controls.Add(Me.txtPctDegas)
        Me.TabPage4.Controls.Add(Me.rbCO2Press)
        Me.TabPage4.Controls.Add(Me.rbPctCarbonRem)
        Me.TabPage4.Controls.Add(Me.rbNoDegas)
        Me.TabPage4.Controls.Add(Me.txtAdjPh)
        Me.TabPage4.Controls.Add(Me.cboDosingChem)
        Me.TabPage4.Controls.Add(Me.lblAdjPh)
        Me.TabPage4.Controls.Add(Me.lblDosingChem)
        Me.TabPage4.Controls.Add(Me.grpCP)
        Me.TabPage4.Controls.Add(Me.grpNoPasses)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'lblCo2Press
        '
        resources.ApplyResources(Me.lblCo2Press, "lblCo2Press")
        Me.lblCo2Press.Name = "lblCo2Press"
        '
        'lblPctCarbon
        '
        resources.ApplyResources(Me.lblPctCarbon, "lblPctCarbon")
        Me.lblPctCarbon.Name = "lblPctCarbon"
        '
        'lblNoDegas
        '
        resources.ApplyResources(Me.lblNoDegas, "lblNoDegas")
        Me.lblNoDegas.Name = "lblNoDegas"
        '
        'grpCfg
        '
        Me.grpCfg.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.grpCfg, "grpCfg")
        Me.grpCfg.Name = "grpCfg"
        Me.grpCfg.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'grpStageConfig
        '
        Me.grpStageConfig.Controls.Add(Me.lblISD)
        Me.grpStageConfig.Controls.Add(Me.lblPumpPct)
        Me.grpStageConfig.Controls.Add(Me.chkUseSameElement)
        Me.grpStageConfig.Controls.Add(Me.btnSpecs)
        Me.grpStageConfig.Controls.Add(Me.cboElements)
        Me.grpStageConfig.Controls.Add(Me.lblProducts)
        Me.grpStageConfig.Controls.Add(Me.lblTotalElementsInStage)
        Me.grpStageConfig.Controls.Add(Me.txtNumElements)
        Me.grpStageConfig.Controls.Add(Me.txtNumPV)
        Me.grpStageConfig.Controls.Add(Me.lblTotalElements)
        Me.grpStageConfig.Controls.Add(Me.lblNumElementsPer)
        Me.grpStageConfig.Controls.Add(Me.lblNumPressVes)
        Me.grpStageConfig.Controls.Add(Me.chkSameBackPressure)
        Me.grpStageConfig.Controls.Add(Me.txtPumpEff)
        Me.grpStageConfig.Controls.Add(Me.lblPumpEff)
        Me.grpStageConfig.Controls.Add(Me.lblBackPressUnit)
        Me.grpStageConfig.Controls.Add(Me.txtBackPress)
        Me.grpStageConfig.Controls.Add(Me.lblBackPress)
        Me.grpStageConfig.Controls.Add(Me.cboBoost)
        Me.grpStageConfig.Controls.Add(Me.lblBoost)
        Me.grpStageConfig.Controls.Add(Me.lblConfigFeedPressUnit)
        Me.grpStageConfig.Controls.Add(Me.txtFeedPress)
        Me.grpStageConfig.Controls.Add(Me.lblFeedPress)
        Me.grpStageConfig.Controls.Add(Me.btnISDHelp)
        Me.grpStageConfig.Controls.Add(Me.chkHybrid)
        Me.grpStageConfig.Controls.Add(Me.cboStageInPass)
        Me.grpStageConfig.Controls.Add(Me.lblStageInPass)
        resources.ApplyResources(Me.grpStageConfig, "grpStageConfig")
        Me.grpStageConfig.Name = "grpStageConfig"
        Me.grpStageConfig.TabStop = False
        '
        'lblISD
        '
        resources.ApplyResources(Me.lblISD, "lblISD")
        Me.lblISD.Name = "lblISD"
        '
        'lblPumpPct
        '
        resources.ApplyResources(Me.lblPumpPct, "lblPumpPct")
        Me.lblPumpPct.Name = "lblPumpPct"
        '
        'chkUseSameElement
        '
        resources.ApplyResources(Me.chkUseSameElement, "chkUseSameElement")
        Me.chkUseSameElement.Checked = True
        Me.chkUseSameElement.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseSameElement.Name = "chkUseSameElement"
        Me.chkUseSameElement.UseVisualStyleBackColor = True
        '
        'btnSpecs
        '
        resources.ApplyResources(Me.btnSpecs, "btnSpecs")
        Me.btnSpecs.Name = "btnSpecs"
        Me.btnSpecs.UseVisualStyleBackColor = True
        '
        'cboElements
        '
        Me.cboElements.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboElements.FormattingEnabled = True
        resources.ApplyResources(Me.cboElements, "cboElements")
        Me.cboElements.Name = "cboElements"
        '
        'lblProducts
        '
        resources.ApplyResources(Me.lblProducts, "lblProducts")
        Me.lblProducts.Name = "lblProducts"
        '
        'lblTotalElementsInStage
        '
        resources.ApplyResources(Me.lblTotalElementsInStage, "lblTotalElementsInStage")
        Me.lblTotalElementsInStage.Name = "lblTotalElementsInStage"
        '
        'txtNumElements
        '
        resources.ApplyResources(Me.txtNumElements, "txtNumElements")
        Me.txtNumElements.Name = "txtNumElements"
        '
        'txtNumPV
        '
        resources.ApplyResources(Me.txtNumPV, "txtNumPV")
        Me.txtNumPV.Name = "txtNumPV"
        '
        'lblTotalElements
        '
        resources.ApplyResources(Me.lblTotalElements, "lblTotalElements")
        Me.lblTotalElements.Name = "lblTotalElements"
        '
        'lblNumElementsPer
        '
        resources.ApplyResources(Me.lblNumElementsPer, "lblNumElementsPer")
        Me.lblNumElementsPer.Name = "lblNumElementsPer"
        '
        'lblNumPressVes
        '
        resources.ApplyResources(Me.lblNumPressVes, "lblNumPressVes")
        Me.lblNumPressVes.Name = "lblNumPressVes"
        '
        'chkSameBackPressure
        '
        resources.ApplyResources(Me.chkSameBackPressure, "chkSameBackPressure")
        Me.chkSameBackPressure.Checked = True
        Me.chkSameBackPressure.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSameBackPressure.Name = "chkSameBackPressure"
        Me.chkSameBackPressure.UseVisualStyleBackColor = True
        '
        'txtPumpEff
        '
        resources.ApplyResources(Me.txtPumpEff, "txtPumpEff")
        Me.txtPumpEff.Name = "txtPumpEff"
        '
        'lblPumpEff
        '
        resources.ApplyResources(Me.lblPumpEff, "lblPumpEff")
        Me.lblPumpEff.Name = "lblPumpEff"
        '
        'lblBackPressUnit
        '
        resources.ApplyResources(Me.lblBackPressUnit, "lblBackPressUnit")
        Me.lblBackPressUnit.Name = "lblBackPressUnit"
        '
        'txtBackPress
        '
        resources.ApplyResources(Me.txtBackPress, "txtBackPress")
        Me.txtBackPress.Name = "txtBackPress"
        '
        'lblBackPress
        '
        resources.ApplyResources(Me.lblBackPress, "lblBackPress")
        Me.lblBackPress.Name = "lblBackPress"
        '
        'cboBoost
        '
        Me.cboBoost.FormattingEnabled = True
        resources.ApplyResources(Me.cboBoost, "cboBoost")
        Me.cboBoost.Name = "cboBoost"
        '
        'lblBoost
        '
        resources.ApplyResources(Me.lblBoost, "lblBoost")
        Me.lblBoost.Name = "lblBoost"
        '
        'lblConfigFeedPressUnit
        '
        resources.ApplyResources(Me.lblConfigFeedPressUnit, "lblConfigFeedPressUnit")
        Me.lblConfigFeedPressUnit.Name = "lblConfigFeedPressUnit"
        '
        'txtFeedPress
        '
        resources.ApplyResources(Me.txtFeedPress, "txtFeedPress")
        Me.txtFeedPress.Name = "txtFeedPress"
        '
        'lblFeedPress
        '
        resources.ApplyResources(Me.lblFeedPress, "lblFeedPress")
        Me.lblFeedPress.Name = "lblFeedPress"
        '
        'btnISDHelp
        '
        resources.ApplyResources(Me.btnISDHelp, "btnISDHelp")
        Me.btnISDHelp.Name = "btnISDHelp"
        Me.btnISDHelp.UseVisualStyleBackColor = True
        '
        'chkHybrid
        '
        resources.ApplyResources(Me.chkHybrid, "chkHybrid")
        Me.chkHybrid.Name = "chkHybrid"
        Me.chkHybrid.UseVisualStyleBackColor = True
        '
        'cboStageInPass
        '
        Me.cboStageInPass.FormattingEnabled = True
        Me.cboStageInPass.Items.AddRange(New Object() {resources.GetString("cboStageInPass.Items")})
        resources.ApplyResources(Me.cboStageInPass, "cboStageInPass")
        Me.cboStageInPass.Name = "cboStageInPass"
        '
        'lblStageInPass
        '
        resources.ApplyResources(Me.lblStageInPass, "lblStageInPass")
        Me.lblStageInPass.Name = "lblStageInPass"
        '
        'grpPassConfig
        '
        Me.grpPassConfig.Controls.Add(Me.lblCalcFeed)
        Me.grpPassConfig.Controls.Add(Me.lblCalcRecovery)
        Me.grpPassConfig.Controls.Add(Me.lblCalcPerm)
        Me.grpPassConfig.Controls.Add(Me.lblPermFluxUnit)
        Me.grpPassConfig.Controls.Add(Me.lblCfgFeedFlowUnit)
        Me.grpPassConfig.Controls.Add(Me.lblCfgRecUnit)
        Me.grpPassConfig.Controls.Add(Me.lblCfgPermFlowUnit)
        Me.grpPassConfig.Controls.Add(Me.grpRecir)
        Me.grpPassConfig.Controls.Add(Me.txtConfigPermFlux)
        Me.grpPassConfig.Controls.Add(Me.txtConfigFeedFlow)
        Me.grpPassConfig.Controls.Add(Me.txtConfigRecovery)
        Me.grpPassConfig.Controls.Add(Me.txtConfigPermFlow)
        Me.grpPassConfig.Controls.Add(Me.lblCfgPermFlux)
        Me.grpPassConfig.Controls.Add(Me.lblCfgRecovery)
        Me.grpPassConfig.Controls.Add(Me.lblCfgFeedFlow)
        Me.grpPassConfig.Controls.Add(Me.lblCfgPermFlow)
        Me.grpPassConfig.Controls.Add(Me.lblOpTempUnit)
        Me.grpPassConfig.Controls.Add(Me.txtOpTemp)
        Me.grpPassConfig.Controls.Add(Me.txtFoulingFactor)
        Me.grpPassConfig.Controls.Add(Me.udStagesInPass)
        Me.grpPassConfig.Controls.Add(Me.lblOpTemp)
        Me.grpPassConfig.Controls.Add(Me.lblFF)
        Me.grpPassConfig.Controls.Add(Me.lblStages)
        resources.ApplyResources(Me.grpPassConfig, "grpPassConfig")
        Me.grpPassConfig.Name = "grpPassConfig"
        Me.grpPassConfig.TabStop = False
        '
        'lblCalcFeed
        '
        resources.ApplyResources(Me.lblCalcFeed, "lblCalcFeed")
        Me.lblCalcFeed.ForeColor = System.Drawing.Color.Blue
        Me.lblCalcFeed.Name = "lblCalcFeed"
        '
        'lblCalcRecovery
        '
        resources.ApplyResources(Me.lblCalcRecovery, "lblCalcRecovery")
        Me.lblCalcRecovery.ForeColor = System.Drawing.Color.Blue
        Me.lblCalcRecovery.Name = "lblCalcRecovery"
        '
        'lblCalcPerm
        '
        resources.ApplyResources(Me.lblCalcPerm, "lblCalcPerm")
        Me.lblCalcPerm.ForeColor = System.Drawing.Color.Blue
        Me.lblCalcPerm.Name = "lblCalcPerm"
        '
        'lblPermFluxUnit
        '
        resources.ApplyResources(Me.lblPermFluxUnit, "lblPermFluxUnit")
        Me.lblPermFluxUnit.Name = "lblPermFluxUnit"
        '
        'lblCfgFeedFlowUnit
        '
        resources.ApplyResources(Me.lblCfgFeedFlowUnit, "lblCfgFeedFlowUnit")
        Me.lblCfgFeedFlowUnit.Name = "lblCfgFeedFlowUnit"
        '
        'lblCfgRecUnit
        '
        resources.ApplyResources(Me.lblCfgRecUnit, "lblCfgRecUnit")
        Me.lblCfgRecUnit.Name = "lblCfgRecUnit"
        '
        'lblCfgPermFlowUnit
        '
        resources.ApplyResources(Me.lblCfgPermFlowUnit, "lblCfgPermFlowUnit")
        Me.lblCfgPermFlowUnit.Name = "lblCfgPermFlowUnit"
        '
        'grpRecir
        '
        Me.grpRecir.Controls.Add(Me.lblRecirc2)
        Me.grpRecir.Controls.Add(Me.lblBlend)
        Me.grpRecir.Controls.Add(Me.lblRecirc1)
        Me.grpRecir.Controls.Add(Me.btnSetMaxPassRecycle)
        Me.grpRecir.Controls.Add(Me.lblPass2ConcFlowUnit)
        Me.grpRecir.Controls.Add(Me.lblPass1ConcFlowUnit)
        Me.grpRecir.Controls.Add(Me.lblBlendPermFlowUnit)
        Me.grpRecir.Controls.Add(Me.txtPass2ConcFlow)
        Me.grpRecir.Controls.Add(Me.txtPass1ConcFlow)
        Me.grpRecir.Controls.Add(Me.txtBlendPermFlow)
        Me.grpRecir.Controls.Add(Me.chkRecirc2)
        Me.grpRecir.Controls.Add(Me.chkRecirc1)
        Me.grpRecir.Controls.Add(Me.chkBlendPerm)
        resources.ApplyResources(Me.grpRecir, "grpRecir")
        Me.grpRecir.Name = "grpRecir"
        Me.grpRecir.TabStop = False
        '
        'lblRecirc2
        '
        resources.ApplyResources(Me.lblRecirc2, "lblRecirc2")
        Me.lblRecirc2.Name = "lblRecirc2"
        '
        'lblBlend
        '
        resources.ApplyResources(Me.lblBlend, "lblBlend")
        Me.lblBlend.Name = "lblBlend"
        '
        'lblRecirc1
        '
        resources.ApplyResources(Me.lblRecirc1, "lblRecirc1")
        Me.lblRecirc1.Name = "lblRecirc1"
        '
        'btnSetMaxPassRecycle
        '
        resources.ApplyResources(Me.btnSetMaxPassRecycle, "btnSetMaxPassRecycle")
        Me.btnSetMaxPassRecycle.Name = "btnSetMaxPassRecycle"
        Me.btnSetMaxPassRecycle.UseVisualStyleBackColor = True
        '
        'lblPass2ConcFlowUnit
        '
        resources.ApplyResources(Me.lblPass2ConcFlowUnit, "lblPass2ConcFlowUnit")
        Me.lblPass2ConcFlowUnit.Name = "lblPass2ConcFlowUnit"
        '
        'lblPass1ConcFlowUnit
        '
        resources.ApplyResources(Me.lblPass1ConcFlowUnit, "lblPass1ConcFlowUnit")
        Me.lblPass1ConcFlowUnit.Name = "lblPass1ConcFlowUnit"
        '
        'lblBlendPermFlowUnit
        '
        resources.ApplyResources(Me.lblBlendPermFlowUnit, "lblBlendPermFlowUnit")
        Me.lblBlendPermFlowUnit.Name = "lblBlendPermFlowUnit"
        '
        'txtPass2ConcFlow
        '
        resources.ApplyResources(Me.txtPass2ConcFlow, "txtPass2ConcFlow")
        Me.txtPass2ConcFlow.Name = "txtPass2ConcFlow"
        '
        'txtPass1ConcFlow
        '
        resources.ApplyResources(Me.txtPass1ConcFlow, "txtPass1ConcFlow")
        Me.txtPass1ConcFlow.Name = "txtPass1ConcFlow"
        '
        'txtBlendPermFlow
        '
        resources.ApplyResources(Me.txtBlendPermFlow, "txtBlendPermFlow")
        Me.txtBlendPermFlow.Name = "txtBlendPermFlow"
        '
        'chkRecirc2
        '
        resources.ApplyResources(Me.chkRecirc2, "chkRecirc2")
        Me.chkRecirc2.Name = "chkRecirc2"
        Me.chkRecirc2.UseVisualStyleBackColor = True
        '
        'chkRecirc1
        '
        resources.ApplyResources(Me.chkRecirc1, "chkRecirc1")
        Me.chkRecirc1.Name = "chkRecirc1"
        Me.chkRecirc1.UseVisualStyleBackColor = True
        '
        'chkBlendPerm
        '
        resources.ApplyResources(Me.chkBlendPerm, "chkBlendPerm")
        Me.chkBlendPerm.Name = "chkBlendPerm"
        Me.chkBlendPerm.UseVisualStyleBackColor = True
        '
        'txtConfigPermFlux
        '
        resources.ApplyResources(Me.txtConfigPermFlux, "txtConfigPermFlux")
        Me.txtConfigPermFlux.Name = "txtConfigPermFlux"
        Me.txtConfigPermFlux.ReadOnly = True
        '
        'txtConfigFeedFlow
        '
        resources.ApplyResources(Me.txtConfigFeedFlow, "txtConfigFeedFlow")
        Me.txtConfigFeedFlow.Name = "txtConfigFeedFlow"
        Me.txtConfigFeedFlow.ReadOnly = True
        '
        'txtConfigRecovery
        '
        resources.ApplyResources(Me.txtConfigRecovery, "txtConfigRecovery")
        Me.txtConfigRecovery.Name = "txtConfigRecovery"
        Me.txtConfigRecovery.ReadOnly = True
        '
        'txtConfigPermFlow
        '
        resources.ApplyResources(Me.txtConfigPermFlow, "txtConfigPermFlow")
        Me.txtConfigPermFlow.Name = "txtConfigPermFlow"
        Me.txtConfigPermFlow.ReadOnly = True
        '
        'lblCfgPermFlux
        '
        resources.ApplyResources(Me.lblCfgPermFlux, "lblCfgPermFlux")
        Me.lblCfgPermFlux.Name = "lblCfgPermFlux"
        '
        'lblCfgRecovery
        '
        resources.ApplyResources(Me.lblCfgRecovery, "lblCfgRecovery")
        Me.lblCfgRecovery.Name = "lblCfgRecovery"
        '
        'lblCfgFeedFlow
        '
        resources.ApplyResources(Me.lblCfgFeedFlow, "lblCfgFeedFlow")
        Me.lblCfgFeedFlow.Name = "lblCfgFeedFlow"
        '
        'lblCfgPermFlow
        '
        resources.ApplyResources(Me.lblCfgPermFlow, "lblCfgPermFlow")
        Me.lblCfgPermFlow.Name = "lblCfgPermFlow"
        '
        'lblOpTempUnit
        '
        resources.ApplyResources(Me.lblOpTempUnit, "lblOpTempUnit")
        Me.lblOpTempUnit.Name = "lblOpTempUnit"
        '
        'txtOpTemp
        '
        resources.ApplyResources(Me.txtOpTemp, "txtOpTemp")
        Me.txtOpTemp.Name = "txtOpTemp"
        '
        'txtFoulingFactor
        '
        resources.ApplyResources(Me.txtFoulingFactor, "txtFoulingFactor")
        Me.txtFoulingFactor.Name = "txtFoulingFactor"
        '
        'udStagesInPass
        '
        resources.ApplyResources(Me.udStagesInPass, "udStagesInPass")
        Me.udStagesInPass.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.udStagesInPass.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.udStagesInPass.Name = "udStagesInPass"
        Me.udStagesInPass.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblOpTemp
        '
        resources.ApplyResources(Me.lblOpTemp, "lblOpTemp")
        Me.lblOpTemp.Name = "lblOpTemp"
        '
        'lblFF
        '
        resources.ApplyResources(Me.lblFF, "lblFF")
        Me.lblFF.Name = "lblFF"
        '
        'lblStages
        '
        resources.ApplyResources(Me.lblStages, "lblStages")
        Me.lblStages.Name = "lblStages"
        '
        'txtPctDegas
        '
        resources.ApplyResources(Me.txtPctDegas, "txtPctDegas")
        Me.txtPctDegas.Name = "txtPctDegas"
        '
        'rbCO2Press
        '
        resources.ApplyResources(Me.rbCO2Press, "rbCO2Press")
        Me.rbCO2Press.Name = "rbCO2Press"
        Me.rbCO2Press.TabStop = True
        Me.rbCO2Press.UseVisualStyleBackColor = True
        '
        'rbPctCarbonRem
        '
        resources.ApplyResources(Me.rbPctCarbonRem, "rbPctCarbonRem")
        Me.rbPctCarbonRem.Name = "rbPctCarbonRem"
        Me.rbPctCarbonRem.TabStop = True
        Me.rbPctCarbonRem.UseVisualStyleBackColor = True
        '
        'rbNoDegas
        '
        resources.ApplyResources(Me.rbNoDegas, "rbNoDegas")
        Me.rbNoDegas.Name = "rbNoDegas"
        Me.rbNoDegas.TabStop = True
        Me.rbNoDegas.UseVisualStyleBackColor = True
        '
        'txtAdjPh
        '
        resources.ApplyResources(Me.txtAdjPh, "txtAdjPh")
        Me.txtAdjPh.Name = "txtAdjPh"
        '
        'cboDosingChem
        '
        resources.ApplyResources(Me.cboDosingChem, "cboDosingChem")
        Me.cboDosingChem.FormattingEnabled = True
        Me.cboDosingChem.Name = "cboDosingChem"
        '
        'lblAdjPh
        '
        resources.ApplyResources(Me.lblAdjPh, "lblAdjPh")
        Me.lblAdjPh.Name = "lblAdjPh"
        '
        'lblDosingChem
        '
        resources.ApplyResources(Me.lblDosingChem, "lblDosingChem")
        Me.lblDosingChem.Name = "lblDosingChem"
        '
        'grpCP
        '
        Me.grpCP.Controls.Add(Me.rbCurrentPass2)
        Me.grpCP.Controls.Add(Me.rbCurrentPass1)
        resources.ApplyResources(Me.grpCP, "grpCP")
        Me.grpCP.Name = "grpCP"
        Me.grpCP.TabStop = False
        '
        'rbCurrentPass2
        '
        resources.ApplyResources(Me.rbCurrentPass2, "rbCurrentPass2")
        Me.rbCurrentPass2.Name = "rbCurrentPass2"
        Me.rbCurrentPass2.TabStop = True
        Me.rbCurrentPass2.UseVisualStyleBackColor = True
        '
        'rbCurrentPass1
        '
        resources.ApplyResources(Me.rbCurrentPass1, "rbCurrentPass1")
        Me.rbCurrentPass1.Name = "rbCurrentPass1"
        Me.rbCurrentPass1.TabStop = True
        Me.rbCurrentPass1.UseVisualStyleBackColor = True
        '
        'grpNoPasses
        '
        Me.grpNoPasses.Controls.Add(Me.rb2Pass)
        Me.grpNoPasses.Controls.Add(Me.rb1Pass)
        resources.ApplyResources(Me.grpNoPasses, "grpNoPasses")
        Me.grpNoPasses.Name = "grpNoPasses"
        Me.grpNoPasses.TabStop = False
        '
        'rb2Pass
        '
        resources.ApplyResources(Me.rb2Pass, "rb2Pass")
        Me.rb2Pass.Name = "rb2Pass"
        Me.rb2Pass.TabStop = True
        Me.rb2Pass.UseVisualStyleBackColor = True
        '
        'rb1Pass
        '
        resources.ApplyResources(Me.rb1Pass, "rb1Pass")
        Me.rb1Pass.Name = "rb1Pass"
        Me.rb1Pass.TabStop = True
        Me.rb1Pass.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.WebBrowser1)
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'WebBrowser1
        '
        resources.ApplyResources(Me.WebBrowser1, "WebBrowser1")
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.FpSpread1)
        Me.TabPage6.Controls.Add(Me.lblPB2)
        Me.TabPage6.Controls.Add(Me.pbSpread)
        Me.TabPage6.Controls.Add(Me.btnEvaHelp)
        Me.TabPage6.Controls.Add(Me.grpUnitsSet)
        Me.TabPage6.Controls.Add(Me.Label2)
        Me.TabPage6.Controls.Add(Me.Label1)
        Me.TabPage6.Controls.Add(Me.lblGray)
        Me.TabPage6.Controls.Add(Me.btnCopy)
        Me.TabPage6.Controls.Add(Me.btnExport)
        Me.TabPage6.Controls.Add(Me.btnPrint)
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'FpSpread1
        '
        resources.ApplyResources(Me.FpSpread1, "FpSpread1")
        Me.FpSpread1.Name = "FpSpread1"
        Me.FpSpread1.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.FpSpread1_Sheet1})
        '
        'FpSpread1_Sheet1
        '
        Me.FpSpread1_Sheet1.Reset()
        Me.FpSpread1_Sheet1.SheetName = "Sheet1"
        '  Formulas and custom names must be loaded with R1C1 reference style
        Me.FpSpread1_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.FpSpread1_Sheet1.RowHeader.Columns.Get(0).Width = 39.0!
        '  Formulas and custom names must be loaded with A1 reference style
        Me.FpSpread1_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'lblPB2
        '
        resources.ApplyResources(Me.lblPB2, "lblPB2")
        Me.lblPB2.Name = "lblPB2"
        '
        'pbSpread
        '
        resources.ApplyResources(Me.pbSpread, "pbSpread")
        Me.pbSpread.Name = "pbSpread"
        '
        'btnEvaHelp
        '
        resources.ApplyResources(Me.btnEvaHelp, "btnEvaHelp")
        Me.btnEvaHelp.Name = "btnEvaHelp"
        Me.btnEvaHelp.UseVisualStyleBackColor = True
        '
        'grpUnitsSet
        '
        Me.grpUnitsSet.Controls.Add(Me.rbEnglish)
        Me.grpUnitsSet.Controls.Add(Me.rbMetric)
        resources.ApplyResources(Me.grpUnitsSet, "grpUnitsSet")
        Me.grpUnitsSet.Name = "grpUnitsSet"
        Me.grpUnitsSet.TabStop = False
        '
        'rbEnglish
        '
        resources.ApplyResources(Me.rbEnglish, "rbEnglish")
        Me.rbEnglish.ForeColor = System.Drawing.Color.Red
        Me.rbEnglish.Name = "rbEnglish"
        Me.rbEnglish.TabStop = True
        Me.rbEnglish.UseVisualStyleBackColor = True
        '
        'rbMetric
        '
        resources.ApplyResources(Me.rbMetric, "rbMetric")
        Me.rbMetric.ForeColor = System.Drawing.Color.Blue
        Me.rbMetric.Name = "rbMetric"
        Me.rbMetric.TabStop = True
        Me.rbMetric.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Yellow
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'lblGray
        '
        Me.lblGray.BackColor = System.Drawing.Color.LightGray
        Me.lblGray.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblGray, "lblGray")
        Me.lblGray.Name = "lblGray"
        '
        'btnCopy
        '
        resources.ApplyResources(Me.btnCopy, "btnCopy")
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuOptions, Me.mnuHelp})
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewProject, Me.mnuOpenProject, Me.mnuCloseProject, Me.mnuSaveProject, Me.mnuSaveAs, Me.mnuSpecialElements, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        resources.ApplyResources(Me.mnuFile, "mnuFile")
        '
        'mnuNewProject
        '
        Me.mnuNewProject.Name = "mnuNewProject"
        resources.ApplyResources(Me.mnuNewProject, "mnuNewProject")
        '
        'mnuOpenProject
        '
        Me.mnuOpenProject.Name = "mnuOpenProject"
        resources.ApplyResources(Me.mnuOpenProject, "mnuOpenProject")
        '
        'mnuCloseProject
        '
        Me.mnuCloseProject.Name = "mnuCloseProject"
        resources.ApplyResources(Me.mnuCloseProject, "mnuCloseProject")
        '
        'mnuSaveProject
        '
        Me.mnuSaveProject.Name = "mnuSaveProject"
        resources.ApplyResources(Me.mnuSaveProject, "mnuSaveProject")
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        resources.ApplyResources(Me.mnuSaveAs, "mnuSaveAs")
        '
        'mnuSpecialElements
        '
        Me.mnuSpecialElements.Name = "mnuSpecialElements"
        resources.ApplyResources(Me.mnuSpecialElements, "mnuSpecialElements")
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBatch, Me.mnuDatabase, Me.mnuFilesAndFolders, Me.mnuUserData, Me.mnuEngineConstants})
        Me.mnuOptions.Name = "mnuOptions"
        resources.ApplyResources(Me.mnuOptions, "mnuOptions")
        '
        'mnuBatch
        '
        Me.mnuBatch.Name = "mnuBatch"
        resources.ApplyResources(Me.mnuBatch, "mnuBatch")
        '
        'mnuDatabase
        '
        Me.mnuDatabase.Name = "mnuDatabase"
        resources.ApplyResources(Me.mnuDatabase, "mnuDatabase")
        '
        'mnuFilesAndFolders
        '
        Me.mnuFilesAndFolders.Name = "mnuFilesAndFolders"
        resources.ApplyResources(Me.mnuFilesAndFolders, "mnuFilesAndFolders")
        '
        'mnuUserData
        '
        Me.mnuUserData.Name = "mnuUserData"
        resources.ApplyResources(Me.mnuUserData, "mnuUserData")
        '
        'mnuEngineConstants
        '
        Me.mnuEngineConstants.Name = "mnuEngineConstants"
        resources.ApplyResources(Me.mnuEngineConstants, "mnuEngineConstants")
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout, Me.mnuZentaVikWeb, Me.mnuHelpForm, Me.mnuUnits, Me.mnuWelcomeScreen})
        Me.mnuHelp.Name = "mnuHelp"
        resources.ApplyResources(Me.mnuHelp, "mnuHelp")
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        resources.ApplyResources(Me.mnuAbout, "mnuAbout")
        '
        'mnuZentaVikWeb
        '
        Me.mnuZentaVikWeb.Name = "mnuZentaVikWeb"
        resources.ApplyResources(Me.mnuZentaVikWeb, "mnuZentaVikWeb")
        '
        'mnuHelpForm
        '
        Me.mnuHelpForm.Name = "mnuHelpForm"
        resources.ApplyResources(Me.mnuHelpForm, "mnuHelpForm")
        '
        'mnuUnits
        '
        Me.mnuUnits.Name = "mnuUnits"
        resources.ApplyResources(Me.mnuUnits, "mnuUnits")
        '
        'mnuWelcomeScreen
        '
        Me.mnuWelcomeScreen.CheckOnClick = True
        Me.mnuWelcomeScreen.Name = "mnuWelcomeScreen"
        resources.ApplyResources(Me.mnuWelcomeScreen, "mnuWelcomeScreen")
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel4})
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLabel2
        '
        resources.ApplyResources(Me.ToolStripStatusLabel2, "ToolStripStatusLabel2")
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        '
        'ToolStripStatusLabel3
        '
        resources.ApplyResources(Me.ToolStripStatusLabel3, "ToolStripStatusLabel3")
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        resources.ApplyResources(Me.ToolStripProgressBar1, "ToolStripProgressBar1")
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        resources.ApplyResources(Me.ToolStripStatusLabel4, "ToolStripStatusLabel4")
        '
        'lblSysPermFlow
        '
        resources.ApplyResources(Me.lblSysPermFlow, "lblSysPermFlow")
        Me.lblSysPermFlow.Name = "lblSysPermFlow"
        '
        'lblSysPermFlowData
        '
        resources.ApplyResources(Me.lblSysPermFlowData, "lblSysPermFlowData")
        Me.lblSysPermFlowData.Name = "lblSysPermFlowData"
        '
        'lblSysFeedFlow
        '
        resources.ApplyResources(Me.lblSysFeedFlow, "lblSysFeedFlow")
        Me.lblSysFeedFlow.Name = "lblSysFeedFlow"
        '
        'lblSysFeedFlowData
        '
        resources.ApplyResources(Me.lblSysFeedFlowData, "lblSysFeedFlowData")
        Me.lblSysFeedFlowData.Name = "lblSysFeedFlowData"
        '
        'lblSysRecoveryData
        '
        resources.ApplyResources(Me.lblSysRecoveryData, "lblSysRecoveryData")
        Me.lblSysRecoveryData.Name = "lblSysRecoveryData"
        '
        'lblSysRecovery
        '
        resources.ApplyResources(Me.lblSysRecovery, "lblSysRecovery")
        Me.lblSysRecovery.Name = "lblSysRecovery"
        '
        'rbCase1
        '
        resources.ApplyResources(Me.rbCase1, "rbCase1")
        Me.rbCase1.Name = "rbCase1"
        Me.rbCase1.TabStop = True
        Me.rbCase1.UseVisualStyleBackColor = True
        '
        'rbCase2
        '
        resources.ApplyResources(Me.rbCase2, "rbCase2")
        Me.rbCase2.Name = "rbCase2"
        Me.rbCase2.TabStop = True
        Me.rbCase2.UseVisualStyleBackColor = True
        '
        'rbCase3
        '
        resources.ApplyResources(Me.rbCase3, "rbCase3")
        Me.rbCase3.Name = "rbCase3"
        Me.rbCase3.TabStop = True
        Me.rbCase3.UseVisualStyleBackColor = True
        '
        'rbCase4
        '
        resources.ApplyResources(Me.rbCase4, "rbCase4")
        Me.rbCase4.Name = "rbCase4"
        Me.rbCase4.TabStop = True
        Me.rbCase4.UseVisualStyleBackColor = True
        '
        'rbCase5
        '
        resources.ApplyResources(Me.rbCase5, "rbCase5")
        Me.rbCase5.Name = "rbCase5"
        Me.rbCase5.TabStop = True
        Me.rbCase5.UseVisualStyleBackColor = True
        '
        'rbCase6
        '
        resources.ApplyResources(Me.rbCase6, "rbCase6")
        Me.rbCase6.Name = "rbCase6"
        Me.rbCase6.TabStop = True
        Me.rbCase6.UseVisualStyleBackColor = True
        '
        'rbCase7
        '
        resources.ApplyResources(Me.rbCase7, "rbCase7")
        Me.rbCase7.Name = "rbCase7"
        Me.rbCase7.TabStop = True
        Me.rbCase7.UseVisualStyleBackColor = True
        '
        'rbCase8
        '
        resources.ApplyResources(Me.rbCase8, "rbCase8")
        Me.rbCase8.Name = "rbCase8"
        Me.rbCase8.TabStop = True
        Me.rbCase8.UseVisualStyleBackColor = True
        '
        'rbCase9
        '
        resources.ApplyResources(Me.rbCase9, "rbCase9")
        Me.rbCase9.Name = "rbCase9"
        Me.rbCase9.TabStop = True
        Me.rbCase9.UseVisualStyleBackColor = True
        '
        'CaseBar
        '
        resources.ApplyResources(Me.CaseBar, "CaseBar")
        Me.CaseBar.Maximum = 20
        Me.CaseBar.Minimum = 1
        Me.CaseBar.Name = "CaseBar"
        Me.CaseBar.Value = 1
        '
        'lblCase2
        '
        resources.ApplyResources(Me.lblCase2, "lblCase2")
        Me.lblCase2.Name = "lblCase2"
        '
        'frmNewMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblCase2)
        Me.Controls.Add(Me.CaseBar)
        Me.Controls.Add(Me.rbCase9)
        Me.Controls.Add(Me.rbCase8)
        Me.Controls.Add(Me.rbCase7)
        Me.Controls.Add(Me.rbCase6)
        Me.Controls.Add(Me.rbCase5)
        Me.Controls.Add(Me.rbCase4)
        Me.Controls.Add(Me.rbCase3)
        Me.Controls.Add(Me.rbCase2)
        Me.Controls.Add(Me.rbCase1)
        Me.Controls.Add(Me.lblSysRecovery)
        Me.Controls.Add(Me.lblSysRecoveryData)
        Me.Controls.Add(Me.lblSysFeedFlowData)
        Me.Controls.Add(Me.lblSysFeedFlow)
        Me.Controls.Add(Me.lblSysPermFlowData)
        Me.Controls.Add(Me.lblSysPermFlow)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmNewMain"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.grpPref.ResumeLayout(False)
        Me.grpPref.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpProjCases.ResumeLayout(False)
        Me.grpProjCases.PerformLayout()
        Me.grpProjInfo.ResumeLayout(False)
        Me.grpProjInfo.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.grpChargeBal.ResumeLayout(False)
        Me.grpChargeBal.PerformLayout()
        Me.grpFeedParam.ResumeLayout(False)
        Me.grpFeedParam.PerformLayout()
        CType(Me.TDBGridIons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udFeedStreams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.grpLeakage.ResumeLayout(False)
        Me.grpLeakage.PerformLayout()
        Me.grpUserAdj.ResumeLayout(False)
        Me.grpUserAdj.PerformLayout()
        Me.grpRecTemp.ResumeLayout(False)
        Me.grpRecTemp.PerformLayout()
        CType(Me.TDBGridScaling, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpScaling.ResumeLayout(False)
        Me.grpScaling.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.grpCfg.ResumeLayout(False)
        Me.grpStageConfig.ResumeLayout(False)
        Me.grpStageConfig.PerformLayout()
        Me.grpPassConfig.ResumeLayout(False)
        Me.grpPassConfig.PerformLayout()
        Me.grpRecir.ResumeLayout(False)
        Me.grpRecir.PerformLayout()
        CType(Me.udStagesInPass, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCP.ResumeLayout(False)
        Me.grpCP.PerformLayout()
        Me.grpNoPasses.ResumeLayout(False)
        Me.grpNoPasses.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        CType(Me.FpSpread1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FpSpread1_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpUnitsSet.ResumeLayout(False)
        Me.grpUnitsSet.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.CaseBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
