''' <summary>
''' Lists the project's cases with their notes and lets the user move the selected case up or down.
''' The project passed to the constructor replaces the field's default instance, so reorders change
''' the caller's project. LoadCaseData fills the list from case 1 up to the project's highest case
''' number. UpDown asks the project to reorder and then rebuilds the whole list.
''' </summary>
Public Class frmCaseMgr

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Sub New(ByRef oP As cROSAProject)
        InitializeComponent()
        oProject = oP
    End Sub

    Private oProject As New cROSAProject

    Private Sub frmCaseMgr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadCaseData()
    End Sub
    Private Sub LoadCaseData()

        Dim items() As ListViewItem = Nothing
        Dim iNum As Int16
        Dim sTemp$ = ""

        ' Set up to display data as list of strings
        ' on two columns
        ListView1.View = View.Details
        ListView1.FullRowSelect = True
        ListView1.GridLines = True

        ' Column headers come from the rm resource lookup only under the zh-CN culture; every
        ' other culture gets fixed English headers.
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sTemp = rm.GetString("CaseNo")
            ListView1.Columns.Add(sTemp, -2, HorizontalAlignment.Center)
            sTemp = rm.GetString("CaseNote")
            ListView1.Columns.Add(sTemp, -2, HorizontalAlignment.Left)
        Else
            ListView1.Columns.Add("Case No.", -2, HorizontalAlignment.Center)
            ListView1.Columns.Add("Case Note", -2, HorizontalAlignment.Left)
        End If
        ' These fixed widths replace the -2 auto-size given when the columns were added.
        ListView1.Columns(0).Width = 60
        ListView1.Columns(1).Width = 300

        For iNum = 1 To oProject.GetMaxCaseNum
            ' The array is re-created on each pass, and only the current element is filled before
            ' it is added to the list.
            ReDim items(iNum)
            items(iNum) = New ListViewItem(iNum.ToString, 1)
            items(iNum).SubItems.Add(oProject.Item(iNum).Note)
            ListView1.Items.Add(items(iNum))
        Next
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        UpDown(True)
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        UpDown(False)
    End Sub

    Private Sub UpDown(ByVal bUp As Boolean)
        Dim iIndex As Integer
        Dim sBuff$
        Dim lv As ListView.SelectedListViewItemCollection
        Dim [iN] As Short
        On Error GoTo errTrap

        lv = ListView1.SelectedItems
        If lv.Count = 0 Then
            Return
        End If

        iIndex = lv(0).Index
        sBuff = lv(0).Text
        ' The case number passed to ReorderCases is read from the first column's text, not the row
        ' index; a CShort failure jumps to errTrap.
        [iN] = CShort(sBuff)
        sBuff = lv(0).SubItems(1).Text
        If (iIndex < 0) Then
            Return
        End If
        ' Moving the first row up or the last row down does nothing.
        If bUp And iIndex < 1 Then
            Return
        End If
        If Not bUp And iIndex = (ListView1.Items.Count - 1) Then
            Return
        End If

        ' ListView1.Clear drops the columns as well as the rows, so LoadCaseData adds the columns
        ' again.
        oProject.ReorderCases([iN], bUp)
        ' Clear the ListView
        ListView1.Clear()
        ' Load again
        LoadCaseData()
        Return

errTrap:
        MessageBox.Show(Err.Description, "UpDown", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

End Class
