''' <summary>
''' The water class at work in the program's own feed routines: a feed entered ion by ion and
''' prepared for the engine as RunCalcs does it, the carbonate species on a pH change as
''' UpdateFeedPH recalculates them, and the water profile library round trip. The solute list is
''' the shipped configuration database's, read by cROSAMain.GetWaterImpurityDataXML.
''' </summary>
<Collection("RosaMain")>
Public Class WaterTests
    Inherits ConfigDbTest

    <Fact>
    Public Sub FeedBalancedWithNaClIsNeutralWithTheTdsOfItsIons()
        Dim o As New cROSAProjItem
        Dim oFeed As New cWater("test")
        Dim lErr As Integer, sErr As String = ""
        RosaMain.goRosa.GetWaterImpurityDataXML(oFeed, RosaMain.goConfigDB)
        oFeed.pH = 7.5
        oFeed.Temperature.Value = 25
        oFeed.Feeding_Fraction = 1
        SetConc(oFeed, "Ca", 80) : SetConc(oFeed, "Mg", 20) : SetConc(oFeed, "Na", 50)
        SetConc(oFeed, "HCO3", 200) : SetConc(oFeed, "SO4", 100) : SetConc(oFeed, "Cl", 50)
        o.WaterFeeds.Add(oFeed, "1")

        ' 7.81 meq/l of cations against 6.77 of anions: the gap is closed with chloride
        Dim dGap As Double = 80 / 40.08 * 2 + 20 / 24.312 * 2 + 50 / 22.99 - 200 / 61.0049 - 100 / 96.0616 * 2 - 50 / 35.453
        Near(dGap, oFeed.TotalCations - oFeed.TotalAnions, 0.000000001)

        ' the feed preparation of RunCalcs: balance the feed, mix, OH and CO2 from pH, balance,
        ' then the balanced water becomes the system feed
        oFeed.CalBalancedConc(cWater.CalBase.IonicConc, "Na", "Cl")
        o.CalWaterMixture("test")
        o.WaterFed.CalOHonPH()
        o.WaterFed.CalBalancedConc(cWater.CalBase.IonicConc, "Na", "Cl")
        o.WaterFed.CalcGasEquilibrium(cWater.CalEquilibrium.calCOO, lErr, sErr, 0.00000001, 0.00000001)
        Assert.Equal(0, lErr)
        o.CpWaterData(o.WaterFed, o.RO_System.feed_stream, True)
        o.RO_System.feed_stream.TDS.Value = 0

        ' the OH set from pH 7.5 is an anion too (0.32 µeq/l, 5.4 µg/l)
        Dim dOH As Double = 10 ^ (7.5 - 14) * 1000
        Dim dCl As Double = (dGap - dOH) * 35.453
        Dim oSys As cWater = o.RO_System.feed_stream
        Near(0.0, oSys.TotalCations - oSys.TotalAnions, 0.000000001)
        Near(50 + dCl, Conc(oSys, "Cl"), 0.000001)
        Near(dCl, o.WaterFed.AddBalanceIon, 0.000001)
        ' the added chloride and the OH count in the TDS, the dissolved CO2 does not
        Assert.True(Conc(oSys, "H2CO3") > 10)
        Near(500 + dCl + dOH * 17.007, oSys.TDS.Value, 0.000001)
    End Sub

    <Fact>
    Public Sub FeedPhMovesCarbonateSpeciesByTheEquilibrium()
        Dim o As New cWater("test")
        Dim lErr As Integer, sErr As String = ""
        RosaMain.goRosa.GetWaterImpurityDataXML(o, RosaMain.goConfigDB)
        o.Temperature.Value = 25
        SetConc(o, "Ca", 80) : SetConc(o, "Na", 60) : SetConc(o, "HCO3", 200) : SetConc(o, "Cl", 100)
        SetConc(o, "CO3", 0.00001)

        ' as ReCalcSolutionOnpH: below pH 10.5 CO3 is solved from HCO3
        Dim pK1(1), pK2(1), dCO3(1) As Double
        For i As Integer = 0 To 1
            o.pH = 7 + i
            dCO3(i) = o.CalcGasEquilibrium(cWater.CalEquilibrium.calCO3, lErr, sErr, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
            Assert.Equal(0, lErr)
            Assert.Equal(dCO3(i), Conc(o, "CO3"))
            Assert.Equal(200.0, Conc(o, "HCO3"))
            pK2(i) = o.pH - Math.Log10(Mol(o, "CO3") / Mol(o, "HCO3"))
            pK1(i) = o.pH - Math.Log10(Mol(o, "HCO3") / (o.Equi_CO2 / 1000))
            Near(o.Equi_CO2 / 1000, Mol(o, "H2CO3"), 0.000000000001)
        Next

        ' one pH unit up: ten times the carbonate, a tenth of the CO2, the same constants
        Assert.InRange(dCO3(1) / dCO3(0), 9.9, 10.1)
        Near(pK2(0), pK2(1), 0.005)
        Near(pK1(0), pK1(1), 0.005)
        Assert.InRange(pK2(0), 9.9, 10.45)
        Assert.InRange(pK1(0), 6.0, 6.45)

        ' back down from CO3 alone at pH 10.5 (calHCO3) gives the HCO3 that goes with it
        o.pH = 10.5
        SetConc(o, "HCO3", 0)
        Dim dHCO3 As Double = o.CalcGasEquilibrium(cWater.CalEquilibrium.calHCO3, lErr, sErr, RosaMain.gdblTraceCarbonate, RosaMain.gdblTraceBicarbonate)
        Near(pK2(1), o.pH - Math.Log10(Mol(o, "CO3") / Mol(o, "HCO3")), 0.05)
        Assert.Equal(dHCO3, Conc(o, "HCO3"))
    End Sub

    <Fact>
    Public Sub ProfileSavedAndOpenedGivesBackTheSameFeed()
        Dim oFeed As New cWater("test")
        Dim oNew As New cWater("test")
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "WaterTests" & Guid.NewGuid().ToString("N"), "Well 1.xml")
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim i As Short
        RosaMain.goRosa.GetWaterImpurityDataXML(oFeed, RosaMain.goConfigDB)
        RosaMain.goRosa.GetWaterImpurityDataXML(oNew, RosaMain.goConfigDB)
        For i = 1 To 15
            oFeed.Impurities(i).Concentration.Value = i * 10.125
        Next i
        oFeed.pH = 7.65
        oFeed.Temperature.Value = 21.5

        ' the Feedwater tab's save: the feed into the shared profile, both temperature units
        FeedToProfile(oFeed)
        cWaterProfile.dTempC = oFeed.Temperature.Value
        cWaterProfile.dTempF = cState.CtoF(oFeed.Temperature.Value)
        cWaterProfile.bHasValues = True
        Try
            ' a comma-decimal culture must not change the file
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            cWaterProfile.Save(sFile)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try
        cWaterProfile.Clear()
        Assert.False(cWaterProfile.bHasValues)
        Assert.Equal(0.0, cWaterProfile.dCa)

        ' opened again and applied as the Feedwater tab's open does
        cWaterProfile.Load(sFile)
        Assert.True(cWaterProfile.bHasValues)
        ProfileToFeed(oNew)
        oNew.Temperature.Value = cWaterProfile.dTempC
        oNew.pH = cWaterProfile.dPh
        For i = 1 To 18
            Assert.Equal(oFeed.Impurities(i).Concentration.Value, oNew.Impurities(i).Concentration.Value)
        Next i
        Assert.Equal(7.65, oNew.pH)
        Assert.Equal(21.5, oNew.Temperature.Value)
        Near(70.7, cWaterProfile.dTempF, 0.000000001)
        Directory.Delete(Path.GetDirectoryName(sFile), True)
    End Sub

    ' frmNewMain.btnSaveWaterProfile_Click's copy of the feed (by upper-case Short_Name)
    Private Shared Sub FeedToProfile(ByVal o As cWater)
        cWaterProfile.dPh = o.pH
        For i As Short = 1 To 18
            Dim d As Double = o.Impurities(i).Concentration.Value
            Select Case o.Impurities(i).Component.Short_Name
                Case "NH4" : cWaterProfile.dNH4 = d
                Case "K" : cWaterProfile.dK = d
                Case "NA" : cWaterProfile.dNa = d
                Case "MG" : cWaterProfile.dMg = d
                Case "CA" : cWaterProfile.dCa = d
                Case "SR" : cWaterProfile.dSr = d
                Case "BA" : cWaterProfile.dBa = d
                Case "CO3" : cWaterProfile.dCO3 = d
                Case "HCO3" : cWaterProfile.dHCO3 = d
                Case "NO3" : cWaterProfile.dNO3 = d
                Case "CL" : cWaterProfile.dCl = d
                Case "F" : cWaterProfile.dF = d
                Case "SO4" : cWaterProfile.dSO4 = d
                Case "SIO2" : cWaterProfile.dSiO2 = d
                Case "H3BO3" : cWaterProfile.dH3BO3 = d
            End Select
        Next i
    End Sub

    ' frmNewMain.btnOpenWaterProfileLibrary_Click's copy into the feed
    Private Shared Sub ProfileToFeed(ByVal o As cWater)
        For i As Short = 1 To 18
            With o.Impurities(i).Concentration
                Select Case o.Impurities(i).Component.Short_Name
                    Case "NH4" : .Value = cWaterProfile.dNH4
                    Case "K" : .Value = cWaterProfile.dK
                    Case "NA" : .Value = cWaterProfile.dNa
                    Case "MG" : .Value = cWaterProfile.dMg
                    Case "CA" : .Value = cWaterProfile.dCa
                    Case "SR" : .Value = cWaterProfile.dSr
                    Case "BA" : .Value = cWaterProfile.dBa
                    Case "CO3" : .Value = cWaterProfile.dCO3
                    Case "HCO3" : .Value = cWaterProfile.dHCO3
                    Case "NO3" : .Value = cWaterProfile.dNO3
                    Case "CL" : .Value = cWaterProfile.dCl
                    Case "F" : .Value = cWaterProfile.dF
                    Case "SO4" : .Value = cWaterProfile.dSO4
                    Case "SIO2" : .Value = cWaterProfile.dSiO2
                    Case "H3BO3" : .Value = cWaterProfile.dH3BO3
                End Select
            End With
        Next i
    End Sub

    Private Shared Sub Near(ByVal dExpected As Double, ByVal dActual As Double, ByVal dTol As Double)
        Assert.InRange(dActual, dExpected - dTol, dExpected + dTol)
    End Sub

    Private Shared Sub SetConc(ByVal oW As cWater, ByVal sName As String, ByVal d As Double)
        oW.Impurities(oW.fdSoluteIndex(sName)).Concentration.Value = d
    End Sub

    Private Shared Function Conc(ByVal oW As cWater, ByVal sName As String) As Double
        Return oW.Impurities(oW.fdSoluteIndex(sName)).Concentration.Value
    End Function

    Private Shared Function Mol(ByVal oW As cWater, ByVal sName As String) As Double
        With oW.Impurities(oW.fdSoluteIndex(sName))
            Return .Concentration.Value / .Component.WM.Value / 1000
        End With
    End Function

End Class
