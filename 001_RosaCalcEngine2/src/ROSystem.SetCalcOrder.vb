Partial Public Class ROSystem

    ''' <summary>
    ''' Builds CalcOrder from Feed along Stream.FlowsTo: every unit reached once, each after the units
    ''' that produce its feeds. Where no unit is ready, a convergence whose other feed comes back from
    ''' its own output is torn, which starts a recycle loop there; a control stream's LoopsTo starts a
    ''' pump loop at its stage. After the unit producing a loop's closing stream comes a Stream entry
    ''' whose BeginLoop slots hold the CalcOrder positions of the units starting the loops it tests.
    ''' A loop that starts before another and ends inside it is tested at the other's end.
    ''' </summary>
    Public Sub SetCalcOrder()
        On Error GoTo SetCalcOrder_err
        Dim colUnits As New List(Of Object)        'units reached from Feed, breadth first
        Dim colOrder As New List(Of Object)        'units in calculation order
        Dim colKnown As New List(Of Stream)        'streams calculated before the next unit
        Dim colProducer As New Collection          'producing unit, keyed by stream ID
        Dim colWarned As New List(Of Object)
        Dim nBegin As New List(Of Integer)         'per loop: index in colOrder of the starting unit,
        Dim nEnd As New List(Of Integer)           'of the unit producing the closing stream,
        Dim colLoopStream As New List(Of Stream)   'and the closing stream
        Dim oUnit As Object, U As Object, St As Stream, Torn As Stream
        Dim i As Integer, j As Integer, k As Integer, n As Integer
        Dim nDepth As Integer, nCount As Integer
        Dim bChanged As Boolean
        Dim CU As CalcUnit

        If Not mvarFeed.FlowsTo Is Nothing Then colUnits.Add(mvarFeed.FlowsTo)
        Do While i < colUnits.Count
            For Each St In UnitStreams(colUnits(i), True)
                If Not colProducer.Contains(St.ID) Then colProducer.Add(colUnits(i), St.ID)
                If Not St.FlowsTo Is Nothing AndAlso Not colUnits.Contains(St.FlowsTo) Then colUnits.Add(St.FlowsTo)
            Next
            i = i + 1
        Loop
        For Each St In mvarStreamList
            If Not St.FlowsTo Is Nothing AndAlso Not colUnits.Contains(St.FlowsTo) AndAlso Not colWarned.Contains(St.FlowsTo) Then
                colWarned.Add(St.FlowsTo)
                EH.colMsg.Add("ROSystem:SetCalcOrder: " & St.FlowsTo.ID & " is not reached from the system feed and is not calculated.")
            End If
        Next

        colKnown.Add(mvarFeed)
        Do While colOrder.Count < colUnits.Count
            oUnit = Nothing
            Torn = Nothing
            For Each U In colUnits
                If Not colOrder.Contains(U) AndAlso AllKnown(U, colKnown) Then
                    oUnit = U
                    Exit For
                End If
            Next
            If oUnit Is Nothing Then
                ' Tear the first convergence with one known feed whose other feed comes back from its
                ' own output; failing that, any convergence with a known feed.
                For k = 1 To 2
                    For Each U In colUnits
                        If Not colOrder.Contains(U) AndAlso TypeName(U) = "Convergence" Then
                            St = Nothing
                            If colKnown.Contains(U.Feed1) And Not colKnown.Contains(U.Feed2) Then St = U.Feed2
                            If colKnown.Contains(U.Feed2) And Not colKnown.Contains(U.Feed1) Then St = U.Feed1
                            If Not St Is Nothing AndAlso (k = 2 OrElse ComesBack(U, St, colProducer)) Then
                                oUnit = U
                                Torn = St
                                Exit For
                            End If
                        End If
                    Next
                    If Not oUnit Is Nothing Then Exit For
                Next
            End If
            If oUnit Is Nothing Then
                For Each U In colUnits
                    If Not colOrder.Contains(U) Then oUnit = U : Exit For
                Next
                EH.colMsg.Add("ROSystem:SetCalcOrder: " & oUnit.ID & " is calculated before all of its feeds are known.")
            End If
            If Not Torn Is Nothing Then
                If colProducer.Contains(Torn.ID) Then
                    nBegin.Add(colOrder.Count)
                    nEnd.Add(-1)
                    colLoopStream.Add(Torn)
                Else
                    EH.colMsg.Add("ROSystem:SetCalcOrder: stream " & Torn.ID & " into " & oUnit.ID & " is produced by no unit.")
                End If
            End If
            colOrder.Add(oUnit)
            colKnown.AddRange(UnitStreams(oUnit, True))
        Loop
        For i = 0 To nEnd.Count - 1
            nEnd(i) = colOrder.IndexOf(colProducer(colLoopStream(i).ID))
        Next

        ' pump loops
        For Each St In mvarStreamList
            If Not St.LoopsTo Is Nothing AndAlso colOrder.Contains(St.LoopsTo) Then
                i = colOrder.IndexOf(St.LoopsTo)
                j = -1
                If colProducer.Contains(St.ID) Then j = colOrder.IndexOf(colProducer(St.ID))
                If TypeName(St.LoopsTo) <> "Stage" OrElse Not St.LoopsTo.InLoop Then
                    EH.colMsg.Add("ROSystem:SetCalcOrder: " & St.LoopsTo.ID & " has no pump; the loop of stream " & St.ID & " is skipped.")
                ElseIf j < i Then
                    EH.colMsg.Add("ROSystem:SetCalcOrder: stream " & St.ID & " is not produced after " & St.LoopsTo.ID & "; its pump loop is skipped.")
                Else
                    nBegin.Add(i)
                    nEnd.Add(j)
                    colLoopStream.Add(St)
                End If
            End If
        Next

        ' nest the loops
        Do
            bChanged = False
            For i = 0 To nBegin.Count - 1
                For j = 0 To nBegin.Count - 1
                    If nBegin(i) < nBegin(j) And nEnd(i) >= nBegin(j) And nEnd(i) < nEnd(j) Then
                        nEnd(i) = nEnd(j)
                        bChanged = True
                    End If
                Next
            Next
        Loop While bChanged

        ' CalcOrder positions of the units (a Stream entry follows every unit where loops end)
        Dim nPos(colOrder.Count) As Integer
        n = 0
        For k = 0 To colOrder.Count - 1
            n = n + 1
            nPos(k) = n
            If nEnd.Contains(k) Then n = n + 1
        Next

        For k = 0 To colOrder.Count - 1
            nDepth = 0
            nCount = 0
            For i = 0 To nBegin.Count - 1
                If nBegin(i) <= k And k <= nEnd(i) Then nDepth = nDepth + 1
                If nBegin(i) = k Then nCount = nCount + 1
            Next
            colOrder(k).CalcFlag = nPos(k)
            mvarCalcOrder.Add(CShort(nDepth), colOrder(k), nCount)
            If nEnd.Contains(k) Then
                nDepth = 0
                nCount = 0
                For i = 0 To nBegin.Count - 1
                    If nBegin(i) <= k And k < nEnd(i) Then nDepth = nDepth + 1
                    If nEnd(i) = k Then nCount = nCount + 1
                Next
                St = colLoopStream(nEnd.IndexOf(k))
                CU = mvarCalcOrder.Add(CShort(nDepth), St, nCount)
                CU.EndStream = St
                For i = 0 To nBegin.Count - 1
                    If nEnd(i) = k Then
                        CU(0) = CShort(nPos(nBegin(i)))
                        colLoopStream(i).EndLoop = True
                    End If
                Next
            End If
        Next
        Exit Sub

