' Converts an in-memory cROSASys model into the system.xml document read by the runtime engine,
' and copies the engine's results document back into the same objects. FillSystemXML first writes
' solute, element-construction and membrane definitions. It then fills a new StreamMap with every
' flow connection, so that object stream IDs joined by a connection share one engine stream
' number, and writes the stream, feed, convergence, divergence, pH-adjust and stage elements using
' those numbers. LoadResultsXML must get that same StreamMap, because it copies each result stream
' back to every object stream merged into it. Stage and pH-adjust results are routed back by
' parsing the id strings FillSystemXML wrote.
Option Strict Off
Option Explicit On
Imports System.Xml

Friend Module ROSAruntime

    ' This module provides the functions for generating the system.xml file and for loading
    ' results from the runtime engines. System.xml is created here from the in-memory data,
    ' and results are loaded back into memory from the results.xml document.
    '
    Public Const SYSTEM_PERMEATE_OUTPUT As Short = 101
    ''' <summary>
    ''' Source and destination type codes held in the Feed_source_type, _Destination_type and
    ''' _Target_Type fields. FindSystemStream and FindPassStream switch on these values to turn a
    ''' code plus an index into a stream ID.
    ''' </summary>
    Public Const SYSTEM_CONCENTRATE_OUTPUT As Short = 102
    Public Const PASS_PERMEATE_OUTPUT As Short = 111
    Public Const PASS_CONCENTRATE_OUTPUT As Short = 121
    ''' <summary>
    ''' The STAGE_* codes are resolved only by FindPassStream. FindSystemStream has no case for them
    ''' and returns 0.
    ''' </summary>
    Public Const STAGE_FEED As Short = 200
    Public Const STAGE_PERMEATE_OUTPUT As Short = 201
    Public Const STAGE_CONCENTRATE_OUTPUT As Short = 202
    ''' <summary>
    ''' PASS_FEED is resolved by both finders. TANK_FEED is resolved only by FindSystemStream, which
    ''' maps it to the system feed key -1.
    ''' </summary>
    Public Const PASS_FEED As Short = 211
    Public Const TANK_FEED As Short = 212
    ''' <summary>
    ''' The convergence and divergence codes index into the Convergences or Divergences collection
    ''' of the system or of the pass, depending on which finder resolves them.
    ''' </summary>
    Public Const CONVERGENCE_FEED1 As Short = 300
    Public Const CONVERGENCE_FEED2 As Short = 301
    Public Const CONVERGENCE_OUTPUT As Short = 302
    Public Const DIVERGENCE_FEED As Short = 400
    Public Const DIVERGENCE_OUTPUT1 As Short = 401
    Public Const DIVERGENCE_OUTPUT2 As Short = 402
    ''' <summary>
    ''' PASS_PERMEATE_SPLIT ignores the index and always resolves to the permeate of stage "1".
    ''' FindSystemStream uses pass 1 for this code, and FindPassStream uses the pass it is given.
    ''' </summary>
    Public Const PASS_PERMEATE_SPLIT As Short = 127

    Private nCount As Short

    ' Generate system.xml
    Public Sub FillSystemXML(ByRef oROSASys As cROSASys, ByRef oSystem As Xml.XmlDocument, ByRef Smap As StreamMap)
        ' Writes the whole system element in a fixed order: solutes, element types, membranes,
        ' streams, system feed and outlets, system units, then each pass. Smap is replaced by a
        ' fresh StreamMap, which LoadResultsXML needs later. eSys is attached to oSystem only at
        ' the very end, so an error that jumps to EH leaves oSystem without a system element. As a
        ' side effect, the model's feed temperature is overwritten with cState.dRunTempC.
        On Error GoTo EH

        Dim eSys As Xml.XmlElement
        Dim E As Xml.XmlElement
        Dim e1 As Xml.XmlElement
        Dim e2 As Xml.XmlElement

        eSys = oSystem.CreateElement("system")
        eSys.SetAttribute("Name", oROSASys.SName)
        ' The iteration limit passed to the engine is fixed at 100 and is not taken from the
        ' model.
        eSys.SetAttribute("MaxIterations", "100")

        ' add solute vector definitions
        e1 = oSystem.CreateElement("soluteVector")
        ' One solute entry is written per impurity of the system feed. The system feed
        ' concentrations later in this routine iterate the same collection, so both lists come out
        ' in the same order.
        Dim sol As cSolute
        For Each sol In oROSASys.feed_stream.Impurities
            E = oSystem.CreateElement("solute")
            E.SetAttribute("name", sol.Component.Short_Name)
            E.SetAttribute("ionicCharge", CStr(sol.Component.Charge))
            ' Str always uses a period as the decimal separator and puts a leading space before
            ' non-negative numbers. Numbers written this way are therefore culture-independent,
            ' but they carry that space, as in " 58.4".
            E.SetAttribute("molecularWeight", Str(sol.Component.WM.Value))
            E.SetAttribute("diffusionConstant", Str(sol.Component.DiffusionCnst))
            e1.AppendChild(E)
        Next
        eSys.AppendChild(e1)

        ' sTypeList and sMembList are comma-wrapped lists of keys already written, so each element
        ' type and each membrane is defined only once. For example, after types T1 and T2 the list
        ' is ",T1,,T2,", and a later T1 element is skipped because InStr finds ",T1,".
        Dim thisElem As cElement
        Dim thisStg As cStage
        Dim thisPass As cSystemPass
        Dim sTypeList As String, eleType As String
        Dim sMembList As String, newMemb As String
        sTypeList = ""
        sMembList = ""
        For Each thisPass In oROSASys.Passes
            For Each thisStg In thisPass.Stages
                ' Only pressure vessel "1" of each stage is scanned. The stage loop below also
                ' describes the vessel through item "1", so only types and membranes used there
                ' need definitions.
                For Each thisElem In thisStg.PressureVessels.Item("1").Elements
                    eleType = "," & thisElem.Ele_Type & ","
                    If InStr(sTypeList, eleType) = 0 Then
                        e1 = oSystem.CreateElement("elementConstruction")
                        e1.SetAttribute("name", thisElem.Ele_Type)

                        E = oSystem.CreateElement("effectiveSurfaceArea")     ' m^2
                        E.InnerText = Str(thisElem.Effective_Surface_Area.Value)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("hydraulicDiameter")        ' mm
                        E.InnerText = Str(thisElem.Hydraulic_Diameter.Value)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("brineThickness")           ' mm
                        E.InnerText = Str(thisElem.brineThickness.Value)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("leafLength")               ' mm
                        E.InnerText = Str(thisElem.Leaf_Length.Value)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("pathLength")               ' mm
                        E.InnerText = Str(thisElem.pathLength.Value)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("pressureDropCoefficient")
                        E.InnerText = Str(thisElem.PressDropCoefficient)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("pressureDropExponent")
                        E.InnerText = Str(thisElem.PressDropExponent)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("polarizationCoefficient")
                        E.InnerText = Str(thisElem.PolarizationCoefficient)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("polarizationExponent")
                        E.InnerText = Str(thisElem.PolarizationExponent)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("bypassFlowFactor")
                        E.InnerText = Str(thisElem.ByPassFlowFactor)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("PWTID")                            ' in
                        E.InnerText = Str(thisElem.PWTID)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("PWTLength")                        ' in
                        E.InnerText = Str(thisElem.PWTLength)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("interConnID")                      ' in
                        E.InnerText = Str(thisElem.InterConnID)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("interConnLength")                  ' in
                        E.InnerText = Str(thisElem.InterConnLength)
                        e1.AppendChild(E)
                        ' Sysem.xml only foresees one Adapter parameter for all the elements (so it is possible to use different types of
                        ' Adapter for different type of elements in the PV). This is a limitation.
                        ' ROSA forces the same type of Adapter for all the elements within the PV. ROSA takes the Adapter ID from the
                        ' back of the elements (max #) because the last Adapter in the row (for each PV) is the Adapter relevant for the
                        ' model
                        E = oSystem.CreateElement("adapterID")
                        E.InnerText = Str(thisElem.AdapterID)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("adapterLength")                    ' in
                        E.InnerText = Str(thisElem.AdapterLength)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("permOutletID")                     ' in
                        E.InnerText = Str(thisElem.PermOutletID)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("avgLengthFactor")
                        ' When EnablePWTdP is off, the element's AvgLengthFactor is not sent and 0
                        ' is written in its place.
                        If oROSASys.EnablePWTdP Then
                            E.InnerText = Str(thisElem.AvgLengthFactor)
                        Else
                            E.InnerText = Str(0.0)
                        End If
                        e1.AppendChild(E)

                        eSys.AppendChild(e1)

                        sTypeList = sTypeList & eleType
                    End If

                    ' The membrane key joins the type code with the fouling factor, so one
                    ' membrane type used with two fouling factors gets two membrane definitions.
                    ' For code M1 and factor 1 the key is "M1 -ff: 1", where the space comes from
                    ' Str. The element entry near the end of this routine rebuilds the same
                    ' string, and the two must stay identical for the reference to match.
                    newMemb = thisElem.Membrane.MTypeCode & " -ff:" & Str(thisElem.Membrane.fouling_factor)
                    eleType = "," & newMemb & ","
                    If InStr(sMembList, eleType) = 0 Then
                        ' build the membrane XML
                        e1 = oSystem.CreateElement("membrane")
                        e1.SetAttribute("name", newMemb)
                        E = oSystem.CreateElement("initialPerformanceFactor")
                        E.InnerText = Str(thisElem.Membrane.initial_performance_factor)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Avalue")
                        E.InnerText = Str(thisElem.Membrane.A_value.Value)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("foulingFactor")
                        E.InnerText = Str(thisElem.Membrane.fouling_factor)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("leakageFactor")
                        E.InnerText = Str(thisElem.Membrane.leakage_factor)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("percentPolysulfoneSolids")
                        E.InnerText = Str(thisElem.Membrane.dPercentPolySulfoneSolids)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("A_TCF_Factor_Lo")
                        E.InnerText = Str(thisElem.Membrane.A_TCF_Factor_Lo)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("A_TCF_Factor_Hi")
                        E.InnerText = Str(thisElem.Membrane.A_TCF_Factor_Hi)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("B_TCF_Factor_Lo")
                        E.InnerText = Str(thisElem.Membrane.B_TCF_Factor_Lo)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("B_TCF_Factor_Hi")
                        E.InnerText = Str(thisElem.Membrane.B_TCF_Factor_Hi)
                        e1.AppendChild(E)

                        ' The B values are written as three groups, from B_value_Na_stream,
                        ' B_value_Mg_stream and B_value_Ca_stream. Each group gets one Bvalue
                        ' child per entry, holding the component short name and its quantity.
                        E = oSystem.CreateElement("BforNa")
                        Dim bval As cBValue
                        For Each bval In thisElem.Membrane.B_value_Na_stream
                            e2 = oSystem.CreateElement("Bvalue")
                            e2.SetAttribute("name", bval.Component.Short_Name)
                            e2.SetAttribute("value", Str(bval.Qty.Value))
                            E.AppendChild(e2)
                        Next
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("BforMg")
                        For Each bval In thisElem.Membrane.B_value_Mg_stream
                            e2 = oSystem.CreateElement("Bvalue")
                            e2.SetAttribute("name", bval.Component.Short_Name)
                            e2.SetAttribute("value", Str(bval.Qty.Value))
                            E.AppendChild(e2)
                        Next
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("BforCa")
                        For Each bval In thisElem.Membrane.B_value_Ca_stream
                            e2 = oSystem.CreateElement("Bvalue")
                            e2.SetAttribute("name", bval.Component.Short_Name)
                            e2.SetAttribute("value", Str(bval.Qty.Value))
                            E.AppendChild(e2)
                        Next
                        e1.AppendChild(E)

                        'Ca, Mg, Sr and "Other cations with B above 10" values for pH > 7.5
                        E = oSystem.CreateElement("Bval_pH_CO_A")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_A)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_B")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_B)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_C")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_C)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_D")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_D)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_E")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_E)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_F")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_F)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_G")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_G)
                        e1.AppendChild(E)

                        E = oSystem.CreateElement("Bval_pH_CO_CalcType")
                        E.InnerText = Str(thisElem.Membrane.BVal_pH_CO_CalcType)
                        e1.AppendChild(E)

                        eSys.AppendChild(e1)

                        ' The key is recorded only after the complete membrane element has been
                        ' appended. An error part-way through jumps to EH, so the key is never
                        ' recorded for an incomplete definition.
                        sMembList = sMembList & eleType
                    End If
                Next
            Next
        Next

        ' generate stream maps here - needed for splits
        Smap = New StreamMap
        ' Each AddFlow call pairs the stream feeding a connection with the stream it flows into.
        ' An upstream source is listed first and the unit's own output stream is listed first. The
        ' last argument is a caller tag. All connections must be registered here, before the
        ' stream list below reads Smap.MaxID, StreamList and MapID.
        Dim iA As Short, iB As Short
        Dim conv As cConvergence, div As cDivergence
        For Each conv In oROSASys.Convergences
            ' For a type code it does not handle, FindSystemStream returns 0, so such a connection
            ' is registered against stream 0.
            iA = FindSystemStream(oROSASys, conv.Feed1_source_Idx, conv.Feed1_source_type)
            Call Smap.AddFlow(iA, conv.Feed1_Stream.ID, "modRosaRuntime:FillSystemXML")
            iA = FindSystemStream(oROSASys, conv.Feed2_source_Idx, conv.Feed2_source_type)
            Call Smap.AddFlow(iA, conv.Feed2_Stream.ID, "modRosaRuntime:FillSystemXML")
            iA = FindSystemStream(oROSASys, conv.Out_Destination_Idx, conv.Out_Destination_type)
            Call Smap.AddFlow(conv.Out_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
        Next
        For Each div In oROSASys.Divergences
            iA = FindSystemStream(oROSASys, div.Feed_source_Idx, div.Feed_source_type)
            Call Smap.AddFlow(iA, div.feed_stream.ID, "modRosaRuntime:FillSystemXML")
            iA = FindSystemStream(oROSASys, div.Out1_Destination_Idx, div.Out1_Destination_type)
            Call Smap.AddFlow(div.Out1_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
            iA = FindSystemStream(oROSASys, div.Out2_Destination_Idx, div.Out2_Destination_type)
            Call Smap.AddFlow(div.Out2_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
        Next

        ' Assume that pass permeates are mixed before being sent downstream
        ' Make sure flows of object streams are correct
        Dim oPass As cSystemPass
        For Each oPass In oROSASys.Passes
            ' Each pass feed is linked to the stream that supplies it, which can be the tank feed
            ' (-1), a convergence or divergence output, or another pass's output.
            iA = FindSystemStream(oROSASys, oPass.Feed_source_Idx, oPass.Feed_source_type)
            Call Smap.AddFlow(iA, oPass.feed_stream.ID, "modRosaRuntime:FillSystemXML")
            ' When the pass has a pH target or a degas option, SplitFlow keeps the pass feed apart
            ' from its source. The pHadjust element written later needs the source stream and the
            ' pass feed as two different engine streams, its input and its output. The same
            ' condition guards that element.
            If oPass.SideFeed.PH > 0 Or oPass.SideFeed.DegasOption > 0 Then
                Call Smap.SplitFlow(iA, oPass.feed_stream.ID) ' identity mixer must create a stream
            End If

            ' Pass permeate and concentrate targets are resolved at system level, so they can be
            ' the system outlets (-2 and -3) or units of the system.
            iA = FindSystemStream(oROSASys, oPass.Permeate_Target_Idx, oPass.Permeate_Target_Type)
            Call Smap.AddFlow(oPass.permeate_stream.ID, iA, "modRosaRuntime:FillSystemXML")
            iA = FindSystemStream(oROSASys, oPass.Concentrate_Target_Idx, oPass.Concentrate_Target_type)
            Call Smap.AddFlow(oPass.Concentrate_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
        Next

        ' Connections inside a pass are resolved with FindPassStream. There, index-based codes
        ' refer to that pass's own stages, convergences and divergences.
        For Each oPass In oROSASys.Passes
            For Each conv In oPass.Convergences
                iA = FindPassStream(oPass, conv.Feed1_source_Idx, conv.Feed1_source_type)
                Call Smap.AddFlow(iA, conv.Feed1_Stream.ID, "modRosaRuntime:FillSystemXML")
                iA = FindPassStream(oPass, conv.Feed2_source_Idx, conv.Feed2_source_type)
                Call Smap.AddFlow(iA, conv.Feed2_Stream.ID, "modRosaRuntime:FillSystemXML")
                iA = FindPassStream(oPass, conv.Out_Destination_Idx, conv.Out_Destination_type)
                Call Smap.AddFlow(conv.Out_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
            Next
            For Each div In oPass.Divergences
                iA = FindPassStream(oPass, div.Feed_source_Idx, div.Feed_source_type)
                Call Smap.AddFlow(iA, div.feed_stream.ID, "modRosaRuntime:FillSystemXML")
                iA = FindPassStream(oPass, div.Out1_Destination_Idx, div.Out1_Destination_type)
                Call Smap.AddFlow(div.Out1_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
                iA = FindPassStream(oPass, div.Out2_Destination_Idx, div.Out2_Destination_type)
                Call Smap.AddFlow(div.Out2_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
            Next

            Dim oStage As cStage
            For Each oStage In oPass.Stages
                iA = FindPassStream(oPass, oStage.Feed_source_Idx, oStage.feed_source_type)
                Call Smap.AddFlow(iA, oStage.feed_stream.ID, "modRosaRuntime:FillSystemXML")
                iA = FindPassStream(oPass, oStage.Permeate_Destination_Idx, oStage.permeate_destination_type)
                Call Smap.AddFlow(oStage.permeate_stream.ID, iA, "modRosaRuntime:FillSystemXML")
                iA = FindPassStream(oPass, oStage.Concentrate_Destination_Idx, oStage.Concentrate_destination_type)
                Call Smap.AddFlow(oStage.Concentrate_Stream.ID, iA, "modRosaRuntime:FillSystemXML")
            Next
        Next

        ' build a stream list
        Dim iStr As Short
        Dim strList As String
        Dim objStreams As Object 'collection
        'currently thermodynamic properties are not stored on per stream basis
        'so only streams which have different ID's are listed
        For iStr = 1 To Smap.MaxID
            objStreams = Smap.StreamList(iStr, "modRosaRuntime:FillSystemXML")
            strList = "streams "
            For Each iB In objStreams
                strList = strList & iB & ","
            Next
            ' This drops the trailing comma. If StreamList returns nothing, it drops the space
            ' after "streams" instead.
            strList = Left(strList, Len(strList) - 1)
            e1 = oSystem.CreateElement("stream")
            e1.SetAttribute("id", CStr(iStr))
            e1.SetAttribute("name", strList)
            eSys.AppendChild(e1)
        Next

        'add the system feed

        e1 = oSystem.CreateElement("feed")
        ' -1, -2 and -3 are the keys FindSystemStream gives the tank feed, the system permeate and
        ' the system concentrate. MapID turns each key into its engine stream number.
        e1.SetAttribute("stream", CStr(Smap.MapID(-1, "modRosaRuntime:FillSystemXML")))
        E = oSystem.CreateElement("flow")
        E.InnerText = Str(oROSASys.feed_stream.Flow.Value)
        e1.AppendChild(E)

        ' The model's own feed temperature is overwritten before it is written, so the run
        ' temperature stays in cROSASys after this routine returns.
        E = oSystem.CreateElement("temperature")
        'feed temp may be changing, dRunTempC adjusts for this (dRunTempC is in C)
        oROSASys.feed_stream.Temperature.Value = cState.dRunTempC
        E.InnerText = Str(oROSASys.feed_stream.Temperature.Value)
        e1.AppendChild(E)

        E = oSystem.CreateElement("pH")
        E.InnerText = Str(oROSASys.feed_stream.pH)
        e1.AppendChild(E)

        E = oSystem.CreateElement("pressure")
        E.InnerText = Str(oROSASys.feed_stream.Pressure.Value)
        e1.AppendChild(E)

        E = oSystem.CreateElement("solutes")
        ' Concentrations follow the order of the solute definitions written at the start, since
        ' both loops walk feed_stream.Impurities.
        For Each sol In oROSASys.feed_stream.Impurities

            e2 = oSystem.CreateElement("solute")
            e2.SetAttribute("name", sol.Component.Short_Name)
            e2.SetAttribute("concentration", Str(sol.Concentration.Value))
            E.AppendChild(e2)
        Next
        e1.AppendChild(E)

        eSys.AppendChild(e1)
        eSys.AppendChild(e1)

        'add the permeate stream
        e1 = oSystem.CreateElement("permeate")
        ' The system permeate and concentrate elements carry only their engine stream number.
        ' Their contents come back through the results stream elements.
        e1.SetAttribute("stream", CStr(Smap.MapID(-2, "modRosaRuntime:FillSystemXML")))
        eSys.AppendChild(e1)

        'add the concentrate stream
        e1 = oSystem.CreateElement("concentrate")
        e1.SetAttribute("stream", CStr(Smap.MapID(-3, "modRosaRuntime:FillSystemXML")))
        eSys.AppendChild(e1)

        ' add convergences
        Dim x As cConvergence, X1 As cDivergence
        ' System-level units get ids "S1 C<id>" and "S1 D<id>". LoadResultsXML ignores convergence
        ' and divergence nodes, so these ids are never parsed back.
        For Each x In oROSASys.Convergences
            e1 = oSystem.CreateElement("convergence")
            e1.SetAttribute("id", "S1 C" & CStr(x.ID))
            e2 = oSystem.CreateElement("feed1")
            e2.SetAttribute("stream", CStr(Smap.MapID(x.Feed1_Stream.ID, "modRosaRuntime:FillSystemXML")))
            e1.AppendChild(e2)
            e2 = oSystem.CreateElement("feed2")
            e2.SetAttribute("stream", CStr(Smap.MapID(x.Feed2_Stream.ID, "modRosaRuntime:FillSystemXML")))
            e1.AppendChild(e2)

            e2 = oSystem.CreateElement("output")
            e2.SetAttribute("stream", CStr(Smap.MapID(x.Out_Stream.ID, "modRosaRuntime:FillSystemXML")))
            e1.AppendChild(e2)

            eSys.AppendChild(e1)
        Next
        ' add divergences here
        For Each X1 In oROSASys.Divergences
            e1 = oSystem.CreateElement("divergence")
            e1.SetAttribute("id", "S1 D" & CStr(X1.ID))
            e2 = oSystem.CreateElement("feed")
            e2.SetAttribute("stream", CStr(Smap.MapID(X1.feed_stream.ID, "modRosaRuntime:FillSystemXML")))
            e1.AppendChild(e2)
            e2 = oSystem.CreateElement("output1")
            e2.SetAttribute("stream", CStr(Smap.MapID(X1.Out1_Stream.ID, "modRosaRuntime:FillSystemXML")))
            e1.AppendChild(e2)

            e2 = oSystem.CreateElement("output2")
            e2.SetAttribute("stream", CStr(Smap.MapID(X1.Out2_Stream.ID, "modRosaRuntime:FillSystemXML")))
            ' Only output2 is given a flow value, which is taken from Out2_Stream.Flow. output1
            ' carries just its stream number.
            e2.SetAttribute("flow", Str(X1.Out2_Stream.Flow.Value))
            e1.AppendChild(e2)

            eSys.AppendChild(e1)
        Next

        'add each pass
        Dim P As cSystemPass, S As cStage
        ' Units inside each pass get ids prefixed with "P" and the pass ID, which ParseStage and
        ' ParsepHadjust read back by character position.
        For Each P In oROSASys.Passes

            ' stage feed water treatment ----------------
            If P.SideFeed.PH > 0 Or P.SideFeed.DegasOption > 0 Then
                ' For pass 2 the id is "P2 pH". ParsepHadjust takes the pass number from the
                ' second character, which holds only while pass IDs are single digits.
                e1 = oSystem.CreateElement("pHadjust")
                e1.SetAttribute("id", "P" & CStr(P.ID) & " pH")

                e2 = oSystem.CreateElement("feed")    'pass stage
                ' The input is the pass's upstream source stream and the output is the pass feed.
                ' These are separate engine streams because of the SplitFlow call made under the
                ' same condition.
                iA = FindSystemStream(oROSASys, P.Feed_source_Idx, P.Feed_source_type)
                e2.SetAttribute("stream", CStr(Smap.MapID(iA, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)

                e2 = oSystem.CreateElement("output")  'pass stage
                e2.SetAttribute("stream", CStr(Smap.MapID(P.feed_stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)

                e2 = oSystem.CreateElement("adjustment")
                e2.SetAttribute("pH", Str(P.SideFeed.PH))
                e2.SetAttribute("DosingChem", P.SideFeed.Dosing_Chem.RName)
                e1.AppendChild(e2)

                e2 = oSystem.CreateElement("degasifier")
                e2.SetAttribute("DegasType", CStr(P.SideFeed.DegasOption))
                e2.SetAttribute("DegasAmount", Str(P.SideFeed.DegasData))
                e1.AppendChild(e2)

                eSys.AppendChild(e1)
            End If

            ' convergences and divergences
            For Each x In P.Convergences
                e1 = oSystem.CreateElement("convergence")
                ' Convergences inside a pass get ids "P<pass> C<id>", so the same convergence ID
                ' can appear in several passes without clashing.
                e1.SetAttribute("id", "P" & CStr(P.ID) & " C" & CStr(x.ID))
                e2 = oSystem.CreateElement("feed1")
                e2.SetAttribute("stream", CStr(Smap.MapID(x.Feed1_Stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)
                e2 = oSystem.CreateElement("feed2")
                e2.SetAttribute("stream", CStr(Smap.MapID(x.Feed2_Stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)

                e2 = oSystem.CreateElement("output")
                e2.SetAttribute("stream", CStr(Smap.MapID(x.Out_Stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)

                eSys.AppendChild(e1)
            Next

            ' each divergence
            For Each X1 In P.Divergences
                e1 = oSystem.CreateElement("divergence")
                e1.SetAttribute("id", "P" & CStr(P.ID) & " D" & CStr(X1.ID))
                e2 = oSystem.CreateElement("feed")
                e2.SetAttribute("stream", CStr(Smap.MapID(X1.feed_stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)
                e2 = oSystem.CreateElement("output1")
                e2.SetAttribute("stream", CStr(Smap.MapID(X1.Out1_Stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)

                e2 = oSystem.CreateElement("output2")
                e2.SetAttribute("stream", CStr(Smap.MapID(X1.Out2_Stream.ID, "modRosaRuntime:FillSystemXML")))
                e2.SetAttribute("flow", Str(X1.Out2_Stream.Flow.Value))
                e1.AppendChild(e2)

                eSys.AppendChild(e1)
            Next

            ' each stage
            For Each S In P.Stages
                e1 = oSystem.CreateElement("stage")
                ' For pass 2, stage 3 this writes "P2 S3". ParseStage reads the pass from
                ' character 2 and the stage from character 5, so both IDs must be single digits.
                e1.SetAttribute("id", "P" & CStr(P.ID) & " S" & CStr(S.ID))
                e2 = oSystem.CreateElement("feed")
                e2.SetAttribute("stream", CStr(Smap.MapID(S.feed_stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)
                e2 = oSystem.CreateElement("permeate")
                e2.SetAttribute("stream", CStr(Smap.MapID(S.permeate_stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)
                e2 = oSystem.CreateElement("concentrate")
                e2.SetAttribute("stream", CStr(Smap.MapID(S.Concentrate_Stream.ID, "modRosaRuntime:FillSystemXML")))
                e1.AppendChild(e2)

                ' Plumbing pressure drop and permeate back pressure are sent as element text,
                ' unlike the stream references, which are attributes.
                e2 = oSystem.CreateElement("pressureDropInPlumbing")
                e2.InnerText = Str(S.PressDropInPlumbing.Value)
                e1.AppendChild(e2)

                e2 = oSystem.CreateElement("permeateBackPressure")
                e2.InnerText = Str(S.BackPressure.Value)
                e1.AppendChild(e2)

                ' A local declared inside a VB loop without an initializer keeps its value between
                ' iterations. The explicit reset below is what stops stage 1's variable pump from
                ' suppressing the booster pumps of later stages.
                Dim YesPump As Boolean 'boost after variable

                'add variable or fixed pumps for prior stage(s)
                YesPump = False
                ' Only stage 1 can carry the pass's variable pump, and only when the pass pump
                ' pressure is above 0. The pump is tied to the pass permeate's engine stream, with
                ' the pass setpoint and a fixed tolerance of 0.01.
                If S.ID = 1 Then
                    If P.Pump.Pressure.Value > 0 Then
                        YesPump = True
                        e2 = oSystem.CreateElement("variablePump")
                        e2.SetAttribute("stream", CStr(Smap.MapID(P.permeate_stream.ID, "modRosaRuntime:FillSystemXML")))
                        e2.SetAttribute("setpoint", Str(P.Pump.Set_Point.Value))
                        e2.SetAttribute("tolerance", "0.01")
                        e2.SetAttribute("efficiency", Str(P.Pump.Efficiency))
                        e1.AppendChild(e2)
                    End If
                End If
                ' A stage with booster pressure above 0 gets a fixed pump, except stage 1 when it
                ' already has the variable pump. For example, stage 1 with pass pump pressure 10
                ' and booster pressure 2 is written with only the variable pump.
                If YesPump = False Then
                    If S.BoosterPump.Pressure.Value > 0 Then
                        e2 = oSystem.CreateElement("fixedPump")
                        e2.SetAttribute("boost", Str(S.BoosterPump.Pressure.Value))
                        e2.SetAttribute("efficiency", Str(S.BoosterPump.Efficiency))
                        e1.AppendChild(e2)
                    End If
                End If

                ' Str puts a leading space before the vessel count, as it does for every number
                ' written in this routine.
                e2 = oSystem.CreateElement("numberOfPressureVessels")
                e2.InnerText = Str(S.Num_PVs)
                e1.AppendChild(e2)


                e2 = oSystem.CreateElement("pressureVessel")

                'note here that the PressureVessels.item("1") is the ideal PV to be simulated (in the current version of the
                'program PVs within Stages are always identical; however, if the program will be updated in the future in
                'order to include the possibility to have different PVs within the same Stage the "item(1)" semplification
                'may be removed
                Dim E3 As Xml.XmlElement
                Dim ele1 As cElement
                ' One element entry is written per element of the pressure vessel, in collection
                ' order. LoadPV later relies on that order when it matches result elements by
                ' position.
                For Each ele1 In S.PressureVessels.Item("1").Elements
                    E3 = oSystem.CreateElement("element")
                    'Note: the length is calculated by the system from the total PV length
                    '      (X PVs of y msx element = L)
                    E3.SetAttribute("elementConstruction", ele1.Ele_Type)
                    ' This must build the membrane key in exactly the same way as the membrane
                    ' definition above; otherwise the element names a membrane that was never
                    ' defined.
                    E3.SetAttribute("membrane", ele1.Membrane.MTypeCode & " -ff:" & Str(ele1.Membrane.fouling_factor))
                    E3.SetAttribute("elementProduct", ele1.ProdName)
                    e2.AppendChild(E3)
                Next
                e1.AppendChild(e2)

                eSys.AppendChild(e1)
            Next
        Next

        ' The system element becomes the document root only here, after every child has been
        ' built.
        oSystem.AppendChild(eSys)

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:FillSystemXML")
    End Sub

    ''' <summary>
    ''' Creates a stream element holding the given id and name and appends it under xroot.
    ''' CreateElement is called late-bound on xroot.ParentNode, so that parent must be the owning
    ''' XmlDocument. That is the case only when xroot is the document's root element.
    ''' </summary>
    Private Sub AppendStream(ByRef ID As String, ByRef name As String, ByRef xroot As XmlElement)
        On Error GoTo EH

        Dim E As Xml.XmlElement
        Dim oParent As Object
        oParent = xroot.ParentNode
        E = oParent.createElement("stream")
        E.SetAttribute("id", ID) 'need unique elements here to generate splits
        E.SetAttribute("name", name)
        xroot.AppendChild(E)

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:AppendStream")

    End Sub

    ''' <summary>
    ''' Registers every stream of the model in a SystemStreams collection under its stream ID, then
    ''' walks the top-level children of the results document. stream nodes update streams through
    ''' Smap, stage nodes update pumps and the vessel, and pHadjust nodes update the dosing amount.
    ''' Any other node name is ignored.
    ''' </summary>
    Public Sub LoadResultsXML(ByRef oResults As Xml.XmlDocument, ByRef oROSASys As cROSASys, ByRef Smap As StreamMap)
        On Error GoTo EH

        'load results into ROSASys
        Dim E As Xml.XmlNode
        Dim S As XmlNode
        Dim SysStreams As SystemStreams


        SysStreams = New SystemStreams
        With SysStreams
            ' The system feed, permeate and concentrate are registered under -1, -2 and -3, the
            ' same keys FillSystemXML used. This lets StreamList entries for those keys find the
            ' right objects.
            Call .AddStream(oROSASys.feed_stream, -1)
            Call .AddStream(oROSASys.permeate_stream, -2)
            Call .AddStream(oROSASys.Concentrate_Stream, -3)
        End With

        Dim x As cConvergence, Stage As cStage
        Dim x1 As cDivergence, P As cSystemPass

        ' The registration covers the same unit streams that FillSystemXML connected: system
        ' units, pass inlets and outlets, pass units and stages. Any ID that StreamList returns
        ' must have been added here.
        For Each x In oROSASys.Convergences
            Call SysStreams.AddStream(x.Feed1_Stream, x.Feed1_Stream.ID)
            Call SysStreams.AddStream(x.Feed2_Stream, x.Feed2_Stream.ID)
            Call SysStreams.AddStream(x.Out_Stream, x.Out_Stream.ID)
        Next
        'add each divergence
        For Each x1 In oROSASys.Divergences
            Call SysStreams.AddStream(x1.feed_stream, x1.feed_stream.ID)
            Call SysStreams.AddStream(x1.Out1_Stream, x1.Out1_Stream.ID)
            Call SysStreams.AddStream(x1.Out2_Stream, x1.Out2_Stream.ID)
        Next

        For Each P In oROSASys.Passes
            Call SysStreams.AddStream(P.feed_stream, P.feed_stream.ID)
            Call SysStreams.AddStream(P.permeate_stream, P.permeate_stream.ID)
            Call SysStreams.AddStream(P.Concentrate_Stream, P.Concentrate_Stream.ID)
        Next
        For Each P In oROSASys.Passes
            For Each x In P.Convergences
                Call SysStreams.AddStream(x.Feed1_Stream, x.Feed1_Stream.ID)
                Call SysStreams.AddStream(x.Feed2_Stream, x.Feed2_Stream.ID)
                Call SysStreams.AddStream(x.Out_Stream, x.Out_Stream.ID)
            Next
            'add each divergence
            For Each x1 In P.Divergences
                Call SysStreams.AddStream(x1.feed_stream, x1.feed_stream.ID)
                Call SysStreams.AddStream(x1.Out1_Stream, x1.Out1_Stream.ID)
                Call SysStreams.AddStream(x1.Out2_Stream, x1.Out2_Stream.ID)
            Next

            'add each stage
            For Each Stage In P.Stages
                Call SysStreams.AddStream(Stage.feed_stream, Stage.feed_stream.ID)
                Call SysStreams.AddStream(Stage.permeate_stream, Stage.permeate_stream.ID)
                Call SysStreams.AddStream(Stage.Concentrate_Stream, Stage.Concentrate_Stream.ID)

            Next
        Next

        ' Only direct children of the document element are visited. Element-level results are
        ' reached only through the pressureVessel nodes under stage.
        S = oResults.DocumentElement
        E = S.FirstChild
        Do While Not E Is Nothing

            ' Node names are compared case-sensitively, so only these exact spellings are
            ' processed.
            Select Case E.Name
                Case "stream" ' update stream data
                    Call ParseStream(E, oROSASys, Smap, SysStreams)
                Case "stage" ' load stage data - pressure & power
                    Call ParseStage(E, oROSASys)
                Case "pHadjust" 'load downstream stage feed pH - used in conjunction with feed pH change
                    Call ParsepHadjust(E, oROSASys)
            End Select
            E = E.NextSibling
        Loop

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:LoadResultsXML")
    End Sub

    ''' <summary>
    ''' Maps a type code and index to a system-level stream ID. The tank feed and system outlets map
    ''' to -1, -2 and -3, and pass or unit codes index into the system's collections. A code with no
    ''' case, including every STAGE_* code, returns 0. An error inside the lookup jumps to EH, and
    ''' the function then returns the value it had so far, normally 0.
    ''' </summary>
    Public Function FindSystemStream(ByRef ROSASys As cROSASys, ByRef oIDX As Short, ByRef oTYPE As Short) As Short
        On Error GoTo EH

        Select Case oTYPE
            Case TANK_FEED
                FindSystemStream = -1
            Case SYSTEM_PERMEATE_OUTPUT
                FindSystemStream = -2
            Case SYSTEM_CONCENTRATE_OUTPUT
                FindSystemStream = -3
            Case PASS_FEED
                FindSystemStream = ROSASys.Passes.Item(oIDX).feed_stream.ID
            Case PASS_PERMEATE_OUTPUT
                FindSystemStream = ROSASys.Passes.Item(oIDX).permeate_stream.ID
            Case PASS_CONCENTRATE_OUTPUT
                FindSystemStream = ROSASys.Passes.Item(oIDX).Concentrate_Stream.ID

            Case CONVERGENCE_FEED1
                FindSystemStream = ROSASys.Convergences.Item(oIDX).Feed1_Stream.ID
            Case CONVERGENCE_FEED2
                FindSystemStream = ROSASys.Convergences.Item(oIDX).Feed2_Stream.ID
            Case CONVERGENCE_OUTPUT
                FindSystemStream = ROSASys.Convergences.Item(oIDX).Out_Stream.ID
            Case DIVERGENCE_FEED
                FindSystemStream = ROSASys.Divergences.Item(oIDX).feed_stream.ID
            Case DIVERGENCE_OUTPUT1
                FindSystemStream = ROSASys.Divergences.Item(oIDX).Out1_Stream.ID
            Case DIVERGENCE_OUTPUT2
                FindSystemStream = ROSASys.Divergences.Item(oIDX).Out2_Stream.ID
            ' This ignores oIDX and always uses pass 1, stage "1", even when the connection
            ' belongs to another pass.
            Case PASS_PERMEATE_SPLIT
                FindSystemStream = ROSASys.Passes.Item(1).Stages.Item("1").permeate_stream.ID
        End Select

        Exit Function
