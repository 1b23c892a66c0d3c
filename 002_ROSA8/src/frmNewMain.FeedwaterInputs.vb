' Moves feed-water data between the current case's current feed and the shared cWaterProfile
' object, and handles the feed inputs on the main form: the ion grid, feed temperature and pH,
' hysteresis and the ion-balance buttons. Loading a profile opens the library dialog, and only
' applies values if cWaterProfile.bHasValues is set afterwards; it then clears the profile. Saving
' fills cWaterProfile, sets bHasValues and opens the same dialog. Helper routines keep the element
' product combo in step with a stage's elements, copy one product across a stage's elements, and
' select the current feed by its feed number. The grid and balance handlers return early until
' bFormLoaded is True, and the helpers log errors instead of showing them.
Partial Public Class frmNewMain
    Inherits System.Windows.Forms.Form

#Region " "

#End Region

#Region "Button Clicks"

    Private Sub btnOpenWaterProfileLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenWaterProfileLibrary.Click
        ' Both library buttons stop here when no library folder is configured, so the dialog never
        ' opens without a folder to read from or write to.
        If cState.sWaterLibFolder = "" Then
            Dim sTestString As String
            sTestString = "A folder name has not been selected for the water library."
            sTestString = sTestString & vbCrLf
            sTestString = sTestString & "Please select a folder with write permission in the Files and Folders form located under the Options menu."
            MessageBox.Show(sTestString, "Water Library Path Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Prompt user to select a profile to load into current case
        Dim frmWaterLib As New frmWaterLib()
        ' ShowDialog blocks until the library form closes, and cWaterProfile is only checked after
        ' that; when bHasValues is False the case is left exactly as it was.
        frmWaterLib.ShowDialog()

        If cWaterProfile.bHasValues Then
            Dim i As Short
            Dim strName As String
            ' Each of the 18 impurity slots is matched by its component short name, so the slot
            ' order in the feed does not matter. Only 15 names are handled, and the rest keep
            ' their current concentration. Matching is exact and case-sensitive, so the feed must
            ' use upper-case names such as "NA" and "SIO2".
            For i = 1 To 18
                strName = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Component.Short_Name
                Select Case strName
                    Case "NH4" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dNH4
                    Case "K" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dK
                    Case "NA" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dNa
                    Case "MG" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dMg
                    Case "CA" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dCa
                    Case "SR" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dSr
                    Case "BA" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dBa
                    Case "CO3" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dCO3
                    Case "HCO3" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dHCO3
                    Case "NO3" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dNO3
                    Case "CL" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dCl
                    Case "F" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dF
                    Case "SO4" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dSO4
                    Case "SIO2" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dSiO2
                    Case "H3BO3" : oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value = cWaterProfile.dH3BO3
                End Select
            Next i
            ' The profile holds the temperature in both units. A unit index of 1 takes the Celsius
            ' value and any other index takes the Fahrenheit one, so the number matches the unit
            ' the case displays.
            If cState.nTemperatureUnitIndex = 1 Then
                cState.dTemperature = cWaterProfile.dTempC
            Else
                cState.dTemperature = cWaterProfile.dTempF
            End If
            ' The feed and WaterFed temperatures are both set before UpdateTemperatures runs, so
            ' the refresh sees one consistent value.
            oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Temperature.Value = cState.dTemperature
            oProject.Cases(cState.nCurrentCase).WaterFed.Temperature.Value = cState.dTemperature
            UpdateTemperatures("btnWaterLib_Click")

            ' UpdateFeedPH takes the profile's pH from the text box into the case and the System pH.
            txtFeedPh.Text = CStr(cWaterProfile.dPh)
            Call UpdateFeedPH()

            ' The grid is reloaded from the feed after the concentrations are written, so it shows
            ' the library values. UpdateFeedTabControls is then called with column 3, the same
            ' path as a user edit in that grid column.
            LoadIonConc2Grid(oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed))

            UpdateFeedTabControls(3, "btnWaterLib")

            ' The profile is cleared once applied, so the next library session starts from an
            ' empty profile.
            cWaterProfile.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Copies the current feed's temperature, pH and ion concentrations into cWaterProfile, then
    ''' opens the library viewer with bHasValues set so the dialog receives the values.
    ''' </summary>
    Private Sub btnSaveWaterProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveWaterProfile.Click
        If cState.sWaterLibFolder = "" Then
            Dim sTestString As String
            sTestString = "A folder name has not been selected for the water library."
            sTestString = sTestString & vbCrLf
            sTestString = sTestString & "Please select a folder with write permission in the Files and Folders form located under the Options menu."
            MessageBox.Show(sTestString, "Water Library Path Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The feed temperature is read as Celsius when the unit index is 1 and converted with
        ' CtoF; otherwise it is read as Fahrenheit and converted with FtoC. Either way, the
        ' profile ends up with both units filled.
        If cState.nTemperatureUnitIndex = 1 Then
            cWaterProfile.dTempC = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Temperature.Value
            cWaterProfile.dTempF = cState.CtoF(oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Temperature.Value)
        Else
            cWaterProfile.dTempF = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Temperature.Value
            cWaterProfile.dTempC = cState.FtoC(oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Temperature.Value)
        End If

        cWaterProfile.dPh = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).pH
        Dim i As Short
        Dim strName As String
        ' This is the reverse of the load mapping with the same 15 names. A profile field whose
        ' ion is missing from the feed keeps whatever value it already held.
        For i = 1 To 18
            strName = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Component.Short_Name
            Select Case strName
                Case "NH4" : cWaterProfile.dNH4 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "K" : cWaterProfile.dK = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "NA" : cWaterProfile.dNa = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "MG" : cWaterProfile.dMg = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "CA" : cWaterProfile.dCa = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "SR" : cWaterProfile.dSr = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "BA" : cWaterProfile.dBa = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "CO3" : cWaterProfile.dCO3 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "HCO3" : cWaterProfile.dHCO3 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "NO3" : cWaterProfile.dNO3 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "CL" : cWaterProfile.dCl = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "F" : cWaterProfile.dF = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "SO4" : cWaterProfile.dSO4 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "SIO2" : cWaterProfile.dSiO2 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
                Case "H3BO3" : cWaterProfile.dH3BO3 = oProject.Cases(cState.nCurrentCase).WaterFeeds(cState.nCurrentFeed).Impurities(i).Concentration.Value
            End Select
        Next i

        ' Let system know valid values were passed.
        cWaterProfile.bHasValues = True

        ' This will bring up the water lib viewer so the new profile can be viewed 
        Dim frmWaterLib As New frmWaterLib()
        frmWaterLib.ShowDialog()
    End Sub

    Private Sub TDBGridIons_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGridIons.AfterColUpdate

        If bFormLoaded = False Then Exit Sub

        ' This becomes necessary when a user, having entered data then clicks another cell
        ' and clicks back on the cell, if an update is taking place VB could
        ' possibly then un-update the cell that is being exited.
        Dim intRow As Short
        intRow = TDBGridIons.Row 'store active row

        ' Update data grid on Feed tabTDS
        Select Case e.ColIndex
            ' Only edits in columns 3, 4 and 6 trigger a recalculation. Any other column exits
            ' before the row is restored, because no update ran that could have moved it.
            Case 3, 4, 6
                UpdateFeedTabControls(e.ColIndex, "frmMain:TDBGridIons_AfterColUpdate")

            Case Else
                Exit Sub
        End Select

        'return activerow to active row
        TDBGridIons.Row = intRow
    End Sub

    Private Sub btnHysteresis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHysteresis.Click
        On Error GoTo GetOut

        ' CDbl throws on non-numeric text, and On Error then jumps to GetOut. There the message is
        ' shown and the case's hysteresis settings stay untouched.
        cState.dDesignTemp = CDbl(Me.txtFeedTemp.Text)

        ' if max temp has never been set, then set it to current design temp
        If oProject.Cases(cState.nCurrentCase).HysteresisMaxTemp.Value = 0 Then _
                oProject.Cases(cState.nCurrentCase).HysteresisMaxTemp.Value = cState.dDesignTemp

        ' The dialog receives the current flag, the max temperature and the unit. After it closes,
        ' its bHysteresis and dMaxTemp are read back.
        Dim frmH As New frmHysteresis(oProject.Cases(cState.nCurrentCase).bHysteresis, oProject.Cases(cState.nCurrentCase).HysteresisMaxTemp.Value, oProject.Temperature_Unit)
        Call frmH.ShowDialog()
        ' When hysteresis is on, the label shows the max temperature followed by the feed
        ' temperature unit text. When it is off, only the text is cleared, and Visible is left as
        ' it was.
        If frmH.bHysteresis Then
            lblHysTemp.Visible = True
            lblHysTemp.Text = "(" & CStr(frmH.dMaxTemp) & " " & lblFeedTempUnit.Text & ")"
        Else
            lblHysTemp.Text = ""
        End If

        oProject.Cases(cState.nCurrentCase).bHysteresis = frmH.bHysteresis

        ' only update the case variables if user checks to pursue hysteresis 
        ' because if unchecked, then the requested value may not be acceptible and is not used
        If frmH.bHysteresis Then oProject.Cases(cState.nCurrentCase).HysteresisMaxTemp.Value = frmH.dMaxTemp

        Exit Sub
