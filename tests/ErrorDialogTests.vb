''' <summary>
''' Options > Engine Constants opens the A-value constants window, whose choice reaches the engine.
''' </summary>
<Collection("RosaMain")>
Public Class EngineConstantsTests
    Inherits MainWindowTest

    <Fact>
    Public Sub MenuItemOpensConstantsWindowAnd61ChoiceShowsAgainAndReachesTheEngine()
        Dim bShown61 As New List(Of Boolean)
        ' the window is modal: it is answered by a timer of the test's own instead of the base class's, which only closes it
        Dim tAnswer As New Timer With {.Interval = 10}
        AddHandler tAnswer.Tick, Sub()
                                     ' Each open constants window records whether rb61 was already
                                     ' ticked, then ticks it and closes.
                                     For Each o As frmCustomVars In Application.OpenForms.OfType(Of frmCustomVars).ToList()
                                         bShown61.Add(o.rb61.Checked)
                                         o.rb61.PerformClick()
                                         o.Close()
                                     Next
                                 End Sub
        ' The base class's closing timer is paused so it cannot shut the window before this timer
        ' answers it, and it is restarted afterwards.
        tClose.Stop()
        tAnswer.Start()
        f.mnuEngineConstants.PerformClick()
        ' The window opens twice: the first shows rb61 unticked and the second shows the kept
        ' choice, which gives {False, True}.
        f.mnuEngineConstants.PerformClick()
        tAnswer.Stop()
        tClose.Start()
        EnterFeed()
        ClickTab(4)
        ' The engine flag is a shared field of BasRosaCal, read by reflection with no instance
        ' after the run.
        Dim oEngineFlag As FieldInfo = GetType(RosaCalcEngine2.XMLEngine).Assembly.GetType("RosaCalcEngine2.BasRosaCal").GetField("bUse61Constants")
        Dim bEngine61 As Boolean = CBool(oEngineFlag.GetValue(Nothing))
        ' The shared choice is set back to the 70 constants only after the engine flag has been
        ' read.
        cState.bUse61Constants = False
        cState.bUse70Constants = True

        Assert.Equal({False, True}, bShown61)
        Assert.Equal("Run complete: 0 error(s).", f.ToolStripStatusLabel3.Text)
        Assert.True(bEngine61)
    End Sub

End Class

''' <summary>
''' The crash dialog uploads the program folder's log to the /URLS/ErrorUpload address of urls.xml.
''' </summary>
<Collection("RosaMain")>
Public Class ErrorDialogTests

    <Fact>
    Public Sub SendWithCommentsUploadsTheLogAndWithoutReceiverShowsTheError()
        Dim sLog As String = Path.Combine(Application.StartupPath, "ROSA.log")
        Dim sUrls As String = Path.Combine(Application.StartupPath, "urls.xml")
        ' Only files this test creates are deleted at the end; urls.xml is copied from the output
        ' folder when the startup folder lacks it.
        Dim bMadeLog As Boolean = Not File.Exists(sLog)
        Dim bMadeUrls As Boolean = Not File.Exists(sUrls)
        If bMadeUrls Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "urls.xml"), sUrls)
        File.WriteAllText(sLog, "ROSA test log" & vbCrLf)
        Dim oUrls As New XmlDocument
        oUrls.Load(sUrls)
        ' a receiver on this machine that answers one upload
        Dim oListener As New Net.HttpListener
        ' HttpListener takes only prefixes that end in a slash, so the ErrorUpload address must
        ' end with one.
        oListener.Prefixes.Add(oUrls.SelectSingleNode("/URLS/ErrorUpload").InnerText)
        oListener.Start()
        ' One request is accepted; its body is read whole and the response is closed so the
        ' uploader gets an answer.
        Dim tBody = oListener.GetContextAsync().ContinueWith(Function(t)
                                                                 Dim sBody As String = New StreamReader(t.Result.Request.InputStream).ReadToEnd()
                                                                 t.Result.Response.Close()
                                                                 Return sBody
                                                             End Function)
        Dim frm As New frmErrorMgr
        frm.Show()
        frm.txtComments.Text = "typed abc as the feed temperature"
        frm.btnSendComments.PerformClick()
        ' Timer1 running right after the click is taken as the sign that the upload went out.
        Dim bSent As Boolean = frm.Timer1.Enabled
        ' With the listener closed, a second send has no receiver, so lblMsg must show an error
        ' rather than Connecting....
        oListener.Close()
        frm.btnSend.PerformClick()
        Dim sError As String = frm.lblMsg.Text
        frm.Close()
        If bMadeLog Then File.Delete(sLog)
        If bMadeUrls Then File.Delete(sUrls)

        Assert.True(bSent)
        ' Result waits for the upload. The pattern wants the ROSA.log part header, one more header
        ' line and a blank line, then the log text, the empty E-mail line and the comments.
        Assert.Matches("filename=""ROSA.log""[^\n]*\n.*\n\r\nROSA test log\r\nE-mail: \r\nComments: typed abc as the feed temperature", tBody.Result)
        Assert.NotEqual("Connecting...", sError)
    End Sub

End Class
