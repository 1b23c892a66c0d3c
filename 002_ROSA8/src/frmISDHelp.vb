''' <summary>
''' Holds no code of its own; all label text comes from the form resources.
''' </summary>
Public Class frmISDHelp

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