GetOut:
        MessageBox.Show(Err.Description, "Hysteresis", MessageBoxButtons.OK, MessageBoxIcon.Stop)
    End Sub

    Private Sub txtFeedTemp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFeedTemp.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' Enter is turned into a Tab so focus leaves the box and the Leave handler commits the
        ' value, the same way as tabbing away.
        If KeyAscii = Keys.Enter Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtFeedTemp_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFeedTemp.Leave
        ' The temperature is committed only when focus leaves the box, not on each keystroke.
        UpdateFeedTemp()
    End Sub

    Private Sub txtFeedPh_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFeedPh.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = Keys.Enter Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Like temperature, pH is committed on Leave, and Enter reaches here through the simulated
    ''' Tab.
    ''' </summary>
    Private Sub txtFeedPh_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFeedPh.Leave
        UpdateFeedPH()
    End Sub

    Private Sub btnAdjNaOrCl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdjNaOrCl.Click
        If Not bFormLoaded Then Exit Sub
        ' The sodium/chloride and calcium/sulfate buttons go through AdjustChems. The cation,
        ' anion and both buttons below go through AdjustIons, each with its own CheckBalance mode.
        AdjustChems(CheckBalance.Sodium_or_Chloride)
    End Sub

    Private Sub btnAdjCaOrSO4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdjCaOrSO4.Click
        If Not bFormLoaded Then Exit Sub
        AdjustChems(CheckBalance.Calcium_or_Sulfate)
    End Sub

    Private Sub btnAdjCations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdjCations.Click
        If Not bFormLoaded Then Exit Sub
        AdjustIons(CheckBalance.Cation)
    End Sub

    Private Sub btnAdjAnions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdjAnions.Click
        If Not bFormLoaded Then Exit Sub
        AdjustIons(CheckBalance.Anion)
    End Sub

    Private Sub btnAdjBoth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdjBoth.Click
        If Not bFormLoaded Then Exit Sub
        AdjustIons(CheckBalance.Both)
    End Sub

