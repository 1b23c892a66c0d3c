' Fills the ion concentration grid for the current case's feed water and keeps the cation/anion
' balance labels and adjust buttons in step with it. It also loads registry settings, the unit
' list, grid styling and the closing and new-project menu handlers. LoadIonConc2Grid drives the
' grid: it picks a source water, builds rows, binds the table and sets the feed TDS text. It then
' calls DisplayConcSum, has LoadCalIonConc2Grid rebuild the rows with calculated values and lets
' LoadTotalIons fill the total column before ChkScaling decides scaling. These steps share the
' form-level table IonT, the arrays mstrppMCaCO3 and mstrEqConc, and the current case and feed
' held in cState, so IonT and the arrays must exist before the helpers run. Most routines log
' errors through EH under a tag naming the routine instead of raising them.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid


Partial Public Class frmNewMain
  Inherits Form

#Region "Ion Concentration Grid"
  '******************************************************************************
  'Procedure:      LoadIonConc2Grid
  '
  'Description:    This method loads the project water feed's impurities 
  '                into the grid for feed concentrations. It also loads the  
  '                calculated IonConcentration grid for seeing db values.
  '
  'Inputs:         o : Water object
  '
  'Returns:        none
  '*****************************************************************************
  Private Sub LoadIonConc2Grid(ByRef o As cWater)

    ' Only data-entered impurities become rows. The rows added in this method carry a zero
    ' concentration and an empty ppm CaCO3 text; LoadCalIonConc2Grid then clears and rebuilds them
    ' from the same water with calculated values.
    Dim sIonName As String
    Dim fCharge As Single, fDBValue As Single
    Dim fMEGL As Single, fCAfactor As Single, fMilliequivalentWeight As Single

    Dim strFactor As String, strppmCaCO3 As String, strEqConc As String

    Dim iPISize As Short, nDensity As Short
    Dim iOPSize As Short
    Dim iNumberDataEntry As Short, iNumberDataCalculated As Short
    Dim iArraySize As Short
    Dim incCtr As Short
    Dim oW As cWater
    Dim dblARowTC As Single
    Dim dblTotalConc As Double
    Dim sMessage As String
    Dim res As String

    sMessage = ""
    strppmCaCO3 = ""
    res = ""
    On Error GoTo DefaultHandler

    'When the user clicks on next from the water data form, there is no feed water 
    'in WaterFeed. It is in frmWater.

    iPISize = o.Impurities.Count
    For incCtr = 1 To iPISize
      If o.Impurities(incCtr).Component.DataEntry = ComponentType.DataEntered Then
        iNumberDataEntry += 1
      End If
    Next

    ' WaterFed's impurity count is taken as well as o's because the arrays below are indexed by
    ' impurity position in whichever water LoadCalIonConc2Grid later walks.
    iOPSize = oProject(cState.nCurrentCase).WaterFed.Impurities.Count
    For incCtr = 1 To iOPSize
      If oProject(cState.nCurrentCase).WaterFed.Impurities(incCtr).Component.DataEntry = ComponentType.DataEntered Then
        iNumberDataCalculated += 1
      End If
    Next

    ' The arrays are sized from the larger of the two impurity counts; index 0 is never filled
    ' because impurity positions start at 1.
    iArraySize = IIf(iOPSize < iPISize, iPISize, iOPSize)

    nDensity = 13
    ' Both arrays are reallocated on every load, dropping earlier strings; with counts 12 and 15,
    ' for example, they run from 0 to 15.
    ReDim mstrppMCaCO3(0 To iArraySize)
    ReDim mstrEqConc(0 To iArraySize)

    ' A fresh ion table is created on every call, and LoadCalIonConc2Grid and LoadTotalIons both
    ' write into this instance, so it has to exist before they run; its locale follows the current
    ' culture.
    IonT = New clsIonTable

    IonT.IonTable.Locale = Globalization.CultureInfo.CurrentCulture

    ' o is used when it has any impurities, otherwise the case's WaterFed; oW is passed on to
    ' LoadCalIonConc2Grid so both row passes walk the same water.
    If o.Impurities.Count > 0 Then
      oW = o
    Else
      oW = oProject(cState.nCurrentCase).WaterFed
    End If

    For incCtr = 1 To oW.Impurities.Count
      If oW.Impurities(incCtr).Component.DataEntry = ComponentType.DataEntered Then
        ' Boron is stored as H3BO3 but labelled as boron; under zh-CN every other name is replaced
        ' by the resource string keyed by the short name, which overrides the ammonium rename.
        If Trim(oW.Impurities(incCtr).Component.Short_Name) = "H3BO3" Then
          sIonName = "Boron(B)"
        Else
          sIonName = oW.Impurities(incCtr).Component.C_Name
          'change name to show actual ion
          If sIonName.EndsWith("NH4)") Then
            sIonName = "Ammonium (NH4+ + NH3)"
          End If
          If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sIonName = rm.GetString(oW.Impurities(incCtr).Component.Short_Name)
          End If
        End If

        fCharge = oW.Impurities(incCtr).Component.Charge

        'Get the unit index for concentration values. All values are displayed in
        'the sulte's internal units(mg/l) an are converted to the appropriate unit
        'on readout
        fDBValue = oW.Impurities(incCtr).Concentration.Unit

        'Display molecular weight 
        fMilliequivalentWeight = oW.Impurities(incCtr).Component.WM.Value

        'Display equivalent weight 
        If oW.Impurities(incCtr).Component.Charge <> 0 Then
          ' Equivalent weight is molecular weight over absolute charge, e.g. 40.08 with charge 2
          ' gives 20.04, shown as "20.04"; a neutral species gets -1 and so shows "N/A".
          fMEGL = oW.Impurities(incCtr).Component.WM.Value /
            Math.Abs(oW.Impurities(incCtr).Component.Charge)
        Else
          fMEGL = -1
        End If

        If fMEGL > 0 Then
          strEqConc = Format(fMEGL, "#0.0###")
        Else
          strEqConc = "N/A"
        End If

        fCAfactor = oW.Impurities(incCtr).Ion_Strength_Factor

        'Initialize for reading concentration factors in Ion Concentration grid
        If oW.Impurities(incCtr).CACO3_Factor <> 0 Then
          ' A zero CaCO3 factor leaves an empty cell rather than showing 0.00.
          strFactor = Format(oW.Impurities(incCtr).CACO3_Factor, "#0.00")
        Else
          strFactor = ""
        End If

        dblARowTC = oW.Impurities(incCtr).Balance_Conc.Value

        ' The concentration argument is 0 here and the ppm CaCO3 text stays empty, since
        ' strppmCaCO3 and sMessage keep their initial empty values in this loop.
        IonT.AddRow(oW.Impurities(incCtr).Component.ID, sIonName.Trim, fCharge, 0, sMessage,
                    fDBValue, strppmCaCO3, strFactor, fMilliequivalentWeight, strEqConc,
                    fCAfactor, dblARowTC, res)
      End If
    Next incCtr

    ' The grid is bound before LoadCalIonConc2Grid clears and refills the same DataTable, so the
    ' refilled rows appear without rebinding.
    TDBGridIons.DataSource = IonT.IonTable

    ' With EnterIons set, the mixture is recalculated and the TDS text comes from FeedsTDSSum;
    ' otherwise it comes from WaterFed's TDS. ChkScaling later parses this text, so it has to be
    ' set before the scaling check.
    If oProject(cState.nCurrentCase).EnterIons Then
      oProject(cState.nCurrentCase).CalWaterMixture("frmMain:LoadIonConc2Grid")
      txtFeedTDS.Text = RosaMain.getFormatedNum(FeedsTDSSum())
    Else
      txtFeedTDS.Text = RosaMain.getFormatedNum(oProject(cState.nCurrentCase).WaterFed.TDS.Value)
    End If

    ' DisplayConcSum reads the current feed in WaterFeeds, not oW.
    DisplayConcSum()

    'Load the Ion grid
    LoadCalIonConc2Grid(oW, "LoadIonConc2Grid")

    'Get sum of concentrations(mg/l) for column header.
    dblTotalConc = LoadTotalIons()

    ' Captions are set only for en-US and zh-CN; other cultures get no caption change here.
    If Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
      TDBGridIons.Columns("COL_MAT_NAME").Caption = "Ions"
      TDBGridIons.Columns("COL_MAT_CONC").Caption = "mg/l"
      TDBGridIons.Columns("COL_MAT_PPM_CACO3").Caption = "ppm CaCO3"
      TDBGridIons.Columns("COL_MAT_CONC_MEGL").Caption = "meq/l"
      TDBGridIons.Columns("COL_TOTAL_CONC").Caption = "Total Conc.(mg/l)"
    End If

    If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
      ' Without a resource manager, English text is used for the two headers that would otherwise
      ' be localized.
      If Not (rm Is Nothing) Then
        TDBGridIons.Columns("COL_MAT_NAME").Caption = rm.GetString("Ions")
        TDBGridIons.Columns("COL_TOTAL_CONC").Caption = rm.GetString("TotalConc")
      Else
        TDBGridIons.Columns("COL_MAT_NAME").Caption = "Ions"
        TDBGridIons.Columns("COL_TOTAL_CONC").Caption = "Total Conc.(mg/l)"
      End If
      TDBGridIons.Columns("COL_MAT_CONC").Caption = "mg/l"
      TDBGridIons.Columns("COL_MAT_PPM_CACO3").Caption = "ppm CaCO3"
      TDBGridIons.Columns("COL_MAT_CONC_MEGL").Caption = "meq/l"
    End If

    ' The two concentration columns each take a fixed share of the grid width, about 61 at a width
    ' of 450; the other visible columns size to their content.
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_NAME").AutoSize()
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_CONC").Width = 0.1363 * TDBGridIons.Width
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_CONC_MEGL").Width = 0.1363 * TDBGridIons.Width

    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_PPM_CACO3").AutoSize()
    TDBGridIons.Splits(0).DisplayColumns("COL_TOTAL_CONC").AutoSize()
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_CONC").Style.HorizontalAlignment = AlignHorzEnum.Far
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_CONC_MEGL").Style.HorizontalAlignment = AlignHorzEnum.Far

    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_PPM_CACO3").Style.HorizontalAlignment = AlignHorzEnum.Far
    TDBGridIons.Splits(0).DisplayColumns("COL_TOTAL_CONC").Style.HorizontalAlignment = AlignHorzEnum.Far

    ' These helper columns stay in the table for the other routines but are hidden from view.
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_ID").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_CHARGE").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_WM").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_BALANCED_CONC").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_CA_FACTOR").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_CONC_UNIT").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_EQWM").Visible = False
    TDBGridIons.Splits(0).DisplayColumns("COL_MAT_ION_STRENGTH").Visible = False
    ' A zero total, as when no ion has a concentration, turns scaling off and calls Ctls4EnterIons
    ' with False; otherwise ChkScaling decides from HCO3/CO3 and the TDS text.
    If dblTotalConc = 0 Then
      mblnEnableScaling = False
      Ctls4EnterIons(False, "LoadIonConc2Grid")
    Else
      mblnEnableScaling = ChkScaling()
    End If

    Exit Sub
