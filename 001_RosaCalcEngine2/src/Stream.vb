' Models one aqueous process stream: its flow, pressure, temperature, pH and a collection of
' solute concentrations in mg/L, created with one entry per component in SysSoluteList. The
' property functions (viscosity, kinematic viscosity, diffusivity, osmotic pressure) only read
' this state. copy_from, merge_streams, correct_charge_imbalance, AdjustpH and Degasify rewrite
' concentrations and pH. merge_streams and Degasify finish by calling Rebalance, which iterates to
' a new pH and redistributes the boron and carbonate species. The pKa helpers recompute from the
' current temperature and ionic strength on every call, so set concentrations and temperature
' before calling anything that uses them. The calculating routines trap errors with On Error,
' append a message to EH.colMsg and do not raise, so a function that fails before assigning its
' result returns 0.
Option Explicit On

Imports System.Math

Public Class Stream
    Private mvarFlow As Double ' (m3/s)
    Private mvarpH As Double
    Private mvarTemperature As Double ' (C)
    ''' <summary>
    ''' Solutes keyed by component ID and also reachable by 1-based index. Several routines pair two
    ''' streams' solutes by index, so they rely on both streams having been filled in the same
    ''' order.
    ''' </summary>
    Private mvarSolutes As colSolutes
    Private mvarID As String
    Private mvarFlowsTo As Object
    Private mvarLoopsTo As Object
    Private mvarPressure As Double ' (Pa)
    Private mvarCalcFlag As Integer
    Private mvarEndLoop As Boolean

    ''' <summary>
    ''' Shared field that the constructor reuses as its For Each loop variable; after construction
    ''' it holds the last component visited.
    ''' </summary>
    Private comp As Component
    Public strOwner As String

    ''' <summary>
    ''' Adds every component from SysSoluteList with zero concentration, so each stream starts with
    ''' the same solute set in the same order. Without this, index-based pairing in merge_streams
    ''' would not line up.
    ''' </summary>
    Sub New(ByVal sOwner As String)
        On Error GoTo ErrHand
        strOwner = sOwner
        mvarSolutes = New colSolutes
        For Each comp In SysSoluteList
            mvarSolutes.Add(comp.ID, comp, 0)
        Next
        mvarCalcFlag = 0
        mvarEndLoop = False
        ' Return skips the ErrHand label; otherwise the handler would run on success and log an
        ' empty exception message.
        Return
ErrHand:
        EH.colMsg.Add("*Exception in Stream:New " & Err.Description)
    End Sub
    Public Property Pressure() As Double
        Get
            Pressure = mvarPressure
        End Get
        Set(ByVal value As Double)
            mvarPressure = value
        End Set
    End Property

    Public Property LoopsTo() As Object
        Get
            LoopsTo = mvarLoopsTo
        End Get
        Set(ByVal value As Object)
            mvarLoopsTo = value
        End Set
    End Property
    Public Property FlowsTo() As Object
        Get
            FlowsTo = mvarFlowsTo
        End Get
        Set(ByVal value As Object)
            mvarFlowsTo = value
        End Set
    End Property
    Public Property ID() As String
        Get
            ID = mvarID
        End Get
        Set(ByVal value As String)
            mvarID = value
        End Set
    End Property
    ''' <summary>
    ''' Hands out the live collection rather than a copy, so callers that change concentrations
    ''' through it change this stream directly.
    ''' </summary>
    Public ReadOnly Property Solute() As colSolutes
        Get
            Solute = mvarSolutes
        End Get
    End Property
    Public Property temperature() As Double
        Get
            temperature = mvarTemperature
        End Get
        Set(ByVal Value As Double)
            mvarTemperature = Value
        End Set
    End Property
    Public Property pH() As Double
        Get
            pH = mvarpH
        End Get
        Set(ByVal Value As Double)
            mvarpH = Value
        End Set
    End Property
    Public Property flow() As Double
        Get
            flow = mvarFlow
        End Get
        Set(ByVal Value As Double)
            mvarFlow = Value
        End Set
    End Property
    Public Property CalcFlag() As Integer
        Get
            CalcFlag = mvarCalcFlag
        End Get
        Set(ByVal value As Integer)
            mvarCalcFlag = value
        End Set
    End Property
    Public Property EndLoop() As Boolean
        Get
            EndLoop = mvarEndLoop
        End Get
        Set(ByVal value As Boolean)
            mvarEndLoop = value
        End Set
    End Property
    '===========================================================================================================
    Public Function kinematic_viscosity() As Double
        ' Kinematic viscosity from a 20 °C value that rises with total dissolved solids, followed
        ' by an exponential temperature correction. TDS is the plain sum of every solute
        ' concentration. For example, pure water at 20 °C gives 1.004e-6 because the exponential
        ' term is exp(0) = 1.
        On Error GoTo ErrHand
        Dim i As Short, C As Double
        Dim mvarTDS As Double = 0
        For i = 1 To mvarSolutes.Count
            mvarTDS += mvarSolutes.Item(i).Concentration
        Next
        ' TDS is capped at 250000 so the quadratic in TDS/1e6 is never evaluated beyond that
        ' concentration.
        If mvarTDS > 250000 Then mvarTDS = 250000
        C = (1.004 + 1.01784 * (mvarTDS / 10 ^ 6) + 2.66906 * ((mvarTDS / 10 ^ 6) ^ 2)) * 10 ^ -6
        ' The exponent is zero at 20 °C and positive above it, so warmer water gets a lower
        ' viscosity; -2187 sets how strongly temperature acts.
        kinematic_viscosity = C * Math.Exp(-2187 * ((1 / (273.15 + 20)) - (1 / (273.15 + mvarTemperature))))
        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:kinematic_viscosity " & Err.Description)
    End Function
    ''' <summary>
    ''' Scales cations and anions so the net charge becomes zero. q is each solute's charge-weighted
    ''' molar amount; X is net charge over total absolute charge. Example: cation q sum 3 and anion
    ''' q sum -1 give X = 2/4 = 0.5, so anions are divided by 0.5 (to -2) and cations by 1.5 (to 2),
    ''' and both sides end at 2.
    ''' </summary>
    Public Sub correct_charge_imbalance()
        On Error GoTo ErrHand
        Dim q As Double, Q_Tot As Double, X As Double, X_Tot As Double, i As Short
        Q_Tot = 0
        X_Tot = 0
        With mvarSolutes
            For i = 1 To .Count
                With .Item(i)
                    ' Negative concentrations are clamped to zero, and this persists on the
                    ' stream. Left in place, they would cancel charge from other ions.
                    If .Concentration < 0 Then .Concentration = 0
                    q = .Ionic_Charge * .Concentration / .Molecular_Weight
                    Q_Tot = Q_Tot + q
                    X_Tot = X_Tot + Abs(q)
                End With
            Next i
            ' With no charged material there is nothing to balance; the exit also avoids a 0/0 for
            ' X.
            If X_Tot = 0 Then Exit Sub
            X = (Q_Tot / X_Tot)
            For i = 1 To .Count
                With .Item(i)
                    ' Neutral solutes (charge 0) fall through both branches and keep their
                    ' concentration.
                    If .Ionic_Charge < 0 Then
                        .Concentration = .Concentration / (1 - X)
                    ElseIf .Ionic_Charge > 0 Then
                        .Concentration = .Concentration / (1 + X)
                    End If
                End With
            Next
        End With
        Exit Sub
