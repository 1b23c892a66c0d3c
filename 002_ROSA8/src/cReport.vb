' Builds an XML results document for one case of a project and turns it into a report file with an
' XSLT stylesheet. GenResults walks the case's passes, their stages and the elements of each
' stage's first vessel. It writes one Pass element per pass, optional scaling data and one
' PassElements element per pass under a single ROSAresult root. Along the way it copies selected
' figures into cBatch and back onto the project. FindStream resolves short stream codes to stream
' objects, which AddStream, AddSplitStream and AddImpurityToStage turn into attribute-rich
' elements. CreateReport must run after GenResults has filled the same XmlDocument.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Text
Public Class cReport

#Region "Module-level constants"
    ''' <summary>
    ''' Flowsheet type codes, compared by value in FindStream with the Out1_Destination_type,
    ''' Out2_Destination_type, Out_Destination_type and Feed1_source_type fields of the pass and
    ''' system objects. A change here must keep them equal to the codes those objects hold, or
    ''' FindStream takes the other branch and returns the wrong output stream.
    ''' </summary>
    Const SYSTEM_PERMEATE_OUTPUT As Short = 101
    Const SYSTEM_CONCENTRATE_OUTPUT As Short = 102
    Const PASS_PERMEATE_OUTPUT As Short = 111
    Const PASS_CONCENTRATE_OUTPUT As Short = 121
    Const STAGE_FEED As Short = 200
    Const STAGE_PERMEATE_OUTPUT As Short = 201
    Const STAGE_CONCENTRATE_OUTPUT As Short = 202
    Const PASS_FEED As Short = 211
    Const TANK_FEED As Short = 212
    Const CONVERGENCE_FEED1 As Short = 300
    Const CONVERGENCE_FEED2 As Short = 301
    Const CONVERGENCE_OUTPUT As Short = 302
    Const DIVERGENCE_FEED As Short = 400
    Const DIVERGENCE_OUTPUT1 As Short = 401
    Const DIVERGENCE_OUTPUT2 As Short = 402
    Const PASS_PERMEATE_SPLIT As Short = 127
