' Converts a query grid that already holds ADOMD cells into a percent-in-set view. Each data cell
' whose user data is an AdomdClient.Cell is overwritten with its value divided by its measure's
' total, and extra sum rows and columns receive per-row and per-column percentage totals. The grid
' is resized, styled through the shared Style* helpers, filled measure by measure, and then
' finished with corner and filter-formatting helpers. MeasuresAxisPosition picks the layout: 0
' adds one right-hand sum column per measure and a single bottom sum row, while 1 adds one bottom
' sum row per measure and a single right-hand sum column. Redraw is off while cells are written
' and is turned back on at the end.
Imports System.Data.SqlClient
Imports GarroTix.Orion
Imports GarroTix.Orion.Databases
Imports GarroTix.Common.Types
Imports GarroTix.Common.Errors
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Controls
Imports GarroTix.Common.Unmanaged.Controls.Grid
Imports GarroTix.Common.Unmanaged.Controls.Chart
Imports GarroTix.Common.Unmanaged.Controls.MiniGraph
Imports GarroTix.Common.Unmanaged.Controls.Document
Imports GarroTix.Common.Dialogs
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Orion.Marshal
Imports System.Runtime.InteropServices

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Tooltips

Imports C1.Win.C1Chart
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Preview

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult


#Region "Variables"

#End Region


