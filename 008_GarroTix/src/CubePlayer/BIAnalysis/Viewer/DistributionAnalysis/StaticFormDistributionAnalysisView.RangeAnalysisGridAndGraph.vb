' Fills the Range Analysis page of the distribution analysis form with a grouped grid and a line
' of chart points, both built from the selected ranges of StaticDistributionMeasure. The two
' Prepare methods share the same guards and walk the selected ranges and their cells in the same
' order, so grid rows and chart points come in matching sequence. The grid gets one row per cell,
' a subtotal node per range and a grand-total node, shown as an outline tree. The chart plots each
' cell value at its position, labelled by caption, with a Y-axis format from
' ReturnFormatStringOptimised and a shaded band up to mvarReferenceValue. Exceptions are swallowed
' in both methods, leaving the page partly drawn or empty.
Imports CubePlayer.BIAnalysis.Viewer
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports GarroTix.UIControls.C1GridBase
Imports GarroTix.UIControls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FunctionSource
Imports GarroTix.UIControls.C1ChartBase
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Tooltips
Imports GarroTix.Utility
Imports GarroTix.Strings
Imports GarroTix.CP3.Expressions
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region "Declarations"

#End Region

#Region "Graph/Grid Preparation and population for the Range Analysis Page"

    ''' <summary>
    ''' Rebuilds GridRangeAnalysis in three passes: detail rows per cell, then per-range and grand
    ''' subtotals, then captions and styles on the subtotal rows.
    ''' </summary>
    Private Sub PrepareRangeAnalysisGrid()
        Try
            ' Clearing comes before the guards, so a missing or range-less measure leaves an empty
            ' grid rather than stale rows from an earlier measure.
            GridHelperClass.ClearGrid(GridRangeAnalysis)
            GridHelperClass.ClearGridStyles(GridRangeAnalysis)
            GridRangeAnalysis.Styles.Highlight.Clear(StyleElementFlags.All)
            GridRangeAnalysis.Styles.EmptyArea.BackColor = System.Drawing.Color.LightSteelBlue

            ' Each guard exits without error when there is nothing to show: no measure, no range
            ' list, an empty range list, or IsRangeAvailable False.
            If StaticDistributionMeasure Is Nothing Then
                Exit Sub
            ElseIf StaticDistributionMeasure.StaticRanges Is Nothing Then
                Exit Sub
            ElseIf StaticDistributionMeasure.StaticRanges.Count <= 0 Then
                Exit Sub
            ElseIf StaticDistributionMeasure.IsRangeAvailable = False Then
                Exit Sub
            End If

            Dim rowHeaderStyle As CellStyle
            With GridRangeAnalysis
                .Redraw = False
                rowHeaderStyle = .Styles.Add("RowHeaderStyle")
                rowHeaderStyle.Font = New Font(.Font, FontStyle.Regular)
                rowHeaderStyle.BackColor = Color.Honeydew
                rowHeaderStyle.ForeColor = SystemColors.ControlText
                rowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
                rowHeaderStyle.Border.Color = SystemColors.ControlDark

                ' Column 0 is the outline tree column, 1 holds the range caption and 2 the cell
                ' caption; these three are fixed. Columns 3 to 5 hold Value, % Range and % Set.
                .Cols.Count = 6
                .Rows.Count = 1
                .Cols.Fixed = 3
                .Rows.Fixed = 1

                ' This format is replaced later when numStyle, with the measure's own format
                ' string, is set on each data row of column 3.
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

                .SetCellStyle(0, 1, rowHeaderStyle)
                .SetCellStyle(0, 2, rowHeaderStyle)
                .SetCellStyle(0, 3, rowHeaderStyle)
                .SetCellStyle(0, 4, rowHeaderStyle)
                .SetCellStyle(0, 5, rowHeaderStyle)

                ' Only selected ranges that hold cells add rows, one per cell, so the rows of a
                ' range stay together, which the range subtotals below rely on.
                For Each rg As StaticDistributionRange In Me.StaticDistributionMeasure.StaticRanges
                    If rg.IsSelected AndAlso rg.StaticCells.Count > 0 Then
                        For Each Cell As StaticDistributionCell In rg.StaticCells
                            .Rows.Count += 1
                            .Item(.Rows.Count - 1, 1) = rg.Caption
                            .Item(.Rows.Count - 1, 2) = Cell.Caption
                            .Item(.Rows.Count - 1, 3) = Cell.Value
                            .Item(.Rows.Count - 1, 4) = Cell.FormmatedPercentInSeries
                            ' % Set is left blank when either the measure total or the cell value
                            ' is zero. For example, a value of 50 against a total of 200 gives 50
                            ' / 200 * 100 = 25, shown as "25.00%".
                            If Me.StaticDistributionMeasure.DescriptiveStatistics.Sum <> 0.0# AndAlso Cell.Value <> 0.0# Then
                                .Item(.Rows.Count - 1, 5) = FormatNumber((Cell.Value / Me.StaticDistributionMeasure.DescriptiveStatistics.Sum) * 100.0#, 2, TriState.True, TriState.False, TriState.True) & "%"
                            End If
                        Next
                    End If
                Next
                .AllowSorting = AllowSortingEnum.None

                ' Merging is allowed only in the fixed columns, so repeated range captions in
                ' column 1 join into one cell while the data columns stay separate.
                .AllowMerging = AllowMergingEnum.FixedOnly

                For col As Integer = 0 To .Cols.Fixed - 1
                    .Cols(col).AllowMerging = True
                Next

                For col As Integer = 0 To .Cols.Count - 1
                    .AutoSizeCol(col)
                Next

                .Redraw = True
            End With

            With GridRangeAnalysis
                .Redraw = False
                ' Subtotal nodes are drawn as a tree in column 0, with each node row placed above
                ' the rows it sums.
                .Tree.Column = 0
                .SubtotalPosition = SubtotalPositionEnum.AboveData

                Dim measureCaptionStyle As CellStyle = .Styles.Add("Subtotal0")
                measureCaptionStyle.Font = New Font(.Font, FontStyle.Regular)
                measureCaptionStyle.BackColor = Color.Honeydew
                measureCaptionStyle.ForeColor = SystemColors.ControlText
                measureCaptionStyle.TextAlign = TextAlignEnum.LeftCenter
                measureCaptionStyle.Border.Color = SystemColors.ControlDark
                measureCaptionStyle.Format = "0.00%"

                Dim numStyle As CellStyle = .Styles.Add("NumStyle")
                numStyle.Font = New Font(.Font, FontStyle.Regular)
                numStyle.BackColor = Color.Honeydew
                numStyle.ForeColor = SystemColors.ControlText
                numStyle.TextAlign = TextAlignEnum.RightCenter
                numStyle.Border.Color = SystemColors.ControlDark
                ' Values in column 3 are shown with the query measure's format string, so the grid
                ' matches the measure's own formatting.
                numStyle.Format = Me.StaticDistributionMeasure.QueryMeasure.FormatString

                Dim percentStyle As CellStyle = .Styles.Add("NumStyle1")
                percentStyle.Font = New Font(.Font, FontStyle.Regular)
                percentStyle.BackColor = Color.Honeydew
                percentStyle.ForeColor = SystemColors.ControlText
                percentStyle.TextAlign = TextAlignEnum.RightCenter
                percentStyle.Border.Color = SystemColors.ControlDark
                percentStyle.Format = "0.00%"

                .Cols(0).Style = measureCaptionStyle

                Dim headerRange As CellRange = Nothing
                ' The header range covers the fixed rows of column 0 and gets the caption style
                ' only when it does not already carry it.
                If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                    headerRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
                End If

                If Not headerRange.StyleNew.Equals(measureCaptionStyle) Then
                    headerRange.Style = measureCaptionStyle
                End If

                ' With 6 columns and 3 fixed, this runs for columns 3 and 4. Each gets a level-0
                ' grand total grouped on empty column 0 and, from the inner loop (col2 = 1 only),
                ' a level-1 total per range caption in column 1. Column 5 gets no subtotal.
                For col As Integer = .Cols.Fixed To .Cols.Count - 2
                    .Subtotal(AggregateEnum.Sum, 0, 0, col, "Total {0}")
                    For col2 As Integer = 1 To .Cols.Fixed - 2
                        .Subtotal(AggregateEnum.Sum, col2, col2, col, "Total {0}")
                    Next
                Next


                ' Walks every non-fixed row. Node rows are matched to their range by the caption
                ' "Total " plus the range caption produced by Subtotal.
                For row As Integer = 1 To .Rows.Count - 1
                    If .Rows(row).IsNode Then
                        For Each rg As StaticDistributionRange In Me.StaticDistributionMeasure.StaticRanges
                            If rg.IsSelected AndAlso rg.StaticCells.Count > 0 Then
                                If .Rows(row).Caption.Equals("Total " & rg.Caption) Then
                                    .Item(row, 1) = rg.Caption
                                    ' A range node shows its cell count, for example "4 Cells",
                                    ' and 100% in % Range. % Set is that range's Sum divided by
                                    ' the measure total, or blank when either is zero.
                                    .Item(row, 2) = rg.StaticCells.Count.ToString & " Cells"
                                    .Item(row, 4) = "100%"
                                    .Item(row, 5) = ""
                                    If Me.StaticDistributionMeasure.DescriptiveStatistics.Sum <> 0.0# AndAlso rg.Sum <> 0.0# Then
                                        .Item(row, 5) = FormatNumber((rg.Sum / Me.StaticDistributionMeasure.DescriptiveStatistics.Sum) * 100.0#, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    End If
                                    ' Renaming the caption after it is filled means each node row
                                    ' is matched to at most one range.
                                    .Rows(row).Caption = "Total"

                                End If
                            End If
                        Next
                    End If
                    ' This style, with left alignment and a percent format, is rebuilt on every
                    ' row and applied to every column other than 3, 4 and 5.
                    measureCaptionStyle = .Styles.Add("Subtotal1")
                    measureCaptionStyle.Font = New Font(.Font, FontStyle.Regular)
                    measureCaptionStyle.BackColor = Color.Honeydew
                    measureCaptionStyle.ForeColor = SystemColors.ControlText
                    measureCaptionStyle.TextAlign = TextAlignEnum.LeftCenter
                    measureCaptionStyle.Border.Color = SystemColors.ControlDark
                    measureCaptionStyle.Format = "0.00%"

                    ' Styles go on every non-fixed row, detail and subtotal alike: numStyle on
                    ' Value, percentStyle on both percentage columns, the caption style elsewhere.
                    For col As Integer = 1 To .Cols.Count - 1
                        Select Case col
                            Case 3
                                .SetCellStyle(row, col, numStyle)
                            Case 4, 5
                                .SetCellStyle(row, col, percentStyle)
                            Case Else
                                .SetCellStyle(row, col, measureCaptionStyle)
                        End Select
                    Next
                Next


                ' With subtotals above the data, row 1 is the level-0 grand-total node, so both of
                ' its percentage cells read 100%.
                .Item(1, 4) = "100%"
                .Item(1, 5) = "100%"

                ' Columns are sized again because the subtotal rows and new styles change cell
                ' contents after the first sizing.
                For col As Integer = 0 To .Cols.Count - 1
                    .AutoSizeCol(col)
                Next
                .Tree.Style = TreeStyleFlags.Complete
                ' Shows the outline with range nodes expanded to level 1.
                .Tree.Show(1)
                .Redraw = True
            End With
        Catch ex As System.Exception
            ' On any failure, redraw is switched back on so the grid does not stay frozen with
            ' half-built content.
            GridRangeAnalysis.Redraw = True
        End Try
    End Sub


    ''' <summary>
    ''' Refills Graph2DRangeAnalysis with one series from the first chart group: X is the cell's
    ''' position and Y its value, taken from the selected ranges in the grid's order.
    ''' </summary>
    Private Sub PrepareRangeAnalysisGraph()
        Try
            ' Series and header are cleared in their own try block, so a chart without a second
            ' group still goes on to the plotting below.
            Graph2DRangeAnalysis.ChartGroups(0).ChartData.SeriesList.Clear()
            Graph2DRangeAnalysis.ChartGroups(1).ChartData.SeriesList.Clear()
            Graph2DRangeAnalysis.Header.Text = ""
            Graph2DRangeAnalysis.Header.Visible = False
        Catch ex As System.Exception
        End Try
        Try

            If StaticDistributionMeasure Is Nothing Then
                Exit Sub
            ElseIf StaticDistributionMeasure.StaticRanges Is Nothing Then
                Exit Sub
            ElseIf StaticDistributionMeasure.StaticRanges.Count <= 0 Then
                Exit Sub
            ElseIf StaticDistributionMeasure.IsRangeAvailable = False Then
                Exit Sub
            End If

            Dim lblList As New GarroTix.Strings.StringCollection
            Dim lbl As String = ""
            Dim i As Integer
            Dim max As Double
            Dim min As Double
            Dim count As Integer = 1
            ' The arrays are sized from the measure's cell count, the cells of the selected ranges,
            ' which fill every position.
            Dim totalRecords As Integer = Me.StaticDistributionMeasure.Cells
            ' With no cells the method returns, leaving the chart cleared and empty.
            If totalRecords = 0 Then Exit Sub

            With Graph2DRangeAnalysis.ChartGroups(0).ChartData.SeriesList.AddNewSeries
                Dim x() As Double = New Double(totalRecords - 1) {}
                Dim y() As Double = New Double(totalRecords - 1) {}

                min = Double.MaxValue
                max = Double.MinValue
                Dim sum As Double = 0

                ' X values are plain positions 0 to totalRecords - 1; the cell captions appear
                ' later as axis labels at these positions.
                For i = 0 To totalRecords - 1
                    x(i) = i
                Next

                For i = 0 To totalRecords - 1
                    y(i) = 0
                Next

                Dim y_count As Integer = 0
                ' y_count only grows, so cell values fill Y in range order and min and max track
                ' the plotted values. For values 3, -2 and 7 this gives min -2 and max 7.
                For Each rg As StaticDistributionRange In Me.StaticDistributionMeasure.StaticRanges
                    If rg.IsSelected AndAlso rg.StaticCells.Count > 0 Then
                        For Each c As StaticDistributionCell In rg.StaticCells
                            y(y_count) = c.Value
                            min = Math.Min(min, y(y_count))
                            max = Math.Max(max, y(y_count))
                            sum += y(y_count)
                            y_count += 1
                            lblList.Add(c.Caption)
                        Next
                    End If

                Next

                ' The arrays are copied into the series after filling, so the series gets the
                ' final values, not the zeros set above.
                .X.CopyDataIn(CObj(x))
                .Y.CopyDataIn(CObj(y))
            End With



            With Graph2DRangeAnalysis.ChartArea.AxisX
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

                ' A label is added only for positions that have a caption, and each label sits at
                ' the same position as its data point.
                If lblList IsNot Nothing AndAlso lblList.Count > 0 Then
                    For i = 0 To totalRecords - 1
                        If i < lblList.Count Then
                            Dim valueLabel As C1.Win.C1Chart.ValueLabel = .ValueLabels.AddNewLabel()
                            valueLabel.NumericValue = i
                            valueLabel.Text = lblList(i)
                        End If
                    Next
                    .AnnotationRotation = 90
                End If
            End With

            With Graph2DRangeAnalysis.ChartArea.AxisY
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Values
                .AnnoFormat = C1.Win.C1Chart.FormatEnum.NoFormat
                .AutoOrigin = True
                .AutoMajor = True
                .AutoMinor = True
                .AutoMin = True
                ' Max is fixed at the largest value, so the top of the plot is set by the data
                ' rather than chosen by the chart.
                .AutoMax = False
                .Origin = 0
                .Compass = C1.Win.C1Chart.CompassEnum.West
                .OnTop = False
                ' Negative data moves the axis minimum below zero and turns off the automatic
                ' origin. Otherwise the axis starts at 0.
                If min < 0 Then
                    .Min = min
                    .AutoOrigin = False
                Else
                    .Min = 0
                End If
                .Max = max
                ' The tick format is chosen from the final axis limits. For example, Max 45,000
                ' and Min 0 select the thousands format, so ticks read like "45.00 K".
                .AnnoFormatString = ReturnFormatStringOptimised(.Max, .Min)
                .Thickness = 1
                .TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
                .TickMinor = C1.Win.C1Chart.TickMarksEnum.Outside
                .GridMajor.Visible = True
                .GridMinor.Visible = False

            End With

            With Graph2DRangeAnalysis
                .VisualEffects.Styles(0).Enabled = False
                ' Old zones are removed first, so repeated calls do not stack bands on top of each
                ' other.
                If .ChartArea.PlotArea.AlarmZones IsNot Nothing Then
                    If .ChartArea.PlotArea.AlarmZones.Count > 0 Then
                        .ChartArea.PlotArea.AlarmZones.Clear()
                    End If
                End If
                Dim Zone As C1.Win.C1Chart.AlarmZone
                Zone = .ChartArea.PlotArea.AlarmZones.AddNewZone
                Zone.Name = "Zone A"
                Zone.Visible = True
                Zone.PatternStyle = Drawing2D.HatchStyle.Percent25
                Zone.ForeColor = Drawing.Color.Black
                Zone.BackColor = Drawing.Color.LightBlue
                Zone.LowerExtent = 0.0
                ' The hatched band runs from 0 to mvarReferenceValue on the plot.
                Zone.UpperExtent = mvarReferenceValue
            End With


        Catch ex As System.Exception
        End Try
    End Sub


    ''' <summary>
    ''' Picks a number format for the larger of |Max| and |Min|, scaling large numbers to thousands
    ''' or millions.
    ''' </summary>
    Public Function ReturnFormatStringOptimised(ByVal Max As Double, ByVal Min As Double) As String

        Dim N As Double = Max

        ' N is the largest magnitude in the range. With both limits non-negative it is Max; with
        ' both negative it is -Min. With mixed signs it is -Min only when that is larger than Max,
        ' otherwise Max stays. For example, Max 500 and Min -4000 give N = 4000.
        If Max >= 0 AndAlso Min >= 0 Then
            N = Max
        ElseIf Min < 0 AndAlso Max < 0 Then
            N = Min * -1.0
        ElseIf Min < 0 AndAlso Max >= 0 AndAlso ((Min * -1.0) > Max) Then
            N = Min * -1.0
        End If

        ' In .NET custom formats, each comma just before the decimal point divides the value by
        ' 1000. So 2,500,000 in the millions format shows as "2.50 M", and -4000 in the thousands
        ' format as "-4.00 K".
        Select Case True
            Case (N > 0 AndAlso N < 1000)
                Return "#,#0.00"
            Case (N >= 1000 AndAlso N < 1000000)
                Return "#,#0,.00 K"
            Case N >= 1000000
                Return "#,#0,,.00 M"
            ' N is zero or less only when the largest magnitude is 0, as when Max and Min are both
            ' 0; then the general "n" format is used.
            Case Else
                Return "n"
        End Select

    End Function

#End Region


End Class
End Namespace
