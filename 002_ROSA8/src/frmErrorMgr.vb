#Region "History"
'----------------------------------------------------------------------------
'
' PROJECT NAME: Reverse Osmosis System Analysis (ROSA)
'
' Filename: frmErrorMgr.vb
'
'----------------------------------------------------------------------------
#End Region

Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Net

''' <summary>
''' Uploads the program's ROSA.log from the startup folder to an address read from urls.xml,
''' optionally after appending the user's e-mail and comments to it. Both send buttons show
''' "Connecting...", call SendFile, and on success set bOn and start Timer1. The timer shows a
''' thank-you message on its first tick and closes the form on the next, with bOn carrying that
''' state between ticks. A failed upload leaves the error text in lblMsg, and the form stays open.
''' </summary>
Public Class frmErrorMgr
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True from a successful upload until the next timer tick, which clears it so the tick after
    ''' that closes the form.
    ''' </summary>
    Private bOn As Boolean

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        lblMsg.Text = "Connecting..."
        If SendFile() Then
            bOn = True
            Timer1.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when UploadFile returns without raising; any error before that jumps to
    ''' ShowErr.
    ''' </summary>
    Private Function SendFile() As Boolean
        Dim mResponse As Byte()
        Dim strLoc As String
        Dim sFile As String

        Dim wc As New WebClient()
        Dim xmlDoc As New System.Xml.XmlDocument
        With wc
            sFile = Application.StartupPath & "\ROSA.log"
            ' From here, a failure while loading urls.xml, finding the ErrorUpload node (a missing
            ' node gives Nothing, whose InnerText raises) or uploading goes to ShowErr.
            On Error GoTo ShowErr
            ' the upload address is read from urls.xml next to the program, as the other addresses
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(Application.StartupPath & "\urls.xml")
            strLoc = xmlDoc.SelectSingleNode("/URLS/ErrorUpload").InnerText

            Cursor.Current = Cursors.WaitCursor
            mResponse = .UploadFile(strLoc, sFile)
            Cursor.Current = Cursors.Default
            Return True
ShowErr:
            lblMsg.Text = Err.Description
            Return False

        End With
    End Function

    ''' <summary>
    ''' With the default interval, the thank-you text stays up for one tick before the form closes.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If bOn Then
            lblMsg.Text = "Diagnostic file sent. Thank you."
            bOn = False
        Else
            Timer1.Enabled = False
            Close()
        End If

    End Sub

    Private Sub btnSendComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendComments.Click
        AppendLogFile()

    End Sub

    ''' <summary>
    ''' Writes the comments into the log before uploading, so they are sent in the same file; Append
    ''' mode creates ROSA.log if it is missing.
    ''' </summary>
    Private Sub AppendLogFile()
        Dim sfile As String
        sfile = Application.StartupPath & "\ROSA.log"
        ' FreeFile returns the next file number not in use, which the calls below share until
        ' FileClose.
        LogFile = FreeFile()
        FileOpen(LogFile, sfile, OpenMode.Append)
        PrintLine(LogFile, "E-mail: " & txtEmail.Text)
        PrintLine(LogFile, "Comments: " & txtComments.Text)
        FileClose(LogFile)

        lblMsg.Text = "Connecting..."
        If SendFile() Then
            bOn = True
            Timer1.Enabled = True
        End If

    End Sub

End Class
'Namespace end
