' Startup and shared state for the application: Main creates the error handler, opens the log
' file, refuses to run from a drive root, sets the configuration database path, runs the remaining
' setup calls, reads an optional project path from the command line and may show the welcome
' dialog. The many Public fields are globals that other modules read and write. The helpers check
' temperatures, total a pass's membrane area, put trace values in place of zero ion
' concentrations, and grow a system: AddPass2System builds a pass and calls AddStage2Pass to give
' it its first stage, vessel and element. Each routine handles its own errors through On Error,
' mostly logging them through EH.
Option Strict Off
Option Explicit On
Imports FarPoint.Win.Spread
Partial Module RosaMain

    ''' <summary>
    ''' Main, IniMinimumValues and AddPass2System declare locals with some of these names, and those
    ''' locals shadow these fields inside them.
    ''' </summary>
    Dim i As Short
    Dim j As Short
    Dim k As Short
    Dim iSol As Short

#Region " Declarations for global variables in Application "
    Public rm As Resources.ResourceManager
    Public EH As clsErrors
    Public WatersT As clsWaterTypes
    Public bShowWelcome As Boolean
    Public Const MAXTDS As Short = 10000
    ''' <summary>
    ''' AddPass2System gives a newly added pass this tiny nonzero pump pressure instead of zero.
    ''' </summary>
    Public Const MIN_P = 0.000001
    Public sRegKey As String = "ROSA"
    Public Const ERROR_NONE As Integer = 0

    ' Temperature Constants - Used in Error checks
    Public Const MAX_TEMP As Short = 65
    Public Const MIN_TEMP As Short = 0

    ' Soft warnings of operating temperature
    Public Const UPPER_TEMP As Short = 45
    ''' <summary>
    ''' chkTemperature uses its own literal limits that equal these Celsius bounds, so changing
    ''' these constants does not change its checks.
    ''' </summary>
    Public Const LOWER_TEMP As Short = 0


    Public Const RES_ZEROFLUXMSG As Short = 1101

    Public Const DB_SELECT As Short = 1
    Public Const DB_CREATE As Short = 2
    Public Const CHEM_BASIC As Short = 0
    Public Const CHEM_ACID As Short = 1

    ' The registry key root of other SHGetFolderPath related keys
    Public Const HKEY = &H80000001
    Public Const APPKEY As String = "Software\Dow\ROSA"

    ' The maximum length of a path string
    Private Const MAX_PATH As Short = 260

    ''' <summary>
    ''' ANSI entry point of the shell folder API; the caller must pass a string already sized to at
    ''' least MAX_PATH characters, which the API fills, and the result is an HRESULT to compare with
    ''' S_OK, S_FALSE or E_INVALIDARG.
    ''' </summary>
    Private Declare Function SHGetFolderPath Lib "shfolder" Alias "SHGetFolderPathA" (ByVal hwndOwner As Integer, ByVal nFolder As Integer, ByVal hToken As Integer, ByVal dwFlags As Integer, ByVal pszPath As String) As Integer

    Private Const S_OK As Short = 0
    Private Const S_FALSE As Short = 1
    Private Const E_INVALIDARG As Integer = &H80070057
    ''' <summary>
    ''' Combined by OR with a CSIDL value, this flag asks the shell to create the folder if it does
    ''' not exist.
    ''' </summary>
    Private Const CSIDL_FLAG_CREATE As Integer = &H8000
    Private Const CSIDL_PERSONAL As Short = &H5        ' My Documents
    Private Const SHGFP_TYPE_CURRENT As Short = &H0   ' Gets current folder path
    Private Const SHGFP_TYPE_DEFAULT As Short = &H1   ' Gets default path

    ''' <summary>
    ''' File number that OpenLogfile gets from FreeFile; Main closes it on a startup error only when
    ''' cState.bReadOnly is False, which means the log was opened.
    ''' </summary>
    Public LogFile As Integer
    Public gblnUseSameElement As Boolean

    'Boundary setting variables
    Public gblnGuidelineDetail As Boolean
    Public gblnUPWunits As Boolean
    Public gintMaxNumPasses As Short = 2
    Public gintScaleOpn As Integer
    Public gsngUPWconv As Single

    Public gblnVerboseFlag As Boolean
    Public gstrErrLog As String
    Public gblnDWS As Boolean

    'Conversion constants from Salt Database
    Public gvarBicAdj, gvarBaFeed, gvarBicRej As Single
    ''' <summary>
    ''' In VB.NET every name in a comma list before As takes that type, so all of these are Single,
    ''' while the two lines holding gvarTcf and gvarLSIFeed declare Object.
    ''' </summary>
    Public gvarCo3Adj, gvarCo3Feed, gvarCo3Rej, gvarCooAdj, gvarCooFeed, gvarCooRej As Single
    Public gvarFFeed, gvarIPBaSO4FeedSat As Single
    Public gvarIPBaSO4RejSat, gvarIPCaF2FeedSat, gvarIPCaF2RejSat As Single
    Public gvarIPCaSO4FeedSat, gvarIPCaSO4RejSat, gvarIPSiO2FeedSat As Single
    Public gvarIPSiO2RejSat, gvarIPSrSO4FeedSat, gvarIPSrSO4RejSat As Single
    Public gvarIsAdj, gvarIsFeed, gvarIsRej, gvarLSiRej, gvarPHADJ As Single
    Public gvarpHRej, gvarSiO2Feed, gvarSrFeed, gvarSulfAcid, gvarSulFeed As Single
    Public gvarTDSAdj, gvarTDSRej As Single
    Public gvarTcf, gvarBic, gvarCa, gvarPhr, gvarTDSs As Object
    Public gsngITVal As Single
    Public gvarLSIFeed, gvarLSIAdj, gvarLsi, gvarUC, Phs As Object

    'Trace values of impurities
    Public gdblTraceCalcium As Double = 0.0000001
    ''' <summary>
    ''' IniMinimumValues writes these values over any CA, CO3 or HCO3 concentration that is exactly
    ''' zero; calcium gets 1e-7 and the two carbonate ions get 1e-6.
    ''' </summary>
    Public gdblTraceCarbonate As Double = 0.000001
    Public gdblTraceBicarbonate As Double = 0.000001
    Public gintBalanceChemID As Short = 1

    'Unit variables
    Public gintMetric As Short
    Public gintUnitSet As Short
    Public gintLanguage As Short
    Public gstrINIFile As String
    ''' <summary>
    ''' Both names are String. Main puts the unquoted command-line argument into gstrWorkDb when one
    ''' is given.
    ''' </summary>
    Public gstrWorkDb, gstrEmptyDB As String
    Public gstrCfgDb As String                        'Configuration DB file
    Public gstrCfgDbPswd As String                    'Password to configuration DB
    Public gstrCfgDbUser As String                    'UserID to configuration DB
    Public gstrDBProvider As String                   'Provider to DB image file

    'The following two variables are just used for project DB created with a new setting from command line
    'The register settings can not be saved when open since "ROSA.ini" is not saved.
    Public gblnAutoOpen As Boolean                    ' The flag for autorun routine
    Public gstrCompanyName As String                  ' Company name of the current db

    'Project file
    Public goConfigDB As Xml.XmlDocument              ' Pointer to config DB
    Public goProjectFile As Xml.XmlDocument           ' Pointer to project file

    'The following company name and user name are from WindowsInfo class. They will be used in spreadsheet.
    Public gstrRODCompanyName As String               ' Company name in Windows
    Public gstrRodUserName As String                  ' Owner name in Windows

    Public gstrUserName As String                     'Spread sheet generation: User name for project DB is changed

    Public gstrHelpFile, gstrResultsFileExt, gstrROSAVersion As String

    'Unit quantity variables
    Dim intConcUnitIdx As Integer, intAreaUnitIdx As Short
    Dim strConcUnit, strTempUnit As String
    Dim strAVUnit, strBVUnit, strPUnit, strFlowUnit As String, strAreaUnit As Short
    Dim sMsg As String
    Dim dblTDS As Double
    Dim dblW As Double
    Dim sngConc As Single

    'Global lists of Rosa project
    Public goLans, goUnitSets, goBanChems, goDosingChems, goWaterType As colDesc
    Public goElementProd, goGLEleProd As colDesc
    ''' <summary>
    ''' CalcTotalAreainPass reads goAreaUnit through getUnitDesc to label the converted total area.
    ''' </summary>
    Public goConcUnit, goFlowUnit, goPUnit, goAreaUnit, goLenUnit, goAVUnit, goBVUnit, goTempUnit, goProdPLimit As colQty
    Public goPowerUnit As colQty
    Public goSpecificEnergyUnit As colQty
    Public goWater As cWater
    Public goSpareSalts As colSpareSalts
    Public gdblGLEleRecovery As Double
    ''' <summary>
    ''' Used for unit conversion and impurity data loading by CalcTotalAreainPass, AddPass2System
    ''' and AddStage2Pass, so it must be set before they run; otherwise the error goes to their
    ''' handlers.
    ''' </summary>
    Public goRosa As cROSAMain
