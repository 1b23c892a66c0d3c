Option Strict Off
Option Explicit On

''' <summary>
''' Predicts permeate solute concentrations from the feed stream. CalculateDms must run first: it
''' fills B_value and sorts pos and neg. Until then every B_value is zero and no ion passes in the
''' pairing loop.
''' </summary>
Public Class Membrane
    Private mvarFeed_Stream As Stream
    Private mvarPermeate_Stream As Stream
    Private mvarInitial_Performance_Factor As Double
    Private mvarA_value As Double
    Private mvarB_value_Na_stream As colBvalues 'Solute Dm values x 1000
    Private mvarB_value_Mg_stream As colBvalues 'Solute Dm values x 1000
    Private mvarB_value_Ca_stream As colBvalues 'Solute Dm values x 1000
    Private mvarPressure_Limit As Double
    Private mvarID As String
    Private mvarFouling_Factor As Double
    Private mvarLeakage_Factor As Double
    Private mvarPercentPolysulfoneSolids As Double 'SWRO parameter
    Private mvarATCFlo As Double 'Aex temperature correction factor when T < 25 C
    Private mvarATCFhi As Double 'Aex temperature correction factor when T > 25 C
    Private mvarBTCFlo As Double 'B temperature correction factor when T < 25 C
    Private mvarBTCFhi As Double 'B temperature correction factor when T > 25 C

    Private mvarpH_A As Double 'pH correction set A: Dm = A*pH^3 + B*pH^2 + C*pH + D
    Private mvarpH_B As Double 'pH correction set A: Dm = A*pH^3 + B*pH^2 + C*pH + D
    Private mvarpH_C As Double 'pH correction set A: Dm = A*pH^3 + B*pH^2 + C*pH + D
    Private mvarpH_D As Double 'pH correction set A: Dm = A*pH^3 + B*pH^2 + C*pH + D
    Private mvarpH_E As Double 'pH correction set B: Dm/Dm(7) = 1+(7-pH)*E, pH<7
    Private mvarpH_F As Double ' K/K(5.5) = F + G * pH, 5.5<pH<8
    Private mvarpH_G As Double ' K/K(5.5) = F + G * pH, 5.5<pH<8
    Private mvarpH_CalcType As Integer
    'Ion arrays
    Dim number_of_positive_ions As Short
    Dim number_of_negative_ions As Short
    Dim number_of_neutral_species As Short
    ''' <summary>
    ''' pos and neg are 1-based and slot 0 is never used. They hold solute indexes into
    ''' SysSoluteList. Feed and permeate solutes must follow that same order and count.
    ''' </summary>
    Dim pos() As Short
    Dim neg() As Short
    ''' <summary>
    ''' These weights set how strongly each base collection counts in the mixed B_value. With 1 mol
    ''' of Mg and 1 mol of Na, the weight is 6.6 on the Mg-based value against 2 on the Na-based
    ''' one.
    ''' </summary>
    Const KforNa As Short = 2
    Const KforMg As Double = 6.6
    Const KforCa As Double = 10.4
    'Solute array
    Dim B_value() As Double
    ''' <summary>
    ''' A value of 0 means the species is absent. Every use checks for greater than 0 before
    ''' indexing.
    ''' </summary>
    Dim MgIndex As Short
    Dim CaIndex As Short
    Dim NaIndex As Short
    Dim SrIndex As Short
    Dim BaIndex As Short
    Dim BoronIndex As Short
    Dim SiIndex As Short

    'class constructor
    Public Sub New()
        On Error GoTo Err_Renamed
        Dim oSolute As Component = New Component 'used as a member of the solute list.
        Dim iCnt As Short

        'create collection of constant B-value factors - Na+ based values * 1000
        mvarB_value_Na_stream = New colBvalues
        For Each oSolute In SysSoluteList
            mvarB_value_Na_stream.Add(oSolute.ID, 0.0, oSolute)
        Next

        'create collection of constant B-value factors - Mg2+ based values * 1000
        mvarB_value_Mg_stream = New colBvalues
        For Each oSolute In SysSoluteList
            mvarB_value_Mg_stream.Add(oSolute.ID, 0.0, oSolute)
        Next

        'create collection of constant B-value factors - Ca2+ based values * 1000
        mvarB_value_Ca_stream = New colBvalues
        For Each oSolute In SysSoluteList
            mvarB_value_Ca_stream.Add(oSolute.ID, 0.0, oSolute)
        Next

        ' B_value is 1-based, one slot per solute. Slot 0 stays unused.
        ReDim B_value(SysSoluteList.Count)

        number_of_positive_ions = 0
        number_of_negative_ions = 0
        number_of_neutral_species = 0
        MgIndex = 0
        CaIndex = 0
        NaIndex = 0
        SrIndex = 0
        BaIndex = 0
        BoronIndex = 0
        SiIndex = 0

        ' Ions are added to pos and neg in list order. CalculateDms re-sorts them later.
        For iCnt = 1 To SysSoluteList.Count
            If SysSoluteList.Item(iCnt).Ionic_Charge > 0 Then
                number_of_positive_ions = number_of_positive_ions + 1
                ReDim Preserve pos(number_of_positive_ions)
                pos(number_of_positive_ions) = iCnt
            ElseIf SysSoluteList.Item(iCnt).Ionic_Charge < 0 Then
                number_of_negative_ions = number_of_negative_ions + 1
                ReDim Preserve neg(number_of_negative_ions)
                neg(number_of_negative_ions) = iCnt
            Else
                number_of_neutral_species = number_of_neutral_species + 1
            End If

            ' IDs are matched case-insensitively. If an ID appears twice, the later entry wins.
            If UCase(SysSoluteList.Item(iCnt).ID) = "MG" Then
                MgIndex = iCnt
            End If
            If UCase(SysSoluteList.Item(iCnt).ID) = "CA" Then
                CaIndex = iCnt
            End If
            If UCase(SysSoluteList.Item(iCnt).ID) = "SR" Then
                SrIndex = iCnt
            End If
            If UCase(SysSoluteList.Item(iCnt).ID) = "BA" Then
                BaIndex = iCnt
            End If
            If UCase(SysSoluteList.Item(iCnt).ID) = "NA" Then
                NaIndex = iCnt
            End If

            If UCase(SysSoluteList.Item(iCnt).ID) = "H3BO3" Then
                BoronIndex = iCnt
            End If

            If UCase(SysSoluteList.Item(iCnt).ID) = "SIO2" Then
                SiIndex = iCnt
            End If

        Next iCnt

        'the following streams need to be generated internally
        mvarFeed_Stream = New Stream("Membrane.Feed")
        mvarPermeate_Stream = New Stream("Membrane.Permeate")

        Exit Sub
