' Turns a one- or two-axis query result into chart series for the C1 chart controls.
' PrepareGraphData first clears QueryGraph2DAllMembers. When no cell array is loaded, it checks
' the grid size and hands off to PrepareGraphDataFast. Otherwise it builds one series per numeric
' measure from mvarDataArray, fills each as a 1-based numeric grid, and stores it back with
' UpdateDataArray. When there are two or more series, it then adds a combined chart from
' PrepareGraph2dAll and a pair chart that copies the combined chart's data; errors while building
' these two extra charts are caught and the chart is left out.
Imports GarroTixAdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Style
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryResultGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

#Region "Graphs data..."
    ''' <summary>
    ''' Builds the graph series for the current result, reading cells from mvarDataArray when it is
    ''' loaded and from the grid path otherwise; the result lands in QueryGraph2DAllMembers, which
    ''' the chart code reads afterwards.
    ''' </summary>
    Friend Overloads Sub PrepareGraphData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal GraphType As C1.Win.C1Chart.Chart2DTypeEnum, ByVal Groups As C1.Win.C1Chart.ChartGroups)
        ' ****************************************************************************************
        ' this method is prepare data for Graphs (All measures is all graphs... one in one)
        If Not QueryGraph2DAllMembers Is Nothing Then QueryGraph2DAllMembers.Clear()
        ' The list is cleared before this test, so a result with zero or three or more axes leaves
        ' no graph members at all.
        If Not (CellSet.Axes.Count = 1 Or CellSet.Axes.Count = 2) Then Exit Sub
        ' With no cell array, only the grid dimensions are used here and the series are built by
        ' PrepareGraphDataFast.
        If mvarDataArray Is Nothing Then
            Dim isWeHaveMeasureTooMuch As Boolean = False
            ' Checks the grid size per measure against a 200 by 200 limit and a 5000 point total;
            ' for example 100 rows and 600 columns with 3 measures gives 600/3 = 200 columns, but
            ' 200 * 100 = 20000 points, which is over 5000, so IfStacked becomes True. CInt rounds
            ' half to even, so 7/2 gives 4. A measure count of zero makes the quotient infinite
            ' and CInt throws OverflowException.
            Select Case MeasuresAxisPosition
                Case AxisOrientationEnum.COLUMNS
                    If (MyGridControl.Rows.Count <= 200 AndAlso CInt(MyGridControl.Cols.Count / QueryMeasures.Count) <= 200) _
                        AndAlso CInt(MyGridControl.Cols.Count / QueryMeasures.Count) * MyGridControl.Rows.Count <= 5000 Then
                        isWeHaveMeasureTooMuch = 0
                    Else
                        isWeHaveMeasureTooMuch = 1
                    End If
                    If isWeHaveMeasureTooMuch Then
                        IfStacked = True
                    End If
                ' Mirrors the columns test with the measures laid along the rows, so the grid's
                ' row count is the one divided by the measure count.
                Case AxisOrientationEnum.ROWS
                    If (CInt(MyGridControl.Rows.Count / QueryMeasures.Count) <= 200 AndAlso MyGridControl.Cols.Count <= 200) _
                        AndAlso CInt(MyGridControl.Rows.Count / QueryMeasures.Count) * MyGridControl.Cols.Count <= 5000 Then
                        isWeHaveMeasureTooMuch = 0
                    Else
                        isWeHaveMeasureTooMuch = 1
                    End If
                    If isWeHaveMeasureTooMuch Then
                        IfStacked = True
                    End If
            End Select
            isWeHaveMeasureTooMuch = False
            If isWeHaveMeasureTooMuch Then
                PrepareGraphDataFastBig(MyGridControl)
            Else
                ' Both branches pass the same grid to PrepareGraphDataFast, so IfStacked does not
                ' change which routine runs here, only the state left behind.
                If IfStacked Then
                    PrepareGraphDataFast(MyGridControl)
                Else
                    PrepareGraphDataFast(MyGridControl)
                End If
            End If
        Else
            ' Same size test as the grid path, but here it sets no IfStacked value.
            Dim isWeHaveMeasureTooMuch As Boolean = False
            Select Case MeasuresAxisPosition
                Case AxisOrientationEnum.COLUMNS
                    If (MyGridControl.Rows.Count <= 200 AndAlso CInt(MyGridControl.Cols.Count / QueryMeasures.Count) <= 200) _
                        AndAlso CInt(MyGridControl.Cols.Count / QueryMeasures.Count) * MyGridControl.Rows.Count <= 5000 Then
                        isWeHaveMeasureTooMuch = 0
                    Else
                        isWeHaveMeasureTooMuch = 1
                    End If
                Case AxisOrientationEnum.ROWS
                    If (CInt(MyGridControl.Rows.Count / QueryMeasures.Count) <= 200 AndAlso MyGridControl.Cols.Count <= 200) _
                        AndAlso CInt(MyGridControl.Rows.Count / QueryMeasures.Count) * MyGridControl.Cols.Count <= 5000 Then
                        isWeHaveMeasureTooMuch = 0
                    Else
                        isWeHaveMeasureTooMuch = 1
                    End If
            End Select
            isWeHaveMeasureTooMuch = False
            If isWeHaveMeasureTooMuch Then
                PrepareGraphDataBig(MyGridControl)

            Else
                ' Makes one series per numeric measure, named by its caption, which the fill loops
                ' below match against each cell's CellMeasureCaption. Each series also carries the
                ' format strings and the trend, forecast, average, max and min settings of this
                ' result.
                If Not QueryMeasures Is Nothing AndAlso QueryMeasures.Count > 0 Then
                    For Each QueryMeasureItem As QueryMeasure In QueryMeasures
                        If QueryMeasureItem.IsNumeric Then
                            Dim measureName As String = QueryMeasureItem.MeasureCaption
                            Dim anewQueryGraph2DMember As New QueryGraph2DAllMember(measureName)
                            anewQueryGraph2DMember.QueryMeasuresInMDX = QueryMeasures
                            anewQueryGraph2DMember.MeasureFormat = QueryMeasureItem.FormatStringOriginal
                            anewQueryGraph2DMember.MeasureFormatToUse = QueryMeasureItem.FormatStringToUse
                            anewQueryGraph2DMember.DoWeHaveTrends = DoWeHaveTrends
                            anewQueryGraph2DMember.ForecastPeriod = ForecastPeriods
                            anewQueryGraph2DMember.ForecastType = ForecastType
                            anewQueryGraph2DMember.DoWeHaveAverage = DoWeHaveAverage
                            anewQueryGraph2DMember.DoWeHaveMax = DoWeHaveMax
                            anewQueryGraph2DMember.DoWeHaveMin = DoWeHaveMin
                            QueryGraph2DAllMembers.Add(anewQueryGraph2DMember, True)
                        End If
                    Next
                End If
                If QueryGraph2DAllMembers Is Nothing Then Exit Sub
                If Not QueryGraph2DAllMembers.Count > 0 Then Exit Sub
                ' The fixed row and column counts pick which slice of the cell array is scanned to
                ' count how many cells belong to each measure.
                Dim MyGridFixedRowsCount As Integer = mvarFixedRowCount
                Dim MyGridFixedColsCount As Integer = mvarFixedColumnCount
                Select Case Me.MeasuresAxisPosition

                    Case AxisOrientationEnum.COLUMNS
                        ' With measures on the columns, each index of the array's first dimension
                        ' becomes one series column. The cells matching this measure along the
                        ' second dimension fill rows 1, 2, 3 and so on, counted in the
                        ' first-dimension slot at the fixed-row index.
                        For Each memberItem As QueryGraph2DAllMember In QueryGraph2DAllMembers
                            Dim MyMeasureRows As Integer = 0
                            For i As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                Dim qtCell As QueryTableCell = CType(mvarDataArray.GetValue(MyGridFixedRowsCount, i), QueryTableCell)
                                If qtCell.CellMeasureCaption = memberItem.GraphName Then MyMeasureRows += 1
                            Next
                            ' The series gets one column per first-dimension index, so columns are
                            ' reserved even for slots that hold no cell of this measure.
                            Dim MyMeasureCols As Integer = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1
                            memberItem.PrepareDataArray(MyMeasureCols, MyMeasureRows)
                            Dim numbers As Array = memberItem.Data
                            Dim MyCol As Integer = 0
                            Dim MyRow As Integer = 0
                            For i As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                                ' MyCol advances for every first-dimension index, so the data
                                ' columns start at 1 and stay in step with the array; with three
                                ' slots and two matching cells each, values land at (1,1), (1,2),
                                ' (2,1) and so on.
                                MyCol += 1
                                MyRow = 0
                                For row As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                    Dim qtCell As QueryTableCell = CType(mvarDataArray.GetValue(i, row), QueryTableCell)
                                    If qtCell.CellMeasureCaption = memberItem.GraphName AndAlso Not QueryMeasures(qtCell.CellMeasure) Is Nothing AndAlso QueryMeasures(qtCell.CellMeasure).IsNumeric Then
                                        MyRow += 1
                                        ' Every matching cell is zeroed first, so a cell that is
                                        ' not numeric, or whose value is at or beyond plus or
                                        ' minus 1.0E+308, is charted as 0.
                                        numbers.SetValue(0, MyCol, MyRow)
                                        If qtCell.IsNumericCell Then
                                            If CDbl(qtCell.ValueOriginal) <= -1.0E+308 Then
                                                numbers.SetValue(0, MyCol, MyRow)
                                            ElseIf CDbl(qtCell.ValueOriginal) >= 1.0E+308 Then
                                                numbers.SetValue(0, MyCol, MyRow)
                                            Else
                                                numbers.SetValue(CDbl(qtCell.ValueOriginal), MyCol, MyRow)
                                            End If
                                        End If
                                        ' Labels are collected from each matching cell's members;
                                        ' this branch passes 0 and the rows branch passes 1.
                                        memberItem.PrepareGraphLabels(qtCell.CellMembers, 0, "")
                                    End If
                                Next
                            Next
                            ' numbers is the series' own Data array, filled in place and then
                            ' handed back to the series here.
                            memberItem.UpdateDataArray(numbers)


                        Next

                    Case AxisOrientationEnum.ROWS
                        ' With measures on the rows, each array cell is laid out the same way with
                        ' the roles swapped: the count along the first dimension is taken at the
                        ' fixed-column index and becomes the series row dimension.
                        For Each memberItem As QueryGraph2DAllMember In QueryGraph2DAllMembers
                            Dim MyMeasureRows As Integer = 0
                            For i As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                                Dim qtCell As QueryTableCell = CType(mvarDataArray.GetValue(i, MyGridFixedColsCount), QueryTableCell)
                                If qtCell.CellMeasureCaption = memberItem.GraphName Then MyMeasureRows += 1
                            Next
                            Dim MyMeasureCols As Integer = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1
                            memberItem.PrepareDataArray(MyMeasureRows, MyMeasureCols)
                            Dim numbers As Array = memberItem.Data
                            Dim MyCol As Integer = 0
                            Dim MyRow As Integer = 0
                            For i As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                                MyRow = 0
                                ' Unlike the columns branch, MyCol advances only for
                                ' first-dimension slots that contain at least one matching cell.
                                ' Slots without this measure are skipped, so the filled columns
                                ' stay contiguous from 1.
                                Dim incremented As Boolean = False
                                For col As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                    Dim qtCell As QueryTableCell = CType(mvarDataArray.GetValue(i, col), QueryTableCell)
                                    If qtCell.CellMeasureCaption = memberItem.GraphName AndAlso Not QueryMeasures(qtCell.CellMeasure) Is Nothing AndAlso QueryMeasures(qtCell.CellMeasure).IsNumeric Then
                                        If Not incremented Then
                                            incremented = True
                                            MyCol += 1
                                        End If
                                        ' MyRow restarts at 1 for each slot, so each data column
                                        ' holds that slot's matching cells in second-dimension
                                        ' order.
                                        MyRow += 1
                                        numbers.SetValue(0, MyCol, MyRow)
                                        If qtCell.IsNumericCell Then
                                            If CDbl(qtCell.ValueOriginal) <= -1.0E+308 Then
                                                numbers.SetValue(0, MyCol, MyRow)
                                            ElseIf CDbl(qtCell.ValueOriginal) >= 1.0E+308 Then
                                                numbers.SetValue(0, MyCol, MyRow)
                                            Else
                                                numbers.SetValue(CDbl(qtCell.ValueOriginal), MyCol, MyRow)
                                            End If
                                        End If
                                        memberItem.PrepareGraphLabels(qtCell.CellMembers, 1, "")

                                    End If
                                Next
                            Next
                            memberItem.UpdateDataArray(numbers)
                        Next
                End Select
                Try
                    ' A combined chart only makes sense with at least two per-measure series. It
                    ' is added only if PrepareGraph2dAll leaves fullChartMember set, and it is
                    ' flagged IsAllMeasure so the pair chart below can find it.
                    If QueryGraph2DAllMembers.Count > 1 Then
                        Dim fullChartMember As QueryGraph2DAllMember = Nothing
                        Me.PrepareGraph2dAll(MyGridControl, fullChartMember)
                        If Not fullChartMember Is Nothing Then
                            fullChartMember.QueryMeasuresInMDX = QueryMeasures
                            fullChartMember.IsAllMeasure = True
                            QueryGraph2DAllMembers.Add(fullChartMember, True)
                        End If
                    End If
                Catch ex2 As System.Exception

                End Try

                Try
                    If QueryGraph2DAllMembers.Count > 0 Then
                        ' do only if pair can be
                        Dim chartMember2 As QueryGraph2DAllMember
                        Dim localcount As Integer
                        Dim measureIsPairable As Boolean = False

                        ' check if two or more numeric
                        localcount = 0
                        ' Failed measures are not counted, so a pair chart needs two numeric
                        ' measures that both succeeded.
                        For Each qm As QueryMeasure In QueryMeasures
                            If qm.IsNumeric AndAlso Not qm.IsFailedMeasure Then
                                localcount += 1
                            End If
                        Next

                        If localcount < 2 Then
                            Exit Sub
                        End If

                        ' The pair is always the first two usable measures in QueryMeasures order;
                        ' for measures A, B and C it is named "P - A,B".
                        Dim NumerciqueryMeasures As New QueryMeasures
                        Dim fullAllMemberChart As QueryGraph2DAllMember = Nothing
                        If QueryMeasures.Count > 1 Then
                            For Each qm As QueryMeasure In QueryMeasures
                                If Not qm.IsFailedMeasure AndAlso qm.IsNumeric Then
                                    NumerciqueryMeasures.Add(qm)
                                End If
                            Next

                        Else
                            Exit Sub
                        End If
                        fullAllMemberChart = New QueryGraph2DAllMember("P - " & NumerciqueryMeasures(0).MeasureCaption & "," & NumerciqueryMeasures(1).MeasureCaption)
                        Try
                            ' Style, labels, groups, data and the trend and forecast settings are
                            ' copied from the first series marked IsAllMeasure. If none exists,
                            ' the pair chart keeps only its name and the measure details set
                            ' below.
                            For Each chartMember2 In QueryGraph2DAllMembers
                                If chartMember2.IsAllMeasure Then

                                    fullAllMemberChart.IQueryGraph2DStyle = chartMember2.IQueryGraph2DStyle
                                    For i As Integer = 0 To chartMember2.LegendLabels.Count - 1
                                        fullAllMemberChart.LegendLabels.Add(chartMember2.LegendLabels(i))
                                    Next
                                    For i As Integer = 0 To chartMember2.DataLabels.Count - 1
                                        fullAllMemberChart.DataLabels.Add(chartMember2.DataLabels(i))
                                    Next
                                    For i As Integer = 0 To chartMember2.Groups.Count - 1
                                        fullAllMemberChart.Groups.Add(chartMember2.Groups(i))
                                    Next
                                    For i As Integer = 0 To chartMember2.GroupSetters.Count - 1
                                        fullAllMemberChart.GroupSetters.Add(chartMember2.GroupSetters(i))
                                    Next
                                    fullAllMemberChart.UpdateDataArray(chartMember2.Data)
                                    fullAllMemberChart.DoWeHaveAverage = chartMember2.DoWeHaveAverage
                                    fullAllMemberChart.DoWeHaveMax = chartMember2.DoWeHaveMax
                                    fullAllMemberChart.DoWeHaveMin = chartMember2.DoWeHaveMin
                                    fullAllMemberChart.DoWeHaveTrends = chartMember2.DoWeHaveTrends
                                    fullAllMemberChart.ForecastPeriod = chartMember2.ForecastPeriod
                                    fullAllMemberChart.ForecastType = chartMember2.ForecastType
                                    For i As Integer = 0 To chartMember2.LegendLabels.Count - 1
                                        fullAllMemberChart.LegendLabels.Add(chartMember2.LegendLabels(i))
                                    Next
                                    ' In each of the three branches QueryMeasuresInMDX ends up
                                    ' holding every measure of this result, in the same order.
                                    If fullAllMemberChart.QueryMeasuresInMDX Is Nothing Then
                                        fullAllMemberChart.QueryMeasuresInMDX = New QueryMeasures
                                        For Each qm As QueryMeasure In QueryMeasures
                                            fullAllMemberChart.QueryMeasuresInMDX.Add(qm)
                                        Next
                                    Else
                                        If fullAllMemberChart.QueryMeasuresInMDX.Count < 1 Then
                                            For Each qm As QueryMeasure In QueryMeasures
                                                fullAllMemberChart.QueryMeasuresInMDX.Add(qm)
                                            Next
                                        Else
                                            fullAllMemberChart.QueryMeasuresInMDX.Clear()
                                            For Each qm As QueryMeasure In QueryMeasures
                                                fullAllMemberChart.QueryMeasuresInMDX.Add(qm)
                                            Next
                                        End If
                                    End If


                                    Exit For
                                End If
                            Next

                            fullAllMemberChart.IsAllMeasure = False
                            fullAllMemberChart.IsPairMeasure = True
                            fullAllMemberChart.Measure1Format = NumerciqueryMeasures(0).FormatStringOriginal
                            fullAllMemberChart.Measure2Format = NumerciqueryMeasures(1).FormatStringOriginal
                            fullAllMemberChart.Measure1UniqueName = NumerciqueryMeasures(0).MeasureName
                            fullAllMemberChart.Measure2UniqueName = NumerciqueryMeasures(1).MeasureName
                            ' The two captions are joined with a four-bar separator into
                            ' PairMeasureNames.
                            fullAllMemberChart.PairMeasureNames = NumerciqueryMeasures(0).MeasureCaption & "||||" & NumerciqueryMeasures(1).MeasureCaption

                            Dim pairIndex As Integer = -1
                            Dim pair2Index As Integer = -1
                            Dim pairUc As Integer = 0
                            ' The pair's positions are looked up by MeasureName in the full
                            ' measure list, which can include failed or non-numeric measures, so
                            ' they may differ from their positions in the numeric list.
                            For i As Integer = 0 To Me.QueryMeasures.Count - 1
                                If NumerciqueryMeasures(0).MeasureName = Me.QueryMeasures(i).MeasureName Then
                                    pairIndex = i
                                    Exit For
                                End If
                            Next
                            For i As Integer = 0 To Me.QueryMeasures.Count - 1
                                If NumerciqueryMeasures(1).MeasureName = Me.QueryMeasures(i).MeasureName Then
                                    pair2Index = i
                                    Exit For
                                End If
                            Next

                            fullAllMemberChart.Measure1index = pairIndex
                            fullAllMemberChart.Measure2index = pair2Index

                            ' If either measure cannot be found, the method ends without adding
                            ' the pair chart.
                            If pairIndex = -1 Or pair2Index = -1 Then Exit Sub
                            ' look if we alredy have this chart?  =)
                            For Each existedPairMember As QueryGraph2DAllMember In Me.QueryGraph2DAllMembers
                                If existedPairMember.IsPairMeasure Then
                                    Me.QueryGraph2DAllMembers.Remove(existedPairMember)
                                    Exit For
                                End If
                            Next
                            ' The new pair chart is added last, after the per-measure series and
                            ' the combined chart.
                            Me.QueryGraph2DAllMembers.Add(fullAllMemberChart, True)
                        Catch ex As System.Exception
                        End Try
                    End If
                Catch ex3 As System.Exception
                End Try
            End If
        End If
        ' ****************************************************************************************
    End Sub
#End Region

End Class
End Namespace
