Imports System.IO
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Module modSpreadControl
    ''' <summary>
    ''' Fills sheet 0 of the grid with the cost comparison for the current case. Column A holds
    ''' labels and column B holds values and formulas. Rows are addressed here by zero-based index,
    ''' but the formulas use one-based A1 references, so the cell written at nRow k is read as
    ''' B(k+1). Inserting or moving a row means renumbering every formula that points below it.
    ''' Returns the number of rows used: 53 for one pass, 88 for two. ExportSS uses that count to
    ''' place its footer.
    ''' </summary>
    Public Function FormatCostGrid(ByVal bFirstLoad As Boolean, ByRef fpSpread1 As FarPoint.Win.Spread.FpSpread, ByVal oProject As cROSAProject, ByVal pbSpread As System.Windows.Forms.ProgressBar, ByVal rbEnglish As System.Windows.Forms.RadioButton, ByVal rbmetric As System.Windows.Forms.RadioButton) As Integer

        ' nRow is the zero-based row index of the cell being written. It is set to a literal
        ' before each row instead of being incremented, so every block stands alone and the row
        ' written at index k always becomes A1 row k+1. At the end it holds the last index
        ' written: 87 for the two-pass layout and 52 for the single-pass one.
        Dim nRow As Short = 0
        ' nCol is reset to 0 before every row and never changes. Labels go in column index 0 (A)
        ' and values at nCol + 1 (B), the only two columns the sheet is given.
        Dim nCol As Short = 0
        ' color_blue is set to Yellow and marks every cell the user is meant to fill in. All
        ' formula inputs that are prices, rates or project life sit in these cells.
        Dim color_blue As Color = Color.Yellow
        ' Each of these three cell types is created once further down, and the same instance is
        ' then assigned to every value cell of that kind.
        Dim NumType As NumberCellType
        Dim CurrType As CurrencyCellType
        Dim PctType As PercentCellType
        ' Pass 1 permeate flow is held in the project's stored flow unit. It is converted only as
        ' it is written to B14, so the variable itself never changes unit.
        Dim p1FP As Double
        ' Both strings start empty and grow by one "name (count) " entry per stage. sNames2 is
        ' shown only when there are exactly two passes, in B60.
        Dim sNames1 As String = ""
        Dim sNames2 As String = ""
        ' These Integer counters start at 0. After the stage loop, v goes to B20, u to B24, x to
        ' B57 and w to B61, and the capital and replacement formulas multiply these counts by the
        ' yellow price inputs.
        Dim u As Integer
        Dim x As Integer
        Dim v As Integer
        Dim w As Integer
        ' Pressures are held as read from the project. They are converted only when written, and
        ' the factor is picked by the unit-set branch at each pressure row.
        Dim p1feedP As Double
        Dim p2feedP As Double
        Dim p1concP As Double
        Dim p2concP As Double
        ' p1rec holds the whole system's recovery and is shown in B7; pass 1's own recovery is
        ' p1perm. p2rec holds pass 2's recovery for B55.
        Dim p1rec As Double
        Dim p2rec As Double
        ' feed2 is pass 2's permeate flow. It is written to B52 after the same unit conversion as
        ' feed1, and it stays 0 when there is only one pass.
        Dim feed1 As Double
        Dim feed2 As Double
        ' Both power totals start at 0 and are first set to the main pump power before the stage
        ' loop adds boosters. That order matters: if the loop ran first, the later main-pump
        ' assignment would overwrite the booster sums.
        Dim p1power As Double
        Dim p2power As Double
        Dim p1perm As Double
        Dim nCostGridRows As Integer
        ' Counts every stage the loop visits, across all passes, starting from 0.
        Dim nTotalStages As Short = 0
        ' Loop variables for the walk over the current case's passes and, within each pass, its
        ' stages.
        Dim oSysPass As cSystemPass
        Dim oStage As cStage


        ' Any failure jumps to ErrorHandler, which returns nCostGridRows. That variable is never
        ' assigned in this function, so the caller gets 0 and the grid is left as far as it got.
        On Error GoTo ErrorHandler

        ' feed1 holds the system permeate flow. It is shown as system water production (B6), and
        ' the single-pass and total cost-of-water formulas divide by it.
        feed1 = oProject(cState.nCurrentCase).RO_System.permeate_stream.Flow.Value
        ' Recoveries are kept here as percentages, e.g. 0.75 becomes 75.
        p1rec = oProject(cState.nCurrentCase).RO_System.Recovery * 100
        ' The pass 1 feed pressure shown is the first vessel's feed pressure plus the first
        ' stage's plumbing pressure drop. Only stage 1, vessel 1 is read, so the pass needs at
        ' least one stage with one vessel or this line fails before anything is drawn.
        p1feedP = oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(1).PressureVessels(1).feed_stream.Pressure.Value + oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(1).PressDropInPlumbing.Value
        ' Pass 1 concentrate pressure comes from the pass's concentrate stream with no plumbing
        ' drop added, and it is shown in B16.
        p1concP = oProject(cState.nCurrentCase).RO_System.Passes(1).Concentrate_Stream.Pressure.Value
        ' Pass 1 recovery is scaled by 100 like the system figure. A pass recovery of 0.45 gives
        ' 45, and the brine formula then uses 1 - 45/100 = 0.55.
        p1perm = oProject(cState.nCurrentCase).RO_System.Passes(1).Recovery * 100
        ' Pass 1 permeate flow is read separately from the system permeate in feed1. Pass 1
        ' formulas read B14, while the life cycle cost and cost-of-water rows read B6.
        p1FP = oProject(cState.nCurrentCase).RO_System.Passes(1).permeate_stream.Flow.Value

        'second pass if it exists
        If cState.nPasses > 1 Then
            ' Pass 2 values are read only when there is more than one pass; otherwise they stay 0.
            ' They are displayed only when nPasses is exactly 2.
            p2feedP = oProject(cState.nCurrentCase).RO_System.Passes(2).Stages(1).PressureVessels(1).feed_stream.Pressure.Value + oProject(cState.nCurrentCase).RO_System.Passes(1).Stages(1).PressDropInPlumbing.Value
            ' The three reads below fill B54 (concentrate pressure), B55 (recovery × 100) and B52
            ' (permeate flow, the divisor of every pass 2 per-unit formula). When there are more
            ' than two passes they still come from pass 2 alone.
            p2concP = oProject(cState.nCurrentCase).RO_System.Passes(2).Concentrate_Stream.Pressure.Value
            p2rec = oProject(cState.nCurrentCase).RO_System.Passes(2).Recovery * 100
            feed2 = oProject(cState.nCurrentCase).RO_System.Passes(2).permeate_stream.Flow.Value
        End If

        ' The wait cursor covers the stage walk and all cell writes. It is set back to the arrow
        ' just before the successful return.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Starts from the pass's main pump. The loop below adds each stage's booster pump, so
        ' p1power and p2power end up as total pumping power per pass in kW.
        p1power = oProject(cState.nCurrentCase).RO_System.Passes(1).Pump.PumpPower.Value

        ' This is a single-line If. With one pass, p2power keeps its default of 0, and the stage
        ' loop adds nothing to it because every stage then belongs to pass 1.
        If cState.nPasses > 1 Then p2power = oProject(cState.nCurrentCase).RO_System.Passes(2).Pump.PumpPower.Value

        'need sheet names and total number of elements used
        ' in this project that are configurable for both summary and details data
        For Each oSysPass In oProject(cState.nCurrentCase).RO_System.Passes

            ' Stages are visited in collection order, so the product names in B23 and B60 appear
            ' in that same order.
            For Each oStage In oSysPass.Stages

                ' Stages of pass 1 go to the first set of totals, and stages of every other pass,
                ' whatever its number, go to the pass 2 totals. v and x count pressure vessels,
                ' and u and w count elements. sNames1 and sNames2 list each stage's product name
                ' followed by its elements per vessel in brackets.
                If oSysPass.PassNum = 1 Then
                    ' Only the first element of vessel 1 supplies the product name, so a stage
                    ' whose vessels hold different products shows one name. Example: a stage whose
                    ' vessel 1 holds 7 elements of product P adds "P (7) ", and the trailing space
                    ' separates it from the next entry. The stage needs at least one vessel with
                    ' one element, or the error handler takes over.
                    sNames1 = sNames1 & oStage.PressureVessels(1).Elements(1).ProdName & " (" & oStage.PressureVessels(1).Elements.Count & ") "
                    v = v + oStage.Num_PVs
                    ' Elements are counted as vessel 1's element count times the stage's vessel
                    ' count, which assumes every vessel in a stage holds the same number. Example:
                    ' 10 vessels of 7 elements add 70.
                    u = u + (oStage.PressureVessels(1).Elements.Count * oStage.Num_PVs)
                    ' Booster power is added on top of the pass pump read earlier. Example: a 250
                    ' kW main pump plus stage boosters of 0 and 30 kW gives 280 kW in B31.
                    p1power = p1power + oStage.BoosterPump.PumpPower.Value
                Else
                    ' The same accumulation runs for every stage outside pass 1. With exactly two
                    ' passes these totals land in B60 (names), B57 (vessels), B61 (elements) and
                    ' B68 (power).
                    sNames2 = sNames2 & oStage.PressureVessels(1).Elements(1).ProdName & " (" & oStage.PressureVessels(1).Elements.Count & ") "
                    x = x + oStage.Num_PVs
                    w = w + (oStage.PressureVessels(1).Elements.Count * oStage.Num_PVs)
                    p2power = p2power + oStage.BoosterPump.PumpPower.Value
                End If
                ' Incremented once per stage, for stages of every pass alike.
                nTotalStages += 1
            Next
        Next


        ' Progress steps only show how far the build has got; they do not track row counts.
        pbSpread.Value = 10

        ' The fixed 500-pixel width leaves 68 pixels beyond the two columns' combined 246 + 186 =
        ' 432.
        fpSpread1.Width = 500
        ' Height follows the main tab control so the grid fits inside the tab.
        fpSpread1.Height = frmNewMain.TabControl1.Height * 0.92


        ' The horizontal scroll bar stays visible even when both columns fit.
        fpSpread1.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Always
        ' 99 rows covers the 88 rows of the two-pass layout. ExportSS raises RowCount when it
        ' appends its footer.
        fpSpread1.Sheets(0).ColumnCount = 2
        fpSpread1.Sheets(0).RowCount = 99
        fpSpread1.Sheets(0).Columns(0).Width = 246
        fpSpread1.Sheets(0).Columns(1).Width = 186
        ' Centering applies to the whole of column B: numbers, formula results, the header value
        ' cells and the product-name strings.
        fpSpread1.Sheets(0).Columns(1).HorizontalAlignment = CellHorizontalAlignment.Center
        ' Replace mode lets the user type straight over an input cell instead of appending to its
        ' text.
        fpSpread1.EditMode = True
        fpSpread1.EditModeReplace = True

        ' A single flat black GridLine object is assigned to both the vertical and the horizontal
        ' grid lines.
        Dim gridLine As FarPoint.Win.Spread.GridLine = New FarPoint.Win.Spread.GridLine(GridLineType.Flat, Color.Black)
        fpSpread1.Sheets(0).VerticalGridLine = gridLine
        fpSpread1.Sheets(0).HorizontalGridLine = gridLine

        'change enter key movement in spread
        Dim im As New FarPoint.Win.Spread.InputMap
        ' Put rebinds Enter in the WhenAncestorOfFocused map fetched on this line, and every other
        ' key keeps its existing binding.
        im = fpSpread1.GetInputMap(FarPoint.Win.Spread.InputMapMode.WhenAncestorOfFocused)
        ' Enter moves down one row, so the user can step through the input cells of column B
        ' without leaving the column.
        im.Put(New FarPoint.Win.Spread.Keystroke(Keys.Enter, Keys.None), FarPoint.Win.Spread.SpreadActions.MoveToNextRow)

        'set auto calculation
        fpSpread1.ActiveSheet.AutoCalculation = True


        ' Cell types shared by the value cells: numbers and dollar amounts to two decimals, and
        ' percent. Auto calculation is on, so every formula cell recomputes as soon as an input
        ' cell changes.
        NumType = New NumberCellType
        ' Two decimals apply to flows, pressures, recoveries, kW and kWh figures alike. The vessel
        ' and element counts in B20, B24, B57 and B61 get no cell type and show as written.
        NumType.DecimalPlaces = 2
        CurrType = New CurrencyCellType
        ' The dollar sign is set explicitly rather than taken from the culture, so zh-CN also
        ' shows $.
        CurrType.CurrencySymbol = "$"
        CurrType.DecimalPlaces = 2
        ' The percent type is used for one cell only, the pass 1 energy recovery efficiency input
        ' in B18.
        PctType = New PercentCellType

        'Project ID
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            ' Labels come from resources r1 to r88 only when the culture name is exactly zh-CN;
            ' every other culture, including other Chinese cultures, gets the English text. The
            ' single-pass totals reuse r85 to r88 from the two-pass layout, so those keys must
            ' suit both.
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r1")
        Else
            ' Resource key numbers follow the A1 row of the two-pass layout: r1 labels A1, r14
            ' labels A14 and r88 labels A88.
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Project Identification"
        End If

        ' Bold Arial 10 in white on black marks the top-level headers at indexes 0, 3 and 7, plus
        ' the Total System header at 84 or 49.
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        ' Black rows are section headers. Their value cell is blacked out as well and holds
        ' nothing.
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Black

        'Proj Name
        nRow = 1
        ' B2 shows the project name from oProject itself, which is not indexed by case, so the
        ' same name appears for every case.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r2")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Project Name"
        End If

        ' Rows without a unit use black text. Rows that carry a unit take red or blue instead,
        ' depending on the unit radio buttons.
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black

        ' Light grey value cells hold figures copied from the project and yellow ones are inputs.
        ' Formula results are mostly white.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = oProject.Proj_Name

        'Project Case
        nRow = 2
        ' B3 shows the case index used for every oProject(...) read in this function, written as
        ' text.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r3")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Case #"
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black

        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = cState.nCurrentCase.ToString

        'Proj OverView
        nRow = 3
        ' The Project Overview header in A4 opens the block B5 to B7: unit set, system production
        ' and system recovery.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r4")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Project Overview"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Black

        'Unit set

        nRow = 4
        ' B5 only labels the unit set, and no formula reads it. The US and metric formula versions
        ' are chosen in code by rbEnglish, not by this cell.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r5")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Unit set for economic evaluation"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White

        ' Red text marks US units and blue marks metric, on both label and value, so each figure
        ' shows which unit set it uses.
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = "kgal-psi-gpm"
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            ' The unit set shown follows the radio buttons, not the project's own unit set. Values
            ' below are converted from the project's stored unit to the chosen one.
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = "m³-m³/h-bar"
        End If

        'Flow Rate
        nRow = 5
        ' B6, system production, is the divisor of the life cycle cost in B49 and of the
        ' cost-of-water rows. A zero flow therefore makes those cells divide by zero.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r6")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "System water production"
        End If
        If rbEnglish.Checked = True Then
            ' The unit suffix is appended after the label text is chosen, so the localized zh-CN
            ' label gets the same " (gpm)" or " (m³/h)" ending.
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (gpm)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (m³/h)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray

        'convert flow rates from system default
        If oProject.Unit.ID <= 2 Then 'us spx setup
            ' Unit IDs 1 and 2 are US sets and higher IDs are metric. IDs 1 and 3 store flow in
            ' the unit shown. ID 2 is divided by 24*60, turning a per-day figure into per minute,
            ' and the other metric IDs are divided by 24, turning per day into per hour.
            If rbEnglish.Checked = True Then
                'US
                If oProject.Unit.ID = 1 Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1 / 24 / 60
                End If
            Else 'metric
                If oProject.Unit.ID = 1 Then
                    ' 1 gpm is 0.2271 m³/h, so 100 gpm shows as 22.71 m³/h.
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1 * 0.2271
                Else
                    ' A per-day US flow is first brought to gpm, then to m³/h: 144,000 gpd becomes
                    ' 100 gpm, then 22.71 m³/h.
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1 / 24 / 60 * 0.2271
                End If
            End If
        Else 'metric
            If rbmetric.Checked = True Then
                'metric
                If oProject.Unit.ID = 3 Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1 / 24
                End If
            Else 'english
                If oProject.Unit.ID = 3 Then
                    ' 1 m³/h is about 4.403 gpm, so 22.71 m³/h shows as about 100 gpm.
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1 * 4.403
                Else
                    ' m³/d is first brought to m³/h, then to gpm: 2,400 m³/d becomes 100 m³/h,
                    ' then 440.3 gpm.
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed1 / 24 * 4.403
                End If
            End If
        End If
        ' The number cell type lets formulas such as those reading B6 use this text as a number
        ' and shows it to two decimals.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        'flow recovery
        nRow = 6
        ' B7 is the system's recovery, not pass 1's; pass 1's own value sits in B17, where the
        ' brine formula reads it.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r7")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "System recovery (%)"
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black

        ' System recovery is shown as a percentage in B7; no formula reads it.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1rec
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        ' The progress bar reaches 20 once the project block is written and before the economic
        ' inputs begin.
        pbSpread.Value = 20

        'Proj Econ Inputs
        nRow = 7
        ' The black header in A8 opens the three inputs B9 to B11, which every per-unit, PV and
        ' cost-of-water formula in both passes depends on.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r8")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Project Economic Variables"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Black

        nRow = 8
        ' B9 project life is written as the text "10". A life of 0 makes the divisor of every
        ' per-unit capital, life cycle cost and cost-of-water formula zero.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r9")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Project Life (years)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        ' Inputs default to a 10-year project life (B9), a 10 % interest rate (B10) and 0.08 $/kWh
        ' power (B11). Every PV and per-unit formula reads these three cells.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = "10"

        nRow = 9
        ' The PV rows use B10/100 as the yearly rate over B9 years. By the standard PV definition,
        ' a 0 % rate gives plain annual cost × years, e.g. $12,614 × 10 = $126,140.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r10")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Interest rate (%)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' The rate is entered as a percentage; the PV formulas divide B10 by 100.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = "10"
        nRow = 10
        ' B11 feeds B37 for pass 1 and B72 for pass 2. Raising it from 0.08 to 0.10 raises both
        ' energy expenses, and the annual and NPV figures built on them, by a quarter.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r11")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Power cost ($kWh)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Power cost is per kWh. Energy expense multiplies it by net specific energy, so kWh per
        ' unit of water times $/kWh gives $ per unit of water.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = ".08"

        'Pass 1
        nRow = 11
        ' The maroon header in A12 opens the pass 1 block, which runs through the Pass 1 Total
        ' rows A47 to B49.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r12")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Maroon
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Maroon

        'Proj Estimate Results
        nRow = 12
        ' The gray sub-header in A13 heads pass 1's design results, B14 to B18.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r13")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Projection Results"
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

        nRow = 13
        ' B14 receives p1FP after the same unit branch as the system flow in B6. A zero pass flow
        ' makes B28, B43 and the annual cost in B35 degenerate, since they divide or multiply by
        ' it.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r14")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 permeate production"
        End If

        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (gpm)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (m³/h)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray

        ' Same flow conversions as the system production row. B14 is the flow that the pass 1
        ' per-unit cost formulas divide by.
        If oProject.Unit.ID <= 2 Then 'us spx setup
            If rbEnglish.Checked = True Then
                If oProject.Unit.ID = 1 Then
                    ' Example for unit ID 1 shown in metric: 80 gpm × 0.2271 = 18.17 m³/h.
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP / 24 / 60
                End If
            Else
                If oProject.Unit.ID = 1 Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP * 0.2271
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP / 24 / 60 * 0.2271
                End If
            End If
        Else 'metric
            If rbmetric.Checked = True Then
                If oProject.Unit.ID = 3 Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP / 24
                End If
            Else
                If oProject.Unit.ID = 3 Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP * 4.403
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1FP / 24 * 4.403
                End If
            End If
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 14
        ' B15 is display only; no formula reads the pass 1 feed pressure.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r15")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 feed pressure"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (psi)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (bar)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray

        ' Pressure conversion depends only on whether the project unit set is US or metric. psi to
        ' bar uses 0.0689 (150 psi becomes 10.34 bar), and bar to psi uses 14.508 (10 bar becomes
        ' 145.08 psi).
        If oProject.Unit.ID <= 2 Then 'us spx setup
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1feedP
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1feedP * 0.0689
            End If
        Else
            If rbmetric.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1feedP
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1feedP * 14.508
            End If
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 15
        ' B16 is display only as well; the concentrate pressure feeds no formula.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r16")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 concentrate pressure"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (psi)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (bar)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray

        If oProject.Unit.ID <= 2 Then 'us spx setup

            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1concP
            Else
                ' Example for a US project shown in metric: 140 psi × 0.0689 = 9.65 bar.
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1concP * 0.0689
            End If
        Else
            If rbmetric.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1concP
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1concP * 14.508
            End If
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 16
        ' B17 stays black on white because a percentage has no unit-set colour. It is the B$17
        ' that the brine recovery formula reads.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r17")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 recovery (%)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Pass 1 recovery percentage (B17); the brine energy recovery formula reads it.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1perm
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 17
        ' B18 is the only input in the pass 1 results block. It is yellow and typed as a
        ' percentage, so a stored value of 0.9 shows as 90 %.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r18")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 energy recovery efficiency (%)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black

        ' Energy recovery efficiency (B18) is left empty, so the brine recovery formula gives 0
        ' until the user enters a value.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = PctType
        ' The progress bar reaches 30 once the pass 1 results rows are written.
        pbSpread.Value = 30


        'Proj Capital Dat
        nRow = 18
        ' The gray header in A19 heads the pass 1 capital block, B20 to B28.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r19")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Capital Expense"
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

        nRow = 19
        ' B20 holds v as text, e.g. "20" for two stages of 12 and 8 vessels.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r20")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 pressure vessels"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Vessel count in B20; B22 multiplies it by the vessel price in B21.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = v.ToString

        nRow = 20
        ' B21 is the pass 1 vessel price. Pass 2 has its own price input in B58, so the two passes
        ' can be priced differently.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r21")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pressure vessel cost ($/vessel)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Price inputs start at 0, so capital and replacement figures stay 0 until the user enters
        ' prices.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = "0"

        nRow = 21
        ' B22 is a formula cell, in white. With the default price of 0 in B21 it shows $0.00.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r22")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 capital for pressure vessels"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Vessels times price per vessel, e.g. 20 × $1,000 = $20,000.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B20*B21"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 22
        ' B23 holds sNames1, e.g. "P (7) Q (6) " for a two-stage pass. It is display only.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r23")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Product"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' The pass's product names, one entry per stage; for display only.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = sNames1

        nRow = 23
        ' B24 holds u, an Integer that is turned into text on assignment. Both B26 (capital) and
        ' B41 (yearly replacement) multiply it.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r24")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 total elements"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = u

        nRow = 24
        ' The element price in B25 gets the currency type before its "0" is written, so it shows
        ' $0.00.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r25")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Element cost ($/element)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = "0"

        nRow = 25
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r26")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 capital for elements ($)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Total elements (B24) times price per element (B25), e.g. 140 × $500 = $70,000.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B24*B25"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 26
        ' B27, the pass capital in dollars, feeds B28 and B48, and through the totals it also
        ' feeds B51 (one pass) or B86 (two passes).
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r27")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 capital ($)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Pass capital is vessel capital (B22) plus element capital (B26). B27 is also the capital
        ' the total-system rows pick up.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B22+B26"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 27
        ' B28's unit suffix is appended with no space. The formula below is picked by the same
        ' rbEnglish test as the label, so the label's unit and the formula's unit always agree.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r28")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 capital"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & "($/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & "($/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        If rbEnglish.Checked = True Then
            ' Spreads the one-time capital over all water made in the project life; the capital is
            ' not discounted. In US units, kgal over the life is gpm/1000 × 525,600 minutes a year
            ' × years. Example: $200,000 at 100 gpm over 10 years gives 200,000 × 1000 / 100 /
            ' 5,256,000, about $0.38/kgal. Metric uses hours instead: $200,000 / 22.71 m³/h /
            ' 87,600 h is about $0.10/m³.
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B27*1000/B14/(60*24*365*B9)"
        Else
            ' The metric form counts m³ over the life as B14 m³/h × 24 × 365 × B9. There is no
            ' ×1000 because the price is per m³, not per thousand units.
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B27/B14/(24*365*B9)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType


        nRow = 28
        ' The gray header in A29 opens operating expense, which runs through the subtotal rows to
        ' B46.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r29")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Operating Expense"
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 29
        ' The gray sub-header in A30 covers the power rows B31 to B37.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r30")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Power"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

        nRow = 30
        ' B31 holds p1power: the pass 1 main pump plus every pass 1 stage booster.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r31")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 pumping power (kW)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        ' Pumping power in kW, including booster pumps; shown only, no formula reads B31.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p1power
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 31
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r32")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 pump specific energy"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (kWh/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (kWh/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
        ' Pass specific energy as computed for the design (B32). Net energy in B34 subtracts the
        ' brine recovery credit from it. The design's figure is per kgal for the US unit sets and
        ' per m³ for the metric ones (1 kgal is 3.785412 m³).
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = oProject(cState.nCurrentCase).RO_System.Passes(1).SpecificEnergy * IIf(oProject.Unit.ID <= 2, IIf(rbEnglish.Checked, 1, 1 / 3.785412), IIf(rbEnglish.Checked, 3.785412, 1))
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 32
        ' Traced: with B18 = 0.9 and B17 = 45, 137.5 × 0.9 × 0.55 = 68.06. Dividing by 9.510198
        ' gives 7.16 kWh/kgal, and dividing by 35.9 gives 1.90 kWh/m³. A recovery of 100 or an
        ' empty or zero efficiency gives 0.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r33")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Brine energy recovery"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (kWh/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            ' The brine recovery credit reads efficiency B$18 and recovery B$17, with row-absolute
            ' references. Only the final divisor differs between the US and metric versions.
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "137.5*B$18*(1-B$17/100)/9.510198"
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (kWh/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "137.5*B$18*(1-B$17/100)/35.9"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 33
        ' Example: 3.5 − 0.5 = 3.0 kWh/kgal. A credit larger than B32 gives a negative B34, and
        ' that sign carries on into B37, B35, B36 and the pass totals.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r34")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 net energy consumption"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (KWh/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (KWh/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Net energy is pump specific energy (B32) minus the brine recovery credit (B33), per kgal
        ' or m³ as labelled.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B32-B33"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        ' The progress bar reaches 40 after the energy rows.
        pbSpread.Value = 40

        nRow = 34
        ' B35 is the yearly cost that the PV in B36 treats as a level payment. It is 0 whenever
        ' either the pass flow or the energy expense is 0.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r35")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 net energy cost ($/year)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Annual energy cost is kgal made per year times energy expense per kgal (B37). gpm/1000 ×
        ' 60 × 24 × 365 gives kgal a year: 100 gpm makes 52,560 kgal, which at $0.24/kgal costs
        ' $12,614 a year. B37 is filled two rows below, and auto calculation resolves the forward
        ' reference. Metric: m³/h × 24 × 365 gives m³ a year, times energy expense per m³.
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "(B14/1000)*(60/1)*(24/1)*(365/1)*B37"
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B14*(24/1)*(365/1)*B37"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 35
        ' B36 uses the number type, not the currency type, so it shows a plain two-decimal number
        ' while the other NPV rows show dollars.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r36")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Energy expense NPV ($)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' -PV(rate, years, annual cost) gives the present value of the yearly cost, and the minus
        ' sign makes it positive. At 10 % over 10 years the factor is about 6.1446, so $12,614 a
        ' year becomes about $77,508.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "-PV(B10/100,B9,B35)"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

        nRow = 36
        ' B37 is per unit of water. It is read by both B35 (annual cost) and B46 (per-unit
        ' operating expense).
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r37")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 energy expense "
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Net energy (B34) times power cost (B11), e.g. 3 kWh/kgal × $0.08 = $0.24/kgal.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B34*B11"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 37
        ' The gray header in A38 heads the pass 1 replacement rows, B39 to B43.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r38")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Membrane replacement cost"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

        nRow = 38
        ' B39 gets its default through Value as the number 13, not as text like the economic
        ' inputs above.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r39")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 replacement rate (%/year)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        ' 13 means 13 % of the pass's elements are replaced each year; the formula divides it by
        ' 100.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Value = 13

        nRow = 39
        ' The replacement price in B40 starts at 0, so B41 to B43 show 0 until a price is entered.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r40")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Replacement price ($/element)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Value = 0


        nRow = 40
        ' B41 is the yearly replacement cost; B42 discounts it over B9 years at B10 percent.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r41")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 replacement cost for elements ($/year)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Elements (B24) × rate (B39/100) × price (B40), e.g. 140 × 0.13 × $500 = $9,100 a year.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B24*(B39/100)*B40"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 41
        ' Example: $9,100 a year at 10 % for 10 years gives a present value of about $55,916.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r42")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 replacement membrane NPV ($)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Same present-value step as the energy expense: yearly replacement cost over the project
        ' life at the entered rate.
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "-PV(B10/100,B9,B41)"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 42
        ' B43 is per unit of pass 1 permeate, so it shares B14 as its divisor with B28.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r43")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 membrane replacement expense"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            ' Annual replacement cost divided by water made in a year: $9,100 × 1000 / (100 gpm ×
            ' 525,600) is about $0.173/kgal. The metric version divides by m³/h × 8,760 hours.
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B$41*1000/(B14*60*24*365)"
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B$41/(B14*24*365)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 43
        ' The gray header in A44 heads the pass 1 subtotals, B45 and B46.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r44")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Operating expense subtotal"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

        nRow = 44
        ' B45 is a present value in dollars. It feeds B48 and the total operating NPV: B52 in the
        ' single-pass layout or B87 in the two-pass one.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r45")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 operating expense NPV ($)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Operating NPV is energy NPV (B36) plus replacement NPV (B42).
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B36+B42"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 45
        ' B46 adds two per-unit figures, e.g. $0.24 + $0.17 = $0.41/kgal. It is shown only, and no
        ' total reads it.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r46")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 operating expense per"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " kgal"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " m³"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        ' Per-unit operating expense is energy per unit (B37) plus replacement per unit (B43).
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B37+B43"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        ' The progress bar reaches 50 when pass 1 is complete.
        pbSpread.Value = 50

        nRow = 46
        ' The gray header in A47 heads the pass 1 totals, B48 and B49.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r47")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 Total"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

        nRow = 47
        ' B48 adds capital in dollars (B27) to the operating present value (B45), e.g. $150,000 +
        ' $100,000 = $250,000.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r48")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 1 cost NPV ($)"
        End If

        fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B27+B45"
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        nRow = 48
        ' Example: $250,000 × 1000 / 100 gpm / 5,256,000 is about $0.48/kgal. In metric, $250,000
        ' / 22.71 m³/h / 87,600 h is about $0.13/m³.
        nCol = 0
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r49")
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Life Cycle Cost"
        End If
        If rbEnglish.Checked = True Then
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            ' Divides the value in B48 by water made over the project life at system production B6
            ' and project life B9.
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B48*1000/B6/(60*24*365*B9)"
        Else
            fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B48/B6/(24*365*B9)"
        End If
        fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

        ' The pass 2 rows and the two-pass totals are written only for exactly two passes.
        ' Otherwise the totals go straight below pass 1, starting at row index 49. Rows from 49 on
        ' mean different things in the two layouts, so formulas from one branch cannot be copied
        ' into the other.
        If cState.nPasses = 2 Then

            ' Pass 2 repeats pass 1's layout but has no efficiency or brine rows. Its addresses
            ' sit 38 rows below pass 1's through B55, 37 rows below through B69, and 35 rows below
            ' from the annual energy cost on (B35 becomes B70, B48 becomes B83).
            nRow = 49
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r50")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Maroon
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Maroon

            nRow = 50
            ' The gray sub-header in A51 heads the pass 2 results, B52 to B55.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r51")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Projection Results"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

            nRow = 51
            ' B52 is written from feed2 through the same unit branch as B6 and B14.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r52")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 permeate production"
            End If

            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (gpm)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (m³/h)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray

            ' Same flow conversions as pass 1; B52 is the flow the pass 2 per-unit formulas divide
            ' by.
            If oProject.Unit.ID <= 2 Then 'us spx setup
                If rbEnglish.Checked = True Then
                    If oProject.Unit.ID = 1 Then
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2
                    Else
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2 / 24 / 60
                    End If
                Else
                    If oProject.Unit.ID = 1 Then
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2 * 0.2271
                    Else
                        ' Example for unit ID 2 shown in metric: 28,800 / 24 / 60 = 20, and 20 ×
                        ' 0.2271 = 4.54 m³/h.
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2 / 24 / 60 * 0.2271
                    End If
                End If
            Else 'metric
                If rbmetric.Checked = True Then
                    If oProject.Unit.ID = 3 Then
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2
                    Else
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2 / 24
                    End If
                Else
                    If oProject.Unit.ID = 3 Then
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2 * 4.403
                    Else
                        ' Example for a metric project with ID other than 3, shown in US units:
                        ' 480 / 24 = 20 m³/h, and 20 × 4.403 = 88.06 gpm.
                        fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = feed2 / 24 * 4.403
                    End If
                End If
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

            nRow = 52
            ' B53 shows p2feedP converted; like B15 it is display only.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r53")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 feed pressure"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (psi)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (bar)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If

            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            If oProject.Unit.ID <= 2 Then 'us spx setup
                If rbEnglish.Checked = True Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2feedP
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2feedP * 0.0689
                End If
            Else
                If rbmetric.Checked = True Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2feedP
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2feedP * 14.508
                End If
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

            nRow = 53
            ' B54, the pass 2 concentrate pressure, is display only.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r54")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 concentrate pressure "
            End If

            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (psi)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (bar)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If

            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            If oProject.Unit.ID <= 2 Then 'us spx setup
                If rbEnglish.Checked = True Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2concP
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2concP * 0.0689
                End If
            Else
                If rbmetric.Checked = True Then
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2concP
                Else
                    fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2concP * 14.508
                End If
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

            nRow = 54
            ' B55 is display only; pass 2 has no brine row that would read it.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r55")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 recovery (%)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2rec
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

            nRow = 55
            ' The gray header in A56 heads the pass 2 capital block, B57 to B65.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r56")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Capital Expense"
            End If

            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

            nRow = 56
            ' B57 holds x as text, the pass 2 vessel count that B59 multiplies.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r57")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 pressure vessels"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = x.ToString

            nRow = 57
            ' The pass 2 vessel price in B58 is set through Value as 0 and gets no cell type,
            ' whereas B21 receives the text "0".
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r58")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pressure vessel cost ($/vessel)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Value = 0

            nRow = 58
            ' B59 example: 8 vessels × $1,000 = $8,000.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r59")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 capital for pressure vessels"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B57*B58"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 59
            ' B60 lists pass 2's stages as "name (count) " entries and is display only.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r60")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Product"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = sNames2

            nRow = 60
            ' B61 holds w, which both B63 and B76 multiply.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r61")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 total elements"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = w

            nRow = 61
            ' The pass 2 element price in B62 uses the currency type and starts at 0.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r62")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Element cost ($/element)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Value = 0

            nRow = 62
            ' B63 example: 42 elements × $500 = $21,000.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r63")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 capital for elements ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            ' Pass 2 elements (B61) × element price (B62).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B61*B62"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 63
            ' B64 feeds B65, the pass 2 cost NPV in B83, and total capital in B86.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r64")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 capital ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            ' Pass 2 capital is vessel capital (B59) plus element capital (B63).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B59+B63"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 64
            ' The US formula below spreads capital over pass 2's output: $50,000 × 1000 / 20 gpm /
            ' 5,256,000 is about $0.48/kgal.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r65")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 capital"
            End If

            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & "($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & "($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            If rbEnglish.Checked = True Then
                ' Same capital spreading as pass 1, using pass 2 permeate (B52) and project life
                ' (B9).
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B64*1000/B52/(60*24*365*B9)"
            Else
                ' Metric example: $50,000 / 4.54 m³/h / 87,600 h is about $0.13/m³.
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B64/B52/(24*365*B9)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 65
            ' The gray headers in A66 and A67 open pass 2's operating and power rows, B68 to B72.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r66")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Operating Expense"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 66
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r67")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Power"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

            nRow = 67
            ' B68 holds p2power, pass 2's main pump plus its stage boosters. It is display only.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r68")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 pumping power (kW)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = p2power
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

            nRow = 68
            ' B69 uses the same IIf unit factor as B32: 0.8 kWh/m³ from a metric design shows as
            ' 0.8 × 3.785412, about 3.03 kWh/kgal.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r69")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 pump specific energy"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (kWh/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " (kWh/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.LightGray
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Text = oProject(cState.nCurrentCase).RO_System.Passes(2).SpecificEnergy * IIf(oProject.Unit.ID <= 2, IIf(rbEnglish.Checked, 1, 1 / 3.785412), IIf(rbEnglish.Checked, 3.785412, 1))
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = NumType

            nRow = 69
            ' Example: 20 gpm makes 10,512 kgal a year, which at $0.20/kgal in B72 costs
            ' $2,102.40.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r70")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 net energy cost ($/year)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Pass 2 has no brine recovery rows. Its annual energy cost is kgal (m³) of pass 2
            ' permeate a year times energy expense per kgal (m³) (B72), which is filled below.
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "(B52/1000)*(60/1)*(24/1)*(365/1)*B72"
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B52*(24/1)*(365/1)*B72"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            ' The progress bar reaches 70, a step taken on the two-pass path only.
            pbSpread.Value = 70

            nRow = 70
            ' B71 discounts B70: $2,102.40 × 6.1446 is about $12,918.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r71")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 energy expense NPV ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "-PV(B10/100,B9,B70)"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 71
            ' Example: 2.5 kWh/kgal × $0.08 = $0.20/kgal, the figure that B70 multiplies.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r72")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Energy expense"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Pass 2 energy per unit is pump specific energy (B69) × power cost (B11).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B69*B11"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 72
            ' The gray header in A73 heads the pass 2 replacement rows, B74 to B78.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r73")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Membrane replacement cost"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

            nRow = 73
            ' B74 gets its default as the string "13", while B39 got the number 13.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r74")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 replacement rate (%/year)"
            End If

            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Value = "13"

            nRow = 74
            ' The pass 2 replacement price in B75 starts at 0, so B76 to B78 show 0 until it is
            ' entered.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r75")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Replacement price ($/element)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = color_blue
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Value = 0
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 75
            ' B76 example: 42 × 0.13 × $500 = $2,730 a year.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r76")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 replacement cost for elements ($/year)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Pass 2 elements (B61) × rate (B74/100) × price (B75).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B61*(B74/100)*B75"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 76
            ' B77 example: $2,730 × 6.1446 is about $16,775.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r77")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 replacement membrane NPV ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "-PV(B10/100,B9,B76)"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 77
            ' US example: $2,730 × 1000 / (20 gpm × 525,600) is about $0.26/kgal. The metric
            ' version divides by m³/h × 8,760 instead.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r78")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 membrane replacement expense"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B$76*1000/(B52*60*24*365)"
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B$76/(B52*24*365)"

            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 78
            ' The gray header in A79 heads the pass 2 subtotals, B80 and B81.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r79")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Operating expense subtotal"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

            nRow = 79
            ' B80 feeds the pass 2 cost NPV in B83 and the total operating NPV in B87.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r80")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 operating expense NPV ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Pass 2 energy NPV (B71) + replacement NPV (B77).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B71+B77"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 80
            ' B81 example: $0.20 + $0.26 = $0.46/kgal. It is shown only, and no total reads it.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r81")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 operating expense"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Pass 2 energy per unit (B72) + replacement per unit (B78).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B72+B78"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 81
            ' The gray header in A82 heads the pass 2 totals, B83 and B84.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r82")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 Total"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Gray
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Gray

            nRow = 82
            ' B83 example: $50,000 + ($12,918 + $16,775) = $79,693.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r83")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Pass 2 cost NPV ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Pass 2 capital (B64) + pass 2 operating NPV (B80).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B64+B80"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 83
            ' B84 divides by pass 2 permeate B52, while pass 1's B49 divides by system production
            ' B6. Example: $79,693 × 1000 / 20 / 5,256,000 is about $0.76/kgal.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r84")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Life Cycle Cost"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B83*1000/B52/(60*24*365*B9)"
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B83/B52/(24*365*B9)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 84
            ' The black header in A85 opens the two-pass totals, B86 to B88.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r85")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Total System"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Black

            nRow = 85
            ' B86 example: $200,000 + $50,000 = $250,000.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r86")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Capital"
            End If

            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Total capital is pass 1 capital (B27) plus pass 2 capital (B64).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B27+B64"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 86
            ' B87 adds the two passes' operating NPVs, both already in present-value dollars.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r87")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Operating expense NPV ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' Total operating NPV is pass 1 (B45) plus pass 2 (B80).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B45+B80"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            ' The progress bar reaches 90 before the last two-pass row. The single-pass path has
            ' no step between 50 and 100.
            pbSpread.Value = 90

            nRow = 87
            ' Metric example: $320,000 / (22.71 m³/h × 8,760 × 10) is about $0.16/m³.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r88")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Cost of water NPV"
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
                ' Cost of water is total capital (B86) plus total operating NPV (B87), divided by
                ' water made at system production B6 over the project life. Example: ($200,000 +
                ' $120,000) / (0.1 kgal/min × 525,600 × 10) = 320,000 / 525,600, about $0.61/kgal.
                ' The metric version uses m³/h × 8,760 × years.
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "(B86+B87)/((B6/1000)*60*24*365*B9)"
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "(B86+B87)/(B6*24*365*B9)"

            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType
        Else
            ' Single-pass totals start right after pass 1, so this layout ends at row index 52 and
            ' returns 53 rows.
            nRow = 49
            ' In the single-pass layout the black header sits in A50, and B51 to B53 carry the
            ' totals.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r85")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Total System"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.Black


            nRow = 50
            ' B51 repeats B27 through a formula, so it follows any change to the pass 1 prices.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r86")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Capital"
            End If

            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' With one pass, total capital is pass 1 capital (B27).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B27"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 51
            ' B52 repeats B45 in the same way. In this layout B52 is a total, while in the
            ' two-pass layout the same address holds pass 2 permeate.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r87")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Operating expense NPV ($)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Black
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            ' With one pass, total operating NPV is pass 1 operating NPV (B45).
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "B45"
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType

            nRow = 52
            ' With one pass, B53 works out equal to B49, because B48 is B27 + B45 and both
            ' formulas divide by B6 over B9 years. Example: $250,000 / (0.1 × 525,600 × 10) is
            ' about $0.48/kgal.
            nCol = 0
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = rm.GetString("r88")
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = "Cost of water NPV "
            End If
            If rbEnglish.Checked = True Then
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/kgal)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Red
                ' Same cost-of-water formula as the two-pass layout, using pass 1 capital and
                ' operating NPV only.
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "(B27+B45)/((B6/1000)*60*24*365*B9)"
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Red
            Else
                fpSpread1.Sheets(0).Cells(nRow, nCol).Text = fpSpread1.Sheets(0).Cells(nRow, nCol).Text & " ($/m³)"
                fpSpread1.Sheets(0).Cells(nRow, nCol).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).ForeColor = Color.Blue
                fpSpread1.Sheets(0).Cells(nRow, nCol + 1).Formula = "(B27+B45)/(B6*24*365*B9)"
            End If
            fpSpread1.Sheets(0).Cells(nRow, nCol).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).BackColor = Color.White
            fpSpread1.Sheets(0).Cells(nRow, nCol + 1).CellType = CurrType
        End If

        ' Both layouts end with the progress bar at 100. A value outside the bar's
        ' Minimum..Maximum would throw and land in ErrorHandler.
        pbSpread.Value = 100
        ' Visible is set only on the successful path; the error path leaves it as the caller had
        ' it.
        fpSpread1.Visible = True
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
        ' nRow is the last row index written (87 or 52), so nRow + 1 is the row count.
        Return nRow + 1

ErrorHandler:
        ' Err and the "module:method" tag are passed to EH.LogError. This handler shows nothing to
        ' the user.
        EH.LogError(Err, "modSpreadControl:FormatCostGrid")

        Return nCostGridRows
    End Function

    ''' <summary>
    ''' Asks for an .xls file name, writes a fixed 17-line disclaimer below the grid, and saves the
    ''' grid as an Excel file. nCostGridRows must be the row count returned by FormatCostGrid, or
    ''' the footer can land on top of cost rows.
    ''' </summary>
    Public Sub ExportSS(ByRef fpSpread1 As FarPoint.Win.Spread.FpSpread, ByVal nCostGridRows As Integer)

        Dim exportStream As Stream = Nothing
        ' nBlankRow is the row index of the next footer line. Each write is followed by an
        ' increment, except the last, so afterwards it points at the final footer row.
        Dim nBlankRow As Integer
        ' A new SaveFileDialog, held in a variable named OpenFileDialog, is created on each call.
        ' Its ShowDialog result decides whether anything is written.
        Dim OpenFileDialog As New SaveFileDialog

        ' The footer starts two rows after the last cost row, leaving two empty rows. Example: an
        ' 88-row grid puts the footer at rows 90 to 106.
        nBlankRow = nCostGridRows + 2

        ' Any failure, including a file that cannot be written, is shown as a message box and not
        ' passed on.
        On Error GoTo ErrorHandler

        ' The filter offers .xls only. OverwritePrompt keeps its default, so the dialog asks
        ' before an existing file is replaced.
        OpenFileDialog.DefaultExt = ".xls"
        OpenFileDialog.Filter = "Excel files (*.xls)|*.xls"
        OpenFileDialog.FilterIndex = 2
        ' RestoreDirectory puts the process's current directory back once the dialog closes, so
        ' browsing here does not move relative paths used elsewhere.
        OpenFileDialog.RestoreDirectory = True

        ' Cancelling the dialog leaves the grid as it was and shows no message.
        If OpenFileDialog.ShowDialog() = DialogResult.OK Then
            ' RowCount is set to hold exactly the 17 footer lines, so adding a line means raising
            ' 17. The text goes into the live grid, so it stays visible after export. Exporting
            ' again with the same row count overwrites the same rows.
            fpSpread1.Sheets(0).RowCount = nBlankRow + 17
            ' Footer lines go into column A only, one line of prose per row. With a count of 0, as
            ' FormatCostGrid returns after an error, they start at index 2 and RowCount becomes
            ' 19.
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "The Element Value Analysis (EVA) tool has been added to ROSA to allow for a snapshot"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "economic comparison of different elements operating in the same system under the same"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "operating parameters.  While RO system modeling software historically provides a"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "snapshot comparison of the performance parameters such as feed pressure and permeate"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "quality, EVA provides an added dimension allowing the system designer to also evaluate"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "the impact of product selection on the lifetime operational cost of the system."
            nBlankRow = nBlankRow + 1
            ' The empty strings here and a few rows below make blank spacer lines inside the
            ' footer, and they still count toward the 17.
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = ""
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "There are a significant number of cost factors outside of RO element selection; EVA is a"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "comparison tool only and is not a guarantee of actual capital or operating costs."
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = ""
            nBlankRow = nBlankRow + 1
            ' The disclaimer lines keep their capitals and spacing as written; only the row they
            ' land on depends on nCostGridRows.
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "DISCLAIMER:  NO WARRANTY, EXPRESSED OR IMPLIED, AND NO WARRANTY OF"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "MERCHANTABILITY OR FITNESS, IS GIVEN.  Neither ZentaVik Corporation nor Contoso"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "Materials Group assume liability for results obtained or damages incurred from the"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "application of this information.  ZentaVik Corporation and Contoso Materials Group"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "assume no liability, if, as a result of customer’s use of the ROSA membrane design"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "software, the customer should be sued for alleged infringement of any patent not owned or"
            nBlankRow = nBlankRow + 1
            fpSpread1.Sheets(0).Cells(nBlankRow, 0).Text = "controlled by the ZentaVik Corporation nor Contoso Materials Group."

            ' If SaveExcel throws, the footer rows and the raised RowCount set above stay in the
            ' grid, and the handler shows the error text.
            fpSpread1.SaveExcel(OpenFileDialog.FileName, FarPoint.Win.Spread.Model.IncludeHeaders.BothCustomOnly)
            ' The English message and title are the defaults, and the zh-CN check below replaces
            ' both.
            Dim sExport As String = "Export completed."
            Dim sTitle As String = "Export Spreadsheet"

            ' Only the zh-CN culture gets the localized message, shown with an empty title.
            If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
                sExport = rm.GetString("ExportComplete")
                sTitle = ""
            End If

            MessageBox.Show(sExport, sTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

        ' Return skips the handler label, so a successful or cancelled export shows no error box.
        Return
ErrorHandler:

        ' Err.Description is shown as it is, under the English title, in every culture.
        MessageBox.Show(Err.Description, "Export Spreadsheet", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Prints sheet 0 after the user picks a printer in the print dialog, then confirms with a
    ''' message. Errors are shown in a message box.
    ''' </summary>
    Public Sub PrintSS(ByRef fpSpread1 As FarPoint.Win.Spread.FpSpread)
        ' A fresh PrintInfo is made on each call and replaces whatever print settings sheet 0 had
        ' before.
        Dim objPrnFileDlg As FarPoint.Win.Spread.PrintInfo
        Dim sResult As String = ""
        Dim sTitle As String = ""


        On Error GoTo ErrorHandler

        objPrnFileDlg = New FarPoint.Win.Spread.PrintInfo
        ' ShowPrintDialog lets the user choose the printer and options before printing.
        objPrnFileDlg.ShowPrintDialog = True

        fpSpread1.Sheets(0).PrintInfo = objPrnFileDlg
        ' Sheet index 0 is the only sheet this module fills.
        fpSpread1.SafePrint(fpSpread1, 0)

        ' The confirmation is reached only when SafePrint returns without raising an error.
        sResult = "The sheet has been sent to the printer."
        sTitle = "Print Spreadsheet"
        If System.Globalization.CultureInfo.CurrentCulture.Name = "zh-CN" Then
            sResult = rm.GetString("SpreadsheetPrinted")
            sTitle = ""
        End If

        MessageBox.Show(sResult, sTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Return skips the handler label, so a successful print shows no error box.
        Return
ErrorHandler:
        ' Print errors are shown with Err.Description under the English title, whatever the
        ' culture.
        MessageBox.Show(Err.Description, "Print Spreadsheet", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Sub

End Module
