' Serializes a project and all its cases into one XML tree and hands the tree to
' ZipFile.SaveProject. SaveProject creates the document with a declaration, a timestamp comment
' and a dataroot root element. It then calls AddProjectNode once and AddCaseNode for each case
' number from 1 to the project's maximum. Each case writes its feeds through AddCaseFeedNode,
' which calls AddCaseFeedConcNode, and its passes through AddPassNode, which calls AddStageNodes
' for each pass. The builders share no fields; they pass the document along and find their parent
' again by positional XPath such as tblROSACases[n], so case numbers, feed counters and pass IDs
' must match the order in which those elements were appended.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO.Directory
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO.File
Imports System.Data.DataRowState

''' <summary>
''' Has no fields: every method works only on the XmlDocument and objects passed to it, so one
''' instance can save any number of projects in turn.
''' </summary>
Public Class clsSaveProject

    ''' <summary>
    ''' Returns False only when a statement in this method itself raises an error, which is logged
    ''' under "clsSaveProject:SaveProject". Each Add helper has its own error handler that logs the
    ''' error and returns normally. So True means ZipFile.SaveProject returned without raising, not
    ''' that every case and field was written.
    ''' </summary>
    Public Function SaveProject(ByVal oProject As cROSAProject, ByVal strFileName As String) As Boolean
        Dim i As Short
        Dim objNewNode As XmlNode
        Dim xDoc As New System.Xml.XmlDocument
        Dim objCase As cROSAProjItem
        Dim objFileZIP As ZipFile


        ' Any runtime error from here on jumps to ErrHandler. The Return True just above that
        ' label keeps the success path from falling into the handler.
        On Error GoTo ErrHandler

        ' XmlDocument requires the declaration to be its first child, so it is appended before the
        ' comment and the root. The empty standalone argument means no standalone attribute is
        ' written.
        objNewNode = xDoc.CreateXmlDeclaration("1.0", "UTF-8", "")

        'Part 1
        xDoc.AppendChild(objNewNode)

        'Part 2
        objNewNode = xDoc.CreateComment("Created by ROSA " & Now())
        ' Now() is turned into text with the machine's regional date format, so this comment
        ' differs between machines and runs.
        xDoc.AppendChild(objNewNode)

        'Part 3

        objNewNode = xDoc.CreateElement("dataroot")

        ' The element becomes the DocumentElement. AddProjectNode attaches to it through
        ' xDoc.DocumentElement, and every later XPath starts at /dataroot, so it must be appended
        ' before the helpers run.
        xDoc.AppendChild(objNewNode)

        'Part 4
        AddProjectNode(xDoc, oProject)

        'Part 5
        For i = 1 To CShort(oProject.GetMaxCaseNum())
            ' Cases are looked up by their number as a string key, and the loop assumes every
            ' number from 1 to GetMaxCaseNum has a case. With a maximum of 0 the loop body never
            ' runs and only the project element is saved. A maximum above 32767 overflows CShort,
            ' which sends control to the handler and returns False.
            objCase = oProject.Item(CStr(i))
            ' Running the cases in ascending order is what makes the nth tblROSACases element
            ' belong to case n. AddCaseNode relies on that when it finds its element by position.
            AddCaseNode(xDoc, objCase)

        Next i

        objFileZIP = New ZipFile()

        ' This method only supplies the finished document and the target name; writing the file is
        ' left to ZipFile.SaveProject.
        objFileZIP.SaveProject(xDoc, strFileName)


        Return True