ErrHand:
        EH.colMsg.Add("*Exception in Stream:correct_charge_imbalance " & Err.Description)
    End Sub
    ''' <summary>
    ''' Osmotic pressure computed from the ionic solutes only. The result is the product of an
    ''' osmotic coefficient A_phi, the absolute temperature, the total ion molarity I_c and
    ''' volume-correction factors. A stream with no charged solute returns 0 without further work.
    ''' </summary>
    Public Function osmotic_pressure() As Double
        On Error GoTo ErrHand
        Dim i As Short, j As Short, C2 As Double, A As Double, A_v As Double, I_root As Double, I_c As Double, I_v As Double, C2_v As Double
        ' The array is sized Count+1 so it can use the collection's 1-based indices; slot 0 stays
        ' unused.
        Dim Z2 As Double, A_phi As Double, conc_mol(Me.Solute.Count) As Double
        Dim mvarElectrolyte As Boolean = False
        For i = 1 To mvarSolutes.Count
            conc_mol(i) = mvarSolutes.Item(i).Concentration / mvarSolutes.Item(i).Molecular_Weight
            ' Any non-zero charge counts as True here, so one ion of any sign marks the stream as
            ' an electrolyte.
            If mvarSolutes.Item(i).Ionic_Charge Then mvarElectrolyte = True
        Next
        If Not mvarElectrolyte Then
            osmotic_pressure = 0.0
            Exit Function
        End If
        ' The temperature coefficients are zero, so A is always 0.47.
        A = 0 * mvarTemperature * mvarTemperature + 0 * mvarTemperature + 0.47
        I_v = 0
        I_c = 0
        C2_v = 0
        For i = 1 To mvarSolutes.Count
            With mvarSolutes.Item(i)
                If .Ionic_Charge Then
                    I_v += conc_mol(i) * .Ionic_Charge * .Ionic_Charge
                    I_c += conc_mol(i)
                    C2_v += conc_mol(i) * .Molecular_Weight
                End If
            End With
        Next i
        ' A_v rescales to solvent basis. C2_v is the summed mass concentration of the ions, so
        ' 100000 of ions gives 1e6/900000 ≈ 1.111.
        A_v = (10 ^ 6 / (10 ^ 6 - C2_v))
        ' Ionic strength: sum of concentration times charge squared, divided by 2 and converted by
        ' the factor 1000; I_c is the total ion molarity on the same basis.
        I_v = I_v / 2000 * A_v
        I_c = I_c / 1000 * A_v
        ' I_v can only be zero here when every ion concentration is zero; A_phi = 1 then avoids
        ' dividing by I_root^3 and by I_c.
        If I_v > 0 Then
            I_root = (I_v) ^ 0.5
            ' Z2 is the ionic-strength function that multiplies I_v^(3/2) in the A_phi expression;
            ' it is finite for any positive I_v.
            Z2 = 3 / (I_root ^ 3) * (1 + I_root - 1 / (1 + I_root) - 2 * Math.Log(1 + I_root))
            C2 = 0.0
            ' Sums the product of every cation concentration with every anion concentration; this
            ' pair term enters A_phi with a temperature-dependent coefficient.
            For i = 1 To mvarSolutes.Count
                If mvarSolutes.Item(i).Ionic_Charge > 0 Then
                    For j = 1 To mvarSolutes.Count
                        If mvarSolutes.Item(j).Ionic_Charge < 0 Then
                            C2 = C2 + conc_mol(i) * conc_mol(j)
                        End If
                    Next
                End If
            Next i
            ' Converts the pair sum to the same volume-corrected basis as I_v, using the squared
            ' factors because each term is a product of two concentrations.
            C2 = C2 / 1000 ^ 2 * A_v ^ 2
            A_phi = 1 - 1.535333333 * A * (I_v ^ (3 / 2) * Z2 - (0.054623 + 0.001676 * mvarTemperature) * C2) / I_c
        Else
            A_phi = 1.0
        End If
        ' The (1 + C2_v·7.2e-7)/A_v factor gives the final volume adjustment; 273.15 converts
        ' temperature to kelvin.
        osmotic_pressure = (1 + C2_v * 0.00000072) _
           / A_v * 1.206 * A_phi * (mvarTemperature + 273.15) * I_c
        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:osmotic_pressure " & Err.Description)
    End Function

    ''' <summary>
    ''' Copies state from source_stream. If this stream has no solutes yet, they are added in the
    ''' source's order; otherwise each source concentration is written to the matching ID. In that
    ''' case every source ID must already exist here.
    ''' </summary>
    Public Sub copy_from(ByRef source_stream As Stream, ByVal sLoc As String)
        On Error GoTo ErrHand
        Dim i As Short

        mvarPressure = source_stream.Pressure
        mvarFlow = source_stream.flow
        mvarTemperature = source_stream.temperature
        mvarpH = source_stream.pH
        If Me.Solute.Count = 0 Then
            For i = 1 To source_stream.Solute.Count
                Me.Solute.Add(source_stream.Solute(i).ID, source_stream.Solute(i).Component, source_stream.Solute(i).Concentration)
            Next i
        Else
            For i = 1 To source_stream.Solute.Count
                Me.Solute(source_stream.Solute(i).ID).Concentration = source_stream.Solute(i).Concentration
            Next i
        End If
        Exit Sub
