' Stand-ins for the C1 TrueDBGrid helper objects (namespace C1.Win.C1TrueDBGrid) that only the
' designer files (frmNewMain, frmRosaData, frmSpecs, frmPermSplit) set: the grid's PrintInfo,
' PreviewInfo (with UIStrings), RowDivider and Images. No print or preview method is called by the
' program, so these only hold the values they are given (Nothing and empty values included).

Public Class PrintInfo
    Public Property MaxRowHeight As Integer
    Public Property OwnerDrawPageFooter As Boolean
    Public Property OwnerDrawPageHeader As Boolean
    Public Property PageFooter As String
    Public Property PageFooterHeight As Integer
    Public Property PageHeader As String
    Public Property PageHeaderHeight As Integer
    Public Property PageSettings As System.Drawing.Printing.PageSettings
    Public Property PrintHorizontalSplits As Boolean
    Public Property ProgressCaption As String
    Public Property RepeatColumnFooters As Boolean
    Public Property RepeatColumnHeaders As Boolean
    Public Property RepeatGridHeader As Boolean
    Public Property RepeatSplitHeaders As Boolean
    Public Property ShowOptionsDialog As Boolean
    Public Property ShowProgressForm As Boolean
    Public Property ShowSelection As Boolean
    Public Property UseGridColors As Boolean
End Class

Public Class PrintPreviewWinSettings
    Public Property AllowSizing As Boolean
    Public Property Caption As String
    Public Property Location As Point
    Public Property Size As Size
    Public Property ToolBars As Boolean
    Public Property ZoomFactor As Double
    Public ReadOnly Property UIStrings As New UIStrings
End Class

Public Class UIStrings
    Public Property Content As String()
End Class

' The line between rows (grid.RowDivider).
Public Class GridLines
    Public Property Color As Color
    Public Property Style As LineStyleEnum
End Class

' grid.Images; the designer adds resource images, which are Nothing when a resource is missing.
Public Class GridImageCollection
    Private ReadOnly mImages As New List(Of Image)

    Public Sub Add(ByVal image As Image)
        mImages.Add(image)
    End Sub
End Class