Err_Renamed:
        ' The handler only logs and returns. The object can be left with some collections or
        ' arrays unset, and callers still get an instance.
        EH.colMsg.Add("*Exception in Membrane:New: " & Err.Description)

    End Sub

    ''' <summary>
    ''' Write-only, so a replacement stream must keep SysSoluteList order. Otherwise pos, neg and
    ''' the named indexes point at the wrong solutes.
    ''' </summary>
    Public WriteOnly Property Feed_Stream() As Stream
        Set(ByVal Value As Stream)
            mvarFeed_Stream = Value
        End Set
    End Property

    ''' <summary>
    ''' This stream receives the results, one concentration per solute index. Its solutes must match
    ''' the feed's count and order.
    ''' </summary>
    Public WriteOnly Property Permeate_Stream() As Stream
        Set(ByVal Value As Stream)
            mvarPermeate_Stream = Value
        End Set
    End Property

    Public Property ID() As String
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As String)
            mvarID = Value
        End Set
    End Property

    Public Property Pressure_Limit() As Double
        Get
            Pressure_Limit = mvarPressure_Limit
        End Get
        Set(ByVal Value As Double)
            mvarPressure_Limit = Value
        End Set
    End Property

    Public Property B_value_Ca_stream() As colBvalues
        Get
            B_value_Ca_stream = mvarB_value_Ca_stream
        End Get
        Set(ByVal Value As colBvalues)
            mvarB_value_Ca_stream = Value
        End Set
    End Property

    Public Property B_value_Mg_stream() As colBvalues
        Get
            B_value_Mg_stream = mvarB_value_Mg_stream
        End Get
        Set(ByVal Value As colBvalues)
            mvarB_value_Mg_stream = Value
        End Set
    End Property

    Public Property B_value_Na_stream() As colBvalues
        Get
            B_value_Na_stream = mvarB_value_Na_stream
        End Get
        Set(ByVal Value As colBvalues)
            mvarB_value_Na_stream = Value
        End Set
    End Property

    Public Property A_value() As Double
        Get
            A_value = mvarA_value
        End Get
        Set(ByVal Value As Double)
            mvarA_value = Value
        End Set
    End Property

    Public Property Initial_Performance_Factor() As Double
        Get
            Initial_Performance_Factor = mvarInitial_Performance_Factor
        End Get
        Set(ByVal Value As Double)
            mvarInitial_Performance_Factor = Value
        End Set
    End Property

    Public Property leakage_factor() As Double
        Get
            leakage_factor = mvarLeakage_Factor
        End Get
        Set(ByVal Value As Double)
            mvarLeakage_Factor = Value
        End Set
    End Property

    Public Property Fouling_Factor() As Double
        Get
            Fouling_Factor = mvarFouling_Factor
        End Get
        Set(ByVal Value As Double)
            mvarFouling_Factor = Value
        End Set
    End Property

    Public Property PercentPolysulfoneSolids() As Double
        Get
            PercentPolysulfoneSolids = mvarPercentPolysulfoneSolids
        End Get
        Set(ByVal Value As Double)
            mvarPercentPolysulfoneSolids = Value
        End Set
    End Property

    Public Property A_TCF_Factor_Lo() As Double
        'A-value temperature correction factor in the low temperature range
        Get
            A_TCF_Factor_Lo = mvarATCFlo
        End Get
        Set(ByVal Value As Double)
            mvarATCFlo = Value
        End Set
    End Property

    Public Property A_TCF_Factor_Hi() As Double
        'A-value temperature correction factor in the high temperature range
        Get
            A_TCF_Factor_Hi = mvarATCFhi
        End Get
        Set(ByVal Value As Double)
            mvarATCFhi = Value
        End Set
    End Property

    Public Property B_TCF_Factor_Lo() As Double
        'B-value temperature correction factor in the low temperature range
        Get
            B_TCF_Factor_Lo = mvarBTCFlo
        End Get
        Set(ByVal Value As Double)
            mvarBTCFlo = Value
        End Set
    End Property

    Public Property B_TCF_Factor_Hi() As Double
        'B-value temperature correction factor in the high temperature range
        Get
            B_TCF_Factor_Hi = mvarBTCFhi
        End Get
        Set(ByVal Value As Double)
            mvarBTCFhi = Value
        End Set
    End Property

    Public Property pH_A() As Double
        Get
            pH_A = mvarpH_A
        End Get
        Set(ByVal Value As Double)
            mvarpH_A = Value
        End Set
    End Property
    Public Property pH_B() As Double
        Get
            pH_B = mvarpH_B
        End Get
        Set(ByVal Value As Double)
            mvarpH_B = Value
        End Set
    End Property
    Public Property pH_C() As Double
        Get
            pH_C = mvarpH_C
        End Get
        Set(ByVal Value As Double)
            mvarpH_C = Value
        End Set
    End Property
    Public Property pH_D() As Double
        Get
            pH_D = mvarpH_D
        End Get
        Set(ByVal Value As Double)
            mvarpH_D = Value
        End Set
    End Property
    Public Property pH_E() As Double
        Get
            pH_E = mvarpH_E
        End Get
        Set(ByVal Value As Double)
            mvarpH_E = Value
        End Set
    End Property
    Public Property pH_F() As Double
        Get
            pH_F = mvarpH_F
        End Get
        Set(ByVal Value As Double)
            mvarpH_F = Value
        End Set
    End Property
    Public Property pH_G() As Double
        Get
            pH_G = mvarpH_G
        End Get
        Set(ByVal Value As Double)
            mvarpH_G = Value
        End Set
    End Property
    Public Property pH_CalcType() As Integer
        Get
            pH_CalcType = mvarpH_CalcType
        End Get
        Set(ByVal Value As Integer)
            mvarpH_CalcType = Value
        End Set
    End Property


    Public Sub perform_calculations(ByRef Flux As Double)
        'all streams [feed n permeate], solutes, and temperature should be by reference for speed

        'method is based on Proportionate Water algorithm (proprietary)

        Dim KforDivalent As Double = 5
        On Error GoTo Err_Renamed

        Dim iSoluteIndex As Short

        For iSoluteIndex = 1 To mvarFeed_Stream.Solute.Count
            If mvarFeed_Stream.Solute(iSoluteIndex).Concentration > 0.0001 Then
            End If
        Next iSoluteIndex
        ' Shared counter, bumped once per call whatever the outcome.
        lMembraneCnt = lMembraneCnt + 1

        Dim b(mvarFeed_Stream.Solute.Count) As Double
        Dim i As Short
        Dim BN As Double
        Dim BP As Double
        Dim p As Short
        Dim n As Short
        Dim pCnt As Integer
        Dim nCnt As Integer
        Dim Transfer_rate(mvarFeed_Stream.Solute.Count) As Double
        Dim Molar_salts As Double
        Dim BP1 As Double
        Dim BP2 As Double
        Dim BP3 As Double
        Dim BP12 As Double
        Dim Mg_sum As Double
        Dim B_sum As Double
        Dim p3 As Short
        Dim p4 As Short
        Dim p5 As Short
        Dim p7 As Short
        Dim x As Double
        Dim BN_manual As Double
        Dim BN_pH As Double
        Dim ValN As Integer
        Dim ValP As Integer

        If number_of_positive_ions > 0 Then

            'step one is to convert the concentration values to milliequivalents
            'and to initialize the permeate stream transfer values
            For i = 1 To mvarFeed_Stream.Solute.Count
                With mvarFeed_Stream.Solute.Item(i)
                    ' Concentration is divided by molecular weight with no charge factor. The
                    ' ionic charge enters only through ValP and ValN in the pairing steps.
                    b(i) = .Concentration / .Molecular_Weight
                    Transfer_rate(i) = 0#
                End With
            Next i

            'step two is to find a positive ion in the solution that
            'has a negative counterion present.  In this case we find chloride as the
            'negative ion for potassium positive ion.
            pCnt = 1
            nCnt = 1

            'set pointer to (+) and (-) ions
            p = pos(pCnt)
            ' These lookups assume at least one anion. neg(7) further down needs seven. If an
            ' index is out of range, the handler logs and exits before any permeate value is
            ' written.
            n = neg(nCnt)

            'set permeate transfer into BN & BP streams
            BN = b(p)   ' BN is the millieq/liter POSITIVE ion concentration
            BP = b(n)   ' BP is the millieq/liter NEGATIVE ion concentration

            ValP = mvarFeed_Stream.Solute.Item(p).Ionic_Charge
            ValN = mvarFeed_Stream.Solute.Item(n).Ionic_Charge

            Molar_salts = 0

            'remove neutral species from consideration and define remaining ions
            'as highly dissociated salts
            p4 = neg(4)     '4th negative Ion in Array
            p5 = neg(5)     '5th negative Ion in Array
            p7 = neg(7)

            ' Step five is to perform a calculation first on the monovalent
            'cation with the monovalent anion: KCl
            'BN is positive ion = Potassium ion
            If pCnt = 1 And b(p) > 0# Then

                'find reflection coefficient
                BP1 = (2 * (ValP - ValN)) / ((ValP / B_value(n)) - ValN / B_value(p))

                BN_manual = BN
                'est new concentration of potassium
                BN_pH = BN_manual * 10 ^ (mvarFeed_Stream.pH - pKaN())

                If b(n) > 0 Then
                    Molar_salts = Molar_salts + b(n)    '3
                End If

                If b(p4) > 0 Then
                    'Setup 3*3 calculations for Mg, Zn and Co: MgCl2, ZnCl2 and CoCl2
                    BP2 = (4 / ((1 / B_value(p4)) + (1 / B_value(p)))) '4*4 calculations
                    Molar_salts = Molar_salts + b(p4)   '4
                End If

                If b(p5) > 0 Then
                    'Setup 3x4 calculations for K, Na, Au, Ag, etc.
                    BP3 = (4 / ((1 / B_value(p5)) + (1 / B_value(p))))
                    Molar_salts = Molar_salts + b(p5)   '5
                End If

                If (Molar_salts < b(p)) And (b(p7) > 0) Then
                    'Setup 3*3 recoveries for Pb, Cd and Cu: PbCl2, CdCl2, and CuCl2
                    BP12 = 6 / ((1 / B_value(p7)) + (2 / B_value(p)))
                    Molar_salts = Molar_salts + (b(p7) * 2)   '7
                    ' x is this salt's share of BN_manual, weighted by b(p7)*2 over Molar_salts
                    ' and damped by BP12/(BP12+Flux). Half of it is charged to p7, matching the
                    ' 2:1 count added to Molar_salts.
                    x = BN_manual * b(p7) * 2 / Molar_salts * BP12 / (BP12 + Flux)

                    Transfer_rate(p) = Transfer_rate(p) + x  'result for chloride coming from Potassium chloride (positive ion)
                    Transfer_rate(p7) = Transfer_rate(p7) + (x / 2)
                    b(p7) = b(p7) - (x / 2)
                Else
                    If b(p5) > 0 Then
                        ' Each branch moves the same x to both ions and removes it from b. The
                        ' divalent normalization below therefore sees the reduced feed amount.
                        x = BN_manual * b(p5) / Molar_salts * BP3 / (BP3 + Flux)
                        Transfer_rate(p) = Transfer_rate(p) + x '(x line is the result for chloride coming from Potassium chloride (positive ion)
                        Transfer_rate(p5) = Transfer_rate(p5) + x
                        b(p5) = b(p5) - x
                    End If
                    If b(p4) > 0 Then
                        x = BN_manual * b(p4) / Molar_salts * BP2 / (BP2 + Flux)
                        Transfer_rate(p) = Transfer_rate(p) + x
                        Transfer_rate(p4) = Transfer_rate(p4) + x
                        b(p4) = b(p4) - x
                    End If
                End If

                'this section accounts for chloride transferred with potassium by BP1
                If b(n) > 0 Then
                    x = BN_manual * b(n) / Molar_salts * BP1 / (BP1 + Flux)
                    Transfer_rate(p) = Transfer_rate(p) + x
                    BP = BP - x
                End If

            End If
            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            '-----------------------------------------------------------------
            'Step Six is to subtract out the transferred monovalent positive ion
            'and replace it with the transferred chloride
            'Step Seven is the determination of each Mg concentration and also
            'the replacement to the feed stream of the appropriate divalent salt
            'Calculate new (+) ion and decrease (-) ion
            'also calculate new (-) ion and decrease divalent salt
            pCnt = 2
            ' From here on the code reads pos(2) through pos(5), so at least five cations are
            ' required.
            p = pos(pCnt)
            BN = b(p)
            ValP = mvarFeed_Stream.Solute.Item(p).Ionic_Charge

            ' Step Seven is the replacement of the divalent positive ion
            ' negative ion balance
            If pCnt = 2 And BP > 0# Then
                'Setup divalent cation (in solution at this point) to attract remaining anions
                'Magnesium is first --- followed by Ca, Sr
                p3 = pos(3)
                p4 = pos(4)
                p5 = pos(5)

                ' Each ion is weighted 0.5 for p3 and KforDivalent/100 = 0.05 for p4 and p5. With
                ' b(p3)=2 and b(p4)=b(p5)=1, B_sum = 1 + 0.1 = 1.1, so p3 gets 1/1.1 of BP before
                ' flux damping.
                B_sum = b(p3) * 0.5 + (b(p4) + b(p5)) * KforDivalent / 100

                'First Mg Parameters
                BP1 = (2 * B_value(p3) * B_value(n)) / (B_value(p3) + B_value(n))

                'Second Ca Parameters
                BP2 = (3 * B_value(p4) * B_value(n)) / (2 * B_value(p4) + B_value(n))

                'Third Sr Parameters
                BP3 = (3 * B_value(p5) * B_value(n)) / (2 * B_value(p5) + B_value(n))

                x = (BP * b(p3) * 0.5) / B_sum * BP1 / (BP1 + Flux)
                Transfer_rate(n) = Transfer_rate(n) + x
                b(p3) = b(p3) - x

                x = (BP * b(p4) * KforDivalent / 100) / B_sum * BP2 / (BP2 + Flux)
                Transfer_rate(n) = Transfer_rate(n) + x
                ' p4 and p5 lose x/2 per unit of transferred anion, while p3 loses the full x.
                b(p4) = b(p4) - (x / 2)

                x = (BP * b(p5) * KforDivalent / 100) / B_sum * BP3 / (BP3 + Flux)
                Transfer_rate(n) = Transfer_rate(n) + x
                b(p5) = b(p5) - (x / 2)
            Else
                ' With no anion left on the first one, the pairing restarts from the second anion.
                nCnt = 2
                n = neg(nCnt)
                BP = b(n)
                ValN = mvarFeed_Stream.Solute.Item(n).Ionic_Charge
            End If

            'Loop through calculations until all counterions are removed
            'for those solutes with resident negative ions
            Do
                ' A zero B_value on either side makes BP1 zero. The pair then neutralizes its
                ' charge but moves nothing into permeate.
                If B_value(p) = 0 Or B_value(n) = 0 Then
                    BP1 = 0
                Else
                    ' BP1 combines the two B_values by charge. For +1/-1 it equals
                    ' 2*Bp*Bn/(Bp+Bn), so B(p)=2 and B(n)=4 give 2.67.
                    BP1 = (ValP - ValN) / ((ValP / B_value(n)) - (ValN / B_value(p)))
                End If

                ' Greedy charge balance. Whichever side has fewer equivalents is used up. For
                ' example, BN=2 at +1 and BP=3 at -1: the cation is exhausted, BP drops to 1, and
                ' the next cation is loaded.
                If (0 - ValN) * BP > (ValP * BN) Then
                    ' BP1/(BP1+Flux) is the fraction that passes. BP1=2 with Flux=18 passes 0.1.
                    ' At zero flux everything passes whenever BP1 > 0.
                    Transfer_rate(p) = Transfer_rate(p) + (BN * (BP1 / (BP1 + Flux)))
                    Transfer_rate(n) = Transfer_rate(n) - (BN * (ValP / ValN) * (BP1 / (BP1 + Flux)))
                    BP = BP + (ValP / ValN * BN)
                    BN = 0
                    pCnt = pCnt + 1
                    If pCnt <= number_of_positive_ions Then
                        p = pos(pCnt)
                        BN = b(p)
                        ValP = mvarFeed_Stream.Solute.Item(p).Ionic_Charge
                    End If
                Else
                    Transfer_rate(p) = Transfer_rate(p) - (BP * (ValN / ValP) * (BP1 / (BP1 + Flux)))
                    Transfer_rate(n) = Transfer_rate(n) + (BP * (BP1 / (BP1 + Flux)))
                    BN = BN + (ValN / ValP * BP)
                    BP = 0#
                    nCnt = nCnt + 1
                    If nCnt <= number_of_negative_ions Then
                        n = neg(nCnt)
                        BP = b(n)
                        ValN = mvarFeed_Stream.Solute.Item(n).Ionic_Charge
                    End If
                End If
                ' The loop stops as soon as either list is exhausted. Ions still left on the other
                ' side add nothing more to Transfer_rate.
                If nCnt > number_of_negative_ions Or pCnt > number_of_positive_ions Then
                    Exit Do
                End If
            Loop

        End If

        'now perform reverse osmos repulsion between divalent ions
        Mg_sum = 0
        B_sum = 0
        If MgIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(MgIndex)
            B_sum = B_sum + B_value(MgIndex) * b(MgIndex)
        End If
        If CaIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(CaIndex)
            B_sum = B_sum + B_value(CaIndex) * b(CaIndex)
        End If
        If SrIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(SrIndex)
            B_sum = B_sum + B_value(SrIndex) * b(SrIndex)
        End If
        If BaIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(BaIndex)
            B_sum = B_sum + B_value(BaIndex) * b(BaIndex)
        End If
        ' B_sum is zero when none of these ions is present or all their B_values are zero. The
        ' transfer rates then stay as the pairing left them.
        If B_sum > 0 Then
            'Transfer_rate are normalized to inhibit, on the average, lateral transfer,
            'i.e., calcium leaving and re-entering the DSP
            If MgIndex > 0 Then Transfer_rate(MgIndex) = Mg_sum / B_sum * B_value(MgIndex) * b(MgIndex)
            If CaIndex > 0 Then Transfer_rate(CaIndex) = Mg_sum / B_sum * B_value(CaIndex) * b(CaIndex)
            If SrIndex > 0 Then Transfer_rate(SrIndex) = Mg_sum / B_sum * B_value(SrIndex) * b(SrIndex)
            If BaIndex > 0 Then Transfer_rate(BaIndex) = Mg_sum / B_sum * B_value(BaIndex) * b(BaIndex)
        End If

        'calculate permeate concentration by multiplying
        'resultant concentration by molecular weight
        For i = 1 To mvarFeed_Stream.Solute.Count
            If mvarFeed_Stream.Solute(i).Ionic_Charge = 0 Then
                'pass neutral salts through assuming cationic concentration as reference
                mvarPermeate_Stream.Solute.Item(i).Concentration = (mvarFeed_Stream.Solute.Item(i).Concentration * B_value(i)) / (B_value(i) + Flux)
            Else
                ' Multiplying by molecular weight undoes the division in step one. This returns
                ' the result to the feed's concentration units.
                mvarPermeate_Stream.Solute.Item(i).Concentration = Transfer_rate(i) * mvarFeed_Stream.Solute.Item(i).Molecular_Weight
            End If
        Next i
        Exit Sub
