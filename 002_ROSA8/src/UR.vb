' Holds the object model for a staged membrane system together with the application's global
' settings. cSystemPass owns a colStages collection, and each cStage owns a colPVs collection.
' Both carry their own feed, permeate and concentrate cWater streams and short type and index
' codes that link them to other elements. cState keeps application-wide values in Shared fields
' and supplies unit labels and temperature conversions. StreamMap groups from/to stream
' connections into numbered maps, SystemStreams finds cWater objects by stream ID, and cTank
' groups a rectangle pair with a collection. Many reference-typed getters create a default object
' on first read, so callers can chain into them without checking for Nothing.
Option Strict Off

''' <summary>
''' A stage keeps its pressure vessels, its feed, concentrate, permeate and recirculation streams, a
''' booster pump, drawing rectangles, and short type and index codes for where its feed comes from
''' and where its concentrate and permeate go.
''' </summary>
Public Class cStage
    Private mvarPressureVessels As colPVs
    Private mvarFeed_Stream As cWater
    Private mvarConcentrate_Stream As cWater
    Private mvarPermeate_Stream As cWater
    Private mvarBoosterPump As cPump
    Private mvarBoosterPumpOption As String
    Private mvarFeed_source_type As Short
    Private mvarpermeate_destination_type As Short
    Private mvarConcentrate_desctination_type As Short
    Private mvarFeed_source_Idx As Short
    Private mvarConcentrate_Destination_Idx As Short
    Private mvarPermeate_Destination_Idx As Short
    Private mvarPos As cRect
    Private mvarID As Short
    Private mvarS_Name As String
    Private mvarCoordinate As cRect
    Private mvarControl_ID As Integer
    Private mvarPressDropInPlumbing As cQty
    Private mvarBackPressure As cQty

    Private mvarAve_Flux As cQty
    Private mvarRecircleFlow As cWater
    Private mvarRecircleFrom As Short
    Private mvarNum_PVs As Short
    Private mvarRecircleRatio As Double
    Private mvarHybrid As Boolean
    ''' <summary>
    ''' Starts the plumbing pressure drop at 5 with unit index 1, the same value bHybrid restores
    ''' when switched off. It also creates the four cWater streams, whose getters have no lazy
    ''' fallback and so depend on this constructor for their default objects.
    ''' </summary>
    Public Sub New()
        mvarPressDropInPlumbing = New cQty
        mvarPressDropInPlumbing.Value = 5
        mvarPressDropInPlumbing.Unit_Index = 1
        mvarPressureVessels = New colPVs
        mvarFeed_Stream = New cWater("cStage:Feed_Stream")
        mvarConcentrate_Stream = New cWater("cStage:Concentrate_Stream")
        mvarPermeate_Stream = New cWater("cStage:Permeate_Stream")
        mvarRecircleFlow = New cWater("cStage:RecircleFlow")

    End Sub
    ''' <summary>
    ''' The setter changes the Value of the current plumbing pressure-drop object in place: True
    ''' gives 0 and False gives 5, and Unit_Index is left as it was. Because cQty is a reference
    ''' type, any caller holding that object sees the change, and a value written earlier through
    ''' PressDropInPlumbing is replaced whenever bHybrid is assigned. It writes the field directly
    ''' rather than through the lazy getter, so the field must hold an object at that point.
    ''' </summary>
    Public Property bHybrid() As Boolean
        Get
            Return mvarHybrid
        End Get
        Set(ByVal Value As Boolean)
            mvarHybrid = Value
            If Value Then
                mvarPressDropInPlumbing.Value = 0
            Else
                mvarPressDropInPlumbing.Value = 5
            End If
        End Set
    End Property
    Public Property RecircleRatio() As Double
        Get
            Return mvarRecircleRatio
        End Get
        Set(ByVal Value As Double)
            mvarRecircleRatio = Value
        End Set
    End Property

    Public Property Num_PVs() As Short
        Get
            Return mvarNum_PVs
        End Get
        Set(ByVal Value As Short)
            mvarNum_PVs = Value

        End Set
    End Property
    Public Property RecircleFrom() As Short
        Get
            Return mvarRecircleFrom
        End Get
        Set(ByVal Value As Short)
            mvarRecircleFrom = Value

        End Set
    End Property
    ''' <summary>
    ''' Unlike Ave_Flux or pos, this getter and the three stream getters below return the field
    ''' exactly as stored, so the constructor's instance is the only default and assigning Nothing
    ''' leaves Nothing.
    ''' </summary>
    Public Property RecircleStream() As cWater
        Get
            Return mvarRecircleFlow

        End Get
        Set(ByVal Value As cWater)
            mvarRecircleFlow = Value
        End Set
    End Property
    ''' <summary>
    ''' Creates an empty cQty on first read, so a read never returns Nothing; after Nothing is
    ''' assigned through the setter, the next read puts a fresh empty object in its place.
    ''' BackPressure, PressDropInPlumbing, Coordinate, pos, BoosterPump and PressureVessels follow
    ''' the same pattern.
    ''' </summary>
    Public Property Ave_Flux() As cQty
        Get
            If mvarAve_Flux Is Nothing Then
                mvarAve_Flux = New cQty
            End If
            Ave_Flux = mvarAve_Flux

        End Get
        Set(ByVal Value As cQty)
            mvarAve_Flux = Value
        End Set
    End Property
    Public Property BackPressure() As cQty
        Get
            If mvarBackPressure Is Nothing Then
                mvarBackPressure = New cQty
            End If
            BackPressure = mvarBackPressure

        End Get
        Set(ByVal Value As cQty)
            mvarBackPressure = Value
        End Set
    End Property
    Public Property PressDropInPlumbing() As cQty
        Get
            If mvarPressDropInPlumbing Is Nothing Then
                mvarPressDropInPlumbing = New cQty
            End If
            PressDropInPlumbing = mvarPressDropInPlumbing

        End Get
        Set(ByVal Value As cQty)
            mvarPressDropInPlumbing = Value
        End Set
    End Property
    Public Property Control_ID() As Integer
        Get
            Control_ID = mvarControl_ID

        End Get
        Set(ByVal Value As Integer)
            mvarControl_ID = Value
        End Set
    End Property
    Public Property Coordinate() As cRect
        Get
            If mvarCoordinate Is Nothing Then
                mvarCoordinate = New cRect
            End If
            Coordinate = mvarCoordinate

        End Get
        Set(ByVal Value As cRect)
            mvarCoordinate = Value
        End Set
    End Property
    Public Property Stage_Name() As String
        Get
            Stage_Name = mvarS_Name
        End Get
        Set(ByVal Value As String)
            mvarS_Name = Value
        End Set

    End Property
    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property
    Public Property pos() As cRect
        Get
            If mvarPos Is Nothing Then
                mvarPos = New cRect
            End If
            pos = mvarPos
        End Get
        Set(ByVal Value As cRect)
            mvarPos = Value
        End Set
    End Property
    Public Property Permeate_Destination_Idx() As Short
        Get
            Permeate_Destination_Idx = mvarPermeate_Destination_Idx
        End Get
        Set(ByVal Value As Short)
            mvarPermeate_Destination_Idx = Value
        End Set
    End Property

    Public Property Concentrate_Destination_Idx() As Short
        Get
            Concentrate_Destination_Idx = mvarConcentrate_Destination_Idx
        End Get
        Set(ByVal Value As Short)
            mvarConcentrate_Destination_Idx = Value
        End Set
    End Property

    Public Property Feed_source_Idx() As Short
        Get
            Feed_source_Idx = mvarFeed_source_Idx
        End Get
        Set(ByVal Value As Short)
            mvarFeed_source_Idx = Value
        End Set
    End Property
    Public Property Concentrate_destination_type() As Short
        Get
            Concentrate_destination_type = mvarConcentrate_desctination_type

        End Get
        Set(ByVal Value As Short)
            mvarConcentrate_desctination_type = Value
        End Set
    End Property
    Public Property permeate_destination_type() As Short
        Get
            permeate_destination_type = mvarpermeate_destination_type

        End Get
        Set(ByVal Value As Short)
            mvarpermeate_destination_type = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter reads mvarfeed_source_type; VB identifiers are case-insensitive, so this is the
    ''' same field the setter writes as mvarFeed_source_type.
    ''' </summary>
    Public Property Feed_source_type() As Short
        Get
            Feed_source_type = mvarfeed_source_type
        End Get
        Set(ByVal Value As Short)
            mvarFeed_source_type = Value
        End Set
    End Property
    Public Property BoosterPump() As cPump
        Get
            If mvarBoosterPump Is Nothing Then
                mvarBoosterPump = New cPump
            End If
            BoosterPump = mvarBoosterPump

        End Get
        Set(ByVal Value As cPump)
            mvarBoosterPump = Value
        End Set
    End Property
    Public Property BoosterPumpOption() As String
        Get
            BoosterPumpOption = mvarBoosterPumpOption
        End Get
        Set(ByVal Value As String)
            mvarBoosterPumpOption = Value
        End Set
    End Property
    Public Property permeate_stream() As cWater
        Get
            permeate_stream = mvarPermeate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarPermeate_Stream = Value
        End Set
    End Property

    Public Property Concentrate_Stream() As cWater
        Get
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarConcentrate_Stream = Value
        End Set
    End Property

    Public Property feed_stream() As cWater
        Get
            ' mvarfeed_stream is the same field as mvarFeed_Stream, because VB ignores case in
            ' identifiers.
            feed_stream = mvarfeed_stream
        End Get
        Set(ByVal Value As cWater)
            mvarFeed_Stream = Value
        End Set
    End Property
    Public Property PressureVessels() As colPVs
        Get
            If mvarPressureVessels Is Nothing Then
                mvarPressureVessels = New colPVs
            End If
            PressureVessels = mvarPressureVessels
        End Get
        Set(ByVal Value As colPVs)
            mvarPressureVessels = Value
        End Set
    End Property