#End Region

    '------------------------------------------------------------------------------
    ' This sub does all the necessary application initialization for other modules
    ' and/or selecting a file DB to be opened
    ' First Level of Argument validation:
    ' 1. Is the application installed on the root drive
    ' 2. If we come from the database file, which was double clicked
    '------------------------------------------------------------------------------

    Private Function OpenLogfile() As Boolean
        'This function opens a text file for writing in the application folder
        On Error GoTo ErrHandler
        ' Returns True once the header lines are written; any failure while opening or writing
        ' jumps to ErrHandler and returns False, which Main turns into cState.bReadOnly = True.
        Dim FileName As String

        ' The log sits beside the executable, and OpenMode.Output replaces any earlier log at each
        ' start.
        FileName = Application.StartupPath & "\ROSA.log"
        ' FreeFile gives the next unused file number; it is kept in the global LogFile so Main's
        ' error path can write to it and close it.
        LogFile = FreeFile()
        ' Shared access lets other programs open the log while the application still holds it.
        FileOpen(LogFile, FileName, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)

        PrintLine(LogFile, "ROSA " & cState.sVersion & " Logfile")
        PrintLine(LogFile, Now)
        PrintLine(LogFile, "-------------------------------------")
        PrintLine(LogFile, "STARTUP->modRosaMain:Main")
        PrintLine(LogFile, "OS=" & Environment.OSVersion.ToString())
        PrintLine(LogFile, "OS Culture=" & System.Globalization.CultureInfo.CurrentCulture.Name & " " & System.Globalization.CultureInfo.CurrentCulture.EnglishName)
        PrintLine(LogFile, "DBCS=" & System.Windows.Forms.SystemInformation.DbcsEnabled)
        PrintLine(LogFile, "User=" & Environment.UserName)
        PrintLine(LogFile, "Command=" & Environment.CommandLine)
        PrintLine(LogFile, "Version=" & cState.sVersion & " - Released " & cState.sReleaseDate)
        Return True

