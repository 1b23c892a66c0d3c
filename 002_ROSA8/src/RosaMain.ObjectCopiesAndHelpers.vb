' Copies stage, pressure-vessel, element, membrane, B-value, divergence and convergence objects
' field by field into existing target objects. It also renumbers feeds, computes a feed Langelier
' saturation index from shared globals, cuts text after a delimiter and loads a URL from a local
' XML file. The copy routines nest: CpStages calls CpPVs for one vessel, CpPVs calls CpElements
' for each element, CpElements calls CpMembrane, and CpMembrane calls priCpBVals. Every level
' passes its water streams to priCpWaters. Copy errors are logged through EH.LogError and the
' routine then ends without raising, so a target may be left partly filled. ScaleChangeTemp and
' CalculateLSI share their inputs and results only through module-level globals, so
' ScaleChangeTemp must set them before CalculateLSI runs.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports FarPoint.Win
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports System.IO

Partial Module RosaMain
    'Add for language switch
    Public Enum enumLanguage
        LANUAGE_ENGLISH = 1
        LANGUAGE_CHINESE = 2
    End Enum

    Public Enum ObjType
        ''' <summary>
        ''' OBJ_NOTHING is -1 so that 0 can stay a real object kind (OBJ_PASS).
        ''' </summary>
        OBJ_NOTHING = -1
        OBJ_PASS = 0
        OBJ_STAGE = 1
        OBJ_CONVERGE = 2
        OBJ_DIVERGE = 3
        OBJ_RECIRCLE = 4
        OBJ_PUMP = 5
        OBJ_PV = 6
        OBJ_ELE = 7
    End Enum

    ''' <summary>
    ''' Copies identity, pump, back-pressure and plumbing-drop settings and the flow units, then
    ''' builds exactly one vessel in the target from the source's first vessel; Num_PVs carries the
    ''' vessel count as a number only.
    ''' </summary>
    Private Sub CpStages(ByRef oSrc As cStage, ByRef oTarget As cStage)
        On Error GoTo ErrHandler

        Dim oPV As New cPV

        oTarget.BoosterPump.ID = oSrc.BoosterPump.ID
        oTarget.BackPressure.ID = oSrc.BackPressure.ID
        oTarget.RecircleFrom = oSrc.RecircleFrom
        oTarget.RecircleRatio = oSrc.RecircleRatio
        oTarget.ID = oSrc.ID
        oTarget.Stage_Name = oSrc.Stage_Name
        oTarget.BoosterPump.Efficiency = oSrc.BoosterPump.Efficiency
        oTarget.BoosterPump.Pressure.Value = oSrc.BoosterPump.Pressure.Value
        oTarget.BoosterPump.Pressure.Unit_Index = oSrc.BoosterPump.Pressure.Unit_Index
        oTarget.BoosterPump.Pressure.Unit = oSrc.BoosterPump.Pressure.Unit
        oTarget.BackPressure.Unit_Index = oSrc.BackPressure.Unit_Index
        oTarget.BackPressure.Unit = oSrc.BackPressure.Unit
        oTarget.BackPressure.CV = oSrc.BackPressure.CV
        oTarget.BackPressure.Value = oSrc.BackPressure.Value
        oTarget.PressDropInPlumbing.CV = oSrc.PressDropInPlumbing.CV
        oTarget.PressDropInPlumbing.Unit = oSrc.PressDropInPlumbing.Unit
        oTarget.PressDropInPlumbing.Unit_Index = oSrc.PressDropInPlumbing.Unit_Index
        oTarget.PressDropInPlumbing.Value = oSrc.PressDropInPlumbing.Value

        oTarget.bHybrid = oSrc.bHybrid
        ' Only the flow unit fields are set here; the rest of each stream is copied by the
        ' priCpWaters calls below.
        oTarget.Concentrate_Stream.Flow.Unit_Index = oSrc.Concentrate_Stream.Flow.Unit_Index
        oTarget.Concentrate_Stream.Flow.Unit = oSrc.Concentrate_Stream.Flow.Unit
        oTarget.permeate_stream.Flow.Unit_Index = oSrc.permeate_stream.Flow.Unit_Index
        oTarget.permeate_stream.Flow.Unit = oSrc.permeate_stream.Flow.Unit
        oTarget.feed_stream.Flow.Unit_Index = oSrc.feed_stream.Flow.Unit_Index
        oTarget.feed_stream.Flow.Unit = oSrc.feed_stream.Flow.Unit

        'copy
        oTarget.PressureVessels.Add(oPV, "1")
        ' Index 1 refers to the vessel just added only if the target's PressureVessels collection
        ' started empty.
        CpPVs(oSrc.PressureVessels(1), oTarget.PressureVessels(1))
        oTarget.Num_PVs = oSrc.Num_PVs

        ' Streams are copied after the vessel; priCpWaters leaves a stream alone when the target's
        ' stream is Nothing.
        priCpWaters(oSrc.RecircleStream, oTarget.RecircleStream)
        priCpWaters(oSrc.Concentrate_Stream, oTarget.Concentrate_Stream)
        priCpWaters(oSrc.feed_stream, oTarget.feed_stream)
        priCpWaters(oSrc.permeate_stream, oTarget.permeate_stream)

        Exit Sub

