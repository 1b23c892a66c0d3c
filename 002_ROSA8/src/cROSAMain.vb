' Converts a project's stored flow, pressure and temperature values between unit indices, lays out
' system, pass, stage, convergence and divergence widgets, and loads unit, product, component and
' salt tables from an XML configuration document. ReCalcProjOnConvUnit walks the project tree and
' hands each cWater to priCalStream, which calls ConvertUnit; ConvertUnit scales by factors from
' priCV, which reads global unit collections such as goPUnit or falls back to built-in factors.
' SetSystemCoordinates turns fractional pos values into absolute Coordinate rectangles through
' frdSetCoordinate and calls SetPassCoordinates for each pass. That pass loop must run before
' system-level convergences and divergences are placed, because their placement reads stage
' coordinates. The XML readers query '/dataroot/...' rows and fill colDesc, colQty and other
' collections in document order.
Imports System.Xml

Friend Class cROSAMain
	''' <summary>
	''' Fixed widget size, in Coordinate units, given to convergences and divergences placed by
	''' explicit rules; it is not scaled with the W and H passed to the layout methods, and offsets
	''' are multiples of it, e.g. two widths (400) left of a stage.
	''' </summary>
	Private Const WIGET_WIDTH As Short = 200
	Private Const WIGET_HEIGHT As Short = 200
	''' <summary>
	''' Converts each stored value of quantity kind iOpt in project o from unit index intFrom to
	''' intTo and relabels it with sUnitName. A negative intFrom means that each value's own
	''' Unit_Index is the source. With blnSysOnly set, the feed-side streams and the pumps' flow set
	''' points and side streams are left alone. When intFrom equals intTo nothing changes, because
	''' priCalStream and each block here test that first.
	''' </summary>
	Public Sub ReCalcProjOnConvUnit(ByRef o As cROSAProjItem, ByVal intFrom As Short, ByVal intTo As Short, ByVal sUnitName As String, ByVal iOpt As QtyType, Optional ByVal blnSysOnly As Boolean = False)
		' Any error jumps to L2, which logs and returns; values already converted keep their new
		' units, so a failure partway through leaves the project in mixed units.
		On Error GoTo L2
		Dim dblV As Double
		Dim dblNV As Double
		Dim i As Short
		Dim j As Short
		Dim k As Short
		Dim l As Short

		' The raw feed streams are converted only in a full recalculation; a system-only call
		' starts at the RO_System level.
		If Not blnSysOnly Then
			priCalStream(intFrom, intTo, o.WaterFed, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.Fed_Adjusted, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.Fed_Rejected, sUnitName, iOpt)

			For i = 1 To o.WaterFeeds.Count
				priCalStream(intFrom, intTo, o.WaterFeeds.Item(i), sUnitName, iOpt)
			Next
		End If

		'1. Process System
		priCalStream(intFrom, intTo, o.RO_System.feed_stream, sUnitName, iOpt)
		priCalStream(intFrom, intTo, o.RO_System.permeate_stream, sUnitName, iOpt)
		priCalStream(intFrom, intTo, o.RO_System.Concentrate_Stream, sUnitName, iOpt)

		' The blended permeate flow uses its own stored Unit_Index as the source even when intFrom
		' is a real index; this runs only for flow and only when the two indices differ.
		If iOpt = QtyType.flowunit And intTo <> intFrom Then
			o.RO_System.BlendPermeateFlow.Value = goRosa.ConvertUnit(intTo, QtyType.flowunit, o.RO_System.BlendPermeateFlow.Value, o.RO_System.BlendPermeateFlow.Unit_Index, "cRosaMain:ReCalcProjOnConvUnit")
			o.RO_System.BlendPermeateFlow.Unit = sUnitName
			o.RO_System.BlendPermeateFlow.Unit_Index = intTo
		End If

		' Only the first pass's permeate split flow is converted, so this needs at least one pass;
		' with none, Item(1) raises and L2 ends the conversion.
		If iOpt = QtyType.flowunit And intTo <> intFrom Then
			o.RO_System.Passes.Item(1).PermeateSplitFlow.Value = goRosa.ConvertUnit(intTo, QtyType.flowunit, o.RO_System.Passes.Item(1).PermeateSplitFlow.Value, o.RO_System.Passes.Item(1).PermeateSplitFlow.Unit_Index, "cRosaMain:ReCalcProjOnConvUnit")
			o.RO_System.Passes.Item(1).PermeateSplitFlow.Unit = sUnitName
			o.RO_System.Passes.Item(1).PermeateSplitFlow.Unit_Index = intTo
		End If

		' Each system-level convergence and divergence holds three streams, all converted the same
		' way.
		For i = 1 To o.RO_System.Convergences.Count
			priCalStream(intFrom, intTo, o.RO_System.Convergences.Item(i).Feed1_Stream, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.RO_System.Convergences.Item(i).Feed2_Stream, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.RO_System.Convergences.Item(i).Out_Stream, sUnitName, iOpt)
		Next

		For i = 1 To o.RO_System.Divergences.Count
			priCalStream(intFrom, intTo, o.RO_System.Divergences.Item(i).feed_stream, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.RO_System.Divergences.Item(i).Out1_Stream, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.RO_System.Divergences.Item(i).Out2_Stream, sUnitName, iOpt)
		Next

		'2. Pass
		For i = 1 To o.RO_System.Passes.Count
			' Each pass converts its own three streams, then its internal convergences and
			' divergences, then its pump and pressure values, then its stages.
			priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).feed_stream, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).permeate_stream, sUnitName, iOpt)
			priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Concentrate_Stream, sUnitName, iOpt)

			For j = 1 To o.RO_System.Passes.Item(i).Convergences.Count
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Convergences.Item(j).Feed1_Stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Convergences.Item(j).Feed2_Stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Convergences.Item(j).Out_Stream, sUnitName, iOpt)
			Next

			For j = 1 To o.RO_System.Passes.Item(i).Divergences.Count
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Divergences.Item(j).feed_stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Divergences.Item(j).Out1_Stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Divergences.Item(j).Out2_Stream, sUnitName, iOpt)
			Next

			' Pump and pressure values are handled here, not in priCalStream, because they are
			' single quantities rather than cWater streams; k is the source index, taken from the
			' value itself when intFrom is negative.
			If intFrom <> intTo Then
				Select Case iOpt
					Case QtyType.flowunit
						If intFrom < 0 Then
							k = o.RO_System.Passes.Item(i).Pump.Set_Point.Unit_Index
						Else
							k = intFrom
						End If

						' blnSysOnly skips only the flow set point and side stream; pump pressures
						' below are converted either way. The side stream has no Unit fields here,
						' so only its number changes.
						If k <> intTo And Not blnSysOnly Then
							dblV = o.RO_System.Passes.Item(i).Pump.Set_Point.Value
							dblNV = goRosa.ConvertUnit(intTo, QtyType.flowunit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
							o.RO_System.Passes.Item(i).Pump.Set_Point.Value = dblNV
							o.RO_System.Passes.Item(i).Pump.Set_Point.Unit = sUnitName
							o.RO_System.Passes.Item(i).Pump.Set_Point.Unit_Index = intTo

							dblV = o.RO_System.Passes.Item(i).SideStream
							dblNV = goRosa.ConvertUnit(intTo, QtyType.flowunit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
							o.RO_System.Passes.Item(i).SideStream = dblNV
						End If
					Case QtyType.PressureUnit
						If intFrom < 0 Then
							k = o.RO_System.Passes.Item(i).Pump.Pressure.Unit_Index
						Else
							k = intFrom
						End If

						' ExitPressure reuses k from Pump.Pressure, so with a negative intFrom
						' both are taken to be stored in the pump pressure's unit.
						If k <> intTo Then
							dblV = o.RO_System.Passes.Item(i).Pump.Pressure.Value
							dblNV = goRosa.ConvertUnit(intTo, QtyType.PressureUnit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
							o.RO_System.Passes.Item(i).Pump.Pressure.Value = dblNV
							o.RO_System.Passes.Item(i).Pump.Pressure.Unit = sUnitName
							o.RO_System.Passes.Item(i).Pump.Pressure.Unit_Index = intTo

							dblV = o.RO_System.Passes.Item(i).ExitPressure.Value
							dblNV = goRosa.ConvertUnit(intTo, QtyType.PressureUnit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
							o.RO_System.Passes.Item(i).ExitPressure.Value = dblNV
							o.RO_System.Passes.Item(i).ExitPressure.Unit = sUnitName
							o.RO_System.Passes.Item(i).ExitPressure.Unit_Index = intTo

							' The project-wide PressureDrop is converted once, with the first
							' pass, so later passes do not scale it again.
							If i = 1 Then
								dblV = o.PressureDrop.Value
								dblNV = goRosa.ConvertUnit(intTo, QtyType.PressureUnit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
								o.PressureDrop.Value = dblNV
								o.PressureDrop.Unit = sUnitName
								o.PressureDrop.Unit_Index = intTo
							End If
						End If
				End Select
			End If

			' Stage values follow the same source-index rule; in the pressure case k comes from
			' BackPressure for both back pressure and booster pump.
			For j = 1 To o.RO_System.Passes.Item(i).Stages.Count
				If intFrom <> intTo Then
					Select Case iOpt
						Case QtyType.flowunit
							If intFrom < 0 Then
								k = o.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Unit_Index
							Else
								k = intFrom
							End If

							If k <> intTo Then
								dblV = o.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Value
								dblNV = goRosa.ConvertUnit(intTo, QtyType.flowunit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
								o.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Value = dblNV
								o.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Unit = sUnitName
								o.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Unit_Index = intTo
							End If
						Case QtyType.PressureUnit
							If intFrom < 0 Then
								k = o.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Unit_Index
							Else
								k = intFrom
							End If

							If k <> intTo Then
								dblV = o.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Value
								dblNV = goRosa.ConvertUnit(intTo, QtyType.PressureUnit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
								o.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Value = dblNV
								o.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Unit = sUnitName
								o.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Unit_Index = intTo

								dblV = o.RO_System.Passes.Item(i).Stages.Item(j).BoosterPump.Pressure.Value
								dblNV = goRosa.ConvertUnit(intTo, QtyType.PressureUnit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
								o.RO_System.Passes.Item(i).Stages.Item(j).BoosterPump.Pressure.Value = dblNV
								o.RO_System.Passes.Item(i).Stages.Item(j).BoosterPump.Pressure.Unit = sUnitName
								o.RO_System.Passes.Item(i).Stages.Item(j).BoosterPump.Pressure.Unit_Index = intTo
							End If

							' The plumbing pressure drop picks its own source index, so its stored
							' unit may differ from the back pressure's.
							If intFrom < 0 Then
								k = o.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Unit_Index
							Else
								k = intFrom
							End If

							If k <> intTo Then
								dblV = o.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Value
								dblNV = goRosa.ConvertUnit(intTo, QtyType.PressureUnit, dblV, k, "cRosaMain:ReCalcProjOnConvUnit")
								o.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Value = dblNV
								o.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Unit = sUnitName
								o.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Unit_Index = intTo
							End If
					End Select
				End If

				' Stage streams come first, then only the first pressure vessel of the stage and
				' that vessel's elements; other entries in PressureVessels are not visited.
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).feed_stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).permeate_stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).Concentrate_Stream, sUnitName, iOpt)

				'3. Process Pressure Vessel
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).feed_stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).permeate_stream, sUnitName, iOpt)
				priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Concentrate_Stream, sUnitName, iOpt)

				'4. Process Element
				For k = 1 To o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Count
					' k is reused here as the element counter; its role as a source index is
					' finished for this stage, and the next stage recomputes it.
					priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Item(k).feed_stream, sUnitName, iOpt)
					priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Item(k).permeate_stream, sUnitName, iOpt)
					priCalStream(intFrom, intTo, o.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Item(k).Concentrate_Stream, sUnitName, iOpt)
				Next
			Next
		Next
		Exit Sub
