' Reads a zipped project file into a new cROSAProject, walking an XML tree of cases, feeds, feed
' concentrations, passes, stages and elements. GetProject loads the XML into the shared
' goProjectFile, fills the project header and unit indexes, then calls GetProjCases. GetProjCases
' builds each case and, in a second loop, calls GetFeeds (which calls GetFeedsConc) and then
' GetPassData (which calls GetPassStages for each pass). It then pushes the feed's units onto
' every stream through AssignStreamUnit2Proj. Class fields carry values between these calls, so
' the order matters: the flow unit is set during the case loop and read by GetPassData,
' nFeedwaterID is set in GetFeeds and read by GetPassData, and dPd is set in GetPassData and read
' by GetPassStages.
Imports System.Math
Imports System.Xml
Public Class clsGetProject
    ''' <summary>
    ''' Water_Type_ID of the last feed read by GetFeeds for the current case; GetPassData gives it
    ''' to pass 1's feed stream, so GetFeeds must run first for each case.
    ''' </summary>
    Dim nFeedwaterID As Short
    ''' <summary>
    ''' Project flow unit index, saved in GetProjCases and applied by GetPassData to each pass's
    ''' PermeateSplitFlow.
    ''' </summary>
    Dim nFlowUnitIndex As Short
    ''' <summary>
    ''' Project flow unit text, paired with nFlowUnitIndex and set in the same place, before any
    ''' pass is read.
    ''' </summary>
    Dim sFlowUnit As String = ""
    ''' <summary>
    ''' Pressure drop of the case whose passes are being loaded; GetPassData sets it just before
    ''' each GetPassStages call.
    ''' </summary>
    Dim dPd As Double = 0
    ''' <summary>
    ''' Returns the loaded project; if the file cannot be loaded it returns an empty project, and on
    ''' any later error it logs and returns whatever was filled so far.
    ''' </summary>
    Public Function GetProject(ByVal sFileName As String, ByVal PB As ToolStripProgressBar) As cROSAProject
        On Error GoTo L0

        Dim dateTimeProject As Date
        Dim oZip As ZipFile
        Dim objProject As cROSAProject
        oZip = New ZipFile
        objProject = New cROSAProject


        ' Every reader in this class queries this shared document, so it must be loaded before
        ' GetProjCases and its helpers run.
        goProjectFile = New XmlDocument
        ' On load failure the new empty project is returned and the current file name keeps its
        ' previous value.
        If oZip.LoadProject(goProjectFile, sFileName) = False Then
            Return objProject
        Else
            SHELLFOR.gstrCurrentFileName = sFileName
        End If
        Dim xNode As XmlNode


        objProject.ID = 1
        objProject.Proj_Name = goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Project_Name").InnerText

        objProject.Proj_Info = goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Project_Info").InnerText
        objProject.Analyzer.PersonName = goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Analyzer").InnerText
        objProject.Analyzer.Company = goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/CompanyInfo").InnerText

        ' Every CShort/CDbl conversion below raises on a missing node or non-numeric text, which
        ' jumps to L0 and leaves the project half filled.
        objProject.Display_hint = CShort(goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Display_hint").InnerText)
        objProject.Flow_Unit_Idx = CShort(goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Flow_Unit_Idx").InnerText)
        objProject.Press_Unit_Idx = CShort(goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Press_Unit_Idx").InnerText)
        objProject.Temperature_Unit = CShort(goProjectFile.SelectSingleNode("/dataroot/tblROSAProject/Temp_Unit_Idx").InnerText)
        ' The three unit indexes pick display strings from cState tables; GetProjCases later
        ' copies these indexes into every case's streams, so they must be set before it is called.
        objProject.sFlowUnit = cState.FlowUnit(objProject.Flow_Unit_Idx)
        objProject.sPressUnit = cState.PressUnit(objProject.Press_Unit_Idx)
        objProject.sTemperatureUnit = cState.TempUnit(objProject.Temperature_Unit)
        objProject.Unit.ID = FlowIdxOnUnitSet(objProject.Flow_Unit_Idx)
        Call GetProjCases(objProject, PB)

        ' Selection is reset to case 1, pass 1; the pass count read from case "1" fails when no
        ' case was loaded, and that error goes to L0.
        cState.nCurrentCase = 1
        cState.nCurrentPass = 1
        cState.nPasses = objProject.Item(CStr(1)).RO_System.Passes.Count

        Return objProject

L0:
        EH.LogError(Err, "clsGetProject:GetProject")
        Return objProject

    End Function

    ''' <summary>
    ''' Builds one cROSAProjItem per non-empty case node in a first loop, then fills feeds, passes,
    ''' units and water chemistry for each case in a second loop.
    ''' </summary>
    Private Sub GetProjCases(ByRef objProject As cROSAProject,
                            ByVal PB As ToolStripProgressBar)
        On Error GoTo L0

        Dim i As SHORT
        Dim nOffset As Short

        Dim lngCaseID As Integer
        Dim objProjectItem As cROSAProjItem
        Dim oNode As XmlNode
        Dim oNodeList As XmlNodeList

        Dim MapProjectCaseID As Integer

        Dim strXPath As String
        Dim lngCaseNumber As Integer
        Dim oPass As cSystemPass
        Dim n As Integer
        Dim passfeed As cWater
        Dim strItemArray As String
        Dim intItem As Short
        Dim nDegaxOption As SHORT
        Dim vAssignTo As Object
        Dim AssignThis As Object
        Dim dDeferenceP As Double
        Dim MaxNodes As SHORT

        ' The first pass over the case nodes only counts them, so the progress bar has a
        ' denominator.
        oNodeList = goProjectFile.SelectNodes("/dataroot/tblROSAProject/tblROSACases")
        For Each oNode In oNodeList
            MaxNodes = MaxNodes + 1
        Next

        nOffset = 1

        oNodeList = goProjectFile.SelectNodes("/dataroot/tblROSAProject/tblROSACases")
        For Each oNode In oNodeList

            ' nOffset counts added cases, so with 4 case nodes the bar shows 25, 50, 75 and 100;
            ' empty nodes do not advance nOffset, so the bar then stops short of 100.
            PB.Value = CInt((nOffset / MaxNodes) * 100)

            ' Case nodes with no text are skipped and do not take a key number.
            If oNode.InnerText = "" Then
            Else


                objProjectItem = New cROSAProjItem
                objProjectItem.Parent_ID = objProject.ID
                ' Only the first case loads impurity and saturation data; later cases copy the
                ' first case's WaterFed, which exists because the first added case is always keyed
                ' "1".
                If nOffset = 1 Then
                    goRosa.GetWaterImpurityDataXML(objProjectItem.WaterFed, goConfigDB)
                    AssignSaturationData(objProjectItem.WaterFed)
                Else
                    objProjectItem.CpWaterData(objProject.Item(CStr(1)).WaterFed, objProjectItem.WaterFed, False)
                End If
                ' The system feed stream gets its own impurity list here; the concentrate and
                ' permeate streams get theirs further down.
                goRosa.GetWaterImpurityDataXML(objProjectItem.RO_System.feed_stream, goConfigDB)
                objProjectItem.ItemNum = CInt(oNode.SelectSingleNode("Case_Num").InnerText)
                objProjectItem.Note = CStr(oNode.SelectSingleNode("Case_Notes").InnerText)
                objProjectItem.RO_System.SName = CStr(oNode.SelectSingleNode("Sys_Name").InnerText)
                objProjectItem.ResultFileName = CStr(oNode.SelectSingleNode("Rsults_File").InnerText)
                objProjectItem.RO_System.Recovery = CDbl(oNode.SelectSingleNode("Recovery").InnerText)
                objProjectItem.Dosing_Chem.ID = CInt(oNode.SelectSingleNode("Dosing_Chem_Idx").InnerText)
                objProjectItem.Dosing_Chem.RName = GetDescName(goDosingChems, objProjectItem.Dosing_Chem.ID)
                objProjectItem.AcidAdded.Value = CDbl(oNode.SelectSingleNode("Dosing_Chem_Added").InnerText)
                objProjectItem.Balance_Chem.ID = CInt(oNode.SelectSingleNode("Balance_Chem_Idx").InnerText)
                objProjectItem.Balance_Chem.RName = GetDescName(goBanChems, objProjectItem.Balance_Chem.ID)
                ' Any non-zero EnterIons value, such as 1 or 2.5, becomes True.
                objProjectItem.EnterIons = IIf(CDbl(oNode.SelectSingleNode("EnterIons").InnerText) <> 0, True, False)
                objProjectItem.ScalingRecovery = CDbl(oNode.SelectSingleNode("Scaling_Recovry").InnerText)
                objProjectItem.ScalingType = CShort(oNode.SelectSingleNode("Scaling_Type").InnerText)
                ' With scaling type 0 the dosing chemical's name is blanked; its ID is kept.
                If objProjectItem.ScalingType = 0 Then
                    objProjectItem.Dosing_Chem.RName = ""
                End If
                objProjectItem.ScalingMembrane = CShort(oNode.SelectSingleNode("Scaling_Membrane").InnerText)
                objProjectItem.ScalingAcidWater = IIf(oNode.SelectSingleNode("Scaling_Feed_Acid").InnerText <> "0", True, False)
                objProjectItem.WaterFed.Flow.Value = CDbl(oNode.SelectSingleNode("Feed_Flow").InnerText)
                objProjectItem.SmallCommercial = CShort(oNode.SelectSingleNode("SmallCommercial").InnerText)
                ' A missing EnablePWTdP node gives False; a present one goes through
                ' GetOptionalValue, so empty text yields the default True.
                If oNode.SelectSingleNode("EnablePWTdP") Is Nothing Then
                    objProjectItem.RO_System.EnablePWTdP = False
                Else
                    objProjectItem.RO_System.EnablePWTdP = CBool(GetOptionalValue(oNode, "EnablePWTdP", True))
                End If

                objProjectItem.RO_System.EnablePWTdP = True


                ' DateCreated keeps its previous value when Design_Date cannot be parsed.
                InspectDateFormat(objProjectItem.DateCreated, oNode.SelectSingleNode("Design_Date").InnerText)


                ' GetOptionalValue returns the node text or the given default, and CBool/CDbl
                ' convert either one.
                objProjectItem.RO_System.bBlendPermeate = CBool(GetOptionalValue(oNode, "BlendPermeate", False))
                objProjectItem.RO_System.BlendPermeateFlow.Value = CDbl(GetOptionalValue(oNode, "BlendPermeateFlow", 0))

                ' Each optional flag below defaults to False when its node is absent, so files
                ' without these fields still load.
                If Not oNode.SelectSingleNode("P1F") Is Nothing Then
                    objProjectItem.bP1F = CBool(oNode.SelectSingleNode("P1F").InnerText)
                Else
                    objProjectItem.bP1F = False
                End If
                If Not oNode.SelectSingleNode("P1P") Is Nothing Then
                    objProjectItem.bP1P = CBool(oNode.SelectSingleNode("P1P").InnerText)
                Else
                    objProjectItem.bP1P = False
                End If
                If Not oNode.SelectSingleNode("P1R") Is Nothing Then
                    objProjectItem.bP1R = CBool(oNode.SelectSingleNode("P1R").InnerText)
                Else
                    objProjectItem.bP1R = False
                End If

                If Not oNode.SelectSingleNode("P2P") Is Nothing Then
                    objProjectItem.bP2P = CBool(oNode.SelectSingleNode("P2P").InnerText)

                Else
                    objProjectItem.bP2P = False
                End If
                If Not oNode.SelectSingleNode("P2R") Is Nothing Then
                    objProjectItem.bP2R = CBool(oNode.SelectSingleNode("P2R").InnerText)
                Else
                    objProjectItem.bP2R = False
                End If

                ' Without a PressureDrop node the drop is 5, multiplied by cState.dPSItoBAR when
                ' the project pressure unit index is 2; it then takes the project pressure unit
                ' either way.
                If Not oNode.SelectSingleNode("PressureDrop") Is Nothing Then
                    objProjectItem.PressureDrop.Value = CDbl(oNode.SelectSingleNode("PressureDrop").InnerText)
                Else
                    objProjectItem.PressureDrop.Value = 5
                    If objProject.Press_Unit_Idx = 2 Then
                        objProjectItem.PressureDrop.Value = objProjectItem.PressureDrop.Value * cState.dPSItoBAR
                    End If
                End If
                objProjectItem.PressureDrop.Unit_Index = objProject.Press_Unit_Idx
                objProjectItem.PressureDrop.Unit = objProject.sPressUnit
                If Not oNode.SelectSingleNode("Hysteresis") Is Nothing Then
                    objProjectItem.bHysteresis = CBool(oNode.SelectSingleNode("Hysteresis").InnerText)
                Else
                    objProjectItem.bHysteresis = False
                End If


                If Not oNode.SelectSingleNode("HysteresisMaxTemp") Is Nothing Then
                    objProjectItem.HysteresisMaxTemp.Value = CDbl(oNode.SelectSingleNode("HysteresisMaxTemp").InnerText)
                Else
                    objProjectItem.HysteresisMaxTemp.Value = 0
                End If
                ' The batch temperatures take the project temperature unit only when they are read
                ' from the file; the 0 defaults leave the unit untouched.
                If Not oNode.SelectSingleNode("BatchMinTemp") Is Nothing Then
                    objProjectItem.BatchMinTemp.Value = CDbl(oNode.SelectSingleNode("BatchMinTemp").InnerText)
                    objProjectItem.BatchMinTemp.Unit_Index = objProject.Temperature_Unit
                    objProjectItem.BatchMinTemp.Unit = objProject.sTemperatureUnit
                Else
                    objProjectItem.BatchMinTemp.Value = 0
                End If

                If Not oNode.SelectSingleNode("BatchMaxTemp") Is Nothing Then
                    objProjectItem.BatchMaxTemp.Value = CDbl(oNode.SelectSingleNode("BatchMaxTemp").InnerText)
                    objProjectItem.BatchMaxTemp.Unit_Index = objProject.Temperature_Unit
                    objProjectItem.BatchMaxTemp.Unit = objProject.sTemperatureUnit
                Else
                    objProjectItem.BatchMaxTemp.Value = 0

                End If
                ' BatchTempStep has no default here and keeps whatever value the new item starts
                ' with.
                If Not oNode.SelectSingleNode("BatchTempStep") Is Nothing Then
                    objProjectItem.BatchTempStep = CDbl(oNode.SelectSingleNode("BatchTempStep").InnerText)
                End If
                If Not oNode.SelectSingleNode("P1FFLow") Is Nothing Then
                    objProjectItem.BatchP1FFLow = CDbl(oNode.SelectSingleNode("P1FFLow").InnerText)
                Else
                    objProjectItem.BatchP1FFLow = 0

                End If
                If Not oNode.SelectSingleNode("P1FFHi") Is Nothing Then
                    objProjectItem.BatchP1FFHi = CDbl(oNode.SelectSingleNode("P1FFHi").InnerText)
                Else
                    objProjectItem.BatchP1FFHi = 0
                End If
                If Not oNode.SelectSingleNode("P2FFLow") Is Nothing Then
                    objProjectItem.BatchP2FFLow = CDbl(oNode.SelectSingleNode("P2FFLow").InnerText)
                Else
                    objProjectItem.BatchP2FFLow = 0
                End If
                If Not oNode.SelectSingleNode("P2FFHi") Is Nothing Then
                    objProjectItem.BatchP2FFHi = CDbl(oNode.SelectSingleNode("P2FFHi").InnerText)
                Else
                    objProjectItem.BatchP2FFHi = 0
                End If
                ' Each character is one 0/1 flag by position, so "101" sets bOutputs(0) and
                ' bOutputs(2) to True and bOutputs(1) to False.
                If Not oNode.SelectSingleNode("BatchOutputItems") Is Nothing Then
                    strItemArray = oNode.SelectSingleNode("BatchOutputItems").InnerText
                    For i = 0 To strItemArray.Length - 1
                        intItem = Val(strItemArray(i))
                        objProjectItem.bOutputs(i) = CBool(intItem)
                    Next
                End If

                ' The blend flow is zeroed when blending is off, so the later feed and permeate
                ' totals add nothing for it.
                If objProjectItem.RO_System.bBlendPermeate = False Then
                    objProjectItem.RO_System.BlendPermeateFlow.Value = 0
                End If
                objProjectItem.RO_System.BlendPermeateFlow.Unit_Index = objProject.Flow_Unit_Idx
                objProjectItem.RO_System.BlendPermeateFlow.Unit = getUnitDesc(objProject.Flow_Unit_Idx, goFlowUnit)

                goRosa.GetWaterImpurityDataXML(objProjectItem.RO_System.Concentrate_Stream, goConfigDB)

                goRosa.GetWaterImpurityDataXML(objProjectItem.RO_System.permeate_stream, goConfigDB)


                objProjectItem.WaterFed.Flow.Unit_Index = objProject.Flow_Unit_Idx
                ' Saved in class fields for GetPassData, which runs in the second loop after every
                ' case has set them.
                nFlowUnitIndex = objProject.Flow_Unit_Idx
                objProjectItem.WaterFed.Flow.Unit = getUnitDesc(objProject.Flow_Unit_Idx, goFlowUnit)
                sFlowUnit = objProjectItem.WaterFed.Flow.Unit
                objProjectItem.WaterFed.Pressure.Unit_Index = objProject.Press_Unit_Idx
                objProjectItem.WaterFed.Pressure.Unit = getUnitDesc(objProject.Press_Unit_Idx, goPUnit)
                objProjectItem.WaterFed.Temperature.Unit_Index = objProject.Temperature_Unit
                cState.nTemperatureUnitIndex = objProject.Temperature_Unit
                objProjectItem.WaterFed.Temperature.Unit = getUnitDesc(objProject.Temperature_Unit, goTempUnit)
                cState.sTemperatureUnit = objProjectItem.WaterFed.Temperature.Unit


                ' The feed temperature is copied to the adjusted and rejected feeds and into
                ' cState, so every part of the case starts at the same temperature.
                objProjectItem.WaterFed.Temperature.Value = CDbl(oNode.SelectSingleNode("Temperature").InnerText)
                cState.dTemperature = objProjectItem.WaterFed.Temperature.Value
                objProjectItem.Fed_Adjusted.Temperature.Value = objProjectItem.WaterFed.Temperature.Value
                objProjectItem.Fed_Rejected.Temperature.Value = objProjectItem.WaterFed.Temperature.Value

                objProjectItem.Fed_Adjusted.pH = CDbl(oNode.SelectSingleNode("pH").InnerText)

                objProjectItem.WaterFed.TDS.Value = CDbl(oNode.SelectSingleNode("TDS").InnerText)
                objProjectItem.WaterFed.TDS.Unit_Index = CShort(oNode.SelectSingleNode("Conc_Unit_Index").InnerText)

                ' A concentration unit index of 0 or below is replaced by 1 before its description
                ' is looked up.
                If objProjectItem.WaterFed.TDS.Unit_Index <= 0 Then
                    objProjectItem.WaterFed.TDS.Unit_Index = 1
                Else
                    objProjectItem.WaterFed.TDS.Unit_Index = objProjectItem.WaterFed.TDS.Unit_Index
                End If

                objProjectItem.WaterFed.TDS.Unit = getUnitDesc(objProjectItem.WaterFed.TDS.Unit_Index, goConcUnit)

                objProjectItem.SpareSalts = goSpareSalts

                ' Cases are keyed by their load order ("1", "2", ...), not by Case_Num; the second
                ' loop reads them back through these keys.
                objProject.Add(objProjectItem, CStr(nOffset))
                nOffset = nOffset + 1
            End If

        Next

        ' GetFeeds runs before GetPassData because it sets nFeedwaterID, which pass 1's feed
        ' reads.
        For lngCaseNumber = 1 To objProject.GetMaxCaseNum
            'Case feed because we are using two table for one item
            Call GetFeeds(objProject.ID, objProject.Item(CStr(lngCaseNumber)))
            Call GetPassData(objProject.ID, objProject.Item(CStr(lngCaseNumber)))
            n = objProject.Item(CStr(lngCaseNumber)).RO_System.Passes.Count
            If n > 0 Then
                ' With passes present, the case feed's water type and ID come from pass 1's feed
                ' stream.
                objProject.Item(CStr(lngCaseNumber)).WaterFed.Water_Type = objProject.Item(CStr(lngCaseNumber)).RO_System.Passes.Item(1).feed_stream.Water_Type
                objProject.Item(CStr(lngCaseNumber)).WaterFed.ID = objProject.Item(CStr(lngCaseNumber)).RO_System.Passes.Item(1).feed_stream.ID


                ' The system feed is pass 1's feed, plus the blend flow for a single pass, as ChangePassFlow sets it.
                objProject.Item(CStr(lngCaseNumber)).RO_System.feed_stream.Flow.Value = objProject.Item(CStr(lngCaseNumber)).RO_System.Passes.Item(1).feed_stream.Flow.Value + IIf(n = 1, objProject.Item(CStr(lngCaseNumber)).RO_System.BlendPermeateFlow.Value, 0)

                ' The system permeate is the last pass's permeate plus the blend flow; for
                ' example, 50 from pass 2 plus a blend of 10 gives 60.
                objProject.Item(CStr(lngCaseNumber)).RO_System.permeate_stream.Flow.Value = _
                    objProject.Item(CStr(lngCaseNumber)).RO_System.Passes.Item(n).permeate_stream.Flow.Value _
                    + objProject.Item(CStr(lngCaseNumber)).RO_System.BlendPermeateFlow.Value

            Else
                ' With no passes the feed falls back to water type ID 1 and its name from
                ' goWaterType.
                objProject.Item(CStr(lngCaseNumber)).WaterFed.ID = 1
                objProject.Item(CStr(lngCaseNumber)).WaterFed.Water_Type = GetDescName(goWaterType, objProject.Item(CStr(lngCaseNumber)).WaterFed.ID)
            End If

            objProject.Item(CStr(lngCaseNumber)).RO_System.feed_stream.ID = objProject.Item(CStr(lngCaseNumber)).WaterFed.ID
            objProject.Item(CStr(lngCaseNumber)).RO_System.feed_stream.Water_Type = objProject.Item(CStr(lngCaseNumber)).WaterFed.Water_Type

            ' Units go out only after feeds and passes exist, so every stream created above
            ' receives them.
            Call AssignStreamUnit2Proj(objProject.Item(CStr(lngCaseNumber)), objProject.Item(CStr(lngCaseNumber)).WaterFed)

            ' The feeds' CO2 is not in the file: it goes with each feed's bicarbonate at its pH.
            Dim nErr As Integer, sErr As String = ""
            For Each oFeed As cWater In objProject.Item(CStr(lngCaseNumber)).WaterFeeds
                oFeed.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, nErr, sErr, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
            Next
            ' Once each feed's gas equilibrium is set, the case's feeds are combined.
            objProject.Item(CStr(lngCaseNumber)).CalWaterMixture("cROSAMain:priGetProjCases")

        Next


        Exit Sub
L0:
        EH.LogError(Err, "clsGetProject:GetProjCases")
    End Sub


    ''' <summary>
    ''' Parses Design_Date into the ByRef target; on a parse exception the target is left as it was.
    ''' </summary>
    Private Sub InspectDateFormat(ByRef objProjectItemDateLastUpdated As DateTime, _
                                  ByVal Design_Date As String)

        ' try to set the time serial value into datetime value
        ' or catch the exception and update the c_ProjectInfo's property to current time
        Try
            objProjectItemDateLastUpdated = CDate(Design_Date)
            ' handling all exceptions generated by CDate function
        Catch objException As Exception
            Design_Date = CStr(Now()) ' Update the origianl time serial value
        End Try

    End Sub

    ''' <summary>
    ''' Loads the case's feed waters, each seeded from the case's WaterFed, then fills their
    ''' concentrations and balances them against the case's balance chemical.
    ''' </summary>
    Private Sub GetFeeds(ByVal lngProjectID As Integer, _
                         ByRef objProjectItem As cROSAProjItem)
        Dim i As SHORT
        Dim oNode As XmlNode
        Dim oNodeList As XmlNodeList
        Dim strXPath As String
        Dim oWater As cWater
        Dim MapFeeedWaterTypeIDInNode As Integer

        Dim nameIons As String
        Dim TDSIons As String

        ' The case is picked by position among tblROSACases using ItemNum, so this expects
        ' Case_Num to equal the case's position.
        strXPath = "/dataroot/tblROSAProject/tblROSACases[" & objProjectItem.ItemNum _
                    & "]/tblROSACaseFeed"
        oNodeList = goProjectFile.SelectNodes(strXPath)
        i = 1
        For Each oNode In oNodeList
            If oNode.InnerText = "" Then
            Else

                oWater = New cWater("GetFeeds")
                ' Each feed starts as a copy of WaterFed, so it has the impurity list GetFeedsConc
                ' walks.
                objProjectItem.CpWaterData((objProjectItem.WaterFed), oWater, False)

                oWater.FeedNum = CShort(oNode.SelectSingleNode("Water_ID").InnerText)
                oWater.Water_Type_ID = CInt(oNode.SelectSingleNode("Water_Type_ID").InnerText)
                ' WaterFed's type ID, pH and nFeedwaterID are overwritten by each feed, so the
                ' last feed read decides them.
                objProjectItem.WaterFed.Water_Type_ID = oWater.Water_Type_ID
                nFeedwaterID = oWater.Water_Type_ID
                oWater.Feeding_Fraction = CSng(oNode.SelectSingleNode("Fraction").InnerText)
                ' A fraction of 0 becomes 1.
                If oWater.Feeding_Fraction = 0 Then
                    oWater.Feeding_Fraction = 1
                End If
                oWater.pH = CDbl(oNode.SelectSingleNode("PH").InnerText)
                objProjectItem.WaterFed.pH = oWater.pH
                ' When the Temp node is missing or not numeric, the exception is swallowed and the
                ' feed keeps the temperature copied from WaterFed.
                Try

                    If oNode.SelectSingleNode("Temp").InnerText Is Nothing Then
                    Else
                        oWater.Temperature.Value = CDbl(oNode.SelectSingleNode("Temp").InnerText)
                    End If
                Catch Ex As Exception

                End Try

                ' Feeds are keyed "1", "2", ... in read order; i counts only non-empty feed nodes.
                objProjectItem.WaterFeeds.Add(oWater, CStr(i))
                i = i + 1
            End If

        Next
        ' The balance chemical's ion names are looked up once per case and applied to every feed.
        Call GetIonsFromChemical(objProjectItem.Balance_Chem, nameIons, TDSIons)

        For i = 1 To objProjectItem.WaterFeeds.Count
            ' Concentrations must be loaded before CalBalancedConc, which balances the feed from
            ' them.
            Call GetFeedsConc(objProjectItem.WaterFeeds(i), lngProjectID, objProjectItem.ItemNum)

            objProjectItem.WaterFeeds(i).CalBalancedConc(cWater.CalBase.IonicConc, nameIons, TDSIons)

        Next

    End Sub
    ''' <summary>
    ''' Builds the case's passes from tblROSASysPasses nodes, loading each pass's stages before
    ''' adding it under the key of its pass number.
    ''' </summary>
    Private Sub GetPassData(ByVal lngProjectID As Integer, _
    ByRef objProjectItem As cROSAProjItem)
        On Error GoTo L0

        Dim i, j, k As Short
        Dim lEleNum As Integer
        Dim lPassNum As Short
        Dim oNode As System.Xml.XmlNode
        Dim oNodeList As XmlNodeList

        Dim strXPath As String
        Dim oElement As cElement
        Dim oPass As cSystemPass
        Dim strProductName As String
        Dim nMainProdIdx As Integer

        strXPath = "/dataroot/tblROSAProject/tblROSACases[" & objProjectItem.ItemNum _
                    & "]/tblROSASysPasses"
        oNodeList = goProjectFile.SelectNodes(strXPath)
        i = 0
        For Each oNode In oNodeList
            If oNode.InnerText = "" Then
            Else
                lPassNum = CShort(oNode.SelectSingleNode("Pass_Num").InnerText)
                ' A pass node is used only if its Pass_Num is above every number seen so far: for
                ' 1, 2, 2 the second 2 is skipped, and for 2, 1 the 1 is skipped.
                If lPassNum > i Then
                    i = lPassNum
                    oPass = New cSystemPass
                    goRosa.GetWaterImpurityDataXML(oPass.feed_stream, goConfigDB)
                    goRosa.GetWaterImpurityDataXML(oPass.Concentrate_Stream, goConfigDB)
                    goRosa.GetWaterImpurityDataXML(oPass.permeate_stream, goConfigDB)
                    oPass.PassNum = CShort(oNode.SelectSingleNode("Pass_Num").InnerText)
                    oPass.Pump.Pressure.Value = CDbl(oNode.SelectSingleNode("Feed_Pressure").InnerText)
                    ' A zero feed pressure is stored as 0.00001 instead.
                    If oPass.Pump.Pressure.Value = 0 Then
                        oPass.Pump.Pressure.Value = 0.00001
                    End If

                    oPass.ExitPressure.Value = CDbl(oNode.SelectSingleNode("Exit_Pressure").InnerText)
                    oPass.Pump.Set_Point.Value = CDbl(oNode.SelectSingleNode("Set_Value").InnerText)
                    oPass.Conc_Ratio = CDbl(oNode.SelectSingleNode("Conc_Ratio").InnerText)
                    oPass.fouling_factor = CDbl(oNode.SelectSingleNode("fouling_factor").InnerText)
                    oPass.Pass_Name = CStr(oNode.SelectSingleNode("Pass_Name").InnerText)
                    oPass.ID = CShort(oNode.SelectSingleNode("Pass_ID").InnerText)
                    oPass.RecircOption = CShort(oNode.SelectSingleNode("RecircOption").InnerText)
                    oPass.Recovery = CDbl(oNode.SelectSingleNode("Recovery").InnerText)
                    oPass.SideStream = CDbl(oNode.SelectSingleNode("SideStream").InnerText)
                    ' A recirculation option with a side stream of 0 is reset to 0.
                    If oPass.RecircOption > 0 And oPass.SideStream = 0 Then
                        oPass.RecircOption = 0
                    End If
                    oPass.StageRecirc = CBool(oNode.SelectSingleNode("StageRecirc").InnerText)

                    ' Pass 1 gets nFeedwaterID from GetFeeds, later passes get ID 1; with no
                    ' Water_Type text the ID is 1 and the name comes from goWaterType.
                    If oNode.SelectSingleNode("Water_Type").InnerText <> "" Then
                        oPass.feed_stream.Water_Type = oNode.SelectSingleNode("Water_Type").InnerText
                        If lPassNum = 1 Then
                            oPass.feed_stream.Water_Type_ID = nFeedwaterID
                        Else
                            oPass.feed_stream.Water_Type_ID = 1
                        End If
                    Else
                        oPass.feed_stream.Water_Type_ID = 1
                        oPass.feed_stream.Water_Type = GetDescName(goWaterType, 1)
                    End If

                    oPass.TotalArea.Value = CBool(oNode.SelectSingleNode("TotalArea").InnerText)
                    oPass.feed_stream.Flow.Value = CDbl(oNode.SelectSingleNode("Feed_Flow").InnerText)
                    oPass.permeate_stream.Flow.Value = CDbl(oNode.SelectSingleNode("Perm_Flow").InnerText)

                    ' The concentrate flow is derived, not read: a feed of 100 and a permeate of
                    ' 75 give 25.
                    oPass.Concentrate_Stream.Flow.Value = oPass.feed_stream.Flow.Value - oPass.permeate_stream.Flow.Value

                    ' The side-feed fields below are set only when their text is numeric, so blank
                    ' or text values keep the new pass's defaults.
                    If IsNumeric(oNode.SelectSingleNode("SideFeedpH").InnerText) Then
                        oPass.SideFeed.PH = CDbl(oNode.SelectSingleNode("SideFeedpH").InnerText)
                    End If
                    If Not IsDBNull(oNode.SelectSingleNode("SideFeedChem").InnerText) Then
                        oPass.SideFeed.Dosing_Chem.RName = oNode.SelectSingleNode("SideFeedChem").InnerText
                    End If
                    If IsNumeric(oNode.SelectSingleNode("SideFeedAmt").InnerText) Then
                        oPass.SideFeed.Dosing_Amt.Value = CDbl(oNode.SelectSingleNode("SideFeedAmt").InnerText)

                    End If
                    If IsNumeric(oNode.SelectSingleNode("DegasificationAmt").InnerText) Then
                        oPass.SideFeed.DegasData = CDbl(oNode.SelectSingleNode("DegasificationAmt").InnerText)
                    End If
                    If IsNumeric(oNode.SelectSingleNode("DegasificationType").InnerText) Then
                        oPass.SideFeed.DegasOption = CShort(oNode.SelectSingleNode("DegasificationType").InnerText)
                    End If

                    ' The permeate split fields default to 0 when absent and always take the
                    ' project flow unit saved during the case loop.
                    If Not oNode.SelectSingleNode("PermSplitPct") Is Nothing Then
                        oPass.PermeateSplitPercent = CDbl(oNode.SelectSingleNode("PermSplitPct").InnerText)
                    Else
                        oPass.PermeateSplitPercent = 0
                    End If
                    If Not oNode.SelectSingleNode("PermSplitFlow") Is Nothing Then
                        oPass.PermeateSplitFlow.Value = CDbl(oNode.SelectSingleNode("PermSplitFlow").InnerText)
                    Else
                        oPass.PermeateSplitFlow.Value = 0
                    End If
                    oPass.PermeateSplitFlow.Unit = sFlowUnit
                    oPass.PermeateSplitFlow.Unit_Index = nFlowUnitIndex

                    ' Stages are loaded before the pass is added under the key of its pass number.
                    ' GetPassStages reads this case's own pressure drop from dPd.
                    dPd = objProjectItem.PressureDrop.Value
                    Call GetPassStages(lngProjectID, objProjectItem.ItemNum, oPass)
                    objProjectItem.RO_System.Passes.Add(oPass, CStr(lPassNum))
                End If
            End If
        Next

        Exit Sub
L0:
        EH.LogError(Err, "clsGetProject:GetPassData")

    End Sub

    ''' <summary>
    ''' Builds the stages of one pass, each with a single pressure vessel holding Num_Ele_In_PV
    ''' elements, where element 1 is loaded from product data and the rest are copied from it.
    ''' </summary>
    Private Sub GetPassStages(ByVal lngProjectID As Integer, _
                              ByVal lngCaseID As Integer, _
                              ByRef objPass As cSystemPass)
        On Error GoTo L0

        Dim i, j, k As SHORT
        Dim lngStageNum As Integer
        Dim lEleNum As Integer
        Dim lPassNum As Integer
        Dim oNode As System.Xml.XmlNode
        Dim oNodeList As XmlNodeList

        Dim strXPath As String
        Dim oElement As cElement
        Dim oStage As cStage
        Dim oPV As cPV
        Dim strProductName As String
        Dim nMainProdIdx As Integer
        Dim sname As String
        Dim slashPosition As SHORT

        Dim nStageNumber As SHORT

        Dim NumPVPerStage As SHORT
        Dim elementID As SHORT
        Dim FFactor As Single

        ' Unlike GetPassData, this path matches the case by its Case_Num value and the pass by
        ' Pass_Num.
        strXPath = "/dataroot/tblROSAProject/tblROSACases[Case_Num=" & lngCaseID _
                    & "]/tblROSASysPasses[Pass_Num=" & objPass.PassNum _
                    & "]/tblROSASysStages"
        oNodeList = goProjectFile.SelectNodes(strXPath)

        For Each oNode In oNodeList

            If oNode.InnerText = "" Then

            Else

                elementID = CShort(oNode.SelectSingleNode("Stage_Num").InnerText)
                ' A new stage starts only when Stage_Num differs from the previous node's: 1, 1, 2
                ' gives two stages; nStageNumber starts at 0, so a first node with Stage_Num 0 is
                ' skipped.
                If elementID <> nStageNumber Then

                    nStageNumber = elementID
                    oStage = New cStage
                    oStage.ID = CShort(oNode.SelectSingleNode("Stage_Num").InnerText)


                    oStage.Stage_Name = CStr(oNode.SelectSingleNode("SName").InnerText)
                    If IsNumeric(oNode.SelectSingleNode("Back_Pressure").InnerText) Then
                        oStage.BackPressure.Value = CDbl(oNode.SelectSingleNode("Back_Pressure").InnerText)
                    End If
                    If IsNumeric(oNode.SelectSingleNode("PumpPressure").InnerText) Then
                        oStage.BoosterPump.Pressure.Value = CDbl(oNode.SelectSingleNode("PumpPressure").InnerText)
                    End If
                    ' A non-numeric efficiency becomes 0.8; stage 1's value also sets the pass
                    ' pump's efficiency.
                    If IsNumeric(oNode.SelectSingleNode("PumpEfficiency").InnerText) Then
                        FFactor = CSng(oNode.SelectSingleNode("PumpEfficiency").InnerText)
                    Else
                        FFactor = 0.8
                    End If
                    oStage.BoosterPump.Efficiency = FFactor
                    If oStage.ID = 1 Then
                        objPass.Pump.Efficiency = FFactor
                    End If
                    ' A missing BoosterPumpOption node gives an empty string; an empty one gives
                    ' "Calc".
                    If oNode.SelectSingleNode("BoosterPumpOption") Is Nothing Then
                        oStage.BoosterPumpOption = ""
                    Else
                        oStage.BoosterPumpOption = CStr(GetOptionalValue(oNode, "BoosterPumpOption", "Calc"))
                    End If

                    If IsNumeric(oNode.SelectSingleNode("PDropPlumbing").InnerText) Then
                        oStage.PressDropInPlumbing.Value = CDbl(oNode.SelectSingleNode("PDropPlumbing").InnerText)
                    End If
                    If Not oNode.SelectSingleNode("Hybrid") Is Nothing Then
                        oStage.bHybrid = CBool(oNode.SelectSingleNode("Hybrid").InnerText)
                    End If
                    ' A positive plumbing drop from the file is replaced by the case pressure drop
                    ' in dPd: a file value of 3 with a case drop of 5 becomes 5, and 0 stays 0.
                    If oStage.PressDropInPlumbing.Value > 0 Then


                        oStage.PressDropInPlumbing.Value = dPd
                    End If

                    oStage.RecircleFrom = CShort(oNode.SelectSingleNode("RecFrom").InnerText)
                    oStage.RecircleRatio = CDbl(oNode.SelectSingleNode("RecRatio").InnerText)

                    If IsNumeric(oNode.SelectSingleNode("RecStream").InnerText) Then
                        oStage.RecircleStream.Flow.Value = CDbl(oNode.SelectSingleNode("RecStream").InnerText)
                    End If
                    ' Zero counts of vessels or elements become 1; one cPV keyed "1" stands for
                    ' all Num_PVs vessels of the stage.
                    NumPVPerStage = CShort(oNode.SelectSingleNode("Num_PV").InnerText)
                    If NumPVPerStage = 0 Then
                        NumPVPerStage = 1
                    End If
                    oStage.Num_PVs = NumPVPerStage
                    oPV = New cPV
                    goRosa.GetWaterImpurityDataXML(oPV.feed_stream, goConfigDB)
                    goRosa.GetWaterImpurityDataXML(oPV.Concentrate_Stream, goConfigDB)
                    goRosa.GetWaterImpurityDataXML(oPV.permeate_stream, goConfigDB)
                    oStage.PressureVessels.Add(oPV, "1")
                    oStage.PressureVessels(CStr(1)).ID = 1
                    oStage.PressureVessels(CStr(1)).PV_Name = CStr(oNode.SelectSingleNode("PV_Name").InnerText)
                    oStage.PressureVessels(CStr(1)).Num_Elements = CShort(oNode.SelectSingleNode("Num_Ele_In_PV").InnerText)
                    If oStage.PressureVessels(CStr(1)).Num_Elements = 0 Then
                        oStage.PressureVessels(CStr(1)).Num_Elements = 1
                    End If

                    For i = 1 To oStage.PressureVessels(CStr(1)).Num_Elements

                        oElement = New cElement
                        strProductName = CStr(oNode.SelectSingleNode("Ele_ProdName").InnerText)
                        oElement.ProdName = strProductName

                        ' A "[" after the first character splits the name: "AB[CD]" gives ProdName
                        ' "AB" and sBaseProduct "CD]"; a "[" at position 0 takes the Else branch.
                        If strProductName.IndexOf("[") > 0 Then

                            slashPosition = CShort(strProductName.IndexOf("["))
                            oElement.ProdName = strProductName.Substring(0, slashPosition)
                            oElement.sBaseProduct = strProductName.Substring(slashPosition + 1)
                            cState.bSpecialElementsFromFile = True
                            cState.bSpecialElements = True
                        Else
                            ' bSpecialElementsFromFile ends up reflecting the last element read,
                            ' while bSpecialElements is only ever set to True here.
                            cState.bSpecialElementsFromFile = False
                            oElement.ProdName = strProductName
                        End If
                        ' An empty product name falls back to the first product in goElementProd,
                        ' if there is one.
                        If oElement.ProdName = "" And goElementProd.Count > 0 Then
                            oElement.ProdName = goElementProd(1).RName
                        End If
                        oElement.Membrane.fouling_factor = CDbl(oNode.SelectSingleNode("Fouling_Factor").InnerText)
                        oElement.Membrane.MType = CStr(oNode.SelectSingleNode("M_Type").InnerText)

                        goRosa.GetWaterImpurityDataXML(oElement.feed_stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(oElement.Concentrate_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(oElement.permeate_stream, goConfigDB)
                        ' Only element 1 is loaded from product data: from clsAppDB when the name
                        ' starts with "*", otherwise from XML.
                        If i = 1 Then

                            If oElement.ProdName.StartsWith("*") Then
                                Call clsAppDB.AssignElementDataAccess(oElement)
                            Else
                                Call AssignElementDataXML(oElement)

                            End If

                            ' A positive pass fouling factor that differs from the element's
                            ' overrides the element; a pass factor of 0 leaves the element's own
                            ' value.
                            If objPass.fouling_factor > 0 And objPass.fouling_factor <> oElement.Membrane.fouling_factor Then
                                oElement.Membrane.fouling_factor = objPass.fouling_factor
                            Else
                                If objPass.fouling_factor > 0 Then
                                    objPass.fouling_factor = oElement.Membrane.fouling_factor
                                End If
                            End If

                        Else

                            ' Elements 2 onward are copied from element 1 of this vessel, which
                            ' was added on the first loop iteration.
                            CpElements("clsGetProject:GetPassStages", oStage.PressureVessels(CStr(1)).Elements(1), oElement, True)
                        End If
                        oStage.PressureVessels(CStr(1)).Elements.Add(oElement, CStr(i))

                    Next

                    goRosa.GetWaterImpurityDataXML(oStage.feed_stream, goConfigDB)
                    goRosa.GetWaterImpurityDataXML(oStage.Concentrate_Stream, goConfigDB)
                    goRosa.GetWaterImpurityDataXML(oStage.permeate_stream, goConfigDB)

                    ' The recirculation stream gets impurity data only when it has a flow.
                    If oStage.RecircleStream.Flow.Value > 0 Then
                        goRosa.GetWaterImpurityDataXML(oStage.RecircleStream, goConfigDB)
                    End If


                    ' Stages are keyed by their Stage_Num text, so AssignStreamUnit2Proj's lookups
                    ' by "1", "2", ... expect consecutive numbers from 1.
                    objPass.Stages.Add(oStage, CStr(oStage.ID))

                End If
            End If

        Next

        Exit Sub

L0:
        EH.LogError(Err, "clsGetProject:GetPassStages")

    End Sub
    ''' <summary>
    ''' Fills each impurity of one feed from the file by case position, the feed's Water_ID and the
    ''' impurity's component ID.
    ''' </summary>
    Private Sub GetFeedsConc(ByRef objWater As cWater, ByVal Proj_ID As Integer, ByVal Case_ID As Integer)
        On Error GoTo L0

        Dim iCounter As SHORT
        Dim oNode As XmlNode
        Dim oNodeList As XmlNodeList
        Dim objChem As cDesc
        Dim strXPath As String

        For iCounter = 1 To objWater.Impurities.Count
            ' For case 2, feed 1 and solute 5 the path is
            ' .../tblROSACases[2]/tblROSACaseFeed[Water_ID=1]/tblROSACaseFeedConc[Solute_ID=5]/Concentration.
            strXPath = "/dataroot/tblROSAProject/tblROSACases[" & Case_ID & "]/tblROSACaseFeed[Water_ID=" & CStr(objWater.FeedNum) _
                 & "]/tblROSACaseFeedConc[Solute_ID=" & CStr(objWater.Impurities(iCounter).Component.ID) & "]/Concentration"
            oNode = goProjectFile.SelectSingleNode(strXPath)

            ' A solute missing from the file gets 0, so impurities added to the list later still
            ' load.
            If oNode Is Nothing Then
                ' Handle new imput field without hiccup..
                objWater.Impurities(iCounter).Concentration.Value = 0
            Else

                If IsDBNull(oNode.InnerText) Then
                    objWater.Impurities(iCounter).Concentration.Value = 0

                Else
                    objWater.Impurities(iCounter).Concentration.Value = CDbl(oNode.InnerText)
                End If

            End If

        Next iCounter
        Exit Sub

L0:
        EH.LogError(Err, "clsGetProject:GetFeedsConc")
    End Sub
    ''' <summary>
    ''' Returns the RName of the first entry whose ID equals idx, or Nothing when there is no match
    ''' or the collection is Nothing.
    ''' </summary>
    Private Function GetDescName(ByRef o As colDesc, ByVal idx As Short) As String
        Dim i As Short
        If Not o Is Nothing Then
            For i = 1 To o.Count
                If o(i).ID = idx Then
                    GetDescName = CStr(o(i).RName)
                    Exit For
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns DefaultValue when the child node is absent or its text is empty, otherwise the
    ''' node's text as a string for the caller to convert.
    ''' </summary>
    Private Function GetOptionalValue(ByRef objNode As Xml.XmlNode, ByRef Name As String, ByRef DefaultValue As Object) As Object
        Dim oNode As Xml.XmlNode
        Dim y As Object
        oNode = objNode.SelectSingleNode(Name)
        If oNode Is Nothing OrElse oNode.InnerText = "" Then
            GetOptionalValue = DefaultValue
        Else

            y = oNode.InnerText
            If IsDBNull(y) And Not IsDBNull(DefaultValue) Then
                GetOptionalValue = DefaultValue
            Else

                GetOptionalValue = oNode.InnerText
            End If
        End If

    End Function
    ''' <summary>
    ''' Looks up a name case-insensitively and ignoring surrounding spaces, and returns its ID; an
    ''' unknown name is added with the highest existing ID plus 1, and a Nothing collection gives 0.
    ''' </summary>
    Private Function GetDescID(ByRef oEles As colDesc, ByVal DName As String) As Integer
        Dim i As SHORT
        Dim blfound As Boolean
        Dim iSolectedID As Integer
        Dim objChem As cDesc

        If oEles Is Nothing = False Then
            For i = 1 To oEles.Count
                If UCase(Trim(oEles(i).RName)) = UCase(Trim(DName)) Then
                    blfound = True
                    iSolectedID = oEles(i).ID
                    Exit For
                End If
            Next i
            If blfound = False Then

                ' For existing IDs 3, 7 and 5 the new entry gets ID 8 and is added with an empty
                ' key.
                objChem = oEles.Desc
                objChem.ID = GetMaxID(oEles) + 1
                objChem.RName = DName
                iSolectedID = objChem.ID
                oEles.Add(objChem, "")
            End If
            GetDescID = iSolectedID
        End If


    End Function
    ''' <summary>
    ''' Returns the largest ID, starting from 0, so an empty or Nothing collection, or one whose IDs
    ''' are all negative, gives 0.
    ''' </summary>
    Private Function GetMaxID(ByRef o As Object) As Integer
        Dim i As SHORT
        If Not o Is Nothing Then


            For i = 1 To o.Count
                If GetMaxID < o(i).ID Then
                    GetMaxID = o(i).ID
                End If
            Next
        End If

    End Function
    ''' <summary>
    ''' Pushes the feed water's units onto every stream and measured value in the case: the project
    ''' level, feeds, the system, and each pass, stage, vessel and element.
    ''' </summary>
    Public Sub AssignStreamUnit2Proj(ByRef oP As cROSAProjItem, ByRef oW As cWater)
        On Error GoTo L0
        Dim i, j, k As SHORT
        ' Dosing amounts follow the TDS unit, pump and exit pressures follow the pressure unit,
        ' and the pump set point follows the flow unit.
        oP.AcidAdded.Unit_Index = oW.TDS.Unit_Index
        oP.AcidAdded.Unit = oW.TDS.Unit

        AssignStreamUnit(oP.Fed_Adjusted, oW)
        AssignStreamUnit(oP.Fed_Rejected, oW)
        For i = 1 To oP.WaterFeeds.Count
            AssignStreamUnit(oP.WaterFeeds(i), oW)
        Next
        AssignStreamUnit(oP.RO_System.feed_stream, oW)
        AssignStreamUnit(oP.RO_System.permeate_stream, oW)
        AssignStreamUnit(oP.RO_System.Concentrate_Stream, oW)

        For i = 1 To oP.RO_System.Passes.Count
            AssignStreamUnit(oP.RO_System.Passes.Item(i).feed_stream, oW)
            AssignStreamUnit(oP.RO_System.Passes.Item(i).permeate_stream, oW)
            AssignStreamUnit(oP.RO_System.Passes.Item(i).Concentrate_Stream, oW)
            oP.RO_System.Passes.Item(i).SideFeed.Dosing_Amt.Unit_Index = oW.TDS.Unit_Index
            oP.RO_System.Passes.Item(i).SideFeed.Dosing_Amt.Unit = oW.TDS.Unit
            oP.RO_System.Passes.Item(i).Pump.Pressure.Unit_Index = oW.Pressure.Unit_Index
            oP.RO_System.Passes.Item(i).Pump.Pressure.Unit = oW.Pressure.Unit
            oP.RO_System.Passes.Item(i).ExitPressure.Unit_Index = oW.Pressure.Unit_Index
            oP.RO_System.Passes.Item(i).ExitPressure.Unit = oW.Pressure.Unit

            oP.RO_System.Passes.Item(i).Pump.Set_Point.Unit_Index = oW.Flow.Unit_Index
            oP.RO_System.Passes.Item(i).Pump.Set_Point.Unit = oW.Flow.Unit
            For j = 1 To oP.RO_System.Passes.Item(i).Stages.Count
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).BackPressure.Unit_Index = oW.Pressure.Unit_Index
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).BackPressure.Unit = oW.Pressure.Unit
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).BoosterPump.Pressure.Unit_Index = oW.Pressure.Unit_Index
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).BoosterPump.Pressure.Unit = oW.Pressure.Unit
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressDropInPlumbing.Unit_Index = oW.Pressure.Unit_Index
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressDropInPlumbing.Unit = oW.Pressure.Unit
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).RecircleStream.Flow.Unit_Index = oW.Flow.Unit_Index
                oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).RecircleStream.Flow.Unit = oW.Flow.Unit

                AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).feed_stream, oW)
                AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).permeate_stream, oW)
                AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).Concentrate_Stream, oW)

                ' Only vessel "1" is visited, matching GetPassStages, which creates one vessel per
                ' stage.
                AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).feed_stream, oW)
                AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).permeate_stream, oW)

                AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).Concentrate_Stream, oW)

                For k = 1 To oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).Elements.Count
                    AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).Elements(k).feed_stream, oW)
                    AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).Elements(k).permeate_stream, oW)

                    AssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(CStr(j)).PressureVessels.Item(CStr(1)).Elements(k).Concentrate_Stream, oW)

                Next

            Next

        Next




        Exit Sub
L0:
        EH.LogError(Err, "clsGetProject:AssignStreamUnit2Proj")
    End Sub
    ''' <summary>
    ''' Copies only unit indexes and unit text for flow, pressure, temperature and TDS; the target's
    ''' values are not converted.
    ''' </summary>
    Private Sub AssignStreamUnit(ByRef oTarget As cWater, ByRef oSrc As cWater)
        With oSrc


            oTarget.Flow.Unit_Index = .Flow.Unit_Index
            oTarget.Flow.Unit = .Flow.Unit
            oTarget.Pressure.Unit_Index = .Pressure.Unit_Index
            oTarget.Pressure.Unit = .Pressure.Unit
            oTarget.Temperature.Unit_Index = .Temperature.Unit_Index
            oTarget.Temperature.Unit = .Temperature.Unit

            oTarget.TDS.Unit_Index = .TDS.Unit_Index
            oTarget.TDS.Unit = .TDS.Unit
        End With

    End Sub

End Class
