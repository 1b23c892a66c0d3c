Partial Class frmReport2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReport2))
        Me.lnkClose = New System.Windows.Forms.LinkLabel()
        Me.lnkPrint = New System.Windows.Forms.LinkLabel()
        Me.lnkPrintSetup = New System.Windows.Forms.LinkLabel()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'lnkClose
        '
        resources.ApplyResources(Me.lnkClose, "lnkClose")
        Me.lnkClose.Name = "lnkClose"
        Me.lnkClose.TabStop = True
        Me.lnkClose.UseCompatibleTextRendering = True
        '
        'lnkPrint
        '
        resources.ApplyResources(Me.lnkPrint, "lnkPrint")
        Me.lnkPrint.Name = "lnkPrint"
        Me.lnkPrint.TabStop = True
        '
        'lnkPrintSetup
        '
        resources.ApplyResources(Me.lnkPrintSetup, "lnkPrintSetup")
        Me.lnkPrintSetup.Name = "lnkPrintSetup"
        Me.lnkPrintSetup.TabStop = True
        '
        'WebBrowser1
        '
        resources.ApplyResources(Me.WebBrowser1, "WebBrowser1")
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        '
        'frmReport2
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.lnkPrintSetup)
        Me.Controls.Add(Me.lnkPrint)
        Me.Controls.Add(Me.lnkClose)
        Me.Name = "frmReport2"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lnkClose As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkPrint As System.Windows.Forms.LinkLabel
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents lnkPrintSetup As System.Windows.Forms.LinkLabel
End Class
