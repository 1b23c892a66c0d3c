' Loads one element's construction, permeability and pH-dependence data from the Access file
' r61.mdb in the startup folder into a ROSA8.cElement and its membrane. AssignElementDataAccess
' opens the connection through GetConnection and reads the element's row. It fills any empty
' B-value collections from XML, then passes the same open reader to ConstructionDataFromAccess,
' AValuesFromAccess and BValuesFromAccess. After closing the reader it runs MemDependence on the
' same connection. Each routine traps its own errors and logs them to RosaMain.EH.colMsg, so a
' failure in one helper stops only that helper.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Public Class clsAppDB
    ''' <summary>
    ''' Assigns the new connection to the ByRef argument before opening it and returns True only if
    ''' Open succeeds. On an OleDbException the message is logged, the result is False and conn
    ''' still holds the unopened connection. Other exception types propagate to the caller.
    ''' </summary>
    Public Shared Function GetConnection(ByRef conn As System.Data.OleDb.OleDbConnection) As Boolean
        Dim sConn As String
        sConn = System.Windows.Forms.Application.StartupPath & "\r61.mdb; Jet OLEDB:Database Password=<DB_PASSWORD>"
        sConn = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" _
            & sConn
        conn = New OleDbConnection(sConn)
        Dim bRet As Boolean = True
        Try
            conn.Open()
        Catch ex As OleDbException
            RosaMain.EH.colMsg.Add(ex.Message)
            bRet = False
        End Try
        Return bRet
    End Function

    Public Shared Sub AssignElementDataAccess(ByRef E As ROSA8.cElement)
        ' Populates element with construction data from MSAccess database  

        On Error GoTo ErrHandler

        Dim eConn As OleDbConnection
        ' If Open fails, ExecuteReader below raises on the closed connection and control passes to
        ' ErrHandler.
        GetConnection(eConn)

        Dim sQuery As String
        sQuery = "SELECT * FROM tExperimentalElements " & _
                 "WHERE Element=?"

        Dim cmeEle As OleDbCommand
        Dim dr As OleDbDataReader
        cmeEle = New OleDbCommand(sQuery, eConn)
        ' OleDb binds ? placeholders by position, so the parameter name is only a label; a Nothing
        ' ProdName is sent as an empty string.
        cmeEle.Parameters.AddWithValue("@Element", If(E.ProdName, String.Empty))

        dr = cmeEle.ExecuteReader()
        ' Only the first matching row is used; with no match Read returns False and the Item reads
        ' below raise, ending at ErrHandler.
        dr.Read()

        E.sBaseProduct = CType(dr.Item("BaseElement"), String)
        Dim sMembrane As String
        sMembrane = CType(dr.Item("Membrane"), String)

        Dim sType As String
        sType = CType(dr.Item("Ele_Type"), String)
        E.Ele_Type = sType

        E.Membrane.ID = 1
        ' BValuesFromAccess writes into keys "1" to "18" of all three collections, so any empty
        ' one is first populated from the "BW MIDSIZE" XML data. The three checks are independent,
        ' so the XML routine may run up to three times.
        If E.Membrane.B_value_Na_stream.Count = 0 Then
            RosaMain.priAssignMemBvalsXML(E.Membrane, "BW MIDSIZE") '1/21/2011
        End If
        If E.Membrane.B_value_Mg_stream.Count = 0 Then
            RosaMain.priAssignMemBvalsXML(E.Membrane, "BW MIDSIZE") '1/21/2011
        End If
        If E.Membrane.B_value_Ca_stream.Count = 0 Then
            RosaMain.priAssignMemBvalsXML(E.Membrane, "BW MIDSIZE") '1/21/2011
        End If
        '#MemDrop
        E.Membrane.MTypeCode = sMembrane
        ' All three helpers read the current row of the shared reader, so they must run before
        ' dr.Close; each has its own handler, so a bad column in one does not stop the next.
        ConstructionDataFromAccess(E, dr)
        AValuesFromAccess(E.Membrane, dr)
        BValuesFromAccess(E.Membrane, dr)

        ' Close and clean up
        dr.Close()
        ' The reader is closed before MemDependence because an OleDbConnection serving an open
        ' data reader cannot execute another command.
        cmeEle.Dispose()

        ' MemDependence reuses eConn, so the connection is closed only after it returns.
        Call MemDependence(sMembrane, E, eConn)

        eConn.Close()
        Exit Sub
' The query text is appended to the dialog, and each object is released only if it was assigned
' before the failure.
ErrHandler:
        MessageBox.Show("*Exception in clsAppDB:AssignElementDataAccess: " & Err.Description & vbCrLf & sQuery, "SPECIAL ELEMENTS", MessageBoxButtons.OK, MessageBoxIcon.Error)
        RosaMain.EH.colMsg.Add(Err.Description)
        If Not dr Is Nothing Then dr.Close()
        If Not cmeEle Is Nothing Then cmeEle.Dispose()
        If Not eConn Is Nothing Then eConn.Close()
    End Sub

    ''' <summary>
    ''' Most columns are copied only when not null, so a null keeps the element's existing value.
    ''' Lengths and area go through ConvertUnit with 2 as its first argument, and the loops at the
    ''' end relabel them with the list entry whose Unit_Index is also 2.
    ''' </summary>
    Public Shared Sub ConstructionDataFromAccess(ByRef E As ROSA8.cElement, ByVal dr As System.Data.OleDb.OleDbDataReader)

        On Error GoTo ErrHandler
        If Not IsDBNull(dr("brineThickness")) Then
            E.brineThickness.Value = CType(dr("brineThickness"), Double)
            ' Thickness_Unit has no null test; a null there raises, and the handler then skips
            ' every later assignment in this sub.
            E.brineThickness.Unit_Index = CType(dr.Item("Thickness_Unit"), Double)
            E.brineThickness.Value = RosaMain.goRosa.ConvertUnit(2, cROSAMain.QtyType.LengthUnit, E.brineThickness.Value, E.brineThickness.Unit_Index, "frmMain:ConstructionDataFromAccess")
        End If

        If Not IsDBNull(dr("PressDropCo")) Then
            E.PressDropCoefficient = CType(dr("PressDropCo"), Double)
        End If

        If Not IsDBNull(dr("PressDropExponent")) Then
            E.PressDropExponent = CType(dr("PressDropExponent"), Double)
        End If

        If Not IsDBNull(dr("PolarizationCo")) Then
            E.PolarizationCoefficient = CType(dr("PolarizationCo"), Double)
        End If

        If Not IsDBNull(dr("PolarizationExpo")) Then
            E.PolarizationExponent = CType(dr("PolarizationExpo"), Double)
        End If

        If Not IsDBNull(dr("ByPassFlowFactor")) Then
            E.ByPassFlowFactor = CType(dr("ByPassFlowFactor"), Double)
        End If


        If Not IsDBNull(dr("Effective_SArea")) Then
            E.Effective_Surface_Area.Value = CType(dr("Effective_SArea"), Double)
        End If

        If Not IsDBNull(dr("SArea_Unit")) Then
            E.Effective_Surface_Area.Unit_Index = CType(dr.Item("SArea_Unit"), Double)
        End If

        If Not IsDBNull(dr("Leaf_Len")) Then
            E.Leaf_Length.Value = CType(dr("Leaf_Len"), Double)
        End If
        If Not IsDBNull(dr.Item("Len_Unit")) Then
            E.Leaf_Length.Unit_Index = CType(dr.Item("Len_Unit"), Integer)
        End If
        ' Runs whether or not Leaf_Len or Len_Unit were present, so a value already on the element
        ' is converted with whatever Unit_Index it then holds; path length below shares the same
        ' Len_Unit column.
        E.Leaf_Length.Value = RosaMain.goRosa.ConvertUnit(2, cROSAMain.QtyType.LengthUnit, E.Leaf_Length.Value, _
                                         E.Leaf_Length.Unit_Index, "frmMain:ConstructionDataFromAccess")
        If Not IsDBNull(dr("PathLen")) Then
            E.pathLength.Value = CType(dr("PathLen"), Double)
        End If
        If Not IsDBNull(dr.Item("Len_Unit")) Then
            E.pathLength.Unit_Index = CType(dr.Item("Len_Unit"), Integer)
        End If
        E.pathLength.Value = RosaMain.goRosa.ConvertUnit(2, cROSAMain.QtyType.LengthUnit, E.pathLength.Value, _
                                         E.pathLength.Unit_Index, "frmMain:ConstructionDataFromAccess")

        If Not IsDBNull(dr("Fouling_Factor")) Then
            E.Membrane.fouling_factor = CType(dr("Fouling_Factor"), Double)
        End If

        If Not IsDBNull(dr("PWTID")) Then
            E.PWTID = CType(dr("PWTID"), Double)
        End If

        If Not IsDBNull(dr("PWTLength")) Then
            E.PWTLength = CType(dr("PWTLength"), Double)
        End If

        If Not IsDBNull(dr("InterConnID")) Then
            E.InterConnID = CType(dr("InterConnID"), Double)
        End If

        If Not IsDBNull(dr("InterConnLength")) Then
            E.InterConnLength = CType(dr("InterConnLength"), Double)
        End If

        If Not IsDBNull(dr("AdapterID")) Then
            E.AdapterID = CType(dr("AdapterID"), Double)
        End If

        If Not IsDBNull(dr("AdapterLength")) Then
            E.AdapterLength = CType(dr("AdapterLength"), Double)
        End If

        If Not IsDBNull(dr("PermOutletID")) Then
            E.PermOutletID = CType(dr("PermOutletID"), Double)
        End If

        If Not IsDBNull(dr("AvgLengthFactor")) Then
            E.AvgLengthFactor = CType(dr("AvgLengthFactor"), Double)
        End If
        E.Effective_Surface_Area.Value = RosaMain.goRosa.ConvertUnit(2, cROSAMain.QtyType.AreaUnit, E.Effective_Surface_Area.Value, _
                        E.Effective_Surface_Area.Unit_Index, "modRosaMain:priAssignElementDataXML")
        Dim i As Short
        'NOTE: The following resets the units.  
        For i = 1 To RosaMain.goAreaUnit.Count
            ' Takes the first area unit whose Unit_Index is 2; if none matches, the area keeps the
            ' Unit_Index read from the row.
            If RosaMain.goAreaUnit.Item(i).Unit_Index = 2 Then
                E.Effective_Surface_Area.Unit = RosaMain.goAreaUnit.Item(i).Unit
                E.Effective_Surface_Area.Unit_Index = RosaMain.goAreaUnit.Item(i).Unit_Index
                Exit For
            End If
        Next
        ' One length unit is applied to path length, leaf length and brine thickness alike, so the
        ' hydraulic diameter below shares the thickness unit.
        For i = 1 To RosaMain.goLenUnit.Count
            If RosaMain.goLenUnit.Item(i).Unit_Index = 2 Then
                E.pathLength.Unit = RosaMain.goLenUnit.Item(i).Unit
                E.pathLength.Unit_Index = RosaMain.goLenUnit.Item(i).Unit_Index
                E.Leaf_Length.Unit = RosaMain.goLenUnit.Item(i).Unit
                E.Leaf_Length.Unit_Index = RosaMain.goLenUnit.Item(i).Unit_Index
                E.brineThickness.Unit = RosaMain.goLenUnit.Item(i).Unit
                E.brineThickness.Unit_Index = RosaMain.goLenUnit.Item(i).Unit_Index
                Exit For
            End If
        Next
        '#SPUnitProb
        E.Hydraulic_Diameter.Unit = E.brineThickness.Unit
        ' For example, a converted thickness of 0.8 gives a hydraulic diameter of 0.4. This is
        ' recomputed on every call, so a null brineThickness column yields half the thickness
        ' already held.
        E.Hydraulic_Diameter.Value = E.brineThickness.Value / 2

        Exit Sub
