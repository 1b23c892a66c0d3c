''' <summary>
''' The desktop program's value and collection types at work in its own routines: a pass built
''' and cut back stage by stage, a flow-unit change over a case, and the Scaling tab's feed
''' adjustment (cROSAFeed). These read the shipped configuration database through RosaMain's
''' module globals, so they share the "RosaMain" collection.
''' </summary>
<Collection("RosaMain")>
Public Class TypesTests
    Inherits ConfigDbTest

    <Fact>
    Public Sub PassIsBuiltAndCutBackStageByStage()
        Dim oPass As New cSystemPass
        Dim sProd As String = RosaMain.goElementProd(1).RName

        ' success returns no text
        Assert.Null(RosaMain.AddStage2Pass(oPass, sProd))
        Assert.Null(RosaMain.AddStage2Pass(oPass, sProd))

        ' stages are keyed by their number; the second is fed by the first one's concentrate
        Assert.Equal(2, oPass.Stages.Count)
        Assert.Equal(2, oPass.Stages.Item("2").ID)
        Assert.Equal(CShort(enumFlowSource.FW_StageConcentrate), oPass.Stages(2).Feed_source_type)
        Assert.Equal(sProd, oPass.Stages(1).PressureVessels(1).Elements(1).ProdName)
        ' the new stage starts as a copy of the last one, its own vessel "1" being copied onto
        Assert.Equal(1, oPass.Stages(2).Num_PVs)
        Assert.Equal(1, oPass.Stages(2).PressureVessels.Item("1").Elements.Count)
        Dim sNames As String = ""
        For Each oStage As cStage In oPass.Stages
            sNames &= oStage.Stage_Name & ";"
        Next
        Assert.Equal("Stage 1;Stage 2;", sNames)

        ' only the last stage may go; the first stage then takes over its concentrate destination
        oPass.Stages(1).Concentrate_destination_type = enumFlowDestination.FD_Stage
        oPass.Stages(1).Concentrate_Destination_Idx = 2
        oPass.Stages(2).Concentrate_destination_type = ROSAruntime.PASS_CONCENTRATE_OUTPUT
        Assert.Equal("Only the last stage can be removed from this form.", RosaMain.RmStageinPass(oPass, 1))
        Assert.Null(RosaMain.RmStageinPass(oPass, 2))
        Assert.Equal(1, oPass.Stages.Count)
        Assert.Equal(ROSAruntime.PASS_CONCENTRATE_OUTPUT, oPass.Stages(1).Concentrate_destination_type)
    End Sub

    <Fact>
    Public Sub FlowUnitChangeConvertsEachQuantityFromItsOwnUnit()
        Dim o As New cROSAProjItem
        o.RO_System.Passes.Add(New cSystemPass, "1")
        o.WaterFed.Flow.Value = 10
        o.WaterFed.Flow.Unit_Index = 1
        o.RO_System.feed_stream.Flow.Value = 5
        o.RO_System.feed_stream.Flow.Unit_Index = 2

        ' -1: every flow is converted from the unit it holds, so one already in the target unit
        ' keeps its value (flow unit 2 is 1440 times unit 1)
        RosaMain.goRosa.ReCalcProjOnConvUnit(o, -1, 2, "gpd", cROSAMain.QtyType.flowunit)

        Assert.Equal(14400.0, o.WaterFed.Flow.Value, 6)
        Assert.Equal(CShort(2), o.WaterFed.Flow.Unit_Index)
        Assert.Equal("gpd", o.WaterFed.Flow.Unit)
        Assert.Equal(5.0, o.RO_System.feed_stream.Flow.Value, 6)
    End Sub

    <Fact>
    Public Sub ScalingDosesAcidToTargetPhAndIndex()
        Dim o As New cROSAProjItem
        Dim oFeed As New cROSAFeed
        Dim lErr As Integer, sErr As String = ""
        RosaMain.goRosa.GetWaterImpurityDataXML(o.WaterFed, RosaMain.goConfigDB)
        SetConc(o.WaterFed, "Ca", 80) : SetConc(o.WaterFed, "Mg", 20) : SetConc(o.WaterFed, "Na", 100)
        SetConc(o.WaterFed, "HCO3", 250) : SetConc(o.WaterFed, "SO4", 100) : SetConc(o.WaterFed, "Cl", 150)
        o.WaterFed.pH = 7.8
        o.WaterFed.TDS.Value = 700
        o.WaterFed.Temperature.Value = 25
        o.WaterFed.Temperature.Unit_Index = 1
        o.ScalingRecovery = 0.75
        o.Dosing_Chem.RName = "H2SO4"
        o.SpareSalts = RosaMain.goSpareSalts

        ' no chemicals: the adjusted feed keeps the feed pH, the concentrate is 4 times as strong
        oFeed.CalcScaling("test", o, cROSAFeed.TypeScaling.SItoSD, 25, 7.8, 0, 0, 0, "Na", "Cl", lErr, sErr, 20, 0.02, 1)
        Assert.Equal(0, lErr)
        Assert.Equal(7.8, o.Fed_Adjusted.pH, 6)
        Assert.Equal(0.0, o.AcidAdded.Value, 6)
        Assert.Equal(320.0, Conc(o.Fed_Rejected, "Ca"), 6)
        Assert.True(o.Fed_Rejected.Lsi > o.WaterFed.Lsi)

        ' acid to pH 6.8: bicarbonate turns into CO2, sulfate is added
        oFeed.CalcScaling("test", o, cROSAFeed.TypeScaling.pHonly, 25, 6.8, 0, 0, 0, "Na", "Cl", lErr, sErr, 20, 0.02, 1)
        Assert.Equal(0, lErr)
        Assert.Equal(6.8, o.Fed_Adjusted.pH, 6)
        Assert.True(Conc(o.Fed_Adjusted, "HCO3") < 250)
        Assert.True(Conc(o.Fed_Adjusted, "SO4") > 100)
        Assert.True(o.AcidAdded.Value > 0)

        ' a target concentrate LSI is met within the allowance; an unreachable one is an error
        oFeed.CalcScaling("test", o, cROSAFeed.TypeScaling.intLSI, 25, 0, 0.5, 0, 0, "Na", "Cl", lErr, sErr, 20, 0.01, 1)
        Assert.Equal(0, lErr)
        Assert.InRange(o.Fed_Rejected.Lsi, 0.49, 0.51)
        Assert.True(o.Fed_Adjusted.pH < 7.8)
        oFeed.CalcScaling("test", o, cROSAFeed.TypeScaling.intLSI, 25, 0, 20, 0, 0, "Na", "Cl", lErr, sErr, 20, 0.01, 1)
        Assert.NotEqual(0, lErr)
    End Sub

    Private Shared Sub SetConc(ByVal oW As cWater, ByVal sName As String, ByVal d As Double)
        oW.Impurities(oW.fdSoluteIndex(sName)).Concentration.Value = d
    End Sub

    Private Shared Function Conc(ByVal oW As cWater, ByVal sName As String) As Double
        Return oW.Impurities(oW.fdSoluteIndex(sName)).Concentration.Value
    End Function

End Class