DefaultHandler:
    ' Any error ends the load after logging, so later steps such as the captions and the scaling
    ' flag are not reached.
    EH.LogError(Err, "frmMain:LoadIonConc2Grid")
  End Sub

  ''' <summary>
  ''' Sums the concentration of every WaterFed impurity, data-entered or not, and writes each
  ''' data-entered one's formatted value into the Total Conc. column. Errors are passed over line by
  ''' line, so a missing row leaves that cell unset while the sum continues.
  ''' </summary>
  Private Function LoadTotalIons() As Double

    Dim strConc As String
    Dim incCtr As Short
    Dim iRow As Short
    Dim dblConc As Double, dblTotalConc As Double

    'Display the sum of the feed concentrations for
    'display in the grid header
    On Error Resume Next
    For incCtr = 1 To oProject(cState.nCurrentCase).WaterFed.Impurities.Count

      dblTotalConc += oProject(cState.nCurrentCase).WaterFed.Impurities(incCtr).Concentration.Value
      dblConc = oProject(cState.nCurrentCase).WaterFed.Impurities(incCtr).Concentration.Value

      ' Boron shows n.a. in the total column, but its value still counts in the sum.
      If oProject(cState.nCurrentCase).WaterFed.Impurities(incCtr).Component.Short_Name = "H3BO3" Then
        strConc = "n.a."
      Else
        ' Values from 0.001 to 0.1 go to getFormatedNum, and all others get two decimals: 5 gives
        ' "5.00", 0.0005 gives "0.00", and 0.05 goes to getFormatedNum.
        If dblConc = 0 Or dblConc > 0.1 Or dblConc < 0.001 Then
          strConc = Format(dblConc, "#0.00")
        Else
          strConc = RosaMain.getFormatedNum(dblConc)
        End If
      End If

      ' Rows are matched to data-entered impurities in order, row 0 being the first of them.
      If oProject(cState.nCurrentCase).WaterFed.Impurities(incCtr).Component.DataEntry = ComponentType.DataEntered Then
        IonT.IonTable.Rows(iRow).Item("COL_TOTAL_CONC") = strConc
        iRow += 1
      End If
    Next

    ' LoadIonConc2Grid uses this sum to decide whether scaling stays enabled.
    Return dblTotalConc

DefaultHandler:
    EH.LogError(Err, "frmMain:LoadTotalIons")
  End Function

  ''' <summary>
  ''' Returns True only when the HCO3 plus CO3 concentration over all feeds of the case is positive
  ''' and txtFeedTDS parses to a positive number; the TDS text has to be set by LoadIonConc2Grid
  ''' first.
  ''' </summary>
  Private Function ChkScaling() As Boolean

    Dim totHco3 As Double
    Dim iSoluteIndex As Short
    Dim i, imax As Short

    On Error GoTo DefaultHandler
    imax = oProject(cState.nCurrentCase).WaterFeeds.Count
    For i = 1 To imax
      ' The solute position is looked up separately in each feed rather than reused across feeds.
      iSoluteIndex = oProject(cState.nCurrentCase).WaterFeeds.Item(i).fdSoluteIndex("HCO3")
      totHco3 += oProject(cState.nCurrentCase).WaterFeeds.Item(i).Impurities(iSoluteIndex).Concentration.Value
      iSoluteIndex = oProject(cState.nCurrentCase).WaterFeeds.Item(i).fdSoluteIndex("CO3")
      totHco3 += oProject(cState.nCurrentCase).WaterFeeds.Item(i).Impurities(iSoluteIndex).Concentration.Value
    Next i

    'The TDS should be > 0 and the HCO3 > 0 in order to continue.
    'ChkScaling is also able to display the Guide to Scaling graph with ppm CaCO3 scaling unit
    'after Reset All button was clicked.
    If totHco3 > 0 And IsNumeric(txtFeedTDS.Text) Then
      ' The numeric check guards this conversion, so text such as "N/A" yields False; a TDS of
      ' exactly 0 also yields False.
      If CDbl(txtFeedTDS.Text) > 0 Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

