' Loads default membrane and element parameters for a product from the XML configuration held in
' goConfigDB, and builds the feed saturation list for a water object. AssignElementDataXML is the
' entry point: it translates the product name, finds the membrane type code and element type,
' fills the membrane's A value, B value and pH data, then the element geometry. Every XPath query
' passes its lookup value through XPathLiteral. Values read in other unit indexes are converted
' through goRosa.ConvertUnit: A and B values to unit index 1, areas and lengths to unit index 2.
' The matching unit name is then copied from the goAVUnit, goBVUnit, goAreaUnit or goLenUnit list.
Option Strict Off
Option Explicit On

Imports System
Imports System.EventArgs
Imports VB = Microsoft.VisualBasic
Imports RosaCalcEngine2.s
Imports System.Xml

Partial Module RosaMain

    ''' <summary>
    ''' Checks that every string in the array holds only the digits 0-9 (character codes 48-57) or
    ''' '.' (code 46). An empty entry gives False. Example: {"12.5"} gives True, while {"-3"} fails
    ''' on '-' (code 45) and {"1e5"} fails on 'e'. Several dots still pass. The Boolean result is
    ''' stored in a Short, so True comes back as -1 and False as 0.
    ''' </summary>
    Public Function InspectNumber(ByRef s() As String) As Short
        On Error GoTo ErrorHandler
        Dim i As Int32
        Dim j As Short
        Dim k As Short
        ' An empty array skips this loop and returns True.
        For k = 0 To UBound(s)
            If s(k) = "" Then
                Return False
            Else :
                For j = 1 To Len(s(k))
                    ' Left(Right(s, j), 1) is the j-th character counted from the end, so the
                    ' string is scanned right to left; the order does not change the result.
                    i = Asc(Left(Right(s(k), j), 1))
                    If (i >= 48 And i <= 57) Or i = 46 Then
                    Else
                        Return False
                    End If
                Next j
            End If
        Next k
        Return True

' If an error occurs, for example when the array is Nothing, it is logged and the function returns
' its default value 0, which reads as False.
ErrorHandler:
        EH.LogError(Err, "modRosaMain:InspectNumber")
    End Function
    ''' <summary>
    ''' Parses sDate into d1 with the current culture's CDate rules. If parsing fails, d1 keeps the
    ''' value the caller passed in.
    ''' </summary>
    Public Sub InspectDateFormat(ByRef d1 As Date, ByVal sDate As String)
        On Error GoTo ErrorHandler
        'Used to fix problem of transposed dates... USA, GB
        d1 = CDate(sDate)
        Exit Sub

