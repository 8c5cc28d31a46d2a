' Applies the stored 2D style held by mvarIQueryGraph2DStyle to its C1Chart control through a
' single method, SetGraphProperties. Special modes (paired measures with separate points, scatter,
' measure-as-label, Pareto, standard deviation, waterfall) are handed to their own setters. Every
' other chart is styled here from the style object's flags: type, highlighting, colours, legend,
' axes, 3D view, settings loaded by the file loaders, and a secondary XY group when two measures
' are paired. It then adds average, maximum, minimum and forecast trend lines when there are fewer
' than 20 series. Finally it sets or clears a background image from QueryGraphSviMemberiKojeImam,
' whichever branch ran.
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Controls

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryGraph2DAllMember

        Inherits BaseObject

#Region "Set Graph 2D Properties"

        ''' <summary>
        ''' This function sets GRAPH 2D PROPERTIES.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SetGraphProperties()

            ' One Try guards the whole method. An exception at any step skips all later steps,
            ' including the background image step, and is shown to the user rather than rethrown.
            Try

                'KOD ZA SPECIJALAN GRAF
                If Me.IsPairMeasure AndAlso Me.MeasurePairSeparatePoints = True Then
                    ' Branches are tested in order and the first true one wins, so a paired
                    ' measure with separate points takes precedence over scatter, scatter over
                    ' measure-as-label, and so on. Each special branch bypasses all styling in the
                    ' Else block below but still reaches the background image step at the end.
                    SetGraphProperties_PairMeasure_Unstacked()
                ElseIf Me.IsItScatter Then
                    SetGraphProperties_Scatter()
                ElseIf Me.IsMeasureAsLabel Then
                    SetGraphProperties_MeasureAsLabel()
                ElseIf Me.IsPareto Then
                    SetGraphProperties_Pareto()
                ElseIf Me.IsStDev Then
                    SetGraphProperties_StDev()
                ElseIf False Then
                    SetGraphProperties_StDevSet()
                ElseIf Me.IsWatterFalls Then
                    SetGraphProperties_WatterFall()
                Else

                    ' Alarm zones are cleared so that zones from an earlier render of this control
                    ' do not carry over into a standard chart. PlotArea and AlarmZones are each
                    ' checked for Nothing first.
                    If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea IsNot Nothing AndAlso _
                       Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones IsNot Nothing Then _
                       Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.AlarmZones.Clear()

                    ' Group 0 takes the configured type. Later steps read ChartType back rather
                    ' than GraphType, because the measure-pair code further down may replace it
                    ' with Bar.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Me.mvarIQueryGraph2DStyle.GraphType

                    ' Bubble and XYPlot charts need extra per-series setup; other types go
                    ' straight on to interaction and highlighting.
                    If Me.mvarIQueryGraph2DStyle.GraphType = Chart2DTypeEnum.Bubble Then

                        ' Errors inside this block are swallowed by the empty Catch, and styling
                        ' carries on with whatever series were already processed.
                        Try

                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bubble
                            ' Drawn bubble sizes are bounded to the 5 to 25 range whatever the
                            ' magnitude of the data.
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bubble.MaximumSize = 25
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bubble.MinimumSize = 5

                            For i As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count - 1

                                ' A buffer holds one Double per point of series i; a series of 12
                                ' points gives indices 0 to 11.
                                Dim dvarMidia(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).Length - 1) As Double
                                For x As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).Length - 1
                                    ' Each Y value goes through CDbl, so a value that cannot
                                    ' convert throws and ends the loop for this series and all
                                    ' later ones.
                                    dvarMidia(x) = CDbl(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).Y(x))
                                Next

                                ' The Y values are copied into Y1, which a C1Chart bubble group
                                ' reads as bubble size, so each bubble's size follows its own
                                ' height. Y values of 10, 40 and 100 give bubbles growing in that
                                ' order within the 5 to 25 range.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).Y1.CopyDataIn(dvarMidia)

                                ' Box symbols with no line pattern, so each point is drawn as a
                                ' separate bubble with nothing connecting them.
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).SymbolStyle.Shape = SymbolShapeEnum.Box
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).LineStyle.Pattern = LinePatternEnum.None

                            Next

                        Catch ex As Exception
                        End Try

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bubble
                    ElseIf Me.mvarIQueryGraph2DStyle.GraphType = Chart2DTypeEnum.XYPlot Then

                        Try

                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot

                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bubble.MaximumSize = 25
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bubble.MinimumSize = 5

                            ' Every series gets box symbols joined by solid lines, with line width
                            ' from LineThickness and symbol size from PointSize, so the XY plot
                            ' shows both points and lines.
                            For i As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count - 1

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).SymbolStyle.Shape = SymbolShapeEnum.Box
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).LineStyle.Pattern = LinePatternEnum.Solid

                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).LineStyle.Thickness = Me.LineThickness
                                Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.SeriesList(i).SymbolStyle.Size = Me.PointSize

                            Next

                        Catch ex As Exception
                        End Try

                    End If

                    ' Reached only for standard charts, after group 0's type has been set; the
                    ' special branches above never call it from here.
                    SetChartInteraction()

                    'KOD ZA SPECIJALAN GRAF
                    If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels IsNot Nothing AndAlso _
                         Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection IsNot Nothing Then _
                         Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Clear()

                    ' Highlighting depends on the type chosen above. An XY plot highlights a whole
                    ' series surface, and only when it is not stacked; every other type highlights
                    ' single points manually.
                    If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot Then
                        If Me.mvarIQueryGraph2DStyle.ShowStacked Then
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.None
                        Else
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.Manual
                        End If
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = PlotElementEnum.Surface
                    Else
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.Activation = HighlightActivationEnum.Manual
                        ' Point-level highlighting is used for every type other than XYPlot,
                        ' including Bar, Pie and Area.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.HighLight.PlotElement = PlotElementEnum.Point
                    End If

                    ' Not Measure Pair
                    If Not Me.IsPairMeasure Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList.Clear()

                    'Set colors
                    If Not Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema Is Nothing Then
                        ' Colours change only when a schema is present; with no schema the control
                        ' keeps the colours it already had.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.BackColor = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.BackgroundColor
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = Me.mvarIQueryGraph2DStyle.QueryGraphColorSchema.PlotAreaColor
                    End If

                    'Set legend
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Visible = Me.mvarIQueryGraph2DStyle.ShowLegend
                    ' Inverted swaps the roles of the X and Y axes, turning vertical bars into
                    ' horizontal ones.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Inverted = Me.mvarIQueryGraph2DStyle.ShowInverted

                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ShowOutline = Me.mvarIQueryGraph2DStyle.ShowOutline
                    ' Stacking follows the style here, but the measure-pair, IfStacked and trend
                    ' steps further down can still switch it off.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = Me.mvarIQueryGraph2DStyle.ShowStacked

                    ' A stacked chart takes its Y ceiling from mvarStackedMaxY, an unstacked one
                    ' from mvarMaxY. The background image step later divides this Max into
                    ' gridline units.
                    If Me.mvarIQueryGraph2DStyle.ShowStacked Then
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarStackedMaxY
                    Else
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max = Me.mvarMaxY
                    End If

                    'We set AxisX grid lines
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisX
                    ' Major and minor gridlines are switched together from one flag; the Y axis
                    ' below works the same way.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisX

                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = Me.mvarIQueryGraph2DStyle.AxisXReversed '01/10/09
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = Me.mvarIQueryGraph2DStyle.AxisXVisible

                    'We set AxisY grid lines
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisY
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = Me.mvarIQueryGraph2DStyle.GridLinesAxisY

                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = Me.mvarIQueryGraph2DStyle.AxisYReversed '01/10/09
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = Me.mvarIQueryGraph2DStyle.AxisYVisible

                    '"3D Style"
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Use3D = Me.mvarIQueryGraph2DStyle.Show3D
                    ' With 3D on, depth, elevation, rotation and shading all come from the style.
                    If Me.mvarIQueryGraph2DStyle.Show3D Then
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = Me.mvarIQueryGraph2DStyle.Show3DDepth
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = Me.mvarIQueryGraph2DStyle.Show3DElevation
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = Me.mvarIQueryGraph2DStyle.Show3DRotation
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Shading = Me.mvarIQueryGraph2DStyle.Show3DShading
                    Else
                        ' Turning 3D off resets depth, elevation and rotation to 0 so an earlier
                        ' 3D view does not linger; Shading is left as it was.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Depth = 0
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Elevation = 0
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.View3D.Rotation = 0
                    End If

                    ' This is the number of series in group 0. It drives the pie-adjust thresholds
                    ' below and the fewer-than-20 limit on every kind of trend line.
                    Dim iCount As Integer = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count
                    ' The point count is taken from the first series only. If there are no series,
                    ' the point count is 0.
                    Dim [iN] As Integer = If(iCount > 0, Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(0).PointData.Length, 0)

                    'OST_KOD
                    If iCount > 50 AndAlso [iN] > 10 AndAlso Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False Then
                    ElseIf iCount * [iN] > 300 AndAlso Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.Stacked = False Then
                    Else

                        ' AdjustPieChart runs unless an unstacked chart is large: more than 50
                        ' series with more than 10 points each, or more than 300 points in all.
                        ' For example, 60 series of 12 points or 20 series of 20 points (400) skip
                        ' it, 10 series of 20 points (200) call it, and any stacked chart calls
                        ' it.
                        Me.AdjustPieChart()

                    End If
                    'OST_KOD

                    'CODE FOR MEASURE PAIR
                    If Me.IsPairMeasure Then

                        ' A measure pair supports only XYPlot, Bar or Area for group 0; any other
                        ' type, such as Pie, becomes Bar before the pair settings are loaded.
                        If Not (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot _
                                Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar _
                                Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Area) Then
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
                        End If

                        Me.SetGraph2DPropertiesFromFile_MeasurePair()

                    Else

                        Try

                            ' For a single measure, a pie chart is also configured by the
                            ' measure-pair loader, and every other type by
                            ' SetGraph2DPropertiesFromFile. Failures here are swallowed so the
                            ' rest of the styling still runs.
                            If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Pie Then
                                Me.SetGraph2DPropertiesFromFile_MeasurePair()
                            Else
                                Me.SetGraph2DPropertiesFromFile()
                            End If

                        Catch ex As Exception
                        End Try

                    End If

                    ' This is the second pass for measure pairs. Group 1 becomes an XY plot shown
                    ' against the right-hand Y2 axis, so the two measures keep separate scales.
                    If Me.IsPairMeasure Then

                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartType = Chart2DTypeEnum.XYPlot
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Visible = True
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Compass = CompassEnum.East
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY2.Visible = True
                        ' Both groups are forced unstacked, overriding the ShowStacked value
                        ' applied earlier.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).Stacked = False
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group1.ShowOutline = True
                        ' This assumes group 1 holds at least one series. With none, the index
                        ' throws and the outer Catch stops the rest of the method.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(1).ChartData.SeriesList(0).LineStyle.Thickness = 2

                        'Set group0
                        If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot _
                                Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar _
                                Or Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Area Then
                        Else
                            ' Applied again after the file settings were loaded, so group 0 leaves
                            ' this step as XYPlot, Bar or Area.
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
                        End If

                        ' When the MDX measure list exists, the header takes the caption of the
                        ' first measure and the footer that of the second, each from the first
                        ' entry whose MeasureName matches. If nothing matches, that text is left
                        ' unchanged.
                        If Not QueryMeasuresInMDX Is Nothing Then

                            For Each dvarQueryMeasureInMDX As QueryMeasure In Me.QueryMeasuresInMDX

                                If dvarQueryMeasureInMDX.MeasureName = Me.Measure1UniqueName Then
                                    Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = dvarQueryMeasureInMDX.MeasureCaption
                                    ' Exit For keeps the first match when the list holds
                                    ' duplicates.
                                    Exit For
                                End If

                            Next

                            For Each dvarQueryMeasureInMDX As QueryMeasure In Me.QueryMeasuresInMDX

                                If dvarQueryMeasureInMDX.MeasureName = Me.Measure2UniqueName Then
                                    Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = dvarQueryMeasureInMDX.MeasureCaption
                                    Exit For
                                End If

                            Next

                        Else

                            ' Without the list, the caption is cut from the unique name:
                            ' "[Measures].[Sales]" loses the prefix to become "Sales]", then loses
                            ' its last character to become "Sales". A name without the prefix only
                            ' loses its last character, and an empty name makes Substring throw
                            ' into the outer Catch.
                            Dim dvartTextForWriteUniqueMeasureName1 As String = Me.Measure1UniqueName
                            dvartTextForWriteUniqueMeasureName1 = dvartTextForWriteUniqueMeasureName1.Replace("[Measures].[", "")
                            dvartTextForWriteUniqueMeasureName1 = dvartTextForWriteUniqueMeasureName1.Substring(0, dvartTextForWriteUniqueMeasureName1.Length - 1)
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = dvartTextForWriteUniqueMeasureName1

                            ' The same variable is reused for the second measure, whose caption
                            ' goes to the footer.
                            dvartTextForWriteUniqueMeasureName1 = Me.Measure2UniqueName
                            dvartTextForWriteUniqueMeasureName1 = dvartTextForWriteUniqueMeasureName1.Replace("[Measures].[", "")
                            dvartTextForWriteUniqueMeasureName1 = dvartTextForWriteUniqueMeasureName1.Substring(0, dvartTextForWriteUniqueMeasureName1.Length - 1)
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = dvartTextForWriteUniqueMeasureName1

                        End If

                        ' Header and footer act as rotated titles for the two measures. The header
                        ' moves to the bottom edge and the footer to the right edge beside Y2,
                        ' both turned 90 degrees, and the legend moves to the left edge.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.South
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.East
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style.Rotation = RotationEnum.Rotate90
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style.Rotation = RotationEnum.Rotate90
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible = True
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = True
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass = CompassEnum.West

                    End If

                    ' Existing trend lines are removed first, so repeated calls rebuild them
                    ' instead of adding copies.
                    If Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Count > 0 Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Clear()

                    'Add Average
                    If Me.DoWeHaveAverage AndAlso _
                        iCount < 20 Then

                        Dim dvarForecast As Integer = Me.ForecastPeriod
                        Dim dvarTrendType As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

                        ' One black dash-dot average line is added per group 0 series. With 5
                        ' series and both Average and Max on, 10 lines are added in total.
                        For i As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1

                            Dim dvarTrendLine As New TrendLine

                            dvarTrendLine.LineStyle.Color = Color.Black
                            dvarTrendLine.LineStyle.Thickness = 3
                            dvarTrendLine.PlotLinesMethod = PlotLinesMethodEnum.Immediately
                            dvarTrendLine.LineStyle.Pattern = LinePatternEnum.DashDot
                            dvarTrendLine.TrendLineType = TrendLineTypeEnum.Average
                            ' SeriesIndex ties the line to series i, so its value is computed from
                            ' that series alone.
                            dvarTrendLine.SeriesIndex = i
                            ' Trend lines are kept out of the legend, so only data series are
                            ' listed there.
                            dvarTrendLine.LegendEntry = False
                            dvarTrendLine.PlotOverData = True

                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(dvarTrendLine)

                        Next

                    End If

                    'Add Max
                    If Me.DoWeHaveMax AndAlso _
                        iCount < 20 Then

                        Dim dvarForecast As Integer = Me.ForecastPeriod
                        Dim dvarTrendType As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

                        ' Maximum lines follow the same pattern as the average lines, drawn as red
                        ' dots.
                        For i As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1

                            Dim dvarTrendLine As New TrendLine

                            dvarTrendLine.LineStyle.Color = Color.Red
                            dvarTrendLine.LineStyle.Thickness = 3
                            dvarTrendLine.PlotLinesMethod = PlotLinesMethodEnum.Immediately
                            dvarTrendLine.LineStyle.Pattern = LinePatternEnum.Dot
                            dvarTrendLine.TrendLineType = TrendLineTypeEnum.Max
                            dvarTrendLine.SeriesIndex = i
                            dvarTrendLine.LegendEntry = False
                            dvarTrendLine.PlotOverData = True

                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(dvarTrendLine)

                        Next

                    End If

                    'Add Min
                    If Me.DoWeHaveMin AndAlso _
                        iCount < 20 Then

                        Dim dvarForecast As Integer = Me.ForecastPeriod
                        Dim dvarTrendType As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

                        ' Minimum lines follow the same pattern, drawn as blue dots.
                        For i As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1

                            Dim dvarTrendLine As New C1.Win.C1Chart.TrendLine
                            dvarTrendLine.LineStyle.Color = Color.Blue
                            dvarTrendLine.LineStyle.Thickness = 3
                            dvarTrendLine.PlotLinesMethod = C1.Win.C1Chart.PlotLinesMethodEnum.Immediately
                            dvarTrendLine.LineStyle.Pattern = LinePatternEnum.Dot
                            dvarTrendLine.TrendLineType = TrendLineTypeEnum.Min
                            dvarTrendLine.SeriesIndex = i
                            dvarTrendLine.LegendEntry = False
                            dvarTrendLine.PlotOverData = True

                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(dvarTrendLine)

                        Next

                    End If

                    ' IfStacked turns group 0's stacking off after ShowStacked may have turned it
                    ' on.
                    If Me.IfStacked Then Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False

                    If Me.DoWeHaveTrends AndAlso _
                        iCount < 20 Then

                        ' Drawing trends forces the group unstacked, whatever ShowStacked or
                        ' IfStacked set before.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Stacked = False

                        Dim dvarForecast As Integer = Me.ForecastPeriod
                        ' The fit type comes from ForecastType through ReturnTrendType, and each
                        ' line is projected ForecastPeriod points beyond the data.
                        Dim dvarTrendType As TrendLineTypeEnum = Me.ReturnTrendType(Me.ForecastType)

                        For i As Integer = 0 To Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList.Count - 1

                            Dim dvarTrendLine As New TrendLine
                            ' Each trend line takes its series' line colour, so the line and its
                            ' series can be matched by eye.
                            dvarTrendLine.LineStyle.Color = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups.Group0.ChartData.SeriesList(i).LineStyle.Color
                            dvarTrendLine.LineStyle.Thickness = 3
                            dvarTrendLine.PlotLinesMethod = PlotLinesMethodEnum.Immediately
                            dvarTrendLine.LineStyle.Pattern = LinePatternEnum.Solid
                            dvarTrendLine.TrendLineType = dvarTrendType
                            dvarTrendLine.SeriesIndex = i
                            dvarTrendLine.LegendEntry = False
                            dvarTrendLine.PlotOverData = True
                            dvarTrendLine.ForecastForward = dvarForecast
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartData.TrendsList.Add(dvarTrendLine)
                        Next

                        If Me.AddPeriods Then

                            'Setting number of additional bars.
                            Dim dvarAxisXMax As Double = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.Count
                            ' With AddPeriods set, the X axis grows by the forecast length so the
                            ' projected part of each trend line has room.
                            Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Max + dvarForecast

                            Dim iCounterLabels As Integer = 1

                            ' The label count is read before any label is added, so new labels
                            ' continue after the existing ones. With 12 value labels and a
                            ' forecast of 3, "+ 1", "+ 2" and "+ 3" sit at values 13, 14 and 15.
                            For c As Integer = 1 To dvarForecast
                                Dim NewAxisLabel As C1.Win.C1Chart.ValueLabel
                                NewAxisLabel = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ValueLabels.AddNewLabel()
                                NewAxisLabel.Text = "+ " & iCounterLabels.ToString
                                iCounterLabels += 1
                                NewAxisLabel.Value = dvarAxisXMax + c
                            Next

                        End If

                        ' AddPeriods is cleared once trends are drawn, so the next call does not
                        ' extend the axis and labels again unless the flag is set anew.
                        Me.AddPeriods = False

                    End If

                End If

                ' A styled background image is looked for first in the T result and then in the S
                ' result. If neither supplies one, or the member list is Nothing, the image is cleared.
                If Not Me.QueryGraphSviMemberiKojeImam Is Nothing AndAlso Not Me.QueryGraphSviMemberiKojeImam.QueryTResult Is Nothing AndAlso _
                       Me.QueryGraphSviMemberiKojeImam.QueryTResult.IsItStilSaSlikom_Graf Then
                    ' The T result's image is tried first and is stretched over the whole control.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImage = Me.QueryGraphSviMemberiKojeImam.QueryTResult.StilSaSlikom_Slika_Graf
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImageLayout = ImageLayout.Stretch
                    ' Y gridlines are spaced from the current Y maximum into four major and eight
                    ' minor bands: a Max of 200 gives a major unit of 50 and a minor unit of 25.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMajor = (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 4
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMinor = (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 8
                    ' Both chart-area background colours become transparent so the image shows
                    ' behind the plot.
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor = Color.Transparent
                    Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor2 = Color.Transparent
                Else

                    ' The S result is used only when the T result is Nothing or has no image.
                    If Not Me.QueryGraphSviMemberiKojeImam Is Nothing AndAlso Not Me.QueryGraphSviMemberiKojeImam.QuerySResult Is Nothing AndAlso Me.QueryGraphSviMemberiKojeImam.QuerySResult.IsItStilSaSlikom_Graf Then
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImage = Me.QueryGraphSviMemberiKojeImam.QuerySResult.StilSaSlikom_Slika_Graf
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImageLayout = ImageLayout.Stretch
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMajor = (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 4
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.UnitMinor = (Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Max - 0) / 8
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor = Color.Transparent
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style.BackColor2 = Color.Transparent
                    Else
                        ' Without an image the background is cleared, but the Y units and
                        ' transparent chart area left by an earlier image call are not restored
                        ' here.
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImage = Nothing
                        Me.mvarIQueryGraph2DStyle.Chart2DControl.BackgroundImageLayout = ImageLayout.None
                    End If
                End If

            Catch ex As Exception

                ' Shows "PUKO" followed by the exception message; the chart keeps whatever
                ' settings were applied before the failure.
                MessageBox.Show("PUKO" & Environment.NewLine & ex.Message)

            End Try

        End Sub

#End Region

    End Class

End Namespace