DefaultHandler:
    ' After logging, the function returns False, the default Boolean value.
    EH.LogError(Err, "frmMain:ChkScaling")
  End Function

  ''' <summary>
  ''' Rebuilds IonT from o's data-entered impurities with calculated mg/l, ppm CaCO3 and meq/l
  ''' strings. It stores the ppm and meq/l strings by impurity position in mstrppMCaCO3 and
  ''' mstrEqConc, which LoadIonConc2Grid must already have sized to at least o's impurity count.
  ''' </summary>
  Private Sub LoadCalIonConc2Grid(ByRef o As cWater, ByVal sFrom As String)

    'This sub loads the calculated water mixture's impurities 
    Dim sFeedName As String
    Dim fCharge As Single
    Dim fConc As Single, fEqConc As Single, fppmCaCO3 As Single, fCAFactor As Single, fBalanceConc As Single
    Dim fMEGL As Single, fMEDensity As Single
    Dim strFactor As String, strDivFactor As String, strMgL As String, strppmCaCO3 As String, strEqConc As String
    Dim incCtr As Short, iSize As Short
    Dim sIon2H3BO3 As Short

    On Error GoTo DefaultHandler

    'Clear the ion grid
    IonT.IonTable.Clear()

    iSize = o.Impurities.Count
    For incCtr = 1 To iSize

      If o.Impurities(incCtr).Component.DataEntry = ComponentType.DataEntered Then
        'Get the concentration _ already in the current unit, created Oct. 8, 2007)
        'This amount will be in the current concentration unit.
        fConc = o.Impurities(incCtr).Concentration.Value
        ' For boron, the H3BO3 and H2BO3 concentrations are each scaled by the same factor and
        ' summed, but only when an H2BO3 position above 0 is found.
        If o.Impurities(incCtr).Component.Short_Name = "H3BO3" Then
          sIon2H3BO3 = o.fdSoluteIndex("H2BO3")
          If sIon2H3BO3 > 0 Then
            fConc = CSng(fConc * 0.17483422286915737 + o.Impurities(sIon2H3BO3).Concentration.Value * 0.17483422286915737)
          End If
        End If

        ' meq/l is mg/l divided by molecular weight, times absolute charge; ppm CaCO3 is mg/l
        ' times 50 times the charge, divided by molecular weight. For example, 40.08 mg/l at
        ' weight 40.08 and charge 2 gives 2 meq/l and 100 ppm CaCO3.
        If o.Impurities(incCtr).Component.Charge <> 0 Then
          'derive equivalent concentration
          fMEDensity = fConc / o.Impurities(incCtr).Component.WM.Value * Math.Abs(o.Impurities(incCtr).Component.Charge)
          fppmCaCO3 = fConc * ((50 * Math.Abs(o.Impurities(incCtr).Component.Charge)) / o.Impurities(incCtr).Component.WM.Value)

          ' Only a result of exactly 1 meq/l takes the rounding branch, which rounds ppm CaCO3 to
          ' a whole number and mg/l to one decimal before printing all three with three decimals.
          If fMEDensity <> 1 Then
            strMgL = fConc.ToString("0.000")
            strppmCaCO3 = fppmCaCO3.ToString("0.000")
            strDivFactor = fMEDensity.ToString("0.000")
          Else
            fppmCaCO3 = Math.Round(fppmCaCO3, 0)
            fConc = Math.Round(fConc, 1)
            strMgL = fConc.ToString("0.000")
            strppmCaCO3 = fppmCaCO3.ToString("0.000")
            strDivFactor = fMEDensity.ToString("0.000")
          End If
        Else
          'Speical cases like H3BO3 
          strMgL = fConc.ToString("0.000")
          strppmCaCO3 = "n.a."
          strDivFactor = "n.a."
        End If

        'Save the concentrations in mstr... for use in TDBGridCalcIons.lstr,
        mstrppMCaCO3(incCtr) = strppmCaCO3
        ' The arrays are indexed by impurity position, not by row, so positions of impurities that
        ' are not data-entered stay Nothing after the ReDim.
        mstrEqConc(incCtr) = strDivFactor

        sFeedName = Trim(o.Impurities(incCtr).Component.C_Name)
        'change name to show actual ion
        If sFeedName.EndsWith("NH4)") Then
          sFeedName = "Ammonium (NH4+ + NH3)"
        End If
        ' This boron rename matches the exact text "Boron (H3BO3)", whereas LoadIonConc2Grid tests
        ' the short name.
        If sFeedName = "Boron (H3BO3)" Then
          sFeedName = "Boron (B)"
        End If
        If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
          sFeedName = rm.GetString(o.Impurities(incCtr).Component.Short_Name)
        End If

        ' The row's numeric concentration is parsed back from the three-decimal string, so it is
        ' rounded to 0.001 under the current culture.
        IonT.AddRow(o.Impurities(incCtr).Component.ID, sFeedName, fCharge, CSng(strMgL), strppmCaCO3,
                    fEqConc, strDivFactor, strFactor, fMEGL, strEqConc, fCAFactor,
                    fBalanceConc, strMgL)


      End If

    Next incCtr

    Exit Sub
DefaultHandler:
    EH.LogError(Err, "frmMain:LoadCalIonConc2Grid")
  End Sub

  ''' <summary>
  ''' Shows the cation and anion totals of the current feed and their difference, then sets the
  ''' adjust buttons. The Na/Cl and Ca/SO4 buttons offer an ion of the kind in short supply, and the
  ''' other three need both totals above 0.001.
  ''' </summary>
  Private Sub DisplayConcSum()

    'Display sum of cations and anions and their balance, enable/disable

    Dim dblCations As Double
    Dim dblAnions As Double

    On Error GoTo DefaultHandler

    ' A feed index of 0 is changed to 1 in shared state, so later code also sees feed 1.
    If cState.nCurrentFeed = 0 Then
      'If a feed has not been added when loading the IonGrid then
      cState.nCurrentFeed = 1
    End If
    dblCations = oProject(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).TotalCations
    dblAnions = oProject(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).TotalAnions

    lblCationsVal.Text = Format(dblCations, "0.00")
    lblAnionsVal.Text = Format(dblAnions, "0.00")
    lblBalanceVal.Text = Format(dblCations - dblAnions, "0.00")

    ' The difference is rounded to four decimals, so 5.00002 against 5.00001 counts as balanced.
    ' In that case the buttons are disabled only when nColorScheme is nonzero.
    If Math.Round(dblCations - dblAnions, 4) = 0 Then
      If cState.nColorScheme <> 0 Then
        btnAdjNaOrCl.Enabled = False
        btnAdjCaOrSO4.Enabled = False
        btnAdjCations.Enabled = False
        btnAdjAnions.Enabled = False
        btnAdjBoth.Enabled = False
      End If

    Else
      If Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
        ' More cations means anions are short, so the buttons offer chloride and sulfate; equal
        ' totals never reach this branch.
        If dblCations > dblAnions Then
          btnAdjNaOrCl.Text = "Add Chloride"
          btnAdjCaOrSO4.Text = "Add Sulfate"
        Else
          btnAdjNaOrCl.Text = "Add Sodium"
          btnAdjCaOrSO4.Text = "Add Calcium"
        End If
      End If
      If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
        If dblCations > dblAnions Then
          btnAdjNaOrCl.Text = rm.GetString("AddChloride")
          btnAdjCaOrSO4.Text = rm.GetString("AddSulfate")
        Else
          btnAdjNaOrCl.Text = rm.GetString("AddSodium")
          btnAdjCaOrSO4.Text = rm.GetString("AddCalcium")
        End If
      End If
      btnAdjNaOrCl.Enabled = True
      btnAdjCaOrSO4.Enabled = True
      ' When either total is at or below 0.001 and nColorScheme is 0, these three buttons keep
      ' their current state.
      If dblCations > 0.001 And dblAnions > 0.001 Then
        btnAdjCations.Enabled = True
        btnAdjAnions.Enabled = True
        btnAdjBoth.Enabled = True
      ElseIf cState.nColorScheme <> 0 Then
        btnAdjCations.Enabled = False
        btnAdjAnions.Enabled = False
        btnAdjBoth.Enabled = False
      End If

    End If

    Exit Sub