ErrHandler:
        Return False
    End Function

    ''' <summary>
    ''' Entry point. The order matters: EH must exist before anything that can fail so MainErr can
    ''' log, and the log result decides cState.bReadOnly, which MainErr checks before touching
    ''' LogFile.
    ''' </summary>
    Public Sub Main()
        Dim tChars As Short
        Dim sTempCmdLine As String
        Dim i As Short

        On Error GoTo MainErr
        EH = New clsErrors
        If Not OpenLogfile() Then
            cState.bReadOnly = True
        Else
            cState.bReadOnly = False
        End If

        'Checking if application is installed in a thirdlevel folder. If not, program won't start
        tChars = 0
        sTempCmdLine = Environment.CommandLine
        For i = 0 To sTempCmdLine.Length - 1
            If sTempCmdLine.Chars(i) = "\" Then
                tChars = tChars + 1
                If tChars > 1 Then
                    Exit For
                End If
            End If
        Next
        If tChars = 1 Then
            MessageBox.Show("Application installed on root drive. Please reinstall in a folder.", sTempCmdLine, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End
        End If

        'Create the configuration DB path.
        gstrCfgDb = Application.StartupPath & "\" & "ROSACFG.ROSADB"
        cState.sConfigDB = gstrCfgDb

        'Retrieve BC_URL
        GetURL()

        'Initialize global variable in SHELLFOR
        SHELLFOR.GlobalInit()

        'Get config db from user registry
        ProcessConfigDB(gstrCfgDb)

        'If possible, a newWork database will open at present to save effort of 
        'creating a new Work database from Config DB.
        sTempCmdLine = Trim(Command())
        If sTempCmdLine <> "" Then
            ' Removes at most one leading and one trailing double quote, so "C:\data\a.rosa"
            ' becomes C:\data\a.rosa; quotes inside the path are kept.
            If Left(sTempCmdLine, 1) = """" Then
                sTempCmdLine = Right(sTempCmdLine, Len(sTempCmdLine) - 1)
            End If
            'trim the double quotes in the command line
            If Right(sTempCmdLine, 1) = """" Then
                sTempCmdLine = Left(sTempCmdLine, Len(sTempCmdLine) - 1)
            End If
            gstrWorkDb = sTempCmdLine
            ' Flags that a project path was supplied so later code can open gstrWorkDb on its own.
            gblnAutoOpen = True
        Else
            gblnAutoOpen = False
        End If

        'Show welcome screen
        bShowWelcome = clsAppRegistry.GetShowWelcome()
        ' ShowDialog is modal, so Main does not continue until the welcome form is closed.
        If bShowWelcome Then
            Dim displayWelcome As New frmWelcome
            displayWelcome.ShowDialog()
        End If

        cState.bShowEvaMsg = clsAppRegistry.GetShowEvaMsg()

        Exit Sub

MainErr:

        ' The loop keeps only the last message in EH.colMsg, which becomes the message box text;
        ' if EH is Nothing the box shows whatever sTempCmdLine held when the error struck.
        If Not EH Is Nothing Then
            Call EH.LogError(Err, "modRosaMain:Main")
            For i = 1 To EH.colMsg.Count
                sTempCmdLine = EH.colMsg(i)
            Next
        End If
        MessageBox.Show(sTempCmdLine, "Startup Error in Main", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        ' cState.bReadOnly is False only when OpenLogfile succeeded, so the file number is valid
        ' to write to and close here.
        If Not cState.bReadOnly Then
            PrintLine(LogFile, "------------------------------")
            PrintLine(LogFile, Now)
            PrintLine(LogFile, "Closing LogFile.")
            FileClose(LogFile)
        End If
        End

    End Sub
    ''' <summary>
    ''' Returns "" for a normal value, "TempLow" or "TempHigh" as warnings with blnWarnOnly True, or
    ''' "TempBeyondLimit" with blnWarnOnly False after moving dblT back into range; for a normal
    ''' value blnWarnOnly keeps what the caller passed.
    ''' </summary>
    Public Function chkTemperature(ByRef dblT As Double, ByVal intTUnit As Short, ByRef blnWarnOnly As Boolean) As String
        'This function is used when user gives number for the temperature. 
        On Error GoTo ErrHandler
        Dim intLowerLimit, intLowerWarning, intUpperWarning, intUpperLimit As Double
        chkTemperature = ""

        ' Unit 2 is Fahrenheit; every other unit, including 0, is checked with the Celsius limits.
        Select Case intTUnit
            Case 2  'Temperature in Fahrenheit
                intLowerLimit = 32
                intLowerWarning = 32
                intUpperWarning = 113
                intUpperLimit = 149
            Case Else   '1 for Celsius
                intLowerLimit = 0
                intLowerWarning = 0
                intUpperWarning = 45
                intUpperLimit = 65
        End Select

        ' The lower limit equals the lower warning in both units, so "TempLow" comes only at
        ' exactly 0 C or 32 F; for example 15 C matches no branch and returns "".
        If dblT <= intLowerLimit And dblT >= intLowerWarning Then
            blnWarnOnly = True
            chkTemperature = "TempLow"
        ElseIf dblT < intLowerWarning Then
            blnWarnOnly = False
            dblT = intLowerLimit
            chkTemperature = "TempBeyondLimit"
        ElseIf dblT >= intUpperWarning And dblT <= intUpperLimit Then
            blnWarnOnly = True
            chkTemperature = "TempHigh"
        ElseIf dblT > intUpperLimit Then
            blnWarnOnly = False
            ' Above the upper limit the value is reset to the upper warning bound, not to the
            ' limit, so 70 C becomes 45 C and 150 F becomes 113 F.
            dblT = intUpperWarning
            chkTemperature = "TempBeyondLimit"
        End If

        Exit Function