#End Region

    ''' <summary>
    ''' Applies the stylesheet named by strStyleSheet to the Results document and writes the output
    ''' to sReportFile in UTF-8. The stylesheet is looked up in the application's startup folder.
    ''' Results must already hold what GenResults built; the transform reads it through an
    ''' XPathNavigator and adds nothing to it. On any failure the user sees a message box,
    ''' EH.LogError receives the error and an open writer is closed, so nothing is raised to the
    ''' caller.
    ''' </summary>
    Public Sub CreateReport(ByRef Results As XmlDocument, ByRef sReportFile As String, Optional ByRef sROSAversion As String = "", Optional ByRef strStyleSheet As String = "ROSADetailedEN.xslt", Optional ByRef sLangCode As String = "EN")
        Dim XPathDoc As New XmlDocument
        Dim xslt As XslCompiledTransform
        Dim xw As XmlTextWriter
        Dim xnav As XPathNavigator
        Dim Transform As New XmlDocument
        Dim enc As Encoding
        Dim errMsg As String = ""

        On Error GoTo handler

        ' The stylesheet is first loaded as a plain XML document with its resolver cleared, so
        ' external references in it are not fetched. A missing or malformed stylesheet fails here
        ' and goes to the handler before any output file is created.
        XPathDoc.XmlResolver = Nothing
        XPathDoc.Load(Application.StartupPath & "\" & strStyleSheet)
        xnav = Results.CreateNavigator
        xslt = New XslCompiledTransform
        ' The compiled transform reads the same path, StartupPath plus the bare file name, so the
        ' stylesheet must sit beside the executable. For example, the default is
        ' ROSADetailedEN.xslt in that folder.
        xslt.Load(Application.StartupPath & "\" & strStyleSheet)
        enc = Encoding.UTF8
        ' Creating the writer creates or overwrites sReportFile. An invalid or unwritable folder
        ' fails at this step, which is the case the handler's message points the user to.
        xw = New XmlTextWriter(sReportFile, enc)
        ' The transform streams its output into the writer. Close on the next line flushes the
        ' writer, and without it the file could be left incomplete.
        xslt.Transform(xnav, xw)
        xw.Close()
        Exit Sub
' Errors from loading, writer creation or the transform all arrive here. xw is still Nothing when
' the failure came before the writer was created, hence the check before closing it.
handler:
        errMsg = Err.Description & vbCrLf & vbCrLf & _
            "This may be corrected by selecting a valid path for output files from the Files and Folders form under the Options menu."
        MessageBox.Show(errMsg, "ROSA File Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        EH.LogError(Err, "cReport:CreateReport")
        If Not xw Is Nothing Then xw.Close()
    End Sub

    ''' <summary>
    ''' Fills the empty Results document for case iCase: an XML declaration, then a ROSAresult root
    ''' holding CaseHeader, one Pass element per pass, ScalingCalculations when ions were entered,
    ''' and one PassElements element per pass. Besides building XML, it writes values into cBatch,
    ''' the system's FeedBoron and PermeateBoron, and each pass's SpecificEnergy. Results must be
    ''' empty on entry, because an XmlDocument accepts only one declaration and one root element; a
    ''' second call on the same document would end in the handler.
    ''' </summary>
    Public Sub GenResults(ByVal oProject As cROSAProject, ByRef iCase As Short, ByRef ROSAVer As String, ByRef Results As XmlDocument)
        Dim nTotalElements As Integer
        Dim nTotalPower As Double
        Dim Pass1Con As cSystemPass
        Dim nPassFeedPressure As Double
        Dim nPassConPressure As Double
        Dim nPassFeedOsmoticP As Double
        Dim nPassConOsmoticP As Double
        Dim nPassPermOsmoticP As Double
        Dim iEleCount As Short
        Dim bHaveRecycle As Boolean
        Dim objImpurity As cSolute
        Dim objElement As cElement
        Dim ElementNum As Integer
        Dim nElementDisScale As Single
        Dim nPermeateSplit As Double
        Dim nBoron As Double
        Dim nTotalNDP As Double
        Dim nPosition As Integer
        Dim DesignMsg As Object
        Dim WarningMsg As Object
        Dim objPass As cSystemPass
        Dim objStage As cStage
        Dim objStream As cWater
        Dim tmpPassSpecEnergy As Double
        Dim tmpPassSpecEnergyUnits As String = ""

        On Error GoTo handler

        'Start XML Document
        Dim n As XmlNode = Results.CreateXmlDeclaration("1.0", "UTF-8", "")
        ' The declaration must be the document's first child, so it is appended before anything
        ' else. The root element e is built detached and attached to Results only after every
        ' section is complete.
        Results.AppendChild(n)
        Dim e As XmlElement
        Dim p As XmlElement
        Dim c As XmlElement
        Dim p1 As XmlElement
        Dim p2 As XmlElement
        e = Results.CreateElement("ROSAresult") 'element has tag type, e.g., pass, stream
        e.SetAttribute("Name", oProject.Proj_Name)
        ' CaseHeader gathers the run identity. oProject(CStr(iCase)) looks the case up by its
        ' number as a string key, so case 2 is item "2". The same lookup is repeated throughout
        ' the method rather than held in a variable.
        p = Results.CreateElement("CaseHeader")

        c = Results.CreateElement("ROSAVersion")
        c.InnerText = ROSAVer
        p.AppendChild(c)

        c = Results.CreateElement("ProjectName")
        c.InnerText = oProject.Proj_Name
        p.AppendChild(c)

        c = Results.CreateElement("AnalysisBy")
        c.InnerText = oProject.Analyzer.PersonName
        p.AppendChild(c)

        c = Results.CreateElement("Company")
        c.InnerText = oProject.Analyzer.Company
        p.AppendChild(c)

        c = Results.CreateElement("Case")
        c.InnerText = CStr(iCase)
        p.AppendChild(c)

        c = Results.CreateElement("AnalysisDate")
        c.InnerText = CStr(oProject(CStr(iCase)).DateCreated)
        p.AppendChild(c)

        ' cState.nPasses, not the case's own pass collection, chooses the drawing call: a value of
        ' 1 selects DrawP1 and any other value selects DrawP2. The two-pass call also reads the
        ' side-feed dosing chemical of Passes(2).
        Select Case cState.nPasses
            Case 1
                Dim p1GraphicXml As c1PD
                p1GraphicXml = New c1PD
                p1GraphicXml.DrawP1(oProject(CStr(iCase)).RO_System.bBlendPermeate, cState.bP1C_P1F, oProject(CStr(iCase)).ScalingType, oProject(CStr(iCase)).Dosing_Chem.RName)
            Case Else
                Dim p2GraphicXml As c2PD
                p2GraphicXml = New c2PD
                p2GraphicXml.DrawP2(oProject(CStr(iCase)).RO_System.bBlendPermeate, cState.bP1C_P1F, cState.bP2C_P1F, cState.bP2C_P2F, oProject(CStr(iCase)).ScalingType, oProject(CStr(iCase)).Dosing_Chem.RName, oProject(CStr(iCase)).RO_System.Passes(2).SideFeed.Dosing_Chem.RName)
        End Select

        ' ImagePath is the fixed name img.gif inside cState.sCurrentTargetOutputFolder. The
        ' element is written whatever the drawing call above did.
        c = Results.CreateElement("ImagePath")
        c.InnerText = cState.sCurrentTargetOutputFolder & "\img.gif"

        p.AppendChild(c)

        c = Results.CreateElement("ProjectInformation")
        c.InnerText = oProject.Proj_Info
        p.AppendChild(c)

        e.AppendChild(p)

        'Case Notes
        c = Results.CreateElement("CaseNotes")
        c.InnerText = oProject(CStr(iCase)).Note
        ' With the high temperature effect on, the note gets a suffix with HysteresisMaxTemp at
        ' one decimal and the project's temperature unit. For example, 45 with unit C ends the
        ' note with "Maximum Temperature = 45.0 C)".
        If oProject(CStr(iCase)).bHysteresis Then
            c.InnerText &= " (High Temperature Effect is Active - Maximum Temperature = " & oProject(CStr(iCase)).HysteresisMaxTemp.Value.ToString("0.0") & " " & oProject.sTemperatureUnit & ")"
        End If
        p.AppendChild(c)

        ' CaseNotes went into the same CaseHeader element p, which is already the root's last
        ' child. Appending it again moves the node in place rather than copying it, so the tree is
        ' unchanged.
        e.AppendChild(p)
        Dim ndpAve As Double
        Dim arrStringInfo() As String
        'Passes  -------------------------------------------------------------------
        For Each objPass In oProject(CStr(iCase)).RO_System.Passes
            nTotalPower = 0
            nTotalNDP = 0

            p = Results.CreateElement("Pass")
            p.SetAttribute("Name", CStr(objPass.ID))

            ' Flag attributes are written only when true, each with the value "1". LastPass
            ' compares the ID with the pass count, so it depends on IDs running 1 to n. For a
            ' single pass, FirstPass and LastPass are both set and MultiPass is absent.
            If oProject(CStr(iCase)).RO_System.Passes.Count > 1 Then 'Set Multipass flag
                p.SetAttribute("MultiPass", "1")
            End If
            If objPass.ID = 1 Then 'Set FirstPass flag
                p.SetAttribute("FirstPass", "1")
            End If
            If objPass.ID = 2 Then 'Set SecondPass flag
                p.SetAttribute("SecondPass", "1")
            End If
            If objPass.ID = oProject(CStr(iCase)).RO_System.Passes.Count Then 'Set Last pass flag
                p.SetAttribute("LastPass", "1")
            End If
            bHaveRecycle = False    'initialize recycle flag
            ' Recycle counts when the pass has stage recirculation, or when it is pass number 1
            ' with a RecircOption above 1. bHaveRecycle then adds the InitialAdjustedFeed row to
            ' the pass streams further down.
            If objPass.StageRecirc = True Or (objPass.PassNum = 1 And objPass.RecircOption > 1) Then
                p.SetAttribute("HaveRecycle", "1")  'Set recycle flag
                bHaveRecycle = True
            End If
            'Pass Summary-------------------------------------------------------------------
            c = Results.CreateElement("PassSummary")

            p1 = Results.CreateElement("HPPumpFlow")
            ' HPPumpFlow is the feed flow of stage 1. FeedFlow on the next element is the case's
            ' raw feed, so the two differ when there is a recycle or a side stream, and FeedFlow
            ' repeats the same value on every pass.
            p1.SetAttribute("Value", FormatThis(objPass.Stages.Item(1).feed_stream.Flow.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.Stages.Item(1).feed_stream.Flow.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("FeedFlow")
            p1.SetAttribute("Value", FormatThis(oProject(CStr(iCase)).WaterFed.Flow.Value, "#####0.00"))
            p1.SetAttribute("Units", oProject(CStr(iCase)).WaterFed.Flow.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("FeedPressure")
            ' Pass feed pressure is stage 1's first-vessel feed pressure plus that stage's
            ' plumbing pressure drop; for example, 15.0 + 0.3 gives 15.30. The same sum is stored
            ' in cBatch.dPassFeedPressure for this pass ID and reappears in the AdjustedFeed
            ' stream row.
            p1.SetAttribute("Value", FormatThis(objPass.Stages(1).PressureVessels(1).feed_stream.Pressure.Value + objPass.Stages(1).PressDropInPlumbing.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.Stages(1).PressureVessels(1).feed_stream.Pressure.Unit)
            c.AppendChild(p1)
            cBatch.dPassFeedPressure(objPass.ID) = objPass.Stages(1).PressureVessels(1).feed_stream.Pressure.Value + objPass.Stages(1).PressDropInPlumbing.Value

            p1 = Results.CreateElement("FoulingFactor")
            ' No pattern is given, so the default two-decimal pattern applies when the factor is
            ' Single or Double. An integer factor prints as is, and any other type prints as NaN.
            p1.SetAttribute("Value", FormatThis(objPass.fouling_factor))   'note: fouling factor stored at pass level but set at system level
            c.AppendChild(p1)

            p1 = Results.CreateElement("ChemDose")
            ' Pass 1 reports the case-level acid dose and dosing chemical. Every later pass
            ' reports its own side-feed dose and chemical instead.
            If objPass.ID = 1 Then
                p1.SetAttribute("Value", FormatThis(oProject(CStr(iCase)).AcidAdded.Value, "#####0.00"))
                p1.SetAttribute("Units", oProject(CStr(iCase)).AcidAdded.Unit)
                p1.SetAttribute("ChemName", oProject(CStr(iCase)).Dosing_Chem.RName)
            Else
                p1.SetAttribute("Value", FormatThis(objPass.SideFeed.Dosing_Amt.Value, "#####0.00"))
                p1.SetAttribute("Units", objPass.SideFeed.Dosing_Amt.Unit)
                p1.SetAttribute("ChemName", objPass.SideFeed.Dosing_Chem.RName)
            End If
            c.AppendChild(p1)

            p1 = Results.CreateElement("WaterType")
            p1.SetAttribute("Value", objPass.feed_stream.Water_Type)
            c.AppendChild(p1)

            p1 = Results.CreateElement("TotalActiveArea")
            p1.SetAttribute("Value", FormatThis(objPass.TotalArea.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.TotalArea.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("NumberElements")
            ' For each stage, the element count adds PVs times the elements in the first vessel,
            ' with one element fewer for stage 1 of pass 1 under permeate split. For example, 10
            ' PVs of 7 elements in stage 1 with split gives 60, and 5 PVs of 7 in stage 2 adds 35,
            ' for 95. The mean NDP below divides by this total, so both must count elements the
            ' same way.
            nTotalElements = 0
            iEleCount = 0
            For Each objStage In objPass.Stages
                iEleCount = objStage.PressureVessels(1).Elements.Count
                If objPass.ID = 1 And objStage.ID = 1 And cState.bPermeateSplit Then
                    iEleCount -= 1
                End If
                nTotalElements += objStage.Num_PVs * iEleCount
            Next
            p1.SetAttribute("Value", CStr(nTotalElements))
            c.AppendChild(p1)

            p1 = Results.CreateElement("PermeateFlow")
            p1.SetAttribute("Value", FormatThis(objPass.permeate_stream.Flow.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.permeate_stream.Flow.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("BlendedPermeateFlow")
            p1.SetAttribute("Value", FormatThis(oProject(CStr(iCase)).RO_System.permeate_stream.Flow.Value, "#####0.00"))
            p1.SetAttribute("Units", oProject(CStr(iCase)).RO_System.permeate_stream.Flow.Unit)
            c.AppendChild(p1)

            ' SplitStream is written on every pass while split is on, but nPermeateSplit is read
            ' only on pass 1. A later pass therefore shows pass 1's split flow with its own flow
            ' unit. Pass 2 also adds TotalSystemProduct, its own permeate flow plus that split
            ' flow; for example, 40 + 10 gives 50.00.
            If cState.bPermeateSplit Then
                p1 = Results.CreateElement("SplitStream")
                If objPass.ID = 1 Then
                    nPermeateSplit = objPass.PermeateSplitFlow.Value
                    cBatch.dFrontPermSplitFlow = objPass.PermeateSplitFlow.Value
                End If
                p1.SetAttribute("Value", FormatThis(nPermeateSplit, "#####0.00"))
                p1.SetAttribute("Units", objPass.permeate_stream.Flow.Unit)
                c.AppendChild(p1)
                If objPass.ID = 2 Then
                    Dim nFrontPermFlow As Double
                    nFrontPermFlow = objPass.permeate_stream.Flow.Value + nPermeateSplit
                    p1 = Results.CreateElement("TotalSystemProduct")
                    p1.SetAttribute("Value", FormatThis(nFrontPermFlow, "#####0.00"))
                    p1.SetAttribute("Units", objPass.permeate_stream.Flow.Unit)
                    c.AppendChild(p1)
                End If
            End If

            ' Pass 1 refreshes nPermeateSplit even when split is off, so the value later passes
            ' see is pass 1's split flow.
            If objPass.ID = 1 Then
                nPermeateSplit = objPass.PermeateSplitFlow.Value
            End If

            p1 = Results.CreateElement("Recovery")
            ' Pass recovery is the pass permeate flow over the pass feed flow, as a percent; for
            ' example, 75 over 100 gives 75.00. SystemRecovery uses the system's permeate and feed
            ' streams instead and repeats the same figure on every pass.
            p1.SetAttribute("Value", FormatThis(100 * (objPass.permeate_stream.Flow.Value / objPass.feed_stream.Flow.Value), "#####0.00"))
            p1.SetAttribute("Units", "%")
            c.AppendChild(p1)

            p1 = Results.CreateElement("SystemRecovery")
            p1.SetAttribute("Value", FormatThis(100 * (oProject(CStr(iCase)).RO_System.permeate_stream.Flow.Value / oProject(CStr(iCase)).RO_System.feed_stream.Flow.Value), "#####0.00"))
            p1.SetAttribute("Units", "%")
            c.AppendChild(p1)

            p1 = Results.CreateElement("FeedTemperature")
            ' The temperature value comes from cState.dTemperature at one decimal, not from the
            ' stream. Only its unit is taken from the pass feed stream.
            p1.SetAttribute("Value", FormatThis(cState.dTemperature, "0.0"))
            p1.SetAttribute("Units", objPass.feed_stream.Temperature.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("OsmoticPressureFeed")
            p1.SetAttribute("Value", FormatThis(objPass.feed_stream.OsmoticPressure.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.feed_stream.OsmoticPressure.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("OsmoticPressureConcentrate")
            p1.SetAttribute("Value", FormatThis(objPass.Concentrate_Stream.OsmoticPressure.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.Concentrate_Stream.OsmoticPressure.Unit)
            c.AppendChild(p1)

            ' Mean osmotic pressure is the plain average of feed and concentrate; for example, 2.0
            ' and 6.0 give 4.00. The same variable is overwritten per stage in the stage loop, so
            ' this value holds only until then.
            nPassFeedOsmoticP = (objPass.Concentrate_Stream.OsmoticPressure.Value + objPass.feed_stream.OsmoticPressure.Value) / 2

            p1 = Results.CreateElement("OsmoticPressureMean")
            p1.SetAttribute("Value", FormatThis(nPassFeedOsmoticP, "#####0.00"))
            p1.SetAttribute("Units", objPass.Concentrate_Stream.OsmoticPressure.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("FeedTDS")
            p1.SetAttribute("Value", FormatThis(objPass.feed_stream.TDS.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.feed_stream.TDS.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("SidestreamFlow")
            ' SideStream goes to FormatThis as is, so its numeric type decides between a plain
            ' integer, two decimals or NaN.
            p1.SetAttribute("Value", FormatThis(objPass.SideStream, "#####0.00"))
            p1.SetAttribute("Units", objPass.feed_stream.Flow.Unit)
            c.AppendChild(p1)

            p1 = Results.CreateElement("SidestreamRatio")
            ' The ratio exists only when there are exactly two passes: pass 2 concentrate TDS over
            ' pass 1 feed TDS. For example, 500 over 1000 gives 0.50 "times feed", shown on both
            ' passes. With any other pass count, both attributes hold a single space rather than
            ' being left out.
            If oProject(CStr(iCase)).RO_System.Passes.Count = 2 Then
                p1.SetAttribute("Value", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.TDS.Value / oProject(CStr(iCase)).RO_System.Passes(1).feed_stream.TDS.Value, "#####0.00"))
                p1.SetAttribute("Units", "times feed")
            Else
                p1.SetAttribute("Value", " ")
                p1.SetAttribute("Units", " ")
            End If
            c.AppendChild(p1)

            p1 = Results.CreateElement("AverageSystemFlux")
            p1.SetAttribute("Value", FormatThis(objPass.Ave_Flux.Value, "#####0.00"))
            p1.SetAttribute("Units", objPass.Ave_Flux.Unit)
            c.AppendChild(p1)
            ' The average flux is copied to cBatch.dPassAvgFlux at the pass ID, next to the feed
            ' pressure stored earlier.
            cBatch.dPassAvgFlux(objPass.ID) = objPass.Ave_Flux.Value

            p.AppendChild(c)

            'Stage Summary -------------------------------------------------------------------
            p2 = Results.CreateElement("StageSummary")

            ' StageSummary holds one Stage element per stage, containing element rows, stage
            ' streams and impurities. The same loop accumulates booster power and the
            ' element-weighted NDP for the pass.
            For Each objStage In objPass.Stages
                Dim nStageID As String = CStr(objStage.ID)

                ' Under permeate split, pass 1's first two stages are shown as 1F and 1R and later
                ' stages move down by one, so IDs 1, 2 and 3 become 1F, 1R and 2. The front and
                ' rear permeate TDS and the rear permeate flow are stored in cBatch at this point.
                If cState.bPermeateSplit Then
                    If objPass.PassNum = 1 And objStage.ID = 1 Then
                        nStageID = "1F"
                        cBatch.dFrontPermSplitTDS = objStage.permeate_stream.TDS.Value
                    End If
                    If objPass.PassNum = 1 And objStage.ID = 2 Then
                        nStageID = "1R"
                        cBatch.dRearPermSplitFlow = objStage.permeate_stream.Flow.Value
                        cBatch.dRearPermSplitTDS = objStage.permeate_stream.TDS.Value
                    End If
                    If objPass.PassNum = 1 And objStage.ID > 2 Then
                        nStageID = CStr(objStage.ID - 1)
                    End If
                End If

                c = Results.CreateElement("Stage")
                c.SetAttribute("Name", nStageID)
                ' The product name and the PV count come from the first vessel's first element and
                ' the stage. Every per-element figure below also reads only PressureVessels(1).
                c.SetAttribute("Element", objStage.PressureVessels.Item(1).Elements.Item(1).ProdName)
                c.SetAttribute("NumberPV", CStr(objStage.Num_PVs))
                If cState.bPermeateSplit And objPass.PassNum = 1 Then
                    Dim nElementFlowRunningCount As Double
                    nElementFlowRunningCount = cState.dElementFlows(0)
                    For ElementNum = 1 To cState.dElementFlows.GetUpperBound(0)
                        If objPass.PermeateSplitFlow.Value < nElementFlowRunningCount Then Exit For
                        nElementFlowRunningCount += cState.dElementFlows(ElementNum)
                    Next
                    ' Under split, stage 1 shows its element count minus one plus
                    ' cState.dElementSplitPercent, and stage 2 shows its count minus that same
                    ' value, so the pair sums to the combined count minus one. For example, 7
                    ' elements each with 0.4 gives 6.4000 and 6.6000. The "#.0000" pattern has no
                    ' leading zero, so 0.5 would print as .5000.
                    Select Case objStage.ID
                        Case 1
                            nElementDisScale = (objStage.PressureVessels.Item(1).Elements.Count - 1) + cState.dElementSplitPercent
                            c.SetAttribute("NumberElements", nElementDisScale.ToString("#.0000"))
                        Case 2
                            nElementDisScale = objStage.PressureVessels.Item(1).Elements.Count - cState.dElementSplitPercent
                            c.SetAttribute("NumberElements", nElementDisScale.ToString("#.0000"))
                        Case Else
                            c.SetAttribute("NumberElements", CStr(objStage.PressureVessels.Item(1).Elements.Count))
                    End Select
                Else
                    c.SetAttribute("NumberElements", CStr(objStage.PressureVessels.Item(1).Elements.Count))
                End If

                ' Element rows number the first vessel's elements from 1. The first element also
                ' sets the stage's FlowUnit and PressUnit attributes, and TDSUnit is taken from
                ' the pass permeate.
                iEleCount = 0
                For Each objElement In objStage.PressureVessels(1).Elements

                    iEleCount += 1
                    If iEleCount = 1 Then   'get units that apply to all elements
                        c.SetAttribute("FlowUnit", objElement.permeate_stream.Flow.Unit)
                        c.SetAttribute("TDSUnit", objPass.permeate_stream.TDS.Unit)
                        c.SetAttribute("PressUnit", objElement.feed_stream.Pressure.Unit)
                    End If

                    p1 = Results.CreateElement("Element")
                    p1.SetAttribute("Number", CStr(iEleCount))
                    ' Element recovery is a fraction, unlike the percent in the pass summary; for
                    ' example, 1.2 permeate over 10 feed gives 0.12. A zero feed flow gives N/A
                    ' instead of a division.
                    If objElement.feed_stream.Flow.Value = 0 Then
                        p1.SetAttribute("Recovery", "N/A")
                    Else
                        p1.SetAttribute("Recovery", FormatThis(objElement.permeate_stream.Flow.Value / objElement.feed_stream.Flow.Value, "#####0.00"))
                    End If
                    p1.SetAttribute("PermeateFlow", FormatThis(objElement.permeate_stream.Flow.Value, "#####0.00"))
                    p1.SetAttribute("PermeateTDS", FormatThis(objElement.permeate_stream.TDS.Value, "#####0.00"))
                    p1.SetAttribute("FeedFlow", FormatThis(objElement.feed_stream.Flow.Value, "#####0.00"))
                    p1.SetAttribute("FeedTDS", FormatThis(objElement.feed_stream.TDS.Value, "#####0.00"))
                    p1.SetAttribute("FeedPressure", FormatThis(objElement.feed_stream.Pressure.Value, "#####0.00"))

                    c.AppendChild(p1)
                Next
                p1 = Results.CreateElement("FeedFlow")
                p1.SetAttribute("Value", FormatThis(objStage.feed_stream.Flow.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.feed_stream.Flow.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("FeedPressure")

                ' Pressures of 1000 or more switch to one decimal with "#.0", so 1234.567 gives
                ' 1234.6 while 987.654 gives 987.65. Concentrate pressure follows the same rule,
                ' and permeate TDS does the same with a threshold of 10000.
                If objStage.PressureVessels(1).feed_stream.Pressure.Value >= 1000 Then
                    p1.SetAttribute("Value", FormatThis(objStage.PressureVessels(1).feed_stream.Pressure.Value, "#.0"))
                Else
                    p1.SetAttribute("Value", FormatThis(objStage.PressureVessels(1).feed_stream.Pressure.Value, "#####0.00"))
                End If
                p1.SetAttribute("Units", objStage.PressureVessels(1).feed_stream.Pressure.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("RecircFlow")
                ' The recirculation flow is written for every stage, including stages where it is
                ' zero.
                p1.SetAttribute("Value", FormatThis(objStage.RecircleStream.Flow.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.RecircleStream.Flow.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("ConcFlow")
                p1.SetAttribute("Value", FormatThis(objStage.Concentrate_Stream.Flow.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.Concentrate_Stream.Flow.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("ConcPress")
                If objStage.Concentrate_Stream.Pressure.Value >= 1000 Then
                    p1.SetAttribute("Value", FormatThis(objStage.Concentrate_Stream.Pressure.Value, "#.0"))
                Else
                    p1.SetAttribute("Value", FormatThis(objStage.Concentrate_Stream.Pressure.Value, "#####0.00"))
                End If
                p1.SetAttribute("Units", objStage.Concentrate_Stream.Pressure.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("PermFlow")
                p1.SetAttribute("Value", FormatThis(objStage.permeate_stream.Flow.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.permeate_stream.Flow.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("AvgFlux")
                p1.SetAttribute("Value", FormatThis(objStage.Ave_Flux.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.Ave_Flux.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("PermPress")
                ' PermPress shows the stage BackPressure value but carries the permeate stream's
                ' pressure unit.
                p1.SetAttribute("Value", FormatThis(objStage.BackPressure.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.permeate_stream.Pressure.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("BoostPress")
                p1.SetAttribute("Value", FormatThis(objStage.BoosterPump.Pressure.Value, "#####0.00"))
                p1.SetAttribute("Units", objStage.BoosterPump.Pressure.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("PermTDS")
                If objStage.permeate_stream.TDS.Value >= 10000 Then
                    p1.SetAttribute("Value", FormatThis(objStage.permeate_stream.TDS.Value, "#.0"))
                Else
                    p1.SetAttribute("Value", FormatThis(objStage.permeate_stream.TDS.Value, "#####0.00"))
                End If
                p1.SetAttribute("Units", objPass.permeate_stream.TDS.Unit)
                c.AppendChild(p1)

                p1 = Results.CreateElement("ConcentrateImpurities")
                ' AddImpurityToStage reports NH4 with free NH3 added, without changing the stream.
                AddImpurityToStage(oProject(CStr(iCase)), p1, objStage.Concentrate_Stream, objPass.ID, objStage.ID)
                c.AppendChild(p1)

                ' The concentrate row is filled first and the permeate row second. Under split,
                ' AddImpurityToStage stores its boron in cBatch for pass 1 stages 1 and 2 on each
                ' call, so the value left there is the permeate's.
                p1 = Results.CreateElement("PermeateImpurities")
                AddImpurityToStage(oProject(CStr(iCase)), p1, objStage.permeate_stream, objPass.ID, objStage.ID)
                c.AppendChild(p1)


                ' Booster power is summed over the stages here. The pass's main pump is added
                ' once, after the loop.
                nTotalPower += objStage.BoosterPump.PumpPower.Value

                ' Stage NDP uses the first-vessel feed pressure and the stage concentrate
                ' pressure. For example, feed 15 and concentrate 13 give a mean of 14. Osmotic
                ' feed 2 and concentrate 4 average to 3, and subtracting permeate osmotic pressure
                ' 0.1 leaves 2.9, so the stage NDP is 11.1.
                nPassFeedPressure = objStage.PressureVessels(1).feed_stream.Pressure.Value
                nPassConPressure = objStage.Concentrate_Stream.Pressure.Value
                nPassFeedOsmoticP = objStage.PressureVessels(1).feed_stream.OsmoticPressure.Value
                nPassConOsmoticP = objStage.Concentrate_Stream.OsmoticPressure.Value
                nPassPermOsmoticP = objStage.PressureVessels(1).permeate_stream.OsmoticPressure.Value


                ndpAve = (nPassFeedPressure + nPassConPressure) / 2
                ndpAve = ndpAve - ((nPassFeedOsmoticP + nPassConOsmoticP) / 2 - nPassPermOsmoticP)
                ' Each stage's NDP is weighted by its element count (PVs times elements in the
                ' first vessel, one fewer as in the pass summary under split), so the pass mean is element-weighted.
                nTotalNDP = nTotalNDP + (ndpAve * (objStage.Num_PVs * (objStage.PressureVessels(1).Elements.Count - If(objPass.ID = 1 And objStage.ID = 1 And cState.bPermeateSplit, 1, 0))))  'multiply by total number PVs in pass

                p2.AppendChild(c)
            Next
            p.AppendChild(p2)

            ' Dividing the weighted sum by nTotalElements gives the pass mean. For example, 60
            ' elements at 11.1 and 35 at 9.0 sum to 981, which over 95 gives 10.33.
            nTotalNDP = nTotalNDP / nTotalElements
            c = Results.CreateElement("MeanNetDrivingPressure")
            c.SetAttribute("Value", FormatThis(nTotalNDP, "#####0.00"))
            c.SetAttribute("Units", objPass.Concentrate_Stream.Pressure.Unit)
            p.AppendChild(c)

            ' PassPower is the booster power plus the pass pump's power, and its unit attribute is
            ' the fixed text kW.
            nTotalPower = nTotalPower + objPass.Pump.PumpPower.Value

            c = Results.CreateElement("PassPower")
            c.SetAttribute("Value", FormatThis(nTotalPower, "#####0.00"))
            c.SetAttribute("Units", "kW")
            p.AppendChild(c)

            c = Results.CreateElement("SpecificEnergy")
            ' Specific energy divides pass power by a product flow. For the last pass with
            ' permeate blending, the flow is the system permeate from FindStream code 8, which the
            ' last-pass condition makes FindStream return. Otherwise the pass permeate is used.
            ' The result goes into the report and also back onto the pass through
            ' Passes(PassNum).SpecificEnergy.
            If oProject(CStr(iCase)).RO_System.bBlendPermeate And objPass.PassNum = oProject(CStr(iCase)).RO_System.Passes.Count Then
                objStream = FindStream(oProject(CStr(iCase)).RO_System, objPass, "8")
                CalcSpecificEnergy(nTotalPower, objStream.Flow, tmpPassSpecEnergy, tmpPassSpecEnergyUnits)
            Else
                CalcSpecificEnergy(nTotalPower, objPass.permeate_stream.Flow, tmpPassSpecEnergy, tmpPassSpecEnergyUnits)
            End If
            c.SetAttribute("Value", FormatThis(tmpPassSpecEnergy, "#####0.00"))
            c.SetAttribute("Units", tmpPassSpecEnergyUnits)
            oProject(CStr(iCase)).RO_System.Passes(objPass.PassNum).SpecificEnergy = tmpPassSpecEnergy
            p.AppendChild(c)

            'Pass Streams-------------------------------------------------------------------
            p1 = Results.CreateElement("PassStreams")
            ' PassStreams starts with the feed to the pass, and pass 1 uses the case's raw feed as
            ' stream 1. pH and CO2 are numbers only when ions were entered. CO2 is Equi_CO2 times
            ' 44, so 0.5 gives 22.00.
            If objPass.ID = 1 Then 'get feed to pass 1
                c = Results.CreateElement("RawFeed")
                c.SetAttribute("StreamNumber", "1")
                c.SetAttribute("Flow", FormatThis(oProject(CStr(iCase)).WaterFed.Flow.Value, "#####0.00"))
                c.SetAttribute("Pressure", FormatThis(oProject(CStr(iCase)).WaterFed.Pressure.Value, "#####0.00"))
                c.SetAttribute("TDS", FormatThis(oProject(CStr(iCase)).WaterFed.TDS.Value, "#####0.00"))
                If oProject(CStr(iCase)).EnterIons Then
                    c.SetAttribute("pH", FormatThis(oProject(CStr(iCase)).WaterFed.pH, "#####0.00"))
                    c.SetAttribute("CO2", FormatThis(oProject(CStr(iCase)).WaterFed.Equi_CO2 * 44, "#####0.00"))
                Else
                    c.SetAttribute("pH", "N/A")
                    c.SetAttribute("CO2", "N/A")
                End If

                nBoron = 0.0

                ' Each impurity becomes an attribute named by its Short_Name. Boron sums H3BO3
                ' over 61.83 and H2BO3 over 60.83, then multiplies by 10.81, so 61.83 of H3BO3
                ' alone gives 10.81. An H2CO3 entry overwrites CO2 with its concentration times
                ' 44/62 at the default pattern, so 62 gives 44.00, even when ions were not entered
                ' and CO2 had been set to N/A.
                For Each objImpurity In oProject(CStr(iCase)).WaterFed.Impurities
                    c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                    If objImpurity.Component.Short_Name = "H3BO3" Then
                        nBoron += objImpurity.Concentration.Value / 61.83
                    End If
                    If objImpurity.Component.Short_Name = "H2BO3" Then
                        nBoron += objImpurity.Concentration.Value / 60.83
                    End If
                    If objImpurity.Component.Short_Name = "H2CO3" Then
                        c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                    End If
                Next
                c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
                ' The boron of pass 1's raw feed is stored on the system as FeedBoron; no other
                ' stream row in this method sets it.
                oProject(CStr(iCase)).RO_System.FeedBoron = nBoron * 10.81
                p1.AppendChild(c)
            Else 'get feed to pass 2
                ' A later pass shows as its feed the permeate of Pass1Con, which the end of each
                ' iteration sets to the pass just handled. Pass 2 therefore sees pass 1, and a
                ' third pass would see pass 2. The pressure is a fixed dash.
                c = Results.CreateElement("RawFeed")       ' Permeate from Pass 1 is treated as a "raw feed" for Pass 2
                c.SetAttribute("StreamNumber", "1A")
                c.SetAttribute("Flow", FormatThis(Pass1Con.permeate_stream.Flow.Value, "#####0.00"))
                c.SetAttribute("Pressure", "-")                                  'Blank
                c.SetAttribute("TDS", FormatThis(Pass1Con.permeate_stream.TDS.Value, "#####0.00"))
                If oProject(CStr(iCase)).EnterIons Then
                    c.SetAttribute("pH", FormatThis(Pass1Con.permeate_stream.pH, "#####0.00"))
                    c.SetAttribute("CO2", FormatThis(Pass1Con.permeate_stream.Equi_CO2 * 44, "#####0.00"))
                Else
                    c.SetAttribute("pH", "N/A")
                    c.SetAttribute("CO2", "N/A")
                End If

                nBoron = 0.0

                For Each objImpurity In Pass1Con.permeate_stream.Impurities
                    ' The same stream as pass 1's permeate, so NH4 is reported as there.
                    c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(ReportedConc(objImpurity), "#####0.00"))
                    If objImpurity.Component.Short_Name = "H3BO3" Then
                        nBoron += objImpurity.Concentration.Value / 61.83
                    End If
                    If objImpurity.Component.Short_Name = "H2BO3" Then
                        nBoron += objImpurity.Concentration.Value / 60.83
                    End If
                    If objImpurity.Component.Short_Name = "H2CO3" Then
                        c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                    End If
                Next
                c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
                p1.AppendChild(c)
            End If

            ' The InitialAdjustedFeed row exists only for recycling passes. Pass 1 reports the
            ' system feed stream and a later pass reports its own feed stream, and the row carries
            ' no StreamNumber attribute.
            If bHaveRecycle Then
                c = Results.CreateElement("InitialAdjustedFeed")
                If objPass.ID = 1 Then
                    c.SetAttribute("Flow", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Flow.Value, "#####0.00"))
                    c.SetAttribute("Pressure", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Pressure.Value, "#####0.00"))
                    c.SetAttribute("TDS", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.TDS.Value, "#####0.00"))
                    If oProject(CStr(iCase)).EnterIons Then
                        c.SetAttribute("pH", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.pH, "#####0.00"))
                        c.SetAttribute("CO2", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Equi_CO2 * 44, "#####0.00"))
                    Else
                        c.SetAttribute("pH", "N/A")
                        c.SetAttribute("CO2", "N/A")
                    End If

                    nBoron = 0.0

                    For Each objImpurity In oProject(CStr(iCase)).RO_System.feed_stream.Impurities
                        c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                        If objImpurity.Component.Short_Name = "H3BO3" Then
                            nBoron += objImpurity.Concentration.Value / 61.83
                        End If
                        If objImpurity.Component.Short_Name = "H2BO3" Then
                            nBoron += objImpurity.Concentration.Value / 60.83
                        End If
                        If objImpurity.Component.Short_Name = "H2CO3" Then
                            c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                        End If
                    Next
                    c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
                Else
                    c.SetAttribute("Flow", FormatThis(objPass.feed_stream.Flow.Value, "#####0.00"))
                    c.SetAttribute("Pressure", FormatThis(objPass.feed_stream.Pressure.Value, "#####0.00"))
                    c.SetAttribute("TDS", FormatThis(objPass.feed_stream.TDS.Value, "#####0.00"))
                    If oProject(CStr(iCase)).EnterIons Then
                        c.SetAttribute("pH", FormatThis(objPass.feed_stream.pH, "#####0.00"))
                        c.SetAttribute("CO2", FormatThis(objPass.feed_stream.Equi_CO2 * 44, "#####0.00"))
                    Else
                        c.SetAttribute("pH", "N/A")
                        c.SetAttribute("CO2", "N/A")
                    End If

                    nBoron = 0.0

                    For Each objImpurity In objPass.feed_stream.Impurities
                        c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                        If objImpurity.Component.Short_Name = "H3BO3" Then
                            nBoron += objImpurity.Concentration.Value / 61.83
                        End If
                        If objImpurity.Component.Short_Name = "H2BO3" Then
                            nBoron += objImpurity.Concentration.Value / 60.83
                        End If
                        If objImpurity.Component.Short_Name = "H2CO3" Then
                            c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                        End If
                    Next
                    c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
                End If
                p1.AppendChild(c)
            End If

            If objPass.PassNum = 1 Then
                ' Stream 2, the feed entering the pass, is added in three cases: on pass 1 with
                ' RecircOption above 1, on a single-pass system that blends permeate, and on any
                ' later pass when blending is on. AddStream writes nothing if FindStream returns
                ' Nothing.
                If objPass.RecircOption > 1 Or (oProject(CStr(iCase)).RO_System.bBlendPermeate And oProject(CStr(iCase)).RO_System.Passes.Count = 1) Then
                    AddStream(oProject, iCase, objPass, "2", Results, p1)
                End If
            ElseIf oProject(CStr(iCase)).RO_System.bBlendPermeate Then     'last pass and permeate blending selected
                AddStream(oProject, iCase, objPass, "2", Results, p1)
            End If

            ' AdjustedFeed is stage 1's feed, numbered 3 on pass 1 and 3A on later passes. It
            ' shows the same plumbing-adjusted pressure as the pass summary.
            c = Results.CreateElement("AdjustedFeed")
            c.SetAttribute("StreamNumber", IIf(objPass.PassNum = 1, "3", "3A"))
            c.SetAttribute("Flow", FormatThis(objPass.Stages(1).feed_stream.Flow.Value, "#####0.00"))
            c.SetAttribute("Pressure", FormatThis(objPass.Stages(1).PressureVessels(1).feed_stream.Pressure.Value + objPass.Stages(1).PressDropInPlumbing.Value, "#####0.00"))
            c.SetAttribute("TDS", FormatThis(objPass.Stages(1).feed_stream.TDS.Value, "#####0.00"))
            If oProject(CStr(iCase)).EnterIons Then
                c.SetAttribute("pH", FormatThis(objPass.Stages(1).feed_stream.pH, "#####0.00"))
                c.SetAttribute("CO2", FormatThis(objPass.Stages(1).feed_stream.Equi_CO2 * 44, "#####0.00"))
            Else
                c.SetAttribute("pH", "N/A")
                c.SetAttribute("CO2", "N/A")
            End If

            nBoron = 0.0

            For Each objImpurity In objPass.Stages(1).feed_stream.Impurities
                c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                If objImpurity.Component.Short_Name = "H3BO3" Then
                    nBoron += objImpurity.Concentration.Value / 61.83
                End If
                If objImpurity.Component.Short_Name = "H2BO3" Then
                    nBoron += objImpurity.Concentration.Value / 60.83
                End If
                If objImpurity.Component.Short_Name = "H2CO3" Then
                    c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                End If
            Next
            c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
            p1.AppendChild(c)

            If objPass.StageRecirc Then     'recirc ratio > 1
                AddStream(oProject, iCase, objPass, "4", Results, p1)
            End If

            ' With stage recirculation, AddStream lists the last stage's concentrate as stream 5.
            ' This row is then numbered 6 on pass 1, or 6A on a later pass when the previous
            ' pass's RecircOption is 1 or below. Without stage recirculation, pass 1 uses 5. A
            ' later pass uses 5A, or, when the previous pass recirculates, lists stream 5 through
            ' AddStream, which makes it 5A on pass 2. In the remaining cases the row has no
            ' StreamNumber attribute.
            c = Results.CreateElement("Concentrate")
            If objPass.StageRecirc Then     'pass has a recirc stream and concentrate is diverted to recirc flow
                AddStream(oProject, iCase, objPass, "5", Results, p1)
                If objPass.PassNum = 1 Then
                    c.SetAttribute("StreamNumber", "6")
                Else
                    If Pass1Con.RecircOption <= 1 Then
                        c.SetAttribute("StreamNumber", "6A")
                    End If
                End If
            ElseIf objPass.PassNum = 1 Then
                c.SetAttribute("StreamNumber", "5")
            Else
                If Pass1Con.RecircOption > 1 Then
                    AddStream(oProject, iCase, objPass, "5", Results, p1)
                Else
                    c.SetAttribute("StreamNumber", "5A")
                End If
            End If
            c.SetAttribute("Flow", FormatThis(objPass.Concentrate_Stream.Flow.Value, "#####0.00"))
            c.SetAttribute("Pressure", FormatThis(objPass.Concentrate_Stream.Pressure.Value, "#####0.00"))
            c.SetAttribute("TDS", FormatThis(objPass.Concentrate_Stream.TDS.Value, "#####0.00"))
            If oProject(CStr(iCase)).EnterIons Then
                c.SetAttribute("pH", FormatThis(objPass.Concentrate_Stream.pH, "#####0.00"))
                c.SetAttribute("CO2", FormatThis(objPass.Concentrate_Stream.Equi_CO2 * 44, "#####0.00"))
            Else
                c.SetAttribute("pH", "N/A")
                c.SetAttribute("CO2", "N/A")
            End If

            nBoron = 0.0

            For Each objImpurity In objPass.Concentrate_Stream.Impurities
                c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                If objImpurity.Component.Short_Name = "H3BO3" Then
                    nBoron += objImpurity.Concentration.Value / 61.83
                End If
                If objImpurity.Component.Short_Name = "H2BO3" Then
                    nBoron += objImpurity.Concentration.Value / 60.83
                End If
                If objImpurity.Component.Short_Name = "H2CO3" Then
                    c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                End If
            Next
            c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
            p1.AppendChild(c)

            ' When the previous pass recirculates, pass 2 also lists stream 6A, from the system
            ' divergence fed by its concentrate, after the concentrate row.
            If objPass.PassNum = 2 AndAlso Pass1Con.RecircOption > 1 Then
                AddStream(oProject, iCase, objPass, "6", Results, p1)
            End If

            c = Results.CreateElement("Permeate")
            ' Permeate is numbered 7 on pass 1 and 7A on later passes. Its flow and TDS go into
            ' cBatch indexed by PassNum, while its boron is stored indexed by ID.
            c.SetAttribute("StreamNumber", IIf(objPass.PassNum = 1, "7", "7A"))
            c.SetAttribute("Flow", FormatThis(objPass.permeate_stream.Flow.Value, "#####0.00"))
            cBatch.dPassPermFlow(objPass.PassNum) = objPass.permeate_stream.Flow.Value
            c.SetAttribute("Pressure", "-")
            c.SetAttribute("TDS", FormatThis(objPass.permeate_stream.TDS.Value, "#####0.00"))
            cBatch.dPassPermTDS(objPass.PassNum) = objPass.permeate_stream.TDS.Value


            If oProject(CStr(iCase)).EnterIons Then
                c.SetAttribute("pH", FormatThis(objPass.permeate_stream.pH, "#####0.00"))
                c.SetAttribute("CO2", FormatThis(objPass.permeate_stream.Equi_CO2 * 44, "#####0.00"))
            Else
                c.SetAttribute("pH", "N/A")
                c.SetAttribute("CO2", "N/A")
            End If

            nBoron = 0.0

            For Each objImpurity In objPass.permeate_stream.Impurities
                c.SetAttribute(objImpurity.Component.Short_Name, FormatThis(ReportedConc(objImpurity), "#####0.00"))
                If objImpurity.Component.Short_Name = "H3BO3" Then
                    nBoron += objImpurity.Concentration.Value / 61.83
                End If
                If objImpurity.Component.Short_Name = "H2BO3" Then
                    nBoron += objImpurity.Concentration.Value / 60.83
                End If
                If objImpurity.Component.Short_Name = "H2CO3" Then
                    c.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                End If
            Next
            c.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
            cBatch.dPassPermBoron(objPass.ID) = nBoron * 10.81   'output for Batch Report
            p1.AppendChild(c)

            If oProject(CStr(iCase)).RO_System.bBlendPermeate Then  'System product stream -- not a PassStream so use "passID B"
                AddStream(oProject, iCase, objPass, "B", Results, p1)
            End If

            ' Stream R is the output of that same divergence that does not leave as system
            ' concentrate. It is listed on pass 2 when the previous pass recirculates.
            If objPass.PassNum = 2 AndAlso Pass1Con.RecircOption > 1 Then
                AddStream(oProject, iCase, objPass, "R", Results, p1)
            End If

            ' Stream 8 is the system permeate. FindStream returns it only for the last pass, so on
            ' earlier passes AddStream writes nothing.
            If oProject(CStr(iCase)).RO_System.bBlendPermeate Then
                AddStream(oProject, iCase, objPass, "8", Results, p1)
            End If

            p.AppendChild(p1)

            ' The split row is added only when split is enabled and its results were computed. p1
            ' is already the last child of p, so appending it again moves it in place rather than
            ' copying it, and the split row ends up inside PassStreams.
            If cState.bPermeateSplit And cState.bPermeateSplitComputed Then
                AddSplitStream(oProject, iCase, objPass, "S", Results, p1)
                p.AppendChild(p1)
            End If

            'Set Design Warnings for pass----------------------------------------------------
            p1 = Results.CreateElement("DesignWarnings")
            If objPass.DesignInfo.Count > 0 Then
                For Each DesignMsg In objPass.DesignInfo
                    c = Results.CreateElement("Warning")
                    ' A message containing "|" is split into text and numbered parameters, so
                    ' "msg|a|b" gives the text msg with P1=a and P2=b. A message without "|" is
                    ' used whole. An empty list yields a single "-None-" warning, so the section
                    ' is never empty.
                    nPosition = InStr(CStr(DesignMsg), "|")
                    If nPosition > 0 Then
                        arrStringInfo = Split(CStr(DesignMsg), "|")
                        c.InnerText = arrStringInfo(0)
                        For ElementNum = 1 To UBound(arrStringInfo)
                            c.SetAttribute("P" & ElementNum, arrStringInfo(ElementNum))
                        Next
                    Else
                        c.InnerText = CStr(DesignMsg)
                    End If
                    p1.AppendChild(c)
                Next
            Else
                c = Results.CreateElement("Warning")
                c.InnerText = "-None-"
                p1.AppendChild(c)
            End If
            p.AppendChild(p1)

            'set Solubility warnings for pass------------------------------------------------
            p1 = Results.CreateElement("SolubilityWarnings")
            ' Solubility warnings come from the pass concentrate stream and follow the same "|"
            ' splitting and "-None-" rule as design warnings.
            If objPass.Concentrate_Stream.Warnings.Count > 0 Then
                For Each WarningMsg In objPass.Concentrate_Stream.Warnings
                    c = Results.CreateElement("Warning")
                    nPosition = InStr(CStr(WarningMsg), "|")
                    If nPosition > 0 Then
                        arrStringInfo = Split(CStr(WarningMsg), "|")
                        c.InnerText = arrStringInfo(0)
                        For ElementNum = 1 To UBound(arrStringInfo)
                            c.SetAttribute("P" & ElementNum, arrStringInfo(ElementNum))
                        Next
                    Else
                        c.InnerText = CStr(WarningMsg)
                    End If
                    p1.AppendChild(c)
                Next
            Else
                c = Results.CreateElement("Warning")
                c.InnerText = "-None-"
                p1.AppendChild(c)
            End If
            p.AppendChild(p1)

            e.AppendChild(p)

            ' Pass1Con is set last so the next iteration can read this pass's permeate and
            ' RecircOption. On the first pass it is still unset, and every use of it is behind a
            ' check that the current pass is not pass 1.
            Pass1Con = objPass
        Next

        'Scaling calculations ------------------------------------------------------------
        If oProject(CStr(iCase)).EnterIons Then
            p = Results.CreateElement("ScalingCalculations")

            c = Results.CreateElement("Feed")
            c.SetAttribute("pH", FormatThis(oProject(CStr(iCase)).WaterFed.pH, "#####0.00"))
            c.SetAttribute("LSI", FormatThis(oProject(CStr(iCase)).WaterFed.Lsi, "#####0.00"))
            c.SetAttribute("StiffDavis", FormatThis(oProject(CStr(iCase)).WaterFed.StiffDavis, "#####0.00"))
            c.SetAttribute("IonStrength", FormatThis(oProject(CStr(iCase)).WaterFed.IonStrength, "#####0.00"))
            c.SetAttribute("TDS", FormatThis(oProject(CStr(iCase)).WaterFed.TDS.Value, "#####0.00"))
            c.SetAttribute("HCO3", FormatThis(oProject(CStr(iCase)).WaterFed.Impurities(9).Concentration.Value, "#####0.00"))
            c.SetAttribute("CO2", FormatThis(oProject(CStr(iCase)).WaterFed.Equi_CO2 * 44, "#####0.00"))
            c.SetAttribute("CO3", FormatThis(oProject(CStr(iCase)).WaterFed.Impurities(8).Concentration.Value, "#####0.00"))

            ' Saturation entries report Equiv_Conc, under a name that AttrCleanName has stripped
            ' of brackets. A bracketed name such as X(Y) is not a valid XML attribute name, so
            ' SetAttribute would throw.
            For Each objImpurity In oProject(CStr(iCase)).WaterFed.SaturatedChems
                c.SetAttribute(AttrCleanName(objImpurity.Component.Short_Name), FormatThis(objImpurity.Equiv_Conc.Value, "#####0.00")) 'objImpurity overwritten in this loop
            Next

            p.AppendChild(c)

            ' AdjustedFeed here is the system feed stream and Concentrate is pass 1's concentrate.
            ' Pass 2's concentrate follows only when the system has more than one pass.
            c = Results.CreateElement("AdjustedFeed")
            c.SetAttribute("pH", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.pH, "#####0.00"))
            c.SetAttribute("LSI", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Lsi, "#####0.00"))
            c.SetAttribute("StiffDavis", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.StiffDavis, "#####0.00"))
            c.SetAttribute("IonStrength", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.IonStrength, "#####0.00"))
            c.SetAttribute("TDS", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.TDS.Value, "#####0.00"))
            c.SetAttribute("HCO3", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Impurities(9).Concentration.Value, "#####0.00"))
            c.SetAttribute("CO2", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Equi_CO2 * 44, "#####0.00"))
            c.SetAttribute("CO3", FormatThis(oProject(CStr(iCase)).RO_System.feed_stream.Impurities(8).Concentration.Value, "#####0.00"))

            For Each objImpurity In oProject(CStr(iCase)).RO_System.feed_stream.SaturatedChems
                c.SetAttribute(AttrCleanName(objImpurity.Component.Short_Name), FormatThis(objImpurity.Equiv_Conc.Value, "#####0.00"))
            Next

            p.AppendChild(c)

            c = Results.CreateElement("Concentrate")
            c.SetAttribute("pH", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.pH, "#####0.00"))
            c.SetAttribute("LSI", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.Lsi, "#####0.00"))
            c.SetAttribute("StiffDavis", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.StiffDavis, "#####0.00"))
            c.SetAttribute("IonStrength", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.IonStrength, "#####0.00"))
            c.SetAttribute("TDS", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.TDS.Value, "#####0.00"))
            c.SetAttribute("HCO3", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.Impurities(9).Concentration.Value, "#####0.00"))
            c.SetAttribute("CO2", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.Equi_CO2 * 44, "#####0.00"))
            c.SetAttribute("CO3", FormatThis(oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.Impurities(8).Concentration.Value, "#####0.00"))

            For Each objImpurity In oProject(CStr(iCase)).RO_System.Passes(1).Concentrate_Stream.SaturatedChems
                c.SetAttribute(AttrCleanName(objImpurity.Component.Short_Name), FormatThis(objImpurity.Equiv_Conc.Value, "#####0.00"))
            Next

            p.AppendChild(c)

            If oProject(CStr(iCase)).RO_System.Passes.Count > 1 Then    'report pass 2 probability concentrate only if there is a second pass
                c = Results.CreateElement("Pass2Concentrate")
                c.SetAttribute("pH", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.pH, "#####0.00"))
                c.SetAttribute("LSI", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.Lsi, "#####0.00"))
                c.SetAttribute("StiffDavis", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.StiffDavis, "#####0.00"))
                c.SetAttribute("IonStrength", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.IonStrength, "#####0.00"))
                c.SetAttribute("TDS", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.TDS.Value, "#####0.00"))
                c.SetAttribute("HCO3", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.Impurities(9).Concentration.Value, "#####0.00"))
                c.SetAttribute("CO2", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.Equi_CO2 * 44, "#####0.00"))
                c.SetAttribute("CO3", FormatThis(oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.Impurities(8).Concentration.Value, "#####0.00"))

                For Each objImpurity In oProject(CStr(iCase)).RO_System.Passes(2).Concentrate_Stream.SaturatedChems
                    c.SetAttribute(AttrCleanName(objImpurity.Component.Short_Name), FormatThis(objImpurity.Equiv_Conc.Value, "#####0.00"))
                Next

                p.AppendChild(c)
            End If
            ' A Balance row appears only for a non-zero AddBalanceIon. A negative value reports
            ' Balance_Chem.Descs(1) and a positive one Descs(2), and the amount is the absolute
            ' value, so -2.5 gives 2.50.
            If oProject(CStr(iCase)).WaterFed.AddBalanceIon <> 0 Then       'report balance solute only if valid solute was added
                c = Results.CreateElement("Balance")
                If oProject(CStr(iCase)).WaterFed.AddBalanceIon < 0 Then
                    c.SetAttribute("Chem", CStr(oProject(CStr(iCase)).Balance_Chem.Descs(1))) 'this created a blank amount row because there was no cation (Na+) so report NaOH instead
                Else
                    c.SetAttribute("Chem", CStr(oProject(CStr(iCase)).Balance_Chem.Descs(2)))
                End If
                c.SetAttribute("Amount", FormatThis(Math.Abs(oProject(CStr(iCase)).WaterFed.AddBalanceIon), "#####0.00"))

                p.AppendChild(c)
            End If
        End If

        ' When ions were not entered, p still points at the last Pass element, which is already
        ' the root's last child, so this append leaves the tree unchanged.
        e.AppendChild(p)

        'Pass Elements ------------------------------------------------------------------
        For Each objPass In oProject(CStr(iCase)).RO_System.Passes
            p = Results.CreateElement("PassElements")
            p.SetAttribute("Name", CStr(objPass.ID))
            If oProject(CStr(iCase)).RO_System.Passes.Count > 1 Then
                p.SetAttribute("MultiPass", "1")
            End If
            For Each objStage In objPass.Stages
                c = Results.CreateElement("Stage")
                c.SetAttribute("Name", CStr(objStage.ID))
                iEleCount = 0
                For Each objElement In objStage.PressureVessels(1).Elements

                    iEleCount += 1
                    If iEleCount = 1 Then   'get units that apply to all elements
                        c.SetAttribute("FlowUnit", objElement.permeate_stream.Flow.Unit)
                        c.SetAttribute("TDSUnit", objPass.permeate_stream.TDS.Unit)
                        c.SetAttribute("PressUnit", objElement.feed_stream.Pressure.Unit)
                    End If

                    p1 = Results.CreateElement("Element")
                    p1.SetAttribute("Number", CStr(iEleCount))
                    If objElement.feed_stream.Flow.Value = 0 Then
                        p1.SetAttribute("Recovery", "N/A")
                    Else
                        p1.SetAttribute("Recovery", FormatThis(objElement.permeate_stream.Flow.Value / objElement.feed_stream.Flow.Value, "#####0.00"))
                    End If
                    p1.SetAttribute("PermeateFlow", FormatThis(objElement.permeate_stream.Flow.Value, "#####0.00"))
                    p1.SetAttribute("PermeateTDS", FormatThis(objElement.permeate_stream.TDS.Value, "#####0.00"))
                    p1.SetAttribute("FeedFlow", FormatThis(objElement.feed_stream.Flow.Value, "#####0.00"))
                    p1.SetAttribute("FeedTDS", FormatThis(objElement.feed_stream.TDS.Value, "#####0.00"))
                    p1.SetAttribute("FeedPressure", FormatThis(objElement.feed_stream.Pressure.Value, "#####0.00"))

                    c.AppendChild(p1)
                Next
                p.AppendChild(c)
            Next
            e.AppendChild(p)
        Next
        ' The finished root is attached last, so before this step Results holds only the
        ' declaration.
        Results.AppendChild(e)

        Exit Sub

' Any error while building lands here. The sub then returns without raising, and if the failure
' came before the root was attached, Results holds only the declaration.
handler:
        EH.LogError(Err, "cReport:GenResults")
    End Sub

    ''' <summary>
    ''' Turns a boxed number into report text according to its runtime type. Short, Integer and Byte
    ''' print as plain integers and ignore the pattern. Single and Double go through Format with the
    ''' pattern. Anything else, such as Long, Decimal or a string, gives NaN. For example, 3.14159
    ''' gives 3.14 with the default pattern, and Integer 5 gives 5.
    ''' </summary>
    Private Function FormatThis(ByRef iValue As Object, Optional ByVal strFormatString As String = "#####0.00") As String
        Select Case VarType(iValue)
            Case VariantType.Short, VariantType.Integer, VariantType.Byte
                FormatThis = CStr(iValue)
            Case VariantType.Double, VariantType.Single
                FormatThis = Format(iValue, strFormatString)
            Case Else
                FormatThis = "NaN"
        End Select
    End Function

    ''' <summary>
    ''' A solute's concentration as the report shows it: NH4 with the free NH3 added. The stream
    ''' itself is not changed.
    ''' </summary>
    Private Function ReportedConc(ByVal objImpurity As cSolute) As Double
        ' The rows that use this are AddImpurityToStage (stage concentrate and permeate), the pass
        ' permeate row and the later-pass feed row. Raw feed, adjusted feed, pass concentrate and
        ' AddStream rows show the stored value, and boron sums always use the stored value. For
        ' example, NH4 at 2.00 with FreeNH3 at 0.50 shows 2.50.
        ReportedConc = objImpurity.Concentration.Value
        If objImpurity.Component.Short_Name = "NH4" Then ReportedConc += cAmmonium.FreeNH3
    End Function


    ''' <summary>
    ''' Adds one Stream element for the code strStream to xn, or nothing when FindStream returns
    ''' Nothing. On pass number 2 every code except R and B gets an A suffix, so 5 becomes element
    ''' Stream5A with StreamNumber 5A, while other pass numbers keep the bare code. The attributes
    ''' follow the GenResults stream rows, with stored concentrations rather than ReportedConc. An
    ''' error goes to EH.LogError before the element is appended.
    ''' </summary>
    Private Sub AddStream(ByRef oProject As cROSAProject, ByRef iCase As Short, ByRef xPass As cSystemPass, ByRef strStream As String, ByRef Results As XmlDocument, ByRef xn As XmlElement)
        Dim objStream As cWater
        Dim objImpurity As cSolute
        Dim StreamXML As XmlElement
        Dim nBoron As Double
        On Error GoTo handler
        objStream = FindStream(oProject(CStr(iCase)).RO_System, xPass, strStream)
        If Not (objStream Is Nothing) Then
            If (xPass.PassNum = 2) And (strStream <> "R") And (strStream <> "B") Then strStream = strStream & "A"
            StreamXML = Results.CreateElement("Stream" & strStream)
            StreamXML.SetAttribute("StreamNumber", strStream)
            StreamXML.SetAttribute("Flow", FormatThis(objStream.Flow.Value, "#####0.00"))
            StreamXML.SetAttribute("Pressure", FormatThis(objStream.Pressure.Value, "#####0.00"))
            StreamXML.SetAttribute("TDS", FormatThis(objStream.TDS.Value, "#####0.00"))
            If oProject(CStr(iCase)).EnterIons Then
                StreamXML.SetAttribute("pH", FormatThis(objStream.pH, "#####0.00"))
                StreamXML.SetAttribute("CO2", FormatThis(objStream.Equi_CO2 * 44, "#####0.00"))
            Else
                StreamXML.SetAttribute("pH", "N/A")
                StreamXML.SetAttribute("CO2", "N/A")
            End If

            nBoron = 0
            For Each objImpurity In objStream.Impurities
                StreamXML.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                If objImpurity.Component.Short_Name = "H3BO3" Then
                    nBoron += objImpurity.Concentration.Value / 61.83
                End If
                If objImpurity.Component.Short_Name = "H2BO3" Then
                    nBoron += objImpurity.Concentration.Value / 60.83
                End If
                If objImpurity.Component.Short_Name = "H2CO3" Then
                    StreamXML.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                End If
            Next
            StreamXML.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
            xn.AppendChild(StreamXML)

        End If
        Exit Sub
handler:
        EH.LogError(Err, "cReport:AddStream")
    End Sub


    ''' <summary>
    ''' Adds the permeate split row. For pass 1, FindStream code S yields the split convergence's
    ''' first feed, and the row Stream S shows that stream, except that Flow is pass 1's
    ''' PermeateSplitFlow written with ToString and no fixed decimals. For other passes FindStream
    ''' returns Nothing, so the else branch builds Stream S2 by blending pass 1's split stream with
    ''' this pass's permeate. Both branches store the row's boron on the system as PermeateBoron, so
    ''' the last call made wins.
    ''' </summary>
    Private Sub AddSplitStream(ByRef oProject As cROSAProject, ByRef iCase As Short, ByRef xPass As cSystemPass, ByRef strStream As String, ByRef Results As XmlDocument, ByRef xn As XmlElement)
        On Error GoTo handler
        Dim objStream As cWater
        Dim objImpurity As cSolute
        Dim StreamXML As XmlElement
        Dim nBoron As Double
        Dim ImpurityConc As Double
        Dim CombFF As Double
        Dim CombTDS As Double
        Dim tmp As Double
        Dim ImpIndex As Integer

        objStream = FindStream(oProject(CStr(iCase)).RO_System, xPass, strStream)
        If Not (objStream Is Nothing) Then
            If (xPass.PassNum = 2) And (strStream <> "R") And (strStream <> "B") Then strStream = strStream & "A"
            StreamXML = Results.CreateElement("Stream" & strStream)
            StreamXML.SetAttribute("StreamNumber", strStream)
            StreamXML.SetAttribute("Flow", xPass.PermeateSplitFlow.Value.ToString())
            StreamXML.SetAttribute("Pressure", FormatThis(objStream.Pressure.Value, "#####0.00")) 'use reject pressure for direct comparison
            StreamXML.SetAttribute("TDS", FormatThis(objStream.TDS.Value, "#####0.00"))
            If oProject(CStr(iCase)).EnterIons Then
                StreamXML.SetAttribute("pH", FormatThis(objStream.pH, "#####0.00"))
                StreamXML.SetAttribute("CO2", FormatThis(objStream.Equi_CO2 * 44, "#####0.00"))
            Else
                StreamXML.SetAttribute("pH", "N/A")
                StreamXML.SetAttribute("CO2", "N/A")
            End If

            nBoron = 0
            For Each objImpurity In objStream.Impurities
                StreamXML.SetAttribute(objImpurity.Component.Short_Name, FormatThis(objImpurity.Concentration.Value, "#####0.00"))
                If objImpurity.Component.Short_Name = "H3BO3" Then
                    nBoron += objImpurity.Concentration.Value / 61.83
                End If
                If objImpurity.Component.Short_Name = "H2BO3" Then
                    nBoron += objImpurity.Concentration.Value / 60.83
                End If
                If objImpurity.Component.Short_Name = "H2CO3" Then
                    StreamXML.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
                End If
            Next
            StreamXML.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
            oProject(CStr(iCase)).RO_System.PermeateBoron = nBoron * 10.81
            xn.AppendChild(StreamXML)

        Else
            ''''NO EXISTING REJECT STREAM IS FOUND
            objStream = FindStream(oProject(CStr(iCase)).RO_System, oProject(CStr(iCase)).RO_System.Passes(1), strStream)
            strStream = strStream & "2"
            StreamXML = Results.CreateElement("Stream" & strStream)
            ' Combined TDS is weighted by the split flow CombFF and this pass's permeate flow. For
            ' example, a split of 10 at TDS 100 and a permeate of 30 at TDS 20 give (1000 + 600) /
            ' 40 = 40.00. The Flow attribute instead adds the split stream's own Flow value to the
            ' permeate flow, and Pressure adds the two pressures.
            CombFF = oProject(CStr(iCase)).RO_System.Passes(1).PermeateSplitFlow.Value
            CombTDS = (objStream.TDS.Value * CombFF) + (xPass.permeate_stream.TDS.Value * xPass.permeate_stream.Flow.Value)
            CombTDS = CombTDS / (CombFF + xPass.permeate_stream.Flow.Value)
            StreamXML.SetAttribute("StreamNumber", strStream)
            StreamXML.SetAttribute("Flow", FormatThis(objStream.Flow.Value + xPass.permeate_stream.Flow.Value))
            StreamXML.SetAttribute("Pressure", FormatThis(objStream.Pressure.Value + xPass.permeate_stream.Pressure.Value, "#####0.00")) 'use reject pressure for direct comparison
            StreamXML.SetAttribute("TDS", FormatThis(CombTDS, "#####0.00"))
            If oProject(CStr(iCase)).EnterIons Then
                StreamXML.SetAttribute("pH", FormatThis(objStream.pH, "#####0.00"))
                StreamXML.SetAttribute("CO2", FormatThis(objStream.Equi_CO2 * 44, "#####0.00"))
            Else
                StreamXML.SetAttribute("pH", "N/A")
                StreamXML.SetAttribute("CO2", "N/A")
            End If
            nBoron = 0.0
            ' Each solute of the split stream is matched by Short_Name in this pass's permeate
            ' through fdSoluteIndex and blended with the same flow weights. For boron, the H3BO3
            ' term replaces nBoron and the H2BO3 term is added to it. H2CO3 is scaled by 44/62
            ' before blending and overwrites CO2.
            For Each objImpurity In objStream.Impurities
                ImpIndex = xPass.permeate_stream.fdSoluteIndex(objImpurity.Component.Short_Name)
                ImpurityConc = xPass.permeate_stream.Impurities(ImpIndex).Concentration.Value
                tmp = objImpurity.Concentration.Value * CombFF
                tmp = tmp + ImpurityConc * xPass.permeate_stream.Flow.Value
                tmp = tmp / (CombFF + xPass.permeate_stream.Flow.Value)
                StreamXML.SetAttribute(objImpurity.Component.Short_Name, FormatThis(tmp, "#####0.00"))  'AVE CONC FOR COMBINED STREAM
                tmp = 0
                If objImpurity.Component.Short_Name = "H3BO3" Then
                    tmp = objImpurity.Concentration.Value * CombFF  'combined flow impurities
                    tmp = tmp + ImpurityConc * xPass.permeate_stream.Flow.Value  'permeate impurities
                    tmp = (tmp / (CombFF + xPass.permeate_stream.Flow.Value))   'total impurities / total flow
                    nBoron = tmp / 61.83  'impurity of interest as a percentage of total
                End If
                If objImpurity.Component.Short_Name = "H2BO3" Then
                    tmp = objImpurity.Concentration.Value * CombFF  'combined flow impurities
                    tmp = tmp + ImpurityConc * xPass.permeate_stream.Flow.Value  'permeate impurities
                    tmp = (tmp / (CombFF + xPass.permeate_stream.Flow.Value))   'total impurities / total flow
                    nBoron += tmp / 60.83   'impurity of interest as a percentage of total
                End If
                If objImpurity.Component.Short_Name = "H2CO3" Then
                    tmp = objImpurity.Concentration.Value * 44 / 62 * CombFF  'combined flow impurities (H2CO3 converted to equivalent CO2)
                    tmp = tmp + ImpurityConc * 44 / 62 * xPass.permeate_stream.Flow.Value  'permeate impurities
                    tmp = (tmp / (CombFF + xPass.permeate_stream.Flow.Value))   'total impurities / total flow
                    StreamXML.SetAttribute("CO2", FormatThis(tmp, "#####0.00")) ' ave conc for combined stream
                End If
            Next
            StreamXML.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))
            oProject(CStr(iCase)).RO_System.PermeateBoron = nBoron * 10.81
            xn.AppendChild(StreamXML)

        End If

        Exit Sub

handler:
        EH.LogError(Err, "cReport:AddSplitStream")
    End Sub

    ''' <summary>
    ''' Maps a stream code to a stream object of the pass or the system. The codes are: 2 for the
    ''' pass feed, 3 for the stage 1 feed, 4 for the last stage's divergence output feeding a
    ''' convergence, and 5 for the last stage's concentrate. 6 and R are the two outputs of the
    ''' system divergence after the pass concentrate. B is the other feed of the convergence
    ''' receiving the last pass's permeate, 8 is the system permeate on the last pass, and S is the
    ''' split convergence's first feed on pass 1. Unknown codes and non-matching passes give
    ''' Nothing.
    ''' </summary>
    Private Function FindStream(ByRef objSystem As cROSASys, ByRef xPass As cSystemPass, ByRef strStream As String) As cWater
        Dim nConvergenceID As Short
        Dim nDivergenceID As Short

        On Error GoTo handler

        Select Case strStream
            Case "2"    'feed to pass
                FindStream = xPass.feed_stream
            Case "3"    'stage 1 feed
                FindStream = xPass.Stages.Item(1).feed_stream
            Case "4"    'feed divergence pass 1
                'Find ID of index divergence for last stage
                nDivergenceID = xPass.Stages.Item(xPass.Stages.Count).Concentrate_Destination_Idx
                ' An index of 0 or less means the last stage's concentrate has no divergence in
                ' this pass, and the result stays Nothing. Otherwise Out1 is returned when it goes
                ' to either convergence feed, and Out2 is returned in every other case.
                If nDivergenceID > 0 Then
                    If xPass.Divergences.Item(nDivergenceID).Out1_Destination_type = CONVERGENCE_FEED1 Or xPass.Divergences.Item(nDivergenceID).Out1_Destination_type = CONVERGENCE_FEED2 Then
                        FindStream = xPass.Divergences.Item(nDivergenceID).Out1_Stream
                    Else
                        FindStream = xPass.Divergences.Item(nDivergenceID).Out2_Stream
                    End If
                End If
            Case "5"    'last stage concentrate
                FindStream = xPass.Stages.Item(xPass.Stages.Count).Concentrate_Stream
            ' The pass's concentrate target indexes the system-level divergences. An output going
            ' straight to system concentrate is returned. If neither output does, Out1 is followed
            ' to its convergence: Out1 is returned when that convergence leads to system
            ' concentrate, and Out2 otherwise.
            Case "6"    'divergence pass 1
                'Find ID of index divergence for last stage
                nDivergenceID = xPass.Concentrate_Target_Idx
                'Find the divergence output that goes to SYSTEM_CONCENTRATE_OUTPUT
                If objSystem.Divergences.Item(nDivergenceID).Out1_Destination_type = SYSTEM_CONCENTRATE_OUTPUT Then
                    FindStream = objSystem.Divergences.Item(nDivergenceID).Out1_Stream
                ElseIf objSystem.Divergences.Item(nDivergenceID).Out2_Destination_type = SYSTEM_CONCENTRATE_OUTPUT Then
                    FindStream = objSystem.Divergences.Item(nDivergenceID).Out2_Stream
                Else
                    nConvergenceID = objSystem.Divergences.Item(nDivergenceID).Out1_Destination_Idx
                    If objSystem.Convergences.Item(nConvergenceID).Out_Destination_type = SYSTEM_CONCENTRATE_OUTPUT Then
                        FindStream = objSystem.Divergences.Item(nDivergenceID).Out1_Stream
                    Else
                        FindStream = objSystem.Divergences.Item(nDivergenceID).Out2_Stream
                    End If
                End If
            Case "B"
                If xPass.PassNum = objSystem.Passes.Count Then
                    nConvergenceID = xPass.Permeate_Target_Idx
                    ' When the convergence's first feed comes from a pass permeate output, the
                    ' stream returned is Feed2, the other input; otherwise Feed1 is returned.
                    ' Non-final passes get Nothing.
                    If objSystem.Convergences.Item(nConvergenceID).Feed1_source_type = PASS_PERMEATE_OUTPUT Then
                        FindStream = objSystem.Convergences.Item(nConvergenceID).Feed2_Stream
                    Else
                        FindStream = objSystem.Convergences.Item(nConvergenceID).Feed1_Stream
                    End If
                    FindStream.TDS.Value = 0    'assign zero for blended permeate stream, base flow and concentrations assigned by system equations
                Else
                    FindStream = Nothing
                End If
            ' Walks the same divergence and convergence tree as code 6 but returns the opposite
            ' output, the one not bound for system concentrate.
            Case "R"    'divergence pass 2
                'Find ID of index divergence for last stage
                nDivergenceID = xPass.Concentrate_Target_Idx
                'Find the divergence output that goes to SYSTEM_CONCENTRATE_OUTPUT
                If objSystem.Divergences.Item(nDivergenceID).Out1_Destination_type = SYSTEM_CONCENTRATE_OUTPUT Then
                    If objSystem.Divergences.Count > 0 Then
                        FindStream = objSystem.Divergences.Item(nDivergenceID).Out2_Stream
                    End If
                ElseIf objSystem.Divergences.Item(nDivergenceID).Out2_Destination_type = SYSTEM_CONCENTRATE_OUTPUT Then
                    If objSystem.Divergences.Count > 0 Then
                        FindStream = objSystem.Divergences.Item(nDivergenceID).Out1_Stream
                    End If
                Else
                    nConvergenceID = objSystem.Divergences.Item(nDivergenceID).Out1_Destination_Idx
                    If objSystem.Convergences.Item(nConvergenceID).Out_Destination_type = SYSTEM_CONCENTRATE_OUTPUT Then
                        If objSystem.Divergences.Count > 0 Then
                            FindStream = objSystem.Divergences.Item(nDivergenceID).Out2_Stream
                        End If
                    Else
                        If objSystem.Divergences.Count > 0 Then
                            FindStream = objSystem.Divergences.Item(nDivergenceID).Out1_Stream
                        End If
                    End If
                End If
            Case "8"
                If xPass.PassNum = objSystem.Passes.Count Then
                    FindStream = objSystem.permeate_stream
                Else
                    FindStream = Nothing
                End If
            Case "S"    'split stream
                If xPass.PassNum = 1 Then
                    ' Pass 1's Permeate_Split_Idx names the split convergence, and that
                    ' convergence's first feed is returned as the split stream.
                    nConvergenceID = xPass.Permeate_Split_Idx
                    FindStream = objSystem.Convergences.Item(nConvergenceID).Feed1_Stream
                Else
                    FindStream = Nothing
                End If
            Case Else
                FindStream = Nothing    'stream ID may be invalid
        End Select

        Exit Function
handler:
        EH.LogError(Err, "cReport:FindStream")
    End Function


    ''' <summary>
    ''' Fills an existing element with TDS, pH and CO2, one attribute per solute and a boron total
    ''' for a stream; solute values go through ReportedConc. It takes the case item rather than the
    ''' project. Under permeate split, it also stores the boron for pass 1 stages 1 and 2 in cBatch.
    ''' GenResults calls it for each stage's concentrate and then its permeate, so the value left in
    ''' cBatch is the permeate's.
    ''' </summary>
    Public Sub AddImpurityToStage(ByRef objCase As cROSAProjItem, ByRef objElement As XmlElement, ByRef objStream As cWater, ByVal nPassID As Integer, nStageID As Integer)
        Dim nBoron As Double
        Dim objImpurity As cSolute

        On Error GoTo handler
        objElement.SetAttribute("TDS", FormatThis(objStream.TDS.Value, "#####0.00"))
        If objCase.EnterIons Then
            objElement.SetAttribute("pH", FormatThis(objStream.pH, "#####0.00"))
            objElement.SetAttribute("CO2", FormatThis(objStream.Equi_CO2 * 44, "#####0.00"))
        Else
            objElement.SetAttribute("pH", "N/A")
            objElement.SetAttribute("CO2", "N/A")
        End If
        nBoron = 0.0
        For Each objImpurity In objStream.Impurities
            objElement.SetAttribute(objImpurity.Component.Short_Name, FormatThis(ReportedConc(objImpurity), "#####0.00"))
            If objImpurity.Component.Short_Name = "H3BO3" Then
                nBoron += objImpurity.Concentration.Value / 61.83
            End If
            If objImpurity.Component.Short_Name = "H2BO3" Then
                nBoron += objImpurity.Concentration.Value / 60.83
            End If
            If objImpurity.Component.Short_Name = "H2CO3" Then
                objElement.SetAttribute("CO2", FormatThis(objImpurity.Concentration.Value * 44 / 62))
            End If
        Next
        objElement.SetAttribute("Boron", FormatThis(nBoron * 10.81, "#####0.00"))

        If cState.bPermeateSplit And nPassID = 1 And nStageID = 1 Then
            cBatch.dFrontPermSplitBoron = nBoron * 10.81
        End If
        If cState.bPermeateSplit And nPassID = 1 And nStageID = 2 Then   'permeate from Stage 2 is combined with permeate Stage 1 for subsequent stages
            cBatch.dRearPermSplitBoron = nBoron * 10.81
        End If

        Exit Sub
handler:
        EH.LogError(Err, "cReport:AddImpurityToStage")
    End Sub

    ''' <summary>
    ''' Removes round brackets and nothing else, so "X(Y)" becomes "XY" and all other characters
    ''' pass through unchanged.
    ''' </summary>
    Private Function AttrCleanName(ByRef strName As String) As String
        AttrCleanName = Replace(Replace(strName, "(", ""), ")", "")
    End Function

    ''' <summary>
    ''' Divides power by product flow, scaled by the flow's Unit_Index, and returns the value and
    ''' unit through the ByRef arguments. With 100 kW, index 3 and flow 50 give 2 kWh/m³, index 4
    ''' and 1200 give 100/1200×24 = 2 kWh/m³, and index 1 and 50 give 33.33 kWh/kgal. Any other
    ''' index leaves SEvalue and SEunits as they were, so the caller keeps its earlier values.
    ''' </summary>
    Public Sub CalcSpecificEnergy(ByRef TotalPower As Double, ByRef ProductFlow As cQty, ByRef SEvalue As Double, ByRef SEunits As String)
        Select Case ProductFlow.Unit_Index
            Case 1  'kgal
                SEvalue = TotalPower / ProductFlow.Value / 0.06
                SEunits = "kWh/kgal"
            Case 2  'gal
                SEvalue = TotalPower / ProductFlow.Value * 24000
                SEunits = "kWh/kgal"
            Case 3  'cum/hr
                SEvalue = TotalPower / ProductFlow.Value
                SEunits = "kWh/m³"
            Case 4  'cu m/day
                SEvalue = TotalPower / ProductFlow.Value * 24
                SEunits = "kWh/m³"
        End Select
    End Sub

    ''' <summary>
    ''' Lists the languages whose overview stylesheet exists in the startup folder, named
    ''' ROSAoverview plus the code plus .xslt. Entries are "CODE - Name" strings in the fixed order
    ''' of the checks. The late-bound file system object and its fileexists calls compile only
    ''' because Option Strict is off.
    ''' </summary>
    Public ReadOnly Property SupportedLanguages() As String()
        Get
            Dim fso
            Dim nIndex As Int16
            Dim sarrLangCode(100) As String ' limit based on number of defined languages plus 1 (as of 8/3/2012 does not exceed 40)
            fso = CreateObject("Scripting.FileSystemObject")
            ' nIndex starts at -1 so the first match lands in slot 0 and nIndex ends as the last
            ' used index.
            nIndex = -1
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewEN.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "EN - English"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewAR.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "AR - Arabic"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewZH.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "ZH - Chinese"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewCS.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "CS - Czech"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewDA.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "DA - Danish"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewNL.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "NL - Dutch"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewFI.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "FI - Finnish"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewFR.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "FR - French"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewDE.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "DE - German"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewHE.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "HE - Hebrew"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewHU.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "HU - Hungarian"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewGA.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "GA - Irish"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewIT.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "IT - Italian"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewJA.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "JA - Japanese"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewTLH.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "TLH - Klingon"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewKO.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "KO - Korean"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewLA.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "LA - Latin"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewNO.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "NO - Norwegian"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewPL.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "PL - Polish"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewPT.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "PT - Portuguese"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewRU.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "RU - Russian"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewES.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "ES - Spanish"
            End If
            If fso.fileexists(Application.StartupPath & "\" & "ROSAoverviewSV.xslt") Then
                nIndex += 1
                sarrLangCode(nIndex) = "SV - Swedish"
            End If
            ' Trimming to nIndex keeps exactly the matched entries. For example, with EN and FR
            ' present the result is "EN - English" and "FR - French". With none present nIndex is
            ' still -1 and the result is an empty array.
            ReDim Preserve sarrLangCode(nIndex)
            SupportedLanguages = sarrLangCode
        End Get
    End Property

End Class
