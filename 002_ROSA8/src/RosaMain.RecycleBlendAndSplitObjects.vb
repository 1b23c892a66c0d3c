' Builds the split (divergence) and blend (convergence) objects that carry stage recycle, pass
' side streams, permeate blending and permeate splitting through an RO system model. Each routine
' creates a cDivergence or cConvergence, loads its streams through goRosa.GetWaterImpurityDataXML
' with goConfigDB, and gives it an ID one past its collection's count. It then copies the old
' source or target type code and index of a neighbouring stage or pass into the new object and
' points that neighbour at the new object instead, so the chain stays unbroken. New objects are
' added keyed by the string of their ID, and later lookups use integer positions, so the Nth
' object is expected to carry ID N. Errors go to EH.LogError and the routine returns, leaving any
' rewiring already done in place.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.Math
Imports System.String
Imports System.Convert
Imports System.IO

Partial Module RosaMain


    'Create the required flow source/target objects for each stage.
    Private Sub priAssignConcDivInPass(ByRef o As cSystemPass, ByRef oP As cROSAProjItem)
        On Error GoTo ErrorHandler
        Dim i As Short
        Dim dConcFlow As Double
        Dim dConcRatio As Double
        Dim iRecStage() As Short
        Dim iStage As Short
        Dim iDiv As Short
        Dim ds As Short
        Dim oConv As cConvergence
        Dim oDiv As cDivergence
        If Not o Is Nothing Then
            ' iRecStage holds, for each stage by zero-based position, the stage number its recycle
            ' comes from.
            ReDim iRecStage(o.Stages.Count - 1)
            For i = 1 To o.Stages.Count
                ' Values above the stage count are capped at it; with 3 stages, a RecircleFrom of
                ' 5 becomes 3, and 0 stays 0.
                iRecStage(i - 1) = IIf(o.Stages.Item(CStr(i)).RecircleFrom <= o.Stages.Count, o.Stages.Item(CStr(i)).RecircleFrom, o.Stages.Count)
            Next i
            ' iStage is zero-based while the Stages keys run "1" to "n", so the stage being fed is
            ' always keyed iStage + 1.
            For iStage = LBound(iRecStage) To UBound(iRecStage)
                'If the concentrate destination (source) is a convergence we need to create a divergence to split the flow.
                dConcFlow = o.Stages(CStr(iStage + 1)).RecircleStream.Flow.Value
                dConcRatio = o.Stages(CStr(iStage + 1)).RecircleRatio

                ' A pair of objects is built only when there is a source stage and a positive
                ' recycle flow; any other stage is left untouched.
                If iRecStage(iStage) > 0 And dConcFlow > 0 Then
                    oDiv = New cDivergence
                    With oDiv
                        goRosa.GetWaterImpurityDataXML(.feed_stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(.Out1_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(.Out2_Stream, goConfigDB)
                        .ID = o.Divergences.Count + 1
                        ' When the source stage's concentrate does not yet go to a code-400
                        ' object, the new divergence takes over that concentrate. Out1 inherits
                        ' the old destination and carries the concentrate less the recycle flow;
                        ' for example, concentrate 10 and recycle 3 give an Out1 of 7.
                        If o.Stages(CStr(iRecStage(iStage))).Concentrate_destination_type <> 400 Then
                            .Feed_source_type = 202
                            .Feed_source_Idx = o.Stages.Item(CStr(iRecStage(iStage))).ID
                            .feed_stream.Flow.Value = o.Stages.Item(CStr(iRecStage(iStage))).Concentrate_Stream.Flow.Value
                            .Out1_Destination_type = o.Stages.Item(CStr(iRecStage(iStage))).Concentrate_destination_type
                            .Out1_Destination_Idx = o.Stages.Item(CStr(iRecStage(iStage))).Concentrate_Destination_Idx
                            .Out1_Stream.Flow.Value = .feed_stream.Flow.Value - dConcFlow
                            ' The stage's concentrate is repointed at the new divergence only
                            ' after its old destination has been copied into Out1, so the
                            ' downstream link is not lost.
                            o.Stages.Item(CStr(iRecStage(iStage))).Concentrate_Destination_Idx = .ID
                            o.Stages.Item(CStr(iRecStage(iStage))).Concentrate_destination_type = 400
                        Else
                            ' The concentrate already feeds a divergence, so the new one is
                            ' chained after it. The search first looks for a divergence fed
                            ' directly by this stage (code 202) whose Out1 still goes to code 202
                            ' or 121, and takes over that Out1 flow and destination.
                            For iDiv = 1 To o.Divergences.Count
                                If o.Divergences.Item(iDiv).Feed_source_type = 202 And _
                                o.Divergences.Item(iDiv).Feed_source_Idx = o.Stages.Item(CStr(iRecStage(iStage))).ID And _
                                (o.Divergences.Item(iDiv).Out1_Destination_type = 202 Or o.Divergences.Item(iDiv).Out1_Destination_type = 121) Then
                                    .Feed_source_type = 401
                                    .Feed_source_Idx = o.Divergences.Item(iDiv).ID
                                    .feed_stream.Flow.Value = o.Divergences.Item(iDiv).Out1_Stream.Flow.Value
                                    .Out1_Destination_type = o.Divergences.Item(iDiv).Out1_Destination_type
                                    .Out1_Destination_Idx = o.Divergences.Item(iDiv).Out1_Destination_Idx
                                    .Out1_Stream.Flow.Value = .feed_stream.Flow.Value - dConcFlow
                                    o.Divergences.Item(iDiv).Out1_Destination_type = 400
                                    o.Divergences.Item(iDiv).Out1_Destination_Idx = .ID
                                    Exit For
                                Else
                                    ' If the divergence at this position does not match,
                                    ' priFndDivinCurStage follows divergence chains back to the
                                    ' stage instead. The loop keeps running after this branch.
                                    ds = priFndDivinCurStage(o, iRecStage(iStage))
                                    If ds > 0 And ds <= o.Divergences.Count Then
                                        .Feed_source_type = 401
                                        .Feed_source_Idx = o.Divergences.Item(ds).ID
                                        .feed_stream.Flow.Value = o.Divergences.Item(ds).Out1_Stream.Flow.Value
                                        .Out1_Destination_type = o.Divergences.Item(ds).Out1_Destination_type
                                        .Out1_Destination_Idx = o.Divergences.Item(ds).Out1_Destination_Idx
                                        .Out1_Stream.Flow.Value = .feed_stream.Flow.Value - dConcFlow
                                        o.Divergences.Item(ds).Out1_Destination_type = 400
                                        o.Divergences.Item(ds).Out1_Destination_Idx = .ID
                                    End If
                                End If
                            Next iDiv
                        End If
                        'The recycle flow target is not changed.
                        .Out2_Destination_type = 301
                        .Out2_Destination_Idx = 0
                        .Out2_Stream.Flow.Value = dConcFlow
                        ' If the source stage is not the last one and the stage after it was fed
                        ' straight by code 202, that stage's feed now comes from the new
                        ' divergence.
                        If iRecStage(iStage) < o.Stages.Count Then
                            If o.Stages(CStr(iRecStage(iStage) + 1)).Feed_source_type = 202 Then
                                o.Stages(CStr(iRecStage(iStage) + 1)).Feed_source_type = 401
                                o.Stages(CStr(iRecStage(iStage) + 1)).Feed_source_Idx = .ID
                            End If
                        End If
                        'Create a convergence to blend recycle stream back into the stage feed.
                        oConv = New cConvergence
                        ' Both convergence feeds take their temperature from stage 1's feed
                        ' stream.
                        With oConv
                            goRosa.GetWaterImpurityDataXML(.Feed1_Stream, goConfigDB)
                            goRosa.GetWaterImpurityDataXML(.Feed2_Stream, goConfigDB)
                            goRosa.GetWaterImpurityDataXML(.Out_Stream, goConfigDB)
                            .Feed1_Stream.Temperature.Value = o.Stages(CStr(1)).feed_stream.Temperature.Value
                            .Feed2_Stream.Temperature.Value = o.Stages(CStr(1)).feed_stream.Temperature.Value
                            ' The ID is counted before oConv is added near the end of this block,
                            ' so each recycle gets a fresh number.
                            .ID = o.Convergences.Count + 1
                            ' Feed2 is the divergence's Out2, which is the recycle stream.
                            .Feed2_source_Idx = oDiv.ID
                            .Feed2_source_type = 402
                            .Feed2_Stream.Flow.Value = oDiv.Out2_Stream.Flow.Value
                        End With
                        'Find the convergence and set the input object for the next stage.Replace the stage feed in the upstream
                        'stage with the new convergence.
                        If iStage = 0 Then
                            oConv.Feed1_source_Idx = o.Stages(CStr(iStage + 1)).Feed_source_Idx
                            oConv.Feed1_source_type = o.Stages(CStr(iStage + 1)).Feed_source_type
                            oConv.Feed1_Stream.Flow.Value = o.Stages(CStr(iStage + 1)).feed_stream.Flow.Value
                        Else
                            ' For a later stage, the stage with key iStage is the one just
                            ' upstream; for example, iStage = 1 means stage "2" is fed and stage
                            ' "1" is upstream. If that stage's concentrate goes to a divergence,
                            ' the divergence it feeds directly sends its Out1 into the convergence
                            ' instead.
                            If o.Stages(CStr(iStage)).Concentrate_destination_type = 400 Then
                                For iDiv = 1 To o.Divergences.Count
                                    If o.Divergences(iDiv).Feed_source_type = 202 And _
                                    o.Divergences(iDiv).Feed_source_Idx = o.Stages(CStr(iStage)).ID Then
                                        oConv.Feed1_source_Idx = o.Divergences(iDiv).ID
                                        oConv.Feed1_source_type = 401
                                        oConv.Feed1_Stream.Flow.Value = o.Divergences.Item(iDiv).Out1_Stream.Flow.Value
                                        o.Divergences.Item(iDiv).Out1_Destination_type = 300
                                        o.Divergences.Item(iDiv).Out1_Destination_Idx = oConv.ID
                                        Exit For
                                    End If
                                Next iDiv
                            Else
                                ' Otherwise Feed1 inherits the fed stage's current source, and
                                ' whatever sent that feed is repointed at the convergence, either
                                ' the upstream stage itself (code 202) or the divergence found by
                                ' priFndDivinCurStage (code 401).
                                oConv.Feed1_source_Idx = o.Stages(CStr(iStage + 1)).Feed_source_Idx
                                oConv.Feed1_source_type = o.Stages(CStr(iStage + 1)).Feed_source_type
                                oConv.Feed1_Stream.Flow.Value = o.Stages(CStr(iStage + 1)).feed_stream.Flow.Value
                                If o.Stages.Item(CStr(iStage + 1)).Feed_source_type = 202 Then
                                    o.Stages.Item(CStr(iStage)).Concentrate_destination_type = 300
                                    o.Stages.Item(CStr(iStage)).Concentrate_Destination_Idx = oConv.ID
                                ElseIf o.Stages.Item(CStr(iStage + 1)).Feed_source_type = 401 Then
                                    ds = priFndDivinCurStage(o, iStage)
                                    If ds > 0 And ds <= o.Divergences.Count Then
                                        o.Divergences(ds).Out1_Destination_type = 300
                                        o.Divergences(ds).Out1_Destination_Idx = oConv.ID
                                    End If
                                End If
                            End If
                        End If
                        ' CalOutput must run after both feed flows are set and before Out_Stream
                        ' is read below; its argument only names the caller.
                        oConv.CalOutput("modRosaMain:priAssignConcDivInPass")
                        ' The convergence output replaces the fed stage's feed, so the stage now
                        ' draws the blended flow that CalOutput produced.
                        oConv.Out_Destination_Idx = o.Stages.Item(CStr(iStage + 1)).ID
                        oConv.Out_Destination_type = 200
                        o.Stages.Item(CStr(iStage + 1)).Feed_source_Idx = oConv.ID
                        o.Stages.Item(CStr(iStage + 1)).Feed_source_type = 302
                        o.Stages.Item(CStr(iStage + 1)).feed_stream.Flow.Value = oConv.Out_Stream.Flow.Value
                        ' This closes the loop: the recycle leg of the divergence now points at
                        ' the convergence that feeds it back in.
                        oDiv.Out2_Destination_Idx = oConv.ID
                        o.Convergences.Add(oConv, CStr(oConv.ID))
                        o.Divergences.Add(oDiv, CStr(oDiv.ID))
                    End With
                End If
            Next iStage
        End If
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignConcDivInPass")
    End Sub

    ''' <summary>
    ''' Returns the position of a divergence whose Out1 goes to code 202 or 121 and whose chain of
    ''' feed sources starts at stage idxStage. It returns 0 when none matches or on error, because a
    ''' Function that reaches its end without a Return yields its default value.
    ''' </summary>
    Private Function priFndDivinCurStage(ByRef o As cSystemPass, ByVal idxStage As Short) As Short
        ' Find the correct divergence used to feed a convergence in the current stage
        On Error GoTo ErrorHandler
        Dim [iN] As Short
        Dim iSource As Short
        Dim iCur As Short
        Dim iC As Short

        For [iN] = 1 To o.Divergences.Count
            If o.Divergences([iN]).Out1_Destination_type = 202 Or o.Divergences([iN]).Out1_Destination_type = 121 Then
                iC = 0
                iSource = 0
                ' Step back the division
                iCur = [iN]
                ' Each step reads the feed source of the divergence at position iCur and moves to
                ' that source's index, until the source code is 202. For example, divergence 3 fed
                ' by divergence 1 (code 401), which is fed by stage 2 (code 202), ends with iCur =
                ' 2.
                Do While iSource <> 202
                    iSource = o.Divergences(iCur).Feed_source_type
                    iCur = o.Divergences(iCur).Feed_source_Idx
                    iC = iC + 1
                    ' The 50-step cap ends chains that loop back on themselves; iCur then holds
                    ' the last index reached.
                    If iC > 50 Then
                        Exit Do
                    End If
                Loop
                ' The value compared is the index found at the start of the chain, which is the
                ' feeding stage's ID.
                If iCur = idxStage Then
                    Return [iN]
                End If
            End If
        Next [iN]
        Exit Function
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priFndDivinCurStage")
    End Function

    'Add flow objects for system recycle.
    Private Sub priAssignSysRecircleObjects(ByRef o As cROSAProjItem)
        On Error GoTo ErrorHandler
        Dim dSideStreamFlow As Double
        Dim dRecRatio As Double
        Dim i As Short
        Dim iP1 As Short
        Dim iP2 As Short
        Dim iIdxP1 As Short
        Dim iIdxP2 As Short
        Dim iDestType As Short
        Dim iCurType As Short
        Dim iDiv As Short
        Dim ds As Short
        Dim oDiv As cDivergence
        Dim oConv As cConvergence
        If Not o Is Nothing Then
            ' Each pass with a positive SideStream gets one divergence on a concentrate and one
            ' convergence on a feed.
            For i = 1 To o.RO_System.Passes.Count
                'Determine the range of passes affected by this recycle.
                iP1 = 0
                dSideStreamFlow = o.RO_System.Passes(i).SideStream
                dRecRatio = o.RO_System.Passes(i).Conc_Ratio
                iDestType = 212
                iCurType = 211
                ' iIdxP1 is the pass whose concentrate is split, and iP1 is the pass whose feed
                ' receives the side stream. Option 1 uses the same pass. Option 2 takes the last
                ' pass's concentrate to pass 1. Options 0 and 3 take the next pass's concentrate,
                ' or the pass's own concentrate if it is last; with 3 passes and i = 2, that gives
                ' iIdxP1 = 3 and iP1 = 2. Any other option leaves iP1 at 0 and nothing is built.
                Select Case o.RO_System.Passes(i).RecircOption
                    Case 1
                        iP1 = i
                        iIdxP1 = i
                    Case 2
                        iP1 = 1
                        iIdxP1 = o.RO_System.Passes.Count
                    Case 0, 3
                        If i < o.RO_System.Passes.Count Then
                            iIdxP1 = i + 1
                        Else
                            iIdxP1 = i
                        End If
                        iP1 = i
                End Select
                'Create the min divergece object.
                If dSideStreamFlow > 0 And iP1 > 0 Then
                    oDiv = New cDivergence
                    With oDiv
                        goRosa.GetWaterImpurityDataXML(.feed_stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(.Out1_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(.Out2_Stream, goConfigDB)
                        .ID = o.RO_System.Divergences.Count + 1
                        .Feed_source_type = 121
                        .Feed_source_Idx = o.RO_System.Passes.Item(iIdxP1).ID
                        ' The concentrate is split into the side stream (Out1) and the remainder
                        ' (Out2); for example, concentrate 20 and side stream 5 give an Out2 of
                        ' 15.
                        .feed_stream.Flow.Value = o.RO_System.Passes.Item(iIdxP1).Concentrate_Stream.Flow.Value
                        .Out1_Destination_type = 301
                        .Out1_Destination_Idx = 0
                        .Out1_Stream.Flow.Value = dSideStreamFlow
                        .Out2_Stream.Flow.Value = .feed_stream.Flow.Value - dSideStreamFlow
                        ' With several passes, a convergence that was taking this pass's
                        ' concentrate directly (Feed2 code 121) is repointed to the divergence's
                        ' Out2 and recalculated with the reduced flow. With a single pass, Out2
                        ' gets code 102 instead.
                        If o.RO_System.Passes.Count > 1 Then
                            .Out2_Destination_type = 301
                            'Modify the intended destination object.
                            For iDiv = 1 To o.RO_System.Convergences.Count
                                If o.RO_System.Convergences(iDiv).Feed2_source_type = 121 And _
                                o.RO_System.Convergences.Item(iDiv).Feed2_source_Idx = o.RO_System.Passes(iIdxP1).ID Then
                                    o.RO_System.Convergences.Item(iDiv).Feed2_source_type = 402
                                    o.RO_System.Convergences.Item(iDiv).Feed2_source_Idx = .ID
                                    o.RO_System.Convergences.Item(iDiv).Feed2_Stream.Flow.Value = .Out2_Stream.Flow.Value
                                    .Out2_Destination_Idx = o.RO_System.Convergences.Item(iDiv).ID
                                    o.RO_System.Convergences.Item(iDiv).CalOutput("modRosaMain:priAssignSysRecircleObjects")
                                    Exit For
                                End If
                            Next iDiv
                        Else
                            .Out2_Destination_type = 102
                        End If
                        oConv = New cConvergence
                        With oConv
                            goRosa.GetWaterImpurityDataXML(.Feed1_Stream, goConfigDB)
                            goRosa.GetWaterImpurityDataXML(.Feed2_Stream, goConfigDB)
                            goRosa.GetWaterImpurityDataXML(.Out_Stream, goConfigDB)
                            .ID = o.RO_System.Convergences.Count + 1
                            .Feed2_source_Idx = oDiv.ID
                            .Feed2_source_type = 401
                            .Feed2_Stream.Flow.Value = oDiv.Out1_Stream.Flow.Value
                            ' Feed1 copies pass iP1's existing feed pointer and flow before the
                            ' lines after this block repoint that pass at the convergence.
                            ' Reversing the order would make the convergence list itself as its
                            ' own source.
                            .Feed1_source_Idx = o.RO_System.Passes.Item(iP1).Feed_source_Idx
                            .Feed1_source_type = o.RO_System.Passes.Item(iP1).Feed_source_type
                            .Feed1_Stream.Flow.Value = o.RO_System.Passes.Item(iP1).feed_stream.Flow.Value
                            .CalOutput("modRosaMain:proAssignSysRecircleObjects")
                            .Out_Destination_Idx = o.RO_System.Passes.Item(iP1).ID
                            .Out_Destination_type = 211
                        End With
                        ' Pass iP1 is now fed by the convergence, and pass iIdxP1's concentrate
                        ' now goes to the divergence.
                        o.RO_System.Passes.Item(iP1).Feed_source_Idx = oConv.ID
                        o.RO_System.Passes.Item(iP1).Feed_source_type = 302
                        o.RO_System.Passes.Item(iIdxP1).Concentrate_Target_Idx = oDiv.ID
                        o.RO_System.Passes.Item(iIdxP1).Concentrate_Target_type = 400
                        ' Out1's index can only be filled in here, once the convergence ID is
                        ' known.
                        oDiv.Out1_Destination_Idx = oConv.ID
                        o.RO_System.Convergences.Add(oConv, CStr(oConv.ID))
                        o.RO_System.Divergences.Add(oDiv, CStr(oDiv.ID))
                    End With
                End If
            Next
        End If
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignSysRecircleObjects")
    End Sub

    ''' <summary>
    ''' Diverts BlendPermeateFlow from an upstream flow through a divergence and blends it with the
    ''' last pass's permeate in a convergence.
    ''' </summary>
    Private Sub priAssignSysBlendObjects(ByRef o As cROSAProjItem)
        On Error GoTo ErrorHandler
        Dim dPermFlow As Double
        Dim dBlend As Double
        Dim iP As Short
        Dim iSrc As Short
        Dim iLastPass As Short
        Dim iSrcType As Short
        Dim oP As cSystemPass
        Dim oConv As cConvergence
        Dim oFeedConv As cConvergence
        Dim oDiv As cDivergence

        If Not o Is Nothing Then
            If o.RO_System.bBlendPermeate Then
                dBlend = o.RO_System.BlendPermeateFlow.Value
                iLastPass = o.RO_System.Passes.Count
                ' With one pass the source is the system feed (code 212, index 1); with two passes
                ' it is the permeate of pass 1 (code 111). More passes raise error 1010, which the
                ' handler logs, and nothing is built.
                Select Case iLastPass
                    Case 1
                        iSrcType = 212
                        iSrc = 1
                        dPermFlow = o.RO_System.feed_stream.Flow.Value
                    Case 2
                        iSrcType = 111
                        iSrc = o.RO_System.Passes(iLastPass - 1).ID
                        dPermFlow = o.RO_System.Passes(iLastPass - 1).permeate_stream.Flow.Value
                    Case Else
                        Err.Raise(1010, "ROSAMain:priAssignSysBlendObjects", "Blend not defined for " & CStr(iLastPass) & " passes.")
                End Select
                ' A blend flow of zero or less leaves the system unchanged.
                If dBlend > 0 Then
                    oDiv = New cDivergence
                    With oDiv
                        goRosa.GetWaterImpurityDataXML(.feed_stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(.Out1_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(.Out2_Stream, goConfigDB)
                        .ID = o.RO_System.Divergences.Count + 1
                        ' Unlike the other routines, this one adds the divergence as soon as its
                        ' ID is set, so the error raised below leaves it in the collection.
                        o.RO_System.Divergences.Add(oDiv, CStr(oDiv.ID))
                        .Feed_source_type = iSrcType
                        .Feed_source_Idx = iSrc
                        ' The divergence takes the whole source flow, and Out2 carries the blend
                        ' amount.
                        .feed_stream.Flow.Value = dPermFlow
                        .Out2_Destination_type = 300
                        .Out2_Destination_Idx = 0
                        .Out2_Stream.Flow.Value = dBlend
                        .Out1_Destination_Idx = o.RO_System.Passes(iLastPass).ID
                        .Out1_Destination_type = 211
                        ' Whatever fed the last pass is redirected to the divergence, depending on
                        ' its current code. Code 212 repoints the pass feed, and code 302 repoints
                        ' Feed1 of its feeding convergence, looked up by position with that index.
                        ' Code 111 repoints both the upstream pass's permeate target and the last
                        ' pass's feed. Any other code raises error 1011.
                        Select Case o.RO_System.Passes(iLastPass).Feed_source_type
                            Case 212
                                o.RO_System.Passes(iLastPass).Feed_source_type = 401
                                o.RO_System.Passes(iLastPass).Feed_source_Idx = oDiv.ID
                            Case 302
                                oFeedConv = o.RO_System.Convergences(o.RO_System.Passes(iLastPass).Feed_source_Idx)
                                oFeedConv.Feed1_source_type = 401
                                oFeedConv.Feed1_source_Idx = oDiv.ID
                            Case 111
                                oP = o.RO_System.Passes(o.RO_System.Passes(iLastPass).Feed_source_Idx)
                                oP.Permeate_Target_Type = 400
                                oP.Permeate_Target_Idx = oDiv.ID
                                oP = o.RO_System.Passes(iLastPass)
                                oP.Feed_source_type = 401
                                oP.Feed_source_Idx = oDiv.ID
                            Case Else
                                Err.Raise(1011, "ROSAMain:priAssignSysBlendObjects", "Invalid pass " & CStr(iLastPass) & " feed source type")
                        End Select
                        ' The convergence blends the diverted flow (Feed1) with the last pass's
                        ' permeate (Feed2) and sends its output to code 101, index 1.
                        oConv = New cConvergence
                        With oConv
                            goRosa.GetWaterImpurityDataXML(.Feed1_Stream, goConfigDB)
                            goRosa.GetWaterImpurityDataXML(.Feed2_Stream, goConfigDB)
                            goRosa.GetWaterImpurityDataXML(.Out_Stream, goConfigDB)
                            .ID = o.RO_System.Convergences.Count + 1
                            o.RO_System.Convergences.Add(oConv, CStr(oConv.ID))
                            .Feed1_source_Idx = oDiv.ID
                            .Feed1_source_type = 402
                            oDiv.Out2_Destination_Idx = .ID
                            .Feed2_source_Idx = o.RO_System.Passes.Item(iLastPass).ID
                            .Feed2_source_type = 111
                            .Feed2_Stream.Flow.Value = o.RO_System.Passes.Item(iLastPass).permeate_stream.Flow.Value
                            .Out_Destination_Idx = 1
                            .Out_Destination_type = 101
                        End With
                        ' The last pass's permeate now goes into the blend convergence rather than
                        ' out directly.
                        o.RO_System.Passes(iLastPass).Permeate_Target_Type = 301
                        o.RO_System.Passes(iLastPass).Permeate_Target_Idx = oConv.ID
                    End With
                End If
            End If
        End If
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignSysBlendObjects")
    End Sub

    ''' <summary>
    ''' Joins pass 1's permeate split flow (Feed1, code 127) with pass 2's permeate (Feed2, code
    ''' 111) in one convergence. At least two passes are needed; otherwise Item(2) raises an error
    ''' that the handler logs.
    ''' </summary>
    Private Sub priAssignPermSplitObjects(ByRef o As cROSAProjItem)
        On Error GoTo ErrorHandler
        Dim iSrcType As Short
        ' As New creates the convergence at declaration; o is not checked for Nothing, so a
        ' missing project raises an error that is then logged.
        Dim oConv As New cConvergence
        With oConv
            goRosa.GetWaterImpurityDataXML(.Feed1_Stream, goConfigDB)
            goRosa.GetWaterImpurityDataXML(.Feed2_Stream, goConfigDB)
            goRosa.GetWaterImpurityDataXML(.Out_Stream, goConfigDB)
            .ID = o.RO_System.Convergences.Count + 1
            ' Pass 1 records the convergence ID in Permeate_Split_Idx before the convergence is
            ' added.
            o.RO_System.Passes.Item(1).Permeate_Split_Idx = oConv.ID
            o.RO_System.Convergences.Add(oConv, CStr(oConv.ID))
            .Feed1_source_Idx = 1
            .Feed1_source_type = 127
            .Out_Destination_Idx = 101
            .Feed1_Stream.Flow.Value = o.RO_System.Passes.Item(1).PermeateSplitFlow.Value
            .Feed2_source_Idx = o.RO_System.Passes.Item(2).ID
            .Feed2_source_type = 111
            .Feed2_Stream.Flow.Value = o.RO_System.Passes.Item(2).permeate_stream.Flow.Value
            ' This later assignment is the one that holds, so the output index ends as 1.
            .Out_Destination_Idx = 1
            .Out_Destination_type = 101
        End With
        ' Pass 2's permeate is pointed at the convergence, so it reaches the output only through
        ' the blend.
        o.RO_System.Passes.Item(2).Permeate_Target_Type = 301
        o.RO_System.Passes.Item(2).Permeate_Target_Idx = oConv.ID
        Exit Sub
ErrorHandler:
        EH.LogError(Err, "modRosaMain:priAssignPermSplitObjects")
    End Sub

End Module
