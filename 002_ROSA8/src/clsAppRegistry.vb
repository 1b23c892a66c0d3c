''' <summary>
''' Persists user preferences through the Visual Basic SaveSetting and GetSetting functions, all
''' under the application key in RosaMain.sRegKey and the UserInfo section. Each setter writes one
''' string value. GetUserValues reads the stored profile back into its ByRef arguments and also
''' loads file-location and color settings straight into cState, so it must run before code relies
''' on those cState fields. Each getter supplies its own default when a key is missing. Values are
''' stored as strings, so numeric and Boolean settings are converted on read.
''' </summary>
Public Class clsAppRegistry

    Public Shared Sub SetUserValues(ByVal sName As String, ByVal sCompany As String, ByVal sDir As String, ByVal sUnits As String, ByVal sBalChem As String, ByVal sTemp As String)
        ' Only these six keys are written. ReportLanguage and the cState file options are not
        ' saved here, even though GetUserValues reads them.
        SaveSetting(RosaMain.sRegKey, "UserInfo", "Name", sName)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "Company", sCompany)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "Directory", sDir)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "Units", sUnits)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "BalChem", sBalChem)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "Temp", sTemp)

    End Sub

    Public Shared Sub GetUserValues(ByRef sName As String, ByRef sCompany As String, ByRef sDir As String, ByRef sUnits As String, ByRef sBalChem As String, ByRef sTemp As String, ByRef sReportLanguage As String)

        sName = GetSetting(RosaMain.sRegKey, "UserInfo", "Name", "")
        sCompany = GetSetting(RosaMain.sRegKey, "UserInfo", "Company", "")
        ' A missing Directory key falls back to the program's startup folder. SetDefaultFolder
        ' writes this same key, which is separate from the DefaultFolder key read further down.
        sDir = GetSetting(RosaMain.sRegKey, "UserInfo", "Directory", Application.StartupPath)
        sUnits = GetSetting(RosaMain.sRegKey, "UserInfo", "Units", "1")
        sBalChem = GetSetting(RosaMain.sRegKey, "UserInfo", "BalChem", "NaCl")
        sTemp = GetSetting(RosaMain.sRegKey, "UserInfo", "Temp", "C")

        ' Report Output language
        sReportLanguage = GetSetting(RosaMain.sRegKey, "UserInfo", "ReportLanguage", "en-US")

        'open and save default/same file options
        If GetSetting(RosaMain.sRegKey, "UserInfo", "OpenInputFileSetting", "") = "False" Then
            ' For both input-folder options, only the exact string "False" turns the option off. A
            ' missing key reads as "" and, like any other text, leaves the option on.
            cState.bOpenInputFilesInDefaultFolder = False
        Else
            cState.bOpenInputFilesInDefaultFolder = True
        End If
        If GetSetting(RosaMain.sRegKey, "UserInfo", "SaveInputFileSetting", "") = "False" Then
            cState.bSaveInputFilesInDefaultFolder = False
        Else
            cState.bSaveInputFilesInDefaultFolder = True
        End If

        'these can only be one or the other or neither
        If GetSetting(RosaMain.sRegKey, "UserInfo", "SaveOutputDefaultFileSetting", "False") = "False" Then
            ' The three output options default to "False" when missing, unlike the two input
            ' options above.
            cState.bSaveOutputFilesInDefaultFolder = False
        Else
            cState.bSaveOutputFilesInDefaultFolder = True
        End If
        If GetSetting(RosaMain.sRegKey, "UserInfo", "SaveOutputSameFileSetting", "False") = "False" Then
            cState.bSaveOutputFilesInSameAsInputFileFolder = False
        Else
            cState.bSaveOutputFilesInSameAsInputFileFolder = True
        End If
        If GetSetting(RosaMain.sRegKey, "UserInfo", "SaveOutputSpecFileSetting", "False") = "False" Then
            cState.bSaveOutputFilesInSpecifiedFolder = False
        Else
            cState.bSaveOutputFilesInSpecifiedFolder = True
        End If

        'if all false then set default setting
        If cState.bSaveOutputFilesInDefaultFolder = False And cState.bSaveOutputFilesInSameAsInputFileFolder = False And cState.bSaveOutputFilesInSpecifiedFolder = False Then
            ' When none of the three output options is stored as anything other than "False", the
            ' default-folder option is forced on, so at least one is set. If more than one is
            ' stored as True, all of them stay True.
            cState.bSaveOutputFilesInDefaultFolder = True
        End If

        'open and save via command line
        If cState.sCurrentTargetInputFolder = "" Then
            ' A target folder already set in cState, for example from the command line, is kept.
            ' The stored value only fills it when it is empty, and the same holds for the output
            ' folder below.
            cState.sCurrentTargetInputFolder = GetSetting(RosaMain.sRegKey, "UserInfo", "CurrentTargetInputFolder", "")
        End If

        If cState.sCurrentTargetOutputFolder = "" Then
            cState.sCurrentTargetOutputFolder = GetSetting(RosaMain.sRegKey, "UserInfo", "CurrentTargetOutputFolder", "")
        End If


        'default folder setting
        cState.sDefaultFolder = GetSetting(RosaMain.sRegKey, "UserInfo", "DefaultFolder", Application.StartupPath & "\MyProjects")

        'waterLib folder setting
        cState.sWaterLibFolder = GetSetting(RosaMain.sRegKey, "UserInfo", "WaterLibFolder", Application.StartupPath & "\WaterLibrary")

        'get color scheme
        Dim sColor As String = GetSetting(RosaMain.sRegKey, "UserInfo", "ColorScheme", "1")
        ' The text values Classic and Black are mapped to 1 and 0 before conversion.
        If sColor = "Classic" Then
            sColor = "1"
        End If
        If sColor = "Black" Then
            sColor = "0"
        End If
        ' Any other non-numeric stored text makes CInt throw InvalidCastException, and a number
        ' outside the Short range makes CShort overflow. A missing key yields scheme 1.
        cState.nColorScheme = CShort(CInt(sColor))
    End Sub


    Public Shared Sub SetDefaultFolder(ByVal strDefaultFolder As String)
        ' Writes the Directory key that GetUserValues returns as sDir, not the DefaultFolder key
        ' that fills cState.sDefaultFolder.
        SaveSetting(RosaMain.sRegKey, "UserInfo", "Directory", strDefaultFolder)
    End Sub

    Public Shared Function GetUILanguage() As String
        Dim result As String
        result = GetSetting(RosaMain.sRegKey, "UserInfo", "UILanguage", "en-US")
        Return result
    End Function

    Public Shared Sub SetUILanguage(ByVal strCode As String)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "UILanguage", strCode)
    End Sub

    Public Shared Function GetReportLanguage() As String
        Dim result As String
        result = GetSetting(RosaMain.sRegKey, "UserInfo", "ReportLanguage", "en-US")
        Return result
    End Function

    Public Shared Sub SetReportLanguage(ByVal strCode As String)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "ReportLanguage", strCode)
    End Sub

    Public Shared Sub SetShowWelcome(ByVal strYN As String)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "ShowWelcome", strYN)
    End Sub

    Public Shared Function GetShowWelcome() As Boolean
        'on startup, always set it to false; the registry value will dictate whether WelcomeScreen will show up again or not.
        RosaMain.bShowWelcome = False

        'get shorten version of registry value
        Dim strWelcomeState As String = GetSetting(RosaMain.sRegKey, "UserInfo", "ShowWelcome", "1")

        ' A missing key defaults to "1", so the welcome screen shows. The Help menu stores
        ' "True" or "False"; any value other than "1" or "True" hides it.
        If strWelcomeState = "1" Or strWelcomeState = "True" Then
            RosaMain.bShowWelcome = True
        End If

        ' The returned value is the same one left in RosaMain.bShowWelcome, so callers can read
        ' either.
        Return RosaMain.bShowWelcome
    End Function

    Public Shared Sub SetPressDropValue(ByVal strVal As String)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "PressDropValue", strVal)
    End Sub
    Public Shared Sub SetPressDropUnit(ByVal strVal As String)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "PressDropUnit", strVal)
    End Sub

    Public Shared Function GetPressDropValue() As Double
        ' CDbl parses with the current culture, so text saved with a different decimal separator,
        ' or non-numeric text, can fail to convert. A missing key gives 5.
        Dim val As Double = CDbl(GetSetting(RosaMain.sRegKey, "UserInfo", "PressDropValue", "5"))
        Return val
    End Function
    Public Shared Function GetPressDropUnit() As String
        Dim val As String = GetSetting(RosaMain.sRegKey, "UserInfo", "PressDropUnit", "psi")
        Return val
    End Function

    Public Shared Sub SetShowEvaMsg(ByVal strYN As String)
        SaveSetting(RosaMain.sRegKey, "UserInfo", "ShowEvaMsg", strYN)
    End Sub

    Public Shared Function GetShowEvaMsg() As Boolean
        Dim isTrue As Boolean = False
        'get shorten version of registry value
        Dim strEvaMsgState As String = GetSetting(RosaMain.sRegKey, "UserInfo", "ShowEvaMsg", "1")

        ' Same rule as ShowWelcome: a missing key means show, and "1" or "True" counts as show.
        If strEvaMsgState = "1" Or strEvaMsgState = "True" Then
            isTrue = True
        End If


        Return isTrue
    End Function
End Class