ErrHand:
        EH.colMsg.Add("*Exception in Stream:copy_from " & Err.Description)
    End Sub
    ''' <summary>
    ''' Mixes two feeds into this stream using flow-weighted fractions. Flow adds up, temperature
    ''' and concentrations are flow-weighted, pressure takes the lower feed pressure, and pH comes
    ''' from averaging H+ concentration. The result is then re-speciated by Rebalance.
    ''' </summary>
    Public Sub merge_streams(ByRef feed1_stream As Stream, ByRef feed2_stream As Stream)

        On Error GoTo ErrHand
        Dim X_feed1 As Double, X_feed2 As Double

        ' With zero combined flow, the feeds are weighted equally so the fractions never divide by
        ' zero.
        If (feed1_stream.flow + feed2_stream.flow) = 0.0 Then
            X_feed1 = 0.5
            X_feed2 = 0.5
        Else
            X_feed1 = feed1_stream.flow / (feed1_stream.flow + feed2_stream.flow)
            X_feed2 = feed2_stream.flow / (feed1_stream.flow + feed2_stream.flow)
        End If
        mvarFlow = feed1_stream.flow + feed2_stream.flow
        ' The mix averages 10^-pH, and dividing the natural log by 2.302585093 (ln 10) turns it
        ' back into pH. Example: equal flows at pH 7 and 9 give H = (1e-7 + 1e-9)/2 = 5.05e-8, so
        ' pH ≈ 7.30, not 8.
        mvarpH = -Log(10 ^ -feed1_stream.pH * X_feed1 + 10 ^ -feed2_stream.pH * X_feed2) / 2.302585093
        mvarTemperature = feed1_stream.temperature * X_feed1 + feed2_stream.temperature * X_feed2
        ' The merged pressure is the lower of the two feed pressures.
        mvarPressure = feed1_stream.Pressure
        If feed2_stream.Pressure < mvarPressure Then mvarPressure = feed2_stream.Pressure
        Dim i As Short
        With mvarSolutes
            ' Adds feed1's solute set first if this stream is empty, so the indexed assignment
            ' below has targets.
            If .Count = 0 Then
                For i = 1 To feed1_stream.Solute.Count
                    .Add(feed1_stream.Solute(i).ID, feed1_stream.Solute(i).Component, 0)
                Next
            End If
            ' Solutes are matched by index, not by ID, across all three streams, so each must list
            ' components in the same order.
            For i = 1 To feed1_stream.Solute.Count
                .Item(i).Concentration = feed1_stream.Solute.Item(i).Concentration * X_feed1 _
                    + feed2_stream.Solute.Item(i).Concentration * X_feed2
            Next
        End With
        ' Averaging species concentrations does not keep carbonate and borate equilibrium, so
        ' Rebalance recomputes pH and species after mixing.
        Rebalance("Stream:merge_streams")
        Exit Sub
ErrHand:
        EH.colMsg.Add("*Exception in Stream:merge_streams " & Err.Description)
    End Sub
    ''' <summary>
    ''' Returns a fixed 1000, whatever the temperature and solutes.
    ''' </summary>
    Public Function Density() As Double
        Density = 1000.0
    End Function

    ''' <summary>
    ''' Dynamic viscosity from two temperature correlations that meet at 20 °C. Both give about
    ''' 0.001002 there: the low branch gives 10^(1301/998.333 - 3.30233)/10 ≈ 0.0010019.
    ''' </summary>
    Public Function viscosity() As Double
        On Error GoTo ErrHand
        ' Temperatures below 20 °C use the first correlation; 20 °C and above use the second,
        ' which equals exactly 0.001002 at 20.
        If mvarTemperature < 20 Then
            viscosity = 10.0 ^ (1301 / (998.333 + 8.1855 * (mvarTemperature - 20) + 0.00585 * (mvarTemperature - 20) ^ 2) - 3.30233) / 10
        Else
            viscosity = 0.0010020 * 10 ^ ((1.3272 * (20 - mvarTemperature) - 0.001053 * (mvarTemperature - 20) ^ 2) / (mvarTemperature + 105))
        End If
        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:viscosity " & Err.Description)
    End Function

    Public Function diffusivity() As Double
        On Error GoTo ErrHand
        ' Scales the reference 1.5e-9 by T/298 and by 0.0008904 over the current viscosity. At 25
        ' °C viscosity() gives ≈ 0.0008904, so the result is ≈ 1.5e-9 × 298.15/298 ≈ 1.501e-9.
        diffusivity = 1.5 * 10 ^ -9 * (mvarTemperature + 273.15) / 298 * 0.0008904 / Me.viscosity
        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:diffusivity " & Err.Description)
    End Function

    ''' <summary>
    ''' Quadratic in Celsius temperature for the ammonium pKa; at 25 °C it gives about 9.247.
    ''' </summary>
    Public Function pKaN() As Double
        pKaN = 0.00010473 * temperature ^ 2 - 0.036192 * temperature + 10.086
    End Function
    ''' <summary>
    ''' A variant of Rebalance that also takes ammonium/ammonia into the proton balance, using pKaN.
    ''' Its Newton residual and derivative include an NH4 term. It writes back pH and the boron,
    ''' carbonate and OH species but leaves the NH4 concentration unchanged.
    ''' </summary>
    Public Sub Rebalance2010(ByVal sFrom As String)
        On Error GoTo ErrHand

        Dim HCO3 As Double, H2CO3 As Double
        Dim BOH2_ As Double, NH4 As Double, CO3 As Double, H3BO3 As Double, OH As Double
        Dim ne As Double, ne_iter As Double
        Dim i As Integer
        Dim comp_num_H3BO3 As Integer, comp_num_BOH2_ As Integer, comp_num_H2CO3 As Integer, comp_num_HCO3 As Integer, _
        comp_num_CO3 As Integer, comp_num_NH4 As Integer, comp_num_OH As Integer
        Dim Kapp_HCO3 As Double, Kapp_H2CO3 As Double, Kapp_B As Double
        Dim ProtonGuess_old As Double, ProtonGuess_new As Double
        Dim B1 As Double, C1 As Double, B2 As Double, C2 As Double
        Dim pH_start As Double, H_start As Double, NH4_total As Double, NH3 As Double
        Dim OH1 As Double, H1 As Double, OHtotal As Double, Htotal As Double
        Dim H_guess As Double, Kw4_guess As Double, OH_guess As Double
        Dim dH_new As Double, H_next As Double, OH_next As Double
        Dim pH_prev As Double, pH_calc As Double
        Dim count As Integer

        ' Apparent dissociation constants at the stream's temperature and ionic strength
        Kapp_B = 10 ^ -pKaB()
        ' Each Kw-over-Ka quotient is the matching base constant; the OH- branch of the iteration
        ' uses these.
        Dim Kw_old As Double = 10 ^ -14 / Kapp_B

        Kapp_HCO3 = 10 ^ -pKaHCO3()
        Dim Kw4 As Double = 10 ^ -14 / Kapp_HCO3
        Kapp_H2CO3 = 10 ^ -pKaH2CO3()
        Dim Kw_old2 As Double = 10 ^ -14 / Kapp_H2CO3

        ' An is the ammonium dissociation constant at the current temperature; Kw_old3 is its base
        ' counterpart for the OH- branch.
        Dim An As Double = 10 ^ -pKaN()
        Dim Kw_old3 As Double = 10 ^ -14 / An

        ' Finds each species by exact ID; an ID that is not present leaves its index at 0.
        For i = 1 To mvarSolutes.Count
            If mvarSolutes(i).ID = "H3BO3" Then comp_num_H3BO3 = i
            If mvarSolutes(i).ID = "H2BO3" Then comp_num_BOH2_ = i
            If mvarSolutes(i).ID = "H2CO3" Then comp_num_H2CO3 = i
            If mvarSolutes(i).ID = "HCO3" Then comp_num_HCO3 = i
            If mvarSolutes(i).ID = "CO3" Then comp_num_CO3 = i
            If mvarSolutes(i).ID = "OH" Then comp_num_OH = i
            If mvarSolutes(i).ID = "NH4" Then comp_num_NH4 = i
        Next i

        ' 9. Calculate concentration in mol/kg(w)
        H3BO3 = mvarSolutes(comp_num_H3BO3).Concentration / (mvarSolutes(comp_num_H3BO3).Molecular_Weight * 1000)
        BOH2_ = mvarSolutes(comp_num_BOH2_).Concentration / (mvarSolutes(comp_num_BOH2_).Molecular_Weight * 1000)
        H2CO3 = mvarSolutes(comp_num_H2CO3).Concentration / (mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000)
        HCO3 = mvarSolutes(comp_num_HCO3).Concentration / (mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000)
        CO3 = mvarSolutes(comp_num_CO3).Concentration / (mvarSolutes(comp_num_CO3).Molecular_Weight * 1000)
        OH = mvarSolutes(comp_num_OH).Concentration / (mvarSolutes(comp_num_OH).Molecular_Weight * 1000)
        NH4 = mvarSolutes(comp_num_NH4).Concentration / (mvarSolutes(comp_num_NH4).Molecular_Weight * 1000)

        ' 10. Starting pH of the stream
        If OH < 1.995262314968883E-06 Then
            ' When OH- is below this threshold, the stored pH is used as the starting point and
            ' OH- is rebuilt from it. Otherwise pH is taken from the OH- concentration.
            pH_start = mvarpH
            OH = 10 ^ (pH_start - 14)
        Else
            pH_start = 14 + Log(OH) / Log(10)
        End If

        ' 11. Totals of boron and carbonate and the proton / hydroxide balances
        B1 = BOH2_ + H3BO3
        C1 = CO3 + HCO3 + H2CO3
        H_start = 10 ^ -pH_start
        NH4_total = NH4
        ' Free NH3 is estimated from NH4 and the ammonium constant at the starting H+.
        NH3 = NH4 * An / H_start
        OH1 = OH - 10 ^ -14 / OH
        ' OHtotal and Htotal are the hydroxide- and proton-side balances at the start; the
        ' iteration looks for the pH where these balances are met by the re-speciated totals.
        OHtotal = OH1 - H3BO3 + CO3 - H2CO3 + NH3
        H1 = H_start - 10 ^ -14 / H_start
        Htotal = H1 + H3BO3 + H2CO3 - CO3 + NH3

        ' 12. Iteration to solve for new equilibrium concentration of H+
        H_guess = 10 ^ -7   'pH = 7
        ' Kw4_guess is H minus Kw/H at pH 7, which is zero; ne is the residual at neutral pH.
        Kw4_guess = H_guess - 10 ^ -14 / H_guess

        ProtonGuess_old = C1 * H_guess * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        ProtonGuess_new = C1 * Kapp_H2CO3 * Kapp_HCO3 / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        B2 = C1 * (2 * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) - H_guess * H_guess * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess +
                                                            Kapp_H2CO3))
        C2 = C1 * (-Kapp_H2CO3 * Kapp_HCO3 * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess + Kapp_H2CO3))

        ' The sign of ne is evaluated only once, at pH 7, and it fixes for the whole loop whether
        ' Newton steps are taken in H+ (ne > 0) or in OH-.
        ne = Htotal - H_guess * B1 / (H_guess + Kapp_B) - ProtonGuess_old + ProtonGuess_new - Kw4_guess

        ' Iteration starts from the stream's starting pH, not from 7.
        pH_calc = pH_start
        count = 0
        ' The loop continues only while all three hold: |residual| > 1e-15, the pH change >
        ' 0.0001, and fewer than 200 passes. Whichever fails first ends it.
        Do
            pH_prev = pH_calc
            count += 1
            If ne > 0 Then
                H_guess = 10 ^ -pH_calc
                Kw4_guess = H_guess - 10 ^ -14 / H_guess

                ProtonGuess_old = C1 * H_guess * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
                ProtonGuess_new = C1 * Kapp_H2CO3 * Kapp_HCO3 / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
                B2 = C1 * (2 * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) - H_guess * H_guess * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess +
                                                                    Kapp_H2CO3))
                C2 = C1 * (-Kapp_H2CO3 * Kapp_HCO3 * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess + Kapp_H2CO3))

                ' Residual of the proton balance at the current H+, including the share of
                ' ammonium that has dissociated at this H+.
                ne_iter = Htotal - H_guess * B1 / (H_guess + Kapp_B) - ProtonGuess_old + ProtonGuess_new - Kw4_guess - NH4 * An / (H_guess + An)
                dH_new = -B1 * Kapp_B / (H_guess + Kapp_B) ^ 2 - B2 + C2 - 10 ^ -14 * H_guess ^ -2 - 1 + NH4 * An / (H_guess + An) ^ 2
                ' Newton step on H+: next = current − residual / derivative.
                H_next = H_guess - ne_iter / dH_new

                ' Calculating new H+ concentration and thereafter new pH
                If H_next > 0 Then
                    pH_calc = -Log(H_next) / Log(10)
                Else
                    ' A Newton step to a non-positive H+ is replaced by pulling pH one third of
                    ' the way toward 7. Example: pH 10 becomes (2·10 + 7)/3 = 9.
                    pH_calc = (2 * (-Log(H_guess) / Log(10)) + 7) / 3
                End If
            Else
                OH_guess = 10 ^ (pH_calc - 14)
                Kw4_guess = OH_guess - 10 ^ -14 / OH_guess

                ProtonGuess_old = C1 / (1 + OH_guess / Kw_old2 + OH_guess * OH_guess / Kw_old2 / Kw4)
                ProtonGuess_new = C1 / (Kw_old2 * Kw4 / OH_guess / OH_guess + Kw4 / OH_guess + 1)
                B2 = -C1 * (1 + OH_guess / Kw_old2 + OH_guess * OH_guess / Kw_old2 / Kw4) ^ -2 * (1 / Kw_old2 + 2 * OH_guess / Kw_old2 / Kw4)
                C2 = C1 * (Kw_old2 * Kw4 / OH_guess / OH_guess + Kw4 / OH_guess + 1) ^ -2 * (Kw_old2 * Kw4 * (2 * OH_guess ^ -3) + Kw4 * OH_guess ^ -2)

                ' Same balance written in terms of OH-, using the base constants, so strongly
                ' alkaline streams are iterated on the OH- scale.
                ne_iter = OHtotal + Kw_old * B1 / (OH_guess + Kw_old) - ProtonGuess_new + ProtonGuess_old - Kw4_guess - OH_guess * NH4 / (OH_guess + Kw_old3)
                dH_new = -B1 * Kw_old / (OH_guess + Kw_old) ^ 2 - C2 + B2 - 1 - 10 ^ -14 / OH_guess / OH_guess - NH4 * Kw_old3 / (OH_guess + Kw_old3) ^ 2
                OH_next = OH_guess - ne_iter / dH_new

                ' Calculating new OH- concentration and thereafter new pH
                If OH_next > 0 Then
                    pH_calc = 14 + Log(OH_next) / Log(10)
                Else
                    pH_calc = (2 * (14 + Log(OH_guess) / Log(10)) + 7) / 3
                End If
            End If

        Loop While Math.Abs(ne_iter) > 10 ^ -15 And Math.Abs(pH_prev - pH_calc) > 0.0001 And count < 200

        ' Calculating new equilibrium concentrations for boron and CO32-, HCO3- and H2CO3
        mvarpH = pH_calc
        ' The final speciation uses only the converged pH together with the boron total B1 and the
        ' carbonate total C1, so those totals are kept.
        Dim H_new As Double = 10 ^ -pH_calc
        Dim OH_H2O As Double = 10 ^ -14 / H_new
        Dim H3BO3_eq As Double = (B1 * H_new) / (H_new + Kapp_B)
        Dim BOH2_eq As Double = B1 - H3BO3_eq
        Dim H2CO3_eq As Double = (C1 * H_new * H_new) / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        Dim HCO3_eq As Double = (C1 * H_new * Kapp_H2CO3) / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        Dim CO3_eq As Double = (C1 * Kapp_H2CO3 * Kapp_HCO3) / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)

        ' Transform concentrations from mol/kg(w) to mg/L and place the results in the mvarSolutes collection
        mvarSolutes(comp_num_H3BO3).Concentration = H3BO3_eq * mvarSolutes(comp_num_H3BO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_BOH2_).Concentration = BOH2_eq * mvarSolutes(comp_num_BOH2_).Molecular_Weight * 1000
        mvarSolutes(comp_num_H2CO3).Concentration = H2CO3_eq * mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_HCO3).Concentration = HCO3_eq * mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_CO3).Concentration = CO3_eq * mvarSolutes(comp_num_CO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_OH).Concentration = OH_H2O * mvarSolutes(comp_num_OH).Molecular_Weight * 1000
        Exit Sub