ErrHandler:
        EH.LogError(Err, "modRosaMain:priCpStages")

    End Sub

    ''' <summary>
    ''' Copies identity and layout, then rebuilds the element list position by position.
    ''' blnCpWater=False skips only this vessel's own three streams.
    ''' </summary>
    Public Sub CpPVs(ByRef oSrc As cPV, ByRef oTarget As cPV, Optional ByVal blnCpWater As Boolean = True)
        On Error GoTo ErrHandler

        Dim i As Short
        Dim oElement As cElement

        oTarget.Control_ID = oSrc.Control_ID
        oTarget.Coordinate = oSrc.Coordinate
        oTarget.ID = oSrc.ID
        oTarget.pos = oSrc.pos
        oTarget.PV_Name = oSrc.PV_Name

        ' New elements are appended with keys "1".."n", and Elements(i) then reads the i-th item,
        ' so the copy lines up with the source only when the target starts with no elements.
        For i = 1 To oSrc.Elements.Count
            oElement = New cElement
            oTarget.Elements.Add(oElement, CStr(i))
            ' blnCpWater is not passed on, so element streams are always copied even when the
            ' vessel's streams are skipped.
            CpElements("CpPVs", oSrc.Elements(i), oTarget.Elements(i))
        Next

        If blnCpWater Then
            priCpWaters(oSrc.Concentrate_Stream, oTarget.Concentrate_Stream)
            priCpWaters(oSrc.feed_stream, oTarget.feed_stream)
            priCpWaters(oSrc.permeate_stream, oTarget.permeate_stream)
        End If

        Exit Sub

