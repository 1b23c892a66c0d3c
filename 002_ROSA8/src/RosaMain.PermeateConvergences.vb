Imports System.Text.Encoding
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices

Partial Module RosaMain

    ''' <summary>
    ''' Needs at least two passes. It always adds a convergence that joins the pass 1 split
    ''' permeate (type 127, index 1) with the pass 2 permeate. When pass 1 has a positive
    ''' SideStream, it also splits the last pass concentrate with a divergence. Out1 of that
    ''' divergence is recycled through a new convergence placed ahead of pass 1's feed.
    ''' </summary>
    Private Sub priAssignPermSplitAndRecycleObjects(ByRef o As cROSAProjItem)

        'Purpose: Adds Convergence Object and Divergence object to model permeate split and
        '   split permeate recycle (or attached train recycle)

        On Error GoTo modError

        Dim i As Short
        Dim NumPasses As Short
        Dim ConvToAssign As Short
        Dim ConcOrPerm As Short
        Dim PermeateSplitFlow As Double
        Dim dv As cDivergence
        Dim dvID As Short
        Dim cv As Short

        Dim c As New cConvergence

        goRosa.GetWaterImpurityDataXML(c.Feed1_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(c.Feed2_Stream, goConfigDB)
        goRosa.GetWaterImpurityDataXML(c.Out_Stream, goConfigDB)

        ' IDs come from Count + 1 and also serve as collection keys, so they stay unique only
        ' while the existing IDs run 1..Count.
        c.ID = o.RO_System.Convergences.Count + 1

        o.RO_System.Passes.Item(1).Permeate_Split_Idx = c.ID
        o.RO_System.Convergences.Add(c, CStr(c.ID))

        c.Feed1_source_Idx = 1
        c.Feed1_source_type = 127
        c.Out_Destination_Idx = 101
        '10/28/02 Since this convergence is just used as a divergence, it's flow is orginally 0, and will be assigned later.
        c.Feed1_Stream.Flow.Value = o.RO_System.Passes(1).PermeateSplitFlow.Value

        c.Feed2_source_Idx = o.RO_System.Passes.Item(2).ID
        c.Feed2_source_type = 111
        c.Feed2_Stream.Flow.Value = o.RO_System.Passes.Item(2).permeate_stream.Flow.Value
        c.Out_Destination_Idx = 1
        c.Out_Destination_type = 101

        o.RO_System.Passes.Item(2).Permeate_Target_Type = 301
        o.RO_System.Passes.Item(2).Permeate_Target_Idx = c.ID

        i = 0
        PermeateSplitFlow = o.RO_System.Passes.Item(1).SideStream

        Dim CR As Double = o.RO_System.Passes.Item(1).Conc_Ratio
        ConcOrPerm = 212
        ConvToAssign = 211
        i = 1
        NumPasses = o.RO_System.Passes.Count

        ' i was just set to 1, so only a positive SideStream on pass 1 adds the divergence and
        ' the recycle convergence.
        If PermeateSplitFlow > 0 And i > 0 Then
            dv = New cDivergence

            goRosa.GetWaterImpurityDataXML(dv.feed_stream, goConfigDB)
            goRosa.GetWaterImpurityDataXML(dv.Out1_Stream, goConfigDB)
            goRosa.GetWaterImpurityDataXML(dv.Out2_Stream, goConfigDB)

            dvID = o.RO_System.Divergences.Count
            dv.ID = dvID + 1

            dv.Feed_source_type = 121
            dv.Feed_source_Idx = o.RO_System.Passes.Item(NumPasses).ID

            ' The divergence splits the concentrate of the last pass (Passes.Count), not of
            ' pass 1.
            dv.feed_stream.Flow.Value = o.RO_System.Passes.Item(NumPasses).Concentrate_Stream.Flow.Value

            dv.Out1_Destination_type = 301
            dv.Out1_Destination_Idx = 0
            dv.Out1_Stream.Flow.Value = PermeateSplitFlow
            ' Out2 is the divergence feed less the recycled part. For example, a last pass
            ' concentrate of 100 with SideStream 30 gives Out1 = 30 back to pass 1 and Out2 =
            ' 70. Nothing here bounds SideStream, so a value above the concentrate flow gives
            ' a negative Out2.
            dv.Out2_Stream.Flow.Value = dv.feed_stream.Flow.Value - PermeateSplitFlow

            If o.RO_System.Passes.Count > 1 Then
                ' Any convergence that took the last pass concentrate directly as Feed2 is
                ' rewired below to take only Out2. Exit For rewires the first match only. With
                ' no match, Out2_Destination_Idx keeps its default.
                dv.Out2_Destination_type = 301

                'Look at whether their is a current feed from the previous pass to feed into another pass
                For cv = 1 To o.RO_System.Convergences.Count
                    'If there is one: find convergence to connect to
                    If o.RO_System.Convergences.Item(cv).Feed2_source_type = 121 And o.RO_System.Convergences.Item(cv).Feed2_source_Idx = o.RO_System.Passes.Item(NumPasses).ID Then
                        'Change it to a divergence
                        o.RO_System.Convergences.Item(cv).Feed2_source_type = 402
                        o.RO_System.Convergences.Item(cv).Feed2_source_Idx = dv.ID
                        o.RO_System.Convergences.Item(cv).Feed2_Stream.Flow.Value = dv.Out2_Stream.Flow.Value
                        dv.Out2_Destination_Idx = o.RO_System.Convergences.Item(cv).ID
                        o.RO_System.Convergences.Item(cv).CalOutput("modRosaMain:priAssignSysRecircleObjects")
                        Exit For
                    End If
                Next cv
            Else
                dv.Out2_Destination_type = 102
            End If
            c = New cConvergence

            goRosa.GetWaterImpurityDataXML(c.Feed1_Stream, goConfigDB)
            goRosa.GetWaterImpurityDataXML(c.Feed2_Stream, goConfigDB)
            goRosa.GetWaterImpurityDataXML(c.Out_Stream, goConfigDB)

            c.ID = o.RO_System.Convergences.Count + 1

            c.Feed2_source_Idx = dv.ID 'Recirc water from divergence
            c.Feed2_source_type = 401
            c.Feed2_Stream.Flow.Value = dv.Out1_Stream.Flow.Value

            c.Feed1_source_Idx = o.RO_System.Passes.Item(i).Feed_source_Idx
            '1/19/05 assign feed_source_type
            c.Feed1_source_type = o.RO_System.Passes.Item(i).Feed_source_type
            '11/14/02 Change Convergence flow to Pass Feed Flow which is calculated.
            c.Feed1_Stream.Flow.Value = o.RO_System.Passes.Item(i).feed_stream.Flow.Value

            c.CalOutput("modRosaMain:priAssignPermSplitAndRecycleObjects")

            c.Out_Destination_Idx = o.RO_System.Passes.Item(i).ID
            '11/14/02 assign covergence destination_type
            c.Out_Destination_type = 211

            'this line is unclear, the convergence id must be the pass destination for conv going to pass feed 1
            'but the divergence is a combined stream also going to the same feed
            o.RO_System.Passes.Item(i).Feed_source_Idx = c.ID

            o.RO_System.Passes.Item(i).Feed_source_type = 302

            o.RO_System.Passes.Item(NumPasses).Concentrate_Target_Idx = dv.ID
            o.RO_System.Passes.Item(NumPasses).Concentrate_Target_type = 400
            ' Set only now because c.ID was not yet known when Out1 was first given index 0.
            dv.Out1_Destination_Idx = c.ID

            o.RO_System.Convergences.Add(c, CStr(c.ID))
            o.RO_System.Divergences.Add(dv, CStr(dv.ID))

        End If

        Exit Sub

modError:
        ' Errors are logged and the routine returns normally. The caller is not told, and
        ' objects added before the failure stay in place.
        EH.LogError(Err, "priAssignPermSplitAndRecycleObjects")

    End Sub

    ''' <summary>
    ''' Must be called for stages 1..NumStage in ascending order. Each call reads stage i - 1
    ''' and the convergence at position i - 1, which the call for the previous stage created.
    ''' Convergences are read by position, and c.ID = i keeps ID and position equal.
    ''' </summary>
    Private Sub priAssignPermConvInPass(ByRef o As cSystemPass, ByVal i As Short, ByVal NumStage As Short, ByRef oP As cROSAProjItem)

        '------------------------------------------------------------------------------
        'Purpose: Add permeate convergence and other permeate related objects for a stage
        ' within a pass.  If the permeate from a stage is sent to a convergence then we
        ' must add a convergence to all stages.  If the last stage permeate is sent to
        ' the system permeate, then that convergence is replaced.  If none of the perm
        ' water is sent to a convergence as in the case of a NF unit, then the code takes
        ' the value from the permeate property which corresponds to the last stage.
        '-------
        'PermDestination (Onj):
        '       1)  If the permeate from the last stage goes to the system product then
        '           simply set that stage perm destIdx = "0" and PermDestType = idxSysPerm
        '           and that's it.
        '       2)  If the permeate goes to a convergence we must create a convergence object:
        '           a) Create a convergence object = cv
        '           b) Set the destination type of the convergence = idxSysPerm
        '           c) Set the Destination Idx of the convergence = "0" to simulate the
        '             permeate from the train.
        '           d) set cv.PermDestIdx to the destination of the pass perm stream which
        '           e) Set the PermDestType of the stage = idxConvergence
        '           f) Set the PermDestIdx of the stage = cv.ID to remember which convergence
        '           to get the Idx.
        'ConcDestination:
        '           a) Set destination idx of the last/current stage concentrate stream
        '            back to the pass object ("0")
        '-------------------
        'ID    The ID of stage
        'PermDestIdx    ID Number of Convergence who receives permeate from that stage,
        'PermDestType   "PermSplit, Booster, Perm Recircle etc"
        'Target class : Convergence (stage only)
        'Target property : permeate_stream
        '------------------------------------------------------------------------------

        'Target property : OutStream
        On Error GoTo modError

        Dim c As cConvergence

        '11/15/02 Add last conv to attach to the last todal stage
        If i = 1 Or i = NumStage Then

            If i = 1 Then
                o.Stages.Item(CStr(i)).Feed_source_Idx = o.Feed_source_Idx
                o.Stages.Item(CStr(i)).Feed_source_type = 211

                o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 0
                o.Stages.Item(CStr(i)).permeate_destination_type = 201
                o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = 0
                o.Stages.Item(CStr(i)).Concentrate_destination_type = 202
            End If

            If i = NumStage And NumStage > 1 Then
                o.Stages.Item(CStr(i)).Feed_source_Idx = o.Stages.Item(CStr(i - 1)).ID
                o.Stages.Item(CStr(i)).Feed_source_type = 202

                o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 0
                o.Stages.Item(CStr(i)).permeate_destination_type = 201

                o.Stages.Item(CStr(i)).Concentrate_destination_type = 121
                o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = 0

                ' The previous stage's concentrate is redirected from the pass to this stage's
                ' feed.
                o.Stages.Item(CStr(i - 1)).Concentrate_Destination_Idx = o.Stages.Item(CStr(i)).ID
                o.Stages.Item(CStr(i - 1)).Concentrate_destination_type = 200

            ElseIf i = NumStage Then
                ' Reached only when NumStage = 1. The single stage, already wired as stage 1
                ' above, sends permeate (111) and concentrate (121) straight to the pass
                ' outputs, and no convergence is made.
                o.Stages.Item(CStr(i)).permeate_destination_type = 111
                o.Stages.Item(CStr(i)).Concentrate_destination_type = 121

            End If
        Else
            o.Stages.Item(CStr(i)).Feed_source_Idx = o.Stages.Item(CStr(i - 1)).ID
            o.Stages.Item(CStr(i)).Feed_source_type = 202

            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 0
            o.Stages.Item(CStr(i)).permeate_destination_type = 201
            o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = 0
            o.Stages.Item(CStr(i)).Concentrate_destination_type = 200

            o.Stages.Item(CStr(i - 1)).Concentrate_Destination_Idx = o.Stages.Item(CStr(i)).ID
            o.Stages.Item(CStr(i - 1)).Concentrate_destination_type = 200

        End If

        'create a convergence and attach it to the permeate of the stage
        If NumStage > 1 Then
            ' Permeates are collected in a chain of NumStage - 1 convergences. Convergence 1
            ' takes stages 1 and 2, and each later convergence k takes convergence k - 1 plus
            ' stage k + 1. Only the last one feeds the pass permeate (111). With 3 stages:
            ' conv1 = stage1 + stage2, conv2 = conv1 + stage3.
            If i < NumStage Then
                c = New cConvergence

                goRosa.GetWaterImpurityDataXML(c.Feed1_Stream, goConfigDB)
                goRosa.GetWaterImpurityDataXML(c.Feed2_Stream, goConfigDB)
                goRosa.GetWaterImpurityDataXML(c.Out_Stream, goConfigDB)

                c.ID = i
                c.Feed1_source_type = 201

                'Add current stage permeate of the pass to convergence
                c.Feed1_source_Idx = o.Stages.Item(CStr(i)).ID
                c.Feed1_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                c.Feed2_source_type = 201
                ' Feed2 is a placeholder; the call for stage i + 1 fills it with that stage's
                ' permeate.
                c.Feed2_source_Idx = 0
                c.Out_Destination_Idx = 0
                ' Every new convergence first points at the pass permeate. The next call
                ' redirects it to the following convergence, so only the last one keeps this.
                c.Out_Destination_type = 111
                'Added 12/21/04
                o.Stages.Item(CStr(i)).Permeate_Destination_Idx = c.ID
                o.Stages.Item(CStr(i)).permeate_destination_type = 300

                ' From stage 2 on, Feed1 switches from this stage's permeate to the previous
                ' convergence's output. This stage's permeate goes to that convergence's Feed2
                ' instead.
                If i > 1 Then
                    'Add previous convergence out from front stage of pass to current compare convergence,
                    '   this is to pass improved water from the front to the back.

                    c.Feed1_source_type = 302
                    c.Feed1_source_Idx = o.Convergences.Item(i - 1).ID
                    c.Feed1_Stream.Flow.Value = o.Convergences.Item(i - 1).Out_Stream.Flow.Value
                    o.Convergences.Item(i - 1).Out_Destination_Idx = c.ID
                    o.Convergences.Item(i - 1).Out_Destination_type = 300

                    o.Convergences.Item(i - 1).Feed2_source_Idx = o.Stages.Item(CStr(i)).ID
                    o.Convergences.Item(i - 1).Feed2_source_type = 201
                    o.Convergences.Item(i - 1).Feed2_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                    o.Convergences.Item(i - 1).CalOutput("modRosaMain:proAssignPermConvInPass")
                    'Reset destinaitons for the stages feeding the convergences
                    o.Stages.Item(CStr(i)).Feed_source_Idx = o.Stages.Item(CStr(i - 1)).ID
                    o.Stages.Item(CStr(i)).Permeate_Destination_Idx = o.Convergences.Item(i - 1).ID
                    o.Stages.Item(CStr(i)).permeate_destination_type = 301

                End If
                o.Convergences.Add(c, "")
            Else
                ' The last stage of a multi-stage pass creates no convergence. It closes the
                ' chain by feeding convergence i - 1 and sending that output to the pass
                ' permeate.
                o.Convergences.Item(i - 1).Out_Destination_type = 111
                o.Convergences.Item(i - 1).Out_Destination_Idx = 0
                o.Convergences.Item(i - 1).Feed2_source_Idx = o.Stages.Item(CStr(i)).ID
                o.Convergences.Item(i - 1).Feed2_source_type = 201
                o.Convergences.Item(i - 1).Feed2_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                o.Convergences.Item(i - 1).CalOutput("modRosaMain:proAssignPermConvInPass")
                o.Stages.Item(CStr(i)).Permeate_Destination_Idx = o.Convergences.Item(i - 1).ID
                o.Stages.Item(CStr(i)).permeate_destination_type = 301
            End If
        End If

        Exit Sub

modError:
        EH.LogError(Err, "modRosaMain:priAssignPermConvInPass")

    End Sub

    '******************************************************************************
    '  proAssignAdditPermConvInPass - Adds Permeate Convergence to pass input object
    '     Also assigns convergence Output Destination streams
    '     Also Assign convergence inlet Stream properties
    '     Also assigns inlet stream properties of stages.
    '      last updated 2/12/07
    '******************************************************************************
    Private Sub priAssignPermConvInPassForSplitStream(ByRef o As cSystemPass, ByVal i As Short, ByVal NumStage As Short, ByRef oP As cROSAProjItem)

        '------------------------------------------------------------------------------
        'Purpose: Add permeate convergence and other permeate related objects for a stage
        ' within a pass, the permeate must attach at the end of the front stage and go
        ' to permeate.  This is needed to correctly track the TDS of the pass permeate
        ' returning back to the beginning of the train for the brine return
        '-------
        'PermDestination:
        '       1)  Simply set that stage perm destIdx = "0" and PermDestType = idxSysPerm
        '       2)  If the permeate goes to a convergence we must create a convergence object:
        '           a) Create a convergence object = cv
        '           b) Set the destination type of the convergence = idxFeed1.
        '           c) Set the stg.PermDestType of the current stage = idxConvergence
        '           d) Set the stg.PermDestIdx of the current stage = CvID
        'ConcDestination:
        '           a) Set destination idx of the last/current stage concentrate stream
        '            back to the pass object ("0") and type idxConentrate (Concentrate)
        '-------------------
        'ID    The ID of stage
        'PermDestIdx    ID Number of Convergence who receives permeate from that stage,
        'PermDestType   "PermSplit, Booster, Perm Recircle etc"
        'Target class : Convergence (stage only)
        'Target property : permeate_stream
        '------------------------------------------------------------------------------

        'Target property : OutStream
        On Error GoTo modError

        'Purpose: Add permeate convergence and other permeate related objects for a stage
        '   within a pass, the permeate attaches to convergence and the conc goes to divergence.
        'Calls: cConvergnece.new
        'Called by: proAssignPumpObjToRO

        '06/13/08 when pass flow is 0, no convergence or divergence is created in this sub.  they are created in
        'priAssignFinalObjectsToRO

        'Start modRosaMain:proAssignPermConvInPass
        Dim c As cConvergence

        '11/15/02 Add last conv to attach to the last total stage
        If o.PassNum = 1 And i = 1 Then
            ' Only passes 1 and 2 wire stage 1; for any other PassNum, stage 1 is left as it
            ' was. In pass 1, stage 1 permeate goes to type 127, index 1. That is the same
            ' pair priAssignPermSplitAndRecycleObjects uses as the split convergence's Feed1
            ' source, so this permeate stays out of the pass's convergence chain.
            o.Stages.Item(CStr(i)).Feed_source_Idx = o.Feed_source_Idx
            o.Stages.Item(CStr(i)).Feed_source_type = 211

            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 1
            o.Stages.Item(CStr(i)).permeate_destination_type = 127
            o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = 1
            o.Stages.Item(CStr(i)).Concentrate_destination_type = 202
        End If


        If o.PassNum = 2 And i = 1 Then
            'Set stage 1 feed and destination
            o.Stages.Item(CStr(i)).Feed_source_Idx = o.Feed_source_Idx
            o.Stages.Item(CStr(i)).Feed_source_type = 211

            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 1
            o.Stages.Item(CStr(i)).permeate_destination_type = 111
            o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = 1
            o.Stages.Item(CStr(i)).Concentrate_destination_type = 121
            If NumStage > 1 Then
                ' With more than one stage, stage 1 concentrate feeds stage 2 (202) instead of
                ' leaving the pass (121).
                o.Stages.Item(CStr(i)).Concentrate_destination_type = 202
            End If
        End If

        If i > 1 And i = NumStage Then
            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 0
            o.Stages.Item(CStr(i)).permeate_destination_type = 111
            o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = 0
            o.Stages.Item(CStr(i)).Concentrate_destination_type = 121
        End If

        If i > 1 And i < NumStage Then
            o.Stages.Item(CStr(i)).Feed_source_Idx = o.Stages.Item(CStr(i - 1)).ID
            o.Stages.Item(CStr(i)).Feed_source_type = 202

            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = 0
            o.Stages.Item(CStr(i)).permeate_destination_type = 201
            o.Stages.Item(CStr(i)).Concentrate_destination_type = 200
            'This change was made from i to i+1, to assign the destination of stages within a pass
            'this is changed back after debugging.
            o.Stages.Item(CStr(i)).Concentrate_Destination_Idx = i + 1
            o.Stages.Item(CStr(i - 1)).Concentrate_Destination_Idx = o.Stages.Item(CStr(i)).ID
            o.Stages.Item(CStr(i - 1)).Concentrate_destination_type = 200
        End If


        Select Case (o.PassNum)
            Case 1
                ' In pass 1 the chain starts at stage 2, so convergence IDs and positions run
                ' one behind the stage (ID = i - 1, previous at i - 2). With 4 stages: conv1 =
                ' stage2 + stage3, and conv2 = conv1 + stage4 goes to the pass permeate. With
                ' 2 stages no convergence is made, and stage 2 keeps the 0/111 permeate set
                ' above.
                If NumStage > 2 And i > 1 Then
                    If i < NumStage Then
                        c = New cConvergence

                        goRosa.GetWaterImpurityDataXML(c.Feed1_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(c.Feed2_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(c.Out_Stream, goConfigDB)

                        c.ID = i - 1
                        '12/21/04 Stage permeate attaches to the prior convergence, which is already added
                        c.Feed1_source_type = 201

                        'Add current stage permeate of the pass to convergence
                        c.Feed1_source_Idx = o.Stages.Item(CStr(i)).ID
                        c.Feed1_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                        c.Feed2_source_type = 201
                        c.Feed2_source_Idx = 0
                        c.Out_Destination_Idx = 0
                        c.Out_Destination_type = 111

                        o.Stages.Item(CStr(i)).Permeate_Destination_Idx = c.ID
                        o.Stages.Item(CStr(i)).permeate_destination_type = 300


                        If i > 2 Then
                            'Add previous convergence permeate from front stage of pass to current convergence,
                            '   this is to pass improved water from the front to the back.
                            c.Feed1_source_type = 302

                            c.Feed1_source_Idx = o.Convergences.Item(i - 2).ID
                            c.Feed1_Stream.Flow.Value = o.Convergences.Item(i - 2).Out_Stream.Flow.Value

                            o.Convergences.Item(i - 2).Out_Destination_Idx = c.ID
                            o.Convergences.Item(i - 2).Out_Destination_type = 300

                            o.Convergences.Item(i - 2).Feed2_source_Idx = o.Stages.Item(CStr(i)).ID
                            o.Convergences.Item(i - 2).Feed2_source_type = 201
                            o.Convergences.Item(i - 2).Feed2_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                            o.Convergences.Item(i - 2).CalOutput("modRosaMain:proAssignPermConvInPass")
                            'Reset destinaitons for the stages feeding the convergences

                            o.Stages.Item(CStr(i)).Feed_source_Idx = o.Stages.Item(CStr(i - 1)).ID
                            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = o.Convergences.Item(i - 2).ID
                            o.Stages.Item(CStr(i)).permeate_destination_type = 301
                        End If
                        o.Convergences.Add(c, "")
                    Else
                        o.Convergences.Item(i - 2).Out_Destination_type = 111
                        o.Convergences.Item(i - 2).Out_Destination_Idx = 0
                        o.Convergences.Item(i - 2).Feed2_source_Idx = o.Stages.Item(CStr(i)).ID
                        o.Convergences.Item(i - 2).Feed2_source_type = 201
                        o.Convergences.Item(i - 2).Feed2_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                        o.Convergences.Item(i - 2).CalOutput("modRosaMain:proAssignPermConvInPass")
                        o.Stages.Item(CStr(i)).Permeate_Destination_Idx = o.Convergences.Item(i - 2).ID
                        o.Stages.Item(CStr(i)).permeate_destination_type = 301
                    End If
                End If
            Case 2
                If NumStage > 1 Then
                    If i < NumStage Then
                        c = New cConvergence

                        goRosa.GetWaterImpurityDataXML(c.Feed1_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(c.Feed2_Stream, goConfigDB)
                        goRosa.GetWaterImpurityDataXML(c.Out_Stream, goConfigDB)

                        c.ID = i
                        c.Feed1_source_type = 201

                        'Add current stage permeate of the pass to convergence
                        c.Feed1_source_Idx = o.Stages.Item(CStr(i)).ID
                        c.Feed1_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                        c.Feed2_source_type = 201
                        c.Feed2_source_Idx = 0
                        c.Out_Destination_Idx = 0
                        c.Out_Destination_type = 111

                        o.Stages.Item(CStr(i)).Permeate_Destination_Idx = c.ID
                        o.Stages.Item(CStr(i)).permeate_destination_type = 300


                        If i > 1 Then

                            'Add previous convergence out from front stage of pass to current compare convergence,
                            '   this is to pass improved water from the front to the back.
                            PrintLine(LogFile, " Re-assign value to current convergences and previously added stage/convergence objects.")
                            c.Feed1_source_type = 302
                            c.Feed1_source_Idx = o.Convergences.Item(i - 1).ID
                            c.Feed1_Stream.Flow.Value = o.Convergences.Item(i - 1).Out_Stream.Flow.Value
                            o.Convergences.Item(i - 1).Out_Destination_Idx = c.ID
                            o.Convergences.Item(i - 1).Out_Destination_type = 300
                            o.Convergences.Item(i - 1).Feed2_source_Idx = o.Stages.Item(CStr(i)).ID
                            o.Convergences.Item(i - 1).Feed2_source_type = 201
                            o.Convergences.Item(i - 1).Feed2_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                            o.Convergences.Item(i - 1).CalOutput("modRosaMain:proAssignPermConvInPass")
                            'Reset destinaitons for the stages feeding the convergences
                            o.Stages.Item(CStr(i)).Feed_source_Idx = o.Stages.Item(CStr(i - 1)).ID
                            o.Stages.Item(CStr(i)).Permeate_Destination_Idx = o.Convergences.Item(i - 1).ID
                            o.Stages.Item(CStr(i)).permeate_destination_type = 301
                        End If


                        o.Convergences.Add(c, "")
                    Else
                        o.Convergences.Item(i - 1).Out_Destination_type = 111
                        o.Convergences.Item(i - 1).Out_Destination_Idx = 0
                        o.Convergences.Item(i - 1).Feed2_source_Idx = o.Stages.Item(CStr(i)).ID
                        o.Convergences.Item(i - 1).Feed2_source_type = 201
                        o.Convergences.Item(i - 1).Feed2_Stream.Flow.Value = o.Stages.Item(CStr(i)).permeate_stream.Flow.Value
                        o.Convergences.Item(i - 1).CalOutput("modRosaMain:proAssignPermConvInPass")
                        o.Stages.Item(CStr(i)).Permeate_Destination_Idx = o.Convergences.Item(i - 1).ID
                        o.Stages.Item(CStr(i)).permeate_destination_type = 301
                    End If
                End If

            ' Passes beyond 2 get whatever stage wiring applies above, but no permeate
            ' convergences.
            Case Else

        End Select

        Exit Sub

modError:
        EH.LogError(Err, "modRosaMain:priAssignPermConvInPassForSplitStream")

    End Sub
End Module
