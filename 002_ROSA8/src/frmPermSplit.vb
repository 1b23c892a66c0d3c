' A dialog that tabulates each element in the first pressure vessel of the first stage: its
' permeate flow, running accumulated flow, TDS and one chosen ion's concentration, followed by a
' total row that also carries the whole stage's flow. On load, the form builds the table columns
' and collects an ion list for every element into colAL. It then fills the grid and the shared
' cState.dElementFlows array, and RunCalcs finds where along the vessel the requested permeate
' split flow is reached. LoadIons must run before LoadGrid, because the grid reads colAL. Outside
' batch mode, LoadGrid must run before RunCalcs, which reads the flows it stores. The caller reads
' bCancel after the form closes.
Imports C1.Win.C1TrueDBGrid
Public Class frmPermSplit
    Inherits System.Windows.Forms.Form

    Public bCancel As Boolean
    Private P1 As cSystemPass
    Private dt As DataTable
    Private nFlowUnitIndex As Short
    Private sFlowUnit As String
    Private dTotalPvFlow As Double
    Private dTotalStageFlow As Double
    Private dTotalTDS As Double
    ''' <summary>
    ''' Zero-based index into each element's ion list, and also the combo's starting selection.
    ''' </summary>
    Private nIonID As Short = 2
    Private bFormLoaded As Boolean
    ''' <summary>
    ''' Keyed by element number as text ("1", "2", ...), each entry an ArrayList returned by
    ''' clsCalcBoron.BoronVal. Keys must be unique, so LoadIons can run only once per form.
    ''' </summary>
    Private colAL As New Collection
    Private _nElements As Short
    Private bStageFlowChanged As Boolean
    Private bPvFlowChanged As Boolean
    Const dGPMtoM3H As Double = 0.2271
    Const dGPMtoM3D As Double = 5.450993
    Const dGPMtoGPD As Double = 1440
    Private Const PCT As Short = 0
    Private Const STAGE_FLOW As Short = 1
    Private Const PV_FLOW As Short = 2

    Public Sub New(ByVal P As cSystemPass, ByVal nFlowIndex As Short, ByVal sUnit As String)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        P1 = P
        nFlowUnitIndex = nFlowIndex
        sFlowUnit = sUnit

        ' Every loop in the form uses the element count of stage 1, vessel 1.
        _nElements = P1.Stages.Item(CStr(1)).PressureVessels.Item(CStr(1)).Elements.Count


    End Sub
    Private Sub frmPermSplit_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub frmPermSplit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'load the datatable
        Dim sMsg As String = ""
        ' On any error the rest of the load is skipped and bFormLoaded stays False, so later combo
        ' changes do nothing.
        On Error GoTo eh
        BuildDataTable()

        _nElements = P1.Stages.Item(CStr(1)).PressureVessels.Item(CStr(1)).Elements.Count
        'load the Ion's
        LoadIons()
        'load the grid
        LoadGrid()

        RunCalcs()

        ' This raises SelectedIndexChanged, but bFormLoaded is still False here, so the grid is
        ' not rebuilt a second time.
        cboIons.SelectedIndex = nIonID

        ' dTotalStageFlow comes from LoadGrid. For example, a requested split of 30 against a
        ' stage total of 25 shows the message and disables Continue.
        If P1.PermeateSplitFlow.Value > dTotalStageFlow Then
            sMsg = "The requested permeate split flow (" & P1.PermeateSplitFlow.Value.ToString("0.00") & ") must be less than the total flow (" & dTotalStageFlow.ToString("0.00") & ") of the first stage in the first pass."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then sMsg = rm.GetString("PermSplitMsg2")
            Me.lblMsg.Text = sMsg
            btnContinue.Enabled = False
        Else
            sMsg = "Calculated permeate split flow = " & P1.PermeateSplitFlow.Value.ToString("0.00") & " " & P1.PermeateSplitFlow.Unit
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                sMsg = rm.GetString("PermSplitMsg1")
                sMsg = sMsg & P1.PermeateSplitFlow.Value.ToString("0.00") & " " & P1.PermeateSplitFlow.Unit
            End If

            Me.lblMsg.Text = sMsg
        End If

        bFormLoaded = True
        Exit Sub
eh:
        EH.colMsg.Add(Err.Description, "frmPermSplit_Load")
    End Sub
    Private Sub LoadIons()

        Dim X As ArrayList, j As Short
        Dim sMsg As String = ""
        cboIons.DataSource = Nothing

        On Error GoTo eh

        ' After the loop X holds the last element's list, which becomes the combo's items. With
        ' zero elements X stays Nothing.
        For j = 1 To _nElements
            X = New ArrayList
            X = clsCalcBoron.BoronVal(P1.Stages.Item(CStr(1)).PressureVessels(CStr(1)).Elements.Item(j).permeate_stream.Impurities)
            colAL.Add(X, j.ToString)
        Next

        cboIons.DataSource = X
        cboIons.DisplayMember = "Text"
        cboIons.ValueMember = "Value"
        Exit Sub
eh:
        MessageBox.Show(Err.Description, "frmPermSplit:LoadIons", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    Private Sub LoadGrid()

        Dim dRowIon As Double
        Dim i As Short, dblTemp As Double, dConvert As Double = 1, dr As DataRow
        Dim j As Short, X As New ArrayList

        On Error GoTo eh

        ' These totals are reset because LoadGrid runs again after dt.Clear on every ion change.
        dTotalPvFlow = 0
        dTotalTDS = 0
        ' Every slot of the shared array is zeroed, including any slots beyond _nElements.
        For i = 0 To cState.dElementFlows.GetUpperBound(0)
            cState.dElementFlows(i) = 0
        Next

        ' i stays 1, so only stage 1 is read, and only its vessel 1.
        i = 1
        For j = 1 To _nElements
            dr = dt.NewRow
            dr.Item("Element") = "S" & i & "E" & j
            'store the flows
            dblTemp = P1.Stages.Item(CStr(i)).PressureVessels(CStr(1)).Elements.Item(j).permeate_stream.Flow.Value * dConvert

            dr.Item("Perm Flow") = System.Math.Round(dblTemp, 4)
            dTotalPvFlow += dblTemp
            If j = 1 Then
                dr.Item("Acc Flow") = dr.Item("Perm Flow")
            Else
                ' Running sum of per-element flows, so flows 5, 4 and 3 give accumulated values 5,
                ' 9 and 12. dConvert is 1, so values stay in the stream's units.
                dr.Item("Acc Flow") = System.Math.Round(dTotalPvFlow, 4)
            End If
            ' The model's permeate TDS for the element is set to 0 before the next line reads it
            ' for the grid.
            P1.Stages.Item(CStr(i)).PressureVessels(CStr(1)).Elements.Item(j).permeate_stream.TDS.Value = 0
            dr.Item("Perm TDS") = System.Math.Round(P1.Stages.Item(CStr(i)).PressureVessels(CStr(1)).Elements.Item(j).permeate_stream.TDS.Value, 1)

            X = CType(colAL(j), ArrayList)
            ' The ion value is taken from the Type member of the nIonID-th entry in this element's
            ' list.
            dRowIon = X.Item(nIonID).Type

            dr.Item("Ion") = dRowIon.ToString("0.0")
            dt.Rows.Add(dr)

            dTotalTDS += P1.Stages.Item(CStr(i)).PressureVessels(CStr(1)).Elements.Item(j).permeate_stream.TDS.Value
            ' The unrounded flow is stored at zero-based index j - 1 for RunCalcs.
            cState.dElementFlows(j - 1) = P1.Stages.Item(CStr(i)).PressureVessels(CStr(1)).Elements.Item(j).permeate_stream.Flow.Value * dConvert
        Next

        Dim strTemp As String = "Total:"
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then strTemp = rm.GetString("Total")
        dr = dt.NewRow
        dr.Item("Element") = strTemp

        dr.Item("Perm Flow") = System.Math.Round(dTotalPvFlow, 4)
        ' Only the total row gets a Stage Flow value: the per-vessel total times the vessel count,
        ' so 12 with 4 vessels gives 48.
        dr.Item("Stage Flow") = System.Math.Round(dTotalPvFlow * P1.Stages.Item(CStr(i)).Num_PVs, 2)
        P1.Stages.Item(CStr(i)).permeate_stream.TDS.Value = 0
        dr.Item("Perm TDS") = System.Math.Round(P1.Stages.Item(CStr(i)).permeate_stream.TDS.Value, 1)
        dt.Rows.Add(dr)

        cState.dP1S1Flow = dTotalPvFlow

        dTotalStageFlow = dTotalPvFlow * P1.Stages.Item(CStr(i)).Num_PVs
        dg1.DataSource = dt
        dg1.Splits(0).DisplayColumns(0).Width = 50
        dg1.Splits(0).DisplayColumns(1).Width = 100
        dg1.Splits(0).DisplayColumns(2).Width = 70
        dg1.Splits(0).DisplayColumns(3).Width = 70
        dg1.Splits(0).DisplayColumns(4).Width = 70
        dg1.Splits(0).DisplayColumns(5).Width = 70

        ' X is still the last element's list here, and the caption takes its ion name.
        dg1.Columns(5).Caption = X.Item(nIonID).Text & " (mg/l)"

        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            dg1.Columns(0).Caption = rm.GetString("Element")
            dg1.Columns(1).Caption = rm.GetString("PermFlow") & "(" & sFlowUnit & ")"
            dg1.Columns(2).Caption = rm.GetString("AccFlow")
            dg1.Columns(3).Caption = rm.GetString("StageFlow")
            dg1.Columns(4).Caption = rm.GetString("PermTDS")
        Else
            dg1.Columns(1).Caption = "Perm Flow" & " (" & sFlowUnit & ")"    'adjust because flow const sFlowUnit may have changed
        End If



        Exit Sub
eh:
        EH.LogError(Err, "frmPermSplit:LoadGrid")
    End Sub
    ''' <summary>
    ''' Six columns, in the order the grid widths are set by index 0 to 5. The caption of "Ion"
    ''' (index 5) is replaced in LoadGrid.
    ''' </summary>
    Private Sub BuildDataTable()

        Dim dc As DataColumn

        dt = New DataTable("StageData")

        dc = New DataColumn
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "Element"
        dt.Columns.Add(dc)

        dc = New DataColumn
        dc.DataType = System.Type.GetType("System.Double")
        dc.ColumnName = "Perm Flow"
        dt.Columns.Add(dc)

        dc = New DataColumn
        dc.DataType = System.Type.GetType("System.Double")
        dc.ColumnName = "Acc Flow"
        dt.Columns.Add(dc)

        dc = New DataColumn
        dc.DataType = System.Type.GetType("System.Double")
        dc.ColumnName = "Stage Flow"
        dt.Columns.Add(dc)

        dc = New DataColumn
        dc.DataType = System.Type.GetType("System.Double")
        dc.ColumnName = "Perm TDS"
        dt.Columns.Add(dc)

        dc = New DataColumn
        dc.DataType = System.Type.GetType("System.Double")
        dc.ColumnName = "Ion"
        dt.Columns.Add(dc)


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        bCancel = True
        Me.Close()
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        bCancel = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' Has no Handles clause. When attached, it turns Enter into a Tab keystroke.
    ''' </summary>
    Private Sub txtFlow_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim strKey As Short
        strKey = Asc(e.KeyChar)
        If strKey = 13 Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' The per-vessel target is the split flow divided by the stage-1 vessel count. The loop grows
    ''' the accumulated flow until the target fits. It then stores the 1-based element number and
    ''' the fraction of that element's flow needed. With flows 5, 4, 3 and a target of 7: at i=1, 7
    ''' &gt; 5, so the total grows to 9; at i=2, 7 ≤ 9, so element 2 is chosen with (7 - 5) / 4 =
    ''' 0.5. If the target is never reached, the shared values are left as they were.
    ''' </summary>
    Public Sub RunCalcs()
        Dim i As Short, nEndingElement As Integer
        Dim dLowTDS As Double = 0.0
        Dim dPvFlow As Double
        Dim dAccFlow As Double, dLastAccFlow As Double

        'determine which element the permeate split flow occurs

        dPvFlow = P1.PermeateSplitFlow.Value / P1.Stages.Item(CStr(1)).Num_PVs

        nEndingElement = P1.Stages.Item(CStr(1)).PressureVessels.Item(CStr(1)).Elements.Count

        dAccFlow = 0
        dLastAccFlow = 0
        On Error GoTo eh

        ' In batch mode the flows are copied straight from the model instead of relying on
        ' LoadGrid's values.
        If cState.bBatchMode Then
            For i = 1 To _nElements
                cState.dElementFlows(i - 1) = P1.Stages.Item(CStr(1)).PressureVessels.Item(CStr(1)).Elements.Item(i).permeate_stream.Flow.Value
            Next
        End If

        For i = 0 To cState.dElementFlows.GetUpperBound(0)
        Next

        dAccFlow = cState.dElementFlows(0)
        For i = 1 To cState.dElementFlows.GetUpperBound(0)
            If dPvFlow <= dAccFlow Then
                cState.nElementThatSplitOccurs = i
                ' The numerator is the part of the target left over after the previous elements'
                ' accumulated flow.
                cState.dElementSplitPercent = (dPvFlow - dLastAccFlow) / cState.dElementFlows(i - 1)

                Exit Sub
            Else
                dLastAccFlow = dAccFlow
                dAccFlow = dAccFlow + cState.dElementFlows(i)
            End If
        Next


        Exit Sub
eh:
        EH.LogError(Err, "frmPermSplit:RunCalcs")
    End Sub
    Private Sub cboIons_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIons.SelectedIndexChanged
        If bFormLoaded = False Then Exit Sub
        On Error GoTo eh

        ' The rows are cleared but the columns are kept, and the grid is rebuilt for the newly
        ' selected ion.
        nIonID = CInt(cboIons.SelectedItem.Value)

        dt.Clear()
        LoadGrid()
        Exit Sub
eh:
        MessageBox.Show(Err.Description, "frmPermSplit:cboIons", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
