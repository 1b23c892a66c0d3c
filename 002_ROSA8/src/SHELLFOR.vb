' Holds the program-wide state of the calculation as module-level constants, scalars and arrays,
' and sets their starting values. GlobalInit does several things: it fills the ion symbol and
' water-type label tables, loads a 32-entry membrane catalog into parallel arrays, copies catalog
' entry 0 into every stage of three passes, and sets default feed, recovery and flag values. Until
' GlobalInit runs, these globals hold only their language defaults of zero, False or Nothing. fmt
' turns a value into a right-aligned string as wide as its format pattern. GetString reads one
' length-prefixed string from an open file, unmasking each byte with XOR &HF0.
Option Strict Off
Option Explicit On

Imports FarPoint.Win.Spread
Imports RosaCalcEngine2.clsGlobal
Imports RosaCalcEngine2.clsIonsData


Module SHELLFOR

    '====================================================================================================================================

    Public Const GC_MAX_ARRAY As Short = 6
    ''' <summary>
    ''' Upper bound for arrays indexed by feed stream, so those arrays hold indexes 0 to 3.
    ''' GlobalInit sets defaults only for feeds 0 to 2.
    ''' </summary>
    Public Const GC_MAX_FEEDS As Short = 3
    Public Const GC_MAX_ELEMENT As Short = 8
    Public Const GC_MAX_CATION As Short = 7
    Public Const GC_MAX_ANION As Short = 5
    Public Const GC_MAX_WATER_CLASS As Short = 7
    Public Const GC_NA_IDX As Short = 3
    Public Const GC_MG_IDX As Short = 4
    Public Const GC_CA_IDX As Short = 5
    Public Const GC_SR_IDX As Short = 6
    Public Const GC_BA_IDX As Short = 7
    Public Const GC_BIC_IDX As Short = 8
    Public Const GC_CL_IDX As Short = 10
    Public Const GC_F_IDX As Short = 11
    Public Const GC_SO4_IDX As Short = 12
    Public Const GC_SILICAINDEX As Short = 13

    Public gintConcUnits As Integer
    Public Const GC_MAX_ION As Decimal = 13
    Public gblnResizingUD As Boolean 'True if form is in a resize up and down action
    Public gblnResizingLR As Boolean 'True if form is in a resize left and right action

    'RSCLLANG.BAS
    Public Const MC_LANGRCSIZE As Short = 700

    'MF PROGRAM
    Public gstrWaterType(7) As String
    ''' <summary>
    ''' Per-pass Boolean flags indexed 0 to 3, despite the gint prefix. GlobalInit sets passes 0 to
    ''' 2 to False.
    ''' </summary>
    Public gintExitPress(3) As Boolean
    Public gintBackP(3) As Boolean
    Public gintBooster(3) As Boolean
    Public gintRecirc(3) As Boolean

    ''' <summary>
    ''' Per-pass quantities indexed 0 to 3. GlobalInit derives gvarFeedGPM for each pass from
    ''' gvarPermFlow and gvarRecov, and adds up gvarAreaTot from the stage layout, so these arrays
    ''' must stay consistent when the defaults change.
    ''' </summary>
    Public gvarPermFlow(3) As Double
    Public gvarSideGPM(3) As Double
    Public gvarSideRatio(3) As Double
    Public gvarAreaTot(3) As Double
    Public glngPassNum As Integer = 0
    Public gintSysResult As Integer
    Public gintRecircOption As Integer

    Public gvarComPac(3) As Double
    Public gvarRecov(3) As Double
    Public gvarFeedGPM(3) As Double
    Public gintFeedPress(3) As Integer '20000208 replace variable
    Public gvarPout(3) As Double

    Public gvarPStart(3) As Double
    Public gvarPflow2 As Double
    Public gvarPflow3 As Double
    Public gvarPStart3 As Double

    Public gvarChlorAddToBalance As Double
    Public gvarSodiumAddToBalance As Double

    Public gvarPHfeed As Double
    Public gvarFeedtemp As Double

    Public gvarAcidAdd As Double

    ''' <summary>
    ''' Indexed by ion, 0 to 13, and a second index of 0 or 1. GlobalInit zeroes only ions 0 to 12
    ''' in column 1, because glngPassNum is 1 at that point.
    ''' </summary>
    Public gvarFeedEKV(13, 1) As Double
    Public gvarFeedC(13, 1) As Double
    Public gvarFeedCon(13) As Double
    ''' <summary>
    ''' Ion concentration per feed stream, by ion index 0 to 13 and feed 0 to GC_MAX_FEEDS.
    ''' GlobalInit zeroes ions 0 to 12 for feeds 0 to 2.
    ''' </summary>
    Public gvarMFFeedCon(13, GC_MAX_FEEDS) As Double
    Public gvarFeedTDS(3) As Double
    Public gvarMFFeedTDS(GC_MAX_FEEDS) As Double

    Public gvarMFphfeed(GC_MAX_FEEDS) As Double
    Public gvarMFfeedtemp(GC_MAX_FEEDS) As Double

    Public gintMFWaType(GC_MAX_FEEDS) As Double
    Public gintWaType(3) As Integer
    Public gvarMFFeedGPM(GC_MAX_FEEDS) As Double
    Public gvarMFFeedPress(GC_MAX_FEEDS) As Double
    Public gvarMFPercentOfTot(GC_MAX_FEEDS) As Double

    Public gvarChloride As Double
    Public gvarSodium As Double

    Public gvarM3dGPD As Double
    Public gvarM3hGPM As Double
    ''' <summary>
    ''' Stage-by-pass tables dimensioned (GC_MAX_ARRAY, 3), which gives stage indexes 0 to 6 and
    ''' pass indexes 0 to 3. GlobalInit fills stages 0 to 5 of passes 0 to 2, mostly by copying
    ''' entry 0 of the membrane catalog arrays below.
    ''' </summary>
    Public gvarCircGPM(GC_MAX_ARRAY, 3) As Double
    Public gvarCircRat(GC_MAX_ARRAY, 3) As Double
    Public gvarDPCoef(GC_MAX_ARRAY, 3) As Double
    Public gvarA(GC_MAX_ARRAY, 3) As Double
    Public gvarB(GC_MAX_ARRAY, 3) As Double
    Public gvarLeak(GC_MAX_ARRAY, 3) As Double
    Public gvarBarPSI As Double
    Public gintCircFrom(GC_MAX_ARRAY, 3) As Integer
    Public gvarBoost(GC_MAX_ARRAY, 3) As Double
    Public gvarElArea(GC_MAX_ARRAY, 3) As Double
    Public gstrElSizeArr(GC_MAX_ARRAY, 3) As String
    Public gvarDPExp(GC_MAX_ARRAY, 3) As Double
    Public gstrMEMTYPEARR(GC_MAX_ARRAY, 3) As String
    Public gstrMemTypeCode(GC_MAX_ARRAY, 3) As String
    Public gintElTot(GC_MAX_ARRAY, 3) As Integer
    Public gvarBicFeed As Double

    Public gvarCaFeed As Double
    Public gvarTDSSum As Double
    Public glngNumberOfPasses As Long 'Variable to store the number of passes for Monovalent ions

    Public gvarRecovery As Double

    Public gblnValidIons As Boolean
    Public gblnConverge As Boolean

    ''' <summary>
    ''' Ion symbols by position, 0 to 12, as set in GlobalInit. The array is declared as Object, so
    ''' its elements are Strings only because GlobalInit assigns string literals.
    ''' </summary>
    Public gstrJon(13) As Object

    'Scale Globals
    Public gintScaleCalcOk As Boolean
    ''' <summary>
    ''' Declared Boolean despite the gint prefix. GlobalInit sets the scale flags to False after the
    ''' scale temperature call.
    ''' </summary>
    Public gintScaleUseHCl As Boolean
    Public gintScaleCalcPerformed As Boolean
    Public gvarMaxFd As Integer

    Public gintSoftwater As Boolean
    Public gvarMFTempPH(3) As Object
    Public gblnDataChanged As Boolean
    Public gstrCurrentFileName As String
    Public gstrPreparedFor As String
    Public gstrPreparedDate As String

    ''' <summary>
    ''' Set by GlobalInit to 32, the number of catalog entries it fills.
    ''' </summary>
    Public gintMaxMembrains As Short
    Public gintTubes(GC_MAX_ARRAY, 3) As Integer
    Public gintNumEle(GC_MAX_ARRAY, 3) As Integer
    Public gvarMemIndex(GC_MAX_ARRAY, 3) As Double

    Public gstrConcUnitsName As String

    Public gvarUFeedCon As Object
    Public gvarUFeedTemp As Object

    ''' <summary>
    ''' Membrane catalog made of parallel arrays that share one index. They are sized 0 to 32, and
    ''' GlobalInit fills 0 to 31. An entry is read by taking the same index from each array.
    ''' </summary>
    Public gvarFluxFactor(32) As Double
    Public gvarFlowFactor(32) As Double

    Public gstrMemType(32) As String
    Public gstrElSize(32) As String
    Public gvarAx(32) As Double
    Public gvarBx(32) As Double
    Public gvarOrgBx(32) As Double
    Public gvarLeke(32) As Double
    Public gvarArea(32) As Double
    Public gvarDPC(32) As Double
    Public gvarDPE(32) As Double
    Public gstrMemCode(32) As String

    '===================================================================================================================================
    'SCALE SI PROGRAM
    Public gintNumArray(3) As Integer

    '===================================================================================================================================

    'Sub to initialize all the global const and variables
    Public Sub GlobalInit()
        ' i counts stages and feeds. GC_MAX_MEMBRANES is the catalog entry count that is copied
        ' into gintMaxMembrains.
        Dim i As Short
        Const GC_MAX_MEMBRANES As Short = 32


        ' Any runtime error in the body jumps to m_ErrorHandler, which logs it and returns. Every
        ' assignment after the failing line is then skipped, and those globals keep whatever they
        ' held before.
        On Error GoTo m_ErrorHandler

        ' The order here fixes each ion's position in gstrJon, from 0 for NH4 to 12 for SiO2. The
        ' feed-concentration reset loop below covers exactly these 13 positions.
        gstrJon(0) = "NH4"
        gstrJon(1) = "K"
        gstrJon(2) = "Na"
        gstrJon(3) = "Mg"
        gstrJon(4) = "Ca"
        gstrJon(5) = "Sr"
        gstrJon(6) = "Ba"
        gstrJon(7) = "HCO3"
        gstrJon(8) = "NO3"
        gstrJon(9) = "Cl"
        gstrJon(10) = "F"
        gstrJon(11) = "SO4"
        gstrJon(12) = "SiO2"

        ' Seven water-type labels fill gstrWaterType 0 to 6. The array is declared with bound 7,
        ' so index 7 stays Nothing.
        gstrWaterType(0) = "RO Permeate"
        gstrWaterType(1) = "UF Permeate (BW)"
        gstrWaterType(2) = "Well or Softened Water (BW) SDI < 3"
        gstrWaterType(3) = "Softened Water SDI 3 - 5"
        gstrWaterType(4) = "Surface Water (BW) SDI 3 - 5"
        gstrWaterType(5) = "Tertiary Effluent"
        gstrWaterType(6) = "Seawater"

        gintMaxMembrains = GC_MAX_MEMBRANES

        ' Each catalog entry sets the same eleven fields at one index: type, size label, gvarAx,
        ' gvarBx, gvarLeke, gvarArea, gvarDPC, gvarDPE, code, flux factor and flow factor. Entry 0
        ' is also the default copied into every stage by the loop further down, so changing it
        ' changes the initial design.
        gstrMemType(0) = "BW"
        ' With Option Strict Off the numeric literal is converted implicitly, so the stored label
        ' is the string "-2510". Entries 3 and 7 rely on the same conversion.
        gstrElSize(0) = -2510
        gvarAx(0) = 0.1431
        gvarBx(0) = 0.13
        gvarLeke(0) = 0.003
        gvarArea(0) = 23.4
        gvarDPC(0) = 0.6
        gvarDPE(0) = 1.7
        gstrMemCode(0) = "2BN11N"
        gvarFluxFactor(0) = 1
        gvarFlowFactor(0) = 1

        gstrMemType(1) = "BW"
        gstrElSize(1) = "-2540 - HP"
        gvarAx(1) = 0.218
        gvarBx(1) = 0.175
        gvarLeke(1) = 0.003
        gvarArea(1) = 26.5
        gvarDPC(1) = 0.6
        gvarDPE(1) = 1.7
        gstrMemCode(1) = "2BN11N"
        gvarFluxFactor(1) = 1.13
        gvarFlowFactor(1) = 1

        gstrMemType(2) = "TW"
        gstrElSize(2) = "LE - 2540"
        gvarAx(2) = 0.3654
        gvarBx(2) = 0.15
        gvarLeke(2) = 0.003
        gvarArea(2) = 26.5
        gvarDPC(2) = 0.6
        gvarDPE(2) = 1.7
        gstrMemCode(2) = "2BN11N"
        gvarFluxFactor(2) = 1.13
        gvarFlowFactor(2) = 1

        gstrMemType(3) = "BW"
        gstrElSize(3) = -4010
        gvarAx(3) = 0.1393
        gvarBx(3) = 0.12
        gvarLeke(3) = 0.003
        gvarArea(3) = 82
        gvarDPC(3) = 0.15
        gvarDPE(3) = 1.7
        gstrMemCode(3) = "4BN24N"
        gvarFluxFactor(3) = 1.17
        gvarFlowFactor(3) = 1

        gstrMemType(4) = "BW"
        gstrElSize(4) = "-4040 - HP"
        gvarAx(4) = 0.20715
        gvarBx(4) = 0.165
        gvarLeke(4) = 0.003
        gvarArea(4) = 82
        gvarDPC(4) = 0.15
        gvarDPE(4) = 1.7
        gstrMemCode(4) = "4BN24N"
        gvarFluxFactor(4) = 1.17
        gvarFlowFactor(4) = 1

        gstrMemType(5) = "TW"
        gstrElSize(5) = "LE - 4021"
        gvarAx(5) = 0.2531
        gvarBx(5) = 0.15
        gvarLeke(5) = 0.003
        gvarArea(5) = 41
        gvarDPC(5) = 0.15
        gvarDPE(5) = 1.7
        gstrMemCode(5) = "4BN24N"
        gvarFluxFactor(5) = 0.55
        gvarFlowFactor(5) = 1

        gstrMemType(6) = "TW"
        gstrElSize(6) = "LE - 4040"
        gvarAx(6) = 0.26005
        gvarBx(6) = 0.15
        gvarLeke(6) = 0.003
        gvarArea(6) = 82
        gvarDPC(6) = 0.15
        gvarDPE(6) = 1.7
        gstrMemCode(6) = "4BN24N"
        gvarFluxFactor(6) = 1.17
        gvarFlowFactor(6) = 1

        gstrMemType(7) = "TW"
        gstrElSize(7) = -4611
        gvarAx(7) = 0.15975
        gvarBx(7) = 0.13
        gvarLeke(7) = 0.003
        gvarArea(7) = 98.9
        gvarDPC(7) = 0.15
        gvarDPE(7) = 1.7
        gstrMemCode(7) = "4BN24N"
        gvarFluxFactor(7) = 1.41
        gvarFlowFactor(7) = 1.41

        gstrMemType(8) = "TW"
        gstrElSize(8) = "-4641 - HP"
        gvarAx(8) = 0.2063
        gvarBx(8) = 0.13
        gvarLeke(8) = 0.003
        gvarArea(8) = 98.9
        gvarDPC(8) = 0.15
        gvarDPE(8) = 1.7
        gstrMemCode(8) = "4BN24N"
        gvarFluxFactor(8) = 1.41
        gvarFlowFactor(8) = 1.41


        gstrMemType(9) = "BW"
        gstrElSize(9) = "30 - 330"
        gvarAx(9) = 0.11679
        gvarBx(9) = 0.13
        gvarLeke(9) = 0.003
        gvarArea(9) = 330
        gvarDPC(9) = 0.01
        gvarDPE(9) = 1.7
        gstrMemCode(9) = "8BN3AN"
        gvarFluxFactor(9) = 1
        gvarFlowFactor(9) = 1


        gstrMemType(10) = "BW"
        gstrElSize(10) = "30 - 365"
        gvarAx(10) = 0.13454
        gvarBx(10) = 0.079
        gvarLeke(10) = 0.001
        gvarArea(10) = 365
        gvarDPC(10) = 0.009
        gvarDPE(10) = 1.7
        gstrMemCode(10) = "8BN3AN"
        gvarFluxFactor(10) = 1.106
        gvarFlowFactor(10) = 1.106


        gstrMemType(11) = "BW"
        gstrElSize(11) = "-365FR1"
        gvarAx(11) = 0.13454
        gvarBx(11) = 0.079
        gvarLeke(11) = 0.001
        gvarArea(11) = 365
        gvarDPC(11) = 0.009
        gvarDPE(11) = 1.7
        gstrMemCode(11) = "8BN3AN"
        gvarFluxFactor(11) = 1.106
        gvarFlowFactor(11) = 1.106

        gstrMemType(12) = "BW"
        gstrElSize(12) = "-365FR2"
        gvarAx(12) = 0.13454
        gvarBx(12) = 0.079
        gvarLeke(12) = 0.001
        gvarArea(12) = 365
        gvarDPC(12) = 0.009
        gvarDPE(12) = 1.7
        gstrMemCode(12) = "8BN3AN"
        gvarFluxFactor(12) = 1.106
        gvarFlowFactor(12) = 1.106

        gstrMemType(13) = "BW"
        gstrElSize(13) = "30 - 400"
        gvarAx(13) = 0.13563
        gvarBx(13) = 0.079
        gvarLeke(13) = 0.001
        gvarArea(13) = 400
        gvarDPC(13) = 0.0072
        gvarDPE(13) = 1.7
        gstrMemCode(13) = "8BN3AN"
        gvarFluxFactor(13) = 1.212
        gvarFlowFactor(13) = 1.212

        gstrMemType(14) = "BW"
        gstrElSize(14) = "LE - 440"
        gvarAx(14) = 0.2206
        gvarBx(14) = 0.13
        gvarLeke(14) = 0.003
        gvarArea(14) = 440
        gvarDPC(14) = 0.0072
        gvarDPE(14) = 1.7
        gstrMemCode(14) = "8BN3AN"
        gvarFluxFactor(14) = 1.333
        gvarFlowFactor(14) = 1.333

        gstrMemType(15) = "RO"
        gstrElSize(15) = "-4040 - FF"
        gvarAx(15) = 0.1462
        gvarBx(15) = 0.14
        gvarLeke(15) = 0.003
        gvarArea(15) = 85.1
        gvarDPC(15) = 0.11
        gvarDPE(15) = 1.7
        gstrMemCode(15) = "4BN24N"
        gvarFluxFactor(15) = 1.215
        gvarFlowFactor(15) = 1.215

        gstrMemType(16) = "RO"
        gstrElSize(16) = "-390 - FF"
        gvarAx(16) = 0.14262
        gvarBx(16) = 0.134
        gvarLeke(16) = 0.003
        gvarArea(16) = 390
        gvarDPC(16) = 0.005
        gvarDPE(16) = 1.7
        gstrMemCode(16) = "8BN3AN"
        gvarFluxFactor(16) = 1.15
        gvarFlowFactor(16) = 1.15

        gstrMemType(17) = "HS"
        gstrElSize(17) = "RO-4040FF"
        gvarAx(17) = 0.1148
        gvarBx(17) = 0.116
        gvarLeke(17) = 0.003
        gvarArea(17) = 85.1
        gvarDPC(17) = 0.11
        gvarDPE(17) = 1.7
        gstrMemCode(17) = "4BN24N"
        gvarFluxFactor(17) = 1.215
        gvarFlowFactor(17) = 1.215

        gstrMemType(18) = "HS"
        gstrElSize(18) = "RO-390FF"
        gvarAx(18) = 0.11826
        gvarBx(18) = 0.114
        gvarLeke(18) = 0.003
        gvarArea(18) = 390
        gvarDPC(18) = 0.005
        gvarDPE(18) = 1.7
        gstrMemCode(18) = "8BN3AN"
        gvarFluxFactor(18) = 1.15
        gvarFlowFactor(18) = 1.15

        gstrMemType(19) = "SG"
        gstrElSize(19) = "HR-390FF"
        gvarAx(19) = 0.04612
        gvarBx(19) = 0.134
        gvarLeke(19) = 0.002
        gvarArea(19) = 390
        gvarDPC(19) = 0.005
        gvarDPE(19) = 1.7
        gstrMemCode(19) = "8SN3AN"
        gvarFluxFactor(19) = 1.18
        gvarFlowFactor(19) = 1.18

        gstrMemType(20) = "SG"
        gstrElSize(20) = "30-415FF"
        gvarAx(20) = 0.14256
        gvarBx(20) = 0.17
        gvarLeke(20) = 0.002
        gvarArea(20) = 415
        gvarDPC(20) = 0.004
        gvarDPE(20) = 1.7
        gstrMemCode(20) = "8BN3AN"
        gvarFluxFactor(20) = 1.26
        gvarFlowFactor(20) = 1.26

        gstrMemType(21) = "SW"
        gstrElSize(21) = "30 - 2540"
        gvarAx(21) = 0.0618
        gvarBx(21) = 0.124
        gvarLeke(21) = 0
        gvarArea(21) = 23
        gvarDPC(21) = 0.6
        gvarDPE(21) = 1.7
        gstrMemCode(21) = "2SN11N"
        gvarFluxFactor(21) = 1
        gvarFlowFactor(21) = 1

        gstrMemType(22) = "SW"
        gstrElSize(22) = "30 - 4040"
        gvarAx(22) = 0.05675
        gvarBx(22) = 0.113
        gvarLeke(22) = 0
        gvarArea(22) = 70
        gvarDPC(22) = 0.15
        gvarDPE(22) = 1.7
        gstrMemCode(22) = "4SN24N"
        gvarFluxFactor(22) = 1
        gvarFlowFactor(22) = 1

        gstrMemType(23) = "SW"
        gstrElSize(23) = "30 - 8040"
        gvarAx(23) = 0.0545
        gvarBx(23) = 0.134
        gvarLeke(23) = 0.002
        gvarArea(23) = 295
        gvarDPC(23) = 0.01
        gvarDPE(23) = 1.7
        gstrMemCode(23) = "8SA3AN"
        gvarFluxFactor(23) = 1
        gvarFlowFactor(23) = 1

        gstrMemType(24) = "SWHR"
        gstrElSize(24) = "-320"
        gvarAx(24) = 0.04024
        gvarBx(24) = 0.06
        gvarLeke(24) = 0
        gvarArea(24) = 320
        gvarDPC(24) = 0.01
        gvarDPE(24) = 1.7
        gstrMemCode(24) = "8SN3AN"
        gvarFluxFactor(24) = 0.97
        gvarFlowFactor(24) = 0.97


        gstrMemType(25) = "SWHR"
        gstrElSize(25) = "-380"
        gvarAx(25) = 0.0408
        gvarBx(25) = 0.06
        gvarLeke(25) = 0
        gvarArea(25) = 380
        gvarDPC(25) = 0.01
        gvarDPE(25) = 1.7
        gstrMemCode(25) = "8SN3AN"
        gvarFluxFactor(25) = 1.15
        gvarFlowFactor(25) = 1.15

        gstrMemType(26) = "SW"
        gstrElSize(26) = "30 - 380"
        gvarAx(26) = 0.0568
        gvarBx(26) = 0.134
        gvarLeke(26) = 0.002
        gvarArea(26) = 380
        gvarDPC(26) = 0.01
        gvarDPE(26) = 1.7
        gstrMemCode(26) = "8SN3AN"
        gvarFluxFactor(26) = 1.15
        gvarFlowFactor(26) = 1.15

        gstrMemType(27) = "NF"
        gstrElSize(27) = "70 - 4040"
        gvarAx(27) = 1.287
        gvarBx(27) = 0.79
        gvarLeke(27) = 0
        gvarArea(27) = 81.3
        gvarDPC(27) = 0.16
        gvarDPE(27) = 1.7
        gstrMemCode(27) = "47N24N"
        gvarFluxFactor(27) = 1.17
        gvarFlowFactor(27) = 1

        gstrMemType(28) = "NF"
        gstrElSize(28) = "70 - 400"
        gvarAx(28) = 1.4754
        gvarBx(28) = 1.06
        gvarLeke(28) = 0
        gvarArea(28) = 400
        gvarDPC(28) = 0.0072
        gvarDPE(28) = 1.7
        gstrMemCode(28) = "87N3AN"
        gvarFluxFactor(28) = 1.212
        gvarFlowFactor(28) = 1.212


        gstrMemType(29) = "NF"
        gstrElSize(29) = "90 - 2540"
        gvarAx(29) = 1.39
        gvarBx(29) = 0.178
        gvarLeke(29) = 0
        gvarArea(29) = 23.3
        gvarDPC(29) = 0.6
        gvarDPE(29) = 1.7
        gstrMemCode(29) = "29N11N"
        gvarFluxFactor(29) = 1
        gvarFlowFactor(29) = 1

        gstrMemType(30) = "NF"
        gstrElSize(30) = "90 - 4040"
        gvarAx(30) = 0.97
        gvarBx(30) = 0.178
        gvarLeke(30) = 0
        gvarArea(30) = 81.3
        gvarDPC(30) = 0.16
        gvarDPE(30) = 1.7
        gstrMemCode(30) = "49N24N"
        gvarFluxFactor(30) = 1.17
        gvarFlowFactor(30) = 1

        gstrMemType(31) = "NF"
        gstrElSize(31) = "90 - 400"
        gvarAx(31) = 1.095
        gvarBx(31) = 0.178
        gvarLeke(31) = 0
        gvarArea(31) = 400
        gvarDPC(31) = 0.0072
        gvarDPE(31) = 1.7
        gstrMemCode(31) = "89N3AN"
        gvarFluxFactor(31) = 1.2195
        gvarFlowFactor(31) = 1.2195


        'Initialize the monovalent pass global variable
        glngPassNum = 1

        gintRecircOption = 1
        gvarMaxFd = 1
        'MFFeeds
        For i = 0 To 2
            ' Each of feeds 0 to 2 starts with water type 1, pH 7.6, temperature 25 and zero flow,
            ' pressure, TDS and share of total. Feed index 3 is left at its default of zero.
            gintMFWaType(i) = 1
            gvarMFFeedTDS(i) = 0
            gvarMFphfeed(i) = 7.6
            gvarMFfeedtemp(i) = 25
            gvarMFFeedGPM(i) = 0
            gvarMFFeedPress(i) = 0
            gvarMFPercentOfTot(i) = 0
        Next i
        ' Only the first pass gets a nonzero default feed TDS. Its value of 2000 is the same one
        ' given to gvarTDSSum later.
        gvarFeedTDS(0) = 2000
        gvarFeedTDS(1) = 0
        gvarFeedTDS(2) = 0

        gvarPHfeed = 7.6
        gvarFeedtemp = 25
        gvarSodiumAddToBalance = 0
        gvarChlorAddToBalance = 0
        gvarChloride = 0
        gvarSodium = 0
        gvarAcidAdd = 0

        ' glngPassNum was set to 1 just above, so this loop clears column 1 of gvarFeedEKV and
        ' gvarFeedC for ions 0 to 12. Column 0 and ion 13 are not touched here.
        For j As Short = 0 To 12
            gvarFeedEKV(j, glngPassNum) = 0
            gvarFeedC(j, glngPassNum) = 0
            gvarFeedCon(j) = 0
            For k As Short = 0 To 2
                gvarMFFeedCon(j, k) = 0
            Next k
        Next j
        gblnConverge = True
        ' DateString gives the current system date as text, so a fresh session is stamped with
        ' today's date.
        gstrPreparedDate = DateString
        gstrPreparedFor = ""


        ' Recoveries are percentages per pass. The flow calculation two steps below divides by
        ' them.
        gvarRecovery = 15
        gvarRecov(0) = 15
        gvarRecov(1) = 90
        gvarRecov(2) = 95

        gvarPermFlow(0) = 0.2
        gvarPermFlow(1) = 0
        gvarPermFlow(2) = 0

        ' Feed flow is permeate flow divided by recovery percent, times 100. For pass 0 this is
        ' 0.2 / 15 * 100 = 1.333..., and passes 1 and 2 give 0 / 90 * 100 = 0 and 0 / 95 * 100 =
        ' 0. If a recovery were zero, Double division would give infinity or NaN rather than
        ' raising an error.
        gvarFeedGPM(0) = gvarPermFlow(0) / gvarRecov(0) * 100
        gvarFeedGPM(1) = gvarPermFlow(1) / gvarRecov(1) * 100
        gvarFeedGPM(2) = gvarPermFlow(2) / gvarRecov(2) * 100

        gvarComPac(0) = 0.85
        gvarComPac(1) = 0.9
        gvarComPac(2) = 0.98

        gintFeedPress(0) = 0
        gintFeedPress(1) = 0
        gintFeedPress(2) = 0

        ' gvarPStart is cleared at indexes 1 to 3, while the neighbouring per-pass arrays are
        ' cleared at 0 to 2. Index 0 keeps its default of zero.
        gvarPStart(1) = 0
        gvarPStart(2) = 0
        gvarPStart(3) = 0

        gvarPflow2 = 0
        gvarPflow3 = 0
        gvarPStart3 = 0

        gintExitPress(0) = False
        gintExitPress(1) = False
        gintExitPress(2) = False

        gvarPout(0) = 0
        gvarPout(1) = 0
        gvarPout(2) = 0

        gvarSideGPM(0) = 0
        gvarSideGPM(1) = 0
        gvarSideGPM(2) = 0

        gvarSideRatio(0) = 0
        gvarSideRatio(1) = 0
        gvarSideRatio(2) = 0

        gintBooster(0) = False
        gintBooster(1) = False
        gintBooster(2) = False

        gintBackP(0) = False
        gintBackP(1) = False
        gintBackP(2) = False

        gintRecirc(0) = False
        gintRecirc(1) = False
        gintRecirc(2) = False

        gintNumArray(0) = 1
        gintNumArray(1) = 1
        gintNumArray(2) = 1

        ' gvarAreaTot must start at zero here because the stage loop below adds each stage's area
        ' onto it. Without this reset, a second call to GlobalInit would double the totals.
        gvarAreaTot(0) = 0
        gvarAreaTot(1) = 0
        gvarAreaTot(2) = 0

        'Set the number of passes to zero for the for loops
        glngPassNum = 0

        ' glngPassNum is the loop counter, so it walks passes 0 to 2 and holds 3 when the loop
        ' ends, replacing the 0 assigned just before. Each of stages 0 to 5 gets one tube holding
        ' one element with catalog entry 0's properties.
        For glngPassNum = 0 To 2 Step 1
            For i = 0 To 5
                gintTubes(i, glngPassNum) = 1
                gintNumEle(i, glngPassNum) = 1
                gvarMemIndex(i, glngPassNum) = 1
                gvarA(i, glngPassNum) = gvarAx(0)
                gvarB(i, glngPassNum) = gvarBx(0)
                gvarLeak(i, glngPassNum) = gvarLeke(0)
                gvarElArea(i, glngPassNum) = gvarArea(0)
                gstrElSizeArr(i, glngPassNum) = gstrElSize(0)
                gvarDPCoef(i, glngPassNum) = gvarDPC(0)
                gvarDPExp(i, glngPassNum) = gvarDPE(0)
                gstrMEMTYPEARR(i, glngPassNum) = gstrMemType(0)
                gstrMemTypeCode(i, glngPassNum) = gstrMemCode(0)
                'Determine 'total membrane array area for each pass
                gvarAreaTot(glngPassNum) = gvarAreaTot(glngPassNum) + gintTubes(i, glngPassNum) * gintNumEle(i, glngPassNum) * gvarElArea(i, glngPassNum)
                'Set the total number of membranes'
                gintElTot(i, glngPassNum) = gintTubes(i, glngPassNum) * gintNumEle(i, glngPassNum)
                ' By this point each stage has added 1 * 1 * 23.4 to its pass's gvarAreaTot, so
                ' after stages 0 to 5 each pass totals 6 * 23.4 = 140.4. gintElTot per stage is 1
                ' * 1 = 1. Boost and recirculation values start at zero.
                gvarBoost(i, glngPassNum) = 0
                gvarCircGPM(i, glngPassNum) = 0
                gvarCircRat(i, glngPassNum) = 0
                gintCircFrom(i, glngPassNum) = 0
            Next i
        Next glngPassNum

        ' gvarBicFeed and gvarCaFeed start at a small nonzero 0.001 rather than zero. The TDS sum
        ' matches the 2000 default set above.
        gvarBicFeed = 0.001
        gvarCaFeed = 0.001
        gvarTDSSum = 2000

        ' RosaMain.ScaleChangeTemp is called only after the feed, pass and stage defaults above
        ' are in place. The scale flags are reset after it returns.
        Call RosaMain.ScaleChangeTemp()

        gintScaleCalcOk = False
        gintScaleUseHCl = False
        gintScaleCalcPerformed = False

        gintSoftwater = False

        glngNumberOfPasses = 1

        ' Exit Sub keeps normal completion from falling into the error handler.
        Exit Sub

' Err is passed to RosaMain.EH.LogError with this routine's label. The sub then ends without
' retrying or rethrowing, so initialization is left partial.
m_ErrorHandler:

        RosaMain.EH.LogError(Err, "modShellFor:GlobalInit")

    End Sub

    ''' <summary>
    ''' f is passed ByRef but never changed. The result is made Len(f) wide: shorter Format output
    ''' is left-padded with spaces, and longer output is cut to its rightmost Len(f) characters.
    ''' </summary>
    Public Function fmt(ByVal a As Object, ByRef f As String) As String
        '" " and "." should be in the format statement"
        Dim tempstr As String
        ' e is the pattern length minus the formatted length. A positive value means padding; a
        ' negative value means truncation.
        Dim e As Short

        tempstr = Format(a, f)
        'delete rightmost period if its there
        If Right(tempstr, 1) = "." Then
            ' A trailing period is replaced by a space rather than removed, so the text keeps its
            ' length. Digits then stay aligned with values that show a decimal point; for example,
            ' "12." becomes "12 ".
            tempstr = Left(tempstr, Len(tempstr) - 1) & " "
        End If
        e = Len(f) - Len(tempstr)
        ' Example: f = "##0.00" has 6 characters. If Format returns "3.14" (4 characters), e = 2
        ' and the result is "  3.14", right-aligned in a 6-wide column.
        If e > 0 Then
            tempstr = Space(e) & (tempstr)
        Else
            ' When the output is longer than f, Right keeps Len(tempstr) + e characters, which
            ' equals Len(f). With a 4-character f and output "12345.6" (7 characters), e = -3 and
            ' the result is "45.6".
            If e < 0 Then
                '   should never happen
                tempstr = Right(tempstr, Len(tempstr) + e)
            End If
        End If

        fmt = tempstr

    End Function

    ''' <summary>
    ''' f is a file number the caller has already opened in a mode FileGet accepts. Reading starts
    ''' at the file's current position and leaves it just past the string.
    ''' </summary>
    Public Function GetString(ByVal f As Short) As String

        Dim vchars() As Byte
        Dim vString1 As String
        Dim vLen As Short
        Dim X As Short
        ' FileGet into a Short reads a 2-byte length prefix, which gives the number of characters
        ' that follow.
        FileGet(f, vLen)
        ' A zero length returns an empty string after consuming only the prefix.
        If vLen = 0 Then

            Return ""

        Else
            ' Space(vLen) preallocates a string of the right length so Mid can overwrite it one
            ' character at a time.
            vString1 = Space(vLen)
            ' ReDim vchars(vLen) gives indexes 0 to vLen. Index 0 is unused so that X can run from
            ' 1 to vLen, matching the 1-based positions Mid expects.
            ReDim vchars(vLen)
            For X = 1 To vLen
                FileGet(f, vchars(X))
                ' Each stored byte is XORed with &HF0 and then mapped by Chr to the character at
                ' position X. For example, stored &H91 XOR &HF0 gives &H61. XOR with the same mask
                ' is its own inverse, so one operation both masks and unmasks.
                vchars(X) = vchars(X) Xor &HF0S
                Mid(vString1, X, 1) = Chr(vchars(X))
            Next X
        End If
        Return vString1

    End Function

End Module