' Fields assigned before the failing column keep their new values, and the rest keep their old
' ones.
ErrHandler:
        RosaMain.EH.colMsg.Add(Err.Description)
    End Sub

    ''' <summary>
    ''' None of these columns is null-checked, so the first null or unconvertible value ends the
    ''' sub. A_value is assigned last, so any failure leaves it at its previous value.
    ''' </summary>
    Public Shared Sub AValuesFromAccess(ByRef M As ROSA8.cMembrane, ByVal dr As System.Data.OleDb.OleDbDataReader)

        On Error GoTo ErrHandler

        Dim dA As Double
        dA = CType(dr.Item("A_Val"), Double)


        M.dPercentPolySulfoneSolids = CType(dr.Item("Pct_Poly_Sulflon"), Double)
        M.leakage_factor = CType(dr.Item("Leakage_Factor"), Double)
        M.A_TCF_Factor_Lo = CType(dr.Item("A_TCF_Factor_Lo"), Double)
        M.A_TCF_Factor_Hi = CType(dr.Item("A_TCF_Factor_Hi"), Double)
        M.B_TCF_Factor_Lo = CType(dr.Item("B_TCF_Factor_Lo"), Double)
        M.B_TCF_Factor_Hi = CType(dr.Item("B_TCF_Factor_Hi"), Double)

        ' Dividing by the 1440 minutes in a day turns a per-day figure into per-minute; for
        ' example 2.88 becomes 0.002.
        M.A_value.Value = dA / 1440
        ' convert to mm/min
        M.A_value.Unit_Index = 1

        Exit Sub