#End Region

#Region "Helper Routines"

    ''' <summary>
    ''' Makes cboElements show the product of the first element in the stage's first pressure
    ''' vessel. If that product is not in the list, the first list item replaces it. The replacement
    ''' is assigned to every stage when bSameElement is True, otherwise only to this stage. strName
    ''' is the water type name used in the warning, and it is then reused to hold the fallback
    ''' product. shwWarning only controls the message.
    ''' </summary>
    Private Sub DisplayProduct(ByRef o As cSystemPass, ByVal lngStage As Integer, ByVal strName As String, ByVal shwWarning As Boolean)
        'sFrom values passed: ListStages, DisplayStageData, UpdateEnteredElementData

        On Error GoTo ErrorTrap

        Dim oS As cStage = o.Stages.Item(lngStage)

        Dim i As Short
        Dim bValid As Boolean
        Dim strErr As String

        'Test for non-blank prod_name and try to set cboElement with the current prod_name
        If oS.PressureVessels.Item(1).Elements.Count > 0 Then
            'check to see if the element exists in the element cboElement list
            bValid = False
            ' The list search compares item text exactly, including case.
            For i = 0 To cboElements.Items.Count - 1
                If cboElements.GetItemText(cboElements.Items(i)) = oS.PressureVessels.Item(1).Elements.Item(1).ProdName Then
                    bValid = True
                    Exit For
                End If
            Next i
            'if it's valid select it
            If bValid Then
                ' Text is rewritten only when the names differ after trimming and upper-casing, so
                ' a match that differs only in case or padding leaves the combo alone.
                If Trim(UCase(cboElements.Text)) <> Trim(UCase(oS.PressureVessels.Item(1).Elements.Item(1).ProdName)) Then
                    cboElements.Text = oS.PressureVessels.Item(1).Elements.Item(1).ProdName
                End If
            Else
                If shwWarning Then
                    'gives no warning when assigning first product when system is loaded
                    strErr = "The element product you used earlier: " & oS.PressureVessels.Item(1).Elements.Item(1).ProdName
                    strErr = strErr & " can not be used for the water type: " & strName & "."
                    ' If the combo list is empty, Items(0) throws here or below. Control then goes
                    ' to ErrorTrap, which logs the error.
                    strErr = strErr & vbCrLf & vbCrLf & "System has selected first available product (" & cboElements.Items(0) & "). "
                    strErr = strErr & "You are recommended to choose one from the list in configuration tab after this. "
                    MsgBox(strErr, MsgBoxStyle.Information, "Choose Elements")
                End If

                strName = cboElements.GetItemText(cboElements.Items(0))
                ' bSameElement decides whether the fallback product replaces the elements of all
                ' stages or only of the stage being displayed.
                If Me.bSameElement(o, "DisplayProduct") Then
                    For i = 1 To o.Stages.Count
                        AssignElements(o.Stages.Item(i), strName, "DisplayProduct", o.fouling_factor)
                    Next i
                Else
                    AssignElements(o.Stages.Item(lngStage), strName, "DisplayProduct", o.fouling_factor)
                End If
                cboElements.Text = cboElements.GetItemText(cboElements.Items(0))
            End If
        Else
            ' When the collection has no elements, the product name is taken from the collection's
            ' Element member. A comparison with "" using > is True for any non-empty name.
            If oS.PressureVessels.Item(1).Elements.Element.ProdName > "" Then
                'We should never get here, because the elements collection should
                'have already been created in "LoadElementsCombo" in frmMain.
                cboElements.Text = oS.PressureVessels.Item(1).Elements.Element.ProdName
            End If
        End If

        oS = Nothing

        Exit Sub
ErrorTrap:
        ' Errors are logged under this routine's name and not shown to the user.
        RosaMain.EH.LogError(Err, "frmMain:DisplayProduct")
    End Sub

    ''' <summary>
    ''' Gives every element of the stage's first pressure vessel the same product name. Element 1
    ''' loads its data from the database when the name starts with "*" and from XML otherwise.
    ''' Elements 2 onward are copied from element 1 by CpElements. An empty product name changes
    ''' nothing.
    ''' </summary>
    Private Sub AssignElements(ByRef oStage As cStage, ByVal prodName As String, ByVal sFrom As String, ByVal foul As Double)
        'Called From:   UpdateEnteredElementData, DisplayProduct, SetNewElement, LoadXML
        'Access:        SelectStage, StageOptionClick, SetStages
        Dim i As Short
        Dim strElement As String = ""
        Dim strErr As String = ""

        'WARNING: DO NOT PUT A msgBOX HERE !!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        On Error GoTo ErrorTrap

        'assign elements of the same stage to be the same

        If prodName = "" Then Exit Sub
        ' Element 1 is filled on the first pass, before any copy, so every later element clones
        ' complete data.
        For i = 1 To oStage.PressureVessels.Item(1).Elements.Count
            'since database is first-responder for products, get data from database else from xml
            oStage.PressureVessels.Item(1).Elements.Item(i).ProdName = prodName
            If i = 1 Then
                If prodName.StartsWith("*") Then 'usas product
                    clsAppDB.AssignElementDataAccess(oStage.PressureVessels.Item(1).Elements.Item(i))
                Else 'compared to access db assignelementdataaccess asignselementdataxml just sets up the first elements product by cloning it
                    RosaMain.AssignElementDataXML(oStage.PressureVessels.Item(1).Elements.Item(i))
                End If
            Else
                ' The copy overwrites element i from element 1. The fouling line that follows then
                ' applies the factor only when it is above 0 and at most 2; otherwise the element
                ' keeps the value it already has.
                RosaMain.CpElements("AssignElements", oStage.PressureVessels.Item(1).Elements.Item(1), oStage.PressureVessels.Item(1).Elements.Item(i), False)
            End If
            ' if foul is not within limits, should not be set equal to element percent_excess_area value
            If foul > 0 And foul <= 2 Then oStage.PressureVessels.Item(1).Elements.Item(i).Membrane.fouling_factor = foul
        Next i

        Exit Sub
ErrorTrap:
        RosaMain.EH.LogError(Err, "frmMain:AssignElements")
    End Sub

    ''' <summary>
    ''' Finds the feed whose FeedNum equals intFeed, which is not necessarily its position in the
    ''' collection, and makes it the current feed. It then shows that feed's percentage and data.
    ''' When no feed matches, nCurrentFeed is left unchanged and nothing is shown.
    ''' </summary>
    Private Function DisplayFeedPct(ByVal intFeed As Short, ByVal sFrom As String) As Boolean
        Dim i As Short

        On Error GoTo ErrH

        For i = 1 To oProject.Cases(cState.nCurrentCase).WaterFeeds.Count
            If oProject.Cases(cState.nCurrentCase).WaterFeeds.Item(i).FeedNum = intFeed Then
                cState.nCurrentFeed = i
                ' The fraction is shown as a percent with one or two decimals. For example, 0.4
                ' becomes "40.0" and 0.1234 becomes "12.34".
                txtFeedPct.Text = Format(oProject.Cases(cState.nCurrentCase).WaterFeeds.Item(i).Feeding_Fraction * 100, "#0.0#")
                'do not show concentrations unless previously entered
                DisplayFeedingData(oProject.Cases(cState.nCurrentCase).EnterIons, "frmMain:DisplayFeedPct")
                'if there is an empty water type, then get it from database if one is stored there.
                If oProject.Cases(cState.nCurrentCase).WaterFeeds.Item(i).Water_Type = "" Then
                    ' An empty water type is filled from the description lookup for the feed's
                    ' Water_Type_ID, so later code sees a name rather than an empty string.
                    oProject.Cases(cState.nCurrentCase).WaterFeeds.Item(i).Water_Type = RosaMain.goRosa.GetDescName(RosaMain.goWaterType, oProject.Cases(cState.nCurrentCase).WaterFeeds.Item(i).Water_Type_ID)
                End If
                Exit For
            End If
        Next i

        Exit Function
ErrH:
        ' Any failure in the lookup or display is logged. The function's return value is never set
        ' in this code, so it returns False.
        RosaMain.EH.LogError(Err, "frmMain:DisplayFeedPct")
    End Function

#End Region

End Class
