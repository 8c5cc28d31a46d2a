' Draws an ABC analysis measure on a C1Chart that is supplied when the object is built. The curve
' shows running totals, and each X label shows the segment found for that cell. PrepareGraphData
' does all the work. It stores the simulation and turns the cells into running totals. It loads
' those totals into a new series of chart group 0. It sizes both axes from the smallest and
' largest values it saw, and then calls SetAlarmZones to add coloured bands for the segments.
' SetAlarmZones reads the simulation back through the StaticABCAnalysisSimulation property, so
' PrepareGraphData must store it before the bands are built.
Imports GarroTix.BIAnalysis.Commons
Imports GarroTix.BIAnalysis.ABC
Imports System.Drawing
Imports C1.Win.C1Chart

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    ''' <summary>
    ''' Keeps only two pieces of state: the chart it draws into and the last simulation it was
    ''' given. Each call to PrepareGraphData redraws the axes and bands from the new inputs, but it
    ''' adds another data series to group 0 instead of replacing the earlier one.
    ''' </summary>
    Public Class StaticABCAnalysisGraph2DSegmentsFound

#Region " Private Variables "
        ''' <summary>
        ''' Chart taken from the constructor and never replaced. Every method draws into this
        ''' control through Chart2DControl.
        ''' </summary>
        Private mvarChartControl As C1.Win.C1Chart.C1Chart
        ''' <summary>
        ''' Stays Nothing until a call to PrepareGraphData gets past its guards. SetAlarmZones reads
        ''' its segment values and running sum from this field.
        ''' </summary>
        Private mvarABCAnalysisSimulation As StaticABCAnalysisSimulation
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Keeps a reference to the caller's chart, so every later change to axes, series and bands
        ''' shows on that same control.
        ''' </summary>
        Public Sub New(ByRef MyChartControl As C1.Win.C1Chart.C1Chart)
            mvarChartControl = MyChartControl
        End Sub
#End Region

#Region " Shared Sub New "

#End Region

#Region " Private Methods "

#End Region

#Region " Shared Methods "

#End Region

#Region " Public Properties "
        ''' <summary>
        ''' Gives the constructor's chart to the methods below, which configure it through long With
        ''' blocks on this property.
        ''' </summary>
        Public ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart
            Get
                Return mvarChartControl
            End Get
        End Property

        ''' <summary>
        ''' Returns the simulation stored by the last successful PrepareGraphData. Before that call
        ''' it is Nothing, and SetAlarmZones would fail when it reads the simulation type.
        ''' </summary>
        Public ReadOnly Property StaticABCAnalysisSimulation() As StaticABCAnalysisSimulation
            Get
                Return mvarABCAnalysisSimulation
            End Get
        End Property
#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Leaves the chart untouched and returns silently when the measure is missing, has no
        ''' cells, or has no simulation of its own, or when MySimulation is missing. Otherwise it
        ''' plots the cells in collection order. X is the cell index and Y is the running total up
        ''' to that cell. It then sets the axes and rebuilds the segment bands.
        ''' </summary>
        Public Sub PrepareGraphData(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MySimulation As StaticABCAnalysisSimulation)

            ' Because of these guards, the code below can assume at least one cell. So the min and
            ' max sentinels are always replaced by real values before they reach the Y axis.
            If MyABCAnalysisMeasure Is Nothing Then Exit Sub
            If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then Exit Sub
            ' Only checks that the measure's own simulation exists. The simulation used for the
            ' bands is MySimulation, which is stored just below.
            If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then Exit Sub
            If MySimulation Is Nothing Then Exit Sub

            ' Must be stored before SetAlarmZones runs at the end of this method, because the
            ' bands read it through the property.
            mvarABCAnalysisSimulation = MySimulation
            Dim mi As Integer, mc As Integer = 0
            Dim mj As Integer
            Dim ser As ChartDataSeries
            Dim osValori, osLabel, FValoriC, FValoriUC As Double()

            ' Starts at the extremes of Double, so the first value or running total always
            ' replaces them.
            Dim ABSminimo As Double = Double.MaxValue
            Dim ABSmassimo As Double = Double.MinValue
            ' Running total of the clamped cell values. After the loop it holds the sum of all
            ' cells, and the Y axis maximum is compared against it.
            Dim somma_per_media_incr As Double = 0

            mc = mc + 1

            ' Array length equals the cell count. The loops below index the arrays from 0 to this
            ' count minus one, in the same order as the cells.
            mj = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count

            ' Adds a new series on every call instead of reusing one. Its X and Y data are filled
            ' from osLabel and FValoriUC once the loop below has run.
            Dim dataRawBySeries As C1.Win.C1Chart.ChartDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries

            ' Each array holds one slot per cell. FValoriC ends up with each cell's own clamped
            ' value, and FValoriUC ends up with the running total up to that cell.
            ReDim osValori(0 To mj - 1) 'values
            ReDim FValoriC(0 To mj - 1) 'cumulated values
            ReDim osLabel(0 To mj - 1)  'Labelling
            ReDim FValoriUC(0 To mj - 1)  'uncumulated values

            For mi = 0 To mj - 1
                osValori(mi) = mi
            Next
            ' Zeroes the value arrays so that any slot the cell loop does not reach still plots as
            ' 0.
            For mi = 0 To mj - 1
                FValoriC(mi) = 0
            Next
            ' The X values are plain indices 0, 1, 2 and so on. Each one matches the NumericValue
            ' given to that cell's axis label further down.
            For mi = 0 To mj - 1
                osLabel(mi) = mi
            Next
            For mi = 0 To mj - 1
                FValoriUC(mi) = 0
            Next

            mi = 0
            ' Walks the cells in collection order. That order fixes both the X position of each
            ' point and the order in which values add up into the running total.
            For Each c As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells

                ' Clamps extreme values before summing. Anything below -1.0E+308, such as negative
                ' infinity, becomes 0. Anything above 1.0E+308, including positive infinity, is
                ' capped at 1.0E+308, so the sum does not start out infinite.
                If c.Value < -1.0E+308 Then FValoriC(mi) = 0 _
                Else If c.Value > 1.0E+308 Then FValoriC(mi) = 1.0E+308 _
                Else FValoriC(mi) = c.Value

                ' Tracks both the single value and the running total for the axis range. With
                ' cells 30, 50 and -10, the totals are 30, 80 and 70. ABSminimo ends at -10 and
                ' ABSmassimo ends at 80.
                ABSminimo = Math.Min(ABSminimo, FValoriC(mi))
                ABSmassimo = Math.Max(ABSmassimo, FValoriC(mi))
                somma_per_media_incr = somma_per_media_incr + FValoriC(mi)
                ' FValoriUC(mi) receives the total including the current cell, so its last slot
                ' equals the sum of all cells.
                FValoriUC(mi) = somma_per_media_incr
                ABSminimo = Math.Min(ABSminimo, somma_per_media_incr)
                ABSmassimo = Math.Max(ABSmassimo, somma_per_media_incr)
                mi = mi + 1
            Next

            ' Loads X from the index array and Y from the running totals, so the plotted line is
            ' the cumulative curve rather than the single values.
            dataRawBySeries.X.CopyDataIn(osLabel)
            dataRawBySeries.Y.CopyDataIn(FValoriUC)

            ' Old labels from an earlier call would otherwise pile up on the axes. The X labels
            ' are cleared again inside the X axis block before the new ones are added.
            If Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0 Then
                'Clear old labels
                Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            End If

            If Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0 Then
                'Clear old labels
                Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
            End If

            If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
                For Each ser In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                    ser.LineStyle.Pattern = LinePatternEnum.Solid
                    ser.LineStyle.Thickness = 2
                    ser.LineStyle.Color = Color.Red
                    ser.SymbolStyle.Color = Color.Blue
                    ser.SymbolStyle.Shape = SymbolShapeEnum.None
                    ser.FillStyle.Color1 = Color.Red
                Next
            End If

            ' The X axis shows one text label per cell instead of numbers. Its range and ticks are
            ' chosen by the chart.
            With Chart2DControl
                With .ChartArea.AxisX
                    ' ValueLabels mode shows only the labels added below, each placed at its
                    ' NumericValue.
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = True
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Inside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.None
                    .OnTop = False
                    .ValueLabels.Clear()
                    'real labels
                    If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then

                        ' The counter i follows the same cell order as the index array, so label i
                        ' sits under point i of the series.
                        Dim i As Integer = 0
                        For Each c As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                            ' Each label starts with the cell's caption, and the Select below
                            ' replaces it with a segment letter. Only a FoundSegmentType outside A
                            ' to F keeps the caption.
                            Dim dt1 As C1.Win.C1Chart.ValueLabel = .ValueLabels.AddNewLabel
                            dt1.NumericValue = CDbl(i)
                            dt1.Text = c.Caption
                            ' Maps each of the six segment types to its letter, so a cell in
                            ' segment C is labelled "C" whatever its caption.
                            Select Case c.FoundSegmentType
                                Case ABCSegmentTypeEnum.SegmentTypeA
                                    dt1.Text = "A"
                                Case ABCSegmentTypeEnum.SegmentTypeB
                                    dt1.Text = "B"
                                Case ABCSegmentTypeEnum.SegmentTypeC
                                    dt1.Text = "C"
                                Case ABCSegmentTypeEnum.SegmentTypeD
                                    dt1.Text = "D"
                                Case ABCSegmentTypeEnum.SegmentTypeE
                                    dt1.Text = "E"
                                Case ABCSegmentTypeEnum.SegmentTypeF
                                    dt1.Text = "F"
                            End Select
                            i = i + 1
                        Next

                        ' Keeps the labels horizontal, which suits the single letters used for
                        ' most cells.
                        .AnnotationRotation = 0

                    End If
                End With

                ' The Y axis shows numbers, starts from 0 or the lowest negative value, and ends
                ' at the largest value found. Its number format depends on how large that maximum
                ' is.
                With .ChartArea.AxisY
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                    .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                    'momentaneo managing values
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    ' Automatic maximum is turned off so that the Max computed below is kept as
                    ' set.
                    .AutoMax = False
                    .Origin = 0
                    ' Far places the Y axis on the opposite side of the plot from the default.
                    .Compass = C1.Win.C1Chart.CompassEnum.Far

                    .OnTop = False
                    ' A negative single value or running total pulls the axis start down to the
                    ' lowest such value and turns off the automatic origin. Otherwise the axis
                    ' starts at 0.
                    If ABSminimo < 0 Then
                        ' With cells 30, 50 and -10, Min becomes -10. Turning off AutoOrigin keeps
                        ' the chart from moving the origin on its own while the axis starts below
                        ' zero.
                        .Min = ABSminimo
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If

                    ' Max is the larger of the highest running total and the largest single value.
                    ' With values 100 and -40 the total is 60, so Max becomes 100.
                    If somma_per_media_incr > ABSmassimo Then
                        .Max = somma_per_media_incr
                    Else
                        .Max = ABSmassimo
                    End If

                    ' Starting value only, replaced by every branch of the Select below.
                    .AnnoFormatString = "n"

                    ' Picks the number format from the axis maximum. A Max of 250 gives "#,#0.00",
                    ' so labels look like 250.00. A Max of 45000 gives the K form, where the comma
                    ' before the decimal point divides by 1000 and labels read 45.00 K. A Max of
                    ' 2500000 divides by a million and reads 2.50 M. A Max of 0 or below keeps
                    ' "n".
                    Select Case True
                        Case .Max > 0 And .Max < 1000
                            .AnnoFormatString = "#,#0.00"
                        Case .Max >= 1000 And .Max < 1000000
                            .AnnoFormatString = "#,#0,.00 K"
                        Case .Max >= 1000000
                            .AnnoFormatString = "#,#0,,.00 M"
                        Case Else
                            .AnnoFormatString = "n"
                    End Select

                    ' The axis is a thin line with no tick marks and no grid lines, which leaves
                    ' the coloured segment bands as the only background.
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.None
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.None
                    .GridMajor.Visible = False
                    .GridMinor.Visible = False

                End With
            End With

            ' Runs last, after the simulation field was set above. It clears any earlier bands and
            ' draws the bands for the current simulation.
            SetAlarmZones(MyABCAnalysisMeasure)

        End Sub

        ''' <summary>
        ''' Resets the Y axis to a fully automatic range with its minimum at 0, the general "n"
        ''' number format, and inside tick marks. PrepareGraphData configures the Y axis itself and
        ''' does not call this method.
        ''' </summary>
        Private Sub SetAxisYForGraph()
            With Chart2DControl.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                'momentaneo managing values
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True
                .Origin = 0
                .Compass = C1.Win.C1Chart.CompassEnum.Far
                .Min = 0
                .AnnoFormatString = "n"
                .Thickness = 1
                .TickMajor = C1.Win.C1Chart.TickMarksEnum.Inside
                .TickMinor = C1.Win.C1Chart.TickMarksEnum.Inside
            End With
        End Sub

        ''' <summary>
        ''' Builds one band per segment present, each starting where the band before ends and ending
        ''' at the cumulative value up to that segment. With A = 70, B = 20 and RunningSum = 100 in
        ''' an ABC simulation, the bands are 0-70, 70-90 and 90-100.
        ''' </summary>
        Private Sub SetAlarmZones(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)

            ' Every band has the same hatch and a white foreground. Only the back colour, which
            ' comes from the measure's colour for that segment, and the extents differ from band
            ' to band.
            With Chart2DControl
                Dim alarm As AlarmZone

                ' Clears the bands from any earlier call, so the zones below are the only ones
                ' shown.
                If Not (.ChartArea.PlotArea.AlarmZones Is Nothing) Then
                    If .ChartArea.PlotArea.AlarmZones.Count > 0 Then
                        .ChartArea.PlotArea.AlarmZones.Clear()
                    End If
                End If

                ' Chooses how many bands to build from the simulation type. A type matching none
                ' of the four cases leaves the band collection empty after the clear above.
                Select Case Me.StaticABCAnalysisSimulation.Simulation

                    ' Zone A is always added. B and C are added only when the simulation counts at
                    ' least one member in that segment. The last band, C here, ends at RunningSum
                    ' instead of at the sum of the segment values.
                    Case SimulationType.ABC
                        '-------------------------------------------------------------------------------
                        'A
                        '-------------------------------------------------------------------------------
                        alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        alarm.Name = "Zone A"
                        alarm.Visible = True
                        alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                        alarm.ForeColor = Color.White
                        alarm.BackColor = MyABCAnalysisMeasure.BackColorA
                        alarm.LowerExtent = 0
                        alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        '-------------------------------------------------------------------------------
                        'B
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone B"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorB
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                        End If
                        '-------------------------------------------------------------------------------
                        'C
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone C"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorC
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            ' Ends at the simulation's total instead of A + B + C. Any part of
                            ' RunningSum not covered by the segment values therefore falls into
                            ' this band.
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                        End If

                    ' Same pattern with four bands. With A = 50, B = 25, C = 15 and RunningSum =
                    ' 100, the bands are 0-50, 50-75, 75-90 and 90-100.
                    Case SimulationType.ABCD

                        '-------------------------------------------------------------------------------
                        'A
                        '-------------------------------------------------------------------------------
                        alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        alarm.Name = "Zone A"
                        alarm.Visible = True
                        alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                        alarm.ForeColor = Color.White
                        alarm.BackColor = MyABCAnalysisMeasure.BackColorA
                        alarm.LowerExtent = 0
                        alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        '-------------------------------------------------------------------------------
                        'B
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone B"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorB
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                        End If
                        '-------------------------------------------------------------------------------
                        'C
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone C"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorC
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            ' In this case C is not the last segment, so its top is the plain sum
                            ' of A, B and C. Only D goes to RunningSum.
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                        End If
                        '-------------------------------------------------------------------------------
                        'D
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_D > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone D"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorD
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                        End If

                    ' Five bands. Each lower bound is the sum of all earlier segment values, and E
                    ' ends at RunningSum. With A = 40, B = 20, C = 15, D = 10 and RunningSum =
                    ' 100, E covers 85-100.
                    Case SimulationType.ABCDE

                        '-------------------------------------------------------------------------------
                        'A
                        '-------------------------------------------------------------------------------
                        alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        alarm.Name = "Zone A"
                        alarm.Visible = True
                        alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                        alarm.ForeColor = Color.White
                        alarm.BackColor = MyABCAnalysisMeasure.BackColorA
                        alarm.LowerExtent = 0
                        alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        '-------------------------------------------------------------------------------
                        'B
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone B"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorB
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                        End If
                        '-------------------------------------------------------------------------------
                        'C
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone C"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorC
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                        End If
                        '-------------------------------------------------------------------------------
                        'D
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_D > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone D"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorD
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                            ' The doubled plus sign is a unary plus on SegmentValue_D, so this is
                            ' still the plain sum A + B + C + D.
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + +Me.StaticABCAnalysisSimulation.SegmentValue_D
                        End If
                        '-------------------------------------------------------------------------------
                        'E
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_E > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone E"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorE
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + +Me.StaticABCAnalysisSimulation.SegmentValue_D
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                        End If

                    ' Six bands. A to E end at the running sum of their segment values, and F
                    ' closes the range at RunningSum.
                    Case SimulationType.ABCDEF

                        '-------------------------------------------------------------------------------
                        'A
                        '-------------------------------------------------------------------------------
                        alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                        alarm.Name = "Zone A"
                        alarm.Visible = True
                        alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                        alarm.ForeColor = Color.White
                        alarm.BackColor = MyABCAnalysisMeasure.BackColorA
                        alarm.LowerExtent = 0
                        alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                        '-------------------------------------------------------------------------------
                        'B
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_B > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone B"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorB
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                        End If
                        '-------------------------------------------------------------------------------
                        'C
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_C > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone C"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorC
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                        End If
                        '-------------------------------------------------------------------------------
                        'D
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_D > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone D"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorD
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + +Me.StaticABCAnalysisSimulation.SegmentValue_D
                        End If
                        '-------------------------------------------------------------------------------
                        'E
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_E > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone E"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorE
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + +Me.StaticABCAnalysisSimulation.SegmentValue_D
                            ' Upper bound of E is A + B + C + D + E. The unary plus signs do not
                            ' change the sum.
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + +Me.StaticABCAnalysisSimulation.SegmentValue_D + +Me.StaticABCAnalysisSimulation.SegmentValue_E
                        End If
                        '-------------------------------------------------------------------------------
                        'F
                        '-------------------------------------------------------------------------------
                        If Me.StaticABCAnalysisSimulation.SegmentNumber_F > 0 Then
                            alarm = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                            alarm.Name = "Zone F"
                            alarm.Visible = True
                            alarm.PatternStyle = Drawing2D.HatchStyle.Percent25
                            alarm.ForeColor = Color.White
                            alarm.BackColor = MyABCAnalysisMeasure.BackColorF
                            alarm.LowerExtent = Me.StaticABCAnalysisSimulation.SegmentValue_A + Me.StaticABCAnalysisSimulation.SegmentValue_B + Me.StaticABCAnalysisSimulation.SegmentValue_C + +Me.StaticABCAnalysisSimulation.SegmentValue_D + +Me.StaticABCAnalysisSimulation.SegmentValue_E
                            alarm.UpperExtent = Me.StaticABCAnalysisSimulation.RunningSum
                        End If

                End Select

            End With

        End Sub

#End Region

    End Class

End Namespace