L2:
		EH.LogError(Err, "cRosaMain:ReCalcProjOnConvUnit")
	End Sub

	''' <summary>
	''' Converts one cWater's temperature, flow or pressure, chosen by iOpt, and writes back value,
	''' Unit_Index and Unit; other QtyType values leave the stream untouched. intFrom is ByVal, so
	''' replacing a negative intFrom with the stream's own index affects only this call. Example:
	''' intFrom = -1, Flow.Unit_Index = 1, Flow.Value = 10 and intTo = 2 give ConvertUnit(2, flow,
	''' 10, 1) = 10 * 1440 / 1 = 14400 with the built-in flow factors.
	''' </summary>
	Private Sub priCalStream(ByVal intFrom As Short, ByVal intTo As Short, ByRef o As cWater, ByVal sUnitName As String, ByVal iOpt As QtyType)
		On Error GoTo L1
		Dim dblV As Double
		Dim dblNV As Double

		' The test uses the caller's intFrom; when that is negative and the stream is already in
		' intTo, ConvertUnit returns the value unchanged because its two indices match.
		If intFrom <> intTo Then
			Select Case iOpt
				Case QtyType.TemperatureUnit
					If intFrom < 0 Then
						intFrom = o.Temperature.Unit_Index
					End If

					dblV = o.Temperature.Value
					dblNV = ConvertUnit(intTo, QtyType.TemperatureUnit, dblV, intFrom, "cRosaMain:priCalStream")
					o.Temperature.Value = dblNV
					o.Temperature.Unit_Index = intTo
					o.Temperature.Unit = sUnitName

				Case QtyType.flowunit
					If intFrom < 0 Then
						intFrom = o.Flow.Unit_Index
					End If

					dblV = o.Flow.Value
					dblNV = ConvertUnit(intTo, QtyType.flowunit, dblV, intFrom, "cRosaMain:priCalStream")
					o.Flow.Value = dblNV
					o.Flow.Unit_Index = intTo
					o.Flow.Unit = sUnitName
				Case QtyType.PressureUnit
					If intFrom < 0 Then
						intFrom = o.Pressure.Unit_Index
					End If

					dblV = o.Pressure.Value
					dblNV = ConvertUnit(intTo, QtyType.PressureUnit, dblV, intFrom, "cRosaMain:priCalStream")
					o.Pressure.Value = dblNV
					o.Pressure.Unit_Index = intTo
					o.Pressure.Unit = sUnitName

					' Osmotic pressure is converted with the same source index as Pressure, so
					' with a negative intFrom it is taken to be stored in Pressure's unit.
					dblV = o.OsmoticPressure.Value
					dblNV = ConvertUnit(intTo, QtyType.PressureUnit, dblV, intFrom, "cRosaMain:priCalStream")
					o.OsmoticPressure.Value = dblNV
					o.OsmoticPressure.Unit_Index = intTo
					o.OsmoticPressure.Unit = sUnitName
			End Select
		End If
		Exit Sub
' After logging, the stream stays as far as it was updated, e.g. with a new Pressure but an old
' OsmoticPressure.
L1:
		EH.LogError(Err, "cRosaMain:priCalStream")
	End Sub

	''' <summary>
	''' Turns an item's fractional pos, relative to rectangle oRect, into an absolute Coordinate.
	''' Left and top are offset and scaled by oRect's width and height. Width scales with
	''' oRect.Width, and height is derived from pos's aspect ratio, so it also scales with
	''' oRect.Width. Example: oRect (0, 0, 300, 200) and pos (left 0.1, top 0.3, width 0.2, height
	''' 0.3) give left 30, top 60, width 60, and W = 0.667, so height 90.
	''' </summary>
	Friend Sub frdSetCoordinate(ByRef o As Object, ByRef oRect As cRect)
		' o is late-bound; with Resume Next, an item lacking Coordinate or pos members skips the
		' failing assignments.
		On Error Resume Next
		Dim W As Single

		o.Coordinate.Left_Renamed = oRect.Left_Renamed + o.pos.Left_Renamed * oRect.Width
		o.Coordinate.Top = oRect.Top + o.pos.Top * oRect.Height
		o.Coordinate.Width = o.pos.Width * oRect.Width
		' When pos has no height, the rectangle's aspect ratio is used, and 1 if that is also
		' undefined; a zero pos width gives W = 0, and the height is then left as it was.
		W = IIf(o.pos.Height > 0, o.pos.Width / o.pos.Height, IIf(oRect.Height > 0, oRect.Width / oRect.Height, 1))
		If W > 0 Then
			o.Coordinate.Height = o.Coordinate.Width / W
		End If

	End Sub

	''' <summary>
	''' Lays out the whole system in a W by H area. A water-tank column 15% of W wide sits on the
	''' left, the same margin is reserved on the right, and the rest is split into equal pass
	''' columns. Items whose pos is all zero get default fractions before frdSetCoordinate makes
	''' their Coordinate. blnPassOnly draws each pass as a pump plus a small box instead of a full
	''' stage layout, and places convergences and divergences without their routing rules.
	''' </summary>
	Public Sub SetSystemCoordinates(ByRef oSys As cROSASys, ByVal W As Single, ByVal H As Single, ByVal blnPassOnly As Boolean, Optional ByVal l As Single = 0, Optional ByVal T As Single = 0)
		' A zero or negative area, or W and H of opposite sign, ends the call before anything
		' changes.
		If W * H <= 0 Then Exit Sub
		oSys.SysRect.Width = W
		' The height is clamped to the width, so the drawing area is never taller than it is wide.
		If H > W Then
			H = W
		End If
		oSys.SysRect.Height = H
		' SysRect keeps its previous left and top unless positive offsets are passed.
		If l > 0 Then
			oSys.SysRect.Left_Renamed = l
		End If
		If T > 0 Then
			oSys.SysRect.Top = T
		End If

		Dim k As Short
		' At least two pass columns are reserved, so a single pass takes half of the space between
		' the margins rather than all of it.
		Dim NPASS As Short = IIf(oSys.Passes.Count > 0, oSys.Passes.Count, 1)
		If NPASS <= 1 Then
			NPASS = 2
		End If

		Dim i As Short
		Dim j As Short
		Dim m As Int32
		Dim mPump As Int32

		With oSys

			Dim dblWatP As Single 'width percentage of watertank
			Dim dblPassP As Single 'width percentage of pass (per unit)

			' Example: W = 1000 and three passes give dblWatP = 150 and dblPassP = (1000 - 300) /
			' 3 = 233.3, so pass 2 starts at 150 + 233.3 = 383.3.
			dblWatP = W * 0.15
			dblPassP = (W - dblWatP * 2) / NPASS

			Dim r As New cRect
			r.Left_Renamed = 0 : r.Top = 0
			r.Width = dblWatP : r.Height = H

			' m, the sum of the tank's four pos fields held in an Int32, being 0 is taken to mean
			' "not laid out yet", and the tank then gets default fractions of its column.
			m = (.WaterTank.pos.Width + .WaterTank.pos.Height + .WaterTank.pos.Left_Renamed + .WaterTank.pos.Top)
			If m = 0 Then
				.WaterTank.pos.Width = 0.2
				.WaterTank.pos.Height = 0.3
				.WaterTank.pos.Left_Renamed = 0.1
				.WaterTank.pos.Top = 0.3
			End If

			frdSetCoordinate(.WaterTank, r)

			' m still holds the tank's sum from before its defaults, so the softener gets defaults
			' only when the combined sum is zero. It is then placed one tank width right of the
			' tank (left 0.5, width about 0.133 with the tank defaults), at the same top and
			' height.
			m = m + (.Softener.pos.Width + .Softener.pos.Height + .Softener.pos.Left_Renamed + .Softener.pos.Top)
			If m = 0 Then
				.Softener.pos.Left_Renamed = .WaterTank.pos.Left_Renamed + .WaterTank.pos.Width + .WaterTank.pos.Width
				.Softener.pos.Top = .WaterTank.pos.Top
				.Softener.pos.Width = .WaterTank.pos.Width * 2 / 3
				.Softener.pos.Height = .WaterTank.pos.Height
			End If

			' Tank and softener are both placed in the left margin column r.
			frdSetCoordinate(.Softener, r)

			' Before calculating an actual coordinates of each items, the Passes is evaluate by the postion array()
			' that meet the demand on planar of the systems.
			For k = 1 To .Passes.Count
				r.Left_Renamed = dblWatP + dblPassP * (k - 1) 'the left-up corner of the each pass
				r.Top = 0
				r.Width = dblPassP
				r.Height = H

				m = .Passes.Item(k).pos.Width + .Passes.Item(k).pos.Height + .Passes.Item(k).pos.Left_Renamed + .Passes.Item(k).pos.Top
				' In the full layout, a pass with no stored pos fills its whole column, and
				' SetPassCoordinates then places its stages starting 0.3 of the column height
				' down.
				If Not blnPassOnly Then
					If m = 0 Then
						.Passes.Item(k).pos.Width = 1
						.Passes.Item(k).pos.Height = 1
						.Passes.Item(k).pos.Left_Renamed = 0
						.Passes.Item(k).pos.Top = 0
					End If

					frdSetCoordinate(.Passes.Item(k), r)
					SetPassCoordinates(.Passes.Item(k), 0.3, r.Width, r.Height, r.Left_Renamed, r.Top)
				Else
					' In pass-only mode a pump is drawn only when its pressure is non-zero; the
					' pass box is placed 0.1 right of the pump's pos either way, which gives left
					' 0.4 with the pump defaults.
					If .Passes.Item(k).Pump.Pressure.Value <> 0 Then
						mPump = (.Passes.Item(k).Pump.pos.Height + .Passes.Item(k).Pump.pos.Left_Renamed + .Passes.Item(k).Pump.pos.Top + .Passes.Item(k).Pump.pos.Width)
						If mPump = 0 Then
							.Passes.Item(k).Pump.pos.Height = 0.3
							.Passes.Item(k).Pump.pos.Left_Renamed = 0.1
							.Passes.Item(k).Pump.pos.Top = 0.35
							.Passes.Item(k).Pump.pos.Width = 0.2
						End If
						frdSetCoordinate(.Passes.Item(k).Pump, r)
					End If
					If m = 0 Then
						.Passes.Item(k).pos.Width = 0.3
						.Passes.Item(k).pos.Height = 0.5
						.Passes.Item(k).pos.Left_Renamed = (0.1 + .Passes.Item(k).Pump.pos.Left_Renamed + .Passes.Item(k).Pump.pos.Width)
						.Passes.Item(k).pos.Top = 0.1
					End If
					frdSetCoordinate(.Passes.Item(k), r)
				End If

			Next


			'CONVERGENCES:
			For k = 1 To .Convergences.Count
				' In pass-only mode each convergence is laid out in r, which after the pass loop
				' is the last pass column, or the tank column when there are no passes.
				If blnPassOnly Then
					frdSetCoordinate(.Convergences.Item(k), r)
					GoTo EndForK
				End If

				' Placement here reads pass and stage coordinates, so it depends on the pass loop
				' above having run first; Out_Destination_Idx is used as a position in Passes.
				If .Convergences.Item(k).Out_Destination_type = 211 And (.Convergences.Item(k).Feed2_source_type = 401 Or .Convergences.Item(k).Feed2_source_type = 402) Then
					'The final general feed water out stream is filed into the pass
					'so assign the coordinate for the convergence on the left of prior pass
					j = .Convergences.Item(k).Out_Destination_Idx

					With .Convergences.Item(k).Coordinate
						.Width = WIGET_WIDTH
						.Height = WIGET_HEIGHT
						' Inside this With, .Height is the convergence's own height (200), so the
						' widget is centred vertically on the softener; e.g. softener top 60 and
						' height 90 give top 60 + (90 - 200) / 2 = 5.
						.Top = oSys.Softener.Coordinate.Top + (oSys.Softener.Coordinate.Height - .Height) / 2
						.Left_Renamed = oSys.Passes.Item(j).Coordinate.Left_Renamed - WIGET_WIDTH * 2
					End With

					' When the pass has stages, the widget moves to two widths left of the first
					' stage instead of left of the pass box.
					If .Passes.Item(j).Stages.Count > 0 Then
						.Convergences.Item(k).Coordinate.Left_Renamed = .Passes.Item(j).Stages.Item(1).Coordinate.Left_Renamed - WIGET_WIDTH * 2
					End If
				ElseIf .Convergences.Item(k).Out_Destination_type = 212 And (.Convergences.Item(k).Feed2_source_type = 401 Or .Convergences.Item(k).Feed2_source_type = 402) Then
					'The final not partial concentrate blended with a general feed water in stream, are filed into  the back of the parent pass
					'so assign the coordinate for the convergence on the left of latter pass
					j = .Convergences.Item(k).Out_Destination_Idx 'the index refers to the p_pass merged into the stream k
					' For destination type 212 the widget is placed only when the target pass has
					' stages; otherwise its Coordinate keeps its previous values.
					If .Passes.Item(j).Stages.Count > 0 Then
						With .Convergences.Item(k).Coordinate
							.Width = WIGET_WIDTH
							.Height = WIGET_HEIGHT
							.Top = oSys.Softener.Coordinate.Top + (oSys.Softener.Coordinate.Height - .Height) / 2
							.Left_Renamed = oSys.Passes.Item(j).Coordinate.Left_Renamed - WIGET_WIDTH * 2
						End With
					End If
				' Destination type 102 leaves the convergence's Coordinate unchanged.
				ElseIf .Convergences.Item(k).Out_Destination_type = 102 Then
					' To be away with the overlapping of convergeents to divergents.

				End If
EndForK:
			Next

			'DIVERGENCES
			For k = 1 To .Divergences.Count
				' Same pass-only rule as for convergences: the divergence is laid out in the final
				' r.
				If blnPassOnly Then
					frdSetCoordinate(.Divergences.Item(k), r)
					GoTo EndForK2
				End If
				'1. From the final permeate stream of the system in divergence, To the paralles fed to several passes, the permeate is the final permeate out of the system, and the paralles is parts of the final feed water
				'2. From the final permeate stream of the system in divergence, To next one stage of the pass
				'So the coordinate of the divergence is set on the below of the last stage of pass
				If .Divergences.Item(k).Feed_source_type = 121 And (.Divergences.Item(k).Out1_Destination_type = 301 Or .Divergences.Item(k).Out2_Destination_type = 301) Then
					' The divergence goes 400 units below the bottom of the feeding pass's last
					' stage, centred under it; e.g. stage top 100, height 150, left 50 and width
					' 300 give top 650 and left 100. A pass with no stages leaves it where it was.
					j = .Divergences.Item(k).Feed_source_Idx
					i = .Passes.Item(j).Stages.Count
					If i > 0 Then
						With .Divergences.Item(k).Coordinate
							.Width = WIGET_WIDTH
							.Height = WIGET_HEIGHT
							.Top = oSys.Passes.Item(j).Stages.Item(i).Coordinate.Top + oSys.Passes.Item(j).Stages.Item(i).Coordinate.Height + WIGET_HEIGHT * 2
							.Left_Renamed = oSys.Passes.Item(j).Stages.Item(i).Coordinate.Left_Renamed + (oSys.Passes.Item(j).Stages.Item(i).Coordinate.Width - .Width) / 2
						End With
					End If
				End If
EndForK2:
			Next

		End With
	End Sub

	''' <summary>
	''' Places a pass's stages left to right in the W by H rectangle at (l, T), then its convergence
	''' and divergence widgets relative to those stages. Stage pos values are fractions of the pass
	''' rectangle: each stage column is 1/k of the width, with k the stage count but at least 2, and
	''' stage i is shifted down by (i - 1) times its width fraction. tp is the top fraction of the
	''' first stage.
	''' </summary>
	Public Sub SetPassCoordinates(ByRef oPass As cSystemPass, ByVal tp As Single, ByVal W As Single, ByVal H As Single, Optional ByVal l As Single = 0, Optional ByVal T As Single = 0)
		' Without a positive area the pass keeps its old rectangle and stage layout.
		If W * H <= 0 Then Exit Sub


		Dim i As Short
		Dim j As Short
		Dim k As Short
		Dim m As Short

		Dim ljudge As Single
		Dim Th As Single
		Dim nlen As Single
		Dim nheight As Single
		Dim nratio As Single
		Dim sngTop As Single
		Dim sngLeft As Single

		Dim pass_rect As New cRect

		pass_rect.Width = W
		pass_rect.Left_Renamed = l
		pass_rect.Height = H
		pass_rect.Top = T

		' ljudge is the height-to-width factor for stage boxes: 1.5 in a tall rectangle, scaled by
		' H/W otherwise; e.g. W = 600 and H = 300 give 0.75.
		If pass_rect.Height > pass_rect.Width Then
			ljudge = 1.5
		Else
			ljudge = (1.5 * pass_rect.Height / pass_rect.Width)
		End If

		nlen = 0.6 * pass_rect.Width 'The fixed width of the Stage is 0.6 image delta x
		nheight = nlen * ljudge

		With oPass
			.PassRect.Width = pass_rect.Width
			.PassRect.Height = pass_rect.Height
			' PassRect's left and top change only for positive offsets, while pass_rect, which
			' positions the stages, uses l and T as given.
			If pass_rect.Left_Renamed > 0 Then
				.PassRect.Left_Renamed = pass_rect.Left_Renamed
			End If
			If pass_rect.Top > 0 Then
				.PassRect.Top = pass_rect.Top
			End If

			' k is the stage count with a floor of 2, so a one-stage pass uses half the width, as
			' the pass columns do in SetSystemCoordinates.
			k = .Stages.Count
			If k <= 1 Then k = 2

			nheight = pass_rect.Height / k
			nlen = pass_rect.Width / k

			'1. Set outside nodes' location
			For i = 1 To oPass.Stages.Count
				' Up to three stages use a fixed fraction of 0.33; more stages use 1 / count.
				If oPass.Stages.Count > 3 Then
					Th = 1 / oPass.Stages.Count
					nratio = Th
				Else
					Th = 0.33
					nratio = Th
				End If

				' Example: W = 300, H = 600, two stages, tp = 0.3 and a booster pump with an
				' all-zero pos give ljudge 1.5, k 2, stage width 0.165 and height 0.2475. Stage 1
				' sits at left 0.0625, top 0.3 and stage 2 at left 0.5625, top 0.465; stage 1's
				' Coordinate is then 49.5 wide and 74.25 high.
				sngTop = (i - 1) * Th * nheight / pass_rect.Height
				nratio = nratio * nlen / pass_rect.Width

				With .Stages.Item(i).pos
					.Width = nratio
					.Height = .Width * ljudge

					' The stage's left edge sits halfway between the booster pump's right edge and
					' a quarter of the stage column; each later stage then moves one column (1/k)
					' to the right.
					sngLeft = oPass.Stages.Item(i).BoosterPump.pos.Left_Renamed + oPass.Stages.Item(i).BoosterPump.pos.Width
					sngLeft = sngLeft + (0.25 * nlen / pass_rect.Width - sngLeft) / 2

					.Left_Renamed = sngLeft + (i - 1) * nlen / pass_rect.Width
					.Top = tp + sngTop
				End With

				' The absolute Coordinate must be set here, before the widget rules below, which
				' read this stage's and earlier stages' coordinates.
				frdSetCoordinate(.Stages.Item(i), pass_rect)

				' From the second stage on, convergences are matched to stages by ID and placed
				' 400 units right of stage i; since this runs for each such stage, a convergence
				' matched again later is overwritten by the last match.
				If i > 1 Then
					For j = 1 To .Convergences.Count
						If .Convergences.Item(j).Feed1_source_type = 201 And .Convergences.Item(j).Feed2_source_type = 201 Then
							'1. The object of stream is the ones that stage_in of cStage.Arrange
							If .Convergences.Item(j).Feed1_source_Idx = .Stages.Item(i - 1).ID And .Convergences.Item(j).Feed2_source_Idx = .Stages.Item(i).ID Then
								.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
								.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT

								.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(i).Coordinate.Left_Renamed + .Stages.Item(i).Coordinate.Width + WIGET_WIDTH * 2 'the right of the stage
								.Convergences.Item(j).Coordinate.Top = .Stages.Item(i - 1).Coordinate.Top - .Convergences.Item(j).Coordinate.Height
							End If
						' A 302/201 convergence takes its top from the convergence whose ID equals
						' Feed1_source_Idx, so that one needs a coordinate already; the inner loop
						' stops at the first ID match.
						ElseIf .Convergences.Item(j).Feed1_source_type = 302 And .Convergences.Item(j).Feed2_source_type = 201 Then
							'1. The object of stream is the ones that stage_out of cStage.Arrange
							If .Convergences.Item(j).Feed2_source_Idx = .Stages.Item(i).ID Then
								.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
								.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT

								.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(i).Coordinate.Left_Renamed + .Stages.Item(i).Coordinate.Width + WIGET_WIDTH * 2 'the right of the stage

								For m = 1 To .Convergences.Count
									If .Convergences.Item(m).ID = .Convergences.Item(j).Feed1_source_Idx Then
										.Convergences.Item(j).Coordinate.Top = .Convergences.Item(m).Coordinate.Top
										Exit For
									End If
								Next
							End If
						' A convergence feeding a stage (destination type 200) goes left of that
						' stage, two widths for stage 1 and three for later ones;
						' Out_Destination_Idx is used as a position in Stages.
						ElseIf .Convergences.Item(j).Out_Destination_type = 200 Then
							'1" Concentrate stage out stream
							If .Convergences.Item(j).Out_Destination_Idx = 1 Then
								.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
								.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT

								k = .Convergences.Item(j).Out_Destination_Idx
								.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(k).Coordinate.Left_Renamed - WIGET_WIDTH * 2 'the left of the stage
								.Convergences.Item(j).Coordinate.Top = .Stages.Item(k).Coordinate.Top + (.Stages.Item(1).Coordinate.Height - WIGET_HEIGHT) / 2
							Else
								.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
								.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT

								k = .Convergences.Item(j).Out_Destination_Idx
								.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(k).Coordinate.Left_Renamed - WIGET_WIDTH * 3 'the left of the stage
								' With a type 401 first feed, the top is copied from the pass
								' divergence at position Feed1_source_Idx, reading whatever
								' coordinate that divergence holds at this point.
								If .Convergences.Item(j).Feed1_source_type = 401 Then
									'2. Permeate stream of parallel in stream makeup into pass'
									.Convergences.Item(j).Coordinate.Top = .Divergences.Item(.Convergences.Item(j).Feed1_source_Idx).Coordinate.Top
								Else
									.Convergences.Item(j).Coordinate.Top = .Stages.Item(k).Coordinate.Top + (.Stages.Item(1).Coordinate.Height - WIGET_HEIGHT) / 2
								End If
							End If
						End If
					Next
				' For a single-stage pass, the first 302/201 convergence fed by that stage is
				' placed right of it, and the loop then stops.
				ElseIf .Stages.Count = 1 Then
					For j = 1 To .Convergences.Count
						If .Convergences.Item(j).Feed1_source_type = 201 And .Convergences.Item(j).Feed2_source_type = 201 Then
							'2. The object of stream is the ones that stage_in of cStage.Arrange and v.v
							If .Stages.Count > 1 Then
								If .Convergences.Item(j).Feed1_source_Idx = .Stages.Item(i).ID And .Convergences.Item(j).Feed2_source_Idx = .Stages.Item(i + 1).ID Then
									.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
									.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT

									.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(i).Coordinate.Left_Renamed + .Stages.Item(i).Coordinate.Width + WIGET_WIDTH * 2 'the right of the stage
									.Convergences.Item(j).Coordinate.Top = .Stages.Item(i).Coordinate.Top - .Convergences.Item(j).Coordinate.Height
								End If
							End If
						ElseIf .Convergences.Item(j).Feed1_source_type = 302 And .Convergences.Item(j).Feed2_source_type = 201 Then
							If .Convergences.Item(j).Feed2_source_Idx = .Stages.Item(i).ID Then
								.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
								.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT
								.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(i).Coordinate.Left_Renamed + .Stages.Item(i).Coordinate.Width + WIGET_WIDTH * 2 'the right of the stage

								For m = 1 To .Convergences.Count
									If .Convergences.Item(m).ID = .Convergences.Item(j).Feed1_source_Idx Then
										.Convergences.Item(j).Coordinate.Top = .Convergences.Item(m).Coordinate.Top
										Exit For
									End If
								Next
								Exit For
							End If
						End If
					Next
				End If


				'2. Divergence of stage is arranged 
				For j = 1 To .Divergences.Count
					' A divergence fed by stage i (type 202) is centred under the stage, its top
					' half a widget height below the stage's bottom; e.g. stage top 100 and height
					' 74 give top 274.
					If .Divergences.Item(j).Feed_source_type = 202 And .Divergences.Item(j).Feed_source_Idx = .Stages.Item(i).ID Then
						.Divergences.Item(j).Coordinate.Width = WIGET_WIDTH
						.Divergences.Item(j).Coordinate.Height = WIGET_HEIGHT
						.Divergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(i).Coordinate.Left_Renamed + (.Stages.Item(i).Coordinate.Width - .Divergences.Item(j).Coordinate.Width) / 2
						.Divergences.Item(j).Coordinate.Top = .Stages.Item(i).Coordinate.Top + .Stages.Item(i).Coordinate.Height + .Divergences.Item(j).Coordinate.Height / 2
					' Types 401 and 402 copy the coordinate of the divergence at position
					' Feed_source_Idx as it stands at that moment, and are copied again for every
					' stage.
					ElseIf .Divergences.Item(j).Feed_source_type = 401 Or .Divergences.Item(j).Feed_source_type = 402 Then
						'1. The object of stream is the ones that stage_out of cStage.Arrange
						.Divergences.Item(j).Coordinate.Width = WIGET_WIDTH
						.Divergences.Item(j).Coordinate.Height = WIGET_HEIGHT

						.Divergences.Item(j).Coordinate.Left_Renamed = .Divergences.Item(.Divergences.Item(j).Feed_source_Idx).Coordinate.Left_Renamed
						.Divergences.Item(j).Coordinate.Top = .Divergences.Item(.Divergences.Item(j).Feed_source_Idx).Coordinate.Top
					End If
				Next
			Next

			' Prefeed convergences (types 211 and 402) are placed after all stages, two widths
			' left of stage 1 and centred on it; this needs a stage 1 whenever such a convergence
			' exists, and with no handler here an error reaches the caller.
			For j = 1 To .Convergences.Count
				'5  Convergence of prefeed to first stage
				If .Convergences.Item(j).Feed1_source_type = 211 And .Convergences.Item(j).Feed2_source_type = 402 Then
					.Convergences.Item(j).Coordinate.Width = WIGET_WIDTH
					.Convergences.Item(j).Coordinate.Height = WIGET_HEIGHT

					.Convergences.Item(j).Coordinate.Left_Renamed = .Stages.Item(1).Coordinate.Left_Renamed - WIGET_WIDTH * 2 'the left of the stage
					.Convergences.Item(j).Coordinate.Top = .Stages.Item(1).Coordinate.Top + (.Stages.Item(1).Coordinate.Height - WIGET_HEIGHT) / 2 ' the top of the stage
				End If
			Next
		End With
	End Sub
	'ConvertUnit --[ GENERAL UNIT CONVERTION]
	Public Function ConvertUnit(ByVal ToID As Short, ByVal iUnitType As QtyType, ByVal dblEntry As Double, ByVal FromID As Short, ByVal sFrom As String) As Double
		On Error GoTo L1
		If ToID = FromID Then
			ConvertUnit = dblEntry
			Exit Function
		End If

		Dim dblMul As Double
		Dim dblDiv As Double

		Select Case iUnitType
			Case QtyType.TemperatureUnit
				' If fromid of C and toid of F
				Select Case FromID
					Case 1
						If ToID = 2 Then
							' Example: 25 becomes 9 * 25 / 5 + 32 = 77, and the reverse branch
							' maps 77 back to 25.
							ConvertUnit = 9 * dblEntry / 5 + 32
							Exit Function
						End If
					Case 2
						If ToID = 1 Then
							ConvertUnit = (dblEntry - 32) * 5 / 9
							Exit Function
						End If
				End Select

				' Reached for temperature pairs other than 1 to 2 or 2 to 1, which return 0.
				Exit Function
			Case Else
				dblMul = priCV(iUnitType, FromID)
				dblDiv = priCV(iUnitType, ToID)
				' A zero source factor, e.g. from an index missing from the unit table, skips the
				' division, and the function returns 0.
				If dblMul <> 0 Then 'divisor should NOT equal ZERO
					ConvertUnit = dblEntry * (dblDiv / dblMul)
					Exit Function
				End If
		End Select
		Exit Function
L1:
		' After logging, the function returns 0; errors raised inside priCV also end up here,
		' since priCV has no handler.
		EH.LogError(Err, "cRosaMain:ConvertUnit")
	End Function

	''' <summary>
	''' Returns the factor for unit index idx of kind iTyp; ConvertUnit divides the target factor by
	''' the source factor. Length, area, pressure, A-value and B-value kinds read CV from global
	''' collections, matching idx to the 1-based position. Pressure, A-value and B-value fall back
	''' to two built-in factors when their collection is Nothing. An unknown idx or kind leaves cv
	''' at 0.
	''' </summary>
	Private Function priCV(ByRef iTyp As QtyType, ByRef idx As Short) As Double
		Dim i As Short
		Dim cv As Double

		Select Case iTyp
			' Concentration, mass, volume and time have no factors here, so cv stays 0 and
			' ConvertUnit returns 0 for them whenever the indices differ.
			Case QtyType.ConcentrationUnit
			Case QtyType.MassUnit
			Case QtyType.flowunit
				' Flow factors are fixed here for indices 1 to 4 and are not taken from the XML
				' unit tables.
				Select Case idx
					Case 1
						cv = 1
					Case 2
						cv = 1440
					Case 3
						cv = 0.2271247
					Case 4
						cv = 5.450993
				End Select
			Case QtyType.VolumeUnit
			Case QtyType.TimeUnit
			Case QtyType.LengthUnit
				' The loop only confirms that 1 <= idx <= Count before reading Item(idx); an error
				' from a collection that is Nothing is caught by ConvertUnit's handler.
				For i = 1 To goLenUnit.Count
					If idx = i Then
						cv = goLenUnit.Item(idx).CV
						Exit For
					End If
				Next i
			Case QtyType.PressureUnit
				If Not goPUnit Is Nothing Then
					For i = 1 To goPUnit.Count
						If idx = i Then
							cv = goPUnit.Item(idx).CV
							Exit For
						End If
					Next i
				Else
					' Fallback used when goPUnit is Nothing; it holds the same two factors as
					' priGetPressureUnit.
					Select Case idx
						Case 1
							cv = 1
						Case 2
							cv = 0.06894757
					End Select
				End If
			Case QtyType.AreaUnit
				For i = 1 To goAreaUnit.Count
					If idx = i Then
						cv = goAreaUnit.Item(idx).CV
						Exit For
					End If
				Next i

			Case QtyType.AValueUnit
				If Not goAVUnit Is Nothing Then
					For i = 1 To goAVUnit.Count
						If idx = i Then
							cv = goAVUnit.Item(idx).CV
							Exit For
						End If
					Next i
				Else
					' Fallback pair used when goAVUnit is Nothing.
					Select Case idx
						Case 1
							cv = 1
						Case 2
							cv = 0.0006944444444
					End Select
				End If
			Case QtyType.BValueUnit
				If Not goBVUnit Is Nothing Then
					For i = 1 To goBVUnit.Count
						If idx = i Then
							cv = goBVUnit.Item(idx).CV
							Exit For
						End If
					Next i
				Else
					' Fallback pair used when goBVUnit is Nothing; index 2's factor is 1440 times
					' index 1's.
					Select Case idx
						Case 1
							cv = 1
						Case 2
							cv = 1440
					End Select
				End If
		End Select
		priCV = cv
	End Function

	''' <summary>
	''' Adds one cSolute to oW.Impurities for each qry_Component row of the configuration XML, keyed
	''' by the component ID as text. Each field is set only when its element's text is non-empty, so
	''' empty elements keep the cSolute's initial values. Each listed child element must exist: a
	''' missing one makes SelectSingleNode return Nothing, InnerText then raises, and the handler
	''' logs and stops with earlier rows already added.
	''' </summary>
	Public Sub GetWaterImpurityDataXML(ByRef oW As cWater, ByRef objConfigDB As System.Xml.XmlDocument)
		On Error GoTo L0
		' A water object that is Nothing is ignored without logging.
		If oW Is Nothing Then
			Exit Sub
		End If

		Dim lstObject As Xml.XmlNodeList
		Dim objItm As Xml.XmlNode
		Dim oiwi As cSolute

		lstObject = objConfigDB.SelectNodes("/dataroot/qry_Component")

		For Each objItm In lstObject
			oiwi = New cSolute
			' Val reads the leading number of the text, so "12abc" becomes 12 and non-numeric text
			' becomes 0.
			If objItm.SelectSingleNode("C_ID").InnerText <> "" Then
				oiwi.Component.ID = Val(objItm.SelectSingleNode("C_ID").InnerText)
			End If
			If objItm.SelectSingleNode("Long_Name").InnerText <> "" Then
				oiwi.Component.C_Name = objItm.SelectSingleNode("Long_Name").InnerText
			End If
			If objItm.SelectSingleNode("Short_Name").InnerText <> "" Then
				oiwi.Component.Short_Name = objItm.SelectSingleNode("Short_Name").InnerText
			End If
			If objItm.SelectSingleNode("Charge_Num").InnerText <> "" Then
				oiwi.Component.Charge = Val(objItm.SelectSingleNode("Charge_Num").InnerText)
			End If
			If objItm.SelectSingleNode("Diffusion_Const").InnerText <> "" Then
				oiwi.Component.DiffusionCnst = Val(objItm.SelectSingleNode("Diffusion_Const").InnerText)
			End If
			If objItm.SelectSingleNode("CaCO3_Eq_Factor").InnerText <> "" Then
				oiwi.CACO3_Factor = Val(objItm.SelectSingleNode("CaCO3_Eq_Factor").InnerText)
			End If

			If objItm.SelectSingleNode("Mass_WT").InnerText <> "" Then
				oiwi.Component.WM.Value = Val(objItm.SelectSingleNode("Mass_WT").InnerText)
			End If
			If objItm.SelectSingleNode("Mass_UNIT_Idx").InnerText <> "" Then
				oiwi.Component.WM.Unit_Index = Val(objItm.SelectSingleNode("Mass_UNIT_Idx").InnerText)
			End If
			If objItm.SelectSingleNode("Unit").InnerText <> "" Then
				oiwi.Component.WM.Unit = objItm.SelectSingleNode("Unit").InnerText
			End If

			If objItm.SelectSingleNode("Entered").InnerText <> "" Then
				oiwi.Component.DataEntry = Val(objItm.SelectSingleNode("Entered").InnerText)
			End If

			oW.Impurities.Add(oiwi, CStr(oiwi.Component.ID), "cRosaMain:GetWaterImpurityDataXML")
		Next

		Exit Sub
L0:
		EH.LogError(Err, "cRosaMain:GetWaterImpurityDataXML")
	End Sub

	''' <summary>
	''' Trims the text and swaps quote characters in one direction only: if any apostrophe is
	''' present, all apostrophes become backticks; otherwise all backticks become apostrophes.
	''' Example: " a'b`c " becomes "a`b`c", so with both kinds present the backticks are never
	''' turned back.
	''' </summary>
	Private Function priReplaceChar4Q(ByVal sEntry As String) As String
		sEntry = Trim(sEntry)
		If InStr(1, sEntry, "'") > 0 Then
			priReplaceChar4Q = Replace(sEntry, "'", "`")
		ElseIf InStr(1, sEntry, "`") > 0 Then
			priReplaceChar4Q = Replace(sEntry, "`", "'")
		Else
			priReplaceChar4Q = sEntry
		End If
	End Function

	''' <summary>
	''' Returns nine specification fields for a product, joined with ';' in the order flow,
	''' recovery, pressure, salt, area, two further spec fields, flow unit and a last text field.
	''' Fields are taken by position from the matching goElementProd entry's Descs; names are
	''' compared trimmed and upper-cased, and the first match wins. With no match, or a match
	''' without Descs, a built-in table fills only the first four fields for known names. Example:
	''' four Descs a, b, c, d give "a;b;c;d;;;;;".
	''' </summary>
	Public Function getProdSpec(ByVal prodName As String) As Object
		Dim b As Boolean
		Dim i As Short
		Dim j As Short
		Dim flowspec As String = ""
		Dim recspec As String = ""
		Dim pressurespec As String = ""
		Dim saltspec As String = ""
		Dim areaspec As String = ""
		Dim apspec As String = ""
		Dim ueapspec As String = ""
		Dim flowspecunit As String = ""
		Dim strtmp As String = ""

		For i = 1 To goElementProd.Count
			If UCase(Trim(goElementProd.Item(i).RName)) = UCase(Trim(prodName)) Then
				' b is true only for a matching entry with at least one Desc, so a match with an
				' empty Descs list still falls back to the table.
				b = (goElementProd.Item(i).Descs.Count > 0)
				' Descs beyond the ninth are ignored.
				For j = 1 To goElementProd.Item(i).Descs.Count
					Select Case j
						Case 1
							flowspec = goElementProd.Item(i).Descs.Item(j)
						Case 2
							recspec = goElementProd.Item(i).Descs.Item(j)
						Case 3
							pressurespec = goElementProd.Item(i).Descs.Item(j)
						Case 4
							saltspec = goElementProd.Item(i).Descs.Item(j)
						Case 5
							areaspec = goElementProd.Item(i).Descs.Item(j)
						Case 6
							apspec = goElementProd.Item(i).Descs.Item(j)
						Case 7
							ueapspec = goElementProd.Item(i).Descs.Item(j)
						Case 8
							flowspecunit = goElementProd.Item(i).Descs.Item(j)
						Case 9
							strtmp = goElementProd.Item(i).Descs.Item(j)
					End Select
				Next
				Exit For
			End If
		Next
		If Not b Then 'go with the default daa
			' The key is trimmed and upper-cased, so each Case label must be written in upper case
			' to match; a name not listed leaves all fields empty, and the result is eight
			' semicolons.
			Select Case UCase(Trim(prodName))
				Case "TW30-2540", "BW30-2540"
					flowspec = "750 (2.8)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "28 (2.6)"
				Case "TW30-4040", "BW30-4040"
					flowspec = "2,200 (8.3)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "82 (7.6)"
				Case "BW30-365", "BW30-365 FR", "BW30-365 FR1", "BW30-365 FR2"
					flowspec = "9,500 (36)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "365 (33.9)"

				Case "BW30-330"
					flowspec = "7,500 (28.4)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "330 (30.7)"

				Case "BW30-400"
					flowspec = "10,500 (39.7)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "400 (37.2)"


				Case "RO-4040-FF"
					flowspec = "2,400 (9.1)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "90 (8.4)"

				Case "RO-390-FF"
					flowspec = "10,800 (9.1)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "390 (36.2)"

				Case "BW30LE-4040"
					flowspec = "2,000 (7.8)"
					recspec = "99.0"
					pressurespec = "150 (10.3)"
					saltspec = "82 (7.6)"

				Case "TW30HP-4641"
					flowspec = "3,800 (14.4)"
					recspec = "99.0"
					pressurespec = "225 (15.5)"
					saltspec = "110 (10.2)"

				Case "BW30LE-440"
					flowspec = "11,500 (44)"
					recspec = "99.0"
					pressurespec = "150 (10.3)"
					saltspec = "440 (40.9)"

				Case "XLE-2540"
					flowspec = "770 (2.9)"
					recspec = "99.0"
					pressurespec = "100 (6.9)"
					saltspec = "28 (2.6)"

				Case "XLE-4021"
					flowspec = "1,000 (3.8)"
					recspec = "99.0"
					pressurespec = "100 (6.9)"
					saltspec = "36 (3.3)"

				Case "XLE-4040"
					flowspec = "2,400 (9.1)"
					recspec = "99.0"
					pressurespec = "100 (6.9)"
					saltspec = "82 (7.6)"

				Case "XLE-440"
					flowspec = "14,500 (54.9)"
					recspec = "99.0"
					pressurespec = "125 (8.6)"
					saltspec = "440 (40.9)"

				Case "SW30-2540"
					flowspec = "540 (2.0)"
					recspec = "99.4"
					pressurespec = "800 (55.2)"
					saltspec = "29.5 (2.7)"

				Case "SW30-4040"
					flowspec = "1,500 (5.7)"
					recspec = "99.4"
					pressurespec = "800 (55.2)"
					saltspec = "80 (7.4)"

				Case "SW30HR-380"
					flowspec = "6,000 (23)"
					recspec = "99.6"
					pressurespec = "800 (55.2)"
					saltspec = "380 (35.3)"

				Case "SW30HR-320"
					flowspec = "5,000 (18.9)"
					recspec = "99.6"
					pressurespec = "800 (55.2)"
					saltspec = "320 (27.7)"

				Case "SW30-380"
					flowspec = "8,000 (30.3)"
					recspec = "99.3"
					pressurespec = "800 (55.2)"
					saltspec = "380 (35.3)"


				Case "NF200-2540"
					flowspec = "460 (1.7)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "28 (2.6)"

				Case "NF200-4040"
					flowspec = "1,350 (5.1)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "82 (7.6)"

				Case "NF200-400"
					flowspec = "6,800 (25.7)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "400 (37.2)"

				Case "NF270-2540"
					flowspec = "850 (3.2)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "28 (2.6)"

				Case "NF270-4040"
					flowspec = "2,500 (9.5)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "82 (7.6)"

				Case "NF270-400"
					flowspec = "12,500 (47)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "400 (37.2)"

				Case "NF90-2540"
					flowspec = "700 (2.6)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "28 (2.6)"

				Case "NF90-4040"
					flowspec = "1,850 (7.0)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "82 (7.6)"

				Case "NF90-400"
					flowspec = "10,300 (39)"
					recspec = "97.0"
					pressurespec = "70 (4.8)"
					saltspec = "400 (37.2)"

					'new HR-RO series
				Case "HSRO-4040-FF"
					flowspec = "1,900 (7.2)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "90 (8.4)"

				Case "HSRO-390-FF"
					flowspec = "9,000 (34)"
					recspec = "99.5"
					pressurespec = "225 (15.5)"
					saltspec = "390 (36.2)"
			End Select
		End If
		' The return type is Object, but the value is this String; empty fields are still joined,
		' so positions hold only while no field itself contains ';'.
		getProdSpec = flowspec & ";" & recspec & ";" & pressurespec & ";" & saltspec & ";" & areaspec & ";" & apspec & ";" & ueapspec & ";" & flowspecunit & ";" & strtmp

	End Function

	''' <summary>
	''' Copies only the unit index and unit name of flow, pressure, temperature and TDS from oSrc to
	''' oTarget; the numeric values are left as they are.
	''' </summary>
	Private Sub priAssignStreamUnit(ByRef oTarget As cWater, ByRef oSrc As cWater)
		oTarget.Flow.Unit_Index = oSrc.Flow.Unit_Index
		oTarget.Flow.Unit = oSrc.Flow.Unit

		oTarget.Pressure.Unit_Index = oSrc.Pressure.Unit_Index
		oTarget.Pressure.Unit = oSrc.Pressure.Unit

		oTarget.Temperature.Unit_Index = oSrc.Temperature.Unit_Index
		oTarget.Temperature.Unit = oSrc.Temperature.Unit

		oTarget.TDS.Unit_Index = oSrc.TDS.Unit_Index
		oTarget.TDS.Unit = oSrc.TDS.Unit
	End Sub
	''' <summary>
	''' Stamps the unit labels of template water oW onto the project's feed streams, system and pass
	''' streams, pump, stage and first-pressure-vessel quantities, and that vessel's elements.
	''' Dosing amounts take the TDS unit, set points and recirculation flows take the flow unit, and
	''' pressures take the pressure unit. Unlike ReCalcProjOnConvUnit, it changes no values and does
	''' not visit WaterFed or the convergence and divergence streams.
	''' </summary>
	Public Sub AssignStreamUnit2Proj(ByRef oP As cROSAProjItem, ByRef oW As cWater)
		On Error GoTo L0
		Dim i As Short
		Dim j As Short
		Dim k As Short

		' Acid dosing is labelled with oW's TDS unit.
		oP.AcidAdded.Unit_Index = oW.TDS.Unit_Index
		oP.AcidAdded.Unit = oW.TDS.Unit

		priAssignStreamUnit(oP.Fed_Adjusted, oW)
		priAssignStreamUnit(oP.Fed_Rejected, oW)

		For i = 1 To oP.WaterFeeds.Count
			priAssignStreamUnit(oP.WaterFeeds.Item(i), oW)
		Next

		priAssignStreamUnit(oP.RO_System.feed_stream, oW)
		priAssignStreamUnit(oP.RO_System.permeate_stream, oW)
		priAssignStreamUnit(oP.RO_System.Concentrate_Stream, oW)

		For i = 1 To oP.RO_System.Passes.Count
			priAssignStreamUnit(oP.RO_System.Passes.Item(i).feed_stream, oW)
			priAssignStreamUnit(oP.RO_System.Passes.Item(i).permeate_stream, oW)
			priAssignStreamUnit(oP.RO_System.Passes.Item(i).Concentrate_Stream, oW)
			'side water feed
			oP.RO_System.Passes.Item(i).SideFeed.Dosing_Amt.Unit_Index = oW.TDS.Unit_Index
			oP.RO_System.Passes.Item(i).SideFeed.Dosing_Amt.Unit = oW.TDS.Unit

			oP.RO_System.Passes.Item(i).Pump.Pressure.Unit_Index = oW.Pressure.Unit_Index
			oP.RO_System.Passes.Item(i).Pump.Pressure.Unit = oW.Pressure.Unit

			oP.RO_System.Passes.Item(i).ExitPressure.Unit_Index = oW.Pressure.Unit_Index
			oP.RO_System.Passes.Item(i).ExitPressure.Unit = oW.Pressure.Unit

			oP.RO_System.Passes.Item(i).Pump.Set_Point.Unit_Index = oW.Flow.Unit_Index
			oP.RO_System.Passes.Item(i).Pump.Set_Point.Unit = oW.Flow.Unit

			For j = 1 To oP.RO_System.Passes.Item(i).Stages.Count
				oP.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Unit_Index = oW.Pressure.Unit_Index
				oP.RO_System.Passes.Item(i).Stages.Item(j).BackPressure.Unit = oW.Pressure.Unit

				oP.RO_System.Passes.Item(i).Stages.Item(j).BoosterPump.Pressure.Unit_Index = oW.Pressure.Unit_Index
				oP.RO_System.Passes.Item(i).Stages.Item(j).BoosterPump.Pressure.Unit = oW.Pressure.Unit

				oP.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Unit_Index = oW.Pressure.Unit_Index
				oP.RO_System.Passes.Item(i).Stages.Item(j).PressDropInPlumbing.Unit = oW.Pressure.Unit

				oP.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Unit_Index = oW.Flow.Unit_Index
				oP.RO_System.Passes.Item(i).Stages.Item(j).RecircleStream.Flow.Unit = oW.Flow.Unit

				priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).feed_stream, oW)
				priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).permeate_stream, oW)
				priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).Concentrate_Stream, oW)

				priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).feed_stream, oW)
				priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).permeate_stream, oW)
				priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Concentrate_Stream, oW)

				For k = 1 To oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Count
					priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Item(k).feed_stream, oW)
					priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Item(k).permeate_stream, oW)
					priAssignStreamUnit(oP.RO_System.Passes.Item(i).Stages.Item(j).PressureVessels.Item(1).Elements.Item(k).Concentrate_Stream, oW)
				Next
			Next
		Next
		Exit Sub
L0:
		' After logging, streams not yet reached keep their old unit labels.
		EH.LogError(Err, "cRosaMain:AssignStreamUnit2Proj")
	End Sub

	''' <summary>
	''' Maps a pass ID to its PassNum by linear search; it returns 0 when oPasses is Nothing or no
	''' pass has that ID, and the first pass wins if IDs repeat.
	''' </summary>
	Public Function GetPassNum(ByRef oPasses As colSysPasses, ByVal ID As Integer) As Integer
		Dim i As Short
		If Not oPasses Is Nothing Then
			For i = 1 To oPasses.Count
				If oPasses.Item(i).ID = ID Then
					GetPassNum = oPasses.Item(i).PassNum
					Exit For
				End If
			Next
		End If
	End Function
	''' <summary>
	''' Returns the RName of the first entry whose ID equals idx, or Nothing (which compares equal
	''' to an empty string) when there is none or o is Nothing.
	''' </summary>
	Public Function GetDescName(ByRef o As colDesc, ByVal idx As Short) As String
		Dim i As Short
		If Not o Is Nothing Then
			For i = 1 To o.Count
				If o.Item(i).ID = idx Then
					GetDescName = o.Item(i).RName
					Exit For
				End If
			Next
		End If
	End Function
	''' <summary>
	''' Finds the ID of the entry named DName, comparing trimmed and upper-cased names. When none
	''' matches, it takes a new object from oEles.Desc, gives it an ID one above the largest present
	''' and adds it. Example: existing IDs 1, 3 and 7 give a new ID of 8. Returns 0 when oEles is
	''' Nothing.
	''' </summary>
	Public Function GetDescID(ByRef oEles As colDesc, ByVal DName As String) As Integer
		Dim i As Short
		Dim b As Boolean
		Dim idx As Integer 'contain the default value
		Dim oChem As cDesc

		If Not oEles Is Nothing Then
			For i = 1 To oEles.Count
				If UCase(Trim(oEles.Item(i).RName)) = UCase(Trim(DName)) Then
					b = True
					idx = oEles.Item(i).ID
					Exit For
				End If
			Next
			' The stored RName keeps DName's original spacing and case, and later lookups still
			' match it case-insensitively.
			If Not b Then
				oChem = oEles.Desc
				oChem.ID = 1 + priGetMaxID(oEles)
				oChem.RName = DName
				idx = oChem.ID
				oEles.Add(oChem)
			End If
		End If
		GetDescID = idx
	End Function

	''' <summary>
	''' Returns the largest ID in a late-bound collection, starting from 0, so an empty collection,
	''' a Nothing collection or one with only negative IDs gives 0.
	''' </summary>
	Private Function priGetMaxID(ByRef o As Object) As Integer
		Dim i As Short
		If Not o Is Nothing Then
			For i = 1 To o.Count
				If priGetMaxID < o.Item(i).ID Then
					priGetMaxID = o.Item(i).ID
				End If
			Next
		End If
	End Function

	''' <summary>
	''' Reads the recovery limit for water type WID from the first matching guideline row; a
	''' non-zero idx selects the SC variant of the table. Example: idx 1 and WID 3 query
	''' /dataroot/qry_GuideLine_SCRecovery[Water_Type = '3']. No matching row, or an error such as a
	''' missing Recovery element, returns 0.
	''' </summary>
	Public Function GetEleRecoveryLimitXML(ByVal idx As Short, ByVal WID As Short, ByRef objConfigDB As XmlDocument) As Double
		On Error GoTo L0
		Dim strSQL As String
		Dim lstObject As XmlNodeList

		strSQL = "/dataroot/"
		If idx <> 0 Then
			strSQL = strSQL & "qry_GuideLine_SCRecovery" & "["
		Else
			strSQL = strSQL & "qry_GuideLine_Recovery" & "["
		End If
		strSQL = strSQL & "Water_Type = '" & WID & "']"
		lstObject = objConfigDB.SelectNodes(strSQL)

		If lstObject.Count > 0 Then
			' Val reads the text with '.' as the decimal separator regardless of culture.
			GetEleRecoveryLimitXML = Val(lstObject.Item(0).SelectSingleNode("Recovery").InnerText)
		End If
		Exit Function
L0:
		EH.LogError(Err, "cRosaMain:GetEleRecoveryLimitXML")
	End Function
	''' <summary>
	''' Builds a colQty from the XML table that matches unit kind oTy, one cQty per row in document
	''' order. Unit tables fill ID and Unit_Index from UnitIndex, the unit label and the CV factor.
	''' The pressure-limit table instead fills ID from Prod_Idx, the pressure unit, and Value from
	''' the feed pressure. An error is logged, and the collection built so far is returned.
	''' </summary>
	Public Function GetQtyDataXML(ByVal oTy As QtyType, ByRef objConfigDB As System.Xml.XmlDocument) As colQty
		Dim objNode As Xml.XmlNode
		Dim lstObject As Xml.XmlNodeList
		Dim oC As cQty
		Dim sVal As String = ""
		On Error GoTo L0
		GetQtyDataXML = New colQty
		Select Case oTy
			Case QtyType.ConcentrationUnit
				sVal = "XREF_CONCENTRATION_UNIT"
			Case QtyType.TemperatureUnit
				sVal = "XREF_TEMP_UNIT"
			Case QtyType.MassUnit
				sVal = "XREF_MASS_UNIT"
			Case QtyType.flowunit
				sVal = "XREF_FLOWRATE_UNIT"
			Case QtyType.VolumeUnit
				sVal = "XREF_VOLUME_UNIT"
			Case QtyType.TimeUnit
				sVal = "XREF_TIME_UNIT"
			Case QtyType.LengthUnit
				sVal = "XREF_LEN_UNIT"
			Case QtyType.PressureUnit
				sVal = "XREF_PRESSURE_UNIT"
			Case QtyType.AreaUnit
				sVal = "XREF_AREA_UNIT"
			Case QtyType.AValueUnit
				sVal = "XREF_AV_UNIT"
			Case QtyType.BValueUnit
				sVal = "XREF_BV_UNIT"
			Case QtyType.PowerUnit
				sVal = "XREF_POWER_UNIT"
			Case QtyType.SpecificEnergyUnit
				sVal = "XREF_SPECIFICENERGY_UNIT"
			Case QtyType.PressureLimit
				sVal = "qry_GuideLine_Pressure"
		End Select

		lstObject = objConfigDB.SelectNodes("/dataroot/" & sVal)
		For Each objNode In lstObject
			oC = New cQty
			If oTy <> QtyType.PressureLimit Then
				' UnitIndex is read without an empty check; Val of empty text gives 0, so such a
				' row gets ID 0.
				oC.ID = Val(objNode.SelectSingleNode("UnitIndex").InnerText)
				oC.Unit_Index = Val(objNode.SelectSingleNode("UnitIndex").InnerText)
				If objNode.SelectSingleNode("Unit").InnerText <> "" Then
					oC.Unit = objNode.SelectSingleNode("Unit").InnerText
					' Plain-text labels are shown with superscript digits (ChrW(179) is ³,
					' ChrW(178) is ²), e.g. "m3/h" becomes "m³/h"; matches are exact and
					' case-sensitive, so "M3/h" stays as it is.
					If oC.Unit = "m3/h" Then
						oC.Unit = "m" & ChrW(179) & "/h"
					End If
					If oC.Unit = "m3/d" Then
						oC.Unit = "m" & ChrW(179) & "/d"
					End If
					If oC.Unit = "kwh/m3" Then
						oC.Unit = "kwh/m" & ChrW(179)
					End If
					If oC.Unit = "ft2" Then
						oC.Unit = "ft" & ChrW(178)
					End If
					If oC.Unit = "M2" Then
						oC.Unit = "M" & ChrW(178)
					End If
				End If
				If objNode.SelectSingleNode("Convertion").InnerText <> "" Then
					oC.CV = Val(objNode.SelectSingleNode("Convertion").InnerText)
				End If
			Else
				If objNode.SelectSingleNode("Prod_Idx").InnerText <> "" Then
					oC.ID = Val(objNode.SelectSingleNode("Prod_Idx").InnerText)
				End If
				If objNode.SelectSingleNode("Pressure_Unit_Idx").InnerText <> "" Then
					oC.Unit_Index = Val(objNode.SelectSingleNode("Pressure_Unit_Idx").InnerText)
				End If
				If objNode.SelectSingleNode("Unit").InnerText <> "" Then
					oC.Unit = objNode.SelectSingleNode("Unit").InnerText
				End If
				If objNode.SelectSingleNode("Feed_Pressure").InnerText <> "" Then
					oC.Value = Val(objNode.SelectSingleNode("Feed_Pressure").InnerText)
				End If
			End If
			GetQtyDataXML.Add(oC)
		Next

		Exit Function
L0:
		EH.LogError(Err, "cRosaMain:GetQtyDataXML")
	End Function

	''' <summary>
	''' Built-in single-entry A-value unit table with ID, Unit_Index and CV all 1.
	''' </summary>
	Private Function priGetAValUnit() As colQty
		Dim oC As cQty
		priGetAValUnit = New colQty
		oC = priGetAValUnit.Qty
		oC.ID = 1
		oC.Unit = "gfd/psig"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetAValUnit.Add(oC)

	End Function
	Private Function priGetBValUnit() As colQty
		Dim oC As cQty
		priGetBValUnit = New colQty
		oC = priGetBValUnit.Qty
		oC.ID = 1
		oC.Unit = "gfd"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetBValUnit.Add(oC)
	End Function
	''' <summary>
	''' Two area entries whose ID, Unit_Index and insertion position are equal; that matters
	''' wherever such a table is searched by position, as priCV does.
	''' </summary>
	Private Function priGetAreaUnit() As colQty
		Dim oC As cQty
		priGetAreaUnit = New colQty
		oC = priGetAreaUnit.Qty
		oC.ID = 1
		oC.Unit = "ft2"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetAreaUnit.Add(oC)
		oC = priGetAreaUnit.Qty
		oC.ID = 2
		oC.Unit = "M2"
		oC.Unit_Index = 2
		oC.CV = 10.7639
		priGetAreaUnit.Add(oC)
	End Function
	''' <summary>
	''' Two pressure entries with factors relative to index 1; they are the same factors priCV falls
	''' back to when goPUnit is Nothing.
	''' </summary>
	Private Function priGetPressureUnit() As colQty
		Dim oC As cQty
		priGetPressureUnit = New colQty
		oC = priGetPressureUnit.Qty
		oC.ID = 1
		oC.Unit = "psig"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetPressureUnit.Add(oC)
		oC = priGetPressureUnit.Qty
		oC.ID = 2
		oC.Unit = "bar"
		oC.Unit_Index = 2
		oC.CV = 0.06894757

		priGetPressureUnit.Add(oC)
	End Function
	''' <summary>
	''' Four length entries with CV relative to index 1; as in the other fixed unit tables, ID,
	''' Unit_Index and insertion position are the same number.
	''' </summary>
	Private Function priGetLenUnit() As colQty
		Dim oC As cQty
		priGetLenUnit = New colQty
		oC = priGetLenUnit.Qty
		oC.ID = 1
		oC.Unit = "ft"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetLenUnit.Add(oC)
		oC = priGetLenUnit.Qty
		oC.ID = 2
		oC.Unit = "m"
		oC.Unit_Index = 2
		oC.CV = 3.281
		priGetLenUnit.Add(oC)
		oC = priGetLenUnit.Qty
		oC.ID = 3
		oC.Unit = "cm"
		oC.Unit_Index = 3
		oC.CV = 0.03281
		priGetLenUnit.Add(oC)
		oC = priGetLenUnit.Qty
		oC.ID = 4
		oC.Unit = "mm"
		oC.Unit_Index = 4
		oC.CV = 0.003281
		priGetLenUnit.Add(oC)
	End Function
	''' <summary>
	''' Five time entries, each CV a multiple of index 1's.
	''' </summary>
	Private Function priGetTimeUnit() As colQty
		Dim oC As cQty
		priGetTimeUnit = New colQty
		oC = priGetTimeUnit.Qty
		oC.ID = 1
		oC.Unit = "Second"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetTimeUnit.Add(oC)
		oC = priGetTimeUnit.Qty
		oC.ID = 2
		oC.Unit = "Minute"
		oC.Unit_Index = 2
		oC.CV = 60
		priGetTimeUnit.Add(oC)
		oC = priGetTimeUnit.Qty
		oC.ID = 3
		oC.Unit = "Hour"
		oC.Unit_Index = 3
		oC.CV = 3600
		priGetTimeUnit.Add(oC)
		oC = priGetTimeUnit.Qty
		oC.ID = 4
		oC.Unit = "Day"
		oC.Unit_Index = 4
		oC.CV = 86400
		priGetTimeUnit.Add(oC)
		oC = priGetTimeUnit.Qty
		oC.ID = 5
		oC.Unit = "Week"
		oC.Unit_Index = 5
		oC.CV = 604800
		priGetTimeUnit.Add(oC)

	End Function
	''' <summary>
	''' Two volume entries whose labels use superscript three, with CV relative to index 1.
	''' </summary>
	Private Function priGetVolumeUnit() As colQty
		Dim oC As cQty
		priGetVolumeUnit = New colQty
		oC = priGetVolumeUnit.Qty
		oC.ID = 1
		oC.Unit = "ft" & ChrW(179)
		oC.Unit_Index = 1
		oC.CV = 1
		priGetVolumeUnit.Add(oC)
		oC = priGetVolumeUnit.Qty
		oC.ID = 2
		oC.Unit = "M" & ChrW(179)
		oC.Unit_Index = 2
		oC.CV = 0.0283117

		priGetVolumeUnit.Add(oC)
	End Function
	''' <summary>
	''' Reads the product guideline rows for one water type, using the SC variant of the table when
	''' iSC is non-zero, into a colDesc with one cDesc per product. Each cDesc gets three Descs, for
	''' feed, permeate and concentrate flow, each "value;flow unit index;unit", or "0" when the
	''' value is empty. Example: Feed_Flow 120, Flow_Unit_Idx 1 and Unit gpm give "120;1;gpm".
	''' Errors are logged, and the rows read so far are kept.
	''' </summary>
	Public Function GetProdGuideXML(ByVal Water_Idx As Short, ByVal iSC As Short, ByRef goConfigDB As XmlDocument) As colDesc
		Dim oWQ As cDesc
		Dim objNode As Xml.XmlNode
		Dim lstObject As Xml.XmlNodeList
		Dim sUnit As Object
		Dim sFU As String = ""
		Dim strSQL As String = ""
		On Error GoTo L0

		strSQL = "/dataroot/"
		If iSC <> 0 Then
			strSQL = strSQL & "qry_GuideLine_SCProd" & "["
		Else
			strSQL = strSQL & "qry_GuideLine_Prod" & "["
		End If
		strSQL = strSQL & "Water_Type = '" & Water_Idx & "']"
		GetProdGuideXML = New colDesc
		lstObject = goConfigDB.SelectNodes(strSQL)
		If lstObject.Count > 0 Then
			For Each objNode In lstObject
				oWQ = New cDesc
				oWQ.ID = Val(objNode.SelectSingleNode("Prod_Idx").InnerText)
				oWQ.RName = objNode.SelectSingleNode("ProductName").InnerText
				sUnit = objNode.SelectSingleNode("Unit").InnerText
				If objNode.SelectSingleNode("Flow_Unit_Idx").InnerText <> "" Then
					' Val returns a Double that is stored as text in sFU, so "01" becomes "1".
					sFU = Val(objNode.SelectSingleNode("Flow_Unit_Idx").InnerText)
				End If
				AddIfNotEmpty(objNode, "Feed_Flow", ";" & sFU & ";" & sUnit, "0", oWQ)
				AddIfNotEmpty(objNode, "Perm_Flow", ";" & sFU & ";" & sUnit, "0", oWQ)
				AddIfNotEmpty(objNode, "Con_Flow", ";" & sFU & ";" & sUnit, "0", oWQ)
				GetProdGuideXML.Add(oWQ)

			Next
		End If
		Exit Function
L0:
		EH.LogError(Err, "cRosaMain:GetProdGuideXML")
	End Function
	''' <summary>
	''' Loads a lookup list chosen by oTy into a colDesc: each row's Index becomes ID and its
	''' Description becomes RName, and some kinds append extra Descs in a fixed order. An oTy
	''' outside the enum returns Nothing. There is no error handler, so a missing Index or
	''' Description element, or a non-numeric Seq, raises to the caller.
	''' </summary>
	Public Function GetCollectionDataXML(ByVal oTy As Typlst, ByRef objConfigDB As System.Xml.XmlDocument) As colDesc
		Dim objNode As Xml.XmlNode
		Dim lstObject As Xml.XmlNodeList
		Dim oWQ As cDesc
		Dim sVal As String = ""

		Select Case oTy
			Case Typlst.BalanceChem
				sVal = "XREF_BALANCE_CHEM"
			Case Typlst.WaterType
				sVal = "XREF_WATER_TYPE"
			Case Typlst.UnitSet
				sVal = "qry_Unit_Set"
			Case Typlst.Language
				sVal = "XREF_LANGUAGE"
			Case Typlst.ElementProd
				sVal = "qry_Product_Desc_Export"
			Case Typlst.DosingChem
				sVal = "XREF_DOSING_CHEM"
			Case Else
				GetCollectionDataXML = Nothing
				Exit Function
		End Select

		GetCollectionDataXML = New colDesc
		lstObject = objConfigDB.SelectNodes("/dataroot/" & sVal)


		For Each objNode In lstObject
			oWQ = New cDesc
			oWQ.ID = Val(objNode.SelectSingleNode("Index").InnerText)
			oWQ.RName = objNode.SelectSingleNode("Description").InnerText
			' The order of AddIfNotEmpty calls fixes positions in Descs. For element products,
			' each of the first eight adds "n.a" when empty, so positions stay fixed; for unit
			' sets, an empty Flow_Unit adds nothing, and Pressure_Unit then moves to position 1.
			Select Case oTy
				Case Typlst.BalanceChem

				Case Typlst.WaterType
					AddIfNotEmpty(objNode, "sys_idx", "", "", oWQ)
					' Seq is optional, but when present its text must convert with CInt.
					If objNode.SelectSingleNode("Seq") IsNot Nothing Then
						oWQ.seq = CInt(objNode.SelectSingleNode("Seq").InnerText)
					End If
				Case Typlst.UnitSet
					AddIfNotEmpty(objNode, "Flow_Unit", " (Flow)", "", oWQ)
					AddIfNotEmpty(objNode, "Pressure_Unit", " (pressure)", "", oWQ)
				Case Typlst.Language

				Case Typlst.ElementProd
					AddIfNotEmpty(objNode, "Spec_PF", "", "n.a", oWQ)
					AddIfNotEmpty(objNode, "Spec_Salt", "", "n.a", oWQ)
					AddIfNotEmpty(objNode, "Spec_FP", "", "n.a", oWQ)
					AddIfNotEmpty(objNode, "Spec_ActiveArea", "", "n.a", oWQ)
					' The feed pressure entry is suffixed with ';' and the row's Unit text, and
					' Unit must exist even when Feed_Pressure is empty.
					AddIfNotEmpty(objNode, "Feed_Pressure", ";" & objNode.SelectSingleNode("Unit").InnerText, "n.a", oWQ)
					AddIfNotEmpty(objNode, "Spec_Recovery", "", "n.a", oWQ)
					AddIfNotEmpty(objNode, "Spec_Solute", "", "n.a", oWQ)
					AddIfNotEmpty(objNode, "Spec_Conc", "", "n.a", oWQ)
					AddIfNotEmpty(objNode, "Obsolete", "", "0", oWQ)
				Case Typlst.DosingChem
					AddIfNotEmpty(objNode, "Acid", "", "0", oWQ)
			End Select
			GetCollectionDataXML.Add(oWQ)
		Next
	End Function

	''' <summary>
	''' Appends the named child's text plus strAdditionalText to objDesc.Descs, or strAlternateText
	''' when the text is empty, or nothing when both are empty; the child element must exist, since
	''' its InnerText is read directly.
	''' </summary>
	Private Sub AddIfNotEmpty(ByRef objNode As Xml.XmlNode, ByRef strNode As String, ByRef strAdditionalText As String, ByRef strAlternateText As String, ByRef objDesc As cDesc)
		Dim strValue As String = objNode.SelectSingleNode(strNode).InnerText
		If strValue <> "" Then
			objDesc.Descs.Add(strValue & strAdditionalText)
		Else
			If strAlternateText <> "" Then objDesc.Descs.Add(strAlternateText)
		End If

	End Sub
	''' <summary>
	''' Fixed three-entry list with IDs 1 to 3 in insertion order.
	''' </summary>
	Private Function priGetDosingChem() As colDesc
		Dim oWQ As cDesc
		priGetDosingChem = New colDesc
		oWQ = priGetDosingChem.Desc
		oWQ.ID = 1
		oWQ.RName = "H2SO4"
		priGetDosingChem.Add(oWQ)

		oWQ = priGetDosingChem.Desc
		oWQ.ID = 2
		oWQ.RName = "HCl"
		priGetDosingChem.Add(oWQ)

		oWQ = priGetDosingChem.Desc
		oWQ.ID = 3
		oWQ.RName = "NaOH"
		priGetDosingChem.Add(oWQ)
	End Function
	''' <summary>
	''' Fixed three-entry list with IDs 1 to 3 in insertion order.
	''' </summary>
	Private Function priGetBalanceChem() As colDesc
		Dim oWQ As cDesc
		priGetBalanceChem = New colDesc
		oWQ = priGetBalanceChem.Desc
		oWQ.ID = 1
		oWQ.RName = "NaCl"
		priGetBalanceChem.Add(oWQ)
		oWQ = priGetBalanceChem.Desc
		oWQ.ID = 2
		oWQ.RName = "CaCl2"
		priGetBalanceChem.Add(oWQ)

		oWQ = priGetBalanceChem.Desc
		oWQ.ID = 3
		oWQ.RName = "CaSO4"
		priGetBalanceChem.Add(oWQ)

	End Function
	''' <summary>
	''' IDs follow the bounds of gstrWaterType, so with a lower bound of 0 the first entry gets ID 0
	''' rather than 1.
	''' </summary>
	Private Function priGetWaterType() As colDesc
		Dim i As Short
		Dim oWQ As cDesc
		priGetWaterType = New colDesc
		For i = LBound(gstrWaterType) To UBound(gstrWaterType)
			oWQ = priGetWaterType.Desc
			oWQ.ID = i
			oWQ.RName = gstrWaterType(i)
			priGetWaterType.Add(oWQ)
		Next i
	End Function
	Private Function priGetConcUnit() As colQty
		Dim oC As cQty
		priGetConcUnit = New colQty
		oC = priGetConcUnit.Qty
		oC.ID = 1
		oC.Unit_Index = 1
		oC.Unit = "mg/l"
		oC.CV = 1
		priGetConcUnit.Add(oC)
	End Function
	''' <summary>
	''' ConvertUnit converts temperature by formula, so the CV stored for index 2 is not read there.
	''' </summary>
	Private Function priGetTempUnit() As colQty
		Dim oC As cQty
		priGetTempUnit = New colQty
		oC = priGetTempUnit.Qty
		oC.ID = 1
		oC.Unit = "C"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetTempUnit.Add(oC)
		oC = priGetTempUnit.Qty
		oC.ID = 2
		oC.Unit = "F"
		oC.Unit_Index = 2
		oC.CV = -17.2222
		priGetTempUnit.Add(oC)
	End Function
	''' <summary>
	''' Three mass entries with CV relative to index 1; priCV has no mass case, so ConvertUnit does
	''' not read these factors.
	''' </summary>
	Private Function priGetMassUnit() As colQty
		Dim oC As cQty
		priGetMassUnit = New colQty
		oC = priGetMassUnit.Qty
		oC.ID = 1
		oC.Unit = "gram"
		oC.Unit_Index = 1
		oC.CV = 1
		priGetMassUnit.Add(oC)
		oC = priGetMassUnit.Qty
		oC.ID = 2
		oC.Unit = "kilogram"
		oC.Unit_Index = 2
		oC.CV = 0.001
		priGetMassUnit.Add(oC)
		oC = priGetMassUnit.Qty
		oC.ID = 3
		oC.Unit = "lb"
		oC.Unit_Index = 3
		oC.CV = 0.0004545454
		priGetMassUnit.Add(oC)
	End Function
	''' <summary>
	''' Builds a colSpareSalts from XREF_SPARE_SALTS rows, keyed by SaltName, with three
	''' coefficients and a safety factor parsed by Val, where non-numeric text gives 0. An error,
	''' such as a missing element, is logged, and the salts added so far are returned.
	''' </summary>
	Public Function GetSpareSaltsXML(ByRef objConfigDB As XmlDocument) As colSpareSalts
		On Error GoTo L0
		Dim lstObject As Xml.XmlNodeList
		Dim objNode As XmlNode
		Dim oSSalt As cSpareSalt

		GetSpareSaltsXML = New colSpareSalts
		lstObject = objConfigDB.SelectNodes("/dataroot/XREF_SPARE_SALTS")
		For Each objNode In lstObject
			oSSalt = New cSpareSalt
			oSSalt.SaltName = objNode.SelectSingleNode("SaltName").InnerText
			oSSalt.A_KSP = Val(objNode.SelectSingleNode("A_KSP").InnerText)
			oSSalt.B_KSP = Val(objNode.SelectSingleNode("B_KSP").InnerText)
			oSSalt.C_KSP = Val(objNode.SelectSingleNode("C_KSP").InnerText)
			oSSalt.SafetyFactor = Val(objNode.SelectSingleNode("SafetyFactor").InnerText)
			GetSpareSaltsXML.Add(oSSalt, oSSalt.SaltName)
		Next

		Exit Function
