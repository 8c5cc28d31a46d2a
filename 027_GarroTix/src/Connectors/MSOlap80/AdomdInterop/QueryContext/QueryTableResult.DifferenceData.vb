' Turns a query table already loaded into a C1FlexGrid into a change view. For each measure,
' consecutive cells of that measure are replaced by their relative change from the previous cell:
' along each row when measures sit on axis 0, down each column when they sit on axis 1. An extra
' totals row or column is then filled and differenced the same way. Cell data is read from the
' QueryTableCell objects stored as grid user data, and each computed change is also written back
' to the matching cell of mvarDataArray through PercentInSet. Without mvarDataArray the work goes
' to ShowDifferenceDataFast instead.
Imports C1.Win.C1FlexGrid
Imports GarroTix.CP3.Expressions
Imports GarroTix.AdomdInterop
Imports GarroTix.MiniGraph.Grids

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


#Region " Private Procedure(s) for internal use only "

        ''' <summary>
        ''' Every data cell is read through GetUserData, so the grid must already hold
        ''' QueryTableCell user data before this is called. The method resizes the grid by one
        ''' totals row or column and rewrites values and styles in place.
        ''' </summary>
        Private Sub ShowDifferenceData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim cstyle1, cstyle2, cstyle3, cstyle4, cstyleFMH, cstyleFMV As CellStyle
            Dim cstyle2drD As CellStyle
            Dim msCounter, rwIn, clIn, cl As Integer
            ' Each DifferenceSetter holds one cell's grid row, grid column and value. Lists of
            ' them are walked in pairs, so each entry is compared with the entry before it.
            Dim dfvar1, dfvar2 As DifferenceSetter
            Dim tmpDiff As Integer
            Dim valB As Double
            Dim valExceptionExists As Boolean
            Dim sdIn As Integer
            Dim isMeasureCell As Boolean
            Dim valResult As Double
            Dim crntCellT As QueryTableCell
            Dim arlist, arlist2, arlist2dr As ArrayList 'collection of DifferenceSetter objects

            ' Without a column axis the grid is left exactly as it is.
            If mvarColumnAxis Is Nothing Then
                Return
            End If

            'Check DENSE/SPARSE Satus
            If mvarDataArray Is Nothing Then
                ' Nothing below runs on this path. The branch below needs mvarDataArray, because
                ' computed changes are stored into its cells.
                ShowDifferenceDataFast(MyGridControl)
            Else

                ' The totals counters are reset on every call, so an extra row or column from an
                ' earlier layout is not carried into the sizing below.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                If mvarColumnAxis Is Nothing Then
                    Exit Sub
                End If
                ' Position 0 reserves one extra row at the bottom for column totals, and position
                ' 1 reserves one extra column at the right for row totals. Any other position adds
                ' neither, and the later Select does no work.
                Select Case Me.MeasuresAxisPosition
                    Case 0
                        mvarSumRowCount = 1
                        mvarSumColumnCount = 0
                    Case 1
                        mvarSumRowCount = 0
                        mvarSumColumnCount = 1
                    Case Else

                End Select
                With MyGridControl
                    ' Sizing example: 6 data columns, 2 fixed columns and measures on axis 1 give
                    ' 6 + 2 + 1 = 9 columns. The last one, index 8 = mvarColumnCount +
                    ' mvarFixedColumnCount, holds the row totals.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    ' In the axis 0 layout the totals row is the last row, at index mvarRowCount +
                    ' mvarFixedRowCount. The data loops below stop before it by subtracting
                    ' mvarSumRowCount.
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With

                'PERFORM Differences

                cstyle2 = StyleBottom(MyGridControl, _
                "QueryDifferenceBottomStyle")

                ' cstyle2, built just above from the bottom style, is the base that every totals
                ' cell style is created from in both layouts.
                cstyle3 = StyleRight(MyGridControl, _
                "QueryDifferenceRightStyle")

                cstyle4 = StyleRightBottom(MyGridControl, _
                "QueryDifferenceRightBottomStyle")

                ' cstyleFMV goes to the fixed-column setup used when measures are on axis 0, and
                ' cstyleFMH to the fixed-row setup used when they are on axis 1.
                cstyleFMH = StyleFixedExtraCol(MyGridControl, _
                "TableExtraColumnHeaderStyle")

                cstyleFMV = StyleFixedExtraRow(MyGridControl, _
                "TableExtraRowHeaderStyle")

                Select Case Me.MeasuresAxisPosition
                    Case 0
                        ' Check if MEASURES are in COLUMNS or in ROWS

                        ' 1. In COLUMNS OK

                        Try
                            With MyGridControl

                                ' Redraw stays off for the whole rewrite. It is turned back on by
                                ' the Catch below or after the outer Select.
                                .Redraw = False
                                AllowMerge(MyGridControl)

                                ' Called with the localized difference caption before any data
                                ' cell is changed.
                                MeasuresInCOLSsetFixedCols(MyGridControl, cstyleFMV, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE)

                                ' measures one by one
                                For msCounter = 0 To Me.QueryMeasures.Count - 1

                                    ' Get Fixed Rows Count
                                    sdIn = Me.mvarFixedRowCount

                                    ' The loop stops before the extra totals row. Hidden rows are
                                    ' skipped, so filtered-out rows get no changes, and in the
                                    ' totals pass they add nothing to the sums.
                                    For rwIn = sdIn To .Rows.Count - Me.mvarSumRowCount - 1

                                        If MyGridControl.Rows(rwIn).Visible = False Then
                                            Continue For
                                        End If

                                        ' A new list is made for each row and each measure. It
                                        ' collects, left to right, only the cells of the current
                                        ' measure, so pairs are compared across columns and never
                                        ' across rows or measures.
                                        arlist = New ArrayList()

                                        For clIn = Me.mvarFixedColumnCount To _
                                           .Cols.Count - Me.mvarSumColumnCount - 1
                                            crntCellT = MyGridControl.GetUserData(rwIn, clIn)

                                            If crntCellT IsNot Nothing Then

                                                ' Matching by measure name separates measures that
                                                ' share a row, so a measure is only compared with
                                                ' its own earlier cells.
                                                If crntCellT.CellMeasure.Equals(QueryMeasures(msCounter).MeasureName) Then

                                                    ' Add Logic for MEASURES in Columns

                                                    dfvar1 = New DifferenceSetter
                                                    ' The cell's original row and column are used later
                                                    ' both as grid coordinates and as indices into
                                                    ' mvarDataArray, so they must address the same cell
                                                    ' in both.
                                                    dfvar1.Row = crntCellT.CellRowOriginal
                                                    dfvar1.Column = crntCellT.CellColumnOriginal

                                                    ' Non-numeric cells are still added, which keeps
                                                    ' list positions in step with the columns, but their
                                                    ' Value is not assigned here.
                                                    If crntCellT.IsNumericCell Then
                                                        dfvar1.Value = CDbl(crntCellT.ValueOriginal)
                                                        ' For numeric cells, PercentInSet is first set to
                                                        ' the raw value. Only cells that later get a
                                                        ' computable change have it overwritten, so the
                                                        ' first cell and cells with a zero predecessor keep
                                                        ' the raw value.
                                                        crntCellT.PercentInSet = CDbl(crntCellT.ValueOriginal)
                                                    End If

                                                    arlist.Add(dfvar1)

                                                End If
                                            End If

                                        Next clIn

                                        ' The full-row test uses floating division. With 6 data
                                        ' columns and 2 measures, the row qualifies only when it
                                        ' yields exactly 3 cells. With 7 columns and 2 measures
                                        ' the target is 3.5, which no count matches, so the
                                        ' partial branch below is taken. A single cell never
                                        ' qualifies.
                                        If arlist.Count > 1 AndAlso arlist.Count = CDbl(mvarColumnCount / QueryMeasures.Count) Then

                                            'Use these array list objects in order to change settings
                                            For cl = 1 To 1
                                                ' This single pass handles only entry 0, and dfvar1
                                                ' and dfvar2 both point at it. Having no
                                                ' predecessor, it keeps its raw value and gets a
                                                ' per-measure style with the measure's own format
                                                ' instead of a percentage.
                                                dfvar1 = CType(arlist(cl - 1), DifferenceSetter)
                                                dfvar2 = CType(arlist(cl - 1), DifferenceSetter)

                                                If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then
                                                    ' For the first entry valB is just the raw value.
                                                    valB = CDbl(dfvar2.Value)
                                                    cstyle1 = .GetCellStyle(dfvar2.Row, dfvar2.Column)

                                                    If Me.QueryMeasures(msCounter).IsNumeric Then
                                                        ' Double.Equals treats NaN as equal to NaN, unlike
                                                        ' the = operator, so this test does catch a NaN
                                                        ' value and blanks the cell.
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                        End If
                                                    End If

                                                    If Not cstyle1 Is Nothing Then

                                                        ' The per-measure style is created once from the
                                                        ' first cell's current style and then reused on
                                                        ' later rows and later calls.
                                                        If Not .Styles("This_This_data_Diff_SBot_First_" + Me.QueryMeasures(msCounter).MeasureName) Is Nothing Then
                                                            cstyle2drD = .Styles("This_This_data_Diff_SBot_First_" + Me.QueryMeasures(msCounter).MeasureName)
                                                        Else
                                                            cstyle2drD = .Styles.Add("This_This_data_Diff_SBot_First_" + Me.QueryMeasures(msCounter).MeasureName, cstyle1)
                                                        End If

                                                        ' FormatStringToUse is reapplied on every pass, so a
                                                        ' change to the measure's format reaches the reused
                                                        ' style.
                                                        cstyle2drD.Format = Me.QueryMeasures(msCounter).FormatStringToUse()

                                                        .SetCellStyle(dfvar2.Row, dfvar2.Column, cstyle2drD)

                                                    End If
                                                End If
                                            Next
                                            ' Worked example for values 200, 250, 0: 250/200 - 1 =
                                            ' 0.25, shown as 25.00%. The drop from 250 to 0 gives
                                            ' -1, shown as -100.00%. A zero predecessor gives NaN
                                            ' and an empty cell.
                                            For cl = 1 To arlist.Count - 1
                                                dfvar1 = CType(arlist(cl - 1), DifferenceSetter)
                                                dfvar2 = CType(arlist(cl), DifferenceSetter)
                                                If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then
                                                    ' Division happens only with a nonzero predecessor.
                                                    ' A step from a nonzero value to zero is set to
                                                    ' exactly -1 rather than computed.
                                                    If Not CDbl(dfvar1.Value) = 0 Then
                                                        If Not CDbl(dfvar2.Value) = 0 Then
                                                            valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                        Else
                                                            valB = -1
                                                        End If
                                                    Else
                                                        ' A zero predecessor makes the change undefined. NaN
                                                        ' leads to an empty cell and leaves PercentInSet
                                                        ' holding the raw value set earlier.
                                                        valB = Double.NaN
                                                    End If

                                                    If Me.QueryMeasures(msCounter).IsNumeric Then
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                            ' The change is also stored on the QueryTableCell
                                                            ' held in mvarDataArray at the same coordinates, so
                                                            ' that array must cover every original row and
                                                            ' column collected above.
                                                            crntCellT = CType(mvarDataArray.GetValue(dfvar2.Row, dfvar2.Column), QueryTableCell)
                                                            crntCellT.PercentInSet = valB
                                                        End If

                                                        ' The cell's own style object is fetched and given a
                                                        ' percent format. The value is written again here
                                                        ' under the same NaN rule.
                                                        cstyle1 = .GetCellStyle(dfvar2.Row, dfvar2.Column)
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                        End If


                                                        If Not cstyle1 Is Nothing Then
                                                            cstyle1.Format = "0.00%"

                                                            .SetCellStyle(dfvar2.Row, dfvar2.Column, cstyle1)

                                                        End If
                                                    End If

                                                End If
                                            Next
                                        Else

                                            ' A partial row, where the measure does not fill every
                                            ' column slot, still gets pairwise changes. Its first
                                            ' cell is not touched, though, and no cell is restyled
                                            ' to percent in this branch.
                                            For cl = 1 To arlist.Count - 1
                                                dfvar1 = CType(arlist(cl - 1), DifferenceSetter)
                                                dfvar2 = CType(arlist(cl), DifferenceSetter)
                                                If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then

                                                    If Not CDbl(dfvar1.Value) = 0 Then
                                                        If Not CDbl(dfvar2.Value) = 0 Then
                                                            valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                        Else
                                                            valB = -1
                                                        End If
                                                    Else
                                                        valB = Double.NaN
                                                    End If

                                                    If Me.QueryMeasures(msCounter).IsNumeric Then
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                            crntCellT = CType(mvarDataArray.GetValue(dfvar2.Row, dfvar2.Column), QueryTableCell)
                                                            ' Only cells whose change is a real number update
                                                            ' PercentInSet in mvarDataArray.
                                                            crntCellT.PercentInSet = valB
                                                        End If
                                                    End If

                                                End If
                                            Next

                                        End If

                                    Next rwIn

                                Next msCounter
                                ' end For Each measure

                                'Create Set Totals also

                                For msCounter = 0 To Me.QueryMeasures.Count - 1

                                    ' Get Fixed Rows Count
                                    sdIn = Me.mvarFixedRowCount

                                    ' Totals pass: one list per measure gathers the column totals
                                    ' left to right, so they can be differenced like the data
                                    ' cells.
                                    arlist2dr = New ArrayList()

                                    For clIn = Me.mvarFixedColumnCount To _
                                        .Cols.Count - Me.mvarSumColumnCount - 1

                                        ' The sum and the found flag are reset for each column. A
                                        ' column with no cell of this measure writes no total and
                                        ' adds no list entry.
                                        valResult = 0
                                        valExceptionExists = False

                                        For rwIn = sdIn To _
                                        .Rows.Count - Me.mvarSumRowCount - 1

                                            ' Hidden rows are left out of the sum, matching the
                                            ' rows skipped in the difference pass.
                                            If MyGridControl.Rows(rwIn).Visible = False Then
                                                Continue For
                                            End If

                                            crntCellT = MyGridControl.GetUserData(rwIn, clIn)

                                            If crntCellT IsNot Nothing Then

                                                ' Only cells of the current measure are summed, so
                                                ' each column total belongs to a single measure.
                                                If crntCellT.CellMeasure.Equals(QueryMeasures(msCounter).MeasureName) Then
                                                    valExceptionExists = True

                                                    If crntCellT.IsNumericCell Then
                                                        ' Totals are built from ValueOriginal, not from the
                                                        ' grid's displayed values, so the changes written
                                                        ' above do not feed into the sums. Non-numeric cells
                                                        ' add nothing.
                                                        valResult = valResult + CDbl(crntCellT.ValueOriginal)
                                                    End If

                                                End If
                                            End If

                                        Next rwIn

                                        If valExceptionExists = True Then

                                            ' Totals within the first QueryMeasures.Count data
                                            ' columns get the measure's own format, since the
                                            ' first total in each list stays a raw sum. Columns
                                            ' past them get a percent format for the change
                                            ' written below. Example: with 2 fixed columns and 2
                                            ' measures, columns 2 and 3 keep the measure format
                                            ' and column 4 onward shows percent.
                                            If clIn < Me.mvarFixedColumnCount + _
                                            QueryMeasures.Count Then

                                                cstyle1 = Nothing

                                                If cstyle1 Is Nothing Then
                                                    If Not .Styles("This_This_data_Diff_SBot4_" + QueryMeasures(msCounter).MeasureName) Is Nothing Then
                                                        cstyle1 = .Styles("This_This_data_Diff_SBot4_" + QueryMeasures(msCounter).MeasureName)
                                                    Else
                                                        ' Both totals styles are created from the bottom
                                                        ' style cstyle2, once per measure name, and reused
                                                        ' after that.
                                                        cstyle1 = .Styles.Add("This_This_data_Diff_SBot4_" + QueryMeasures(msCounter).MeasureName, cstyle2)
                                                    End If
                                                End If

                                                cstyle1.Format = QueryMeasures(msCounter).FormatStringToUse
                                            Else

                                                cstyle1 = Nothing

                                                If cstyle1 Is Nothing Then
                                                    If Not .Styles("This_This_data_Diff_All4_" + QueryMeasures(msCounter).MeasureName) Is Nothing Then
                                                        cstyle1 = .Styles("This_This_data_Diff_All4_" + QueryMeasures(msCounter).MeasureName)
                                                    Else
                                                        cstyle1 = .Styles.Add("This_This_data_Diff_All4_" + QueryMeasures(msCounter).MeasureName, cstyle2)
                                                    End If
                                                End If

                                                cstyle1.Format = "0.00%"
                                            End If

                                            If QueryMeasures(msCounter).IsNumeric Then
                                                ' The total goes into the extra row at index
                                                ' mvarRowCount + mvarFixedRowCount, reserved by
                                                ' setting mvarSumRowCount to 1 above.
                                                .Item(mvarRowCount + mvarFixedRowCount, clIn) = valResult
                                            End If

                                            ' The setter records the total's position in the
                                            ' totals row so the pairwise step below can overwrite
                                            ' it.
                                            dfvar1 = New DifferenceSetter

                                            dfvar1.Row = mvarRowCount + mvarFixedRowCount
                                            dfvar1.Column = clIn
                                            dfvar1.Value = valResult

                                            arlist2dr.Add(dfvar1)

                                            .SetCellStyle(mvarRowCount + mvarFixedRowCount, clIn, cstyle1)

                                            ' The totals row grows to fit the style's font plus
                                            ' RowHeightConstant but is never shrunk here.
                                            If (cstyle1.Font.Height) + RowHeightConstant > .Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                                .Rows(mvarRowCount + mvarFixedRowCount).Height = cstyle1.Font.Height + RowHeightConstant
                                            End If

                                        End If

                                    Next clIn

                                    'GET CHANGE FOR CONSEQUTIVE ROW TOTALS
                                    If arlist2dr.Count > 1 AndAlso arlist2dr.Count = CDbl(mvarColumnCount / QueryMeasures.Count) Then

                                        ' Totals follow the same pairwise rule as the data cells:
                                        ' each total after the first is replaced by its change
                                        ' from the previous total, and the first keeps the raw
                                        ' sum. Totals are written to the grid only, and no
                                        ' PercentInSet is updated for them.
                                        For cl = 1 To arlist2dr.Count - 1
                                            dfvar1 = CType(arlist2dr(cl - 1), DifferenceSetter)
                                            dfvar2 = CType(arlist2dr(cl), DifferenceSetter)
                                            If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then
                                                ' Example: totals 1000 then 800 give 800/1000 - 1 =
                                                ' -0.2, shown as -20.00% in a percent-formatted
                                                ' column.
                                                If Not CDbl(dfvar1.Value) = 0 Then
                                                    If Not CDbl(dfvar2.Value) = 0 Then
                                                        valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                    Else
                                                        valB = -1
                                                    End If
                                                Else
                                                    valB = Double.NaN
                                                End If

                                                If QueryMeasures(msCounter).IsNumeric Then
                                                    If valB.Equals(Double.NaN) Then
                                                        .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                    Else
                                                        .Item(dfvar2.Row, dfvar2.Column) = valB
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Else
                                        ' A totals list that does not fill every column slot is
                                        ' differenced with the same rule as a full one.
                                        For cl = 1 To arlist2dr.Count - 1
                                            dfvar1 = CType(arlist2dr(cl - 1), DifferenceSetter)
                                            dfvar2 = CType(arlist2dr(cl), DifferenceSetter)
                                            If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then

                                                If Not CDbl(dfvar1.Value) = 0 Then
                                                    If Not CDbl(dfvar2.Value) = 0 Then
                                                        valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                    Else
                                                        valB = -1
                                                    End If
                                                Else
                                                    valB = Double.NaN
                                                End If

                                                If QueryMeasures(msCounter).IsNumeric Then
                                                    If valB.Equals(Double.NaN) Then
                                                        .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                    Else
                                                        .Item(dfvar2.Row, dfvar2.Column) = valB
                                                    End If
                                                End If

                                            End If
                                        Next
                                    End If

                                Next msCounter
                                ' measures one by one

                            End With

                            ' Filters are switched on and the formatted view is applied with the
                            ' "D" code only in this layout. The axis 1 layout switches filters off
                            ' instead.
                            SetFiltersOnGridOn(MyGridControl)
                            SetFullViewFilterFormatedView(MyGridControl, "D")
                            'Set Filters Perform Set Totals/etc.

                        Catch exError As Exception
                            ' Any failure stops the rest of this layout, reports the message
                            ' tagged "Axis 0" and restores painting. Cells already rewritten stay
                            ' as they are.
                            ErrorMessage("Difference - Full View", exError.Message, "Axis 0")
                            MyGridControl.Redraw = True
                        End Try

                    ' Measures on axis 1: the same steps run down each column instead of along
                    ' each row, and the totals go into the extra column at the right.
                    Case 1
                        ' Check if MEASURES are in COLUMNS or in ROWS

                        ' 2. In ROWS OK
                        Try
                            With MyGridControl

                                .Redraw = False
                                AllowMerge(MyGridControl)

                                ' Called with cstyleFMH and the localized difference caption
                                ' before any data cell is changed.
                                MeasuresInROWSsetFixedRows(MyGridControl, cstyleFMH, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE)

                                For msCounter = 0 To Me.QueryMeasures.Count - 1

                                    sdIn = mvarFixedRowCount
                                    For clIn = Me.mvarFixedColumnCount To _
                                       .Cols.Count - Me.mvarSumColumnCount - 1
                                        valResult = 0
                                        tmpDiff = 0
                                        valExceptionExists = False
                                        isMeasureCell = False

                                        ' One list per column and measure collects the measure's
                                        ' cells from top to bottom, so each cell is compared with
                                        ' the one above it.
                                        arlist = New ArrayList()

                                        ' Unlike the axis 0 layout, this pass does not skip hidden
                                        ' rows, so every data row down the column takes part in
                                        ' the changes.
                                        For rwIn = sdIn To .Rows.Count - Me.mvarSumRowCount - 1

                                            ' Check if MEASURES are in COLUMNS or in ROWS

                                            crntCellT = CType(MyGridControl.GetUserData(rwIn, clIn), QueryTableCell)

                                            If Not crntCellT Is Nothing Then

                                                ' Matching by measure name keeps each measure's
                                                ' chain separate when several measures share a
                                                ' column.
                                                If crntCellT.CellMeasure.Equals(QueryMeasures(msCounter).MeasureName) Then
                                                    'measure is cell
                                                    dfvar1 = New DifferenceSetter
                                                    dfvar1.Row = crntCellT.CellRowOriginal
                                                    dfvar1.Column = crntCellT.CellColumnOriginal

                                                    If crntCellT.IsNumericCell Then
                                                        dfvar1.Value = CDbl(crntCellT.ValueOriginal)
                                                        ' As on axis 0, numeric cells first get their raw
                                                        ' value in PercentInSet. It is replaced only where a
                                                        ' real change is computed below.
                                                        crntCellT.PercentInSet = CDbl(crntCellT.ValueOriginal)
                                                    End If

                                                    arlist.Add(dfvar1)

                                                End If

                                            End If

                                        Next rwIn

                                        ' Full-column test: with 8 data rows and 2 measures, the
                                        ' column qualifies only when it holds exactly 4 cells of
                                        ' the measure. As on axis 0, the first entry then keeps
                                        ' its raw value and gets the per-measure format.
                                        If arlist.Count > 1 AndAlso arlist.Count = CDbl(mvarRowCount / QueryMeasures.Count) Then

                                            For cl = 1 To 1
                                                dfvar1 = CType(arlist(cl - 1), DifferenceSetter)
                                                dfvar2 = CType(arlist(cl - 1), DifferenceSetter)
                                                If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then
                                                    valB = CDbl(dfvar2.Value)
                                                    cstyle1 = .GetCellStyle(dfvar2.Row, dfvar2.Column)
                                                    If Me.QueryMeasures(msCounter).IsNumeric Then
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                        End If
                                                    End If
                                                    If Not cstyle1 Is Nothing Then

                                                        If Not .Styles("This_This_data_Diff_SBot_First_" + Me.QueryMeasures(msCounter).MeasureName) Is Nothing Then
                                                            cstyle2drD = .Styles("This_This_data_Diff_SBot_First_" + Me.QueryMeasures(msCounter).MeasureName)
                                                        Else
                                                            cstyle2drD = .Styles.Add("This_This_data_Diff_SBot_First_" + Me.QueryMeasures(msCounter).MeasureName, cstyle1)
                                                        End If

                                                        cstyle2drD.Format = Me.QueryMeasures(msCounter).FormatStringToUse()

                                                        .SetCellStyle(dfvar2.Row, dfvar2.Column, cstyle2drD)

                                                    End If
                                                End If
                                            Next

                                            For cl = 1 To arlist.Count - 1
                                                dfvar1 = CType(arlist(cl - 1), DifferenceSetter)
                                                dfvar2 = CType(arlist(cl), DifferenceSetter)
                                                If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then

                                                    ' Same change rule as on axis 0: a nonzero
                                                    ' predecessor and a nonzero value are divided, a
                                                    ' drop to zero gives -1, and a zero predecessor
                                                    ' gives NaN.
                                                    If Not CDbl(dfvar1.Value) = 0 Then
                                                        If Not CDbl(dfvar2.Value) = 0 Then
                                                            valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                        Else
                                                            valB = -1
                                                        End If
                                                    Else
                                                        valB = Double.NaN
                                                    End If

                                                    If Me.QueryMeasures(msCounter).IsNumeric Then
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                            crntCellT = CType(mvarDataArray.GetValue(dfvar2.Row, dfvar2.Column), QueryTableCell)
                                                            crntCellT.PercentInSet = valB
                                                        End If
                                                    End If

                                                    ' Here the percent format is applied whether or not
                                                    ' the measure is numeric. On axis 0 it is applied
                                                    ' only for numeric measures.
                                                    cstyle1 = .GetCellStyle(dfvar2.Row, dfvar2.Column)
                                                    If Not cstyle1 Is Nothing Then
                                                        cstyle1.Format = "0.00%"

                                                        .SetCellStyle(dfvar2.Row, dfvar2.Column, cstyle1)

                                                    End If

                                                End If
                                            Next
                                        Else

                                            ' Partial columns get values and PercentInSet updates
                                            ' but keep their existing styles, and their first cell
                                            ' is not touched.
                                            For cl = 1 To arlist.Count - 1
                                                dfvar1 = CType(arlist(cl - 1), DifferenceSetter)
                                                dfvar2 = CType(arlist(cl), DifferenceSetter)
                                                If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then

                                                    If Not CDbl(dfvar1.Value) = 0 Then
                                                        If Not CDbl(dfvar2.Value) = 0 Then
                                                            valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                        Else
                                                            valB = -1
                                                        End If
                                                    Else
                                                        valB = Double.NaN
                                                    End If

                                                    If Me.QueryMeasures(msCounter).IsNumeric Then
                                                        If valB.Equals(Double.NaN) Then
                                                            .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                        Else
                                                            .Item(dfvar2.Row, dfvar2.Column) = valB
                                                            crntCellT = CType(mvarDataArray.GetValue(dfvar2.Row, dfvar2.Column), QueryTableCell)
                                                            crntCellT.PercentInSet = valB
                                                        End If
                                                    End If


                                                End If
                                            Next

                                        End If


                                    Next clIn

                                Next msCounter ' end For Each measure

                                'Fix Total Also

                                'Add Row Total
                                For msCounter = 0 To Me.QueryMeasures.Count - 1
                                    ' Row totals pass: for each measure, one list collects, top to
                                    ' bottom, the totals of every data row that holds that
                                    ' measure.
                                    sdIn = mvarFixedRowCount

                                    arlist2 = New ArrayList()

                                    ' Hidden rows are included in this totals pass, as they are in
                                    ' the axis 1 difference pass.
                                    For rwIn = sdIn To .Rows.Count - Me.mvarSumRowCount - 1
                                        valResult = 0
                                        tmpDiff = 0
                                        valExceptionExists = False
                                        isMeasureCell = False

                                        For clIn = Me.mvarFixedColumnCount To _
                                            .Cols.Count - Me.mvarSumColumnCount - 1

                                            crntCellT = CType(MyGridControl.GetUserData(rwIn, clIn), QueryTableCell)

                                            If Not crntCellT Is Nothing Then

                                                If crntCellT.CellMeasure.Equals(QueryMeasures(msCounter).MeasureName) Then
                                                    valExceptionExists = True
                                                    If crntCellT.IsNumericCell Then
                                                        ' The sum uses ValueOriginal, so the changes just
                                                        ' written into the grid do not affect the row
                                                        ' totals.
                                                        valResult = valResult + CDbl(crntCellT.ValueOriginal)
                                                    End If
                                                End If

                                            End If

                                        Next clIn

                                        If valExceptionExists = True Then

                                            ' Rows within the first QueryMeasures.Count data rows
                                            ' keep the measure format and the rest get percent.
                                            ' For example, with 1 fixed row and 2 measures, rows 1
                                            ' and 2 keep the measure format.
                                            If rwIn < Me.mvarFixedRowCount + QueryMeasures.Count Then

                                                ' This value is replaced straight away by the lookup
                                                ' or creation below, which bases a new style on
                                                ' cstyle2.
                                                cstyle1 = cstyle2

                                                If Not .Styles("This_This_data_Diff_SBot112_" + QueryMeasures(msCounter).MeasureName) Is Nothing Then
                                                    cstyle1 = .Styles("This_This_data_Diff_SBot112_" + QueryMeasures(msCounter).MeasureName)
                                                Else
                                                    cstyle1 = .Styles.Add("This_This_data_Diff_SBot112_" + QueryMeasures(msCounter).MeasureName, cstyle2)
                                                End If

                                                cstyle1.Format = QueryMeasures(msCounter).FormatStringToUse
                                            Else

                                                cstyle1 = cstyle2

                                                If Not .Styles("This_This_data_Diff_All15_" + QueryMeasures(msCounter).MeasureName) Is Nothing Then
                                                    cstyle1 = .Styles("This_This_data_Diff_All15_" + QueryMeasures(msCounter).MeasureName)
                                                Else
                                                    cstyle1 = .Styles.Add("This_This_data_Diff_All15_" + QueryMeasures(msCounter).MeasureName, cstyle2)
                                                End If

                                                cstyle1.Format = "0.00%"
                                            End If

                                            If QueryMeasures(msCounter).IsNumeric Then
                                                ' Row totals go into the extra column at index
                                                ' mvarColumnCount + mvarFixedColumnCount, reserved
                                                ' by setting mvarSumColumnCount to 1.
                                                .Item(rwIn, mvarColumnCount + mvarFixedColumnCount) = valResult
                                            End If

                                            dfvar1 = New DifferenceSetter

                                            ' The setter keeps the row and the totals column so
                                            ' the pairwise step can overwrite this total.
                                            dfvar1.Row = rwIn
                                            dfvar1.Column = mvarColumnCount + mvarFixedColumnCount
                                            dfvar1.Value = valResult

                                            arlist2.Add(dfvar1)

                                            .SetCellStyle(rwIn, mvarColumnCount + mvarFixedColumnCount, cstyle1)

                                            ' Each data row is grown, never shrunk, to fit the
                                            ' totals cell's font plus RowHeightConstant.
                                            If (cstyle1.Font.Height) + RowHeightConstant > .Rows(rwIn).Height Then
                                                .Rows(rwIn).Height = (cstyle1.Font.Height) + RowHeightConstant
                                            End If


                                        End If

                                    Next 'rows

                                    ' The pairwise rule turns each row total after the first into
                                    ' its change from the previous total of the same measure.
                                    ' Example: 50 then 75 gives 75/50 - 1 = 0.5, shown as 50.00%.
                                    If arlist2.Count > 1 AndAlso arlist2.Count = CDbl(mvarRowCount / QueryMeasures.Count) Then

                                        For cl = 1 To arlist2.Count - 1
                                            dfvar1 = CType(arlist2(cl - 1), DifferenceSetter)
                                            dfvar2 = CType(arlist2(cl), DifferenceSetter)
                                            If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then

                                                If Not CDbl(dfvar1.Value) = 0 Then
                                                    If Not CDbl(dfvar2.Value) = 0 Then
                                                        valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                    Else
                                                        valB = -1
                                                    End If
                                                Else
                                                    valB = Double.NaN
                                                End If

                                                If Me.QueryMeasures(msCounter).IsNumeric Then
                                                    ' As elsewhere, a NaN change blanks the totals cell,
                                                    ' and no PercentInSet is updated for totals.
                                                    If valB.Equals(Double.NaN) Then
                                                        .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                    Else
                                                        .Item(dfvar2.Row, dfvar2.Column) = valB
                                                    End If
                                                End If

                                            End If
                                        Next
                                    Else
                                        ' A totals list that does not fill every row slot gets the
                                        ' same computation as a full one.
                                        For cl = 1 To arlist2.Count - 1
                                            dfvar1 = CType(arlist2(cl - 1), DifferenceSetter)
                                            dfvar2 = CType(arlist2(cl), DifferenceSetter)
                                            If Not dfvar1 Is Nothing AndAlso Not dfvar2 Is Nothing Then

                                                If Not CDbl(dfvar1.Value) = 0 Then
                                                    If Not CDbl(dfvar2.Value) = 0 Then
                                                        valB = CDbl(dfvar2.Value) / CDbl(dfvar1.Value) - 1
                                                    Else
                                                        valB = -1
                                                    End If
                                                Else
                                                    valB = Double.NaN
                                                End If

                                                If Me.QueryMeasures(msCounter).IsNumeric Then
                                                    If valB.Equals(Double.NaN) Then
                                                        .Item(dfvar2.Row, dfvar2.Column) = Nothing
                                                    Else
                                                        .Item(dfvar2.Row, dfvar2.Column) = valB
                                                    End If
                                                End If

                                            End If
                                        Next
                                    End If

                                Next msCounter

                            End With

                            ' This layout ends with the grid's filters switched off.
                            SetFiltersOnGridOff(MyGridControl)

                        Catch exError As Exception
                            ' A failure is reported tagged "Axis 1" and painting is restored.
                            ' Changes made before the failure remain.
                            ErrorMessage("Difference - Full View", exError.Message, "Axis 1")
                            MyGridControl.Redraw = True
                        End Try

                    ' No change view is built for any other position. Only the sizing and style
                    ' setup above have taken effect.
                    Case Else
                        'Nothing
                End Select
                ' Painting is restored on every path through this branch, including after a caught
                ' error where it was already set.
                MyGridControl.Redraw = True
            End If
        End Sub

#End Region

    End Class

End Namespace
