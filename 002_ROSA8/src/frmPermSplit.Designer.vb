Partial Class frmPermSplit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dg1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cboIons As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPermSplit))
        Dim Style1 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style10 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style2 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style3 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style4 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style5 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style6 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style7 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style8 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style9 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style11 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style12 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Dim Style13 As C1.Win.C1TrueDBGrid.Style = New C1.Win.C1TrueDBGrid.Style
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.dg1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cboIons = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblMsg = New System.Windows.Forms.Label
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnContinue
        '
        Me.btnContinue.AccessibleDescription = Nothing
        Me.btnContinue.AccessibleName = Nothing
        resources.ApplyResources(Me.btnContinue, "btnContinue")
        Me.btnContinue.BackgroundImage = Nothing
        Me.btnContinue.Font = Nothing
        Me.btnContinue.Name = "btnContinue"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = Nothing
        Me.btnCancel.AccessibleName = Nothing
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackgroundImage = Nothing
        Me.btnCancel.Font = Nothing
        Me.btnCancel.Name = "btnCancel"
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        'dg1
        '
        Me.dg1.AccessibleDescription = Nothing
        Me.dg1.AccessibleName = Nothing
        resources.ApplyResources(Me.dg1, "dg1")
        Me.dg1.BackgroundImage = Nothing
        Me.dg1.CaptionStyle = Style1
        Me.dg1.ChildGrid = Nothing
        Me.dg1.EditorStyle = Style10
        Me.dg1.EvenRowStyle = Style2
        Me.dg1.FilterBarStyle = Style3
        Me.dg1.Font = Nothing
        Me.dg1.FooterStyle = Style4
        Me.dg1.GroupStyle = Style5
        Me.dg1.HeadingStyle = Style6
        Me.dg1.HighLightRowStyle = Style7
        Me.dg1.Images.Add(CType(resources.GetObject("dg1.Images"), System.Drawing.Image))
        Me.dg1.InactiveStyle = Style8
        Me.dg1.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.dg1.Name = "dg1"
        Me.dg1.OddRowStyle = Style9
        Me.dg1.PictureAddnewRow = Nothing
        Me.dg1.PictureCurrentRow = Nothing
        Me.dg1.PictureFilterBar = Nothing
        Me.dg1.PictureFooterRow = Nothing
        Me.dg1.PictureHeaderRow = Nothing
        Me.dg1.PictureModifiedRow = Nothing
        Me.dg1.PictureStandardRow = Nothing
        Me.dg1.PreviewInfo.AllowSizing = CType(resources.GetObject("dg1.PreviewInfo.AllowSizing"), Boolean)
        Me.dg1.PreviewInfo.Caption = resources.GetString("dg1.PreviewInfo.Caption")
        Me.dg1.PreviewInfo.Location = CType(resources.GetObject("dg1.PreviewInfo.Location"), System.Drawing.Point)
        Me.dg1.PreviewInfo.Size = CType(resources.GetObject("dg1.PreviewInfo.Size"), System.Drawing.Size)
        Me.dg1.PreviewInfo.ToolBars = CType(resources.GetObject("dg1.PreviewInfo.ToolBars"), Boolean)
        Me.dg1.PreviewInfo.UIStrings.Content = CType(resources.GetObject("dg1.PreviewInfo.UIStrings.Content"), String())
        Me.dg1.PreviewInfo.ZoomFactor = CType(resources.GetObject("dg1.PreviewInfo.ZoomFactor"), Double)
        Me.dg1.PrintInfo.MaxRowHeight = CType(resources.GetObject("dg1.PrintInfo.MaxRowHeight"), Integer)
        Me.dg1.PrintInfo.OwnerDrawPageFooter = CType(resources.GetObject("dg1.PrintInfo.OwnerDrawPageFooter"), Boolean)
        Me.dg1.PrintInfo.OwnerDrawPageHeader = CType(resources.GetObject("dg1.PrintInfo.OwnerDrawPageHeader"), Boolean)
        Me.dg1.PrintInfo.PageFooter = resources.GetString("dg1.PrintInfo.PageFooter")
        Me.dg1.PrintInfo.PageFooterHeight = CType(resources.GetObject("dg1.PrintInfo.PageFooterHeight"), Integer)
        Me.dg1.PrintInfo.PageHeader = resources.GetString("dg1.PrintInfo.PageHeader")
        Me.dg1.PrintInfo.PageHeaderHeight = CType(resources.GetObject("dg1.PrintInfo.PageHeaderHeight"), Integer)
        Me.dg1.PrintInfo.PageSettings = CType(resources.GetObject("dg1.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.dg1.PrintInfo.PrintHorizontalSplits = CType(resources.GetObject("dg1.PrintInfo.PrintHorizontalSplits"), Boolean)
        Me.dg1.PrintInfo.ProgressCaption = resources.GetString("dg1.PrintInfo.ProgressCaption")
        Me.dg1.PrintInfo.RepeatColumnFooters = CType(resources.GetObject("dg1.PrintInfo.RepeatColumnFooters"), Boolean)
        Me.dg1.PrintInfo.RepeatColumnHeaders = CType(resources.GetObject("dg1.PrintInfo.RepeatColumnHeaders"), Boolean)
        Me.dg1.PrintInfo.RepeatGridHeader = CType(resources.GetObject("dg1.PrintInfo.RepeatGridHeader"), Boolean)
        Me.dg1.PrintInfo.RepeatSplitHeaders = CType(resources.GetObject("dg1.PrintInfo.RepeatSplitHeaders"), Boolean)
        Me.dg1.PrintInfo.ShowOptionsDialog = CType(resources.GetObject("dg1.PrintInfo.ShowOptionsDialog"), Boolean)
        Me.dg1.PrintInfo.ShowProgressForm = CType(resources.GetObject("dg1.PrintInfo.ShowProgressForm"), Boolean)
        Me.dg1.PrintInfo.ShowSelection = CType(resources.GetObject("dg1.PrintInfo.ShowSelection"), Boolean)
        Me.dg1.PrintInfo.UseGridColors = CType(resources.GetObject("dg1.PrintInfo.UseGridColors"), Boolean)
        Me.dg1.RecordSelectorStyle = Style11
        Me.dg1.RowDivider.Color = CType(resources.GetObject("resource.Color"), System.Drawing.Color)
        Me.dg1.RowDivider.Style = CType(resources.GetObject("resource.Style"), C1.Win.C1TrueDBGrid.LineStyleEnum)
        Me.dg1.SelectedStyle = Style12
        Me.dg1.Style = Style13
        '
        'cboIons
        '
        Me.cboIons.AccessibleDescription = Nothing
        Me.cboIons.AccessibleName = Nothing
        resources.ApplyResources(Me.cboIons, "cboIons")
        Me.cboIons.BackgroundImage = Nothing
        Me.cboIons.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIons.Font = Nothing
        Me.cboIons.FormattingEnabled = True
        Me.cboIons.Name = "cboIons"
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
        Me.lblMsg.Name = "lblMsg"
        '
        'frmPermSplit
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboIons)
        Me.Controls.Add(Me.dg1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnContinue)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPermSplit"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
