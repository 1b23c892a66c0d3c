''' <summary>
''' Shows the detail report in an embedded browser, navigated when the form loads, and offers links
''' to print it, choose print settings, close the form, or open the overview in a separate
''' frmReport2 window. Each overview window opened here is tracked, so closing this report closes
''' all of them too.
''' </summary>
Public Class frmReport
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal sDetail As String, ByVal sOverview As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_sDetail = sDetail
        m_sOverview = sOverview
    End Sub

    Private m_sDetail As String
    Private m_sOverview As String

    Private Form2 As frmReport2
    ''' <summary>
    ''' Each window opened by the new-window link is added here, and this form never removes one, so
    ''' Closing reaches every one opened.
    ''' </summary>
    Private colForm2 As New List(Of frmReport2)
    Private bFormLoaded As Boolean

    Private Sub frmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bFormLoaded = False

        Me.WebBrowser1.Navigate(m_sDetail)

        bFormLoaded = True
    End Sub

    Private Sub frmReport_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' The browser keeps a fixed share of the form's size: a 1000 by 600 form gives a 968 by
        ' 528 browser, leaving the rest of the form uncovered.
        WebBrowser1.Width = Me.Width * 0.968
        WebBrowser1.Height = Me.Height * 0.88

    End Sub

    Private Sub lnkNewWindow_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkNewWindow.LinkClicked

        ' A new window is made on every click, so several overview windows can be open at once;
        ' Form2 refers only to the latest.
        Form2 = New frmReport2(m_sOverview)
        colForm2.Add(Form2)
        Form2.Show()

    End Sub

    Private Sub lnkClose_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkClose.LinkClicked
        Me.Close()
    End Sub

    Private Sub lnkPrint_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPrint.LinkClicked
        Me.WebBrowser1.Print()
    End Sub

    Private Sub frmReport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' Closes the overview windows opened from this form so they do not stay open after their
        ' report.
        For Each Form2 In colForm2
            ' The loop variable is the Form2 field itself, so afterwards it refers to the last
            ' window in the list.
            Form2.Close()
        Next

    End Sub

    Private Sub lnkPrintSetup_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPrintSetup.LinkClicked
        ' Unlike Print, this shows the print dialog so the printer and options can be chosen
        ' first.
        WebBrowser1.ShowPrintDialog()
    End Sub
End Class