ErrHand:
        EH.colMsg.Add("*Exception in Stream:Rebalance " & Err.Description)
    End Sub
    ''' <summary>
    ''' Restores acid–base equilibrium for boron and carbonate. It takes the starting pH, sums boron
    ''' (B1) and carbonate (C1), sets up proton and hydroxide balances, and Newton-iterates pH. It
    ''' then splits B1 and C1 into species at that pH and writes pH, the boron and carbonate species
    ''' and OH- back. Stream ionic strength enters through the pKa helpers.
    ''' </summary>
    Public Sub Rebalance(ByVal sFrom As String)
        On Error GoTo ErrHand

        Dim HCO3 As Double, H2CO3 As Double
        Dim BOH2_ As Double, CO3 As Double, H3BO3 As Double, OH As Double
        Dim ne As Double, ne_iter As Double
        Dim i As Integer
        Dim comp_num_H3BO3 As Integer, comp_num_BOH2_ As Integer, comp_num_H2CO3 As Integer, comp_num_HCO3 As Integer, comp_num_CO3 As Integer, comp_num_OH As Integer
        Dim Kapp_HCO3 As Double, Kapp_H2CO3 As Double, Kapp_B As Double
        Dim ProtonGuess_old As Double, ProtonGuess_new As Double
        Dim B1 As Double, C1 As Double, B2 As Double, C2 As Double
        Dim pH_start As Double, H_start As Double
        Dim OH1 As Double, H1 As Double, OHtotal As Double, Htotal As Double
        Dim H_guess As Double, Kw4_guess As Double, OH_guess As Double
        Dim dH_new As Double, H_next As Double, OH_next As Double
        Dim pH_prev As Double, pH_calc As Double
        Dim count As Integer

        ' Apparent dissociation constants at the stream's temperature and ionic strength
        Kapp_B = 10 ^ -pKaB()
        ' The Ka values depend on the concentrations as they are at entry; they are not recomputed
        ' while pH iterates.
        Dim Kw_old As Double = 10 ^ -14 / Kapp_B

        Kapp_HCO3 = 10 ^ -pKaHCO3()
        Dim Kw4 As Double = 10 ^ -14 / Kapp_HCO3
        Kapp_H2CO3 = 10 ^ -pKaH2CO3()
        Dim Kw_old2 As Double = 10 ^ -14 / Kapp_H2CO3

        ' Each species is found by exact ID; an ID that is not present leaves its index at 0.
        For i = 1 To mvarSolutes.Count
            If mvarSolutes(i).ID = "H3BO3" Then comp_num_H3BO3 = i
            If mvarSolutes(i).ID = "H2BO3" Then comp_num_BOH2_ = i
            If mvarSolutes(i).ID = "H2CO3" Then comp_num_H2CO3 = i
            If mvarSolutes(i).ID = "HCO3" Then comp_num_HCO3 = i
            If mvarSolutes(i).ID = "CO3" Then comp_num_CO3 = i
            If mvarSolutes(i).ID = "OH" Then comp_num_OH = i
        Next i

        ' 9. Calculate concentration in mol/kg(w)
        H3BO3 = mvarSolutes(comp_num_H3BO3).Concentration / (mvarSolutes(comp_num_H3BO3).Molecular_Weight * 1000)
        BOH2_ = mvarSolutes(comp_num_BOH2_).Concentration / (mvarSolutes(comp_num_BOH2_).Molecular_Weight * 1000)
        H2CO3 = mvarSolutes(comp_num_H2CO3).Concentration / (mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000)
        HCO3 = mvarSolutes(comp_num_HCO3).Concentration / (mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000)
        CO3 = mvarSolutes(comp_num_CO3).Concentration / (mvarSolutes(comp_num_CO3).Molecular_Weight * 1000)
        OH = mvarSolutes(comp_num_OH).Concentration / (mvarSolutes(comp_num_OH).Molecular_Weight * 1000)


        ' 10. Starting pH of the stream
        If OH < 1.995262314968883E-06 Then
            ' Below the OH- threshold, the stored pH is used and OH- is rebuilt from it; above it,
            ' pH is taken from OH- itself.
            pH_start = mvarpH
            OH = 10 ^ (pH_start - 14)
        Else
            pH_start = 14 + Log(OH) / Log(10)
        End If

        ' 11. Totals of boron and carbonate and the proton / hydroxide balances
        B1 = BOH2_ + H3BO3
        ' C1 is total carbonate in mol/L. It is conserved here: only its split among H2CO3, HCO3
        ' and CO3 changes.
        C1 = CO3 + HCO3 + H2CO3
        H_start = 10 ^ -pH_start
        OH1 = OH - 10 ^ -14 / OH
        ' OHtotal is the hydroxide-side balance used by the OH- branch; Htotal is the proton-side
        ' balance used by the H+ branch.
        OHtotal = OH1 + BOH2_ + CO3 - H2CO3
        H1 = H_start - 10 ^ -14 / H_start
        Htotal = H1 + H3BO3 + H2CO3 - CO3

        ' 14. Iteration to solve for new equilibrium concentration of H+
        H_guess = 10 ^ -7
        ' At H = 1e-7, H − Kw/H is zero, so ne is the pure species residual at neutral pH.
        Kw4_guess = H_guess - 10 ^ -14 / H_guess

        ProtonGuess_old = C1 * H_guess * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        ProtonGuess_new = C1 * Kapp_H2CO3 * Kapp_HCO3 / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        B2 = C1 * (2 * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) - H_guess * H_guess * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess +
                                                            Kapp_H2CO3))
        C2 = C1 * (-Kapp_H2CO3 * Kapp_HCO3 * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess + Kapp_H2CO3))

        ' The sign of ne chooses the branch once, before the loop, and every iteration stays in
        ' that branch.
        ne = Htotal - H_guess * B1 / (H_guess + Kapp_B) - ProtonGuess_old + ProtonGuess_new - Kw4_guess

        ' Newton iteration starts from the stream's own starting pH.
        pH_calc = pH_start
        count = 0
        Do
            pH_prev = pH_calc
            count += 1
            ' Across the loop, it exits once the residual is ≤ 1e-15, the pH change is ≤ 0.0001,
            ' or 200 passes have run.
            If ne > 0 Then
                H_guess = 10 ^ -pH_calc
                Kw4_guess = H_guess - 10 ^ -14 / H_guess

                ProtonGuess_old = C1 * H_guess * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
                ProtonGuess_new = C1 * Kapp_H2CO3 * Kapp_HCO3 / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
                B2 = C1 * (2 * H_guess / (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) - H_guess * H_guess * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess +
                                                                    Kapp_H2CO3))
                C2 = C1 * (-Kapp_H2CO3 * Kapp_HCO3 * (H_guess * H_guess + H_guess * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3) ^ -2 * (2 * H_guess + Kapp_H2CO3))

                ' Residual: proton total minus boron still protonated, minus H2CO3, plus CO3,
                ' minus the water term, all evaluated at H_guess.
                ne_iter = Htotal - H_guess * B1 / (H_guess + Kapp_B) - ProtonGuess_old + ProtonGuess_new - Kw4_guess
                ' Analytic derivative of that residual with respect to H+; B2 and C2 are the
                ' carbonate fraction derivatives computed just above.
                dH_new = -B1 * Kapp_B / (H_guess + Kapp_B) ^ 2 - B2 + C2 - 10 ^ -14 * H_guess ^ -2 - 1
                H_next = H_guess - ne_iter / dH_new

                ' Calculating new H+ concentration and thereafter new pH
                If H_next > 0 Then
                    pH_calc = -Log(H_next) / Log(10)
                Else
                    ' A non-positive Newton estimate is replaced by moving pH a third of the way
                    ' toward 7, which keeps the logarithm defined.
                    pH_calc = (2 * (-Log(H_guess) / Log(10)) + 7) / 3
                End If
            Else
                OH_guess = 10 ^ (pH_calc - 14)
                Kw4_guess = OH_guess - 10 ^ -14 / OH_guess

                ' Same carbonate fractions written in OH-, using the base constants Kw_old2 and
                ' Kw4.
                ProtonGuess_old = C1 / (1 + OH_guess / Kw_old2 + OH_guess * OH_guess / Kw_old2 / Kw4)
                ProtonGuess_new = C1 / (Kw_old2 * Kw4 / OH_guess / OH_guess + Kw4 / OH_guess + 1)
                B2 = -C1 * (1 + OH_guess / Kw_old2 + OH_guess * OH_guess / Kw_old2 / Kw4) ^ -2 * (1 / Kw_old2 + 2 * OH_guess / Kw_old2 / Kw4)
                C2 = C1 * (Kw_old2 * Kw4 / OH_guess / OH_guess + Kw4 / OH_guess + 1) ^ -2 * (Kw_old2 * Kw4 * (2 * OH_guess ^ -3) + Kw4 * OH_guess ^ -2)

                ' Hydroxide-side residual at OH_guess, with the derivative on the next line; the
                ' step on OH- mirrors the H+ branch.
                ne_iter = OHtotal - OH_guess * B1 / (OH_guess + Kw_old) - ProtonGuess_new + ProtonGuess_old - Kw4_guess
                dH_new = -B1 * Kw_old / (OH_guess + Kw_old) ^ 2 - C2 + B2 - 1 - 10 ^ -14 / OH_guess / OH_guess
                OH_next = OH_guess - ne_iter / dH_new

                ' Calculating new OH- concentration and thereafter new pH
                If OH_next > 0 Then
                    pH_calc = 14 + Log(OH_next) / Log(10)
                Else
                    ' A non-positive OH- estimate falls back to a pH one third of the way toward
                    ' 7.
                    pH_calc = (2 * (14 + Log(OH_guess) / Log(10)) + 7) / 3
                End If
            End If

        Loop While Math.Abs(ne_iter) > 10 ^ -15 And Math.Abs(pH_prev - pH_calc) > 0.0001 And count < 200
        ' Calculating new equilibrium concentrations for boron and CO32-, HCO3- and H2CO3
        mvarpH = pH_calc
        ' H_new comes from the converged pH; OH_H2O is water's OH- at that pH (1e-14 / H).
        Dim H_new As Double = 10 ^ -pH_calc
        Dim OH_H2O As Double = 10 ^ -14 / H_new
        ' Boron split: acid fraction H/(H + Ka), borate the rest. Example: at H = Ka, half of B1
        ' goes to each.
        Dim H3BO3_eq As Double = (B1 * H_new) / (H_new + Kapp_B)
        Dim BOH2_eq As Double = B1 - H3BO3_eq
        ' Carbonate split by the standard two-step fractions with shared denominator H² + H·K1 +
        ' K1·K2, so the three species always sum to C1.
        Dim H2CO3_eq As Double = (C1 * H_new * H_new) / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        Dim HCO3_eq As Double = (C1 * H_new * Kapp_H2CO3) / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        Dim CO3_eq As Double = (C1 * Kapp_H2CO3 * Kapp_HCO3) / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)

        ' Transform concentrations from mol/kg(w) to mg/L and place the results in the mvarSolutes collection
        mvarSolutes(comp_num_H3BO3).Concentration = H3BO3_eq * mvarSolutes(comp_num_H3BO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_BOH2_).Concentration = BOH2_eq * mvarSolutes(comp_num_BOH2_).Molecular_Weight * 1000
        mvarSolutes(comp_num_H2CO3).Concentration = H2CO3_eq * mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_HCO3).Concentration = HCO3_eq * mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_CO3).Concentration = CO3_eq * mvarSolutes(comp_num_CO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_OH).Concentration = OH_H2O * mvarSolutes(comp_num_OH).Molecular_Weight * 1000
        Exit Sub

