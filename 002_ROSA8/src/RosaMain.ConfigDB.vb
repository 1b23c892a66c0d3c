Option Strict Off
Option Explicit On

Imports System.Xml

Partial Module RosaMain

    ''' <summary>
    ''' Loads the configuration database sPath (a zip whose first entry is the XML document with root
    ''' dataroot) into goConfigDB and fills the lists, unit tables, spare salts and the database
    ''' version, expiry date and About text that the rest of the program reads. The version row is
    ''' XREF_DB_INFO (Version, ExpDate as yyyy-MM-dd, HelpAboutMsg). Returns False when the file
    ''' could not be read or any error was logged while reading it. goConfigDB is replaced only when
    ''' the document loaded, and sExpDate is set only after its date parsed, so a database without a
    ''' valid date leaves sExpDate empty and start-up ends at the expiry check.
    ''' </summary>
    Public Function ProcessConfigDB(ByVal sPath As String) As Boolean
        Dim oZip As ZipFile
        Dim oDoc As XmlDocument
        Dim oInfo As XmlNode
        Dim nErr As Integer

        On Error GoTo ErrorHandler
        If goRosa Is Nothing Then goRosa = New cROSAMain

        ' Errors from loading the schema files are logged by ZipFile.New and are not errors of the
        ' database, so they are counted before the load.
        oZip = New ZipFile
        nErr = EH.colMsg.Count

        ' LoadCFG shows and logs its own errors and leaves the document empty.
        oDoc = New XmlDocument
        oZip.LoadCFG(oDoc, sPath)
        If oDoc.DocumentElement Is Nothing Then Return False
        goConfigDB = oDoc

        goUnitSets = goRosa.GetCollectionDataXML(cROSAMain.Typlst.UnitSet, goConfigDB)
        goBanChems = goRosa.GetCollectionDataXML(cROSAMain.Typlst.BalanceChem, goConfigDB)
        goDosingChems = goRosa.GetCollectionDataXML(cROSAMain.Typlst.DosingChem, goConfigDB)
        goWaterType = goRosa.GetCollectionDataXML(cROSAMain.Typlst.WaterType, goConfigDB)
        goElementProd = goRosa.GetCollectionDataXML(cROSAMain.Typlst.ElementProd, goConfigDB)

        goConcUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.ConcentrationUnit, goConfigDB)
        goTempUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.TemperatureUnit, goConfigDB)
        goFlowUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.flowunit, goConfigDB)
        goPUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.PressureUnit, goConfigDB)
        goAreaUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.AreaUnit, goConfigDB)
        goLenUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.LengthUnit, goConfigDB)
        goAVUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.AValueUnit, goConfigDB)
        goBVUnit = goRosa.GetQtyDataXML(cROSAMain.QtyType.BValueUnit, goConfigDB)
        goProdPLimit = goRosa.GetQtyDataXML(cROSAMain.QtyType.PressureLimit, goConfigDB)
        goSpareSalts = goRosa.GetSpareSaltsXML(goConfigDB)

        ' A missing row or field raises here and is logged below. The date is parsed independently
        ' of the culture; the text is kept as written for the About box.
        oInfo = goConfigDB.SelectSingleNode("/dataroot/XREF_DB_INFO")
        cState.sConfigDBver = oInfo.SelectSingleNode("Version").InnerText
        cState.sHelpAboutMsg = oInfo.SelectSingleNode("HelpAboutMsg").InnerText
        cState.dtExpDate = Date.ParseExact(oInfo.SelectSingleNode("ExpDate").InnerText, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        cState.sExpDate = oInfo.SelectSingleNode("ExpDate").InnerText

        Return EH.colMsg.Count = nErr

ErrorHandler:
        EH.LogError(Err, "modRosaMain:ProcessConfigDB")
        Return False
    End Function

End Module
