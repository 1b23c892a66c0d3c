' Removes passes or stages from a system of passes and stages while keeping its stored results and
' flow wiring consistent, converts stored pressures to a new unit, and formats numbers for
' display. RmPassInSystem drops trailing passes and rederives the system permeate flow and
' recovery. RmStageinPass removes a pass's last stage and rewires the stages, convergences and
' divergences that referred to it. ReCalcPressureOnUnit walks the feed stream, each pass pump and
' each stage's back pressure and booster pump, converting them through the shared goRosa object.
' The removal routines report failure through their returned text.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module RosaMain
	
	
	
    ''' <summary>
    ''' Keeps passes 1..intNum and deletes the rest; a single-pass system is never trimmed. For
    ''' example, with 3 passes and intNum = 1, passes 3 then 2 are removed. With intNum &gt;= Count,
    ''' nothing is removed, but flow and recovery are still recomputed.
    ''' </summary>
    Public Function RmPassInSystem(ByRef oS As cROSASys, ByVal intNum As Short) As String
        On Error GoTo EH
        Dim intLast As Short
        Dim i As Short
        If intNum <= oS.Passes.Count And oS.Passes.Count > 1 Then
            intLast = oS.Passes.Count
            ' Removing from the highest index down keeps the lower indexes valid while the loop
            ' runs.
            For i = intLast To intNum + 1 Step -1
                oS.Passes.Remove(i)
            Next i
            intLast = oS.Passes.Count
            ' This guard matters only when intNum is 0 and every pass was removed.
            If intLast > 0 Then
                oS.permeate_stream.Flow.Value = oS.Passes.Item(intLast).permeate_stream.Flow.Value
                ' Recovery is the last pass's permeate divided by the first pass's feed. For
                ' example, 75 out of 100 gives 0.75.
                oS.Recovery = oS.Passes.Item(intLast).permeate_stream.Flow.Value / oS.Passes.Item(1).feed_stream.Flow.Value
            End If
        End If
        Exit Function
' On failure the caller gets the error text, and the error is also logged with this routine's
' location tag.
EH:
        RmPassInSystem = Err.Description
        EH.LogError(Err, "modRosaMain:RmPassInSystem")
    End Function
    ''' <summary>
    ''' Returns a message when intNum is not the last stage, or error text on failure; on success
    ''' the result is left unset. The lookups use CStr(i) as the key, while Remove uses a numeric
    ''' position, so both forms must refer to the same stage.
    ''' </summary>
    Public Function RmStageinPass(ByRef oPass As cSystemPass, ByVal intNum As Short) As String
		On Error GoTo EH
		Dim oS As cStage
		Dim i As Short
		Dim bDone As Boolean
		Dim oConv As cConvergence
		Dim oDiv As cDivergence
		
		
        If intNum = oPass.Stages.Count Then 'can only remove last stage
            ' The removed stage object is kept so its ID and destinations can be read after it
            ' leaves the collection.
            oS = oPass.Stages.Item(CStr(intNum))
            oPass.Stages.Remove(intNum)
            For i = 1 To oPass.Stages.Count
                ' Clamps any recirculation source that now points past the new stage count.
                If oPass.Stages.Item(CStr(i)).RecircleFrom > oPass.Stages.Count Then
                    oPass.Stages.Item(CStr(i)).RecircleFrom = oPass.Stages.Count
                End If
            Next
            ' intNum was the old count, so it always drops to the new last stage here. It becomes
            ' 0 when the only stage was removed.
            If intNum > oPass.Stages.Count Then
                intNum = oPass.Stages.Count
            End If

            'set concentrate of stage to whatever the stage to be removed
            'flowed into
            If oS.Concentrate_destination_type <> enumFlowDestination.FD_None Then
                ' Any stage whose concentrate fed the removed stage now sends it wherever the
                ' removed stage sent its own concentrate.
                For i = 1 To oPass.Stages.Count
                    If oPass.Stages.Item(CStr(i)).Concentrate_Destination_Idx = oS.ID And oPass.Stages.Item(CStr(i)).Concentrate_destination_type = enumFlowDestination.FD_Stage Then
                        oPass.Stages.Item(CStr(i)).Concentrate_destination_type = oS.Concentrate_destination_type
                        oPass.Stages.Item(CStr(i)).Concentrate_Destination_Idx = oS.Concentrate_Destination_Idx
                    End If
                Next i
            End If

            'if this stage was the last stage before a convergence
            'remove the conv too. reconnect the cases so that things still flow at all
            bDone = False
            For i = 1 To oPass.Convergences.Count
                ' Finds the convergence that blended the removed stage's output in as Feed2. Only
                ' the first match is removed, and Exit For keeps the removal from disturbing the
                ' loop index.
                If (oPass.Convergences.Item(i).Feed1_source_type = enumFlowSource.FW_Convergence Or oPass.Convergences.Item(i).Feed1_source_type = enumFlowSource.FW_Stage) And oPass.Convergences.Item(i).Feed2_source_type = enumFlowSource.FW_Stage And oPass.Convergences.Item(i).Feed2_source_Idx = oS.ID Then
                    bDone = True
                End If
                If bDone Then
                    oConv = oPass.Convergences.Item(i)
                    oPass.Convergences.Remove(i)
                    Exit For
                End If
            Next i
            If bDone Then
                'determine what the convergence flowed into 
                'could be another convergence, divergence, or stream
                bDone = False
                ' A chained convergence that fed the removed one inherits its output destination.
                For i = 1 To oPass.Convergences.Count
                    If oPass.Convergences.Item(i).Out_Destination_Idx = oConv.ID And oPass.Convergences.Item(i).Out_Destination_type = enumFlowSource.FW_Convergence Then
                        bDone = True
                        'point the convergence to the stream or whatever the removed convergence was pointing at
                        oPass.Convergences.Item(i).Out_Destination_Idx = oConv.Out_Destination_Idx
                        oPass.Convergences.Item(i).Out_Destination_type = oConv.Out_Destination_type
                        Exit For
                    End If
                Next i
                If Not bDone Then
                    'if no convergence pointing to removed convergence
                    'must be a blend with the last stage
                    'set perm of last stage to stream or another stage pointed to by
                    'removed convergence

                    For i = 1 To oPass.Stages.Count
                        ' Only the first stage found feeding the removed convergence is
                        ' redirected.
                        If oPass.Stages.Item(CStr(i)).permeate_destination_type = enumFlowDestination.FD_Convergence And oPass.Stages.Item(CStr(i)).Permeate_Destination_Idx = oConv.ID Then
                            oPass.Stages.Item(CStr(i)).Permeate_Destination_Idx = oConv.Out_Destination_Idx
                            oPass.Stages.Item(CStr(i)).permeate_destination_type = oConv.Out_Destination_type
                            Exit For
                        End If
                    Next i
                End If
            End If

            'if o.converge was from a divergence from this stage
            'then was the overflow
            bDone = False
            For i = 1 To oPass.Divergences.Count
                ' A divergence fed by the removed stage's concentrate is dropped. The new last
                ' stage then takes over the divergence's second output as its concentrate
                ' destination.
                If oPass.Divergences.Item(i).Feed_source_type = enumFlowSource.FW_StageConcentrate And oPass.Divergences.Item(i).Feed_source_Idx = oS.ID Then
                    oDiv = oPass.Divergences.Item(i)
                    oPass.Divergences.Remove(i)
                    ' When no stage remains, intNum is 0 and the lookup of key "0" fails. Control
                    ' then goes to EH.
                    oPass.Stages.Item(CStr(intNum)).Concentrate_destination_type = oDiv.Out2_Destination_type
                    oPass.Stages.Item(CStr(intNum)).Concentrate_Destination_Idx = oDiv.Out2_Destination_Idx
                    bDone = True
                    Exit For
                End If
            Next i
            If bDone Then
                'find convergence related to this divergence from the divergence's ID
                'shouldn't have to worry about critera used to find convergence target
                'since evrything is pointing at the overall pass divergence and convergence
                'collections
                bDone = False
                For i = 1 To oPass.Convergences.Count
                    ' The convergence that received the divergence's second branch is removed
                    ' along with it.
                    If oPass.Convergences.Item(i).Feed2_source_type = enumFlowSource.FW_FromDivergence And oPass.Convergences.Item(i).Feed2_source_Idx = oDiv.ID Then
                        oConv = oPass.Convergences.Item(i)
                        oPass.Convergences.Remove(i)
                        bDone = True
                        Exit For
                    End If
                Next i
                If bDone Then
                    'now make things flow at all, makes no difference for diagram
                    'but will solve a runtime problem
                    For i = 1 To oPass.Stages.Count
                        ' Stages fed by that convergence are fed from its Feed1 source instead.
                        ' Stages whose concentrate entered it now send it to its output.
                        If oPass.Stages.Item(CStr(i)).Feed_source_Idx = oConv.ID And oPass.Stages.Item(CStr(i)).Feed_source_type = enumFlowSource.FW_Convergence Then
                            oPass.Stages.Item(CStr(i)).Feed_source_Idx = oConv.Feed1_source_Idx
                            oPass.Stages.Item(CStr(i)).Feed_source_type = oConv.Feed1_source_type
                        ElseIf oPass.Stages.Item(CStr(i)).Concentrate_Destination_Idx = oConv.ID And oPass.Stages.Item(CStr(i)).Concentrate_destination_type = enumFlowDestination.FD_Convergence Then
                            oPass.Stages.Item(CStr(i)).Concentrate_Destination_Idx = oConv.Out_Destination_Idx
                            oPass.Stages.Item(CStr(i)).Concentrate_destination_type = oConv.Out_Destination_type
                        End If
                    Next i
                End If
            End If
        Else
            RmStageinPass = "Only the last stage can be removed from this form."
        End If

        Exit Function