Err_Renamed:
        EH.colMsg.Add("Membrane:perform_calculations: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Quadratic in the feed temperature. At 25 it gives about 9.25, falling as temperature rises.
    ''' </summary>
    Public Function pKaN() As Double
        'This routine determines the negative log of the acid constant: pKaN given the temperature.

        pKaN = 0.00010473 * (mvarFeed_Stream.temperature ^ 2) - 0.036192 * mvarFeed_Stream.temperature + 10.086
    End Function

    ''' <summary>
    ''' Same pairing, normalization and output as perform_calculations, but without the
    ''' salt-specific first and second steps. Pairing starts directly with pos(1) and neg(1).
    ''' </summary>
    Public Sub perform_calculations_original(ByRef Flux As Double)
        'all streams [feed n permeate], solutes, and temperature should be by reference for speed

        'method is based on Proportionate Water algorithm (proprietary)

        On Error GoTo Err_Renamed

        lMembraneCnt = lMembraneCnt + 1

        Dim b(mvarFeed_Stream.Solute.Count) As Double
        Dim i As Short
        Dim BN As Double
        Dim BP As Double
        Dim p As Short
        Dim n As Short
        Dim pCnt As Integer
        Dim nCnt As Integer
        Dim Transfer_rate(mvarFeed_Stream.Solute.Count) As Double
        Dim tH As Integer
        Dim tC As Integer
        Dim BP1 As Double
        Dim Mg_sum As Double
        Dim B_sum As Double

        If number_of_positive_ions > 0 Then
            'step one is to convert the concentration values to milliequivalents
            'and to initialize the permeate stream transfer values
            For i = 1 To mvarFeed_Stream.Solute.Count
                With mvarFeed_Stream.Solute.Item(i)
                    b(i) = .Concentration / .Molecular_Weight
                    Transfer_rate(i) = 0#
                End With
            Next i

            pCnt = 1
            nCnt = 1

            'step two is to find a positive ion in the solution that
            'has a negative counterion present.  In this case we find chloride as the
            'negative ion for potassium positive ion.
            'set pointer to (+) and (-) ions
            p = pos(pCnt)
            n = neg(nCnt)
            'set permeate transfer into BN & BP streams
            BN = b(p)   ' BN is the millieq/liter POSITIVE ion concentration
            BP = b(n)   ' BP is the millieq/liter NEGATIVE ion concentration
            tH = mvarFeed_Stream.Solute.Item(p).Ionic_Charge
            tC = mvarFeed_Stream.Solute.Item(n).Ionic_Charge
            Do
                If B_value(p) = 0 Or B_value(n) = 0 Then
                    BP1 = 0
                Else
                    BP1 = (tH - tC) / (tH / B_value(n) - tC / B_value(p))
                End If
                ' tH is the cation charge and tC the anion charge. Since tC is negative, (0 - tC)
                ' * BP is the anion equivalents.
                If (0 - tC) * BP > (tH * BN) Then
                    Transfer_rate(p) = Transfer_rate(p) + (BN * (BP1 / (BP1 + Flux)))
                    Transfer_rate(n) = Transfer_rate(n) - (BN * (tH / tC) * (BP1 / (BP1 + Flux)))
                    BP = BP + (tH / tC * BN)
                    BN = 0
                    pCnt = pCnt + 1
                    If (pCnt <= number_of_positive_ions) Then
                        p = pos(pCnt)
                        BN = b(p)
                        tH = mvarFeed_Stream.Solute.Item(p).Ionic_Charge
                    End If
                Else
                    Transfer_rate(p) = Transfer_rate(p) - (BP * (tC / tH) * (BP1 / (BP1 + Flux)))
                    Transfer_rate(n) = Transfer_rate(n) + (BP * (BP1 / (BP1 + Flux)))
                    BN = BN + (tC / tH * BP)
                    BP = 0#
                    nCnt = nCnt + 1
                    If nCnt <= number_of_negative_ions Then
                        n = neg(nCnt)
                        BP = b(n)
                        tC = mvarFeed_Stream.Solute.Item(n).Ionic_Charge
                    End If
                End If
                If nCnt > number_of_negative_ions Or pCnt > number_of_positive_ions Then
                    Exit Do
                End If
            Loop

        End If

        Mg_sum = 0
        B_sum = 0
        If MgIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(MgIndex)
            B_sum = B_sum + B_value(MgIndex) * b(MgIndex)
        End If
        If CaIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(CaIndex)
            B_sum = B_sum + B_value(CaIndex) * b(CaIndex)
        End If
        If SrIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(SrIndex)
            B_sum = B_sum + B_value(SrIndex) * b(SrIndex)
        End If
        If BaIndex > 0 Then
            Mg_sum = Mg_sum + Transfer_rate(BaIndex)
            B_sum = B_sum + B_value(BaIndex) * b(BaIndex)
        End If

        If B_sum > 0 Then
            'Transfer_rate are normalized to inhibit, on the average, lateral transfer,
            'i.e., calcium leaving and re-entering the DSP
            If MgIndex > 0 Then Transfer_rate(MgIndex) = Mg_sum / B_sum * B_value(MgIndex) * b(MgIndex)
            If CaIndex > 0 Then Transfer_rate(CaIndex) = Mg_sum / B_sum * B_value(CaIndex) * b(CaIndex)
            If SrIndex > 0 Then Transfer_rate(SrIndex) = Mg_sum / B_sum * B_value(SrIndex) * b(SrIndex)
            If BaIndex > 0 Then Transfer_rate(BaIndex) = Mg_sum / B_sum * B_value(BaIndex) * b(BaIndex)

        End If
        'calculate permeate concentration by multiplying
        'resultant concentration by molecular weight
        For i = 1 To mvarFeed_Stream.Solute.Count

            If mvarFeed_Stream.Solute(i).Ionic_Charge = 0 Then
                'pass neutral salts through assuming cationic concentration as reference
                mvarPermeate_Stream.Solute.Item(i).Concentration = (mvarFeed_Stream.Solute.Item(i).Concentration * B_value(i)) / (B_value(i) + Flux)
            Else
                mvarPermeate_Stream.Solute.Item(i).Concentration = Transfer_rate(i) * mvarFeed_Stream.Solute.Item(i).Molecular_Weight
            End If

        Next i

        Exit Sub
Err_Renamed:
        EH.colMsg.Add("*Error in Membrane:perform_calculations: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Copies B_value(1..solute count) into a caller array. The array must accept indexes up to the
    ''' feed's solute count.
    ''' </summary>
    Public Sub RetrieveIonicDms(ByRef CalculatedBvalues)
        Dim iCnt As Short
        For iCnt = 1 To mvarFeed_Stream.Solute.Count
            CalculatedBvalues(iCnt) = B_value(iCnt)
        Next iCnt
    End Sub

    ''' <summary>
    ''' Builds B_value for every solute from the three base collections, weighted by the feed's Mg,
    ''' Ca and Na. It then applies pH and temperature corrections and re-sorts pos and neg. Each
    ''' call overwrites B_value.
    ''' </summary>
    Public Sub CalculateDms()
        On Error GoTo Err_Renamed
        'this method calculates the solute specific Dm value based on concentration.

        Dim p As Short
        Dim tA, tB As Double
        Dim G1 As Double
        Dim BminusSum As Double
        Dim BplusSum As Double
        Dim NaPlusEquivalent() As Double
        ' Object allows the late-bound loop counter under Option Strict Off. It is used only as an
        ' index.
        Dim count As Object
        Dim distance As Double
        Dim apower As Double
        Dim osmotic_pressure As Double
        Dim temperature_correction As Double
        Dim BoronTemperature_correction As Double
        Dim correction_factor As Double
        Dim typical As Double
        Dim multiplier As Double
        Dim Stream As Stream

        Stream = mvarFeed_Stream

        With Stream
            'process specific temperature correction factors.
            temperature_correction = temperature_correction_factor(.temperature)
            BoronTemperature_correction = BoronTemperature_correction_factor(.temperature)

            'calculate pH correction
            Select Case mvarpH_CalcType
                Case 0  '(not active - default place holder)
                    correction_factor = 1
                Case 1  'process specific Dm change as a function of pH
                    'only allowed for less than pH 7

                    If .pH < 7 Then
                        ' The polynomial applies only below pH 7. A zero result falls back to 1,
                        ' so the value is never wiped out.
                        correction_factor = mvarpH_A * .pH ^ 3 + mvarpH_B * .pH ^ 2 + mvarpH_C * .pH + mvarpH_D
                        ' With pH 6 and E = 0.1 the multiplier is 1.1. A +2 ion is then divided by
                        ' 1.21, and anions are multiplied by 1.1.
                        multiplier = 1 + (7 - .pH) * mvarpH_E
                        If correction_factor = 0 Then
                            correction_factor = 1
                        End If
                    Else
                        correction_factor = 1
                        multiplier = 1
                    End If
                Case 2  'membrane specific multiplicative constant pH function
                    ' osmotic_pressure is set only here. The silica adjustment below depends on
                    ' it, which is why it sits under the same case.
                    osmotic_pressure = .osmotic_pressure
                    apower = .pH
                    ' pH is clamped to 5.5..8 and osmotic pressure to at most 200 before the
                    ' exponentials are evaluated.
                    If .pH < 5.5 Then apower = 5.5
                    If .pH > 8 Then apower = 8
                    If osmotic_pressure > 200 Then osmotic_pressure = 200

                    distance = 1 / (1 - Math.Exp((0 - mvarpH_A) / mvarpH_B) + Math.Exp((osmotic_pressure - mvarpH_A) / mvarpH_B))
                    G1 = mvarpH_C * (1 - 1 / (1 - Math.Exp((0 - mvarpH_D) / mvarpH_E) + Math.Exp((apower - mvarpH_D) / mvarpH_E)))
                    typical = mvarpH_F + mvarpH_G * apower
                    correction_factor = typical - G1 * distance

                ' Above pH 8 the correction factor is 1. At or below pH 8 the cubic is used with
                ' no zero check.
                Case 3  'membrane specific relationship similar to SWRO A-value as a function of ROSA avede pH < 7
                    correction_factor = 1
                    If .pH <= 8 Then
                        correction_factor = mvarpH_A * .pH ^ 3 + mvarpH_B * .pH ^ 2 + mvarpH_C * .pH + mvarpH_D
                    End If

            End Select
            ReDim NaPlusEquivalent(.Solute.Count)
            'calculate all the Na+ equivalent values based on Dm
            For count = 1 To .Solute.Count

                ' Same per-solute division as in perform_calculations. These amounts are the
                ' weights for the mixed B_value.
                NaPlusEquivalent(count) = .Solute(count).Concentration / .Solute(count).Molecular_Weight

            Next count

            'Start calculating the Dm for each solute
            For count = 1 To .Solute.Count

                BplusSum = 0 'Initializes Dm of cations
                BminusSum = 0 'Initializes Dm of divalent cations

                'Calculates BplusSum and BminusSum the sum total of cation and divalent cation Dm values
                If MgIndex > 0 Then
                    ' Each term pairs this solute's base value with the matching cation's K times
                    ' amount. With only Na present, BplusSum/BminusSum is exactly the Na-based
                    ' value.
                    BplusSum = BplusSum + (mvarB_value_Mg_stream.Item(count).Value) * KforMg * NaPlusEquivalent(MgIndex)
                    BminusSum = BminusSum + KforMg * NaPlusEquivalent(MgIndex)
                End If
                If CaIndex > 0 Then
                    BplusSum = BplusSum + (mvarB_value_Ca_stream.Item(count).Value) * KforCa * NaPlusEquivalent(CaIndex)
                    BminusSum = BminusSum + KforCa * NaPlusEquivalent(CaIndex)
                End If

                If NaIndex > 0 Then
                    BplusSum = BplusSum + (mvarB_value_Na_stream.Item(count).Value) * KforNa * NaPlusEquivalent(NaIndex)
                    BminusSum = BminusSum + KforNa * NaPlusEquivalent(NaIndex)
                End If

                ' None of Mg, Ca or Na is present. The weights fall back to total +1 and +2
                ' charge, and Mg and Ca share the +2 total.
                If BminusSum = 0 Then
                    tA = 0
                    tB = 0
                    'calculate tA which = # mEq/L of monovalent cations
                    For p = 1 To Stream.Solute.Count
                        'if sum positive charge = 1, then add positive charged solute to tA
                        If Stream.Solute.Item(p).Ionic_Charge = 1 Then
                            tA = tA + NaPlusEquivalent(p)
                        End If
                        'if sum total charge = 2, then add total charged solute to tB
                        If Stream.Solute.Item(p).Ionic_Charge = 2 Then
                            tB = tB + NaPlusEquivalent(p)
                        End If
                    Next

                    ' If there are no +1 or +2 ions at all, B_value(count) keeps whatever it held
                    ' before this call.
                    If tA <> 0 Or tB <> 0 Then
                        'then calculate new B1 for this solute which is B2 adjusted for (NaCl/CaCl2+NaCl)
                        B_value(count) = _
                            (tB * (mvarB_value_Mg_stream.Item(count).Value * KforMg) + _
                            tB * (mvarB_value_Ca_stream.Item(count).Value * KforCa) + _
                            tA * (mvarB_value_Na_stream.Item(count).Value * KforNa)) / _
                            (tB * KforMg + tB * KforCa + tA * KforNa)
                    End If
                Else
                    B_value(count) = ((BplusSum / BminusSum))
                End If

                ' For a pH_CalcType outside 0..3 neither Select matches, so no pH correction is
                ' applied.
                Select Case mvarpH_CalcType
                    Case 0
                        'do nothing
                    Case 1  'calculate B value with pH correction factor applied - offset Case

                        B_value(count) = B_value(count) * correction_factor
                        If Stream.Solute.Item(count).Ionic_Charge <> 0 Then
                            If Stream.Solute.Item(count).Ionic_Charge > 0 Then
                                B_value(count) = B_value(count) * multiplier ^ (0 - Stream.Solute.Item(count).Ionic_Charge)
                            Else
                                B_value(count) = B_value(count) * multiplier
                            End If
                        End If

                    Case 2
                        If Stream.Solute.Item(count).Ionic_Charge <> 0 Then 'treat all ions this way
                            B_value(count) = B_value(count) * correction_factor
                        ElseIf count = SiIndex Then

                            ' Silica is scaled by 0.85037 above 35. Below that it follows a line
                            ' that reaches about 0.85 at 35 and 1.30 at zero.
                            If osmotic_pressure > 35 Then
                                B_value(count) = B_value(count) * 0.85037
                            Else
                                B_value(count) = B_value(count) * (1.30183 - 0.012899 * osmotic_pressure)
                            End If

                        End If

                    Case 3
                        If Stream.Solute.Item(count).Ionic_Charge <> 0 Then 'treat all ions this way
                            B_value(count) = B_value(count) * correction_factor
                        End If

                End Select

                'correct for temperature and exceptions
                If count = BoronIndex Then
                    B_value(BoronIndex) = B_value(BoronIndex) * BoronTemperature_correction
                Else
                    B_value(count) = B_value(count) * temperature_correction

                End If
            Next
        End With
        'Now reorder the ion arrays so highly rejected ions are processed first
        Reverse_sort_ion_array_by_Dm(pos, number_of_positive_ions)
        Reverse_sort_ion_array_by_Dm(neg, number_of_negative_ions)

        Exit Sub
Err_Renamed:
        EH.colMsg.Add("Membrane:CalculateDms: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Exchange sort over 1-based slots 1..array_size, giving ascending B_value. Ties may change
    ''' order, and sizes of 0 or 1 are left alone.
    ''' </summary>
    Public Sub sort_ion_array_by_Dm(ByRef array_name() As Short, ByRef array_size As Short)
        On Error GoTo Err_Renamed

        Dim A As Short
        Dim B As Short
        Dim C As Short

        If array_size > 1 Then
            For A = 1 To array_size - 1
                For B = A + 1 To array_size
                    If B_value(array_name(A)) > B_value(array_name(B)) Then
                        'exchange B_values
                        C = array_name(A)
                        array_name(A) = array_name(B)
                        array_name(B) = C
                    End If
                Next B
            Next A
        End If
        Exit Sub
Err_Renamed:
        EH.colMsg.Add("Membrane:sort_ion_array_by_Dm: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Same exchange sort as above, but yields descending B_value.
    ''' </summary>
    Public Sub Reverse_sort_ion_array_by_Dm(ByRef array_name() As Short, ByRef array_size As Short)
        On Error GoTo Err_Renamed

        Dim A As Short
        Dim B As Short
        Dim C As Short

        If array_size > 1 Then
            For A = 1 To array_size - 1
                For B = A + 1 To array_size
                    If B_value(array_name(A)) < B_value(array_name(B)) Then
                        'exchange B_values
                        C = array_name(A)
                        array_name(A) = array_name(B)
                        array_name(B) = C
                    End If
                Next B
            Next A
        End If
        Exit Sub
Err_Renamed:
        EH.colMsg.Add("Membrane:Reverse_sort_ion_array_by_Dm: " & Err.Description)
    End Sub

    Private Function temperature_correction_factor(ByRef temperature As Double) As Double
        On Error GoTo Err_Renamed
        'Introducing IF loop to use the correction factors based on temperature ranges

        If temperature > 25 Then
            ' Arrhenius form, equal to 1 at 25 C. A positive coefficient raises B above 25 and
            ' lowers it below. The Lo/Hi split lets each side use its own slope.
            temperature_correction_factor = Math.Exp(mvarBTCFhi * (1 / 298.15 - 1 / (temperature + 273.15)))
        Else
            temperature_correction_factor = Math.Exp(mvarBTCFlo * (1 / 298.15 - 1 / (temperature + 273.15)))
        End If

        Exit Function
Err_Renamed:
        ' On error the function returns 0 after logging, which zeroes every B_value it scales.
        EH.colMsg.Add("Membrane:temperature_correction_factor: " & Err.Description)
    End Function

    Private Function BoronTemperature_correction_factor(ByRef temperature As Double) As Double
        On Error GoTo Err_Renamed

        ' Fixed coefficient 5800. At 35 C this gives exp(5800*(1/298.15 - 1/308.15)), about 1.88.
        BoronTemperature_correction_factor = Math.Exp(5800 * (1 / 298.15 - 1 / (temperature + 273.15)))

        Exit Function
Err_Renamed:
        EH.colMsg.Add("Membrane:BoronTemperature_correction_factor: " & Err.Description)
    End Function

End Class
