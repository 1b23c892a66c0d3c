' Helpers in the RosaMain module that fill and select combo box entries from description
' collections, map unit-set ids to unit indexes, look up ion properties by symbol, split a few
' chemicals into cation and anion, and copy scaling results into a project's water objects. The
' list and unit helpers read collections through 1-based Item access. priAssignScalingData2Object
' reads many module-level g-prefixed globals and writes them into the project's Fed_Adjusted and
' Fed_Rejected waters, building those waters' data first when they are empty. FillListValues and
' priAssignScalingData2Object log errors through EH.LogError instead of raising them.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module RosaMain

    ''' <summary>
    ''' Fills the box with every o1 name, trimmed and in collection order. Then each o2 name not
    ''' already in o1 is inserted at index 0, so those extras end up above the o1 names in reverse
    ''' order. Example: o1 = {A, B} and o2 = {b, C, D} gives D, C, A, B, because "b" matches "B".
    ''' </summary>
    Sub FillListValues(ByRef cboPick As ComboBox, ByRef o1 As colDesc, Optional ByRef o2 As colDesc = Nothing)
        ' On any error the box keeps whatever was filled so far and the error is only logged.
        On Error GoTo PROC_ERR
        'Fill Combobox with values
        Dim Test As Boolean
        Dim intIndX As Short
        Dim intIndY As Short
        cboPick.Items.Clear()
        If Not o1 Is Nothing Then
            cboPick.Items.Clear()
            For intIndX = 1 To o1.Count
                cboPick.Items.Add(Trim(o1.Item(intIndX).RName))
            Next
        End If
        If Not o2 Is Nothing Then
            For intIndY = 1 To o2.Count
                Test = False
                If Not o1 Is Nothing Then
                    For intIndX = 1 To o1.Count
                        ' The match ignores case and surrounding spaces, so "NaCl " in o2 counts
                        ' as a duplicate of "NACL" in o1.
                        If Trim(UCase(o1.Item(intIndX).RName)) = Trim(UCase(o2.Item(intIndY).RName)) Then
                            Test = True
                            Exit For
                        End If
                    Next
                End If
                ' o2 names are inserted untrimmed, unlike the o1 names. Only o2 entries whose name
                ' is exactly empty are skipped.
                If Not Test And o2.Item(intIndY).RName <> vbNullString Then
                    cboPick.Items.Insert(0, o2.Item(intIndY).RName)
                End If
            Next
        End If
        Exit Sub
PROC_ERR:
        EH.LogError(Err, "modRosaMain:FillListValues")
    End Sub

    ''' <summary>
    ''' The box text becomes the first item whose display text equals strEntry exactly, with case
    ''' counting. If no item matches, the box text is left as it was.
    ''' </summary>
    Sub ShwComboText(ByRef cbo As ComboBox, ByVal idx2 As Short, Optional ByVal strEntry As String = "")
        Dim Test As Boolean
        Dim intIndX As Short
        Dim strDesc As String
        Dim intIdx As Short

        strDesc = ""
        For intIndX = 0 To cbo.Items.Count - 1
            strDesc = cbo.GetItemText(cbo.Items(intIndX))
            If intIdx > 0 And idx2 > 0 Then
                If intIdx = idx2 Then
                    Test = True
                    cbo.Text = strDesc
                    Exit Sub
                End If
            ElseIf strDesc > "" And strDesc = strEntry Then
                Test = True
                cbo.Text = strDesc
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the id unchanged, narrowed to Short. An id outside the Short range raises an
    ''' overflow error.
    ''' </summary>
    Function FlowIdxOnUnitSet(ByVal lngID As Integer) As Short
        FlowIdxOnUnitSet = CShort(lngID)
    End Function

    ''' <summary>
    ''' Ids 1 and 2 map to index 1, and ids 3 and 4 map to index 2. Any other id falls through and
    ''' returns the default 0.
    ''' </summary>
    Function PressureIdxOnUnitSet(ByVal lngID As Integer) As Short
        'need to match pressure lngID, for psig, psig, bar, bar
        Select Case lngID
            Case 1 To 2
                PressureIdxOnUnitSet = 1
            Case 3 To 4
                PressureIdxOnUnitSet = 2
        End Select
    End Function

    ''' <summary>
    ''' Sets Cat and Anion for six known chemical names, matched ignoring case and spaces. For
    ''' example, " h2so4" gives H and SO4. It then replaces o.Descs with exactly those two entries.
    ''' For an unknown name, Cat and Anion keep the caller's values and those values are still
    ''' written to Descs. A blank name changes nothing.
    ''' </summary>
    Function GetIonsFromChemical(ByRef o As cDesc, ByRef Cat As String, ByRef Anion As String)
        Dim IDex As Short
        If Trim(o.RName) > "" Then
            Select Case UCase(Trim(o.RName))
                Case "NACL"
                    Cat = "Na"
                    Anion = "Cl"
                Case "CACL2"
                    Cat = "Ca"
                    Anion = "Cl"
                Case "CASO4"
                    Cat = "Ca"
                    Anion = "SO4"
                Case "H2SO4"
                    Cat = "H"
                    Anion = "SO4"
                Case "HCL"
                    Cat = "H"
                    Anion = "Cl"
                Case "NAOH"
                    Cat = "Na"
                    Anion = "OH"
            End Select
            ' Removing from the last index down keeps the indexes of the remaining items valid
            ' while the loop runs.
            For IDex = o.Descs.Count To 1 Step -1
                Call o.Descs.Remove(IDex)
            Next
            Call o.Descs.Add(Cat)
            Call o.Descs.Add(Anion)
        End If
    End Function

    ''' <summary>
    ''' Matches the trimmed, upper-cased symbol against 14 ions. It returns the long label and fills
    ''' ShortName, the charge, Mass and Diff through ByRef. For example, " na " returns "Sodium
    ''' (Na)" with ShortName "Na" and Mass 22.99. An unknown symbol returns "" and leaves every
    ''' ByRef argument untouched.
    ''' </summary>
    Function FndIonByLbl(ByVal Entry As String, ByRef intChgNum As Short, ByRef Mass As Single, ByRef ShortName As String, ByRef Diff As Single) As String
        Dim strHold As String
        strHold = ""
        Select Case UCase(Trim(Entry))
            Case "NH4"
                strHold = "Ammonium (NH4)"
                ShortName = "NH4"
                intChgNum = TypCharge.Pos
                Mass = 18.0386
                Diff = 1.957
            Case "K"
                strHold = "Potassium (K)"
                ShortName = "K"
                intChgNum = TypCharge.Pos
                Mass = 39.102
                Diff = 1.957
            Case "NA"
                strHold = "Sodium (Na)"
                ShortName = "Na"
                intChgNum = TypCharge.Pos
                Mass = 22.99
                Diff = 1.334
            Case "MG"
                strHold = "Magnesium (Mg)"
                ShortName = "Mg"
                intChgNum = TypCharge.TwoPos
                Mass = 24.312
                Diff = 0.706
            Case "CA"
                strHold = "Calcium (Ca)"
                ShortName = "Ca"
                intChgNum = TypCharge.TwoPos
                Mass = 40.1
                Diff = 0.792
            Case "SR"
                strHold = "Strontium (Sr)"
                ShortName = "Sr"
                intChgNum = TypCharge.TwoPos
                Mass = 87.62
                Diff = 0.791
            Case "BA"
                strHold = "Barium (Ba)"
                ShortName = "Ba"
                intChgNum = TypCharge.TwoPos
                Mass = 137.34
                Diff = 0.847
            Case "HCO3"
                strHold = "Bicarbonate (HCO3)"
                ShortName = "HCO3"
                intChgNum = TypCharge.Neg
                Mass = 61.0049
                Diff = 1.185
            Case "NO3"
                strHold = "Nitrate (NO3)"
                ShortName = "NO3"
                intChgNum = TypCharge.Neg
                Mass = 62.0049
                Diff = 1.903
            Case "CL"
                strHold = "Chloride (Cl)"
                ShortName = "Cl"
                intChgNum = TypCharge.Neg
                Mass = 35.453
                Diff = 2.033
            Case "F"
                strHold = "Fluoride (F)"
                ShortName = "F"
                intChgNum = TypCharge.Neg
                Mass = 18.9984
                Diff = 1.475
            Case "SO4"
                strHold = "Sulfate (SO4)"
                ShortName = "SO4"
                intChgNum = TypCharge.NegTwo
                Mass = 96.0616
                Diff = 1.065
            Case "SIO2"
                strHold = "Silica (SiO2)"
                ShortName = "SiO2"
                ' Silica is given charge 0 rather than a TypCharge member.
                intChgNum = 0
                Mass = 60.0848
                Diff = 1.7
            Case "CO3"
                strHold = "Carbonate (CO3)"
                ShortName = "CO3"
                intChgNum = TypCharge.NegTwo
                Mass = 60.00935
                Diff = 0.923
        End Select
        FndIonByLbl = strHold
    End Function

    ''' <summary>
    ''' Returns Unit_Index of the first item whose Unit contains u anywhere, ignoring case. For
    ''' example, u = "bar" also matches a Unit such as "mbar" if that item comes first. An empty u
    ''' matches the first item. The result is 1 when o is Nothing or nothing matches.
    ''' </summary>
    Private Function priGetUnitIdx(ByVal u As String, ByRef o As colQty) As Short
        'Returns the index value from the qty collection object for u
        Dim intIndX As Short

        priGetUnitIdx = 1
        If Not o Is Nothing Then
            For intIndX = 1 To o.Count
                If InStr(1, o.Item(intIndX).Unit, u, vbTextCompare) > 0 Then
                    priGetUnitIdx = o.Item(intIndX).Unit_Index
                    Exit For
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Reverse of priGetUnitIdx: returns the Unit text of the first item whose Unit_Index equals
    ''' idx. It returns Nothing when o is Nothing or no index matches.
    ''' </summary>
    Function getUnitDesc(ByRef idx As Short, ByRef o As colQty) As String
        Dim intIndX As Short
        If Not o Is Nothing Then
            For intIndX = 1 To o.Count
                If o.Item(intIndX).Unit_Index = idx Then
                    getUnitDesc = o.Item(intIndX).Unit
                    Exit For
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' The order matters. The feed is calculated if it is empty, then Fed_Adjusted is seeded from
    ''' it if empty, and the global overrides are applied. Saturation data is assigned next.
    ''' Fed_Rejected is seeded from Fed_Adjusted only after that, so a freshly built rejected water
    ''' starts from the adjusted values. Finally the six saturation solutes are added to
    ''' Fed_Rejected.
    ''' </summary>
    Private Sub priAssignScalingData2Object(ByRef oProj As cROSAProjItem)
        On Error GoTo PROC_ERR
        Dim oSolute As cSolute
        Dim IDex As Short

        If Not oProj Is Nothing Then
            If oProj.WaterFed.Impurities.Count = 0 Then
                Call oProj.CalWaterMixture("modRosaMain:priAssignScalingData2Object")
            End If

            If oProj.Fed_Adjusted.Impurities.Count = 0 Then
                Call oProj.CpWaterData(oProj.WaterFed, oProj.Fed_Adjusted, False)
            End If

            ' The soft-water setting takes priority and forces ScalingAcidWater to True, whatever
            ' gintScaleCalcOk holds.
            If gintSoftwater Then
                oProj.ScalingType = TypScaling.Softwater
                oProj.ScalingAcidWater = True
            Else
                ' Option 0 selects pH reduction, and every other value selects acid addition.
                Select Case gintScaleOpn
                    Case 0 'pH reduction
                        oProj.ScalingType = TypScaling.PhReduction
                    Case Else 'acid addition
                        oProj.ScalingType = TypScaling.AcidAddit
                End Select
                oProj.ScalingAcidWater = gintScaleCalcOk
            End If

            With oProj.Fed_Adjusted
                ' The adjusted pH is taken from gvarPHADJ only when it is numeric and greater than
                ' zero. Otherwise it falls back to the feed pH. The other overrides below accept
                ' any numeric value, including zero.
                If Not IsDBNull(gvarPHADJ) And IsNumeric(gvarPHADJ) Then
                    If gvarPHADJ > 0 Then
                        .pH = gvarPHADJ
                    Else
                        .pH = oProj.WaterFed.pH
                    End If
                Else
                    .pH = oProj.WaterFed.pH
                End If

                If Not IsDBNull(gvarLSIAdj) And IsNumeric(gvarLSIAdj) Then
                    .Lsi = gvarLSIAdj
                End If

                If Not IsDBNull(gvarIsAdj) And IsNumeric(gvarIsAdj) Then
                    .IonStrength = gvarIsAdj
                End If

                ' The HCO3 index is looked up before the check, and the global concentration is
                ' written into the solute at that index.
                IDex = .fdSoluteIndex("HCO3")
                If Not IsDBNull(gvarBicAdj) And IsNumeric(gvarBicAdj) Then
                    .Impurities.Item(IDex).Concentration.Value = gvarBicAdj
                End If

                If Not IsDBNull(gvarCooAdj) And IsNumeric(gvarCooAdj) Then
                    .Equi_CO2 = gvarCooAdj
                End If

                IDex = .fdSoluteIndex("CO3")
                If Not IsDBNull(gvarCo3Adj) And IsNumeric(gvarCo3Adj) Then
                    .Impurities.Item(IDex).Concentration.Value = gvarCo3Adj
                End If

                If Not IsDBNull(gvarTDSAdj) And IsNumeric(gvarTDSAdj) Then
                    .TDS.Value = gvarTDSAdj
                End If
            End With

            Call AssignSaturationData(oProj.Fed_Adjusted)

            If oProj.Fed_Rejected.Impurities.Count = 0 Then
                Call oProj.CpWaterData(oProj.Fed_Adjusted, oProj.Fed_Rejected, False)
            End If

            With oProj.Fed_Rejected
                If Not IsDBNull(gvarpHRej) And IsNumeric(gvarpHRej) Then
                    .pH = gvarpHRej
                End If

                If Not IsDBNull(gvarLSiRej) And IsNumeric(gvarLSiRej) Then
                    .Lsi = gvarLSiRej
                End If

                If Not IsDBNull(gvarIsRej) And IsNumeric(gvarIsRej) Then
                    .IonStrength = gvarIsRej
                End If

                IDex = .fdSoluteIndex("HCO3")
                If Not IsDBNull(gvarBicRej) And IsNumeric(gvarBicRej) Then
                    .Impurities.Item(IDex).Concentration.Value = gvarBicRej
                End If

                If Not IsDBNull(gvarCooRej) And IsNumeric(gvarCooRej) Then
                    .Equi_CO2 = gvarCooRej
                End If

                IDex = .fdSoluteIndex("CO3")
                If Not IsDBNull(gvarCo3Rej) And IsNumeric(gvarCo3Rej) Then
                    .Impurities.Item(IDex).Concentration.Value = gvarCo3Rej
                End If

                If Not IsDBNull(gvarTDSRej) And IsNumeric(gvarTDSRej) Then
                    .TDS.Value = gvarTDSRej
                End If

                '1.CaSO4
                oSolute = New cSolute
                oSolute.Component.C_Name = "CaSO4 (% Saturation)"
                oSolute.Component.Short_Name = "CaSO4"
                oSolute.ID = ImpuritySat.CaSO4Sat
                If Not IsDBNull(gvarIPCaSO4RejSat) And IsNumeric(gvarIPCaSO4RejSat) Then
                    oSolute.Concentration.Value = gvarIPCaSO4RejSat
                End If
                ' Each solute is keyed by its ImpuritySat id as a string, so the six entries below
                ' have distinct keys.
                .SaturatedChems.Add(oSolute, CStr(oSolute.ID), "modRosaMain:priAssignScalingData2Object")

                '2.BaSO4
                oSolute = .SaturatedChems.Solute
                oSolute.Component.C_Name = "BaSO4 (% Saturation)"
                oSolute.Component.Short_Name = "BaSO4"
                oSolute.ID = ImpuritySat.BaSO4Sat
                If Not IsDBNull(gvarIPBaSO4RejSat) And IsNumeric(gvarIPBaSO4RejSat) Then
                    oSolute.Concentration.Value = gvarIPBaSO4RejSat
                End If
                .SaturatedChems.Add(oSolute, CStr(oSolute.ID), "modRosaMain:priAssignScalingData2Object")

                '3.SrSO4
                oSolute = .SaturatedChems.Solute
                oSolute.Component.C_Name = "SrSO4 (% Saturation)"
                oSolute.Component.Short_Name = "SrSO4"
                oSolute.ID = ImpuritySat.SrSO4Sat
                If Not IsDBNull(gvarIPSrSO4RejSat) And IsNumeric(gvarIPSrSO4RejSat) Then
                    oSolute.Concentration.Value = gvarIPSrSO4RejSat
                End If
                .SaturatedChems.Add(oSolute, CStr(oSolute.ID), "modRosaMain:priAssignScalingData2Object")

                '4.CaF2
                oSolute = .SaturatedChems.Solute
                oSolute.Component.C_Name = "CaF2 (% Saturation)"
                oSolute.Component.Short_Name = "CaF2"
                oSolute.ID = ImpuritySat.CaF2Sat
                If Not IsDBNull(gvarIPCaF2RejSat) And IsNumeric(gvarIPCaF2RejSat) Then
                    oSolute.Concentration.Value = gvarIPCaF2RejSat
                End If
                .SaturatedChems.Add(oSolute, CStr(oSolute.ID), "modRosaMain:priAssignScalingData2Object")

                '5.SiO2
                oSolute = .SaturatedChems.Solute
                oSolute.Component.C_Name = "SiO2 (% Saturation)"
                oSolute.Component.Short_Name = "SiO2"
                oSolute.ID = ImpuritySat.SiO2Sat
                If Not IsDBNull(gvarIPSiO2RejSat) And IsNumeric(gvarIPSiO2RejSat) Then
                    oSolute.Concentration.Value = gvarIPSiO2RejSat
                End If
                .SaturatedChems.Add(oSolute, CStr(oSolute.ID), "modRosaMain:priAssignScalingData2Object")

                '6.Mg(OH)2
                oSolute = .SaturatedChems.Solute
                oSolute.Component.C_Name = "Mg(OH)2 (% Saturation)"
                oSolute.Component.Short_Name = "Mg(OH)2"
                oSolute.ID = ImpuritySat.Mg_OH_2Sat
                ' Mg(OH)2 is added without taking a concentration from any global value.
                .SaturatedChems.Add(oSolute, CStr(oSolute.ID), "modRosaMain:priAssignScalingData2Object")
            End With
        End If

        Exit Sub
PROC_ERR:
        ' Any steps completed before the error stay applied to oProj, and the error is only
        ' logged.
        EH.LogError(Err, "modRosaMain:priAssignScalingData2Object")
    End Sub
End Module