' Unlike RmPassInSystem, this routine returns the error text without logging it.
EH:
        RmStageinPass = Err.Description
    End Function
	
	
	''' <summary>
	''' Converts the feed pressure, each pass pump pressure, and each stage's back pressure and
	''' booster pressure to unit index intTo. A negative intFrom means each value is converted from
	''' its own stored Unit_Index. Values already in intTo are left untouched. If a conversion
	''' fails, the error is logged and the values handled before it stay converted.
	''' </summary>
	Public Sub ReCalcPressureOnUnit(ByRef o As cROSAProjItem, ByVal intFrom As Short, ByVal intTo As Short, ByVal sUnitName As String)
		On Error GoTo EH
        'recalculates all pressure in the system to proper units
        '- intFrom and intTo are indexes to units in PresUnits
        'this is called anytime global unit data is changeds AND from
        'the system units change code to recalc for new units
        'do not want the 2 indicies to equal
        Dim intTemp As Short
        If intFrom < 0 Then
            intTemp = o.RO_System.feed_stream.Pressure.Unit_Index
        Else
            intTemp = intFrom
        End If
        Dim dblValue As Double
		Dim dblTemp As Double
		Dim j As Short
		Dim k As Short
		
		If intTemp <> intTo Then
            dblValue = o.RO_System.feed_stream.Pressure.Value
            ' ConvertUnit is called with the target index first and the source index after the
            ' value.
            dblTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.PressureUnit, dblValue, intTemp, "modRosaMain:ReCalcPressureOnUnit")
            o.RO_System.feed_stream.Pressure.Value = dblTemp
            ' The value, unit index and unit name are updated together, so later calls with a
            ' negative intFrom read the new unit.
            o.RO_System.feed_stream.Pressure.Unit_Index = intTo
            o.RO_System.feed_stream.Pressure.Unit = sUnitName
        End If
        For k = 1 To o.RO_System.Passes.Count
            If intFrom < 0 Then
                intTemp = o.RO_System.Passes.Item(k).Pump.Pressure.Unit_Index
            Else
                intTemp = intFrom
            End If
            If intTemp <> intTo Then
                dblValue = o.RO_System.Passes.Item(k).Pump.Pressure.Value
                dblTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.PressureUnit, dblValue, intTemp, "modRosaMain:ReCalcPressureOnUnit")
                o.RO_System.Passes.Item(k).Pump.Pressure.Value = dblTemp
                o.RO_System.Passes.Item(k).Pump.Pressure.Unit = sUnitName
                o.RO_System.Passes.Item(k).Pump.Pressure.Unit_Index = intTo
            End If
            For j = 1 To o.RO_System.Passes.Item(k).Stages.Count
                If intFrom < 0 Then
                    intTemp = o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BackPressure.Unit_Index
                Else
                    intTemp = intFrom
                End If
                If intTemp <> intTo Then
                    dblValue = o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BackPressure.Value
                    dblTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.PressureUnit, dblValue, intTemp, "modRosaMain:ReCalcPressureOnUnit")
                    o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BackPressure.Value = dblTemp
                    o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BackPressure.Unit = sUnitName
                    o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BackPressure.Unit_Index = intTo
                End If
                If intFrom < 0 Then
                    intTemp = o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BoosterPump.Pressure.Unit_Index
                Else
                    intTemp = intFrom
                End If
                If intTemp <> intTo Then
                    dblValue = o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BoosterPump.Pressure.Value
                    dblTemp = goRosa.ConvertUnit(intTo, cROSAMain.QtyType.PressureUnit, dblValue, intTemp, "modRosaMain:ReCalcPressureOnUnit")
                    o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BoosterPump.Pressure.Value = dblTemp
                    o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BoosterPump.Pressure.Unit = sUnitName
                    o.RO_System.Passes.Item(k).Stages.Item(CStr(j)).BoosterPump.Pressure.Unit_Index = intTo
                End If
            Next j
        Next k
        Exit Sub
