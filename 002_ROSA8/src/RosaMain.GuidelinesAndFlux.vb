' Checks a designed RO pass against product guideline limits, computes average flux for reports,
' and converts project units between calculation units and display units. chkGuidline reads the
' recovery limit and per-product flow and pressure limits for the feed water type. It compares
' every element of each stage's first pressure vessel against them and appends
' "Key|product|limit|unit" strings to the pass DesignInfo, skipping duplicates. It then rebuilds
' the concentrate scaling warnings. CalcFlux4Report uses CalFlux for pass and stage flux, with
' area adjusted for permeate split. ConvUnitForCalc moves a case into C/gpm/psig before
' calculation, and ConvUnitBackFromCalc returns it to the project's display units and relabels
' pump power as kW.
Option Strict Off
Option Explicit On

Imports ROSA8.cGrid

Partial Module RosaMain


    ''' <summary>
    ''' iSmall is passed unchanged to both guideline lookups. Any runtime error jumps to errHandler
    ''' and is logged. Warnings already added stay in DesignInfo, and the concentrate warnings may
    ''' be only partly rebuilt.
    ''' </summary>
    Public Sub chkGuidline(ByRef o As cSystemPass, ByRef iSmall As Short)

        On Error GoTo errHandler

        'check flow, pressure and concentrate per guideline
        Dim dblFFlowLimit As Double
        Dim dblPFlowLimit As Double
        Dim dblCFlowLimit As Double
        Dim dblInPressLimit As Double

        Dim dblEleRecovLimit As Double
        'check each item
        Dim dblFlowBase As Double
        Dim dblFlow As Double
        Dim dblCFlow As Double
        Dim dblLimit As Double

        Dim colG As New colDesc
        Dim sSplit As Object
        Dim intFlowBaseUnit As Short
        Dim intPFlowBaseUnit As Short
        Dim intPressBaseUnit As Short
        Dim fndProdMatch As Boolean
        Dim sProdName As String
        Dim sMsg As String
        Dim j As Short
        Dim iTmp As Short
        Dim iPress As Double
        Dim inRecov As Double
        Dim intPresUnit As Short
        Dim ip As Short

        Dim iWT As Short
        Dim iStg As Short

        If cState.bReadOnly = False Then
            PrintLine(LogFile, "")
            PrintLine(LogFile, o.Pass_Name & " DESIGN WARNINGS:")
        End If
        '*** set default water standard when it's not specified ***
        If (o.feed_stream.Water_Type_ID = 0) Then
            o.feed_stream.Water_Type_ID = 1
        End If
        '*************************************************
        iWT = o.feed_stream.Water_Type_ID
        ' The recovery limit is a fraction, compared with permeate/feed per element. A limit of 0
        ' or less turns the recovery check off.
        dblEleRecovLimit = goRosa.GetEleRecoveryLimitXML(iSmall, iWT, goConfigDB)
        colG = goRosa.GetProdGuideXML(iWT, iSmall, goConfigDB)
        PrintLine(LogFile, "Water: " & o.feed_stream.Water_Type & " [" & iWT & "]")
        ' Only PressureVessels(1) of each stage is inspected. Its elements stand for every vessel
        ' in the stage.
        For iStg = 1 To o.Stages.Count
            ' fndProdMatch is reset per stage. When no guideline matches the stage's product, the
            ' flow and pressure checks for that stage are skipped and only recovery and
            ' obsolescence are checked.
            fndProdMatch = False
            If (colG.Count > 0) Then
                For j = 1 To colG.Count
                    sProdName = o.Stages(iStg).PressureVessels(1).Elements.Item(1).ProdName
                    ' Names starting with "*" are resolved to their base product through
                    ' sBaseProduct before matching against guideline names.
                    If sProdName.StartsWith("*") Then
                        sProdName = o.Stages(iStg).PressureVessels(1).Elements.Item(1).sBaseProduct()
                    End If
                    If (colG.Item(j).RName = sProdName) Then
                        fndProdMatch = True
                        ' The pressure limit and its unit come from the first goProdPLimit entry
                        ' whose ID equals the matched guideline's ID.
                        For ip = 1 To goProdPLimit.Count
                            If (goProdPLimit.Item(ip).ID = colG.Item(j).ID) Then
                                dblInPressLimit = goProdPLimit.Item(ip).Value
                                intPressBaseUnit = goProdPLimit.Item(ip).Unit_Index
                                Exit For
                            End If
                        Next
                        ' Each Descs entry is "value;unitIndex", read by position: 1 is the
                        ' maximum feed flow, 2 the maximum permeate flow, 3 the minimum
                        ' concentrate flow. For example, "75;1" gives a limit of 75 in unit index
                        ' 1, since Val parses each part.
                        For ip = 1 To colG.Item(j).Descs.Count
                            sSplit = Split(colG.Item(j).Descs(ip), ";")
                            Select Case ip
                                Case 1
                                    dblFFlowLimit = Val(sSplit(0))
                                    intFlowBaseUnit = Val(sSplit(1))
                                Case 2
                                    dblPFlowLimit = Val(sSplit(0))
                                    intPFlowBaseUnit = Val(sSplit(1))
                                Case 3
                                    dblCFlowLimit = Val(sSplit(0))
                                    iTmp = Val(sSplit(1))
                            End Select
                        Next
                        ' The first guideline whose RName matches wins, and later entries are not
                        ' examined.
                        Exit For
                    End If
                Next
            End If

            For j = 1 To o.Stages.Item(iStg).PressureVessels(1).Elements.Count
                dblFlowBase = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).feed_stream.Flow.Value
                dblFlow = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).permeate_stream.Flow.Value
                dblCFlow = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).Concentrate_Stream.Flow.Value

                ' Recovery is permeate flow over feed flow. For example, feed 10 and permeate 1.5
                ' give 0.15. With a limit of 0.15 this is not exceeded, because the test is
                ' strictly greater. A reported limit of 0.15 appears as 15 with "%".
                If (dblFlowBase > 0) Then
                    inRecov = dblFlow / dblFlowBase
                    If (inRecov > dblEleRecovLimit And dblEleRecovLimit > 0) Then
                        sMsg = "ElementRecoveryExceeded|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).ProdName & "|" & getFormatedNum(dblEleRecovLimit * 100) & "|" & "%"
                        ' The message holds the product and limit but not the element position.
                        ' Several elements of the same product therefore produce one DesignInfo
                        ' entry.
                        If (priChkColItem(o.DesignInfo, sMsg) = False) Then
                            o.DesignInfo.Add(sMsg)
                        End If
                        If cState.bReadOnly = False Then
                            PrintLine(LogFile, "Pass " & o.PassNum & " Stage " & iStg & " Element(" & j & ") Recovery " _
                            & "[" & inRecov.ToString("0.00") & "] limit [" & dblEleRecovLimit & "] exceeded!")
                        End If
                    Else
                        If cState.bReadOnly = False Then
                            PrintLine(LogFile, "Pass " & o.PassNum & " Stage " & iStg & " Element(" & j & ") Recovery " _
                            & "[" & inRecov.ToString("0.00") & "] limit [" & dblEleRecovLimit & "] Permeate=" & dblFlow.ToString("0.00"))
                        End If
                    End If

                End If
                ' Each guideline limit is converted from its stored unit index into the unit index
                ' of the element's own stream, so the comparison and the message use the stream's
                ' unit.
                If (fndProdMatch = True) Then
                    intPresUnit = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).feed_stream.Flow.Unit_Index
                    dblLimit = goRosa.ConvertUnit(intPresUnit, cROSAMain.QtyType.flowunit, dblFFlowLimit, intFlowBaseUnit, "modRosaMain:chkGuidline")
                    If (dblFlowBase > dblLimit) Then
                        sMsg = "FeedFlowExceeded|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).ProdName & "|" & getFormatedNum(dblLimit) & "|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).feed_stream.Flow.Unit
                        If (priChkColItem(o.DesignInfo, sMsg) = False) Then
                            o.DesignInfo.Add(sMsg)
                        End If
                    End If

                    intPresUnit = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).permeate_stream.Flow.Unit_Index
                    dblLimit = goRosa.ConvertUnit(intPresUnit, cROSAMain.QtyType.flowunit, dblPFlowLimit, intPFlowBaseUnit, "modRosaMain:chkGuidline")
                    If (dblFlow > dblLimit) Then
                        sMsg = "PermeateFlowExceeded|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).ProdName & "|" & getFormatedNum(dblLimit) & "|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).permeate_stream.Flow.Unit
                        If (priChkColItem(o.DesignInfo, sMsg) = False) Then
                            o.DesignInfo.Add(sMsg)
                        End If
                    End If

                    intPresUnit = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).Concentrate_Stream.Flow.Unit_Index
                    dblLimit = goRosa.ConvertUnit(intPresUnit, cROSAMain.QtyType.flowunit, dblCFlowLimit, iTmp, "modRosaMain:chkGuidline")
                    ' Concentrate flow is a lower bound, so the warning fires when the flow falls
                    ' below the converted limit.
                    If (dblCFlow < dblLimit) Then
                        sMsg = "ConcentrateTooLow|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).ProdName & "|" & getFormatedNum(dblLimit) & "|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).Concentrate_Stream.Flow.Unit
                        If (priChkColItem(o.DesignInfo, sMsg) = False) Then
                            o.DesignInfo.Add(sMsg)
                        End If
                    End If

                    intPresUnit = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).feed_stream.Pressure.Unit_Index
                    iPress = o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).feed_stream.Pressure.Value
                    dblLimit = goRosa.ConvertUnit(intPresUnit, cROSAMain.QtyType.PressureUnit, dblInPressLimit, intPressBaseUnit, "modRosaMain:chkGuidline")
                    If (iPress > dblLimit) Then
                        sMsg = "FeedPressureExceeded|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).ProdName & "|" & getFormatedNum(dblLimit) & "|" & o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).feed_stream.Pressure.Unit
                        If (priChkColItem(o.DesignInfo, sMsg) = False) Then
                            o.DesignInfo.Add(sMsg)
                        End If
                    End If
                End If
                ' The obsolescence check runs once per stage, on the first element only. Its
                ' message is added without the duplicate check used above.
                If (j = 1) Then
                    'for this stage, check element types if it is valid
                    sMsg = chkValidElement(o.Stages.Item(iStg).PressureVessels(1).Elements.Item(j).ProdName)
                    If (sMsg > "") Then
                        o.DesignInfo.Add(sMsg)
                    End If
                End If
            Next
        Next

        'remove all warning before check concentration
        For iStg = o.Concentrate_Stream.Warnings.Count To 1 Step -1
            o.Concentrate_Stream.Warnings.Remove(iStg)
        Next
        ' A positive Langelier or Stiff & Davis index on the pass concentrate adds its own
        ' warning.
        If (o.Concentrate_Stream.Lsi > 0) Then
            sMsg = "LangelierHigh"
            o.Concentrate_Stream.Warnings.Add(sMsg)
        End If
        If (o.Concentrate_Stream.StiffDavis > 0) Then
            sMsg = "StiffDavisHigh"
            o.Concentrate_Stream.Warnings.Add(sMsg)
        End If
        For j = 1 To o.Concentrate_Stream.SaturatedChems.Count
            ' Any saturated chemical whose Equiv_Conc exceeds 100 adds a warning. iStg is reused
            ' here only as a scratch position.
            If (o.Concentrate_Stream.SaturatedChems.Item(j).Equiv_Conc.Value > 100) Then

                iStg = InStr(o.Concentrate_Stream.SaturatedChems.Item(j).Component.C_Name, " ")
                ' The warning carries the component name up to its first space. For example, a
                ' name "X Y" gives "SaturatedChem|X".
                sMsg = "SaturatedChem|" & Left(o.Concentrate_Stream.SaturatedChems.Item(j).Component.C_Name, iStg - 1)
                o.Concentrate_Stream.Warnings.Add(sMsg)
            End If
        Next

        ' AntiscalantsRequired is appended last, and only when at least one scaling warning was
        ' added above.
        If (o.Concentrate_Stream.Warnings.Count > 0) Then
            sMsg = "AntiscalantsRequired"
            o.Concentrate_Stream.Warnings.Add(sMsg)
        End If
        Exit Sub
errHandler:
        EH.LogError(Err, "modRosaMain:chkGuidline")
    End Sub

    ''' <summary>
    ''' Returns "ElementObsolete|product" when the product spec flags the product, otherwise "". The
    ''' spec is a semicolon-separated string, and its last field is read as the flag only when it
    ''' has at least nine fields.
    ''' </summary>
    Public Function chkValidElement(ByVal sEleProd As String) As String
        Dim sMsg As String = "" ' obsolete Item message parsing
        Dim sTmpMsg As String = "" ' obsolete Item message parsing
        On Error GoTo errHandler
        Dim sTmp As Object
        Dim sSplit As Object

        ' goRosa is created on first use, so this function can run before the main object is set
        ' up.
        If goRosa Is Nothing Then goRosa = New cROSAMain

        sTmpMsg = ""
        sTmp = goRosa.getProdSpec(sEleProd)
        sSplit = Split(sTmp, ";")
        If IsArray(sSplit) Then
            If UBound(sSplit, 1) >= 8 Then
                sMsg = Trim(sSplit(UBound(sSplit, 1)))
            End If
        End If

        If (sMsg > "") Then
            If IsNumeric(sMsg) Then
                ' CShort is used as a Boolean, so any nonzero numeric flag marks the product
                ' obsolete. For example, "1" adds the message and "0" leaves the result empty.
                If CShort(sMsg) Then
                    sTmpMsg = "ElementObsolete" & "|" & sEleProd
                End If
            End If
        End If

        chkValidElement = Trim(sTmpMsg)
        Exit Function

