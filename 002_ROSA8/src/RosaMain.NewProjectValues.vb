' Builds one new case of a ROSA project from module-level globals that earlier loading code has
' filled: the unit set, feed water chemistry, feed streams, passes, stages, pressure vessels and
' membrane elements. Every stream first gets its impurity list from goConfigDB, and only then are
' values written into it by solute index. The feed water is finished, including CO3 equilibrium
' and scaling data, before the passes are built from it. Loaded projects may be converted to
' another unit set before the finished case is added to oProj under its new item number.
Option Strict Off
Option Explicit On

Imports System.io
Imports C1.Win.C1TrueDBGrid
Imports System.text

Partial Module RosaMain

	''' <summary>
	''' Pass arrays such as gvarAreaTot, gvarPStart and gintNumArray are read with the 1-based pass
	''' number, while gvarRecov, gvarFeedGPM, gvarPermFlow, gvarFeedTDS and gvarComPac are read with
	''' the 0-based index pass - 1.
	''' </summary>
	Public Function AssignVariables2Object(ByRef oProj As cROSAProject, ByVal blnNewProj As Boolean, _
							Optional ByVal blnChangeUnit As Boolean = True) As Boolean
        ' ********************************************************************************************************
        ' This function assigns data from variables to objects. It calculates the data that needs calculation.
        '   oProj       - the project object
        '   blnNewProj  - indicates if this is a new project.
        '   blnChangeUnit   - if change the project unit set when loading data. This option is used when 
        '           importing data from another project.
        ' Return value: Always returns true, except when error happens
        ' ********************************************************************************************************
        On Error GoTo L0

        ' One instance each of stage, vessel, element and pass is filled and added on every loop
        ' iteration below; no new instances are created inside the loops.
        Dim oStage As cStage
        Dim oPressurevessel As cPV
        Dim oElement As New cElement
        Dim oProjItem As New cROSAProjItem
        Dim oSysPass As New cSystemPass
        Dim nErrNum As Integer
        Dim strMsg, mstrErrMsg, strDateCaption, strAreaUnitDesc As String
        Dim strFlowUnitDesc, strPressUnitDesc, strconcdesc, strBVUnitDesc, strTempUnitDesc As String
        Dim TDSSum, dblFeedConSum As Double
        Dim intConcUnit, intAreaUnit, intPressUnit, intFlowUnit As Short
        Dim i, j, k, l, si, ji, x, pt As Short
        Dim sgnStreamConcSum As Single


        oStage = New cStage
        oPressurevessel = New cPV
        ' Each stream must be given its impurity entries from the configuration before the solute
        ' lookups below can find ions to fill.
        goRosa.GetWaterImpurityDataXML(oElement.feed_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oElement.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oElement.permeate_stream, goConfigDB)

        goRosa.GetWaterImpurityDataXML(oPressurevessel.feed_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oPressurevessel.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oPressurevessel.permeate_stream, goConfigDB)


        goRosa.GetWaterImpurityDataXML(oStage.feed_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oStage.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oStage.permeate_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oStage.RecircleStream, goConfigDB)

        goRosa.GetWaterImpurityDataXML(oSysPass.feed_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oSysPass.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oSysPass.permeate_stream, goConfigDB)

        goRosa.GetWaterImpurityDataXML(oProjItem.RO_System.feed_stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oProjItem.RO_System.Concentrate_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oProjItem.RO_System.permeate_stream, goConfigDB)


        goRosa.GetWaterImpurityDataXML(oProjItem.WaterFed, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oProjItem.Fed_Adjusted, goConfigDB)
        goRosa.GetWaterImpurityDataXML(oProjItem.Fed_Rejected, goConfigDB)

        ' These text units are turned into unit indexes further down; "gfd/psig" is looked up in
        ' goAVUnit and later tags the membrane A value.
        intAreaUnit = 0
        intConcUnit = 0
        intPressUnit = 0
        intFlowUnit = 0
        strconcdesc = "mg/l"
        strTempUnitDesc = "Celsius"
        strAreaUnitDesc = "gfd/psig"
        strBVUnitDesc = "gfd"

        If gintUnitSet = 0 Then gintUnitSet = 1 'cannot use Metric Just Yet (Not ready)

        If Not blnNewProj Then
            If blnChangeUnit Then oProj.Unit.ID = gintUnitSet
            ' Loaded projects take the person name, project name and prepared date from the
            ' imported file globals, and use "M2" as the area caption when gintMetric is nonzero.
            If gintMetric <> 0 Then strDateCaption = "M2" Else strDateCaption = "ft2"
            oProj.Analyzer.PersonName = gstrRodUserName
            oProj.Proj_Name = SHELLFOR.gstrPreparedFor
            InspectDateFormat(oProjItem.DateCreated, SHELLFOR.gstrPreparedDate)
            oProj.Analyzer.Company = gstrRODCompanyName
        Else
            If blnChangeUnit Then oProj.Unit.ID = gintUnitSet
            oProj.Analyzer.Company = gstrCompanyName
            ' New projects are stamped with today's date and the current user and company, and
            ' start with PWTdP enabled.
            oProjItem.DateCreated = Today
            oProj.Analyzer.PersonName = gstrUserName
            strDateCaption = "ft2"
            oProjItem.SmallCommercial = 0
            oProjItem.RO_System.EnablePWTdP = True
        End If
        ' Forces the balance chemical to gintBalanceChemID: a stored ID of 0 or any other ID is
        ' replaced, and then its name is looked up.
        If oProjItem.Balance_Chem.ID = 0 Or oProjItem.Balance_Chem.ID <> gintBalanceChemID Then
            oProjItem.Balance_Chem.ID = gintBalanceChemID
        End If
        oProjItem.Balance_Chem.RName = goRosa.GetDescName(goBanChems, oProjItem.Balance_Chem.ID)

        ' First setup metric or ional, and unit system

        If blnChangeUnit Then oProj.Unit.ID = cState.nUnitIndex
        oProj.Unit.RName = goRosa.GetDescName(goUnitSets, oProj.Unit.ID)
        oProj.Flow_Unit_Idx = FlowIdxOnUnitSet(oProj.Unit.ID)
        oProj.Press_Unit_Idx = PressureIdxOnUnitSet(oProj.Unit.ID)
        oProj.Temperature_Unit = cState.nTemperatureUnitIndex
        strFlowUnitDesc = getUnitDesc(oProj.Flow_Unit_Idx, goFlowUnit)
        strPressUnitDesc = getUnitDesc(oProj.Press_Unit_Idx, goPUnit)
        If blnChangeUnit Then
            oProj.sPressUnit = strPressUnitDesc
            oProj.sFlowUnit = strFlowUnitDesc
        End If
        intConcUnit = priGetUnitIdx(strconcdesc, goConcUnit)
        intAreaUnit = priGetUnitIdx(strDateCaption, goAreaUnit)
        ' intPressUnit holds the index of the A-value unit in goAVUnit, and that is the value
        ' later written to each membrane's A_value.Unit_Index.
        intPressUnit = priGetUnitIdx(strAreaUnitDesc, goAVUnit)
        intFlowUnit = priGetUnitIdx(strBVUnitDesc, goBVUnit)


        ' Feed temperature falls back from gvarFeedtemp to the first multi-feed temperature, then
        ' to 25.
        If Not IsDBNull(gvarFeedtemp) Then
            oProjItem.WaterFed.Temperature.Value = gvarFeedtemp
        Else
            If Not IsDBNull(gvarMFfeedtemp(0)) Then
                oProjItem.WaterFed.Temperature.Value = gvarMFfeedtemp(0)
            Else
                oProjItem.WaterFed.Temperature.Value = 25.0#
            End If
        End If
        ' A temperature unit index of 1 or 2 replaces any loaded temperature with 25 °C or 77 °F,
        ' the same temperature in each scale; other indexes keep the value chosen above.
        If oProj.Temperature_Unit = 1 Then
            oProjItem.WaterFed.Temperature.Value = 25.0#
            cState.sTemperatureUnit = "°C"
        End If
        If oProj.Temperature_Unit = 2 Then
            oProjItem.WaterFed.Temperature.Value = 77.0#
            cState.sTemperatureUnit = "°F"
        End If

        cState.dTemperature = oProjItem.WaterFed.Temperature.Value
        oProjItem.WaterFed.Temperature.Unit_Index = oProj.Temperature_Unit
        oProjItem.WaterFed.Temperature.Unit = getUnitDesc(oProj.Temperature_Unit, goTempUnit)
        oProjItem.WaterFed.TDS.Unit = strconcdesc
        oProjItem.WaterFed.TDS.Unit_Index = intConcUnit
        oProjItem.WaterFed.Pressure.Unit_Index = oProj.Press_Unit_Idx
        oProjItem.WaterFed.Pressure.Unit = strPressUnitDesc
        oProjItem.WaterFed.Flow.Value = gvarFeedGPM(0)
        oProjItem.WaterFed.Flow.Unit = strFlowUnitDesc
        oProjItem.WaterFed.Flow.Unit_Index = oProj.Flow_Unit_Idx
        oProjItem.WaterFed.Water_Type_ID = 0
        oProjItem.BatchMinTemp.Unit_Index = oProj.Temperature_Unit
        oProjItem.BatchMinTemp.Unit_Index = oProj.Temperature_Unit
        oProjItem.BatchMinTemp.Unit = oProjItem.WaterFed.Temperature.Unit
        oProjItem.BatchMinTemp.Unit = oProjItem.WaterFed.Temperature.Unit
        ' HCl is chosen when gintScaleUseHCl is set. A loaded project with a numeric gvarSulfAcid
        ' gets H2SO4 when it is positive and NaOH when it is zero or negative; everything else
        ' gets H2SO4. The ID is then looked up from the chosen name.
        If gintScaleUseHCl Then
            oProjItem.Dosing_Chem.RName = "HCl"
        Else
            If Not blnNewProj And IsNumeric(gvarSulfAcid) Then
                If gvarSulfAcid > 0 Then
                    oProjItem.Dosing_Chem.RName = "H2SO4"
                Else
                    oProjItem.Dosing_Chem.RName = "NaOH"
                End If
            Else
                oProjItem.Dosing_Chem.RName = "H2SO4"
            End If
        End If
        oProjItem.Dosing_Chem.ID = goRosa.GetDescID(goDosingChems, oProjItem.Dosing_Chem.RName)
        If Not IsDBNull(gvarAcidAdd) Then
            oProjItem.AcidAdded.Value = gvarAcidAdd
        End If
        ' The case number is one above GetMaxCaseNum, and that number is also the key under which
        ' the case is added at the end.
        oProjItem.ItemNum = oProj.GetMaxCaseNum + 1
        oProjItem.RO_System.ID = 1
        oProjItem.RO_System.SName = "User System"

        ' Ion names in gstrJon drive the fill: blank names are skipped, and an index outside
        ' 1..Impurities.Count is ignored. dblFeedConSum records whether any single-feed
        ' concentration was entered.
        For i = LBound(gstrJon) To UBound(gstrJon)
            If Trim(gstrJon(i)) > "" Then
                ji = oProjItem.WaterFed.fdSoluteIndex(gstrJon(i))
                If ji > 0 And ji <= oProjItem.WaterFed.Impurities.Count Then
                    oProjItem.WaterFed.Impurities.Item(ji).Equiv_Conc.Unit = strconcdesc
                    oProjItem.WaterFed.Impurities.Item(ji).Equiv_Conc.Unit_Index = intConcUnit
                    oProjItem.WaterFed.Impurities.Item(ji).Equiv_Conc.Value = gvarFeedEKV(i, 0)
                    oProjItem.WaterFed.Impurities.Item(ji).Concentration.Value = gvarFeedCon(i)
                    dblFeedConSum = dblFeedConSum + gvarFeedCon(i)
                End If
            End If
        Next i

        ' A pH that is DBNull, zero or negative becomes 7.6; a non-numeric pH is left alone and is
        ' skipped when the feed pH is set below.
        If IsDBNull(gvarPHfeed) Then
            gvarPHfeed = 7.6
        ElseIf IsNumeric(gvarPHfeed) Then
            If gvarPHfeed <= 0 Then gvarPHfeed = 7.6
        End If
		With oProjItem.WaterFed
			If Not IsDBNull(gvarPHfeed) And IsNumeric(gvarPHfeed) Then
				.pH = gvarPHfeed
			End If
			If Not IsDBNull(gvarLSIFeed) And IsNumeric(gvarLSIFeed) Then
				.Lsi = gvarLSIFeed
			End If
			If Not IsDBNull(gvarIsFeed) And IsNumeric(gvarIsFeed) Then
				.IonStrength = gvarIsFeed
			End If

            j = .fdSoluteIndex("HCO3")
            If Not IsDBNull(gvarBicFeed) And IsNumeric(gvarBicFeed) Then
                .Impurities(j).Concentration.Value = gvarBicFeed
            End If
			' CO2 is stored divided by 44, so 88 becomes 2.
			If Not IsDBNull(gvarCooFeed) And IsNumeric(gvarCooFeed) Then .Equi_CO2 = gvarCooFeed / 44

            j = .fdSoluteIndex("CO3")
            If Not IsDBNull(gvarCo3Feed) And IsNumeric(gvarCo3Feed) Then
                .Impurities(j).Concentration.Value = gvarCo3Feed
            End If

            ' Ba and Ca are reset to 0 when their globals are missing, whereas Sr, F, SiO2, SO4,
            ' HCO3 and CO3 keep whatever the ion loop above wrote.
            j = .fdSoluteIndex("Ba")
            If Not IsDBNull(gvarBaFeed) And IsNumeric(gvarBaFeed) Then
                .Impurities(j).Concentration.Value = gvarBaFeed
            Else
                .Impurities(j).Concentration.Value = 0
            End If

            j = .fdSoluteIndex("Ca")
            If Not IsDBNull(gvarCaFeed) And IsNumeric(gvarCaFeed) Then
                .Impurities(j).Concentration.Value = gvarCaFeed
            Else
                .Impurities(j).Concentration.Value = 0
            End If

            j = .fdSoluteIndex("Sr")
            If Not IsDBNull(gvarSrFeed) And IsNumeric(gvarSrFeed) Then
                .Impurities(j).Concentration.Value = gvarSrFeed
            End If

            j = .fdSoluteIndex("F")
            If Not IsDBNull(gvarFFeed) And IsNumeric(gvarFFeed) Then
                .Impurities(j).Concentration.Value = gvarFFeed
            End If

            j = .fdSoluteIndex("SiO2")
            If Not IsDBNull(gvarSiO2Feed) And IsNumeric(gvarSiO2Feed) Then
                .Impurities(j).Concentration.Value = gvarSiO2Feed
            End If

            j = .fdSoluteIndex("SO4")
            If Not IsDBNull(gvarSulFeed) And IsNumeric(gvarSulFeed) Then
                .Impurities(j).Concentration.Value = gvarSulFeed
            End If

            ' Balancing runs only after every explicit ion value has been written, so that all of
            ' them take part in it.
            .CalBalancedConc(cWater.CalBase.IonicConc, "Na", "Cl")
        End With

        oProjItem.SpareSalts = goSpareSalts
        AssignSaturationData(oProjItem.WaterFed)

        ' A nonzero nErrNum is raised as a runtime error, which On Error sends to L0, so the
        ' function returns False.
        oProjItem.WaterFed.CalcGasEquilibrium(cWater.CalEquilibrium.calCO3, nErrNum, mstrErrMsg, gdblTraceCarbonate, gdblTraceBicarbonate)
        If nErrNum Then Err.Raise(nErrNum, "Calculating CO3 Equilibrium", mstrErrMsg)
        '.. Read Every Feed 
        Dim oStream As cWater

		' VB.NET arrays start at 0, so with gvarMaxFd = 1 only feed 0 is read. Otherwise the
		' message appears when the array reaches index 1, where the loop stops, so only feed 0
		' is read.
		For i = LBound(gintMFWaType) To UBound(gintMFWaType)
			' Only feed index 0 is processed; index 1 either ends the loop silently when gvarMaxFd
			' is 1, or shows the message first.
			If (gvarMaxFd = 1) And i > 0 Then Exit For
			If i > 0 Then
                strMsg = "The file contains multiple feeds. This program only reads"
                strMsg = strMsg & " the first feed and you need to add additional feeds after loading the data."
                MsgBox(strMsg, MsgBoxStyle.OkOnly, "Multiple Feeds in Files Are Not Imported")
                Exit For
            End If
            oStream = oProjItem.WaterFeeds.Stream
            oStream.FeedNum = i + 1
            ' A gvarPHfeed other than the 7.6 default wins when it is positive. Otherwise the
            ' per-feed pH is used if it is numeric and positive, else 7.6. For example, gvarPHfeed
            ' 7.6 with gvarMFphfeed(0) = 8.1 gives 8.1.
            If Not IsDBNull(gvarMFphfeed(i)) And IsNumeric(gvarPHfeed) Then
                If gvarPHfeed > 0 And gvarPHfeed <> 7.6 Then
                    oStream.pH = gvarPHfeed
                Else
                    If IsNumeric(gvarMFphfeed(i)) Then
						    If gvarMFphfeed(i) > 0 Then
							    oStream.pH = gvarMFphfeed(i)
						    Else
                            oStream.pH = 7.6
                        End If
                    Else
                        oStream.pH = 7.6
                    End If
                End If
            Else
                If IsNumeric(gvarPHfeed) Then
                    If gvarPHfeed > 0 Then
                        oStream.pH = gvarPHfeed
                    Else
                        oStream.pH = 7.6
                    End If
                Else
                    oStream.pH = 7.6
                End If
            End If


            oStream.Temperature.Value = oProjItem.WaterFed.Temperature.Value
            ' With a fraction of 1, the TDS added to TDSSum and the flow are the raw feed values.
            oStream.Feeding_Fraction = 1
            If Not IsDBNull(gvarFeedTDS(i)) And IsNumeric(gvarFeedTDS(i)) Then
                oStream.TDS.Value = gvarFeedTDS(i)
                TDSSum = TDSSum + gvarFeedTDS(i) * oStream.Feeding_Fraction
            End If
            If Not IsDBNull(gvarFeedGPM(i)) Then
                oStream.Flow.Value = gvarFeedGPM(i) * oStream.Feeding_Fraction
            End If

            goRosa.GetWaterImpurityDataXML(oStream, goConfigDB)
            ' Ion values for feed i come from column i of gvarFeedEKV and gvarFeedC.
            ' sgnStreamConcSum records whether any per-feed concentration exists; it decides the
            ' equilibrium step and EnterIons.
            For k = LBound(gstrJon) To UBound(gstrJon)
                If Trim(gstrJon(k)) > "" Then
                    x = oStream.fdSoluteIndex(gstrJon(k))
                    If x > 0 And x <= oStream.Impurities.Count Then
                        oStream.Impurities.Item(x).Equiv_Conc.Unit = strconcdesc
                        oStream.Impurities.Item(x).Equiv_Conc.Unit_Index = intConcUnit
                        If Not IsDBNull(gvarFeedEKV(k, i)) Then
                            oStream.Impurities.Item(x).Equiv_Conc.Value = gvarFeedEKV(k, i)
                        End If
                        If Not IsDBNull(gvarFeedC(k, i)) Then
                            oStream.Impurities.Item(x).Concentration.Value = gvarFeedC(k, i)
                        End If
                        If Not IsDBNull(gvarFeedC(k, i)) Then sgnStreamConcSum = sgnStreamConcSum + CSng(gvarFeedC(k, i))
                    End If
                End If
            Next k
            ' We need to properly inititalize the HCO3 0 concentration so that we don't get
            ' the concentration from the CO2.
            oStream.CalBalancedConc(cWater.CalBase.IonicConc, "", "")
            ' The CO3 equilibrium runs only when some per-feed concentration was entered; nErrNum
            ' may still carry a value from earlier calls.
            If sgnStreamConcSum > 0 Then oStream.CalcGasEquilibrium(cWater.CalEquilibrium.calCO3, nErrNum, mstrErrMsg, gdblTraceCarbonate, gdblTraceBicarbonate)
            If nErrNum Then Err.Raise(nErrNum, "Calculating CO3 Equilibrium", mstrErrMsg)
            ' Feeds are keyed by their FeedNum text, so the first feed is "1" and is reached later
            ' as Item(1).
            oProjItem.WaterFeeds.Add(oStream, CStr(oStream.FeedNum))
        Next i

        ' SmallCommercial is recomputed from the first feed's water type, replacing the 0 set for
        ' new projects.
        oProjItem.SmallCommercial = SmallCommSys(CShort(gintMFWaType(0)))
        oProjItem.EnterIons = (sgnStreamConcSum > 0)
        ' Without per-feed ions, the project pH falls back to feed 1's pH when it is 0. TDS comes
        ' from gvarTDSSum only when no per-feed TDS was summed and gvarTDSSum is numeric.
        If Not oProjItem.EnterIons Then
            If oProjItem.WaterFed.pH = 0 Then oProjItem.WaterFed.pH = oProjItem.WaterFeeds.Item(1).pH
            If TDSSum <= 0 Then
                If Not IsDBNull(gvarTDSSum) And IsNumeric(gvarTDSSum) Then
                    oProjItem.WaterFed.TDS.Value = gvarTDSSum
                Else
                    oProjItem.WaterFed.TDS.Value = TDSSum
                End If
            End If
        End If
        ' Whenever ions were entered or a positive TDSSum exists, the summed feed TDS overrides
        ' the TDS values set above.
        If oProjItem.EnterIons Or TDSSum > 0 Then oProjItem.WaterFed.TDS.Value = TDSSum
        ' Only per-feed ions means the feeds are mixed into WaterFed; only single-feed ions means
        ' WaterFed is copied into feed 1. When both or neither are present, neither step runs.
        If dblFeedConSum = 0 And sgnStreamConcSum > 0 Then
            oProjItem.CalWaterMixture("AssignVariables2Object")
        ElseIf sgnStreamConcSum = 0 And dblFeedConSum > 0 Then
            priCpWaters(oProjItem.WaterFed, oProjItem.WaterFeeds.Item(1))
        End If

        ' Scaling data is assigned here, after the feed water is complete and before the passes
        ' copy its TDS.
        priAssignScalingData2Object(oProjItem)

        '.. Read Last data On Each System Pass
        For l = 1 To glngNumberOfPasses
            oSysPass.ID = l
            oSysPass.PassNum = l
            oSysPass.Pass_Name = "Pass " & CStr(l)
            oSysPass.feed_stream.TDS.Value = oProjItem.WaterFed.TDS.Value
            ' Only pass 1 inherits the project feed water type; later passes get water type ID 1
            ' and its looked-up name.
            If l = 1 Then
                oSysPass.feed_stream.Water_Type_ID = oProjItem.WaterFed.Water_Type_ID
                oSysPass.feed_stream.Water_Type = oProjItem.WaterFed.Water_Type
            Else
                oSysPass.feed_stream.Water_Type_ID = 1
                oSysPass.feed_stream.Water_Type = goRosa.GetDescName(goWaterType, 1)
            End If

            '.. Read Data (Feed, Recovery, Waters Flow) for Systems
            If Not IsDBNull(gvarAreaTot) Then
                oSysPass.TotalArea.Value = gvarAreaTot(l)
            End If

            oSysPass.TotalArea.Unit_Index = intAreaUnit
            oSysPass.TotalArea.Unit = strDateCaption
            pt = l - 1
            ' Recovery is stored as a fraction, so 75 percent becomes 0.75.
            oSysPass.Recovery = gvarRecov(pt) / 100
            oProjItem.RO_System.feed_stream.Flow.Value = gvarFeedGPM(pt)
            oSysPass.feed_stream.Flow.Value = gvarFeedGPM(pt)
            oSysPass.feed_stream.TDS.Value = gvarFeedTDS(pt)

            oSysPass.permeate_stream.Flow.Value = gvarPermFlow(pt)
            ' Concentrate flow is feed minus permeate, so 100 and 75 give 25.
            oSysPass.Concentrate_Stream.Flow.Value = oSysPass.feed_stream.Flow.Value - oSysPass.permeate_stream.Flow.Value
            oProjItem.RO_System.permeate_stream.Flow.Value = gvarPermFlow(pt)

            '---------------------------------------------------------------
            '.... Read pump info
            oSysPass.Pump.ID = IIf(gintFeedPress(l), l, 0)
            If Not IsDBNull(gvarPStart(l)) Then
                ' A missing, zero or negative start pressure is replaced by MIN_P.
                oSysPass.Pump.Pressure.Value = IIf(gvarPStart(l) > 0, gvarPStart(l), MIN_P)
            Else
                oSysPass.Pump.Pressure.Value = MIN_P
            End If
            oSysPass.Pump.Set_Point.Value = gvarPermFlow(pt)

            oSysPass.ExitPressure.ID = IIf(gintExitPress(l), l, 0)
            oSysPass.ExitPressure.Value = gvarPout(l)

            ' Only a fouling factor in the range above 0 up to 1 is kept: 0.85 stays 0.85, while 0
            ' or 1.2 becomes 1.
            oSysPass.fouling_factor = IIf(gvarComPac(pt) <= 1 And gvarComPac(pt) > 0, gvarComPac(pt), 1)
            '.. Read Data for Stage
            For si = 1 To gintNumArray(l)
                k = si
                oStage.ID = k
                oStage.Stage_Name = "Stage " & CStr(si)
                oStage.Num_PVs = gintTubes(si, l)
                oPressurevessel.PV_Name = "Pressure Vessel"
                ' The vessel is added under the stage number as key, but the ID, element adds and
                ' element count below all go through key "1".
                oStage.PressureVessels.Add(oPressurevessel, CStr(si))
                oStage.PressureVessels.Item(CStr(1)).ID = 1

                ' New projects get a plumbing pressure drop of 5 in unit index 1, converted when
                ' the project pressure unit differs, and the same value goes to PressureDrop.
                ' Loaded projects keep 5 in unit index 1, unconverted.
                If blnNewProj Then
                    oStage.PressDropInPlumbing.Unit_Index = oProj.Press_Unit_Idx
                    oProjItem.PressureDrop.Unit_Index = oProj.Press_Unit_Idx
                    oProjItem.PressureDrop.Unit = oProj.sPressUnit
                    If oProj.Press_Unit_Idx = 1 Then
                        oProjItem.PressureDrop.Value = 5
                        oStage.PressDropInPlumbing.Value = 5
                    Else
                        oStage.PressDropInPlumbing.Value = goRosa.ConvertUnit(oProj.Press_Unit_Idx, cROSAMain.QtyType.PressureUnit, 5, 1, "modRosaMain:AssignVariables2Object")
                        oProjItem.PressureDrop.Value = oStage.PressDropInPlumbing.Value
                    End If

                Else 'If blnNewProj Then
                    oStage.PressDropInPlumbing.Unit_Index = 1
                    oStage.PressDropInPlumbing.Value = 5
                End If

                ' ... Read Data for Elements

                For ji = 1 To gintNumEle(si, l)
                    oElement.ID = ji
                    oElement.ProdName = goElementProd(1).RName
                    oElement.Membrane.ID = gvarMemIndex(si, l)
                    oElement.Membrane.A_value.Unit = strAreaUnitDesc
                    oElement.Membrane.A_value.Unit_Index = intPressUnit
                    oElement.Membrane.MType = gstrMemTypeCode(si, l)
                    ' The first element of a stage loads its data from XML; each later one copies
                    ' element 1 of vessel "1" through CpElements.
                    If ji = 1 Then
                        AssignElementDataXML(oElement)
                    Else
                        Call CpElements("AssignVariables2Object", oStage.PressureVessels.Item(CStr(1)).Elements.Item(1), oElement, True)
                    End If
					' A positive pass fouling factor overrides the element's own factor.
					If oSysPass.fouling_factor > 0 And (oSysPass.fouling_factor <> oElement.Membrane.fouling_factor) Then
						oElement.Membrane.fouling_factor = oSysPass.fouling_factor
                    End If
                    ' An element without a type leaves the function before any return value is
                    ' assigned, so it returns False; nothing is logged and the case is not added
                    ' to the project.
                    If Trim(oElement.Ele_Type) = "" Then
                        nErrNum = 106
                        Exit Function
                    End If

                    oStage.PressureVessels.Item(CStr(1)).Elements.Add(oElement, CStr(ji))
                    oStage.PressureVessels.Item(CStr(1)).Num_Elements = ji
                Next ji


                '... Read Stage Flow
                If gintBackP(l) And gintBooster(l) Then
                    If Not IsDBNull(gvarBoost(si, l)) And IsNumeric(gvarBoost(si, l)) Then
                        oStage.BackPressure.Value = gvarBoost(si, l)
                    End If
                Else
                    If Not IsDBNull(gvarBoost(si, l)) And IsNumeric(gvarBoost(si, l)) Then
                        oStage.BoosterPump.Pressure.Value = gvarBoost(si, l)
                    End If
                End If
                If Not IsDBNull(gvarCircGPM(si, l)) Then
                    If IsNumeric(gvarCircGPM(si, l)) Then oStage.RecircleStream.Flow.Value = gvarCircGPM(si, l)
                End If
                If Not IsDBNull(gvarCircRat(si, l)) Then
                    If IsNumeric(gvarCircRat(si, l)) Then oStage.RecircleRatio = gvarCircRat(si, l)
                End If
                ' gintCircFrom contains the stage index that the recirculation is from.
                ' For example, Stage 1 recirculate from Stage 2 means gvarCircRat = 1 and gintCircFrom = 2
                oStage.RecircleFrom = gintCircFrom(si, l)
                If oStage.RecircleFrom > 0 Then 'if there is any recirculation, the pass has stage recirculation
                    oSysPass.StageRecirc = True
                End If
                TDSSum = oStage.feed_stream.TDS.Value
                oSysPass.Stages.Add(oStage, CStr(k))
            Next si

            ' Side-stream flow and ratio are indexed by the 1-based PassNum.
            oSysPass.SideStream = gvarSideGPM(oSysPass.PassNum)
            oSysPass.Conc_Ratio = gvarSideRatio(oSysPass.PassNum)
            oSysPass.RecircOption = gintRecircOption
            ' The pump set point is computed only after all stages of the pass have been added.
            oSysPass.CalcPumpSetPoint()
            oProjItem.RO_System.Passes.Add(oSysPass, CStr(l))

        Next l
        ' determining system percent recovery
        oProjItem.RO_System.Recovery = CalcSystemRecovery(oProjItem.RO_System.Passes) / 100
        oProjItem.ScalingRecovery = oProjItem.RO_System.Recovery
        goRosa.AssignStreamUnit2Proj(oProjItem, oProjItem.WaterFed)
        ' Only loaded projects are converted: a metric flag moves a unit ID other than 3 to unit
        ' set 3, and no metric flag moves any ID other than 1 to unit set 1, recalculating both
        ' flow and pressure.
        If CBool(gintMetric) And blnNewProj = False Then
            If oProj.Unit.ID <> 3 Then
                goRosa.ReCalcProjOnConvUnit(oProjItem, 3, oProj.Flow_Unit_Idx, strFlowUnitDesc, cROSAMain.QtyType.flowunit, False)
                goRosa.ReCalcProjOnConvUnit(oProjItem, 3, oProj.Press_Unit_Idx, strPressUnitDesc, cROSAMain.QtyType.PressureUnit, False)
            End If
        ElseIf (Not CBool(gintMetric)) And blnNewProj = False Then
            If oProj.Unit.ID <> 1 Then  'English Unit is 1
                goRosa.ReCalcProjOnConvUnit(oProjItem, 1, oProj.Flow_Unit_Idx, strFlowUnitDesc, cROSAMain.QtyType.flowunit, False)
                goRosa.ReCalcProjOnConvUnit(oProjItem, 1, oProj.Press_Unit_Idx, strPressUnitDesc, cROSAMain.QtyType.PressureUnit, False)
            End If
        End If
        ' The case is stored under its item number, and the TDS is then written again on the case
        ' reached through that same key.
        oProj.Add(oProjItem, CStr(oProjItem.ItemNum))

        oProj(CStr(oProjItem.ItemNum)).WaterFed.TDS.Value = oProjItem.WaterFed.TDS.Value
        AssignVariables2Object = True
        Exit Function
' Every runtime error in this function, including the raised equilibrium errors, ends here: it
' returns False and the error is logged.
L0:
        AssignVariables2Object = False
        EH.LogError(Err(), "modRosaMain:AssignVariables2Object")
    End Function

End Module