End Class
''' <summary>
''' Application-wide state lives in Shared fields, so every caller reads and writes one copy with no
''' instance needed; a value set anywhere stays until the process ends or code reassigns it.
''' </summary>
Public Class cState
    'copied from previous version for App Reg infor

    Public Shared sZentaVikURL As String
    Public Shared dtExpDate As Date
    Public Shared dDesignTemp As Double
    'tough to update. Differnt way to compute.
    Public Shared bUseCustomConstants As Boolean
    Public Shared dMao As Double
    Public Shared dMTL As Double
    Public Shared dMTH As Double
    Public Shared dKip As Double
    Public Shared bShowEvaMsg As Boolean
    Public Shared sVersion As String = "8.0.3"
    Public Shared sReleaseDate As String = "3/12/2012"

    Public Shared sHelpAboutMsg As String = ""
    Public Shared sExpDate As String = ""

    Public Shared colCompositeAValue As Collection 'for Composite PV.
    Public Shared nColorScheme As Short 'Used to readd color for printing. 0: nornal color, 1: printing color.


    Public Shared bUse61Constants As Boolean = False
    Public Shared bUse70Constants As Boolean = True

    Public Shared bReadOnly As Boolean = False
    Public Shared bOpenedFile As Boolean = False
    'for hysteresis
    Public Shared bBatchMode As Boolean = False
    Public Shared bBatchModeHysteresis As Boolean = False
    Public Shared nCurrentBatchNum As Short = 1
    Public Shared colTemperatures As Collection

    '********************************************************************************
    'was in ROSA Main for 32-bit
    '********************************************************************************

    Public Shared bPermeateSplit As Boolean = False
    Public Shared dElementSplitPercent As Double
    Public Shared nElementThatSplitOccurs As Short
    Public Shared bPermeateSplitComputed As Boolean = False

    ''' <summary>
    ''' The bound 8 gives indexes 0 to 8, so there are nine Double slots, all starting at 0.
    ''' </summary>
    Public Shared dElementFlows(8) As Double
    Public Shared dP1S1Flow As Double
    'not local to subroutine
    Public Shared lRunNumber As Long
    Public Shared bAbort As Boolean
    Public Shared bDraw As Boolean
    Public Shared bOkPassUpdate As Boolean
    Public Shared bP2C_P2F As Boolean   'P2=P2, cp=P1, fp=F
    Public Shared bP2C_P1F As Boolean
    Public Shared bP1C_P1F As Boolean

    ''' <summary>
    ''' These drawing colors are shared and writable, so a change made anywhere affects every later
    ''' use in the application.
    ''' </summary>
    Public Shared rgbActiveColor As System.Drawing.Color = System.Drawing.Color.LightSeaGreen
    Public Shared rgbInActiveColor As System.Drawing.Color = System.Drawing.Color.LightGray
    Public Shared rgbFeedStreamColor As System.Drawing.Color = System.Drawing.Color.Black
    Public Shared rgbConcStreamColor As System.Drawing.Color = System.Drawing.Color.DarkRed
    Public Shared rgbPermStreamColor As System.Drawing.Color = System.Drawing.Color.Blue
    Public Shared rgbPermSplitStreamColor As System.Drawing.Color = System.Drawing.Color.Aquamarine

    ''' <summary>
    ''' Cursor values for the current case, pass, stage and feed, with the totals beside them; all
    ''' are Shared, so only one current position exists at a time.
    ''' </summary>
    Public Shared sCurrentActiveStage As String        'User Guide
    Public Shared nCurrentPass As Short              'User Guide
    Public Shared nCurrentStage As Short               'User Guide
    Public Shared nCurrentFeed As Short
    Public Shared nPasses As Short
    Public Shared nStagesInCurrentPass As Short
    'end not local to subroutine
    Public Shared nCurrentCase As Short
    Public Shared nCases As Short

    ''' <summary>
    ''' Pressure factors: 100 psi × 0.068948 = 6.8948 bar, and 14.503861 × 0.068948 ≈ 1.00001, so
    ''' the pair are near reciprocals. The flow pair relate gpm to m³/h: 100 gpm × 0.2271 = 22.71
    ''' m³/h, and 0.2271 × 4.403 ≈ 0.99992.
    ''' </summary>
    Public Shared dBARtoPSI As Double = 14.503861
    Public Shared dPSItoBAR As Double = 0.068948
    Public Shared dGPMtoM3 As Double = 0.2271
    Public Shared dM3toGPM As Double = 4.403

    ' used as flags from  ROSA Main
    Public Shared bHasChanged As Boolean
    Public Shared bSpecialElements As Boolean
    Public Shared bSpecialElementsFromFile As Boolean

    Public Shared sDefaultFolder As String
    Public Shared sWaterLibFolder As String
    Public Shared sCurrentTargetInputFolder As String
    Public Shared bSaveInputFilesInDefaultFolder As Boolean
    Public Shared bOpenInputFilesInDefaultFolder As Boolean
    Public Shared bSaveOutputFilesInDefaultFolder As Boolean
    Public Shared bSaveOutputFilesInSameAsInputFileFolder As Boolean
    Public Shared bSaveOutputFilesInSpecifiedFolder As Boolean
    Public Shared sCurrentTargetOutputFolder As String
    Public Shared sFileOpenedByIcon As String
    Public Shared sCurrentFileName As String


    Public Shared sConfigDBver As String
    Public Shared sConfigDB As String

    Public Shared sTemperatureUnit As String
    Public Shared nTemperatureUnitIndex As Short
    Public Shared nUnitIndex As Short
    Public Shared dTemperature As Double
    Public Shared dRunTempC As Double
    Public Shared dHysteresisRunTempC As Double
    Public Shared dP1Feed As Double
    Public Shared dP1Perm As Double
    Public Shared dP2Feed As Double
    Public Shared dSysFeed As Double
    Public Shared dSysPerm As Double
    Public Shared dSysRec As Double

    ' Unit functions, handle the sign change on celcius and farenheit.
    Public Shared Function FtoC(ByVal dTemp) As Double
        'change temperature to C
        FtoC = ((dTemp - 32) * 5) / 9

    End Function
    ''' <summary>
    ''' The parameter has no type, so it is Object and the arithmetic binds at run time under Option
    ''' Strict Off. Example: 25 gives 225 / 5 + 32 = 77, and -40 maps to -40 in both directions.
    ''' </summary>
    Public Shared Function CtoF(ByVal dTemp) As Double
        CtoF = (9 * dTemp) / 5 + 32
    End Function
    ''' <summary>
    ''' Flow indexes 1 to 4 map to gpm, gpd, m³/h and m³/d. Any other index, including 0, returns an
    ''' empty string rather than raising an error; PressUnit (1 psig, 2 bar) and TempUnit (1 °C, 2
    ''' °F) follow the same rule.
    ''' </summary>
    Public Shared Function FlowUnit(ByVal nIndex As Short) As String
        Dim sFlowUnit As String = ""
        Select Case nIndex
            Case 1
                sFlowUnit = "gpm"
            Case 2
                sFlowUnit = "gpd"
            Case 3
                sFlowUnit = "m³/h"
            Case 4
                sFlowUnit = "m³/d"
        End Select
        FlowUnit = sFlowUnit
    End Function
    Public Shared Function PressUnit(ByVal nIndex As Short) As String
        Dim sPresUnit As String = ""
        Select Case nIndex
            Case 1
                sPresUnit = "psig"
            Case 2
                sPresUnit = "bar"
        End Select
        PressUnit = sPresUnit
    End Function

    Public Shared Function TempUnit(ByVal nIndex As Short) As String
        Dim sTemp As String = ""
        Select Case nIndex
            Case 1
                sTemp = "°C"
            Case 2
                sTemp = "°F"
        End Select
        TempUnit = sTemp
    End Function
End Class

''' <summary>
''' Groups flow connections into numbered maps. Each table column holds a map ID, a from ID and a to
''' ID. AddFlow gives a new connection the map of the first entry that shares an endpoint with it,
''' or else a fresh map ID. MapID and StreamList read the table back, by stream and by map.
''' </summary>
Class StreamMap
    ''' <summary>
    ''' Highest map ID issued so far; it starts at 0 and is raised before each use, so real map IDs
    ''' begin at 1 and MapID's result of 0 means the stream is unmapped.
    ''' </summary>
    Private mMaxID As Short
    ''' <summary>
    ''' Index of the last used column; -1 means the table is empty, which makes every For 0 To
    ''' mMaxEntry loop run zero times.
    ''' </summary>
    Private mMaxEntry As Short
    ''' <summary>
    ''' Rows are addressed by kID, kFrom and kTo; columns 0 to 99 give room for 100 entries, and
    ''' columns not yet written hold 0.
    ''' </summary>
    Private mStreamList(2, 99) As Short
    Private Const kID As Short = 0
    Private Const kFrom As Short = 1
    Private Const kTo As Short = 2

    Public Sub New()
        mMaxID = 0
        mMaxEntry = -1
    End Sub
    ''' <summary>
    ''' Appends ID only when slots 0 to ListLen do not already contain it, raising ListLen by one
    ''' first. ListLen is ByRef, so the caller's count advances. With ListLen at -1 the scan runs
    ''' zero times and the first ID lands in slot 0, and the empty slots past ListLen are never
    ''' compared.
    ''' </summary>
    Private Sub AddToList(ByRef ID As Short, ByRef List() As Short, ByRef ListLen As Short, ByVal sFrom As String)
        On Error GoTo ErrorHandler
        Dim nNdx As Short
        Dim bUnique As Boolean
        bUnique = True
        For nNdx = 0 To ListLen
            If List(nNdx) = ID Then
                bUnique = False
                Exit For
            End If
        Next nNdx
        If bUnique Then
            ListLen = ListLen + 1
            List(ListLen) = ID
        End If
        Exit Sub