errHandler:
        EH.LogError(Err, "modRosaMain:chkValidElement")
    End Function

    ''' <summary>
    ''' Unit index 0 falls back to 1. sFUnit becomes "gfd" for indices 1–2 and "lmh" for 3–4, and
    ''' stays unchanged for other indices. Those other indices, or an area of zero or less, return
    ''' the default 0.
    ''' </summary>
    Public Function CalFlux(ByVal iUnitIdx As Short, ByVal dblFlow As Double, ByVal dblTArea As Double, ByRef sFUnit As String, ByVal sFrom As String) As Double
        On Error GoTo errHandler

        If (iUnitIdx = 0) Then iUnitIdx = 1 'base calculation unit is gfd
        Select Case iUnitIdx
            Case 1, 2 'gfd
                sFUnit = "gfd"
            Case 3, 4 'lmh
                sFUnit = "lmh"
        End Select

        If (dblTArea > 0) Then
            Select Case iUnitIdx
                Case 1 'gfd 
                    ' For example, flow 100 over area 8000 gives 100/8000*1440 = 18.
                    CalFlux = dblFlow / dblTArea * 1440
                Case 2 'gpd/ft2
                    CalFlux = dblFlow / dblTArea
                Case 3 'm3/m2-d
                    CalFlux = dblFlow / dblTArea * 1000
                Case 4 'lmh
                    ' For example, flow 1000 over area 2000 gives 0.5/24*1000 ≈ 20.8.
                    CalFlux = dblFlow / dblTArea / 24 * 1000
            End Select
        End If

        Exit Function
errHandler:
        EH.LogError(Err, "modRosaMain:CalFlux")
    End Function

    ''' <summary>
    ''' Writes Ave_Flux value and unit label for every pass and every stage of the chosen case,
    ''' using the project unit ID as the flux unit index. An out-of-range idxCase or a null project
    ''' leaves everything untouched.
    ''' </summary>
    Public Sub CalcFlux4Report(ByRef o As cROSAProject, ByVal idxCase As Short)
        'to calculate avg flux for report
        Dim tmpValue2 As Double
        Dim dbWkTmp As Double
        Dim intTmpU As Short
        Dim sFluxUnit As String
        On Error GoTo errHandler
        Dim dblArea As Double
        Dim dblFlow As Double
        Dim ip As Short
        Dim ie As Short
        Dim j As Short
        Dim tmpArea As Double
        Dim tmpUnit As Short
        Dim intU As Short

        '*** do not average membrane area if pass permeate is split.

        If (o Is Nothing = False) And idxCase > 0 And idxCase <= o.GetMaxCaseNum() Then
            For ip = 1 To o.Item(idxCase).RO_System.Passes.Count
                ' CalcTotalAreainPass refreshes the pass TotalArea first. Its unit index then
                ' becomes the target unit for each stage's element areas below.
                CalcTotalAreainPass(o.Item(idxCase).RO_System.Passes(ip), o.Unit.ID)
                tmpUnit = o.Item(idxCase).RO_System.Passes(ip).TotalArea.Unit_Index
                tmpArea = o.Item(idxCase).RO_System.Passes(ip).TotalArea.Value
                dblFlow = o.Item(idxCase).RO_System.Passes(ip).permeate_stream.Flow.Value
                o.Item(idxCase).RO_System.Passes(ip).Ave_Flux.Value = CalFlux(o.Unit.ID, dblFlow, tmpArea, sFluxUnit, "modRosaMain:CalcFlux4Report")
                o.Item(idxCase).RO_System.Passes(ip).Ave_Flux.Unit = sFluxUnit
                'calc Avg flux of each stage
                For ie = 1 To o.Item(idxCase).RO_System.Passes(ip).Stages.Count
                    ' Stage area is rebuilt from scratch: element areas of the first vessel are
                    ' converted to the pass area unit, summed, then multiplied by Num_PVs.
                    tmpArea = 0
                    intU = o.Item(idxCase).RO_System.Passes(ip).Stages(ie).PressureVessels(1).Elements.Count
                    For j = 1 To intU
                        dbWkTmp = o.Item(idxCase).RO_System.Passes(ip).Stages(ie).PressureVessels(1).Elements(j).Effective_Surface_Area.Value
                        intTmpU = o.Item(idxCase).RO_System.Passes(ip).Stages(ie).PressureVessels(1).Elements(j).Effective_Surface_Area.Unit_Index
                        dblArea = goRosa.ConvertUnit(tmpUnit, cROSAMain.QtyType.AreaUnit, dbWkTmp, intTmpU, "modRosaMain:CalcFlux4Report")
                        tmpArea = tmpArea + dblArea
                    Next j

                    tmpArea = tmpArea * o.Item(idxCase).RO_System.Passes(ip).Stages(ie).Num_PVs
                    dblFlow = o.Item(idxCase).RO_System.Passes(ip).Stages(ie).permeate_stream.Flow.Value
                    '********* permeate split *********
                    If cState.bPermeateSplit = True And ip = 1 And ie = 1 Then 'when permeate split occurs between pass1 and pass2 stage1
                        tmpValue2 = o.Item(idxCase).RO_System.Passes(ip).Stages(ie).PressureVessels(1).Elements(1).Effective_Surface_Area.Value
                        tmpValue2 = goRosa.ConvertUnit(tmpUnit, cROSAMain.QtyType.AreaUnit, tmpValue2, intTmpU, "modRosaMain:CalcFlux4Report")
                        'Note: Below is weird formula but it matches the existing formula in vb6
                        'and other calculations in the report; matches the spreadsheet
                        If (cState.nElementThatSplitOccurs >= 1) Then
                            dbWkTmp = tmpValue2 * (cState.nElementThatSplitOccurs - 1)
                        End If
                        dbWkTmp = dbWkTmp + tmpValue2 * cState.dElementSplitPercent
                        tmpArea = dbWkTmp
                        tmpArea = tmpArea * o.Item(idxCase).RO_System.Passes(ip).Stages(ie).Num_PVs
                    End If
                    ' Stage 2 of pass 1 reuses tmpValue2 from the stage 1 iteration and subtracts
                    ' the split element's fraction. For example, 4800 - 400*0.4*2 vessels = 4480.
                    If cState.bPermeateSplit = True And ip = 1 And ie = 2 Then
                        tmpArea = tmpArea - tmpValue2 * cState.dElementSplitPercent * o.Item(idxCase).RO_System.Passes(ip).Stages(ie).Num_PVs
                    End If
                    '*********************************
                    o.Item(idxCase).RO_System.Passes(ip).Stages(ie).Ave_Flux.Value = CalFlux(o.Unit.ID, dblFlow, tmpArea, sFluxUnit, "modRosaMain:CalcFlux4Report")
                    o.Item(idxCase).RO_System.Passes(ip).Stages(ie).Ave_Flux.Unit = sFluxUnit
                Next

            Next
        End If

        Exit Sub