#Region "View Percentage in Set Data Fast"

    ''' <summary>
    ''' Fills the percent-in-set view for every entry of QueryMeasures, matching grid cells to a
    ''' measure by MeasureName through GetFastQueryMeasure; MyImageList16Olap is not read here. An
    ''' exception inside either layout is reported through ErrorMessage together with the axis
    ''' number, and the grid is still redrawn afterwards.
    ''' </summary>
    Friend Sub ShowPercentInSetDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        Dim PercentageQueryMeasure As QueryMeasure
        ' Running total of the cell fractions (value / measure total) in the current row or
        ' column.
        Dim PercentageMeasureValue As Double
        ' Running total of the raw cell values, divided by the measure total only once the whole
        ' row or column has been scanned.
        Dim PercentageSum As Double
        Dim PercentageCell As Microsoft.AnalysisServices.AdomdClient.Cell
        Dim PercentageCellValue As Double
        ' Index into QueryMeasures; it also offsets the sum column (axis 0) or the sum row (axis
        ' 1) that belongs to that measure.
        Dim MeasureFix As Integer
        ' Set once a cell of the current measure is found in the row or column; only then are the
        ' sum cell and its style written.
        Dim NumericMeasures As Boolean
        Dim PercentageMeasureTotalSum As Double
        Dim PercentageCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim RightCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim BottomCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim DisplayRightCornerCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim FixExtraColCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim FixExtraRowCellStyle As C1.Win.C1FlexGrid.CellStyle
        ' Cleared when a matching cell holds a non-numeric value, which stops the scan and
        ' suppresses the total for that row or column.
        Dim NotNull As Boolean = True
        Dim StartRow As Integer
        Dim ValueCount As Integer
        Dim ValueFound As Boolean
        ' False when reading Cell.Value threw, so the cell is handled as having no value.
        Dim CellValueRead As Boolean

        ' Without a column axis nothing is drawn and the grid keeps its current size and content.
        If mvarColumnAxis Is Nothing Then Exit Sub

        PercentageMeasureTotalSum = 0

        Dim r As Integer
        Dim c As Integer

        ' Both counts start at zero, so a MeasuresAxisPosition other than 0 or 1 adds no sum rows
        ' or columns, and only the resize, the styles and the final redraw take place.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0

        If mvarColumnAxis Is Nothing Then Exit Sub

        ' Example: three measures on axis 0 give 1 sum row and 3 sum columns; on axis 1 they give
        ' 3 sum rows and 1 sum column.
        Select Case MeasuresAxisPosition
            Case 0
                mvarSumRowCount = 1
                mvarSumColumnCount = QueryMeasures.Count
            Case 1
                mvarSumRowCount = QueryMeasures.Count
                mvarSumColumnCount = 1
        End Select

        With MyGridControl
            ' Sum columns and rows are always the last ones. For example, 10 data columns, 1 fixed
            ' column and 3 sum columns give 14 columns, and the data loops below stop before index
            ' 11.
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
        End With

        ' These styles are created once, by name, and reused for every sum cell in both layouts.
        ' The Format of the bottom and right styles is set to a percentage before they are
        ' applied.
        BottomCellStyle = StyleBottom(MyGridControl, "QueryPercentInSetBottomStyle")
        RightCellStyle = StyleRight(MyGridControl, "QueryPercentInSetRightStyle")
        DisplayRightCornerCellStyle = StyleRightBottom(MyGridControl, "QueryPercentInSetRightBottomStyle")
        FixExtraColCellStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        FixExtraRowCellStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case MeasuresAxisPosition
            Case 0

                Try

                    With MyGridControl
                        ' Turned back on after the Select, outside the Try, so a caught error does
                        ' not leave the grid frozen.
                        .Redraw = False

                        AllowMerge(MyGridControl)

                        SetPartialViewFilterFormatedView(MyGridControl, "%")

                        MeasuresInCOLSsetFixedCols(MyGridControl, FixExtraRowCellStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET)
                        MeasuresInCOLSsetFixedRows(MyGridControl, FixExtraColCellStyle)

                        CalculateNewSums(MyGridControl)

                        For MeasureFix = 0 To QueryMeasures.Count - 1
                            StartRow = mvarFixedRowCount
                            ' The row percentages in this layout divide by NovaSuma's value for
                            ' the measure, whereas the bottom totals further down use FilteredSum
                            ' or MeasureTotalSum.
                            PercentageMeasureTotalSum = NovaSuma(QueryMeasures(MeasureFix))

                            ' Only data rows are scanned, and hidden (filtered) rows are skipped
                            ' entirely, so their cells keep whatever they held before.
                            For r = StartRow To .Rows.Count - mvarSumRowCount - 1

                                If .Rows(r).Visible Then

                                    PercentageMeasureValue = 0
                                    PercentageSum = 0
                                    NumericMeasures = False
                                    NotNull = True

                                    ' Every data column is visited for each measure; cells of
                                    ' other measures are ignored by the name check below.
                                    For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        PercentageCell = Nothing
                                        PercentageQueryMeasure = Nothing
                                        ' Only user data of type Cell counts; empty cells and
                                        ' other payloads leave the grid cell untouched.
                                        If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                            PercentageCell = CType(.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Cell)
                                        End If
                                        If PercentageCell IsNot Nothing Then PercentageQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                        If PercentageQueryMeasure IsNot Nothing Then

                                            If PercentageQueryMeasure.MeasureName.Equals(QueryMeasures(MeasureFix).MeasureName) Then
                                                NumericMeasures = True

                                                PercentageCellStyle = .GetCellStyle(r, c)

                                                If PercentageQueryMeasure.IsNumeric Then
                                                    CellValueRead = True
                                                    ' Reading Value is only a probe: if the getter
                                                    ' throws, CellValueRead becomes False and the cell
                                                    ' falls through to the branch that writes 0.
                                                    Try
                                                        If Not PercentageCell.Value Is Nothing Then
                                                        End If
                                                    Catch ex As Exception
                                                        CellValueRead = False
                                                    End Try

                                                    ' A non-numeric value abandons the rest of this row,
                                                    ' so later cells keep their raw values and the row
                                                    ' gets no right-hand total.
                                                    If CellValueRead AndAlso (PercentageCell.Value IsNot Nothing) AndAlso Not IsNumeric(PercentageCell.Value) Then
                                                        NotNull = False
                                                        Exit For
                                                    ElseIf CellValueRead AndAlso (PercentageCell.Value IsNot Nothing) AndAlso (CDbl(PercentageCell.Value) <> 0) AndAlso PercentageMeasureTotalSum <> 0 Then
                                                        PercentageCellValue = CDbl(PercentageCell.Value) / PercentageMeasureTotalSum
                                                        PercentageMeasureValue = PercentageMeasureValue + PercentageCellValue
                                                        PercentageSum = PercentageSum + CDbl(PercentageCell.Value)

                                                        .Item(r, c) = PercentageCellValue
                                                        PercentageCellStyle = GetAndSetPercentageCellStyle(MyGridControl, PercentageQueryMeasure, r, c, PercentageCellStyle, "This_diss_data_cell_PSET_")
                                                    Else
                                                        .Item(r, c) = 0
                                                        PercentageCellStyle = GetAndSetPercentageCellStyle(MyGridControl, PercentageQueryMeasure, r, c, PercentageCellStyle, "This_diss_data_cell_PSET_")
                                                    End If
                                                Else
                                                    ' Cells of a non-numeric measure get no percentage
                                                    ' and are rendered by MyCellIfNotValue instead.
                                                    MyCellIfNotValue(MyGridControl, r, c, PercentageCell, PercentageQueryMeasure)
                                                End If

                                                If PercentageCellStyle IsNot Nothing Then
                                                    .SetCellStyle(r, c, PercentageCellStyle)
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' The right-hand column for measure MeasureFix is at
                                    ' mvarColumnCount + mvarFixedColumnCount + MeasureFix.
                                    ' Example: 10 data and 1 fixed column, measure 2, row values
                                    ' 30 and 50 of total 200 give 80 / 200 = 0.4 in column 13. The
                                    ' right style is applied even when no value is written.
                                    If NumericMeasures Then
                                        If QueryMeasures(MeasureFix).IsNumeric AndAlso NotNull Then
                                            If PercentageMeasureTotalSum <> 0 Then
                                                .Item(r, mvarColumnCount + mvarFixedColumnCount + MeasureFix) = PercentageSum / PercentageMeasureTotalSum
                                                .SetUserData(r, mvarColumnCount + mvarFixedColumnCount + MeasureFix, PercentageSum / PercentageMeasureTotalSum)
                                            End If
                                        End If
                                        SetPercentageCellStyle(MyGridControl, QueryMeasures(MeasureFix), r, (mvarColumnCount + mvarFixedColumnCount + MeasureFix), RightCellStyle, "This_PSER_Right_")
                                    End If
                                End If
                            Next
                        Next

                        ' Second pass: bottom totals per column, using the filtered total when the
                        ' grid is filtered and the full total otherwise.
                        For MeasureFix = 0 To QueryMeasures.Count - 1
                            StartRow = mvarFixedRowCount
                            If IsGridFiltered Then
                                PercentageMeasureTotalSum = QueryMeasures(MeasureFix).FilteredSum
                            Else
                                PercentageMeasureTotalSum = QueryMeasures(MeasureFix).MeasureTotalSum
                            End If
                            For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                PercentageMeasureValue = 0
                                PercentageSum = 0
                                NumericMeasures = False
                                NotNull = True

                                ' Only visible rows add to a column's total, so the bottom value
                                ' reflects what the filter leaves on screen.
                                For r = StartRow To .Rows.Count - mvarSumRowCount - 1
                                    If .Rows(r).Visible Then
                                        PercentageCell = Nothing
                                        PercentageQueryMeasure = Nothing
                                        If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                            PercentageCell = CType(.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Cell)
                                        End If

                                        ' If no Cell was found, reading Value on Nothing throws,
                                        ' and so does a failing getter; either way the row is
                                        ' skipped without touching NotNull.
                                        Try
                                            If Not PercentageCell.Value Is Nothing Then
                                            End If
                                        Catch ex As Exception
                                            Continue For
                                        End Try

                                        If PercentageCell IsNot Nothing AndAlso PercentageCell.Value IsNot Nothing Then PercentageQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)

                                        If PercentageQueryMeasure IsNot Nothing Then

                                            ' The first cell that belongs to another measure ends
                                            ' the scan of this column, so only columns whose cells
                                            ' match MeasureFix get a bottom value in this pass.
                                            If PercentageQueryMeasure.MeasureName.Equals(QueryMeasures(MeasureFix).MeasureName) Then
                                                NumericMeasures = True

                                                ' A non-numeric value stops the column and
                                                ' suppresses its bottom value, but the bottom style
                                                ' is still applied.
                                                If (PercentageCell IsNot Nothing) AndAlso Not IsNumeric(PercentageCell.Value) Then
                                                    NotNull = False
                                                    Exit For
                                                ElseIf PercentageQueryMeasure.IsNumeric AndAlso CDbl(PercentageCell.Value) <> 0 AndAlso PercentageMeasureTotalSum <> 0 Then
                                                    PercentageCellValue = CDbl(PercentageCell.Value) / PercentageMeasureTotalSum
                                                    PercentageMeasureValue = PercentageMeasureValue + PercentageCellValue
                                                End If
                                            Else
                                                Exit For
                                            End If
                                        End If

                                    End If
                                Next

                                If NumericMeasures Then
                                    If QueryMeasures(MeasureFix).IsNumeric AndAlso NotNull Then
                                        ' Every measure writes into the single bottom row, each in
                                        ' its own columns. Example: visible values 20 and 30 with
                                        ' a total of 200 give 0.10 + 0.15 = 0.25.
                                        .Item(mvarRowCount + mvarFixedRowCount, c) = PercentageMeasureValue
                                    End If
                                    BottomCellStyle.Format = "0.00%"
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount, c, BottomCellStyle)

                                    ' The sum row only ever grows, to fit the bottom font plus
                                    ' RowHeightConstant.
                                    If (BottomCellStyle.Font.Height + RowHeightConstant) > .Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                        .Rows(mvarRowCount + mvarFixedRowCount).Height = BottomCellStyle.Font.Height + RowHeightConstant
                                    End If
                                End If
                            Next
                        Next

                        ' Fills the bottom-right corner cells of this layout with the corner
                        ' style.
                        MeasuresInCOLSdataRightCorner(MyGridControl, DisplayRightCornerCellStyle, "This_PSET_dis_corner_right_", "PSET")

                    End With

                    ' This layout turns grid filtering on and formats the right extra column as
                    ' "%".
                    SetFiltersOnGridOn(MyGridControl)
                    RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "%")

                Catch e As Exception
                    ErrorMessage("Percent In Set - Fast View", e.Message, "Axis 0")
                End Try

            ' Measures on rows: each measure gets its own bottom sum row, and all measures share
            ' one right-hand sum column.
            Case 1

                Try
                    With MyGridControl
                        .Redraw = False

                        AllowMerge(MyGridControl)

                        MeasuresInROWSsetFixedRows(MyGridControl, FixExtraColCellStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET)
                        MeasuresInROWSsetFIXEDCols(MyGridControl, FixExtraRowCellStyle)

                        ' First pass: convert cells and write one bottom total per measure and
                        ' column.
                        For MeasureFix = 0 To QueryMeasures.Count - 1
                            StartRow = mvarFixedRowCount

                            For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                PercentageMeasureValue = 0
                                PercentageSum = 0
                                NumericMeasures = False

                                ' Unlike axis 0, this layout scans every data row, whether it is
                                ' visible or not.
                                For r = StartRow To .Rows.Count - mvarSumRowCount - 1
                                    PercentageCell = Nothing
                                    PercentageQueryMeasure = Nothing
                                    If .GetUserData(r, c) Is Nothing Then
                                    ElseIf .GetUserData(r, c).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                        PercentageCell = CType(.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Cell)
                                    End If


                                    If PercentageCell IsNot Nothing Then
                                        PercentageQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                    End If

                                    If PercentageQueryMeasure IsNot Nothing AndAlso PercentageQueryMeasure.MeasureName.Equals(QueryMeasures(MeasureFix).MeasureName) Then

                                        NumericMeasures = True
                                        ' CellValueRead starts as the measure's IsNumeric, so
                                        ' cells of non-numeric measures skip the percentage code
                                        ' and go to MyCellIfNotValue.
                                        CellValueRead = PercentageQueryMeasure.IsNumeric
                                        If CellValueRead Then

                                            Try
                                                If Not PercentageCell.Value Is Nothing Then
                                                End If
                                            Catch ex As Exception
                                                CellValueRead = False
                                            End Try

                                            If CellValueRead Then
                                                ' Totals come from MeasureTotalSum only; the
                                                ' filtered sum is not used in this layout. Zero,
                                                ' empty or non-numeric values, or a zero total,
                                                ' write 0.
                                                If (PercentageCell.Value IsNot Nothing) AndAlso IsNumeric(PercentageCell.Value) AndAlso CDbl(PercentageCell.Value) <> 0 AndAlso QueryMeasures(MeasureFix).MeasureTotalSum <> 0 Then
                                                    PercentageCellValue = CDbl(PercentageCell.Value) / QueryMeasures(MeasureFix).MeasureTotalSum
                                                    PercentageMeasureValue = PercentageMeasureValue + PercentageCellValue
                                                    PercentageSum = PercentageSum + CDbl(PercentageCell.Value)

                                                    .Item(r, c) = PercentageCellValue

                                                    PercentageCellStyle = .GetCellStyle(r, c)
                                                    PercentageCellStyle = GetAndSetPercentageCellStyle(MyGridControl, PercentageQueryMeasure, r, c, PercentageCellStyle, "This_diss_Axis1_data_cell_PSET_")
                                                Else
                                                    .Item(r, c) = 0

                                                    PercentageCellStyle = .GetCellStyle(r, c)
                                                    PercentageCellStyle = GetAndSetPercentageCellStyle(MyGridControl, PercentageQueryMeasure, r, c, PercentageCellStyle, "This_diss_Axis1_data_cell_PSET_")
                                                End If
                                            End If

                                        End If

                                        ' Reached both for non-numeric measures and for numeric
                                        ' cells whose Value getter threw.
                                        If Not CellValueRead Then
                                            PercentageCellStyle = .GetCellStyle(r, c)
                                            MyCellIfNotValue(MyGridControl, r, c, PercentageCell, PercentageQueryMeasure)
                                        End If


                                        If PercentageCellStyle IsNot Nothing Then
                                            .SetCellStyle(r, c, PercentageCellStyle)
                                        End If

                                    End If
                                Next

                                ' The bottom row for measure MeasureFix is at mvarRowCount +
                                ' mvarFixedRowCount + MeasureFix. Example: 20 data rows, 2 fixed
                                ' rows, measure 1 gives row 23, with PercentageSum /
                                ' MeasureTotalSum in each column.
                                If NumericMeasures Then
                                    If QueryMeasures(MeasureFix).IsNumeric Then
                                        If QueryMeasures(MeasureFix).MeasureTotalSum <> 0 Then
                                            .Item(mvarRowCount + mvarFixedRowCount + MeasureFix, c) = PercentageSum / QueryMeasures(MeasureFix).MeasureTotalSum
                                        End If
                                    End If
                                    BottomCellStyle.Format = "0.00%"
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount + MeasureFix, c, BottomCellStyle)

                                    If (BottomCellStyle.Font.Height + RowHeightConstant) > .Rows(mvarRowCount + mvarFixedRowCount + MeasureFix).Height Then
                                        .Rows(mvarRowCount + mvarFixedRowCount + MeasureFix).Height = BottomCellStyle.Font.Height + RowHeightConstant
                                    End If
                                End If
                            Next
                        Next

                        ' Second pass: per-row totals written into the single right-hand sum
                        ' column.
                        For MeasureFix = 0 To QueryMeasures.Count - 1
                            StartRow = mvarFixedRowCount

                            For r = StartRow To .Rows.Count - mvarSumRowCount - 1

                                PercentageMeasureValue = 0
                                ValueCount = 0
                                NumericMeasures = False
                                ValueFound = False


                                ' Columns are not checked for visibility here, and cells of other
                                ' measures in the row are passed over rather than ending the scan.
                                For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                    PercentageCell = Nothing
                                    PercentageQueryMeasure = Nothing
                                    If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                        PercentageCell = CType(.GetUserData(r, c), Microsoft.AnalysisServices.AdomdClient.Cell)
                                    End If


                                    If PercentageCell IsNot Nothing Then
                                        PercentageQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                    End If

                                    If PercentageQueryMeasure IsNot Nothing AndAlso PercentageQueryMeasure.MeasureName.Equals(QueryMeasures(MeasureFix).MeasureName) Then
                                        NumericMeasures = True

                                        ' A Value getter that throws skips only this cell; the
                                        ' rest of the row is still summed.
                                        Try
                                            If Not PercentageCell.Value Is Nothing Then
                                            End If
                                        Catch ex As Exception
                                            Continue For
                                        End Try

                                        ' Only non-zero numeric values with a non-zero total add
                                        ' to the row's fraction sum, so zero or unreadable cells
                                        ' contribute nothing.
                                        If PercentageQueryMeasure.IsNumeric AndAlso (PercentageCell.Value IsNot Nothing) AndAlso IsNumeric(PercentageCell.Value) AndAlso CDbl(PercentageCell.Value) <> 0 AndAlso QueryMeasures(MeasureFix).MeasureTotalSum <> 0 Then
                                            PercentageCellValue = CDbl(PercentageCell.Value) / QueryMeasures(MeasureFix).MeasureTotalSum
                                            PercentageMeasureValue = PercentageMeasureValue + PercentageCellValue
                                        End If

                                    End If

                                Next

                                ' The shared right-hand column is written only for rows that hold
                                ' cells of the current measure, so each row ends up with its own
                                ' measure's sum of fractions.
                                If NumericMeasures Then
                                    If QueryMeasures(MeasureFix).IsNumeric Then
                                        .Item(r, (mvarColumnCount + mvarFixedColumnCount)) = PercentageMeasureValue
                                        .SetUserData(r, (mvarColumnCount + mvarFixedColumnCount), PercentageMeasureValue)
                                    End If
                                    RightCellStyle.Format = "0.00%"
                                    .SetCellStyle(r, (mvarColumnCount + mvarFixedColumnCount), RightCellStyle)

                                    ' The row only ever grows, to fit the right-hand font plus
                                    ' RowHeightConstant.
                                    If RightCellStyle.Font.Height + RowHeightConstant > .Rows(r).Height Then
                                        .Rows(r).Height = RightCellStyle.Font.Height + RowHeightConstant
                                    End If
                                End If
                            Next
                        Next

                        ' Fills the bottom-right corner cells for the measures-on-rows layout.
                        MeasuresInROWSdataRightCorner(MyGridControl, DisplayRightCornerCellStyle, "This_PSET_Style_RIght_Bottom", "PSET")
                    End With

                    ' Unlike axis 0, this layout switches grid filtering off when it finishes.
                    SetFiltersOnGridOff(MyGridControl)

                Catch e As Exception

                    ErrorMessage("Percent In Set - Fast View", e.Message, "Axis 1")

                End Try
        End Select

        ' Runs for every MeasuresAxisPosition and after a caught exception, balancing the Redraw =
        ' False set inside each layout.
        MyGridControl.Redraw = True

    End Sub


    Private Sub ShowDissipationInSetDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

    End Sub

#End Region

End Class
End Namespace
