' Configures a two-dimensional chart for one or two measures from a stored style object, then
' rebuilds its statistic and forecast trend lines. The method reads all display options from
' mvarIQueryGraph2DStyle and writes them onto that style's Chart2DControl. It first applies type,
' highlighting, colours, axes and 3D view. Next it loads saved settings, and for a measure pair it
' adds a secondary XYPlot group on an east-side Y axis with caption titles. It finishes by
' replacing Group0's trend list, and the one-shot AddPeriods flag controls whether forecast slots
' are appended to the X axis.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTixInteropAdomdQueryContext.GarroTixInteropAdomdQueryContext
Imports C1.Win.C1Ribbon
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports GarroTix.Controls.SmallImage
Imports GarroTix.Common
Imports GarroTix.Common.Tooltips

Imports C1.Win.C1FlexGridPrintable


Imports Microsoft.VisualBasic.ControlChars
Imports GarroTix.WinForms
Imports C1.Win.C1Chart

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
	Partial Public Class QueryGraph2DAllMember
		Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.BaseObject


		''' <summary>
		''' Applies the style settings to the chart, sets up the dual-axis layout when two measures
		''' are paired, and rebuilds the average, max, min and forecast trend lines. Any exception
		''' is passed on to the caller and may leave the chart partly configured.
		''' </summary>
		Private Sub SetGraphProperties_PairMeasure_Unstacked()
			Try
				' Alarm zones and labels from an earlier configuration are cleared so repeated
				' calls start from an empty overlay. Each collection is checked for Nothing first.
				If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
					If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones Is Nothing Then
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
					End If

				End If

				' The style's graph type is applied before the highlight branch below, because
				' that branch tests the chart type just set.
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Me.mvarIQueryGraph2DStyle.GraphType
				Me.SetChartInteraction()
				If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then
					If Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
					End If

				End If
				' XY plots highlight every plot element by quadrant unless stacked, in which case
				' highlighting is off. Other types highlight single data points. Stacked is read
				' here before ShowStacked is applied further down, so it reflects the previous
				' state.
				If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot Then
					If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.Activation = HighlightActivationEnum.None
					Else
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.Activation = HighlightActivationEnum.Quadrant
					End If

					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.PlotElement = PlotElementEnum.All
				Else
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.Activation = HighlightActivationEnum.Quadrant
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.HighLight.PlotElement = PlotElementEnum.DataPoint
				End If

				' Colours change only when a colour schema is present; otherwise the control keeps
				' its current background colours.
				If Not Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
					Me.mvarIQueryGraph2DStyle.Chart2DControl.BackColor = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
				End If


				Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = Me.mvarIQueryGraph2DStyle.ShowLegend

				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = Me.mvarIQueryGraph2DStyle.ShowInverted

				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ShowOutline = Me.mvarIQueryGraph2DStyle.ShowOutline

				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = Me.mvarIQueryGraph2DStyle.ShowStacked
				' The Y-axis ceiling comes from whichever stored maximum matches the stacking mode
				' that was just set.
				If Me.mvarIQueryGraph2DStyle.ShowStacked Then
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarStackedMaxY
				Else
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarMaxY
				End If

				' Major and minor grid lines share one flag per axis, so they are always shown or
				' hidden together.
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisX
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisX
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = Me.mvarIQueryGraph2DStyle.AxisXReversed
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = Me.mvarIQueryGraph2DStyle.AxisXVisible

				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisY
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisY
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = Me.mvarIQueryGraph2DStyle.AxisYReversed
				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = Me.mvarIQueryGraph2DStyle.AxisYVisible


				Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Use3D = Me.mvarIQueryGraph2DStyle.Show3D
				' When 3D is off, depth, elevation and rotation are reset to zero. Shading is left
				' at whatever value it had.
				If Me.mvarIQueryGraph2DStyle.Show3D Then
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = Me.mvarIQueryGraph2DStyle.Show3DDepth
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = Me.mvarIQueryGraph2DStyle.Show3DElevation
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = Me.mvarIQueryGraph2DStyle.Show3DRotation
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Shading = Me.mvarIQueryGraph2DStyle.Show3DShading
				Else
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
				End If

				' i is the series count and j is the point count of the first series. Both are
				' captured once here, and i later gates the trend lines. Reading SeriesList(0)
				' assumes Group0 holds at least one series.
				Dim i As Integer
				Dim j As Integer

				i = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
				j = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length

				' AdjustPieChart runs only outside two unstacked cases: more than 50 series with
				' more than 10 points, or more than 300 points in total. For example, 60 series of
				' 12 points unstacked skips it, and so does 20 by 20 (400). A stacked chart or 10
				' by 20 (200) calls it.
				If i > 50 AndAlso j > 10 AndAlso Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
				ElseIf i * j > 300 AndAlso Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
				Else
					Me.AdjustPieChart()
				End If

				If Me.IsPairMeasure Then
					' A measure pair is shown only as XYPlot, Bar or Area, and any other type
					' falls back to Bar before the pair settings are loaded.
					If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area Then
					Else
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar
					End If


					Me.SetGraph2DPropertiesFromFile_MeasurePair()
				Else
					' For a single measure, pie charts use the pair loader and other types use the
					' plain loader. Any exception from either is discarded so configuration
					' continues.
					Try
						If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Pie Then
							Me.SetGraph2DPropertiesFromFile_MeasurePair()
						Else
							Me.SetGraph2DPropertiesFromFile()
						End If
					Catch excp As Exception
					End Try

				End If

				If Me.IsPairMeasure Then
					' The second measure goes in Group1 as an outlined XYPlot line, 2 units thick,
					' plotted against AxisY2 on the east side. Both groups are unstacked here.
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartType = Chart2DTypeEnum.XYPlot
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Visible = True
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Compass = CompassEnum.East
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = True

					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.Stacked = False
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ShowOutline = True
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ChartData.SeriesList(0).LineStyle.Thickness = 2

					' The type check is repeated after the settings were loaded, so Group0 ends as
					' XYPlot, Bar or Area whatever that call set.
					If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Area Then
					Else
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartType = Chart2DTypeEnum.Bar
					End If


					' Header and footer take the captions of the measures whose names equal
					' Measure1UniqueName and Measure2UniqueName. The first match wins, and a title
					' is left unchanged when there is no match.
					If Not Me.QueryMeasuresInMDX Is Nothing Then

						For Each QueryMeasureProcessed As QueryMeasure In Me.QueryMeasuresInMDX
							If QueryMeasureProcessed.MeasureName = Me.Measure1UniqueName Then
								Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = QueryMeasureProcessed.MeasureCaption
								Exit For
							End If
						Next
						For Each QueryMeasureProcessed As QueryMeasure In Me.QueryMeasuresInMDX
							If QueryMeasureProcessed.MeasureName = Me.Measure2UniqueName Then
								Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = QueryMeasureProcessed.MeasureCaption
								Exit For
							End If
						Next


					Else

						' Without the measure list, the caption is cut from the unique name.
						' "[Measures].[Sales]" loses the prefix to become "Sales]" and then its
						' last character to become "Sales". A name without that prefix only loses
						' its final character.
						Dim strMeasureName As String = Me.Measure1UniqueName
						strMeasureName = strMeasureName.Replace("[Measures].[", "")
						strMeasureName = strMeasureName.Substring(0, strMeasureName.Length - 1)
						Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = strMeasureName

						strMeasureName = Me.Measure2UniqueName
						strMeasureName = strMeasureName.Replace("[Measures].[", "")
						strMeasureName = strMeasureName.Substring(0, strMeasureName.Length - 1)
						Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = strMeasureName

					End If
					' Rotated header and footer act as titles beside the west Y axis and the east
					' AxisY2, and the legend moves to the bottom to leave both sides clear.
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.West
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.East
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = RotationEnum.Rotate90
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = RotationEnum.Rotate90
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = True
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = True
					Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.South

				End If


				' Old trend lines are removed so each call rebuilds the list instead of adding
				' duplicates.
				If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Count > 0 Then
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Clear()
				End If


				'serial dynamic average
				If Me.DoWeHaveAverage = True AndAlso i < 20 Then
					' Average, max and min lines are each added once per Group0 series, but only
					' with fewer than 20 series (i). For example, 3 series with all three options
					' give 9 lines. They carry no legend entry and are drawn over the data.
					Dim intForecastPeriod As Integer = Me.ForecastPeriod
					Dim lineTypeValue As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

					For seriesIndex As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
						Dim t1 As New TrendLine
						t1.LineStyle.Color = Color.Black
						t1.LineStyle.Thickness = 3
						t1.PlotLinesMethod = PlotLinesMethodEnum.AllData
						t1.LineStyle.Pattern = LinePatternEnum.DashDot
						t1.TrendLineType = TrendLineTypeEnum.Average
						t1.SeriesIndex = seriesIndex
						t1.LegendEntry = False
						t1.PlotOverData = True
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Add(t1)
					Next
				End If


				'serial dynamic max
				If Me.DoWeHaveMax = True AndAlso i < 20 Then
					' Max lines are dotted red, one per series, under the same
					' fewer-than-20-series limit.
					Dim intForecastPeriod As Integer = Me.ForecastPeriod
					Dim lineTypeValue As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

					For seriesIndex As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
						Dim t1 As New TrendLine
						t1.LineStyle.Color = Color.Red
						t1.LineStyle.Thickness = 3
						t1.PlotLinesMethod = PlotLinesMethodEnum.AllData
						t1.LineStyle.Pattern = LinePatternEnum.Dot
						t1.TrendLineType = TrendLineTypeEnum.Max
						t1.SeriesIndex = seriesIndex
						t1.LegendEntry = False
						t1.PlotOverData = True
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Add(t1)
					Next
				End If

				'serial dynamic min
				If Me.DoWeHaveMin = True AndAlso i < 20 Then
					' Min lines are dotted blue, one per series, under the same limit.
					Dim intForecastPeriod As Integer = Me.ForecastPeriod
					Dim lineTypeValue As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

					For seriesIndex As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
						Dim t1 As New TrendLine
						t1.LineStyle.Color = Color.Blue
						t1.LineStyle.Thickness = 3
						t1.PlotLinesMethod = PlotLinesMethodEnum.AllData
						t1.LineStyle.Pattern = LinePatternEnum.Dot
						t1.TrendLineType = TrendLineTypeEnum.Min
						t1.SeriesIndex = seriesIndex
						t1.LegendEntry = False
						t1.PlotOverData = True
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Add(t1)
					Next
				End If

				' Group0 is set stacked here whatever ShowStacked or the pair setup chose earlier.
				' Only the trend block below sets it back to unstacked.
				If True Then
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = True
				End If
				'serial dynamic trends
				If Me.DoWeHaveTrends = True AndAlso i < 20 Then
					' Trend lines are drawn on an unstacked group, which overrides the stacking
					' set just above.
					Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False

					Dim intForecastPeriod As Integer = Me.ForecastPeriod
					Dim lineTypeValue As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

					For seriesIndex As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
						Dim t1 As New TrendLine
						' Each forecast line takes its series' colour so the two can be matched
						' visually. The line type comes from ReturnTrendType applied to
						' ForecastType.
						t1.LineStyle.Color = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(seriesIndex).LineStyle.Color
						t1.LineStyle.Thickness = 3
						t1.PlotLinesMethod = PlotLinesMethodEnum.AllData
						t1.LineStyle.Pattern = LinePatternEnum.Solid
						t1.TrendLineType = lineTypeValue
						t1.SeriesIndex = seriesIndex
						t1.LegendEntry = False
						t1.PlotOverData = True
						' ForecastForward extends each trend line by ForecastPeriod points past
						' the data.
						t1.ForecastForward = intForecastPeriod
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.TrendsList.Add(t1)
					Next

					' The X axis is widened by the forecast period and gets labels after the
					' existing ones. With 12 labels and a period of 3, it gains "+ 1", "+ 2" and
					' "+ 3" at values 13, 14 and 15.
					If Me.AddPeriods = True Then
						Dim maxcount As Double = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count
						Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max + intForecastPeriod
						Dim forecaststep As Integer = 1

						For periodIndex As Integer = 1 To intForecastPeriod
							Dim valueLabel As ValueLabel = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.AddNewLabel()
							valueLabel.Text = "+ " + forecaststep.ToString()
							forecaststep += 1
							valueLabel.Value = maxcount + periodIndex
						Next
					End If

					' AddPeriods is cleared after trends are drawn, so a later call does not widen
					' the axis again unless the flag is set anew.
					Me.AddPeriods = False

				End If


			Catch excp As Exception
				' The bare Throw rethrows the exception with its original stack trace to the
				' caller.
				Throw
			End Try
		End Sub

	End Class
End Namespace
