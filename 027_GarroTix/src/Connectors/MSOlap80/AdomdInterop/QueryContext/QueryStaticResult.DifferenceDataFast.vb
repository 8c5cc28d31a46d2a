' Fills a C1FlexGrid with a difference view of a static query result. In this view, each cell
' after the first of a measure along a row or column shows the relative change from the previous
' cell of the same measure, and an extra total line carries sums and the changes between them.
' ShowDifferenceDataFast_1 reads each data cell's QueryStaticReportCell from the grid's user data,
' so the grid must already hold those cells and match the row and column counts kept in the class
' fields. MeasureAxisPosition chooses between two mirrored passes: with measures in columns the
' work runs across each row and totals go in a bottom row, and with measures in rows it runs down
' each column and totals go in a right-hand column. Redraw is switched off during the pass and
' switched back on at the end, also after a caught error.
Option Explicit On
Option Strict On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

#Region "Difference fast view"

    ''' <summary>
    ''' Rebuilds the difference view in place on the given grid; the ByRef parameter is never
    ''' reassigned, only the grid's contents, sizes and styles change. The first phase turns data
    ''' cells into changes, and the second writes totals and changes between totals. The fields
    ''' mvarRowCount, mvarColumnCount, mvarFixedRowCount and mvarFixedColumnCount are read. The
    ''' fields mvarSumRowCount and mvarSumColumnCount are set here and keep every scan off the total
    ''' line.
    ''' </summary>
    Private Sub ShowDifferenceDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Without column hierarchies there is nothing to lay out, so the method returns before
        ' touching the grid or the sum counters.
        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        ' The sum counters are cleared first, so an axis position other than 0 or 1 sizes the grid
        ' with no total line at all and then draws nothing.
        mvarSumRowCount = 0
        Dim mCol1 As C1.Win.C1FlexGrid.CellStyle
        Dim mCol2 As C1.Win.C1FlexGrid.CellStyle
        Dim mCol6 As C1.Win.C1FlexGrid.CellStyle
        Dim mCol7 As C1.Win.C1FlexGrid.CellStyle
        Dim mcol8 As C1.Win.C1FlexGrid.CellStyle
        Dim mystyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        ' These two setters hold the earlier (a) and later (b) cell of each pair that is compared
        ' below.
        Dim mGroupaValueSetter As DifferenceSetter
        Dim mGroupbValueSetter As DifferenceSetter

        Dim RowIndex As Integer
        Dim mvalue As Double
        Dim mbool As Boolean
        Dim mint As Integer
        Dim mformattedValue As Boolean
        Dim mdbl As Double
        Dim ReportCell As QueryStaticReportCell
        'following change null error: Columns should be with items
        mvarSumColumnCount = 0
        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        ' Exactly one axis gets a single total line: measures in columns (0) add one bottom row,
        ' and measures in rows (1) add one right-hand column. Every scan below stops one short of
        ' that line.
        Select Case Me.MeasureAxisPosition

            Case 0

                mvarSumRowCount = 1
                mvarSumColumnCount = 0

            Case 1

                mvarSumRowCount = 0
                mvarSumColumnCount = 1

        End Select

        ' Grid size is the data lines plus the fixed header lines plus the total line. For
        ' example, on axis 1, 6 data columns and 2 fixed columns give 9 columns, with the total
        ' column at index 8.
        With MyGridControl
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
        End With

        ' Base styles are fetched under fixed names. mCol1 becomes the template for every total
        ' cell, mCol7 is used for the header columns on axis 0, and mCol6 for the header rows on
        ' axis 1.
        mCol1 = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
        mCol2 = StyleRight(MyGridControl, "QuerySumsRightStyle")
        mcol8 = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
        mCol6 = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        mCol7 = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case Me.MeasureAxisPosition

            Case 0 'measure in cols.

                ' Everything up to the filter calls runs inside one Try, so any error ends the
                ' whole axis 0 pass at the point where it happened.
                Try
                    'Grid to Redraw false
                    MyGridControl.Redraw = False

                    'Merge for Fast view table
                    AllowMerge(MyGridControl)
                    ' The header columns get the difference caption from the localization
                    ' resources before any data cell is changed.
                    Me.MeasuresInCOLSsetFixedCols(MyGridControl, mCol7, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE)

                    ' Each pass of this loop only touches cells whose measure name matches. With
                    ' two measures sharing the columns, each row is therefore processed twice, and
                    ' a chain of changes never mixes measures.
                    For mIndexOfMeasure As Integer = 0 To Me.QueryMeasures.Count - 1

                        ' Scans data rows only: from the first row after the fixed headers up to,
                        ' but not including, the total row.
                        For RowIndex = mvarFixedRowCount To MyGridControl.Rows.Count - mvarSumRowCount - 1

                            'Skipping invisible rows (the user wants to hide them).
                            If MyGridControl.Rows(RowIndex).Visible = False Then
                                Continue For
                            End If

                            ' Collects, left to right, one DifferenceSetter per matching cell in
                            ' this row. Each setter holds the cell position and the original
                            ' value, captured before any cell is overwritten. Later ratios
                            ' therefore always use the source values, never the percentages
                            ' already written.
                            Dim mValueSetterCol As New ArrayList

                            For mIndexOfCol As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - mvarSumColumnCount - 1

                                ' ReportCell is reset for every cell, so data read from a previous
                                ' cell can never carry over to a cell without user data.
                                ReportCell = Nothing
                                Dim ColMeasure As QueryMeasure = Nothing

                                ' Only user data whose runtime type is exactly
                                ' QueryStaticReportCell counts, because GetType Is rejects
                                ' subclasses. Header and empty cells without such data are left as
                                ' they are.
                                If Not MyGridControl.GetUserData(RowIndex, mIndexOfCol) Is Nothing AndAlso CType(MyGridControl.GetUserData(RowIndex, mIndexOfCol), Object).GetType Is GetType(QueryStaticReportCell) Then
                                    ReportCell = DirectCast(MyGridControl.GetUserData(RowIndex, mIndexOfCol), QueryStaticReportCell)
                                End If

                                ' Null cells yield no measure and drop out of the chain, so the
                                ' next non-null cell is compared with the previous non-null one.
                                ' For example, 100, null, 120 becomes 100, untouched, 20.00%.
                                If Not ReportCell Is Nothing AndAlso Not ReportCell.CellIsNull Then ColMeasure = Me.GetFastQueryMeasure(MyGridControl, RowIndex, mIndexOfCol)

                                ' Measures are matched by their name string, using the
                                ' case-sensitive comparison of String.Equals.
                                If Not ColMeasure Is Nothing AndAlso ColMeasure.MeasureName.Equals(Me.QueryMeasures(mIndexOfMeasure).MeasureName) Then
                                    mGroupaValueSetter = New DifferenceSetter
                                    mGroupaValueSetter.Row = RowIndex
                                    mGroupaValueSetter.Column = mIndexOfCol
                                    ' For a non-numeric measure the setter's Value stays at its
                                    ' default; only numeric measures copy CellValue.
                                    If ColMeasure.IsNumeric Then mGroupaValueSetter.Value = ReportCell.CellValue
                                    mValueSetterCol.Add(mGroupaValueSetter)
                                End If

                            Next mIndexOfCol

                            ' A comparison needs at least two cells, so a row with a single
                            ' matching cell keeps its original value and style.
                            If mValueSetterCol.Count > 1 Then

                                ' VB's / operator divides as Double, so this tests whether the
                                ' match count equals mvarColumnCount divided by the number of
                                ' measures. With 6 data columns and 2 measures, a row needs 3
                                ' matching cells to take this branch; a row with a null cell takes
                                ' the other branch.
                                If mValueSetterCol.Count = mvarColumnCount / Me.QueryMeasures.Count Then

                                    Dim firstvalue As DifferenceSetter = CType(mValueSetterCol(0), DifferenceSetter)

                                    If Not firstvalue Is Nothing Then

                                        ' The opening cell of the row keeps its own value, written
                                        ' back as a Double. A NaN value clears the cell instead.
                                        mdbl = CDbl(firstvalue.Value)

                                        ' For a non-numeric measure the opening cell's content is
                                        ' not rewritten here.
                                        If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                            If mdbl.Equals(Double.NaN) Then
                                                MyGridControl.Item(firstvalue.Row, firstvalue.Column) = Nothing
                                            Else
                                                MyGridControl.Item(firstvalue.Row, firstvalue.Column) = CType(mdbl, Object)
                                            End If
                                        End If
                                        ' The opening cell and its measure are passed to
                                        ' GetAndSetFirstCSDifference with the "My_Style_" prefix.
                                        ' This is the only step in this branch that styles the
                                        ' opening cell.
                                        Me.GetAndSetFirstCSDifference(MyGridControl, Me.QueryMeasures.Item(mIndexOfMeasure), firstvalue.Row, firstvalue.Column, "My_Style_")
                                    End If
                                    ' Each later cell becomes b / a - 1 against the previous
                                    ' matching cell. For example, a = 200 and b = 250 give 0.25,
                                    ' and b = 0 gives -1, shown as -100.00%. When a = 0 the result
                                    ' is NaN, which clears the cell rather than showing a division
                                    ' result.
                                    For mIndexCol As Integer = 1 To mValueSetterCol.Count - 1
                                        mGroupaValueSetter = DirectCast(mValueSetterCol(mIndexCol - 1), DifferenceSetter)
                                        mGroupbValueSetter = DirectCast(mValueSetterCol(mIndexCol), DifferenceSetter)
                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                            If CDbl(mGroupaValueSetter.Value) <> 0 Then
                                                If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                    mdbl = (CDbl(mGroupbValueSetter.Value) / CDbl(mGroupaValueSetter.Value)) - 1
                                                Else
                                                    mdbl = -1
                                                End If
                                            Else
                                                mdbl = Double.NaN
                                            End If
                                            ' The cell's style is read here and then given a
                                            ' percent format, so a value of 0.25 shows as 25.00%.
                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)

                                            ' Double.Equals treats NaN as equal to NaN, unlike the
                                            ' = operator, which is why NaN is detected with Equals
                                            ' throughout.
                                            If mdbl.Equals(Double.NaN) Then
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = Nothing
                                            Else
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                            End If

                                            ' Cells that return no style of their own are not
                                            ' given one here; only an existing style is
                                            ' reformatted.
                                            If Not mystyle Is Nothing Then
                                                mystyle.Format = "0.00%"
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mystyle)
                                            End If

                                        End If
                                    Next mIndexCol
                                Else
                                    ' This loop runs exactly once and uses element 0 for both
                                    ' setters. It writes the raw value of the opening cell of an
                                    ' incomplete row and gives that cell a per-measure style.
                                    For mIndexCol As Integer = 1 To 1
                                        mGroupaValueSetter = CType(mValueSetterCol(mIndexCol - 1), DifferenceSetter)
                                        mGroupbValueSetter = CType(mValueSetterCol(mIndexCol - 1), DifferenceSetter)
                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                            mdbl = CDbl(mGroupbValueSetter.Value)
                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)
                                            If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                                If mdbl.Equals(Double.NaN) Then
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = Nothing
                                                Else
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                                End If
                                            Else
                                            End If
                                            If Not mystyle Is Nothing Then
                                                ' The style named "This_This_data_Diff_SBot_First_"
                                                ' plus the measure name is looked up first and
                                                ' created from the current cell style only when
                                                ' missing. Every opening cell of a measure across
                                                ' all rows therefore shares one style object, and
                                                ' its format is reset to the measure's
                                                ' FormatStringToUse each time.
                                                If Not MyGridControl.Styles("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                                    mCol7 = MyGridControl.Styles("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                                Else
                                                    mCol7 = MyGridControl.Styles.Add("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mystyle)
                                                End If
                                                mCol7.Format = Me.QueryMeasures.Item(mIndexOfMeasure).FormatStringToUse
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mCol7)
                                            End If
                                        End If
                                    Next

                                    ' The remaining cells of an incomplete row get the same
                                    ' pairwise changes as a complete row. Gaps left by null cells
                                    ' are bridged, so each cell is compared with the nearest
                                    ' earlier matching cell.
                                    For mIndexCol As Integer = 1 To mValueSetterCol.Count - 1
                                        mGroupaValueSetter = CType(mValueSetterCol(mIndexCol - 1), DifferenceSetter)
                                        mGroupbValueSetter = CType(mValueSetterCol(mIndexCol), DifferenceSetter)

                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then

                                            If Not CDbl(mGroupaValueSetter.Value) = 0 Then
                                                If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                    mdbl = (CDbl(mGroupbValueSetter.Value) / CDbl(mGroupaValueSetter.Value)) - 1
                                                Else
                                                    mdbl = -1
                                                End If
                                            Else
                                                mdbl = Double.NaN
                                            End If

                                            ' A NaN result from a zero earlier value clears the
                                            ' cell; any other result is written as the change.
                                            If mdbl.Equals(Double.NaN) Then
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = Nothing
                                            Else
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                            End If

                                            ' The percent format is applied to the cell's style
                                            ' after its value has been set.
                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)

                                            If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                                If mdbl.Equals(Double.NaN) Then
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = Nothing
                                                Else
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                                End If
                                            End If

                                            If Not mystyle Is Nothing Then
                                                mystyle.Format = "0.00%"
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mystyle)
                                            End If


                                        End If
                                    Next mIndexCol
                                End If
                            End If
                        Next RowIndex

                    Next mIndexOfMeasure

                    ' This is the second phase for axis 0. For each measure, it sums each data
                    ' column into the total row and then replaces every sum after the first with
                    ' the change from the sum before it.
                    For mIndexOfMeasure As Integer = 0 To Me.QueryMeasures.Count - 1

                        Dim mBottomValue As Double
                        Dim mBottomValueSetter As DifferenceSetter

                        ' RowIndex now marks the first data row, where each column's downward scan
                        ' starts.
                        RowIndex = mvarFixedRowCount


                        ' Gathers one setter per column that had a matching cell, in left-to-right
                        ' order, for the differences computed after the column loop.
                        Dim mActualBottomValue As New ArrayList
                        For mIndexOfCol As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - mvarSumColumnCount - 1

                            Dim mvalue2 As Double = 0
                            Dim formattedValue As Boolean = False

                            ' Hidden rows are skipped, so totals match what the user sees. For
                            ' example, a column with visible values 100 and 30 and a hidden 50
                            ' sums to 130.
                            For i2 As Integer = RowIndex To MyGridControl.Rows.Count - mvarSumRowCount - 1

                                'Skipping invisible rows (the user wants to hide them).
                                If MyGridControl.Rows(i2).Visible = False Then
                                    Continue For
                                End If

                                ReportCell = Nothing
                                Dim ColMeasure As QueryMeasure = Nothing
                                If Not MyGridControl.GetUserData(i2, mIndexOfCol) Is Nothing AndAlso CType(MyGridControl.GetUserData(i2, mIndexOfCol), Object).GetType Is GetType(QueryStaticReportCell) Then
                                    ReportCell = DirectCast(MyGridControl.GetUserData(i2, mIndexOfCol), QueryStaticReportCell)
                                End If

                                If Not ReportCell Is Nothing AndAlso Not ReportCell.CellIsNull Then ColMeasure = Me.GetFastQueryMeasure(MyGridControl, i2, mIndexOfCol)

                                If Not ColMeasure Is Nothing AndAlso ColMeasure.MeasureName.Equals(Me.QueryMeasures(mIndexOfMeasure).MeasureName) Then
                                    ' Records that the column held at least one matching cell,
                                    ' even for a non-numeric measure where nothing is added.
                                    formattedValue = True
                                    If ColMeasure.IsNumeric Then mvalue2 += CDbl(ReportCell.CellValue)
                                End If

                            Next i2

                            ' Columns without any cell of this measure get no total, no style and
                            ' no list entry, so they are absent from the chain of total changes.
                            If formattedValue Then

                                '#32435 start
                                If mIndexOfCol < mvarFixedColumnCount + Me.QueryMeasures.Count Then
                                    mystyle = Nothing
                                    ' The two kinds of total style are cached per measure under
                                    ' separate names, and each is built from mCol1 the first time
                                    ' it is needed.
                                    If Not MyGridControl.Styles("This_This_data_Diff_SBot_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                        mystyle = MyGridControl.Styles("This_This_data_Diff_SBot_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                    Else
                                        mystyle = MyGridControl.Styles.Add("This_This_data_Diff_SBot_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mCol1)
                                    End If
                                    ' The format is set again on every use, so the cached style
                                    ' always carries the measure's current FormatStringToUse.
                                    mystyle.Format = Me.QueryMeasures.Item(mIndexOfMeasure).FormatStringToUse
                                Else
                                    mystyle = Nothing
                                    If Not MyGridControl.Styles("This_This_data_Diff_All_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                        mystyle = MyGridControl.Styles("This_This_data_Diff_All_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                    Else
                                        mystyle = MyGridControl.Styles.Add("This_This_data_Diff_All_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mCol1)
                                    End If
                                    mystyle.Format = "0.00%"
                                End If
                                '#32435 end

                                If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then MyGridControl.Item(mvarRowCount + mvarFixedRowCount, mIndexOfCol) = mvalue2
                                ' The setter takes the total even when nothing was written to the
                                ' grid. For a non-numeric measure that total stays 0.
                                mBottomValueSetter = New DifferenceSetter
                                mBottomValueSetter.Row = mvarRowCount + mvarFixedRowCount
                                mBottomValueSetter.Column = mIndexOfCol
                                mBottomValueSetter.Value = mvalue2
                                mActualBottomValue.Add(mBottomValueSetter)
                                ' The total row index, mvarRowCount + mvarFixedRowCount, is the
                                ' last grid row: the one added through mvarSumRowCount.
                                MyGridControl.SetCellStyle(mvarRowCount + mvarFixedRowCount, mIndexOfCol, mystyle)
                                ' The total row only ever grows: its height becomes the style's
                                ' font height plus RowHeightConstant when that is taller than its
                                ' current height.
                                If mystyle.Font.Height + RowHeightConstant > MyGridControl.Rows(mvarRowCount + mvarFixedRowCount).Height Then MyGridControl.Rows(mvarRowCount + mvarFixedRowCount).Height = mystyle.Font.Height + RowHeightConstant
                            End If

                        Next mIndexOfCol

                        ' Changes between totals need at least two of them. The count is then
                        ' tested against mvarColumnCount divided by the number of measures, as in
                        ' the first phase.
                        If mActualBottomValue.Count > 1 Then

                            If mActualBottomValue.Count = mvarColumnCount / Me.QueryMeasures.Count Then

                                ' Each total after the first becomes b / a - 1 against the
                                ' previous total's original sum, while the first total keeps its
                                ' sum. For example, totals 400 and 300 give -0.25.
                                For mIndexRow As Integer = 1 To mActualBottomValue.Count - 1

                                    mBottomValueSetter = DirectCast(mActualBottomValue(mIndexRow - 1), DifferenceSetter)
                                    mGroupbValueSetter = DirectCast(mActualBottomValue(mIndexRow), DifferenceSetter)

                                    If Not mBottomValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                        If CDbl(mBottomValueSetter.Value) <> 0 Then
                                            If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                mBottomValue = (CDbl(mGroupbValueSetter.Value) / CDbl(mBottomValueSetter.Value)) - 1
                                            Else
                                                mBottomValue = -1
                                            End If
                                        Else
                                            mBottomValue = Double.NaN
                                        End If

                                        ' A zero previous total produces NaN, which clears the
                                        ' total cell.
                                        If mBottomValue.Equals(Double.NaN) Then
                                            MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = Nothing
                                        Else
                                            MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mBottomValue, Object)
                                        End If
                                    End If
                                Next mIndexRow
                            Else
                                ' Columns that contributed a total are compared pairwise in the
                                ' same way, whichever columns they are.
                                For mIndexRow As Integer = 1 To mActualBottomValue.Count - 1
                                    mBottomValueSetter = CType(mActualBottomValue(mIndexRow - 1), DifferenceSetter)
                                    mGroupbValueSetter = CType(mActualBottomValue(mIndexRow), DifferenceSetter)
                                    If Not mBottomValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                        If CDbl(mBottomValueSetter.Value) <> 0 Then
                                            If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                mBottomValue = (CDbl(mGroupbValueSetter.Value) / CDbl(mBottomValueSetter.Value)) - 1
                                            Else
                                                mBottomValue = -1
                                            End If
                                        Else
                                            mBottomValue = Double.NaN
                                        End If

                                        If mBottomValue.Equals(Double.NaN) Then
                                            MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = Nothing
                                        Else
                                            MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mBottomValue, Object)
                                        End If
                                    End If
                                Next mIndexRow
                            End If
                        End If

                    Next mIndexOfMeasure

                    ' Once all values and styles are in place, the grid filters are switched on
                    ' and the partial view formatting is applied with the "D" code.
                    Me.SetFiltersOnGridOn(MyGridControl)

                    Me.SetPartialViewFilterFormatedView(MyGridControl, "D")

                Catch ex As Exception
                    ' The error message is reported under the "Axis 0" tag and drawing is turned
                    ' back on. Cells already changed before the error stay changed.
                    Me.ErrorMessage("Difference - Fast View", ex.Message, "Axis 0")
                    MyGridControl.Redraw = True
                End Try

            ' Axis 1 mirrors axis 0 with rows and columns swapped: chains run down each column,
            ' and totals go into the right-hand column.
            Case 1 'measure in rows.
                Try

                    MyGridControl.Redraw = False
                    AllowMerge(MyGridControl)

                    ' The header rows get the difference caption through mCol6 before any data
                    ' cell changes.
                    MeasuresInROWSsetFixedRows(MyGridControl, mCol6, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE)
                    For mIndexOfMeasure As Integer = 0 To Me.QueryMeasures.Count - 1

                        RowIndex = mvarFixedRowCount

                        ' Walks every data column, stopping before the total column that
                        ' mvarSumColumnCount added.
                        For mIndexOfCol As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - mvarSumColumnCount - 1

                            mvalue = 0
                            mint = 0
                            mbool = False
                            mformattedValue = False
                            ' Gathers matching cells from top to bottom in this column. As on axis
                            ' 0, each setter holds the original value captured before any cell is
                            ' overwritten.
                            Dim mValueSetterRow As New ArrayList

                            ' Unlike the axis 0 pass, this scan has no visibility test, so hidden
                            ' rows take part in the chains.
                            For i2 As Integer = RowIndex To MyGridControl.Rows.Count - mvarSumRowCount - 1

                                ReportCell = Nothing
                                Dim ColMeasure As QueryMeasure = Nothing
                                If Not MyGridControl.GetUserData(i2, mIndexOfCol) Is Nothing AndAlso CType(MyGridControl.GetUserData(i2, mIndexOfCol), Object).GetType Is GetType(QueryStaticReportCell) Then
                                    ReportCell = DirectCast(MyGridControl.GetUserData(i2, mIndexOfCol), QueryStaticReportCell)
                                End If

                                If Not ReportCell Is Nothing AndAlso Not ReportCell.CellIsNull Then ColMeasure = Me.GetFastQueryMeasure(MyGridControl, i2, mIndexOfCol)

                                ' Measures are matched by name, so each pass of the outer loop
                                ' builds a chain for one measure only.
                                If Not ColMeasure Is Nothing AndAlso ColMeasure.MeasureName.Equals(Me.QueryMeasures(mIndexOfMeasure).MeasureName) Then
                                    mGroupaValueSetter = New DifferenceSetter

                                    mGroupaValueSetter.Row = i2
                                    mGroupaValueSetter.Column = mIndexOfCol

                                    If ColMeasure.IsNumeric Then mGroupaValueSetter.Value = ReportCell.CellValue
                                    mValueSetterRow.Add(mGroupaValueSetter)
                                End If

                            Next i2

                            ' A column needs at least two matching cells for any change to be
                            ' computed; otherwise it stays unchanged.
                            If mValueSetterRow.Count > 1 Then

                                ' The complete-column test uses mvarRowCount divided by the number
                                ' of measures. For example, 8 data rows and 2 measures need 4
                                ' matching cells.
                                If mValueSetterRow.Count = mvarRowCount / Me.QueryMeasures.Count Then

                                    ' This loop runs once on element 0. The opening cell keeps its
                                    ' raw value and gets the shared per-measure "First" style,
                                    ' carrying the measure's own format.
                                    For mIndexRow As Integer = 1 To 1
                                        mGroupaValueSetter = CType(mValueSetterRow(mIndexRow - 1), DifferenceSetter)
                                        mGroupbValueSetter = CType(mValueSetterRow(mIndexRow - 1), DifferenceSetter)

                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                            mdbl = CDbl(mGroupbValueSetter.Value)
                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)
                                            If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                                If mdbl.Equals(Double.NaN) Then
                                                    ' On this axis a NaN value is written as an empty
                                                    ' string rather than Nothing.
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = ""
                                                Else
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                                End If
                                            End If

                                            If Not mystyle Is Nothing Then
                                                If Not MyGridControl.Styles("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                                    mCol7 = MyGridControl.Styles("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                                Else
                                                    mCol7 = MyGridControl.Styles.Add("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mystyle)
                                                End If
                                                mCol7.Format = Me.QueryMeasures.Item(mIndexOfMeasure).FormatStringToUse
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mCol7)
                                            End If

                                        End If

                                    Next


                                    ' Each later cell becomes b / a - 1 against the previous
                                    ' matching cell. For example, a = 80 and b = 60 give -0.25, b
                                    ' = 0 gives -1, and a = 0 leaves an empty cell. For a
                                    ' non-numeric measure the value is not rewritten, but the
                                    ' percent format is still applied.
                                    For mIndexRow As Integer = 1 To mValueSetterRow.Count - 1
                                        mGroupaValueSetter = CType(mValueSetterRow(mIndexRow - 1), DifferenceSetter)
                                        mGroupbValueSetter = CType(mValueSetterRow(mIndexRow), DifferenceSetter)

                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then

                                            If Not CDbl(mGroupaValueSetter.Value) = 0 Then
                                                If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                    mdbl = (CDbl(mGroupbValueSetter.Value) / CDbl(mGroupaValueSetter.Value)) - 1
                                                Else
                                                    mdbl = -1
                                                End If
                                            Else
                                                mdbl = Double.NaN
                                            End If

                                            If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                                If mdbl.Equals(Double.NaN) Then
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = ""
                                                Else
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                                End If
                                            End If

                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)
                                            If Not mystyle Is Nothing Then
                                                mystyle.Format = "0.00%"
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mystyle)
                                            End If

                                        End If

                                    Next mIndexRow

                                Else

                                    ' This branch performs the same opening-cell and pairwise
                                    ' steps over whichever cells matched, so gaps left by null
                                    ' cells are bridged.
                                    For mIndexRow As Integer = 1 To 1
                                        mGroupaValueSetter = CType(mValueSetterRow(mIndexRow - 1), DifferenceSetter)
                                        mGroupbValueSetter = CType(mValueSetterRow(mIndexRow - 1), DifferenceSetter)

                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                            mdbl = CDbl(mGroupbValueSetter.Value)
                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)
                                            If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                                If mdbl.Equals(Double.NaN) Then
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = ""
                                                Else
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                                End If
                                            End If

                                            If Not mystyle Is Nothing Then
                                                If Not MyGridControl.Styles("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                                    mCol7 = MyGridControl.Styles("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                                Else
                                                    mCol7 = MyGridControl.Styles.Add("This_This_data_Diff_SBot_First_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mystyle)
                                                End If
                                                mCol7.Format = Me.QueryMeasures.Item(mIndexOfMeasure).FormatStringToUse
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mCol7)
                                            End If

                                        End If

                                    Next


                                    ' Pairwise changes for the rest of the column, each against
                                    ' the nearest earlier matching cell's original value.
                                    For mIndexRow As Integer = 1 To mValueSetterRow.Count - 1
                                        mGroupaValueSetter = CType(mValueSetterRow(mIndexRow - 1), DifferenceSetter)
                                        mGroupbValueSetter = CType(mValueSetterRow(mIndexRow), DifferenceSetter)

                                        If Not mGroupaValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then

                                            If Not CDbl(mGroupaValueSetter.Value) = 0 Then
                                                If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                    mdbl = (CDbl(mGroupbValueSetter.Value) / CDbl(mGroupaValueSetter.Value)) - 1
                                                Else
                                                    mdbl = -1
                                                End If
                                            Else
                                                mdbl = Double.NaN
                                            End If

                                            If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                                If mdbl.Equals(Double.NaN) Then
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = ""
                                                Else
                                                    MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mdbl, Object)
                                                End If
                                            End If

                                            ' The percent format is applied to the cell's style,
                                            ' when one exists, after the value is written.
                                            mystyle = MyGridControl.GetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column)
                                            If Not mystyle Is Nothing Then
                                                mystyle.Format = "0.00%"
                                                MyGridControl.SetCellStyle(mGroupbValueSetter.Row, mGroupbValueSetter.Column, mystyle)
                                            End If

                                        End If

                                    Next mIndexRow

                                End If

                            End If

                        Next mIndexOfCol

                    Next mIndexOfMeasure

                    ' A new setter is created for each total cell, so every list entry keeps its
                    ' own row and sum.
                    Dim mMeasureValue As DifferenceSetter


                    ' This is the second phase for axis 1. It sums each data row of a measure
                    ' across the columns into the total column, then turns those sums into changes
                    ' down that column.
                    For mIndexOfMeasure As Integer = 0 To Me.QueryMeasures.Count - 1

                        Dim mBottomValue As Double
                        Dim mBottomValueSetter As DifferenceSetter

                        RowIndex = mvarFixedRowCount

                        Dim mActualBottomValue As New ArrayList
                        ' Every data row is scanned, hidden ones included, because this axis adds
                        ' no total row.
                        For mIndexOfRow As Integer = mvarFixedRowCount To MyGridControl.Rows.Count - mvarSumRowCount - 1

                            Dim mvalue2 As Double = 0
                            Dim index As Integer = 0
                            Dim formattedValue As Boolean = False
                            Dim mMeasure1 As QueryMeasure = Nothing


                            ' Sums across the data columns only; the total column being filled is
                            ' excluded.
                            For mIndexOfCol As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - mvarSumColumnCount - 1

                                ReportCell = Nothing
                                Dim ColMeasure As QueryMeasure = Nothing
                                If Not MyGridControl.GetUserData(mIndexOfRow, mIndexOfCol) Is Nothing AndAlso CType(MyGridControl.GetUserData(mIndexOfRow, mIndexOfCol), Object).GetType Is GetType(QueryStaticReportCell) Then
                                    ReportCell = DirectCast(MyGridControl.GetUserData(mIndexOfRow, mIndexOfCol), QueryStaticReportCell)
                                End If

                                If Not ReportCell Is Nothing AndAlso Not ReportCell.CellIsNull Then ColMeasure = Me.GetFastQueryMeasure(MyGridControl, mIndexOfRow, mIndexOfCol)

                                If Not ColMeasure Is Nothing AndAlso ColMeasure.MeasureName.Equals(Me.QueryMeasures(mIndexOfMeasure).MeasureName) Then
                                    formattedValue = True
                                    If ColMeasure.IsNumeric Then mvalue2 += CDbl(ReportCell.CellValue)
                                End If

                            Next mIndexOfCol

                            ' Rows without a matching cell get no total, no style and no place in
                            ' the chain.
                            If formattedValue Then

                                '#32435 start
                                If mIndexOfRow < mvarFixedRowCount + Me.QueryMeasures.Count Then
                                    mystyle = mCol1
                                    If Not MyGridControl.Styles("This_This_data_Diff_SBot114_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                        mystyle = MyGridControl.Styles("This_This_data_Diff_SBot114_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                    Else
                                        mystyle = MyGridControl.Styles.Add("This_This_data_Diff_SBot114_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mCol1)
                                    End If
                                    mystyle.Format = Me.QueryMeasures.Item(mIndexOfMeasure).FormatStringToUse
                                Else
                                    mystyle = mCol1
                                    If Not MyGridControl.Styles("This_This_data_Diff_All114_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName) Is Nothing Then
                                        mystyle = MyGridControl.Styles("This_This_data_Diff_All114_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName)
                                    Else
                                        mystyle = MyGridControl.Styles.Add("This_This_data_Diff_All114_" & Me.QueryMeasures.Item(mIndexOfMeasure).MeasureName, mCol1)
                                    End If
                                    mystyle.Format = "0.00%"
                                End If
                                '#32435 end

                                If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then MyGridControl.Item(mIndexOfRow, mvarColumnCount + mvarFixedColumnCount) = mvalue2
                                ' The total goes in column mvarColumnCount + mvarFixedColumnCount,
                                ' the last grid column. For a non-numeric measure the setter's sum
                                ' stays 0.
                                mMeasureValue = New DifferenceSetter
                                mMeasureValue.Row = mIndexOfRow
                                mMeasureValue.Column = mvarColumnCount + mvarFixedColumnCount
                                mMeasureValue.Value = mvalue2
                                mActualBottomValue.Add(mMeasureValue)
                                MyGridControl.SetCellStyle(mIndexOfRow, mvarColumnCount + mvarFixedColumnCount, mystyle)
                                ' The row only grows: its height becomes the style's font height
                                ' plus 2 when that is taller than its current height.
                                If mystyle.Font.Height + 2 > MyGridControl.Rows(mIndexOfRow).Height Then MyGridControl.Rows(mIndexOfRow).Height = mystyle.Font.Height + 2
                            End If

                        Next mIndexOfRow

                        ' Changes need at least two totals. The count is compared with
                        ' mvarRowCount divided by the number of measures.
                        If mActualBottomValue.Count > 1 Then

                            If mActualBottomValue.Count = mvarRowCount / Me.QueryMeasures.Count Then

                                ' Each total after the first becomes b / a - 1 against the
                                ' previous total's original sum. For example, totals 50 and 75
                                ' give 0.5, and a zero previous total leaves an empty string.
                                For mIndexRow As Integer = 1 To mActualBottomValue.Count - 1

                                    mBottomValueSetter = CType(mActualBottomValue(mIndexRow - 1), DifferenceSetter)
                                    mGroupbValueSetter = CType(mActualBottomValue(mIndexRow), DifferenceSetter)

                                    If Not mBottomValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then
                                        If Not CDbl(mBottomValueSetter.Value) = 0 Then
                                            If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                mBottomValue = (CDbl(mGroupbValueSetter.Value) / CDbl(mBottomValueSetter.Value)) - 1
                                            Else
                                                mBottomValue = -1
                                            End If
                                        Else
                                            mBottomValue = Double.NaN
                                        End If

                                        If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                            If mBottomValue.Equals(Double.NaN) Then
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = ""
                                            Else
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mBottomValue, Object)
                                            End If
                                        End If

                                    End If
                                Next mIndexRow

                            Else
                                ' Totals present in the column are compared pairwise in the same
                                ' way, whichever rows they came from.
                                For mIndexRow As Integer = 1 To mActualBottomValue.Count - 1

                                    mBottomValueSetter = CType(mActualBottomValue(mIndexRow - 1), DifferenceSetter)
                                    mGroupbValueSetter = CType(mActualBottomValue(mIndexRow), DifferenceSetter)

                                    If Not mBottomValueSetter Is Nothing AndAlso Not mGroupbValueSetter Is Nothing Then

                                        If Not CDbl(mBottomValueSetter.Value) = 0 Then
                                            If CDbl(mGroupbValueSetter.Value) <> 0 Then
                                                mBottomValue = (CDbl(mGroupbValueSetter.Value) / CDbl(mBottomValueSetter.Value)) - 1
                                            Else
                                                mBottomValue = -1
                                            End If
                                        Else
                                            mBottomValue = Double.NaN
                                        End If

                                        If Me.QueryMeasures.Item(mIndexOfMeasure).IsNumeric Then
                                            If mBottomValue.Equals(Double.NaN) Then
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = ""
                                            Else
                                                MyGridControl.Item(mGroupbValueSetter.Row, mGroupbValueSetter.Column) = CType(mBottomValue, Object)
                                            End If
                                        End If

                                    End If
                                Next mIndexRow
                            End If
                        End If
                    Next mIndexOfMeasure


                    ' The axis 1 pass ends by switching the grid filters off, whereas the axis 0
                    ' pass switches them on.
                    Me.SetFiltersOnGridOff(MyGridControl)

                Catch ex As Exception
                    ' The error message is reported under the "Axis 1" tag and drawing is turned
                    ' back on; changes made before the error remain.
                    Me.ErrorMessage("Difference - Fast View", ex.Message, "Axis 1")
                    MyGridControl.Redraw = True
                End Try
        End Select

        ' Reached whenever the method completes, including after a caught error and for any other
        ' axis position, so the grid is redrawn with all changes made so far.
        MyGridControl.Redraw = True

    End Sub

#End Region

End Class
End Namespace
