' Shows a grid of specifications for a list of products and highlights one chosen product. The
' constructor stores the chosen product and the list. On Load, LoadTable reads each product's spec
' string from goRosa.getProdSpec, splits it on ";" and fills a clsProductTable, which becomes the
' grid's data source. The load handler then selects and scrolls to the row whose first cell
' matches the chosen product.
Option Explicit On 
Public Class frmSpecs
    Inherits System.Windows.Forms.Form

    Dim sProduct As String
    Dim sProductList() As String
    ''' <summary>
    ''' Upper bound of sProductList, set by LoadTable. The load handler scans rows 0 through nRows.
    ''' </summary>
    Dim nRows As Short

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal sProd As String, ByVal sProdList() As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        sProduct = sProd
        sProductList = sProdList

    End Sub

#End Region

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Me.Close()
    End Sub

    Private Sub frmSpecs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ndx As Short
        Dim CurrentProdName As String

        Call LoadTable()

        ' LoadTable adds one row per list entry, in list order. Exit For leaves ndx on the
        ' matching row, so FirstRow below scrolls that row to the top.
        For ndx = 0 To nRows
            CurrentProdName = CStr(grdProd(ndx, 0))
            If CurrentProdName = sProduct Then
                Me.grdProd.SelectedRows.Add(ndx)
                Exit For
            End If
        Next ndx

        Me.grdProd.FirstRow = ndx
    End Sub

    Private Sub LoadTable()
        Dim oProdTable As New clsProductTable

        Dim saParse(9) As String
        Dim saSpec() As Short
        Dim nRow As Short
        Dim nMark As Short
        Dim j As Short
        Dim sLine As String

        Dim oFont As System.Drawing.Font
        Dim oStyle As C1.Win.C1TrueDBGrid.Style

        On Error GoTo err_

        ReDim saSpec(sProductList.GetUpperBound(0))

        ' This is an upper bound, not a count. A one-item list gives 0, and the loop runs once.
        nRows = CShort(sProductList.GetUpperBound(0))
        For nRow = 0 To nRows

            'Get the specs
            sLine = CStr(goRosa.getProdSpec(sProductList(nRow)))

            'parse the specs
            j = 0
            nMark = CShort(sLine.IndexOf(";"))

            ' Only fields that end in ";" are kept, and text after the last ";" is dropped. A ";"
            ' at position 0 gives an empty field.
            Do While nMark >= 0
                ' saParse holds ten fields. An eleventh field raises an error that jumps to err_.
                saParse(j) = sLine.Substring(0, nMark)
                sLine = sLine.Substring(nMark + 1)
                j = CShort(j + 1)
                nMark = CShort(sLine.IndexOf(";"))
            Loop
            ' Fields 4 and 5 are skipped. For example, "a;b;c;d;e;f;g;h;i;" fills saParse(0)
            ' through saParse(8) and adds the row name,a,b,c,d,g,h,i.
            oProdTable.AddRow(sProductList(nRow), saParse(0), saParse(1), saParse(2), saParse(3), saParse(6), saParse(7), saParse(8))

        Next nRow

        Me.grdProd.DataSource = oProdTable.ProductTable
        'introduced to increase readability
        grdProd.Splits(0).DisplayColumns(0).Width = 120
        ' The eight widths follow the eight values passed to AddRow, with the product name first.
        grdProd.Splits(0).DisplayColumns(1).Width = 80
        grdProd.Splits(0).DisplayColumns(2).Width = 80
        grdProd.Splits(0).DisplayColumns(3).Width = 80
        grdProd.Splits(0).DisplayColumns(4).Width = 70
        grdProd.Splits(0).DisplayColumns(5).Width = 80
        grdProd.Splits(0).DisplayColumns(6).Width = 50
        grdProd.Splits(0).DisplayColumns(7).Width = 78

        'Not that good of a way to do this
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            ' Captions are replaced from rm only under the zh-CN culture. Other cultures keep the
            ' default captions.
            Me.grdProd.Columns(0).Caption = rm.GetString("spec_Element")
            Me.grdProd.Columns(1).Caption = rm.GetString("spec_ActiveArea")
            Me.grdProd.Columns(2).Caption = rm.GetString("spec_Pressure")
            Me.grdProd.Columns(3).Caption = rm.GetString("spec_Flow")
            Me.grdProd.Columns(4).Caption = rm.GetString("spec_Rejection")
            Me.grdProd.Columns(5).Caption = rm.GetString("spec_Conc")
            Me.grdProd.Columns(6).Caption = rm.GetString("spec_Salt")
            Me.grdProd.Columns(7).Caption = rm.GetString("spec_Rec")
        End If

        oStyle = New C1.Win.C1TrueDBGrid.Style
        oFont = New System.Drawing.Font("Microsoft Sans Serif", 9)
        oStyle.Font = oFont
        grdProd.AddCellStyle(15, oStyle)

        Me.grdProd.EmptyRows = False
        Me.grdProd.ExtendRightColumn = True
        Me.grdProd.RowHeight = 19

        Me.grdProd.Update()

        ' Leaves before err_ so the message box appears only on failure. After an error, the
        ' remaining setup steps are skipped.
        Exit Sub

err_:
        MessageBox.Show(Err.Description, "frmSpecs.LoadTable", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

End Class
