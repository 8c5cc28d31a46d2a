' Plots an ABC analysis measure on a caller-supplied C1Chart as a cumulative curve over its cells
' and shades horizontal-value bands for the segments of a simulation. PrepareGraphData is the only
' public entry point: it checks its inputs, builds the running-sum series, and labels the X axis
' with each cell's expected segment letter. It then scales the Y axis to cover the data and the
' total and picks a number format by magnitude. Last it calls SetAlarmZones, which reads the
' simulation that PrepareGraphData has just stored, so the zones always match the most recent
' successful call.
Imports GarroTix.BIAnalysis.ABC
Imports C1.Win.C1Chart

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
    Public Class StaticABCAnalysisGraph2DSegmentsExpected

#Region " Class Variables "
        ''' <summary>
        ''' Reference to the chart passed to the constructor; every drawing step writes to this
        ''' control, and the caller keeps ownership of it.
        ''' </summary>
        Private mvarChartControl As C1Chart
        ''' <summary>
        ''' Simulation from the last PrepareGraphData call that passed every guard; SetAlarmZones
        ''' reads its segment values and layout through the StaticABCAnalysisSimulation property.
        ''' </summary>
        Private mvarABCAnalysisSimulation As StaticABCAnalysisSimulation
#End Region

#Region " Constructor & Destructors "

        ''' <summary>
        ''' Only keeps the chart reference; no series, axis or zone is touched until
        ''' PrepareGraphData runs.
        ''' </summary>
        Public Sub New(ByRef MyChartControl As C1Chart)
            mvarChartControl = MyChartControl
        End Sub

#End Region

