''' <summary>
''' The main window as the program makes it: New frmNewMain, then Show, whose Load runs
''' RosaMain.Main. The program reads its data files and stylesheets from Application.StartupPath,
''' which under the test runner is the test host's folder, not the test output folder: files
''' missing there are copied from the output folder for the test and removed after it, with the
''' logs and the temp folder the program writes there. Message boxes raised on the way (the
''' expiry notice of the shipped data) are closed as a user would close them, and their captions
''' noted. Reports go to a folder of the test's own. The user's settings are put back as they were.
''' </summary>
<Collection("RosaMain")>
Public MustInherit Class MainWindowTest
    Implements IDisposable

    Protected ReadOnly f As frmNewMain
    Protected ReadOnly sCaptions As New List(Of String)
    Protected ReadOnly sOutDir As String = Path.Combine(Path.GetTempPath(), "MainWindowTest" & Guid.NewGuid().ToString("N"))
    ' closes the dialogs that open on the way; a test that answers a dialog itself stops it meanwhile
    Protected ReadOnly tClose As New Timer With {.Interval = 100}
    ' answers that tClose gives, in turn, to the dialogs of these captions instead of closing them
    Private ReadOnly qAnswers As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private ReadOnly sCopied As New List(Of String)
    Private ReadOnly sTempDir As String = Path.Combine(Application.StartupPath, "temp")
    Private ReadOnly bMadeTemp As Boolean = Not Directory.Exists(sTempDir)
    ' the user's settings as the test found them (Nothing when there were none), put back after it
    Private ReadOnly sSettings(,) As String = GetAllSettings(RosaMain.sRegKey, "UserInfo")

    Protected Sub New()
        For Each sName As String In {"ROSACFG.ROSADB", "urls.xml", "ROSAProjectv2.xdr", "ROSACFGv2.xdr", "ROSADetailedEN.xslt", "ROSAOverviewEN.xslt", "ROSA.log", "CalcEngine.Log"}
            Dim sTarget As String = Path.Combine(Application.StartupPath, sName)
            If Not File.Exists(sTarget) Then
                ' the program and the engine write their logs there themselves
                If Not sName.EndsWith(".log", StringComparison.OrdinalIgnoreCase) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sName), sTarget)
                sCopied.Add(sTarget)
            End If
        Next
        Directory.CreateDirectory(sTempDir)
        Directory.CreateDirectory(sOutDir)
        clsAppRegistry.SetShowWelcome("False")
        AddHandler tClose.Tick, Sub()
                                    For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If Not TypeOf o Is frmNewMain AndAlso Not TypeOf o Is frmReport AndAlso Not TypeOf o Is frmBatchOutput Then
                                            sCaptions.Add(o.Text)
                                            If qAnswers.Count > 0 AndAlso qAnswers.Peek().Key = o.Text Then
                                                qAnswers.Dequeue().Value.Invoke(o)
                                            Else
                                                o.Close()
                                            End If
                                        End If
                                    Next
                                End Sub
        tClose.Start()
        f = New frmNewMain
        f.Show()
        Application.DoEvents()
        cState.bSaveOutputFilesInDefaultFolder = True
        cState.sDefaultFolder = sOutDir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cState.bHasChanged = False
        cState.bBatchMode = False
        For Each o As Form In Application.OpenForms.Cast(Of Form).ToList()
            o.Close()
            o.Dispose()
        Next
        tClose.Stop()
        DeleteSetting(RosaMain.sRegKey, "UserInfo")
        For i As Integer = 0 To If(sSettings Is Nothing, -1, sSettings.GetUpperBound(0))
            SaveSetting(RosaMain.sRegKey, "UserInfo", sSettings(i, 0), sSettings(i, 1))
        Next
        For Each sFile As String In sCopied
            File.Delete(sFile)
        Next
        If bMadeTemp Then Directory.Delete(sTempDir, True)
        Directory.Delete(sOutDir, True)
    End Sub

    ''' <summary>The next dialog of this caption gets this answer from tClose.</summary>
    Protected Sub Answer(ByVal sCaption As String, ByVal aAnswer As Action(Of Form))
        qAnswers.Enqueue(New KeyValuePair(Of String, Action(Of Form))(sCaption, aAnswer))
    End Sub

    ''' <summary>Lets the timers run, as the message loop does between a user's clicks.</summary>
    Protected Sub Pump()
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    Protected Function CallForm(ByVal sName As String, ByVal ParamArray args() As Object) As Object
        Return GetType(frmNewMain).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Function

    Protected Function Project() As cROSAProject
        Return CType(GetType(frmNewMain).GetField("oProject", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), cROSAProject)
    End Function

    Protected Function CurrentCase() As cROSAProjItem
        Return Project().Item(CStr(cState.nCurrentCase))
    End Function

    ''' <summary>A click on a tab's header, which is what runs the Report tab's projection.</summary>
    Protected Sub ClickTab(ByVal nTab As Integer)
        f.TabControl1.SelectedIndex = nTab
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.TabControl1, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Water type 1 and a brackish feed typed into the ion grid of the Feedwater tab, its
    ''' sodium chloride dSalt times as strong.</summary>
    Protected Sub EnterFeed(Optional ByVal dSalt As Double = 1)
        f.cboWater.SelectedIndex = 1
        f.chkEnterSolutes.Checked = True
        Dim oFeed As cWater = CurrentCase().WaterFeeds(1)
        Dim dConc As New Dictionary(Of String, Double) From {{"NA", 605 * dSalt}, {"CL", 900 * dSalt}, {"CA", 80}, {"MG", 30}, {"SO4", 200}, {"HCO3", 200}, {"SIO2", 20}}
        Dim oIons As clsIonTable = CType(GetType(frmNewMain).GetField("IonT", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), clsIonTable)
        For Each r As DataRow In oIons.IonTable.Rows
            For i As Short = 1 To oFeed.Impurities.Count
                If oFeed.Impurities(i).Component.ID = CInt(r("COL_MAT_ID")) AndAlso dConc.ContainsKey(oFeed.Impurities(i).Component.Short_Name) Then
                    r("COL_MAT_CONC") = dConc(oFeed.Impurities(i).Component.Short_Name)
                End If
            Next
        Next
        ' what the grid's AfterColUpdate does for the concentration column
        CallForm("UpdateFeedTabControls", 3, "MainWindowTest")
    End Sub

End Class
