Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' An exception that nothing handles ends the program, as a startup error in Main does: the
        ''' exception is written to the log and the log closed, so the crash dialog can upload it
        ''' (and append the comments to it); the program ends when the dialog closes.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' the log is open only once Main has opened it
            On Error Resume Next
            If Not cState.bReadOnly Then
                PrintLine(RosaMain.LogFile, e.Exception.ToString())
                FileClose(RosaMain.LogFile)
            End If
            On Error GoTo 0
            Dim frm As New frmErrorMgr
            frm.ShowDialog()
            End
        End Sub

    End Class

End Namespace
