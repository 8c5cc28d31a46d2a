' Turns the C1Chart 2D control held by mvarIQueryGraph2DStyle into a stacked, colour-coded bar
' layout, starting from the saved style flags and the Y maxima (mvarStackedMaxY, mvarMaxY) that
' this method reads from the class's other members. It works in order: it resets leftovers from
' the previous render (alarm zones, labels, trend lines), copies style flags onto the control,
' then hands off to SetGraph2DPropertiesFromFile or SetGraph2DPropertiesFromFile_MeasurePair, and
' finally adds trend lines and fixed per-series styling. Because the fixed styling runs last, it
' overrides stacking, group 1 and Y2 settings made earlier. Group 0 must hold at least seven
' series and group 1 at least four for every step to apply.
Imports GarroTix.Common.Expressions
Imports System.Windows.Forms
Imports GarroTix.Syntax.AdomdProvider
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Imports C1.Win.C1Chart
Imports GarroTix.WinForms
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject

#Region ""

    ''' <summary>
    ''' Any exception not caught by an inner Try stops the method where it occurs and shows a
    ''' message box. Settings already applied to the control stay in place, so a failed call can
    ''' leave the chart half configured.
    ''' </summary>
    Private Sub SetGraphProperties_WatterFall()
        Try
            ' Alarm zones are removed only when both the plot area and its zone collection exist,
            ' so a control without either is passed over instead of throwing.
            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
                If Not CType(mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea, C1.Win.C1Chart.PlotArea).AlarmZones Is Nothing Then
                    CType(mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea, C1.Win.C1Chart.PlotArea).AlarmZones.Clear()
                End If
            End If

            ' The chart type must be in place before SetChartInteraction and before the highlight
            ' test below, because both depend on group 0's type.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = mvarIQueryGraph2DStyle.GraphType

            SetChartInteraction()

            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing Then
                If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
                End If
            End If

            ' This compares against the raw enum value 0, not a named member. Stacked is read here
            ' before this method reassigns it further down, so the highlight choice follows the
            ' stacking left over from the previous render.
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = 0 Then
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True Then
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.Disabled
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.All
                End If
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.Series
            Else
                ' Every other chart type highlights single points rather than whole series.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = C1.Win.C1Chart.HighlightActivationEnum.All
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.Point
            End If

            ' Without a colour schema, the background and plot-area colours stay as they were on
            ' the control.
            If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                CType(mvarIQueryGraph2DStyle.Chart2DControl, C1.Win.C1ChartBase.baseChart).BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
            End If

            ' **  legenda
            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = mvarIQueryGraph2DStyle.ShowLegend
            ' * * inverted chart
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = mvarIQueryGraph2DStyle.ShowInverted
            ' * * outline
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ShowOutline = mvarIQueryGraph2DStyle.ShowOutline

            ' * * chart stacked
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = mvarIQueryGraph2DStyle.ShowStacked

            ' This overwrites the ShowStacked value set just above, so the Y-axis test that
            ' follows always takes the stacked maximum.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True

            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked Then
                ' Both Y axes get the same maximum, so bars on the primary and secondary axes
                ' share one scale.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = mvarStackedMaxY
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max = mvarStackedMaxY
            Else
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = mvarMaxY
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Max = mvarMaxY
            End If


            ' * * for axis X

            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
            ' A single flag controls both major and minor X grid lines.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = mvarIQueryGraph2DStyle.AxisXReversed
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = mvarIQueryGraph2DStyle.AxisXVisible


            ' * * for axis Y

            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
            ' The Y axis follows the same pattern: one flag for both grid levels.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = mvarIQueryGraph2DStyle.AxisYReversed
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = mvarIQueryGraph2DStyle.AxisYVisible

            ' * * for 3D

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Use3D = mvarIQueryGraph2DStyle.Show3D
            If mvarIQueryGraph2DStyle.Show3D Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = mvarIQueryGraph2DStyle.Show3DDepth
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = mvarIQueryGraph2DStyle.Show3DElevation
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = mvarIQueryGraph2DStyle.Show3DRotation
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Shading = mvarIQueryGraph2DStyle.Show3DShading
            Else
                ' With 3D off, only depth, elevation and rotation are reset to zero. Shading keeps
                ' whatever value it had before.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
            End If


            ' * * how many data do we have in Chart ?

            Dim rowCount As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
            ' SeriesList(0) throws when group 0 has no series, and the outer handler then ends the
            ' method.
            Dim firstRowCount As Integer = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length

            ' Only the ElseIf branch does any work. For example, 20 series of 16 points fail the
            ' first test (20 is not above 50), and 20 × 16 = 320 exceeds 300, so AdjustPieChart
            ' runs when group 0 is unstacked.
            If rowCount > 50 And firstRowCount > 10 And Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then

            ElseIf rowCount * firstRowCount > 300 And Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                AdjustPieChart()

            End If


            ' A pair-measure chart keeps its type only when it is XYPlot, Pie or Area. Any other
            ' type is switched to Pie before the pair-specific file settings are applied.
            If IsPairMeasure Then
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area Then
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie
                End If

                SetGraph2DPropertiesFromFile_MeasurePair()
            Else
                Try
                    ' A Bar chart uses the pair-measure settings even without a measure pair.
                    ' Errors from either loader are swallowed, and the rest of the method still
                    ' runs.
                    If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar Then
                        SetGraph2DPropertiesFromFile_MeasurePair()
                    Else
                        SetGraph2DPropertiesFromFile()
                    End If
                Catch ex As Exception
                End Try
            End If

            If IsPairMeasure = True Then

                ' Group 1 is drawn as an XYPlot against the secondary Y axis on the east side. The
                ' block at the end of the method then sets a different type for group 1 and hides
                ' AxisY2 again.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Compass = C1.Win.C1Chart.CompassEnum.East
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = True
                ' Both groups are unstacked here, but group 0 is forced back to stacked further
                ' down.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Stacked = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ShowOutline = True
                ' SeriesList(0) of group 1 must exist at this point. Otherwise the outer handler
                ' ends the method.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).LineStyle.Thickness = 2
                ' This repeats the type check from above, so group 0 ends up as XYPlot, Pie or
                ' Area before the titles are set.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie Or mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area Then
                Else
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie
                End If
                ' The captions come from the MDX measure list when one exists. The first measure
                ' whose name matches wins, and the header or footer keeps its old text when
                ' nothing matches.
                If Not QueryMeasuresInMDX Is Nothing Then
                    For Each measure As QueryMeasure In QueryMeasuresInMDX
                        If measure.MeasureName = Me.Measure1UniqueName Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = measure.MeasureCaption
                            Exit For
                        End If
                    Next

                    For Each measure As QueryMeasure In QueryMeasuresInMDX
                        If measure.MeasureName = Me.Measure2UniqueName Then
                            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = measure.MeasureCaption
                            Exit For
                        End If
                    Next
                Else
                    Dim strMeasure As String

                    strMeasure = Me.Measure1UniqueName

                    ' Without a measure list, the caption is taken from the unique name. For
                    ' example, "[Measures].[Sales]" becomes "Sales]" after Replace, and then
                    ' "Sales" once the last character is cut. A name that is empty after Replace
                    ' makes Substring throw, which ends the method through the outer handler.
                    strMeasure = strMeasure.Replace("[Measures].[", "")
                    strMeasure = strMeasure.Substring(0, strMeasure.Length - 1)
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = strMeasure

                    strMeasure = Me.Measure2UniqueName

                    strMeasure = strMeasure.Replace("[Measures].[", "")
                    strMeasure = strMeasure.Substring(0, strMeasure.Length - 1)
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = strMeasure


                End If
                ' The header sits on the west side and the footer on the east, both rotated 90
                ' degrees, so each title runs alongside the axis of its measure. The legend moves
                ' to the bottom to make room.
                mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = C1.Win.C1Chart.CompassEnum.West
                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = C1.Win.C1Chart.CompassEnum.East
                mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate90
                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate90
                mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = True
                mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = C1.Win.C1Chart.CompassEnum.South
            End If


            ' * *  trendline

            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Count > 0 Then
                ' Trend lines are cleared first so that repeated calls do not pile up duplicate
                ' lines on the same series.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Clear()
            End If

            ' Average lines are added only when group 0 has fewer than 20 series. Each series gets
            ' its own line through SeriesIndex.
            If Me.DoWeHaveAverage = True AndAlso rowCount < 20 Then

                Dim preiodAverage As Integer = ForecastPeriod
                Dim typeAverage As C1.Win.C1Chart.TrendLineTypeEnum = ReturnTrendType(ForecastType)


                ' This loop reads the series count again instead of using rowCount, so it covers
                ' every series currently in group 0.
                For j As Integer = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                    Dim trend As New C1.Win.C1Chart.TrendLine
                    trend.LineStyle.Color = System.Drawing.Color.Black
                    trend.LineStyle.Thickness = 3
                    trend.PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.Actual
                    trend.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.DashDot
                    trend.TrendLineType = C1.Win.C1Chart.TrendLineTypeEnum.Average
                    trend.SeriesIndex = j
                    trend.LegendEntry = False
                    trend.PlotOverData = True

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(trend)
                Next
            End If

            ' Maximum lines use the same under-20-series rule, drawn red and dotted over the data.
            If Me.DoWeHaveMax AndAlso rowCount < 20 Then

                Dim preiodMax As Integer = ForecastPeriod
                Dim typeMax As C1.Win.C1Chart.TrendLineTypeEnum = ReturnTrendType(ForecastType)


                For j As Integer = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                    Dim trend As New C1.Win.C1Chart.TrendLine
                    trend.LineStyle.Color = System.Drawing.Color.Red
                    trend.LineStyle.Thickness = 3
                    trend.PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.Actual
                    trend.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                    trend.TrendLineType = C1.Win.C1Chart.TrendLineTypeEnum.Maximum
                    trend.SeriesIndex = j
                    trend.LegendEntry = False
                    trend.PlotOverData = True

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(trend)
                Next
            End If

            ' Minimum lines follow the same rule, drawn blue and dotted. Average, maximum and
            ' minimum lines can all appear together on each series.
            If Me.DoWeHaveMin AndAlso rowCount < 20 Then

                Dim preiodMin As Integer = ForecastPeriod
                Dim typeMin As C1.Win.C1Chart.TrendLineTypeEnum = ReturnTrendType(ForecastType)

                For j As Integer = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                    Dim trend As New C1.Win.C1Chart.TrendLine
                    trend.LineStyle.Color = System.Drawing.Color.Blue
                    trend.LineStyle.Thickness = 3
                    trend.PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.Actual
                    trend.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                    trend.TrendLineType = C1.Win.C1Chart.TrendLineTypeEnum.Minimum
                    trend.SeriesIndex = j
                    trend.LegendEntry = False
                    trend.PlotOverData = True

                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(trend)
                Next
            End If


            If IfStacked Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True
            End If

            ' Group 0 is stacked no matter what IfStacked holds, because this assignment runs
            ' unconditionally after the check above.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True

            ' Fixed colours are assigned by position, so this step needs at least seven series in
            ' group 0 (indices 0 to 6). With fewer, it throws outside the inner Try and the outer
            ' handler ends the method.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).FillStyle.Color1 = Color.Khaki

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(2).FillStyle.Color1 = Color.Green

            ' Series 1 gets transparent fill on both colours, is hidden below and is left out of
            ' the legend, so it has no visible segment in the stacked bars.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(1).FillStyle.Color1 = Color.Transparent
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(1).FillStyle.Color2 = Color.Transparent


            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(3).FillStyle.Color1 = Color.Red

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(4).FillStyle.Color1 = Color.LightBlue

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(5).FillStyle.Color1 = Color.Red
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(6).FillStyle.Color1 = Color.Green


            ' The cluster width of 100 is matched on group 1 further down, so the bars of both
            ' groups line up at the same width.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.ClusterWidth = 100
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(1).Display = C1.Win.C1Chart.SeriesDisplayEnum.Hidden

            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(1).LegendEntry = False
            ' Series 5 and 6 reuse the red and green of series 3 and 2. They are kept out of the
            ' legend so those colours are listed only once.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(5).LegendEntry = False
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(6).LegendEntry = False
            ' Group 1 setup is best-effort. Its own catch swallows errors, for example when group
            ' 1 has fewer than four series, and the method still finishes.
            Try
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Visible = True
                ' The raw value 2 is assigned rather than a named enum member. It replaces the
                ' XYPlot type set in the pair-measure branch.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartType = 2
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Stacked = True
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Bar.ClusterWidth = 100
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).FillStyle.Color1 = Color.Green
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(1).FillStyle.Color1 = Color.Red
                ' Series 2 and 3 of group 1 are excluded, so only series 0 and 1 are drawn, in
                ' green and red.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(2).Display = C1.Win.C1Chart.SeriesDisplayEnum.Exclude
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(3).Display = C1.Win.C1Chart.SeriesDisplayEnum.Exclude
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).LegendEntry = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(1).LegendEntry = False
                ' AxisY2 is hidden here even when the pair-measure branch made it visible earlier.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = False
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' The message shows a fixed prefix, a line break and the exception text. Nothing is
            ' rethrown.
            MessageBox.Show("PUKO" & Environment.NewLine & ex.Message)
        End Try
    End Sub

#End Region
End Class
End Namespace