DefaultHandler:
    EH.LogError(Err, "frmMain:DisplayConcSum")
  End Sub

  ''' <summary>
  ''' Walks every feed of the case. A zero feeding fraction is written back as 1 before it is used,
  ''' so that feed keeps a fraction of 1 afterwards.
  ''' </summary>
  Private Function FeedsTDSSum() As Double

    'Total all the feed's TDS to be used in developing a weighted TDS
    'Figure ampount used for scaling.
    'Added requirement for weighted TDS W/ multiple feeds
    Dim dblFeedTDS As Double
    Dim incCtr As Short
    On Error GoTo DefaultHandler
    For incCtr = 1 To oProject(cState.nCurrentCase).WaterFeeds.Count
      If oProject(cState.nCurrentCase).WaterFeeds.Item(incCtr).Feeding_Fraction = 0 Then
        oProject(cState.nCurrentCase).WaterFeeds.Item(incCtr).Feeding_Fraction = 1
      End If
      oProject(cState.nCurrentCase).WaterFeeds.Item(incCtr).TDS.Value = 0
      dblFeedTDS += (oProject(cState.nCurrentCase).WaterFeeds.Item(incCtr).TDS.Value *
        oProject(cState.nCurrentCase).WaterFeeds.Item(incCtr).Feeding_Fraction)
    Next

    Return dblFeedTDS

