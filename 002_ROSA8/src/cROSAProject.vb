Option Strict Off
Option Explicit On 

Imports ROSA8.RosaCalcEngine
''' <summary>
''' cROSAProject holds one project's header data (name, info, description, language, analyzer and
''' unit indexes) and an ordered, keyed collection of cROSAProjItem cases, and writes text listings
''' of the current case to LogFile. Cases come in through Add and go out through RemoveCase.
''' RemoveCase and ReorderCases rebuild the collection so that the keys "1" to Count, the positions
''' and each case's ItemNum agree, and the Cases and Item lookups and GetMaxCaseNum depend on that.
''' Every List method and WriteContent picks its case from cState.nCurrentCase through the default
''' Cases property and writes with PrintLine, so LogFile must be an open file number before any of
''' them is called. Analyzer, Language and Unit are created on read when empty, so the listings can
''' read their fields without a null check.
''' </summary>
Public Class cROSAProject
    ''' <summary>
    ''' The project ID is 1 until it is set through ID.
    ''' </summary>
    Private mvarID As Integer = 1
    ''' <summary>
    ''' Cases are keyed by the string form of their case number, "1" to Count, in case order, and
    ''' each case's ItemNum matches its key.
    ''' </summary>
    Private mvarCase As Collection
    ''' <summary>
    ''' Backs Proj_Name. It starts as Nothing, and WriteContent joins it with &amp;, which turns
    ''' Nothing into empty text in the header.
    ''' </summary>
    Private mvarProj_Name As String
    ''' <summary>
    ''' Backs Proj_Info. Like the name, it is only stored here and printed by WriteContent.
    ''' </summary>
    Private mvarProj_Info As String
    ''' <summary>
    ''' Backs Description. It has no default, so a new project prints an empty description line.
    ''' </summary>
    Private mvarDescription As String
    ''' <summary>
    ''' Stays Nothing until the Language getter or setter runs. Read through the property, not the
    ''' field, so the lazy creation takes place.
    ''' </summary>
    Private mvarLanguage As cDesc
    ''' <summary>
    ''' Stored and returned as given by Display_hint. No method in this class branches on it.
    ''' </summary>
    Private mvarDisplay_hint As Short 'the pages that are viewed in the main form
    ''' <summary>
    ''' Starts as Nothing. The Analyzer getter creates a cPerson on first read, so the listings go
    ''' through the property rather than this field.
    ''' </summary>
    Private mvarAnalyzer As cPerson
    ''' <summary>
    ''' Created by its initializer instead of lazily like Language and Analyzer. This lets the
    ''' constructor set its ID straight away.
    ''' </summary>
    Private mvarUnit As New cDesc
    ''' <summary>
    ''' Backs Temperature_Unit. It starts at 0 until set.
    ''' </summary>
    Private mvarTemperature_Unit_Idx As Short
    ''' <summary>
    ''' Backs Press_Unit_Idx, a number that WriteContent prints as is rather than as a unit name.
    ''' </summary>
    Private mvarPress_Unit_Idx As Short
    ''' <summary>
    ''' Backs Flow_Unit_Idx, printed by WriteContent as a plain number.
    ''' </summary>
    Private mvarFlow_Unit_Idx As Short
    ''' <summary>
    ''' These three text fields are public and have no property logic. Nothing in this class keeps
    ''' them in step with the matching _Idx fields.
    ''' </summary>
    Public sTemperatureUnit As String
    Public sPressUnit As String
    Public sFlowUnit As String
    ''' <summary>
    ''' Public flag that starts False like any Boolean field. This class neither reads nor changes
    ''' it.
    ''' </summary>
    Public bHasBeenSaved As Boolean

    ''' <summary>
    ''' Only the case collection and the unit's ID are set here. Analyzer and Language are created
    ''' on first read by their properties.
    ''' </summary>
    Public Sub New()
        ' Add, Cases, GetMaxCaseNum and every listing use mvarCase directly, so it has to exist
        ' before any of them is called.
        mvarCase = New Collection

        ' Field initializers run before the constructor body, so mvarUnit already holds an object
        ' when its ID is set here.
        mvarUnit.ID = 1

    End Sub
    ''' <summary>
    ''' Adds a case under sKey. If the add fails, for example because the key is already in use, it
    ''' returns False instead of raising, and the collection is unchanged. sKey should be the string
    ''' form of the case's number, since lookups in this class use that form.
    ''' </summary>
    Public Function Add(ByRef objNewMember As cROSAProjItem, ByRef sKey As String) As Boolean
        ' The Try turns any failure of Collection.Add into a False result, so callers must check
        ' the return value and cannot rely on an exception.
        Try
            ' The new case is appended at the end, so its position becomes the new Count. Using
            ' CStr of that Count as sKey keeps positions, keys and ItemNum aligned; for example,
            ' adding to two cases should use "3".
            mvarCase.Add(objNewMember, sKey)
            Return True
        Catch ex As Exception
            ' Inside the Catch the VB Err object reflects the exception, so EH.LogError receives
            ' the failure along with the location text.
            EH.LogError(Err(), "cROSAProject:Add")
            ' A failed add leaves mvarCase exactly as it was, because Collection.Add inserts
            ' nothing when it raises.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes the case with key sKey and renumbers the rest 1 to n in their current order,
    ''' rewriting both ItemNum and the key. Example: removing "2" from cases 1,2,3 leaves the old
    ''' case 3 as case 2 under key "2". Lookups elsewhere use CStr of the case number, so gaps in
    ''' the keys would make those lookups fail.
    ''' </summary>
    Public Sub RemoveCase(ByRef sKey As String)
        ' nCtr is a Short and counts from 1 to the remaining number of cases, so the renumbering
        ' is limited to the Short range.
        Dim nCtr As Short
        Dim colTemp As Collection
        Dim objROSAProjItem As cROSAProjItem

        Try
            ' An unknown key raises here, before the rebuild starts, so the error is logged and
            ' the collection stays as it was.
            mvarCase.Remove(sKey)
            ' A new collection is built because a VB Collection cannot change the key of an item
            ' already stored. Each case is added again under its new key.
            colTemp = New Collection
            ' Keys and ItemNum are 1-based to match the way Cases and the listings look cases up.
            nCtr = 1
            ' For Each walks the collection in its stored order, which is the case order the
            ' renumbering keeps.
            For Each objROSAProjItem In mvarCase
                ' ItemNum is changed on the case object itself. The same object is then stored in
                ' colTemp, so anyone holding a reference to the case sees the new number.
                objROSAProjItem.ItemNum = nCtr
                ' Key and ItemNum get the same number so that Cases(CStr(n)) finds the case whose
                ' ItemNum is n.
                colTemp.Add(objROSAProjItem, CStr(nCtr))
                ' This moves to the next slot number for the next case in stored order.
                nCtr = nCtr + 1
            Next
            mvarCase = Nothing
            mvarCase = New Collection
            ' From here mvarCase is the renumbered collection, and the collection that had the gap
            ' is released.
            mvarCase = colTemp
        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no signal. When Remove itself
            ' fails, nothing has changed.
            EH.LogError(Err(), "cROSAProject:RemoveCase")
        End Try

    End Sub
    ''' <summary>
    ''' Moves the case at position nCase one slot up or down, then renumbers every case so that
    ''' ItemNum, the key and the position agree again. Example with A,B,C,D and nCase 3 up: C is
    ''' taken out, leaving A,B,D. A becomes 1. When the counter reaches 2, C is inserted as 2. B
    ''' then becomes 3 and D becomes 4, giving A,C,B,D.
    ''' </summary>
    Public Sub ReorderCases(ByVal nCase As Short, ByVal bUp As Boolean)
        'This routine is called after a user opens the Case Reorder form and moves a case
        'up or down in the writing order.
        'First, place all the other cases in the Case Collection that did not move
        'in their new expected spot. Then, when this user-moved case is placed in its
        'new spot, also renumber the ItemNum to reflect the new case number.

        Dim colTemp As New Collection
        ' This holds the case being moved. It is kept aside while the loop renumbers the others
        ' and is inserted once its new slot comes up.
        Dim objUserMovedCase As cROSAProjItem
        ' This is the loop variable over the cases that stay in place. Each one is renumbered and
        ' copied to colTemp.
        Dim objROSAProjItem As cROSAProjItem
        ' A running slot number that becomes both ItemNum and the string key of whatever goes into
        ' colTemp next.
        Dim nCtr As Short

        ' nCase is a Short, so Item and Remove here pick the case by its position in the
        ' collection, not by its string key. This read comes before the error handler is set, so
        ' an out-of-range nCase raises to the caller and the collection is left as it was.
        objUserMovedCase = mvarCase.Item(nCase)
        ' Slots start at 1, so the first case that stays takes key "1" unless the moved case is
        ' placed before it.
        nCtr = 1
        ' From here any runtime error jumps to EarlyNoMatch. That path shows a message box instead
        ' of calling EH.LogError as Add and RemoveCase do.
        On Error GoTo EarlyNoMatch
        ' Removing the moved case first means the loop only sees the cases that stay, and the
        ' moved one is inserted by hand.
        mvarCase.Remove(nCase)
        ' The loop runs Count - 1 times, once for each case that stays. The moved case is added by
        ' one of the two If blocks.
        For Each objROSAProjItem In mvarCase
            ' Going up, the moved case is inserted in front of the item that was just above it,
            ' when the counter meets nCase - 1. Callers keep nCase between 2 and Count going up
            ' and between 1 and Count - 1 going down, because outside that range neither placing
            ' condition is ever met.
            If ((nCtr = (nCase - 1)) And bUp) Then
                ' The moved case takes the slot just above the current item, so its ItemNum and
                ' key match that earlier position.
                objUserMovedCase.ItemNum = nCtr
                ' Adding it before the current item places it at position nCtr in colTemp, the
                ' position its key names.
                colTemp.Add(objUserMovedCase, CStr(nCtr))
                ' The counter is advanced past the moved case so the current item takes the next
                ' number.
                nCtr = nCtr + 1
            End If
            ' Every remaining case is rewritten, including cases whose place does not change, so
            ' no stale ItemNum is left behind.
            objROSAProjItem.ItemNum = nCtr
            ' The key is CStr(nCtr), which matches ItemNum, so Cases(CStr(n)) keeps finding case n
            ' after the reorder.
            colTemp.Add(objROSAProjItem, CStr(nCtr))
            ' Going down, the moved case goes right after the item that was just below it. Example
            ' with A,B,C,D and nCase 2 down: B is taken out, A becomes 1 and C becomes 2. The
            ' counter then equals nCase, so B is added as 3, and D becomes 4.
            If ((nCtr = nCase) And Not (bUp)) Then
                ' The counter is advanced first, so the moved case takes the slot right after the
                ' item that was just written.
                nCtr = nCtr + 1
                objUserMovedCase.ItemNum = nCtr
                ' Once this case is added, colTemp's position, key and ItemNum for it are all the
                ' incremented nCtr.
                colTemp.Add(objUserMovedCase, CStr(nCtr))
            End If
            ' This advances to the slot for the next remaining case. In a pass where the moved
            ' case was placed, the counter has gone up twice.
            nCtr = nCtr + 1
        Next

        'return mvarCase to the default state
        mvarCase = Nothing
        ' The final assignment below is what counts, so mvarCase ends as colTemp.
        mvarCase = New Collection

        'set the reordered collection to mvarCase
        mvarCase = colTemp

        ' Leaving here keeps the normal path from running into the error label below.
        Exit Sub

' Reached only through On Error. It shows Err.Description in a message box with the caption as
' given and does not write to the error log.
EarlyNoMatch:
        'Ignore any errors in case the bogey man showed up and tried to change
        'the user-moved case up outside the bounds.  For example, if user moves
        'case 1 up, then we're probably in a situation where nCtr=2, because
        'the code above will check forever at nCtr if (nCtr = [nCase - 1]) and bUp) {
        'has a fit because we've already moved the user-moved case up.

        MessageBox.Show(Err.Description, "RorderCases", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Leaving through Exit Sub resets the error, so the caller does not see an exception after
        ' the message box.
        Exit Sub
    End Sub
    ''' <summary>
    ''' Looks a case up by its string key, which RemoveCase and ReorderCases keep as "1" to Count.
    ''' With Option Strict Off, a number passed in is converted to its string form, so Cases(2)
    ''' means key "2", not position 2. A missing key raises an error rather than returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Cases(ByVal sKey As String) As cROSAProjItem
        Get
            ' A String argument to Collection.Item is always treated as a key, so "2" finds the
            ' case stored under key "2", whatever its position.
            Cases = mvarCase.Item(sKey)
        End Get
    End Property
    ''' <summary>
    ''' This is a second name for the default Cases property, with the same key lookup and the same
    ''' error on a missing key.
    ''' </summary>
    Public ReadOnly Property Item(ByVal sKey As String) As cROSAProjItem
        Get
            ' It delegates to Cases, so any change to the lookup rules belongs there.
            Item = Cases(sKey)
        End Get
    End Property
    ''' <summary>
    ''' Count equals the highest case number only while the keys run from 1 to Count without gaps.
    ''' RemoveCase and ReorderCases restore that numbering, and Add callers must keep it.
    ''' </summary>
    Public Function GetMaxCaseNum() As Integer
        ' Holds the count before it is returned. No case's ItemNum is read.
        Dim nMaxCase As Integer

        ' This is a count, not a scan of keys or ItemNum. For example, with keys "1", "2" and "5"
        ' it returns 3, even though the highest number is 5.
        nMaxCase = mvarCase.Count
        GetMaxCaseNum = nMaxCase

    End Function 'GetMaxCaseNum

    ''' <summary>
    ''' Stores a number only. The matching text lives in the public sPressUnit field, which this
    ''' property does not update.
    ''' </summary>
    Property Press_Unit_Idx() As Short
        Get
            Press_Unit_Idx = mvarPress_Unit_Idx
        End Get
        Set(ByVal nValue As Short)
            mvarPress_Unit_Idx = nValue
        End Set
    End Property
    ''' <summary>
    ''' Stores a number only. The text form is in the public sFlowUnit field, which this setter
    ''' leaves unchanged.
    ''' </summary>
    Property Flow_Unit_Idx() As Short
        Get
            Flow_Unit_Idx = mvarFlow_Unit_Idx
        End Get
        Set(ByVal nValue As Short)
            mvarFlow_Unit_Idx = nValue
        End Set
    End Property
    ''' <summary>
    ''' This holds an index, like Press_Unit_Idx and Flow_Unit_Idx, even though its name has no Idx.
    ''' </summary>
    Property Temperature_Unit() As Short
        Get
            Temperature_Unit = mvarTemperature_Unit_Idx
        End Get
        Set(ByVal nValue As Short)
            mvarTemperature_Unit_Idx = nValue
        End Set
    End Property
    ''' <summary>
    ''' Creates a fresh cDesc if Unit was set to Nothing, so reads never return Nothing. That
    ''' replacement does not get the ID of 1 that the constructor sets.
    ''' </summary>
    Property Unit() As cDesc
        Get
            ' This check runs on every read, so setting Unit to Nothing is repaired on the next
            ' read, not at the time it is set.
            If mvarUnit Is Nothing Then
                mvarUnit = New cDesc
            End If
            Unit = mvarUnit
        End Get
        Set(ByVal Value As cDesc)
            ' Nothing is accepted here, and the getter then replaces it with a new cDesc.
            mvarUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Created on first read so the listings can use PersonName and Company without a null check.
    ''' </summary>
    Property Analyzer() As cPerson
        Get
            ' The same lazy pattern as Unit, so ListFeedData and WriteContent can read PersonName
            ' and Company on a new project.
            If mvarAnalyzer Is Nothing Then
                mvarAnalyzer = New cPerson
            End If
            Analyzer = mvarAnalyzer
        End Get
        Set(ByVal Value As cPerson)
            ' Setting Nothing is allowed, and the next read creates a new, empty cPerson.
            mvarAnalyzer = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain stored value with no range check. Any Short goes in and comes back unchanged.
    ''' </summary>
    Property Display_hint() As Short
        Get
            Display_hint = mvarDisplay_hint
        End Get
        Set(ByVal nValue As Short)
            mvarDisplay_hint = nValue
        End Set
    End Property

    ''' <summary>
    ''' Created on first read like Unit, so Language.RName in WriteContent always has an object to
    ''' read.
    ''' </summary>
    Property Language() As cDesc
        Get
            ' Checked on each read, so a Language set to Nothing becomes a new cDesc at the next
            ' read.
            If mvarLanguage Is Nothing Then
                mvarLanguage = New cDesc
            End If
            Language = mvarLanguage
        End Get
        Set(ByVal Value As cDesc)
            ' The assigned cDesc is stored as given, and this class does not copy it.
            mvarLanguage = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain pass-through with no checks. Nothing reads back as Nothing.
    ''' </summary>
    Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal sValue As String)
            mvarDescription = sValue
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as given. WriteContent prints it under "Project Info".
    ''' </summary>
    Property Proj_Info() As String
        Get
            Proj_Info = mvarProj_Info
        End Get
        Set(ByVal sValue As String)
            mvarProj_Info = sValue
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned as given. Empty or Nothing prints as an empty project name.
    ''' </summary>
    Property Proj_Name() As String
        Get
            Proj_Name = mvarProj_Name
        End Get
        Set(ByVal sValue As String)
            mvarProj_Name = sValue
        End Set
    End Property

    ''' <summary>
    ''' Accepts any Integer, including 0 or negative numbers, with no check.
    ''' </summary>
    Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes the current case's feed water, then one row per solute with its feed, adjusted and
    ''' rejected values. Only this listing returns early in the read-only state; the other List
    ''' methods write in any state.
    ''' </summary>
    Public Sub ListFeedData()

        ' cState.bReadOnly is state shared outside this class. The check comes before any write,
        ' so a read-only call leaves the log untouched.
        If cState.bReadOnly Then Exit Sub

        ' Holds the feed concentration for the current solute row.
        Dim sun1normal As Double
        ' Holds the adjusted concentration, or 0.0 when the adjusted set is empty.
        Dim sun1adjusted As Double
        ' Holds the rejected Equiv_Conc, or 0.0 when the rejected set is empty.
        Dim sun1rejected As Double
        ' Used as the solute index for rows 1 to 18.
        Dim nElement As Short
        Dim sComp As String

        ' This method has no error handler, so a missing case key or a missing object raises to
        ' the caller partway through the listing.
        PrintLine(LogFile, "")
        ' Reading Analyzer creates an empty cPerson when none was set, so this line does not fail
        ' on a project with no analyzer.
        PrintLine(LogFile, "Analysis by: " & Analyzer.PersonName)
        ' This prints the same cState.nCurrentCase value that each lookup below converts to a key,
        ' so the header names the case that is listed.
        PrintLine(LogFile, "Case #" & CStr(cState.nCurrentCase))
        PrintLine(LogFile, "")
        PrintLine(LogFile, "FEED STREAM DATA")
        PrintLine(LogFile, "----------------")
        ' Each line repeats the lookup from the case down, instead of holding the case in a
        ' variable, so the collection is searched by key on every line.
        PrintLine(LogFile, "Water: " & Me.Cases(cState.nCurrentCase).WaterFed.Water_Type)
        ' TDS and flow print with two decimals, for example 512.345 prints 512.35, while pH and
        ' temperature go through CStr with no fixed format.
        PrintLine(LogFile, "TDS=" & Me.Cases(cState.nCurrentCase).WaterFed.TDS.Value.ToString("0.00"))
        PrintLine(LogFile, "pH=" & CStr(Me.Cases(cState.nCurrentCase).WaterFed.pH))
        PrintLine(LogFile, "Temperature=" & CStr(Me.Cases(cState.nCurrentCase).WaterFed.Temperature.Value) & " " & Me.Cases(cState.nCurrentCase).WaterFed.Temperature.Unit)
        PrintLine(LogFile, "Flow=" & Me.Cases(cState.nCurrentCase).WaterFed.Flow.Value.ToString("0.00") & " " & Me.Cases(cState.nCurrentCase).WaterFed.Flow.Unit)
        ' SmallCommercial and EnablePWTdP go through CStr, so Boolean values print as True or
        ' False.
        PrintLine(LogFile, "Small Commercial=" & CStr(Me.Cases(cState.nCurrentCase).SmallCommercial))
        PrintLine(LogFile, "PWT dP=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.EnablePWTdP))
        PrintLine(LogFile, "")

        ' An empty feed collection skips the whole table, header included, and the listing ends
        ' after the blank line.
        If Me.Cases(cState.nCurrentCase).WaterFed.Impurities.Count > 0 Then
            ' With several arguments, PrintLine starts each one at the next print zone, so the
            ' header and the solute rows line up in columns.
            PrintLine(LogFile, "Solute", "Conc", "Adj", "Rej")
            PrintLine(LogFile, "------", "----", "-------", "------")
            ' Entries 1 to 18 are read whenever the collection is non-empty, so a non-empty
            ' Impurities collection must hold at least 18 entries or the read raises.
            For nElement = 1 To 18
                ' The solute name comes from the feed stream only. The rows line up only when the
                ' adjusted and rejected sets keep the solutes in the same order at each index.
                sComp = Me.Cases(cState.nCurrentCase).WaterFed.Impurities(nElement).Component.Short_Name
                sun1normal = Me.Cases(cState.nCurrentCase).WaterFed.Impurities(nElement).Concentration.Value
                ' An empty adjusted or rejected set prints 0.0000 in its column, so the feed rows
                ' still come out.
                If Me.Cases(cState.nCurrentCase).Fed_Adjusted.Impurities.Count > 0 Then
                    sun1adjusted = Me.Cases(cState.nCurrentCase).Fed_Adjusted.Impurities(nElement).Concentration.Value
                Else
                    sun1adjusted = 0.0
                End If
                If Me.Cases(cState.nCurrentCase).Fed_Rejected.Impurities.Count > 0 Then
                    ' The Rej column shows the rejected stream's Equiv_Conc, while the other two
                    ' columns show Concentration.
                    sun1rejected = Me.Cases(cState.nCurrentCase).Fed_Rejected.Impurities(nElement).Equiv_Conc.Value
                Else
                    sun1rejected = 0.0
                End If
                ' Four values go into four print zones. Each number gets four decimals, so 12.5
                ' prints as 12.5000 and 0 prints as 0.0000.
                PrintLine(LogFile, sComp, sun1normal.ToString("0.0000"), sun1adjusted.ToString("0.0000"), sun1rejected.ToString("0.0000"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the current case's scaling choice as text, then its dosing chemical, scaling recovery
    ''' and adjusted pH. It has no read-only check and no error handler, so a missing case key
    ''' raises to the caller.
    ''' </summary>
    Public Sub ListScalingData()

        ' Holds the text written for the scaling type.
        Dim sScaling As String

        ' sScaling starts empty, so a scaling type other than the three handled below prints as
        ' ''.
        sScaling = ""
        PrintLine(LogFile, "")
        PrintLine(LogFile, "SCALING DATA")
        PrintLine(LogFile, "------------")
        ' The value is compared against three eScaling members. With no Case Else, any other value
        ' keeps the empty text set above.
        Select Case Me.Cases(cState.nCurrentCase).ScalingType
            Case eScaling.SCALING_NONE
                sScaling = "No chemicals added."
            Case eScaling.SCALING_PHADJ
                sScaling = "User-adjusted pH."
            Case eScaling.SCALING_SOFT
                sScaling = "Ion-exchange softening."
        End Select
        PrintLine(LogFile, "Scaling type='" & sScaling & "'")

        ' RName of the case's Dosing_Chem is joined as text with no formatting.
        PrintLine(LogFile, "Dosing Chem=" & Me.Cases(cState.nCurrentCase).Dosing_Chem.RName)
        ' This recovery is the case's ScalingRecovery, not the RO_System.Recovery that
        ' ListSystemData prints.
        PrintLine(LogFile, "Recovery=" & CStr(Me.Cases(cState.nCurrentCase).ScalingRecovery))
        ' This pH comes from Fed_Adjusted, not from the WaterFed pH that ListFeedData writes.
        PrintLine(LogFile, "pH=" & CStr(Me.Cases(cState.nCurrentCase).Fed_Adjusted.pH))

    End Sub 'ListScalingData

    ''' <summary>
    ''' Convergences and Divergences show only their counts here, while WriteContent lists each
    ''' entry.
    ''' </summary>
    Public Sub ListSystemData()

        ' The blank line separates this block from whatever was written before it in the same log.
        PrintLine(LogFile, "")
        PrintLine(LogFile, "SYSTEM DATA")
        PrintLine(LogFile, "-----------")
        ' Stream values use ToString("0.0"), so 1234.567 prints as 1234.6. Recovery and the flags
        ' go through CStr unformatted.
        PrintLine(LogFile, "System Feed TDS=" & Me.Cases(cState.nCurrentCase).RO_System.feed_stream.TDS.Value.ToString("0.0"))
        PrintLine(LogFile, "System Feed Flow=" & Me.Cases(cState.nCurrentCase).RO_System.feed_stream.Flow.Value.ToString("0.0"))
        PrintLine(LogFile, "System Feed Temp=" & Me.Cases(cState.nCurrentCase).RO_System.feed_stream.Temperature.Value.ToString("0.0"))
        PrintLine(LogFile, "System Feed Pressure=" & Me.Cases(cState.nCurrentCase).RO_System.feed_stream.Pressure.Value.ToString("0.0"))
        ' Recovery goes through CStr, so it prints with whatever precision the value holds.
        PrintLine(LogFile, "System Recovery=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Recovery))
        PrintLine(LogFile, "System Permeate Flow=" & Me.Cases(cState.nCurrentCase).RO_System.permeate_stream.Flow.Value.ToString("0.0"))
        ' The blend flag goes through CStr, so it prints True or False, while the blend flow below
        ' gets one decimal.
        PrintLine(LogFile, "System BlendPermeate=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.bBlendPermeate))
        PrintLine(LogFile, "System BlendPermeateFlow=" & Me.Cases(cState.nCurrentCase).RO_System.BlendPermeateFlow.Value.ToString("0.0"))
        PrintLine(LogFile, "System EnablePWTdP=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.EnablePWTdP))
        ' Only the count is written. For example, three convergences print "System
        ' Convergences=3".
        PrintLine(LogFile, "System Convergences=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Convergences.Count))
        PrintLine(LogFile, "System Divergences=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Divergences.Count))

    End Sub 'ListSystemData

    ''' <summary>
    ''' Lists only the first element of vessel "1" in stage "1" of pass 1. Stage and vessel are
    ''' fetched with the string "1", while pass and element use the number 1, so each level must
    ''' have such an entry or the lookup raises.
    ''' </summary>
    Public Sub ListElementData()

        ' The case number is printed in the header so that element blocks from several calls can
        ' be told apart in one log.
        PrintLine(LogFile, "")
        PrintLine(LogFile, "ELEMENT DATA Case " & CStr(cState.nCurrentCase))
        PrintLine(LogFile, "------------")
        PrintLine(LogFile, " PWTdP: " & CStr(Me.Cases(cState.nCurrentCase).RO_System.EnablePWTdP))
        ' Each line walks the full chain again, from the case through pass, stage and vessel down
        ' to the element.
        PrintLine(LogFile, " Element(1) Type: " & _
                            Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Ele_Type)
        PrintLine(LogFile, " Element AdapterID: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).AdapterID))
        PrintLine(LogFile, " Element AdapterLength: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).AdapterLength))
        PrintLine(LogFile, " Element AvgLengthFactor: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).AvgLengthFactor))
        ' Values with units print as value[unit index], for example 0.8[2]. The index stays a
        ' number and is not turned into a unit name.
        PrintLine(LogFile, " Element brineThickness: " & _
                    CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).brineThickness.Value) & _
                    "[" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).brineThickness.Unit_Index) & "]")
        PrintLine(LogFile, " Element ByPassFlowFactor: " & _
            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).ByPassFlowFactor))
        PrintLine(LogFile, " Element Diff_Pressure_Coefficient: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Diff_Pressure_Coefficient))
        PrintLine(LogFile, " Element Diff_Pressure_Exponent: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Diff_Pressure_Exponent))
        PrintLine(LogFile, " Element Effective_Surface_Area: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Effective_Surface_Area.Value) & _
                            "[" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Effective_Surface_Area.Unit_Index) & "]")
        PrintLine(LogFile, " Element Hydraulic_Diameter: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Hydraulic_Diameter.Value) & _
                  "[" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Hydraulic_Diameter.Unit_Index) & "]")
        PrintLine(LogFile, " Element InterConnID: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).InterConnID))
        PrintLine(LogFile, " Element InterConnLength: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).InterConnLength))
        PrintLine(LogFile, " Element Leaf_Length: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Leaf_Length.Value) & _
                            "[" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).Leaf_Length.Unit_Index) & "]")
        PrintLine(LogFile, " Element PolarizationCoefficient: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).PolarizationCoefficient))
        PrintLine(LogFile, " Element PolarizationExponent: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).PolarizationExponent))
        PrintLine(LogFile, " Element PressDropCoefficient: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).PressDropCoefficient))
        ' Only the Value of pressure_limit is printed, with no unit index, unlike the area,
        ' diameter and length lines.
        PrintLine(LogFile, " Element pressure_limit: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).pressure_limit.Value))
        ' ProdName goes through CStr, so a Nothing name prints as empty text.
        PrintLine(LogFile, " Element ProdName: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).ProdName))
        PrintLine(LogFile, " Element PWTID: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).PWTID))
        PrintLine(LogFile, " Element PWTLength: " & _
                            CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(1).Stages("1").PressureVessels("1").Elements(1).PWTLength))
    End Sub 'ListElementData

    ''' <summary>
    ''' Writes, for the current case, each pass's streams, pump, area, recovery and recirculation
    ''' settings, then each stage's product, pumps, pressures and vessel counts. Passes and stages
    ''' are walked by number from 1 to their Count.
    ''' </summary>
    Public Sub ListConfigurationData()

        ' Both counters are Shorts, so the Count bounds are converted to Short when each loop
        ' starts.
        Dim nPass, nStage As Short

        PrintLine(LogFile, "")
        PrintLine(LogFile, "CONFIGURATION DATA")
        PrintLine(LogFile, "------------------")
        ' The For bound is evaluated once, so Passes.Count is read at the start. A case with no
        ' passes prints only the heading.
        For nPass = 1 To Me.Cases(cState.nCurrentCase).RO_System.Passes.Count
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Feed TDS=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).feed_stream.TDS.Value))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Feed Flow=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).feed_stream.Flow.Value))
            ' Only permeate flow and average flux use one decimal here. The other pass values go
            ' through CStr as they are.
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Permeate Flow=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).permeate_stream.Flow.Value.ToString("0.0"))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Pump Eff=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Pump.Efficiency))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Pump Press=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Pump.Pressure.Value))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Pump Power=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Pump.PumpPower.Value))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Total Area=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).TotalArea.Value))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Recovery=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Recovery))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Fouling Factor=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).fouling_factor))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " ExitPressure=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).ExitPressure.Value))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " SideStream=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).SideStream))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " RecircOption=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).RecircOption))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " RecircFrom=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).RecircFrom))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " StageRecirc=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).StageRecirc))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Avg Flux=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Ave_Flux.Value.ToString("0.0"))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Convergences=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Convergences.Count))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " Divergences=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Divergences.Count))
            ' The two SideFeed degassing values are printed through CStr with no formatting.
            PrintLine(LogFile, "Pass " & CStr(nPass) & " SideFeed.DegasData=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).SideFeed.DegasData))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " SideFeed.DegasOption=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).SideFeed.DegasOption))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " PermeateSplitFlow=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).PermeateSplitFlow.Value))
            PrintLine(LogFile, "Pass " & CStr(nPass) & " PermeateSplitPct=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).PermeateSplitPercent))

            ' Stages are taken by number here, while ListElementData takes stage "1" by key.
            For nStage = 1 To Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages.Count
                PrintLine(LogFile, "")
                ' The product name comes from vessel key "1", element 1, so each listed stage
                ' needs a vessel stored under key "1".
                PrintLine(LogFile, "Stage " & CStr(nStage) & " Element=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).PressureVessels("1").Elements(1).ProdName))
                ' Stage pump and pressure values use three decimals, for example 15.2 prints as
                ' 15.200.
                PrintLine(LogFile, "Stage " & CStr(nStage) & " Pump Press=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).BoosterPump.Pressure.Value.ToString("0.000"))
                PrintLine(LogFile, "Stage " & CStr(nStage) & " Pump Power=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).BoosterPump.PumpPower.Value.ToString("0.000"))
                PrintLine(LogFile, "Stage " & CStr(nStage) & " BackP=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).BackPressure.Value.ToString("0.000"))
                PrintLine(LogFile, "Stage " & CStr(nStage) & " PDrop=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).PressDropInPlumbing.Value.ToString("0.000"))
                PrintLine(LogFile, "Stage " & CStr(nStage) & " RecircleStream.Flow=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Flow.Value.ToString("0.000"))
                PrintLine(LogFile, "Stage " & CStr(nStage) & " FeedStream.Flow=" & Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).feed_stream.Flow.Value.ToString("0.000"))
                PrintLine(LogFile, "")
                ' Num_PVs is the stage's stored value, not a count of its PressureVessels
                ' collection.
                PrintLine(LogFile, "NumPVs=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).Num_PVs))
                ' NumElements counts only the elements of the stage's first vessel.
                PrintLine(LogFile, "NumElements=" & CStr(Me.Cases(cState.nCurrentCase).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements.Count))
            Next
            ' A blank line ends each pass, so the next pass block starts on its own.
            PrintLine(LogFile, "")
        Next

    End Sub 'ListConfigurationData
    ''' <summary>
    ''' Dumps the whole current case to the log: the project header, every water feed, the feed,
    ''' adjusted and rejected waters, the system streams and junctions, then each pass, stage,
    ''' element and membrane. sFrom is written as given, so the log shows where the dump was taken.
    ''' </summary>
    Public Sub WriteContent(ByVal sFrom As String)
        ' Holds the solute name for the row being written.
        Dim sComp As String
        ' These hold the Concentration, Balance_Conc and Equiv_Conc for the row being written.
        Dim sun1, sun2, sun3 As Double
        Dim CurrentCase As Short
        ' Loop counters for passes, stages, feeds and elements, and solute or junction indexes,
        ' all Shorts.
        Dim nPass, nStage, nHeap, nElement As Short

        'the log file is opened and closed before and after this method is called,
        'respectively in mtdFileSave and mtdFileSaveAs

        On Error GoTo ErrHandler

        ' The banner lines let this dump be found in a log that also holds other listings.
        PrintLine(LogFile, "")
        PrintLine(LogFile, "********************")
        PrintLine(LogFile, "* PROJECT CONTENTS *")
        PrintLine(LogFile, "********************")
        ' sFrom is printed as given, with no check, so an empty argument leaves the location
        ' blank.
        PrintLine(LogFile, "Location in program: " & sFrom)
        PrintLine(LogFile, "Project Name: " & Me.Proj_Name)
        PrintLine(LogFile, "Project ID  : " & CStr(Me.ID))
        PrintLine(LogFile, "Project Info: " & Me.Proj_Info)
        PrintLine(LogFile, "Description : " & Description)
        PrintLine(LogFile, "Language    : " & Language.RName)
        ' Both analyzer lines read the same lazily created cPerson, so a project with no analyzer
        ' still prints both labels.
        PrintLine(LogFile, "Analyzer    : " & Analyzer.PersonName)
        PrintLine(LogFile, "Company     : " & Analyzer.Company)
        ' The unit indexes print as numbers. The public text fields sTemperatureUnit, sPressUnit
        ' and sFlowUnit are not written.
        PrintLine(LogFile, "Temp Unit   : " & CStr(Temperature_Unit))
        PrintLine(LogFile, "Press Unit  : " & CStr(Press_Unit_Idx))
        PrintLine(LogFile, "Flow Unit   : " & CStr(Flow_Unit_Idx))
        ' This count comes from GetMaxCaseNum, so it is the number of stored cases, not the
        ' highest key.
        PrintLine(LogFile, "#Cases      : " & CStr(GetMaxCaseNum))
        ' CurrentCase is a Short, and every lookup below uses its string form as the key.
        CurrentCase = cState.nCurrentCase
        PrintLine(LogFile, "******")
        ' The case number is repeated in its own banner so the sections below can be matched to
        ' it.
        PrintLine(LogFile, "Case " & CStr(CurrentCase))
        PrintLine(LogFile, "******")
        ' nHeap counts feeds here and elements further down, while nElement serves both as the
        ' solute index and as the junction index.
        For nHeap = 1 To Cases(CStr(CurrentCase)).WaterFeeds.Count
            PrintLine(LogFile, "")
            ' WaterFeeds entries are taken by number, while the case itself is taken by its string
            ' key.
            PrintLine(LogFile, " WaterFeeds(" & CStr(nHeap) & ") ID=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).ID))
            PrintLine(LogFile, " WaterFeeds(" & CStr(nHeap) & ") Water=" & Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Water_Type)
            PrintLine(LogFile, " WaterFeeds(" & CStr(nHeap) & ") Flow=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Flow.Value))
            PrintLine(LogFile, " WaterFeeds(" & CStr(nHeap) & ") Temp=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Temperature.Value))

            ' A feed with no impurities writes only its header lines and no table.
            If Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Impurities.Count > 0 Then
                ' The four-column header starts one print zone per label, matching the rows below.
                PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                ' As in ListFeedData, every non-empty impurities collection listed here must hold
                ' at least 18 entries, because entries 1 to 18 are read.
                For nElement = 1 To 18
                    sComp = Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Impurities(nElement).Component.Short_Name
                    sun1 = Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Impurities(nElement).Concentration.Value
                    sun2 = Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Impurities(nElement).Balance_Conc.Value
                    sun3 = Me.Cases(CStr(CurrentCase)).WaterFeeds(nHeap).Impurities(nElement).Equiv_Conc.Value
                    ' Four decimals per value, so 0.12345 prints as 0.1235.
                    PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                Next
            End If
        Next

        PrintLine(LogFile, "")
        ' The WaterFed block also prints pH, which the WaterFeeds entries above do not.
        PrintLine(LogFile, " WaterFed ID=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFed.ID))
        PrintLine(LogFile, " WaterFed Water=" & Me.Cases(CStr(CurrentCase)).WaterFed.Water_Type)
        PrintLine(LogFile, " WaterFed Flow=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFed.Flow.Value))
        PrintLine(LogFile, " WaterFed Temp=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFed.Temperature.Value))
        PrintLine(LogFile, " WaterFed pH=" & CStr(Me.Cases(CStr(CurrentCase)).WaterFed.pH))

        ' An empty WaterFed table prints nothing, while the adjusted, rejected and system blocks
        ' below print a "missing" line in that case.
        If Me.Cases(CStr(CurrentCase)).WaterFed.Impurities.Count > 0 Then
            PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
            For nElement = 1 To 18
                sComp = Me.Cases(CStr(CurrentCase)).WaterFed.Impurities(nElement).Component.Short_Name
                sun1 = Me.Cases(CStr(CurrentCase)).WaterFed.Impurities(nElement).Concentration.Value
                sun2 = Me.Cases(CStr(CurrentCase)).WaterFed.Impurities(nElement).Balance_Conc.Value
                sun3 = Me.Cases(CStr(CurrentCase)).WaterFed.Impurities(nElement).Equiv_Conc.Value
                PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
            Next
        End If

        PrintLine(LogFile, "")
        ' Fed_Adjusted prints ID, flow and temperature, with no water type or pH line.
        PrintLine(LogFile, " Fed_Adjusted.ID=" & CStr(Me.Cases(CStr(CurrentCase)).Fed_Adjusted.ID))
        PrintLine(LogFile, " Fed_Adjusted.Flow=" & CStr(Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Flow.Value))
        PrintLine(LogFile, " Fed_Adjusted.Temp=" & CStr(Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Temperature.Value))
        If Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Impurities.Count > 0 Then
            PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
            For nElement = 1 To 18
                sComp = Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Impurities(nElement).Component.Short_Name
                sun1 = Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Impurities(nElement).Concentration.Value
                sun2 = Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Impurities(nElement).Balance_Conc.Value
                sun3 = Me.Cases(CStr(CurrentCase)).Fed_Adjusted.Impurities(nElement).Equiv_Conc.Value
                PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
            Next
        Else
            ' This message marks an empty adjusted set, so a reader can tell it apart from a table
            ' that failed partway.
            PrintLine(LogFile, " Adjusted feed impurities missing.")
        End If

        PrintLine(LogFile, "")
        ' The rejected block has the same layout as the adjusted one, so the two can be compared
        ' line by line.
        PrintLine(LogFile, " Fed_Rejected.ID=" & CStr(Me.Cases(CStr(CurrentCase)).Fed_Rejected.ID))
        PrintLine(LogFile, " Fed_Rejected.Flow=" & CStr(Me.Cases(CStr(CurrentCase)).Fed_Rejected.Flow.Value))
        PrintLine(LogFile, " Fed_Rejected.Temp=" & CStr(Me.Cases(CStr(CurrentCase)).Fed_Rejected.Temperature.Value))
        If Me.Cases(CStr(CurrentCase)).Fed_Rejected.Impurities.Count > 0 Then
            PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
            For nElement = 1 To 18
                sComp = Me.Cases(CStr(CurrentCase)).Fed_Rejected.Impurities(nElement).Component.Short_Name
                sun1 = Me.Cases(CStr(CurrentCase)).Fed_Rejected.Impurities(nElement).Concentration.Value
                sun2 = Me.Cases(CStr(CurrentCase)).Fed_Rejected.Impurities(nElement).Balance_Conc.Value
                sun3 = Me.Cases(CStr(CurrentCase)).Fed_Rejected.Impurities(nElement).Equiv_Conc.Value
                PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
            Next
        Else
            PrintLine(LogFile, " Rejected feed impurities missing.")
        End If

        PrintLine(LogFile, "")
        ' Values here go through CStr with no fixed decimals, unlike the one-decimal format in
        ' ListSystemData.
        PrintLine(LogFile, " System Feed TDS=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.TDS.Value))
        PrintLine(LogFile, " System Feed ID=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.ID))
        PrintLine(LogFile, " System Feed Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Flow.Value))
        PrintLine(LogFile, " System Perm Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.permeate_stream.Flow.Value))
        PrintLine(LogFile, " System Feed Temp=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Temperature.Value))
        PrintLine(LogFile, " System Feed Pressure=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Pressure.Value))
        PrintLine(LogFile, " System Recovery=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Recovery))
        PrintLine(LogFile, " System ID=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.ID))
        PrintLine(LogFile, " System SName=" & Me.Cases(CStr(CurrentCase)).RO_System.SName)
        PrintLine(LogFile, " System Description=" & Me.Cases(CStr(CurrentCase)).RO_System.Description)
        PrintLine(LogFile, " System BlendPermeate=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.bBlendPermeate))
        PrintLine(LogFile, " System BlendPermeateFlow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.BlendPermeateFlow.Value))
        PrintLine(LogFile, " System EnablePWTdP=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.EnablePWTdP))
        ' The counts are written before the entries, so a reader knows how many junction blocks
        ' follow.
        PrintLine(LogFile, " System Convergences=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences.Count))
        PrintLine(LogFile, " System Divergences=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences.Count))

        ' Each convergence prints its two source index and type pairs and one destination pair,
        ' six lines per junction.
        If Me.Cases(CStr(CurrentCase)).RO_System.Convergences.Count > 0 Then
            For nElement = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Convergences.Count
                PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed1_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences(nElement).Feed1_source_Idx))
                PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed1_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences(nElement).Feed1_source_type))
                PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed2_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences(nElement).Feed2_source_Idx))
                PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed2_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences(nElement).Feed2_source_type))
                PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Out_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences(nElement).Out_Destination_Idx))
                PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Out_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Convergences(nElement).Out_Destination_type))
            Next
        End If

        ' Each divergence prints one source pair and two destination pairs, again six lines per
        ' junction.
        If Me.Cases(CStr(CurrentCase)).RO_System.Divergences.Count > 0 Then
            For nElement = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Divergences.Count
                PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Feed_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences(nElement).Feed_source_Idx))
                PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Feed_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences(nElement).Feed_source_type))
                PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out1_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences(nElement).Out1_Destination_Idx))
                PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out1_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences(nElement).Out1_Destination_type))
                PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out2_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences(nElement).Out2_Destination_Idx))
                PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Ou2t_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Divergences(nElement).Out2_Destination_type))
            Next
        End If

        PrintLine(LogFile, "")
        PrintLine(LogFile, "System feed stream:")
        ' For each system stream, an empty set prints a "missing" line and a non-empty set prints
        ' the 18-row table.
        If Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Impurities.Count > 0 Then
            PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
            For nElement = 1 To 18
                sComp = Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Impurities(nElement).Component.Short_Name
                sun1 = Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Impurities(nElement).Concentration.Value
                sun2 = Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Impurities(nElement).Balance_Conc.Value
                sun3 = Me.Cases(CStr(CurrentCase)).RO_System.feed_stream.Impurities(nElement).Equiv_Conc.Value
                PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
            Next
            ' The TDS value is written in its own print zone after the label instead of being
            ' joined to it.
            PrintLine(LogFile, "System Feed TDS=", Me.Cases(cState.nCurrentCase).RO_System.feed_stream.TDS.Value)
        Else
            ' Only this branch ends the system feed block, so the TDS line above appears only
            ' after a full table.
            PrintLine(LogFile, " System feed impurities missing.")
        End If

        PrintLine(LogFile, "")
        PrintLine(LogFile, "System permeate stream:")
        ' The permeate block follows the same layout as the feed block, minus the trailing TDS
        ' line.
        If Me.Cases(CStr(CurrentCase)).RO_System.permeate_stream.Impurities.Count > 0 Then
            PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
            For nElement = 1 To 18
                sComp = Me.Cases(CStr(CurrentCase)).RO_System.permeate_stream.Impurities(nElement).Component.Short_Name
                sun1 = Me.Cases(CStr(CurrentCase)).RO_System.permeate_stream.Impurities(nElement).Concentration.Value
                sun2 = Me.Cases(CStr(CurrentCase)).RO_System.permeate_stream.Impurities(nElement).Balance_Conc.Value
                sun3 = Me.Cases(CStr(CurrentCase)).RO_System.permeate_stream.Impurities(nElement).Equiv_Conc.Value
                PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
            Next
        Else
            PrintLine(LogFile, " System permeate impurities missing.")
        End If

        PrintLine(LogFile, "")
        PrintLine(LogFile, "System concentrate stream:")
        ' The concentrate block has the same layout. Its table reads entries 1 to 18 like the
        ' others.
        If Me.Cases(CStr(CurrentCase)).RO_System.Concentrate_Stream.Impurities.Count > 0 Then
            PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
            For nElement = 1 To 18
                sComp = Me.Cases(CStr(CurrentCase)).RO_System.Concentrate_Stream.Impurities(nElement).Component.Short_Name
                sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Concentrate_Stream.Impurities(nElement).Concentration.Value
                sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Concentrate_Stream.Impurities(nElement).Balance_Conc.Value
                sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Concentrate_Stream.Impurities(nElement).Equiv_Conc.Value
                PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
            Next
        Else
            PrintLine(LogFile, " System concentrate impurities missing.")
        End If

        ' Passes are walked by number from 1 to Count, read once when the loop starts.
        For nPass = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Passes.Count
            PrintLine(LogFile, "")
            ' Each pass line carries its pass number, so lines from different passes can be told
            ' apart without the blank separators.
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Feed ID=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.ID))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Feed TDS=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.TDS.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Feed Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Flow.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Perm Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).permeate_stream.Flow.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Feed Temp=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Temperature.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Pump Eff=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Pump.Efficiency))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Pump Press=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Pump.Pressure.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Pump Power=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Pump.PumpPower.Value))
            ' The three source and target type and index pairs print through CStr as numbers.
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Feed_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Feed_source_type))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Feed_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Feed_source_Idx))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Permeate_Target_Type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Permeate_Target_Type))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Permeate_Target_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Permeate_Target_Idx))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Concentrate_Target_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Target_type))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Concentrate_Target_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Target_Idx))

            ' The pass's own ID and PassNum are printed next to the loop number, so a mismatch
            ' between them shows up in the log.
            PrintLine(LogFile, " Pass " & CStr(nPass) & " ID=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).ID))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Pass_Name=" & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Pass_Name)
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Control_ID=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Control_ID))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " PassNum=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).PassNum))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " TotalArea=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).TotalArea.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Recovery=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Recovery))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " fouling_factor=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).fouling_factor))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " ExitPressure=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).ExitPressure.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " SideStream=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).SideStream))
            ' Conc_Ratio is printed here but not in ListConfigurationData.
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Conc_Ratio=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Conc_Ratio))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " RecircOption=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).RecircOption))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " RecircFrom=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).RecircFrom))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " StageRecirc=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).StageRecirc))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Ave_Flux=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Ave_Flux.Value))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Convergences.Count=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences.Count))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " Divergences.Count=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences.Count))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " SideFeed.DegasData=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).SideFeed.DegasData))
            PrintLine(LogFile, " Pass " & CStr(nPass) & " SideFeed.DegasOption=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).SideFeed.DegasOption))

            ' Pass-level junctions use the same six-line layout as the system-level ones above.
            If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences.Count > 0 Then
                For nElement = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences.Count
                    PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed1_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences(nElement).Feed1_source_Idx))
                    PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed1_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences(nElement).Feed1_source_type))
                    PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed2_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences(nElement).Feed2_source_Idx))
                    PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Feed2_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences(nElement).Feed2_source_type))
                    PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Out_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences(nElement).Out_Destination_Idx))
                    PrintLine(LogFile, " Convergences(" & CStr(nElement) & ").Out_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Convergences(nElement).Out_Destination_type))
                Next
            End If

            If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences.Count > 0 Then
                For nElement = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences.Count
                    PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Feed_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences(nElement).Feed_source_Idx))
                    PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Feed_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences(nElement).Feed_source_type))
                    PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out1_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences(nElement).Out1_Destination_Idx))
                    PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out1_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences(nElement).Out1_Destination_type))
                    PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out2_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences(nElement).Out2_Destination_Idx))
                    PrintLine(LogFile, " Divergences(" & CStr(nElement) & ").Out2_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Divergences(nElement).Out2_Destination_type))
                Next
            End If

            ' Within a pass, permeate is listed first, then concentrate, then feed. The stage
            ' block below lists feed first.
            PrintLine(LogFile, "")
            PrintLine(LogFile, "Pass permeate stream:")
            If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).permeate_stream.Impurities.Count > 0 Then
                PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                For nElement = 1 To 18
                    sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).permeate_stream.Impurities(nElement).Component.Short_Name
                    sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).permeate_stream.Impurities(nElement).Concentration.Value
                    sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).permeate_stream.Impurities(nElement).Balance_Conc.Value
                    sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).permeate_stream.Impurities(nElement).Equiv_Conc.Value
                    PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                Next
            Else
                ' The message names the pass number, so an empty set can be traced to its pass.
                PrintLine(LogFile, " Pass " & CStr(nPass) & " does not have a permeate impurities collection.")
            End If

            PrintLine(LogFile, "")
            PrintLine(LogFile, "Pass concentrate stream:")
            If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Stream.Impurities.Count > 0 Then
                PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                For nElement = 1 To 18
                    sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Stream.Impurities(nElement).Component.Short_Name
                    sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Stream.Impurities(nElement).Concentration.Value
                    sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Stream.Impurities(nElement).Balance_Conc.Value
                    sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Concentrate_Stream.Impurities(nElement).Equiv_Conc.Value
                    PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                Next
            Else
                PrintLine(LogFile, " Pass " & CStr(nPass) & " does not have a Concentrate impurities collection.")
            End If

            ' The pass feed table comes last in the pass block and reads the same 18 entries.
            PrintLine(LogFile, "")
            PrintLine(LogFile, "Pass feed stream:")
            If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Impurities.Count > 0 Then
                PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                For nElement = 1 To 18
                    sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Impurities(nElement).Component.Short_Name
                    sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Impurities(nElement).Concentration.Value
                    sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Impurities(nElement).Balance_Conc.Value
                    sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).feed_stream.Impurities(nElement).Equiv_Conc.Value
                    PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                Next
            Else
                PrintLine(LogFile, " Pass " & CStr(nPass) & " does not have a feed impurities collection.")
            End If

            ' Stages are walked by number within each pass, with Count read once when the loop
            ' starts.
            For nStage = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages.Count
                PrintLine(LogFile, "")
                ' Stage values go through CStr with no fixed decimals, unlike the three-decimal
                ' format in ListConfigurationData.
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed ID=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.ID))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed TDS=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.TDS.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Flow.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Perm Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Flow.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed Temp=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Temperature.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed Press=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Pressure.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Pump Press=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).BoosterPump.Pressure.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Pump Power=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).BoosterPump.PumpPower.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Pump Eff=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).BoosterPump.Efficiency))
                ' BoosterPumpOption is joined without CStr. With Option Strict Off, the & operator
                ' converts it to text anyway.
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Pump Opt=" & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).BoosterPumpOption)
                PrintLine(LogFile, " Stage " & CStr(nStage) & " BackP=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).BackPressure.Value))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " PDrop=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressDropInPlumbing.Value))
                ' Source and destination indexes and types are printed as numbers, the same as at
                ' pass level.
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed_source_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Feed_source_Idx))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Feed_source_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Feed_source_type))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Concentrate_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_Destination_Idx))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Concentrate_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_destination_type))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Permeate_Destination_Idx=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Permeate_Destination_Idx))
                PrintLine(LogFile, " Stage " & CStr(nStage) & " Permeate_Destination_type=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_destination_type))

                ' The recirculation flow is printed before its table, and the table block below
                ' decides whether a "missing" line is needed by reading it.
                PrintLine(LogFile, " Stage " & CStr(nStage) & " RecircleStream.Flow=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Flow.Value))

                PrintLine(LogFile, "")
                PrintLine(LogFile, "Stage feed stream:")
                ' The stage feed, permeate and concentrate blocks each print a table or a
                ' "missing" line naming the stage.
                If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Impurities.Count > 0 Then
                    PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                    For nElement = 1 To 18
                        sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Impurities(nElement).Component.Short_Name
                        sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Impurities(nElement).Concentration.Value
                        sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Impurities(nElement).Balance_Conc.Value
                        sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).feed_stream.Impurities(nElement).Equiv_Conc.Value
                        PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                    Next
                Else
                    PrintLine(LogFile, " Stage " & CStr(nStage) & " feed impurities missing.")
                End If

                PrintLine(LogFile, "")
                PrintLine(LogFile, "Stage permeate stream:")
                If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Impurities.Count > 0 Then
                    PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                    For nElement = 1 To 18
                        sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Impurities(nElement).Component.Short_Name
                        sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Impurities(nElement).Concentration.Value
                        sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Impurities(nElement).Balance_Conc.Value
                        sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).permeate_stream.Impurities(nElement).Equiv_Conc.Value
                        PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                    Next
                Else
                    PrintLine(LogFile, " Stage " & CStr(nStage) & " permeate impurities missing.")
                End If

                PrintLine(LogFile, "")
                PrintLine(LogFile, "Stage concentrate stream:")
                If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream.Impurities.Count > 0 Then
                    PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                    For nElement = 1 To 18
                        sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream.Impurities(nElement).Component.Short_Name
                        sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream.Impurities(nElement).Concentration.Value
                        sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream.Impurities(nElement).Balance_Conc.Value
                        sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Concentrate_Stream.Impurities(nElement).Equiv_Conc.Value
                        PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                    Next
                Else
                    PrintLine(LogFile, " Stage " & CStr(nStage) & " Concentrate impurities missing.")
                End If

                PrintLine(LogFile, "")
                PrintLine(LogFile, "Stage recircle stream:")
                ' The recirculation table prints when entries exist. An empty set with zero flow
                ' writes only the heading.
                If Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Impurities.Count > 0 Then
                    PrintLine(LogFile, "Solute", "Conc", "BalConc", "EqConc")
                    For nElement = 1 To 18
                        sComp = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Impurities(nElement).Component.Short_Name
                        sun1 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Impurities(nElement).Concentration.Value
                        sun2 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Impurities(nElement).Balance_Conc.Value
                        sun3 = Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Impurities(nElement).Equiv_Conc.Value
                        PrintLine(LogFile, sComp, sun1.ToString("0.0000"), sun2.ToString("0.0000"), sun3.ToString("0.0000"))
                    Next
                ElseIf Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).RecircleStream.Flow.Value > 0.0 Then
                    PrintLine(LogFile, " Stage " & CStr(nStage) & " RecircleStream impurities missing.")
                End If

                PrintLine(LogFile, "")
                ' NumPVs is the stage's stored value and is not a count of its vessels.
                PrintLine(LogFile, " NumPVs=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).Num_PVs))
                ' Here NumElements reads vessel 1's Num_Elements property, while
                ' ListConfigurationData prints the Count of its Elements.
                PrintLine(LogFile, " NumElements=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Num_Elements))
                ' Only vessel 1 of each stage is walked, and the three vessel counts below belong
                ' to that vessel, so they repeat unchanged before every element.
                For nHeap = 1 To Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements.Count
                    ' The counts are joined without CStr. The & operator turns the Integer into
                    ' text.
                    PrintLine(LogFile, " PV feed_stream count: " & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).feed_stream.Impurities.Count)
                    PrintLine(LogFile, " PV conc_stream count: " & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Concentrate_Stream.Impurities.Count)
                    PrintLine(LogFile, " PV perm_stream count: " & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).permeate_stream.Impurities.Count)
                    PrintLine(LogFile, "")
                    ' Elements are taken by nHeap from vessel 1, so each block here belongs to one
                    ' element of that vessel.
                    PrintLine(LogFile, " Element(" & CStr(nHeap) & ") Type : " & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Ele_Type)
                    PrintLine(LogFile, " Element AdapterID: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).AdapterID))
                    PrintLine(LogFile, " Element AdapterLength: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).AdapterLength))
                    PrintLine(LogFile, " Element AvgLengthFactor: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).AvgLengthFactor))
                    PrintLine(LogFile, " Element brineThickness: " & _
                                CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).brineThickness.Value) & _
                                "[" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).brineThickness.Unit_Index) & "]")
                    ' PathLength and BaseProduct are printed here but not in ListElementData.
                    PrintLine(LogFile, " Element PathLength: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).pathLength.Value))
                    PrintLine(LogFile, " Element ByPassFlowFactor: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).ByPassFlowFactor))
                    PrintLine(LogFile, " Element Diff_Pressure_Coefficient: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Diff_Pressure_Coefficient))
                    PrintLine(LogFile, " Element Diff_Pressure_Exponent: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Diff_Pressure_Exponent))
                    PrintLine(LogFile, " Element Effective_Surface_Area: " & _
                                CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Effective_Surface_Area.Value) & _
                                "[" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Effective_Surface_Area.Unit_Index) & "]")
                    PrintLine(LogFile, " Element Hydraulic_Diameter: " & _
                                CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Hydraulic_Diameter.Value) & _
                                "[" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Hydraulic_Diameter.Unit_Index) & "]")
                    PrintLine(LogFile, " Element InterConnID: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).InterConnID))
                    PrintLine(LogFile, " Element InterConnLength: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).InterConnLength))
                    PrintLine(LogFile, " Element Leaf_Length: " & _
                                CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Leaf_Length.Value) & _
                                "[" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Leaf_Length.Unit_Index) & "]")
                    PrintLine(LogFile, " Element PolarizationCoefficient: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).PolarizationCoefficient))
                    PrintLine(LogFile, " Element PolarizationExponent: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).PolarizationExponent))
                    PrintLine(LogFile, " Element PressDropCoefficient: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).PressDropCoefficient))
                    PrintLine(LogFile, " Element pressure_limit: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).pressure_limit.Value))
                    PrintLine(LogFile, " Element ProdName: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).ProdName))
                    PrintLine(LogFile, " Element BaseProduct: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).sBaseProduct))
                    PrintLine(LogFile, " Element PWTID: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).PWTID))
                    PrintLine(LogFile, " Element PWTLength: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).PWTLength))
                    ' Each element's permeate flow closes its element section before the membrane
                    ' data.
                    PrintLine(LogFile, " Element Perm Flow: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).permeate_stream.Flow.Value))

                    PrintLine(LogFile, "")
                    ' A_value prints as value[unit index], the same form as the element dimensions
                    ' above.
                    PrintLine(LogFile, " Membrane A-value: " & _
                        CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.A_value.Value) & _
                    "[" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.A_value.Unit_Index) & "]")
                    ' The seven coefficients A to G are printed through CStr with no formatting,
                    ' followed by their calculation type.
                    PrintLine(LogFile, " Membrane BVal_pH_CO_A: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_A))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_B: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_B))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_C: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_C))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_D: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_D))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_E: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_E))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_F: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_F))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_G: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_G))
                    PrintLine(LogFile, " Membrane BVal_pH_CO_CalcType: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.BVal_pH_CO_CalcType))
                    ' Membrane IDs and the three ion indexes print as numbers.
                    PrintLine(LogFile, " Membrane ID: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.ID))
                    PrintLine(LogFile, " Membrane CaIndex: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.CaIndex))
                    PrintLine(LogFile, " Membrane CanCalcBoron: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.CanCalcBoron))
                    PrintLine(LogFile, " Membrane CanCalcPhos: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.CanCalcPhos))
                    PrintLine(LogFile, " Membrane fouling_factor: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.fouling_factor))
                    PrintLine(LogFile, " Membrane initial_performance_factor: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.initial_performance_factor))
                    PrintLine(LogFile, " Membrane leakage_factor: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.leakage_factor))
                    PrintLine(LogFile, " Membrane MgIndex: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.MgIndex))
                    PrintLine(LogFile, " Membrane MiscCheck: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.MiscCheck))
                    ' MType and MTypeCode are joined without CStr, so they print as text.
                    PrintLine(LogFile, " Membrane MType: " & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.MType)
                    PrintLine(LogFile, " Membrane MTypeCode: " & Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.MTypeCode)
                    PrintLine(LogFile, " Membrane NaIndex: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.NaIndex))
                    PrintLine(LogFile, " Membrane PercentPolySulfoneSolids: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.dPercentPolySulfoneSolids))
                    PrintLine(LogFile, " Membrane pressure_limit: " & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.pressure_limit))

                    ' These read Bvalue from each stream as a single value, before the per-entry
                    ' listing below.
                    PrintLine(LogFile, " Membrane.B_value_Na_stream.Bvalue=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.B_value_Na_stream.Bvalue.Qty.Value))
                    PrintLine(LogFile, " Membrane.B_value_Mg_stream.Bvalue=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.B_value_Mg_stream.Bvalue.Qty.Value))
                    PrintLine(LogFile, " Membrane.B_value_Ca_stream.Bvalue=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.B_value_Ca_stream.Bvalue.Qty.Value))

                    ' A blank line divides the three single Bvalue lines from the per-entry lists
                    ' below.
                    PrintLine(LogFile, "")
                    ' Each B-value stream is read at entries 1 to 18, one line per entry with no
                    ' index printed, so a reader matches lines to entries by counting.
                    For nElement = 1 To 18
                        ' Each entry's Qty.Value goes through CStr, so it prints with full
                        ' precision instead of the four decimals used in the solute tables.
                        PrintLine(LogFile, " Na B-val=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.B_value_Na_stream(nElement).Qty.Value))
                    Next
                    ' A blank line between the ion lists marks where one 18-line block ends and
                    ' the next begins.
                    PrintLine(LogFile, "")
                    For nElement = 1 To 18
                        ' The Mg list is read at the same 18 entries as the Na list, so the Mg
                        ' stream needs at least 18 entries.
                        PrintLine(LogFile, " Mg B-val=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.B_value_Mg_stream(nElement).Qty.Value))
                    Next

                    PrintLine(LogFile, "")
                    For nElement = 1 To 18
                        ' The Ca list completes the three blocks for this element before the loop
                        ' moves to the next one.
                        PrintLine(LogFile, " Ca B-val=" & CStr(Me.Cases(CStr(CurrentCase)).RO_System.Passes(nPass).Stages(nStage).PressureVessels(1).Elements(nHeap).Membrane.B_value_Ca_stream(nElement).Qty.Value))
                    Next
                Next

            Next
        Next
        ' The closing banner appears only when every section finished, because any error jumps
        ' past it to ErrHandler.
        PrintLine(LogFile, "")
        PrintLine(LogFile, "*********************************")
        PrintLine(LogFile, "End of oRosaProject:WriteContent.")
        PrintLine(LogFile, "*********************************")
        PrintLine(LogFile, "")

        ' This keeps the normal path from running into the handler lines below.
        Exit Sub

' Any error ends the dump at that point. What was already written stays in the log, followed by
' this exception line, and the description is also queued in EH.colMsg.
ErrHandler:

        ' The exception line goes to the same LogFile as the dump, right after the last line that
        ' was written.
        PrintLine(LogFile, "*Exception cRosaProject.WriteContent: " & Err.Description)
        ' Only the item is passed. The key and position arguments are left out, so the description
        ' is added with no key.
        EH.colMsg.Add(Err.Description, , , )
        ' Leaving through Exit Sub resets the error, so the caller does not see an exception from
        ' a failed dump.
        Exit Sub

    End Sub

End Class
