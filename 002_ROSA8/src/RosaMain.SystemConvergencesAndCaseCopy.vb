' Links the passes of a system to each other through convergence objects and copies case, system,
' pass and collection data from one object to another. priAssignSystemConvs is called once per
' pass index and creates a convergence for every pass except the last, so that the pass
' concentrates are mixed in a chain. CpCaseData copies the case-level settings and waters, then
' hands the system to CpRosaSys, which copies the system streams and then each pass through
' CpSysPasses. Every routine logs any run-time error through EH.LogError under its own name and
' returns, and whatever was already assigned stays in place.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports ProgressBar
Imports System.Runtime.InteropServices
Imports System.Math

Partial Module RosaMain

    ''' <summary>
    ''' Sets the feed, permeate and concentrate links of pass i. It reads Passes(i - 1) and
    ''' Convergences(i - 1), which the call for pass i - 1 set up, so it must run for i = 1, 2, ...
    ''' NumPass in that order. With NumPass = 3, call 1 creates convergence 1, fed by pass 1's
    ''' concentrate. Call 2 feeds pass 2 from pass 1's permeate and chains convergence 1 into a new
    ''' convergence 2. Call 3 sends pass 3's concentrate to convergence 2, whose output goes to the
    ''' system concentrate (102).
    ''' </summary>
    Private Sub priAssignSystemConvs(ByRef o As cROSAProjItem, ByVal i As Short, ByVal NumPass As Integer)
        Dim Conv As cConvergence
        Dim n As Short

        On Error GoTo L0

        ' The first and last passes are linked to the system object itself; a pass in between is
        ' linked only to its neighbours in the Else branch.
        If i = 1 Or i = NumPass Then '1st or last pass
            If i = 1 Then
                With o.RO_System.Passes(i)
                    .Feed_source_Idx = o.RO_System.ID
                    .Feed_source_type = 212
                    .Permeate_Target_Idx = o.RO_System.ID
                    .Permeate_Target_Type = 211
                    .Concentrate_Target_type = 121
                End With
            End If
            ' NumPass > 1 separates the last of several passes from a single pass, which is both
            ' first and last. With NumPass = 1 the ElseIf runs after the first-pass block and
            ' replaces its permeate type 211 and concentrate type 121 with 101 and 102, while the
            ' feed from the system (212) stays.
            If i = NumPass And NumPass > 1 Then
                'Last pass with more than 1 pass
                With o.RO_System.Passes(i)
                    .Feed_source_Idx = o.RO_System.Passes(i - 1).ID
                    .Feed_source_type = 111
                    .Permeate_Target_Idx = o.RO_System.ID
                    .Permeate_Target_Type = 101
                    .Concentrate_Target_Idx = o.RO_System.ID
                    .Concentrate_Target_type = 121
                    o.RO_System.Passes(i - 1).Permeate_Target_Idx = .ID
                End With
            ElseIf i = NumPass Then
                'single pass
                With o.RO_System.Passes(i)
                    .Permeate_Target_Type = 101
                    .Concentrate_Target_type = 102
                End With
            End If

        Else
            With o.RO_System.Passes(i)
                .Feed_source_Idx = o.RO_System.Passes(i - 1).ID
                .Feed_source_type = 111
                ' Both target indexes start at 0 here. The permeate target is filled in by the
                ' next pass's call, and the concentrate target further down, where this pass's
                ' convergence is made.
                .Permeate_Target_Idx = 0
                .Permeate_Target_Type = 111
                .Concentrate_Target_Idx = 0
                .Concentrate_Target_type = 121
                o.RO_System.Passes(i - 1).Permeate_Target_Idx = .ID

                ' Only a middle pass has its first stage re-pointed at the previous pass; an empty
                ' Stages collection is skipped.
                If .Stages.Count > 0 Then
                    .Stages.Item(1).Feed_source_type = 211
                    .Stages.Item(1).Feed_source_Idx = o.RO_System.Passes(i - 1).ID
                End If

            End With

            ' Uses the convergences held by the previous pass itself, not the system's list, and
            ' redirects the last one so its output flows into this pass.
            If o.RO_System.Passes(i - 1).Convergences.Count > 0 Then
                n = o.RO_System.Passes(i - 1).Convergences.Count
                With o.RO_System.Passes(i - 1).Convergences(n)
                    .Out_Destination_type = 111
                    .Out_Destination_Idx = o.RO_System.Passes(i).ID
                End With
            End If
        End If

        If i < NumPass Then
            'Create a Convergence
            Conv = New cConvergence
            ' Convergence i pairs with pass i. Later calls find it by position i - 1 in the
            ' system's list, which lines up only if that list was empty before the call for pass
            ' 1.
            Conv.ID = i
            Conv.Feed1_source_type = 121
            Conv.Feed1_source_Idx = o.RO_System.Passes(i).ID
            'Set default ratio to 100% of concentrate
            Conv.Feed1_Stream.Flow.Value = o.RO_System.Concentrate_Stream.Flow.Value
            Conv.Feed2_source_type = 121
            ' Feed 2 is provisionally pointed at the ID after this pass; the next call replaces it
            ' with the next pass's actual ID, type and flow.
            Conv.Feed2_source_Idx = o.RO_System.Passes(i).ID + 1
            Conv.Out_Destination_Idx = o.RO_System.ID
            Conv.Out_Destination_type = 102

            ' Only the index changes here. The concentrate target type keeps the 121 set above for
            ' first and middle passes until the next call switches it to 300.
            o.RO_System.Passes(i).Concentrate_Target_Idx = Conv.ID
            If i > 1 Then
                'Convergence recieves concentrate from Converged concentrate
                Conv.Feed1_source_Idx = o.RO_System.Convergences(i - 1).ID
                Conv.Feed1_source_type = 302 'OBJ_Conv_Mixed

                'Convergence sends concentrate gray value to the next pass
                o.RO_System.Convergences(i - 1).Feed2_source_Idx = o.RO_System.Passes(i).ID
                o.RO_System.Convergences(i - 1).Feed2_source_type = 121
                'Update concentrate flow rate
                o.RO_System.Convergences(i - 1).Feed2_Stream.Flow.Value = o.RO_System.Passes(i).Concentrate_Stream.Flow.Value
                ' The previous convergence is recalculated only after its second feed and flow are
                ' set. Its output flow is read afterwards, so this convergence's first feed takes
                ' the output computed with the new second feed.
                o.RO_System.Convergences(i - 1).CalOutput("modRosaMain:priAssignSystemConvs")
                Conv.Feed1_Stream.Flow.Value = o.RO_System.Convergences(i - 1).Out_Stream.Flow.Value
                o.RO_System.Convergences(i - 1).Out_Destination_Idx = Conv.ID
                o.RO_System.Convergences(i - 1).Out_Destination_type = 302

                'Pass sends concentrate to the converge
                o.RO_System.Passes(i - 1).Concentrate_Target_type = 300
                o.RO_System.Passes(i - 1).Concentrate_Target_Idx = o.RO_System.Convergences(i - 1).ID

            End If

            'Calculate New Concentrate Setpoint and Output
            Conv.CalOutput("modRosaMain:priAssignSystemConvs")

            'Save it and update
            o.RO_System.Convergences.Add(Conv, "")
        Else
            'Check if more than one pass. If so send pass concentrate to west
            'concentrate corner
            If i > 1 Then
                'Last Pass sends concentrate gray value to the next pass
                o.RO_System.Convergences(i - 1).Feed2_source_Idx = o.RO_System.Passes(i).ID
                ' For the last pass, the previous convergence closes the chain: it takes this
                ' pass's concentrate as feed 2 and sends its mix to the system concentrate.
                o.RO_System.Convergences(i - 1).Feed2_Stream.Flow.Value = o.RO_System.Passes(i).Concentrate_Stream.Flow.Value

                o.RO_System.Convergences(i - 1).Feed2_source_type = 121
                o.RO_System.Convergences(i - 1).CalOutput("modRosaMain:priAssignSystemConvs")
                o.RO_System.Convergences(i - 1).Out_Destination_Idx = o.RO_System.ID
                o.RO_System.Convergences(i - 1).Out_Destination_type = 102 'E_MISC_DEST_CONCENTRATE

                'Pass sends concentrate to the converge
                o.RO_System.Passes(i - 1).Concentrate_Target_type = 300
                o.RO_System.Passes(i - 1).Concentrate_Target_Idx = o.RO_System.Convergences(i - 1).ID

                'Reassign links to last pass
                o.RO_System.Passes(i).Concentrate_Target_type = 301
                ' The last pass's concentrate, pointed at the system earlier in this call, is
                ' moved onto the final convergence with type 301 rather than the 300 used for
                ' earlier passes.
                o.RO_System.Passes(i).Concentrate_Target_Idx = o.RO_System.Convergences(i - 1).ID
            End If
        End If
        Exit Sub

