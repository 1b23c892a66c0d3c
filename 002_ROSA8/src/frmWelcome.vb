''' <summary>
''' Welcome screen shown at start while the ShowWelcome setting is on (RosaMain.Main); Help >
''' Welcome Screen switches the setting. OK (btnOK, the form's accept button) closes it.
''' </summary>
Public Class frmWelcome

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
