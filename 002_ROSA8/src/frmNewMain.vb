' Holds the main form's shared state: the designer's control fields, project and drawing objects,
' ion and scaling tables, status flags, and named integer codes for option sets, combo boxes,
' buttons and spreadsheet columns. No methods are declared here. Each value is a field of the one
' form instance, so every handler in the partial class reads and writes the same flags and saved
' figures. Option Strict Off permits late binding and implicit narrowing conversions throughout
' the class.
Option Strict Off
Option Explicit On


Imports ROSA8.modMain
Imports ROSA8.modTranslation
Imports ROSA8.MAINSPREAD
Imports ROSA8.modStandard
Imports ROSA8.modCalculations
Imports ROSA8.modSubSpread

Imports System
Imports System.Math
Imports RosaCalcEngine2.CommonClass.Enums
Imports RosaCalcEngine2.CommonClass.DataStorage
Imports RosaCalcEngine2.CommonClass.PhreeqIO
Imports System.ComponentModel
Imports System.CodeDom

Imports CSUIFramework
Imports System.Messaging

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmNewMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Container the Windows Forms designer uses to hold components that must be disposed with the
	''' form.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Seven case radio buttons, numbered 3 through 9, declared WithEvents so that Handles clauses
	''' can bind their events.
	''' </summary>
	Friend WithEvents rbCase3 As System.Windows.Forms.RadioButton
	Friend WithEvents rbCase4 As System.Windows.Forms.RadioButton
	Friend WithEvents rbCase5 As System.Windows.Forms.RadioButton
	Friend WithEvents rbCase6 As System.Windows.Forms.RadioButton
	Friend WithEvents rbCase7 As System.Windows.Forms.RadioButton
	Friend WithEvents rbCase8 As System.Windows.Forms.RadioButton
	Friend WithEvents rbCase9 As System.Windows.Forms.RadioButton
	Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents CaseBar As System.Windows.Forms.TrackBar
	Friend WithEvents lblSysTempUnit As System.Windows.Forms.Label
	Friend WithEvents lblHysTemp As System.Windows.Forms.Label
	Friend WithEvents lblCase2 As System.Windows.Forms.Label
	Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
	Friend WithEvents lblCalcRecovery As System.Windows.Forms.Label
	Friend WithEvents lblCalcFeed As System.Windows.Forms.Label
	Friend WithEvents lblCalcPerm As System.Windows.Forms.Label
	Friend WithEvents lblPumpPct As System.Windows.Forms.Label
	Friend WithEvents grpLeakage As System.Windows.Forms.GroupBox
	Friend WithEvents lblMgLeakUnit As System.Windows.Forms.Label
	Friend WithEvents lblCaLeakUnit As System.Windows.Forms.Label
	Friend WithEvents lblMgLeak As System.Windows.Forms.Label
	Friend WithEvents lblCaLeak As System.Windows.Forms.Label
	Friend WithEvents txtMgLeak As System.Windows.Forms.TextBox
	Friend WithEvents txtCaLeak As System.Windows.Forms.TextBox
	Friend WithEvents lblBlend As System.Windows.Forms.Label
	Friend WithEvents lblISD As System.Windows.Forms.Label
	Friend WithEvents lblGray As System.Windows.Forms.Label
	Friend WithEvents btnCopy As System.Windows.Forms.Button
	Friend WithEvents btnExport As System.Windows.Forms.Button
	Friend WithEvents btnPrint As System.Windows.Forms.Button
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents grpUnitsSet As System.Windows.Forms.GroupBox
	Friend WithEvents rbMetric As System.Windows.Forms.RadioButton
	Friend WithEvents rbEnglish As System.Windows.Forms.RadioButton
	Friend WithEvents btnEvaHelp As System.Windows.Forms.Button
	Friend WithEvents lblPB2 As System.Windows.Forms.Label
	Friend WithEvents pbSpread As System.Windows.Forms.ProgressBar
	Friend WithEvents lblPctCarbon As System.Windows.Forms.Label
	Friend WithEvents lblNoDegas As System.Windows.Forms.Label
	Friend WithEvents lblCo2Press As System.Windows.Forms.Label
	''' <summary>
	''' Spreadsheet grid from the FarPoint Spread library, paired with its first sheet view on the
	''' next line.
	''' </summary>
	Friend WithEvents FpSpread1 As FarPoint.Win.Spread.FpSpread
	Friend WithEvents FpSpread1_Sheet1 As FarPoint.Win.Spread.SheetView
	Friend WithEvents cboCase As System.Windows.Forms.ComboBox
	Friend WithEvents lblRecirc2 As System.Windows.Forms.Label
	Friend WithEvents lblRecirc1 As System.Windows.Forms.Label
	Friend WithEvents chkSmallComm As System.Windows.Forms.CheckBox
	Friend WithEvents btnManage As System.Windows.Forms.Button
	Friend WithEvents mnuBatch As System.Windows.Forms.ToolStripMenuItem

	''' <summary>
	''' Project and drawing objects start as Nothing and must be assigned before any member that
	''' dereferences them runs.
	''' </summary>
	Private oDrawing As cDrawing
	Private oProject As cROSAProject

	''' <summary>
	''' Ion and scaling tables are likewise Nothing until created.
	''' </summary>
	Private IonT As clsIonTable
	Private ScalingT As clsScalingTable


	''' <summary>
	''' Guard flags default to False; they let event handlers tell load, file-open and case-change
	''' work apart from user edits.
	''' </summary>
	Private bFormLoaded As Boolean
	Private bFileOpening As Boolean
	Private bCaseChanging As Boolean

	Private ReportForm As frmReport
	''' <summary>
	''' Short constant, so any pressure compared with it is bounded at 2000.
	''' </summary>
	Private Const MaxPressure As Short = 2000
	''' <summary>
	''' String codes, not numbers, marking a value as calculated ("2"), specified ("1") or neither
	''' ("0"); comparisons must use these string forms.
	''' </summary>
	Const CALC As String = "2"
	Const SPEC As String = "1"
	Const NONE As String = "0"

	''' <summary>
	''' Dim and Const at class level default to Private in Visual Basic, so these fields are visible
	''' only inside this class.
	''' </summary>
	Dim nCostGridRows As Integer
	Dim mblnUseSameElement As Boolean
	Dim mblnSameBackPressure As Boolean
	Dim mblnScaleCalced As Boolean
	Dim bDirectClickOnStageCombo As Boolean
	Dim sBalChem As String
	Dim sUnitsID As String
	Dim sDir As String
	Dim sCompany As String
	Dim sName As String
	Dim sTemp As String
	Dim sReportLanguage As String

	'UPGRADE_WARNING: Arrays in structure OrderFlux may need to be initialized before they can be used. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BD4-BE9B-BC9D22794CDC"'

	'UPGRADE_WARNING: Arrays in structure OrderFeed may need to be initialized before they can be used. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BD4-BE9B-BC9D22794CDC"'

	'UPGRADE_WARNING: Arrays in structure OrderRec may need to be initialized before they can be used. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BD4-BE9B-BC9D22794CDC"'

	Private mblnEnableScaling As Boolean

	''' <summary>
	''' Dynamic arrays with no bounds, so they stay Nothing until a ReDim or an assignment sizes
	''' them.
	''' </summary>
	Private mstrppMCaCO3() As String
	Private mstrEqConc() As String
	Private mstrBalCatIon As String
	Private mstrBalAnion As String
	Private mstrDosingCatIon As String
	Private mstrDosingAnion As String

	'edits (in dec 08)
	Const MCS_TXT_SCALE_PH As Short = 0
	''' <summary>
	''' Indices for the scaling text boxes, 0 through 6; index 0 is the pH constant on the line
	''' above.
	''' </summary>
	Const MCS_TXT_SCALE_TEMP As Short = 1
	Const MCS_TXT_SCALE_MISC As Short = 2
	Const MCS_TXT_SCALE_RECOVERY As Short = 3
	Const MCS_TXT_SCALE_LSI As Short = 4
	Const MCS_TXT_SCALE_MG_LEAK As Short = 5
	Const MCS_TXT_SCALE_CA_LEAK As Short = 6
	''' <summary>
	''' Degassing option indices; 0 means no degassing.
	''' </summary>
	Const MCC_OPT_NODEGAS As Short = 0
	Const MCC_OPT_PCT_C_REMOVAL As Short = 1
	Const MCC_OPT_PCT_AIR_EQUI As Short = 2
	Const MC_CBO_PASS_NUM As Short = 6
	Const MC_CBO_PVS As Short = 7
	Const MC_CBO_STAGES_IN_PASS As Short = 12
	''' <summary>
	''' Recirculation check boxes: 0 for pass and 1 for stage.
	''' </summary>
	Const CHK_PASS_RECIRC As Short = 0
	Const CHK_STAGE_RECIRC As Short = 1
	Const CMD_SCALE_PH As Short = 0
	Const CMD_SCALE_LSI As Short = 1
	Const CMD_SCALE_IONEX As Short = 2

	''' <summary>
	''' Feed grid column indices. Columns 3, 4 and 6 have no name here.
	''' </summary>
	Const COL_MAT_ID As Short = 0
	Const COL_MAT_NAME As Short = 1
	Const COL_CHARGE As Short = 2
	Const COL_CONC_UNIT As Short = 5
	Const COL_CA_FACTOR As Short = 7
	Const COL_MAT_WM As Short = 8
	Const COL_MAT_EQWM As Short = 9
	Const COL_MAT_ION_STRENGTH As Short = 10
	Const COL_MAT_BALANCED_CONC As Short = 11
	Const COL_TOTAL_CONC As Short = 12
	''' <summary>
	''' Column count, one past the highest named index (12 + 1 = 13), giving columns 0 through 12.
	''' </summary>
	Const TOTAL_NUM_FEED_COL As Short = 13




	''' <summary>
	''' Scaling grid columns 0 through 3; TOTAL_SCALE_COL is 3 + 1 = 4.
	''' </summary>
	Const COL_SCALE_HEADER As Short = 0
	Const COL_SCALE_FEED As Short = 1
	Const COL_SCALE_ADJUST As Short = 2
	Const COL_SCALE_REJECT As Short = 3
	Const TOTAL_SCALE_COL As Short = 4
	''' <summary>
	''' Two separate option groups both start at 0, so a 0 means different things depending on which
	''' group is being read.
	''' </summary>
	Const OPT_SCALE_NO_CHEMICAL As Short = 0
	Const OPT_SCALE_ADJUST As Short = 1
	Const OPT_SCALE_SOFTENING As Short = 2
	Const OPT_SCALE_USE_ORIGINAL As Short = 0
	Const OPT_SCALE_USE_ADJUST As Short = 1
	''' <summary>
	''' Five ion adjustment modes, 0 through 4.
	''' </summary>
	Const AdjustNaorCl As Short = 0
	Const AdjustCaorSO4 As Short = 1
	Const AdjustCations As Short = 2
	Const AdjustAnions As Short = 3
	Const AdjustBoth As Short = 4
	''' <summary>
	''' Pump efficiency as a fraction; 0.8 means 80 percent.
	''' </summary>
	Const DEFAULT_PUMP_EFFICIENCY As Double = 0.8
	''' <summary>
	''' Minimum boost pressure, a tiny positive number rather than zero.
	''' </summary>
	Const CONST_MINBOOST_PRESS As Double = 0.00000001

	'041311 to clear DT
	Private bCancelBatch As Boolean

	''' <summary>
	''' Saved temperature, and below it each pass's feed flow, permeate flow, recovery and permeate
	''' flux. Each value is a Double that reads 0 until it is stored.
	''' </summary>
	Private dRestoreOriginalTemp As Double

	Private dRestoreOriginalP1FeedFlow As Double
	Private dRestoreOriginalP1PermFlow As Double
	Private dRestoreOriginalP1Recovery As Double
	Private dRestoreOriginalP1PermFlux As Double
	Private dRestoreOriginalP2FeedFlow As Double
	Private dRestoreOriginalP2PermFlow As Double
	Private dRestoreOriginalP2Recovery As Double
	Private dRestoreOriginalP2PermFlux As Double

	''' <summary>
	''' The tooltip is built by a field initializer, so it exists from construction, before any load
	''' code runs.
	''' </summary>
	Private ttBlendMsg As New ToolTip
	Private bInvalidFolder As Boolean
End Class
