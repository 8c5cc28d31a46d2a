' Gives each series in the first chart group of a C1 2D chart a color, a solid line of thickness 1
' and a marker shape, pairing series with the grid's visible data rows in order. One counter walks
' a 50-slot palette once per data row, hidden or not. Each slot takes its colors from the style
' object's color scheme when one is set, or else from a built-in table of OLE color constants, and
' its marker from a set of shapes that repeats every 15 slots. The routine reads the Grid rows,
' the chart reached through mvarIQueryGraph2DStyle, LegendLabels and IsItScatter, all shared
' members of the class, and writes only to the series it styles: Offset, line style, symbol style
' and Tag. It works on whatever series ChartGroups(0) holds when called, so it has an effect only
' once that list has been filled, and any exception stops it without notice.
Option Strict Off
Option Explicit On
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.AdomdInterop.Common

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

	''' <summary>
	''' Styles the series of the first chart group, one series per visible grid row, in row order.
	''' Hidden rows get no series but still use up a palette slot, so a series takes the color and
	''' marker of its row's position. Example: with rows visible, hidden, visible, series 0 gets
	''' number 1 and series 1 gets number 3.
	''' </summary>
	Private Sub SetStylesForGraph_MeasureAsLabel()
		' iRow counts grid rows including the fixed header rows, so a data row's 1-based position
		' among data rows is iRow - Grid.Rows.Fixed + 1, and that position, wrapped into 1 to 50,
		' is the palette number the row gets. Example: with one fixed row, iRow 3 is data row 3
		' and takes number 3, and iRow 52 is data row 52 and takes number 2.
		Dim LastRow, iRow As Integer
		' Counts the series styled so far; the legend step below compares it with
		' LegendLabels.Count.
		Dim LegendIndex As Integer = 0
		' Palette number from 1 to 50, shared by colors and marker shapes. It starts at 0 so the
		' first increment gives 1.
		Dim CurrentColorNumber As Integer = 0
		LastRow = Grid.Rows.Fixed
		' Position in the series list. It moves only on visible rows, so the nth visible row is
		' paired with series n.
		Dim SeriesOrder As Integer
		Dim NumOfRows As Integer = Grid.Rows.Count
		' Zero-based to match SeriesList.Item, so the first visible data row takes series 0 and
		' the nth visible row takes series n - 1.
		SeriesOrder = 0
		' Assigned only in the visible branch. Because hidden rows jump straight to Nextrow2, the
		' styling code below is reached only after that assignment, so ser always holds the series
		' fetched in the same pass of the loop.
		Dim ser As ChartDataSeries
		' Any exception ends styling at that point and is discarded. Series styled before it keep
		' their new look, the rest keep their old one, and the caller gets no error.
		Try
			' Only ChartGroups(0) is styled. An empty series list leaves the chart unchanged.
			If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
				' Last valid index in the series list, used to stop once every series has a row.
				Dim Index As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count - 1
				' Starts after the fixed header rows, so the first data row is paired with series
				' 0.
				For iRow = Grid.Rows.Fixed To Grid.Rows.Count - 1
					' Checked before visibility, so the loop also stops when the series run out
					' while rows remain. With more visible rows than series, the extra rows are
					' ignored. This check keeps the Item call below within 0 to Index.
					If SeriesOrder > Index Then GoTo LineFound
					' Fixed header rows never reach this test because the loop starts after them,
					' so whether a header row is visible does not shift the pairing of rows to
					' series or the palette numbers.
					If Grid.Rows.Item(iRow).Visible Then
						' SeriesOrder is advanced right after the fetch so the next visible row
						' takes the next series.
						ser = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Item(SeriesOrder)
						' After this, SeriesOrder is the count of series fetched so far. When it
						' passes Index, the test at the top of the loop ends it on the next pass,
						' after this series has been styled. Example: 3 series give Index 2; the
						' third visible row fetches series 2 and sets SeriesOrder to 3, and the
						' next pass jumps to LineFound.
						SeriesOrder = SeriesOrder + 1
						' Wraps after 50 because both palettes have exactly 50 entries. Example:
						' the 52nd data row, visible or hidden, gets number 2.
						CurrentColorNumber = CurrentColorNumber + 1
						' Keeps the number within 1 to 50, so one case of whichever Select runs
						' below always matches. Neither Select has a Case Else, so a number
						' outside that range would leave the color and shape of the series as they
						' were.
						If CurrentColorNumber > 50 Then CurrentColorNumber = 1
					Else
						' A hidden row still advances the number so later rows keep the palette
						' slot of their position. Without this, every color and marker after the
						' first hidden row would shift by one.
						CurrentColorNumber = CurrentColorNumber + 1
						' Same wrap as in the visible branch. Since each data row adds exactly
						' one, a row at position p among data rows gets ((p - 1) Mod 50) + 1
						' whatever mix of visible and hidden rows comes before it. Example: p =
						' 101 gives 1, and p = 75 gives 25.
						If CurrentColorNumber > 50 Then
							' Reset to 1 rather than 0, as in the visible branch, because neither
							' palette has an entry for 0.
							CurrentColorNumber = 1
						End If
						' Skips styling and the legend counter. SeriesOrder is not advanced, so
						' the same series goes to the next visible row.
						GoTo Nextrow2
					End If
					' Read again on each pass from ChartGroups(0). Nothing in this loop changes
					' the chart type, so every series styled in one call sees the same value.
					Dim chartType As C1.Win.C1Chart.Chart2DTypeEnum
					chartType = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType
					' Only bar charts get their series offset reset to 0; other chart types keep
					' the offset they already have.
					If chartType = Chart2DTypeEnum.Bar Then
						ser.Offset = 0
					End If
					' Every styled series gets a solid line of thickness 1, whatever pattern or
					' thickness it had before.
					ser.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
					' As with every property set here, only series paired with a visible row are
					' touched. When the visible rows run out before the series do, the remaining
					' series keep their previous offset, line, colors, markers and Tag.
					ser.LineStyle.Thickness = 1
					' Reads ChartType from the chart again instead of using the chartType local;
					' both come from ChartGroups(0) and hold the same value at this point.
					Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType
						Case Chart2DTypeEnum.XYPlot, Chart2DTypeEnum.HiLoOpenClose, Chart2DTypeEnum.Candle, Chart2DTypeEnum.Bubble
							ser.SymbolStyle.Shape = SymbolShapeEnum.Dot
					End Select
					' A color scheme, when set, always wins over the fixed palette. Only the
					' colors differ between the two branches; the marker shape for a given number
					' is the same in both.
					If Not (mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing) Then
						' Line and marker get the same color. Shapes repeat every 15 numbers, from
						' Dot through OpenInvertedTri, so numbers 1, 16, 31 and 46 all use Dot and
						' differ only by color. Example: number 17 gives DataPoint17Color with a
						' Box marker. Keep the two Select blocks in step when changing a shape.
						Select Case CurrentColorNumber
							' Numbers 1 to 15 form the first shape cycle. Number 1 belongs to the
							' first data row whether or not that row is visible, so if that row is
							' hidden, DataPoint1Color is first used by the 51st data row.
							Case 1
								' Line and symbol read the same schema member here and in every
								' case of this Select, so a series and its markers always share
								' one color.
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint1Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 2
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint2Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 3
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint3Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint3Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 4
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint4Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint4Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							Case 5
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint5Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint5Color
								' Star falls on every number that leaves 5 after dividing by 15:
								' 5, 20, 35 and 50.
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
							Case 6
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint6Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint6Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.VerticalLine
							Case 7
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint7Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint7Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.HorizontalLine
							Case 8
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint8Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint8Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
							Case 9
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint9Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint9Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Circle
							Case 10
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint10Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint10Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Square
							Case 11
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint11Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint11Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
							Case 12
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint12Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint12Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.DiagCross
							Case 13
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint13Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint13Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenTri
							Case 14
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint14Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint14Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenDiamond
							Case 15
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint15Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint15Color
								' Number 15 closes the first cycle. Numbers 30 and 45 share this
								' shape and differ from it only by color.
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenInvertedTri
							' Start of the second cycle. Number 16 repeats the Dot of number 1, so
							' the series of the 1st and 16th data rows can be told apart only by
							' DataPoint1Color versus DataPoint16Color.
							Case 16
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint16Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint16Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 17
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint17Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint17Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 18
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint18Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint18Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 19
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint19Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint19Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							Case 20
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint20Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint20Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
							Case 21
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint21Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint21Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.VerticalLine
							Case 22
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint22Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint22Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.HorizontalLine
							Case 23
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint23Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint23Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
							Case 24
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint24Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint24Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Circle
							Case 25
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint25Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint25Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Square
							Case 26
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint26Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint26Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
							Case 27
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint27Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint27Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.DiagCross
							Case 28
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint28Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint28Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenTri
							Case 29
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint29Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint29Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenDiamond
							Case 30
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint30Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint30Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenInvertedTri
							' Third cycle, numbers 31 to 45, starting again from Dot.
							Case 31
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint31Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint31Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 32
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint32Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint32Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 33
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint33Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint33Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 34
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint34Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint34Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							Case 35
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint35Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint35Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
							Case 36
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint36Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint36Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.VerticalLine
							Case 37
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint37Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint37Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.HorizontalLine
							Case 38
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint38Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint38Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
							Case 39
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint39Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint39Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Circle
							Case 40
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint40Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint40Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Square
							Case 41
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint41Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint41Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
							Case 42
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint42Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint42Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.DiagCross
							Case 43
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint43Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint43Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenTri
							Case 44
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint44Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint44Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenDiamond
							Case 45
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint45Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint45Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenInvertedTri
							' The fourth cycle is cut short: only numbers 46 to 50 exist, Dot
							' through Star, because the count wraps at 50, which is not a multiple
							' of 15.
							Case 46
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint46Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint46Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 47
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint47Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint47Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 48
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint48Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint48Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 49
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint49Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint49Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							' Number 50 is the last slot, and the next data row wraps to number 1.
							' A Star marker is therefore followed by Dot rather than VerticalLine.
							' Example: data rows 50 and 51 get Star and Dot.
							Case 50
								ser.LineStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint50Color
								ser.SymbolStyle.Color = mvarIQueryGraph2DStyle.QueryGraphColorSchema.DataPoint50Color
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
						End Select
					Else
						' Fixed palette, used only when no color scheme is set. The values are OLE
						' color integers read by ColorTranslator.FromOle, not ARGB values, so
						' passing them to Color.FromArgb would give different colors.
						Select Case CurrentColorNumber
							' Same slot order and shapes as the schema branch, so whether a schema
							' is set changes only the color of each series, never which series
							' gets which marker. Number 1 is again the slot of the first data row,
							' visible or not.
							Case 1
								' Every case in this Select passes one constant to both LineStyle
								' and SymbolStyle, so a series and its markers share a color.
								' Changing a color means changing both calls of that case
								' together.
								ser.LineStyle.Color = ColorTranslator.FromOle(128)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(128)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 2
								ser.LineStyle.Color = ColorTranslator.FromOle(166)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(166)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 3
								ser.LineStyle.Color = ColorTranslator.FromOle(242)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(242)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 4
								ser.LineStyle.Color = ColorTranslator.FromOle(8947967)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(8947967)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							Case 5
								ser.LineStyle.Color = ColorTranslator.FromOle(16751615)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(16751615)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
							Case 6
								ser.LineStyle.Color = ColorTranslator.FromOle(16734719)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(16734719)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.VerticalLine
							Case 7
								ser.LineStyle.Color = ColorTranslator.FromOle(13959381)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(13959381)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.HorizontalLine
							Case 8
								ser.LineStyle.Color = ColorTranslator.FromOle(10420383)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(10420383)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
							Case 9
								ser.LineStyle.Color = ColorTranslator.FromOle(3037952)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(3037952)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Circle
							Case 10
								ser.LineStyle.Color = ColorTranslator.FromOle(5283584)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(5283584)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Square
							Case 11
								ser.LineStyle.Color = ColorTranslator.FromOle(8716041)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(8716041)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
							Case 12
								ser.LineStyle.Color = ColorTranslator.FromOle(13303701)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(13303701)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.DiagCross
							Case 13
								ser.LineStyle.Color = ColorTranslator.FromOle(11206655)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(11206655)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenTri
							Case 14
								ser.LineStyle.Color = ColorTranslator.FromOle(6488063)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(6488063)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenDiamond
							Case 15
								ser.LineStyle.Color = ColorTranslator.FromOle(56797)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(56797)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenInvertedTri
							' Numbers 16 to 30 reuse the shapes of numbers 1 to 15, each with its
							' own OLE constant.
							Case 16
								ser.LineStyle.Color = ColorTranslator.FromOle(35980)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(35980)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 17
								ser.LineStyle.Color = ColorTranslator.FromOle(17028)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(17028)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 18
								ser.LineStyle.Color = ColorTranslator.FromOle(28895)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(28895)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 19
								ser.LineStyle.Color = ColorTranslator.FromOle(3381759)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(3381759)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							Case 20
								ser.LineStyle.Color = ColorTranslator.FromOle(10801663)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(10801663)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
							Case 21
								ser.LineStyle.Color = ColorTranslator.FromOle(12058551)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(12058551)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.VerticalLine
							Case 22
								ser.LineStyle.Color = ColorTranslator.FromOle(5898073)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(5898073)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.HorizontalLine
							Case 23
								ser.LineStyle.Color = ColorTranslator.FromOle(50176)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(50176)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
							Case 24
								ser.LineStyle.Color = ColorTranslator.FromOle(32000)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(32000)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Circle
							Case 25
								ser.LineStyle.Color = ColorTranslator.FromOle(4671267)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(4671267)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Square
							Case 26
								ser.LineStyle.Color = ColorTranslator.FromOle(8421440)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(8421440)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
							Case 27
								ser.LineStyle.Color = ColorTranslator.FromOle(12303223)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(12303223)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.DiagCross
							Case 28
								ser.LineStyle.Color = ColorTranslator.FromOle(14277043)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(14277043)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenTri
							Case 29
								ser.LineStyle.Color = ColorTranslator.FromOle(13816530)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(13816530)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenDiamond
							Case 30
								ser.LineStyle.Color = ColorTranslator.FromOle(11579568)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(11579568)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenInvertedTri
							' Numbers 31 to 45, the third run of the same 15 shapes.
							Case 31
								ser.LineStyle.Color = ColorTranslator.FromOle(8224125)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(8224125)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 32
								ser.LineStyle.Color = ColorTranslator.FromOle(4868682)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(4868682)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 33
								ser.LineStyle.Color = ColorTranslator.FromOle(2576464)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(2576464)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 34
								ser.LineStyle.Color = ColorTranslator.FromOle(4227200)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(4227200)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							Case 35
								ser.LineStyle.Color = ColorTranslator.FromOle(5548457)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(5548457)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
							Case 36
								ser.LineStyle.Color = ColorTranslator.FromOle(9554120)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(9554120)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.VerticalLine
							Case 37
								ser.LineStyle.Color = ColorTranslator.FromOle(9934847)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(9934847)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.HorizontalLine
							Case 38
								ser.LineStyle.Color = ColorTranslator.FromOle(5329407)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(5329407)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
							Case 39
								ser.LineStyle.Color = ColorTranslator.FromOle(855551)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(855551)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Circle
							Case 40
								ser.LineStyle.Color = ColorTranslator.FromOle(159)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(159)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Square
							Case 41
								ser.LineStyle.Color = ColorTranslator.FromOle(1)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(1)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.InvertedTri
							Case 42
								ser.LineStyle.Color = ColorTranslator.FromOle(3355443)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(3355443)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.DiagCross
							Case 43
								ser.LineStyle.Color = ColorTranslator.FromOle(7237230)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(7237230)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenTri
							Case 44
								ser.LineStyle.Color = ColorTranslator.FromOle(11382189)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(11382189)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenDiamond
							Case 45
								ser.LineStyle.Color = ColorTranslator.FromOle(12713860)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(12713860)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.OpenInvertedTri
							' Numbers 46 to 50 close the palette with Dot through Star, matching
							' the schema branch for the same numbers.
							Case 46
								ser.LineStyle.Color = ColorTranslator.FromOle(16776960)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(16776960)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot
							Case 47
								ser.LineStyle.Color = ColorTranslator.FromOle(11776768)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(11776768)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
							Case 48
								ser.LineStyle.Color = ColorTranslator.FromOle(8684544)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(8684544)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Tri
							Case 49
								ser.LineStyle.Color = ColorTranslator.FromOle(52942)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(52942)
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Diamond
							' After number 50 the count restarts at 1, so the 51st data row gets
							' this table's first constant and the Dot marker again.
							Case 50
								ser.LineStyle.Color = ColorTranslator.FromOle(6029311)
								ser.SymbolStyle.Color = ColorTranslator.FromOle(6029311)
								' Last assignment of the fixed palette. The Tag step after the two
								' Selects runs next for every styled series, whichever branch
								' chose its colors.
								ser.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Star
						End Select
					End If
					' Scatter charts get no Tag. The guard compares the count of styled series
					' with LegendLabels.Count, while the lookup itself is keyed by the series
					' Label, not by that count.
					If LegendIndex < LegendLabels.Count AndAlso Not IsItScatter Then ser.Tag = LegendLabels.Item(ser.Label)
					' Advanced only for styled series, so after this line it equals SeriesOrder.
					LegendIndex = LegendIndex + 1
' Hidden rows jump here and the loop continues with the next row.
Nextrow2:
				Next iRow
' Reached once every series has been paired with a visible row, even if rows remain.
LineFound:
			End If
		Catch ex As Exception
		End Try
	End Sub

End Class
End Namespace
