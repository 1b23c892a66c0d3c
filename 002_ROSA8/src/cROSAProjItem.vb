''' <summary>
''' Holds one project case's water data and RO system, and derives the waters around that system.
''' CalWaterMixture blends the feed streams in WaterFeeds into WaterFed. IniAdjustFeed or
''' WaterSoftening then produces Fed_Adjusted from WaterFed. CalcIPRejectFromAdj or
''' CalcIPRejectFromIons concentrates by a factor into Fed_Rejected; both read Fed_Adjusted, so it
''' must be filled first. CalcSaturation and CalStiffDavis score a water for scaling, with
''' CalcSaturation reading safety factors and solubility coefficients from SpareSalts, while the
''' remaining members hold settings such as batch temperatures, hysteresis, pressure drop and result
''' file names.
''' </summary>
Public Class cROSAProjItem

    Public DateCreated As Date
    Public DateModified As Date

    Private mvarItemNum As Integer
    Private mvarParent_ID As Integer
    Private mvarWaterFeeds As colStream
    Private mvarSys As cROSASys
    Private mvarBalance_Chem As cDesc
    Private mvarNote As String
    Private mvarWaterFed As cWater
    Private mvarFed_Adjusted As cWater
    Private mvarFed_Rejected As cWater
    Private mvarDosing_Chem As cDesc
    Private mvarAcidAdded As cQty
    Private mvarScalingType As Short
    Private mvarSmallCommercial As Short
    Private mvarScalingAcidWater As Boolean
    Private mvarFileName As String
    Private mvarResultOverviewFileName As String
    Private mvarScalingMembrane As Short
    Private mvarScalingRecovery As Double
    Private mvarEnterIons As Boolean
    ''' <summary>
    ''' Per-salt settings looked up by salt name, with a "default" entry as fallback. CalcSaturation
    ''' reads this field directly rather than through the lazily creating SpareSalts property, so it
    ''' must be assigned before that call.
    ''' </summary>
    Private mvarSpareSalts As colSpareSalts
    Private bHysteresisMode As Boolean
    Private dHysteresisMaxTemp As cQty

    Private mvarPressDrop As cQty
    Public bP1F, bP1R, bP1P, bP2R, bP2P As Boolean

    'For batch mode
    Private mvarBatchModeOn As Boolean
    Private mvarBatchMinTemp As cQty
    Private mvarBatchMaxTemp As cQty
    Private mvarBatchTempIncrement As Double
    ''' <summary>
    ''' Batch settings with defaults: temperature step 4 and the four FF values 0.85. BatchMinTemp
    ''' and BatchMaxTemp get 25 and 40 in the constructor.
    ''' </summary>
    Private mvarBatchTempStep As Double = 4
    Private mvarBatchP1FFLow As Double = 0.85
    Private mvarBatchP1FFHi As Double = 0.85
    Private mvarBatchP2FFLow As Double = 0.85
    Private mvarBatchP2FFHi As Double = 0.85
    ''' <summary>
    ''' Bounds 0 to 99 give 100 flags, all False at construction.
    ''' </summary>
    Private mvarBatchOutputs(99) As Boolean


    ''' <summary>
    ''' Creates the feed collection, the system and the three named waters, so the calculation
    ''' methods can use them without Nothing checks. The other reference fields stay Nothing until
    ''' their lazy property getters run.
    ''' </summary>
    Public Sub New()
        mvarWaterFeeds = New colStream
        mvarSys = New cROSASys
        mvarWaterFed = New cWater("cROSAProjItem:WaterFed")
        mvarFed_Adjusted = New cWater("cROSAProjItem:Fed_Adjusted")
        mvarFed_Rejected = New cWater("cROSAProjItem:Fed_Rejected")
        ' Going through the properties replaces the cQty their getters would otherwise create
        ' lazily; 25 and 40 become the default batch temperature range.
        Me.BatchMinTemp = New cQty
        Me.BatchMaxTemp = New cQty
        Me.BatchMinTemp.Value = 25
        Me.BatchMaxTemp.Value = 40
    End Sub

    Public Sub ShowWaterFed(ByVal sLoc As Object)

    End Sub

    ''' <summary>
    ''' Scans passes and stages from last to first and tests only the last element of the vessel
    ''' keyed "1" in each stage. It returns True at the first one whose permeate flow is at or below
    ''' dblMinFlux, so with the default 0 a tail element with no flow trips it. Stages whose vessel
    ''' is empty are skipped; if none trips, or an error is logged, the result stays False.
    ''' </summary>
    Public Function HasZeroFlux(Optional ByVal dblMinFlux As Double = 0) As Boolean
        On Error GoTo eh

        Dim iPass, iStg, iElmt, iPV As Short

        For iPass = RO_System.Passes.Count To 1 Step -1

            For iStg = RO_System.Passes(iPass).Stages.Count To 1 Step -1
                ' The stage must hold a vessel keyed "1"; the element count doubles as the index
                ' of the last element.
                iPV = RO_System.Passes(iPass).Stages(iStg).PressureVessels("1").Elements.Count

                If iPV > 0 Then
                    iElmt = iPV
                    If RO_System.Passes(iPass).Stages(iStg).PressureVessels("1").Elements(iElmt).permeate_stream.Flow.Value <= dblMinFlux Then
                        HasZeroFlux = True
                        Exit Function
                    End If
                End If

            Next iStg

        Next iPass

        Exit Function
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:HasZeroFlux")

    End Function

    ''' <summary>
    ''' Rebuilds oW.SaturatedChems as six percent-saturation entries with IDs 1 to 6 (CaSO4, BaSO4,
    ''' SrSO4, CaF2, SiO2, Mg(OH)2), keyed by the ID as text. Each entry stores its solubility limit
    ''' in Concentration and the percentage in Equiv_Conc: ion product divided by limit times safety
    ''' factor, times 100. Nothing happens when oW is Nothing; sFrom is not used.
    ''' </summary>
    Public Sub CalcSaturation(ByVal oW As cWater, ByVal sFrom As String)
        On Error GoTo eh

        Dim sHdr As String

        Dim a1, b1, a2, b2, a3, b3, a, b As Double
        Dim iSolu1, i, iSolu2, iSolu3 As Short
        Dim oSS As cSolute, o As cSpareSalt
        Dim S_Min As Double
        Dim SF As Double

        sHdr = "% Saturation"


        If Not oW Is Nothing Then
            ' Removes by descending index so the lower indexes stay valid while the list shrinks.
            For i = oW.SaturatedChems.Count To 1 Step -1
                oW.SaturatedChems.Remove(i)
            Next i

            ' Quadratic in ionic strength for the CaSO4 limit: a1·S² + b1·S + a.
            a1 = -0.0004 : b1 = 2.2 * 0.001 : a = 0.08 * 0.001
            oSS = New cSolute
            oSS.Component.Charge = 0
            oSS.Component.C_Name = "CaSO4 (% Saturation)"
            oSS.Component.Short_Name = "CaSO4"
            oSS.ID = 1

            ' A salt without its own entry uses the "default" entry's safety factor, so one of the
            ' two must exist for SafetyFactor to be read.
            o = mvarSpareSalts.Item("CaSO4")
            If o Is Nothing Then
                o = mvarSpareSalts.Item("default")
            End If
            SF = o.SafetyFactor

            ' Ionic strength is clamped before use: below 0.012 it becomes 0.01, above 1.8 it is
            ' held at 1.8. Example: S = 0.1 gives -0.0004·0.01 + 0.0022·0.1 + 0.00008 = 0.000296.
            If oW.IonStrength < 0.012 Then
                S_Min = 0.01
            ElseIf oW.IonStrength > 1.8 Then
                S_Min = 1.8
            Else
                S_Min = oW.IonStrength
            End If


            oSS.Concentration.Value = a1 * S_Min * S_Min + b1 * S_Min + a

            If oSS.Concentration.Value > 0 Then
                iSolu2 = oW.fdSoluteIndex("Ca")
                If iSolu2 > 0 Then
                    If oW.Impurities(iSolu2).Component.Charge <> 0 Then
                        ' Molar Ca from equivalents is Equiv_Conc divided by the charge and by
                        ' 1000; Equiv_Conc 4 with charge 2 gives 0.002.
                        b2 = oW.Impurities(iSolu2).Equiv_Conc.Value / oW.Impurities(iSolu2).Component.Charge / 1000
                    End If
                End If

                iSolu3 = oW.fdSoluteIndex("SO4")
                If iSolu3 > 0 Then
                    If oW.Impurities(iSolu3).Component.Charge <> 0 Then
                        ' Sulfate's charge is negative, so its absolute value is used; Equiv_Conc
                        ' 6 gives 0.003.
                        a2 = oW.Impurities(iSolu3).Equiv_Conc.Value / Math.Abs(oW.Impurities(iSolu3).Component.Charge) / 1000
                    End If
                End If

                ' Worked through: 0.002 · 0.003 / (0.000296 · 1) · 100 is about 2.03 percent with
                ' a safety factor of 1. The guard skips the division when the limit or the factor
                ' is zero.
                If oSS.Concentration.Value <> 0 And SF <> 0 Then
                    oSS.Equiv_Conc.Value = b2 * a2 / (oSS.Concentration.Value * SF) * 100
                End If

            Else
                oSS.Concentration.Value = 0
            End If

            ' Each salt block adds its entry whatever its limit came to, so a run without errors
            ' ends with all six entries.
            oW.SaturatedChems.Add(oSS, CStr(oSS.ID), "cROSAProjItem:CalcSaturation")

            oSS = New cSolute
            a1 = -0.000000002 : b1 = 0.00000001 : a = -0.00000000003
            oSS.Component.Charge = 0
            oSS.Component.C_Name = "BaSO4 (% Saturation)"
            oSS.Component.Short_Name = "BaSO4"
            oSS.ID = 2

            o = mvarSpareSalts.Item("BaSO4")
            If o Is Nothing Then
                o = mvarSpareSalts.Item("default")
            End If
            SF = o.SafetyFactor

            If oW.IonStrength < 0.01 Then
                S_Min = 0.01
            ElseIf oW.IonStrength > 1.8 Then
                S_Min = 1.8
            Else
                S_Min = oW.IonStrength
            End If

            ' Below ionic strength 0.026 the BaSO4 limit is the fixed 2.3e-10; above it the
            ' quadratic uses the strength clamped to 0.01 to 1.8.
            If oW.IonStrength < 0.026 Then
                oSS.Concentration.Value = 0.00000000023
            Else
                oSS.Concentration.Value = a1 * S_Min * S_Min + b1 * S_Min + a
            End If

            If oSS.Concentration.Value > 0 Then

                iSolu2 = oW.fdSoluteIndex("Ba")
                If iSolu2 > 0 Then
                    b2 = oW.Impurities(iSolu2).Equiv_Conc.Value / oW.Impurities(iSolu2).Component.Charge / 1000
                End If

                iSolu3 = oW.fdSoluteIndex("SO4")
                If iSolu3 > 0 Then
                    a2 = oW.Impurities(iSolu3).Equiv_Conc.Value / Math.Abs(oW.Impurities(iSolu3).Component.Charge) / 1000
                End If

                If oSS.Concentration.Value > 0 And SF > 0 Then
                    oSS.Equiv_Conc.Value = b2 * a2 / (oSS.Concentration.Value * SF) * 100
                End If

            Else
                oSS.Concentration.Value = 0
            End If

            oW.SaturatedChems.Add(oSS, CStr(oSS.ID), "cROSAProjItem:CalcSaturation")

            'SrSO4
            a1 = -0.000009 : b1 = 0.00003 : a = 0.0000001
            oSS = New cSolute
            oSS.Component.Charge = 0
            oSS.Component.C_Name = "SrSO4 (% Saturation)"
            oSS.Component.Short_Name = "SrSO4"
            oSS.ID = 3

            o = mvarSpareSalts.Item("SrSO4")
            If o Is Nothing Then
                o = mvarSpareSalts.Item("default")
            End If
            SF = o.SafetyFactor

            If oW.IonStrength < 0.01 Then
                S_Min = 0.01
            ElseIf oW.IonStrength > 1.8 Then
                S_Min = 1.8
            Else
                S_Min = oW.IonStrength
            End If

            ' SrSO4 uses the same clamped quadratic form with its own coefficients.
            oSS.Concentration.Value = a1 * S_Min * S_Min + b1 * S_Min + a

            If oSS.Concentration.Value > 0 Then
                iSolu2 = oW.fdSoluteIndex("Sr")
                If iSolu2 > 0 Then
                    b2 = oW.Impurities(iSolu2).Equiv_Conc.Value / oW.Impurities(iSolu2).Component.Charge / 1000
                End If

                oSS.Equiv_Conc.Value = b2 * a2 / (oSS.Concentration.Value * SF) * 100
            Else
                oSS.Concentration.Value = 0
            End If
            oW.SaturatedChems.Add(oSS, CStr(oSS.ID), "cROSAProjItem:CalcSaturation")

            'CaF2
            a1 = 0 : b1 = 0.00000000007 : a = 0.0000000003
            oSS = New cSolute
            oSS.Component.Charge = 0
            oSS.Component.C_Name = "CaF2 (% Saturation)"
            oSS.Component.Short_Name = "CaF2"

            oSS.ID = 4
            o = mvarSpareSalts.Item("CaF2")
            If o Is Nothing Then
                o = mvarSpareSalts.Item("default")
            End If
            SF = o.SafetyFactor

            ' CaF2 uses a constant limit, independent of ionic strength.
            oSS.Concentration.Value = 0.000000000052

            If oSS.Concentration.Value > 0 Then
                iSolu2 = oW.fdSoluteIndex("Ca")
                If iSolu2 > 0 Then
                    b2 = oW.Impurities(iSolu2).Equiv_Conc.Value / oW.Impurities(iSolu2).Component.Charge / 1000
                End If

                iSolu3 = oW.fdSoluteIndex("F")
                If iSolu3 > 0 Then
                    a2 = oW.Impurities(iSolu3).Equiv_Conc.Value / Math.Abs(oW.Impurities(iSolu3).Component.Charge) / 1000
                End If

                ' Two fluoride ions per formula, so the F molar term is squared: Ca 0.001 and F
                ' 0.0001 give 1e-11, about 19 percent of 5.2e-11 with factor 1.
                oSS.Equiv_Conc.Value = b2 * a2 * a2 / (oSS.Concentration.Value * SF) * 100
            Else
                oSS.Concentration.Value = 0
                oSS.Equiv_Conc.Value = 0
            End If
            oW.SaturatedChems.Add(oSS, CStr(oSS.ID), "cROSAProjItem:CalcSaturation")

            oSS = New cSolute
            oSS.Component.Charge = 0
            oSS.Component.C_Name = "SiO2 (% Saturation)"
            oSS.Component.Short_Name = "SiO2"
            oSS.ID = 5

            ' Silica takes its safety factor from the CaSO4 entry, not from a SiO2 entry.
            o = mvarSpareSalts.Item("CaSO4")
            If o Is Nothing Then
                o = mvarSpareSalts.Item("default")
            End If
            SF = o.SafetyFactor

            ' The silica limit is 75 plus twice the temperature in degrees C. Unit_Index up to 1
            ' is taken as Celsius, and 2 as Fahrenheit, which is converted first; 25 C and 77 F
            ' both give 125.
            If oW.Temperature.Unit_Index <= 1 Then
                oSS.Concentration.Value = 75 + (oW.Temperature.Value * 2)
            ElseIf oW.Temperature.Unit_Index = 2 Then
                oSS.Concentration.Value = 75 + ((oW.Temperature.Value - 32) * 5 / 9) * 2
            End If

            ' pH correction: below 7 the factor is -0.1232·pH + 1.8634 (pH 6 gives 1.124, so 125
            ' becomes about 140.5). Above 7.8 it is 0.0087·e^(0.6042·pH) (pH 8 gives about 1.093,
            ' so about 136.7). From 7 to 7.8 the limit is unchanged.
            If oW.pH < 7 Then
                oSS.Concentration.Value = oSS.Concentration.Value * (-0.1232 * oW.pH + 1.8634)
            ElseIf oW.pH > 7.8 Then
                oSS.Concentration.Value = oSS.Concentration.Value * 0.0087 * Math.Exp(0.6042 * oW.pH)
            End If

            If oSS.Concentration.Value > 0 Then
                iSolu2 = oW.fdSoluteIndex("SiO2")
                If iSolu2 > 0 Then
                    ' Silica is compared by its plain Concentration, the same terms as the limit
                    ' computed above, rather than by molar equivalents.
                    b2 = oW.Impurities(iSolu2).Concentration.Value
                End If

                oSS.Equiv_Conc.Value = b2 / (oSS.Concentration.Value * SF) * 100
            End If

            oW.SaturatedChems.Add(oSS, CStr(oSS.ID), "cROSAProjItem:CalcSaturation")

            a1 = 0 : b1 = 0 : a = 0.000000000012
            oSS = New cSolute
            oSS.Component.Charge = 0
            oSS.Component.C_Name = "Mg(OH)2 (% Saturation)"
            oSS.Component.Short_Name = "Mg(OH)2"
            oSS.ID = 6

            ' A Mg(OH)2 entry supplies its own A_KSP, B_KSP and C_KSP coefficients. With only the
            ' default entry the limit is the constant 1.2e-11.
            o = mvarSpareSalts.Item("Mg(OH)2")
            If o Is Nothing Then
                o = mvarSpareSalts.Item("default")

            Else
                a1 = o.A_KSP
                b1 = o.B_KSP
                a = o.C_KSP
            End If
            SF = o.SafetyFactor

            ' Unlike the other salts, ionic strength is not clamped here.
            S_Min = oW.IonStrength
            oSS.Concentration.Value = a1 * S_Min * S_Min + b1 * S_Min + a

            If oSS.Concentration.Value > 0 Then
                iSolu2 = oW.fdSoluteIndex("Mg")
                If iSolu2 > 0 Then
                    b2 = oW.Impurities(iSolu2).Equiv_Conc.Value / oW.Impurities(iSolu2).Component.Charge / 1000
                End If

                iSolu3 = oW.fdSoluteIndex("OH")
                ' Hydroxide molarity comes from pH, not from a solute: 10^(pH-14), so pH 10 gives
                ' 1e-4. With Mg molar 0.001 the product is 0.001·1e-4·1e-4 = 1e-11, about 83
                ' percent of 1.2e-11.
                a2 = (10 ^ (oW.pH - 14))
                oSS.Equiv_Conc.Value = b2 * a2 * a2 / (oSS.Concentration.Value * SF) * 100
            Else
                oSS.Concentration.Value = 0
                oSS.Equiv_Conc.Value = 0
            End If
            oW.SaturatedChems.Add(oSS, CStr(oSS.ID), "cROSAProjItem:CalcSaturation")


        End If

        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:CalcSaturation")

    End Sub

    ''' <summary>
    ''' Returns a saturation index: pH minus pCa minus pAlk minus a constant K that depends on ionic
    ''' strength and temp, where pCa is 5 - log10(2.5·Ca) and pAlk is 4.69897 - log10(0.82·HCO3).
    ''' The water is chosen by ut, or taken from o for any other value. The result is 0 when there
    ''' is no water or when Ca or HCO3 is not positive.
    ''' </summary>
    Public Function CalStiffDavis(ByVal ut As Wtyp, ByVal temp As Double, ByVal pH As Single, Optional ByRef o As cWater = Nothing) As Double
        On Error GoTo eh

        Dim MI, Ca, HCO3, Is_ As Double
        Dim iSolu1 As Short

        Dim owtr As cWater

        Select Case ut
            Case Wtyp.WFeed
                owtr = mvarWaterFed
            Case Wtyp.WAdjust
                owtr = mvarFed_Adjusted
            Case Wtyp.WReject
                owtr = mvarFed_Rejected
            Case Else
                owtr = o
        End Select

        CalStiffDavis = 0

        If Not owtr Is Nothing Then
            Is_ = owtr.IonStrength

            iSolu1 = owtr.fdSoluteIndex("Ca")
            If iSolu1 > 1 Then
                Ca = owtr.Impurities(iSolu1).Concentration.Value
            End If

            iSolu1 = owtr.fdSoluteIndex("HCO3")
            If iSolu1 > 1 Then
                HCO3 = owtr.Impurities(iSolu1).Concentration.Value
            End If

            If Ca > 0 And HCO3 > 0 Then
                ' K has three bands. Below ionic strength 0.5 it is 3.9075 + 0.925·log10(I) -
                ' 0.0192·T; below 1.1 a second log fit applies; otherwise K is linear in I.
                ' Example: Ca 100, HCO3 200, I 0.01, T 25 and pH 7.5 give pCa 2.602, pAlk 2.484
                ' and K 1.578, a result of about 0.84.
                If Is_ < 0.5 Then
                    CalStiffDavis = pH - (5 - Math.Log(Ca * 2.5) / Math.Log(10)) - (4.69897 - Math.Log(HCO3 * 0.82) / Math.Log(10)) _
                        - (3.9075 + 0.925 * Math.Log(Is_) / Math.Log(10) - 0.0192 * temp)
                ElseIf Is_ < 1.1 Then
                    CalStiffDavis = pH - (5 - Math.Log(Ca * 2.5) / Math.Log(10)) - (4.69897 - Math.Log(HCO3 * 0.82) / Math.Log(10)) _
                        - (3.88 + 0.7788 * Math.Log(Is_) / Math.Log(10) - 0.0188 * temp)
                Else
                    CalStiffDavis = pH - (5 - Math.Log(Ca * 2.5) / Math.Log(10)) - (4.69897 - Math.Log(HCO3 * 0.82) / Math.Log(10)) _
                        - (3.9207 + 0.0495 * Is_ - 0.0179 * temp)
                End If
            End If

        End If
        Exit Function
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:CalStiffDavis")

    End Function

    ''' <summary>
    ''' Selects which of the item's three waters CalStiffDavis reads; any other value makes it use
    ''' the water passed in.
    ''' </summary>
    Public Enum Wtyp
        WFeed
        WAdjust
        WReject
    End Enum

#Region "Get Set"
    Public Property EnterIons() As Boolean
        Get
            EnterIons = mvarEnterIons
        End Get
        Set(ByVal Value As Boolean)
            mvarEnterIons = Value
        End Set
    End Property

    Public Property ScalingRecovery() As Double
        Get
            ScalingRecovery = mvarScalingRecovery
        End Get
        Set(ByVal Value As Double)
            mvarScalingRecovery = Value
        End Set
    End Property

    Public Property ResultFileName() As String
        Get
            ResultFileName = mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property

    Public Property ResultOverviewFileName() As String
        Get
            ResultOverviewFileName = mvarResultOverviewFileName
        End Get
        Set(ByVal Value As String)
            mvarResultOverviewFileName = Value
        End Set
    End Property


    Public Property ScalingMembrane() As Short
        Get
            ScalingMembrane = mvarScalingMembrane
        End Get
        Set(ByVal Value As Short)
            mvarScalingMembrane = Value
        End Set
    End Property

    Public Property ScalingAcidWater() As Boolean
        Get
            ScalingAcidWater = mvarScalingAcidWater
        End Get
        Set(ByVal Value As Boolean)
            mvarScalingAcidWater = Value
        End Set
    End Property

    Public Property SmallCommercial() As Short
        Get
            SmallCommercial = mvarSmallCommercial
        End Get
        Set(ByVal Value As Short)
            mvarSmallCommercial = Value
        End Set
    End Property

    Public Property ScalingType() As Short
        Get
            ScalingType = mvarScalingType
        End Get
        Set(ByVal Value As Short)
            mvarScalingType = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter creates an empty cQty on first read, so callers never see Nothing. The same lazy
    ''' pattern serves Dosing_Chem, Balance_Chem, SpareSalts and the quantity properties further
    ''' down.
    ''' </summary>
    Public Property AcidAdded() As cQty
        Get
            If mvarAcidAdded Is Nothing Then
                mvarAcidAdded = New cQty
            End If
            AcidAdded = mvarAcidAdded
        End Get
        Set(ByVal Value As cQty)
            mvarAcidAdded = Value
        End Set
    End Property

    Public Property Dosing_Chem() As cDesc
        Get
            If mvarDosing_Chem Is Nothing Then
                mvarDosing_Chem = New cDesc
            End If
            Dosing_Chem = mvarDosing_Chem
        End Get
        Set(ByVal Value As cDesc)
            mvarDosing_Chem = Value
        End Set
    End Property

    ''' <summary>
    ''' CalcIPRejectFromIons replaces this water with a new object, so a reference obtained here
    ''' before that call no longer reflects the item's reject water.
    ''' </summary>
    Public Property Fed_Rejected() As cWater
        Get
            Fed_Rejected = mvarFed_Rejected
        End Get
        Set(ByVal Value As cWater)
            mvarFed_Rejected = Value
        End Set
    End Property

    Public Property Fed_Adjusted() As cWater
        Get
            Fed_Adjusted = mvarFed_Adjusted
        End Get
        Set(ByVal Value As cWater)
            mvarFed_Adjusted = Value
        End Set
    End Property

    Public Property Note() As String
        Get
            Note = mvarNote
        End Get
        Set(ByVal Value As String)
            mvarNote = Value
        End Set
    End Property

    Public Property Balance_Chem() As cDesc
        Get
            If mvarBalance_Chem Is Nothing Then
                mvarBalance_Chem = New cDesc
            End If
            Balance_Chem = mvarBalance_Chem
        End Get
        Set(ByVal Value As cDesc)
            mvarBalance_Chem = Value
        End Set
    End Property

    Public Property RO_System() As cROSASys
        Get
            RO_System = mvarSys
        End Get
        Set(ByVal Value As cROSASys)
            mvarSys = Value
        End Set
    End Property

    Public Property WaterFed() As cWater
        Get
            WaterFed = mvarWaterFed
        End Get
        Set(ByVal Value As cWater)
            mvarWaterFed = Value
        End Set
    End Property

    Public Property WaterFeeds() As colStream
        Get
            WaterFeeds = mvarWaterFeeds
        End Get
        Set(ByVal Value As colStream)
            mvarWaterFeeds = Value
        End Set
    End Property

    Public Property Parent_ID() As Integer
        Get
            Parent_ID = mvarParent_ID
        End Get
        Set(ByVal Value As Integer)
            mvarParent_ID = Value
        End Set
    End Property

    Public Property ItemNum() As Integer
        Get
            ItemNum = mvarItemNum
        End Get
        Set(ByVal Value As Integer)
            mvarItemNum = Value
        End Set
    End Property

    Public Property SpareSalts() As colSpareSalts
        Get
            If mvarSpareSalts Is Nothing Then
                mvarSpareSalts = New colSpareSalts
            End If
            SpareSalts = mvarSpareSalts
        End Get
        Set(ByVal Value As colSpareSalts)
            mvarSpareSalts = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Largest FeedNum among the feeds. It is 0 when there are no feeds or the collection is
    ''' Nothing, and feed numbers of 0 or below never raise it.
    ''' </summary>
    Public Function MaxFeedNum() As Short
        Dim i, iMax As Short

        If Not mvarWaterFeeds Is Nothing Then
            For i = mvarWaterFeeds.Count To 1 Step -1
                If iMax < mvarWaterFeeds(i).FeedNum Then
                    iMax = mvarWaterFeeds(i).FeedNum
                End If
            Next i
        End If

        MaxFeedNum = iMax
    End Function

    ''' <summary>
    ''' Makes Fed_Adjusted a copy of WaterFed's data, taking concentrations as entered rather than
    ''' balanced.
    ''' </summary>
    Public Sub IniAdjustFeed()

        If Not mvarWaterFed Is Nothing Then
            CpWaterData(mvarWaterFed, mvarFed_Adjusted)
        End If

    End Sub

    ''' <summary>
    ''' Zeroes the scalar chemistry fields but keeps the solutes, and sets Solute_Count to their
    ''' current number so the count matches the list.
    ''' </summary>
    Public Sub ResetWaterData(ByRef oW As cWater)

        oW.Feeding_Fraction = 0
        oW.FeedNum = 0
        oW.Equi_CO2 = 0
        oW.pH = 0

        oW.Lsi = 0
        oW.IonStrength = 0
        oW.Solute_Count = oW.Impurities.Count
        oW.Water_Type = ""
    End Sub


    ''' <summary>
    ''' Replaces oTarget's solute list with one entry per source solute carrying the source
    ''' component, keyed by position 1..n as text, whereas CpWaterData keys by component ID. Because
    ''' oTarget is ByRef, a target created here in place of Nothing reaches the caller.
    ''' </summary>
    Public Sub AssignComponent(ByRef oSrc As cWater, ByRef oTarget As cWater)
        On Error GoTo eh

        Dim i, j As Short
        Dim oS As cSolute

        If oTarget Is Nothing Then
            oTarget = New cWater("cROSAProjItem:AssignComponent")
        End If

        For i = oTarget.Impurities.Count To 1 Step -1
            oTarget.Impurities.Remove(i)
        Next i

        For i = 1 To oSrc.Impurities.Count
            oS = oSrc.Impurities.Solute
            oS.Component = oSrc.Impurities(i).Component

            oTarget.Impurities.Add(oS, CStr(i), "cROSAProjItem:AssignComponent")
        Next i

        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:AssignComponent")

    End Sub

    ''' <summary>
    ''' Copies a water field by field into an existing target and does nothing when the target is
    ''' Nothing. Quantities are copied part by part into the target's own objects, and solutes are
    ''' rebuilt as new cSolute objects keyed by component ID. With cpBalanced, each balanced
    ''' concentration becomes the target's Concentration. The final CalEquivConc recomputes
    ''' equivalents from the copied values.
    ''' </summary>
    Public Sub CpWaterData(ByRef oSrc As cWater, ByRef oTarget As cWater, _
     Optional ByVal cpBalanced As Boolean = False)
        On Error GoTo eh

        Dim i, j As Short
        Dim o As cSolute

        If oTarget Is Nothing Then
            Exit Sub
        End If

        oTarget.Feeding_Fraction = oSrc.Feeding_Fraction
        oTarget.FeedNum = oSrc.FeedNum
        oTarget.Flow.CV = oSrc.Flow.CV
        oTarget.Flow.ID = oSrc.Flow.ID
        oTarget.Flow.Unit = oSrc.Flow.Unit
        oTarget.Flow.Unit_Index = oSrc.Flow.Unit_Index
        oTarget.Flow.Value = oSrc.Flow.Value
        oTarget.Equi_CO2 = oSrc.Equi_CO2
        oTarget.ID = oSrc.ID
        oTarget.pH = oSrc.pH

        oTarget.Lsi = oSrc.Lsi
        oTarget.IonStrength = oSrc.IonStrength

        oTarget.StiffDavis = oSrc.StiffDavis

        oTarget.Pressure.Value = oSrc.Pressure.Value
        oTarget.Pressure.Unit = oSrc.Pressure.Unit
        oTarget.Pressure.Unit_Index = oSrc.Pressure.Unit_Index

        ' Target saturations are cleared in descending order, then filled in the source's order
        ' and keyed 1..n.
        For i = oTarget.SaturatedChems.Count To 1 Step -1
            oTarget.SaturatedChems.Remove(i)
        Next i
        For i = 1 To oSrc.SaturatedChems.Count
            o = oSrc.SaturatedChems(i)
            oTarget.SaturatedChems.Add(o, CStr(i), "cRosaProjItem:CpWaterData")
        Next i

        oTarget.Solute_Count = oSrc.Solute_Count

        oTarget.TDS.Value = oSrc.TDS.Value
        oTarget.TDS.Unit = oSrc.TDS.Unit
        oTarget.TDS.Unit_Index = oSrc.TDS.Unit_Index

        oTarget.Temperature.ID = oSrc.Temperature.ID
        oTarget.Temperature.Unit = oSrc.Temperature.Unit
        oTarget.Temperature.Unit_Index = oSrc.Temperature.Unit_Index
        oTarget.Temperature.Value = oSrc.Temperature.Value

        oTarget.Water_Type = oSrc.Water_Type
        oTarget.Water_Type_ID = oSrc.Water_Type_ID

        For i = oTarget.Impurities.Count To 1 Step -1
            oTarget.Impurities.Remove(i)
        Next i

        For i = 1 To oSrc.Impurities.Count
            o = New cSolute
            o.Balance_Conc.Value = oSrc.Impurities(i).Balance_Conc.Value
            If Not cpBalanced Then
                o.Concentration.Value = oSrc.Impurities(i).Concentration.Value
            Else
                o.Concentration.Value = oSrc.Impurities(i).Balance_Conc.Value
            End If

            o.CACO3_Factor = oSrc.Impurities(i).CACO3_Factor
            o.Equiv_Conc.Value = oSrc.Impurities(i).Equiv_Conc.Value
            o.Component = oSrc.Impurities(i).Component

            o.Ion_Strength_Factor = oSrc.Impurities(i).Ion_Strength_Factor
            o.Component.DataEntry = oSrc.Impurities(i).Component.DataEntry

            oTarget.Impurities.Add(o, CStr(o.Component.ID), "cRosaProjItem:CpWaterData")
        Next i

        oTarget.CalEquivConc()

        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:CpWaterData")

    End Sub
    ''' <summary>
    ''' Builds the reject water from the raw feed: a new cWater copied from WaterFed, in which only
    ''' sulfate and the scaling ions are concentrated by Mf. Sulfate takes Fed_Adjusted's values at
    ''' the same index, so both waters must list solutes in the same order. For Ba, Ca, Sr, F and
    ''' SiO2 only Balance_Conc is multiplied; their Concentration stays at the feed value. Nothing
    ''' happens when WaterFed has no solutes.
    ''' </summary>
    Public Sub CalcIPRejectFromIons(ByVal Mf As Double, ByVal dLsi As Double)
        On Error GoTo eh

        Dim s(4) As String
        Dim bFound As Boolean
        Dim i, iSolu1, iSolu2, j As Short

        s(0) = "Ba"
        s(1) = "Ca"
        s(2) = "Sr"
        s(3) = "F"
        s(4) = "SiO2"

        If Me.WaterFed.Impurities.Count > 0 Then

            ' A fresh object replaces the old reject water on each call, so earlier reject values
            ' never carry over.
            mvarFed_Rejected = New cWater("cRosaProjItem:CalcIPRejectFromIons")
            Me.CpWaterData(Me.WaterFed, Me.Fed_Rejected)

            iSolu2 = Me.Fed_Adjusted.fdSoluteIndex("SO4")
            If iSolu2 > 0 Then
                Me.Fed_Rejected.Impurities(iSolu2).Balance_Conc.Value = Me.Fed_Adjusted.Impurities(iSolu2).Balance_Conc.Value * Mf
                Me.Fed_Rejected.Impurities(iSolu2).Concentration.Value = Me.Fed_Adjusted.Impurities(iSolu2).Concentration.Value * Mf
            End If

            For iSolu1 = 1 To mvarFed_Rejected.Impurities.Count
                bFound = False
                For j = LBound(s) To UBound(s)
                    ' The match is a case-insensitive substring test, so any short name that
                    ' contains one of the five strings counts.
                    If InStr(1, mvarFed_Rejected.Impurities(iSolu1).Component.Short_Name, s(j), CompareMethod.Text) > 0 Then
                        bFound = True
                        Exit For
                    End If
                Next j

                If bFound Then

                    If Math.Abs(mvarFed_Rejected.Impurities(iSolu1).Component.Charge) <> 0 Then
                        mvarFed_Rejected.Impurities(iSolu1).Balance_Conc.Value = mvarFed_Rejected.Impurities(iSolu1).Balance_Conc.Value * Mf
                    Else
                        mvarFed_Rejected.Impurities(iSolu1).Balance_Conc.Value = mvarFed_Rejected.Impurities(iSolu1).Balance_Conc.Value * Mf
                    End If
                End If

            Next iSolu1

            mvarFed_Rejected.CalEquivConc()
            ' Concentrating by Mf raises pH by log10(Mf), so Mf 4 adds about 0.60. Lsi is not
            ' computed here; it is taken from dLsi.
            mvarFed_Rejected.pH = mvarFed_Adjusted.pH + Math.Log(Mf) / Math.Log(10)
            mvarFed_Rejected.Lsi = dLsi
        End If

        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:CalcIPRejectFromIons")
    End Sub

    ''' <summary>
    ''' Scales every Fed_Adjusted solute (Concentration and Balance_Conc) and TDS by Mf into
    ''' Fed_Rejected, and raises pH by log10(Mf). Mf must be positive; otherwise nothing changes.
    ''' Fed_Rejected is built from Fed_Adjusted only when it is Nothing, so an existing reject water
    ''' must already list solutes in Fed_Adjusted's order. Example: Mf 2 turns 100 into 200 and pH
    ''' 7.0 into about 7.30. sFrom is not used.
    ''' </summary>
    Public Sub CalcIPRejectFromAdj(ByVal Mf As Double, ByVal sFrom As String)
        On Error GoTo eh

        If Not mvarFed_Adjusted Is Nothing And Mf > 0 Then
            If mvarFed_Rejected Is Nothing Then
                mvarFed_Rejected = New cWater("cRosaProjItem:CalcIPRejectFromAdj")
                Me.CpWaterData(mvarFed_Adjusted, mvarFed_Rejected)
            End If
            With Me
                Dim iSolu As Short
                For iSolu = 1 To mvarFed_Rejected.Impurities.Count
                    mvarFed_Rejected.Impurities(iSolu).Balance_Conc.Value = mvarFed_Adjusted.Impurities(iSolu).Balance_Conc.Value * Mf
                    mvarFed_Rejected.Impurities(iSolu).Concentration.Value = mvarFed_Adjusted.Impurities(iSolu).Concentration.Value * Mf
                Next iSolu
                mvarFed_Rejected.pH = mvarFed_Adjusted.pH + Math.Log(Mf) / Math.Log(10)
                mvarFed_Rejected.TDS.Value = mvarFed_Adjusted.TDS.Value * Mf
                ' CO2 is carried over unscaled.
                mvarFed_Rejected.Equi_CO2 = mvarFed_Adjusted.Equi_CO2
                mvarFed_Rejected.CalEquivConc()
            End With

        End If
        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:CalcIPRejectFromAdj")

    End Sub

    ''' <summary>
    ''' Blends the feed streams into WaterFed, weighting each stream's pH, temperature and solutes
    ''' by its Feeding_Fraction. The fractions are used as given, so the weighted sums are averages
    ''' only when they add up to 1. sFrom is not used.
    ''' </summary>
    Public Sub CalWaterMixture(ByVal sFrom As String)
        On Error GoTo eh

        Dim iIons(18) As Double
        Dim dCV, dCa, dOH, dTEMP, dMix, dInc, dIon, SIndex, dCal As Double
        Dim dSum_Flow As Double

        Dim iSoluMax, iSoluMaxStream, iSolu, iStream, j As Short
        Dim o As cSolute, oSolus() As cSolute, ow As cWater

        ' For a single feed, its concentrations are summed first; a total under 1 returns before
        ' WaterFed is cleared, leaving it untouched.
        If mvarWaterFeeds.Count = 1 Then
            For iStream = 1 To mvarWaterFeeds(1).Impurities.Count
                dCV = dCV + mvarWaterFeeds(1).Impurities(iStream).Concentration.Value
            Next iStream

            If dCV < 1 Then
                Exit Sub
            End If
        End If

        If Not mvarWaterFeeds Is Nothing Then
            If Not mvarWaterFed Is Nothing Then
                ' The existing WaterFed is emptied in place rather than replaced, so references
                ' held elsewhere see the new mix.
                For iSolu = mvarWaterFed.Impurities.Count To 1 Step -1
                    mvarWaterFed.Impurities.Remove(iSolu)
                Next iSolu
            Else
                mvarWaterFed = New cWater("cROSAProjItem:CalWaterMixture")
            End If

            ' A single feed copies only solutes, pH and CO2. Temperature and TDS are not set and no
            ' rebalance runs. pH is set only when the feed has at least one solute.
            If mvarWaterFeeds.Count = 1 Then
                For iSolu = 1 To mvarWaterFeeds(1).Impurities.Count
                    o = New cSolute
                    o.Balance_Conc.Value = mvarWaterFeeds(1).Impurities(iSolu).Balance_Conc.Value
                    o.Concentration.Value = mvarWaterFeeds(1).Impurities(iSolu).Concentration.Value
                    o.CACO3_Factor = mvarWaterFeeds(1).Impurities(iSolu).CACO3_Factor
                    o.Equiv_Conc.Value = mvarWaterFeeds(1).Impurities(iSolu).Equiv_Conc.Value
                    o.Component = mvarWaterFeeds(1).Impurities(iSolu).Component
                    o.Ion_Strength_Factor = mvarWaterFeeds(1).Impurities(iSolu).Ion_Strength_Factor

                    mvarWaterFed.Impurities.Add(o, CStr(iSolu), "cROSAProjItem:CalWaterMixture")
                    mvarWaterFed.pH = mvarWaterFeeds(1).pH
                Next iSolu
                mvarWaterFed.Equi_CO2 = mvarWaterFeeds(1).Equi_CO2

                Exit Sub
            End If

            ' The stream with the most solutes becomes the template for the slot list. Each
            ' non-empty stream has its carbonates balanced before its values are read.
            For iStream = 1 To mvarWaterFeeds.Count
                If iSoluMax < mvarWaterFeeds(iStream).Impurities.Count Then
                    iSoluMax = mvarWaterFeeds(iStream).Impurities.Count
                    iSoluMaxStream = iStream
                End If

                If mvarWaterFeeds(iStream).Impurities.Count > 0 Then
                    mvarWaterFeeds(iStream).BalanceCarbonates("cRosaProjItem:CalWaterMixture")
                End If
            Next iStream

            If iSoluMax > 0 Then
                ReDim oSolus(iSoluMax)
            End If

            ' oSolus is used from index 1, and slot 0 from ReDim stays unused. Each slot takes the
            ' template stream's component in its order.
            For j = 1 To iSoluMax
                oSolus(j) = New cSolute

                oSolus(j).Component = mvarWaterFeeds(iSoluMaxStream).Impurities(j).Component
            Next j

            dCa = 0
            dOH = 0
            dTEMP = 0
            For iStream = 1 To mvarWaterFeeds.Count
                ow = mvarWaterFeeds(iStream)

                ' H+ and OH- are mixed as molar amounts rather than as pH values, since pH is
                ' logarithmic.
                dCa = dCa + (10 ^ -ow.pH) * ow.Feeding_Fraction
                dOH = dOH + (10 ^ (ow.pH - 14)) * ow.Feeding_Fraction
                dTEMP = dTEMP + ow.Temperature.Value * ow.Feeding_Fraction

                For j = 1 To ow.Impurities.Count
                    o = ow.Impurities(j)
                    ' A solute is added to the first slot with the same component ID, and a slot
                    ' whose component ID is not positive takes the solute itself. A solute whose
                    ' ID matches no slot is left out of the mix.
                    For iSoluMaxStream = 1 To iSoluMax
                        If oSolus(iSoluMaxStream).Component.ID > 0 Then
                            If oSolus(iSoluMaxStream).Component.ID = o.Component.ID Then
                                dMix = oSolus(iSoluMaxStream).Concentration.Value + (o.Concentration.Value * ow.Feeding_Fraction)
                                oSolus(iSoluMaxStream).Concentration.Value = (dMix)

                                dInc = (oSolus(iSoluMaxStream).Balance_Conc.Value) + (o.Balance_Conc.Value * ow.Feeding_Fraction)
                                oSolus(iSoluMaxStream).Balance_Conc.Value = dInc
                                Exit For
                            End If
                        Else
                            oSolus(iSoluMaxStream) = o

                            dMix = o.Concentration.Value * ow.Feeding_Fraction
                            oSolus(iSoluMaxStream).Concentration.Value = dMix

                            dInc = (o.Balance_Conc.Value * ow.Feeding_Fraction)
                            oSolus(iSoluMaxStream).Balance_Conc.Value = dInc
                            Exit For
                        End If
                    Next iSoluMaxStream
                Next j
            Next iStream

            ' Re-equilibrates the mixed H+ and OH-: with d = OH - H, the new H solves H² + d·H -
            ' 1e-14 = 0. Example: equal halves at pH 7 and 9 give H 5.05e-8 and OH 5.05e-6, so d
            ' is about 5.0e-6, the new H about 2.0e-9 and the pH about 8.70.
            dIon = dOH - dCa
            dCa = (-dIon + Math.Sqrt(dIon * dIon + (4 * 1.0E-14))) / 2
            dOH = 1.0E-14 / dCa
            mvarWaterFed.pH = -Math.Log(dCa) / Math.Log(10)
            mvarWaterFed.Temperature.Value = dTEMP

            ' Slots without a positive component ID are dropped; the rest are keyed by component
            ' ID.
            For iSoluMaxStream = 1 To iSoluMax
                If oSolus(iSoluMaxStream).Component.ID > 0 Then
                    mvarWaterFed.Impurities.Add(oSolus(iSoluMaxStream), CStr(oSolus(iSoluMaxStream).Component.ID), "cROSAProjItem:CalWaterMixture")
                End If
            Next iSoluMaxStream

            ' If the mix carries no OH concentration, it is filled from the re-equilibrated
            ' hydroxide as molar value times WM times 1000. Both branches yield the same molar
            ' value, 1e-14/H.
            iSoluMaxStream = mvarWaterFed.fdSoluteIndex("OH")
            If iSoluMaxStream > 0 Then
                If mvarWaterFed.Impurities(iSoluMaxStream).Concentration.Value = 0 Then
                    If dCa > dOH Then
                        mvarWaterFed.Impurities(iSoluMaxStream).Concentration.Value = (10 ^ (mvarWaterFed.pH - 14)) * (mvarWaterFed.Impurities(iSoluMaxStream).Component.WM.Value * 1000)
                    Else
                        mvarWaterFed.Impurities(iSoluMaxStream).Concentration.Value = dOH * mvarWaterFed.Impurities(iSoluMaxStream).Component.WM.Value * 1000
                    End If
                End If
            End If

            ' TDS is zeroed and then recomputed by Rebalance, which runs only on a non-empty
            ' solute list; the equivalents, which the saturations read, follow the mixed solutes.
            mvarWaterFed.TDS.Value = 0
            If mvarWaterFed.Impurities.Count > 0 Then
                'Rebalance water
                mvarWaterFed.Rebalance("cROSAProjItem:CalWaterMixture")
                mvarWaterFed.CalEquivConc()
            End If

        End If

        Exit Sub
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:CalWaterMixture")

    End Sub

    ''' <summary>
    ''' Softens Fed_Adjusted. Ca and Mg are cut to the residuals rmCa and rmMg, Ba and Sr to zero,
    ''' and the removed charge is replaced with Na. Removed mass becomes equivalents as mass times
    ''' |charge| over WM, and the summed equivalents become Na mass as equivalents times Na's WM
    ''' over its |charge|. Returns the Na mass added. Fed_Adjusted is filled from WaterFed first
    ''' when it is empty, and all five solutes must be present.
    ''' </summary>
    Public Function WaterSoftening(Optional ByVal rmCa As Double = 0, Optional ByVal rmMg As Double = 0) As Double
        On Error GoTo eh

        Dim CV_, Total_CV, dTDS As Double
        Dim iSolu As Short

        If Me.Fed_Adjusted.Impurities.Count = 0 Then
            Me.CpWaterData(Me.WaterFed, Me.Fed_Adjusted)
        End If

        iSolu = Me.Fed_Adjusted.fdSoluteIndex("Ca")
        CV_ = Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value - rmCa
        ' A solute already below its residual is left as it is and adds nothing. Example: Ca 100
        ' cut to residual 0, with charge 2 and a WM of 40, removes 5 equivalents; with Na's WM 23
        ' and charge 1 that adds 115 to Na.
        If CV_ < 0 Then
            CV_ = 0
        Else
            Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value = rmCa
            CV_ = CV_ * Math.Abs(Me.Fed_Adjusted.Impurities(iSolu).Component.Charge) / Me.Fed_Adjusted.Impurities(iSolu).Component.WM.Value
        End If

        Total_CV = CV_

        iSolu = Me.Fed_Adjusted.fdSoluteIndex("Mg")
        CV_ = Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value - rmMg
        If CV_ < 0 Then
            CV_ = 0
        Else
            Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value = rmMg
            CV_ = CV_ * Math.Abs(Me.Fed_Adjusted.Impurities(iSolu).Component.Charge) / Me.Fed_Adjusted.Impurities(iSolu).Component.WM.Value
        End If
        Total_CV = Total_CV + CV_

        iSolu = Me.Fed_Adjusted.fdSoluteIndex("Ba")
        CV_ = (Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value * Math.Abs(Me.Fed_Adjusted.Impurities(iSolu).Component.Charge) / Me.Fed_Adjusted.Impurities(iSolu).Component.WM.Value)
        Total_CV = Total_CV + CV_
        Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value = 0

        iSolu = Me.Fed_Adjusted.fdSoluteIndex("Sr")
        CV_ = (Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value * Math.Abs(Me.Fed_Adjusted.Impurities(iSolu).Component.Charge) / Me.Fed_Adjusted.Impurities(iSolu).Component.WM.Value)
        Total_CV = Total_CV + CV_
        Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value = 0

        iSolu = Me.Fed_Adjusted.fdSoluteIndex("Na")
        Total_CV = Total_CV * Me.Fed_Adjusted.Impurities(iSolu).Component.WM.Value / System.Math.Abs(Me.Fed_Adjusted.Impurities(iSolu).Component.Charge)

        Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value = Me.Fed_Adjusted.Impurities(iSolu).Concentration.Value + Total_CV
        WaterSoftening = Total_CV
        ' Na and Cl are passed as the balancing ions, and equivalents are then recomputed from the
        ' new concentrations.
        Me.Fed_Adjusted.CalBalanceIonConc("Na", "Cl", "cRosaProjItem:WaterSoftening")
        Me.Fed_Adjusted.CalEquivConc()

        Exit Function