ErrorHandler:
        RosaMain.EH.LogError(Err, "cStreamMap:AddToList")
    End Sub
    ''' <summary>
    ''' Gathers the distinct from and to IDs of every entry in map MapID, in table order, then trims
    ''' the array to the IDs found. Example: entries (1,3,5) and (1,5,7) give 3, 5, 7, because 5 is
    ''' skipped the second time. Rslt has room for 11 distinct IDs.
    ''' </summary>
    Public Function StreamList(ByVal MapID As Short, ByVal sFrom As String) As Short()
        On Error GoTo ErrorHandler
        Dim nNdx As Short
        Dim String1 As String
        Dim Rslt(10) As Short
        Dim ListIndex As Short
        ListIndex = -1
        For nNdx = 0 To mMaxEntry
            If mStreamList(kID, nNdx) = MapID Then
                AddToList(mStreamList(kFrom, nNdx), Rslt, ListIndex, "cStreamMap:StreamList")
                AddToList(mStreamList(kTo, nNdx), Rslt, ListIndex, "cStreamMap:StreamList")
            End If
        Next nNdx
        ' Cuts the array to ListIndex + 1 elements; for a map with no entries ListIndex is still
        ' -1, and the result is a zero-length array.
        ReDim Preserve Rslt(ListIndex)
        String1 = "StreamList returns "
        For nNdx = LBound(Rslt) To UBound(Rslt)
            String1 = String1 & CStr(CInt(Rslt(nNdx))) & " "
        Next nNdx
        Return Rslt
ErrorHandler:
        RosaMain.EH.LogError(Err, "cStreamMap:StreamList")
    End Function
    ''' <summary>
    ''' Returns the map ID of the first entry that has StreamID at either end, or 0 when no entry
    ''' mentions it.
    ''' </summary>
    Public Function MapID(ByVal StreamID As Short, ByVal sFrom As String) As Short
        On Error GoTo ErrorHandler
        Dim nNdx As Short
        MapID = 0
        For nNdx = 0 To mMaxEntry
            If mStreamList(kFrom, nNdx) = StreamID Or mStreamList(kTo, nNdx) = StreamID Then
                MapID = mStreamList(kID, nNdx)
                Exit For
            End If
        Next nNdx
        Exit Function
ErrorHandler:
        RosaMain.EH.LogError(Err, "cStreamMap:MapID")
    End Function
    ''' <summary>
    ''' Records a FromID→ToID connection and returns the map it belongs to. Example on an empty
    ''' table: AddFlow(3,5) finds nothing, issues map 1 and stores (1,3,5). AddFlow(5,7) then meets
    ''' entry (1,3,5), whose To equals FromID, so it returns 1 and stores (1,5,7). Repeating
    ''' AddFlow(3,5) returns 1 and stores nothing.
    ''' </summary>
    Public Function AddFlow(ByRef FromID As Short, ByRef ToID As Short, ByVal sFrom As String) As Short
        On Error GoTo ErrorHandler
        Dim nNdx As Short
        Dim bNewMap As Boolean
        Dim bNewEntry As Boolean
        bNewEntry = True
        bNewMap = True
        ' The first entry that matches in any of the three ways decides the result, and the loop
        ' stops there. An identical pair returns its map and adds nothing. An entry that starts at
        ' ToID or ends at FromID lends its map to the new entry.
        For nNdx = 0 To mMaxEntry
            If mStreamList(kFrom, nNdx) = FromID And mStreamList(kTo, nNdx) = ToID Then
                AddFlow = mStreamList(kID, nNdx)
                bNewEntry = False
                bNewMap = False
                Exit For
            ElseIf mStreamList(kFrom, nNdx) = ToID Then
                AddFlow = mStreamList(kID, nNdx)
                bNewMap = False
                Exit For
            ElseIf mStreamList(kTo, nNdx) = FromID Then
                AddFlow = mStreamList(kID, nNdx)
                bNewMap = False
                Exit For
            End If
        Next nNdx
        ' Reached only when no entry shares an endpoint, so the connection opens a new map.
        If bNewMap Then
            mMaxID = mMaxID + 1
            AddFlow = mMaxID
        End If
        ' Skipped only for an identical pair, which keeps a connection from being stored twice
        ' when it is the first match.
        If bNewEntry Then
            mMaxEntry = mMaxEntry + 1
            mStreamList(kID, mMaxEntry) = AddFlow
            mStreamList(kFrom, mMaxEntry) = FromID
            mStreamList(kTo, mMaxEntry) = ToID
        End If
        Exit Function
ErrorHandler:
        RosaMain.EH.LogError(Err, "cStreamMap:AddFlow")
    End Function
    ''' <summary>
    ''' Every entry for the exact pair FromID→ToID has its To rewritten to FromID, which turns it
    ''' into a self-loop on the source. A new map is then issued with a self-loop entry on ToID,
    ''' even if no pair matched. Example: with (1,3,5) and mMaxID 1, SplitFlow(3,5) leaves (1,3,3)
    ''' and adds (2,5,5), so MapID(5) now returns 2.
    ''' </summary>
    Public Function SplitFlow(ByRef FromID As Short, ByRef ToID As Short) As Short
        On Error GoTo ErrorHandler
        Dim nNdx As Short
        Dim bNewID As Boolean
        bNewID = True
        For nNdx = 0 To mMaxEntry
            If mStreamList(kFrom, nNdx) = FromID And mStreamList(kTo, nNdx) = ToID Then
                mStreamList(kTo, nNdx) = FromID
                bNewID = True
            End If
        Next nNdx
        If bNewID Then
            mMaxID = mMaxID + 1
            mMaxEntry = mMaxEntry + 1
            mStreamList(kID, mMaxEntry) = mMaxID
            mStreamList(kFrom, mMaxEntry) = ToID
            mStreamList(kTo, mMaxEntry) = ToID
        End If
        Exit Function
ErrorHandler:
        RosaMain.EH.LogError(Err, "cStreamMap:SplitFlow")
    End Function
    ''' <summary>
    ''' Because map IDs are issued as 1, 2, 3 and so on, this is both the highest ID and the number
    ''' of maps created, SplitFlow's included.
    ''' </summary>
    Public ReadOnly Property MaxID() As Short
        Get
            MaxID = mMaxID
        End Get
    End Property
End Class

''' <summary>
''' A pass owns its stages, convergence and divergence collections, pump, side feed, pass-level
''' feed, permeate and concentrate streams, drawing rectangles, and numeric settings such as
''' recovery, fouling factor, recirculation choice and permeate split.
''' </summary>
Public Class cSystemPass
    Private mvarDesigns As Collection
    Private mvarStages As colStages
    Private mvarBoosterPump As cPump
    Private mvarFeed_Stream As cWater
    Private mvarFeed_destination_type As Short
    Private mvarFeed_destination_Idx As Short
    Private mvarPermeate_Stream As cWater
    Private mvarpermeate_source_type As Short
    Private mvarpermeate_source_Idx As Short
    Private mvarconcentrate_source_type As Short
    Private mvarconcentrate_source_Idx As Short
    Private mvarConvergences As colConvergences
    Private mvarDivergences As colDivergences
    Private mvarPos As cRect
    Private mvarID As Short
    Private mvarP_Name
    Private mvarConcentrate_Stream As cWater
    Private mvarPassRect As cRect
    Private mvarCoordinate As cRect
    Private mvarControl_ID As Integer
    Private mvarPassNum As Short ' 1 - based pass number
    Private mvarTotalArea As cQty
    Private mvarRecovery As Double
    Private mvarFouling_Factor As Double
    Private mvarExitPressure As cQty
    Private mvarSideStream As Double
    Private mvarConc_Ratio As Double
    Private mvarRecircOption As Short
    Private mvarRecircFrom As Short 'Arbitrary index of the stage from which the concentrate is recycled to the inlet of the first stage in the pass.
    Private mvarStageRecirc As Boolean
    Private mvarAve_Flux As cQty
    Private mvarSideFeed As cSideFeed
    Private mvarPermeateSplitFlow As cQty
    Private mvarPermeateSplitPercent As Double
    Private mvarPermeate_split_Idx As Short
    Private mvarSpecificEnergy As Double
    ''' <summary>
    ''' Creates Coordinate, PassRect, the three streams and PermeateSplitFlow, whose getters have no
    ''' lazy fallback, as well as the stage, convergence, divergence and side-feed objects, whose
    ''' getters would also create them on demand.
    ''' </summary>
    Public Sub New()
        mvarPassRect = New cRect
        mvarCoordinate = New cRect
        mvarStages = New colStages
        mvarConvergences = New colConvergences
        mvarDivergences = New colDivergences
        mvarFeed_Stream = New cWater("cSystemPass:Feed_Stream")
        mvarPermeate_Stream = New cWater("cSystemPass:Permeate_Stream")
        mvarConcentrate_Stream = New cWater("cSystemPass:Concentrate_Stream")
        mvarSideFeed = New cSideFeed
        mvarPermeateSplitFlow = New cQty
    End Sub

    Public Property SideFeed() As cSideFeed
        Get
            If mvarSideFeed Is Nothing Then
                mvarSideFeed = New cSideFeed
            End If
            SideFeed = mvarSideFeed
        End Get
        Set(ByVal Value As cSideFeed)
            mvarSideFeed = Value
        End Set
    End Property

    Public Property Ave_Flux() As cQty
        Get
            If mvarAve_Flux Is Nothing Then
                mvarAve_Flux = New cQty
            End If
            Ave_Flux = mvarAve_Flux

        End Get
        Set(ByVal Value As cQty)
            mvarAve_Flux = Value
        End Set
    End Property
    Public Property StageRecirc() As Boolean
        Get
            StageRecirc = mvarStageRecirc
        End Get
        Set(ByVal Value As Boolean)
            mvarStageRecirc = Value
        End Set
    End Property
    Public Property RecircFrom() As Short
        Get
            RecircFrom = mvarRecircFrom
        End Get
        Set(ByVal Value As Short)
            mvarRecircFrom = Value
        End Set
    End Property

    Public Property RecircOption() As Short
        Get
            RecircOption = mvarRecircOption
        End Get
        Set(ByVal Value As Short)
            mvarRecircOption = Value
        End Set
    End Property

    Public Property Conc_Ratio() As Double
        Get
            Return mvarConc_Ratio
        End Get
        Set(ByVal Value As Double)
            mvarConc_Ratio = Value
        End Set
    End Property
    Public Property SideStream() As Double
        Get
            SideStream = mvarSideStream

        End Get
        Set(ByVal Value As Double)
            mvarSideStream = Value
        End Set
    End Property

    Public Property ExitPressure() As cQty
        Get
            If mvarExitPressure Is Nothing Then
                mvarExitPressure = New cQty
            End If
            ExitPressure = mvarExitPressure

        End Get
        Set(ByVal Value As cQty)
            mvarExitPressure = Value
        End Set
    End Property

    Public Property fouling_factor() As Double
        Get
            fouling_factor = mvarFouling_Factor

        End Get
        Set(ByVal Value As Double)
            mvarFouling_Factor = Value
        End Set
    End Property

    Public Property Recovery() As Double
        Get
            Recovery = mvarRecovery
        End Get
        Set(ByVal Value As Double)
            mvarRecovery = Value
        End Set
    End Property

    Public Property TotalArea() As cQty
        Get

            If mvarTotalArea Is Nothing Then
                mvarTotalArea = New cQty
            End If
            TotalArea = mvarTotalArea
        End Get
        Set(ByVal Value As cQty)
            mvarTotalArea = Value
        End Set
    End Property
	Public Property PassNum() As Short
        Get
            PassNum = mvarPassNum
        End Get
        Set(ByVal Value As Short)
            mvarPassNum = Value
        End Set
    End Property
    Public Property Control_ID() As Integer
        Get
            Control_ID = mvarControl_ID
        End Get
        Set(ByVal Value As Integer)
            mvarControl_ID = Value
        End Set
    End Property

    Public Property Coordinate() As cRect
        Get

            Coordinate = mvarCoordinate
        End Get
        Set(ByVal Value As cRect)
            mvarCoordinate = Value
        End Set
    End Property
    Public Property PassRect() As cRect
        Get

            PassRect = mvarPassRect
        End Get
        Set(ByVal Value As cRect)
            mvarPassRect = Value
        End Set
    End Property

    Public Property Concentrate_Stream() As cWater
        Get
            Concentrate_Stream = mvarConcentrate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarConcentrate_Stream = Value
        End Set
    End Property
    ''' <summary>
    ''' Wraps an untyped field, so a string name or any other object is stored and returned as
    ''' given, with no conversion in either direction.
    ''' </summary>
    Public Property Pass_Name() As Object
        Get
            If IsReference(mvarP_Name) Then
                Pass_Name = mvarP_Name
            Else
                Pass_Name = mvarP_Name
            End If
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) And Not TypeOf Value Is String Then
                mvarP_Name = Value
            Else
                mvarP_Name = Value
            End If
        End Set
    End Property
    Public Property ID() As Short
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Short)
            mvarID = Value
        End Set
    End Property
    Public Property pos() As cRect
        Get
            If mvarPos Is Nothing Then
                mvarPos = New cRect
            End If
            pos = mvarPos
        End Get
        Set(ByVal Value As cRect)
            mvarPos = Value
        End Set
    End Property
    Public Property Divergences() As colDivergences
        Get
            If mvarDivergences Is Nothing Then mvarDivergences = New colDivergences
            Divergences = mvarDivergences
        End Get

        Set(ByVal Value As colDivergences)
            mvarDivergences = Value
        End Set
    End Property

    Public Property Convergences() As colConvergences
        Get
            If mvarConvergences Is Nothing Then mvarConvergences = New colConvergences
            Convergences = mvarConvergences
        End Get
        Set(ByVal Value As colConvergences)
            mvarConvergences = Value
        End Set
    End Property
    ''' <summary>
    ''' The Target-named concentrate and permeate properties are backed by the fields named source;
    ''' Concentrate_Target_Idx and Concentrate_Target_type read and write mvarconcentrate_source_Idx
    ''' and mvarconcentrate_source_type, and the permeate pair does the same.
    ''' </summary>
    Public Property Concentrate_Target_Idx() As Short
        Get
            Concentrate_Target_Idx = mvarconcentrate_source_Idx
        End Get
        Set(ByVal Value As Short)
            mvarconcentrate_source_Idx = Value
        End Set
    End Property

    Public Property Concentrate_Target_type() As Short
        Get
            Concentrate_Target_type = mvarconcentrate_source_type
        End Get
        Set(ByVal Value As Short)
            mvarconcentrate_source_type = Value
        End Set
    End Property
    Public Property Permeate_Target_Idx() As Short
        Get
            Permeate_Target_Idx = mvarPermeate_source_Idx

        End Get
        Set(ByVal Value As Short)
            mvarPermeate_source_Idx = Value
        End Set
    End Property

    Public Property Permeate_Target_Type() As Short
        Get
            Permeate_Target_Type = mvarPermeate_source_type
        End Get
        Set(ByVal Value As Short)
            mvarPermeate_source_type = Value
        End Set
    End Property
    Public Property permeate_stream() As cWater
        Get
            permeate_stream = mvarPermeate_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarPermeate_Stream = Value
        End Set
    End Property

    ''' <summary>
    ''' Feed_source_Idx and Feed_source_type are stored in the fields named destination, so the two
    ''' names refer to one value.
    ''' </summary>
    Public Property Feed_source_Idx() As Short
        Get
            Feed_source_Idx = mvarFeed_destination_Idx
        End Get
        Set(ByVal Value As Short)
            mvarFeed_destination_Idx = Value
        End Set
    End Property

    Public Property Feed_source_type() As Short
        Get
            Feed_source_type = mvarfeed_destination_type
        End Get
        Set(ByVal Value As Short)
            mvarFeed_destination_type = Value
        End Set
    End Property

    Public Property feed_stream() As cWater
        Get
            feed_stream = mvarFeed_Stream
        End Get
        Set(ByVal Value As cWater)
            mvarFeed_Stream = Value
        End Set
    End Property
    Public Property Pump() As cPump
        Get
            If mvarBoosterPump Is Nothing Then
                mvarBoosterPump = New cPump
            End If
            Pump = mvarBoosterPump
        End Get
        Set(ByVal Value As cPump)
            mvarBoosterPump = Value
        End Set
    End Property

    Public Property Stages() As colStages
        Get
            If mvarStages Is Nothing Then
                mvarStages = New colStages
            End If
            Stages = mvarStages
        End Get
        Set(ByVal Value As colStages)
            mvarStages = Value
        End Set
    End Property


    ''' <summary>
    ''' The Collection is created on the first read, so DesignInfo.Add can be called on a new pass
    ''' without any setup.
    ''' </summary>
    Public Property DesignInfo() As Collection
        Get
            If mvarDesigns Is Nothing Then
                mvarDesigns = New Collection()
            End If
            DesignInfo = mvarDesigns
        End Get
        Set(ByVal Value As Collection)
            mvarDesigns = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the pump set point to Recovery times the pass feed flow and copies the feed flow's
    ''' Unit, Unit_Index and CV, so the set point is expressed in the feed's units. Example:
    ''' Recovery 0.75 and a feed flow of 100 give a set point of 75 in the same unit. The Pump
    ''' getter creates the pump if none exists, but feed_stream must not be Nothing.
    ''' </summary>
    Public Sub CalcPumpSetPoint()
        Pump.Set_Point.Value = (Me.Recovery * Me.feed_stream.Flow.Value)
        Pump.Set_Point.Unit = Me.feed_stream.Flow.Unit
        Pump.Set_Point.Unit_Index = Me.feed_stream.Flow.Unit_Index
        Pump.Set_Point.CV = Me.feed_stream.Flow.CV
    End Sub

    Public Property PermeateSplitFlow() As cQty
        Get

            PermeateSplitFlow = mvarPermeateSplitFlow
        End Get
        Set(ByVal Value As cQty)
            mvarPermeateSplitFlow = Value
        End Set
    End Property
    Public Property PermeateSplitPercent() As Double
        Get
            Return mvarPermeateSplitPercent
        End Get
        Set(ByVal Value As Double)
            mvarPermeateSplitPercent = Value
        End Set
    End Property
    Public Property Permeate_Split_Idx() As Short
        Get
            Permeate_Split_Idx = mvarPermeate_split_Idx
        End Get
        Set(ByVal Value As Short)
            mvarPermeate_split_Idx = Value
        End Set
    End Property
    Public Property SpecificEnergy() As Double
        Get
            SpecificEnergy = mvarSpecificEnergy
        End Get
        Set(ByVal Value As Double)
            mvarSpecificEnergy = Value
        End Set
    End Property
