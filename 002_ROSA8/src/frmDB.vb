' Shows the configured database path and lets the user pick a different .rosadb file. The chosen
' path is recorded in cState and handed to RosaMain.ProcessConfigDB, and a label reports whether
' processing succeeded. Messages are taken from resources when the current culture is zh-CN.
Imports System.IO

Public Class frmDB

    ''' <summary>
    ''' Looks up localized messages in this assembly's Strings resource; it is used only for the
    ''' zh-CN culture.
    ''' </summary>
    Private rm = New System.Resources.ResourceManager("ROSA_VS2005.Strings", Me.GetType().Assembly)

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblPath.Text = cState.sConfigDB
    End Sub

   
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim dialog As New OpenFileDialog()
        dialog.Filter = "Rosa database (*.rosadb)|*.rosadb"
        dialog.RestoreDirectory = True
        ' Cancelling changes nothing. On OK the path is saved to cState before processing, so it
        ' stays selected even when ProcessConfigDB returns False.
        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            cState.sConfigDB = dialog.FileName
            lblPath.Text = dialog.FileName

            Dim sMsg As String = "File opened successfully."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then sMsg = rm.GetString("FileOpened")

            If RosaMain.ProcessConfigDB(cState.sConfigDB) Then
                Me.lblMsg.Text = sMsg
            Else
                sMsg = "File error - see logfile."
                If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then sMsg = rm.GetString("FileError")
                Me.lblMsg.Text = sMsg
            End If

        End If

    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