ErrHandler:
        EH.LogError(Err, "modRosaMain:CpPVs")
    End Sub

    ''' <summary>
    ''' Copies every element attribute into an existing target, including its membrane through
    ''' CpMembrane and, unless blnCpWater is False, its three streams.
    ''' </summary>
    Sub CpElements(ByVal sFrom As String, ByRef oSrc As cElement, ByRef oTarget As cElement, Optional ByVal blnCpWater As Boolean = True)
        On Error GoTo ErrHandler

        oTarget.brineThickness.Value = oSrc.brineThickness.Value
        oTarget.brineThickness.Unit_Index = oSrc.brineThickness.Unit_Index
        oTarget.ByPassFlowFactor = oSrc.ByPassFlowFactor
        oTarget.Control_ID = oSrc.Control_ID
        ' Coordinate and pos are copied member by member into the target's own objects, unlike
        ' CpPVs, which assigns them whole.
        oTarget.Coordinate.Height = oSrc.Coordinate.Height
        oTarget.Coordinate.Left_Renamed = oSrc.Coordinate.Left_Renamed
        oTarget.Coordinate.Top = oSrc.Coordinate.Top
        oTarget.Coordinate.Width = oSrc.Coordinate.Width
        oTarget.pos.Height = oSrc.pos.Height
        oTarget.pos.Left_Renamed = oSrc.pos.Left_Renamed
        oTarget.pos.Top = oSrc.pos.Top
        oTarget.pos.Width = oSrc.pos.Width
        oTarget.Diff_Pressure_Coefficient = oSrc.Diff_Pressure_Coefficient
        oTarget.Diff_Pressure_Exponent = oSrc.Diff_Pressure_Exponent
        ' Quantities here copy Value and Unit_Index only; their Unit text and CV fields are left
        ' as they were in the target.
        oTarget.Effective_Surface_Area.Value = oSrc.Effective_Surface_Area.Value
        oTarget.Effective_Surface_Area.Unit_Index = oSrc.Effective_Surface_Area.Unit_Index
        oTarget.Ele_Type = oSrc.Ele_Type
        oTarget.Hydraulic_Diameter.Value = oSrc.Hydraulic_Diameter.Value
        oTarget.Hydraulic_Diameter.Unit_Index = oSrc.Hydraulic_Diameter.Unit_Index
        oTarget.ID = oSrc.ID
        oTarget.Leaf_Length.Value = oSrc.Leaf_Length.Value
        oTarget.Leaf_Length.Unit_Index = oSrc.Leaf_Length.Unit_Index
        oTarget.pathLength.Value = oSrc.pathLength.Value
        oTarget.pathLength.Unit_Index = oSrc.pathLength.Unit_Index
        oTarget.PolarizationCoefficient = oSrc.PolarizationCoefficient
        oTarget.PolarizationExponent = oSrc.PolarizationExponent
        CpMembrane(oSrc.Membrane, oTarget.Membrane)
        oTarget.PressDropCoefficient = oSrc.PressDropCoefficient
        oTarget.PressDropExponent = oSrc.PressDropExponent
        oTarget.pressure_limit.Value = oSrc.pressure_limit.Value
        oTarget.pressure_limit.Unit_Index = oSrc.pressure_limit.Unit_Index
        oTarget.ProdName = oSrc.ProdName
        oTarget.sBaseProduct = oSrc.sBaseProduct
        oTarget.AdapterID = oSrc.AdapterID
        oTarget.AdapterLength = oSrc.AdapterLength
        oTarget.AvgLengthFactor = oSrc.AvgLengthFactor
        oTarget.PWTID = oSrc.PWTID
        oTarget.PWTLength = oSrc.PWTLength
        oTarget.InterConnID = oSrc.InterConnID
        oTarget.InterConnLength = oSrc.InterConnLength
        oTarget.PermOutletID = oSrc.PermOutletID

        If blnCpWater Then
            priCpWaters(oSrc.Concentrate_Stream, oTarget.Concentrate_Stream)
            priCpWaters(oSrc.feed_stream, oTarget.feed_stream)
            priCpWaters(oSrc.permeate_stream, oTarget.permeate_stream)
        End If

        Exit Sub

ErrHandler:
        EH.LogError(Err, "modRosaMain:CpElements")
    End Sub

    ''' <summary>
    ''' Copies the membrane's scalar coefficients, then replaces its three B-value collections
    ''' wholesale.
    ''' </summary>
    Public Sub CpMembrane(ByRef oSrc As cMembrane, ByRef oTarget As cMembrane)
        On Error GoTo ErrHandler

        oTarget.A_value.Value = oSrc.A_value.Value
        oTarget.A_value.Unit_Index = oSrc.A_value.Unit_Index
        oTarget.CaIndex = oSrc.CaIndex
        oTarget.fouling_factor = oSrc.fouling_factor
        oTarget.ID = oSrc.ID
        oTarget.initial_performance_factor = oSrc.initial_performance_factor
        oTarget.leakage_factor = oSrc.leakage_factor
        oTarget.MgIndex = oSrc.MgIndex
        oTarget.MType = oSrc.MType
        oTarget.MTypeCode = oSrc.MTypeCode
        oTarget.NaIndex = oSrc.NaIndex
        oTarget.dPercentPolySulfoneSolids = oSrc.dPercentPolySulfoneSolids
        oTarget.pressure_limit = oSrc.pressure_limit
        oTarget.A_TCF_Factor_Lo = oSrc.A_TCF_Factor_Lo
        oTarget.A_TCF_Factor_Hi = oSrc.A_TCF_Factor_Hi
        oTarget.B_TCF_Factor_Lo = oSrc.B_TCF_Factor_Lo
        oTarget.B_TCF_Factor_Hi = oSrc.B_TCF_Factor_Hi
        oTarget.BVal_pH_CO_A = oSrc.BVal_pH_CO_A
        oTarget.BVal_pH_CO_B = oSrc.BVal_pH_CO_B
        oTarget.BVal_pH_CO_C = oSrc.BVal_pH_CO_C
        oTarget.BVal_pH_CO_D = oSrc.BVal_pH_CO_D
        oTarget.BVal_pH_CO_E = oSrc.BVal_pH_CO_E
        oTarget.BVal_pH_CO_F = oSrc.BVal_pH_CO_F
        oTarget.BVal_pH_CO_G = oSrc.BVal_pH_CO_G
        oTarget.BVal_pH_CO_CalcType = oSrc.BVal_pH_CO_CalcType

        ' Each collection is cleared and rebuilt, so B-values already in the target do not survive
        ' the copy.
        priCpBVals(oSrc.B_value_Ca_stream, oTarget.B_value_Ca_stream)
        priCpBVals(oSrc.B_value_Mg_stream, oTarget.B_value_Mg_stream)
        priCpBVals(oSrc.B_value_Na_stream, oTarget.B_value_Na_stream)

        Exit Sub

