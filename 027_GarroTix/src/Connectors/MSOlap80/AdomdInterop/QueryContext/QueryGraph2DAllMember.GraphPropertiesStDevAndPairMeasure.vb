' Configures the C1 2D chart held by mvarIQueryGraph2DStyle for two display modes of this query
' graph: a standard-deviation plot, and a single or paired measure plot with optional statistic
' and forecast trend lines. Both setup routines follow the same order: set the chart type and
' mouse interaction, clear old labels, set highlighting, and copy the style object's colour,
' legend, axis and 3D options. They then call AdjustPieChart, which the deviation mode skips for
' large charts, load saved settings through SetGraph2DPropertiesFromFile, and finally apply their
' own fixed overrides. Shared state comes from class fields such as mvarMaxY, mvarStackedMaxY,
' IsPairMeasure, ForecastPeriod, ForecastType and the DoWeHave flags. ReturnTrendType turns the
' stored forecast-type text into a C1 trend enum, and SetChartInteraction sets the mouse bindings
' that both routines install first.
Imports System.Runtime.InteropServices.Marshal
Imports C1.Win.C1Chart

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryGraph2DAllMember
    Inherits BaseObject
    '
#Region " Private Methods "

    '
    Private Sub SetGraphProperties_StDev()
        ' The whole standard-deviation setup runs in one Try. An exception at any step, such as
        ' group 0 holding fewer than three series or the chart having no second group, skips the
        ' remaining steps and goes to the message box at the end.
        Try
            '
            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones Is Nothing Then
                ' Alarm zones left from an earlier rendering are removed. Both the plot area and
                ' its zone collection are checked for Nothing first, so a chart without them skips
                ' this step instead of failing.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()
            End If
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = mvarIQueryGraph2DStyle.GraphType
            '
            'Chart Interaction
            SetChartInteraction()
            '
            If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
                ' Chart labels from a previous graph are cleared so they do not remain over the
                ' new data.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
            End If
            '
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot Then
                '
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked Then
                    ' A stacked XY plot gets no highlighting at all. Stacked is read here before
                    ' ShowStacked is copied in further down, so this test sees the value the group
                    ' already had.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.None
                Else
                    ' An unstacked XY plot highlights a series from either its legend entry or its
                    ' plotted values.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = (C1.Win.C1Chart.HighlightActivationEnum.Legend Or C1.Win.C1Chart.HighlightActivationEnum.Values)
                End If
                ' XY highlighting acts on the plotted element itself, while every other chart type
                ' uses LabelFooter below.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.PlotElement
                '
            Else
                ' Chart types other than XYPlot always get legend-and-values activation, whether
                ' they are stacked or not.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = (C1.Win.C1Chart.HighlightActivationEnum.Legend Or C1.Win.C1Chart.HighlightActivationEnum.Values)
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.LabelFooter
            End If
            '
            If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                ' The colour schema is optional. When it is Nothing, the control keeps its current
                ' background and plot-area colours.
                mvarIQueryGraph2DStyle.Chart2DControl.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
            End If
            '
            mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = mvarIQueryGraph2DStyle.ShowLegend
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = mvarIQueryGraph2DStyle.ShowInverted
            ' The outline choice copied here is overridden to True after the saved settings are
            ' loaded further down.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ShowOutline = mvarIQueryGraph2DStyle.ShowOutline
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = mvarIQueryGraph2DStyle.ShowStacked
            '
            If mvarIQueryGraph2DStyle.ShowStacked Then
                ' The Y-axis ceiling comes from one of two maxima the class keeps: mvarStackedMaxY
                ' when series are stacked, and mvarMaxY otherwise. The axis minimum is not changed
                ' here.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarStackedMaxY
            Else
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarMaxY
            End If
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
            ' Minor grid lines follow the same X-axis flag as the major ones.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = mvarIQueryGraph2DStyle.AxisXReversed
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = mvarIQueryGraph2DStyle.AxisXVisible
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
            ' Minor Y grid lines likewise share the major-line flag.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = mvarIQueryGraph2DStyle.AxisYReversed
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = mvarIQueryGraph2DStyle.AxisYVisible
            '
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Use3D = mvarIQueryGraph2DStyle.Show3D
            ' Depth, elevation, rotation and shading are taken from the style object only when 3D
            ' is switched on.
            If mvarIQueryGraph2DStyle.Show3D Then
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = mvarIQueryGraph2DStyle.Show3DDepth
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = mvarIQueryGraph2DStyle.Show3DElevation
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = mvarIQueryGraph2DStyle.Show3DRotation
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Shading = mvarIQueryGraph2DStyle.Show3DShading
            Else
                ' Switching 3D off zeroes depth, elevation and rotation, but shading keeps its
                ' last value.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
            End If
            '
            Dim NumOfSeries, NumOfPoints As Integer
            '
            NumOfSeries = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
            ' The point count is taken from series 0 alone, so group 0 must hold at least one
            ' series or this line throws. The counts decide whether AdjustPieChart runs. It is
            ' skipped for an unstacked group with more than 50 series of over 10 points each, or
            ' with more than 300 values in all. For example, 20 series of 20 points give 400
            ' values and skip it, while 10 series of 20 points give 200 and run it. A stacked
            ' group always runs it.
            NumOfPoints = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length
            '
            If NumOfSeries > 50 AndAlso _
               NumOfPoints > 10 AndAlso _
                Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                '
            ElseIf (NumOfSeries * NumOfPoints) > 300 AndAlso _
                Not mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked Then
                '
            Else
                '
                AdjustPieChart()
                '
            End If
            '
            If Not (mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot Or _
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar Or _
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Area) Then
                ' Any chart type other than XYPlot, Bar or Area, such as Pie, is replaced by Bar
                ' before the saved settings are applied.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
            End If
            '
            Try
                ' The loader is chosen by the current chart type. Any exception from either loader
                ' is discarded, so the fixed deviation styling below still runs when loading
                ' fails.
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie Then
                    Call SetGraph2DPropertiesFromFile_MeasurePair()
                Else
                    Call SetGraph2DPropertiesFromFile()
                End If
            Catch ex As Exception
            End Try

            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot
            ' Whatever type the loader set, the group is finally drawn as an unstacked, outlined,
            ' visible XY plot.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Visible = True
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ShowOutline = True
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).LineStyle.Thickness = 2
            '
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Count > 0 Then
                ' Existing trend lines are removed so that none from the measure mode appear over
                ' the deviation markers.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Clear()
            End If
            '
            For i As Int32 = 0 To 0
                ' The loop body runs exactly once. Series 0 is drawn as black-outlined dots of
                ' size 5 with no connecting line, and this thickness of 3 replaces the 2 set just
                ' above.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).LineStyle.Thickness = 3
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).SymbolStyle.OutlineColor = Color.Black
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).SymbolStyle.Size = 5
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).SymbolStyle.OutlineWidth = 1
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Dot

                ' Only series 0 keeps a legend entry in this mode.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).LegendEntry = True

                ' Series 1 is styled as black crosses of size 10 with no line and no legend entry.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(1).LineStyle.Color = Color.Black
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(1).SymbolStyle.Color = Color.Black
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(1).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(1).LegendEntry = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(1).LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(1).SymbolStyle.Size = 10

                ' Series 2 gets the same marker styling as series 1, so the two deviation markers
                ' look identical and differ only by label.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(2).LineStyle.Color = Color.Black
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(2).SymbolStyle.Color = Color.Black
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(2).SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Cross
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(2).LegendEntry = False
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(2).LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(2).SymbolStyle.Size = 10
            Next
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.NoAnnoOverlap = False
            ' The secondary Y axis and the second chart group are hidden, so this mode draws only
            ' group 0 against the main axes.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = False
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Visible = False
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).Label = GraphName
            ' Labels are assigned by index: series 0 takes GraphName, series 1 takes the minus
            ' label and series 2 takes the plus label.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(1).Label = "StDev (-)"
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(2).Label = "StDev (+)"
            '
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = True
            ' Major grid lines on both axes are forced on here, overriding the GridLinesAxisX/Y
            ' values copied earlier. Minor grid lines keep those copied values.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = True
            '
        Catch ex As Exception
            ' Any failure in this method shows this message with its text. The chart is left with whatever
            ' settings were applied before the failure.
            MessageBox.Show("PUKO" & Environment.NewLine & ex.Message)
        End Try
    End Sub
    '
    Public Sub SetGraphProperties_PairMeasure()
        '
        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = mvarIQueryGraph2DStyle.GraphType
        '
        'Chart Interaction
        SetChartInteraction()
        '
        If Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing Then
            ' Unlike the deviation setup, this routine has no Try, so exceptions reach its caller.
            ' It also leaves any alarm zones in place.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()
        End If
        '
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot Then
            '
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked Then
                ' As in the deviation setup, Stacked is tested before ShowStacked is copied in
                ' below.
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.None
            Else
                mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = _
                            (C1.Win.C1Chart.HighlightActivationEnum.Legend Or _
                             C1.Win.C1Chart.HighlightActivationEnum.Values)
            End If
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.PlotElement
            '
        Else
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = _
                        (C1.Win.C1Chart.HighlightActivationEnum.Legend Or _
                         C1.Win.C1Chart.HighlightActivationEnum.Values)
            ' Non-XY chart types highlight through the footer label instead of the plotted
            ' element.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = C1.Win.C1Chart.PlotElementEnum.LabelFooter
        End If
        '
        If Not IsPairMeasure Then
            ' For a single measure, group 1's series are emptied so that only group 0 draws. When
            ' the measures form a pair, group 1 keeps its series for the second measure.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()
        End If
        '
        If Not mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
            mvarIQueryGraph2DStyle.Chart2DControl.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
        End If
        '        
        mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = mvarIQueryGraph2DStyle.ShowLegend
        '
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = mvarIQueryGraph2DStyle.ShowInverted
        ' The outline setting copied here is not overridden later in this routine.
        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ShowOutline = mvarIQueryGraph2DStyle.ShowOutline
        '
        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = mvarIQueryGraph2DStyle.ShowStacked
        '
        If mvarIQueryGraph2DStyle.ShowStacked Then
            ' The stacked or plain Y maximum is chosen exactly as in the deviation setup.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarStackedMaxY
        Else
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarMaxY
        End If
        '
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisX
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = mvarIQueryGraph2DStyle.AxisXReversed
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = mvarIQueryGraph2DStyle.AxisXVisible
        '
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = mvarIQueryGraph2DStyle.GridLinesAxisY
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = mvarIQueryGraph2DStyle.AxisYReversed
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = mvarIQueryGraph2DStyle.AxisYVisible
        '
        '
        mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Use3D = mvarIQueryGraph2DStyle.Show3D
        If mvarIQueryGraph2DStyle.Show3D Then
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = mvarIQueryGraph2DStyle.Show3DDepth
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = mvarIQueryGraph2DStyle.Show3DElevation
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = mvarIQueryGraph2DStyle.Show3DRotation
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Shading = mvarIQueryGraph2DStyle.Show3DShading
        Else
            ' As before, turning 3D off leaves shading at its previous value.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
        End If
        '
        AdjustPieChart()
        '
        SetGraph2DPropertiesFromFile()
        '        
        If IsPairMeasure Then
            ' For a pair, group 1 is drawn as an XY plot against the secondary Y axis, placed on
            ' the right (East) side. This runs after the saved settings are loaded, so these
            ' values take precedence over them.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartType = Chart2DTypeEnum.XYPlot
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Visible = True
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Compass = C1.Win.C1Chart.CompassEnum.East
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = True
        End If
        '
        If mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Count > 0 Then
            ' Trend lines are rebuilt from scratch on every call; without this clear, each call
            ' would add another full set.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Clear()
        End If
        '
        If DoWeHaveAverage Then
            '
            Dim TrendPeriodPoint As Int32 = ForecastPeriod
            Dim tt As C1.Win.C1Chart.TrendLineTypeEnum
            Dim TrendObj As C1.Win.C1Chart.TrendLine
            '
            tt = Me.ReturnTrendType(ForecastType)
            '
            For ITrend As Int32 = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                ' One average line is added per series of group 0, in black dash-dot, drawn over
                ' the data and left out of the legend. SeriesIndex ties each line to series
                ' ITrend. The lists are filled in order average, maximum, minimum, forecast. For
                ' example, with three series and both DoWeHaveAverage and DoWeHaveMax set, the
                ' list holds three average lines followed by three maximum lines.
                TrendObj = New C1.Win.C1Chart.TrendLine
                With TrendObj
                    .LineStyle.Color = Color.Black
                    .LineStyle.Thickness = 3
                    .PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.PlotAllLines
                    .LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.DashDot
                    .TrendLineType = C1.Win.C1Chart.TrendLineTypeEnum.Average
                    .SeriesIndex = ITrend
                    .LegendEntry = False
                    .PlotOverData = True
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(TrendObj)
                End With
            Next
        End If
        '
        If DoWeHaveMax Then
            '
            Dim TrendPeriodPoint As Int32 = ForecastPeriod
            Dim tt As C1.Win.C1Chart.TrendLineTypeEnum
            Dim TrendObj As C1.Win.C1Chart.TrendLine
            '
            tt = Me.ReturnTrendType(ForecastType)
            '
            For ITrend As Int32 = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                ' Maximum lines use the same per-series pattern, in red dots.
                TrendObj = New C1.Win.C1Chart.TrendLine
                With TrendObj
                    .LineStyle.Color = Color.Red
                    .LineStyle.Thickness = 3
                    .PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.PlotAllLines
                    .LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                    .TrendLineType = C1.Win.C1Chart.TrendLineTypeEnum.Maximum
                    .SeriesIndex = ITrend
                    .LegendEntry = False
                    .PlotOverData = True
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(TrendObj)
                End With
            Next
        End If
        '
        If DoWeHaveMin Then
            '
            Dim TrendPeriodPoint As Int32 = ForecastPeriod
            Dim tt As C1.Win.C1Chart.TrendLineTypeEnum
            Dim TrendObj As C1.Win.C1Chart.TrendLine
            '
            tt = Me.ReturnTrendType(ForecastType)
            '
            For ITrend As Int32 = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                ' Minimum lines use the same per-series pattern, in blue dots.
                TrendObj = New C1.Win.C1Chart.TrendLine
                With TrendObj
                    .LineStyle.Color = Color.Blue
                    .LineStyle.Thickness = 3
                    .PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.PlotAllLines
                    .LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                    .TrendLineType = C1.Win.C1Chart.TrendLineTypeEnum.Minimum
                    .SeriesIndex = ITrend
                    .LegendEntry = False
                    .PlotOverData = True
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(TrendObj)
                End With
            Next
        End If
        '
        If DoWeHaveTrends Then
            '
            Dim TrendPeriodPoint As Int32 = ForecastPeriod
            Dim tt As C1.Win.C1Chart.TrendLineTypeEnum
            Dim TrendObj As C1.Win.C1Chart.TrendLine
            '
            tt = Me.ReturnTrendType(ForecastType)
            '
            For ITrend As Int32 = 0 To mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1
                TrendObj = New C1.Win.C1Chart.TrendLine
                With TrendObj
                    ' Each forecast line takes its own series' colour, so it reads as that series'
                    ' continuation. Its curve type is the one ReturnTrendType resolved from
                    ' ForecastType.
                    .LineStyle.Color = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(ITrend).LineStyle.Color
                    .LineStyle.Thickness = 3
                    .PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.PlotAllLines
                    .LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                    .TrendLineType = tt
                    .SeriesIndex = ITrend
                    .LegendEntry = False
                    .PlotOverData = True
                    ' ForecastForward extends each line ForecastPeriod points beyond the data.
                    .ForecastForward = TrendPeriodPoint
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(TrendObj)
                End With
            Next
            '
            Dim OldCount As Double = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count
            ' The X axis is widened by the same number of points so the forecast part stays inside
            ' the plot. The widening is added to the axis's current Max.
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max + TrendPeriodPoint
            Dim VLabelObj As C1.Win.C1Chart.ValueLabel
            Dim Ii As Int32
            Dim Nn As Int32
            '
            Ii = 1
            ' One value label is added per forecast point, after the existing labels. With 12
            ' labels and a ForecastPeriod of 3, labels "+ 1", "+ 2" and "+ 3" go at values 13, 14
            ' and 15, and AxisX.Max grows by 3. A period of 0 adds no labels and leaves Max
            ' unchanged.
            For Nn = 1 To TrendPeriodPoint
                VLabelObj = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.AddNewLabel()
                VLabelObj.Text = "+ " & Ii.ToString()
                ' Ii starts at 1 and rises with Nn, so each label's number always equals its
                ' offset from the old label count.
                Ii += 1
                VLabelObj.Value = OldCount + Nn
            Next
        End If
        '
    End Sub
    '
    Private Function ReturnTrendType(ByVal TType As String) As C1.Win.C1Chart.TrendLineTypeEnum
        ' The stored text is compared with the enum member names through ToString; for example,
        ' "MovingAverage" returns MovingAverage and "Fourier" returns Fourier.
        Select Case TType
            Case C1.Win.C1Chart.TrendLineTypeEnum.Polynom.ToString()
                Return C1.Win.C1Chart.TrendLineTypeEnum.Polynom
            Case C1.Win.C1Chart.TrendLineTypeEnum.Power.ToString()
                Return C1.Win.C1Chart.TrendLineTypeEnum.Power
            Case C1.Win.C1Chart.TrendLineTypeEnum.Logarithmic.ToString()
                Return C1.Win.C1Chart.TrendLineTypeEnum.Logarithmic
            Case C1.Win.C1Chart.TrendLineTypeEnum.Fourier.ToString()
                Return C1.Win.C1Chart.TrendLineTypeEnum.Fourier
            Case C1.Win.C1Chart.TrendLineTypeEnum.Exponent.ToString()
                Return C1.Win.C1Chart.TrendLineTypeEnum.Exponent
            Case C1.Win.C1Chart.TrendLineTypeEnum.MovingAverage.ToString()
                Return C1.Win.C1Chart.TrendLineTypeEnum.MovingAverage
            ' Any text not listed above, including enum names such as Average or Maximum, falls
            ' back to Polynom.
            Case Else
                Return C1.Win.C1Chart.TrendLineTypeEnum.Polynom
        End Select
    End Function
    '
    Private Sub SetChartInteraction()
        ' Failures are swallowed. If any assignment throws, for example because Actions has fewer
        ' than four entries, the settings not yet applied stay as they were and setup continues in
        ' the caller.
        Try
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Enabled = True
            ' Action 0 works on both axes and is triggered by the right mouse button with no
            ' modifier key.
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Actions(0).Axis = C1.Win.C1Chart.AxisFlagEnum.X Or C1.Win.C1Chart.AxisFlagEnum.Y
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Actions(0).Modifier = Keys.None
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Actions(0).MouseButton = MouseButtons.Right
            '
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Actions(3).Axis = C1.Win.C1Chart.AxisFlagEnum.X Or C1.Win.C1Chart.AxisFlagEnum.Y
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Actions(3).Modifier = Keys.None
            ' Action 3 also works on both axes, triggered by the left mouse button with no
            ' modifier key.
            mvarIQueryGraph2DStyle.Chart2DControl.Interaction.Actions(3).MouseButton = MouseButtons.Left
            '
        Catch ex As Exception
        End Try
    End Sub
    '
#End Region
    '
End Class
End Namespace
