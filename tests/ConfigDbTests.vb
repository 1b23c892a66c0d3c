''' <summary>
''' The configuration database shipped next to ROSA8.exe (ROSACFG.ROSADB, built from
''' 002_ROSA8/src/Data/ROSACFG.xml), read through RosaMain.ProcessConfigDB as start-up and
''' Options > Database (frmDB) read it. ProcessConfigDB fills module globals, so these tests
''' share a collection with the other tests that use them.
''' </summary>
<Collection("RosaMain")>
Public Class ConfigDbTests

    ' The build copies ROSA8.exe's data files into this test's output folder (the assemblies themselves
    ' run from a shadow copy, so their Location holds no data files).
    Private Shared ReadOnly DbPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ROSACFG.ROSADB")

    Public Sub New()
        cState.bReadOnly = True
        RosaMain.EH = New clsErrors
    End Sub

    <Fact>
    Public Sub NewProjectFindsDefaultElementAndUnits()
        Assert.True(RosaMain.ProcessConfigDB(DbPath))

        ' NewProject takes product 1 and water type 1; the element list for water type 1 starts with it
        Dim sProd As String = RosaMain.goElementProd(1).RName
        Assert.Equal(1, RosaMain.goWaterType(1).ID)
        Assert.Equal(sProd, RosaMain.goRosa.GetProdGuideXML(1, 0, RosaMain.goConfigDB)(1).RName)

        Dim oEle As New cElement
        oEle.ProdName = sProd
        RosaMain.AssignElementDataXML(oEle)
        Assert.Equal("GEN-BW", oEle.Membrane.MTypeCode)
        Assert.Equal(0.00009, oEle.Membrane.A_value.Value, 10)
        Assert.Equal(18, oEle.Membrane.B_value_Na_stream.Count)
        Assert.Equal(18, oEle.Membrane.B_value_Ca_stream.Count)
        Assert.Equal("NA", oEle.Membrane.B_value_Mg_stream.Item("3").Component.Short_Name)
        Assert.Equal("GEN-8040", oEle.Ele_Type)
        Assert.Equal(37.16, oEle.Effective_Surface_Area.Value, 6)
        Assert.Equal(0.0003555, oEle.Hydraulic_Diameter.Value, 9)
        ' a system with no pass gets its first pass
        Dim oSys As New cROSASys
        Assert.True(RosaMain.AddPass2System(oSys, sProd) = "")
        Assert.Equal(1, oSys.Passes.Count)

        ' 100 psig is 6.894757 bar; and back
        Assert.Equal(6.894757, RosaMain.goRosa.ConvertUnit(2, cROSAMain.QtyType.PressureUnit, 100, 1, "test"), 6)
        Assert.Equal(100.0, RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.PressureUnit, 6.894757, 2, "test"), 6)

        ' the element recovery limit of water type 1 is 0.19, also under a comma-decimal culture
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Assert.Equal(0.19, RosaMain.goRosa.GetEleRecoveryLimitXML(0, 1, RosaMain.goConfigDB), 6)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try

        ' the data carry a date that has passed: every start shows the expiry notice and goes on
        Assert.NotEqual("", cState.sExpDate)
        Assert.True(DateTime.Now.CompareTo(cState.dtExpDate) > 0)
    End Sub

    <Fact>
    Public Sub DamagedDatabaseReportsFileErrorAndKeepsLoadedOne()
        Assert.True(RosaMain.ProcessConfigDB(DbPath))
        Dim oLoaded As XmlDocument = RosaMain.goConfigDB

        Dim sBad As String = Path.Combine(Path.GetTempPath(), "damaged.rosadb")
        Dim b As Byte() = File.ReadAllBytes(DbPath)
        File.WriteAllBytes(sBad, b.Take(b.Length \ 2).ToArray())

        ' LoadCFG shows its error in a message box; close it as the user would
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Text = "cZipFile:LoadCFG" Then f.Close()
                               Next
                           End Sub
        t.Start()
        Dim bOk As Boolean = RosaMain.ProcessConfigDB(sBad)
        t.Stop()

        ' frmDB shows "File error - see logfile." for False; the log names the reader
        Assert.False(bOk)
        Assert.Contains("cZipFile:LoadCFG", CStr(RosaMain.EH.colMsg(RosaMain.EH.colMsg.Count)))
        Assert.Same(oLoaded, RosaMain.goConfigDB)
        File.Delete(sBad)
    End Sub

End Class
