<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRosaData
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "

    Public Sub New()
      MyBase.New()
      InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
      MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents chkShowElements As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents grdAValues As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBVal As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents grdConstruction As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents grdElements As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lstElements As System.Windows.Forms.ListBox
    Friend WithEvents lstFrom As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents lstTo As System.Windows.Forms.ListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnRetrieve As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnExportFile As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    'This call is required by the Windows Form Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRosaData))
      Dim Style1 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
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
      Dim Style16 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style17 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style18 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style19 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style20 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style21 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style22 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style23 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style24 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style25 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style26 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style27 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style28 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style29 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style30 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style31 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style32 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style33 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style34 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style35 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style36 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style37 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style38 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Dim Style39 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
      Me.ListBox1 = New System.Windows.Forms.ListBox
      Me.ListBox2 = New System.Windows.Forms.ListBox
      Me.ListBox3 = New System.Windows.Forms.ListBox
      Me.Label1 = New System.Windows.Forms.Label
      Me.Label2 = New System.Windows.Forms.Label
      Me.Label3 = New System.Windows.Forms.Label
      Me.btnClose = New System.Windows.Forms.Button
      Me.btnExport = New System.Windows.Forms.Button
      Me.chkShowElements = New System.Windows.Forms.CheckBox
      Me.TabControl1 = New System.Windows.Forms.TabControl
      Me.TabPage1 = New System.Windows.Forms.TabPage
      Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
      Me.lblMsg = New System.Windows.Forms.Label
      Me.Label4 = New System.Windows.Forms.Label
      Me.txtName = New System.Windows.Forms.TextBox
      Me.GroupBox2 = New System.Windows.Forms.GroupBox
      Me.grdConstruction = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
      Me.GroupBox4 = New System.Windows.Forms.GroupBox
      Me.lblBVal = New System.Windows.Forms.Label
      Me.GroupBox3 = New System.Windows.Forms.GroupBox
      Me.grdAValues = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
      Me.TabPage2 = New System.Windows.Forms.TabPage
      Me.Label6 = New System.Windows.Forms.Label
      Me.btnDelete = New System.Windows.Forms.Button
      Me.btnReset = New System.Windows.Forms.Button
      Me.Label5 = New System.Windows.Forms.Label
      Me.btnRetrieve = New System.Windows.Forms.Button
      Me.btnRemove = New System.Windows.Forms.Button
      Me.btnAdd = New System.Windows.Forms.Button
      Me.GroupBox6 = New System.Windows.Forms.GroupBox
      Me.lstTo = New System.Windows.Forms.ListBox
      Me.GroupBox5 = New System.Windows.Forms.GroupBox
      Me.lstFrom = New System.Windows.Forms.ListBox
      Me.GroupBox1 = New System.Windows.Forms.GroupBox
      Me.lstElements = New System.Windows.Forms.ListBox
      Me.btnUpdate = New System.Windows.Forms.Button
      Me.grdElements = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
      Me.btnExportFile = New System.Windows.Forms.Button
      Me.TabControl1.SuspendLayout()
      Me.TabPage1.SuspendLayout()
      Me.GroupBox2.SuspendLayout()
      CType(Me.grdConstruction, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.GroupBox4.SuspendLayout()
      Me.GroupBox3.SuspendLayout()
      CType(Me.grdAValues, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.TabPage2.SuspendLayout()
      Me.GroupBox6.SuspendLayout()
      Me.GroupBox5.SuspendLayout()
      Me.GroupBox1.SuspendLayout()
      CType(Me.grdElements, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'ListBox1
      '
      Me.ListBox1.Location = New System.Drawing.Point(8, 24)
      Me.ListBox1.Name = "ListBox1"
      Me.ListBox1.Size = New System.Drawing.Size(144, 95)
      Me.ListBox1.TabIndex = 1
      '
      'ListBox2
      '
      Me.ListBox2.Location = New System.Drawing.Point(160, 24)
      Me.ListBox2.Name = "ListBox2"
      Me.ListBox2.Size = New System.Drawing.Size(120, 95)
      Me.ListBox2.TabIndex = 2
      '
      'ListBox3
      '
      Me.ListBox3.Location = New System.Drawing.Point(288, 24)
      Me.ListBox3.Name = "ListBox3"
      Me.ListBox3.Size = New System.Drawing.Size(120, 95)
      Me.ListBox3.TabIndex = 3
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.Location = New System.Drawing.Point(8, 8)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(45, 13)
      Me.Label1.TabIndex = 3
      Me.Label1.Text = "Element"
      '
      'Label2
      '
      Me.Label2.AutoSize = True
      Me.Label2.Location = New System.Drawing.Point(160, 8)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(59, 13)
      Me.Label2.TabIndex = 4
      Me.Label2.Text = "Primary Ion"
      '
      'Label3
      '
      Me.Label3.AutoSize = True
      Me.Label3.Location = New System.Drawing.Point(288, 8)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(76, 13)
      Me.Label3.TabIndex = 5
      Me.Label3.Text = "Secondary Ion"
      '
      'btnClose
      '
      Me.btnClose.Location = New System.Drawing.Point(592, 528)
      Me.btnClose.Name = "btnClose"
      Me.btnClose.Size = New System.Drawing.Size(64, 23)
      Me.btnClose.TabIndex = 7
      Me.btnClose.Text = "&Close"
      '
      'btnExport
      '
      Me.btnExport.Enabled = False
      Me.btnExport.Location = New System.Drawing.Point(512, 48)
      Me.btnExport.Name = "btnExport"
      Me.btnExport.Size = New System.Drawing.Size(64, 23)
      Me.btnExport.TabIndex = 6
      Me.btnExport.Text = "&Export"
      '
      'chkShowElements
      '
      Me.chkShowElements.Location = New System.Drawing.Point(280, 528)
      Me.chkShowElements.Name = "chkShowElements"
      Me.chkShowElements.Size = New System.Drawing.Size(280, 24)
      Me.chkShowElements.TabIndex = 19
      Me.chkShowElements.Text = "Show experimental elements in Configuration tab"
      '
      'TabControl1
      '
      Me.TabControl1.Controls.Add(Me.TabPage1)
      Me.TabControl1.Controls.Add(Me.TabPage2)
      Me.TabControl1.Location = New System.Drawing.Point(16, 16)
      Me.TabControl1.Name = "TabControl1"
      Me.TabControl1.SelectedIndex = 0
      Me.TabControl1.Size = New System.Drawing.Size(640, 504)
      Me.TabControl1.TabIndex = 24
      '
      'TabPage1
      '
      Me.TabPage1.Controls.Add(Me.ProgressBar1)
      Me.TabPage1.Controls.Add(Me.lblMsg)
      Me.TabPage1.Controls.Add(Me.Label4)
      Me.TabPage1.Controls.Add(Me.txtName)
      Me.TabPage1.Controls.Add(Me.GroupBox2)
      Me.TabPage1.Controls.Add(Me.GroupBox4)
      Me.TabPage1.Controls.Add(Me.GroupBox3)
      Me.TabPage1.Controls.Add(Me.ListBox1)
      Me.TabPage1.Controls.Add(Me.ListBox2)
      Me.TabPage1.Controls.Add(Me.ListBox3)
      Me.TabPage1.Controls.Add(Me.Label1)
      Me.TabPage1.Controls.Add(Me.Label2)
      Me.TabPage1.Controls.Add(Me.Label3)
      Me.TabPage1.Controls.Add(Me.btnExport)
      Me.TabPage1.Location = New System.Drawing.Point(4, 22)
      Me.TabPage1.Name = "TabPage1"
      Me.TabPage1.Size = New System.Drawing.Size(632, 478)
      Me.TabPage1.TabIndex = 0
      Me.TabPage1.Text = "Standard Elements"
      Me.TabPage1.UseVisualStyleBackColor = True
      '
      'ProgressBar1
      '
      Me.ProgressBar1.Location = New System.Drawing.Point(416, 80)
      Me.ProgressBar1.Maximum = 10
      Me.ProgressBar1.Minimum = 1
      Me.ProgressBar1.Name = "ProgressBar1"
      Me.ProgressBar1.Size = New System.Drawing.Size(160, 16)
      Me.ProgressBar1.Step = 1
      Me.ProgressBar1.TabIndex = 33
      Me.ProgressBar1.Value = 10
      Me.ProgressBar1.Visible = False
      '
      'lblMsg
      '
      Me.lblMsg.ForeColor = System.Drawing.Color.Blue
      Me.lblMsg.Location = New System.Drawing.Point(416, 104)
      Me.lblMsg.Name = "lblMsg"
      Me.lblMsg.Size = New System.Drawing.Size(160, 23)
      Me.lblMsg.TabIndex = 32
      '
      'Label4
      '
      Me.Label4.AutoSize = True
      Me.Label4.Location = New System.Drawing.Point(416, 8)
      Me.Label4.Name = "Label4"
      Me.Label4.Size = New System.Drawing.Size(99, 13)
      Me.Label4.TabIndex = 31
      Me.Label4.Text = "Test Product Name"
      '
      'txtName
      '
      Me.txtName.Location = New System.Drawing.Point(416, 24)
      Me.txtName.Name = "txtName"
      Me.txtName.Size = New System.Drawing.Size(160, 20)
      Me.txtName.TabIndex = 30
      '
      'GroupBox2
      '
      Me.GroupBox2.Controls.Add(Me.grdConstruction)
      Me.GroupBox2.Location = New System.Drawing.Point(8, 136)
      Me.GroupBox2.Name = "GroupBox2"
      Me.GroupBox2.Size = New System.Drawing.Size(272, 328)
      Me.GroupBox2.TabIndex = 29
      Me.GroupBox2.TabStop = False
      Me.GroupBox2.Text = "Construction Data"
      '
      'grdConstruction
      '
      Me.grdConstruction.CaptionHeight = 17
      Me.grdConstruction.CaptionStyle = Style1
      Me.grdConstruction.CollapseColor = System.Drawing.Color.Black
      Me.grdConstruction.EditorStyle = Style2
      Me.grdConstruction.EvenRowStyle = Style3
      Me.grdConstruction.ExpandColor = System.Drawing.Color.Black
      Me.grdConstruction.FilterBarStyle = Style4
      Me.grdConstruction.FooterStyle = Style5
      Me.grdConstruction.GroupByCaption = "Drag a column header here to group by that column"
      Me.grdConstruction.GroupStyle = Style6
      Me.grdConstruction.HeadingStyle = Style7
      Me.grdConstruction.HighLightRowStyle = Style8
      Me.grdConstruction.Images.Add(CType(resources.GetObject("grdConstruction.Images"), System.Drawing.Image))
      Me.grdConstruction.InactiveStyle = Style9
      Me.grdConstruction.Location = New System.Drawing.Point(16, 24)
      Me.grdConstruction.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
      Me.grdConstruction.Name = "grdConstruction"
      Me.grdConstruction.OddRowStyle = Style10
      Me.grdConstruction.PreviewInfo.Location = New System.Drawing.Point(0, 0)
      Me.grdConstruction.PreviewInfo.Size = New System.Drawing.Size(0, 0)
      Me.grdConstruction.PreviewInfo.ZoomFactor = 75
      Me.grdConstruction.PrintInfo.PageSettings = CType(resources.GetObject("grdConstruction.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
      Me.grdConstruction.PrintInfo.ShowOptionsDialog = False
      Me.grdConstruction.RecordSelectorStyle = Style11
      Me.grdConstruction.RecordSelectorWidth = 17
      Me.grdConstruction.RowDivider.Color = System.Drawing.Color.DarkGray
      Me.grdConstruction.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.Single
      Me.grdConstruction.RowHeight = 15
      Me.grdConstruction.RowSubDividerColor = System.Drawing.Color.DarkGray
      Me.grdConstruction.SelectedStyle = Style12
      Me.grdConstruction.Size = New System.Drawing.Size(240, 296)
      Me.grdConstruction.Style = Style13
      Me.grdConstruction.TabIndex = 0
      Me.grdConstruction.Text = "Construction Data"
      Me.grdConstruction.PropBag = resources.GetString("grdConstruction.PropBag")
      '
      'GroupBox4
      '
      Me.GroupBox4.Controls.Add(Me.lblBVal)
      Me.GroupBox4.Location = New System.Drawing.Point(304, 368)
      Me.GroupBox4.Name = "GroupBox4"
      Me.GroupBox4.Size = New System.Drawing.Size(272, 56)
      Me.GroupBox4.TabIndex = 28
      Me.GroupBox4.TabStop = False
      Me.GroupBox4.Text = "B-Value"
      '
      'lblBVal
      '
      Me.lblBVal.Location = New System.Drawing.Point(16, 24)
      Me.lblBVal.Name = "lblBVal"
      Me.lblBVal.Size = New System.Drawing.Size(248, 23)
      Me.lblBVal.TabIndex = 0
      '
      'GroupBox3
      '
      Me.GroupBox3.Controls.Add(Me.grdAValues)
      Me.GroupBox3.Location = New System.Drawing.Point(304, 136)
      Me.GroupBox3.Name = "GroupBox3"
      Me.GroupBox3.Size = New System.Drawing.Size(272, 224)
      Me.GroupBox3.TabIndex = 27
      Me.GroupBox3.TabStop = False
      Me.GroupBox3.Text = "A-Value Data"
      '
      'grdAValues
      '
      Me.grdAValues.CaptionHeight = 17
      Me.grdAValues.CaptionStyle = Style14
      Me.grdAValues.CollapseColor = System.Drawing.Color.Black
      Me.grdAValues.EditorStyle = Style15
      Me.grdAValues.EvenRowStyle = Style16
      Me.grdAValues.ExpandColor = System.Drawing.Color.Black
      Me.grdAValues.FilterBarStyle = Style17
      Me.grdAValues.FooterStyle = Style18
      Me.grdAValues.GroupByCaption = "Drag a column header here to group by that column"
      Me.grdAValues.GroupStyle = Style19
      Me.grdAValues.HeadingStyle = Style20
      Me.grdAValues.HighLightRowStyle = Style21
      Me.grdAValues.Images.Add(CType(resources.GetObject("grdAValues.Images"), System.Drawing.Image))
      Me.grdAValues.InactiveStyle = Style22
      Me.grdAValues.Location = New System.Drawing.Point(16, 24)
      Me.grdAValues.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
      Me.grdAValues.Name = "grdAValues"
      Me.grdAValues.OddRowStyle = Style23
      Me.grdAValues.PreviewInfo.Location = New System.Drawing.Point(0, 0)
      Me.grdAValues.PreviewInfo.Size = New System.Drawing.Size(0, 0)
      Me.grdAValues.PreviewInfo.ZoomFactor = 75
      Me.grdAValues.PrintInfo.PageSettings = CType(resources.GetObject("grdAValues.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
      Me.grdAValues.PrintInfo.ShowOptionsDialog = False
      Me.grdAValues.RecordSelectorStyle = Style24
      Me.grdAValues.RecordSelectorWidth = 17
      Me.grdAValues.RowDivider.Color = System.Drawing.Color.DarkGray
      Me.grdAValues.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.Single
      Me.grdAValues.RowHeight = 15
      Me.grdAValues.RowSubDividerColor = System.Drawing.Color.DarkGray
      Me.grdAValues.SelectedStyle = Style25
      Me.grdAValues.Size = New System.Drawing.Size(240, 192)
      Me.grdAValues.Style = Style26
      Me.grdAValues.TabIndex = 0
      Me.grdAValues.Text = "A-Values"
      Me.grdAValues.PropBag = resources.GetString("grdAValues.PropBag")
      '
      'TabPage2
      '
      Me.TabPage2.Controls.Add(Me.Label6)
      Me.TabPage2.Controls.Add(Me.btnDelete)
      Me.TabPage2.Controls.Add(Me.btnReset)
      Me.TabPage2.Controls.Add(Me.Label5)
      Me.TabPage2.Controls.Add(Me.btnRetrieve)
      Me.TabPage2.Controls.Add(Me.btnRemove)
      Me.TabPage2.Controls.Add(Me.btnAdd)
      Me.TabPage2.Controls.Add(Me.GroupBox6)
      Me.TabPage2.Controls.Add(Me.GroupBox5)
      Me.TabPage2.Controls.Add(Me.GroupBox1)
      Me.TabPage2.Controls.Add(Me.btnUpdate)
      Me.TabPage2.Controls.Add(Me.grdElements)
      Me.TabPage2.Location = New System.Drawing.Point(4, 22)
      Me.TabPage2.Name = "TabPage2"
      Me.TabPage2.Size = New System.Drawing.Size(632, 478)
      Me.TabPage2.TabIndex = 1
      Me.TabPage2.Text = "Experimental Elements"
      Me.TabPage2.UseVisualStyleBackColor = True
      '
      'Label6
      '
      Me.Label6.AutoSize = True
      Me.Label6.Location = New System.Drawing.Point(16, 192)
      Me.Label6.Name = "Label6"
      Me.Label6.Size = New System.Drawing.Size(260, 13)
      Me.Label6.TabIndex = 13
      Me.Label6.Text = "If you do not specify fields, all of them will be returned."
      '
      'btnDelete
      '
      Me.btnDelete.Enabled = False
      Me.btnDelete.Location = New System.Drawing.Point(319, 440)
      Me.btnDelete.Name = "btnDelete"
      Me.btnDelete.Size = New System.Drawing.Size(75, 23)
      Me.btnDelete.TabIndex = 12
      Me.btnDelete.Text = "&Delete"
      '
      'btnReset
      '
      Me.btnReset.Location = New System.Drawing.Point(328, 176)
      Me.btnReset.Name = "btnReset"
      Me.btnReset.Size = New System.Drawing.Size(64, 23)
      Me.btnReset.TabIndex = 11
      Me.btnReset.Text = "Reset"
      '
      'Label5
      '
      Me.Label5.AutoSize = True
      Me.Label5.Location = New System.Drawing.Point(16, 176)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(234, 13)
      Me.Label5.TabIndex = 10
      Me.Label5.Text = "Select an element and one or more fields to edit."
      '
      'btnRetrieve
      '
      Me.btnRetrieve.Enabled = False
      Me.btnRetrieve.Location = New System.Drawing.Point(448, 176)
      Me.btnRetrieve.Name = "btnRetrieve"
      Me.btnRetrieve.Size = New System.Drawing.Size(168, 23)
      Me.btnRetrieve.TabIndex = 9
      Me.btnRetrieve.Text = "Retrieve Element Data"
      '
      'btnRemove
      '
      Me.btnRemove.Location = New System.Drawing.Point(408, 96)
      Me.btnRemove.Name = "btnRemove"
      Me.btnRemove.Size = New System.Drawing.Size(24, 23)
      Me.btnRemove.TabIndex = 8
      Me.btnRemove.Text = "<"
      '
      'btnAdd
      '
      Me.btnAdd.Location = New System.Drawing.Point(408, 56)
      Me.btnAdd.Name = "btnAdd"
      Me.btnAdd.Size = New System.Drawing.Size(24, 23)
      Me.btnAdd.TabIndex = 7
      Me.btnAdd.Text = ">"
      '
      'GroupBox6
      '
      Me.GroupBox6.Controls.Add(Me.lstTo)
      Me.GroupBox6.Location = New System.Drawing.Point(448, 16)
      Me.GroupBox6.Name = "GroupBox6"
      Me.GroupBox6.Size = New System.Drawing.Size(168, 152)
      Me.GroupBox6.TabIndex = 6
      Me.GroupBox6.TabStop = False
      Me.GroupBox6.Text = "Fields to Query"
      '
      'lstTo
      '
      Me.lstTo.Location = New System.Drawing.Point(8, 24)
      Me.lstTo.Name = "lstTo"
      Me.lstTo.Size = New System.Drawing.Size(152, 121)
      Me.lstTo.TabIndex = 3
      '
      'GroupBox5
      '
      Me.GroupBox5.Controls.Add(Me.lstFrom)
      Me.GroupBox5.Location = New System.Drawing.Point(224, 16)
      Me.GroupBox5.Name = "GroupBox5"
      Me.GroupBox5.Size = New System.Drawing.Size(168, 152)
      Me.GroupBox5.TabIndex = 5
      Me.GroupBox5.TabStop = False
      Me.GroupBox5.Text = "Fields Available"
      '
      'lstFrom
      '
      Me.lstFrom.Location = New System.Drawing.Point(8, 24)
      Me.lstFrom.Name = "lstFrom"
      Me.lstFrom.Size = New System.Drawing.Size(152, 121)
      Me.lstFrom.TabIndex = 3
      '
      'GroupBox1
      '
      Me.GroupBox1.Controls.Add(Me.lstElements)
      Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
      Me.GroupBox1.Name = "GroupBox1"
      Me.GroupBox1.Size = New System.Drawing.Size(184, 152)
      Me.GroupBox1.TabIndex = 2
      Me.GroupBox1.TabStop = False
      Me.GroupBox1.Text = "Elements"
      '
      'lstElements
      '
      Me.lstElements.Location = New System.Drawing.Point(8, 24)
      Me.lstElements.Name = "lstElements"
      Me.lstElements.Size = New System.Drawing.Size(168, 121)
      Me.lstElements.TabIndex = 0
      '
      'btnUpdate
      '
      Me.btnUpdate.Enabled = False
      Me.btnUpdate.Location = New System.Drawing.Point(238, 440)
      Me.btnUpdate.Name = "btnUpdate"
      Me.btnUpdate.Size = New System.Drawing.Size(75, 23)
      Me.btnUpdate.TabIndex = 1
      Me.btnUpdate.Text = "&Update"
      '
      'grdElements
      '
      Me.grdElements.AllowDelete = True
      Me.grdElements.AlternatingRows = True
      Me.grdElements.CaptionHeight = 17
      Me.grdElements.CaptionStyle = Style27
      Me.grdElements.CollapseColor = System.Drawing.Color.Black
      Me.grdElements.EditorStyle = Style28
      Me.grdElements.EvenRowStyle = Style29
      Me.grdElements.ExpandColor = System.Drawing.Color.Black
      Me.grdElements.FilterBarStyle = Style30
      Me.grdElements.FooterStyle = Style31
      Me.grdElements.GroupByCaption = "Drag a column header here to group by that column"
      Me.grdElements.GroupStyle = Style32
      Me.grdElements.HeadingStyle = Style33
      Me.grdElements.HighLightRowStyle = Style34
      Me.grdElements.Images.Add(CType(resources.GetObject("grdElements.Images"), System.Drawing.Image))
      Me.grdElements.InactiveStyle = Style35
      Me.grdElements.Location = New System.Drawing.Point(16, 216)
      Me.grdElements.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
      Me.grdElements.Name = "grdElements"
      Me.grdElements.OddRowStyle = Style36
      Me.grdElements.PreviewInfo.Location = New System.Drawing.Point(0, 0)
      Me.grdElements.PreviewInfo.Size = New System.Drawing.Size(0, 0)
      Me.grdElements.PreviewInfo.ZoomFactor = 75
      Me.grdElements.PrintInfo.PageSettings = CType(resources.GetObject("grdElements.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
      Me.grdElements.PrintInfo.ShowOptionsDialog = False
      Me.grdElements.RecordSelectorStyle = Style37
      Me.grdElements.RecordSelectorWidth = 17
      Me.grdElements.RowDivider.Color = System.Drawing.Color.DarkGray
      Me.grdElements.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.Single
      Me.grdElements.RowHeight = 15
      Me.grdElements.RowSubDividerColor = System.Drawing.Color.DarkGray
      Me.grdElements.SelectedStyle = Style38
      Me.grdElements.Size = New System.Drawing.Size(600, 200)
      Me.grdElements.Style = Style39
      Me.grdElements.TabIndex = 0
      Me.grdElements.Text = "Experimental Elements"
      Me.grdElements.PropBag = resources.GetString("grdElements.PropBag")
      '
      'btnExportFile
      '
      Me.btnExportFile.Enabled = False
      Me.btnExportFile.Location = New System.Drawing.Point(16, 529)
      Me.btnExportFile.Name = "btnExportFile"
      Me.btnExportFile.Size = New System.Drawing.Size(144, 23)
      Me.btnExportFile.TabIndex = 14
      Me.btnExportFile.Text = "Export Product File"
      '
      'frmRosaData
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(670, 564)
      Me.Controls.Add(Me.btnExportFile)
      Me.Controls.Add(Me.TabControl1)
      Me.Controls.Add(Me.btnClose)
      Me.Controls.Add(Me.chkShowElements)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
      Me.MaximizeBox = False
      Me.Name = "frmRosaData"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Performance Data Viewer"
      Me.TabControl1.ResumeLayout(False)
      Me.TabPage1.ResumeLayout(False)
      Me.TabPage1.PerformLayout()
      Me.GroupBox2.ResumeLayout(False)
      CType(Me.grdConstruction, System.ComponentModel.ISupportInitialize).EndInit()
      Me.GroupBox4.ResumeLayout(False)
      Me.GroupBox3.ResumeLayout(False)
      CType(Me.grdAValues, System.ComponentModel.ISupportInitialize).EndInit()
      Me.TabPage2.ResumeLayout(False)
      Me.TabPage2.PerformLayout()
      Me.GroupBox6.ResumeLayout(False)
      Me.GroupBox5.ResumeLayout(False)
      Me.GroupBox1.ResumeLayout(False)
      CType(Me.grdElements, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

  End Sub

#End Region 
End Class