L0:
        EH.LogError(Err(), "modRosaMain:priAssignSystemConvs")
    End Sub

    'Copy Case Data
    '   Inputs:
    '       oSrc- ROSA Source Case (the case home to be copied)
    '       oTarget- oTarget Case to be copied to.

    '##ModelId=3CCD71890114
    Public Sub CpCaseData(ByRef oSrc As cROSAProjItem, ByRef oTarget As cROSAProjItem)
        'Purpose:   Copy one case data to the other default cases or newly anded cases
        'Call by:   Sub   mnuEditCaseCopy_Click(ByVal Cancel As Integer)
        'Calls:     Sub    CpWaterData
        'File:      modRosaMain.bas
        Dim ChemColl As cWater
        Dim i As Short

        On Error GoTo L0

        'Copy ROSAIntf Object to Case
        oTarget.ItemNum = oSrc.ItemNum
        oTarget.Parent_ID = oSrc.Parent_ID

        oTarget.Balance_Chem.ID = oSrc.Balance_Chem.ID
        oTarget.Balance_Chem.RName = oSrc.Balance_Chem.RName
        'copy collection
        For i = 1 To oSrc.Balance_Chem.Descs.Count()
            ' The extra parentheses turn the item into an expression, so it is passed by value
            ' even if Add takes a ByRef parameter. Entries are appended after any the target
            ' already holds.
            oTarget.Balance_Chem.Descs.Add((oSrc.Balance_Chem.Descs(i)))
        Next i
        oTarget.Dosing_Chem.ID = oSrc.Dosing_Chem.ID
        oTarget.Dosing_Chem.RName = oSrc.Dosing_Chem.RName

        'copy collection
        For i = 1 To oSrc.Dosing_Chem.Descs.Count()
            oTarget.Dosing_Chem.Descs.Add((oSrc.Dosing_Chem.Descs(i)))
        Next i

        oTarget.EnterIons = oSrc.EnterIons
        oTarget.ScalingAcidWater = oSrc.ScalingAcidWater
        oTarget.ScalingRecovery = oSrc.ScalingRecovery
        oTarget.ScalingType = oSrc.ScalingType
        oTarget.SmallCommercial = oSrc.SmallCommercial

        'Copy

        oTarget.RO_System.EnablePWTdP = oSrc.RO_System.EnablePWTdP
        oTarget.RO_System.bBlendPermeate = oSrc.RO_System.bBlendPermeate
        oTarget.RO_System.BlendPermeateFlow.Unit = oSrc.RO_System.BlendPermeateFlow.Unit
        oTarget.RO_System.BlendPermeateFlow.Unit_Index = oSrc.RO_System.BlendPermeateFlow.Unit_Index
        oTarget.RO_System.BlendPermeateFlow.Value = oSrc.RO_System.BlendPermeateFlow.Value

        oTarget.PressureDrop.Value = oSrc.PressureDrop.Value
        oTarget.PressureDrop.Unit = oSrc.PressureDrop.Unit
        oTarget.PressureDrop.Unit_Index = oSrc.PressureDrop.Unit_Index
        oTarget.SpareSalts = oSrc.SpareSalts
        oTarget.bP1F = oSrc.bP1F 'Boolean
        oTarget.bP1P = oSrc.bP1P
        oTarget.bP1R = oSrc.bP1R 'Boolean
        oTarget.bP2P = oSrc.bP2P
        oTarget.bP2R = oSrc.bP2R

        oTarget.bHysteresis = oSrc.bHysteresis
        oTarget.HysteresisMaxTemp.Value = oSrc.HysteresisMaxTemp.Value
        oTarget.HysteresisMaxTemp.Unit = oSrc.HysteresisMaxTemp.Unit
        oTarget.HysteresisMaxTemp.Unit_Index = oSrc.HysteresisMaxTemp.Unit_Index

        oTarget.BatchMinTemp.Value = oSrc.BatchMinTemp.Value
        oTarget.BatchMinTemp.Unit = oSrc.BatchMinTemp.Unit
        oTarget.BatchMinTemp.Unit_Index = oSrc.BatchMinTemp.Unit_Index

        oTarget.BatchMaxTemp.Value = oSrc.BatchMaxTemp.Value
        oTarget.BatchMaxTemp.Unit = oSrc.BatchMaxTemp.Unit
        oTarget.BatchMaxTemp.Unit_Index = oSrc.BatchMaxTemp.Unit_Index
        oTarget.BatchTempStep = oSrc.BatchTempStep

        oTarget.BatchP1FFLow = oSrc.BatchP1FFLow
        oTarget.BatchP1FFHi = oSrc.BatchP1FFHi
        oTarget.BatchP2FFLow = oSrc.BatchP2FFLow
        oTarget.BatchP2FFHi = oSrc.BatchP2FFHi
        ' Copies element by element from 0 to the source's upper bound, so the target's bOutputs
        ' must be at least as long. A shorter one raises an error, and the waters and the system
        ' are then not copied.
        For i = 0 To UBound(oSrc.bOutputs)
            oTarget.bOutputs(i) = oSrc.bOutputs(i)
        Next

        'copy collection (waterFeeds)
        For i = 1 To oSrc.WaterFeeds.Count()
            ' Each feed water is copied into a fresh cWater and added under the key "1", "2", ...
            ' matching its position.
            ChemColl = New cWater("")
            oSrc.CpWaterData(oSrc.WaterFeeds(i), ChemColl, False)
            oTarget.WaterFeeds.Add(ChemColl, CStr(i))
        Next i

        oSrc.CpWaterData(oSrc.WaterFed, oTarget.WaterFed, False)


        oSrc.CpWaterData(oSrc.Fed_Adjusted, oTarget.Fed_Adjusted, False)
        oSrc.CpWaterData(oSrc.Fed_Rejected, oTarget.Fed_Rejected, False)

        ' The copy is stamped with today's date instead of keeping the source's creation date.
        oTarget.DateCreated = Today

        ' The system copy comes last and includes all passes, since blnNoPassData defaults to
        ' False.
        Call CpRosaSys(oSrc.RO_System, oTarget.RO_System)

        Exit Sub

