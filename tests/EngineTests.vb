''' <summary>
''' XMLEngine.RunSystem on small brackish-water plants (flows gpm, pressures psi, mg/L).
''' The engine keeps its state in module globals, so these tests share one collection.
''' </summary>
<Collection("engine")>
Public Class EngineTests

    ' name, charge, molecular weight, diffusion constant, feed mg/L, B value (gpm/ft2)
    Private Shared ReadOnly Solutes(,) As String = {
        {"NH4", "1", "18.0386", "1.957", "0", "0.00015"}, {"K", "1", "39.102", "1.957", "10", "8E-05"},
        {"Na", "1", "22.99", "1.334", "605", "6E-05"}, {"Mg", "2", "24.312", "0.706", "30", "6E-06"},
        {"Ca", "2", "40.1", "0.792", "80", "6E-06"}, {"Sr", "2", "87.62", "0.791", "1", "6E-06"},
        {"Ba", "2", "137.34", "0.847", "0.05", "6E-06"}, {"CO3", "-2", "60.00935", "0.923", "0.5", "5E-06"},
        {"HCO3", "-1", "61.0049", "1.185", "200", "8E-05"}, {"NO3", "-1", "62.0049", "1.903", "10", "0.0002"},
        {"Cl", "-1", "35.453", "2.033", "900", "6E-05"}, {"F", "-1", "18.9984", "1.475", "1", "6E-05"},
        {"SO4", "-2", "96.0616", "1.065", "200", "4E-06"}, {"H2BO3", "-1", "60.83", "1", "0", "6E-05"},
        {"OH", "-1", "17.007", "5.27", "0.005", "6E-05"}, {"SiO2", "0", "60.0848", "1.7", "20", "3E-05"},
        {"H3BO3", "0", "61.83", "1.07", "0.5", "0.003"}, {"H2CO3", "0", "62.03", "1.92", "10", "0.01"}}

    ''' <summary>
    ''' Builds a system document: streams 1..nStreams, feed 200 gpm into stream 1, then sUnits.
    ''' </summary>
    Private Shared Function SystemXml(nStreams As Integer, sPermeate As String, sConcentrate As String, sUnits As String) As XmlDocument
        ' Each row of Solutes gives one solute definition. The same loop builds the feed
        ' concentrations and the B-value list in table order, so each name lines up across all
        ' three.
        Dim sb As New System.Text.StringBuilder("<system Name=""t""><soluteVector>")
        Dim sBval As String = ""
        Dim sFeed As String = ""
        For i = 0 To Solutes.GetUpperBound(0)
            sb.AppendFormat("<solute name=""{0}"" ionicCharge=""{1}"" molecularWeight=""{2}"" diffusionConstant=""{3}""/>", Solutes(i, 0), Solutes(i, 1), Solutes(i, 2), Solutes(i, 3))
            sFeed &= String.Format("<solute name=""{0}"" concentration=""{1}""/>", Solutes(i, 0), Solutes(i, 4))
            sBval &= String.Format("<Bvalue name=""{0}"" value=""{1}""/>", Solutes(i, 0), Solutes(i, 5))
        Next
        ' A single element construction named E, which every element made by StageXml refers to.
        sb.Append("</soluteVector><elementConstruction name=""E""><effectiveSurfaceArea>37.16</effectiveSurfaceArea>" &
            "<brineThickness>0.000711</brineThickness><leafLength>0.9</leafLength><pathLength>0.94</pathLength>" &
            "<pressureDropCoefficient>2.0</pressureDropCoefficient><pressureDropExponent>-0.3</pressureDropExponent>" &
            "<polarizationCoefficient>0.5</polarizationCoefficient><polarizationExponent>0.5</polarizationExponent>" &
            "<bypassFlowFactor>0</bypassFlowFactor><avgLengthFactor>0</avgLengthFactor></elementConstruction>")
        ' A single membrane named M; the one B-value list serves BforNa, BforMg and BforCa alike.
        sb.Append("<membrane name=""M""><Avalue>9E-05</Avalue><foulingFactor>1</foulingFactor><percentPolysulfoneSolids>18</percentPolysulfoneSolids>" &
            "<A_TCF_Factor_Lo>3020</A_TCF_Factor_Lo><A_TCF_Factor_Hi>2640</A_TCF_Factor_Hi><B_TCF_Factor_Lo>3000</B_TCF_Factor_Lo>" &
            "<B_TCF_Factor_Hi>3000</B_TCF_Factor_Hi><BforNa>" & sBval & "</BforNa><BforMg>" & sBval & "</BforMg><BforCa>" & sBval &
            "</BforCa><Bval_pH_CO_CalcType>0</Bval_pH_CO_CalcType></membrane>")
        ' The streams are declared empty, with ids 1 to nStreams. Every id named by the feed, the
        ' stages, the permeate, the concentrate or the units should lie in that range.
        For i = 1 To nStreams
            sb.AppendFormat("<stream id=""{0}""/>", i)
        Next
        ' The feed always enters stream 1: 200 gpm at 25 °C and pH 7.5, with the concentrations
        ' from Solutes.
        sb.Append("<feed stream=""1""><flow>200</flow><temperature>25</temperature><pH>7.5</pH><pressure>0</pressure><solutes>" &
            sFeed & "</solutes></feed>")
        ' The units (stages, convergences and divergences) go after the system permeate and
        ' concentrate, in the order given.
        sb.AppendFormat("<permeate stream=""{0}""/><concentrate stream=""{1}""/>{2}</system>", sPermeate, sConcentrate, sUnits)
        Dim doc As New XmlDocument
        doc.LoadXml(sb.ToString)
        Return doc
    End Function

    ''' <summary>
    ''' The pump markup sits between the streams and the vessel count, and an empty sPump gives a
    ''' stage with no pump. Each pressure vessel holds six elements of E and M, whatever nVessels
    ''' is.
    ''' </summary>
    Private Shared Function StageXml(sID As String, sFeed As String, sPerm As String, sConc As String, nVessels As Integer, sPump As String) As String
        Return String.Format("<stage id=""{0}""><feed stream=""{1}""/><permeate stream=""{2}""/><concentrate stream=""{3}""/>{4}" &
            "<numberOfPressureVessels>{5}</numberOfPressureVessels><pressureVessel>{6}</pressureVessel></stage>",
            sID, sFeed, sPerm, sConc, sPump, nVessels, String.Concat(Enumerable.Repeat("<element elementConstruction=""E"" membrane=""M""/>", 6)))
    End Function

    ''' <summary>
    ''' A fixed boost of 200; OneStageFixedPump reads the same 200 back as the stage's
    ''' boostPressure.
    ''' </summary>
    Private Const FixedPump As String = "<fixedPump boost=""200"" efficiency=""0.8""/>"

    Private Shared Function Run(doc As XmlDocument) As XmlDocument
        Dim res As New XmlDocument
        ' The engine fills res and returns its message collection; res is what the tests read.
        Dim colMsg = New RosaCalcEngine2.XMLEngine().RunSystem(doc, res, Path.GetTempPath(), False, 0, 1, New Collection, False, 0, 0, 0, False, True)
        Assert.NotNull(colMsg)
        Return res
    End Function

    Private Shared Function Flow(res As XmlDocument, sStream As String) As Double
        ' Val reads the leading number whatever the culture. A missing stream or flow node makes
        ' InnerText throw, which fails the test.
        Return Val(res.SelectSingleNode("/system/stream[@id='" & sStream & "']/flow").InnerText)
    End Function

    ' TDS without CO2 (H2CO3)
    Private Shared Function TDS(res As XmlDocument, sStream As String) As Double
        Dim d As Double
        ' The XPath test @name!='H2CO3' leaves out only the solute named H2CO3.
        For Each n As XmlElement In res.SelectNodes("/system/stream[@id='" & sStream & "']/solutes/solute[@name!='H2CO3']")
            d += Val(n.GetAttribute("concentration"))
        Next
        Return d
    End Function

    Private Shared Sub AssertPlant(res As XmlDocument, sPerm As String, sConc As String)
        Dim dFeed = Flow(res, "1"), dPerm = Flow(res, sPerm), dConc = Flow(res, sConc)
        ' The permeate must lie between 1 gpm and 1 gpm under the feed, and permeate plus
        ' concentrate must equal the feed to six decimals.
        Assert.InRange(dPerm, 1.0, dFeed - 1)
        Assert.Equal(dFeed, dPerm + dConc, 6)
        ' The permeate must carry under a twentieth of the feed's TDS. The Solutes feed column,
        ' less H2CO3, sums to 2058.055 mg/L, so a feed reported unchanged allows under about 102.9
        ' mg/L. The concentrate must be saltier than the feed.
        Assert.True(TDS(res, sPerm) < TDS(res, "1") / 20)
        Assert.True(TDS(res, sConc) > TDS(res, "1"))
    End Sub

    <Fact>
    Public Sub OneStageFixedPump()
        ' Stream 1 feeds the stage, stream 2 is the permeate and stream 3 the concentrate; there
        ' are four vessels of six elements each.
        Dim res = Run(SystemXml(3, "2", "3", StageXml("P1 S1", "1", "2", "3", 4, FixedPump)))
        AssertPlant(res, "2", "3")
        Assert.Equal(200.0, Val(res.SelectSingleNode("/system/stage/boostPressure").InnerText), 6)
    End Sub

    <Fact>
    Public Sub ReadmeExampleSystemRuns()
        Dim doc As New XmlDocument
        ' The file comes from the test's output folder, and its plant must use streams 1, 2 and 3
        ' as feed, permeate and concentrate.
        doc.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example-system.xml"))
        AssertPlant(Run(doc), "2", "3")
    End Sub

    <Fact>
    Public Sub TwoStagesWithPermeateConvergence()
        ' Stage 1's concentrate, stream 3, feeds stage 2, which has no pump. The convergence,
        ' written ahead of the stages, merges permeates 2 and 4 into system permeate 6.
        Dim res = Run(SystemXml(6, "6", "5",
            "<convergence id=""P1 C1""><feed1 stream=""2""/><feed2 stream=""4""/><output stream=""6""/></convergence>" &
            StageXml("P1 S1", "1", "2", "3", 4, FixedPump) & StageXml("P1 S2", "3", "4", "5", 2, "")))
        AssertPlant(res, "6", "5")
        Assert.Equal(Flow(res, "2") + Flow(res, "4"), Flow(res, "6"), 6)
        Assert.Equal(2, res.SelectNodes("/system/stage").Count)
        Assert.Equal(1, res.SelectNodes("/system/convergence").Count)
    End Sub

    <Fact>
    Public Sub VariablePumpHoldsPermeateSetpoint()
        Dim res = Run(SystemXml(6, "6", "5",
            "<convergence id=""P1 C1""><feed1 stream=""2""/><feed2 stream=""4""/><output stream=""6""/></convergence>" &
            StageXml("P1 S1", "1", "2", "3", 4, "<variablePump stream=""6"" setpoint=""150"" tolerance=""0.01"" efficiency=""0.8""/>") &
            StageXml("P1 S2", "3", "4", "5", 2, "")))
        AssertPlant(res, "6", "5")
        ' The range is looser than the 0.01 tolerance given, and stage 1's boost must differ from
        ' the FixedPump value of 200.
        Assert.InRange(Flow(res, "6"), 149.9, 150.1)
        Assert.NotEqual(200.0, Val(res.SelectSingleNode("/system/stage[@id='P1 S1']/boostPressure").InnerText))
    End Sub

    <Fact>
    Public Sub ConcentrateRecycleConverges()
        ' stream 2 = 40 gpm of concentrate back to the feed; the convergence is torn on it
        Dim res = Run(SystemXml(6, "4", "6",
            "<divergence id=""P1 D1""><feed stream=""5""/><output1 stream=""6""/><output2 stream=""2"" flow=""40""/></divergence>" &
            "<convergence id=""P1 C1""><feed1 stream=""1""/><feed2 stream=""2""/><output stream=""3""/></convergence>" &
            StageXml("P1 S1", "3", "4", "5", 4, FixedPump)))
        ' For example, 200 gpm of raw water plus the 40 gpm recycle make the 240 gpm stage feed,
        ' stream 3. The stage concentrate, stream 5, splits into 40 gpm back on stream 2 and the
        ' rest out on stream 6.
        AssertPlant(res, "4", "6")
        Assert.Equal(40.0, Flow(res, "2"), 6)
        Assert.Equal(Flow(res, "1") + 40.0, Flow(res, "3"), 3)
        Assert.DoesNotContain("iter: 1 ", res.DocumentElement.GetAttribute("Name"))
    End Sub

    <Fact>
    Public Sub DivergenceAskedForMoreThanItGets()
        ' Stream 3 can carry at most the 200 gpm feed, which is less than the 500 asked of
        ' output2. So the result's Name ends with err: 10, output1 gets nothing and output2 takes
        ' all of stream 3.
        Dim res = Run(SystemXml(5, "2", "4",
            StageXml("P1 S1", "1", "2", "3", 4, FixedPump) &
            "<divergence id=""P1 D1""><feed stream=""3""/><output1 stream=""4""/><output2 stream=""5"" flow=""500""/></divergence>"))
        Assert.EndsWith("err: 10", res.DocumentElement.GetAttribute("Name"))
        Assert.Equal(0.0, Flow(res, "4"))
        Assert.Equal(Flow(res, "3"), Flow(res, "5"), 6)
    End Sub

    <Fact>
    Public Sub SystemThatCantBeReadGivesBackItsError()
        ' An empty document does not come back as a thrown exception; instead the returned
        ' messages hold one that starts with *Exception in XMLEngine:RunSystem.
        Dim colMsg = New RosaCalcEngine2.XMLEngine().RunSystem(New XmlDocument, New XmlDocument, Path.GetTempPath(), False, 0, 1, New Collection, False, 0, 0, 0, False, True)
        Assert.Contains(colMsg.Cast(Of Object), Function(o) CStr(o).StartsWith("*Exception in XMLEngine:RunSystem"))
        ' a vessel that holds no element is an error, not a converged stage
        Dim res = Run(SystemXml(3, "2", "3", StageXml("P1 S1", "1", "2", "3", 4, FixedPump).Replace("<element elementConstruction=""E"" membrane=""M""/>", "")))
        ' Removing the element markup leaves each vessel empty, and the result's Name then ends
        ' with err: -1.
        Assert.EndsWith("err: -1", res.DocumentElement.GetAttribute("Name"))
    End Sub
End Class