ErrHandler:
        EH.LogError(Err, "modRosaMain:CpMembrane")
    End Sub

    ''' <summary>
    ''' Empties the target, then fills it with new cBValue objects keyed "1".."n", so the target
    ''' holds its own objects rather than references to the source's items.
    ''' </summary>
    Private Sub priCpBVals(ByRef oSrc As colBValues, ByRef oTarget As colBValues)
        On Error GoTo ErrHandler

        Dim i As Short
        Dim oBV As cBValue

        ' Removal runs from last to first so that removing an item does not shift the ones still
        ' to go. With 3 items, a forward loop removes item 1, which moves old item 2 to index 1,
        ' and index 3 no longer exists by the third pass.
        For i = oTarget.Count To 1 Step -1
            oTarget.Remove(i)
        Next

        For i = 1 To oSrc.Count
            ' A fresh object is made on each pass; reusing one would make every key point at the
            ' same B-value.
            oBV = New cBValue
            oBV.ID = oSrc.Item(i).ID
            oBV.Qty.Value = oSrc.Item(i).Qty.Value
            oBV.Qty.Unit_Index = oSrc.Item(i).Qty.Unit_Index
            oBV.Component.C_Name = oSrc.Item(i).Component.C_Name
            oBV.Component.Charge = oSrc.Item(i).Component.Charge
            oBV.Component.DiffusionCnst = oSrc.Item(i).Component.DiffusionCnst
            oBV.Component.ID = oSrc.Item(i).Component.ID
            oBV.Component.Short_Name = oSrc.Item(i).Component.Short_Name
            oBV.Component.WM.Value = oSrc.Item(i).Component.WM.Value
            oBV.Component.WM.Unit_Index = oSrc.Item(i).Component.WM.Unit_Index
            oBV.Component.WM.CV = oSrc.Item(i).Component.WM.CV
            oTarget.Add(oBV, CStr(i))
        Next


        Exit Sub

ErrHandler:
        EH.LogError(Err, "modRosaMain:priCpBVals")

    End Sub

    ''' <summary>
    ''' Copies a split point: its one feed source, its two outlet destinations (index and type each)
    ''' and the three matching streams.
    ''' </summary>
    Private Sub priCpDivergence(ByRef oSrc As cDivergence, ByRef oTarget As cDivergence)
        On Error GoTo ErrHandler

        oTarget.Control_ID = oSrc.Control_ID
        oTarget.Coordinate = oSrc.Coordinate
        oTarget.Feed_source_Idx = oSrc.Feed_source_Idx
        oTarget.Feed_source_type = oSrc.Feed_source_type
        oTarget.ID = oSrc.ID
        oTarget.pos = oSrc.pos
        oTarget.Out1_Destination_Idx = oSrc.Out1_Destination_Idx
        oTarget.Out1_Destination_type = oSrc.Out1_Destination_type
        oTarget.Out2_Destination_Idx = oSrc.Out2_Destination_Idx
        oTarget.Out2_Destination_type = oSrc.Out2_Destination_type

        priCpWaters(oSrc.feed_stream, oTarget.feed_stream)
        priCpWaters(oSrc.Out1_Stream, oTarget.Out1_Stream)
        priCpWaters(oSrc.Out2_Stream, oTarget.Out2_Stream)

        Exit Sub