L0:
        EH.LogError(Err(), "modRosaMain:CpCaseData")
    End Sub

    'Copy One ROSA System To Another
    'oSrc      - cROSASys (Source System)
    'oTarget   - cROSASys (Target system)
    Public Sub CpRosaSys(ByRef oSrc As cROSASys, ByRef oTarget As cROSASys, Optional ByVal blnNoPassData As Boolean = False)
        'blnNoPassData skips copying the passes
        Dim i As Short
        Dim lngPass As Integer
        Dim NewPass As cSystemPass

        On Error GoTo L0

        ' Because oTarget is ByRef, a system created here replaces the caller's Nothing reference.
        If oTarget Is Nothing Then
            oTarget = New cROSASys
        End If


        oTarget.ID = oSrc.ID
        oTarget.Description = oSrc.Description
        oTarget.Recovery = oSrc.Recovery

        oTarget.SName = oSrc.SName
        oTarget.Softener = oSrc.Softener
        oTarget.SysRect = oSrc.SysRect
        oTarget.WaterTank = oSrc.WaterTank

        'Copy concentrate stream
        priCpWaters(oSrc.Concentrate_Stream, oTarget.Concentrate_Stream)
        'Copy feed stream
        priCpWaters(oSrc.feed_stream, oTarget.feed_stream)
        'Copy permeate stream
        priCpWaters(oSrc.permeate_stream, oTarget.permeate_stream)

        'Extension for copy recovery=input
        oTarget.Recovery = oSrc.Recovery
        ' Recovery and permeate flow are set again after the stream copies; the feed flow is then
        ' either derived from them or used to recompute Recovery.
        oTarget.permeate_stream.Flow.Value = oSrc.permeate_stream.Flow.Value

        ' With no target feed flow but a positive recovery, feed is back-calculated, e.g. permeate
        ' 75 with Recovery 0.75 gives feed 100. Otherwise the source feed is kept and recovery
        ' recomputed, e.g. 60 / 80 = 0.75, and a zero feed leaves the copied Recovery unchanged.
        If oTarget.Recovery > 0 And oTarget.feed_stream.Flow.Value = 0 Then
            oTarget.feed_stream.Flow.Value = oSrc.permeate_stream.Flow.Value / oTarget.Recovery
        Else
            oTarget.feed_stream.Flow.Value = oSrc.feed_stream.Flow.Value
            If oTarget.feed_stream.Flow.Value > 0 Then
                oTarget.Recovery = oTarget.permeate_stream.Flow.Value / oTarget.feed_stream.Flow.Value
            End If
        End If

        ' Concentrate is feed minus permeate in either branch, e.g. 100 - 75 = 25.
        oTarget.Concentrate_Stream.Flow.Value = oTarget.feed_stream.Flow.Value - oTarget.permeate_stream.Flow.Value

        If Not blnNoPassData Then

            ' Target passes that already exist are reused and overwritten in order, and new ones
            ' are appended only past the target's count. Target passes beyond the source's count
            ' are left as they were.
            lngPass = oTarget.Passes.Count
            For i = 1 To oSrc.Passes.Count
                If i > lngPass Then
                    NewPass = New cSystemPass
                    oTarget.Passes.Add(NewPass, i)
                End If
                CpSysPasses(oSrc.Passes.Item(i), oTarget.Passes.Item(i))
            Next i
        End If
        Exit Sub

