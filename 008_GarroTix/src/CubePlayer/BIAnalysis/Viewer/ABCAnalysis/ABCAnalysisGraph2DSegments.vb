' Draws an ABC analysis measure into a C1Chart that the caller supplies and keeps. Each of the
' three public Prepare methods first checks the measure and stores its summary in a field. It then
' turns the cell values into chart series: a cumulative line, single values paired with a
' cumulative line on a second Y axis, or a 1-based cumulative line read back from a
' two-dimensional array. Each one sets up the axes and ends with SetAlarmZones, which reads the
' stored summary to shade the A, B and C bands. ReturnFormatStringOptimised picks the Y-axis
' number format from the axis range, and PrepareGraphData1 leaves the point count in a field that
' SetAxisXForGraph reads. Nothing here removes series, so each call adds to the ones already in
' the chart.
Imports GarroTix.BIAnalysis.ABC

Imports C1.Win.C1Chart

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    ''' <summary>
    ''' Shares state across calls: the chart, plus the summary and array left by the most recent
    ''' Prepare call.
    ''' </summary>
    Public Class ABCAnalysisGraph2DSegments


        ''' <summary>
        ''' Chart given to the constructor; every Prepare method draws straight into it, so its
        ''' series, labels and alarm zones carry over from one call to the next.
        ''' </summary>
        Private mvarChartControl As C1Chart

        ''' <summary>
        ''' Two-dimensional Double array with lower bounds of 1, built only by PrepareGraphData1
        ''' through PrepareDataArray; rows are series and columns are points.
        ''' </summary>
        Private mvarData As Array
        ''' <summary>
        ''' Row and point counts of mvarData, set by PrepareGraphData1; SetAxisXForGraph reads
        ''' mvarDataPoints to choose its label spacing, and both start at 0.
        ''' </summary>
        Private mvarDataSeries As Integer
        Private mvarDataPoints As Integer

        ''' <summary>
        ''' Summary of the last measure passed to a Prepare method; PrepareGraphData and
        ''' SetAlarmZones read its segment values and running sum, so it must be assigned before
        ''' they run.
        ''' </summary>
        Private mvarABCAnalysisSummary As ABCAnalysisSummary


        ''' <summary>
        ''' Keeps the given chart and zeroes the array counts; nothing is drawn until a Prepare
        ''' method runs.
        ''' </summary>
        Public Sub New(ByRef MyChartControl As C1.Win.C1Chart.C1Chart)

            mvarChartControl = MyChartControl
            mvarDataSeries = 0
            mvarDataPoints = 0

        End Sub

        Public ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart

            Get
                Return mvarChartControl
            End Get

        End Property

        Public ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
            Get
                Return mvarABCAnalysisSummary
            End Get
        End Property

        ''' <summary>
        ''' Array built by PrepareGraphData1; it stays Nothing until that method has run on a
        ''' measure with cells.
        ''' </summary>
        Public ReadOnly Property Data() As Array

            Get
                Return mvarData
            End Get

        End Property


        ''' <summary>
        ''' Array.CreateInstance takes lengths and then lower bounds, so the ArrayUBounds values act
        ''' as lengths: MyRows 1 and MyColumns 5 give indices 1..1 and 1..5. Any earlier array is
        ''' dropped and replaced.
        ''' </summary>
        Private Sub PrepareDataArray(ByVal MyRows As Integer, ByVal MyColumns As Integer)

            If Not mvarData Is Nothing Then
                mvarData = Nothing
            End If

            Dim ArrayUBounds(0 To 1) As Integer
            Dim ArrayLBounds(0 To 1) As Integer

            ArrayUBounds(0) = MyRows
            ArrayUBounds(1) = MyColumns

            ArrayLBounds(0) = 1
            ArrayLBounds(1) = 1

            mvarData = Array.CreateInstance(GetType(Double), ArrayUBounds, ArrayLBounds)

        End Sub

        ''' <summary>
        ''' Draws the cumulative total of the cell values as one line in chart group 0 at X 0, 1, 2
        ''' and so on. Each point is labelled with its cell's caption or segment letter. Returns
        ''' without touching the chart when the measure is Nothing, has no cells or has no
        ''' simulation.
        ''' </summary>
        Public Sub PrepareGraphData(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            End If
            If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then
                Exit Sub
            End If
            If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then
                Exit Sub
            End If

            mvarABCAnalysisSummary = MyABCAnalysisMeasure.ABCAnalysisSummary

            Dim i As Integer
            Dim r As Integer
            Dim row As Integer
            Dim col As Integer

            row = 0
            col = 0

            row = row + 1
            ' col is the cell count and sizes every array below; the checks above make it at least
            ' 1.
            col = MyABCAnalysisMeasure.ABCAnalysisCells.Count

            Dim mySeries As ChartDataSeries
            mySeries = Me.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

            Dim XArray(0 To col - 1) As Double
            Dim YArray(0 To col - 1) As Double
            Dim XArray_RunningIndex(0 To col - 1) As Double
            Dim YArray_RunningTotal(0 To col - 1) As Double

            Dim DataMinimum As Double
            Dim DataMaximum As Double
            Dim RunningSum As Double

            ' Starting at the opposite extremes lets the first value replace both.
            DataMinimum = Double.MaxValue
            DataMaximum = Double.MinValue
            RunningSum = 0

            For r = 0 To col - 1
                XArray(r) = r
            Next

            For r = 0 To col - 1
                YArray(r) = 0
            Next

            For r = 0 To col - 1
                XArray_RunningIndex(r) = r
            Next

            For r = 0 To col - 1
                YArray_RunningTotal(r) = 0
            Next

            i = 0
            For Each myABCAnalysisCell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                ' Values below -1.0E+308 count as 0 and values above 1.0E+308 are capped at
                ' 1.0E+308, so Double infinities never enter the running sum; NaN fails both tests
                ' and passes through unchanged.
                If myABCAnalysisCell.Value < -1.0E+308 Then
                    YArray(i) = 0
                ElseIf myABCAnalysisCell.Value > 1.0E+308 Then
                    YArray(i) = 1.0E+308
                Else
                    YArray(i) = myABCAnalysisCell.Value
                End If

                ' The minimum and maximum cover both single values and every running total, so the
                ' axis spans the whole line: values 5, -8, 4 give totals 5, -3, 1, a minimum of -8
                ' and a maximum of 5.
                DataMinimum = Math.Min(DataMinimum, YArray(i))
                DataMaximum = Math.Max(DataMaximum, YArray(i))

                RunningSum = RunningSum + YArray(i)

                YArray_RunningTotal(i) = RunningSum
                DataMinimum = Math.Min(DataMinimum, RunningSum)
                DataMaximum = Math.Max(DataMaximum, RunningSum)
                i = i + 1
            Next

            ' Only the index and running-total arrays are plotted here; the single values in
            ' YArray feed the min, max and sum only.
            mySeries.X.CopyDataIn(XArray_RunningIndex)
            mySeries.Y.CopyDataIn(YArray_RunningTotal)

            If (Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then
                'remove labels forever
                Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            End If

            If (Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then
                'remove labels forever
                Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
            End If

            'set colors of data series
            If (Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0) Then
                ' Restyles every series in group 0 as a solid red line of thickness 2 with no
                ' symbols, including any series left from earlier calls.
                For Each mySeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                    mySeries.LineStyle.Pattern = LinePatternEnum.Solid
                    mySeries.LineStyle.Thickness = 2
                    mySeries.LineStyle.Color = System.Drawing.Color.Red
                    mySeries.SymbolStyle.Color = System.Drawing.Color.Blue
                    mySeries.SymbolStyle.Shape = SymbolShapeEnum.None
                    mySeries.FillStyle.Color1 = System.Drawing.Color.Red
                Next
            End If

            With Chart2DControl

                With .ChartArea.AxisX
                    'X-Axis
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
                    ' Labels are cleared and rebuilt, one per cell, so their count always equals
                    ' the cell count.
                    .ValueLabels.Clear()

                    If MyABCAnalysisMeasure.ABCAnalysisCells.Count > 0 Then
                        i = 0

                        Dim LabelX As ValueLabel

                        For Each myABCAnalysisCell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                            LabelX = .ValueLabels.AddNewLabel()
                            ' The label sits at the cell's index, which matches its X value. Its
                            ' text is the caption unless the segment type is A, B or C, in which
                            ' case that letter replaces it.
                            LabelX.NumericValue = i
                            LabelX.Text = myABCAnalysisCell.Caption

                            Select Case myABCAnalysisCell.SegmentType
                                Case ABCSegmentTypeEnum.A : LabelX.Text = "A"
                                Case ABCSegmentTypeEnum.B : LabelX.Text = "B"
                                Case ABCSegmentTypeEnum.C : LabelX.Text = "C"
                            End Select

                            i = i + 1
                        Next

                        .AnnotationRotation = 0

                    End If

                End With

                With .ChartArea.AxisY
                    'Y-Axis
                    .AnnoMethod = AnnotationMethodEnum.Values
                    .AnnoFormat = FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    ' AutoMax is off so the explicit Max set below holds; a negative minimum also
                    ' turns AutoOrigin off.
                    .AutoMax = False
                    .Origin = 0
                    .Compass = CompassEnum.West
                    .OnTop = False

                    'Set inital minimum and maximum limits
                    If DataMinimum < 0 Then
                        .Min = DataMinimum
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If

                    ' The axis top is the larger of the final total and DataMaximum. It is then
                    ' raised to the summary's running sum if that is higher.
                    If RunningSum > DataMaximum Then
                        .Max = RunningSum
                    Else
                        .Max = DataMaximum
                    End If

                    ' Reads the summary stored at the start of this method.
                    If Me.ABCAnalysisSummary.RunningSum > .Max Then
                        .Max = Me.ABCAnalysisSummary.RunningSum
                    End If

                    ' The format follows the final range; for example, Min 0 and Max 2500 give the
                    ' thousands format.
                    .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = TickMarksEnum.Outside
                    .TickMinor = TickMarksEnum.Outside
                    .GridMajor.Visible = False
                    .GridMinor.Visible = False 'set grid minor to false
                End With
            End With


            'set alarm zones
            SetAlarmZones(MyABCAnalysisMeasure)

        End Sub

        ''' <summary>
        ''' Plots each clamped cell value in chart group 0, and their cumulative total as an XY line
        ''' in group 1 on AxisY2. Both use X 0, 1, 2 and so on, and the X labels are the plain
        ''' captions. It exits early in the same cases as PrepareGraphData.
        ''' </summary>
        Public Sub PrepareGraphData2(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            End If
            If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then
                Exit Sub
            End If
            If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then
                Exit Sub
            End If

            mvarABCAnalysisSummary = MyABCAnalysisMeasure.ABCAnalysisSummary

            Dim i As Integer
            Dim r As Integer
            Dim row As Integer
            Dim col As Integer

            row = 0
            col = 0

            row = row + 1
            col = MyABCAnalysisMeasure.ABCAnalysisCells.Count

            Dim mySeries As ChartDataSeries
            mySeries = Me.Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

            Dim XArray(0 To col - 1) As Double
            Dim YArray(0 To col - 1) As Double
            Dim XArray_RunningTotal(0 To col - 1) As Double
            Dim YArray_RunningTotal(0 To col - 1) As Double

            Dim DataMinimum As Double
            Dim DataMaximum As Double
            Dim RunningSum As Double
            ' Running totals are tracked apart from DataMinimum and DataMaximum here, so AxisY
            ' scales to the single values and AxisY2 to the totals.
            Dim RunningMinimum As Double = Double.MaxValue
            Dim RunningMaximum As Double = Double.MinValue

            DataMinimum = Double.MaxValue
            DataMaximum = Double.MinValue
            RunningSum = 0

            For r = 0 To col - 1
                XArray(r) = r
            Next

            For r = 0 To col - 1
                YArray(r) = 0
            Next

            For r = 0 To col - 1
                XArray_RunningTotal(r) = r
            Next

            For r = 0 To col - 1
                YArray_RunningTotal(r) = 0
            Next

            i = 0
            For Each myABCAnalysisCell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                ' Same clamping as PrepareGraphData: below -1.0E+308 becomes 0, above 1.0E+308 is
                ' capped, NaN passes through.
                If myABCAnalysisCell.Value < -1.0E+308 Then
                    YArray(i) = 0
                ElseIf myABCAnalysisCell.Value > 1.0E+308 Then
                    YArray(i) = 1.0E+308
                Else
                    YArray(i) = myABCAnalysisCell.Value
                End If

                DataMinimum = Math.Min(DataMinimum, YArray(i))
                DataMaximum = Math.Max(DataMaximum, YArray(i))

                RunningSum = RunningSum + YArray(i)

                YArray_RunningTotal(i) = RunningSum
                RunningMinimum = Math.Min(RunningMinimum, RunningSum)
                RunningMaximum = Math.Max(RunningMaximum, RunningSum)
                i = i + 1
            Next

            ' Group 0 receives the single values; its chart type and series styles are left as
            ' they already are.
            mySeries.X.CopyDataIn(XArray)
            mySeries.Y.CopyDataIn(YArray)


            If (Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then
                'remove labels forever
                Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            End If

            If (Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then
                'remove labels forever
                Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
            End If

            With Chart2DControl

                With .ChartArea.AxisX
                    'X-Axis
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
                    .ValueLabels.Clear()
                    If MyABCAnalysisMeasure.ABCAnalysisCells.Count > 0 Then

                        i = 0

                        Dim LabelX As ValueLabel

                        For Each myABCAnalysisCell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                            LabelX = .ValueLabels.AddNewLabel()
                            LabelX.NumericValue = i
                            LabelX.Text = myABCAnalysisCell.Caption
                            i = i + 1
                        Next

                        .AnnotationRotation = 0

                    End If

                End With

                With .ChartArea.AxisY
                    'Y-Axis
                    .AnnoMethod = AnnotationMethodEnum.Values
                    .AnnoFormat = FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = False
                    .Origin = 0
                    .Compass = CompassEnum.West
                    .OnTop = False

                    'Set inital minimum and maximum limits
                    If DataMinimum < 0 Then
                        .Min = DataMinimum
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If

                    ' AxisY tops out at the largest single value: values 5, -8, 4 give an axis
                    ' from -8 to 5.
                    .Max = DataMaximum

                    .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = TickMarksEnum.Outside
                    .TickMinor = TickMarksEnum.Outside
                    .GridMajor.Visible = False
                    .GridMinor.Visible = False 'set grid minor to false
                End With

                'set running total to line chart
                With .ChartGroups(1)
                    ' Group 1 is set to an XY line and made visible on every call, so the running
                    ' total shows as a line whatever group 0's type is.
                    .ChartType = Chart2DTypeEnum.XYPlot
                    .Visible = True
                End With

                Dim mySeriesRunningTotal As ChartDataSeries
                ' A new running-total series is added to group 1 on each call, beside any added
                ' before.
                mySeriesRunningTotal = .ChartGroups(1).ChartData.SeriesList.AddNewSeries()

                mySeriesRunningTotal.X.CopyDataIn(XArray_RunningTotal)
                mySeriesRunningTotal.Y.CopyDataIn(YArray_RunningTotal)

                'add a secondary Y axis for the running total
                .ChartArea.AxisY2.Visible = True

                With .ChartArea.AxisY2
                    'Y2-Axis
                    .AnnoMethod = AnnotationMethodEnum.Values
                    .AnnoFormat = FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = False
                    .Origin = 0
                    .Compass = CompassEnum.East
                    .OnTop = False

                    'Set inital minimum and maximum limits
                    ' The running total falls below 0 only where some value is negative, and then
                    ' it may fall below the smallest value.
                    If DataMinimum < 0 Then
                        .Min = Math.Min(DataMinimum, RunningMinimum)
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If

                    ' AxisY2 takes the larger of the highest running sum and the largest single
                    ' value. Unlike PrepareGraphData, the summary's running sum is not considered
                    ' here.
                    If RunningMaximum > DataMaximum Then
                        .Max = RunningMaximum
                    Else
                        .Max = DataMaximum
                    End If

                    .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = TickMarksEnum.Outside
                    .TickMinor = TickMarksEnum.Outside

                End With

            End With

            'set alarm zones
            SetAlarmZones(MyABCAnalysisMeasure)

        End Sub

        ''' <summary>
        ''' Chooses a Y-axis format from the larger magnitude of the range: Max when both ends are
        ''' non-negative, -Min when both are negative, and -Min when Min is negative and larger in
        ''' size than Max. In every other case Max is used. For example, Min -1500000 with Max
        ''' 250000 gives a sample of 1500000 and the millions format.
        ''' </summary>
        Public Function ReturnFormatStringOptimised(ByVal Max As Double, ByVal Min As Double) As String

            Dim MaxValueChoose As Double

            ' Starts as Max; when Min is non-negative but Max is negative, no branch changes it,
            ' so the sample stays negative and the result is "n".
            MaxValueChoose = Max

            If Max >= 0 AndAlso Min >= 0 Then
                'max and min >=0
                'take max for the sample

                MaxValueChoose = Max

            Else

                If Min < 0 AndAlso Max < 0 Then
                    'max and min <0
                    'convert them to positives, and take min for the sample

                    MaxValueChoose = (Min * -1)

                Else

                    If Min < 0 AndAlso Max >= 0 AndAlso ((Min * -1) > Max) Then
                        'min <0 and max >=0
                        'convert min to positive, and take it for the sample


                        MaxValueChoose = (Min * -1)

                    End If
                End If
            End If

            ' Under .NET custom numeric formatting a comma just before the decimal point divides
            ' by 1000 and two commas divide by 1,000,000, so 2500 shows as 2.50 K and 3400000 as
            ' 3.40 M. A sample of 0 or less, or NaN, falls through to the standard "n" format.
            If MaxValueChoose > 0 AndAlso MaxValueChoose < 1000 Then
                Return "#,#0.00"

            ElseIf MaxValueChoose >= 1000 AndAlso MaxValueChoose < 1000000 Then
                Return "#,#0,.00 K"

            ElseIf MaxValueChoose >= 1000000 Then
                Return "#,#0,,.00 M"

            Else
                Return "n"

            End If
        End Function

        ''' <summary>
        ''' Builds a one-row array of running totals indexed from 1, then plots each row as an XY
        ''' line in group 0 at X 1..n. SetAxisXForGraph and SetAxisYForGraph set up the axes, so
        ''' points are labelled by position rather than by cell. It exits early in the same cases as
        ''' the other Prepare methods.
        ''' </summary>
        Public Sub PrepareGraphData1(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            End If
            If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then
                Exit Sub
            End If
            If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then
                Exit Sub
            End If


            mvarABCAnalysisSummary = MyABCAnalysisMeasure.ABCAnalysisSummary

            Dim i As Integer
            Dim r As Integer
            Dim row As Integer
            Dim col As Integer

            row = 0
            col = 0

            row = row + 1
            col = MyABCAnalysisMeasure.ABCAnalysisCells.Count

            ' One row with one column per cell: mvarData(1, i) ends up holding the total of the
            ' first i clamped values.
            PrepareDataArray(row, col)

            Dim Sum As Double
            Sum = 0

            i = 0
            For Each myABCAnalysisCell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells

                ' r stays 1 because there is only one row; i is advanced before the write, so the
                ' columns start at 1.
                r = 1
                i = i + 1

                ' Clamped as in the other Prepare methods, but added straight to the total: with
                ' values 3, 4, 2 the row holds 3, 7, 9.
                If myABCAnalysisCell.Value < -1.0E+308 Then
                    Sum = Sum + 0
                ElseIf myABCAnalysisCell.Value > 1.0E+308 Then
                    Sum = Sum + 1.0E+308
                Else
                    Sum = Sum + myABCAnalysisCell.Value
                End If

                mvarData.SetValue(Sum, r, i)

            Next

            If Data Is Nothing Then
                Exit Sub
            End If

            If Data.Rank <> 2 Then
                Exit Sub  'first array must be two-dimensional array
            End If

            ' Upper bound minus lower bound plus one gives each dimension's length: here one
            ' series and one point per cell.
            mvarDataSeries = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1
            mvarDataPoints = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1

            If (Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then
                'remove labels forever
                Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
            End If

            If (Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then
                'remove labels forever
                Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()
            End If

            ' Group 0 is forced to an XY line before the series are added.
            Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot

            Dim mySeries As ChartDataSeries
            Dim x As Integer
            Dim XArray() As Double
            Dim YArray() As Double


            'Insert your data here 
            For i = 1 To Me.mvarDataSeries

                mySeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                ' Both arrays are resized for each row. X runs from 1, so the points line up with
                ' the 1-based labels placed by SetAxisXForGraph.
                ReDim XArray(0 To Me.mvarDataPoints - 1)
                ReDim YArray(0 To Me.mvarDataPoints - 1)

                For r = 1 To Me.mvarDataPoints
                    XArray(r - 1) = r
                Next
                x = 0
                ' Reads the row across its 1-based columns while x fills the 0-based YArray from
                ' the start.
                For r = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                    YArray(x) = CType(Data.GetValue(i, r), Double)
                    x = x + 1
                Next

                mySeries.X.CopyDataIn(XArray)
                mySeries.Y.CopyDataIn(YArray)

            Next

            'set colors of data series
            If (Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0) Then
                For Each mySeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                    mySeries.LineStyle.Pattern = LinePatternEnum.Solid
                    mySeries.LineStyle.Thickness = 2
                    mySeries.LineStyle.Color = System.Drawing.Color.Red
                    mySeries.SymbolStyle.Color = System.Drawing.Color.Blue
                    mySeries.SymbolStyle.Shape = SymbolShapeEnum.None
                    mySeries.FillStyle.Color1 = System.Drawing.Color.Red
                Next
            End If

            'set axis X for graph
            SetAxisXForGraph()

            SetAxisYForGraph()


            'set alarm zones
            SetAlarmZones(MyABCAnalysisMeasure)

        End Sub

        ''' <summary>
        ''' Puts a value label at every position from 1 to mvarDataPoints but gives text only at a
        ''' step that widens with the point count. The step is every point up to 30, then 10, 50,
        ''' 100, 1000 and 10000 once the count passes 30, 500, 1000, 10000 and 100000. Because the
        ''' counter resets at each step, the text k times step always equals the label's position.
        ''' </summary>
        Private Sub SetAxisXForGraph()

            With Chart2DControl.ChartArea.AxisX
                'X-Axis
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
                .ValueLabels.Clear()
                ' The axis starts at 0, one step before the first label at position 1.
                .Min = 0
                If mvarDataPoints > 100000 Then

                    '
                    'every hundred thousand
                    '

                    Dim MyCounter As Integer = 0
                    Dim MyCounter100000 As Integer = 0
                    Dim MyLabelX As ValueLabel
                    For a As Integer = 0 To mvarDataPoints - 1

                        MyCounter = MyCounter + 1

                        MyLabelX = .ValueLabels.AddNewLabel()
                        MyLabelX.NumericValue = a + 1

                        MyLabelX.Text = (a + 1).ToString

                        ' Above 100000 points: 150000 points get text at 10000, 20000 and so on up
                        ' to 150000, and the rest stay blank.
                        If MyCounter >= 10000 Then

                            MyCounter = 0
                            MyCounter100000 = MyCounter100000 + 1
                            MyLabelX.Text = (MyCounter100000 * 10000).ToString
                        Else
                            MyLabelX.Text = String.Empty
                        End If

                    Next

                ElseIf mvarDataPoints > 10000 Then

                    '
                    'every ten thousand
                    '

                    Dim MyCounter As Integer = 0
                    Dim MyCounter10000 As Integer = 0
                    Dim MyLabelX As ValueLabel
                    For a As Integer = 0 To mvarDataPoints - 1

                        MyCounter = MyCounter + 1

                        MyLabelX = .ValueLabels.AddNewLabel()
                        MyLabelX.NumericValue = a + 1

                        MyLabelX.Text = (a + 1).ToString

                        ' Above 10000 points: 25000 points get text at 1000, 2000 and so on up to
                        ' 25000.
                        If MyCounter >= 1000 Then

                            MyCounter = 0
                            MyCounter10000 = MyCounter10000 + 1
                            MyLabelX.Text = (MyCounter10000 * 1000).ToString
                        Else
                            MyLabelX.Text = String.Empty
                        End If

                    Next

                ElseIf mvarDataPoints > 1000 Then

                    '
                    'every thousand
                    '

                    Dim MyCounter As Integer = 0
                    Dim MyCounter1000 As Integer = 0
                    Dim MyLabelX As ValueLabel
                    For a As Integer = 0 To mvarDataPoints - 1

                        MyCounter = MyCounter + 1

                        MyLabelX = .ValueLabels.AddNewLabel()
                        MyLabelX.NumericValue = a + 1

                        MyLabelX.Text = (a + 1).ToString

                        ' Above 1000 points: 2500 points get text at 100, 200 and so on up to
                        ' 2500.
                        If MyCounter >= 100 Then

                            MyCounter = 0
                            MyCounter1000 = MyCounter1000 + 1
                            MyLabelX.Text = (MyCounter1000 * 100).ToString
                        Else
                            MyLabelX.Text = String.Empty
                        End If

                    Next

                ElseIf mvarDataPoints > 500 Then

                    '
                    'every five hundred
                    '

                    Dim MyCounter As Integer = 0
                    Dim MyCounter500 As Integer = 0
                    Dim MyLabelX As ValueLabel
                    For a As Integer = 0 To mvarDataPoints - 1

                        MyCounter = MyCounter + 1

                        MyLabelX = .ValueLabels.AddNewLabel()
                        MyLabelX.NumericValue = a + 1

                        MyLabelX.Text = (a + 1).ToString

                        ' Above 500 points: 600 points get text at 50, 100 and so on up to 600.
                        If MyCounter >= 50 Then

                            MyCounter = 0
                            MyCounter500 = MyCounter500 + 1
                            MyLabelX.Text = (MyCounter500 * 50).ToString
                        Else
                            MyLabelX.Text = String.Empty
                        End If

                    Next

                ElseIf mvarDataPoints > 30 Then

                    '
                    'every ten
                    '

                    Dim MyCounter As Integer = 0
                    Dim MyCounter10 As Integer = 0
                    Dim MyLabelX As ValueLabel
                    For a As Integer = 0 To mvarDataPoints - 1

                        MyCounter = MyCounter + 1

                        MyLabelX = .ValueLabels.AddNewLabel()
                        MyLabelX.NumericValue = a + 1

                        MyLabelX.Text = (a + 1).ToString

                        ' The counter reaches 10 on the 10th point and then resets to 0. With 35
                        ' points, text appears at positions 10, 20 and 30, reading 10, 20 and 30.
                        If MyCounter >= 10 Then

                            MyCounter = 0
                            MyCounter10 = MyCounter10 + 1
                            MyLabelX.Text = (MyCounter10 * 10).ToString
                        Else
                            MyLabelX.Text = String.Empty
                        End If

                    Next

                Else

                    '
                    'every one
                    '

                    Dim MyLabelX As ValueLabel
                    ' With 30 points or fewer, every position shows its own number.
                    For a As Integer = 0 To mvarDataPoints - 1

                        MyLabelX = .ValueLabels.AddNewLabel()
                        MyLabelX.NumericValue = a + 1

                        MyLabelX.Text = (a + 1).ToString

                    Next

                End If

                .AnnotationRotation = 0

            End With
        End Sub

        ''' <summary>
        ''' Lets the chart scale the Y axis itself with AutoMin and AutoMax on, sets Min to 0 and
        ''' uses the plain "n" format rather than ReturnFormatStringOptimised; PrepareGraphData1
        ''' calls it.
        ''' </summary>
        Private Sub SetAxisYForGraph()

            With Chart2DControl.ChartArea.AxisY
                'Y-Axis
                .AnnoMethod = AnnotationMethodEnum.Values
                .AnnoFormat = FormatEnum.NumericGeneral
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                .AutoMax = True
                .Origin = 0
                .Compass = CompassEnum.West

                .Min = 0

                .AnnoFormatString = "n"
                .Thickness = 1
                .TickMajor = TickMarksEnum.Outside
                .TickMinor = TickMarksEnum.Outside

            End With

        End Sub

        ''' <summary>
        ''' Zones are rebuilt on every draw. Each zone starts where the previous one ends: with
        ''' SegmentValue_A 70, SegmentValue_B 20 and RunningSum 100, A covers 0 to 70, B covers 70 to
        ''' 90 and C covers 90 to 100.
        ''' </summary>
        Private Sub SetAlarmZones(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

            With Chart2DControl

                'clear alarm zones first
                If Not .ChartArea.PlotArea.AlarmZones Is Nothing Then
                    ' The Count check runs only when the collection exists, and clearing it stops
                    ' zones from stacking up across draws.
                    If .ChartArea.PlotArea.AlarmZones.Count > 0 Then
                        .ChartArea.PlotArea.AlarmZones.Clear()
                    End If
                End If

                Dim AlarmZone As AlarmZone

                ' Zone A is always added, from 0 to SegmentValue_A, even when the summary puts no
                ' cells in segment A.
                AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                AlarmZone.Name = "Zone A"
                AlarmZone.Visible = True
                AlarmZone.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                AlarmZone.ForeColor = Color.White
                ' Colours come from the measure, while every extent comes from the summary stored
                ' by the calling Prepare method.
                AlarmZone.BackColor = MyABCAnalysisMeasure.BackColorA
                AlarmZone.LowerExtent = 0
                AlarmZone.UpperExtent = Me.ABCAnalysisSummary.SegmentValue_A

                ' B and C are added only when their segment numbers are above zero. Their extents
                ' still stack on the earlier values, so a skipped B leaves C starting at
                ' SegmentValue_A plus SegmentValue_B.
                If Me.ABCAnalysisSummary.SegmentNumber_B > 0 Then
                    AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                    AlarmZone.Name = "Zone B"
                    AlarmZone.Visible = True
                    AlarmZone.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                    AlarmZone.ForeColor = Color.White
                    AlarmZone.BackColor = MyABCAnalysisMeasure.BackColorB
                    AlarmZone.LowerExtent = Me.ABCAnalysisSummary.SegmentValue_A
                    AlarmZone.UpperExtent = Me.ABCAnalysisSummary.SegmentValue_A + Me.ABCAnalysisSummary.SegmentValue_B

                End If

                If Me.ABCAnalysisSummary.SegmentNumber_C > 0 Then
                    AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                    AlarmZone.Name = "Zone C"
                    AlarmZone.Visible = True
                    AlarmZone.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                    AlarmZone.ForeColor = Color.White
                    AlarmZone.BackColor = MyABCAnalysisMeasure.BackColorC
                    AlarmZone.LowerExtent = Me.ABCAnalysisSummary.SegmentValue_A + Me.ABCAnalysisSummary.SegmentValue_B
                    AlarmZone.UpperExtent = Me.ABCAnalysisSummary.RunningSum

                End If

            End With
        End Sub

    End Class

End Namespace
