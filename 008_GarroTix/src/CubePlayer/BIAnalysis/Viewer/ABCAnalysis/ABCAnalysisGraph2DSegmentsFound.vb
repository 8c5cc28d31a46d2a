' Draws a measure's cells on a C1Chart as a cumulative running-total curve and shades the plot
' with hatched alarm zones, one per segment of a simulation. The caller hands the chart to the
' constructor, and PrepareGraphData does the rest in one pass: it keeps the simulation, adds and
' styles the series, labels each X position with its segment letter, sizes the Y axis, and finally
' calls SetAlarmZones. SetAlarmZones reads the simulation kept by PrepareGraphData, so it only
' works after that method has passed its guards. Each successful call adds a new series to the
' chart's first group and leaves the earlier series in place.
Imports CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Imports CubePlayer.BIAnalysis.Viewer
Imports System.Drawing.Drawing2D
Imports GarroTix.BIAnalysis.ABC

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
    ''' <summary>
    ''' Works on the caller's chart in place: the only state is the chart reference and the
    ''' simulation from the last accepted PrepareGraphData call.
    ''' </summary>
    Public Class ABCAnalysisGraph2DSegmentsFound
        Dim mvarChartControl As C1.Win.C1Chart.C1Chart
        ''' <summary>
        ''' Stays Nothing until PrepareGraphData passes its guards; SetAlarmZones reads it through
        ''' the ABCAnalysisSimulation property.
        ''' </summary>
        Dim mvarABCAnalysisSimulation As ABCAnalysisSimulation

        ''' <summary>
        ''' The chart object is kept by reference, so every later change to series, axes and zones
        ''' shows up on the control the caller owns.
        ''' </summary>
        Sub New(ByRef MyChartControl As C1.Win.C1Chart.C1Chart)
            mvarChartControl = MyChartControl
        End Sub

        Public ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart
            Get
                Return mvarChartControl
            End Get
        End Property
        Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
            Get
                Return mvarABCAnalysisSimulation
            End Get
        End Property

        ''' <summary>
        ''' Returns without touching the chart when the measure is Nothing, has no cells, has no
        ''' simulation of its own, or when MySimulation is Nothing. The measure's own simulation is
        ''' only checked here; the zones are built from MySimulation.
        ''' </summary>
        Public Sub PrepareGraphData(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MySimulation As ABCAnalysisSimulation)
            If MyABCAnalysisMeasure Is Nothing Then Exit Sub
            If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
            If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub
            If MySimulation Is Nothing Then Exit Sub
            ' Stored only after every guard, so a rejected call keeps the simulation from the
            ' previous accepted call.
            mvarABCAnalysisSimulation = MySimulation
            Dim i As Integer
            Dim CI As Integer = 0
            Dim NoOfCells As Integer = 0
            Dim MySourceCell As ABCAnalysisCell
            Dim MinValue As Double
            Dim MaxValue As Double
            Dim MyChartDataSeries As C1.Win.C1Chart.ChartDataSeries
            Dim Xcoord() As Double
            Dim XcoordRSUM() As Double
            Dim YcoordMeases() As Double
            Dim YcoordRSUM() As Double
            '
            CI += 1
            NoOfCells = MyABCAnalysisMeasure.ABCAnalysisCells.Count
            '
            MyChartDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries
            ' One slot per cell, so index i matches the cell's position in the order the
            ' collection is enumerated.
            ReDim Xcoord(NoOfCells - 1)
            ReDim YcoordMeases(NoOfCells - 1)
            ReDim XcoordRSUM(NoOfCells - 1)
            ReDim YcoordRSUM(NoOfCells - 1)
            Dim RSUM As Double = 0
            '
            MinValue = Double.MaxValue
            MaxValue = Double.MinValue
            RSUM = 0
            '
            For i = 0 To NoOfCells - 1
                Xcoord(i) = i
            Next i
            For i = 0 To NoOfCells - 1
                YcoordMeases(i) = 0
            Next i
            For i = 0 To NoOfCells - 1
                XcoordRSUM(i) = i
            Next i
            For i = 0 To NoOfCells - 1
                YcoordRSUM(i) = 0
            Next i
            i = 0
            ' The counter i starts at 0 and moves with the enumeration, so point i of the curve
            ' and label J = i below refer to the same cell.
            For Each MySourceCell In MyABCAnalysisMeasure.ABCAnalysisCells
                ' Values below -1.0E+308, such as negative infinity, are plotted as 0, and values
                ' above 1.0E+308 are held at 1.0E+308.
                If MySourceCell.Value < -1.0E+308 Then
                    YcoordMeases(i) = 0
                ElseIf MySourceCell.Value > 1.0E+308 Then
                    YcoordMeases(i) = 1.0E+308
                Else
                    YcoordMeases(i) = MySourceCell.Value
                End If
                ' Min and Max take in each single cell value and each running total, so the axis
                ' range below covers the whole curve.
                MinValue = Math.Min(MinValue, YcoordMeases(i))
                MaxValue = Math.Max(MaxValue, YcoordMeases(i))
                ' Example with cells 5, 3 and 2: running totals are 5, 8 and 10, MinValue becomes
                ' 2 and MaxValue becomes 10.
                RSUM = RSUM + YcoordMeases(i)
                YcoordRSUM(i) = RSUM
                MinValue = Math.Min(MinValue, RSUM)
                MaxValue = Math.Max(MaxValue, RSUM)
                i += 1
            Next
            ' Only the running totals are plotted; the single cell values feed the axis range
            ' alone.
            MyChartDataSeries.X.CopyDataIn(XcoordRSUM)
            MyChartDataSeries.Y.CopyDataIn(YcoordRSUM)
            '
            If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
            '
            If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
                For Each MyChartDataSeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                    MyChartDataSeries.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                    MyChartDataSeries.LineStyle.Thickness = 2
                    MyChartDataSeries.LineStyle.Color = Color.Red
                    MyChartDataSeries.SymbolStyle.Color = Color.Blue
                    MyChartDataSeries.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None
                    MyChartDataSeries.FillStyle.Color1 = Color.Red
                Next
            End If
            'AxisX
            With Chart2DControl
                With .ChartArea.AxisX
                    ' With ValueLabels, the X axis shows only the labels added below, placed at
                    ' the numeric positions 0 to n-1.
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = True
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.None
                    .OnTop = False
                    .ValueLabels.Clear()
                    If MyABCAnalysisMeasure.ABCAnalysisCells.Count > 0 Then
                        Dim MyCell As ABCAnalysisCell
                        Dim J As Integer = 0
                        Dim MyChartValueLabel As C1.Win.C1Chart.ValueLabel
                        For Each MyCell In MyABCAnalysisMeasure.ABCAnalysisCells
                            MyChartValueLabel = .ValueLabels.AddNewLabel
                            MyChartValueLabel.NumericValue = J
                            ' The caption is the default text; it is replaced by a single letter
                            ' when the cell's FoundSegmentType is A to F, and any other segment
                            ' type keeps the caption.
                            MyChartValueLabel.Text = MyCell.Caption
                            Select Case MyCell.FoundSegmentType
                                Case ABCSegmentTypeEnum.ABCSegmentType_A
                                    MyChartValueLabel.Text = "A"
                                Case ABCSegmentTypeEnum.ABCSegmentType_B
                                    MyChartValueLabel.Text = "B"
                                Case ABCSegmentTypeEnum.ABCSegmentType_C
                                    MyChartValueLabel.Text = "C"
                                Case ABCSegmentTypeEnum.ABCSegmentType_D
                                    MyChartValueLabel.Text = "D"
                                Case ABCSegmentTypeEnum.ABCSegmentType_E
                                    MyChartValueLabel.Text = "E"
                                Case ABCSegmentTypeEnum.ABCSegmentType_F
                                    MyChartValueLabel.Text = "F"
                            End Select
                            J += 1
                        Next
                        .AnnotationRotation = 0
                    End If
                End With
                '
                Dim BelongsOK As Boolean = True
                '
                With .ChartArea.AxisY
                    ' Y axis annotations show numbers and sit on the East side of the plot, as set
                    ' below.
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                    .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    ' AutoMax is off so the .Max chosen below from the running totals is the top
                    ' of the axis.
                    .AutoMax = False
                    .Origin = 0.0
                    .Compass = C1.Win.C1Chart.CompassEnum.East
                    .OnTop = False
                    ' With a negative cell or running total, the axis starts at the smallest one.
                    ' AutoOrigin is turned off so the origin stays at the 0.0 set above instead of
                    ' following the new minimum.
                    If MinValue < 0 Then
                        .Min = MinValue
                        .AutoOrigin = False
                    Else
                        ' With no negative cell or total the axis starts at exactly 0.
                        .Min = 0
                    End If
                    ' The top of the axis is the larger of the final running total and the largest
                    ' single cell or running total. Negative cells can leave the total below its
                    ' peak: cells 5 and -3 end at 2, so Max is 5.
                    If RSUM > MaxValue Then
                        .Max = RSUM
                    Else
                        .Max = MaxValue
                    End If
                    BelongsOK = True
                    ' BelongsOK is True, so each test reduces to the range check on its right.
                    ' Example: Max 250 uses "#,#0.00"; Max 45000 uses the K format, whose comma
                    ' before the decimal point divides by 1000 and shows 45.00 K; Max 2500000 uses
                    ' the M format, whose two commas divide by a million and show 2.50 M. A Max of
                    ' zero or below falls through to "n".
                    If (BelongsOK = (.Max > 0 AndAlso .Max < 1000)) Then
                        .AnnoFormatString = "#,#0.00"
                    ElseIf (BelongsOK = (.Max > 1000 AndAlso .Max < 1000000)) Then
                        .AnnoFormatString = "#,#0,.00 K"
                    ElseIf (BelongsOK = (.Max >= 1000000)) Then
                        .AnnoFormatString = "#,#0,,.00 M"
                    Else
                        .AnnoFormatString = "n"
                    End If
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside


                    ' Grid lines are hidden so the hatched alarm zones are the only background
                    ' marks on the plot.
                    .GridMajor.Visible = False
                    .GridMinor.Visible = False
                End With

            End With

            ' Runs last and reads the simulation stored at the start of this method, so it must
            ' stay after that assignment.
            SetAlarmZones(MyABCAnalysisMeasure)
        End Sub

        ''' <summary>
        ''' Puts the Y axis back to fully automatic scaling from 0 with the "n" format;
        ''' PrepareGraphData sets its own Y axis and does not call this.
        ''' </summary>
        Private Sub SetAxisYForGraph()
            With Chart2DControl.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True
                .Origin = 0.0
                .Compass = C1.Win.C1Chart.CompassEnum.East
                .Min = 0
                .AnnoFormatString = "n"
                .Thickness = 1
                .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
            End With
        End Sub

        ''' <summary>
        ''' Rebuilds one hatched zone per segment for the stored simulation. Every zone starts where
        ''' the zone before ends, and its upper edge is the running total through that segment.
        ''' </summary>
        Private Sub SetAlarmZones(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)
            With Chart2DControl
                Dim CAZ As C1.Win.C1Chart.AlarmZone
                ' Zones from an earlier call are removed first, so each call shows only the zones
                ' for the current simulation.
                If (Not .ChartArea.PlotArea.AlarmZones Is Nothing) Then
                    If .ChartArea.PlotArea.AlarmZones.Count > 0 Then .ChartArea.PlotArea.AlarmZones.Clear()
                End If
                ' The simulation type decides how many zones can appear; a value other than these
                ' four cases leaves the plot with no zones after the clear above.
                Select Case ABCAnalysisSimulation.Simulation
                    Case SimulationType.ABC
                        ' Zone A is added in every case without checking SegmentNumber_A; every
                        ' later zone is added only when its segment number is above 0.
                        CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        CAZ.Name = "Zone A"
                        CAZ.Visible = True
                        CAZ.PatternStyle = HatchStyle.Percent25
                        CAZ.ForeColor = Color.White
                        CAZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        CAZ.LowerExtent = 0
                        ' The upper extent is in the same units as the running total. For example,
                        ' with SegmentValue_A 70, SegmentValue_B 20 and RunningSum 100, zone A
                        ' spans 0 to 70, zone B 70 to 90 and zone C 90 to 100.
                        CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A
                        ' When zone B is skipped, zone C still starts at SegmentValue_A +
                        ' SegmentValue_B, so the zones touch only if the skipped segment's value
                        ' adds nothing.
                        If ABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone B"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone C"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                            ' The last zone of each case ends at RunningSum rather than at the sum
                            ' of its own segment values, so the shading reaches the simulation's
                            ' total.
                            CAZ.UpperExtent = ABCAnalysisSimulation.RunningSum
                        End If
                    ' Same layout as ABC with one more zone: C now ends at A + B + C and D runs
                    ' from there to RunningSum.
                    Case SimulationType.ABCD
                        CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        CAZ.Name = "Zone A"
                        CAZ.Visible = True
                        CAZ.PatternStyle = HatchStyle.Percent25
                        CAZ.ForeColor = Color.White
                        CAZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        ' Each case starts zone A at 0, the same base as the running-total curve.
                        CAZ.LowerExtent = 0
                        CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A
                        If ABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone B"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone C"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                            ' Example: segment values 40, 30 and 20 with RunningSum 100 give zones
                            ' A 0 to 40, B 40 to 70, C 70 to 90 and D 90 to 100.
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C
                        End If
                        ' Zone D is the closing zone in ABCD, so it takes RunningSum as its top.
                        If ABCAnalysisSimulation.SegmentNumber_D > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone D"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorD
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C
                            CAZ.UpperExtent = ABCAnalysisSimulation.RunningSum
                        End If
                    ' Five zones: each upper edge adds the next segment value to the one before,
                    ' and E closes at RunningSum.
                    Case SimulationType.ABCDE
                        CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        CAZ.Name = "Zone A"
                        CAZ.Visible = True
                        CAZ.PatternStyle = HatchStyle.Percent25
                        CAZ.ForeColor = Color.White
                        CAZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        CAZ.LowerExtent = 0
                        CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A
                        If ABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone B"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone C"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_D > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone D"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorD
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C + ABCAnalysisSimulation.SegmentValue_D
                        End If
                        ' Zone E starts at the sum of segment values A through D.
                        If ABCAnalysisSimulation.SegmentNumber_E > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone E"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorE
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C + ABCAnalysisSimulation.SegmentValue_D
                            ' As the last zone in ABCDE, E's top is RunningSum rather than A + B +
                            ' C + D + E.
                            CAZ.UpperExtent = ABCAnalysisSimulation.RunningSum
                        End If
                    ' Six zones built the same way: each zone starts where the previous zone's sum
                    ' ends, and F closes at RunningSum.
                    Case SimulationType.ABCDEF
                        CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        CAZ.Name = "Zone A"
                        CAZ.Visible = True
                        CAZ.PatternStyle = HatchStyle.Percent25
                        CAZ.ForeColor = Color.White
                        CAZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        CAZ.LowerExtent = 0
                        CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A
                        If ABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone B"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone C"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_D > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone D"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorD
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C + ABCAnalysisSimulation.SegmentValue_D
                        End If
                        If ABCAnalysisSimulation.SegmentNumber_E > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone E"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorE
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C + ABCAnalysisSimulation.SegmentValue_D
                            ' In ABCDEF, E is not the last zone, so its top is the sum of values A
                            ' through E and F continues from there.
                            CAZ.UpperExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C + ABCAnalysisSimulation.SegmentValue_D + ABCAnalysisSimulation.SegmentValue_E
                        End If
                        ' Zone F appears only when SegmentNumber_F is above 0; otherwise the
                        ' shading stops at the top of the last zone that was added.
                        If ABCAnalysisSimulation.SegmentNumber_F > 0 Then
                            CAZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            CAZ.Name = "Zone F"
                            CAZ.Visible = True
                            CAZ.PatternStyle = HatchStyle.Percent25
                            CAZ.ForeColor = Color.White
                            CAZ.BackColor = MyABCAnalysisMeasure.BackColorF
                            ' Zone F starts at the sum of segment values A through E.
                            CAZ.LowerExtent = ABCAnalysisSimulation.SegmentValue_A + ABCAnalysisSimulation.SegmentValue_B + ABCAnalysisSimulation.SegmentValue_C + ABCAnalysisSimulation.SegmentValue_D + ABCAnalysisSimulation.SegmentValue_E
                            ' The closing zone of ABCDEF ends at RunningSum, the same as the last
                            ' zone in the other cases.
                            CAZ.UpperExtent = ABCAnalysisSimulation.RunningSum
                        End If
                End Select
            End With
        End Sub

    End Class

End Namespace