ErrHandler:
        ' The error is logged before returning False, so callers get only the flag and no details.
        Call RosaMain.EH.LogError(Err, "clsSaveProject:SaveProject")
        Return False

    End Function

    ''' <summary>
    ''' Creates tblROSAProject under dataroot and fills it with one text child per project setting.
    ''' It must run once per document and before any AddCaseNode. Those methods find their parent
    ''' with "/dataroot/tblROSAProject", which returns only the first matching element.
    ''' </summary>
    Private Sub AddProjectNode(ByVal xDoc As XmlDocument, ByVal oProject As cROSAProject)
        On Error GoTo ErrHandler
        Dim ProjInfoNode As XmlNode
        Dim objNewNode As XmlNode
        Dim objElement As XmlElement
        objElement = xDoc.DocumentElement
        ProjInfoNode = xDoc.CreateNode(Xml.XmlNodeType.Element, "tblROSAProject", "")
        objElement.AppendChild(ProjInfoNode)
        ' Finds again the element appended just above; it is the first and only tblROSAProject
        ' because SaveProject calls this once on a new document. ProjInfoNode is then reused for
        ' each child element.
        objNewNode = objElement.SelectSingleNode("/dataroot/tblROSAProject")

        'Now add all of our subnodes
        'Name
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Project_Name", "")
        ProjInfoNode.InnerText = oProject.Proj_Name
        objNewNode.AppendChild(ProjInfoNode)

        'Proj-Info
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Project_Info", "")
        ProjInfoNode.InnerText = oProject.Proj_Info
        objNewNode.AppendChild(ProjInfoNode)

        'Description
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Description", "")
        ProjInfoNode.InnerText = oProject.Description
        objNewNode.AppendChild(ProjInfoNode)

        'Analyzer
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Analyzer", "")
        ' If Analyzer is Nothing, the member access raises, the handler logs the error, and the
        ' remaining project fields are left out.
        ProjInfoNode.InnerText = oProject.Analyzer.PersonName
        objNewNode.AppendChild(ProjInfoNode)

        'Display Hint
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Display_hint", "")
        ProjInfoNode.InnerText = CStr(oProject.Display_hint)
        objNewNode.AppendChild(ProjInfoNode)

        'Language
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Language_Idx", "")
        ProjInfoNode.InnerText = CStr(oProject.Language.ID)
        objNewNode.AppendChild(ProjInfoNode)

        'Flow Units
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Flow_Unit_Idx", "")
        ProjInfoNode.InnerText = CStr(oProject.Flow_Unit_Idx)
        objNewNode.AppendChild(ProjInfoNode)

        'Press_Unit_Idx
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Press_Unit_Idx", "")
        ProjInfoNode.InnerText = CStr(oProject.Press_Unit_Idx)
        objNewNode.AppendChild(ProjInfoNode)

        'Temp_Unit_Idx
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Temp_Unit_Idx", "")
        ' The temperature unit comes from the shared cState rather than from oProject, so the file
        ' records whatever unit is current when saving.
        ProjInfoNode.InnerText = CStr(cState.nTemperatureUnitIndex)
        objNewNode.AppendChild(ProjInfoNode)

        'Num_Cases
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "Num_Cases", "")
        ' This is the same bound SaveProject loops to, so it equals the number of tblROSACases
        ' elements that follow.
        ProjInfoNode.InnerText = CStr(oProject.GetMaxCaseNum)
        objNewNode.AppendChild(ProjInfoNode)

        'CompanyInfo
        ProjInfoNode = xDoc.CreateNode(XmlNodeType.Element, "CompanyInfo", "")
        ProjInfoNode.InnerText = oProject.Analyzer.Company
        objNewNode.AppendChild(ProjInfoNode)

        Exit Sub
' Logs and returns normally, so SaveProject still goes on to write the cases under a partly filled
' project element.
ErrHandler:
        Call RosaMain.EH.LogError(Err, "clsSaveProject:AddProjectNode")
    End Sub
    ''' <summary>
    ''' Appends one tblROSACases element under the project and fills it in this order: case
    ''' settings, batch options, the output-flag string, feeds and then passes. objCase.ItemNum is
    ''' used as the XPath position of the new element. It must therefore equal the number of
    ''' tblROSACases present after the append: with cases appended as 1, 2, 3, case 3 is
    ''' tblROSACases[3].
    ''' </summary>
    Private Sub AddCaseNode(ByVal xDoc As XmlDocument, ByVal objCase As cROSAProjItem)
        On Error GoTo ErrHandler
        Dim NewNode As XmlNode
        Dim CaseNode As XmlNode
        Dim i As Short
        Dim P As Short
        NewNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject")
        'Add tblROSAProject Node
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "tblROSACases", "")
        NewNode.AppendChild(CaseNode)
        ' Example: ItemNum 2 builds "/dataroot/tblROSAProject/tblROSACases[2]", which is the
        ' second tblROSACases child, since XPath positions start at 1. If ItemNum does not match
        ' the append count, the fields go into another case's element. If no element is found, the
        ' first AppendChild raises and the handler ends the method.
        NewNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject/tblROSACases[" & CStr(objCase.ItemNum) & "]")
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Case_Num", "")
        CaseNode.InnerText = CStr(objCase.ItemNum)
        NewNode.AppendChild(CaseNode)
        'Case_Notes
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Case_Notes", "")
        CaseNode.InnerText = objCase.Note
        NewNode.AppendChild(CaseNode)
        'Sys_Name
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Sys_Name", "")
        CaseNode.InnerText = objCase.RO_System.SName
        NewNode.AppendChild(CaseNode)
        'Recovery
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Recovery", "")
        CaseNode.InnerText = CStr(objCase.RO_System.Recovery)
        NewNode.AppendChild(CaseNode)
        'Feed_Flow
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Feed_Flow", "")
        ' CStr formats numbers with the current culture, so decimal separators in the saved text
        ' follow the machine's regional settings.
        CaseNode.InnerText = CStr(objCase.WaterFed.Flow.Value)
        NewNode.AppendChild(CaseNode)
        'Temperature
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Temperature", "")
        CaseNode.InnerText = CStr(objCase.WaterFed.Temperature.Value)
        NewNode.AppendChild(CaseNode)
        'pH
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "pH", "")
        CaseNode.InnerText = CStr(objCase.Fed_Adjusted.pH)
        NewNode.AppendChild(CaseNode)
        'Dosing_Chem_Idx
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Dosing_Chem_Idx", "")
        CaseNode.InnerText = CStr(objCase.Dosing_Chem.ID)
        NewNode.AppendChild(CaseNode)
        'Dosing_Chem_Added
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Dosing_Chem_Added", "")
        CaseNode.InnerText = CStr(objCase.AcidAdded.Value)
        NewNode.AppendChild(CaseNode)
        'Balance_Chem_Idx
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Balance_Chem_Idx", "")
        CaseNode.InnerText = CStr(objCase.Balance_Chem.ID)
        NewNode.AppendChild(CaseNode)
        'EnterIons
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "EnterIons", "")
        ' EnterIons is passed through CInt first, so its integer form is written rather than its
        ' default string form.
        CaseNode.InnerText = CStr(CInt(objCase.EnterIons))
        NewNode.AppendChild(CaseNode)
        'Rsults_File
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Rsults_File", "")
        CaseNode.InnerText = objCase.ResultFileName
        NewNode.AppendChild(CaseNode)
        'Scaling_Recovry
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Scaling_Recovry", "")
        CaseNode.InnerText = CStr(objCase.ScalingRecovery)
        NewNode.AppendChild(CaseNode)
        'Scaling_Type
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Scaling_Type", "")
        CaseNode.InnerText = CStr(objCase.ScalingType)
        NewNode.AppendChild(CaseNode)
        'Scaling_Feed_Acid
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Scaling_Feed_Acid", "")
        CaseNode.InnerText = CStr(objCase.ScalingAcidWater)
        NewNode.AppendChild(CaseNode)
        'Scaling_Membrane
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Scaling_Membrane", "")
        CaseNode.InnerText = CStr(objCase.ScalingMembrane)
        NewNode.AppendChild(CaseNode)
        'TDS
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "TDS", "")
        CaseNode.InnerText = CStr(objCase.WaterFed.TDS.Value)
        NewNode.AppendChild(CaseNode)
        'Conc_Unit_Index
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Conc_Unit_Index", "")
        ' The unit index is narrowed to Short before becoming text. A value outside the Short
        ' range raises an overflow, and the handler ends the method with the later fields, feeds
        ' and passes unwritten.
        CaseNode.InnerText = CStr(CShort(objCase.WaterFed.TDS.Unit_Index))
        NewNode.AppendChild(CaseNode)


        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "SmallCommercial", "")
        CaseNode.InnerText = CStr(objCase.SmallCommercial)
        NewNode.AppendChild(CaseNode)

        'EnablePWTdP
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "EnablePWTdP", "")
        CaseNode.InnerText = CStr(objCase.RO_System.EnablePWTdP)
        NewNode.AppendChild(CaseNode)

        'Design_Date
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Design_Date", "")
        ' CStr on a date value also uses the current culture's format.
        CaseNode.InnerText = CStr(objCase.DateCreated)
        NewNode.AppendChild(CaseNode)

        'Blend Permeate
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "BlendPermeate", "")
        CaseNode.InnerText = CStr(objCase.RO_System.bBlendPermeate)
        NewNode.AppendChild(CaseNode)

        'Blend Permeate
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "BlendPermeateFlow", "")
        CaseNode.InnerText = CStr(objCase.RO_System.BlendPermeateFlow.Value)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P1F", "")
        CaseNode.InnerText = CStr(objCase.bP1F)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P1P", "")
        CaseNode.InnerText = CStr(objCase.bP1P)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P1R", "")
        CaseNode.InnerText = CStr(objCase.bP1R)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P2P", "")
        CaseNode.InnerText = CStr(objCase.bP2P)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P2R", "")
        CaseNode.InnerText = CStr(objCase.bP2R)
        NewNode.AppendChild(CaseNode)

        'Pressure Drop
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "PressureDrop", "")
        CaseNode.InnerText = CStr(objCase.PressureDrop.Value)
        NewNode.AppendChild(CaseNode)


        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "Hysteresis", "")
        CaseNode.InnerText = CStr(objCase.bHysteresis)
        NewNode.AppendChild(CaseNode)
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "HysteresisMaxTemp", "")
        CaseNode.InnerText = CStr(objCase.HysteresisMaxTemp.Value)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "BatchMinTemp", "")
        CaseNode.InnerText = CStr(objCase.BatchMinTemp.Value)
        NewNode.AppendChild(CaseNode)


        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "BatchMaxTemp", "")
        CaseNode.InnerText = CStr(objCase.BatchMaxTemp.Value)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "BatchTempStep", "")
        CaseNode.InnerText = CStr(objCase.BatchTempStep)
        NewNode.AppendChild(CaseNode)

        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P1FFLow", "")
        CaseNode.InnerText = CStr(objCase.BatchP1FFLow)
        NewNode.AppendChild(CaseNode)
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P1FFHi", "")
        CaseNode.InnerText = CStr(objCase.BatchP1FFHi)
        NewNode.AppendChild(CaseNode)
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P2FFLow", "")
        CaseNode.InnerText = CStr(objCase.BatchP2FFLow)
        NewNode.AppendChild(CaseNode)
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "P2FFHi", "")
        CaseNode.InnerText = CStr(objCase.BatchP2FFHi)
        NewNode.AppendChild(CaseNode)

        ' sOutputs builds one character per output flag, so its length is the flag count.
        Dim sOutputs As String = ""
        CaseNode = xDoc.CreateNode(XmlNodeType.Element, "BatchOutputItems", "")
        ' Walks bOutputs from index 0 to UBound: False gives "0" and any other value gives "1".
        ' For example, flags True, False, True produce "101". An empty array has UBound -1, so the
        ' loop is skipped and the element is left empty.
        For P = 0 To CShort(VB.UBound(objCase.bOutputs())) Step 1
            If objCase.bOutputs(P) = False Then
                sOutputs &= "0"
            Else
                sOutputs &= "1"
            End If
        Next
        CaseNode.InnerText = sOutputs
        NewNode.AppendChild(CaseNode)

        'NOW INSERT all of the case specific water feed nodes
        Dim oFeed As cWater
        ' i numbers the feeds from 1 in enumeration order and becomes nFeedNo. AddCaseFeedNode
        ' uses it as the XPath position of the tblROSACaseFeed it has just appended, so i must
        ' advance exactly once per feed.
        i = 1
        For Each oFeed In objCase.WaterFeeds
            ' Feeds are appended before AddPassNode runs, so inside each case element the feed
            ' rows come before the pass rows.
            AddCaseFeedNode(xDoc, oFeed, objCase.ItemNum, i)
            i = i + 1
        Next

        'Now do the Pass Nodes
        AddPassNode(xDoc, objCase, objCase.ItemNum)

        'OK. We should be done with this case.
        Exit Sub