#Region " Class Properties "

        ''' <summary>
        ''' Same control that every method here draws on.
        ''' </summary>
        Public ReadOnly Property Chart2DControl() As C1Chart
            Get
                Return mvarChartControl
            End Get
        End Property

        ''' <summary>
        ''' Get the segment building simulation
        ''' </summary>
        ''' <remarks>The simulation is of type: StaticABCAnalysisSimulation</remarks>
        Public ReadOnly Property StaticABCAnalysisSimulation() As StaticABCAnalysisSimulation
            Get
                ' Returns Nothing until PrepareGraphData has passed its guards once; after that it
                ' keeps the last accepted simulation even if a later call exits early.
                Return mvarABCAnalysisSimulation
            End Get
        End Property


#End Region

#Region " Class Methods "


        ''' <summary>
        ''' Builds the whole chart in a fixed order: data series first, then axis labels and
        ''' scaling, then zones. SetAlarmZones depends on mvarABCAnalysisSimulation being set here
        ''' first. MySimulation, not the measure's own simulation, drives the zones; the measure's
        ''' simulation is only checked for Nothing.
        ''' </summary>
        Public Sub PrepareGraphData(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, _
            ByRef MySimulation As StaticABCAnalysisSimulation)

            ' Any Nothing input or an empty cell list leaves the chart and the stored simulation
            ' exactly as they were, so an earlier graph stays visible.
            If MyABCAnalysisMeasure Is Nothing Then Exit Sub
            If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then Exit Sub
            If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then Exit Sub
            If MySimulation Is Nothing Then Exit Sub

            ' Stored before drawing because SetAlarmZones reads it back through the property
            ' instead of taking it as a parameter.
            mvarABCAnalysisSimulation = MySimulation


            Dim Serie As ChartDataSeries, _
                CurrentCell As StaticABCAnalysisCell, _
                intCount As Integer, _
                intColumnsCount As Integer, _
                sngRunningSum As Double, sngDataMin As Double, sngDataMax As Double, _
                sngRunningPercent As Double


            Dim sngX0() As Double, sngY0() As Double, sngX1() As Double, sngY1() As Double
            Dim Label As ValueLabel
            Dim i As Integer
            Dim LittleValueEnable As Boolean


            Dim MyAxisX As Axis

            Dim MyAxisY As Axis

            Dim ChartIndex As Integer
            ChartIndex = 0
            intColumnsCount = 0
            ChartIndex += 1
            intColumnsCount = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
            ' A new series is appended to chart group 0 on each call; series already in that group
            ' are kept, and the styling loop below applies to them as well.
            Serie = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

            ' Each array holds one slot per cell, indexed 0 to count - 1, so cell i is plotted at
            ' X = i.
            ReDim sngX0(intColumnsCount - 1), _
                  sngY0(intColumnsCount - 1), _
                  sngX1(intColumnsCount - 1), _
                  sngY1(intColumnsCount - 1)

            ' Seeded to the extremes so the first cell value replaces both; the results later
            ' bound the Y axis.
            sngDataMin = Double.MaxValue : sngDataMax = Double.MinValue
            sngRunningSum = 0.0
            ' X positions are just the cell indices 0, 1, 2 and so on, which the X-axis value
            ' labels below reuse as their NumericValue.
            For i = 0 To intColumnsCount - 1
                sngX0(i) = CDbl(i)
            Next
            For i = 0 To intColumnsCount - 1
                sngY0(i) = 0.0
            Next
            For i = 0 To intColumnsCount - 1
                sngX1(i) = CDbl(i)
            Next
            For i = 0 To intColumnsCount - 1
                sngY1(i) = 0.0
            Next


            intCount = 0
            ' Cells are read in collection order, so the curve accumulates in that order; the code
            ' does no sorting here.
            For Each CurrentCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                ' Values beyond ±1E+308 are treated as sentinel extremes: a value near
                ' Double.MinValue becomes 0 so it adds nothing to the sum, and a value near
                ' Double.MaxValue is capped at 1E+308.
                If CurrentCell.Value < -1.0E+308 Then
                    ' manage the System.Double.MinValue
                    sngY0(intCount) = 0.0
                ElseIf CurrentCell.Value > 1.0E+308 Then
                    ' manage the System.Double.MaxValue
                    sngY0(intCount) = 1.0E+308
                Else
                    sngY0(intCount) = CurrentCell.Value
                End If


                ' Min and max are taken over the clamped per-cell values, not over the running
                ' sums; they drive the Y-axis minimum and a fallback maximum.
                sngDataMin = Math.Min(sngDataMin, sngY0(intCount))
                sngDataMax = Math.Max(sngDataMax, sngY0(intCount))

                sngRunningSum += sngY0(intCount)

                ' Y1 holds the cumulative total up to and including this cell. For cell values 50,
                ' 30 and 20 it becomes 50, 80 and 100, with sngDataMin 20, sngDataMax 50 and
                ' sngRunningSum 100.
                sngY1(intCount) = sngRunningSum
                intCount += 1
            Next
            ' Only the cumulative arrays are copied into the series, so the chart shows the
            ' running-sum curve rather than the individual cell values.
            Serie.X.CopyDataIn(sngX1)
            Serie.Y.CopyDataIn(sngY1)


            ' == main axis cleanup begin ==
            If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then
                ' Both axes lose their old value labels before new ones are built, so labels from
                ' an earlier measure never linger beside the new ones.
                Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            End If
            If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then
                Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
            End If
            ' == main axis cleanup end ==
            If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
                ' The loop variable reuses Serie and restyles every series in group 0 as a solid
                ' red 2-pixel line with no point symbols.
                For Each Serie In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                    Serie.LineStyle.Pattern = LinePatternEnum.Solid
                    Serie.LineStyle.Thickness = 2
                    Serie.LineStyle.Color = Color.Red
                    Serie.SymbolStyle.Color = Color.Blue
                    Serie.SymbolStyle.Shape = SymbolShapeEnum.None
                    Serie.FillStyle.Color1 = Color.Red
                Next
            End If


            With Chart2DControl

                ' set axis X
                MyAxisX = .ChartArea.AxisX
                With MyAxisX
                    ' ValueLabels mode shows only the labels added below, at the integer cell
                    ' positions, instead of automatic numeric ticks.
                    .AnnoMethod = AnnotationMethodEnum.ValueLabels
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = True
                    .Thickness = 1
                    .TickMajor = TickMarksEnum.Outside
                    .TickMinor = TickMarksEnum.None
                    .OnTop = False

                    'clear the value labels before to load them again
                    .ValueLabels.Clear()

                    ' set value labels on X axis (axis X label param.)
                    If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then
                        ' The label index restarts at 0 and advances once per cell in the same
                        ' order as the data loop, so each label lands on its cell's X position.
                        i = 0
                        For Each CurrentCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                            Label = .ValueLabels.AddNewLabel()
                            Label.NumericValue = CDbl(i)
                            ' The cell caption is the default text. It is replaced by a segment
                            ' letter whenever ExpectedSegmentType is one of A to F; any other
                            ' value keeps the caption.
                            Label.Text = CurrentCell.Caption

                            ' For example, a cell whose ExpectedSegmentType is SegmentB at index 3
                            ' gets the label "B" at X = 3.
                            Select Case CurrentCell.ExpectedSegmentType

                                Case ABCSegmentTypeEnum.SegmentA
                                    Label.Text = "A"
                                Case ABCSegmentTypeEnum.SegmentB
                                    Label.Text = "B"
                                Case ABCSegmentTypeEnum.SegmentC
                                    Label.Text = "C"
                                Case ABCSegmentTypeEnum.SegmentD
                                    Label.Text = "D"
                                Case ABCSegmentTypeEnum.SegmentE
                                    Label.Text = "E"
                                Case ABCSegmentTypeEnum.SegmentF
                                    Label.Text = "F"
                            End Select


                            i += 1
                        Next
                        ' Horizontal annotation text, applied only when labels were added.
                        .AnnotationRotation = 0
                    End If
                End With
                MyAxisX = Nothing

                ' set axis Y
                MyAxisY = .ChartArea.AxisY
                With MyAxisY

                    ' The Y axis shows numeric values; its range and format are derived below from
                    ' the data this call just read.
                    .AnnoMethod = AnnotationMethodEnum.Values
                    .AnnoFormat = FormatEnum.NumericGeneral
                    .AutoOrigin = True

                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    ' The maximum is fixed by hand so the axis reaches the full total and the last
                    ' zone's upper extent stays within the plotted range.
                    .AutoMax = False
                    .Origin = 0.0
                    .Compass = CompassEnum.West

                    .OnTop = False

                    ' Negative data extends the axis below zero and turns off AutoOrigin.
                    ' Otherwise the axis starts at 0. For values 10 and -5, Min becomes -5.
                    If sngDataMin < 0.0 Then
                        .Min = sngDataMin
                        .AutoOrigin = False
                    Else
                        .Min = 0.0
                    End If


                    ' Normally the total is the largest value. With negatives it can be smaller:
                    ' for values 10 and -5 the total is 5 and sngDataMax is 10, so Max becomes 10.
                    If sngRunningSum > sngDataMax Then
                        .Max = sngRunningSum
                    Else
                        .Max = sngDataMax
                    End If

                    ' Fixed to True, so each test below simply checks whether its range condition
                    ' holds.
                    LittleValueEnable = True

                    ' Below 1000 values show with two decimals. For example, a Max of 850 labels
                    ' ticks like "850.00".
                    If LittleValueEnable = (.Max > 0.0 AndAlso .Max < 1000.0) Then
                        .AnnoFormatString = "#,#0.00"
                    ElseIf LittleValueEnable = (.Max > 1000.0 AndAlso .Max < 1000000.0) Then
                        .AnnoFormatString = "#,#0,.00 K"
                    ElseIf LittleValueEnable = (.Max >= 1000000.0) Then
                        .AnnoFormatString = "#,#0,,.00 M"
                    Else
                        .AnnoFormatString = "n"
                    End If


                    .Thickness = 1

                    .TickMajor = TickMarksEnum.Outside
                    .TickMinor = TickMarksEnum.Outside

                    ' Both grids are hidden so only the curve and the segment zones fill the plot
                    ' area.
                    With .GridMajor
                        .Visible = False
                    End With

                    With .GridMinor

                        .Visible = False

                    End With


                End With
                MyAxisY = Nothing


            End With

            ' Called last, after the axes are scaled, and it relies on mvarABCAnalysisSimulation
            ' from this call; the measure supplies only the zone colours.
            SetAlarmZones(MyABCAnalysisMeasure)

        End Sub

        ''' <summary>
        ''' Puts the Y axis back on fully automatic scaling from 0 with the standard "n" format.
        ''' Unlike PrepareGraphData, it does not read data or fix a maximum.
        ''' </summary>
        Private Sub SetAxisYForGraph()
            Dim MyAxisY As Axis

            ' set axis Y
            MyAxisY = Chart2DControl.ChartArea.AxisY
            With MyAxisY

                .AnnoMethod = AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                ' With AutoMax on, the chart picks the top of the range itself, so zone extents
                ' beyond the data may fall outside it.
                .AutoMax = True
                .Origin = 0.0
                .Compass = CompassEnum.West
                .Min = 0.0
                .AnnoFormatString = "n"
                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside

            End With
            MyAxisY = Nothing

        End Sub

        ''' <summary>
        ''' Clears any existing bands and adds one band per segment. Every band starts where the band
        ''' before ends and ends at the running total of the segment values up to and including its
        ''' own. The last segment of each layout ends at the simulation's RunningSum rather than at
        ''' the sum of its segment values. For example, by3 with SegmentValue_A 70, SegmentValue_B 20
        ''' and RunningSum 100 gives A 0 to 70, B 70 to 90 and C 90 to 100.
        ''' </summary>
        Private Sub SetAlarmZones(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)
            Dim AlarmZone As AlarmZone

            With Chart2DControl
                ' Old zones are removed first so that switching to a layout with fewer segments
                ' leaves no stale bands behind.
                If (.ChartArea.PlotArea.AlarmZones IsNot Nothing) AndAlso _
                    (.ChartArea.PlotArea.AlarmZones.Count > 0) Then
                    .ChartArea.PlotArea.AlarmZones.Clear()
                End If
                ' The simulation layout picks how many bands are possible: 3, 4, 5 or 6. Any other
                ' value leaves the plot with no zones after the clear above.
                Select Case Me.StaticABCAnalysisSimulation.Simulation
                    Case SimulationType.by3
                        ' Zone A is added unconditionally in every layout and always spans 0 to
                        ' SegmentValue_A, whatever SegmentNumber_A is.
                        AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        With AlarmZone
                            .Name = "Zone A"
                            .Visible = True
                            .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                            .ForeColor = Color.White
                            .BackColor = MyABCAnalysisMeasure.BackColorA
                            .LowerExtent = 0.0
                            .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        End With
                        ' A later band is added only when its segment has a positive
                        ' SegmentNumber. The lower extent of the next band is still computed from
                        ' the sum of all earlier SegmentValues, including any skipped ones.
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone B"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorB
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            End With

                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone C"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorC
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                                ' The last band of the 3-segment layout runs up to RunningSum. If
                                ' RunningSum equals A + B + C, this band ends exactly at the sum
                                ' of the three values.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                            End With
                        End If
                    ' The 4-segment layout works like by3, with C ending at A + B + C and D taking
                    ' the closing range up to RunningSum.
                    Case SimulationType.by4
                        AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        With AlarmZone
                            .Name = "Zone A"
                            .Visible = True
                            .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                            .ForeColor = Color.White
                            .BackColor = MyABCAnalysisMeasure.BackColorA
                            .LowerExtent = 0.0
                            .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        End With
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone B"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorB
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            End With
                        End If

                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone C"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorC
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                                ' For SegmentValue A 50, B 30 and C 15, C spans 80 to 95 and D
                                ' then starts at 95.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_D > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone D"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorD
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                                ' The closing band depends on RunningSum rather than
                                ' SegmentValue_D, so changing SegmentValue_D alone does not move
                                ' this band's upper edge.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                            End With
                        End If
                    ' The 5-segment layout stacks A to D by their cumulative sums, and E closes at
                    ' RunningSum.
                    Case SimulationType.by5
                        AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        With AlarmZone
                            .Name = "Zone A"
                            .Visible = True
                            .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                            .ForeColor = Color.White
                            .BackColor = MyABCAnalysisMeasure.BackColorA
                            .LowerExtent = 0.0
                            .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        End With
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone B"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorB
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone C"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorC
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_D > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone D"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorD
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                                ' D ends at A + B + C + D, which is exactly where E's lower extent
                                ' begins, so neighbouring bands meet without overlap.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + Me.StaticABCAnalysisSimulation.SegmentValue_D
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_E > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone E"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorE
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + Me.StaticABCAnalysisSimulation.SegmentValue_D
                                ' As in the other layouts, only the last band takes its upper edge
                                ' from RunningSum.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                            End With
                        End If
                    ' The 6-segment layout stacks A to E by their cumulative values, and F closes
                    ' at RunningSum. F uses BackColorF from the measure.
                    Case SimulationType.by6
                        AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        With AlarmZone
                            .Name = "Zone A"
                            .Visible = True
                            .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                            .ForeColor = Color.White
                            .BackColor = MyABCAnalysisMeasure.BackColorA
                            .LowerExtent = 0.0
                            .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        End With
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone B"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorB
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone C"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorC
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_D > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone D"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorD
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + Me.StaticABCAnalysisSimulation.SegmentValue_D
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_E > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone E"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorE
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + Me.StaticABCAnalysisSimulation.SegmentValue_D
                                ' E's upper edge is the sum of the five segment values, the same
                                ' value F's lower extent uses below.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + Me.StaticABCAnalysisSimulation.SegmentValue_D + Me.StaticABCAnalysisSimulation.SegmentValue_E
                            End With
                        End If
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_F > 0.0 Then
                            AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            With AlarmZone
                                .Name = "Zone F"
                                .Visible = True
                                .PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                                .ForeColor = Color.White
                                .BackColor = MyABCAnalysisMeasure.BackColorF
                                .LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + Me.StaticABCAnalysisSimulation.SegmentValue_D + Me.StaticABCAnalysisSimulation.SegmentValue_E
                                ' The final band for the 6-segment layout. With values A 40, B 20,
                                ' C 15, D 10, E 5 and RunningSum 100, F spans 90 to 100.
                                .UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                            End With
                        End If
                End Select
            End With
        End Sub


#End Region

    End Class


End Namespace
