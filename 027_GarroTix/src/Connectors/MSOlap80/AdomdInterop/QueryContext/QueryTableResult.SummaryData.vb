' Adds summary totals to a C1FlexGrid that already holds a query table result. Extra columns and
' rows are appended after the data area and filled with per-measure sums of the cells in
' mvarDataArray. A grand total is then built by summing those displayed sums. The layout follows
' MeasuresAxisPosition: at 0 each measure gets its own right-hand total column and all measures
' share one bottom row; at 1 each measure gets its own bottom row and all share one right-hand
' column. The code relies on mvarDataArray being indexed by the same row and column numbers as the
' grid, and on the row, column and fixed counts describing the grid already drawn.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Imports GarroTix.Orion

Imports Microsoft.AnalysisServices.AdomdClient


#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

#Region " Private Methods "
#Region " Summary "

    ''' <summary>
    ''' Extends the grid in place and writes the totals. A sum is scaled by 100 and shown with a
    ''' trailing % when the last numeric cell it found has a formatted value containing a percent
    ''' sign. Any exception is caught and discarded, so a failure leaves the grid in whatever state
    ''' it had reached. The image list is only passed on to ShowSummaryDataFast.
    ''' </summary>
    Private Sub ShowSummaryData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        Try
            ' Without a column axis there is nothing to total, so the grid is left untouched.
            If mvarColumnAxis Is Nothing Then Exit Sub
            If mvarDataArray Is Nothing Then 'grid is not shown
                ' The fast path gets the same grid and image list, and nothing below runs in that
                ' case.
                ShowSummaryDataFast(MyGridControl, MyImageList16Olap)
                Exit Sub
            End If

            ' These are reset first, so a MeasuresAxisPosition other than 0 or 1 adds no summary
            ' cells: the grid is only resized to its data and headers, the styles are created, and
            ' neither case below runs.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0

            ' At position 0 each measure gets its own total column and one total row is added; at
            ' position 1 it is the reverse. For example, 3 measures at position 0 give
            ' mvarSumRowCount 1 and mvarSumColumnCount 3.
            Select Case MeasuresAxisPosition 'slower
                Case 0
                    mvarSumRowCount = 1
                    mvarSumColumnCount = QueryMeasures.Count
                Case 1
                    mvarSumRowCount = QueryMeasures.Count
                    mvarSumColumnCount = 1
            End Select
            
            With MyGridControl
                ' Example: 4 data columns, 1 fixed column and 3 measures at position 0 give 8
                ' columns, with the totals in columns 5, 6 and 7. Likewise 10 data rows and 2
                ' fixed rows give 13 rows, with the total row at index 12.
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
            End With

            ' Each of the five styles is looked up by name and created, with its font and colours,
            ' only when missing. Repeated calls on the same grid therefore reuse the existing
            ' styles, along with any changes made to them since.
            Dim SumsBottomStyle As C1.Win.C1FlexGrid.CellStyle
            If Not (MyGridControl.Styles.Item("QuerySumsBottomStyle") Is Nothing) Then
                SumsBottomStyle = MyGridControl.Styles.Item("QuerySumsBottomStyle")
            Else
                SumsBottomStyle = MyGridControl.Styles.Add("QuerySumsBottomStyle")
                SumsBottomStyle.Font = New Font(MyGridControl.Font, Drawing.FontStyle.Bold)
                SumsBottomStyle.BackColor = Color.Yellow
                SumsBottomStyle.ForeColor = Color.Black
                SumsBottomStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If

            Dim SumsRightStyle As C1.Win.C1FlexGrid.CellStyle
            If Not (MyGridControl.Styles.Item("QuerySumsRightStyle") Is Nothing) Then
                SumsRightStyle = MyGridControl.Styles.Item("QuerySumsRightStyle")
            Else
                SumsRightStyle = MyGridControl.Styles.Add("QuerySumsRightStyle")
                SumsRightStyle.Font = New Font(MyGridControl.Font, Drawing.FontStyle.Bold)
                SumsRightStyle.BackColor = Color.SteelBlue
                SumsRightStyle.ForeColor = Color.White
                SumsRightStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If

            Dim SumsRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
            If Not (MyGridControl.Styles.Item("QuerySumsRightBottomStyle") Is Nothing) Then
                SumsRightBottomStyle = MyGridControl.Styles.Item("QuerySumsRightBottomStyle")
            Else
                SumsRightBottomStyle = MyGridControl.Styles.Add("QuerySumsRightBottomStyle")
                SumsRightBottomStyle.Font = New Font(MyGridControl.Font, Drawing.FontStyle.Bold)
                SumsRightBottomStyle.BackColor = Color.SteelBlue
                SumsRightBottomStyle.ForeColor = Color.White
                SumsRightBottomStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If

            ' The two header styles use system control colours and a regular font instead of the
            ' bold sum colours. The column header style wraps words with no trimming so the long
            ' 'Total for' captions stay whole.
            Dim ExtraColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            If Not (MyGridControl.Styles.Item("TableExtraColumnHeaderStyle") Is Nothing) Then
                ExtraColumnHeaderStyle = MyGridControl.Styles.Item("TableExtraColumnHeaderStyle")
            Else
                ExtraColumnHeaderStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                ExtraColumnHeaderStyle.Font = New Font(MyGridControl.Font, Drawing.FontStyle.Regular)
                ExtraColumnHeaderStyle.BackColor = SystemColors.ControlLight
                ExtraColumnHeaderStyle.ForeColor = SystemColors.ControlText
                ExtraColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                ExtraColumnHeaderStyle.Trimming = System.Drawing.StringTrimming.None
                ExtraColumnHeaderStyle.WordWrap = True
            End If

            Dim ExtraRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            If Not (MyGridControl.Styles.Item("TableExtraRowHeaderStyle") Is Nothing) Then
                ExtraRowHeaderStyle = MyGridControl.Styles.Item("TableExtraRowHeaderStyle")
            Else
                ExtraRowHeaderStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                ExtraRowHeaderStyle.Font = New Font(MyGridControl.Font, Drawing.FontStyle.Regular)
                ExtraRowHeaderStyle.BackColor = SystemColors.ControlLight
                ExtraRowHeaderStyle.ForeColor = SystemColors.ControlText
                ExtraRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            End If

            ' Total, CellCount, CellResult and Percentile are reset for every summed line.
            ' CellResult records whether any cell of the measure was found, so a line with none
            ' keeps an empty cell rather than showing 0.00.
            Dim I, J, K, E, C As Integer
            Dim Total As Double
            Dim CellCount As Integer
            Dim CellResult As Boolean
            Dim Percentile As Boolean
            Dim vCell As QueryTableCell
            Select Case MeasuresAxisPosition 'slower
                Case 0
                    With MyGridControl
                        ' Painting is suspended while many cells are written and resumed at the
                        ' end of the case.
                        .Redraw = False

                        AllowMerge(MyGridControl)

                        'SumRows
                        E = .Rows.Count - 1
                        ' The last grid row is the single total row at position 0. Every fixed
                        ' column in it gets the 'Sum' label, and letting the row merge joins those
                        ' identical labels.
                        For I = 0 To mvarFixedColumnCount - 1 'variera intre 0 si 2
                            .Item(E, I) = "Sum"
                            .SetCellStyle(E, I, ExtraRowHeaderStyle)
                        Next

                        .Rows(E).AllowMerging = True

                        ' Right-hand totals: for measure I, each data row is summed across all
                        ' data columns, and the result goes to that measure's own column at
                        ' mvarColumnCount + mvarFixedColumnCount + I.
                        For I = 0 To QueryMeasures.Count - 1
                            E = mvarFixedRowCount
                            ' J covers data rows only and stops above the total row. K likewise
                            ' stops before the total columns, so totals already written are never
                            ' summed again.
                            For J = E To .Rows.Count - mvarSumRowCount - 1
                                Total = 0
                                CellCount = 0
                                CellResult = False
                                Percentile = False
                                For K = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    ' The data array uses grid coordinates, so row J and column K
                                    ' name the same cell here as in the grid; empty positions hold
                                    ' Nothing.
                                    vCell = mvarDataArray.GetValue(J, K)

                                    If (Not vCell Is Nothing) AndAlso (vCell.CellMeasure.Equals(Me.QueryMeasures.Item(I).MeasureName)) Then
                                        CellCount += 1

                                        CellResult = True
                                        If vCell.IsNumericCell Then
                                            Total += CDbl(vCell.ValueOriginal)

                                            If Not (vCell.FormattedValueOriginal Is Nothing) Then
                                                ' Each numeric cell with a formatted value
                                                ' overwrites Percentile, so the last such cell in
                                                ' the line decides whether the sum is shown as a
                                                ' percentage.
                                                Percentile = (vCell.FormattedValueOriginal.ToString.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If
                                Next

                                If CellResult Then
                                    If Percentile Then
                                        ' The summed values are multiplied by 100 to match the
                                        ' percent display. For example, 0.25 and 0.10 formatted as
                                        ' 25% and 10% give Total 0.35, shown as 35.00%.
                                        Total *= 100
                                        ' FormatNumber gives 2 decimals, a leading zero, a minus
                                        ' sign rather than parentheses, and digit grouping.
                                        .Item(J, mvarColumnCount + mvarFixedColumnCount + I) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True) & "%"
                                        ' The numeric total, already scaled for percentages, is
                                        ' kept as user data alongside the text.
                                        .SetUserData(J, mvarColumnCount + mvarFixedColumnCount + I, Total)
                                    Else
                                        .Item(J, mvarColumnCount + mvarFixedColumnCount + I) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True)
                                        .SetUserData(J, mvarColumnCount + mvarFixedColumnCount + I, Total)
                                    End If
                                Else
                                    ' A row with no cell of this measure gets no text but still
                                    ' gets user data of 0.
                                    .SetUserData(J, mvarColumnCount + mvarFixedColumnCount + I, 0.0)
                                End If

                                ' The style is applied whether or not a total was written.
                                .SetCellStyle(J, mvarColumnCount + mvarFixedColumnCount + I, SumsRightStyle)
                            Next
                        Next
                        
                        'SumColumns Bottom
                        For I = 0 To QueryMeasures.Count - 1
                            E = mvarFixedRowCount
                            For J = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Total = 0
                                CellCount = 0
                                CellResult = False
                                Percentile = False
                                For K = E To .Rows.Count - mvarSumRowCount - 1
                                    vCell = mvarDataArray.GetValue(K, J)

                                    If (Not vCell Is Nothing) AndAlso (vCell.CellMeasure.Equals(Me.QueryMeasures.Item(I).MeasureName)) Then
                                        CellCount += 1

                                        CellResult = True
                                        If vCell.IsNumericCell Then
                                            Total += CDbl(vCell.ValueOriginal)

                                            If Not (vCell.FormattedValueOriginal Is Nothing) Then
                                                Percentile = (vCell.FormattedValueOriginal.ToString.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If
                                Next

                                If CellResult Then
                                    If Percentile Then
                                        Total *= 100
                                        .Item(mvarRowCount + mvarFixedRowCount, J) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    Else
                                        .Item(mvarRowCount + mvarFixedRowCount, J) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True)
                                    End If
                                End If

                                .SetCellStyle(mvarRowCount + mvarFixedRowCount, J, SumsBottomStyle)
                            Next
                        Next


                        'SumTotal
                        E = mvarFixedRowCount
                        ' Grand totals: each total column is summed from the texts already written
                        ' in it, not from the data array. Percentage totals are therefore added in
                        ' their already scaled form and not multiplied again. Empty cells count as
                        ' 0.
                        For J = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                            Total = 0
                            CellCount = 0
                            CellResult = False
                            Percentile = False
                            For K = E To .Rows.Count - mvarSumRowCount - 1
                                CellCount += 1

                                Dim Cell As Object = .Item(K, J)
                                If Cell Is Nothing Then Cell = 0
                                ' The percent sign is stripped before the numeric check. Because
                                ' Percentile is reassigned on every row, the last data row decides
                                ' whether the grand total gets a % suffix, and an empty last row,
                                ' read as 0, turns the suffix off.
                                Percentile = (Cell.ToString.IndexOf("%") <> -1)
                                If Percentile Then
                                    ' Left drops the final character, which is the % appended when
                                    ' the total was written.
                                    Cell = Left(Cell, Len(Cell) - 1)
                                End If
                                ' Texts that fail the numeric check are skipped. CellResult stays
                                ' False only if none pass, and then the corner cell stays empty.
                                If CommonRoutines.IsNumericVariant(Cell) Then
                                    CellResult = True

                                    Total += CDbl(Cell)
                                End If
                            Next

                            If CellResult Then
                                If Percentile Then
                                    .Item(mvarRowCount + mvarFixedRowCount, J) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True) & "%"
                                Else
                                    .Item(mvarRowCount + mvarFixedRowCount, J) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True)
                                End If
                            End If


                            .SetCellStyle(mvarRowCount + mvarFixedRowCount, J, SumsRightBottomStyle)
                        Next

                        'AutoSize
                        For I = 0 To .Cols.Count - 1
                            ' Columns are sized before the 'Total for' captions are written below,
                            ' so those captions play no part in the widths.
                            .AutoSizeCol(I)
                        Next

                        'Mark Last Columns Header Row
                        E = 0
                        ' Every fixed header row gets the same caption in each total column.
                        ' Letting each such column merge joins the repeated captions down the
                        ' header rows.
                        For I = 0 To mvarFixedRowCount - 1
                            C = mvarColumnCount + mvarFixedColumnCount
                            For J = 0 To QueryMeasures.Count - 1 'not columnmeasurescount
                                .Item(E, C) = "Total for " & Me.QueryMeasures(J).MeasureCaption
                                .SetCellStyle(E, C, ExtraColumnHeaderStyle)

                                .Cols(C).AllowMerging = True
                                C += 1
                            Next
                            E += 1
                        Next
                        

                        .Redraw = True

                    End With
                ' At position 1 the layout is mirrored: one 'Total' column on the right and one
                ' bottom row per measure.
                Case 1
                    With MyGridControl
                        .Redraw = False

                        AllowMerge(MyGridControl)

                        'SumColumns
                        C = .Cols.Count - 1
                        ' Each fixed header row of the last column is labelled 'Total', and
                        ' merging joins the repeated labels.
                        For I = 0 To mvarFixedRowCount - 1
                            .Item(I, C) = "Total"
                            .SetCellStyle(I, C, ExtraColumnHeaderStyle)
                        Next
                        .Cols(C).AllowMerging = True

                        'SumRows Bottom
                        E = mvarRowCount + mvarFixedRowCount
                        ' Bottom rows start right after the data rows, one per measure in
                        ' QueryMeasures order. Each is labelled with that measure's caption across
                        ' the fixed columns.
                        For I = 0 To Me.QueryMeasures.Count - 1
                            For J = 0 To mvarFixedColumnCount - 1 'variera intre 0 si 2
                                .Item(E, J) = "Total for " & Me.QueryMeasures(I).MeasureCaption
                                .SetCellStyle(E, J, ExtraRowHeaderStyle)
                            Next

                            .Rows(E).AllowMerging = True

                            E += 1
                        Next
                        

                        'Total
                        For I = 0 To QueryMeasures.Count - 1
                            E = mvarFixedRowCount
                            For J = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Total = 0
                                CellCount = 0
                                CellResult = False
                                Percentile = False
                                For K = E To .Rows.Count - mvarSumRowCount - 1
                                    vCell = mvarDataArray.GetValue(K, J)

                                    If (Not vCell Is Nothing) AndAlso (vCell.CellMeasure.Equals(Me.QueryMeasures.Item(I).MeasureName)) Then
                                        CellResult = True

                                        CellCount += 1
                                        If vCell.IsNumericCell Then
                                            Total += CDbl(vCell.ValueOriginal)

                                            If Not (vCell.FormattedValueOriginal Is Nothing) Then
                                                Percentile = (vCell.FormattedValueOriginal.ToString.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If
                                Next

                                If CellResult Then
                                    If Percentile Then
                                        Total *= 100
                                        .Item(mvarRowCount + mvarFixedRowCount + I, J) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    Else
                                        .Item(mvarRowCount + mvarFixedRowCount + I, J) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True)
                                    End If
                                End If

                                .SetCellStyle(mvarRowCount + mvarFixedRowCount + I, J, SumsBottomStyle)
                            Next
                        Next

                        'SumColumns Right
                        For I = 0 To Me.QueryMeasures.Count - 1
                            E = mvarFixedRowCount
                            ' Row totals for the single right-hand column: this repeats for every
                            ' measure over the same rows. A row ends up with the total of the last
                            ' measure that has a cell in it, and a later measure with no match
                            ' leaves an earlier pass's result.
                            For J = E To .Rows.Count - mvarSumRowCount - 1
                                Total = 0
                                CellCount = 0
                                CellResult = False
                                Percentile = False
                                For K = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    vCell = mvarDataArray.GetValue(J, K)

                                    If (Not vCell Is Nothing) AndAlso (vCell.CellMeasure.Equals(Me.QueryMeasures.Item(I).MeasureName)) Then
                                        CellResult = True

                                        CellCount += 1
                                        If vCell.IsNumericCell Then
                                            Total += CDbl(vCell.ValueOriginal)

                                            If Not (vCell.FormattedValueOriginal Is Nothing) Then
                                                Percentile = (vCell.FormattedValueOriginal.ToString.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If
                                Next

                                If CellResult Then
                                    If Percentile Then
                                        Total *= 100
                                        .Item(J, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True) & "%"
                                        .SetUserData(J, mvarColumnCount + mvarFixedColumnCount, Total)
                                    Else
                                        .Item(J, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True)
                                        .SetUserData(J, mvarColumnCount + mvarFixedColumnCount, Total)
                                    End If
                                ElseIf I = 0 Then
                                    .SetUserData(J, mvarColumnCount + mvarFixedColumnCount, 0.0)
                                End If

                                .SetCellStyle(J, mvarColumnCount + mvarFixedColumnCount, SumsRightStyle)
                            Next
                        Next

                        
                        'SumTotal Bottom
                        E = mvarFixedRowCount + mvarRowCount
                        ' Each measure's bottom row is summed across its data columns from the
                        ' texts already written, and the result goes into the right-hand column.
                        ' The % sign is stripped as in the position 0 case, so the last data
                        ' column decides the suffix.
                        For J = E To .Rows.Count - 1
                            Total = 0
                            CellCount = 0
                            CellResult = False
                            Percentile = False
                            For K = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                CellCount += 1

                                Dim Cell As Object = .Item(J, K)
                                If Cell Is Nothing Then Cell = 0

                                Percentile = (Cell.ToString.IndexOf("%") <> -1)
                                If Percentile Then
                                    Cell = Left(Cell, Len(Cell) - 1)
                                End If

                                If CommonRoutines.IsNumericVariant(Cell) Then
                                    CellResult = True

                                    Total += CDbl(Cell)
                                End If
                            Next

                            If CellResult Then
                                If Percentile Then
                                    .Item(J, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True) & "%"
                                Else
                                    .Item(J, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(Total, 2, TriState.True, TriState.False, TriState.True)
                                End If
                            End If

                            ' The corner style is applied even when no numeric text was found.
                            .SetCellStyle(J, mvarColumnCount + mvarFixedColumnCount, SumsRightBottomStyle)
                        Next

                        'AutoSize
                        For I = 0 To .Cols.Count - 1
                            ' Sizing runs after all totals are written, so the total texts count
                            ' toward the column widths.
                            .AutoSizeCol(I)
                        Next

                        ' Painting resumes only once every label and total of this case is in
                        ' place.
                        .Redraw = True
                    End With
            End Select

        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region

End Class

End Namespace