errHandler:
        EH.LogError(Err, "modRosaMain:CalcFlux4Report")
    End Sub

    ''' <summary>
    ''' Converts temperature, flow and pressure of one case from calculation units back to the
    ''' project's chosen units. getUnitDesc supplies each unit label, and blnSysDataOnly is passed
    ''' through to ReCalcProjOnConvUnit.
    ''' </summary>
    Public Sub ConvUnitBackFromCalc(ByRef o As cROSAProject, ByVal idxCase As Short, Optional ByVal blnSysDataOnly As Boolean = False)
        On Error GoTo errHandler
        Dim oi As cROSAProjItem
        Dim strPunit As String
        Dim ips As cSystemPass
        Dim ic As cStage
        If (o Is Nothing = False) And idxCase > 0 And idxCase <= o.GetMaxCaseNum() Then
            'convert from calcultion unit to display unit
            'for temerate on pass, flow and pressure for each stage

            'also convert unit of pumps to display unit
            strPunit = getUnitDesc(o.Temperature_Unit, goTempUnit)
            ' The second argument 1 selects this direction, while ConvUnitForCalc passes -1 for
            ' the reverse.
            goRosa.ReCalcProjOnConvUnit(o.Item(idxCase), 1, o.Temperature_Unit, strPunit, cROSAMain.QtyType.TemperatureUnit, blnSysDataOnly)
            strPunit = getUnitDesc(o.Flow_Unit_Idx, goFlowUnit)
            goRosa.ReCalcProjOnConvUnit(o.Item(idxCase), 1, o.Flow_Unit_Idx, strPunit, cROSAMain.QtyType.flowunit, blnSysDataOnly)
            strPunit = getUnitDesc(o.Press_Unit_Idx, goPUnit)
            goRosa.ReCalcProjOnConvUnit(o.Item(idxCase), 1, o.Press_Unit_Idx, strPunit, cROSAMain.QtyType.PressureUnit, blnSysDataOnly)

            oi = o.Item(idxCase)
            ' Pump power values are not converted, only relabelled as "kw" with index 1, for each
            ' pass pump and each stage booster pump.
            For Each ips In oi.RO_System.Passes
                ips.Pump.PumpPower.Unit = "kw"
                ips.Pump.PumpPower.Unit_Index = 1
                For Each ic In ips.Stages
                    ic.BoosterPump.PumpPower.Unit = "kw"
                    ic.BoosterPump.PumpPower.Unit_Index = 1
                Next
            Next
        End If

        Exit Sub
errHandler:
        EH.LogError(Err, "modRosaMain:ConvUnitBackFromCalc")
    End Sub

    ''' <summary>
    ''' Counterpart of ConvUnitBackFromCalc: converts with direction -1 into unit index 1 ("C",
    ''' "gpm", "psig"). With no error handler, any failure propagates to the caller.
    ''' </summary>
    Public Sub ConvUnitForCalc(ByRef o As cROSAProjItem)
        'convert unit to a unit that works for calculation engine
        'for temerate on pass, flow and pressure for each stage
        If (o Is Nothing = False) Then
            goRosa.ReCalcProjOnConvUnit(o, -1, 1, "C", cROSAMain.QtyType.TemperatureUnit)
            goRosa.ReCalcProjOnConvUnit(o, -1, 1, "gpm", cROSAMain.QtyType.flowunit)
            goRosa.ReCalcProjOnConvUnit(o, -1, 1, "psig", cROSAMain.QtyType.PressureUnit)
        End If

    End Sub


End Module