ErrHandler:
        EH.LogError(Err, "modRosaMain:priCpDivergence")
    End Sub

    ''' <summary>
    ''' Copies a merge point: its two feed sources, its one outlet destination and the three
    ''' matching streams.
    ''' </summary>
    Private Sub priCpConvergence(ByRef oSrc As cConvergence, ByRef oTarget As cConvergence)
        On Error GoTo ErrHandler

        oTarget.Control_ID = oSrc.Control_ID
        oTarget.Coordinate.Left_Renamed = oSrc.Coordinate.Left_Renamed
        oTarget.Coordinate.Top = oSrc.Coordinate.Top
        oTarget.Coordinate.Height = oSrc.Coordinate.Height
        oTarget.Coordinate.Width = oSrc.Coordinate.Width
        oTarget.Feed1_source_Idx = oSrc.Feed1_source_Idx
        oTarget.Feed1_source_type = oSrc.Feed1_source_type
        oTarget.Feed2_source_Idx = oSrc.Feed2_source_Idx
        oTarget.Feed2_source_type = oSrc.Feed2_source_type
        oTarget.ID = oSrc.ID
        oTarget.pos.Left_Renamed = oSrc.pos.Left_Renamed
        oTarget.pos.Height = oSrc.pos.Height
        oTarget.pos.Top = oSrc.pos.Top
        oTarget.pos.Width = oSrc.pos.Width
        oTarget.Out_Destination_Idx = oSrc.Out_Destination_Idx
        oTarget.Out_Destination_type = oSrc.Out_Destination_type

        priCpWaters(oSrc.Feed1_Stream, oTarget.Feed1_Stream)
        priCpWaters(oSrc.Feed2_Stream, oTarget.Feed2_Stream)
        priCpWaters(oSrc.Out_Stream, oTarget.Out_Stream)

        Exit Sub
