''' <summary>
''' Shows a single document in an embedded browser, in a window that frmReport opens to display its
''' overview. The address passed to the constructor is only navigated once the form loads. Links
''' print the page with or without the print dialog, or close the window. Resizing the form keeps
''' the browser at the same share of its size that frmReport uses.
''' </summary>
Public Class frmReport2
    Inherits System.Windows.Forms.Form

    Private m_sFile As String

    Public Sub New(ByVal sFile As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_sFile = sFile
    End Sub

    Private Sub frmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.WebBrowser1.Navigate(m_sFile)

    End Sub

    Private Sub frmReport_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        WebBrowser1.Width = Me.Width * 0.968
        WebBrowser1.Height = Me.Height * 0.88

    End Sub

    Private Sub lnkClose_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkClose.LinkClicked
        Me.Close()
    End Sub

    Private Sub lnkPrint_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPrint.LinkClicked
        Me.WebBrowser1.Print()
    End Sub

    Private Sub lnkPrintSetup_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPrintSetup.LinkClicked
        Me.WebBrowser1.ShowPrintDialog()
    End Sub
End Class
