' Gives every stream in a project's RO system a sequential ID, and strips the project's
' convergence and divergence objects. AssignStreamID walks the tree depth first with one Short
' counter. It numbers the system streams first, then each pass with its stages, the first pressure
' vessel of each stage and that vessel's elements, then the pass's convergences and divergences,
' and last the system-level convergences and divergences. RmWidgets empties those convergence and
' divergence collections at both system and pass level. Both subs catch any runtime error, log it
' through EH.LogError with the sub's name, and return without rethrowing.
Option Strict Off
Option Explicit On

Imports ROSA8.cGlobals
Imports ROSA8.cProjects
Imports System.Math
Imports System.Runtime.InteropServices


Partial Module RosaMain

#Region "debug"
    ''' <summary>
    ''' IDs are dense, with no gaps, and depend on collection order. Example with one pass, one
    ''' stage, one element and no junctions: system streams get 1 to 3, the pass 4 to 6, the stage 7
    ''' to 9, the vessel 10 to 12 and the element 13 to 15, so the next free ID would be 16.
    ''' </summary>
    Public Sub AssignStreamID(ByRef oP As cROSAProjItem)
        ' Kept False here, so none of the PrintLine calls run; set it True to trace each ID and
        ' flow to LogFile.
        Dim debugonoff As Boolean = False
        Dim stagecounter As Short
        Dim elementcounter As Short

        'local loop counters:
        Dim K As Short, c As Short

        If debugonoff Then PrintLine(LogFile, "")
        If debugonoff Then PrintLine(LogFile, "modRosaMain:AssignStreamID")

        On Error GoTo errhand
        ' The counter is a Short, so past 32767 the increment overflows, control jumps to errhand,
        ' and the remaining streams keep whatever IDs they had.
        c = 1  ' ID number
        ' The system-level streams use feed, permeate, concentrate order, unlike every pass,
        ' stage, vessel and element below, which start with concentrate, then feed, then permeate.
        oP.RO_System.feed_stream.ID = c
        If debugonoff Then PrintLine(LogFile, " oP.RO_System.feed_stream.ID=" & c & " Flow=" & oP.RO_System.feed_stream.Flow.Value.ToString("0.0"))
        c += 1
        oP.RO_System.permeate_stream.ID = c
        If debugonoff Then PrintLine(LogFile, " oP.RO_System.permeate_stream.ID=" & c)
        c += 1
        oP.RO_System.Concentrate_Stream.ID = c
        If debugonoff Then PrintLine(LogFile, " oP.RO_System.Concentrate_stream.ID=" & c)
        c += 1

        ' Collections are indexed from 1; an empty Passes collection skips straight to the
        ' system-level junctions.
        For K = 1 To oP.RO_System.Passes.Count
            oP.RO_System.Passes(K).Concentrate_Stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Concentrate_Stream.ID=" & c)
            c += 1

            oP.RO_System.Passes(K).feed_stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").feed_Stream.ID=" & c & " Flow=" & oP.RO_System.Passes(K).feed_stream.Flow.Value.ToString("0.0"))
            c += 1

            oP.RO_System.Passes(K).permeate_stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").permeate_Stream.ID=" & c)
            c += 1

            'stages
            For stagecounter = 1 To oP.RO_System.Passes(K).Stages.Count
                ' Each stage takes three IDs, then three for its first pressure vessel only and
                ' three per element of that vessel; other vessels in the stage get none here, and
                ' a stage with no vessel raises an error that ends numbering via errhand.
                oP.RO_System.Passes(K).Stages(stagecounter).Concentrate_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").Concentrate_Stream.ID=" & c)
                c += 1

                oP.RO_System.Passes(K).Stages(stagecounter).feed_stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_Sytem.Passes(" & K & ").Stages(" & stagecounter & ").feed_Stream.ID=" & c & " Flow=" & oP.RO_System.Passes(K).Stages(stagecounter).feed_stream.Flow.Value.ToString("0.0"))
                c += 1
                oP.RO_System.Passes(K).Stages(stagecounter).permeate_stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").permeate_Stream.ID=" & c)
                c += 1

                'pressure vessels


                oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).Concentrate_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").PV(1).Concentrate_Stream.ID=" & c)
                c += 1

                oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).feed_stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").PV(1).feed_Stream.ID=" & c)
                c += 1
                oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).permeate_stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").PV(1).permeate_Stream.ID=" & c)
                c += 1

                For elementcounter = 1 To oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).Elements.Count
                    oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).Elements(elementcounter).Concentrate_Stream.ID = c
                    If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").PV(1).Elements(" & elementcounter & ").Concentrate_Stream.ID=" & c)
                    c += 1
                    oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).Elements(elementcounter).feed_stream.ID = c
                    If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").PV(1).Elements(" & elementcounter & ").feed_Stream.ID=" & c)
                    c += 1

                    oP.RO_System.Passes(K).Stages(stagecounter).PressureVessels(1).Elements(elementcounter).permeate_stream.ID = c
                    If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Stages(" & stagecounter & ").PV(1).Elements(" & elementcounter & ").permeate_Stream.ID=" & c)
                    c += 1
                Next

            Next

            ' stagecounter is reused as the junction index; a pass's junctions are numbered after
            ' all its stages, so adding a stage or element shifts their IDs.
            For stagecounter = 1 To oP.RO_System.Passes(K).Convergences.Count
                ' Convergences take three IDs in Feed1, Feed2, Out order; divergences below take
                ' feed, Out1, Out2.
                oP.RO_System.Passes(K).Convergences(stagecounter).Feed1_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Convergences(" & stagecounter & ").Feed1_Stream.ID=" & c)
                c += 1

                oP.RO_System.Passes(K).Convergences(stagecounter).Feed2_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Convergences(" & stagecounter & ").Feed2_Stream.ID=" & c)
                c += 1

                oP.RO_System.Passes(K).Convergences(stagecounter).Out_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Convergences(" & stagecounter & ").Out_Stream.ID=" & c)
                c += 1
            Next

            For stagecounter = 1 To oP.RO_System.Passes(K).Divergences.Count
                oP.RO_System.Passes(K).Divergences(stagecounter).feed_stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Divergences(" & stagecounter & ").feed_stream.ID=" & c)
                c += 1
                oP.RO_System.Passes(K).Divergences(stagecounter).Out1_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Divergences(" & stagecounter & ").Out1_stream.ID=" & c)
                c += 1
                oP.RO_System.Passes(K).Divergences(stagecounter).Out2_Stream.ID = c
                If debugonoff Then PrintLine(LogFile, " oP.RO_System.Passes(" & K & ").Divergences(" & stagecounter & ").Out2_stream.ID=" & c)
                c += 1
            Next

        Next

        'convergence streams - we have to add these
        For K = 1 To oP.RO_System.Convergences.Count
            ' System-level junctions come after every pass, so their IDs shift whenever any pass,
            ' stage or element is added or removed.
            oP.RO_System.Convergences(K).Feed1_Stream.ID = c
            ' The bracketed figure is the flow times 0.2271, printed with an m3/h label.
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Convergences(" & K & ").Feed1_Stream.ID=" & c & " Feed1Flow=" & oP.RO_System.Convergences(K).Feed1_Stream.Flow.Value.ToString("0.0") & " (" & (oP.RO_System.Convergences(K).Feed1_Stream.Flow.Value * 0.2271).ToString("0.0") & " m3/h)")
            c += 1
            oP.RO_System.Convergences(K).Feed2_Stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Convergences(" & K & ").Feed2_Stream.ID=" & c & " Feed2Flow=" & oP.RO_System.Convergences(K).Feed2_Stream.Flow.Value.ToString("0.0") & " (" & (oP.RO_System.Convergences(K).Feed2_Stream.Flow.Value * 0.2271).ToString("0.0") & " m3/h)")
            c += 1
            oP.RO_System.Convergences(K).Out_Stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Convergences(" & K & ").Out_Stream.ID=" & c & " Out_StreamFlow=" & oP.RO_System.Convergences(K).Out_Stream.Flow.Value.ToString("0.0") & " (" & (oP.RO_System.Convergences(K).Out_Stream.Flow.Value * 0.2271).ToString("0.0") & " m3/h)")
            c += 1
        Next

        'Divergence streams - we add here
        For K = 1 To oP.RO_System.Divergences.Count
            oP.RO_System.Divergences(K).feed_stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Divergences(" & K & ").feed_stream.ID=" & c & " FeedFlow=" & oP.RO_System.Divergences(K).feed_stream.Flow.Value.ToString("0.0") & " (" & (oP.RO_System.Divergences(K).feed_stream.Flow.Value * 0.2271).ToString("0.0") & " m3/h)")
            c += 1
            oP.RO_System.Divergences(K).Out1_Stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Divergences(" & K & ").Out1_stream.ID=" & c & " Out1Flow=" & oP.RO_System.Divergences(K).Out1_Stream.Flow.Value.ToString("0.0") & " (" & (oP.RO_System.Divergences(K).Out1_Stream.Flow.Value * 0.2271).ToString("0.0") & " m3/h)")
            c += 1
            oP.RO_System.Divergences(K).Out2_Stream.ID = c
            If debugonoff Then PrintLine(LogFile, " oP.RO_System.Divergences(" & K & ").Out2_stream.ID=" & c & " Out2Flow=" & oP.RO_System.Divergences(K).Out2_Stream.Flow.Value.ToString("0.0") & " (" & (oP.RO_System.Divergences(K).Out2_Stream.Flow.Value * 0.2271).ToString("0.0") & " m3/h)")
            c += 1
        Next

        ' Exit Sub keeps the normal path from falling into errhand and logging an error that did
        ' not happen.
        Exit Sub
errhand:
        ' Errors are logged and swallowed; the caller gets no signal, and streams numbered before
        ' the failure keep their new IDs.
        EH.LogError(Err(), "modRosaMain:AssignStreamID")

    End Sub

#End Region


    ''' <summary>
    ''' Clears every convergence and divergence from the system and from each pass, leaving their
    ''' counts at zero; if AssignStreamID runs afterwards it numbers no junction streams at all.
    ''' </summary>
    Public Sub RmWidgets(ByRef oProjItem As cROSAProjItem)
        'in order to make my life easy I have to remove all some widgets. I never managed to understand why
        On Error GoTo errhand
        'Convergences and divergencies
        Dim K As Short, L As Short
        ' Removal runs from Count down to 1 so each Remove(K) targets an index that still exists;
        ' counting up would shift items left after each removal and run past the end.
        For K = oProjItem.RO_System.Convergences.Count To 1 Step -1
            oProjItem.RO_System.Convergences.Remove(K)
        Next
        For K = oProjItem.RO_System.Divergences.Count To 1 Step -1
            oProjItem.RO_System.Divergences.Remove(K)
        Next

        ' Passes themselves are not removed, so this outer loop can safely count upward while the
        ' inner loops count down.
        For K = 1 To oProjItem.RO_System.Passes.Count
            For L = oProjItem.RO_System.Passes(K).Convergences.Count To 1 Step -1
                oProjItem.RO_System.Passes(K).Convergences.Remove(L)
            Next
            For L = oProjItem.RO_System.Passes(K).Divergences.Count To 1 Step -1
                oProjItem.RO_System.Passes(K).Divergences.Remove(L)
            Next
        Next
        Exit Sub
errhand:
        ' A failure partway through leaves the collections partly emptied, with no rollback.
        EH.LogError(Err(), "modRosaMain:RmWidgets")
    End Sub


End Module