ErrHandler:
        EH.LogError(Err, "modRosaMain:priCpConvergence")
    End Sub

    ''' <summary>
    ''' Only a Nothing target is checked; the source goes to CpWaterData unchecked.
    ''' </summary>
    Private Sub priCpWaters(ByRef oSrc As cWater, ByRef oTarget As cWater)
        ' Copies Water data from one object to another

        If oTarget Is Nothing Then Exit Sub

        ' A temporary project item exists only so its instance method CpWaterData can be called.
        Dim P As New cROSAProjItem
        P.CpWaterData(oSrc, oTarget, False)
    End Sub

    ''' <summary>
    ''' Lowers by one each FeedNum above intCurNum to close the gap left at that number, e.g.
    ''' numbers 1,2,4,5 with intCurNum 3 become 1,2,3,4. A feed equal to intCurNum is not changed,
    ''' and intCurNum itself is not modified.
    ''' </summary>
    Public Sub ResetFeedNum(ByRef oP As cROSAProjItem, ByRef intCurNum As Short)
        Dim i As Short

        For i = 1 To oP.WaterFeeds.Count
            If oP.WaterFeeds.Item(i).FeedNum > intCurNum Then
                oP.WaterFeeds.Item(i).FeedNum = oP.WaterFeeds.Item(i).FeedNum - 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Sets gvarTcf and gsngITVal from gvarFeedtemp in °C, copies the feed values into the working
    ''' globals, runs CalculateLSI and stores its result as both the feed and the adjusted LSI.
    ''' </summary>
    Public Sub ScaleChangeTemp()
        'calculates a new LSI for feed after temperature or back pressure 'chnaged
        Dim strTmp As Object
        strTmp = 3020


        ' 298 and +273 convert to kelvin, so at exactly 25 °C the bracket is 0 and gvarTcf is 1.
        ' The constant 3020 applies up to 25 °C, and the factor is recomputed with 2640 above
        ' that.
        gvarTcf = Math.Exp(strTmp * (1 / 298 - 1 / (gvarFeedtemp + 273.0#)))
        If gvarFeedtemp > 25 Then
            strTmp = 2640
            gvarTcf = Math.Exp(strTmp * (1 / 298 - 1 / (gvarFeedtemp + 273.0#)))
        End If

        Dim gvarFtempF As Object
        ' The piecewise fit below works in °F, with breaks at 95 °F (35 °C) and 155 °F. At 95 °F
        ' the first branch gives 2.75 - 0.0925*(9.35 - 1.856) ≈ 2.057, and the second branch
        ' starts at 2.07, so the pieces nearly meet.
        gvarFtempF = 1.8 * gvarFeedtemp + 32
        If gvarFtempF <= 95 Then
            gsngITVal = 2.75 - 0.0925 * ((0.17 * (gvarFtempF - 40)) - (0.00025! * ((gvarFtempF * gvarFtempF) - 1600)))
        ElseIf gvarFtempF <= 155 Then
            gsngITVal = 2.07 - 0.0925 * ((0.153 * (gvarFtempF - 95)) - (0.0002275 * ((gvarFtempF * gvarFtempF) - 9025)))
        Else
            gsngITVal = 1.556 - 0.0925 * ((0.16 * (gvarFtempF - 155)) - (0.00025! * ((gvarFtempF * gvarFtempF) - 24025)))

        End If
        ' CalculateLSI reads only these working globals and gsngITVal, so all of them must be set
        ' before it is called.
        gvarBic = gvarBicFeed
        gvarCa = gvarCaFeed
        gvarPhr = gvarPHfeed
        gvarTDSs = gvarTDSSum
        CalculateLSI()
        gvarLSIFeed = gvarLsi
        gvarLSIAdj = gvarLSIFeed
    End Sub

    ''' <summary>
    ''' Works out gvarUC from gsngITVal plus a TDS term that changes form at 10, 55 and 1720;
    ''' Log(x)/Log(10) is log10. For TDS 1000, log10 is 3 and UC = IT - 0.374 + 0.324 = IT - 0.05.
    ''' </summary>
    Public Sub CalculateLSI()
        If gvarTDSs <= 10 Then
            gvarUC = gsngITVal - 0.22
        ElseIf gvarTDSs < 55 Then
            gvarUC = gsngITVal - 0.272 + 0.05 * (Math.Log(gvarTDSs) / Math.Log(10.0#))
        ElseIf gvarTDSs < 1720 Then
            gvarUC = gsngITVal - 0.374 + 0.108 * (Math.Log(gvarTDSs) / Math.Log(10.0#))
        Else
            gvarUC = gsngITVal - 0.183 + 0.05 * (Math.Log(gvarTDSs) / Math.Log(10.0#))

        End If
        ' Phs is written as shared state. A Ca or bicarbonate value of 0 makes Math.Log return
        ' negative infinity, and a negative one gives NaN, and either result flows into gvarLsi.
        Phs = gvarUC - Math.Log((gvarCa) / (40000.0!)) / Math.Log(10.0#) - Math.Log((gvarBic) / (61000.0!)) / Math.Log(10.0#)
        gvarLsi = gvarPhr - Phs
    End Sub

    '-----------------------------------------------------------
    'Purpose:Returns the text after delimiter. It returns the
    '        text to the right of the first instance of the
    '        delimiter in a string.
    'Inputs: strSource as string, the string to search
    '        strDelimiter as string, the delimiter to search for
    'Notes:  If strDelimiter is not contained in strSource,
    '        then the function returns strSource
    '-----------------------------------------------------------
    Public Function TextAfterDelimiter(ByVal strSource As String, ByVal strDelimiter As String) As String

        'Define local variables
        Dim nDelimiterStart As Short
        Dim sTemp As String

        'Init
        sTemp = ""

        'Parse string and set function value
        If strSource > "" Then
            ' InStr is 1-based, so "Stage: 2" with ":" finds 6, Mid starts at 7 and Trim turns "
            ' 2" into "2". An empty delimiter makes InStr return 1, which gives back the whole
            ' source trimmed. When the delimiter is not found the source comes back untrimmed, and
            ' an empty source gives "".
            nDelimiterStart = InStr(1, strSource, strDelimiter)
            If nDelimiterStart = 0 Then
                'Delimiter not found
                sTemp = strSource
            Else
                'Delimiter found
                sTemp = Trim(Mid(strSource, nDelimiterStart + Len(strDelimiter)))
            End If
        End If

        'Return value
        TextAfterDelimiter = sTemp

    End Function
    ''' <summary>
    ''' Reads the Products URL into cState.sZentaVikURL from urls.xml in the application's startup
    ''' folder.
    ''' </summary>
    Private Sub GetURL()
        Dim UrlFile As String
        UrlFile = System.Windows.Forms.Application.StartupPath + "\urls.xml"
        Dim m_ZentaVik As New XmlDocument
        ' With XmlResolver set to Nothing, Load does not fetch external entities or DTDs that the
        ' file refers to.
        m_ZentaVik.XmlResolver = Nothing
        ' From here on, a load failure or missing node is shown in a message box and sZentaVikURL
        ' keeps its previous value.
        On Error GoTo ErrHandler
        ' If urls.xml is absent next to the executable, sZentaVikURL keeps its current value.
        If File.Exists(UrlFile) Then
            m_ZentaVik.Load(UrlFile)
            ' When /URLS/Products is missing, SelectSingleNode returns Nothing and reading
            ' InnerText raises an error, which is handled by ErrHandler.
            cState.sZentaVikURL = m_ZentaVik.SelectSingleNode("/URLS/Products").InnerText
        End If
        Exit Sub
ErrHandler:
        MsgBox(Err.Description)
    End Sub
End Module