L0:
		EH.LogError(Err, "cRosaMain:GetSpareSaltsXML")
	End Function
	''' <summary>
	''' Returns DefaultValue when the child is missing or empty, otherwise the child's text as a
	''' String; the text is not converted to DefaultValue's type, so callers comparing numbers must
	''' convert it.
	''' </summary>
	Private Function priGetOptionalValue(ByRef objNode As Xml.XmlNode, ByRef Name As String, ByRef DefaultValue As Object) As Object
		Dim objItm As Xml.XmlNode = objNode.SelectSingleNode(Name)

		If objItm Is Nothing OrElse objItm.InnerText = "" Then
			priGetOptionalValue = DefaultValue
			Exit Function
		End If
		Dim itm As Object = objItm.InnerText
		If IsDBNull(itm) And Not IsDBNull(DefaultValue) Then
			priGetOptionalValue = DefaultValue
		Else
			priGetOptionalValue = objItm.InnerText
		End If
	End Function

	''' <summary>
	''' Values select the table in GetCollectionDataXML; any other value makes it return Nothing.
	''' </summary>
	Public Enum Typlst
		BalanceChem = 1
		WaterType = 2
		UnitSet = 3
		Language = 4
		ElementProd = 5
		DosingChem = 6
	End Enum
	''' <summary>
	''' ConvertUnit, priCV and GetQtyDataXML all branch on these explicit values. PressureLimit,
	''' PowerUnit and SpecificEnergyUnit have XML tables but no priCV case, so converting them
	''' yields 0 unless the two indices match.
	''' </summary>
	Public Enum QtyType
		ConcentrationUnit = 1
		TemperatureUnit = 2
		MassUnit = 3
		flowunit = 4
		VolumeUnit = 5
		TimeUnit = 6
		LengthUnit = 7
		PressureUnit = 8
		AreaUnit = 9
		AValueUnit = 10
		BValueUnit = 11
		PressureLimit = 20
		PowerUnit = 21
		SpecificEnergyUnit = 22
	End Enum

End Class