DefaultHandler:
    EH.LogError(Err, "frmMain:FeedsTDSSum")

  End Function

  ''' <summary>
  ''' Copies temperatures into the display with one decimal: the feed box from the current feed, the
  ''' operating, scaling and system fields from the shared cState temperature, and the four unit
  ''' labels from cState.sTemperatureUnit.
  ''' </summary>
  Private Sub UpdateTemperatures(ByVal sFrom As String)

    'data entry requirement change, 3/21/2014
    txtFeedTemp.Text = oProject(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Temperature.Value.ToString("0.0")
    txtOpTemp.Text = cState.dTemperature.ToString("0.0")
    txtScalingTemp.Text = cState.dTemperature.ToString("0.0")
    lblSystemTemp.Text = cState.dTemperature.ToString("0.0")
    'Display units on ion grid
    lblFeedTempUnit.Text = cState.sTemperatureUnit
    lblScalingTempUnit.Text = cState.sTemperatureUnit
    lblOpTempUnit.Text = cState.sTemperatureUnit
    lblSysTempUnit.Text = cState.sTemperatureUnit
  End Sub
#End Region

#Region "Settings"
  '********************************************************************************
  'Procedure:      GetRegistryInfo
  '
  'Description:    This procedure gets data from the registry and initializes
  '                default variables with that data
  '
  'Inputs:         void
  '               
  'Returns:        void
  '*********************************************************************************
  Private Sub GetRegistryInfo()
    ' purpose: get user info,units settings, default dir and rosa dir from registry 
    On Error GoTo DefaultHandler

    'Get the registry information for the user
    clsAppRegistry.GetUserValues(sName, sCompany, sDir, sUnitsID, sBalChem, sTemp, sReportLanguage)

    'Display user name, company and default directory
    txtName.Text = sName
    txtCompany.Text = sCompany
    ' The registry holds a 1-based units ID while the combo is 0-based, so "3" selects index 2 and
    ' sets nUnitIndex to 3; a non-numeric value leaves both unchanged.
    If IsNumeric(sUnitsID) Then
      cboUnits.SelectedIndex = CInt(sUnitsID) - 1
      cState.nUnitIndex = CInt(sUnitsID)
    End If

    cboBalChem.Text = sBalChem

    lblDefaultDir.Text = cState.sDefaultFolder

    ' Only the first character is tested. "C" selects Celsius with combo index 0 and unit index 1,
    ' and anything else selects Fahrenheit with index 1 and unit index 2. An empty value raises an
    ' error that jumps to the handler and skips the folder flag check below.
    If sTemp(0) = "C" Then
      cboTempUnit.SelectedIndex = 0
      lblFeedTempUnit.Text = "°C"
      lblOpTempUnit.Text = "°C"
      lblScalingTempUnit.Text = "°C"
      lblSysTempUnit.Text = "°C"
      cState.nTemperatureUnitIndex = 1
      cState.sTemperatureUnit = "°C"
    Else
      cboTempUnit.SelectedIndex = 1
      lblFeedTempUnit.Text = "°F"
      lblOpTempUnit.Text = "°F"
      lblScalingTempUnit.Text = "°F"
      lblSysTempUnit.Text = "°F"
      cState.nTemperatureUnitIndex = 2
      cState.sTemperatureUnit = "°F"
    End If

    'make sure the flags are set for backward compatibility in case the registry settings are from an older version
    If Not cState.bSaveOutputFilesInSameAsInputFileFolder And Not cState.bSaveOutputFilesInSpecifiedFolder Then
      ' When neither of the other two output-folder options is set, the default-folder option is
      ' switched on so that at least one of the three is set.
      cState.bSaveOutputFilesInDefaultFolder = True
    End If

    Exit Sub
DefaultHandler:
    EH.LogError(Err, "frmMain:GetRegistryInfo")
  End Sub

#End Region

#Region "FlowSheet"

  ''' <summary>
  ''' Reads the /URLS/Software node of urls.xml in the startup folder and returns its text. A
  ''' missing file gives an empty string; a missing node raises an error that is logged, after which
  ''' the function returns Nothing.
  ''' </summary>
  Private Function GetDownloadURL() As String


    Dim strPath As String = Application.StartupPath & "\urls.xml"
    Dim xmlDoc As New System.Xml.XmlDocument
    Dim sNode As Xml.XmlNode
    Dim sURL As String

    sURL = ""

    On Error GoTo DefaultHandler

    If System.IO.File.Exists(strPath) Then
      ' With no resolver, the document loads without fetching external DTDs or entities.
      xmlDoc.XmlResolver = Nothing
      xmlDoc.Load(strPath)
      'read the software download url from the urls.xml file
      sNode = xmlDoc.SelectSingleNode("/URLS/Software")
      sURL = sNode.InnerText
    End If

    Return sURL

