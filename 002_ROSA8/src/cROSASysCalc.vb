Option Strict On
Option Explicit On

Imports System.Xml

Public Class cROSASysCalc

    ''' <summary>
    ''' Maps oROSASys to engine XML, runs the engine once or twice, then loads the results back into
    ''' oROSASys. Returns the engine messages. On any error it adds the description to EH.colMsg and
    ''' returns Nothing.
    ''' </summary>
    Public Function RunSysCalc(ByRef oROSASys As cROSASys, _
                              ByRef oResultsXML As XmlDocument, ByVal bHysteresisMode As Boolean, ByVal dMaxTemp As Double) As Collection
        Dim colEngMsgs As Collection
        Dim bHysteresisOrCalcILSDYet As Boolean, bEngErrored As Boolean, oMap As StreamMap = Nothing
        Dim nMode As Short, bCalcPermSplit As Boolean, dPermFlow As Double
        bEngErrored = False

        ' An error in the mapping, either engine run or the results loading jumps to Err_Catcher.
        ' Results may then be only partly loaded into oROSASys.
        On Error GoTo Err_Catcher

        Dim oSysCalcXML As New XmlDocument

        '1.  Map the GUI's ROSASys structure to one that the engine can use.
        '    Note that other than the results, we work with a strictly incoming XML.
        ROSAruntime.FillSystemXML(oROSASys, oSysCalcXML, oMap)

        Dim OEngComp As New RosaCalcEngine2.XMLEngine
        ''THE PERMEATE SPLIT ISSUE!!!
        'SO THE EARLIER OPTION WAS TO FIRST VARY THE ELMENT THAT SPLIT OCCURS
        'AS HAPPENS IN "USE HYSTERESIS" OPTION.  DOES AN ROSA61 SYSTEM SOLVE
        'AS ROBUSTLY EVERYTIME WHEN AN ELEMENT SPLIT IS RUN.
        If (Not bHysteresisMode) And (Not cState.bPermeateSplit) And (Not cState.bPermeateSplitComputed) Then
            nMode = 1
            bHysteresisOrCalcILSDYet = False
            bCalcPermSplit = False
        End If
        If (bHysteresisMode) And (Not cState.bPermeateSplit) Then
            nMode = 1
            bHysteresisOrCalcILSDYet = True
            bCalcPermSplit = False
        End If
        If (Not bHysteresisMode) And (cState.bPermeateSplit) And (Not cState.bPermeateSplitComputed) Then
            nMode = 1
            bHysteresisOrCalcILSDYet = False
            bCalcPermSplit = False
        End If
        ''THE PERMEATE SPLIT AND HYSTERESIS IS A BIT MORE TRICKY!!
        '#1: VERIFY SPLIT...IF DONE JUST RUN MODE 1. AND GET THE VALUE OF THE PERMEATE FLOW
        '#2: SWITCH TO DESIGN MODE...SET BHYSTERIS=TRUE..AND WE RUN IN MODE 2 TO GET CONSTANTS.
        '    AND ASSIGN PERMEATE FLOW SPLIT SET VARIABLE = OIROSASYS.PASSES[2].FEED_STREAM.FLOW.VALUE  AND
        '    STILL ON MODE 2, RUN an ROSA65 SYSTEM.  YOU CAN RUN THIS IN MODE 1 TOO (DOES IT SOLVE ROBUSTLY?)
        If (Not bHysteresisMode) And (cState.bPermeateSplit) And (cState.bPermeateSplitComputed) Then
            nMode = 1
            bHysteresisOrCalcILSDYet = False
            bCalcPermSplit = True
            ' Needs the passes collection to hold an item with index 2. Its feed flow is passed to
            ' the engine as the split permeate flow.
            dPermFlow = oROSASys.Passes.item(2).feed_stream.Flow.Value
        End If
        If (bHysteresisMode) And (cState.bPermeateSplit) And (Not cState.bPermeateSplitComputed) Then
            nMode = 1
            bHysteresisOrCalcILSDYet = True
            bCalcPermSplit = False
        End If
        If (bHysteresisMode) And (cState.bPermeateSplit) And (cState.bPermeateSplitComputed) Then
            nMode = 2
            bHysteresisOrCalcILSDYet = False
            bCalcPermSplit = True
            dPermFlow = oROSASys.Passes.item(2).feed_stream.Flow.Value
        End If
        colEngMsgs = OEngComp.RunSystem(oSysCalcXML, oResultsXML, Application.StartupPath, _
                                        bHysteresisMode, dMaxTemp, nMode, cState.colCompositeAValue, bCalcPermSplit, _
                                        dPermFlow, cState.nElementThatSplitOccurs, cState.dElementSplitPercent, cState.bUse61Constants, cState.bReadOnly)
        ' With this flag set, a mode 1 run is followed by a mode 2 run. Both use the same input
        ' XML and write to the same oResultsXML. Only the second run's messages are returned.
        If bHysteresisOrCalcILSDYet Then
            OEngComp = Nothing
            ' The mode 2 run uses a new XMLEngine instead of the one that did the first run.
            OEngComp = New RosaCalcEngine2.XMLEngine
            nMode = 2
            colEngMsgs = OEngComp.RunSystem(oSysCalcXML, oResultsXML, Application.StartupPath, _
                                   bHysteresisMode, dMaxTemp, nMode, cState.colCompositeAValue, bCalcPermSplit, _
                                   dPermFlow, cState.nElementThatSplitOccurs, cState.dElementSplitPercent, cState.bUse61Constants, cState.bReadOnly)
        End If


        'Finally, load the output XML into the internal data structures
        ROSAruntime.LoadResultsXML(oResultsXML, oROSASys, oMap)

        ' Returns here so a normal run never reaches the error handler.
        Return colEngMsgs

Err_Catcher:
        EH.colMsg.Add(Err.Description)

    End Function
    Public Sub Foo()
        Dim bHysteresisOrCalcILSDYet, bCalcPermSplit As Boolean
        Dim nMode As Short = 1
        'Run Sub Returns Determines these constants
        '1.  Br Membrane Count Laboard (16 elements in 1NPV, 14 element in 1 PV; 4 elements in 2 PV)
        '2.  Pass Recovery (One pass recovery for System)
        '3.  Permeate Rejection
        '4.  Crossflow Velocity
        '5.  Pass Permeate Flow
        '6.  Membrane A-B Constants (thus pressure staged element requires that run is successful.)

        'Modes of Operation 
        '1:  Normal (no hysteresis)...everytime system runs, constants are varied;  If constants exist at this time, then initialize
        '    If they don't exist (You are running a system for the first time), they are initialized to constants for approximately operating solved B=0.7
        '    You DO NOT call Normal Mode if Permeate FLow has already been computed (cState.bPermeateSplitComputed = True)
        '2.  Hysteresis - when you call hysteresis mode, you are trying to see if you can produce the same result using the original
        '    system constants.  If they did exist, you do not initialize.  However If you run a system where constants have not been initialized them you must
        '    initialize them.  After you finish with the initialization of constants from a normal mode solved system, (you then call hysteresis mode)
        '    Hysteresis mode is called only when cState.bPermeateSplitCOmputed = True.   Hysteresis mode informs you If you can compose the same solution as
        '    a hystersis mode using only the previous calculated original constants.   The answer is seen by if the hystersis mode results compose solutions
        '    at the nominal permeability point

        nMode = 1
        bHysteresisOrCalcILSDYet = False
        bCalcPermSplit = False

        nMode = 1
        nMode = 2
        bHysteresisOrCalcILSDYet = True
        bCalcPermSplit = False

        nMode = 1
        bHysteresisOrCalcILSDYet = False
        bCalcPermSplit = False

        nMode = 1
        bHysteresisOrCalcILSDYet = False
        bCalcPermSplit = True

        nMode = 1
        nMode = 2
        bHysteresisOrCalcILSDYet = True
        bCalcPermSplit = False

        nMode = 2
        bHysteresisOrCalcILSDYet = False
        bCalcPermSplit = True

    End Sub
End Class