ErrHandler:
        Call RosaMain.EH.LogError(Err, "clsSaveProject:AddCaseNode")
    End Sub

    ''' <summary>
    ''' Appends a tblROSACaseFeed element to case nCase and writes the feed's ID, fraction, pH,
    ''' temperature and water type, then its solute rows. Example: nCase 1 and nFeedNo 2 build
    ''' ".../tblROSACases[1]/tblROSACaseFeed[2]", the second feed of the first case.
    ''' </summary>
    Private Sub AddCaseFeedNode(ByVal xDoc As XmlDocument, ByVal objfeed As cWater, ByVal nCase As Integer, ByVal nFeedNo As Short)

        On Error GoTo ErrHandler
        Dim NewNode As XmlNode
        Dim FeedNode As XmlNode

        ' The case element is found again by position; AddCaseNode has already appended it and
        ' written its own fields.
        NewNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject/tblROSACases[" & nCase & "]")
        'Add tblROSACaseFeeds Node
        FeedNode = xDoc.CreateNode(XmlNodeType.Element, "tblROSACaseFeed", "")
        NewNode.AppendChild(FeedNode)
        ' Finds the feed element just appended, which works only when nFeedNo equals the count of
        ' feeds already in this case.
        NewNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject/tblROSACases[" & nCase & "]/tblROSACaseFeed[" & nFeedNo & "]")
        'Now add the attributes of the Feed
        'Water_ID
        FeedNode = xDoc.CreateNode(XmlNodeType.Element, "Water_ID", "")
        FeedNode.InnerText = CStr(objfeed.FeedNum)
        NewNode.AppendChild(FeedNode)
        'Fraction
        FeedNode = xDoc.CreateNode(XmlNodeType.Element, "Fraction", "")
        FeedNode.InnerText = CStr(objfeed.Feeding_Fraction)
        NewNode.AppendChild(FeedNode)
        'PH
        FeedNode = xDoc.CreateNode(XmlNodeType.Element, "PH", "")
        FeedNode.InnerText = CStr(objfeed.pH)
        NewNode.AppendChild(FeedNode)
        'Temperature
        FeedNode = xDoc.CreateNode(XmlNodeType.Element, "Temp", "")
        FeedNode.InnerText = CStr(objfeed.Temperature.Value)
        NewNode.AppendChild(FeedNode)
        'Water_Type_ID
        FeedNode = xDoc.CreateNode(XmlNodeType.Element, "Water_Type_ID", "")
        FeedNode.InnerText = CStr(objfeed.Water_Type_ID)
        NewNode.AppendChild(FeedNode)
        ' Must come after the feed element is appended, because AddCaseFeedConcNode finds the feed
        ' by the same path. Its rows end up after the feed's scalar fields.
        AddCaseFeedConcNode(xDoc, objfeed, nCase, nFeedNo)

        Exit Sub
ErrHandler:
        Call RosaMain.EH.LogError(Err, "clsSaveProject:AddCaseFeedNode")
    End Sub

    ''' <summary>
    ''' Adds one tblROSACaseFeedConc row with Solute_ID and Concentration for each solute in
    ''' objFeed.Impurities. A feed with no impurities gets no rows.
    ''' </summary>
    Public Sub AddCaseFeedConcNode(ByVal xDoc As XmlDocument, ByVal objFeed As cWater, ByVal nCase As Integer, ByVal nFeedNo As Short)
        On Error GoTo ErrHandler
        Dim NewConc As XmlElement
        Dim FeedConcNode As XmlElement
        Dim FeedNode As XmlNode
        Dim SoluteIDNode As XmlElement
        Dim objSolute As cSolute
        FeedNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject/tblROSACases[" & nCase & "]/tblROSACaseFeed[" & nFeedNo & "]")
        For Each objSolute In objFeed.Impurities
            NewConc = xDoc.CreateElement("tblROSACaseFeedConc") 'Highest level
            'Back to solute
            SoluteIDNode = xDoc.CreateElement("Solute_ID")
            ' InnerXml parses the string as markup instead of escaping it, so the value must be
            ' valid XML content. Plain numeric text from CStr meets this.
            SoluteIDNode.InnerXml = CStr(objSolute.Component.ID)
            NewConc.AppendChild(SoluteIDNode)

            'Concentration
            FeedConcNode = xDoc.CreateElement("Concentration")
            FeedConcNode.InnerXml = CStr(objSolute.Concentration.Value)
            NewConc.AppendChild(FeedConcNode)
            ' Each row is attached only after both children are set. A failure partway through
            ' therefore leaves only the earlier, complete rows in the feed.
            FeedNode.AppendChild(NewConc)
        Next

        Exit Sub
ErrHandler:
        Call RosaMain.EH.LogError(Err, "clsSaveProject:AddCaseFeedConcNode")
    End Sub

    ''' <summary>
    ''' For each pass in RO_System.Passes, builds a tblROSASysPasses element while it is detached,
    ''' attaches it to case nCase and then writes its stages. nCase is the case's ItemNum, used as
    ''' the XPath position of its tblROSACases element.
    ''' </summary>
    Public Sub AddPassNode(ByVal xDoc As XmlDocument, ByVal objCase As cROSAProjItem, ByVal nCase As Integer)
        'Each case will have muliple passes, that are stored in a collection

        On Error GoTo ErrHandler
        Dim NewNode As XmlNode
        Dim PassNode As XmlNode
        Dim objPass As cSystemPass
        Dim objNewSubNode As XmlElement
        NewNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject/tblROSACases[" & nCase & "]")
        'Now do each Pass
        For Each objPass In objCase.RO_System.Passes
            ' The pass element gets all its fields before being attached further down, so it
            ' enters the document fully built.
            objNewSubNode = xDoc.CreateElement("tblROSASysPasses")
            'Pass_Num
            PassNode = xDoc.CreateElement("Pass_Num")
            PassNode.InnerText = CStr(objPass.PassNum)
            objNewSubNode.AppendChild(PassNode)
            'Pass_ID
            PassNode = xDoc.CreateElement("Pass_ID")
            PassNode.InnerText = CStr(objPass.ID)
            objNewSubNode.AppendChild(PassNode)
            'Pass_Name
            PassNode = xDoc.CreateElement("Pass_Name")
            PassNode.InnerText = CStr(objPass.Pass_Name)
            objNewSubNode.AppendChild(PassNode)
            'Feed_Pressure
            PassNode = xDoc.CreateElement("Feed_Pressure")
            ' Pump, ExitPressure, the streams and SideFeed must all be set. An error on any of
            ' them sends control to the handler, which ends the loop, so later passes of this case
            ' are not written.
            PassNode.InnerText = CStr(objPass.Pump.Pressure.Value)
            objNewSubNode.AppendChild(PassNode)
            'Exit_Pressure
            PassNode = xDoc.CreateElement("Exit_Pressure")
            PassNode.InnerText = CStr(objPass.ExitPressure.Value)
            objNewSubNode.AppendChild(PassNode)
            'Set_Value
            PassNode = xDoc.CreateElement("Set_Value")
            PassNode.InnerText = CStr(objPass.Pump.Set_Point.Value)
            objNewSubNode.AppendChild(PassNode)
            'Conc_Ratio
            PassNode = xDoc.CreateElement("Conc_Ratio")
            PassNode.InnerText = CStr(objPass.Pump.Set_Point.Value)
            objNewSubNode.AppendChild(PassNode)
            'Perm_Flow
            PassNode = xDoc.CreateElement("Perm_Flow")
            PassNode.InnerText = CStr(objPass.permeate_stream.Flow.Value)
            objNewSubNode.AppendChild(PassNode)
            'Feed_Flow
            PassNode = xDoc.CreateElement("Feed_Flow")
            PassNode.InnerText = CStr(objPass.feed_stream.Flow.Value)
            objNewSubNode.AppendChild(PassNode)
            'Water_Type
            PassNode = xDoc.CreateElement("Water_Type")
            PassNode.InnerText = objPass.feed_stream.Water_Type
            objNewSubNode.AppendChild(PassNode)
            'fouling_factor
            PassNode = xDoc.CreateElement("fouling_factor")
            PassNode.InnerText = CStr(objPass.fouling_factor)
            objNewSubNode.AppendChild(PassNode)

            'RecircOption
            PassNode = xDoc.CreateElement("RecircOption")
            PassNode.InnerText = CStr(objPass.RecircOption)
            objNewSubNode.AppendChild(PassNode)
            'Recovery
            PassNode = xDoc.CreateElement("Recovery")
            PassNode.InnerText = CStr(objPass.Recovery)
            objNewSubNode.AppendChild(PassNode)
            'SideStream
            PassNode = xDoc.CreateElement("SideStream")
            PassNode.InnerText = CStr(objPass.SideStream)
            objNewSubNode.AppendChild(PassNode)
            'StageRecirc
            PassNode = xDoc.CreateElement("StageRecirc")
            PassNode.InnerText = CStr(objPass.StageRecirc)
            objNewSubNode.AppendChild(PassNode)
            'TotalArea
            PassNode = xDoc.CreateElement("TotalArea")
            PassNode.InnerText = CStr(objPass.TotalArea.Value) 'INPUT
            objNewSubNode.AppendChild(PassNode)
            'SideFeedpH
            PassNode = xDoc.CreateElement("SideFeedpH")
            PassNode.InnerText = CStr(objPass.SideFeed.PH)
            objNewSubNode.AppendChild(PassNode)
            'SideFeedChem
            PassNode = xDoc.CreateElement("SideFeedChem")
            ' The side-feed chemical is stored by its name (RName), while the case's dosing
            ' chemical is stored by ID in AddCaseNode.
            PassNode.InnerText = objPass.SideFeed.Dosing_Chem.RName
            objNewSubNode.AppendChild(PassNode)
            'SideFeedAmt
            PassNode = xDoc.CreateElement("SideFeedAmt")
            PassNode.InnerText = CStr(objPass.SideFeed.Dosing_Amt.Value)
            objNewSubNode.AppendChild(PassNode)


            PassNode = xDoc.CreateElement("DegasificationAmt")
            PassNode.InnerText = CStr(objPass.SideFeed.DegasData)
            objNewSubNode.AppendChild(PassNode)

            PassNode = xDoc.CreateElement("DegasificationType")
            PassNode.InnerText = CStr(objPass.SideFeed.DegasOption)
            objNewSubNode.AppendChild(PassNode)

            'PermSplitPct
            PassNode = xDoc.CreateElement("PermSplitPct")
            PassNode.InnerText = CStr(objPass.PermeateSplitPercent) 'INPUT
            objNewSubNode.AppendChild(PassNode)
            'PermSplitFlow
            PassNode = xDoc.CreateElement("PermSplitFlow")
            PassNode.InnerText = CStr(objPass.PermeateSplitFlow.Value) 'INPUT
            objNewSubNode.AppendChild(PassNode)

            ' Attaching before AddStageNodes is required, because that method finds this element
            ' by the path tblROSASysPasses[objPass.ID].
            NewNode.AppendChild(objNewSubNode)

            'NOW do the stages
            AddStageNodes(xDoc, objPass, nCase)


        Next
        Exit Sub
