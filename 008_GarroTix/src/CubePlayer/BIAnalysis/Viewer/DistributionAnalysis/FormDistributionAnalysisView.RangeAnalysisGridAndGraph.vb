' Fills the range-analysis views of the distribution form from DistributionMeasure. These are a
' grid listing each cell of every selected range with outline subtotals, a chart of those cell
' values, and a chart of how many cells each range holds. Each Prepare method first clears its
' control, then stops with the control empty when there is no measure, no ranges, or
' IsRangeAvailable is false. Otherwise it rebuilds the whole view from the measure. Both charts
' take their Y-axis label format from ReturnFormatStringOptimised, and the cell-value chart also
' shades a zone from zero up to mvarReferenceValue.
Imports GarroTix.Common
Imports GarroTix.DistributionAnalysisCore
Imports GarroTix.Strings
Imports GarroTix.Cubes
Imports C1.Win.C1Chart
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class FormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Grid filled by PrepareRangeAnalysisGrid: one row per cell of each selected range, plus
    ''' subtotal rows per range and an overall total row.
    ''' </summary>
    Protected Friend WithEvents GridRangeAnalysis As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Chart filled by PrepareRangeAnalysisGraph, with one point per cell of the selected ranges,
    ''' in range order.
    ''' </summary>
    Protected Friend WithEvents Graph2DRangeAnalysis As C1.Win.C1Chart.C1Chart
    ''' <summary>
    ''' Chart filled by PrepareRangeGraph, with one point per range whose height is that range's
    ''' cell count.
    ''' </summary>
    Protected Friend WithEvents Graph2DRange As C1.Win.C1Chart.C1Chart

    ''' <summary>
    ''' Builds the grid in three passes, each between Redraw = False and True so the grid repaints
    ''' once per pass. The first pass sets the layout, the second writes the header and one data row
    ''' per cell, and the third adds subtotals, rewrites the subtotal rows and styles every row.
    ''' </summary>
    Private Sub PrepareRangeAnalysisGrid()
        Try

            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridRangeAnalysis)
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGridStyles(GridRangeAnalysis)

            GridRangeAnalysis.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            GridRangeAnalysis.Styles.EmptyArea.BackColor = Color.LightSteelBlue

            ' These guards run after the clearing above, so a measure without usable ranges leaves
            ' an empty grid rather than stale rows.
            If DistributionMeasure Is Nothing Then Exit Sub
            If DistributionMeasure.Ranges Is Nothing Then Exit Sub
            If DistributionMeasure.Ranges.Count <= 0 Then Exit Sub
            If Not DistributionMeasure.IsRangeAvailable Then Exit Sub

            Dim lvarHeaderStyle As C1.Win.C1FlexGrid.CellStyle

            With GridRangeAnalysis
                .Redraw = False

                lvarHeaderStyle = .Styles.Add("RowHeaderStyle")
                lvarHeaderStyle.Font = New Font(.Font, FontStyle.Regular)
                lvarHeaderStyle.BackColor = Color.Honeydew
                lvarHeaderStyle.ForeColor = SystemColors.ControlText
                lvarHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                lvarHeaderStyle.Border.Color = SystemColors.ControlDark

                .Cols.Count = 6
                ' Only the header row exists at first; each data row is appended in the loop below
                ' by raising Rows.Count.
                .Rows.Count = 2 - 1
                ' Columns 0 to 2 are fixed: column 0 is left empty for the outline tree, column 1
                ' holds the range caption and column 2 the cell caption.
                .Cols.Fixed = 3
                .Rows.Fixed = 2 - 1
                .Cols(3).Format = "n"
                .Redraw = True
            End With

            With GridRangeAnalysis
                .Redraw = False
                .Item(0, 1) = "Range"
                .Item(0, 2) = "Cell Name"
                .Item(0, 3) = "Value"
                .Item(0, 4) = "% Range"
                .Item(0, 5) = "% Set"

                .SetCellStyle(0, 1, lvarHeaderStyle)
                .SetCellStyle(0, 2, lvarHeaderStyle)
                .SetCellStyle(0, 3, lvarHeaderStyle)
                .SetCellStyle(0, 4, lvarHeaderStyle)
                .SetCellStyle(0, 5, lvarHeaderStyle)

                Dim lvarRangeItem As DistributionRange
                Dim lvarCellList As DistributionCell

                ' Ranges that are not selected or have no cells add no rows, so rows appear
                ' grouped by range in the order of DistributionMeasure.Ranges.
                For Each lvarRangeItem In DistributionMeasure.Ranges
                    If lvarRangeItem.IsSelected AndAlso lvarRangeItem.Cells.Count > 0 Then
                        For Each lvarCellList In lvarRangeItem.Cells
                            .Rows.Count += 1

                            .Item(.Rows.Count - 1, 1) = lvarRangeItem.Caption
                            .Item(.Rows.Count - 1, 2) = lvarCellList.Caption
                            .Item(.Rows.Count - 1, 3) = lvarCellList.Value
                            .Item(.Rows.Count - 1, 4) = lvarCellList.FormmatedPercentInSeries
                            ' The share of the set is written only when both the overall sum and
                            ' the cell value are nonzero, so the division can't be by zero. For
                            ' example, a value of 25 against a sum of 200 gives "12.50%", and a
                            ' zero value leaves the cell blank.
                            If DistributionMeasure.DescriptiveStatistics.Sum <> 0 AndAlso lvarCellList.Value <> 0 Then
                                .Item(.Rows.Count - 1, 5) = FormatNumber(lvarCellList.Value / DistributionMeasure.DescriptiveStatistics.Sum * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                            End If
                        Next
                    End If
                Next

                .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                ' With merging limited to fixed cells and enabled on columns 0 to 2, consecutive
                ' rows of one range show a single merged range caption in column 1.
                .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
                Dim lvarColCount As Integer
                For lvarColCount = 0 To GridRangeAnalysis.Cols.Fixed - 1
                    GridRangeAnalysis.Cols(lvarColCount).AllowMerging = True
                Next

                For lvarColCount = 0 To GridRangeAnalysis.Cols.Count - 1
                    GridRangeAnalysis.AutoSizeCol(lvarColCount)
                Next
                .Redraw = True
            End With

            With GridRangeAnalysis
                .Redraw = False
                .Tree.Column = 0
                ' AboveData puts each subtotal row before the rows it sums, which is why the loop
                ' below can treat the first row after the header as the overall total.
                .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
                Dim lvarSubTotalStyle As C1.Win.C1FlexGrid.CellStyle
                lvarSubTotalStyle = .Styles.Add("Subtotal0")
                lvarSubTotalStyle.Font = New Font(.Font, FontStyle.Regular)
                lvarSubTotalStyle.BackColor = Color.Honeydew
                lvarSubTotalStyle.ForeColor = SystemColors.ControlText
                lvarSubTotalStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                lvarSubTotalStyle.Border.Color = SystemColors.ControlDark
                lvarSubTotalStyle.Format = "0.00%"


                Dim lvarNumericStyle As C1.Win.C1FlexGrid.CellStyle
                lvarNumericStyle = .Styles.Add("NumStyle")
                lvarNumericStyle.Font = New Font(.Font, FontStyle.Regular)
                lvarNumericStyle.BackColor = Color.Honeydew
                lvarNumericStyle.ForeColor = SystemColors.ControlText
                lvarNumericStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                lvarNumericStyle.Border.Color = SystemColors.ControlDark
                ' The value column shows numbers with the measure's own format string; the two
                ' percentage columns get the "0.00%" style defined next.
                lvarNumericStyle.Format = DistributionMeasure.QueryMeasure.FormatString

                Dim lvarStyle As C1.Win.C1FlexGrid.CellStyle
                lvarStyle = .Styles.Add("NumStyle1")
                lvarStyle.Font = New Font(.Font, FontStyle.Regular)
                lvarStyle.BackColor = Color.Honeydew
                lvarStyle.ForeColor = SystemColors.ControlText
                lvarStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                lvarStyle.Border.Color = SystemColors.ControlDark
                lvarStyle.Format = "0.00%"

                .Cols(0).Style = lvarSubTotalStyle
                Dim rg As C1.Win.C1FlexGrid.CellRange

                Dim lvarCount As Integer
                Dim lvarColCount As Integer
                ' With one fixed row and three fixed columns this always holds, and rg becomes the
                ' header cell of column 0, which then gets the subtotal style.
                If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then rg = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
                If Not rg.StyleNew.Equals(lvarSubTotalStyle) Then rg.Style = lvarSubTotalStyle

                ' Runs over columns 3 and 4 only, since Cols.Count - 2 is 4, so column 5 gets no
                ' subtotal and is filled in by hand below. The first call groups on the empty
                ' column 0, which gives one overall total at level 0.
                For lvarCount = .Cols.Fixed To .Cols.Count - 2
                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, lvarCount, "Total {0}")
                    Dim lvarFixedColsCount As Integer
                    ' With three fixed columns this runs once, grouping on column 1 (the range
                    ' caption) at level 1, so each run of rows with the same range caption gets
                    ' its own "Total <caption>" row.
                    For lvarFixedColsCount = 1 To .Cols.Fixed - 2
                        .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, lvarFixedColsCount, lvarFixedColsCount, lvarCount, "Total {0}")
                    Next
                Next
                ' Every row below the header gets the column styles at the end of this loop. Only
                ' outline nodes, which are the subtotal rows, are also rewritten.
                For lvarCount = 1 To .Rows.Count - 1
                    If .Rows(lvarCount).IsNode Then
                        Dim lvarRangeItem As DistributionRange

                        For Each lvarRangeItem In DistributionMeasure.Ranges
                            If lvarRangeItem.IsSelected AndAlso lvarRangeItem.Cells.Count > 0 Then
                                ' A subtotal row is recognised by the caption built from "Total
                                ' {0}" and the range caption. Once it matches, the row is renamed
                                ' to "Total", so no later range with the same caption can match
                                ' that row again.
                                If .Rows(lvarCount).Caption.Equals("Total " & lvarRangeItem.Caption) Then
                                    .Item(lvarCount, 1) = lvarRangeItem.Caption
                                    ' The range row shows its cell count in place of a cell name,
                                    ' and 100% of the range. Its share of the set is the range sum
                                    ' over the overall sum, left blank when either is zero. For
                                    ' example, 3 cells summing to 50 out of 200 show "3 Cells" and
                                    ' "25.00%".
                                    .Item(lvarCount, 2) = lvarRangeItem.Cells.Count.ToString & " Cells"
                                    .Item(lvarCount, 4) = "100%"
                                    .Item(lvarCount, 5) = ""
                                    If DistributionMeasure.DescriptiveStatistics.Sum <> 0 AndAlso lvarRangeItem.Sum <> 0 Then
                                        .Item(lvarCount, 5) = FormatNumber(lvarRangeItem.Sum / DistributionMeasure.DescriptiveStatistics.Sum * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    End If
                                    .Rows(lvarCount).Caption = "Total"
                                End If
                            End If
                        Next
                    End If
                    lvarSubTotalStyle = .Styles.Add("Subtotal1")
                    lvarSubTotalStyle.Font = New Font(.Font, FontStyle.Regular)
                    lvarSubTotalStyle.BackColor = Color.Honeydew
                    lvarSubTotalStyle.ForeColor = SystemColors.ControlText
                    lvarSubTotalStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    lvarSubTotalStyle.Border.Color = SystemColors.ControlDark
                    lvarSubTotalStyle.Format = "0.00%"
                    For lvarColCount = 1 To .Cols.Count - 1
                        ' Columns 3, 4 and 5 keep right-aligned numeric styles on every row, while
                        ' columns 1 and 2 get the left-aligned subtotal style.
                        Select Case lvarColCount
                            Case 3
                                .SetCellStyle(lvarCount, lvarColCount, lvarNumericStyle)
                            Case 4
                                .SetCellStyle(lvarCount, lvarColCount, lvarStyle)
                            Case 5
                                .SetCellStyle(lvarCount, lvarColCount, lvarStyle)
                            Case Else
                                .SetCellStyle(lvarCount, lvarColCount, lvarSubTotalStyle)
                        End Select
                    Next
                Next
                ' Row 1 is the level-0 overall total placed above the data, so it stands for the
                ' whole selection in both percentage columns.
                .Item(1, 4) = "100%"
                .Item(1, 5) = "100%"

                Dim lvarPrepareColumnsCount As Integer
                For lvarPrepareColumnsCount = 0 To .Cols.Count - 1
                    .AutoSizeCol(lvarPrepareColumnsCount)
                Next
                .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
                ' Complete tree style draws the outline lines and buttons in column 0, and Show(1)
                ' sets the outline level displayed.
                .Tree.Show(1)
                .Redraw = True
            End With
        Catch ex As Exception
            ' Redraw is turned back on in the error path as well, because an exception inside a
            ' With block would otherwise leave the grid frozen with Redraw = False.
            GridRangeAnalysis.Redraw = True
            System.Diagnostics.Trace.TraceError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Plots one point per cell of the selected ranges. X is the position 0, 1, 2 and so on, Y is
    ''' the cell value, and each position is labelled with the cell caption.
    ''' </summary>
    Private Sub PrepareRangeAnalysisGraph()
        Try
            ' Clearing is wrapped in its own Try with an empty Catch, so a failure here does not
            ' stop the chart from being rebuilt below.
            Graph2DRangeAnalysis.ChartGroups(0).ChartData.SeriesList.Clear()
            Graph2DRangeAnalysis.ChartGroups(1).ChartData.SeriesList.Clear()
            Graph2DRangeAnalysis.Header.Text = ""
            Graph2DRangeAnalysis.Header.Visible = False
        Catch ex As Exception
        End Try
        Try
            If DistributionMeasure Is Nothing Then Exit Sub
            If DistributionMeasure.Ranges Is Nothing Then Exit Sub
            If DistributionMeasure.Ranges.Count <= 0 Then Exit Sub
            If Not DistributionMeasure.IsRangeAvailable Then Exit Sub

            Dim lvarStringCollection As GarroTix.Strings.StringCollection
            lvarStringCollection = New GarroTix.Strings.StringCollection
            Dim lvarStr As String
            lvarStr = ""
            Dim lvarCount As Integer
            lvarCount = 1

            Dim lvarCellTotal As Integer

            Dim lvarRangeItem As DistributionRange
            Dim lvarCellList As DistributionCell

            ' A total of zero cells leaves the chart empty after the clearing above.
            lvarCellTotal = DistributionMeasure.Cells
            If lvarCellTotal = 0 Then
                Exit Sub
            End If

            With Graph2DRangeAnalysis.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim lvarSeriesCount As Integer

                ' Both arrays are sized to DistributionMeasure.Cells, the cell count of the
                ' selected ranges, whose cells fill them from index 0 in range order.
                Dim lvarArrayX(lvarCellTotal - 1) As Double, lvarArrayY(lvarCellTotal - 1) As Double

                Dim lvarminvalue As Double = Double.MaxValue, lvarMaxValue As Double = Double.MinValue, lvarTotal As Double = 0
                For lvarSeriesCount = 0 To lvarCellTotal - 1
                    lvarArrayX(lvarSeriesCount) = lvarSeriesCount
                Next
                For lvarSeriesCount = 0 To lvarCellTotal - 1
                    lvarArrayY(lvarSeriesCount) = 0
                Next

                Dim lvarDistValue As Integer = 0
                ' Walks the ranges with the same selection test as the grid, so chart positions
                ' follow the grid's data rows in order. lvarDistValue is the running position
                ' shared by the Y array and the caption list.
                For Each lvarRangeItem In DistributionMeasure.Ranges
                    If lvarRangeItem.IsSelected AndAlso lvarRangeItem.Cells.Count > 0 Then
                        For Each lvarCellList In lvarRangeItem.Cells
                            lvarArrayY(lvarDistValue) = lvarCellList.Value
                            lvarminvalue = Math.Min(lvarminvalue, lvarArrayY(lvarDistValue))
                            lvarMaxValue = Math.Max(lvarMaxValue, lvarArrayY(lvarDistValue))
                            lvarTotal += lvarArrayY(lvarDistValue)
                            lvarDistValue += 1
                            lvarStringCollection.Add(lvarCellList.Caption)
                        Next
                    End If
                Next

                .X.CopyDataIn(lvarArrayX)
                .Y.CopyDataIn(lvarArrayY)

                With Graph2DRangeAnalysis.ChartArea.AxisX
                    .AnnoMethod = AnnotationMethodEnum.ValueLabels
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

                    ' One value label is made per position that has a caption, so X-axis
                    ' annotations show cell captions instead of numbers. They are rotated 90
                    ' degrees because there can be many of them.
                    If Not lvarStringCollection Is Nothing AndAlso lvarStringCollection.Count > 0 Then
                        Dim lvartag As Integer
                        For lvartag = 0 To lvarCellTotal - 1
                            If lvartag < lvarStringCollection.Count Then
                                Dim lvarSerie As C1.Win.C1Chart.ValueLabel = .ValueLabels.AddNewLabel()
                                lvarSerie.NumericValue = lvartag
                                lvarSerie.Text = lvarStringCollection(lvartag)
                            End If
                        Next
                        .AnnotationRotation = 90
                    End If

                End With

                With Graph2DRangeAnalysis.ChartArea.AxisY
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                    .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = False
                    .Origin = 0
                    .Compass = C1.Win.C1Chart.CompassEnum.West
                    .OnTop = False
                    ' The axis starts at zero unless some value is negative; then it starts at the
                    ' lowest value with automatic origin off. For example, values 5, -20 and 300
                    ' give Min -20 and Max 300.
                    If lvarminvalue < 0 Then
                        .Min = lvarminvalue
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If
                    .Max = lvarMaxValue
                    ' Max and Min are read back from the axis just set, so the label format
                    ' follows the plotted range; for Max 300 and Min -20 this gives "#,#0.00".
                    .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .GridMajor.Visible = True
                    .GridMinor.Visible = False
                End With
                With Graph2DRangeAnalysis

                    .VisualEffects.Styles(0).Enabled = False

                    ' Existing zones are removed first so each rebuild draws exactly one zone
                    ' instead of adding another on every call.
                    If Not .ChartArea.PlotArea.AlarmZones Is Nothing Then
                        If .ChartArea.PlotArea.AlarmZones.Count > 0 Then
                            .ChartArea.PlotArea.AlarmZones.Clear()
                        End If
                    End If

                    Dim lvarAlarm1 As C1.Win.C1Chart.AlarmZone = .ChartArea.PlotArea.AlarmZones.AddNewZone()
                    lvarAlarm1.Name = "Zone A"
                    lvarAlarm1.Visible = True
                    lvarAlarm1.PatternStyle = System.Drawing.Drawing2D.HatchStyle.Percent25
                    lvarAlarm1.ForeColor = Color.Black
                    lvarAlarm1.BackColor = Color.LightBlue
                    ' The hatched zone spans from zero to mvarReferenceValue in Y-axis units,
                    ' marking the reference level against the cell values.
                    lvarAlarm1.LowerExtent = 0
                    lvarAlarm1.UpperExtent = mvarReferenceValue
                End With

            End With

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a .NET numeric format for axis labels from the larger absolute value of the two
    ''' bounds. Each comma just before the decimal point divides by 1000, so "#,#0,.00 K" shows 2500
    ''' as "2.50 K" and "#,#0,,.00 M" shows 2,500,000 as "2.50 M".
    ''' </summary>
    Function ReturnFormatStringOptimised(ByVal Max As Double, ByVal Min As Double) As String
        ' The magnitude is Max when both bounds are non-negative and -Min when both are negative.
        ' When only Min is negative it is whichever of -Min and Max is larger; for example, Min
        ' -5000 with Max 300 gives 5000. If Max is negative while Min is not, the result is the
        ' negative Max.
        Dim mvarMinAbs As Double = CType(IIf(Max >= 0 AndAlso Min >= 0, Max, _
            IIf(Min < 0 AndAlso Max < 0 _
            , Min * -1, IIf(Min < 0 AndAlso Max >= 0 AndAlso Min * -1 > Max, Min * -1, Max))), Double)


        Select Case True
            Case (mvarMinAbs > 0 AndAlso mvarMinAbs < 1000)
                Return "#,#0.00"
            Case (mvarMinAbs >= 1000 AndAlso mvarMinAbs < 1000000)
                Return "#,#0,.00 K"
            Case mvarMinAbs >= 1000000
                Return "#,#0,,.00 M"
            ' A magnitude of zero or below, such as an all-zero chart, falls back to the general
            ' "n" format.
            Case Else
                Return "n"
        End Select

    End Function

    ''' <summary>
    ''' Plots one point per range, including unselected ranges, with Y set to the range's cell
    ''' count. For example, ranges holding 4, 0 and 7 cells give Y values 4, 0 and 7 and a maximum
    ''' of 7.
    ''' </summary>
    Private Sub PrepareRangeGraph()
        Try
            Graph2DRange.ChartGroups(0).ChartData.SeriesList.Clear()
            Graph2DRange.ChartGroups(1).ChartData.SeriesList.Clear()
            Graph2DRange.Header.Text = ""
            Graph2DRange.Header.Visible = False
        Catch ex As Exception
        End Try
        Try
            If DistributionMeasure Is Nothing Then Exit Sub
            If DistributionMeasure.Ranges Is Nothing Then Exit Sub
            If DistributionMeasure.Ranges.Count <= 0 Then Exit Sub
            If Not DistributionMeasure.IsRangeAvailable Then Exit Sub

            Dim lvarStringCollection As GarroTix.Strings.StringCollection
            lvarStringCollection = New GarroTix.Strings.StringCollection
            Dim lvarStr As String
            lvarStr = ""
            Dim lvarCount As Integer
            lvarCount = 1

            Dim lvarRangeCount As Integer
            Dim lvarDistRange As DistributionRange
            ' The range count was already checked to be above zero by the guards, so this check
            ' does not change the outcome here.
            lvarRangeCount = DistributionMeasure.Ranges.Count

            If lvarRangeCount = 0 Then
                Exit Sub
            End If

            With Graph2DRange.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
                Dim lvarSeriesCount As Integer

                Dim lvarArrayX(lvarRangeCount - 1) As Double, lvarArrayY(lvarRangeCount - 1) As Double

                Dim lvarminvalue As Double = Double.MaxValue, lvarMaxValue As Double = Double.MinValue, lvarTotal As Double = 0
                For lvarSeriesCount = 0 To lvarRangeCount - 1
                    lvarArrayX(lvarSeriesCount) = lvarSeriesCount
                Next
                For lvarSeriesCount = 0 To lvarRangeCount - 1
                    lvarArrayY(lvarSeriesCount) = 0
                Next

                Dim lvarDistValue As Integer = 0
                For Each lvarDistRange In DistributionMeasure.Ranges
                    lvarArrayY(lvarDistValue) = lvarDistRange.Cells.Count
                    lvarminvalue = Math.Min(lvarminvalue, lvarArrayY(lvarDistValue))
                    lvarMaxValue = Math.Max(lvarMaxValue, lvarArrayY(lvarDistValue))
                    lvarTotal += lvarArrayY(lvarDistValue)
                    lvarDistValue += 1
                    ' The label is added after the counter moves on, so X positions 0, 1, 2 carry
                    ' the 1-based labels "1", "2", "3".
                    lvarStringCollection.Add(lvarDistValue.ToString)
                Next

                .X.CopyDataIn(lvarArrayX)
                .Y.CopyDataIn(lvarArrayY)

                With Graph2DRange.ChartArea.AxisX
                    .AnnoMethod = AnnotationMethodEnum.ValueLabels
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

                    If Not lvarStringCollection Is Nothing AndAlso lvarStringCollection.Count > 0 Then
                        Dim lvartag As Integer
                        For lvartag = 0 To lvarRangeCount - 1
                            If lvartag < lvarStringCollection.Count Then
                                Dim lvarSerie As C1.Win.C1Chart.ValueLabel = .ValueLabels.AddNewLabel()
                                lvarSerie.NumericValue = lvartag
                                lvarSerie.Text = lvarStringCollection(lvartag)
                            End If
                        Next
                        ' Labels are short range numbers, so they are left unrotated, unlike the
                        ' cell captions of the other chart.
                        .AnnotationRotation = 0
                    End If

                End With

                With Graph2DRange.ChartArea.AxisY
                    .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                    .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericGeneral
                    .AutoOrigin = True
                    .AutoMajor = True
                    .AutoMinor = True
                    .AutoMin = True
                    .AutoMax = False
                    .Origin = 0
                    .Compass = C1.Win.C1Chart.CompassEnum.West
                    .OnTop = False
                    ' Cell counts are never negative, so this axis always starts at zero. If every
                    ' range is empty, Max is 0 and the format falls back to "n".
                    If lvarminvalue < 0 Then
                        .Min = lvarminvalue
                        .AutoOrigin = False
                    Else
                        .Min = 0
                    End If
                    .Max = lvarMaxValue
                    .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                    .Thickness = 1
                    .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
                    .GridMajor.Visible = True
                    .GridMinor.Visible = False
                End With
            End With

        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
