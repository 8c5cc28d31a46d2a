' Draws an ABC analysis measure as a cumulative curve on a C1Chart and shades the expected class
' bands behind it. The caller passes the chart to the constructor and then calls PrepareGraphData
' with a measure and a simulation. That method stores the simulation and adds one series whose Y
' values are running sums over the measure's cells in enumeration order. It then labels the X axis
' with each cell's expected class letter, sizes and formats the Y axis from those sums, and
' finally calls SetAlarmZones. SetAlarmZones reads the stored simulation, so it only works after
' PrepareGraphData has set that field.
Option Strict On

#Region " Imports "

Imports System.Drawing
Imports System.ComponentModel

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility
Imports GarroTix.WinForms

Imports GarroTix.AdomdClientLibrary
Imports GarroTix.AdomdClientLibrary.DataSourceInfo

Imports GarroTix.BIAnalysis.ABC

Imports GarroTix.Controls.ControlBase

Imports C1.Win.C1Core
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart

#End Region

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis


#Region " Class ABCAnalysisGraph2DSegmentsExpected "

    ''' <summary>
    ''' Keeps no cell data of its own; every render writes straight into the first chart group, the
    ''' two axes and the plot area of the chart it was given.
    ''' </summary>
    Public Class ABCAnalysisGraph2DSegmentsExpected

        ''' <summary>
        ''' The chart every method draws into; it is set once in the constructor and never replaced
        ''' afterwards.
        ''' </summary>
        Private mvarChartControl As C1Chart
        ''' <summary>
        ''' Stays Nothing until a PrepareGraphData call gets past all of its guards; SetAlarmZones
        ''' reads it through the ABCAnalysisSimulation property.
        ''' </summary>
        Private mvarABCAnalysisSimulation As ABCAnalysisSimulation


        Public Sub New(ByRef MyChartControl As C1Chart)
            mvarChartControl = MyChartControl
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Returns the same chart reference that was handed to the constructor.
        ''' </summary>
        Public ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart
            Get
                Return mvarChartControl
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing before the first PrepareGraphData call that gets past its guards.
        ''' </summary>
        Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
            Get
                Return mvarABCAnalysisSimulation
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Returns without changing the chart when the measure is Nothing, has no cells or has no
        ''' simulation of its own, or when MySimulation is Nothing. Otherwise it appends one series,
        ''' rewrites the X labels and the Y axis settings, and replaces all alarm zones.
        ''' </summary>
        Public Sub PrepareGraphData(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MySimulation As ABCAnalysisSimulation)

            ' Every guard returns before the chart is touched, so a rejected call leaves the
            ' earlier series, labels and zones exactly as they were.
            If (MyABCAnalysisMeasure Is Nothing) Then Return
            If (MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0) Then Return
            ' This simulation is only checked for presence; the zones below are built from
            ' MySimulation, not from this object.
            If (MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing) Then Return

            If (MySimulation Is Nothing) Then Return
            ' Stored before any drawing, because SetAlarmZones at the end of this method reads it
            ' through the property rather than taking it as an argument.
            mvarABCAnalysisSimulation = MySimulation

            Dim j As Integer = 0
            Dim i As Integer = 0

            ' The body runs exactly once, with j = 1, and j is not read inside it.
            For j = 1 To 1

                Dim Row As Integer = 0
                Dim CountRows As Integer = 0
                Row = Row + 1
                ' The arrays below are sized from Count, while the For Each below writes one
                ' element per enumerated cell, so the collection must yield exactly Count cells or
                ' the index k runs past the end.
                CountRows = MyABCAnalysisMeasure.ABCAnalysisCells.Count

                ' AddNewSeries appends to the SeriesList of the first chart group; nothing in this
                ' method removes series added by earlier calls.
                Dim DataSeries As ChartDataSeries = Me.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

                Dim XValuesArr(CountRows - 1) As Double

                Dim DataArr(CountRows - 1) As Double
                Dim CountArr(CountRows - 1) As Double
                Dim RunningSumArr(CountRows - 1) As Double
                Dim RunningSum As Double

                Dim MaxValue As Double = Double.MaxValue
                Dim MinValue As Double = Double.MinValue

                RunningSum = 0.0

                For i = 0 To CountRows - 1
                    XValuesArr(i) = i
                Next

                For i = 0 To CountRows - 1
                    DataArr(i) = 0
                Next

                ' CountArr holds 0, 1, …, n-1 and becomes the X data, so point k sits at X = k,
                ' the same value the k-th X label gets as its NumericValue below.
                For i = 0 To CountRows - 1
                    CountArr(i) = i
                Next

                For i = 0 To CountRows - 1
                    RunningSumArr(i) = 0
                Next


                Dim k As Integer = 0

                ' The curve follows the collection's enumeration order; no sorting happens here,
                ' so any ranking must already be in the collection.
                For Each Cell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                    ' Values below -1E+308, such as negative infinity, are plotted as 0, and
                    ' values above 1E+308, such as positive infinity, are capped at 1E+308. NaN
                    ' fails both comparisons and is copied through unchanged.
                    If (Cell.Value < -1.0E+308) Then
                        DataArr(k) = 0
                    ElseIf (Cell.Value > 1.0E+308) Then
                        DataArr(k) = 1.0E+308
                    Else
                        DataArr(k) = Cell.Value
                    End If

                    ' RunningSumArr(k) is the sum of the first k+1 clamped values; for example,
                    ' values 50, 30 and 20 give 50, 80 and 100, and RunningSum ends at 100, the
                    ' total.
                    RunningSum = RunningSum + DataArr(k)
                    RunningSumArr(k) = RunningSum

                    ' MaxValue ends up holding the smallest running sum and MinValue the
                    ' largest, because of Math.Min and Math.Max. Their starting values of
                    ' Double.MaxValue and Double.MinValue make the first cell win both
                    ' comparisons. The Y-axis range below depends on this pairing.
                    MaxValue = Math.Min(MaxValue, RunningSum)
                    MinValue = Math.Max(MinValue, RunningSum)

                    k = k + 1

                Next

                ' The indices become X and the running sums become Y, so the plotted line climbs
                ' from the first cell's value to the grand total.
                DataSeries.X.CopyDataIn(CountArr)
                DataSeries.Y.CopyDataIn(RunningSumArr)

                'Reset -Objects-
                If (Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
                If (Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

                ' Styling is applied to every series in the first group, not just the one added
                ' above, so any earlier series are also redrawn as solid red lines of thickness 2
                ' with no symbols.
                If (Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0) Then

                    For Each MyDataSeries As ChartDataSeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList

                        MyDataSeries.LineStyle.Pattern = LinePatternEnum.Solid
                        MyDataSeries.LineStyle.Thickness = 2
                        MyDataSeries.LineStyle.Color = Color.Red

                        MyDataSeries.SymbolStyle.Color = Color.Blue
                        MyDataSeries.SymbolStyle.Shape = SymbolShapeEnum.None
                        MyDataSeries.FillStyle.Color1 = Color.Red

                    Next

                End If

                With Me.Chart2DControl

                    '**************************************
                    'CONFIGURAZIONE ASSE X DEL CHART	
                    '**************************************

                    With .ChartArea.AxisX

                        ' In ValueLabels mode the axis shows only the labels added below, so each
                        ' X position shows text instead of its index.
                        .AnnoMethod = AnnotationMethodEnum.ValueLabels
                        .AutoOrigin = True
                        .AutoMajor = True
                        .AutoMinor = True
                        .AutoMin = True
                        .AutoMax = True

                        .Thickness = 1
                        .TickMajor = TickMarksEnum.None
                        .TickMinor = TickMarksEnum.Cross
                        .OnTop = False

                        ' Cleared again right before refilling, so the X labels always come only
                        ' from this call's cells.
                        .ValueLabels.Clear()

                        ' This condition always holds here, since the method already returned on
                        ' an empty cell collection.
                        If MyABCAnalysisMeasure.ABCAnalysisCells.Count > 0 Then

                            Dim cnt As Integer = 0

                            For Each Cell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                                Dim label As ValueLabel = .ValueLabels.AddNewLabel

                                ' cnt advances in the same enumeration order as k did above, so
                                ' label cnt sits under the point at X = cnt.
                                label.NumericValue = cnt
                                label.Text = Cell.Caption
                                ' The caption is only the fallback text: a cell whose
                                ' ExpectedSegmentType is one of A to F shows just that letter, and
                                ' any other type keeps the caption.
                                Select Case Cell.ExpectedSegmentType

                                    Case ABCSegmentTypeEnum.Type_A
                                        label.Text = "A"
                                    Case ABCSegmentTypeEnum.Type_B
                                        label.Text = "B"
                                    Case ABCSegmentTypeEnum.Type_C
                                        label.Text = "C"
                                    Case ABCSegmentTypeEnum.Type_D
                                        label.Text = "D"
                                    Case ABCSegmentTypeEnum.Type_E
                                        label.Text = "E"
                                    Case ABCSegmentTypeEnum.Type_F
                                        label.Text = "F"

                                End Select

                                cnt += 1

                            Next

                            ' Zero rotation keeps the class letters horizontal under their points.
                            .AnnotationRotation = 0

                        End If

                    End With

                    '**************************************
                    'CONFIGURAZIONE ASSE Y DEL CHART
                    '**************************************

                    With .ChartArea.AxisY

                        ' Y annotations are plain numbers, and their format string is chosen
                        ' further down from the computed maximum.
                        .AnnoMethod = AnnotationMethodEnum.Values
                        .AnnoFormat = FormatEnum.NumericGeneral
                        .AutoOrigin = True
                        .AutoMajor = True
                        .AutoMinor = True
                        .AutoMin = True
                        ' AutoMax is off so that the Max assigned below from the running sums is
                        ' used instead of an automatic range.
                        .AutoMax = False

                        .Origin = 0.0
                        .Compass = CompassEnum.West
                        .OnTop = False

                        ' The Y minimum is 0 unless some running sum is negative, in which case
                        ' the axis starts at the smallest one and the automatic origin is turned off.
                        ' For example, values -3 and 5 give running sums -3 and 2, so Min = -3.
                        If (MaxValue < 0) Then
                            .Min = MaxValue
                            .AutoOrigin = False
                        Else
                            .Min = 0.0
                        End If

                        ' The Y maximum is the larger of the final running sum and the largest
                        ' running sum, so a peak before later negative values is not cut off.
                        ' With values 5 and -3 the running sum ends at 2, but Max = 5.
                        If (RunningSum > MinValue) Then
                            .Max = RunningSum
                        Else
                            .Max = MinValue
                        End If


                        ' MyArrowVisible is always True, so each Select Case below simply branches
                        ' on whether its own range test holds.
                        Dim MyArrowVisible As Boolean = True

                        ' The format depends on the Max just set. A value strictly between 0 and
                        ' 1000 uses two decimals, so 850 shows as 850.00.
                        Select Case (MyArrowVisible = (.Max > 0 And .Max < 1000))

                            Case True
                                .AnnoFormatString = "#,#0.00"

                            Case False

                                ' Strictly between 1000 and 1,000,000, the comma before the
                                ' decimal point divides by 1000, so 250000 shows as 250.00 K.
                                Select Case (MyArrowVisible = (.Max > 1000 And .Max < 1000000))
                                    Case True
                                        .AnnoFormatString = "#,#0,.00 K"

                                    Case False
                                        ' From 1,000,000 up, two commas divide by a million, so
                                        ' 3500000 shows as 3.50 M. A Max of 0 or less, or exactly
                                        ' 1000, matches none of the three tests and falls through
                                        ' to the general "n" format.
                                        Select Case MyArrowVisible = (.Max >= 1000000)
                                            Case True
                                                .AnnoFormatString = "#,#0,,.00 M"

                                            Case False
                                                .AnnoFormatString = "n"
                                        End Select

                                End Select
                        End Select

                        .Thickness = 1
                        .TickMajor = TickMarksEnum.None
                        .TickMinor = TickMarksEnum.None

                        ' Both grids are hidden, so the alarm zones added next are the only
                        ' background marks behind the curve.
                        .GridMajor.Visible = False
                        .GridMinor.Visible = False

                    End With

                End With

                ' Zones are added only after the Y range is set, using the simulation stored at
                ' the start of this method.
                SetAlarmZones(MyABCAnalysisMeasure)

            Next

        End Sub

        ''' <summary>
        ''' Puts the Y axis back to automatic scaling from 0 with the general "n" format. Unlike
        ''' PrepareGraphData, it leaves AutoMax on and does not choose a format from the data range.
        ''' </summary>
        Private Sub SetAxisYForGraph()

            With Chart2DControl.ChartArea.AxisY

                .AnnoMethod = AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True

                .Origin = 0.0
                .Compass = CompassEnum.West

                .Min = 0
                .AnnoFormatString = "n"

                .Thickness = 1
                .TickMajor = TickMarksEnum.None
                .TickMinor = TickMarksEnum.None

            End With

        End Sub

        ''' <summary>
        ''' Adds one background band per class. Every band starts where the band before ends and
        ''' reaches the cumulative sum of the segment values up to its class, so the bands do not
        ''' overlap. For example, with SegmentValue_A = 70 and SegmentValue_B = 20, zone A spans
        ''' 0–70 and zone B spans 70–90. The last class of each setup always extends to the
        ''' simulation's RunningSum.
        ''' </summary>
        Private Sub SetAlarmZones(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

            With Me.Chart2DControl

                ' Earlier zones are removed first so that repeated renders do not stack bands; the
                ' Nothing check keeps Clear from being called on a missing collection.
                If (Not .ChartArea.PlotArea.AlarmZones Is Nothing) AndAlso (.ChartArea.PlotArea.AlarmZones.Count > 0) Then .ChartArea.PlotArea.AlarmZones.Clear()

                Dim AZ As AlarmZone

                ' Only the four setups listed below add zones; any other Simulation value leaves
                ' the plot with no zones after the clear above.
                Select Case Me.ABCAnalysisSimulation.Simulation

                    ' Three-class setup: zone A is always added, and B and C only when their
                    ' segment number is positive.
                    Case SimulationType.TwoClasses_ABC

                        'aggiunge allarme
                        AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        AZ.Name = "Zone A"
                        AZ.Visible = True
                        AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                        AZ.ForeColor = Color.White
                        AZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        ' Zone A always starts at 0, so when the Y axis starts below 0 the part
                        ' under zero gets no band.
                        AZ.LowerExtent = 0
                        AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A

                        ' A zone is skipped when its SegmentNumber is 0 or less, but the next
                        ' zone's LowerExtent still adds that class's SegmentValue.
                        If (Me.ABCAnalysisSimulation.SegmentNumber_B > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone B"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_C > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone C"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                            ' This band ends at the simulation's RunningSum, while the Y axis
                            ' maximum came from the measure's own running sums, so the two values
                            ' need not match.
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.RunningSum
                        End If

                    ' Four-class setup: the same chain, but C now ends at A+B+C and D becomes the
                    ' band that reaches RunningSum.
                    Case SimulationType.FourClasses_ABCD

                        'aggiunge allarme
                        AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        AZ.Name = "Zone A"
                        AZ.Visible = True
                        AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                        AZ.ForeColor = Color.White
                        AZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        AZ.LowerExtent = 0
                        AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A

                        If (Me.ABCAnalysisSimulation.SegmentNumber_B > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone B"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_C > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone C"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                            ' With SegmentValue_A = 60, B = 20 and C = 10, this band spans 80 to
                            ' 90, and zone D then starts at 90.
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_D > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone D"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorD
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.RunningSum
                        End If

                    ' Five-class setup: D now ends at A+B+C+D, and E becomes the closing band that
                    ' reaches RunningSum.
                    Case SimulationType.FiveClasses_ABCDE

                        'aggiunge allarme
                        AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        AZ.Name = "Zone A"
                        AZ.Visible = True
                        AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                        AZ.ForeColor = Color.White
                        AZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        AZ.LowerExtent = 0
                        AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A

                        If (Me.ABCAnalysisSimulation.SegmentNumber_B > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone B"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_C > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone C"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_D > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone D"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorD
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C
                            ' Each upper extent equals the next zone's lower extent, so the bands
                            ' meet without gaps or overlaps as long as the segment values are not
                            ' negative.
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C + Me.ABCAnalysisSimulation.SegmentValue_D
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_E > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone E"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorE
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C + Me.ABCAnalysisSimulation.SegmentValue_D
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.RunningSum
                        End If

                    ' Six-class setup: the same chain extended to F, which is the only band here
                    ' that ends at RunningSum.
                    Case SimulationType.SixClasses_ABCDEF

                        'aggiunge allarme
                        AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                        AZ.Name = "Zone A"
                        AZ.Visible = True
                        AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                        AZ.ForeColor = Color.White
                        AZ.BackColor = MyABCAnalysisMeasure.BackColorA
                        AZ.LowerExtent = 0
                        AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A

                        If (Me.ABCAnalysisSimulation.SegmentNumber_B > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone B"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorB
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_C > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone C"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorC
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_D > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone D"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorD
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C + Me.ABCAnalysisSimulation.SegmentValue_D
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_E > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone E"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorE
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C + Me.ABCAnalysisSimulation.SegmentValue_D
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C + Me.ABCAnalysisSimulation.SegmentValue_D + Me.ABCAnalysisSimulation.SegmentValue_E
                        End If

                        If (Me.ABCAnalysisSimulation.SegmentNumber_F > 0) Then
                            'aggiunge allarme
                            AZ = .ChartArea.PlotArea.AlarmZones.AddNewZone
                            AZ.Name = "Zone F"
                            AZ.Visible = True
                            AZ.PatternStyle = Drawing2D.HatchStyle.Percent25
                            AZ.ForeColor = Color.White
                            AZ.BackColor = MyABCAnalysisMeasure.BackColorF
                            ' F starts at the sum of all five earlier segment values; for example,
                            ' 50+20+10+8+7 = 95, and the band fills from there up to RunningSum.
                            AZ.LowerExtent = Me.ABCAnalysisSimulation.SegmentValue_A + Me.ABCAnalysisSimulation.SegmentValue_B + Me.ABCAnalysisSimulation.SegmentValue_C + Me.ABCAnalysisSimulation.SegmentValue_D + Me.ABCAnalysisSimulation.SegmentValue_E
                            AZ.UpperExtent = Me.ABCAnalysisSimulation.RunningSum
                        End If

                End Select

            End With

        End Sub

    End Class

#End Region


End Namespace
