' Marks the smallest and largest numeric value in each measure line of a C1FlexGrid result table
' with bold white-on-blue (minimum) and white-on-red (maximum) cell styles. ShowMaxMinData reads
' QueryTableCell objects from the grid's user data when mvarDataArray is set, and otherwise hands
' the work to ShowMaxMinDataFast, which reads Cell objects and resolves each cell's measure
' through GetFastQueryMeasure. Both methods first resize the grid from the mvar counts, then
' branch on MeasuresAxisPosition. They scan each column when measures are on axis 0, or each row
' when they are on axis 1, in two passes: one finds the extremes and the next applies the styles.
' Repainting is suspended while cells change and turned back on at the end.
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms.Screen
Imports System.Drawing.Printing
Imports System.Drawing.Color
Imports GarroTix.Common
Imports GarroTix.Controls
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ControlBase
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Expressions
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Works from the QueryTableCell objects stored as grid user data and compares their
    ''' ValueOriginal. Non-extreme numeric cells are also restyled through GetAndSetCellStyle, so
    ''' each numeric cell gets a style on every run.
    ''' </summary>
    Private Sub ShowMaxMinData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        'THIS IS A VERY SLOW VERSION OF MAX MIN DISPLAY
        'I STILL HOLD ON IT IN CASE OF FURTHER NEED
        'How to get max min at Grid
        'Find min and max values on Grid
        'Get the style for max and min

        Dim MaxStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

        ' Without a column axis there is nothing to lay out, so neither style is created and the
        ' grid is left untouched.
        If mvarColumnAxis Is Nothing Then Exit Sub

        ' When there is no data array, the grid user data holds Cell objects rather than
        ' QueryTableCell objects, so the Cell-based method handles it.
        If mvarDataArray Is Nothing Then
            ShowMaxMinDataFast(MyGridControl)
        Else

            Dim row_col As Integer
            Dim MinStyle As C1.Win.C1FlexGrid.CellStyle

            ' Zeroing the sum counts makes every scan loop below run to the last row and column of
            ' the grid.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            ' The grid is sized to the data plus the fixed header area, so the loops can index
            ' from the fixed counts up to Count - 1. For example, 5 data columns and 1 fixed
            ' column give Cols.Count 6, and the column loop runs over 1 to 5.
            With MyGridControl
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount
            End With

            ' The named style is created only once per grid and reused afterwards. Changing the
            ' font or colours here therefore does not affect a grid that already holds the style.
            If Not MyGridControl.Styles("QueryMaxStyle") Is Nothing Then
                MaxStyle = MyGridControl.Styles("QueryMaxStyle")
            Else
                MaxStyle = MyGridControl.Styles.Add("QueryMaxStyle")
                MaxStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                MaxStyle.BackColor = Red
                MaxStyle.ForeColor = White
                MaxStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            End If

            If Not MyGridControl.Styles("QueryMinStyle") Is Nothing Then
                MinStyle = MyGridControl.Styles("QueryMinStyle")
            Else
                MinStyle = MyGridControl.Styles.Add("QueryMinStyle")
                MinStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
                MinStyle.BackColor = Blue
                MinStyle.ForeColor = White
                MinStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            End If

            Dim cs As C1.Win.C1FlexGrid.CellStyle

            Dim qm As QueryMeasure = Nothing
            Dim strError As String = ""
            ' Only the two axis positions below are handled; any other position leaves the cell
            ' styles as they were and only re-enables redraw.
            Select Case MeasuresAxisPosition
                ' Measures lie along the columns, so each grid column holds one measure and its
                ' extremes are taken down its rows.
                Case Enums.packAxisPosition.leftOfAxis0 'At columns
                    Try
                        With MyGridControl
                            ' Repainting stays off during the per-cell style changes and is turned
                            ' back on after the Select.
                            .Redraw = False
                            Dim fixed_columns As Integer
                            Dim fixed_rows As Integer
                            AllowMerge(MyGridControl)
                            'First Scan on Columns
                            fixed_rows = mvarFixedRowCount
                            Dim Maximum, Minimum As Double
                            ' Outer loop over data columns. The inner variable named fixed_columns
                            ' is used as the row index in this case.
                            For row_col = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                ' These sentinels make the first numeric value replace both
                                ' bounds. If a column has no numeric cell, they stay as set, and
                                ' the second pass styles nothing in it.
                                Minimum = 1.0E+30
                                Maximum = -1.0E+30
                                For fixed_columns = fixed_rows To .Rows.Count - mvarSumRowCount - 1
                                    ' Hidden rows take no part in the extremes and get no style,
                                    ' so filtering rows out changes which cells are marked.
                                    If Not MyGridControl.Rows(fixed_columns).Visible Then Continue For
                                    ' User data that is missing or not numeric is skipped. Only
                                    ' cells whose IsNumericCell is true count toward the bounds.
                                    Dim qtc As QueryTableCell = CType(MyGridControl.GetUserData(fixed_columns, row_col), QueryTableCell)
                                    If Not qtc Is Nothing AndAlso qtc.IsNumericCell Then
                                        If Minimum > CDbl(qtc.ValueOriginal) Then Minimum = CDbl(qtc.ValueOriginal)
                                        If Maximum < CDbl(qtc.ValueOriginal) Then Maximum = CDbl(qtc.ValueOriginal)
                                    End If
                                Next

                                ' Second pass over the same rows, now with the final bounds for
                                ' this column.
                                For fixed_columns = fixed_rows To .Rows.Count - mvarSumRowCount - 1
                                    If Not MyGridControl.Rows(fixed_columns).Visible Then Continue For
                                    Dim qtc As QueryTableCell = CType(MyGridControl.GetUserData(fixed_columns, row_col), QueryTableCell)
                                    If Not qtc Is Nothing AndAlso qtc.IsNumericCell Then
                                        cs = Nothing
                                        ' The minimum is tested first, so when a column holds a
                                        ' single numeric value or all values are equal, those
                                        ' cells get the minimum style and never the maximum. Ties
                                        ' are all marked: for 3, 7, 7, 1, the cell with 1 gets
                                        ' MinStyle, both 7s get MaxStyle, and the 3 takes the
                                        ' ordinary path.
                                        If Minimum = CDbl(qtc.ValueOriginal) Then
                                            ' ReturnCellStyle receives the shared minimum style
                                            ' and a name prefix, and the result is applied only
                                            ' when it is not Nothing.
                                            cs = ReturnCellStyle(MyGridControl, qtc.QueryMeasure, fixed_columns, row_col, MinStyle, "This_This_" & "data_Bit_Min_")
                                            If Not cs Is Nothing Then .SetCellStyle(fixed_columns, row_col, cs)
                                        ElseIf Maximum = CDbl(qtc.ValueOriginal) Then
                                            cs = ReturnCellStyle(MyGridControl, qtc.QueryMeasure, fixed_columns, row_col, MaxStyle, "This_This_" & "data_Bit_Max_")
                                            If Not cs Is Nothing Then .SetCellStyle(fixed_columns, row_col, cs)
                                        Else
                                            ' Cells that are neither extreme get their ordinary
                                            ' measure style under the "My_Style_" prefix.
                                            GetAndSetCellStyle(MyGridControl, qtc.QueryMeasure, fixed_columns, row_col, "My_Style_")
                                        End If
                                    End If
                                Next
                            Next
                            ' The filter is switched on before the formatted full view is
                            ' refreshed with an empty argument.
                            SetFiltersOnGridOn(MyGridControl)
                            'See if we need to redraw the grid to get only selected data
                            SetFullViewFilterFormatedView(MyGridControl, "")
                        End With
                    Catch ex As Exception
                        ' Failures are reported through ErrorMessage with the view and axis name
                        ' and are not rethrown, so the caller continues and redraw is still turned
                        ' back on.
                        ErrorMessage("Max Min - Full View", ex.Message, "Axis 0")
                    End Try
                ' Measures lie along the rows, so extremes are taken across each row's data
                ' columns.
                Case Enums.packAxisPosition.leftOfAxis1 'At rows
                    Try
                        With MyGridControl
                            .Redraw = False
                            Dim fixed_columns, fixed_rows As Integer
                            AllowMerge(MyGridControl)
                            Dim Maximum, Minimum As Double
                            'First scan on Rows
                            fixed_rows = mvarFixedRowCount
                            ' Here the outer loop walks rows and the variable named fixed_columns
                            ' walks columns. Unlike the axis-0 case, there is no visibility check.
                            For row_col = fixed_rows To .Rows.Count - mvarSumRowCount - 1
                                Minimum = 1.0E+30
                                Maximum = -1.0E+30
                                For fixed_columns = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    Dim qtc As QueryTableCell = CType(MyGridControl.GetUserData(row_col, fixed_columns), QueryTableCell)
                                    If Not qtc Is Nothing AndAlso qtc.IsNumericCell Then
                                        If Minimum > CDbl(qtc.ValueOriginal) Then Minimum = CDbl(qtc.ValueOriginal)
                                        If Maximum < CDbl(qtc.ValueOriginal) Then Maximum = CDbl(qtc.ValueOriginal)
                                    End If
                                Next
                                For fixed_columns = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    Dim qtc As QueryTableCell = CType(MyGridControl.GetUserData(row_col, fixed_columns), QueryTableCell)
                                    If Not qtc Is Nothing AndAlso qtc.IsNumericCell Then
                                        cs = Nothing
                                        ' Same order as the column case: a tie between minimum and
                                        ' maximum resolves to the minimum style.
                                        If Minimum = CDbl(qtc.ValueOriginal) Then
                                            cs = ReturnCellStyle(MyGridControl, qtc.QueryMeasure, row_col, fixed_columns, MinStyle, "This_This_" & "data_Bit_Min_")
                                            If Not cs Is Nothing Then .SetCellStyle(row_col, fixed_columns, cs)
                                        ElseIf Maximum = CDbl(qtc.ValueOriginal) Then
                                            cs = ReturnCellStyle(MyGridControl, qtc.QueryMeasure, row_col, fixed_columns, MaxStyle, "This_This_" & "data_Bit_Max_")
                                            If Not cs Is Nothing Then .SetCellStyle(row_col, fixed_columns, cs)
                                        Else
                                            GetAndSetCellStyle(MyGridControl, qtc.QueryMeasure, row_col, fixed_columns, "My_Style_")
                                        End If
                                    End If

                                Next
                            Next

                            ' This axis ends with the grid filter turned off, whereas the column
                            ' case turns it on.
                            SetFiltersOnGridOff(MyGridControl)
                        End With
                    Catch ex As Exception
                        ErrorMessage("Max Min - Full View", ex.Message, "Axis 1")
                    End Try
            End Select
            ' Runs after either case, including after a caught error, so the grid repaints with
            ' the new styles.
            MyGridControl.Redraw = True
        End If
    End Sub

    ''' <summary>
    ''' Compares Cell values instead of QueryTableCell values. Each cell's measure is found through
    ''' GetFastQueryMeasure, and the first pass also writes the numeric value and a measure format
    ''' into the grid before the extremes are styled.
    ''' </summary>
    Friend Sub ShowMaxMinDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        'This is the show max min data with high improvements on speed

        Dim MaxStyle As C1.Win.C1FlexGrid.CellStyle
        Dim MinStyle As C1.Win.C1FlexGrid.CellStyle

        If mvarColumnAxis Is Nothing Then Exit Sub

        ' Same sizing as the QueryTableCell path, so both methods scan the same grid extent.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0
        With MyGridControl
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount
        End With

        ' These are the same shared grid style names as in ShowMaxMinData, so either method reuses
        ' a style created by the other.
        If Not MyGridControl.Styles("QueryMaxStyle") Is Nothing Then
            MaxStyle = MyGridControl.Styles("QueryMaxStyle")
        Else
            MaxStyle = MyGridControl.Styles.Add("QueryMaxStyle")
            MaxStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
            MaxStyle.BackColor = Red
            MaxStyle.ForeColor = White
            MaxStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        End If

        If Not MyGridControl.Styles("QueryMinStyle") Is Nothing Then
            MinStyle = MyGridControl.Styles("QueryMinStyle")
        Else
            MinStyle = MyGridControl.Styles.Add("QueryMinStyle")
            MinStyle.Font = New System.Drawing.Font(MyGridControl.Font, System.Drawing.FontStyle.Bold)
            MinStyle.BackColor = Blue
            MinStyle.ForeColor = White
            MinStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

        End If

        Select Case MeasuresAxisPosition
            Case Enums.packAxisPosition.leftOfAxis0 'At columns
                Try
                    Dim row_col As Integer
                    Dim fixed_columns As Integer
                    Dim fixed_rows As Integer
                    With MyGridControl
                        .Redraw = False
                        AllowMerge(MyGridControl)


                        ' The partial filtered view is set up before scanning, so the visibility
                        ' checks below see the rows it leaves shown.
                        SetPartialViewFilterFormatedView(MyGridControl, "")
                        'First Scan on Columns
                        fixed_rows = mvarFixedRowCount
                        Dim Maximum, Minimum As Double
                        ' Outer loop over data columns, with fixed_columns as the row index, as in
                        ' the QueryTableCell path.
                        For row_col = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                            Minimum = 1.0E+30
                            Maximum = -1.0E+30
                            For fixed_columns = fixed_rows To .Rows.Count - mvarSumRowCount - 1
                                Dim mycell As Cell
                                Dim qmc As QueryMeasure = Nothing
                                mycell = Nothing
                                qmc = Nothing
                                ' Hidden rows are skipped in both passes of this case.
                                If Not (.Rows(fixed_columns).Visible) Then Continue For
                                ' The exact runtime type must be Cell. Empty user data and any
                                ' other type, including a type derived from Cell, are skipped.
                                If .GetUserData(fixed_columns, row_col) Is Nothing OrElse CType(.GetUserData(fixed_columns, row_col), System.Object).GetType IsNot GetType(Cell) Then Continue For
                                mycell = CType(.GetUserData(fixed_columns, row_col), Cell)
                                ' Reading Value is attempted once on its own; if the read throws,
                                ' the cell is skipped before any conversion or styling.
                                Try
                                    If Not mycell.Value Is Nothing Then
                                    End If
                                Catch ex As Exception
                                    Continue For
                                End Try
                                ' A measure is looked up only for cells with a value, and only
                                ' measures flagged IsNumeric take part.
                                If Not mycell Is Nothing AndAlso Not mycell.Value Is Nothing Then qmc = GetFastQueryMeasure(MyGridControl, fixed_columns, row_col)
                                If Not qmc Is Nothing AndAlso qmc.IsNumeric Then
                                    If Minimum > CDbl(mycell.Value) Then Minimum = CDbl(mycell.Value)
                                    If Maximum < CDbl(mycell.Value) Then Maximum = CDbl(mycell.Value)
                                    ' Writes the converted number into the cell, so the grid shows
                                    ' a Double that the style's format below can shape.
                                    .Item(fixed_columns, row_col) = CDbl(mycell.Value)
                                    ' Keeps any style already on the cell. Otherwise it reuses or
                                    ' adds one style per measure name, so cells of the same
                                    ' measure share a single style object.
                                    Dim cs As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(fixed_columns, row_col)
                                    If cs Is Nothing Then
                                        If Not .Styles("diss_data_cell_" & qmc.MeasureName) Is Nothing Then
                                            cs = .Styles("diss_data_cell_" & qmc.MeasureName)
                                        Else
                                            cs = .Styles.Add("diss_data_cell_" & qmc.MeasureName)
                                        End If
                                    End If
                                    ' The format is set on that shared style, so every cell using
                                    ' it shows this measure's format.
                                    cs.Format = qmc.FormatStringToUse
                                    .SetCellStyle(fixed_columns, row_col, cs)
                                End If
                            Next
                            ' Second pass for this column applies the minimum or maximum style;
                            ' other cells keep the style from the first pass.
                            For fixed_columns = fixed_rows To .Rows.Count - mvarSumRowCount - 1
                                If Not .Rows(fixed_columns).Visible Then Continue For
                                Dim mycell As Cell
                                Dim qmc As QueryMeasure = Nothing
                                Dim cs As C1.Win.C1FlexGrid.CellStyle = Nothing
                                mycell = Nothing
                                qmc = Nothing
                                If .GetUserData(fixed_columns, row_col) Is Nothing OrElse CType(.GetUserData(fixed_columns, row_col), System.Object).GetType IsNot GetType(Cell) Then Continue For
                                mycell = CType(.GetUserData(fixed_columns, row_col), Cell)
                                Try
                                    If Not mycell.Value Is Nothing Then
                                    End If
                                Catch ex As Exception
                                    Continue For
                                End Try
                                If Not mycell Is Nothing AndAlso Not mycell.Value Is Nothing Then qmc = GetFastQueryMeasure(MyGridControl, fixed_columns, row_col)
                                If Not qmc Is Nothing AndAlso qmc.IsNumeric Then
                                    ' Equal values resolve to the minimum first, as in the other
                                    ' method. The results here are applied without a Nothing
                                    ' check.
                                    If Minimum = CDbl(mycell.Value) Then
                                        cs = ReturnCellStyle(MyGridControl, qmc, fixed_columns, row_col, MinStyle, "This_This_" & "data_Bit_Min_")
                                        .SetCellStyle(fixed_columns, row_col, cs)
                                    ElseIf Maximum = CDbl(mycell.Value) Then
                                        cs = ReturnCellStyle(MyGridControl, qmc, fixed_columns, row_col, MaxStyle, "This_This_" & "data_Bit_Max_")
                                        .SetCellStyle(fixed_columns, row_col, cs)
                                    End If
                                End If
                            Next
                        Next
                    End With
                    ' Reached only when the scan finishes. An exception jumps to the Catch and
                    ' skips turning the filter on.
                    SetFiltersOnGridOn(MyGridControl)

                    ' Leaves the Select from inside the Try once the column case succeeds.
                    Exit Select
                Catch ex As Exception
                    ' Errors are only reported, and execution falls through to re-enable redraw.
                    ErrorMessage("Max Min - Fast View", ex.Message, "Axis 0")
                End Try
            Case Enums.packAxisPosition.leftOfAxis1 'At rows
                Try
                    With MyGridControl
                        Dim fixed_columns, fixed_rows As Integer
                        Dim row_col As Integer
                        Dim Maximum, Minimum As Double
                        Dim cs As C1.Win.C1FlexGrid.CellStyle
                        ' Unlike the column case, this case calls neither AllowMerge nor the
                        ' partial-view setup before scanning.
                        .Redraw = False


                        fixed_rows = mvarFixedRowCount
                        'First scan on Rows
                        For row_col = fixed_rows To .Rows.Count - mvarSumRowCount - 1
                            Minimum = 1.0E+30
                            Maximum = -1.0E+30
                            ' Scans the data columns of the current row. This case checks no row
                            ' or column visibility.
                            For fixed_columns = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Dim mycell As Cell = Nothing
                                Dim qmc As QueryMeasure = Nothing
                                mycell = Nothing
                                qmc = Nothing
                                ' Same exact-type filter on Cell as in the column case.
                                If .GetUserData(row_col, fixed_columns) Is Nothing OrElse CType(.GetUserData(row_col, fixed_columns), System.Object).GetType IsNot GetType(Cell) Then Continue For
                                mycell = CType(.GetUserData(row_col, fixed_columns), Cell)
                                Try
                                    If Not mycell.Value Is Nothing Then
                                    End If
                                Catch ex As Exception
                                    Continue For
                                End Try
                                If Not mycell Is Nothing AndAlso Not mycell.Value Is Nothing Then qmc = GetFastQueryMeasure(MyGridControl, row_col, fixed_columns)
                                If Not qmc Is Nothing AndAlso qmc.IsNumeric Then
                                    If Minimum > CDbl(mycell.Value) Then Minimum = CDbl(mycell.Value)
                                    If Maximum < CDbl(mycell.Value) Then Maximum = CDbl(mycell.Value)
                                    ' Same first-pass write as the column case, but with the
                                    ' "diss_data_" style prefix instead of "diss_data_cell_".
                                    .Item(row_col, fixed_columns) = CDbl(mycell.Value)
                                    cs = .GetCellStyle(row_col, fixed_columns)
                                    If cs Is Nothing Then
                                        If Not .Styles("diss_data_" & qmc.MeasureName) Is Nothing Then
                                            cs = .Styles("diss_data_" & qmc.MeasureName)
                                        Else
                                            cs = .Styles.Add("diss_data_" & qmc.MeasureName)
                                        End If
                                    End If
                                    ' A measure with no format string falls back to "n", the
                                    ' standard .NET numeric format with group separators.
                                    If qmc.FormatStringToUse <> "" Then
                                        cs.Format = qmc.FormatStringToUse
                                    Else
                                        cs.Format = "n"
                                    End If
                                    If Not cs Is Nothing Then .SetCellStyle(row_col, fixed_columns, cs)
                                End If
                            Next
                            ' Cleared so the second pass does not start from a style left over
                            ' from the last cell of the first pass.
                            cs = Nothing
                            For fixed_columns = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Dim mycell As Cell = Nothing
                                Dim qmc As QueryMeasure = Nothing
                                mycell = Nothing
                                qmc = Nothing
                                If .GetUserData(row_col, fixed_columns) Is Nothing OrElse CType(.GetUserData(row_col, fixed_columns), System.Object).GetType IsNot GetType(Cell) Then Continue For
                                mycell = CType(.GetUserData(row_col, fixed_columns), Cell)
                                Try
                                    If Not mycell.Value Is Nothing Then
                                    End If
                                Catch ex As Exception
                                    Continue For
                                End Try
                                If Not mycell Is Nothing AndAlso Not mycell.Value Is Nothing Then qmc = GetFastQueryMeasure(MyGridControl, row_col, fixed_columns)
                                If Not qmc Is Nothing AndAlso qmc.IsNumeric Then
                                    cs = Nothing
                                    ' The style prefixes here differ from the column case's
                                    ' "data_Bit" ones, so the styles returned for rows and columns
                                    ' are kept under different names.
                                    If Minimum = CDbl(mycell.Value) Then
                                        cs = ReturnCellStyle(MyGridControl, qmc, row_col, fixed_columns, MinStyle, "This_This__min_value_")
                                        If Not cs Is Nothing Then
                                            .SetCellStyle(row_col, fixed_columns, cs)
                                            ' The bold extreme font can be taller than the row, so
                                            ' the row grows to the font height plus
                                            ' RowHeightConstant. It is never shrunk.
                                            If cs.Font.Height + Me.RowHeightConstant > .Rows(row_col).Height Then .Rows(row_col).Height = cs.Font.Height + Me.RowHeightConstant
                                        End If
                                    ElseIf Maximum = CDbl(mycell.Value) Then
                                        cs = ReturnCellStyle(MyGridControl, qmc, row_col, fixed_columns, MaxStyle, "This_This__max_value_")
                                        If Not cs Is Nothing Then
                                            .SetCellStyle(row_col, fixed_columns, cs)
                                            If cs.Font.Height + Me.RowHeightConstant > .Rows(row_col).Height Then .Rows(row_col).Height = cs.Font.Height + Me.RowHeightConstant
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End With
                    ' As in ShowMaxMinData, the row layout ends with the grid filter switched off.
                    SetFiltersOnGridOff(MyGridControl)
                Catch ex As Exception
                    ErrorMessage("Max Min - Full View", ex.Message, "Axis 1")
                End Try
        End Select
        ' Turns repainting back on after any case or caught error, because the earlier calls set
        ' Redraw to False.
        MyGridControl.Redraw = True

    End Sub

End Class
End Namespace
