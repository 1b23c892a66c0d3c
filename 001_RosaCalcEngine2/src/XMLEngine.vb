Option Strict Off

Imports System.Xml

''' <summary>
''' Turns a plant XML description into an ROSystem, runs it and builds the result XML. Parse and
''' export errors become messages in EH.colMsg instead of being thrown. Each parser stops at its
''' first error, but the run itself carries on.
''' </summary>
Public Class XMLEngine
    Dim nStreams As Integer
    Dim bFirst As Boolean = True

    ''' <summary>
    ''' Parses SysDoc, calculates the plant and returns the collected error messages; the results go
    ''' to ResultDoc. With bReadOnlyFolder set, no log file is written.
    ''' </summary>
    Public Function RunSystem(ByRef SysDoc As XmlDocument, ByRef ResultDoc As XmlDocument, ByVal sStartup As String, ByVal bHysteresis As Boolean, _
                              ByVal dMaxTemp As Double, ByVal nRunNo As Int16, ByRef dCompA As Collection, _
                              ByVal bPermSplit As Boolean, ByVal dP2S1Feed As Double, ByVal nSplitWhichElement As Int16, ByVal dEleSplitPercent As Double, _
                              ByVal _bUse61Constants As Boolean, ByVal bReadOnlyFolder As Boolean) As Collection
        On Error GoTo ErrorHandler
        Dim I As Int16

        'store the starrtup path in a global variable so other classes can access it
        sStartPath = sStartup

        ' These are not fields of this class; they are shared state set fresh on each call. The
        ' split override and both modify flags are forced to False so settings left by a previous
        ' call do not carry over.
        bPermeateSplit = bPermSplit
        dP2FeedOverride = dP2S1Feed
        bSplitOverride = False
        nElementWhichSplitOccurs = nSplitWhichElement
        dElementSplitPercent = dEleSplitPercent
        bModifyP1S1 = False
        bModifyP1S2 = False

        bHysteresisON = bHysteresis
        dHysteresisMaxTemp = dMaxTemp
        nRunNumber = nRunNo

        bUse61Constants = _bUse61Constants     'added for R6 to change default constants back to R6 defaults

        colAvals = New Collection
        ' colAvals ends up referring to the caller's own collection, so anything that changes
        ' colAvals during the run also changes dCompA for the caller.
        colAvals = dCompA

        bReadOnly = bReadOnlyFolder

        'open a new logfile is not running in read-only mode
        If bReadOnly = False Then
            ' OpenMode.Output overwrites any log left by an earlier run, so the startup folder
            ' only holds the latest run's log. In read-only mode no file is opened, and every
            ' PrintLine in this class checks the same flag.
            Dim nLogFileName As String = sStartup & "\CalcEngine.Log"
            LogFile = FreeFile()
            FileOpen(LogFile, nLogFileName, OpenMode.Output)        'open file to log events
            PrintLine(LogFile, "")
            PrintLine(LogFile, "ROSA CalcEngine2 DLL Logfile")
            PrintLine(LogFile, Now)
            PrintLine(LogFile, "-------------------------------------")
            PrintLine(LogFile, "XMLEngine:RunSystem - Run#" & CStr(nRunNumber))
            If bHysteresis Then
                PrintLine(LogFile, " Hysteresis MaxTemp=" & CStr(dMaxTemp) & " C")
            End If
        End If

        'Error Handler.  This needs to be done before the error collectiongs are created.
        EH = New clsErrors

        'Create a new colComponent object to hold the solute list.  This is required
        'for error handling based on the Known, Unknown, etc list.
        SysSoluteList = New colComponents

        'Create the system object
        Dim SysObj As New ROSystem
        Dim sysNode As XmlNode
        Dim vNode As XmlNode

        sysNode = SysDoc.DocumentElement
        SysObj.SystemName = GetNamedAttribute(sysNode, "Name")

        'Parse each child node of the system
        vNode = sysNode.FirstChild
        ' Children are handled strictly in document order. Stages, convergences, divergences, pH
        ' adjusters and the system feed, permeate and concentrate all look streams up by id in
        ' StreamList, and stages look up membranes and element types by name. Every stream,
        ' membrane and elementConstruction element must therefore come before any node that names
        ' it. Unrecognised element names are skipped without a message.
        Do While vNode IsNot Nothing
            Select Case vNode.Name
                Case "soluteVector"
                    ParseSoluteVector(vNode, SysObj)
                Case "membrane"
                    ParseMembrane(vNode, SysObj)
                Case "elementConstruction"
                    ParseElementType(vNode, SysObj)
                Case "stream"
                    ParseStream(vNode, SysObj)
                Case "stage"
                    ParseStage(vNode, SysObj)
                Case "convergence"
                    ParseConvergence(vNode, SysObj)
                Case "divergence"
                    ParseDivergence(vNode, SysObj)
                Case "feed"
                    ParseSystemFeed(vNode, SysObj)
                Case "permeate"
                    ParseSystemPermeate(vNode, SysObj)
                Case "concentrate"
                    ParseSystemConcentrate(vNode, SysObj)
                Case "pHadjust"
                    ParsepHadjust(vNode, SysObj)
            End Select
            vNode = vNode.NextSibling
        Loop

        ' The calculation order can only be built after every node has been parsed and linked
        ' through FlowsTo and LoopsTo. ExportResults later walks CalcOrder, so units appear in the
        ' result in calculation order.
        SysObj.SetCalcOrder()       'compile the calculation order
        SysObj.DoCalc()             'performing the actual calculations

        'This function will set up the resultDoc XML Engine and the results
        'It will also export the results to the XML Doc.
        ResultDoc = New XmlDocument
        ' ResultDoc has just been replaced with an empty document, which the caller sees through
        ' ByRef. ExportResults appends a single root element to it.
        ExportResults(SysObj, ResultDoc)

        'close log file (if it was written).
        If bReadOnly = False Then
            PrintLine(LogFile, "--------------------------------")
            PrintLine(LogFile, "Exit CalcEngine DLL.")

            ' Messages from every parser and from the export are gathered in EH.colMsg. The
            ' collection is 1-based, so the loop runs from 1 to Count.
            If EH.colMsg.Count = 0 Then
                PrintLine(LogFile, "0 errors.")
            Else
                For I = 1 To EH.colMsg.Count
                    PrintLine(LogFile, EH.colMsg(I))
                Next
            End If

            PrintLine(LogFile, "--------------------------------")
            PrintLine(LogFile, "Closing file.")
            FileClose(LogFile)
        End If

        Return EH.colMsg

' Err is trapped until the function returns. The log file is closed if it was written, and the
' caller gets the message collection, including the message added here.
ErrorHandler:
        If bReadOnly = False Then FileClose(LogFile)
        EH.colMsg.Add("*Exception in XMLEngine:RunSystem: " & Err.Description)
        Return EH.colMsg

    End Function

    '------------------------------------------------------------------
    '                   Parsing Functions
    '------------------------------------------------------------------
    Private Sub ParseSoluteVector(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        'This function parses system solute vector and adds the to the system object
        On Error GoTo ErrorHandler
        Dim cNode As XmlNode
        Dim sName As String
        Dim nCharge As Int16
        Dim dMW As Double
        Dim dDiff As Double

        For Each cNode In xNode.ChildNodes
            If cNode.Name = "solute" Then
                sName = GetNamedAttribute(cNode, "name")
                ' Unlike the Val calls below, this is an implicit String to Int16 conversion under
                ' Option Strict Off. Text that is not a number raises, which jumps to the handler
                ' and drops this solute and every solute after it. Val never raises: it reads
                ' leading numeric characters and returns 0 when there are none, e.g. Val("12.5
                ' mg") is 12.5.
                nCharge = GetNamedAttribute(cNode, "ionicCharge")
                dMW = Val(GetNamedAttribute(cNode, "molecularWeight"))
                dDiff = Val(GetNamedAttribute(cNode, "diffusionConstant"))

                SysObj.SoluteList.Add(sName, nCharge, dMW, dDiff)
            End If
        Next

        'As of 9/22/04, the globally-defined BasRosaCal SysSoluteList is now created.  It is used to verify that solutes are either
        'defined in the solute vector, or in the N, Mg, Cl, OH, or H2O streams (sources).
        SysSoluteList = SysObj.SoluteList

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseSoluteVector: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseMembrane(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        'This function parses lists of membranes and their characteristics
        On Error GoTo ErrorHandler
        Dim aNode As XmlNode
        Dim cNode As XmlNode
        Dim sIon As String
        Dim dBValue As Double

        Dim M As Membrane = New Membrane
        M = SysObj.MembraneList.Add(GetNamedAttribute(xNode, "name"))

        ' Any error inside this loop exits the sub. Membrane children after the failing one keep
        ' whatever values the Membrane had when Add returned it.
        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "initialPerformanceFactor"
                    M.Initial_Performance_Factor = Val(cNode.InnerText)
                Case "Avalue"
                    M.A_value = Val(cNode.InnerText)
                Case "BforNa"
                    For Each aNode In cNode.ChildNodes
                        sIon = GetNamedAttribute(aNode, "name")
                        dBValue = Val(GetNamedAttribute(aNode, "value"))
                        M.B_value_Na_stream(sIon).Value = dBValue
                    Next
                Case "BforMg"
                    For Each aNode In cNode.ChildNodes
                        sIon = GetNamedAttribute(aNode, "name")
                        dBValue = Val(GetNamedAttribute(aNode, "value"))
                        M.B_value_Mg_stream(sIon).Value = dBValue
                    Next
                Case "BforCa"
                    For Each aNode In cNode.ChildNodes
                        sIon = GetNamedAttribute(aNode, "name")
                        dBValue = Val(GetNamedAttribute(aNode, "value"))
                        M.B_value_Ca_stream(sIon).Value = dBValue
                    Next
                Case "foulingFactor"
                    M.Fouling_Factor = Val(cNode.InnerText)
                Case "leakageFactor"
                    M.leakage_factor = Val(cNode.InnerText)
                Case "percentPolysulfoneSolids"
                    M.PercentPolysulfoneSolids = Val(cNode.InnerText)
                Case "Bval_pH_CO_A"      '2/20/08 - changed "ro" to "Bval_pH_CO_..."
                    M.pH_A = Val(cNode.InnerText)
                Case "Bval_pH_CO_B"
                    M.pH_B = Val(cNode.InnerText)
                Case "Bval_pH_CO_C"
                    M.pH_C = Val(cNode.InnerText)
                Case "Bval_pH_CO_D"
                    M.pH_D = Val(cNode.InnerText)
                Case "Bval_pH_CO_E"
                    M.pH_E = Val(cNode.InnerText)
                Case "Bval_pH_CO_F"
                    M.pH_F = Val(cNode.InnerText)
                Case "Bval_pH_CO_G"
                    M.pH_G = Val(cNode.InnerText)
                Case "Bval_pH_CO_CalcType"
                    M.pH_CalcType = Val(cNode.InnerText)
                Case "A_TCF_Factor_Lo"
                    M.A_TCF_Factor_Lo = Val(cNode.InnerText)
                Case "A_TCF_Factor_Hi"
                    M.A_TCF_Factor_Hi = Val(cNode.InnerText)
                Case "B_TCF_Factor_Lo"
                    M.B_TCF_Factor_Lo = Val(cNode.InnerText)
                Case "B_TCF_Factor_Hi"
                    M.B_TCF_Factor_Hi = Val(cNode.InnerText)
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseMembrane: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseElementType(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        'This function parses a listing of element specifcations and adds then to the object
        On Error GoTo ErrorHandler
        Dim cNode As XmlNode

        'In 7.1Engine, added these:
        '9/22/15   -- new Pressure_Drop_Coefficient and Pressure_Drop_Exponent
        '             These are no longer in the element construction.  They are
        '             from the DB Pressure Drop setup table.  These readers
        '             can be left in for back compatibility with old system files.
        '          -- new Polarization_Coefficient and Polarization_Exponent

        Dim e As ElementType
        e = SysObj.ElementTypeList.Add(GetNamedAttribute(xNode, "name"))

        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "effectiveSurfaceArea"
                    e.Effective_Surface_Area = Val(cNode.InnerText)
                Case "hydraulicDiameter"
                    e.Hydraulic_Diameter = Val(cNode.InnerText)
                Case "brineThickness"
                    e.Brine_Thickness = Val(cNode.InnerText)
                Case "leafLength"
                    e.Leaf_Length = Val(cNode.InnerText)       'not used on 4/2/3 calcs
                Case "pathLength"
                    e.Path_Length = Val(cNode.InnerText)       'not used on 4/2/3 calcs
                Case "pressureDropCoefficient"
                    e.Pressure_Drop_Coefficient = Val(cNode.InnerText)
                Case "pressureDropExponent"
                    e.Pressure_Drop_Exponent = Val(cNode.InnerText)
                Case "polarizationCoefficient"
                    e.Polarization_Coefficient = Val(cNode.InnerText)
                Case "polarizationExponent"
                    e.Polarization_Exponent = Val(cNode.InnerText)
                Case "bypassFlowFactor"
                    e.Bypass_Flow_Factor = Val(cNode.InnerText)
                Case "PWTID"
                    e.PWTID = Val(cNode.InnerText)
                Case "PWTLength"
                    e.PWTLength = Val(cNode.InnerText)
                Case "interConnID"
                    e.InterConnID = Val(cNode.InnerText)
                Case "interConnLength"
                    e.InterConnLength = Val(cNode.InnerText)
                Case "adapterID"
                    e.AdapterID = Val(cNode.InnerText)
                Case "adapterLength"
                    e.AdapterLength = Val(cNode.InnerText)
                Case "permOutletID"
                    e.PermOutletID = Val(cNode.InnerText)
                Case "avgLengthFactor"
                    e.AvgLengthFactor = Val(cNode.InnerText)
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseElementType: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseStream(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        'This function parses the stream list and adds each stream to a stream list object
        On Error GoTo ErrorHandler
        Dim sStreamName As String

        sStreamName = GetNamedAttribute(xNode, "id")
        SysObj.StreamList.Add(sStreamName)

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseStream: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseStage(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        On Error GoTo ErrorHandler
        'This functions parses the stage list and adds each stage to a stage list object
        Dim sID As String
        Dim sStream As String
        Dim sMembrane As String
        Dim sEleType As String

        Dim cNode As XmlNode
        Dim bNode As XmlNode

        sID = GetNamedAttribute(xNode, "id")

        'Define a new stage object. Add its ID and add it to the Stagelist collection
        Dim S As Stage = New Stage
        ' In this method the stage is linked to the system only through its feed stream's FlowsTo
        ' and, with a variable pump, the control stream's LoopsTo. It is not added to any list
        ' here.
        S.ID = sID

        Dim St As Stream

        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "feed"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    St.FlowsTo = S
                    S.Feed_Stream = St

                Case "permeate"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    S.Permeate_Stream = St
                Case "concentrate"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    S.Concentrate_Stream = St
                Case "fixedPump"
                    S.Booster_Pump_Pressure = Val(GetNamedAttribute(cNode, "boost"))
                    ' Both fixedPump and variablePump set PumpEfficiency. If a stage has both,
                    ' whichever element comes later in the file wins.
                    S.PumpEfficiency = Val(GetNamedAttribute(cNode, "efficiency"))
                Case "variablePump"
                    'Set the pump
                    Dim P As New Pump
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    P.ControlStream = St
                    St.LoopsTo = S
                    P.Setpoint = Val(GetNamedAttribute(cNode, "setpoint"))
                    P.Tolerance = Val(GetNamedAttribute(cNode, "tolerance"))

                    'Add the pump to the stage
                    S.Pump = P
                    S.PumpEfficiency = Val(GetNamedAttribute(cNode, "efficiency"))
                Case "permeateBackPressure"
                    S.Permeate_Backpressure = Val(cNode.InnerText)
                Case "numberOfPressureVessels"
                    S.Number_of_Pressure_Vessels = Val(cNode.InnerText)
                Case "pressureVessel"
                    'Check Subs for all subnodes of a pressure vessel
                    'Get the elements
                    For Each bNode In cNode.ChildNodes
                        sEleType = GetNamedAttribute(bNode, "elementConstruction")
                        sMembrane = GetNamedAttribute(bNode, "membrane")
                        ' Elements are added in document order, so the first child becomes element
                        ' 1.
                        S.Pressure_Vessel.Element.Add(SysObj.ElementTypeList.Item(sEleType), SysObj.MembraneList.Item(sMembrane))
                    Next

                    'Set the first and last elements
                    S.Pressure_Vessel.Feed_Stream = S.Pressure_Vessel.Element.Item(1).Feed_Stream
                    S.Pressure_Vessel.Concentrate_Stream = S.Pressure_Vessel.Element.Item(S.Pressure_Vessel.Element.Count).Concentrate_Stream

                Case "pressureDropInPlumbing"
                    S.Pressure_Drop_In_Plumbing = Val(cNode.InnerText)
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseStage: " & Err.Description)
        Exit Sub
    End Sub

    Private Sub ParseConvergence(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        'This function parses a convergence node
        On Error GoTo ErrorHandler
        Dim sID As String
        Dim sStream As String
        Dim cNode As XmlNode

        sID = GetNamedAttribute(xNode, "id")

        'Set up ID of the convergence node
        Dim C As Convergence = New Convergence
        C.ID = sID

        Dim St As Stream

        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "feed1"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    St.FlowsTo = C
                    C.Feed1 = St
                Case "feed2"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    St.FlowsTo = C
                    C.Feed2 = St
                Case "output"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList(sStream)
                    C.OutFlow = St
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseConvergence: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseDivergence(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        Dim sID As String
        Dim sStream As String
        Dim cNode As XmlNode
        On Error GoTo ErrorHandler
        'This function parses a divergence node
        sID = GetNamedAttribute(xNode, "id")

        'Set up ID for the Divergence node
        Dim D As Divergence = New Divergence
        D.ID = sID

        Dim St As Stream

        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "feed"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList.Item(sStream)
                    St.FlowsTo = D
                    D.Feed = St
                Case "output1"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList.Item(sStream)
                    D.OutFlow1 = St
                Case "output2"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList.Item(sStream)
                    D.OutFlow2 = St
                    ' Only output2 carries a fixed flow. Nothing for output1's flow is read here.
                    D.FixedFlow = Val(GetNamedAttribute(cNode, "flow"))
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseDivergence: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseSystemFeed(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        On Error GoTo ErrorHandler
        Dim cNode As XmlNode
        Dim aNode As XmlNode
        Dim sionName As String
        Dim sStream As String
        Dim dConc As Double

        'get the feed stream of the system.
        'note that this will point to the same stream in the streamlist collection.
        sStream = GetNamedAttribute(xNode, "stream")

        Dim St As Stream = SysObj.StreamList(sStream)
        SysObj.Feed = St

        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "flow"
                    St.flow = Val(cNode.InnerText)
                Case "temperature"
                    St.temperature = Val(cNode.InnerText)

                    ' Only the first run of a hysteresis sequence replaces the feed temperature
                    ' with the maximum temperature; later runs use the value from the file. The
                    ' override sits inside this Case, so it applies only when a temperature
                    ' element is present.
                    If bHysteresisON And nRunNumber = 1 Then
                        St.temperature = dHysteresisMaxTemp
                    End If
                Case "pH"
                    St.pH = Val(cNode.InnerText)
                Case "pressure"
                    St.Pressure = Val(cNode.InnerText)
                Case "solutes"
                    'Adjust the solute concentrations by isons.  ConvPerm components
                    'will also be calculated during the Permeate/Product operations.
                    'The concentrations are in mg/l (mg ion/l water)
                    For Each aNode In cNode.ChildNodes
                        If aNode.Name = "solute" Then
                            sionName = GetNamedAttribute(aNode, "name")
                            dConc = Val(GetNamedAttribute(aNode, "concentration"))
                            St.Solute(sionName).Concentration = dConc

                            If bReadOnly = False Then
                                ' Example log line: " Na [12.500]" for a concentration of 12.5.
                                ' The format always writes three decimals.
                                PrintLine(LogFile, String.Concat(" ", sionName, " [", dConc.ToString("0.000"), "]"))
                            End If
                        End If
                    Next
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseSystemFeed: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParseSystemPermeate(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        On Error GoTo ErrorHandler
        Dim sStream As String
        Dim P As Stream

        'get the stream and set the SysObj.Permeate property to point to it
        sStream = GetNamedAttribute(xNode, "stream")

        P = SysObj.StreamList.Item(sStream)
        SysObj.Permeate = P
OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseSystemPermeate: " & Err.Description)
        Exit Sub
    End Sub

    Private Sub ParseSystemConcentrate(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        On Error GoTo ErrorHandler
        Dim sStream As String
        Dim C As Stream

        'Get the stream and set the SysObj.Concentrate property to point to it.
        sStream = GetNamedAttribute(xNode, "stream")

        C = SysObj.StreamList.Item(sStream)
        SysObj.Concentrate = C
OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParseSystemConcentrate: " & Err.Description)
        Exit Sub

    End Sub

    Private Sub ParsepHadjust(ByRef xNode As XmlNode, ByRef SysObj As ROSystem)
        Dim sID As String
        Dim sStream As String
        Dim cNode As XmlNode
        On Error GoTo ErrorHandler
        'This function parses a pH adjustment node
        sID = GetNamedAttribute(xNode, "id")

        'Set up ID for the pH adjustment node
        Dim pHadj As pHadjust = New pHadjust
        pHadj.ID = sID

        Dim St As Stream

        For Each cNode In xNode.ChildNodes
            Select Case cNode.Name
                Case "feed"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList.Item(sStream)
                    St.FlowsTo = pHadj
                    ' The adjuster becomes the downstream unit of its feed stream. Its output is
                    ' only referenced, not linked back.
                    pHadj.Feed = St
                Case "output"
                    sStream = GetNamedAttribute(cNode, "stream")

                    St = SysObj.StreamList.Item(sStream)
                    pHadj.OutFlow = St
                Case "adjustment"
                    pHadj.pH = Val(GetNamedAttribute(cNode, "pH"))
                    pHadj.DosingChem = GetNamedAttribute(cNode, "DosingChem")
                Case "degasifier"
                    pHadj.DegasType = Val(GetNamedAttribute(cNode, "DegasType"))
                    pHadj.DegasAmount = Val(GetNamedAttribute(cNode, "DegasAmount"))
            End Select
        Next

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ParsepHadjust: " & Err.Description)
        Exit Sub

    End Sub

    '------------------------------------------
    '   General functions
    '------------------------------------------
    Private Function GetNamedAttribute(ByRef xNode As XmlNode, ByRef strAttribName As String) As String
        ' Returns the attribute's text, or Nothing after recording a message.
        On Error GoTo ErrorHandler
        Dim strReturn As String = Nothing

        ' When the attribute is missing, Attributes returns Nothing and reading Value raises. The
        ' handler records a message and the caller still receives Nothing and keeps going. A
        ' missing attribute is reported once per read and does not stop parsing.
        strReturn = xNode.Attributes(strAttribName).Value

OuttaHere:
        Return strReturn
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:GetNamedAttribute: " & Err.Description)
        GoTo OuttaHere

    End Function

    ''' <summary>
    ''' Returns DBNull for a missing or empty child value; callers decide whether that counts as an
    ''' error.
    ''' </summary>
    Private Function GetNamedChild(ByRef xNode As XmlNode, ByRef strChildName As String) As Object
        '8/15/03 - moved the code to the function return, with a DbNull
        'value for the initial function value.  The DBNull value is trapped by the
        'calling routine and handled either as an error or ignored as desired.
        On Error GoTo ErrorHandler
        Dim ChildNode As XmlNode
        Dim objValue As Object = System.DBNull.Value

        ChildNode = xNode.SelectSingleNode(strChildName)
        If Not ChildNode Is Nothing Then
            objValue = ChildNode.Value
            ' Under Option Strict Off this comparison is also true for an empty string. Both a
            ' missing value and "" therefore come back as DBNull.
            If objValue = Nothing Then
                Return System.DBNull.Value
            End If
        End If

OuttaHere:
        Return objValue
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:GetNamedChild: " & Err.Description)
        GoTo OuttaHere

    End Function

    Private Sub ExportResults(ByRef SysObj As ROSystem, ByRef SysDoc As XmlDocument)
        'This program will export the results from the converged system object to the ResultDoc XML object
        On Error GoTo ErrorHandler
        Dim systemNode, stageNode, convNode, divNode, solNode, eleNode As XmlElement
        Dim elePN, eleCN, pressVesselNode, pNode, divNode2 As XmlElement
        Dim stgPN, stgCN, convCN As XmlElement
        Dim divPN, divCN, divCN2 As XmlElement
        Dim pHadjustNode, pHadjustCN, pHadjustON As XmlElement

        'create the node for the system and rename it to system
        systemNode = SysDoc.CreateElement("system")
        ' The root is built detached and appended to SysDoc only at the very end. An error
        ' anywhere in this sub therefore leaves the result document with no root element.
        systemNode.SetAttribute("Name", SysObj.SystemName)

        'Export each stream in the stream list
        Dim S As New Stream("XMLEngine.ExportResults")
        Dim D As Divergence
        Dim C As Convergence
        Dim S1 As Stage
        Dim pH1 As pHadjust

        Dim E As Element = New Element

        ' Streams are written first, then the units in CalcOrder, then the system feed, permeate
        ' and concentrate. Every stream id referenced by a unit is thus already defined earlier in
        ' the result.
        For Each S In SysObj.StreamList
            solNode = SysDoc.CreateElement("stream")
            solNode.SetAttribute("id", S.ID)
            ExportStream(S, solNode, SysDoc)

            'now append it to the child node of the systemNode
            systemNode.AppendChild(solNode)
        Next

        'Export each convergence, divergence and Stage in Calcorder
        Dim CU As New CalcUnit
        For Each CU In SysObj.CalcOrder
            ' TypeName returns the bare class name. Only these four exact names match, and any
            ' other kind of unit in CalcOrder is left out of the result.
            Select Case TypeName(CU.Cobject)
                Case "Stage"
                    S1 = CType(CU.Cobject, Stage)
                    stageNode = SysDoc.CreateElement("stage")
                    stageNode.SetAttribute("id", S1.ID)

                    'The feed node
                    stgPN = SysDoc.CreateElement("feed")
                    stgPN.SetAttribute("stream", S1.Feed_Stream.ID)
                    stageNode.AppendChild(stgPN)

                    'permeate node
                    stgPN = SysDoc.CreateElement("permeate")
                    stgPN.SetAttribute("stream", S1.Permeate_Stream.ID)
                    stageNode.AppendChild(stgPN)

                    'concentrate node
                    stgPN = SysDoc.CreateElement("concentrate")
                    stgPN.SetAttribute("stream", S1.Concentrate_Stream.ID)
                    stageNode.AppendChild(stgPN)

                    'Pressure_Drop_In_Plumbing
                    stgPN = SysDoc.CreateElement("pressureDropInPlumbing")
                    ' Str always uses a period as the decimal separator and puts a leading space
                    ' before non-negative numbers. For example, Str(2.5) is " 2.5" and Str(-2.5)
                    ' is "-2.5", so readers of the result must allow the space.
                    stgPN.InnerText = Str(S1.Pressure_Drop_In_Plumbing)
                    stageNode.AppendChild(stgPN)

                    'Pressure_Backpressure
                    stgPN = SysDoc.CreateElement("permeateBackPressure")
                    stgPN.InnerText = Str(S1.Permeate_Backpressure)
                    stageNode.AppendChild(stgPN)

                    'Number of pressure vessels
                    stgPN = SysDoc.CreateElement("numberOfPressureVessels")
                    stgPN.InnerText = Str(S1.Number_of_Pressure_Vessels)
                    stageNode.AppendChild(stgPN)

                    'Booster pressure
                    stgPN = SysDoc.CreateElement("boostPressure")
                    stgPN.InnerText = Str(S1.Booster_Pump_Pressure)
                    stageNode.AppendChild(stgPN)

                    '7/18/07
                    stgPN = SysDoc.CreateElement("pumpEfficiency")
                    stgPN.InnerText = Str(S1.PumpEfficiency)
                    stageNode.AppendChild(stgPN)

                    '7/18/07
                    stgPN = SysDoc.CreateElement("pumpPower")
                    stgPN.InnerText = Str(S1.PumpPower)
                    stageNode.AppendChild(stgPN)

                    'The pump, if it exists
                    If S1.Pump IsNot Nothing Then
                        stgPN = SysDoc.CreateElement("variablePump")
                        stgPN.SetAttribute("stream", S1.Pump.ControlStream.ID)
                        stgPN.SetAttribute("setpoint", Str(S1.Pump.Setpoint))
                        stgPN.SetAttribute("tolerance", Str(S1.Pump.Tolerance))
                        stgPN.SetAttribute("p", Str(S1.Pump.P))
                        stgPN.SetAttribute("i", Str(S1.Pump.i))
                        stgPN.SetAttribute("d", Str(S1.Pump.D))
                        stageNode.AppendChild(stgPN)
                    End If

                    'The pressure vessel node
                    stgPN = SysDoc.CreateElement("pressureVessel")

                    'The feed of the pressure vessel
                    stgCN = SysDoc.CreateElement("feed")
                    ' The vessel feed is written in full here, even though the stage feed above is
                    ' only referenced by stream id.
                    ExportStream(S1.Pressure_Vessel.Feed_Stream, stgCN, SysDoc)
                    stgPN.AppendChild(stgCN)

                    'Get each element
                    For Each E In S1.Pressure_Vessel.Element
                        eleNode = SysDoc.CreateElement("element")
                        eleNode.SetAttribute("elementConstruction", E.ElementType.ID)
                        eleNode.SetAttribute("membrane", E.Membrane.ID)

                        eleCN = SysDoc.CreateElement("permeate")
                        ExportStream(E.Permeate_Stream, eleCN, SysDoc)
                        eleNode.AppendChild(eleCN)

                        eleCN = SysDoc.CreateElement("concentrate")
                        ExportStream(E.Concentrate_Stream, eleCN, SysDoc)
                        eleNode.AppendChild(eleCN)

                        'Add the element to the pressure vessel
                        stgPN.AppendChild(eleNode)
                    Next

                    'Create a node for the collective permeate of the pressure vessel
                    eleCN = SysDoc.CreateElement("permeate")
                    ExportStream(S1.Pressure_Vessel.Permeate_Stream, eleCN, SysDoc)
                    stgPN.AppendChild(eleCN)

                    'Create a node for the collective concentrate of the pressure vessel
                    eleCN = SysDoc.CreateElement("concentrate")
                    ExportStream(S1.Pressure_Vessel.Concentrate_Stream, eleCN, SysDoc)
                    stgPN.AppendChild(eleCN)

                    'add the pressure vessel node to the stage
                    stageNode.AppendChild(stgPN)

                    'add the Stage to the systemnode
                    systemNode.AppendChild(stageNode)

                Case "Convergence"
                    C = CType(CU.Cobject, Convergence)
                    convNode = SysDoc.CreateElement("convergence")
                    convNode.SetAttribute("id", C.ID)

                    convCN = SysDoc.CreateElement("feed1")
                    convCN.SetAttribute("stream", C.Feed1.ID)
                    convNode.AppendChild(convCN)

                    convCN = SysDoc.CreateElement("feed2")
                    convCN.SetAttribute("stream", C.Feed2.ID)
                    convNode.AppendChild(convCN)

                    convCN = SysDoc.CreateElement("output")
                    convCN.SetAttribute("stream", C.OutFlow.ID)
                    convNode.AppendChild(convCN)

                    'add the convergence node to the systemNode
                    systemNode.AppendChild(convNode)

                Case "Divergence"
                    D = CType(CU.Cobject, Divergence)
                    divNode = SysDoc.CreateElement("divergence")
                    divNode.SetAttribute("id", D.ID)

                    divCN = SysDoc.CreateElement("feed")
                    divCN.SetAttribute("stream", D.Feed.ID)
                    divNode.AppendChild(divCN)

                    divCN2 = SysDoc.CreateElement("output1")
                    divCN2.SetAttribute("stream", D.OutFlow1.ID)
                    divNode.AppendChild(divCN2)

                    'Output two has zero flow txecause the RO system has
                    'no solutes on the permeate side.  However, the Basic3
                    'engine has an option for this.
                    divCN2 = SysDoc.CreateElement("output2")
                    divCN2.SetAttribute("stream", D.OutFlow2.ID)
                    ' Only FixedFlow is written for output2. The actual flows of both outputs are
                    ' in the stream list exported above.
                    divCN2.SetAttribute("flow", Str(D.FixedFlow))
                    divNode.AppendChild(divCN2)

                    'add the Divergence node to the systemNode
                    systemNode.AppendChild(divNode)

                Case "pHadjust"
                    pH1 = CType(CU.Cobject, pHadjust)
                    pHadjustNode = SysDoc.CreateElement("pHadjust")
                    pHadjustNode.SetAttribute("id", pH1.ID)

                    pHadjustCN = SysDoc.CreateElement("feed")
                    pHadjustCN.SetAttribute("stream", pH1.Feed.ID)
                    pHadjustNode.AppendChild(pHadjustCN)

                    pHadjustON = SysDoc.CreateElement("output")
                    pHadjustON.SetAttribute("stream", pH1.OutFlow.ID)
                    pHadjustNode.AppendChild(pHadjustON)

                    pHadjustON = SysDoc.CreateElement("adjustment")
                    pHadjustON.SetAttribute("pH", Str(pH1.pH))
                    pHadjustON.SetAttribute("DosingChem", pH1.DosingChem)
                    ' DosingAmount comes from the pH adjuster itself; ParsepHadjust reads no such
                    ' input attribute.
                    pHadjustON.SetAttribute("DosingAmount", Str(pH1.DosingAmount))
                    pHadjustNode.AppendChild(pHadjustON)

                    'add the pHadjustNode to the systemNode
                    systemNode.AppendChild(pHadjustNode)

            End Select
        Next

        'Add the feed, permeate, and concentrate for the system
        pNode = SysDoc.CreateElement("feed")
        pNode.SetAttribute("stream", SysObj.Feed.ID)
        systemNode.AppendChild(pNode)

        pNode = SysDoc.CreateElement("permeate")
        pNode.SetAttribute("stream", SysObj.Permeate.ID)
        systemNode.AppendChild(pNode)

        pNode = SysDoc.CreateElement("concentrate")
        pNode.SetAttribute("stream", SysObj.Concentrate.ID)
        systemNode.AppendChild(pNode)

        'Add the system to the SysDoc and make it the documentElement
        SysDoc.AppendChild(systemNode)

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ExportResults: " & Err.Description)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Appends the stream's state as child elements of xNode, which the caller has already created
    ''' and will attach.
    ''' </summary>
    Private Sub ExportStream(ByRef strm As Stream, ByRef xNode As XmlElement, ByRef SysDoc As XmlDocument)
        'This function exports the stream to the XMLEngine
        On Error GoTo ErrorHandler
        Dim pNode, psNode As XmlElement
        Dim dX As Double

        ' nStreams is never reset in this class, so it counts stream exports across every
        ' RunSystem call on this instance. A stage's streams are exported more than once.
        nStreams = nStreams + 1

        'Populates the various fields within the stream node
        Dim SAux As New Solute

        ' Fields are always written in the same order: flow, pH, pressure, temperature, osmotic
        ' pressure, then the solutes in the stream's own order.
        pNode = SysDoc.CreateElement("flow")
        pNode.InnerText = Str(strm.flow)
        xNode.AppendChild(pNode)
        pNode = SysDoc.CreateElement("pH")
        pNode.InnerText = Str(strm.pH)
        xNode.AppendChild(pNode)
        pNode = SysDoc.CreateElement("pressure")
        pNode.InnerText = Str(strm.Pressure)
        xNode.AppendChild(pNode)
        pNode = SysDoc.CreateElement("temperature")
        pNode.InnerText = Str(strm.temperature)
        xNode.AppendChild(pNode)

        'OP is calculated within the class (based on current conditions) and can exported as well.
        pNode = SysDoc.CreateElement("osmoticPressure")
        pNode.InnerText = Str(strm.osmotic_pressure)
        xNode.AppendChild(pNode)

        pNode = SysDoc.CreateElement("solutes")
        dX = 0
        'Populates the solute vector
        For Each SAux In strm.Solute
            psNode = SysDoc.CreateElement("solute")
            psNode.SetAttribute("name", SAux.ID)

            psNode.SetAttribute("concentration", Str(SAux.Concentration))
            dX = dX + SAux.Concentration

            pNode.AppendChild(psNode)
        Next
        xNode.AppendChild(pNode)

OuttaHere:
        Exit Sub
ErrorHandler:
        EH.colMsg.Add("*Exception in XMLEngine:ExportStream: " & Err.Description)
        Exit Sub

    End Sub


End Class