SetCalcOrder_err:
        EH.colMsg.Add("*Exception in ROSystem:SetCalcOrder: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Feed streams (bOutputs False) or output streams of a Stage, Convergence, Divergence or
    ''' pHadjust.
    ''' </summary>
    Private Function UnitStreams(ByVal oUnit As Object, ByVal bOutputs As Boolean) As List(Of Stream)
        Dim colSt As New List(Of Stream)
        Select Case TypeName(oUnit)
            Case "Stage"
                If bOutputs Then
                    colSt.Add(oUnit.Permeate_Stream)
                    colSt.Add(oUnit.Concentrate_Stream)
                Else
                    colSt.Add(oUnit.Feed_Stream)
                End If
            Case "Convergence"
                If bOutputs Then
                    colSt.Add(oUnit.OutFlow)
                Else
                    colSt.Add(oUnit.Feed1)
                    colSt.Add(oUnit.Feed2)
                End If
            Case "Divergence"
                If bOutputs Then
                    colSt.Add(oUnit.OutFlow1)
                    colSt.Add(oUnit.OutFlow2)
                Else
                    colSt.Add(oUnit.Feed)
                End If
            Case "pHadjust"
                colSt.Add(IIf(bOutputs, oUnit.OutFlow, oUnit.Feed))
        End Select
        colSt.RemoveAll(Function(s) s Is Nothing OrElse s.ID Is Nothing)
        UnitStreams = colSt
    End Function

    Private Function AllKnown(ByVal oUnit As Object, ByVal colKnown As List(Of Stream)) As Boolean
        Dim St As Stream
        AllKnown = True
        For Each St In UnitStreams(oUnit, False)
            If Not colKnown.Contains(St) Then AllKnown = False
        Next
    End Function

    ''' <summary>
    ''' True when the unit producing St is reached downstream of convergence C's output.
    ''' </summary>
    Private Function ComesBack(ByVal C As Object, ByVal St As Stream, ByVal colProducer As Collection) As Boolean
        Dim colSeen As New List(Of Object)
        Dim i As Integer
        Dim S As Stream
        If Not colProducer.Contains(St.ID) Then Exit Function
        colSeen.Add(C)
        Do While i < colSeen.Count
            For Each S In UnitStreams(colSeen(i), True)
                If S.FlowsTo Is Nothing OrElse colSeen.Contains(S.FlowsTo) Then Continue For
                colSeen.Add(S.FlowsTo)
            Next
            i = i + 1
        Loop
        ComesBack = colSeen.Contains(colProducer(St.ID)) And Not colProducer(St.ID) Is C
    End Function
End Class