eh:
        RosaMain.EH.LogError(Err(), "cROSAProjItem:WaterSoftening")
        Return WaterSoftening
    End Function

    Public Sub ListScalingStreams(ByVal sFrom As String)
        'Feed to membrane calculation
        If mvarWaterFed.Impurities.Count = 0 Then
            Exit Sub
        End If

        If mvarFed_Adjusted.Impurities.Count = 0 Then
            Exit Sub
        End If

        If mvarFed_Rejected.Impurities.Count = 0 Then
            Exit Sub
        End If
    End Sub

    Public Property bHysteresis() As Boolean
        Get
            bHysteresis = bHysteresisMode
        End Get
        Set(ByVal Value As Boolean)
            bHysteresisMode = Value
        End Set
    End Property

    Public Property HysteresisMaxTemp() As cQty
        Get
            If dHysteresisMaxTemp Is Nothing Then
                dHysteresisMaxTemp = New cQty
            End If
            HysteresisMaxTemp = dHysteresisMaxTemp
        End Get
        Set(ByVal Value As cQty)
            dHysteresisMaxTemp = Value
        End Set
    End Property

    Public Property PressureDrop() As cQty
        Get
            If mvarPressDrop Is Nothing Then
                mvarPressDrop = New cQty
            End If
            PressureDrop = mvarPressDrop
        End Get
        Set(ByVal Value As cQty)
            mvarPressDrop = Value
        End Set
    End Property


    Public Property BatchModeOn() As Boolean
        Get
            BatchModeOn = mvarBatchModeOn
        End Get
        Set(ByVal Value As Boolean)
            mvarBatchModeOn = Value
        End Set
    End Property

    Public Property BatchMinTemp() As cQty
        Get
            If mvarBatchMinTemp Is Nothing Then
                mvarBatchMinTemp = New cQty
            End If
            BatchMinTemp = mvarBatchMinTemp
        End Get
        Set(ByVal Value As cQty)
            mvarBatchMinTemp = Value
        End Set
    End Property

    Public Property BatchMaxTemp() As cQty
        Get
            If mvarBatchMaxTemp Is Nothing Then
                mvarBatchMaxTemp = New cQty
            End If
            BatchMaxTemp = mvarBatchMaxTemp
        End Get
        Set(ByVal Value As cQty)
            mvarBatchMaxTemp = Value
        End Set
    End Property

    Public Property BatchTempIncrement() As Double
        Get
            BatchTempIncrement = mvarBatchTempIncrement
        End Get
        Set(ByVal Value As Double)
            mvarBatchTempIncrement = Value
        End Set
    End Property

    Public Property BatchTempStep() As Double
        Get
            BatchTempStep = mvarBatchTempStep
        End Get
        Set(ByVal Value As Double)
            mvarBatchTempStep = Value
        End Set
    End Property

    Public Property BatchP1FFLow() As Double
        Get
            BatchP1FFLow = mvarBatchP1FFLow
        End Get
        Set(ByVal Value As Double)
            mvarBatchP1FFLow = Value
        End Set
    End Property

    Public Property BatchP1FFHi() As Double
        Get
            BatchP1FFHi = mvarBatchP1FFHi
        End Get
        Set(ByVal Value As Double)
            mvarBatchP1FFHi = Value
        End Set
    End Property

    Public Property BatchP2FFLow() As Double
        Get
            BatchP2FFLow = mvarBatchP2FFLow
        End Get
        Set(ByVal Value As Double)
            mvarBatchP2FFLow = Value
        End Set
    End Property

    Public Property BatchP2FFHi() As Double
        Get
            BatchP2FFHi = mvarBatchP2FFHi
        End Get
        Set(ByVal Value As Double)
            mvarBatchP2FFHi = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the flag array itself, not a copy, so callers set the item's flags directly by index
    ''' 0 to 99.
    ''' </summary>
    Public Function bOutputs() As Boolean()
        bOutputs = mvarBatchOutputs
    End Function

End Class