ErrHandler:
        ' After an error the function returns whatever it held then, "" if no branch had run yet.
        Call EH.LogError(Err, "modRosaMain:chkTemperature")

    End Function
    ''' <summary>
    ''' Adds up element effective area times vessel count over every stage, then converts the total
    ''' to the area unit chosen by iUnitIdx and writes value, unit index and label into
    ''' oP.TotalArea.
    ''' </summary>
    Public Sub CalcTotalAreainPass(ByRef oP As cSystemPass, ByVal iUnitIdx As Short)

        Dim dblArea As Double
        Dim iU As Short
        Dim iStage As Short
        Dim iEle As Short
        Dim iNumElepPV As Short
        Dim bUpdateTube1stEle As Boolean
        Dim sUnit As String

        On Error GoTo ErrHandler
        ' An index of 0 is treated as 1.
        If iUnitIdx = 0 Then
            iUnitIdx = 1
        End If
        ' Indices 1 and 2 map to area unit 1 and indices 3 and 4 to area unit 2; other values
        ' leave iU at 0.
        Select Case iUnitIdx
            Case 1, 2
                iU = 1
            Case 3, 4
                iU = 2
        End Select

        bUpdateTube1stEle = False
        'Sum the area of all the elements assuming this new PV is full of element
        For iStage = 1 To oP.Stages.Count
            iNumElepPV = oP.Stages.Item(iStage).PressureVessels.Item(1).Elements.Count
            ' When the permeate split is both computed and enabled on pass 1, the last element of
            ' the first stage's vessels is left out, and only once thanks to bUpdateTube1stEle;
            ' for example 3 vessels of 6 elements of area 37 give 3 x 5 x 37 = 555, not 666.
            If cState.bPermeateSplitComputed And cState.bPermeateSplit And oP.PassNum = 1 And Not bUpdateTube1stEle Then
                iNumElepPV = iNumElepPV - 1
                bUpdateTube1stEle = True
            End If
            For iEle = 1 To iNumElepPV
                ' The first vessel's elements stand for every vessel in the stage, so each
                ' element's area is multiplied by Num_PVs.
                dblArea = dblArea + oP.Stages.Item(iStage).Num_PVs * oP.Stages(iStage).PressureVessels.Item(1).Elements(iEle).Effective_Surface_Area.Value
            Next
        Next

        ' The raw sum is in the first element's area unit, so that unit and index are stored
        ' before the conversion uses TotalArea.Unit_Index as the source unit; with no stages the
        ' sum is 0 and the previous unit index is used.
        oP.TotalArea.Value = dblArea
        If oP.Stages.Count > 0 AndAlso oP.Stages(1).PressureVessels(1).Elements.Count > 0 Then
            oP.TotalArea.Unit = oP.Stages(1).PressureVessels(1).Elements(1).Effective_Surface_Area.Unit
            oP.TotalArea.Unit_Index = oP.Stages(1).PressureVessels(1).Elements(1).Effective_Surface_Area.Unit_Index
        End If

        sUnit = getUnitDesc(iU, goAreaUnit)
        ' ConvertUnit takes the target unit index, quantity type, value and source unit index, as
        ' in the plumbing pressure call in AddPass2System.
        dblArea = goRosa.ConvertUnit(iU, cROSAMain.QtyType.AreaUnit, dblArea, oP.TotalArea.Unit_Index, "modRosaMain:CalcTotalAreainPass")
        oP.TotalArea.Value = dblArea
        oP.TotalArea.Unit_Index = iU
        oP.TotalArea.Unit = sUnit

        Exit Sub

ErrHandler:
        Call EH.LogError(Err, "modRosaMain:CalcTotalAreainPass")
    End Sub

    ''' <summary>
    ''' Replaces zero CA, CO3 and HCO3 concentrations with the trace globals, first in each entry of
    ''' WaterFeeds and then in WaterFed.
    ''' </summary>
    Public Sub IniMinimumValues(ByRef o As cROSAProjItem)
        Dim iMax As Integer
        Dim i As Integer
        Dim j As Integer

        On Error GoTo Errhand
        iMax = o.WaterFeeds.Count
        ' With no feeds the sub returns at once, so WaterFed is not touched either.
        If iMax = 0 Then Exit Sub
        For i = 1 To iMax
            ' fdSoluteIndex gives the position used directly in Impurities; only values exactly
            ' equal to 0 are replaced.
            j = o.WaterFeeds.Item(i).fdSoluteIndex("CA")
            If o.WaterFeeds(i).Impurities(j).Concentration.Value = 0 Then
                o.WaterFeeds(i).Impurities(j).Concentration.Value = gdblTraceCalcium
            End If
            j = o.WaterFeeds.Item(i).fdSoluteIndex("CO3")
            If o.WaterFeeds(i).Impurities(j).Concentration.Value = 0 Then
                o.WaterFeeds(i).Impurities(j).Concentration.Value = gdblTraceCarbonate
            End If
            j = o.WaterFeeds.Item(i).fdSoluteIndex("HCO3")
            If o.WaterFeeds(i).Impurities(j).Concentration.Value = 0 Then
                o.WaterFeeds(i).Impurities(j).Concentration.Value = gdblTraceBicarbonate
            End If
        Next i

        j = o.WaterFed.fdSoluteIndex("CA")
        If o.WaterFed.Impurities(j).Concentration.Value = 0 Then
            o.WaterFed.Impurities(j).Concentration.Value = gdblTraceCalcium
        End If
        j = o.WaterFed.fdSoluteIndex("CO3")
        If o.WaterFed.Impurities(j).Concentration.Value = 0 Then
            o.WaterFed.Impurities(j).Concentration.Value = gdblTraceCarbonate
        End If
        j = o.WaterFed.fdSoluteIndex("HCO3")
        If o.WaterFed.Impurities(j).Concentration.Value = 0 Then
            o.WaterFed.Impurities(j).Concentration.Value = gdblTraceBicarbonate
        End If

        Exit Sub
Errhand:
        Call EH.LogError(Err, "modRosaMain:IniMinimumValues")
    End Sub
    ''' <summary>
    ''' Returns Nothing on success and Err.Description on failure; unlike AddStage2Pass it does not
    ''' log the error through EH.
    ''' </summary>
    Public Function AddPass2System(ByVal oSys As cROSASys, ByVal strProdName As String) As String
        'This Function add a pass in system
        Dim iNumPasses, k As Integer
        Dim newPass As New cSystemPass
        On Error GoTo ErrHandler
        iNumPasses = oSys.Passes.Count

        'Retrieve impurity data
        goRosa.GetWaterImpurityDataXML(newPass.feed_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newPass.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newPass.permeate_stream, goConfigDB)

        ' With passes present, the new pass copies units, recovery and pump settings from the last
        ' pass and takes that pass's permeate as its feed.
        If iNumPasses > 0 Then
            newPass.ExitPressure.Unit_Index = oSys.Passes.Item(iNumPasses).ExitPressure.Unit_Index
            newPass.ExitPressure.Unit = oSys.Passes.Item(iNumPasses).ExitPressure.Unit
            newPass.feed_stream.TDS.Unit_Index = oSys.Passes.Item(iNumPasses).feed_stream.TDS.Unit_Index
            newPass.feed_stream.TDS.Unit = oSys.Passes.Item(iNumPasses).feed_stream.TDS.Unit
            newPass.permeate_stream.TDS.Unit_Index = oSys.Passes.Item(iNumPasses).permeate_stream.TDS.Unit_Index
            newPass.permeate_stream.TDS.Unit = oSys.Passes.Item(iNumPasses).permeate_stream.TDS.Unit
            newPass.Concentrate_Stream.TDS.Unit_Index = oSys.Passes.Item(iNumPasses).Concentrate_Stream.TDS.Unit_Index
            newPass.Concentrate_Stream.TDS.Unit = oSys.Passes.Item(iNumPasses).Concentrate_Stream.TDS.Unit

            newPass.Pump.Pressure.Unit = oSys.Passes.Item(iNumPasses).Pump.Pressure.Unit
            newPass.Pump.Pressure.Unit_Index = oSys.Passes.Item(iNumPasses).Pump.Pressure.Unit_Index
            newPass.Pump.Pressure.CV = oSys.Passes.Item(iNumPasses).Pump.Pressure.CV
            ' Pressure starts at MIN_P; only its units and CV come from the previous pass.
            newPass.Pump.Pressure.Value = MIN_P

            newPass.Pump.Set_Point.Unit = oSys.Passes.Item(iNumPasses).Pump.Set_Point.Unit
            newPass.Pump.Set_Point.Unit_Index = oSys.Passes.Item(iNumPasses).Pump.Set_Point.Unit_Index
            newPass.Pump.Set_Point.CV = oSys.Passes.Item(iNumPasses).Pump.Set_Point.CV

            newPass.Recovery = oSys.Passes.Item(iNumPasses).Recovery
            ' ID follows the pass count and PassNum follows the last pass's number, and the name
            ' is built from PassNum, for example "Pass 2".
            newPass.ID = iNumPasses + 1
            newPass.PassNum = oSys.Passes.Item(iNumPasses).PassNum + 1

            newPass.Pass_Name = "Pass " & CStr(newPass.PassNum)
            newPass.SideStream = 0

            If newPass.PassNum > 1 Then
                ' A later pass is fed the first water type in goWaterType.
                newPass.feed_stream.Water_Type = goRosa.GetDescName(goWaterType, 1)
            End If
            newPass.feed_stream.Flow.Value = oSys.Passes.Item(iNumPasses).permeate_stream.Flow.Value
            newPass.feed_stream.Flow.Unit_Index = oSys.Passes.Item(iNumPasses).feed_stream.Flow.Unit_Index
            newPass.permeate_stream.Flow.Unit_Index = oSys.Passes.Item(iNumPasses).permeate_stream.Flow.Unit_Index
            newPass.Concentrate_Stream.Flow.Unit_Index = oSys.Passes.Item(iNumPasses).Concentrate_Stream.Flow.Unit_Index
            newPass.feed_stream.Flow.Unit = oSys.Passes.Item(iNumPasses).feed_stream.Flow.Unit
            newPass.permeate_stream.Flow.Unit = oSys.Passes.Item(iNumPasses).permeate_stream.Flow.Unit
            newPass.Concentrate_Stream.Flow.Unit = oSys.Passes.Item(iNumPasses).Concentrate_Stream.Flow.Unit
            newPass.TotalArea.Unit = oSys.Passes.Item(iNumPasses).TotalArea.Unit
            newPass.TotalArea.Unit_Index = oSys.Passes.Item(iNumPasses).TotalArea.Unit_Index
            ' For example a previous permeate of 100 and recovery 0.75 give this pass a feed of
            ' 100, permeate 75 and concentrate 25.
            newPass.permeate_stream.Flow.Value = newPass.feed_stream.Flow.Value * newPass.Recovery
            newPass.Concentrate_Stream.Flow.Value = newPass.feed_stream.Flow.Value * (1 - newPass.Recovery)
        Else
            ' The first pass takes the system feed flow and recovery and uses the system feed TDS
            ' unit for all three streams; its concentrate flow is not set here.
            newPass.ID = 1
            newPass.PassNum = 1
            newPass.Pass_Name = "Pass " & CStr(newPass.PassNum)
            newPass.feed_stream.Flow.Value = oSys.feed_stream.Flow.Value
            newPass.feed_stream.TDS.Unit_Index = oSys.feed_stream.TDS.Unit_Index
            newPass.feed_stream.TDS.Unit = oSys.feed_stream.TDS.Unit
            newPass.permeate_stream.TDS.Unit_Index = oSys.feed_stream.TDS.Unit_Index
            newPass.permeate_stream.TDS.Unit = oSys.feed_stream.TDS.Unit
            newPass.Concentrate_Stream.TDS.Unit_Index = oSys.feed_stream.TDS.Unit_Index
            newPass.Concentrate_Stream.TDS.Unit = oSys.feed_stream.TDS.Unit
            newPass.Recovery = oSys.Recovery
            newPass.permeate_stream.Flow.Value = oSys.feed_stream.Flow.Value * newPass.Recovery
        End If

        'add a stage, element to pressure vessels
        Call AddStage2Pass(newPass, strProdName)

        'Update element elevation pressure
        newPass.Stages.Item(1).PressDropInPlumbing.Value = goRosa.ConvertUnit(newPass.ExitPressure.Unit_Index, cROSAMain.QtyType.PressureUnit, 5, 1, "AddPass2System")
        ' Together with the line above, the plumbing pressure drop is 5 in pressure unit index 1.
        ' It is converted to, and labelled with, the new pass's exit pressure unit, which is that of
        ' the last existing pass when there is one.
        newPass.Stages.Item(1).PressDropInPlumbing.Unit_Index = newPass.ExitPressure.Unit_Index
        ' AddStage2Pass has by now created stage 1 with one vessel and one element, which this
        ' line and the fouling factor read rely on; its return value is not checked, so if it
        ' failed the indexing here raises an error that goes to ErrHandler.
        newPass.Stages.Item(1).PressDropInPlumbing.Unit = newPass.ExitPressure.Unit

        newPass.fouling_factor = newPass.Stages.Item(1).PressureVessels.Item(1).Elements.Item(1).Membrane.fouling_factor

        'Calc pump setpoint
        newPass.CalcPumpSetPoint()

        oSys.Passes.Add(newPass, "2")
        ' The system permeate becomes the new pass's permeate and recovery is recomputed from it,
        ' skipped when the feed is 0; for example feed 100 and permeate 75 give 0.75.
        oSys.permeate_stream.Flow.Value = newPass.permeate_stream.Flow.Value
        If oSys.feed_stream.Flow.Value > 0 Then
            oSys.Recovery = oSys.permeate_stream.Flow.Value / oSys.feed_stream.Flow.Value
        End If

        Exit Function
ErrHandler:
        AddPass2System = Err.Description
    End Function

    ''' <summary>
    ''' Builds an element, then a vessel, then a stage, and appends the stage to oPass with key
    ''' equal to its position; returns Err.Description after logging on failure.
    ''' </summary>
    Public Function AddStage2Pass(ByRef oPass As cSystemPass, ByVal strProdName As String) As String
        On Error GoTo ErrHandler
        Dim iNumStages As Short
        Dim newEle As New cElement
        Dim newPV As cPV
        Dim newStage As cStage

        'Retrieve water impurity
        goRosa.GetWaterImpurityDataXML(newEle.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newEle.permeate_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newEle.feed_stream, goConfigDB)

        'This function also add an element a PressureVessel, configure the pressure vessel to a stage.
        'the last step is to add a stage to the system
        newEle.ID = 1
        newEle.ProdName = strProdName
        AssignElementDataXML(newEle)

        newPV = New cPV
        'Retrieve water impurity
        goRosa.GetWaterImpurityDataXML(newPV.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newPV.permeate_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newPV.feed_stream, goConfigDB)

        ' This vessel only reaches the pass when oPass has no stages yet; otherwise CpStages
        ' supplies the vessels.
        newPV.Elements.Add(newEle, "1")

        newStage = New cStage
        'Retrieve water impurity
        goRosa.GetWaterImpurityDataXML(newStage.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newStage.permeate_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(newStage.feed_stream, goConfigDB)

        'Group stages into a collection object
        iNumStages = oPass.Stages.Count
        ' Any stage whose RecircleFrom pointed at the old last stage is moved to the new last
        ' stage; for example with 2 stages a value of 2 becomes 3.
        If iNumStages > 0 Then
            'Copy the last stage for initializing the new stage
            CpStages(oPass.Stages.Item(iNumStages), newStage)
            newStage.ID = iNumStages + 1
            Dim n As Short
            For n = 1 To oPass.Stages.Count
                If oPass.Stages.Item(n).RecircleFrom = (iNumStages) Then
                    oPass.Stages.Item(n).RecircleFrom = iNumStages + 1
                End If
            Next n
            newStage.Stage_Name = "Stage " & CStr(CDbl(iNumStages) + 1)
            ' The new stage is fed from the current last stage, whose ID is stored as the source
            ' index.
            newStage.Feed_source_type = 202
            newStage.Feed_source_Idx = oPass.Stages.Item(iNumStages).ID
        Else
            'Add the pressure vessel to the new stage (CpStages adds the copied one above)
            newStage.PressureVessels.Add(newPV, "1")
            newStage.ID = 1
            newStage.Stage_Name = "Stage " & CStr(CDbl(newStage.ID))
            newStage.PressureVessels.Item(1).ID = 1
            newStage.PressureVessels.Item(1).PV_Name = "PV " & CStr(CDbl(newStage.PressureVessels.Item(1).ID))
            newStage.Num_PVs = 1
        End If
        ' Back pressure and booster pressure take the pass pump's pressure units, and the
        ' recirculation flow takes the pump set point units.
        newStage.BackPressure.Unit_Index = oPass.Pump.Pressure.Unit_Index
        newStage.BackPressure.Unit = oPass.Pump.Pressure.Unit
        newStage.BackPressure.CV = oPass.Pump.Pressure.CV

        newStage.BoosterPump.Pressure.Unit_Index = oPass.Pump.Pressure.Unit_Index
        newStage.BoosterPump.Pressure.Unit = oPass.Pump.Pressure.Unit
        newStage.BoosterPump.Pressure.CV = oPass.Pump.Pressure.CV

        newStage.RecircleStream.Flow.Unit_Index = oPass.Pump.Set_Point.Unit_Index
        newStage.RecircleStream.Flow.Unit = oPass.Pump.Set_Point.Unit
        newStage.RecircleStream.Flow.CV = oPass.Pump.Set_Point.CV
        newStage.Concentrate_Stream.Flow.Unit_Index = oPass.Concentrate_Stream.Flow.Unit_Index
        newStage.Concentrate_Stream.Flow.Unit = oPass.Concentrate_Stream.Flow.Unit
        newStage.feed_stream.Flow.Unit_Index = oPass.feed_stream.Flow.Unit_Index
        newStage.feed_stream.Flow.Unit = oPass.feed_stream.Flow.Unit
        newStage.feed_stream.Pressure.Unit_Index = oPass.feed_stream.Pressure.Unit_Index
        newStage.feed_stream.Pressure.Unit = oPass.feed_stream.Pressure.Unit
        newStage.permeate_stream.Flow.Unit_Index = oPass.permeate_stream.Flow.Unit_Index
        newStage.permeate_stream.Flow.Unit = oPass.permeate_stream.Flow.Unit
        oPass.Stages.Add(newStage, CStr(iNumStages + 1))
        ' Clearing the local does not remove the stage, since the collection still holds it.
        newStage = Nothing

        Exit Function

ErrHandler:
        AddStage2Pass = Err.Description
        Call EH.LogError(Err, "modRosaMain:AddStage2Pass")
    End Function

End Module