ErrHand:
        EH.colMsg.Add("*Exception in Stream:Rebalance " & Err.Description)
    End Sub
    ''' <summary>
    ''' pKa of boric acid at the stream's temperature and ionic strength. Ionic strength I_org
    ''' counts every solute except OH. The result combines the temperature term E, the
    ''' ionic-strength term B and the correction D as E + B − D.
    ''' </summary>
    Private Function pKaB() As Double
        On Error GoTo ErrHand
        Dim Tc As Double, i As Short, I_org As Double, T As Double, B As Double, C As Double, D As Double, E As Double
        Tc = mvarTemperature
        T = Tc + 273.15

        ' 3. Calculating I_Original
        I_org = 0

        ' OH is left out of the ionic strength, so the result does not depend on the OH-
        ' concentration that Rebalance rewrites.
        For i = 1 To mvarSolutes.Count
            With mvarSolutes(i)
                If .ID <> "OH" Then
                    I_org = I_org + .Ionic_Charge * .Ionic_Charge * .Concentration / .Molecular_Weight
                End If
            End With
        Next i

        ' Half the sum of concentration times charge squared, with mg → g conversion, gives molar
        ' ionic strength.
        I_org = I_org / (2 * 1000)

        ' 4. A_Terms
        D = 1573.21 / T + 28.6059 + 0.012078 * T - 13.2258 * Log(T) / Log(10) + (0.325 - 0.00033 * T) * I_org - 0.0912 * I_org ^ (3 / 2)
        ' E depends on temperature only; D also carries the ionic-strength terms.
        E = 4217.08490359625 / T - 4.38394037567627 + 0.0142187353625138 * T

        ' 5. B_Terms
        C = 0.0008424 * Tc * Tc - 0.3983 * Tc + 87.73
        ' C is a temperature polynomial used with T in both the numerator scale and the
        ' denominator of B; with zero ionic strength both B terms vanish.
        B = -3628000 * Sqrt(I_org) / (C * T) ^ (3 / 2)
        B = B / (1 + 181.08 * Sqrt(I_org) / (C * T) ^ (1 / 2)) + (0.266 + 0.00052 * Tc) * I_org + (-0.035 - 0.000488 * Tc) * I_org ^ (3 / 2)

        ' 6. Calculating Ka values
        pKaB = E + B - D

        ' Functions with an error return 0, which makes Ka = 1 for callers.
        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:pKabB " & Err.Description)
    End Function
    ''' <summary>
    ''' pKa for bicarbonate → carbonate at the current temperature and an effective ionic strength.
    ''' Every solute except OH counts toward ionic strength. Equation 19 gives the base value, and
    ''' equation 20 adds a high-strength correction when I_eff exceeds 34.99.
    ''' </summary>
    Private Function pKaHCO3() As Double
        On Error GoTo ErrHand
        Dim pKHCO3_T As Double, sum_numerator As Double, i As Integer, I_bicarb As Double
        Dim A_HCO3 As Double, T_oC As Double, T_K As Double, I_eff As Double
        ' Ionic strength only contributed by ions on the right hand side of the reaction
        sum_numerator = 0
        ' Unlike pKaH2CO3, this sum leaves out OH.
        For i = 1 To mvarSolutes.Count
            With mvarSolutes(i)
                If .ID <> "OH" Then
                    sum_numerator = sum_numerator + (.Ionic_Charge * .Ionic_Charge) * .Concentration / .Molecular_Weight
                End If
            End With
        Next i

        ' I_bicarb = ionic strength for HCO3-
        I_bicarb = sum_numerator * 29.22
        ' T_oC feeds the polynomial in A_HCO3 and the correction terms; T_K feeds equation 19.
        T_oC = Me.temperature
        T_K = T_oC + 273.15

        ' Constant in eq. 19
        A_HCO3 = 1.00005143702176 - 0.00000737300817291169 * T_oC - 0.0000028158767373654 * (T_oC ^ 2) + (7.92342954016285E-07 - 0.00000000284895225565125 * T_oC + 0.0000000000284159531718951 * (T_oC ^ 2)) * I_bicarb + (-0.000000000000447519211620818 + 0.00000000000000387353879770305 * T_oC - 0.0000000000000000357340640226748 * (T_oC ^ 2)) * I_bicarb ^ 2

        ' I_eff divides the scaled sum by the temperature- and strength-dependent factor A_HCO3.
        I_eff = 0.001 * I_bicarb / A_HCO3

        ' Equation 19
        pKHCO3_T = 2902.39 / T_K + 0.02379 * T_K - 6.416 - 0.38533 * I_eff ^ (1 / 3) - 0.000193433 * I_eff * T_K + 0.05121 * I_eff

        ' Ionic strength > 34.99
        If I_eff > 34.99 Then
            ' Equation 20
            pKHCO3_T = pKHCO3_T - 0.00006 * (T_oC - 25) ^ 2 - 0.0012 * (T_oC - 25) + (0.00018381 * (T_oC - 25) + 0.0085829) * (I_eff - 35) + (0.00000004 * (T_oC - 25) + 0.000102283) * (I_eff - 35) ^ 2
        End If

        ' Above I_eff 34.99 the equation-20 correction has already been added to the value
        ' returned here.
        pKaHCO3 = pKHCO3_T

        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:pKaHCO3 " & Err.Description)
    End Function

    ''' <summary>
    ''' pKa for carbonic acid → bicarbonate. It uses the same A factor as pKaHCO3, but its ionic
    ''' strength sums every solute including OH, and it uses equation 13 with equation 14 above
    ''' I_eff 34.99.
    ''' </summary>
    Private Function pKaH2CO3() As Double
        On Error GoTo ErrHand
        Dim pKaH2CO3_T As Double, sum_numerator As Double, i As Integer, I_carbac As Double
        Dim T_oC As Double, T_K As Double, A_H2CO3 As Double, I_eff As Double
        ' Ionic strength contributed by ions on both sides
        sum_numerator = 0
        ' Every solute counts here, OH included.
        For i = 1 To mvarSolutes.Count
            With mvarSolutes(i)
                sum_numerator = sum_numerator + (.Ionic_Charge * .Ionic_Charge) * .Concentration / .Molecular_Weight
            End With
        Next i

        ' I_Carbac = ionic strength for H2CO3
        I_carbac = sum_numerator * 29.22
        T_oC = Me.temperature
        T_K = T_oC + 273.15


        ' Constant in eq. 19
        A_H2CO3 = 1.00005143702176 - 0.00000737300817291169 * T_oC - 0.0000028158767373654 * (T_oC ^ 2) + (7.92342954016285E-07 - 0.00000000284895225565125 * T_oC + 0.0000000000284159531718951 * (T_oC ^ 2)) * I_carbac + (-0.000000000000447519211620818 + 0.00000000000000387353879770305 * T_oC - 0.0000000000000000357340640226748 * (T_oC ^ 2)) * I_carbac ^ 2

        ' Effective ionic strength with the same scaling as pKaHCO3, so the two constants differ
        ' only by which ions are summed and by their equations.
        I_eff = 0.001 * I_carbac / A_H2CO3

        ' Equation 13
        pKaH2CO3_T = 3404.71 / T_K + 0.032786 * T_K - 14.809 - 0.15747 * I_eff ^ (1 / 3)

        ' Ionic strength > 34.99
        If I_eff > 34.99 Then
            ' Equation 14
            pKaH2CO3_T = pKaH2CO3_T - 0.000095 * (T_oC - 25) ^ 2 - 0.00355 * (T_oC - 25) - 0.014 + 0.0000914286 * (I_eff - 35) ^ 2 + 0.0013143 * (I_eff - 35)
        End If

        ' Ka is later taken as 10^-pKa, so a larger value means a weaker acid step.
        pKaH2CO3 = pKaH2CO3_T

        Exit Function
ErrHand:
        EH.colMsg.Add("*Exception in Stream:pKaH2CO3 " & Err.Description)
    End Function
    ''' <summary>
    ''' Sets the stream to target pH and returns in DosingAmount how much NaOH, HCl or H2SO4 that
    ''' needs. It computes species at the target pH and the net proton change. Dividing that change
    ''' by the chemical's signed proton factor gives the titrant amount. Only a positive titrant
    ''' amount changes the stream; otherwise DosingAmount is 0 and the stream is left as it was.
    ''' </summary>
    Public Sub AdjustpH(ByRef pH As Double, ByRef DosingChem As String, ByRef DosingAmount As Double)
        On Error GoTo ErrHand

        Dim HCO3 As Double, H2CO3 As Double
        Dim BOH2_ As Double, CO3 As Double, H3BO3 As Double, OH As Double

        Dim M1 As Double
        Dim i As Integer
        Dim Case_num As Integer

        Dim comp_num_Cl As Integer, comp_num_H3BO3 As Integer, comp_num_BOH2_ As Integer, comp_num_H2CO3 As Integer, comp_num_HCO3 As Integer, _
        comp_num_CO3 As Integer, comp_num_OH As Integer
        Dim DosingID As String = ""
        Dim Kapp_HCO3 As Double, Kapp_H2CO3 As Double
        Dim Kapp_B As Double, Kw As Double, Kw2 As Double, KW3 As Double

        ' Apparent dissociation constants
        Kapp_B = 10 ^ -pKaB()
        Kw = 10 ^ -14 / Kapp_B
        Kapp_HCO3 = 10 ^ -pKaHCO3()
        Kw2 = 10 ^ (-14) / Kapp_HCO3
        Kapp_H2CO3 = 10 ^ -pKaH2CO3()
        KW3 = 10 ^ (-14) / Kapp_H2CO3

        ' Case_num signs the direction: −1 for the base, +1 for HCl and 2 for H2SO4, which gives
        ' two protons per mole. DosingID is the ion whose concentration grows.
        Select Case DosingChem
            Case "NaOH"
                Case_num = -1
                DosingID = "NA"
            Case "HCl"
                Case_num = 1
                DosingID = "CL"
            Case "H2SO4"
                Case_num = 2
                DosingID = "SO4"
        End Select

        ' comp_num_Cl holds the index of whichever ion matches DosingID (NA, CL or SO4), not only
        ' chloride.
        For i = 1 To mvarSolutes.Count
            If mvarSolutes(i).ID = DosingID Then comp_num_Cl = i
            If mvarSolutes(i).ID = "H3BO3" Then comp_num_H3BO3 = i
            If mvarSolutes(i).ID = "H2BO3" Then comp_num_BOH2_ = i
            If mvarSolutes(i).ID = "H2CO3" Then comp_num_H2CO3 = i
            If mvarSolutes(i).ID = "HCO3" Then comp_num_HCO3 = i
            If mvarSolutes(i).ID = "CO3" Then comp_num_CO3 = i
            If mvarSolutes(i).ID = "OH" Then comp_num_OH = i
        Next i

        ' Calculate concentration in mol/kg(w)
        H3BO3 = mvarSolutes(comp_num_H3BO3).Concentration / (mvarSolutes(comp_num_H3BO3).Molecular_Weight * 1000)
        BOH2_ = mvarSolutes(comp_num_BOH2_).Concentration / (mvarSolutes(comp_num_BOH2_).Molecular_Weight * 1000)
        H2CO3 = mvarSolutes(comp_num_H2CO3).Concentration / (mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000)
        HCO3 = mvarSolutes(comp_num_HCO3).Concentration / (mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000)
        CO3 = mvarSolutes(comp_num_CO3).Concentration / (mvarSolutes(comp_num_CO3).Molecular_Weight * 1000)
        OH = mvarSolutes(comp_num_OH).Concentration / (mvarSolutes(comp_num_OH).Molecular_Weight * 1000)

        ' H+ at the current pH
        Dim ProtonTotal As Double
        ' ProtonTotal is H+ at the stream's current stored pH, the starting point of the
        ' titration.
        ProtonTotal = 10 ^ -mvarpH

        ' Boron and carbonate totals are held fixed; only their speciation changes with pH.
        Dim H3BO3_total As Double = BOH2_ + H3BO3
        Dim H2CO3_total As Double = CO3 + HCO3 + H2CO3

        ' H+ and OH- at the required pH
        Dim H_new As Double = 10 ^ -pH
        ' OH- at the target pH follows from 1e-14 / H.
        Dim OH_new As Double = 10 ^ -14 / H_new

        ' Calculating new equilibrium concentrations for boron and carbonate species
        Dim H3BO3_eq As Double = H3BO3_total * H_new / (H_new + Kapp_B)
        ' Borate is everything not left as boric acid at the target pH.
        Dim BOH2_eq As Double = H3BO3_total - H3BO3_eq

        ' Carbonate fractions at the target pH with denominator H² + H·K1 + K1·K2, so these three
        ' sum to the carbonate total.
        Dim H2CO3_eq As Double = H2CO3_total * H_new * H_new / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        Dim HCO3_eq As Double = H2CO3_total * H_new * Kapp_H2CO3 / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)
        Dim CO3_eq As Double = H2CO3_total * Kapp_H2CO3 * Kapp_HCO3 / (H_new * H_new + H_new * Kapp_H2CO3 + Kapp_H2CO3 * Kapp_HCO3)

        ' Calculating titration volume (m3/m3 solution) necessary to achieve the required change in pH
        Dim Delta_NewOH As Double = H_new - ProtonTotal - (OH_new - OH) + (H3BO3_eq - H3BO3) + (2 * CO3 + HCO3 - (2 * CO3_eq + HCO3_eq))
        ' Delta sums changes in free H+, OH-, boric acid and carbonate alkalinity. Dividing by
        ' Case_num gives moles of titrant per litre. Example: Delta 2e-3 with H2SO4 gives 1e-3.
        Dim V_Titrant As Double = Delta_NewOH / (Case_num)


        ' A negative amount means the chosen chemical pushes pH the wrong way, for example NaOH
        ' when acid is needed, so nothing is dosed.
        If V_Titrant > 0 Then
            ' Transform concentrations from mol/kg(w) to mg/L and place the results in the mvarSolutes collection
            mvarpH = pH

            ' The dosed ion rises by the titrant moles converted to mg/L with its molecular
            ' weight.
            mvarSolutes(comp_num_Cl).Concentration = mvarSolutes(comp_num_Cl).Concentration + V_Titrant * mvarSolutes(comp_num_Cl).Molecular_Weight * 1000
            mvarSolutes(comp_num_H3BO3).Concentration = H3BO3_eq * mvarSolutes(comp_num_H3BO3).Molecular_Weight * 1000
            mvarSolutes(comp_num_BOH2_).Concentration = BOH2_eq * mvarSolutes(comp_num_BOH2_).Molecular_Weight * 1000
            mvarSolutes(comp_num_H2CO3).Concentration = H2CO3_eq * mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000
            mvarSolutes(comp_num_HCO3).Concentration = HCO3_eq * mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000
            mvarSolutes(comp_num_CO3).Concentration = CO3_eq * mvarSolutes(comp_num_CO3).Molecular_Weight * 1000
            mvarSolutes(comp_num_OH).Concentration = OH_new * mvarSolutes(comp_num_OH).Molecular_Weight * 1000
            ' M1 is the formula weight of the dosed chemical: ion weight plus OH for NaOH, plus 1
            ' for HCl and plus 2 for H2SO4.
            Select Case DosingChem
                Case "NaOH"
                    M1 = (mvarSolutes(comp_num_Cl).Molecular_Weight + mvarSolutes(comp_num_OH).Molecular_Weight)
                Case "HCl"
                    M1 = (mvarSolutes(comp_num_Cl).Molecular_Weight + 1)
                Case "H2SO4"
                    M1 = (mvarSolutes(comp_num_Cl).Molecular_Weight + 2)
            End Select
            ' Example: 1e-3 of HCl with chloride weight 35.45 gives 1e-3 × 36.45 × 1000 = 36.45.
            DosingAmount = V_Titrant * M1 * 1000   ' Convert from m3 to L and m3/m3 to L/m3
        Else
            ' DosingAmount is ByRef, so it is cleared here so the caller never keeps an earlier
            ' value.
            DosingAmount = 0
            Exit Sub
        End If

        Exit Sub

ErrHand:
        EH.colMsg.Add("*Exception in Stream:AdjustpH " & Err.Description)
    End Sub
    ''' <summary>
    ''' Removes dissolved CO2 and re-speciates. The remaining carbonate C is found either from
    ''' gas-phase equilibrium scaled by DegasParam or as a fraction 1 − DegasParam of the total. pH
    ''' is recomputed from the alkalinity, and all remaining carbonate is written as H2CO3.
    ''' Rebalance then redistributes it among the three carbonate species at a consistent pH.
    ''' </summary>
    Public Sub Degasify(ByRef DegasToEquilib As Boolean, ByRef DegasParam As Double, ByVal sFrom As String)
        On Error GoTo ErrHand

        Dim i As Integer
        Dim DesorbedConc As Double, T As Double
        Dim CO3_eq As Double, H2CO3_eq As Double, HCO3_eq As Double, H2CO3 As Double
        Dim HCO3 As Double, CO3 As Double, OH_Minus As Double, comp_num_OH_Minus As Integer
        Dim comp_num_CO3 As Integer, comp_num_HCO3 As Integer, comp_num_H2CO3 As Integer
        Dim pH_old As Double, pH_new As Double
        Dim H_Plus As Double
        Dim TotalCO2 As Double, ProtonTotal As Double, CO2_left As Double
        Dim H_Plus_new As Double, OH_Minus_new As Double
        Dim CO2 As Double, K As Double
        Dim Kapp_Ht As Double, OHtotal As Double

        ' Each carbonate species and OH is found by exact ID; an ID that is not present leaves its
        ' index at 0.
        For i = 1 To mvarSolutes.Count
            If mvarSolutes(i).ID = "H2CO3" Then comp_num_H2CO3 = i
            If mvarSolutes(i).ID = "HCO3" Then comp_num_HCO3 = i
            If mvarSolutes(i).ID = "CO3" Then comp_num_CO3 = i
            If mvarSolutes(i).ID = "OH" Then comp_num_OH_Minus = i
        Next i

        ' Calculate concentration in mol/kg(w)
        H2CO3 = mvarSolutes(comp_num_H2CO3).Concentration / (mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000)
        HCO3 = mvarSolutes(comp_num_HCO3).Concentration / (mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000)
        CO3 = mvarSolutes(comp_num_CO3).Concentration / (mvarSolutes(comp_num_CO3).Molecular_Weight * 1000)
        OH_Minus = mvarSolutes(comp_num_OH_Minus).Concentration / (mvarSolutes(comp_num_OH_Minus).Molecular_Weight * 1000)

        ' Starting pH of the stream
        If OH_Minus < 1.995262314968883E-06 Then
            ' Below the OH- threshold the stored pH is used; otherwise pH is taken from OH-.
            pH_old = mvarpH
            OH_Minus = 10 ^ (pH_old - 14)
        Else
            pH_old = 14 + Log(OH_Minus) / Log(10)
        End If

        H_Plus = 10 ^ -pH_old
        ' Total carbonate in mol/L before degassing.
        TotalCO2 = CO3 + HCO3 + H2CO3
        ' ProtonTotal is the carbonate alkalinity 2·CO3 + HCO3. Losing CO2 does not change it, so
        ' the new pH depends on it.
        ProtonTotal = 2 * CO3 + HCO3

        ' Calculate amount of CO2 that remains after degassing
        If DegasToEquilib Then
            ' Equilibrium branch: Sum_C is the total of all solute concentrations and feeds the
            ' salting-out term in the solubility exponent.
            Dim Sum_C As Double = 0
            For i = 1 To mvarSolutes.Count
                Sum_C = Sum_C + mvarSolutes(i).Concentration
            Next
            T = mvarTemperature + 273.15

            ' 1. Salting-out term
            K = 0.029941 - 0.0002746 * T + 0.0000005 * T * T

            ' 2. Calculate equilibrium concentration with the gas phase
            CO2 = Exp(-574.70126 + 21541.52 / T - 0.0001478 * T * T + 89.892 * Log(T) + Sum_C / 1000 * K)

            ' 3. Calculate concentration for the gas phase
            DesorbedConc = CO2 * DegasParam

            ' CO2_left is the dissolved amount that remains. It is capped at the current total, so
            ' degassing never adds CO2.
            If DesorbedConc < TotalCO2 Then
                CO2_left = DesorbedConc
            Else
                CO2_left = TotalCO2
            End If
        Else
            ' Fraction branch: DegasParam 0.3 leaves 70% of the carbonate dissolved.
            CO2_left = TotalCO2 * (1 - DegasParam)
        End If

        ' Kapp_Ht is OH- minus H+ at the old pH; adding alkalinity gives OHtotal, the net charge
        ' the new H+ must balance.
        Kapp_Ht = 10 ^ -14 / H_Plus - H_Plus
        ' pH_new solves H² + OHtotal·H − 1e-14 = 0 for its positive root; the carbonate alkalinity
        ' is treated here as fully deprotonated.
        OHtotal = ProtonTotal + Kapp_Ht

        ' Calculating new pH
        pH_new = -Log((-OHtotal + Sqrt(OHtotal ^ 2 + 4 * 10 ^ -14)) / 2) / Log(10)

        ' New H+ concentration + calculating new equilibrium concentrations for CO32-, HCO3- and H2CO3
        H_Plus_new = 10 ^ -pH_new
        ' OH- is rebuilt from the new pH; Rebalance later reads it back to choose its starting pH.
        OH_Minus_new = 10 ^ -14 / H_Plus_new

        ' All remaining carbonate is placed as H2CO3 with HCO3 and CO3 set to zero; Rebalance
        ' re-splits this total, so only the sum matters here.
        H2CO3_eq = CO2_left

        HCO3_eq = 0.0

        CO3_eq = 0.0

        ' Transform concentrations from mol/kg_(w) to mg/L and place the results in the mvarSolutes collection
        mvarpH = pH_new

        ' Converts mol/L back to mg/L with each molecular weight before writing.
        mvarSolutes(comp_num_H2CO3).Concentration = H2CO3_eq * mvarSolutes(comp_num_H2CO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_HCO3).Concentration = HCO3_eq * mvarSolutes(comp_num_HCO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_CO3).Concentration = CO3_eq * mvarSolutes(comp_num_CO3).Molecular_Weight * 1000
        mvarSolutes(comp_num_OH_Minus).Concentration = OH_Minus_new * mvarSolutes(comp_num_OH_Minus).Molecular_Weight * 1000

        ' Rebalance recomputes pH and the carbonate and boron split from the new totals; without
        ' it, the stream would keep all carbonate as H2CO3.
        Call Rebalance("Degas")

        Exit Sub

ErrHand:
        EH.colMsg.Add("*Exception in Stream:Degasify " & Err.Description)
    End Sub
End Class