ErrorHandler:
        sDate = CStr(Now)
    End Sub
    ''' <summary>
    ''' Adds six solutes with IDs 1-6 to SaturatedChems, keyed by the ID as a string: CaSO4, BaSO4,
    ''' SrSO4, CaF2, SiO2 and Mg(OH)2. Does nothing when oW is Nothing.
    ''' </summary>
    Public Sub AssignSaturationData(ByRef oW As cWater)
        On Error GoTo ErrorHandler
        If oW Is Nothing = False Then
            With oW
                Dim oSol As ROSA8.cSolute
                oSol = New ROSA8.cSolute
                oSol.Component.C_Name = "CaSO4 (% Saturation)"
                oSol.Component.Short_Name = "CaSO4"
                oSol.ID = 1
                ' The concentration is copied from the global only when it is numeric; otherwise
                ' the solute keeps the default value cSolute gives it.
                If IsNumeric(gvarIPCaSO4FeedSat) = True Then oSol.Concentration.Value = gvarIPCaSO4FeedSat
                .SaturatedChems.Add(oSol, CStr(oSol.ID), "modRosaMain:AssignSaturationData")


                oSol = New ROSA8.cSolute
                oSol.Component.C_Name = "BaSO4 (% Saturation)"
                oSol.Component.Short_Name = "BaSO4"
                oSol.ID = 2
                If IsNumeric(gvarIPBaSO4FeedSat) = True Then oSol.Concentration.Value = gvarIPBaSO4FeedSat
                .SaturatedChems.Add(oSol, CStr(oSol.ID), "modRosaMain:AssignSaturationData")

                oSol = New ROSA8.cSolute
                oSol.Component.C_Name = "SrSO4 (% Saturation)"
                oSol.Component.Short_Name = "SrSO4"
                oSol.ID = 3
                If IsNumeric(gvarIPSrSO4FeedSat) = True Then oSol.Concentration.Value = gvarIPSrSO4FeedSat
                .SaturatedChems.Add(oSol, CStr(oSol.ID), "modRosaMain:AssignSaturationData")


                oSol = New ROSA8.cSolute
                oSol.Component.C_Name = "CaF2 (% Saturation)"
                oSol.Component.Short_Name = "CaF2"
                oSol.ID = 4
                If IsNumeric(gvarIPCaF2FeedSat) = True Then oSol.Concentration.Value = gvarIPCaF2FeedSat
                .SaturatedChems.Add(oSol, CStr(oSol.ID), "modRosaMain:AssignSaturationData")

                oSol = New ROSA8.cSolute
                oSol.Component.C_Name = "SiO2 (% Saturation)"
                oSol.Component.Short_Name = "SiO2"
                oSol.ID = 5
                If IsNumeric(gvarIPSiO2FeedSat) = True Then oSol.Concentration.Value = gvarIPSiO2FeedSat
                .SaturatedChems.Add(oSol, CStr(oSol.ID), "modRosaMain:AssignSaturationData")

                ' Unlike the five above, Mg(OH)2 is added without a concentration being copied
                ' from any global.
                oSol = New ROSA8.cSolute
                oSol.Component.C_Name = "Mg(OH)2 (% Saturation)"
                oSol.Component.Short_Name = "Mg(OH)2"
                oSol.ID = 6
                .SaturatedChems.Add(oSol, CStr(oSol.ID), "modRosaMain:AssignSaturationData")
            End With
        End If
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:AssignSaturationData")
    End Sub

    ''' <summary>
    ''' Fills element geometry and hydraulic data from the first XREF_ELEMENT_DATA row whose
    ''' Ele_Type matches the element's trimmed Ele_Type. It then converts area and lengths to unit
    ''' index 2.
    ''' </summary>
    Private Sub priAssignElementDataXML(ByRef oEle As cElement)
        On Error GoTo ErrorHandler
        Dim objRecordSet As XmlNodeList
        objRecordSet = goConfigDB.SelectNodes("/dataroot/XREF_ELEMENT_DATA[Ele_Type=" & XPathLiteral(VB.Trim(oEle.Ele_Type)) & "]")
        ' With no matching row, no fields are read, but the unit conversions below still run on
        ' the element's current values.
        If objRecordSet.Count <> 0 Then
            With oEle
                ' Each field is overwritten only when its text is non-empty, so a blank keeps the
                ' existing value. Val reads only a leading number, so text such as "8in" gives 8.
                ' Only PWTID is tested for a missing node. A missing node for any other field
                ' raises an error that goes to the handler, which skips every later field and all
                ' the conversions.
                If objRecordSet.Item(0).SelectSingleNode("brineThickness").InnerText <> "" Then .brineThickness.Value = Val(objRecordSet.Item(0).SelectSingleNode("brineThickness").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PressDropCo").InnerText <> "" Then .PressDropCoefficient = Val(objRecordSet.Item(0).SelectSingleNode("PressDropCo").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PressDropExponent").InnerText <> "" Then .PressDropExponent = Val(objRecordSet.Item(0).SelectSingleNode("PressDropExponent").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PolarizationCo").InnerText <> "" Then .PolarizationCoefficient = Val(objRecordSet.Item(0).SelectSingleNode("PolarizationCo").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PolarizationExpo").InnerText <> "" Then .PolarizationExponent = Val(objRecordSet.Item(0).SelectSingleNode("PolarizationExpo").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("ByPassFlowFactor").InnerText <> "" Then .ByPassFlowFactor = Val(objRecordSet.Item(0).SelectSingleNode("ByPassFlowFactor").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("Effective_SArea").InnerText <> "" Then .Effective_Surface_Area.Value = Val(objRecordSet.Item(0).SelectSingleNode("Effective_SArea").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("Leaf_Len").InnerText <> "" Then .Leaf_Length.Value = Val(objRecordSet.Item(0).SelectSingleNode("Leaf_Len").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PathLen").InnerText <> "" Then .pathLength.Value = Val(objRecordSet.Item(0).SelectSingleNode("PathLen").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("SArea_Unit").InnerText <> "" Then .Effective_Surface_Area.Unit_Index = CShort(Val(objRecordSet.Item(0).SelectSingleNode("SArea_Unit").InnerText))
                If objRecordSet.Item(0).SelectSingleNode("Fouling_Factor").InnerText <> "" Then .Membrane.fouling_factor = Val(objRecordSet.Item(0).SelectSingleNode("Fouling_Factor").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PWTID") IsNot Nothing AndAlso objRecordSet.Item(0).SelectSingleNode("PWTID").InnerText <> "" Then .PWTID = Val(objRecordSet.Item(0).SelectSingleNode("PWTID").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PWTLength").InnerText <> "" Then .PWTLength = Val(objRecordSet.Item(0).SelectSingleNode("PWTLength").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("InterConnID").InnerText <> "" Then .InterConnID = Val(objRecordSet.Item(0).SelectSingleNode("InterConnID").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("InterConnLength").InnerText <> "" Then .InterConnLength = Val(objRecordSet.Item(0).SelectSingleNode("InterConnLength").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("AdapterID").InnerText <> "" Then .AdapterID = Val(objRecordSet.Item(0).SelectSingleNode("AdapterID").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("AdapterLength").InnerText <> "" Then .AdapterLength = Val(objRecordSet.Item(0).SelectSingleNode("AdapterLength").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PermOutletID").InnerText <> "" Then .PermOutletID = Val(objRecordSet.Item(0).SelectSingleNode("PermOutletID").InnerText)

                ' Unlike the other fields, a blank AvgLengthFactor resets the value to 0 instead
                ' of keeping the old one.
                If objRecordSet.Item(0).SelectSingleNode("AvgLengthFactor").InnerText <> "" Then
                    .AvgLengthFactor = Val(objRecordSet.Item(0).SelectSingleNode("AvgLengthFactor").InnerText)
                Else
                    .AvgLengthFactor = 0
                End If


                ' One Len_Unit value sets the unit for both Leaf_Length and pathLength, so the two
                ' are always read in the same unit.
                If objRecordSet.Item(0).SelectSingleNode("Len_Unit").InnerText <> "" Then
                    .Leaf_Length.Unit_Index = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Len_Unit").InnerText))
                    .pathLength.Unit_Index = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Len_Unit").InnerText))
                End If
                If objRecordSet.Item(0).SelectSingleNode("Thickness_Unit").InnerText <> "" Then .brineThickness.Unit_Index = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Thickness_Unit").InnerText))

            End With
        End If
        'convert effective surface area to the desired unit
        oEle.Effective_Surface_Area.Value = goRosa.ConvertUnit(2, cROSAMain.QtyType.AreaUnit, oEle.Effective_Surface_Area.Value, oEle.Effective_Surface_Area.Unit_Index, "modRosaMain:priAssignElementDataXML")
        ' Area was converted to unit index 2 just above, so the unit name and index are now taken
        ' from the goAreaUnit entry with index 2. If no entry has index 2, the old unit label
        ' stays while the value is already converted.
        Dim ic As Short
        For ic = 1 To goAreaUnit.Count
            If goAreaUnit.Item(ic).Unit_Index = 2 Then
                oEle.Effective_Surface_Area.Unit = goAreaUnit.Item(ic).Unit
                oEle.Effective_Surface_Area.Unit_Index = goAreaUnit.Item(ic).Unit_Index
                Exit For
            End If
        Next ic

        ' All three lengths are converted to unit index 2 before their labels are changed, because
        ' ConvertUnit needs the index each value was originally read in.
        oEle.pathLength.Value = goRosa.ConvertUnit(2, cROSAMain.QtyType.LengthUnit, oEle.pathLength.Value, oEle.pathLength.Unit_Index, "modRosaMain:priAssignElementDataXML")
        oEle.Leaf_Length.Value = goRosa.ConvertUnit(2, cROSAMain.QtyType.LengthUnit, oEle.Leaf_Length.Value, oEle.Leaf_Length.Unit_Index, "modRosaMain:priAssignElementDataXML")
        oEle.brineThickness.Value = goRosa.ConvertUnit(2, cROSAMain.QtyType.LengthUnit, oEle.brineThickness.Value, oEle.brineThickness.Unit_Index, "modRosaMain:priAssignElementDataXML")

        For ic = 1 To goLenUnit.Count
            If goLenUnit.Item(ic).Unit_Index = 2 Then
                oEle.pathLength.Unit = goLenUnit.Item(ic).Unit
                oEle.pathLength.Unit_Index = goLenUnit.Item(ic).Unit_Index
                oEle.Leaf_Length.Unit = goLenUnit.Item(ic).Unit
                oEle.Leaf_Length.Unit_Index = goLenUnit.Item(ic).Unit_Index
                oEle.brineThickness.Unit = goLenUnit.Item(ic).Unit
                oEle.brineThickness.Unit_Index = goLenUnit.Item(ic).Unit_Index
                Exit For
            End If
        Next ic

        'assign membrane wetted diameter
        oEle.Hydraulic_Diameter.Unit = oEle.brineThickness.Unit
        ' The hydraulic diameter is half the converted brine thickness and uses the same unit. For
        ' example, a thickness of 0.8 gives 0.4.
        oEle.Hydraulic_Diameter.Value = oEle.brineThickness.Value / 2
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignElementDataXML")
    End Sub
    ''' <summary>
    ''' Returns PROD_NAME_OUT from the first XREF_PRODUCT_TRANSLATION row whose PROD_NAME_IN equals
    ''' the given name. If none matches, the name is returned unchanged. The argument itself is not
    ''' modified.
    ''' </summary>
    Private Function priTranslateEleProdXML(ByRef strProductName As String) As String
        'translate element name to product name
        Dim objRecordSet As XmlNodeList
        objRecordSet = goConfigDB.SelectNodes("/dataroot/XREF_PRODUCT_TRANSLATION[PROD_NAME_IN=" & XPathLiteral(strProductName) & "]/PROD_NAME_OUT")
        If objRecordSet.Count <> 0 Then
            priTranslateEleProdXML = objRecordSet.Item(0).InnerText
        Else
            priTranslateEleProdXML = strProductName
        End If

    End Function

    ''' <summary>
    ''' Sets Ele_Type from the first XREF_ELEMENT_TYPE row matching the trimmed product name, and
    ''' leaves it unchanged if none matches. There is no handler here, so errors go to the caller's
    ''' handler.
    ''' </summary>
    Private Sub priAssignEleDescriptionXML(ByRef oEle As cElement)
        Dim objRecordSet As XmlNodeList

        objRecordSet = goConfigDB.SelectNodes("/dataroot/XREF_ELEMENT_TYPE[ProductName=" & XPathLiteral(VB.Trim(oEle.ProdName)) & "]/Element_Type")
        If objRecordSet.Count <> 0 Then
            oEle.Ele_Type = objRecordSet.Item(0).InnerText
        End If
    End Sub
    ''' <summary>
    ''' The order of steps matters. Every later lookup keys on the translated product name. The two
    ''' membrane lookups need MTypeCode. priAssignElementDataXML queries by the Ele_Type set by
    ''' priAssignEleDescriptionXML. An error in any step is logged here and the remaining steps are
    ''' skipped.
    ''' </summary>
    Public Sub AssignElementDataXML(ByRef oEle As cElement)
        'assign element default data
        'current source, XREF_PRODUCT_MEMBRANE
        On Error GoTo ErrorHandler

        oEle.ProdName = priTranslateEleProdXML(oEle.ProdName)
        oEle.Membrane.MTypeCode = priAssignMemTypeCodeXML(oEle.ProdName)

        priAssignEleDescriptionXML(oEle)

        priAssignMemValsXML(oEle.Membrane, oEle.Membrane.MTypeCode)
        priAssignMemBvalsXML(oEle.Membrane, oEle.Membrane.MTypeCode)

        priAssignElementDataXML(oEle)

        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:AssignElementDataXML")
    End Sub
    ''' <summary>
    ''' Returns the Membrane text of the first XREF_PRODUCT_MEMBRANE row for the product. With no
    ''' row, three product names map to fixed codes, and any other name returns Nothing, which
    ''' XPathLiteral later treats as an empty string.
    ''' </summary>
    Private Function priAssignMemTypeCodeXML(ByVal strProductName As String) As String
        'current source, Membrane in Product Properties
        Dim objRecordSet As XmlNodeList
        objRecordSet = goConfigDB.SelectNodes("/dataroot/XREF_PRODUCT_MEMBRANE[ProductName=" & XPathLiteral(strProductName) & "]/Membrane")
        If objRecordSet.Count <> 0 Then
            priAssignMemTypeCodeXML = objRecordSet.Item(0).InnerText
        Else
            'temporary fix
            If strProductName = "*SW30HRLE-400i" Then priAssignMemTypeCodeXML = "*SWLE 400"
            If strProductName = "*SW30XLE-400i" Then priAssignMemTypeCodeXML = "*XUS219219-1"
            If strProductName = "*SW3012000" Then priAssignMemTypeCodeXML = "*XUS219219-2"
        End If

    End Function
    ''' <summary>
    ''' Rebuilds the sodium, magnesium and calcium B value collections from qry_BVAL rows for the
    ''' trimmed membrane code, converting each value to unit index 1.
    ''' </summary>
    Public Sub priAssignMemBvalsXML(ByRef oMem As cMembrane, ByVal strTypDesc As String)
        'look up B values and build collections
        On Error GoTo ErrorHandler

        Dim objRecordSet As XmlNodeList
        objRecordSet = goConfigDB.SelectNodes("/dataroot/qry_BVAL[Membrane=" & XPathLiteral(VB.Trim(strTypDesc)) & "]")

        ' The collections are cleared only when rows were found, so an unknown membrane code keeps
        ' the B values already present.
        If objRecordSet.Count <> 0 Then
            Dim i As Short
            ' Items are removed from the highest index down, because removing by index shifts the
            ' items after it.
            For i = oMem.B_value_Na_stream.Count To 1 Step -1 'this is ok to set here because we want to blank these out before filling them with new values
                oMem.B_value_Na_stream.Remove(i)
            Next i
            For i = oMem.B_value_Mg_stream.Count To 1 Step -1 'this is ok to set here because we want to blank these out before filling them with new values
                oMem.B_value_Mg_stream.Remove(i)
            Next i
            For i = oMem.B_value_Ca_stream.Count To 1 Step -1 'this is ok to set here because we want to blank these out before filling them with new values
                oMem.B_value_Ca_stream.Remove(i)
            Next i

            ' Separate counters give each ion collection its own keys, "1", "2" and so on, in the
            ' order the rows appear.
            Dim cXNA As Short = 1
            Dim cXMG As Short = 1
            Dim cXCA As Short = 1

            Dim oBV As cBValue, sIon As String
            For Each objRS As XmlNode In objRecordSet
                sIon = VB.Trim(objRS.SelectSingleNode("Ion_1").InnerText)

                oBV = New cBValue
                With oBV
                    .Component.C_Name = VB.Trim(objRS.SelectSingleNode("Ion_2").InnerText)
                    .Component.Short_Name = VB.Trim(objRS.SelectSingleNode("Ion_2").InnerText)
                    ' A blank B_Val leaves the value cBValue starts with, and a blank Unit_Idx
                    ' keeps its default index. The conversion test below depends on that index.
                    If objRS.SelectSingleNode("B_Val").InnerText <> "" Then .Qty.Value = Val(objRS.SelectSingleNode("B_Val").InnerText)
                    .Qty.Unit = VB.Trim(objRS.SelectSingleNode("Unit").InnerText)
                    If objRS.SelectSingleNode("Unit_Idx").InnerText <> "" Then .Qty.Unit_Index = CShort(Val(objRS.SelectSingleNode("Unit_Idx").InnerText))
                    If .Qty.Unit_Index <> 1 Then
                        .Qty.Value = goRosa.ConvertUnit(1, cROSAMain.QtyType.BValueUnit, .Qty.Value, .Qty.Unit_Index, "modRosaMain:priAssignMemBvalsXML")
                        ' The outer loop is For Each, so reusing i here as the unit-list counter
                        ' does not disturb it.
                        For i = 1 To goBVUnit.Count
                            If goBVUnit.Item(i).Unit_Index = 1 Then
                                .Qty.Unit = goBVUnit.Item(i).Unit
                                .Qty.Unit_Index = goBVUnit.Item(i).Unit_Index
                                Exit For
                            End If
                        Next i
                    End If
                End With

                ' Ion_1 is compared case-insensitively. Example: rows Na/Cl, Na/SO4 and Ca/Cl put
                ' two entries keyed "1" and "2" in the sodium collection and one keyed "1" in the
                ' calcium collection. Rows for any other ion are read and converted, then dropped.
                Select Case VB.UCase(sIon)
                    Case "NA"
                        oMem.B_value_Na_stream.Add(oBV, CStr(cXNA))
                        cXNA += 1
                    Case "MG"
                        oMem.B_value_Mg_stream.Add(oBV, CStr(cXMG))
                        cXMG += 1
                    Case "CA"
                        oMem.B_value_Ca_stream.Add(oBV, CStr(cXCA))
                        cXCA += 1
                    Case Else
                        'Add other B values or Leave out to ignore
                End Select
            Next objRS
        End If
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignMemBvalsXML")
    End Sub
    ''' <summary>
    ''' Copies A value, polysulfone percentage, leakage factor, TCF factors, pH coefficients and
    ''' calculation flags from the first qry_Membrane_Data row for the membrane code. Blank fields
    ''' keep their current values.
    ''' </summary>
    Private Sub priAssignMemValsXML(ByRef oMem As cMembrane, ByVal strTypDesc As String)
        On Error GoTo ErrorHandler

        Dim objRecordSet As XmlNodeList
        objRecordSet = goConfigDB.SelectNodes("/dataroot/qry_Membrane_Data[Membrane=" & XPathLiteral(strTypDesc) & "]")

        With oMem
            If objRecordSet.Count <> 0 Then
                If objRecordSet.Item(0).SelectSingleNode("A_Val").InnerText <> "" Then .A_value.Value = Val(objRecordSet.Item(0).SelectSingleNode("A_Val").InnerText)

                'It is the percent of Polysulfone in composite membrane, not in membrane polymer.
                If objRecordSet.Item(0).SelectSingleNode("Pct_Poly_Sulflon").InnerText <> "" Then .dPercentPolySulfoneSolids = Val(objRecordSet.Item(0).SelectSingleNode("Pct_Poly_Sulflon").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("Leakage_Factor").InnerText <> "" Then .leakage_factor = Val(objRecordSet.Item(0).SelectSingleNode("Leakage_Factor").InnerText)

                If objRecordSet.Item(0).SelectSingleNode("Unit").InnerText <> "" Then .A_value.Unit = CStr(objRecordSet.Item(0).SelectSingleNode("Unit").InnerText)

                If objRecordSet.Item(0).SelectSingleNode("Unit_Idx").InnerText <> "" Then .A_value.Unit_Index = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Unit_Idx").InnerText))

                'A/B TCF factor for pH control
                If objRecordSet.Item(0).SelectSingleNode("A_TCF_Factor_Lo").InnerText <> "" Then .A_TCF_Factor_Lo = Val(objRecordSet.Item(0).SelectSingleNode("A_TCF_Factor_Lo").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("A_TCF_Factor_Hi").InnerText <> "" Then .A_TCF_Factor_Hi = Val(objRecordSet.Item(0).SelectSingleNode("A_TCF_Factor_Hi").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("B_TCF_Factor_Lo").InnerText <> "" Then .B_TCF_Factor_Lo = Val(objRecordSet.Item(0).SelectSingleNode("B_TCF_Factor_Lo").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("B_TCF_Factor_Hi").InnerText <> "" Then .B_TCF_Factor_Hi = Val(objRecordSet.Item(0).SelectSingleNode("B_TCF_Factor_Hi").InnerText)
                'pH parameters for CO2 routine
                If objRecordSet.Item(0).SelectSingleNode("PH_A").InnerText <> "" Then .BVal_pH_CO_A = Val(objRecordSet.Item(0).SelectSingleNode("PH_A").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PH_B").InnerText <> "" Then .BVal_pH_CO_B = Val(objRecordSet.Item(0).SelectSingleNode("PH_B").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PH_C").InnerText <> "" Then .BVal_pH_CO_C = Val(objRecordSet.Item(0).SelectSingleNode("PH_C").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PH_D").InnerText <> "" Then .BVal_pH_CO_D = Val(objRecordSet.Item(0).SelectSingleNode("PH_D").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PH_E").InnerText <> "" Then .BVal_pH_CO_E = Val(objRecordSet.Item(0).SelectSingleNode("PH_E").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PH_F").InnerText <> "" Then .BVal_pH_CO_F = Val(objRecordSet.Item(0).SelectSingleNode("PH_F").InnerText)
                If objRecordSet.Item(0).SelectSingleNode("PH_G").InnerText <> "" Then .BVal_pH_CO_G = Val(objRecordSet.Item(0).SelectSingleNode("PH_G").InnerText)
                ' CInt(Val(...)) truncates toward the nearest integer by banker's rounding, so a
                ' value of "2.5" becomes 2.
                If objRecordSet.Item(0).SelectSingleNode("PH_CalcType").InnerText <> "" Then .BVal_pH_CO_CalcType = CInt(Val(objRecordSet.Item(0).SelectSingleNode("PH_CalcType").InnerText))

                'boron and phos equations
                If objRecordSet.Item(0).SelectSingleNode("Boron_Avail").InnerText <> "" Then .CanCalcBoron = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Boron_Avail").InnerText))

                If objRecordSet.Item(0).SelectSingleNode("Phos_Avail").InnerText <> "" Then .CanCalcPhos = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Phos_Avail").InnerText))
                If objRecordSet.Item(0).SelectSingleNode("Misc_Avail").InnerText <> "" Then .MiscCheck = CShort(Val(objRecordSet.Item(0).SelectSingleNode("Misc_Avail").InnerText))


            End If
            'convert unit to the desired unit system
            If .A_value.Unit_Index <> 1 Then
                ' The conversion runs even when no row matched, using whatever A value and unit
                ' index the membrane already had.
                .A_value.Value = goRosa.ConvertUnit(1, cROSAMain.QtyType.AValueUnit, .A_value.Value, .A_value.Unit_Index, "modRosaMain:priAssignMemValsXML")
                Dim ic As Short
                For ic = 1 To goAVUnit.Count
                    If goAVUnit.Item(ic).Unit_Index = 1 Then
                        .A_value.Unit = goAVUnit.Item(ic).Unit
                        .A_value.Unit_Index = goAVUnit.Item(ic).Unit_Index
                        Exit For
                    End If
                Next ic
            End If
        End With
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignMemValsXML")
    End Sub

    ''' <summary>
    ''' Wraps a value as an XPath string literal, which XPath 1.0 cannot escape inside quotes. With
    ''' no apostrophe it uses single quotes. With an apostrophe but no double quote it uses double
    ''' quotes. With both it builds a concat() call, where each apostrophe becomes its own
    ''' double-quoted piece. Example: a'b"c becomes concat('a',"'",'b"c'). Nothing is treated as an
    ''' empty string, giving ''.
    ''' </summary>
    Private Function XPathLiteral(ByVal sValue As String) As String
        If sValue Is Nothing Then sValue = ""
        If InStr(sValue, "'") = 0 Then Return "'" & sValue & "'"
        If InStr(sValue, """") = 0 Then Return """" & sValue & """"
        Return "concat('" & Replace(sValue, "'", "',""'"",'") & "')"
    End Function

End Module