ErrHandler:
        RosaMain.EH.colMsg.Add(Err.Description)

    End Sub

    Public Shared Sub BValuesFromAccess(ByRef M As ROSA8.cMembrane, ByVal dr As System.Data.OleDb.OleDbDataReader)

        ' Each of the sodium, magnesium and calcium streams gets eighteen values keyed "1" to "18"
        ' in the column order NH4, K, Na, Mg, Ca, Sr, Ba, CO3, HCO3, NO3, Cl, F, SO4, SiO2, H3BO3,
        ' H2BO3, OH, H2CO3, each divided by 1440 like the A value. A missing key or null column
        ' stops the sub at that entry, and later entries keep their previous values.
        On Error GoTo ErrHandler

        ' Sodium iCode = 1 
        Dim iCode As Short = 1

        '#MemDrop
        M.B_value_Na_stream(CStr(1)).Qty.Value = CType(dr.Item("Na_NH4"), Double) / 1440
        M.B_value_Na_stream(CStr(2)).Qty.Value = CType(dr.Item("Na_K"), Double) / 1440
        M.B_value_Na_stream(CStr(3)).Qty.Value = CType(dr.Item("Na_Na"), Double) / 1440
        M.B_value_Na_stream(CStr(4)).Qty.Value = CType(dr.Item("Na_Mg"), Double) / 1440
        M.B_value_Na_stream(CStr(5)).Qty.Value = CType(dr.Item("Na_Ca"), Double) / 1440
        M.B_value_Na_stream(CStr(6)).Qty.Value = CType(dr.Item("Na_Sr"), Double) / 1440
        M.B_value_Na_stream(CStr(7)).Qty.Value = CType(dr.Item("Na_Ba"), Double) / 1440
        M.B_value_Na_stream(CStr(8)).Qty.Value = CType(dr.Item("Na_CO3"), Double) / 1440
        M.B_value_Na_stream(CStr(9)).Qty.Value = CType(dr.Item("Na_HCO3"), Double) / 1440
        M.B_value_Na_stream(CStr(10)).Qty.Value = CType(dr.Item("Na_NO3"), Double) / 1440
        M.B_value_Na_stream(CStr(11)).Qty.Value = CType(dr.Item("Na_Cl"), Double) / 1440
        M.B_value_Na_stream(CStr(12)).Qty.Value = CType(dr.Item("Na_F"), Double) / 1440
        M.B_value_Na_stream(CStr(13)).Qty.Value = CType(dr.Item("Na_SO4"), Double) / 1440
        M.B_value_Na_stream(CStr(14)).Qty.Value = CType(dr.Item("Na_SiO2"), Double) / 1440
        M.B_value_Na_stream(CStr(15)).Qty.Value = CType(dr.Item("Na_H3BO3"), Double) / 1440
        M.B_value_Na_stream(CStr(16)).Qty.Value = CType(dr.Item("Na_H2BO3"), Double) / 1440
        M.B_value_Na_stream(CStr(17)).Qty.Value = CType(dr.Item("Na_OH"), Double) / 1440
        M.B_value_Na_stream(CStr(18)).Qty.Value = CType(dr.Item("Na_H2CO3"), Double) / 1440

        ' Magnesium

        M.B_value_Mg_stream(CStr(1)).Qty.Value = CType(dr.Item("Mg_NH4"), Double) / 1440
        M.B_value_Mg_stream(CStr(2)).Qty.Value = CType(dr.Item("Mg_K"), Double) / 1440
        M.B_value_Mg_stream(CStr(3)).Qty.Value = CType(dr.Item("Mg_Na"), Double) / 1440
        M.B_value_Mg_stream(CStr(4)).Qty.Value = CType(dr.Item("Mg_Mg"), Double) / 1440
        M.B_value_Mg_stream(CStr(5)).Qty.Value = CType(dr.Item("Mg_Ca"), Double) / 1440
        M.B_value_Mg_stream(CStr(6)).Qty.Value = CType(dr.Item("Mg_Sr"), Double) / 1440
        M.B_value_Mg_stream(CStr(7)).Qty.Value = CType(dr.Item("Mg_Ba"), Double) / 1440
        M.B_value_Mg_stream(CStr(8)).Qty.Value = CType(dr.Item("Mg_CO3"), Double) / 1440
        M.B_value_Mg_stream(CStr(9)).Qty.Value = CType(dr.Item("Mg_HCO3"), Double) / 1440
        M.B_value_Mg_stream(CStr(10)).Qty.Value = CType(dr.Item("Mg_NO3"), Double) / 1440
        M.B_value_Mg_stream(CStr(11)).Qty.Value = CType(dr.Item("Mg_Cl"), Double) / 1440
        M.B_value_Mg_stream(CStr(12)).Qty.Value = CType(dr.Item("Mg_F"), Double) / 1440
        M.B_value_Mg_stream(CStr(13)).Qty.Value = CType(dr.Item("Mg_SO4"), Double) / 1440
        M.B_value_Mg_stream(CStr(14)).Qty.Value = CType(dr.Item("Mg_SiO2"), Double) / 1440
        M.B_value_Mg_stream(CStr(15)).Qty.Value = CType(dr.Item("Mg_H3BO3"), Double) / 1440
        M.B_value_Mg_stream(CStr(16)).Qty.Value = CType(dr.Item("Mg_H2BO3"), Double) / 1440
        M.B_value_Mg_stream(CStr(17)).Qty.Value = CType(dr.Item("Mg_OH"), Double) / 1440
        M.B_value_Mg_stream(CStr(18)).Qty.Value = CType(dr.Item("Mg_H2CO3"), Double) / 1440


        ' Calcium

        M.B_value_Ca_stream(CStr(1)).Qty.Value = CType(dr.Item("Ca_NH4"), Double) / 1440
        M.B_value_Ca_stream(CStr(2)).Qty.Value = CType(dr.Item("Ca_K"), Double) / 1440
        M.B_value_Ca_stream(CStr(3)).Qty.Value = CType(dr.Item("Ca_Na"), Double) / 1440
        M.B_value_Ca_stream(CStr(4)).Qty.Value = CType(dr.Item("Ca_Mg"), Double) / 1440
        M.B_value_Ca_stream(CStr(5)).Qty.Value = CType(dr.Item("Ca_Ca"), Double) / 1440
        M.B_value_Ca_stream(CStr(6)).Qty.Value = CType(dr.Item("Ca_Sr"), Double) / 1440
        M.B_value_Ca_stream(CStr(7)).Qty.Value = CType(dr.Item("Ca_Ba"), Double) / 1440
        M.B_value_Ca_stream(CStr(8)).Qty.Value = CType(dr.Item("Ca_CO3"), Double) / 1440
        M.B_value_Ca_stream(CStr(9)).Qty.Value = CType(dr.Item("Ca_HCO3"), Double) / 1440
        M.B_value_Ca_stream(CStr(10)).Qty.Value = CType(dr.Item("Ca_NO3"), Double) / 1440
        M.B_value_Ca_stream(CStr(11)).Qty.Value = CType(dr.Item("Ca_Cl"), Double) / 1440
        M.B_value_Ca_stream(CStr(12)).Qty.Value = CType(dr.Item("Ca_F"), Double) / 1440
        M.B_value_Ca_stream(CStr(13)).Qty.Value = CType(dr.Item("Ca_SO4"), Double) / 1440
        M.B_value_Ca_stream(CStr(14)).Qty.Value = CType(dr.Item("Ca_SiO2"), Double) / 1440
        M.B_value_Ca_stream(CStr(15)).Qty.Value = CType(dr.Item("Ca_H3BO3"), Double) / 1440
        M.B_value_Ca_stream(CStr(16)).Qty.Value = CType(dr.Item("Ca_H2BO3"), Double) / 1440
        M.B_value_Ca_stream(CStr(17)).Qty.Value = CType(dr.Item("Ca_OH"), Double) / 1440
        M.B_value_Ca_stream(CStr(18)).Qty.Value = CType(dr.Item("Ca_H2CO3"), Double) / 1440
        '#MemDrop


        Exit Sub
