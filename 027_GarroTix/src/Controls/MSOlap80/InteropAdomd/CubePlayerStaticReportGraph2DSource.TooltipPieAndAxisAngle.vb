' Supplies the hover, click and menu behaviour of a 2D chart built from cube query results. On
' mouse move over the plot area, the pointer is mapped to a chart series and point. Tooltip text
' is then built in one of several ways chosen by menuSelectedMeasure.Tag: all measures, a measure
' pair, a stacked graph, or a lookup of the matching QueryStaticResult cell. The text is written
' to mvarTooltip only when it differs from the current one. A left click on a pie chart either
' toggles a series' visibility from the legend or pulls a slice out or back in. A menu handler
' reads string tags to toggle the X-axis scroll bar, set the Y-axis start through a dialog, or
' rotate X-axis labels, and stores each choice in CPGraph2DSetting or the table style.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Forms.PaintEventArgs
Imports System.Console
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.CommonDefinitions


Namespace Controls.MSOlap80.InteropAdomd
	Partial Public Class CubePlayerStaticReportGraph2DSource
		Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource

		''' <summary>
		''' Only the plot area yields text. A move over the legend or any other region leaves
		''' sTooltipLocal empty, which clears the tooltip at the end.
		''' </summary>
		Private Sub OnGraphControlMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl.MouseMove
			Dim oThisControl As C1.Win.C1Chart.C1Chart = CType(sender, C1.Win.C1Chart.C1Chart)
			Dim iSeriesIndex As Integer = 0
			' Hit-testing and the read of point values use the first chart group, index 0. Only
			' the non-scatter pair branch also reads group 1.
			Dim oChartGroupLocal As C1.Win.C1Chart.ChartGroup = oThisControl.ChartGroups.Item(iSeriesIndex)
			Dim i, j, pointIndex As Integer
			' These start at -1 so that an index CoordToDataIndex does not set still fails the
			' sign checks below. The code uses the first out value as the series index into
			' SeriesList and the second as the point index.
			Dim iPointIndex As Integer = -1
			Dim iPointIndex1 As Integer = -1
			Dim iSeriesIdx As Integer = -1

			Dim eChartRegion As C1.Win.C1Chart.ChartRegionEnum = oThisControl.ChartRegionFromCoord(e.X, e.Y)
			Dim sTooltipLocal As String = ""
			Dim sMeasureCaption As String = ""
			Dim bWeHaveQueryGraphAllMember As Boolean = False
			Dim oQueryCellInfoLocal As QueryStaticReportCell

			If sender.GetType.FullName <> "C1.Win.C1Chart.C1Chart" Then
				Exit Sub
			End If

			Try

				Select Case eChartRegion
					Case ChartRegionEnum.Legend
					Case ChartRegionEnum.PlotArea


						' Most chart types accept a hit whose third out value is up to 5. Bars and
						' pies accept only 0, and non-stacked bars match on X alone.
						Dim iPtyRemove As CoordinateFocusEnum = CoordinateFocusEnum.XandYCoord
						Dim bStacked As Boolean = oChartGroupLocal.Stacked
						Dim iLastSeriesWithData As Integer = 5
						Select Case oChartGroupLocal.ChartType

							Case Chart2DTypeEnum.Bar

								If bStacked = False Then
									iPtyRemove = CoordinateFocusEnum.XCoord
									iLastSeriesWithData = 0
								Else
									iLastSeriesWithData = 0
								End If
							Case Chart2DTypeEnum.Pie

								iLastSeriesWithData = 0
						End Select


						Dim bFoundElementAtCoord As Boolean = oChartGroupLocal.CoordToDataIndex(e.X, e.Y, iPtyRemove, iPointIndex, iPointIndex1, iSeriesIdx)
						If bFoundElementAtCoord = True Then
						Else
							' This Exit Select leaves the region Select, not the method, so
							' control reaches the tooltip update with empty text and the tooltip
							' is cleared.
							Exit Select
						End If

						' For example, a line-chart hit with a third value of 3 passes, while a
						' bar hit with 1 is rejected.
						If iPointIndex < 0 OrElse iPointIndex1 < 0 OrElse iSeriesIdx > iLastSeriesWithData Then
							Exit Select
						End If

						' All-measure mode needs a Tag that is exactly QueryGraph2DAllMember and
						' has IsAllMeasure set. Any other Tag falls through to the pair, stacked
						' or grid-cell paths.
						If menuSelectedMeasure.Tag Is Nothing = False AndAlso menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) = True Then
							If DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure = True Then
								bWeHaveQueryGraphAllMember = True
							End If
						End If
						If bWeHaveQueryGraphAllMember = True Then

							' In this mode the series index must be a valid measure index and the
							' point index a valid group index. GroupSetters is keyed by the group
							' and the measure name, and when no setter is found no tooltip is
							' shown.
							i = iPointIndex
							j = iPointIndex1
							sTooltipLocal = ""
							If Me.CubePlayerResultsTableSource Is Nothing = True Then Exit Select
							If Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing = True Then Exit Select
							If i < 0 Then Exit Select
							If i >= Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Count Then
								Exit Select
							End If

							Dim oQueryGraph2DAllMemberLocal As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
							Dim oGroupSetter As GroupSetter = Nothing
							If oQueryGraph2DAllMemberLocal.Groups Is Nothing = True Then Exit Select
							If oQueryGraph2DAllMemberLocal.Groups.Count <= 0 Then Exit Select
							If oQueryGraph2DAllMemberLocal.GroupSetters Is Nothing = True Then Exit Select
							If oQueryGraph2DAllMemberLocal.GroupSetters.Count <= 0 Then Exit Select
							If j < 0 Then Exit Select
							If j >= oQueryGraph2DAllMemberLocal.Groups.Count Then
								Exit Select
							End If

							If oQueryGraph2DAllMemberLocal.GroupSetters.Item(oQueryGraph2DAllMemberLocal.Groups.Item(j), Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Item(i).MeasureName) Is Nothing = False Then
								oGroupSetter = oQueryGraph2DAllMemberLocal.GroupSetters.Item(oQueryGraph2DAllMemberLocal.Groups.Item(j), Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Item(i).MeasureName)
							End If
							If oGroupSetter Is Nothing = True Then Exit Select

							' The tooltip is the group caption, then the point's Y value indented
							' and formatted with the format string of the measure at the series
							' index.
							Dim oPointF As PointF = oChartGroupLocal.ChartData.SeriesList.Item(iPointIndex).PointData.Item(iPointIndex1)

							Dim iMeasureValue As Double = oPointF.Y
							sTooltipLocal += oGroupSetter.Caption
							sTooltipLocal += vbCrLf
							sTooltipLocal += "     " + Format(iMeasureValue, oQueryGraph2DAllMemberLocal.QueryMeasuresInMDX(iPointIndex).FormatStringToUse)


						Else

							' Pair mode shows two measure values for each point, taken from either
							' a scatter point or two aligned chart groups.
							If QueryGraph2DAllMember.IsPairMeasure Then


								Dim oQueryGraph2DAllMemberLocal As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
								Dim oGroupSetter As GroupSetter = Nothing

								i = iPointIndex
								j = iPointIndex1
								sTooltipLocal = ""
								' In a scatter, X and Y of one point carry the two measures. The
								' setter lookup uses Measure1index instead of the series index, so
								' the series index is not checked against the measure count here.
								If oQueryGraph2DAllMemberLocal.IsItScatter = True Then

									If Me.CubePlayerResultsTableSource Is Nothing = True Then Exit Select
									If Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing = True Then Exit Select
									If i < 0 Then Exit Select

									If oQueryGraph2DAllMemberLocal.Groups Is Nothing = True Then Exit Select
									If oQueryGraph2DAllMemberLocal.Groups.Count <= 0 Then Exit Select
									If oQueryGraph2DAllMemberLocal.GroupSetters Is Nothing = True Then Exit Select
									If oQueryGraph2DAllMemberLocal.GroupSetters.Count <= 0 Then Exit Select
									If j < 0 Then Exit Select
									If j >= oQueryGraph2DAllMemberLocal.Groups.Count Then
										Exit Select
									End If

									If oQueryGraph2DAllMemberLocal.GroupSetters.Item(oQueryGraph2DAllMemberLocal.Groups.Item(j), Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName) Is Nothing = False Then
										oGroupSetter = oQueryGraph2DAllMemberLocal.GroupSetters.Item(oQueryGraph2DAllMemberLocal.Groups.Item(j), Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName)
									End If
									If oGroupSetter Is Nothing = True Then Exit Select

									Dim oPointF1 As PointF = oChartGroupLocal.ChartData.SeriesList.Item(iPointIndex).PointData.Item(iPointIndex1)

									Dim iMeasureValue1 As Double = oPointF1.X
									Dim iMeasureValue2 As Double = oPointF1.Y
									sTooltipLocal += oGroupSetter.Caption
									sTooltipLocal += vbCrLf
									' The series label is read from Chart2DControl rather than the
									' sender, so both must show the same series list.
									sTooltipLocal += Chart2DControl.ChartGroups.Item(0).ChartData.SeriesList.Item(iPointIndex).Label
									sTooltipLocal += vbCrLf
									sTooltipLocal += vbCrLf

									sTooltipLocal += oQueryGraph2DAllMemberLocal.QueryMeasuresInMDX.Item(oQueryGraph2DAllMemberLocal.Measure1UniqueName).MeasureCaption
									sTooltipLocal += vbCrLf
									sTooltipLocal += "     " + iMeasureValue1.ToString(oQueryGraph2DAllMemberLocal.Measure1Format)
									sTooltipLocal += vbCrLf

									sTooltipLocal += oQueryGraph2DAllMemberLocal.QueryMeasuresInMDX.Item(oQueryGraph2DAllMemberLocal.Measure2UniqueName).MeasureCaption
									sTooltipLocal += vbCrLf
									sTooltipLocal += "     " + iMeasureValue2.ToString(oQueryGraph2DAllMemberLocal.Measure2Format)
									sTooltipLocal += vbCrLf

									sMeasureCaption = ""
								Else

									' Without scatter, measure 1 is the Y of group 0 and measure 2
									' is the Y of the same series and point in group 1. If group 1
									' lacks that point, the exception is caught and the tooltip is
									' cleared.
									If Me.CubePlayerResultsTableSource Is Nothing = True Then Exit Select
									If Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing = True Then Exit Select
									If i < 0 Then Exit Select
									If i >= Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Count Then
										Exit Select
									End If

									If oQueryGraph2DAllMemberLocal.Groups Is Nothing = True Then Exit Select
									If oQueryGraph2DAllMemberLocal.Groups.Count <= 0 Then Exit Select
									If oQueryGraph2DAllMemberLocal.GroupSetters Is Nothing = True Then Exit Select
									If oQueryGraph2DAllMemberLocal.GroupSetters.Count <= 0 Then Exit Select
									If j < 0 Then Exit Select
									If j >= oQueryGraph2DAllMemberLocal.Groups.Count Then
										Exit Select
									End If

									If oQueryGraph2DAllMemberLocal.GroupSetters.Item(oQueryGraph2DAllMemberLocal.Groups.Item(j), Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Item(i).MeasureName) Is Nothing = False Then
										oGroupSetter = oQueryGraph2DAllMemberLocal.GroupSetters.Item(oQueryGraph2DAllMemberLocal.Groups.Item(j), Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Item(i).MeasureName)
									End If
									If oGroupSetter Is Nothing = True Then Exit Select

									Dim oPointF_1 As PointF = oChartGroupLocal.ChartData.SeriesList.Item(iPointIndex).PointData.Item(iPointIndex1)


									Dim iMeasureValue1 As Double = oPointF_1.Y

									Dim oPointF_2 As PointF = oThisControl.ChartGroups.Item(1).ChartData.SeriesList.Item(iPointIndex).PointData.Item(iPointIndex1)
									Dim iMeasureValue2 As Double = oPointF_2.Y



									sTooltipLocal += oGroupSetter.Caption
									sTooltipLocal += vbCrLf

									sTooltipLocal += oQueryGraph2DAllMemberLocal.QueryMeasuresInMDX.Item(oQueryGraph2DAllMemberLocal.Measure1UniqueName).MeasureCaption
									sTooltipLocal += vbCrLf
									sTooltipLocal += "     " + iMeasureValue1.ToString(oQueryGraph2DAllMemberLocal.Measure1Format)
									sTooltipLocal += vbCrLf

									sTooltipLocal += oQueryGraph2DAllMemberLocal.QueryMeasuresInMDX.Item(oQueryGraph2DAllMemberLocal.Measure2UniqueName).MeasureCaption
									sTooltipLocal += vbCrLf
									sTooltipLocal += "     " + iMeasureValue2.ToString(oQueryGraph2DAllMemberLocal.Measure2Format)
									sTooltipLocal += vbCrLf

									sMeasureCaption = ""

								End If


							ElseIf QueryGraph2DAllMember.IfStacked Then

								' A stacked graph shows only the graph name and the Y value in
								' MeasureFormat. Groups and GroupSetters only need to be non-null,
								' because no setter is looked up.
								i = iPointIndex
								j = iPointIndex1
								sTooltipLocal = ""
								If Me.CubePlayerResultsTableSource Is Nothing = True Then Exit Select
								If Me.CubePlayerResultsTableSource.QueryStaticResult Is Nothing = True Then Exit Select
								If i < 0 Then Exit Select
								If i >= Me.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures.Count Then
									Exit Select
								End If

								Dim oQueryGraph2DAllMemberLocal As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
								Dim oGroupSetter As GroupSetter = Nothing
								If oQueryGraph2DAllMemberLocal.Groups Is Nothing = True Then Exit Select


								If oQueryGraph2DAllMemberLocal.GroupSetters Is Nothing = True Then Exit Select

								If j < 0 Then Exit Select


								Dim oPointF As PointF = oChartGroupLocal.ChartData.SeriesList.Item(iPointIndex).PointData.Item(iPointIndex1)

								Dim iMeasureValue As Double = oPointF.Y
								sTooltipLocal += oQueryGraph2DAllMemberLocal.GraphName

								sTooltipLocal += "     " + iMeasureValue.ToString(oQueryGraph2DAllMemberLocal.MeasureFormat)


								sMeasureCaption = ""

							Else

								' The fallback finds the grid cell behind the point by adding the
								' fixed row and column counts to the chart indices.
								i = iPointIndex + QueryStaticResult.ActualFixedRowCount
								j = iPointIndex1 + QueryStaticResult.ActualFixedColumnCount

								' The chart counts only visible rows, so the loop turns the
								' visible ordinal into a real row index. Example: fixed counts of
								' 1 and point 1 give i = 2; with row 1 visible, row 2 hidden and
								' row 3 visible, the second visible row is 3, so i = 3. If no row
								' matches, i keeps the computed value.
								Dim ii As Integer = 0 + QueryStaticResult.FixedRowCount - 1
								For pp As Integer = QueryStaticResult.FixedRowCount To QueryStaticResult.RowCount + QueryStaticResult.FixedRowCount - 1
									If Grid.Rows.Item(pp).Visible Then
										ii += 1
										If i = ii Then
											i = pp
											Exit For
										End If
									End If
								Next pp

								' The measure count is the stride used for both axis layouts
								' below, so it must be positive.
								If QueryStaticResult.QueryMeasures Is Nothing = True Then Exit Select
								If QueryStaticResult.QueryMeasures.Count <= 0 Then Exit Select
								' With measures on columns, each group spans QueryMeasures.Count
								' columns. For example, 3 measures and point 2 give column 6 after
								' the fixed columns, the group's first measure column.
								Select Case QueryStaticResult.MeasureAxisPosition
									Case CONSTQueryMeasure.MeasureAxisPositionState.OnColumnsAxis

										If menuSelectedMeasure.Tag Is Nothing = True Then
											j = iPointIndex1 * QueryStaticResult.QueryMeasures.Count + QueryStaticResult.ActualFixedColumnCount
										Else
											' A graph name from an all-member Tag selects columns
											' by measure caption. Any other Tag type uses the
											' stride formula, and its Exit Select leaves only this
											' inner Select, so the cell lookup still runs.
											If menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) = True Then
												sMeasureCaption = DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
											Else
												j = iPointIndex1 * QueryStaticResult.QueryMeasures.Count + QueryStaticResult.ActualFixedColumnCount
												Exit Select
											End If
											If sMeasureCaption = "" Then
												j = iPointIndex1 * QueryStaticResult.QueryMeasures.Count + QueryStaticResult.ActualFixedColumnCount
											Else

												' This scans the data row at iPointIndex +
												' ActualFixedRowCount, which is not the
												' visibility-adjusted i, for cells whose
												' CellMeasureCaption equals the graph name, and
												' takes the iPointIndex1-th match counting from
												' zero. Example: matches at columns 3, 7 and 11 with
												' point 1 give j = 7. With no match, j keeps its
												' earlier value.
												Dim sQueryMeasureCaption As String
												Dim iCaptureColIndex As Int32 = iPointIndex + QueryStaticResult.ActualFixedRowCount
												Dim iColIndex As Int32
												Dim iFixedColIndex As Int32 = -1
												If QueryStaticResult.DataArray Is Nothing = False Then

													For t As Integer = QueryStaticResult.DataArray.GetLowerBound(1) To QueryStaticResult.DataArray.GetUpperBound(1)
														iColIndex = t
														oQueryCellInfoLocal = CType(QueryStaticResult.DataArray.GetValue(iCaptureColIndex, iColIndex), QueryStaticReportCell)
														sQueryMeasureCaption = oQueryCellInfoLocal.CellMeasureCaption

														If sQueryMeasureCaption = sMeasureCaption Then
															iFixedColIndex += 1
															If iFixedColIndex = iPointIndex1 Then
																j = iColIndex
																Exit For
															End If
														End If
													Next t
												End If
											End If
										End If
									' With measures on rows, each series spans QueryMeasures.Count
									' rows, and this replaces the visibility-adjusted i. Example:
									' 2 measures, point 3 and 1 fixed row give row 7.
									Case CONSTQueryMeasure.MeasureAxisPositionState.OnRowsAxis
										i = (iPointIndex * QueryStaticResult.QueryMeasures.Count) + QueryStaticResult.ActualFixedRowCount
								End Select

								' The cell's tooltip is refreshed with the drill elements for row
								' i and column j of the grid query control before its ShortTooltip
								' is used.
								oQueryCellInfoLocal = CType(QueryStaticResult.DataArray.GetValue(i, j), QueryStaticReportCell)
								If oQueryCellInfoLocal Is Nothing = False Then

									oQueryCellInfoLocal.UpdateCellTooltip(QueryStaticResult.GetDrillElementsForDisplay_ADOMD(Me.CubePlayerResultsTableSource.GridQueryControl, i, j))

									sTooltipLocal = oQueryCellInfoLocal.ShortTooltip
								End If
							End If
						End If

				End Select

				' The text is assigned only when it changed, so an unchanged tooltip is not
				' rewritten on each mouse move.
				If sTooltipLocal <> Me.mvarTooltip.ToolTipText Then
					mvarTooltip.ToolTipText = sTooltipLocal
				End If
			Catch ex As Exception
				' Any failure while building the text, such as an out-of-range index, clears the
				' tooltip rather than showing stale text.
				mvarTooltip.ToolTipText = ""
			End Try
		End Sub
		''' <summary>
		''' Reacts only to the left button and only when the first chart group is a pie. It has no
		''' Handles clause, so it must be wired to the chart elsewhere.
		''' </summary>
		Protected Overridable Sub OnGraphControlPieMoueUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)



			Dim oThisControl As C1.Win.C1Chart.C1Chart = CType(sender, C1.Win.C1Chart.C1Chart)
			If e.Button.Equals(System.Windows.Forms.MouseButtons.Left) = True Then
				Dim iLegendPointIndex As Integer = -1
				Dim iSeriesIndex As Integer = -1
				Dim iPointIndex As Integer = -1
				Dim iPointIndex1 As Integer = -1
				Dim oChartGroupLocal As ChartGroup = oThisControl.ChartGroups.Item(0)
				Dim eChartRegion As C1.Win.C1Chart.ChartRegionEnum
				Dim iOffset As Integer
				Dim oChartDataSeries As ChartDataSeries = Nothing
				If oChartGroupLocal.ChartType <> Chart2DTypeEnum.Pie Then
					Exit Sub
				End If
				eChartRegion = oThisControl.ChartRegionFromCoord(e.X, e.Y)

				' A legend click toggles the clicked series between Show and Hide and then stops,
				' so it never moves a slice.
				If eChartRegion.Equals(C1.Win.C1Chart.ChartRegionEnum.Legend) = True Then
					Dim bResult As Boolean = oThisControl.Legend.SeriesFromCoord(e.X, e.Y, iLegendPointIndex, iSeriesIndex)
					If bResult Then
						oChartDataSeries = oChartGroupLocal.ChartData.SeriesList(iSeriesIndex)
						If oChartDataSeries.Display.Equals(SeriesDisplayEnum.Show) Then
							oChartDataSeries.Display = SeriesDisplayEnum.Hide
						Else
							oChartDataSeries.Display = SeriesDisplayEnum.Show
						End If
					End If
					Exit Sub
				End If

				' Here the out values are read as series, point and the third value. Requiring the
				' third value to be 0 means only a click directly on a slice counts.
				Dim bFoundElementAtCoord As Boolean = oChartGroupLocal.CoordToDataIndex(e.X, e.Y, CoordinateFocusEnum.XandYCoord, iSeriesIndex, iPointIndex, iPointIndex1)
				If bFoundElementAtCoord = True Then
				Else
					Exit Sub
				End If
				If (iPointIndex1 = 0 AndAlso iSeriesIndex >= 0 AndAlso iPointIndex >= 0) = True Then
				Else
					Exit Sub
				End If

				oChartDataSeries = oChartGroupLocal.ChartData.SeriesList.Item(iSeriesIndex)

				' Offset toggles between 0 and 40. Any non-zero offset, not just 40, is reset to
				' 0, so a second click pulls the slice back in.
				iOffset = oChartDataSeries.Offset
				If iOffset = 0 Then
					iOffset = 40
				Else
					iOffset = 0
				End If

				oChartDataSeries.Offset = iOffset

			End If


		End Sub



		''' <summary>
		''' Acts on the Tag string of the clicked ToolStripMenuItem, and any non-string Tag is
		''' ignored. Tags starting with "SB" control the X-axis scroll bar and tags starting with
		''' "Y_MIN_START" open the Y-start dialog. Any other Tag is read as an X label rotation
		''' angle.
		''' </summary>
		Private Sub OnAxisTextAngle(ByVal sender As Object, ByVal e As System.EventArgs)

			Dim sMsg As String = ""
			' The chart is reached through the mvarIQueryGraph2DStyle view of this instance, so
			' the field is set before any branch uses it.
			Me.mvarIQueryGraph2DStyle = Me

			If Not sender Is Nothing Then



				If sender.GetType Is GetType(ToolStripMenuItem) = True Then

					Dim oToolStripMenuItem_x As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
					If oToolStripMenuItem_x Is Nothing = False AndAlso oToolStripMenuItem_x.Tag Is Nothing = False Then


						If oToolStripMenuItem_x.Tag.GetType Is GetType(String) = True Then

							Dim iAngle As String = CType(oToolStripMenuItem_x.Tag, String)

							If iAngle.StartsWith("SB") = True Then
								' Only "SB_OFF" hides the scroll bar, and every other "SB" tag
								' shows it. The resulting visibility is copied to the saved axis
								' settings when they exist.
								If iAngle = "SB_OFF" Then
									mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = False
								Else
									mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = True
								End If

								If (CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) = False Then
									CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Scrollbar = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible
								End If
							ElseIf iAngle.StartsWith("Y_MIN_START") = True Then


								' The dialog is seeded with the current axis minimum, passed
								' through its FrozenColumns property, and with whether a custom
								' start is already set.
								Dim iMinValue As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Min
								Dim iOffSet As Double = 0

								Dim oDialog_Graph_Y_Start As Dialog_Graph_Y_Start = New Dialog_Graph_Y_Start("", "")
								oDialog_Graph_Y_Start.FrozenColumns = iMinValue
								If QueryStaticResult.DoWeHaveY_StartFor_Graph = True Then
									oDialog_Graph_Y_Start.DoWeHaveFrozenColumns = True
								Else
									oDialog_Graph_Y_Start.DoWeHaveFrozenColumns = False
								End If
								oDialog_Graph_Y_Start.ImageList16 = ImageList16
								oDialog_Graph_Y_Start.ImageList16Olap = ImageList16Olap
								oDialog_Graph_Y_Start.SetButtonIcons()
								oDialog_Graph_Y_Start.ShowDialog()
								Dim bScreenOK As Boolean = False
								Dim bRestoreToDefault As Boolean = False
								If oDialog_Graph_Y_Start.DialogOk = True Then
									bScreenOK = True
									iMinValue = oDialog_Graph_Y_Start.FrozenColumns

									bRestoreToDefault = oDialog_Graph_Y_Start.ResetToDefault
								End If
								oDialog_Graph_Y_Start.Close()
								oDialog_Graph_Y_Start.Dispose()
								oDialog_Graph_Y_Start = Nothing
								' Cancelling the dialog leaves every setting untouched.
								If bScreenOK = False Then
									Exit Sub
								End If

								' Both branches write the flag and the dialog's value to the table
								' style and to QueryStaticResult, then rebuild the chart from
								' Grid. A reset only turns the flag off; the value is still
								' stored.
								If bRestoreToDefault = True Then
									Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", False)
									Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", iMinValue)
									QueryStaticResult.DoWeHaveY_StartFor_Graph = False
									QueryStaticResult.Y_Start_For_Graph = iMinValue
									QueryGraph2DAllMember.InitialiseChart2d(Grid)
									Exit Sub
								Else
									Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHaveY_StartFor_Graph", True)
									Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Y_Start_For_Graph", iMinValue)
									QueryStaticResult.DoWeHaveY_StartFor_Graph = True
									QueryStaticResult.Y_Start_For_Graph = iMinValue
									QueryGraph2DAllMember.InitialiseChart2d(Grid)
								End If

							Else
								' A tag that is not a whole number gives an angle of 0. A rotation
								' the chart refuses is ignored, and the value saved is read back
								' from the chart rather than the parsed number.
								Dim iAngleNumber As Integer = 0
								Try
									iAngleNumber = CInt(iAngle)
								Catch ex As Exception
									iAngleNumber = 0
								End Try

								Try
									mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = iAngleNumber
								Catch ex As Exception

								End Try

								If (CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) = False Then
									CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.AnnotationRotation = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation
								End If

							End If
						End If
					End If
				End If
			End If
		End Sub

	End Class
End Namespace
