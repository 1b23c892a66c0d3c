' Prepares the current case's feed water, runs the membrane system calculation engine on it, works
' out water chemistry results for the system and for each pass, and writes detailed and overview
' HTML reports. RunCalcs picks the adjusted or the raw feed according to the scaling settings. It
' converts units for the engine, calls cROSASysCalc.RunSysCalc, then converts back before the
' post-processing. ChkBVal4Boron and ResetBoronConc zero boron in the feed when a membrane has no
' boron B value, and HTMLFile turns the project name into a usable file-name base. Shared cState
' flags steer much of the flow; with a permeate split the method runs twice, and the first run
' sets the split and returns without a report.
Option Strict Off
Option Explicit On 
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports RosaCalcEngine2
Imports System.Xml
Imports System.Globalization
''' <summary>
''' Holds no fields: all input comes through the project argument, the shared cState settings and
''' RosaMain helpers, and results go back through the project, the ByRef file names and
''' oResultsReport.
''' </summary>
Public Class clsRunCalcs
    ' OBJECTIVES:         Drive the calculation engine and create the reports.

    Public Function RunCalcs(ByVal oProject As cROSAProject, ByVal mstrBalCatIon As String, ByVal mstrBalAnion As String, ByRef s1 As String, ByRef s2 As String, ByRef oResultsReport As XmlDocument) As Boolean
        ' Returns True after writing the reports, and also True without reports after the first
        ' run of a permeate split. Returns False when the split dialog is cancelled or when a
        ' runtime error reaches CatchError. s1 and s2 receive the detailed and overview HTML
        ' paths.
        Dim i As Short, j As Short
        Dim k As Short
        Dim m As Short
        Dim lRetVal As Integer
        Dim s As String = ""
        Dim sMsg As String
        Dim iCase As Short
        Dim dblTemperature As Double
        Dim colOutput As Collection
        Dim aName As String
        Dim sReportLanguage As String = ""
        Dim dblConcFlow As Double
        Dim dblStageFeed As Double
        Dim dblFlow2 As Double
        Dim bChange As Boolean
        Dim cSystem As cROSASys
        Dim strFlux As String
        Dim dblTestTemp As Double
        Dim dblSumPermFlows As Double
        Dim bHysteresisCase As Boolean

        ' iCase is read once here, so every oProject(iCase) below refers to the same case for the
        ' whole run.
        iCase = cState.nCurrentCase
        On Error GoTo CatchError

        Dim oROSAFeed As New cROSAFeed

        Dim iScaling As Short
        ' iScaling is 2 only when ions are entered and ScalingType is 1 or 2. It is 1 when ions
        ' are not entered or ScalingType is 0. Any other ScalingType leaves it at 0, which also
        ' takes the unadjusted-feed branch below.
        If (Not oProject(iCase).EnterIons) Then
            iScaling = 1
        Else
            Select Case oProject(iCase).ScalingType
                Case 0
                    iScaling = 1
                Case 1
                    iScaling = 2
                Case 2
                    iScaling = 2
                Case Else
            End Select

        End If
        ' The scaling branch feeds the engine from Fed_Adjusted; the other branch uses WaterFed
        ' and clears AcidAdded.
        If iScaling = 2 Then

            If (oProject(iCase).ScalingType = 0) Then oProject(iCase).AcidAdded.Value = 0.0#

            ' Check whether boron is present
            If ChkBVal4Boron(oProject(iCase).RO_System) Then 'IF B is present and no data
                ' Fed_Adjusted is reset with False and WaterFed with True, so only the WaterFed
                ' call can show the boron notice.
                ResetBoronConc(oProject(iCase).Fed_Adjusted, False)
                ResetBoronConc(oProject(iCase).WaterFed, True)
            End If

            ' Each feed follows the same order: OH from pH, ion balance with the chosen balancing
            ' cation and anion, CO2 gas equilibrium, then CpWaterData with the system feed stream.
            oProject(iCase).Fed_Adjusted.CalOHonPH()
            oProject(iCase).Fed_Adjusted.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
            oProject(iCase).Fed_Adjusted.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, 0.00000001, 0.00000001)
            oProject(iCase).CpWaterData(oProject(iCase).Fed_Adjusted, oProject(iCase).RO_System.feed_stream, True)

            s = "Calculation to be done with scaling feed[2]."
        Else
            oProject(iCase).AcidAdded.Value = 0.0#
            If oProject(iCase).EnterIons Then

                Dim ii As Short = 1
                Dim nWaterfeeds As Short = oProject(iCase).WaterFeeds.Count
                While ii <= nWaterfeeds
                    ' Each entered water feed is balanced before CalWaterMixture rebuilds the
                    ' mixture, so the mixture is computed from balanced feeds.
                    oProject(iCase).WaterFeeds.Item(ii).CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
                    ii += 1
                End While
                ' Feed may be a mixture: recalculate the stream
                oProject(iCase).CalWaterMixture("RunCalcs")

                ' The boron reset comes after the mixture and acts on the WaterFed that is then
                ' balanced and passed to CpWaterData.
                If ChkBVal4Boron(oProject(iCase).RO_System) Then 'IF B is present and no data
                    ResetBoronConc(oProject(iCase).WaterFed, True)
                End If

                oProject(iCase).WaterFed.CalOHonPH()
                oProject(iCase).WaterFed.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
                oProject(iCase).WaterFed.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, 0.00000001, 0.00000001)
                ' The feed temperature is converted from the project unit to unit index 1 before
                ' it is passed to the LSI and Stiff Davis calculations.
                dblTemperature = RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, oProject(iCase).WaterFed.Temperature.Value, oProject.Temperature_Unit, "RunCalcs")
                oProject(iCase).WaterFed.Lsi = oROSAFeed.CalcLSIonWaterConc(oProject(iCase).WaterFed, 1.0#, dblTemperature, lRetVal, sMsg)

                oProject(iCase).WaterFed.StiffDavis = oProject(iCase).CalStiffDavis(-1, dblTemperature, oProject(iCase).WaterFed.pH, oProject(iCase).WaterFed)
                oProject(iCase).CalcSaturation(oProject(iCase).WaterFed, "RunCalcs")

                oProject(iCase).CpWaterData(oProject(iCase).WaterFed, oProject(iCase).RO_System.feed_stream, True)
            Else ' NOT using ions in feed

                oProject(iCase).WaterFed.CalOHonPH()
                oProject(iCase).WaterFed.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
                oProject(iCase).WaterFed.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, 0.00000001, 0.00000001)
                oProject(iCase).CpWaterData(oProject(iCase).WaterFed, oProject(iCase).RO_System.feed_stream, True)
            End If
        End If

        ' From here up to the engine call, values are in the engine's units; ConvUnitBackFromCalc
        ' reverses this after the call.
        RosaMain.ConvUnitForCalc(oProject(iCase))

        ' With temperature unit index 2, both run temperatures go through cState.FtoC; with any
        ' other index they are copied unchanged.
        If cState.nTemperatureUnitIndex = 2 Then
            cState.dRunTempC = cState.FtoC(cState.dTemperature)
            cState.dHysteresisRunTempC = cState.FtoC(oProject(iCase).HysteresisMaxTemp.Value)
        Else
            cState.dRunTempC = cState.dTemperature
            cState.dHysteresisRunTempC = oProject(iCase).HysteresisMaxTemp.Value
        End If

        ' ******** Set proper initial pressures for the first stage pump of each pass.

        oProject(iCase).RO_System.Passes(1).permeate_stream.Flow.Unit_Index = oProject.Flow_Unit_Idx
        ' A pass whose first stage has a positive booster pump pressure gets its own pump pressure
        ' set to 0 before the run.
        For i = 1 To oProject(iCase).RO_System.Passes.Count
            If (oProject(iCase).RO_System.Passes(i).Stages("1").BoosterPump.Pressure.Value > 0.0#) Then oProject(iCase).RO_System.Passes(i).Pump.Pressure.Value = 0.0#
        Next i
        oProject(iCase).RO_System.Passes(1).Stages("1").feed_stream.Flow.Value = oProject(iCase).RO_System.Passes(1).feed_stream.Flow.Value
        'Set Project widget objects
        RosaMain.AssignWidgetObjects2Proj(oProject(iCase))
        RosaMain.AssignStreamID(oProject(iCase))

        ' Only stages with a positive plumbing pressure drop take the project-wide PressureDrop; a
        ' stage at 0 stays at 0.
        For i = 1 To oProject(iCase).RO_System.Passes.Count
            For j = 1 To oProject(iCase).RO_System.Passes(i).Stages.Count
                If (oProject(iCase).RO_System.Passes(i).Stages(j).PressDropInPlumbing.Value > 0.0#) Then oProject(iCase).RO_System.Passes(i).Stages(j).PressDropInPlumbing.Value = oProject(iCase).PressureDrop.Value
            Next
        Next
        'Reset NH3 gas 
        cAmmonium.FreeNH3 = 0.0#
        ' Impurity 1 of WaterFed is read as the ammonia input. When it is positive, it is replaced
        ' with the value cAmmonium.NH4Ion gives for the feed pH and cState.dTemperature; zero or
        ' negative is left alone.
        Dim dblNH3Concn As Double = oProject(iCase).WaterFed.Impurities.Item(1).Concentration.Value

        Dim dblNH4 As Double
        If dblNH3Concn > 0 Then
            dblNH4 = cAmmonium.NH4Ion(oProject(iCase).WaterFed.pH, dblNH3Concn, cState.dTemperature)
            oProject(iCase).WaterFed.Impurities.Item(1).Concentration.Value = dblNH4
        End If

        ' In read-only mode the List* calls here and the engine log lines below are both skipped.
        If Not cState.bReadOnly Then
            oProject.ListFeedData()
            oProject.ListScalingData()
            oProject.ListSystemData()

            oProject.ListConfigurationData()
        End If

        ' On the first run of a permeate split, the system feed takes the pass 1 feed flow.
        If (cState.bPermeateSplit And Not cState.bPermeateSplitComputed) Then
            oProject(iCase).RO_System.feed_stream.Flow.Value = oProject(iCase).RO_System.Passes(1).feed_stream.Flow.Value
        End If
        ' These are captured after the unit conversion. So dblStageFeed (the pass 1 feed) and
        ' dblConcFlow (the pass 1 stage 1 feed) are in engine units and must be converted before
        ' they are restored.
        bHysteresisCase = oProject(iCase).bHysteresis
        dblFlow2 = oProject(iCase).RO_System.Passes(1).permeate_stream.Flow.Value
        dblStageFeed = oProject(iCase).RO_System.Passes(1).feed_stream.Flow.Value
        dblConcFlow = oProject(iCase).RO_System.Passes(1).Stages(1).feed_stream.Flow.Value
        If cState.nPasses > 1 Then dblSumPermFlows = oProject(iCase).RO_System.Passes(2).permeate_stream.Flow.Value

        ' Issue the call to the calculation engine
        Dim oSysReport As New XmlDocument
        Dim oCalcSys As New cROSASysCalc

        Dim ErrMsg As String
        ' RunSysCalc returns a collection of message strings, logged below, and is given the
        ' hysteresis flag and the hysteresis temperature set above.
        colOutput = oCalcSys.RunSysCalc(oProject(iCase).RO_System, oSysReport, bHysteresisCase, cState.dHysteresisRunTempC)
        PrintLine(RosaMain.LogFile, "Returned from CalcEngine.")


        'Check if the lead pressure vessel in the first stage exceeds
        'the pressure limit. If it does, send an error message
        If oProject(iCase).RO_System.Passes(1).Stages(1).PressureVessels(1).feed_stream.Pressure.Value > 1990.0# Then
            ' The check runs before ConvUnitBackFromCalc, so it reads the pressure as the engine
            ' left it. Under the zh-CN culture the text is replaced by the MaxPressErr resource.
            ' After the message the run still continues to the report.
            ErrMsg = "ROSA could not find a solution with a feed pressure less than 2000 psi (137.9 bar). "
            ErrMsg &= "Please reevaluate the design. Possible remedies include adding more active area and/or "
            ErrMsg &= "distributing the feed flow per stage among more parallel vessels."
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then ErrMsg = RosaMain.rm.GetString("MaxPressErr")
            MessageBox.Show(ErrMsg, "CalcEngine", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        If Not cState.bReadOnly Then
            ' Only non-empty messages are logged, each prefixed with its position, e.g. "3) text".
            For i = 1 To colOutput.Count
                s = colOutput(i)
                If s <> "" Then
                    PrintLine(RosaMain.LogFile, i & ") " & s)
                End If
            Next
        End If
        ' The project values return to display units here; the two saved pass 1 flows are locals,
        ' so they are converted separately.
        RosaMain.ConvUnitBackFromCalc(oProject, iCase, False)
        ' The design's pass 1 feeds, taken in gpm for the engine, are put back in the display unit.
        dblStageFeed = RosaMain.goRosa.ConvertUnit(oProject.Flow_Unit_Idx, cROSAMain.QtyType.flowunit, dblStageFeed, 1, "RunCalcs")
        dblConcFlow = RosaMain.goRosa.ConvertUnit(oProject.Flow_Unit_Idx, cROSAMain.QtyType.flowunit, dblConcFlow, 1, "RunCalcs")
        ' Restore the values of stage 1 permeate flow rate, system recovery, and total permeate flow
        If (cState.bPermeateSplit And Not cState.bPermeateSplitComputed) Then
            ' This run makes no report: the design's pass 1 feeds come back at once.
            oProject(iCase).RO_System.Passes(1).feed_stream.Flow.Value = dblStageFeed
            oProject(iCase).RO_System.Passes(1).Stages(1).feed_stream.Flow.Value = dblConcFlow
            ' The split flow is set only when stage 1 has a positive booster pressure, e.g. a pass
            ' 1 permeate of 100 times a PermeateSplitPercent of 0.3, multiplied as stored, gives
            ' 30.
            If oProject(iCase).RO_System.Passes(1).Stages(1).BoosterPump.Pressure.Value > 0.0# Then
                oProject(iCase).RO_System.Passes(1).PermeateSplitFlow.Value = oProject(iCase).RO_System.Passes(1).permeate_stream.Flow.Value * oProject(iCase).RO_System.Passes(1).PermeateSplitPercent
            End If
            ' frmPermSplit works on pass 1, and in batch mode its RunCalcs runs without showing
            ' the dialog. On cancel, bPermeateSplitComputed stays False, so the next run starts
            ' the split again; otherwise the flag is set and the next run takes the other branch.
            Dim fdPermSplit As New frmPermSplit(oProject(iCase).RO_System.Passes(1), oProject.Flow_Unit_Idx, oProject.sFlowUnit)
            If cState.bBatchMode Then
                fdPermSplit.RunCalcs()
            Else
                fdPermSplit.ShowDialog()
            End If
            Dim bPermSplitCancel As Boolean = fdPermSplit.bCancel
            fdPermSplit.Dispose()
            If bPermSplitCancel = True Then Return False

            cState.bPermeateSplitComputed = True
            Return True
        Else
            ' Only on the second run of a split are the pass 1 stage flows rebuilt. E.g. a system
            ' feed of 200 and a stage 1 permeate of 70 give a stage 1 concentrate of 130, which
            ' becomes the stage 2 feed, and so on down the pass.
            If cState.bPermeateSplit Then
                ' Set values for total permeate and recovery based on user's request for permeate split
                oProject(iCase).RO_System.Passes(1).Stages(1).Concentrate_Stream.Flow.Value = oProject(iCase).RO_System.feed_stream.Flow.Value - oProject(iCase).RO_System.Passes(1).Stages(1).permeate_stream.Flow.Value
                For i = 1 To oProject(iCase).RO_System.Passes(1).Stages.Count - 1
                    oProject(iCase).RO_System.Passes(1).Stages(i + 1).feed_stream.Flow.Value = oProject(iCase).RO_System.Passes(1).Stages(i).Concentrate_Stream.Flow.Value
                Next
                ' Stage 2's lead vessel takes stage 1's concentrate pressure as its feed pressure.
                oProject(iCase).RO_System.Passes(1).Stages(2).PressureVessels(1).feed_stream.Pressure.Value = oProject(iCase).RO_System.Passes(1).Stages(1).Concentrate_Stream.Pressure.Value
                Dim dblPermFlow1 As Double = 0.0#
                ' The pass 1 permeate is written on every iteration as a running sum, so its last
                ' value is the total, e.g. 70 + 40 = 110.
                For i = 1 To oProject(iCase).RO_System.Passes(1).Stages.Count
                    dblPermFlow1 += oProject(iCase).RO_System.Passes(1).Stages(i).permeate_stream.Flow.Value
                    oProject(iCase).RO_System.Passes(1).permeate_stream.Flow.Value = dblPermFlow1
                Next

                ' System permeate is pass 2 permeate plus the split flow taken from pass 1, and the recovery is that over the system feed.
                oProject(iCase).RO_System.permeate_stream.Flow.Value = oProject(iCase).RO_System.Passes(2).permeate_stream.Flow.Value + oProject(iCase).RO_System.Passes(1).PermeateSplitFlow.Value
                ' E.g. a pass 2 permeate of 60 plus a split of 30 over a system feed of 200 gives
                ' a recovery of 0.45.
                oProject(iCase).RO_System.Recovery = oProject(iCase).RO_System.permeate_stream.Flow.Value / oProject(iCase).RO_System.feed_stream.Flow.Value
                ' Stage 1 permeate is overwritten with the split flow only after it has been used
                ' above for the concentrate and the pass total.
                oProject(iCase).RO_System.Passes(1).Stages(1).permeate_stream.Flow.Value = oProject(iCase).RO_System.Passes(1).PermeateSplitFlow.Value
            End If
        End If
        RosaMain.CalcFlux4Report(oProject, iCase)

        'Clean up the Design Info collection from all calcs

        For j = 1 To oProject(iCase).RO_System.Passes.Count
            ' Items are removed from the last index down, so each Remove leaves the indices still
            ' to be visited valid; counting up from 1 would skip every second item.
            For i = oProject(iCase).RO_System.Passes(j).DesignInfo.Count To 1 Step -1
                oProject(iCase).RO_System.Passes(j).DesignInfo.Remove(i)
            Next
        Next
        ' The zero-flux and temperature notes always go to pass 1's DesignInfo, which was just
        ' emptied.
        If (oProject(iCase).HasZeroFlux(0.0)) Then
            strFlux = "ZeroFlux"
            oProject(iCase).RO_System.Passes(1).DesignInfo.Add(strFlux)
        End If
        '****Check Temperature Range Beg*****
        Dim strTemp As String

        dblTemperature = RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, oProject(iCase).RO_System.feed_stream.Temperature.Value, oProject.Temperature_Unit, "RunCalcs")
        dblTestTemp = dblTemperature
        ' chkTemperature returns a note and sets bChange; the note is kept only when it is
        ' non-empty and bChange is True.
        strTemp = RosaMain.chkTemperature(dblTestTemp, oProject.Temperature_Unit, bChange)
        If strTemp > "" And bChange Then
            oProject(iCase).RO_System.Passes(1).DesignInfo.Add(strTemp)
        End If

        '****Calculate the system concentrate and permeate results*****
        cSystem = oProject(iCase).RO_System

        ' The system permeate and concentrate are balanced first, then get saturation, LSI and
        ' Stiff Davis at their own temperatures converted to unit index 1.
        oProject(iCase).RO_System.permeate_stream.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
        oProject(iCase).RO_System.Concentrate_Stream.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)

        oProject(iCase).CalcSaturation(cSystem.Concentrate_Stream, "frmMain:RunCalcs")
        dblTestTemp = RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, cSystem.Concentrate_Stream.Temperature.Value, oProject.Temperature_Unit, "RunCalcs")
        cSystem.Concentrate_Stream.Lsi = oROSAFeed.CalcLSIonWaterConc(cSystem.Concentrate_Stream, 1.0#, dblTestTemp, lRetVal, sMsg)
        cSystem.Concentrate_Stream.StiffDavis = oProject(iCase).CalStiffDavis(-1, dblTestTemp, cSystem.Concentrate_Stream.pH, cSystem.Concentrate_Stream)

        oProject(iCase).CalcSaturation(cSystem.permeate_stream, "frmMain:RunCalcs")
        dblTestTemp = RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, cSystem.permeate_stream.Temperature.Value, oProject.Temperature_Unit, "RunCalcs")
        cSystem.permeate_stream.Lsi = oROSAFeed.CalcLSIonWaterConc(cSystem.permeate_stream, 1.0#, dblTestTemp, lRetVal, sMsg)
        cSystem.permeate_stream.StiffDavis = oProject(iCase).CalStiffDavis(-1, dblTestTemp, cSystem.permeate_stream.pH, cSystem.permeate_stream)
        ' This only drops the local reference; the computed values stay on
        ' oProject(iCase).RO_System.
        cSystem = Nothing

        'Calculate the LSI and Stiff Davis index for the permeate and concentrate streams of each pass

        For k = 1 To oProject(iCase).RO_System.Passes.Count

            'System Pass concentrate
            oProject(iCase).RO_System.Passes(k).Concentrate_Stream.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)

            ' Each pass repeats the system-level steps on its concentrate and permeate. It then
            ' redoes CO2 equilibrium on the permeate, concentrate and feed with the RosaMain trace
            ' carbonate and bicarbonate values.
            Dim oSysPass As cSystemPass = oProject(iCase).RO_System.Passes(k)
            oProject(iCase).CalcSaturation(oSysPass.Concentrate_Stream, "frmMain:RunCalcs")
            dblTestTemp = RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, oSysPass.Concentrate_Stream.Temperature.Value, oProject.Temperature_Unit, "RunCalcs")
            oSysPass.Concentrate_Stream.Lsi = oROSAFeed.CalcLSIonWaterConc(oSysPass.Concentrate_Stream, 1.0#, dblTestTemp, lRetVal, sMsg)
            oSysPass.Concentrate_Stream.StiffDavis = oProject(iCase).CalStiffDavis(-1, dblTestTemp, oSysPass.Concentrate_Stream.pH, oSysPass.Concentrate_Stream)

            'System  pass permeate
            oProject(iCase).RO_System.Passes(k).permeate_stream.CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
            oProject(iCase).CalcSaturation(oSysPass.permeate_stream, "frmMain:RunCalcs")
            dblTestTemp = RosaMain.goRosa.ConvertUnit(1, cROSAMain.QtyType.TemperatureUnit, oSysPass.permeate_stream.Temperature.Value, oProject.Temperature_Unit, "RunCalcs")
            oSysPass.permeate_stream.Lsi = oROSAFeed.CalcLSIonWaterConc(oSysPass.permeate_stream, 1.0#, dblTestTemp, lRetVal, sMsg)
            oSysPass.permeate_stream.StiffDavis = oProject(iCase).CalStiffDavis(-1, dblTestTemp, oSysPass.permeate_stream.pH, oSysPass.permeate_stream)

            'Calc the CO2 gas equilibrium
            oSysPass.permeate_stream.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
            oSysPass.Concentrate_Stream.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
            oSysPass.feed_stream.CalBalanceIonConc(mstrBalCatIon, mstrBalAnion, "frmMain:RunCalcs")
            oSysPass.feed_stream.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)

            ' TDS is set to 0 on the three pass streams here, and below on WaterFed, the system
            ' streams, each stage, the first vessel of each stage and that vessel's elements.
            oSysPass.feed_stream.TDS.Value = 0.0#
            oSysPass.permeate_stream.TDS.Value = 0.0#
            oSysPass.Concentrate_Stream.TDS.Value = 0.0#
            oSysPass = Nothing

            'System  pass guideline values
            RosaMain.chkGuidline(oProject(iCase).RO_System.Passes(k), oProject(iCase).SmallCommercial)

            ' Only the stage 1 feed is rebalanced. The system and pass TDS resets repeat on every
            ' stage iteration with the same result, and only PressureVessels(1) of each stage is
            ' touched.
            oProject(iCase).WaterFed.TDS.Value = 0.0#
            For j = 1 To oProject(iCase).RO_System.Passes(k).Stages.Count
                If (j = 1) Then
                    oProject(iCase).RO_System.Passes(k).Stages(j).feed_stream.CalBalanceIonConc(mstrBalCatIon, mstrBalAnion, "frmMain:RunCalcs")
                    oProject(iCase).RO_System.Passes(k).Stages(j).feed_stream.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lRetVal, sMsg, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
                End If
                oProject(iCase).RO_System.feed_stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Concentrate_Stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.permeate_stream.TDS.Value = 0.0#

                oProject(iCase).RO_System.Passes(k).feed_stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Passes(k).Concentrate_Stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Passes(k).permeate_stream.TDS.Value = 0.0#

                oProject(iCase).RO_System.Passes(k).Stages(j).feed_stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Passes(k).Stages(j).Concentrate_Stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Passes(k).Stages(j).permeate_stream.TDS.Value = 0.0#

                oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).feed_stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).permeate_stream.TDS.Value = 0.0#
                oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).Concentrate_Stream.TDS.Value = 0.0#


                For m = 1 To oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).Elements.Count

                    oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).Elements(m).feed_stream.TDS.Value = 0.0#
                    oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).Elements(m).permeate_stream.TDS.Value = 0.0#
                    oProject(iCase).RO_System.Passes(k).Stages(j).PressureVessels(1).Elements(m).Concentrate_Stream.TDS.Value = 0.0#

                Next
            Next

            ' The pass whose PassNum equals the pass count supplies the system's Equi_CO2 values.
            If oProject(iCase).RO_System.Passes(k).PassNum = oProject(iCase).RO_System.Passes.Count Then
                oProject(iCase).RO_System.Concentrate_Stream.Equi_CO2 = oProject(iCase).RO_System.Passes(k).Concentrate_Stream.Equi_CO2
                oProject(iCase).RO_System.permeate_stream.Equi_CO2 = oProject(iCase).RO_System.Passes(k).permeate_stream.Equi_CO2
            End If

        Next


        Dim sDate As String
        Dim sXlsFile As String
        Dim sName As String
        Dim oReport As cReport
        sDate = CStr(System.DateTime.Today)

        ' The name is trimmed, cut to 50 characters and passed through HTMLFile, then the item
        ' number is added in two digits. E.g. "Plant A/B" with ItemNum 3 gives "Plant A_B03", and
        ' batch run 2 adds "B2".
        If Len(Trim(oProject.Proj_Name)) > 50 Then
            sName = Left(Trim(oProject.Proj_Name), 50)
        Else
            sName = Trim(oProject.Proj_Name)
        End If
        sName = HTMLFile(sName)

        ' Default-folder output also sets the current target folder. Otherwise the input file's
        ' folder is used when that option is on and the input folder is known; if not, the
        ' existing target folder stays.
        If cState.bSaveOutputFilesInDefaultFolder Then
            sXlsFile = cState.sDefaultFolder & "\" & sName & Format(oProject(iCase).ItemNum, "00")
            cState.sCurrentTargetOutputFolder = cState.sDefaultFolder
        Else
            If cState.bSaveOutputFilesInSameAsInputFileFolder Then
                If cState.sCurrentTargetInputFolder <> "" Then
                    cState.sCurrentTargetOutputFolder = cState.sCurrentTargetInputFolder
                End If
            End If
            sXlsFile = cState.sCurrentTargetOutputFolder & "\" & sName & Format(oProject(iCase).ItemNum, "00")
        End If
        If cState.bBatchMode Then
            sXlsFile = sXlsFile & "B" & cState.nCurrentBatchNum.ToString
        End If
        oReport = New cReport

        aName = "ROSA " & cState.sVersion & " ConfigDB " & cState.sConfigDBver
        ' GenResults fills oResultsReport while pass 1 still holds the engine's feeds; both
        ' CreateReport calls then read that same document.
        oReport.GenResults(oProject, iCase, aName, oResultsReport)
        ' The report has the engine's pass 1 feeds (with any recycle); the design's come back now.
        oProject(iCase).RO_System.Passes(1).feed_stream.Flow.Value = dblStageFeed
        oProject(iCase).RO_System.Passes(1).Stages(1).feed_stream.Flow.Value = dblConcFlow

        Dim sLangFile As String
        ' The report language maps en-US, zh-CN and es to the suffixes EN, ZH and ES of the XSLT
        ' template names, e.g. ROSADetailedES.xslt. Any other setting leaves sReportLanguage as
        ' initialised, so the template names get no language suffix.
        sLangFile = clsAppRegistry.GetReportLanguage


        If sLangFile = "en-US" Then sReportLanguage = "EN"
        If sLangFile = "zh-CN" Then sReportLanguage = "ZH"
        If sLangFile = "es" Then sReportLanguage = "ES"

        'Create the report files and store their names for later use

        oReport.CreateReport(oResultsReport, sXlsFile & "Detail.html", aName, "ROSADetailed" & sReportLanguage & ".xslt", sReportLanguage)
        oReport.CreateReport(oResultsReport, sXlsFile & "Overview.html", aName, "ROSAOverview" & sReportLanguage & ".xslt", sReportLanguage)
        ' ResultFileName keeps the base path alone and ResultOverviewFileName adds "Overview"
        ' without ".html"; s1 and s2 carry the full file names.
        oProject(iCase).ResultFileName = sXlsFile
        oProject(iCase).ResultOverviewFileName = sXlsFile & "Overview"
        s1 = sXlsFile & "Detail.html"
        s2 = sXlsFile & "Overview.html"

        ' gblnDataChanged is raised only after a complete run that wrote both reports.
        SHELLFOR.gblnDataChanged = True
        Return True

' Any runtime error after the On Error line jumps here, is logged under this method's name and
' returns False; the Return True above keeps normal runs from reaching it.
CatchError:
        RosaMain.EH.LogError(Err(), "clsRunCalcs:RunCalcs")
        Return False
    End Function

    ''' <summary>
    ''' Checks only the first element of vessel "1" in every stage of every pass, and skips stages
    ''' whose vessel has no elements. For each index up to the Ca list count, it looks at the Ca, Mg
    ''' and Na B-value entries at that index. Any entry named H3BO3 or H2BO3 with a zero Qty makes
    ''' the result True, and the loops do not stop early.
    ''' </summary>
    Private Function ChkBVal4Boron(ByRef o As cROSASys) As Boolean
        ' Returns True if a membrane in the design has no B value for boron
        On Error GoTo CatchError
        Dim i As Short
        Dim j As Short
        Dim m As Short

        Dim bBValue As Boolean = False

        For j = 1 To o.Passes.Count
            For m = 1 To o.Passes(j).Stages.Count
                If (o.Passes(j).Stages(m).PressureVessels("1").Elements.Count > 0) Then
                    With o.Passes(j).Stages(m).PressureVessels("1").Elements(1)
                        For i = 1 To .Membrane.B_value_Ca_stream.Count
                            If (.Membrane.B_value_Ca_stream(i).Component.C_Name = "H3BO3" Or .Membrane.B_value_Ca_stream(i).Component.C_Name = "H2BO3") And .Membrane.B_value_Ca_stream(i).Qty.Value = 0.0# Then
                                bBValue = True
                            End If
                            If (.Membrane.B_value_Mg_stream(i).Component.C_Name = "H3BO3" Or .Membrane.B_value_Mg_stream(i).Component.C_Name = "H2BO3") And .Membrane.B_value_Mg_stream(i).Qty.Value = 0.0# Then
                                bBValue = True
                            End If
                            If (.Membrane.B_value_Na_stream(i).Component.C_Name = "H3BO3" Or .Membrane.B_value_Na_stream(i).Component.C_Name = "H2BO3") And .Membrane.B_value_Na_stream(i).Qty.Value = 0.0# Then
                                bBValue = True
                            End If
                        Next
                    End With
                End If
            Next
        Next

        Return bBValue
' After logging, the function ends without assigning a result, so it returns False and the callers
' leave boron in the feed.
CatchError:
        RosaMain.EH.LogError(Err(), "clsRunCalcs:ChkBVal4Boron")
    End Function

    ''' <summary>
    ''' Finds H3BO3 and H2BO3 by name. For the raw feed (blnFed True) it shows a notice when their
    ''' combined concentration is above 0, using resource strings under the zh-CN culture. The three
    ''' concentration values of both solutes are zeroed only when both indices are above 1, and
    ''' nothing is done when the water has no impurities.
    ''' </summary>
    Private Sub ResetBoronConc(ByRef o As cWater, ByVal blnFed As Boolean)
        On Error GoTo CatchError
        Dim lH3BO3 As Short
        Dim lH2BO3 As Short

        If Not IsNothing(o) And o.Impurities.Count > 0 Then
            lH3BO3 = o.fdSoluteIndex("H3BO3")
            lH2BO3 = o.fdSoluteIndex("H2BO3")

            If blnFed Then
                If o.Impurities.Item(lH3BO3).Concentration.Value + o.Impurities.Item(lH2BO3).Concentration.Value > 0 Then
                    Dim sMsg As String
                    Dim sMsg1 As String
                    sMsg = "Relevant technical data is not yet available for removal of "
                    sMsg = sMsg & "boron with one of the membranes specified in your design."
                    sMsg = sMsg & vbCrLf & "Boron is thus ignored in the calculation that follows."
                    sMsg1 = "Boron Notification"
                    If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                        sMsg = RosaMain.rm.GetString("BoronMsg")
                        sMsg1 = RosaMain.rm.GetString("BoronTitle")
                    End If
                    MessageBox.Show(sMsg, sMsg1, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            If lH3BO3 > 1 And lH2BO3 > 1 Then

                o.Impurities.Item(lH3BO3).Concentration.Value = 0.0#
                o.Impurities.Item(lH3BO3).Equiv_Conc.Value = 0.0#
                o.Impurities.Item(lH3BO3).Balance_Conc.Value = 0.0#

                o.Impurities.Item(lH2BO3).Concentration.Value = 0.0#
                o.Impurities.Item(lH2BO3).Equiv_Conc.Value = 0.0#
                o.Impurities.Item(lH2BO3).Balance_Conc.Value = 0.0#

            End If
        End If
        ' Exit Sub keeps the normal path out of the error logging below.
        Exit Sub
CatchError:
        RosaMain.EH.LogError(Err(), "clsRunCalcs:ResetBoronConc")

    End Sub

    ''' <summary>
    ''' Replaces each of the listed characters with an underscore and keeps all others, e.g.
    ''' "A&amp;B/C?" becomes "A_B_C_". The result is the base of the report file names.
    ''' </summary>
    Private Function HTMLFile(ByVal sEntry As String) As String
        sEntry = Replace(sEntry, "`", "_")
        sEntry = Replace(sEntry, "~", "_")
        sEntry = Replace(sEntry, "<", "_")
        sEntry = Replace(sEntry, ">", "_")
        sEntry = Replace(sEntry, "&", "_")
        sEntry = Replace(sEntry, "@", "_")
        sEntry = Replace(sEntry, "=", "_")
        sEntry = Replace(sEntry, "+", "_")
        sEntry = Replace(sEntry, "|", "_")
        sEntry = Replace(sEntry, "\", "_")
        sEntry = Replace(sEntry, "/", "_")
        sEntry = Replace(sEntry, "?", "_")
        sEntry = Replace(sEntry, ",", "_")
        sEntry = Replace(sEntry, "%", "_")

        HTMLFile = sEntry
    End Function

End Class