ErrHandler:
        RosaMain.EH.colMsg.Add(Err.Description)
    End Sub

    ''' <summary>
    ''' Uses the caller's open connection and neither opens nor closes it, reading only the first
    ''' row that matches the membrane code.
    ''' </summary>
    Public Shared Sub MemDependence(ByVal sMembrane As String, ByVal E As ROSA8.cElement, ByVal conn As System.Data.OleDb.OleDbConnection)
        ' Sets the membrane dependence for pH, CO2 , out of XREF_MEM_DEPENDENCE

        On Error GoTo ErrHandler

        Dim sQuery As String
        sQuery = "SELECT * FROM XREF_MEM_DEPENDENCE " & _
          "WHERE Membrane=?"
        Dim cmeMemDepend As OleDbCommand
        cmeMemDepend = New OleDbCommand(sQuery, conn)
        cmeMemDepend.Parameters.AddWithValue("@Membrane", If(sMembrane, String.Empty))

        Dim dr As OleDbDataReader

        dr = cmeMemDepend.ExecuteReader()
        dr.Read()
        E.Membrane.BVal_pH_CO_A = CType(dr.Item("PH_A"), Double)
        E.Membrane.BVal_pH_CO_B = CType(dr.Item("PH_B"), Double)
        E.Membrane.BVal_pH_CO_C = CType(dr.Item("PH_C"), Double)
        E.Membrane.BVal_pH_CO_D = CType(dr.Item("PH_D"), Double)
        E.Membrane.BVal_pH_CO_E = CType(dr.Item("PH_E"), Double)
        E.Membrane.BVal_pH_CO_F = CType(dr.Item("PH_F"), Double)
        E.Membrane.BVal_pH_CO_G = CType(dr.Item("PH_G"), Double)
        E.Membrane.BVal_pH_CO_CalcType = CType(dr.Item("PH_CalcType"), Integer)

        ' Both flags are set only when every coefficient above was read, since any earlier error
        ' jumps past them.
        E.Membrane.CanCalcBoron = 1
        E.Membrane.CanCalcPhos = 1


        ' Close and clean up
        dr.Close()
        cmeMemDepend.Dispose()

        Exit Sub
' Only the reader and command are released here; the connection stays open for the caller to
' close.
ErrHandler:
        RosaMain.EH.colMsg.Add(Err.Description)
        If Not dr Is Nothing Then dr.Close()
        If Not cmeMemDepend Is Nothing Then cmeMemDepend.Dispose()
    End Sub
End Class