End Class


''' <summary>
''' Indexes cWater objects by stream ID in a Collection under the key "S" plus the ID, so stream 4
''' is stored and found under "S4".
''' </summary>
Class SystemStreams
    Private mCol As Collection

    Public Sub New()
        mCol = New Collection
    End Sub
    ''' <summary>
    ''' Collection.Add throws on a duplicate key, and the empty Catch discards that, so adding an ID
    ''' a second time keeps the first stream and drops the new one without notice.
    ''' </summary>
    Public Sub AddStream(ByRef Stream As cWater, ByRef StreamID As Short)
        Try
            mCol.Add(Stream, "S" & CStr(StreamID))
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' As the default property it allows streams(4); the ID goes through CStr, so 4 and "4" reach
    ''' the same key. Reading an ID that was never added makes Collection.Item throw.
    ''' </summary>
    Default Public Property Stream(ByVal StreamID As Object) As cWater
        Get
            Stream = mCol.Item("S" & CStr(StreamID))
        End Get
        Set(ByVal Value As cWater)

        End Set
    End Property

End Class
''' <summary>
''' Holds a position rectangle, a coordinate rectangle and the Waters collection, all created by the
''' constructor; the getters return the fields as stored, so assigning Nothing leaves Nothing.
''' </summary>
Public Class cTank
    Private mvarPos As cRect
    Private mvarCoordinate As cRect
    Private mvarWaters As Collection

    Public Sub New()
        mvarPos = New cRect
        mvarCoordinate = New cRect
        mvarWaters = New Collection
    End Sub
    Public Property Waters() As Collection
        Get
            Waters = mvarWaters
        End Get
        Set(ByVal Value As Collection)
            mvarWaters = Value
        End Set
    End Property

    Public Property Coordinate() As cRect
        Get
            Coordinate = mvarCoordinate

        End Get
        Set(ByVal Value As cRect)
            mvarCoordinate = Value
        End Set
    End Property

    Public Property pos() As cRect
        Get
            pos = mvarPos
        End Get
        Set(ByVal Value As cRect)
            mvarPos = Value
        End Set
    End Property

End Class
