Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ROSA8.CalcEngine.clsCalcEngine
Imports ROSA8.CalcEngine.clsRO_System
Imports ROSA8.CalcEngine.clsRO_SystemPass
Imports System.IO
Imports System
Imports Dart.PowerTCP.Zip
Partial Module RosaMain


    Public Function AssignWidgetObjects2Proj(ByRef oProjItem As cROSAProjItem) As Boolean
        On Error GoTo ErrorHandler

        Dim nPasses As Short = CType(oProjItem.RO_System.Passes.Count, Short)
        Dim iPass As Short
        Dim nStage As Short
        Dim iStage As Short
        Dim nConv As Short
        Dim nPriorConv As Short


        ' set up internal widget connections and values
        RmWidgets(oProjItem)

        ' Loop through passes, starting with 2nd pass ( which is pass 1)
        '   and assign object source references as well as other source/destination
        '   properties that are NOT loop-dependant
        For iPass = 1 To nPasses

            ' Pass 1 gets index 0 with source type res_feed, which selects the feed tank; every
            ' later pass is fed by the pass before it.
            oProjItem.RO_System.Passes.Item(iPass).Feed_source_Idx = iPass - 1          'feed from prior pass (prior pass index), or feed tank
            If iPass = 1 Then
                oProjItem.RO_System.Passes.Item(iPass).Feed_source_type = eTargetNodeId.res_feed
            Else
                oProjItem.RO_System.Passes.Item(iPass).Feed_source_type = eTargetNodeId.membrane_Pass
            End If
        Next

        ' Loop through passes, starting with 2nd pass ( which is pass 1)
        '   and assign object source references as well as other source/destination
        '   properties that ARE loop-dependant

        For iPass = 1 To nPasses

            nStage = CType(oProjItem.RO_System.Passes(iPass).Stages.Count, Short)    ' this method works depite polymorphism
            For iStage = 1 To nStage


                ' Only a permeate split that is also computed needs the split-stream assigner;
                ' every other case uses the plain in-pass permeate convergence setup.
                If cState.bPermeateSplit Then

                    If cState.bPermeateSplitComputed Then
                        ' pFrom stream needs to have an interstition volume node in it's path
                        priAssignPermConvInPassForSplitStream(oProjItem.RO_System.Passes(iPass), iStage, nStage, oProjItem)
                    Else
                        priAssignPermConvInPass(oProjItem.RO_System.Passes(iPass), iStage, nStage, oProjItem)
                    End If


                Else

                    'pNextStreamId not referring actually to next stream in path but next Id
                    priAssignPermConvInPass(oProjItem.RO_System.Passes(iPass), iStage, nStage, oProjItem)

                End If

            Next

            ' -------- Convergence source/destination assignments ................
            nConv = CType(oProjItem.RO_System.Passes(iPass).Convergences.Count, Short)
            ' The last pass sends both permeate and concentrate to the system node, and so does
            ' its final convergence outlet, if it has one.
            If iPass = nPasses Then
                oProjItem.RO_System.Passes(iPass).Permeate_Target_Idx = oProjItem.RO_System.ID ' points to system level permeate final tank (id = 1000)
                oProjItem.RO_System.Passes(iPass).Concentrate_Target_Idx = oProjItem.RO_System.ID ' points to system level concentrate final tank (id = 2000)
                If nConv > 0 Then
                    oProjItem.RO_System.Passes(iPass).Convergences(nConv).Out_Destination_Idx = oProjItem.RO_System.ID           ' if positive, points to system level permeate final tank (id = 1000)
                End If
            ElseIf iPass > 1 And iPass < nPasses Then  ' no need to assign objects to last pass
                nPriorConv = CType(oProjItem.RO_System.Passes(iPass - 1).Convergences.Count, Short)
                If nPriorConv > 0 Then
                    oProjItem.RO_System.Passes(iPass - 1).Convergences(nPriorConv).Out_Destination_Idx = oProjItem.RO_System.Passes(iPass).ID   ' pPriorPass.Convergences points to pNextPass (convergence for product of this pass)
                    oProjItem.RO_System.Passes(iPass - 1).Convergences(nPriorConv).Out_Destination_type = eTargetNodeId.membrane_Pass
                End If
                ' for divergence, the source is the pPriorPass.Concentrate (waste point to point , no Recirc if first stage, and waste is vessel model if not first stage
            End If

            ' -------- IntraPass Divergence destination assignments ..................
            priAssignConcDivInPass(oProjItem.RO_System.Passes(iPass), oProjItem)
            If nStage > 0 Then

                ' Stages are looked up here by the string key of the stage number, not by
                ' position.
                If oProjItem.RO_System.Passes(iPass).Stages.Item(CStr(nStage)).RecircleFrom > 0 Then

                    If nStage <= oProjItem.RO_System.Passes(iPass).Divergences.Count Then
                    End If

                End If

            End If

            priAssignSystemConvs(oProjItem, iPass, nPasses)

        Next


        ' Recycles span passes, so they are wired only after every pass has its targets.
        If cState.bPermeateSplit = False Then
            ' non flow-through splitters and blending, set up permeate/concentrate recycles like system 1 - - need to do this after all passes
            priAssignSysRecircleObjects(oProjItem)
        End If
        ' always assign blend pointers if req'd
        priAssignSysBlendObjects(oProjItem)

        ' Split objects are assigned only when the first pass has no side stream; the side-stream
        ' case below is limited to exactly two passes.
        If cState.bPermeateSplitComputed And oProjItem.RO_System.Passes.Item(1).SideStream = 0 Then
            ' always assign splitter/recycle pointers if req'd and b/c all 3 non-flow-through split configs has tank do funky stuff that doesn't work the material balance,
            ' need something trick where two streams can be assigned to a recycle source and destintation and recycle flow requirements can be met in any pass loop.
            priAssignPermSplitObjects(oProjItem)
        End If

        If cState.nPasses = 2 And cState.bPermeateSplitComputed And oProjItem.RO_System.Passes.Item(1).SideStream > 0 Then
            ' this is soooooooo complicated, but for > 2 passes only the system 1 recirc setup can work for flow-through versions
            priAssignPermSplitAndRecycleObjects(oProjItem)
        End If

        AssignWidgetObjects2Proj = True
        Exit Function