EH:
        EH.LogError(Err, "modRosaRuntime:FindSystemStream")
    End Function

    ''' <summary>
    ''' Same mapping as FindSystemStream, but inside one pass. PASS_* codes return that pass's own
    ''' streams without using oIDX, and STAGE_* codes index Pass.Stages. TANK_FEED and the SYSTEM_*
    ''' codes have no case here and return 0.
    ''' </summary>
    Public Function FindPassStream(ByRef Pass As cSystemPass, ByRef oIDX As Short, ByRef oTYPE As Short) As Short
        On Error GoTo EH

        Select Case oTYPE
            Case PASS_FEED
                FindPassStream = Pass.feed_stream.ID
            Case PASS_PERMEATE_OUTPUT
                FindPassStream = Pass.permeate_stream.ID
            Case PASS_CONCENTRATE_OUTPUT
                FindPassStream = Pass.Concentrate_Stream.ID

            Case STAGE_FEED
                FindPassStream = Pass.Stages.Item(oIDX).feed_stream.ID
            Case STAGE_PERMEATE_OUTPUT
                FindPassStream = Pass.Stages.Item(oIDX).permeate_stream.ID
            Case STAGE_CONCENTRATE_OUTPUT
                FindPassStream = Pass.Stages.Item(oIDX).Concentrate_Stream.ID

            Case CONVERGENCE_FEED1
                FindPassStream = Pass.Convergences.Item(oIDX).Feed1_Stream.ID
            Case CONVERGENCE_FEED2
                FindPassStream = Pass.Convergences.Item(oIDX).Feed2_Stream.ID
            Case CONVERGENCE_OUTPUT
                FindPassStream = Pass.Convergences.Item(oIDX).Out_Stream.ID
            Case DIVERGENCE_FEED
                FindPassStream = Pass.Divergences.Item(oIDX).feed_stream.ID
            Case DIVERGENCE_OUTPUT1
                FindPassStream = Pass.Divergences.Item(oIDX).Out1_Stream.ID
            Case DIVERGENCE_OUTPUT2
                FindPassStream = Pass.Divergences.Item(oIDX).Out2_Stream.ID
            ' This ignores oIDX and returns the permeate of this pass's stage "1".
            Case PASS_PERMEATE_SPLIT
                FindPassStream = Pass.Stages.Item("1").permeate_stream.ID
        End Select

        Exit Function
EH:
        EH.LogError(Err, "modRosaRuntime:FindPassStream")
    End Function

    ''' <summary>
    ''' Returns the attribute's value. When the attribute is missing, Attributes returns Nothing and
    ''' reading .Value raises an error; control then goes to EH, and the result stays Nothing.
    ''' </summary>
    Public Function GetNamedAttribute(ByRef xNode As XmlNode, ByRef strAttribName As String) As String
        On Error GoTo EH

        GetNamedAttribute = Nothing
        GetNamedAttribute = xNode.Attributes(strAttribName).Value

        Exit Function
EH:
        EH.LogError(Err, "modRosaRuntime:GetNamedAttribute")
    End Function

    ''' <summary>
    ''' Returns the inner text of the first node matching strChildName, evaluated as an XPath
    ''' expression relative to xNode. It returns DBNull.Value when no node matches, or when the text
    ''' is empty, because with Option Strict Off an empty string compares equal to Nothing. For
    ''' example, &lt;flow/&gt; gives DBNull, and &lt;flow&gt;5&lt;/flow&gt; gives "5".
    ''' </summary>
    Public Function GetNamedChild(ByRef xNode As XmlNode, ByRef strChildName As String) As Object
        On Error GoTo EH

        Dim E As XmlNode
        GetNamedChild = DBNull.Value

        E = xNode.SelectSingleNode(strChildName)
        If Not E Is Nothing Then
            GetNamedChild = E.InnerText
            If GetNamedChild = Nothing Then
                GetNamedChild = DBNull.Value
            End If
        End If

        Exit Function
EH:
        EH.LogError(Err, "modRosaRuntime:GetNamedChild")
    End Function

    ''' <summary>
    ''' Reads the engine stream number from the id attribute, asks Smap which object streams were
    ''' merged into it, and loads the same result node into each of them. For example, if engine
    ''' stream 2 covers objects 4 and 7, both receive identical flow, pressure and solutes.
    ''' </summary>
    Private Sub ParseStream(ByRef xNode As Xml.XmlNode, ByRef oROSASys As cROSASys, ByRef Smap As StreamMap, ByRef SysStreams As SystemStreams)
        On Error GoTo EH

        Dim E As Object
        Dim ID As Short
        Dim obj As Object

        ID = CShort(GetNamedAttribute(xNode, "id"))
        ' update any streams which were combined
        obj = Smap.StreamList(ID, "modROSAruntime:ParseStream")
        ' Each ID returned by StreamList is looked up in SysStreams, so it must have been
        ' registered in LoadResultsXML.
        For Each E In obj
            Call LoadStream(SysStreams(E), xNode, oROSASys)
        Next

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:ParseStream")
    End Sub

    ''' <summary>
    ''' Copies one result node into a stream object. Flow and pressure are replaced only when the
    ''' result is non-zero, so a result of 0 keeps the previous value. pH, temperature and osmotic
    ''' pressure are always replaced. Solutes are matched by short name through colSol. A result
    ''' solute name that colSol does not hold raises an error, which jumps to EH and skips any later
    ''' child nodes.
    ''' </summary>
    Private Sub LoadStream(ByRef Stream As cWater, ByRef xNode As Xml.XmlNode, ByRef oROSASys As cROSASys)
        On Error GoTo EH

        Dim P As XmlNode, S As XmlNode
        Dim idx As Short
        Dim solute As cSolute
        Dim colSol As Collection
        Dim cName As String, ac As Double, ic As Double, ad As Double, tot As Double

        For Each P In xNode.ChildNodes
            Select Case P.Name
                Case "flow"
                    ' With Option Strict Off, the string "0" is converted to a number for this
                    ' comparison, so the test is numeric.
                    If Val(P.InnerText) <> "0" Then
                        Stream.Flow.Value = Val(P.InnerText)
                    End If
                Case "pH"
                    Stream.pH = Val(P.InnerText)
                Case "pressure"
                    If Val(P.InnerText) <> "0" Then
                        Stream.Pressure.Value = Val(P.InnerText)
                    End If
                Case "temperature"
                    Stream.Temperature.Value = Val(P.InnerText)
                Case "osmoticPressure"
                    Stream.OsmoticPressure.Value = Val(P.InnerText)
                ' colSol maps each solute short name to its 1-based position in Stream.Impurities.
                Case "solutes"
                    colSol = New Collection

                    ' An empty stream is first given one impurity per system feed impurity, keyed
                    ' "1", "2" and so on. Each takes the feed impurity's Component, so the result
                    ' concentrations have somewhere to go.
                    If Stream.Impurities.Count = 0 Then
                        For idx = 1 To oROSASys.feed_stream.Impurities.Count
                            solute = oROSASys.feed_stream.Impurities.Solute
                            solute.Component = oROSASys.feed_stream.Impurities.Item(idx).Component
                            Call Stream.Impurities.Add(solute, CStr(idx), "modRosaRuntime:LoadStream")
                            colSol.Add(idx, Stream.Impurities.Item(idx).Component.Short_Name)
                        Next
                    Else
                        tot = 0
                        ' Existing impurities are indexed by short name, so result solutes can
                        ' arrive in any order.
                        For idx = 1 To Stream.Impurities.Count
                            colSol.Add(idx, Stream.Impurities.Item(idx).Component.Short_Name)
                            cName = Stream.Impurities.Item(idx).Component.Short_Name
                            ac = Stream.Impurities.Item(idx).Concentration.Value
                            ic = Stream.Impurities.Item(idx).Balance_Conc.Value
                            ad = Stream.Impurities.Item(idx).Equiv_Conc.Value
                            tot = tot + ac
                        Next
                    End If

                    For Each S In P.ChildNodes
                        ' For example, if colSol maps "Na" to 3, a child named "Na" sets the
                        ' concentration of impurity 3.
                        idx = colSol.Item(GetNamedAttribute(S, "name"))
                        Stream.Impurities.Item(idx).Concentration.Value = Val(GetNamedAttribute(S, "concentration"))
                    Next

            End Select
        Next

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:LoadStream")
    End Sub

    ''' <summary>
    ''' Locates the pass and stage from the node id, then walks its children in document order.
    ''' Pressure, efficiency and power are held in locals until a variablePump or pressureVessel
    ''' node appears, so those values must come before such a node to be applied.
    ''' </summary>
    Private Sub ParseStage(ByRef xNode As Xml.XmlNode, ByRef oROSASys As cROSASys)
        On Error GoTo EH

        Dim idP As Short, idS As Short
        Dim EPS As Boolean
        Dim S As XmlNode
        Dim Pass As cSystemPass
        Dim Stg As cStage
        Dim nodeID As String
        Dim dPressure As Double, dPumpEff As Double, dPumpPower As Double

        ' parse out stage number, pass number
        nodeID = GetNamedAttribute(xNode, "id")
        ' these are parsed from the stage ID (see FillSystemXML())
        idP = CShort(Mid(nodeID, 2, 1)) ' pass ID always single digit
        ' Passes are fetched by numeric index and stages by string key, following how the two
        ' collections are used elsewhere in this module.
        idS = CShort(Mid(nodeID, 5, 1)) ' stage number is single digit

        Pass = oROSASys.Passes.Item(idP)
        Stg = Pass.Stages.Item(CStr(idS))
        ' EPS starts True and a variablePump node clears it. After the variable pump has taken the
        ' pump values, a following pressureVessel node does not also write them to the booster
        ' pump.
        EPS = True ' set variable pump flag
        ' The pass pump's power is this run's: none unless stage 1 brings a variablePump node.
        If idS = 1 Then Pass.Pump.PumpPower.Value = 0

        ' For example, boostPressure 5 followed by pressureVessel sets the stage booster to 5. If
        ' a variablePump node comes between them, the pass pump is set to 5 and the booster is
        ' left unchanged.
        For Each S In xNode.ChildNodes
            Select Case S.Name
                Case "boostPressure"
                    dPressure = Val(S.InnerText)
                Case "pumpEfficiency"
                    dPumpEff = Val(S.InnerText)
                Case "pumpPower"
                    dPumpPower = Val(S.InnerText)
                Case "variablePump"
                    Pass.Pump.Pressure.Value = dPressure
                    Pass.Pump.Efficiency = dPumpEff
                    Pass.Pump.PumpPower.Value = dPumpPower
                    EPS = False ' variable pump not in use

                ' The booster pump is written only when the captured pressure is above 0, so a
                ' stage without boost keeps its existing booster values.
                Case "pressureVessel"
                    If EPS And dPressure > 0 Then
                        Stg.BoosterPump.Pressure.Value = dPressure
                        Stg.BoosterPump.Efficiency = dPumpEff
                        Stg.BoosterPump.PumpPower.Value = dPumpPower
                    End If
                    ' Results go into vessel "1", the vessel that FillSystemXML described.
                    Call LoadPV(Stg.PressureVessels("1"), S, oROSASys)
            End Select
        Next

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:ParseStage")
    End Sub

    ''' <summary>
    ''' Loads the vessel's feed, permeate and concentrate, then each element in order of appearance.
    ''' Element 1 receives the vessel feed node. Each later element receives the previous element's
    ''' concentrate node, tracked in FeedNode. The nth element node in the results is matched to
    ''' oPV.Elements(n), so the counts and order must match those written in FillSystemXML.
    ''' </summary>
    Private Sub LoadPV(ByRef oPV As cPV, ByRef xNode As Xml.XmlNode, ByRef oROSASys As cROSASys)
        On Error GoTo EH

        Dim idx As Short
        Dim FeedNode As XmlNode
        Dim S As Xml.XmlNode, X As Xml.XmlNode

        ' idx counts element nodes, so the first element node loads Elements(1).
        idx = 0
        For Each S In xNode.ChildNodes
            Select Case S.Name
                ' The vessel feed node is kept as the feed source for the first element.
                Case "feed"
                    Call LoadStream(oPV.feed_stream, S, oROSASys)
                    FeedNode = S
                Case "permeate"
                    Call LoadStream(oPV.permeate_stream, S, oROSASys)
                Case "concentrate"
                    Call LoadStream(oPV.Concentrate_Stream, S, oROSASys)

                ' Each element's feed is loaded from FeedNode, the vessel feed or the previous
                ' concentrate, because the element node itself carries only permeate and
                ' concentrate.
                Case "element"
                    idx = idx + 1
                    ' feed to each element
                    Call LoadStream(oPV.Elements(idx).feed_stream, FeedNode, oROSASys)
                    ' After this loop, FeedNode points to this element's concentrate, which
                    ' becomes the next element's feed.
                    For Each X In S.ChildNodes
                        Select Case X.Name
                            Case "permeate"
                                Call LoadStream(oPV.Elements(idx).permeate_stream, X, oROSASys)
                            Case "concentrate"
                                Call LoadStream(oPV.Elements(idx).Concentrate_Stream, X, oROSASys)
                                FeedNode = X ' feed to next el. or pv Concentrate
                        End Select
                    Next
            End Select
        Next

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:LoadPV")
    End Sub

    ''' <summary>
    ''' Finds the pass from the pHadjust id, for example pass 2 from "P2 pH", using the same
    ''' single-digit rule as ParseStage. From the adjustment child it reads back only the
    ''' DosingAmount attribute; the degasifier and any other children are not read.
    ''' </summary>
    Private Sub ParsepHadjust(ByRef xNode As Xml.XmlNode, ByRef oROSASys As cROSASys)
        On Error GoTo EH

        Dim idP As Short
        Dim S As Xml.XmlNode
        Dim Pass As cSystemPass
        Dim nodeID As String

        ' parse out pass number
        nodeID = GetNamedAttribute(xNode, "id")
        ' this is parsed from the pHadjust ID (see FillSystemXML())
        idP = CShort(Mid(nodeID, 2, 1)) ' pass ID always single digit

        ' Passes are fetched by numeric index, as in ParseStage.
        Pass = oROSASys.Passes.Item(idP)
        For Each S In xNode.ChildNodes
            Select Case S.Name
                ' Val turns the attribute text into a number; if the attribute is missing,
                ' GetNamedAttribute returns Nothing.
                Case "adjustment"
                    Pass.SideFeed.Dosing_Amt.Value = Val(GetNamedAttribute(S, "DosingAmount"))
            End Select
        Next

        Exit Sub
EH:
        EH.LogError(Err, "modRosaRuntime:ParsepHadjust")
    End Sub

End Module
