' Sets up a new project and fills the main form's feed-water and scaling displays. NewProject
' builds the project and seeds case 1 with the default flows, converted into the project's flow
' unit. It then calls DisplayFeedingData, which either balances entered ions or spreads the TDS
' over sodium and chloride through LoadIonsFromTDS. LoadScalingData2Grid then rebuilds the scaling
' table through LoadScalingConc2Grid. Every method reaches the current case through
' cState.nCurrentCase, used as a string key into oProject.Item, so that state must be set first.
' Most methods send runtime errors to EH.LogError with their own tag and then stop.
Option Explicit On 
Imports C1.Win.C1TrueDBGrid
Imports System.Globalization
Imports System.Text
Imports CalcEngineAPI
Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

    Private Const COL_MAT_CONC As Short = 3
    Private Const COL_MAT_PPM_CACO3 As Short = 4
    Private Const COL_MAT_CONC_MEGL As Short = 6

    ''' <summary>
    ''' Builds a fresh project for case 1 and drives the feed, chemical, scaling and control
    ''' displays from it. The order matters: values are assigned and unit-converted before anything
    ''' is displayed.
    ''' </summary>
    Private Sub NewProject()
        ' Initiate Current System Array
        On Error GoTo errH
        Dim ob As cROSAProjItem
        Dim oDesc As cDesc
        ' Replaces any open project outright. The case index is reset to 1 before
        ' AssignVariables2Object and the Item lookups below run, because they all key on it.
        oProject = New cROSAProject
        cState.nCurrentCase = 1
        cState.bDraw = True
        AssignVariables2Object(oProject, True, True)
        Dim feedflowunit As String = oProject.Item(CStr(cState.nCurrentCase)).RO_System.Passes(1).feed_stream.Flow.Unit
        ' --- Assign Variable Values ----
        oProject.Item(CStr(cState.nCurrentCase)).RO_System.feed_stream.Flow.Value = gvarFeedGPM(0)
        oProject.Item(CStr(cState.nCurrentCase)).RO_System.permeate_stream.Flow.Value = gvarPermFlow(0)
        ' Recovery is the permeate-to-feed flow ratio, for example 75 / 100 = 0.75.
        oProject.Item(CStr(cState.nCurrentCase)).RO_System.Recovery = gvarPermFlow(0) / gvarFeedGPM(0)
        ' The default flows are in gpm (flow unit 1), as the default pressure drop is in psig.
        goRosa.ReCalcProjOnConvUnit(oProject.Item(CStr(cState.nCurrentCase)), 1, oProject.Flow_Unit_Idx, oProject.sFlowUnit, cROSAMain.QtyType.flowunit)

        UpdateSystemValues()
        ' Index 0 and index 1 of the three order arrays get the same ranking: Rec first, Feed
        ' second, Flux third.
        OrderRec(0) = 1
        OrderFeed(0) = 2
        OrderFlux(0) = 3
        OrderRec(1) = 1
        OrderFeed(1) = 2
        OrderFlux(1) = 3
        cState.nCurrentFeed = 1
        cState.bPermeateSplit = False
        ' The case list is reduced to a single entry "1", which matches nCurrentCase being set to
        ' 1 above.
        cboCase.Items.Clear()
        cboCase.Items.Add("1")
        cboCase.SelectedIndex = 0
        oProject.Unit.RName = goRosa.GetDescName(goUnitSets, oProject.Unit.ID)
        ' Passing False takes the TDS path of DisplayFeedingData, so the ion grid is filled from
        ' the feed TDS rather than from entered ions.
        DisplayFeedingData(False, "frmMain:NewProject")
        ' non zero balance chemical
        If Trim(oProject.Item(CStr(cState.nCurrentCase)).Balance_Chem.RName) > "" Then
            ' The chemical description is read out, passed to GetIonsFromChemical, and assigned
            ' back to the item. The ion names that call stores in mstrBalCatIon and mstrBalAnion
            ' are used later by CalBalancedConc when ions are entered.
            ob = oProject.Item(CStr(cState.nCurrentCase))
            oDesc = ob.Balance_Chem
            GetIonsFromChemical(oDesc, mstrBalCatIon, mstrBalAnion)
            ob.Balance_Chem = oDesc
        End If
        If Trim(oProject.Item(CStr(cState.nCurrentCase)).Dosing_Chem.RName) > "" Then
            ob = oProject.Item(CStr(cState.nCurrentCase))
            oDesc = ob.Dosing_Chem
            GetIonsFromChemical(oDesc, mstrDosingCatIon, mstrDosingAnion)
            ob.Dosing_Chem = oDesc
        End If
        ob = oProject.Item(CStr(cState.nCurrentCase))
        ' Minimum values are applied before the scaling grid is built, so the scaling rows reflect
        ' them.
        IniMinimumValues(ob)
        LoadScalingData2Grid()
        ' The EnterIons flag of the case decides which feed controls are editable.
        Ctls4EnterIons(oProject.Item(CStr(cState.nCurrentCase)).EnterIons, "NewProject")
        txtProjectName.Text = "MyProject"
        oProject.Proj_Name = txtProjectName.Text
        oProject.Description = txtProjectInfo.Text
        oProject.Analyzer.PersonName = txtName.Text
        txtPD.Text = oProject.Item(CStr(cState.nCurrentCase)).PressureDrop.Value.ToString("0.000")
        lblPdUnit.Text = oProject.Item(CStr(cState.nCurrentCase)).PressureDrop.Unit
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:NewProject")
    End Sub

    ''' <summary>
    ''' Rebuilds the scaling grid from the current case. It returns without touching the grid when
    ''' the feed TDS unit is not set.
    ''' </summary>
    Private Sub LoadScalingData2Grid()
        On Error GoTo errH
        Dim sTDSUnit As String
        Dim Index As Short
        Dim Nr As Short
        sTDSUnit = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.TDS.Unit
        If sTDSUnit = Nothing Then
            Exit Sub
        End If
        Nr = CShort(14)
        Index = CShort(4)
        ' A new table object is created on every call, so rows never accumulate across calls.
        ScalingT = New clsScalingTable
        ' Calculate Scaling Concentrations
        LoadScalingConc2Grid(oProject.Item(CStr(cState.nCurrentCase)), "frmMain:LoadScalingData2Grid")
        TDBGridScaling.DataSource = ScalingT.ScalingTable
        ' Only en-US and zh-CN rename the three value columns. In zh-CN, English captions are the
        ' fallback when the resource manager is missing. Other cultures keep the table's own
        ' captions.
        If System.Globalization.CultureInfo.CurrentCulture.Name = "en-US" Then
            TDBGridScaling.Columns(1).Caption = "Feed"
            TDBGridScaling.Columns(2).Caption = "Adj. Feed"
            TDBGridScaling.Columns(3).Caption = "Concentrate"
        End If
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            If rm IsNot Nothing Then
                TDBGridScaling.Columns(1).Caption = rm.GetString("Feed")
                TDBGridScaling.Columns(2).Caption = rm.GetString("AdjFeed")
                TDBGridScaling.Columns(3).Caption = rm.GetString("Concentrate")
            Else
                TDBGridScaling.Columns(1).Caption = "Feed"
                TDBGridScaling.Columns(2).Caption = "Adj. Feed"
                TDBGridScaling.Columns(3).Caption = "Concentrate"
            End If

        End If
        ' Column 0 holds the row labels: it has a blank caption, sizes to its contents, and is
        ' read-only.
        TDBGridScaling.Columns(0).Caption = ""
        TDBGridScaling.Splits(0).DisplayColumns(0).AutoSize()
        TDBGridScaling.Splits(0).DisplayColumns(0).Locked = True
        ' Each of the three value columns gets 0.1818 of the grid width. For example, a 550-pixel
        ' grid gives CInt(99.99) = 100 pixels per column.
        TDBGridScaling.Splits(0).DisplayColumns(1).Width = CInt(0.1818 * TDBGridScaling.Width)
        TDBGridScaling.Splits(0).DisplayColumns(1).Locked = True
        TDBGridScaling.Splits(0).DisplayColumns(1).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
        TDBGridScaling.Splits(0).DisplayColumns(2).Width = CInt(0.1818 * TDBGridScaling.Width)
        TDBGridScaling.Splits(0).DisplayColumns(2).Locked = True
        TDBGridScaling.Splits(0).DisplayColumns(2).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
        TDBGridScaling.Splits(0).DisplayColumns(3).Width = CInt(0.1818 * TDBGridScaling.Width)
        TDBGridScaling.Splits(0).DisplayColumns(3).Locked = True
        TDBGridScaling.Splits(0).DisplayColumns(3).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far
        ' Column 4 receives the trailing "0" that every AddRow call passes in, and it stays
        ' hidden.
        TDBGridScaling.Splits(0).DisplayColumns(4).Visible = False
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:LoadScalingData2Grid")
    End Sub


    ''' <summary>
    ''' Fills the scaling table for item o in this row order: pH, LSI, Stiff &amp; Davis, TDS, ionic
    ''' strength, HCO3, CO2, CO3, then one row per saturated compound. The columns are feed,
    ''' adjusted feed and concentrate. A cell shows "n.a." when that stream lacks the solute or row.
    ''' The method finishes by deciding whether scaling is enabled.
    ''' </summary>
    Private Sub LoadScalingConc2Grid(ByRef o As cROSAProjItem, ByVal sFrom As String)
        Dim sS1 As String
        Dim sS2 As String
        Dim sS3 As String
        Dim dSum As Double
        On Error GoTo errH
        ' The table is cleared first, so repeated calls replace the rows instead of appending to
        ' them.
        ScalingT.ScalingTable.Clear()
        ' load calculated concs
        ScalingT.AddRow("pH", Format(o.WaterFed.pH, "0.0#"), Format(o.Fed_Adjusted.pH, "0.0#"), Format(o.Fed_Rejected.pH, "0.0#"), "0")
        ScalingT.AddRow("LSI", Format(o.WaterFed.Lsi, "0.000"), Format(o.Fed_Adjusted.Lsi, "0.000"), Format(o.Fed_Rejected.Lsi, "0.000"), "0")
        Dim stitle As String
        Dim sUnit As String
        stitle = "Stiff & Davis Index"
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            stitle = rm.GetString("SDI")
        End If
        ScalingT.AddRow(stitle, Format(o.WaterFed.StiffDavis, "0.000"), Format(o.Fed_Adjusted.StiffDavis, "0.000"), Format(o.Fed_Rejected.StiffDavis, "0.000"), "0")
        sUnit = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.TDS.Unit
        stitle = "TDS (" & sUnit & ")"
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            stitle = rm.GetString("TDS") & " (" & sUnit & ")"
        End If
        ScalingT.AddRow(stitle, getFormatedNum(o.WaterFed.TDS.Value), getFormatedNum(o.Fed_Adjusted.TDS.Value), _
                                    getFormatedNum(o.Fed_Rejected.TDS.Value), "0")
        stitle = "Ionic Strength (molal)"
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            stitle = rm.GetString("IonicStrength")
        End If
        ScalingT.AddRow(stitle, Format(o.WaterFed.IonStrength, "0.000"), Format(o.Fed_Adjusted.IonStrength, "0.000"), Format(o.Fed_Rejected.IonStrength, "0.000"), "0")
        Dim i As Short
        Dim nx As Short
        nx = o.WaterFed.fdSoluteIndex("HCO3")
        sS1 = Format(o.WaterFed.Impurities.Item(nx).Concentration.Value, "0.000")
        ' dSum adds up the feed's HCO3 and CO3 values. Only a positive total lets scaling be
        ' checked at the end.
        dSum = dSum + o.WaterFed.Impurities.Item(nx).Concentration.Value
        nx = o.Fed_Adjusted.fdSoluteIndex("HCO3")
        If nx > 0 Then
            sS2 = Format(o.Fed_Adjusted.Impurities.Item(nx).Concentration.Value, "0.000")
        Else
            sS2 = "n.a."
        End If
        nx = o.Fed_Rejected.fdSoluteIndex("HCO3")
        If nx > 0 Then
            sS3 = Format(o.Fed_Rejected.Impurities.Item(nx).Concentration.Value, "0.000")
        Else
            sS3 = "n.a."
        End If
        ScalingT.AddRow("HCO3 (mg/l)", sS1, sS2, sS3, "0")

        ' Equilibrium CO2 is multiplied by 44, the molar mass of CO2, for this mg/l row. For
        ' example, 0.5 becomes 22.000. For the adjusted and concentrate streams, a value of zero
        ' or less shows as "n.a.".
        sS1 = Format(o.WaterFed.Equi_CO2 * 44, "0.000")
        If o.Fed_Adjusted.Equi_CO2 > 0 Then
            sS2 = Format(o.Fed_Adjusted.Equi_CO2 * 44, "0.000")
        Else
            sS2 = "n.a."
        End If
        If o.Fed_Rejected.Equi_CO2 > 0 Then
            sS3 = Format(o.Fed_Rejected.Equi_CO2 * 44, "0.000")
        Else
            sS3 = "n.a."
        End If
        ScalingT.AddRow("CO2 (mg/l)", sS1, sS2, sS3, "0")

        nx = o.WaterFed.fdSoluteIndex("CO3")
        ' This row uses Balance_Conc for carbonate, while the HCO3 row above uses Concentration.
        sS1 = Format(o.WaterFed.Impurities.Item(nx).Balance_Conc.Value, "0.000")
        dSum = dSum + o.WaterFed.Impurities.Item(nx).Balance_Conc.Value
        nx = o.Fed_Adjusted.fdSoluteIndex("CO3")
        If nx > 0 Then
            sS2 = Format(o.Fed_Adjusted.Impurities.Item(nx).Balance_Conc.Value, "0.000")
        Else
            sS2 = "n.a."
        End If
        nx = o.Fed_Rejected.fdSoluteIndex("CO3")
        If nx > 0 Then
            sS3 = Format(o.Fed_Rejected.Impurities.Item(nx).Balance_Conc.Value, "0.000")
        Else
            sS3 = "n.a."
        End If
        ScalingT.AddRow("CO3 (mg/l)", sS1, sS2, sS3, "0")
        Dim stitle2 As String
        ' Rows are driven by the feed's saturated compounds. The adjusted and concentrate values
        ' are matched by position i, and a stream with fewer entries shows "n.a." for the missing
        ' ones.
        For i = 1 To o.WaterFed.SaturatedChems.Count
            stitle = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.SaturatedChems.Item(i).Component.C_Name
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                ' Under zh-CN, only the word "Saturation" inside the compound name is replaced
                ' with the resource text.
                stitle2 = stitle.Replace("Saturation", rm.GetString("Saturation"))
                stitle = stitle2
            End If
            sS1 = getFormatedNum(o.WaterFed.SaturatedChems.Item(i).Equiv_Conc.Value)
            If i <= o.Fed_Adjusted.SaturatedChems.Count Then
                sS2 = getFormatedNum(o.Fed_Adjusted.SaturatedChems.Item(i).Equiv_Conc.Value)
            Else
                sS2 = "n.a."
            End If
            If i <= o.Fed_Rejected.SaturatedChems.Count Then
                sS3 = getFormatedNum(o.Fed_Rejected.SaturatedChems.Item(i).Equiv_Conc.Value)
            Else
                sS3 = "n.a."
            End If
            ScalingT.AddRow(stitle, sS1, sS2, sS3, "0")

        Next i

        ' If feed HCO3 and CO3 are both zero, scaling is switched off without calling ChkScaling.
        If dSum > 0 Then
            mblnEnableScaling = ChkScaling()
        Else
            mblnEnableScaling = False
        End If
        ShwSDI_LSICaption(o)
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:LoadScalingConc2Grid")
    End Sub

    ''' <summary>
    ''' Picks the concentrate index shown beside the grid. LSI is shown when both feed and
    ''' concentrate TDS are below 10000; otherwise the Stiff &amp; Davis index is shown. For
    ''' example, a feed at 8000 with a concentrate at 32000 shows S&amp;DSI.
    ''' </summary>
    Private Sub ShwSDI_LSICaption(ByRef o As cROSAProjItem)
        If o.WaterFed.TDS.Value < 10000 And _
                o.Fed_Rejected.TDS.Value < 10000 Then
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                lblScalingConc.Text = rm.GetString("ConcLSI")
            Else
                lblScalingConc.Text = "Concentrate LSI:"
            End If
            txtScaleConc.Text = Format(o.Fed_Rejected.Lsi, "0.000")
        Else
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                lblScalingConc.Text = rm.GetString("ConcDSI")
            Else
                ' The doubled ampersand makes the label display a literal "&" instead of treating
                ' it as a mnemonic marker.
                lblScalingConc.Text = "Concentrate S&&DSI:"
            End If
            txtScaleConc.Text = Format(o.Fed_Rejected.StiffDavis, "0.000")
        End If
    End Sub

    ''' <summary>
    ''' Sets the lock state of the three concentration columns of the ion grid, found by column
    ''' name.
    ''' </summary>
    Private Sub LockIonColumns(ByVal blnLocked As Boolean, ByVal color As System.Drawing.Color)
        TDBGridIons.Splits(0).DisplayColumns("COL_MAT_PPM_CACO3").Locked = blnLocked
        TDBGridIons.Splits(0).DisplayColumns("COL_MAT_CONC").Locked = blnLocked
        TDBGridIons.Splits(0).DisplayColumns("COL_MAT_CONC_MEGL").Locked = blnLocked
    End Sub

    ''' <summary>
    ''' In enter-ions mode, the ion columns become editable and the TDS box becomes read-only, since
    ''' TDS then follows from the ions. The multi-feed controls are also enabled. Otherwise the ion
    ''' columns are locked, TDS becomes editable, and the feed-split controls are disabled. The pH
    ''' controls are left as they were in that case.
    ''' </summary>
    Private Sub Ctls4EnterIons(ByVal blnEnable As Boolean, ByVal sFrom As String)
        If blnEnable Then
            LockIonColumns(blnLocked:=False, color:=System.Drawing.Color.White)
            txtFeedTDS.ReadOnly = True
            txtFeedPh.Enabled = True
            txtFeedPct.Enabled = True
            lblFNo.Enabled = True
            lblFeedPct.Enabled = True
            lblFeedPctUnit.Enabled = True
            lblFeedPh.Enabled = True
            lblNFS.Enabled = True
            cboFeedNo.Enabled = True
            udFeedStreams.Enabled = True
            grpChargeBal.Enabled = True
        Else
            LockIonColumns(blnLocked:=True, color:=System.Drawing.Color.Gray)
            txtFeedTDS.ReadOnly = False
            txtFeedTDS.ForeColor = System.Drawing.Color.DarkBlue
            txtFeedTDS.BackColor = System.Drawing.Color.White
            txtFeedPct.Enabled = False
            cboFeedNo.Enabled = False
            udFeedStreams.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Resolves the display name of the case's water type and applies it to the combo box and the
    ''' feeds. Under zh-CN the name comes from the resource key "wid" plus the type number;
    ''' otherwise it comes from the Description of the matching WatersTable row. A missing row
    ''' raises an error that goes to errH.
    ''' </summary>
    Private Sub UpdateWaterTypeList(ByVal sFrom As String)
        Dim oRow() As DataRow
        Dim ii As Short
        Dim nWater As Short
        Dim sResource As String
        Dim sWater As String
        nWater = CShort(oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Water_Type_ID)
        On Error GoTo errH
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sResource = "wid" & CStr(nWater)
            sWater = rm.GetString(sResource)
        Else
            oRow = WatersT.WatersTable.Select("Index=" & CStr(nWater))
            sWater = CStr(oRow(0).Item("Description"))
        End If
        ' FindStringExact returns -1 when the name is not in the list, which leaves the combo box
        ' with no selection.
        cboWater.SelectedIndex = cboWater.FindStringExact(sWater)
        ' Before the form has loaded, the name and number are also written to the first pass's
        ' feed stream of case 1.
        If Not bFormLoaded Then
            oProject.Item(1).RO_System.Passes(1).feed_stream.Water_Type = sWater
            oProject.Item(1).RO_System.Passes(1).feed_stream.Water_Type_ID = nWater
        End If
        ' Every feed of the current case gets the same water type.
        For ii = 1 To oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Count
            oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(ii).Water_Type = sWater
            oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(ii).Water_Type_ID = nWater
        Next
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:UpdateWaterTypeList")
    End Sub

    ''' <summary>
    ''' Sets the mixed feed temperature as the fraction-weighted sum of the feed temperatures. For
    ''' example, 60% at 20 and 40% at 30 gives 12 + 12 = 24. The result is a true average only if
    ''' the fractions add up to 1. With no feeds, nothing changes.
    ''' </summary>
    Private Sub CalcMixTemp(ByRef o As cROSAProjItem)
        Dim ii As Short
        Dim dtemp As Double
        On Error GoTo errH
        If o.WaterFeeds.Count > 0 Then
            For ii = 1 To o.WaterFeeds.Count
                dtemp = dtemp + o.WaterFeeds.Item(ii).Temperature.Value * o.WaterFeeds.Item(ii).Feeding_Fraction
            Next ii
            cState.dTemperature = dtemp
            ' The mixed value is stored on WaterFed before UpdateTemperatures runs. It is then
            ' copied to the adjusted feed so both streams agree.
            o.WaterFed.Temperature.Value = dtemp
            UpdateTemperatures("CalcMixTemp")
            o.Fed_Adjusted.Temperature.Value = o.WaterFed.Temperature.Value
        End If
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:CalcMixTemp")
    End Sub


    ''' <summary>
    ''' Refreshes the feed panel from the current case. When blnEnterIon is True, the current feed's
    ''' ions are balanced with the stored balance ions, shown in the grid, and the mixed temperature
    ''' is recalculated. Otherwise ions are derived from the mixed feed TDS and the single feed is
    ''' shown at 100 percent.
    ''' </summary>
    Private Sub DisplayFeedingData(ByVal blnEnterIon As Boolean, ByVal sFrom As String)
        On Error GoTo errH
        'updates the feed streams information
        If bFormLoaded Then
            UpdateWaterTypeList("DisplayFeedingData")
        End If
        lblSystemPh.Text = Format(oProject.Item(CStr(cState.nCurrentCase)).WaterFed.pH, "#0.00")
        Dim dblTDS As Double
        If blnEnterIon Then
            oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed).CalBalancedConc(cWater.CalBase.IonicConc, mstrBalCatIon, mstrBalAnion)
            LoadIonConc2Grid(oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed))
            CalcMixTemp(oProject.Item(CStr(cState.nCurrentCase)))
            With oProject.Item(CStr(cState.nCurrentCase)).WaterFed
                ' With several feeds, the feed pH box is not set to the mixture pH here; it is
                ' filled with the current feed's own pH below.
                If oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Count > 1 Then
                    lblSystemPh.Text = Format(.pH, "#0.00")
                Else
                    txtFeedPh.Text = Format(.pH, "#0.0#")
                    lblSystemPh.Text = Format(.pH, "#0.00")
                End If
                lblTDSUnit.Text = .TDS.Unit
                FormatFeedFlow(.Flow.Value)
                lblFeedFlowUnit.Text = .Flow.Unit
            End With
            With oProject.Item(CStr(cState.nCurrentCase)).WaterFeeds.Item(cState.nCurrentFeed)
                txtFeedPct.Text = Format(.Feeding_Fraction * 100, "#0.0#")
                UpdateTemperatures("DisplayFeedingData")
                txtFeedPh.Text = Format(.pH, "#0.0#")
            End With
            txtFeedTDS.Text = getFormatedNum(FeedsTDSSum())
        Else
            txtFeedTDS.Text = CStr(oProject.Item(CStr(1)).RO_System.Passes(1).feed_stream.TDS.Value)
            If oProject.Item(CStr(cState.nCurrentCase)).WaterFed.TDS.Value > 0 Then
                dblTDS = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.TDS.Value
                LoadIonsFromTDS(dblTDS)
            End If
            LoadIonConc2Grid(oProject.Item(CStr(cState.nCurrentCase)).WaterFed)
            With oProject.Item(CStr(cState.nCurrentCase)).WaterFed
                txtFeedPh.Text = Format(.pH, "#0.0#")
                lblTDSUnit.Text = .TDS.Unit
                UpdateTemperatures("DisplayFeedingData")
                FormatFeedFlow(.Flow.Value)
                lblFeedFlowUnit.Text = .Flow.Unit
            End With
            txtFeedPct.Text = "100"
        End If
        ' Whichever branch ran, the TDS box ends up showing the mixed feed TDS to one decimal. For
        ' example, 1234.56 displays as 1234.6.
        dblTDS = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.TDS.Value
        txtFeedTDS.Text = dblTDS.ToString("0.0")
        lblHysTemp.Text = ""
        ' The hysteresis button is shown when the case has hysteresis on, or when the water type
        ' number is 7 or 8.
        If oProject.Item(CStr(cState.nCurrentCase)).bHysteresis Or oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Water_Type_ID = 7 Or oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Water_Type_ID = 8 Then
            btnHysteresis.Visible = True
        Else
            btnHysteresis.Visible = False
        End If
        If oProject.Item(CStr(cState.nCurrentCase)).bHysteresis Then
            lblHysTemp.Visible = True
            ' The maximum hysteresis temperature is shown in brackets with the form's temperature
            ' unit label, for example "(45.0 " followed by that unit and ")".
            lblHysTemp.Text = "(" & oProject.Item(CStr(cState.nCurrentCase)).HysteresisMaxTemp.Value.ToString("0.0") & " " & lblFeedTempUnit.Text & ")"
        Else
            lblHysTemp.Visible = False
        End If
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:DisplayFeedingData")
    End Sub

    ''' <summary>
    ''' Resets the mixed feed's concentrations and applies minimum values. When the TDS is positive,
    ''' it is then split as sodium chloride by mass.
    ''' </summary>
    Private Sub LoadIonsFromTDS(ByVal dblT As Double)
        'when program loads, try to populate iontable based on tds
        On Error GoTo errH
        oProject.Item(CStr(cState.nCurrentCase)).WaterFed.ResetWaterConc()
        Dim dblNa As Double
        Dim dblCl As Double
        Dim iNa As Short
        Dim iCl As Short
        Dim ob As cROSAProjItem
        iNa = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.fdSoluteIndex("Na")
        iCl = oProject.Item(CStr(cState.nCurrentCase)).WaterFed.fdSoluteIndex("Cl")
        ob = oProject.Item(CStr(cState.nCurrentCase))
        IniMinimumValues(ob)
        If dblT > 0 Then
            ' The split uses the ratio of each element's atomic mass to that of NaCl: 22.99 /
            ' 58.443 for sodium and 35.453 / 58.443 for chloride. For example, 1000 gives about
            ' 393.4 Na and 606.6 Cl. The other ions keep the minimum values set above.
            dblNa = dblT * 22.99 / 58.443
            dblCl = dblT * 35.453 / 58.443
            oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Impurities.Item(iNa).Concentration.Value = dblNa
            oProject.Item(CStr(cState.nCurrentCase)).WaterFed.Impurities.Item(iCl).Concentration.Value = dblCl
        End If
        Exit Sub
errH:
        EH.LogError(Err, "frmMain:LoadIonsFromTDS")
    End Sub
End Class
