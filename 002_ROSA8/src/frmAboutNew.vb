' Fills the About dialog from shared cState values and, on NT-family systems, with the current
' user, domain, machine and culture; the close link dismisses the form.
Imports System.Globalization
Public Class frmAboutNew

    Private Sub frmAboutNew_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblVersion.Text = "Version " & cState.sVersion & " - " & cState.sReleaseDate
        lblDB.Text = "ConfigDB: " & cState.sConfigDBver

        If cState.sExpDate <> "" Then
            lblDB.Text &= " (Expires " & cState.sExpDate & ")"
        End If
        txtMsg.Text = cState.sHelpAboutMsg

        ' IndexOf > 0 needs "NT" after the first character, as in a version string beginning
        ' "Microsoft Windows NT"; otherwise these labels keep their designer text.
        If Environment.OSVersion.ToString.IndexOf("NT") > 0 Then
            lblUserName.Text = "User: " & Environment.UserName
            lblDomain.Text = "Domain: " & Environment.UserDomainName
            lblMachineName.Text = "Machine: " & Environment.MachineName
            lblLanguageCode.Text = "Culture: " & CultureInfo.CurrentCulture.Name
        End If

    End Sub

    Private Sub lnkClose_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkClose.LinkClicked
        Me.Close()
    End Sub
End Class