L0:
        EH.LogError(Err(), "modRosaMain:CpRosaSys")
    End Sub

    ''' <summary>
    ''' Replaces the contents of collection oTarget with copies of the items in oSrc, picking the
    ''' copy routine by intCase. Both are late-bound Object values, so the member names below are
    ''' resolved only at run time, and a missing one raises an error.
    ''' </summary>
    Private Sub CpColObjects(ByVal oSrc As Object, ByVal oTarget As Object, ByVal intCase As ObjType)
        Dim lngCount As Integer
        Dim NewPass As Object
        Dim NewItem As Object

        On Error GoTo L0

        ' Removing from the end keeps the lower indexes valid while the collection shrinks.
        For lngCount = oTarget.Count To 1 Step -1
            oTarget.Remove(lngCount)
        Next lngCount


        For lngCount = 1 To oSrc.Count
            NewPass = oSrc(lngCount)

            If intCase = ObjType.OBJ_CONVERGE Then
                ' The target's property for this object kind is set to Nothing and read back; the
                ' object returned is what gets filled and added.
                oTarget.Convergence = Nothing
                NewItem = oTarget.Convergence
                priCpConvergence(NewPass, NewItem)
            ElseIf intCase = ObjType.OBJ_DIVERGE Then
                oTarget.Divergence = Nothing
                NewItem = oTarget.Divergence
                priCpDivergence(NewPass, NewItem)
            ElseIf intCase = ObjType.OBJ_RECIRCLE Then
            ElseIf intCase = ObjType.OBJ_PASS Then
                oTarget.SysPass = Nothing
                NewItem = oTarget.SysPass
                CpSysPasses(NewPass, NewItem)
            ElseIf intCase = ObjType.OBJ_STAGE Then
                oTarget.Stage = Nothing
                NewItem = oTarget.Stage
                CpStages(NewPass, NewItem)
            ElseIf intCase = ObjType.OBJ_PV Then
                oTarget.PV = Nothing
                NewItem = oTarget.PV
                CpPVs(NewPass, NewItem, True)
            ElseIf intCase = ObjType.OBJ_ELE Then
                oTarget.Element = Nothing
                NewItem = oTarget.Element
                CpElements("modRosaMain:CpColObjects", NewPass, NewItem, True)
            End If

            oTarget.Add(NewItem)
            ' Both references are cleared so the next iteration starts without the previous item.
            NewPass = Nothing
            NewItem = Nothing
        Next lngCount
        Exit Sub

L0:
        EH.LogError(Err(), "modRosaMain:CpColObjects")
    End Sub

    ''' <summary>
    ''' Copies one pass field by field, then its stages and streams, and finishes by setting the
    ''' target's flows from the source.
    ''' </summary>
    Public Sub CpSysPasses(ByRef oSrc As cSystemPass, ByRef oTarget As cSystemPass)
        ' Copy syspass oSrc to oTarget
        Dim i As Short

        On Error GoTo L0

        'copy setpoints
        oTarget.Conc_Ratio = oSrc.Conc_Ratio
        oTarget.Control_ID = oSrc.Control_ID
        'Copy Passrect
        oTarget.PassRect.Left_Renamed = oSrc.PassRect.Left_Renamed
        oTarget.PassRect.Height = oSrc.PassRect.Height
        oTarget.PassRect.Top = oSrc.PassRect.Top
        oTarget.PassRect.Width = oSrc.PassRect.Width

        'Copy Passpos
        oTarget.pos.Left_Renamed = oSrc.pos.Left_Renamed
        oTarget.pos.Height = oSrc.pos.Height
        oTarget.pos.Top = oSrc.pos.Top
        oTarget.pos.Width = oSrc.pos.Width

        'Copy Coordinate
        oTarget.Coordinate.Left_Renamed = oSrc.Coordinate.Left_Renamed
        oTarget.Coordinate.Height = oSrc.Coordinate.Height
        oTarget.Coordinate.Top = oSrc.Coordinate.Top
        oTarget.Coordinate.Width = oSrc.Coordinate.Width

        oTarget.ExitPressure.Value = oSrc.ExitPressure.Value
        oTarget.ExitPressure.Unit_Index = oSrc.ExitPressure.Unit_Index
        oTarget.ExitPressure.Unit = oSrc.ExitPressure.Unit
        oTarget.fouling_factor = oSrc.fouling_factor
        oTarget.Pump.Pressure.Value = oSrc.Pump.Pressure.Value
        oTarget.Pump.Pressure.Unit_Index = oSrc.Pump.Pressure.Unit_Index
        oTarget.Pump.Pressure.CV = oSrc.Pump.Pressure.CV
        oTarget.Pump.Efficiency = oSrc.Pump.Efficiency
        oTarget.Pump.Set_Point.Value = oSrc.Pump.Set_Point.Value
        oTarget.Pump.Set_Point.Unit_Index = oSrc.Pump.Set_Point.Unit_Index
        oTarget.Pump.Set_Point.CV = oSrc.Pump.Set_Point.CV

        'Copy ids and passnum
        oTarget.ID = oSrc.ID
        oTarget.Pass_Name = oSrc.Pass_Name
        oTarget.PassNum = oSrc.PassNum
        oTarget.SideStream = oSrc.SideStream
        oTarget.SideFeed.PH = oSrc.SideFeed.PH
        oTarget.SideFeed.Dosing_Amt.Value = oSrc.SideFeed.Dosing_Amt.Value
        oTarget.SideFeed.Dosing_Amt.Unit_Index = oSrc.SideFeed.Dosing_Amt.Unit_Index
        oTarget.SideFeed.Dosing_Amt.Unit = oSrc.SideFeed.Dosing_Amt.Unit
        oTarget.SideFeed.Dosing_Amt.CV = oSrc.SideFeed.Dosing_Amt.CV
        oTarget.SideFeed.Dosing_Chem.ID = oSrc.SideFeed.Dosing_Chem.ID
        oTarget.SideFeed.Dosing_Chem.RName = oSrc.SideFeed.Dosing_Chem.RName
        oTarget.SideFeed.DegasData = oSrc.SideFeed.DegasData
        oTarget.SideFeed.DegasOption = oSrc.SideFeed.DegasOption

        'Copy RecircFrom
        oTarget.RecircFrom = oSrc.RecircFrom
        oTarget.RecircOption = oSrc.RecircOption
        oTarget.StageRecirc = oSrc.StageRecirc
        'Copy Passarea
        oTarget.TotalArea.Value = oSrc.TotalArea.Value
        oTarget.TotalArea.CV = oSrc.TotalArea.CV
        oTarget.TotalArea.Unit_Index = oSrc.TotalArea.Unit_Index
        oTarget.TotalArea.Unit = oSrc.TotalArea.Unit
        'Copy TDS splitflow
        oTarget.PermeateSplitPercent = oSrc.PermeateSplitPercent
        oTarget.PermeateSplitFlow.Value = oSrc.PermeateSplitFlow.Value
        oTarget.PermeateSplitFlow.CV = oSrc.PermeateSplitFlow.CV

        oTarget.PermeateSplitFlow.Unit_Index = oSrc.PermeateSplitFlow.Unit_Index
        oTarget.PermeateSplitFlow.Unit = oSrc.PermeateSplitFlow.Unit
        oTarget.feed_stream.Water_Type_ID = oSrc.feed_stream.Water_Type_ID
        'Copy the stages

        Dim NewStage As cStage
        ' Stages are appended with keys "1", "2", ... and each is filled through Stages.Item(i),
        ' which is the stage just added only when the target started with no stages.
        For i = 1 To oSrc.Stages.Count
            NewStage = New cStage
            oTarget.Stages.Add(NewStage, CStr(i))
            CpStages(oSrc.Stages.Item(i), oTarget.Stages.Item(i))
        Next i

        priCpWaters(oSrc.Concentrate_Stream, oTarget.Concentrate_Stream)
        'Copy feed stream
        priCpWaters(oSrc.feed_stream, oTarget.feed_stream)
        'Copy permeate stream
        priCpWaters(oSrc.permeate_stream, oTarget.permeate_stream)

        'Extension for copy recovery=input
        oTarget.Recovery = oSrc.Recovery
        oTarget.permeate_stream.Flow.Value = oSrc.permeate_stream.Flow.Value
        oTarget.feed_stream.Flow.Value = oSrc.feed_stream.Flow.Value
        ' Unlike CpRosaSys, feed flow is never back-calculated from recovery here. Concentrate is
        ' source feed minus permeate, e.g. 100 - 60 = 40.
        oTarget.Concentrate_Stream.Flow.Value = oSrc.feed_stream.Flow.Value - oTarget.permeate_stream.Flow.Value

        Exit Sub

L0:
        EH.LogError(Err(), "modRosaMain:CpSysPasses")
    End Sub
End Module
