Partial Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Declares controls of frmNewMain as Friend WithEvents fields, so code elsewhere in the
    ''' assembly can reach them and methods in any part of the class can bind to their events with
    ''' Handles clauses. Because these fields are WithEvents, assigning a different control object
    ''' to one of them moves every Handles-bound handler from the old control to the new one.
    ''' </summary>
    Friend WithEvents rbPctCarbonRem As System.Windows.Forms.RadioButton
    Friend WithEvents rbNoDegas As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' A TextBox only holds a String in Text, so any code that uses this as a number has to parse
    ''' it first and handle text that does not parse.
    ''' </summary>
    Friend WithEvents txtPctDegas As System.Windows.Forms.TextBox
    Friend WithEvents grpPassConfig As System.Windows.Forms.GroupBox
    Friend WithEvents lblOpTemp As System.Windows.Forms.Label
    Friend WithEvents lblFF As System.Windows.Forms.Label
    Friend WithEvents lblStages As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown keeps Value as a Decimal clamped between Minimum and Maximum, so a value used
    ''' as a count needs converting to an integer type, and out-of-range entries are pulled back
    ''' into range.
    ''' </summary>
    Friend WithEvents udStagesInPass As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtOpTemp As System.Windows.Forms.TextBox
    Friend WithEvents txtFoulingFactor As System.Windows.Forms.TextBox
    Friend WithEvents lblOpTempUnit As System.Windows.Forms.Label
    Friend WithEvents txtConfigPermFlow As System.Windows.Forms.TextBox
    Friend WithEvents lblCfgPermFlux As System.Windows.Forms.Label
    Friend WithEvents lblCfgRecovery As System.Windows.Forms.Label
    Friend WithEvents lblCfgFeedFlow As System.Windows.Forms.Label
    Friend WithEvents lblCfgPermFlow As System.Windows.Forms.Label
    Friend WithEvents txtConfigPermFlux As System.Windows.Forms.TextBox
    Friend WithEvents txtConfigFeedFlow As System.Windows.Forms.TextBox
    Friend WithEvents txtConfigRecovery As System.Windows.Forms.TextBox
    Friend WithEvents grpRecir As System.Windows.Forms.GroupBox
    Friend WithEvents lblPermFluxUnit As System.Windows.Forms.Label
    Friend WithEvents lblCfgFeedFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblCfgRecUnit As System.Windows.Forms.Label
    Friend WithEvents lblCfgPermFlowUnit As System.Windows.Forms.Label
    ''' <summary>
    ''' Each CheckBox toggles Checked on its own, and CheckedChanged fires whether the code or the
    ''' user changes the state.
    ''' </summary>
    Friend WithEvents chkRecirc2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkRecirc1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkBlendPerm As System.Windows.Forms.CheckBox
    Friend WithEvents txtPass2ConcFlow As System.Windows.Forms.TextBox
    Friend WithEvents txtPass1ConcFlow As System.Windows.Forms.TextBox
    Friend WithEvents txtBlendPermFlow As System.Windows.Forms.TextBox
    Friend WithEvents lblPass2ConcFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblPass1ConcFlowUnit As System.Windows.Forms.Label
    Friend WithEvents lblBlendPermFlowUnit As System.Windows.Forms.Label
    Friend WithEvents grpStageConfig As System.Windows.Forms.GroupBox
    Friend WithEvents btnSetMaxPassRecycle As System.Windows.Forms.Button
    Friend WithEvents grpCfg As System.Windows.Forms.GroupBox
    Friend WithEvents lblStageInPass As System.Windows.Forms.Label
    ''' <summary>
    ''' A ComboBox reports SelectedIndex as -1 while nothing is selected, so handlers that index a
    ''' list with it must allow for that case.
    ''' </summary>
    Friend WithEvents cboStageInPass As System.Windows.Forms.ComboBox
    Friend WithEvents chkHybrid As System.Windows.Forms.CheckBox
    Friend WithEvents btnISDHelp As System.Windows.Forms.Button
    Friend WithEvents txtFeedPress As System.Windows.Forms.TextBox
    Friend WithEvents lblFeedPress As System.Windows.Forms.Label
    Friend WithEvents lblConfigFeedPressUnit As System.Windows.Forms.Label
    Friend WithEvents lblBoost As System.Windows.Forms.Label
    Friend WithEvents cboBoost As System.Windows.Forms.ComboBox
    Friend WithEvents lblBackPressUnit As System.Windows.Forms.Label
    Friend WithEvents txtBackPress As System.Windows.Forms.TextBox
    Friend WithEvents lblBackPress As System.Windows.Forms.Label
    Friend WithEvents txtPumpEff As System.Windows.Forms.TextBox
    Friend WithEvents lblPumpEff As System.Windows.Forms.Label
    Friend WithEvents chkSameBackPressure As System.Windows.Forms.CheckBox
    Friend WithEvents lblNumPressVes As System.Windows.Forms.Label
    Friend WithEvents lblNumElementsPer As System.Windows.Forms.Label
    Friend WithEvents lblTotalElements As System.Windows.Forms.Label
    Friend WithEvents txtNumElements As System.Windows.Forms.TextBox
    Friend WithEvents txtNumPV As System.Windows.Forms.TextBox
    Friend WithEvents lblTotalElementsInStage As System.Windows.Forms.Label
    Friend WithEvents btnSpecs As System.Windows.Forms.Button
    Friend WithEvents cboElements As System.Windows.Forms.ComboBox
    Friend WithEvents lblProducts As System.Windows.Forms.Label
    Friend WithEvents chkUseSameElement As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' The WebBrowser control hosts an embedded browser inside the form, and content loads
    ''' asynchronously after navigation starts.
    ''' </summary>
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    ''' <summary>
    ''' Radio buttons in the same parent container are mutually exclusive. Checking one raises
    ''' CheckedChanged on both the button being cleared and the one being set, so a handler should
    ''' test Checked before acting.
    ''' </summary>
    Friend WithEvents rbCase1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbCase2 As System.Windows.Forms.RadioButton
#End Region

End Class