ErrHandler:
        Call RosaMain.EH.LogError(Err, "clsSaveProject:AddPassNode")
    End Sub
    ''' <summary>
    ''' Writes one tblROSASysStages element per stage under the pass's element. The vessel name,
    ''' element count, product name, membrane type and fouling factor are read only from the stage's
    ''' first pressure vessel (key "1") and that vessel's first element.
    ''' </summary>
    Public Sub AddStageNodes(ByVal xDoc As XmlDocument, ByVal objPass As cSystemPass, ByVal nCase As Integer)
        On Error GoTo ErrHandler
        Dim NewNode As XmlNode
        Dim StageNode As XmlNode
        Dim oStage As cStage
        Dim objNewSubNode As XmlElement
        Dim PVName As String
        Dim NumElementsInPVs As Long
        Dim ProductName As String
        Dim MName As String
        Dim dFoulingFactor As Double

        'Create Parent Node for the StageNodes
        NewNode = xDoc.SelectSingleNode("/dataroot/tblROSAProject/tblROSACases[" & nCase & "]/tblROSASysPasses[" & objPass.ID & "]")

        For Each oStage In objPass.Stages
            objNewSubNode = xDoc.CreateElement("tblROSASysStages")
            ' These values are read before any stage field is written, so a failure here leaves no
            ' partial element for this stage.
            PVName = oStage.PressureVessels(CStr(1)).PV_Name
            NumElementsInPVs = oStage.PressureVessels(CStr(1)).Elements.Count
            ProductName = oStage.PressureVessels(CStr(1)).Elements(1).ProdName
            MName = oStage.PressureVessels(CStr(1)).Elements(1).Membrane.MType
            dFoulingFactor = oStage.PressureVessels(CStr(1)).Elements(1).Membrane.fouling_factor

            'Stage_Num
            StageNode = xDoc.CreateElement("Stage_Num")
            StageNode.InnerText = CStr(oStage.ID)
            objNewSubNode.AppendChild(StageNode)
            'SName
            StageNode = xDoc.CreateElement("SName")
            StageNode.InnerText = oStage.Stage_Name
            objNewSubNode.AppendChild(StageNode)
            'Back_Pressure
            StageNode = xDoc.CreateElement("Back_Pressure")
            StageNode.InnerText = CStr(oStage.BackPressure.Value)
            objNewSubNode.AppendChild(StageNode)
            'PumpPressure
            StageNode = xDoc.CreateElement("PumpPressure")
            StageNode.InnerText = CStr(oStage.BoosterPump.Pressure.Value)
            objNewSubNode.AppendChild(StageNode)
            'PDropPlumbing
            StageNode = xDoc.CreateElement("PDropPlumbing")
            StageNode.InnerText = CStr(oStage.PressDropInPlumbing.Value)
            objNewSubNode.AppendChild(StageNode)
            'RecFrom
            StageNode = xDoc.CreateElement("RecFrom")
            StageNode.InnerText = CStr(oStage.RecircleFrom)
            objNewSubNode.AppendChild(StageNode)
            'RecRatio
            StageNode = xDoc.CreateElement("RecRatio")
            StageNode.InnerText = CStr(oStage.RecircleRatio)
            objNewSubNode.AppendChild(StageNode)
            'RecStream
            StageNode = xDoc.CreateElement("RecStream")
            StageNode.InnerText = CStr(oStage.RecircleStream.Flow.Value)
            objNewSubNode.AppendChild(StageNode)
            'Num_PV -- Number of PV
            StageNode = xDoc.CreateElement("Num_PV")
            StageNode.InnerText = CStr(oStage.Num_PVs)
            objNewSubNode.AppendChild(StageNode)
            'Num_Ele_In_PV -- Number of Elements in PV
            StageNode = xDoc.CreateElement("Num_Ele_In_PV")
            StageNode.InnerText = CStr(NumElementsInPVs)
            objNewSubNode.AppendChild(StageNode)
            ' When cState.bSpecialElements is set, "[" and the first element's base product are
            ' appended to the name. For example, product "A" with base "B" is saved as "A[B".
            If cState.bSpecialElements Then
                ProductName = ProductName & "[" & oStage.PressureVessels(CStr(1)).Elements(1).sBaseProduct
            End If
            'Ele_ProdName
            StageNode = xDoc.CreateElement("Ele_ProdName")
            StageNode.InnerText = ProductName
            objNewSubNode.AppendChild(StageNode)
            'PV_Name
            StageNode = xDoc.CreateElement("PV_Name")
            StageNode.InnerText = PVName
            objNewSubNode.AppendChild(StageNode)
            'Fouling_Factor
            StageNode = xDoc.CreateElement("Fouling_Factor")
            StageNode.InnerText = CStr(dFoulingFactor)
            objNewSubNode.AppendChild(StageNode)
            'M_Type
            StageNode = xDoc.CreateElement("M_Type")
            StageNode.InnerText = MName
            objNewSubNode.AppendChild(StageNode)

            'Pump Efficiency
            StageNode = xDoc.CreateElement("PumpEfficiency")
            StageNode.InnerText = CStr(oStage.BoosterPump.Efficiency)
            objNewSubNode.AppendChild(StageNode)

            StageNode = xDoc.CreateElement("BoosterPumpOption")
            ' The value is assigned without CStr; Option Strict Off lets VB convert it to a string
            ' implicitly.
            StageNode.InnerText = oStage.BoosterPumpOption
            objNewSubNode.AppendChild(StageNode)

            StageNode = xDoc.CreateElement("Hybrid")
            StageNode.InnerText = CStr(oStage.bHybrid)
            objNewSubNode.AppendChild(StageNode)

            'ADD the stage node to its parent
            NewNode.AppendChild(objNewSubNode)

        Next oStage
        Exit Sub
ErrHandler:
        ' Logs under the label "AddStageNode" and returns, so AddPassNode continues with its next
        ' pass.
        Call RosaMain.EH.LogError(Err, "clsSaveProject:AddStageNode")
    End Sub
End Class
