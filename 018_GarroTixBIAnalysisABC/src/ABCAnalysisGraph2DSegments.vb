' Turns a one-dimensional array of table cells into a cumulative line chart on a C1Chart control
' and shades it with A, B and C bands. PrepareGraphData is the entry point. It stores the summary
' and builds a 1 x N Double array of running totals with 1-based indexes. It then replaces the
' chart's series with one XY series and calls the X axis, Y axis and band setup in that order. The
' data array, the series and point counts and the summary live in fields, so the helper methods
' read what PrepareGraphData left there and must run after it.
Imports Microsoft.VisualBasic

Imports C1.Win.C1Chart

Public Class ABCAnalysisGraph2DSegments

    ''' <summary>
    ''' This is the caller's chart. Each run replaces its first chart group's series, its axis
    ''' labels and its alarm zones.
    ''' </summary>
    Private mvarChartControl As C1Chart
    ''' <summary>
    ''' PrepareDataArray builds this as a two-dimensional Double array whose dimensions both start
    ''' at 1; it is exposed read-only through Data.
    ''' </summary>
    Private mvarData As Array
    ''' <summary>
    ''' This series count and the point count below are taken from the bounds of mvarData in
    ''' PrepareGraphData; with the 1 x N array built there they are 1 and N.
    ''' </summary>
    Private mvarDataSeries As Integer
    Private mvarDataPoints As Integer
    ''' <summary>
    ''' This holds the summary passed to PrepareGraphData; SetAlarmZones reads its segment values,
    ''' segment counts and RunningSum.
    ''' </summary>
    Private mvarABCAnalysisSummary As ABCAnalysisSummary

    Public Sub New(ByRef MyChartControl As C1Chart)
        mvarChartControl = MyChartControl
        mvarDataSeries = 0
        mvarDataPoints = 0
    End Sub

    Public ReadOnly Property Chart2DControl() As C1Chart
        Get
            Return mvarChartControl
        End Get
    End Property

    Public ReadOnly Property Data() As Array
        Get
            Return mvarData
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
        Get
            Return mvarABCAnalysisSummary
        End Get
    End Property

    ''' <summary>
    ''' Replaces mvarData with a new Double array of MyRows x MyColumns whose indexes start at 1 in
    ''' both dimensions, so a 1 x 3 array runs from (1,1) to (1,3) and starts filled with 0.
    ''' </summary>
    Private Sub PrepareDataArray(ByVal MyRows As Integer, ByVal MyColumns As Integer)

        If Not (mvarData Is Nothing) Then
            mvarData = Nothing
        End If

        Dim iDimensionLengths() As Integer = {MyRows, MyColumns}
        Dim iDimensionBounds() As Integer = {1, 1}
        mvarData = Array.CreateInstance(GetType(Double), iDimensionLengths, iDimensionBounds)
    End Sub

    ''' <summary>
    ''' When the array is Nothing or empty this does nothing, and the chart and the stored summary
    ''' stay as they were. Elements are read with a single index over dimension 0, so MyDataArray is
    ''' expected to be one-dimensional, holding ABCAnalysisTableCell items or Nothing.
    ''' </summary>
    Public Sub PrepareGraphData(ByRef MyDataArray As Array, ByRef MyABCAnalysisSummary As ABCAnalysisSummary)

        If (MyDataArray Is Nothing) Then Exit Sub

        If (MyDataArray.Length <= 0) Then Exit Sub

        ' The summary is stored before any chart work because SetAlarmZones, called at the end,
        ' reads it through the property.
        mvarABCAnalysisSummary = MyABCAnalysisSummary

        'Prepare data in distinct data series of 1 and same data point numbers
        Dim c1, cl1, rw1 As Integer
        Dim colItemValue As Double
        Dim rowIndex As Integer = 0
        Dim colIndex As Integer = 0

        rowIndex += 1
        ' This is the element count of dimension 0, one chart point per element; bounds 0 to 4
        ' give 5 columns.
        colIndex = MyDataArray.GetUpperBound(0) - MyDataArray.GetLowerBound(0) + 1

        PrepareDataArray(rowIndex, colIndex)

        ' colItemValue is never reset inside the loop, so each column gets the running total of
        ' every cell so far: values 5, 3 and 2 store 5, 8 and 10.
        colItemValue = 0

        For c1 = MyDataArray.GetLowerBound(0) To MyDataArray.GetUpperBound(0)

            rw1 = 1
            ' cl1 starts at its default of 0, so the first pass writes column 1, which matches the
            ' lower bound of 1 set in PrepareDataArray.
            cl1 += 1

            Dim oItemCell As ABCAnalysisTableCell = CType(MyDataArray.GetValue(c1), ABCAnalysisTableCell)

            If Not (oItemCell Is Nothing) Then

                ' Values below -1E+308 add nothing, and values above 1E+308 are capped at 1E+308
                ' before they are added. A missing cell also adds 0, so its column repeats the
                ' previous total.
                If oItemCell.Value < -1.0E+308 Then
                    colItemValue += 0
                ElseIf oItemCell.Value > 1.0E+308 Then
                    colItemValue += 1.0E+308
                Else
                    colItemValue += oItemCell.Value 'Column A
                End If

            Else
                colItemValue += 0
            End If

            ' The row is fixed at 1, so every total goes into the single row, while column cl1
            ' runs from 1 to N in step with c1.
            mvarData.SetValue(colItemValue, rw1, cl1)

        Next

        ' ................................................................................
        ' Load Graph
        ' ................................................................................

        If (Data Is Nothing) Then Exit Sub
        If (Data.Rank <> 2) Then Exit Sub

        ' With the 1 x N array this gives one series of N points.
        mvarDataSeries = Data.GetUpperBound(0) - Data.GetLowerBound(0) + 1
        mvarDataPoints = Data.GetUpperBound(1) - Data.GetLowerBound(1) + 1

        ' Labels left from a previous call are removed here; SetAxisXForGraph then rebuilds the X
        ' labels.
        If (Chart2DControl.ChartArea.AxisX.ValueLabels.Count > 0) Then Chart2DControl.ChartArea.AxisX.ValueLabels.Clear()
        If (Chart2DControl.ChartArea.AxisY.ValueLabels.Count > 0) Then Chart2DControl.ChartArea.AxisY.ValueLabels.Clear()

        ' An XY plot places each point by its explicit X value, and SetAxisXForGraph labels those
        ' same values.
        Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot
        Chart2DControl.ChartGroups(0).ChartData.SeriesList.Clear()

        For c1 = 1 To mvarDataSeries

            Dim rwDataSeries As ChartDataSeries
            Dim rw As Integer
            Dim pntCurrently As Integer
            Dim dblX() As Double
            Dim dblY() As Double

            ' Earlier series are removed before this loop, so each call draws only the new
            ' series. The styling loop below restyles every series in the group.
            rwDataSeries = Chart2DControl.ChartGroups(0).ChartData.SeriesList.AddNewSeries

            ReDim dblX(mvarDataPoints - 1)
            ReDim dblY(mvarDataPoints - 1)

            ' X values run from 1 to N, so item k sits at X = k, the same NumericValue its axis
            ' label gets in SetAxisXForGraph.
            For rw = 1 To mvarDataPoints
                dblX(rw - 1) = rw
            Next

            pntCurrently = 0
            ' Row c1 of mvarData is copied in column order into a zero-based array for the chart,
            ' so column 1 becomes dblY(0).
            For rw = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                dblY(pntCurrently) = Data.GetValue(c1, rw)
                pntCurrently += 1
            Next

            ' The series takes both arrays through CopyDataIn; each has exactly mvarDataPoints
            ' entries.
            rwDataSeries.X.CopyDataIn(dblX)
            rwDataSeries.Y.CopyDataIn(dblY)

        Next

        If Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then

            ' Each series in the group gets a solid red line of thickness 2 and no point symbols.
            For Each rwDataSeries As ChartDataSeries In Chart2DControl.ChartGroups(0).ChartData.SeriesList
                With rwDataSeries

                    .LineStyle.Pattern = LinePatternEnum.Solid
                    .LineStyle.Thickness = 2
                    .LineStyle.Color = Color.Red
                    .SymbolStyle.Color = Color.Blue
                    .SymbolStyle.Shape = SymbolShapeEnum.None
                    .FillStyle.Color1 = Color.Red

                End With
            Next

        End If

        ' The axis setup follows the series load because the X labels depend on mvarDataPoints.
        ' SetAlarmZones comes last and needs the summary stored above.
        SetAxisXForGraph()
        SetAxisYForGraph()
        SetAlarmZones()

    End Sub

    ''' <summary>
    ''' Rebuilds the X axis labels with one ValueLabel per point at X = 1 to N. As the count grows,
    ''' only every k-th label keeps its text. More than 100000 points label every 10000th, more than
    ''' 10000 every 1000th, more than 1000 every 100th, more than 500 every 50th and more than 30
    ''' every 10th; otherwise every point is labelled. Example: 1200 points use step 100, so only
    ''' the labels at X = 100, 200 and so on up to 1200 carry text.
    ''' </summary>
    Private Sub SetAxisXForGraph()

        With Chart2DControl.ChartArea.AxisX

            ' In ValueLabels mode the axis shows only the labels added below, not generated
            ' numbers.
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
            .Min = 0

            If mvarDataPoints > 100000 Then

                Dim pointIndex, pointsSinceLabel, labelCount As Integer
                pointsSinceLabel = 0
                labelCount = 0

                ' Every point still gets a label object, but its text is blanked unless the
                ' counter reaches the step. At that point, labelCount times the step equals the
                ' point's X value.
                For pointIndex = 0 To mvarDataPoints - 1

                    pointsSinceLabel += 1
                    Dim tickLabel As ValueLabel = .ValueLabels.AddNewLabel
                    tickLabel.NumericValue = pointIndex + 1
                    tickLabel.Text = (pointIndex + 1).ToString

                    ' pointsSinceLabel counts up to the step and then restarts at 0. Example with
                    ' step 10: the labels at X = 10, 20, 30 read 10, 20, 30.
                    If pointsSinceLabel >= 10000 Then
                        pointsSinceLabel = 0
                        labelCount += 1
                        tickLabel.Text = (labelCount * 10000).ToString
                    Else
                        tickLabel.Text = String.Empty
                    End If

                Next

            ElseIf mvarDataPoints > 10000 Then

                Dim pointIndex, pointsSinceLabel, labelCount As Integer
                pointsSinceLabel = 0
                labelCount = 0

                For pointIndex = 0 To mvarDataPoints - 1

                    pointsSinceLabel += 1
                    Dim tickLabel As ValueLabel = .ValueLabels.AddNewLabel
                    tickLabel.NumericValue = pointIndex + 1
                    tickLabel.Text = (pointIndex + 1).ToString

                    If pointsSinceLabel >= 1000 Then
                        pointsSinceLabel = 0
                        labelCount += 1
                        tickLabel.Text = (labelCount * 1000).ToString
                    Else
                        tickLabel.Text = String.Empty
                    End If

                Next

            ElseIf mvarDataPoints > 1000 Then

                Dim pointIndex, pointsSinceLabel, labelCount As Integer
                pointsSinceLabel = 0
                labelCount = 0

                For pointIndex = 0 To mvarDataPoints - 1

                    pointsSinceLabel += 1
                    Dim tickLabel As ValueLabel = .ValueLabels.AddNewLabel
                    tickLabel.NumericValue = pointIndex + 1
                    tickLabel.Text = (pointIndex + 1).ToString

                    If pointsSinceLabel >= 100 Then
                        pointsSinceLabel = 0
                        labelCount += 1
                        tickLabel.Text = (labelCount * 100).ToString
                    Else
                        tickLabel.Text = String.Empty
                    End If

                Next

            ElseIf mvarDataPoints > 500 Then

                Dim pointIndex, pointsSinceLabel, labelCount As Integer
                pointsSinceLabel = 0
                labelCount = 0

                For pointIndex = 0 To mvarDataPoints - 1

                    pointsSinceLabel += 1
                    Dim tickLabel As ValueLabel = .ValueLabels.AddNewLabel
                    tickLabel.NumericValue = pointIndex + 1
                    tickLabel.Text = (pointIndex + 1).ToString

                    If pointsSinceLabel >= 50 Then
                        pointsSinceLabel = 0
                        labelCount += 1
                        tickLabel.Text = (labelCount * 50).ToString
                    Else
                        tickLabel.Text = String.Empty
                    End If

                Next

            ElseIf mvarDataPoints > 30 Then

                Dim pointIndex, pointsSinceLabel, labelCount As Integer
                pointsSinceLabel = 0
                labelCount = 0

                For pointIndex = 0 To mvarDataPoints - 1

                    pointsSinceLabel += 1
                    Dim tickLabel As ValueLabel = .ValueLabels.AddNewLabel
                    tickLabel.NumericValue = pointIndex + 1
                    tickLabel.Text = (pointIndex + 1).ToString

                    If pointsSinceLabel >= 10 Then
                        pointsSinceLabel = 0
                        labelCount += 1
                        tickLabel.Text = (labelCount * 10).ToString
                    Else
                        tickLabel.Text = String.Empty
                    End If

                Next
            Else
                ' With 30 points or fewer, each point is labelled with its own X value.
                Dim pointIndex As Integer

                For pointIndex = 0 To mvarDataPoints - 1
                    Dim tickLabel As ValueLabel = .ValueLabels.AddNewLabel
                    tickLabel.NumericValue = pointIndex + 1
                    tickLabel.Text = (pointIndex + 1).ToString
                Next
            End If

            .AnnotationRotation = 0

        End With

    End Sub

    ''' <summary>
    ''' Sets up the Y axis to show generated numbers in the "n" format, which groups digits. The
    ''' axis sits on the east side of the plot and starts at 0.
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
            .Origin = 0
            .Compass = CompassEnum.East
            .Min = 0
            .AnnoFormatString = "n"
            .Thickness = 1
            .TickMajor = TickMarksEnum.Outside
            .TickMinor = TickMarksEnum.Outside

        End With

    End Sub

    ''' <summary>
    ''' Zone A is always added; B and C only when their segment counts are above 0. Each zone
    ''' starts where the previous one ends and the upper extents are cumulative, so the zones
    ''' do not overlap. Example: A = 700, B = 200, RunningSum = 1000 give extents 700, 900 and
    ''' 1000.
    ''' </summary>
    Private Sub SetAlarmZones()

        Dim oAlarmZone As AlarmZone

        With Chart2DControl

            ' Zones from a previous call are cleared first, so repeated calls do not stack bands.
            If Not (.ChartArea.PlotArea.AlarmZones Is Nothing) Then
                If .ChartArea.PlotArea.AlarmZones.Count > 0 Then
                    .ChartArea.PlotArea.AlarmZones.Clear()
                End If
            End If

            oAlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone
            oAlarmZone.Name = "Zone A"
            oAlarmZone.Visible = True
            oAlarmZone.PatternStyle = Drawing2D.HatchStyle.Percent25
            oAlarmZone.ForeColor = Color.White
            oAlarmZone.BackColor = Color.LightBlue
            oAlarmZone.LowerExtent = 0
            oAlarmZone.UpperExtent = ABCAnalysisSummary.SegmentValue_A

            If (ABCAnalysisSummary.SegmentNumber_B > 0) Then

                oAlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone
                oAlarmZone.Name = "Zone B"
                oAlarmZone.Visible = True
                oAlarmZone.PatternStyle = Drawing2D.HatchStyle.Percent25
                oAlarmZone.ForeColor = Color.White
                oAlarmZone.BackColor = Color.Moccasin
                oAlarmZone.LowerExtent = ABCAnalysisSummary.SegmentValue_A
                oAlarmZone.UpperExtent = ABCAnalysisSummary.SegmentValue_A + ABCAnalysisSummary.SegmentValue_B
            End If

            If ABCAnalysisSummary.SegmentNumber_C > 0 Then

                oAlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone
                oAlarmZone.Name = "Zone C"
                oAlarmZone.Visible = True
                oAlarmZone.PatternStyle = Drawing2D.HatchStyle.Percent25
                oAlarmZone.ForeColor = Color.White
                oAlarmZone.BackColor = Color.LightGray
                oAlarmZone.LowerExtent = ABCAnalysisSummary.SegmentValue_A + ABCAnalysisSummary.SegmentValue_B
                ' Zone C ends at RunningSum, not at the sum of the three segment values.
                oAlarmZone.UpperExtent = ABCAnalysisSummary.RunningSum
            End If
        End With
    End Sub

End Class