ErrorHandler:
        EH.LogError(Err, "modRosaMain:AssignWidgetObjects2Proj")
    End Function

    ''' <summary>
    ''' Returns overall recovery in percent: last-pass permeate over first-pass feed. Feed 100 and
    ''' permeate 45 give 45.
    ''' </summary>
    Public Function CalcSystemRecovery(ByRef o As colSysPasses) As Double
        On Error GoTo ErrorHandler
        Dim nPasses As Integer
        Dim dblFeed As Double

        ' A missing collection, no passes, or a feed flow of zero or less leaves the result at 0
        ' instead of dividing.
        If o Is Nothing Then
            Exit Function
        End If

        nPasses = o.Count
        If nPasses > 0 Then
            dblFeed = o.Item(1).feed_stream.Flow.Value
            If dblFeed > 0 Then
                CalcSystemRecovery = o.Item(nPasses).permeate_stream.Flow.Value / dblFeed
                CalcSystemRecovery = CalcSystemRecovery * 100
            End If
        End If

        Exit Function

ErrorHandler:
        EH.LogError(Err, "modRosaMain:CalcSystemRecovery")
    End Function


    ''' <summary>
    ''' Looks up water type iW by ID and returns 0 when its first description is "0" or "1",
    ''' otherwise 1. A match with no descriptions returns 0.
    ''' </summary>
    Public Function SmallCommSys(ByVal iW As Short) As Short

        On Error GoTo ErrorHandler
        Dim i As Short
        ' The scan is linear and the first matching ID wins.
        For i = 1 To goWaterType.Count
            If goWaterType.Item(i).ID = iW Then
                If goWaterType.Item(i).Descs.Count > 0 Then
                    If goWaterType.Item(i).Descs(1) = "0" Or goWaterType.Item(i).Descs(1) = "1" Then
                        SmallCommSys = 0
                    Else
                        SmallCommSys = 1
                    End If
                End If
                Exit Function
            End If
        Next

ErrorHandler:
        EH.LogError(Err, "modRosaMain:SmallCommSys")
    End Function

    ''' <summary>
    ''' Maps a 1-based list position to an eWater_Type value. Positions 1 and 2 both mean well
    ''' water, and any position outside 1 to 7 returns 0.
    ''' </summary>
    Private Function priConvWatype(ByVal idx As Short) As Short

        Select Case idx
            Case 1, 2 'rosStr.tWatNo, rosStr.tWatHard:
                priConvWatype = eWater_Type.well_water
            Case 3 'rosStr.tWatSoft:
                priConvWatype = eWater_Type.soft_Water
            Case 4 'rosStr.tSWSmall:
                priConvWatype = eWater_Type.Seawater_small_comm_Sys
            Case 5 'rosStr.tSWLarge:
                priConvWatype = eWater_Type.Seawater_large_comm_Sys
            Case 6 'rosStr.tImpaired:
                priConvWatype = eWater_Type.impaired_Water
            Case 7 'rosStr.tIWNFnoAnt:
                priConvWatype = eWater_Type.water_with_more_than_10ppm_of_TOC
        End Select

    End Function

End Module