EH:
        EH.LogError(Err, "modRosaMain:ReCalcPressureOnUnit")
    End Sub
	
	''' <summary>
	''' Chooses decimals by magnitude. For example, 1234.5 gets 0 decimals, 0.5 gets 2, and 0.005
	''' gets 4. Negative values fall into the last case, so -3 gets 5 decimals.
	''' </summary>
	Public Function getFormatedNum(ByVal dblEntry As Double) As String
        ' Under Option Strict Off this is a culture-dependent string conversion. A comma appears
        ' only when the culture's decimal separator is a comma.
        Dim sReturn As String = dblEntry
        If InStr(1, sReturn, ",") = 0 Then
            ' FormatNumber applies the culture's digit grouping. For example, 1234.5 becomes
            ' "1,235" with a period decimal separator.
            Select Case dblEntry
                Case 0
                    sReturn = FormatNumber(dblEntry, 1)
                Case Is >= 1000
                    sReturn = FormatNumber(dblEntry, 0)
                Case Is >= 0.1
                    sReturn = FormatNumber(dblEntry, 2)
                Case Is >= 0.01
                    sReturn = FormatNumber(dblEntry, 3)
                Case Is >= 0.001
                    sReturn = FormatNumber(dblEntry, 4)
                Case Is < 0.001
                    sReturn = FormatNumber(dblEntry, 5)
            End Select
        Else
            ' Format patterns add no grouping. This branch also gives values from 500 to under
            ' 1000 one decimal, so 750 becomes "750,0" here but "750.00" in the other branch.
            Select Case dblEntry
                Case 0
                    sReturn = Format(dblEntry, "0.0")
                Case Is >= 1000
                    sReturn = Format(dblEntry, "0")
                Case Is >= 500
                    sReturn = Format(dblEntry, "0.0")
                Case Is >= 0.1
                    sReturn = Format(dblEntry, "0.00")
                Case Is >= 0.01
                    sReturn = Format(dblEntry, "0.000")
                Case Is >= 0.001
                    sReturn = Format(dblEntry, "0.0000")
                Case Is < 0.001
                    sReturn = Format(dblEntry, "0.00000")
            End Select
        End If
        getFormatedNum = sReturn
    End Function
    ''' <summary>
    ''' Does a linear search that stops at the first element equal to s. It returns False for an
    ''' empty collection or when nothing matches.
    ''' </summary>
    Private Function priChkColItem(ByRef o As Collection, ByVal s As String) As Boolean
        Dim i As Short
        For i = 1 To o.Count
            If o.Item(i) = s Then
                priChkColItem = True
                Exit For
            End If
        Next
    End Function
End Module