DefaultHandler:
    EH.LogError(Err, "frmMain.GetDownloadURL")
  End Function
#End Region

  ''' <summary>
  ''' Rebinds cboUnits to a list of items whose Text and Value come from goUnitSets. The data source
  ''' is detached first because the Items collection cannot be cleared while it is bound. Only en-US
  ''' and zh-CN add items, so the list is empty under any other culture.
  ''' </summary>
  Private Sub LoadUnits()
    Dim iUnitCtr As Integer, strID As String, strName As String
    Dim AL As New System.Collections.ArrayList

    On Error GoTo DefaultHandler
    cboUnits.DataSource = Nothing
    cboUnits.Items.Clear()

    'Load units combo box with units from XML registry file
    For iUnitCtr = 1 To goUnitSets.Count
      If Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
        AL.Add(New clsListItem(goUnitSets.Item(iUnitCtr).RName, goUnitSets.Item(iUnitCtr).ID))
      End If

      If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then

        ' zh-CN names come from resource keys formed from "uid" plus the set ID, so ID 2 gives
        ' "uid2".
        strID = "uid" & goUnitSets.Item(iUnitCtr).ID
        strName = rm.GetString(strID)

        AL.Add(New clsListItem(strName, goUnitSets.Item(iUnitCtr).ID))
      End If
    Next iUnitCtr

    cboUnits.DataSource = AL
    cboUnits.DisplayMember = "Text"
    cboUnits.ValueMember = "Value"

    Exit Sub
DefaultHandler:
    EH.LogError(Err, "frmMain:Units")
  End Sub
#Region "Grid Settings"

  'load Ion grid with Font 9
  Private Sub IonGridSettings()
    ' Registers a 9-point cell style, hides blank rows beyond the data and stretches the last
    ' column. Height and row height scale with the tab control: a height of 500 gives 334 and a
    ' row height of 19, while the width ends at 450. Column 1 is locked against editing.
    Dim objStyle As New C1.Win.C1TrueDBGrid.Style
    Dim font As New Font("Microsoft Sans Serif", 9)
    objStyle.Font = font
    TDBGridIons.AddCellStyle(15, objStyle)
    TDBGridIons.EmptyRows = False
    TDBGridIons.ExtendRightColumn = True

    TDBGridIons.Height = CInt(0.668 * TabControl1.Height)   '(3.36/5.03)*Me.Height
    TDBGridIons.Width = CInt(0.604 * TabControl1.Width)
    TDBGridIons.Width = 450
    TDBGridIons.RowHeight = CInt(0.0389 * TabControl1.Height) '0.195/5.03
    TDBGridIons.Splits(0).DisplayColumns(1).Locked = True
    TDBGridIons.Update()
  End Sub

  Private Sub ScalingGridSettings()

    ' Uses the same style and row-height rule as the ion grid, with the first column fixed at a
    ' width of 150.
    Dim objStyle As New C1.Win.C1TrueDBGrid.Style
    Dim font As New Font("Microsoft Sans Serif", 9)
    objStyle.Font = font
    TDBGridScaling.AddCellStyle(15, objStyle)
    TDBGridScaling.EmptyRows = False
    TDBGridScaling.ExtendRightColumn = True

    TDBGridScaling.RowHeight = CInt(0.0389 * TabControl1.Height)
    TDBGridScaling.Splits(0).DisplayColumns(0).Width = 150
    TDBGridScaling.Update()
  End Sub

#End Region

#Region "Menus"
#Region "File Menu"

  ''' <summary>
  ''' Asks to save only when cState.bHasChanged; otherwise response keeps its default of None, so
  ''' nothing is cancelled or saved. Yes saves before the project is released, and Cancel keeps the
  ''' form open. The log file gets a closing trailer and is closed only when the form actually
  ''' closes and the session is not read-only.
  ''' </summary>
  Private Sub frmNewMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Dim response As DialogResult
    Dim msg As String
    Dim title As String


    On Error GoTo DefaultHandler

    'Prompt to save project if there are modifications
    If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
      msg = rm.GetString("SaveCurrentProject")
      title = rm.GetString("ROSAProjectMgr")
    Else
      msg = "Do you wish to save your current project?"
      title = "ROSA Project Manager"
    End If

    If cState.bHasChanged Then response = MessageBox.Show(msg, title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

    If response = DialogResult.Cancel Then e.Cancel = True
    If response = DialogResult.Yes Then mnuSaveProject_Click("", New System.EventArgs)

    If Not e.Cancel Then oProject = Nothing

    'Close the log file
    If Not cState.bReadOnly And Not e.Cancel Then
      PrintLine(LogFile, "------------------------------")
      PrintLine(LogFile, Now)
      PrintLine(LogFile, "Closing log file.")
      FileClose(LogFile)
    End If

    Exit Sub
DefaultHandler:
    ' Errors here are shown in a message box rather than logged through EH, and e.Cancel keeps
    ' whatever value it had before the error.
    MessageBox.Show(Err.Description, "Main Form Closing", MessageBoxButtons.OK, MessageBoxIcon.Error)

  End Sub


  Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Any answer other than OK leaves the current project untouched; OK calls ResetProject.
  ''' </summary>
  Private Sub mnuNewProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewProject.Click
    Dim sMessage, stitle As String, sRet As System.Windows.Forms.DialogResult
    sMessage = "This action will create a new default project. Continue?"
    stitle = "ROSA Project Manager"

    If Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
      sMessage = rm.GetString("NewProject")
      stitle = rm.GetString("ROSAProjectMgr")

    End If

    sRet = MessageBox.Show(sMessage, stitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
    If sRet <> System.Windows.Forms.DialogResult.OK Then Exit Sub
    ResetProject()

  End Sub

#End Region

#End Region

End Class
