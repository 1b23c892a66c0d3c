' Startup code for the main form: the constructor applies the UI language from the registry before
' building controls, and the Load handler runs the rest of startup in order. That order is: set up
' resources, check the database expiry, reset the pass/stage/case state, create a new project,
' fill the lists and grids, open a file passed on the command line, and set the status bar. Paint
' shows a one-time warning when no report language is set. Errors in Load are logged through EH
' and reported in the status strip.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Drawing.Printing

Partial Public Class frmNewMain
	Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region
#Region " New Code 07/13/2013"
	Private sTT_ISD As New ToolTip



#End Region

	''' <summary>
	''' Declared with upper bound 2, so it holds three cSystemPass references, indices 0 to 2.
	''' </summary>
	Friend PassClone(2) As cSystemPass


	''' <summary>
	''' Set during Load to the localized "None" text for zh-CN, or to "None" otherwise.
	''' </summary>
	Dim sNone As String = ""
	Dim sP2BoosterPump As String = ""

    ''' <summary>
    ''' Each of these three arrays also holds three Short values, indices 0 to 2.
    ''' </summary>
    Dim OrderFlux(2) As Short
	Dim OrderFeed(2) As Short
	Dim OrderRec(2) As Short
	Dim bFirstLoad As Boolean = True
	Public Sub New()
		MyBase.New()

		On Error GoTo Err_Handler
        Dim sLanguage As String = clsAppRegistry.GetUILanguage()
        ' Both cultures are set before InitializeComponent so the controls load localized
        ' resources.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(sLanguage)
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(sLanguage)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
		Exit Sub
Err_Handler:
		' After an error, InitializeComponent is skipped, because the jump to the handler passes
		' over it.
		MessageBox.Show(Err.Description, "Error in Constructor", MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

    ''' <summary>
    ''' Main runs first, then the resource manager is created, because the zh-CN branches below all
    ''' read strings through rm.
    ''' </summary>
    Private Sub frmNewMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim message As String = ""
        Dim canExtend As Boolean = False
        On Error GoTo Err_Handler
        Main()
        rm = New System.Resources.ResourceManager("ROSA8.Strings", Me.GetType().Assembly)
        Dim iLoop, nMaxCase As Short
        Dim strUrl As String
        Dim sErr As String = ""

        ' The English text is the default, and zh-CN replaces it from resources.
        message = "The current database file of ZENTAVIK(tm) elements has expired."
        message += vbNewLine
        message += "Please visit " + GetDownloadURL() + " to upgrade your database with the latest elements and most current information for the most accurate ROSA projections."
        message += vbNewLine
        Dim caption As String = "Expiration Notice"

        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            message = rm.GetString("DBHasExpired1")
            message += GetDownloadURL()
            message += rm.GetString("DBHasExpired2")
            caption = rm.GetString("ExpNotice")
        End If

        ' An empty expiry string shows the expired notice, and End then stops the application.
        If cState.sExpDate = "" Then
            System.Windows.Forms.MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End
        End If

        Dim date_today As Date
        If cState.sExpDate <> "" Then
            date_today = DateTime.Now
            ' CompareTo returns a value above 0 when now is later than the expiry date. The notice
            ' is shown but startup continues, and canExtend skips the countdown warning below.
            If date_today.CompareTo(cState.dtExpDate) > 0 Then
                System.Windows.Forms.MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
                canExtend = True
            End If
        End If

        If cState.sExpDate <> "" And Not canExtend Then
            Dim dtSpan As TimeSpan = cState.dtExpDate.Subtract(DateTime.Now)
            ' Days truncates. An expiry 29 days and 20 hours away gives 29, so the warning shows
            ' "29 days".
            If dtSpan.Days < 30 Then
                message = "The current database file of ZENTAVIK(tm) elements will expire in " & dtSpan.Days & " days."
                message += vbNewLine
                message += "Please visit " + GetDownloadURL() + " for an update."
                caption = "Expiration Notice"
                If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
                    message = rm.GetString("ExpWarning1")
                    message += dtSpan.Days.ToString
                    message += rm.GetString("ExpWarning2")
                    caption = rm.GetString("ExpNotice")
                End If
                System.Windows.Forms.MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            sNone = rm.GetString("None")
        Else
            sNone = "None"
        End If
        LoadUnits()
        If bShowWelcome Then
            mnuWelcomeScreen.Checked = True
        Else
            mnuWelcomeScreen.Checked = False
        End If

        ' Initialize properties of cState.
        cState.nCurrentStage = 1
        cState.nCurrentPass = 1
        cState.nPasses = 1
        cState.nCurrentCase = 1
        cState.nStagesInCurrentPass = 1
        cState.sCurrentActiveStage = "P1S1"

        mblnUseSameElement = True
        mblnSameBackPressure = True
        ' Selects the first stage-count item, which requires the combo to have at least one item.
        cboStageInPass.Text = cboStageInPass.Items(0)
        GetRegistryInfo()
        ' Initialize all other variables
        ' and set default values in INI/Materials.
        ' 07/28/2004
        NewProject()
        ' Initialize the cUnit properties in the
        ' new project object.
        oProject.Unit.ID = cState.nUnitIndex
        ' 07/28/2004
        ' Fill Water Types from XML file
        FillWaterTypesXML()
        FillElementTypes(0, "Load")
        LoadDosingChems()
        LoadBoosterPumpOptions()

        ' bShowWelcome is applied to the menu again after the project and list setup.
        mnuWelcomeScreen.Checked = bShowWelcome

        mblnEnableScaling = False

        ' Widths are fractions of the strip width that sum to 0.9429. A 790-pixel strip gives
        ' about 90, 175, 400 and 80.
        ToolStripStatusLabel1.Width = 0.1139 * StatusStrip1.Width
        ToolStripStatusLabel2.Width = 0.2215 * StatusStrip1.Width
        ToolStripStatusLabel3.Width = 0.5063 * StatusStrip1.Width
        ToolStripStatusLabel4.Width = 0.1012 * StatusStrip1.Width
        ToolStripStatusLabel2.Text = Now.ToLongDateString


        'Get win xp domain
        If Environment.OSVersion.ToString.IndexOf("NT") > -1 Then
            If Environment.UserDomainName = "DOW" Then
                gblnDWS = True
            Else
                gblnDWS = False
            End If
        End If
        ' The special-elements menu is only ever made visible here, never hidden.
        If ReadSpecialUsersFile() Then
            mnuSpecialElements.Visible = True
        End If
        IonGridSettings()
        ScalingGridSettings()
        'Does user open file by clicking it?
        If Environment.CommandLine().IndexOf(".rosa") > 0 Or Environment.CommandLine().IndexOf(".ROSA") > 0 Then
            OpenByIcon(Environment.CommandLine())
        End If

        strUrl = System.Windows.Forms.Application.StartupPath() & "\logo.html"

        'If the html file exists, then load it into the web browser
        If IO.File.Exists(strUrl) Then
            Me.WebBrowser1.Navigate(strUrl)
        End If

        nMaxCase = oProject.GetMaxCaseNum()
        ' Only en-US and zh-CN assign the case text here.
        If (System.Globalization.CultureInfo.CurrentCulture.Name = "en-US") Then
            message = "Case 1 of " & CStr(nMaxCase)
        End If
        
        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            message = rm.GetString("ThisCase") & " " & CStr(cState.nCurrentCase) & " / " & CStr(nMaxCase)
        End If

        ToolStripStatusLabel4.Text = message
        CaseBar.Value = 1

        ColorScheme()

        Dim ttmsg As String = "The Blend value is shown here for reference.  The feature can only be activated or changed in the Flow Calculator." & vbNewLine & _
                "(Click on the feed, permeate, or recovery field to open the Flow Calculator.)"

        If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
            ttmsg = rm.GetString("BlendMsg")
        End If


        ttBlendMsg.SetToolTip(lblBlend, ttmsg)
        ' bFormLoaded is set only after every step above has finished without jumping to the
        ' handler.
        bFormLoaded = True
        ' Entries in EH.colMsg mean errors were collected while loading.
        If EH.colMsg.Count > 0 Then
            ToolStripStatusLabel3.Text = "Errors during frmMain_Load. See log file."
        Else
            ToolStripStatusLabel3.Text = "Ready..."
        End If
        Exit Sub
Err_Handler:
        EH.LogError(Err, "frmNewMain_Load")
        ' The loop overwrites sErr on each pass, so the message box shows only the last collected
        ' message.
        For iLoop = 1 To EH.colMsg.Count
            sErr = EH.colMsg.Item(iLoop)
        Next
        MessageBox.Show(sErr, "Startup Error in frmMain", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        ToolStripStatusLabel3.Text = "Errors occurred in startup. See log file if available."
    End Sub
    ''' <summary>
    ''' This runs on every repaint; the warning is shown at the first paint without a report
    ''' language, and not again, so the Options menu can be reached.
    ''' </summary>
    Private Sub frmNewMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Static keeps the flag between Paint calls for the life of the form.
        Static bLanguageWarned As Boolean
        Dim repo_lang As String = clsAppRegistry.GetReportLanguage()
        If repo_lang = "" And Not bLanguageWarned Then
            bLanguageWarned = True
            Dim message As String = "Your report language is not set. Please invoke the User Data settings form from the Options menu and select a report language."
            Dim caption As String = "Language Setting"

            If (System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN") Then
                message = rm.GetString("LanguageSettingMsg")
                caption = rm.GetString("LanguageSetting")
            End If
            System.Windows.Forms.MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
