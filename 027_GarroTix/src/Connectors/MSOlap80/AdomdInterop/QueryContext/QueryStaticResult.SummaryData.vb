' Builds the summary (total) rows and columns of a pivot-style result grid drawn on a C1FlexGrid.
' When the column hierarchies exist, the work is handed to ShowSummaryBottomData; when they are
' Nothing, the method returns. The block after those two tests sizes the grid to make room for
' sums, placing one sum column per measure when MeasureAxisPosition is 0, or one sum row per
' measure when it is 1. It then reuses or creates the named cell styles, reads
' QueryStaticReportCell objects from mvarDataArray to add up the numeric values of each measure,
' and writes the formatted totals and their captions into the extra cells. The last step fills the
' corner cells by re-reading the sums already written to the grid. The method relies on the row,
' column and fixed counts, the measure list and the data array being filled before it is called.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryStaticResult
        Implements ITableResult

        ''' <summary>
        ''' Writes sum cells, captions and styles into the grid passed in, reading the class fields
        ''' mvarColumnHeirarchies, mvarRowCount, mvarColumnCount, mvarFixedRowCount,
        ''' mvarFixedColumnCount, mvarDataArray and mvarQueryStaticReportPanel, and setting
        ''' mvarSumRowCount and mvarSumColumnCount.
        ''' </summary>
        Private Sub ShowSummaryData(ByRef MyGridControl As C1FlexGrid)
            '''''''''''''''''
            ' Show Summaries 
            '''''''''''''''''
            If Not (mvarColumnHeirarchies Is Nothing) Then
                ' With column hierarchies present, the bottom summaries are produced by
                ' ShowSummaryBottomData and nothing below runs in this call.
                ShowSummaryBottomData(MyGridControl)
            ElseIf (mvarColumnHeirarchies Is Nothing) Then
                Exit Sub
            Else
                ' The sum counts are reset before the Select so that a MeasureAxisPosition other
                ' than 0 or 1 adds no summary rows or columns.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
                If (mvarColumnHeirarchies Is Nothing) Then
                    Exit Sub
                Else
                    ' Position 0 keeps measures along the columns, so each measure gets its own
                    ' sum column and all of them share one bottom sum row; position 1 is the
                    ' transpose, with one sum column and one sum row per measure.
                    Select Case MeasureAxisPosition
                        Case 0
                            mvarSumRowCount = 1
                            mvarSumColumnCount = Me.QueryMeasures.Count
                        Case 1
                            mvarSumRowCount = Me.QueryMeasures.Count
                            mvarSumColumnCount = 1
                    End Select
                    With MyGridControl
                        ' Worked example for position 0 with 2 measures, 6 data columns, 1 fixed
                        ' column, 4 data rows and 2 fixed rows: Cols.Count becomes 6 + 1 + 2 = 9
                        ' and Rows.Count becomes 4 + 2 + 1 = 7, so the sum columns are 7 and 8 and
                        ' the sum row is 6.
                        .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                        .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                    End With
                    ' Set Colors.
                    Dim sumsBottomStyle As CellStyle
                    Dim extraColumnHeaderStyle As CellStyle
                    Dim extraRowHeaderStyle As CellStyle
                    Dim sumsRightStyle As CellStyle
                    Dim sumsRightBottomStyle As CellStyle
                    ' Styles are looked up by name first, so on a later call the existing style is
                    ' reused as it stands and its font and colours are not set again.
                    If Not (MyGridControl.Styles("QuerySumsBottomStyle") Is Nothing) Then
                        ' It is already Added
                        sumsBottomStyle = MyGridControl.Styles("QuerySumsBottomStyle")
                    Else
                        ' A new style takes a bold copy of the grid font; yellow with black text
                        ' marks the bottom sum cells.
                        sumsBottomStyle = MyGridControl.Styles.Add("QuerySumsBottomStyle")
                        With sumsBottomStyle
                            .Font = New Font(MyGridControl.Font, FontStyle.Bold)
                            .BackColor = Color.Yellow
                            .ForeColor = Color.Black
                            .TextAlign = TextAlignEnum.RightCenter
                        End With
                    End If
                    If Not (MyGridControl.Styles("QuerySumsRightStyle") Is Nothing) Then
                        ' It is already Added
                        sumsRightStyle = MyGridControl.Styles("QuerySumsRightStyle")
                    Else
                        ' Right-hand sums and the corner cells share the same steel-blue look, but
                        ' they are kept as separate named styles.
                        sumsRightStyle = MyGridControl.Styles.Add("QuerySumsRightStyle")
                        With sumsRightStyle
                            .Font = New Font(MyGridControl.Font, FontStyle.Bold)
                            .BackColor = Color.SteelBlue
                            .ForeColor = Color.White
                            .TextAlign = TextAlignEnum.RightCenter
                        End With
                    End If
                    If Not (MyGridControl.Styles("QuerySumsRightBottomStyle") Is Nothing) Then
                        ' It is already Added
                        sumsRightBottomStyle = MyGridControl.Styles("QuerySumsRightBottomStyle")
                    Else
                        sumsRightBottomStyle = MyGridControl.Styles.Add("QuerySumsRightBottomStyle")
                        With sumsRightBottomStyle
                            .Font = New Font(MyGridControl.Font, FontStyle.Bold)
                            .BackColor = Color.SteelBlue
                            .ForeColor = Color.White
                            .TextAlign = TextAlignEnum.RightCenter
                        End With
                    End If

                    ' Additional Columns
                    If Not (MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing) Then
                        ' It is already Added
                        extraColumnHeaderStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
                    Else
                        ' Caption cells of the added columns wrap their text without trimming, so
                        ' long "Total for" captions stay whole in the header.
                        extraColumnHeaderStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                        With extraColumnHeaderStyle
                            .Font = New Font(MyGridControl.Font, FontStyle.Regular)
                            .BackColor = System.Drawing.SystemColors.ControlLight
                            .ForeColor = System.Drawing.SystemColors.ControlText
                            .TextAlign = TextAlignEnum.CenterCenter
                            .Trimming = Drawing.StringTrimming.None
                            .WordWrap = True
                        End With
                    End If
                    If Not (MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing) Then
                        ' It is already Added
                        extraRowHeaderStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
                    Else
                        ' Caption cells of the added rows use the same system colours as the
                        ' column captions, without word wrap.
                        extraRowHeaderStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                        With extraRowHeaderStyle
                            .Font = New Font(MyGridControl.Font, FontStyle.Regular)
                            .BackColor = System.Drawing.SystemColors.ControlLight
                            .ForeColor = System.Drawing.SystemColors.ControlText
                            .TextAlign = TextAlignEnum.CenterCenter
                        End With
                    End If

                    ' These locals are reused by every pass below and are reset at the start of
                    ' each row or column, so no total carries over from one pass to the next.
                    Dim outerIndex, middleIndex, innerIndex As Integer
                    Dim dataColIndex, dataRowIndex As Integer
                    Dim numSums As Integer
                    Dim isNumeric As Boolean
                    Dim colIndex, rowIndex As Integer
                    Dim percent As Boolean
                    Dim sumCell As Double
                    Dim cell As QueryStaticReportCell
                    Dim bottomValue, rightValue As Object

                    Select Case MeasureAxisPosition
                        Case 0
                            With MyGridControl
                                ' Painting is switched off while many cells are written and
                                ' switched back on at the end of this case.
                                .Redraw = False
                                ' Free merging lets the repeated "Sum" and "Total for" captions in
                                ' neighbouring cells merge into one cell where a row or column has
                                ' AllowMerging set.
                                .AllowMerging = AllowMergingEnum.Free
                                ' Add Column Table Extension
                                rowIndex = .Rows.Count - 1
                                ' Add Heirarchical Captions
                                For outerIndex = 0 To mvarFixedColumnCount - 1
                                    ' Each fixed column of the single bottom row gets the same
                                    ' "Sum" text; with row merging enabled these join into one
                                    ' caption.
                                    .Item(rowIndex, outerIndex) = "Sum"
                                    .SetCellStyle(rowIndex, outerIndex, extraRowHeaderStyle)
                                Next
                                ' Allow fixed columns to be merged.
                                .Rows(rowIndex).AllowMerging = True
                                ' First pass, the right-hand sums: for every measure and every
                                ' data row, the cells of that row belonging to the measure are
                                ' added and written into that measure's sum column.
                                For outerIndex = 0 To Me.QueryMeasures.Count - 1
                                    rowIndex = mvarFixedRowCount
                                    ' The grid and the data array use different origins: grid rows
                                    ' start after mvarFixedRowCount and array rows start at the
                                    ' panel's FixedRowCount, so both indexes are advanced
                                    ' together, one step per row.
                                    dataRowIndex = mvarQueryStaticReportPanel.FixedRowCount
                                    For middleIndex = rowIndex To .Rows.Count - mvarSumRowCount - 1
                                        ' loop through row
                                        sumCell = 0
                                        numSums = 0
                                        isNumeric = False
                                        percent = False
                                        dataColIndex = mvarQueryStaticReportPanel.FixedColumnCount
                                        For innerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            ' GetValue on the array can return Nothing for an
                                            ' empty position; such cells are skipped by the test
                                            ' below.
                                            cell = mvarDataArray.GetValue(dataRowIndex, dataColIndex)
                                            ' Only cells whose CellMeasure matches this measure's
                                            ' MeasureName count, so a row that mixes measures is
                                            ' summed separately for each measure.
                                            If (Not (cell Is Nothing) AndAlso cell.CellMeasure.Equals(Me.QueryMeasures(outerIndex).MeasureName)) Then
                                                ' loop through list of Measures
                                                numSums = numSums + 1
                                                ' A cell adds to the sum only when its value is
                                                ' numeric and not flagged as null; isNumeric records
                                                ' that at least one value was added, so a row with
                                                ' no numeric cells is left blank.
                                                If CommonRoutines.IsNumericVariant(cell.CellValue) AndAlso Not cell.CellIsNull Then
                                                    isNumeric = True
                                                    percent = (cell.CellFormattedValue.ToString.IndexOf("%") <> -1)
                                                    sumCell = sumCell + cell.CellValue
                                                End If
                                            End If
                                            dataColIndex = dataColIndex + 1
                                        Next
                                        If isNumeric Then
                                            ' The sum is written with two decimals, a leading
                                            ' zero, no parentheses for negatives and digit
                                            ' grouping; for example 1234.5 is shown as 1,234.50
                                            ' under a culture using comma grouping.
                                            .Item(middleIndex, mvarColumnCount + mvarFixedColumnCount + outerIndex) = FormatNumber(sumCell, 2, TriState.True, TriState.False, TriState.True)
                                        End If
                                        ' The style is set even when no number was written, so the
                                        ' whole sum column has one look.
                                        .SetCellStyle(middleIndex, mvarColumnCount + mvarFixedColumnCount + outerIndex, sumsRightStyle)
                                        dataRowIndex = dataRowIndex + 1
                                    Next
                                Next
                                ' Second pass, the bottom row: for every data column, the cells of
                                ' the measure being processed are added down the column and
                                ' written into the single bottom row.
                                For outerIndex = 0 To Me.QueryMeasures.Count - 1
                                    rowIndex = mvarFixedRowCount
                                    dataColIndex = mvarQueryStaticReportPanel.FixedColumnCount
                                    For middleIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        ' loop through column
                                        sumCell = 0
                                        numSums = 0
                                        isNumeric = False
                                        percent = False
                                        dataRowIndex = mvarQueryStaticReportPanel.FixedRowCount
                                        For innerIndex = rowIndex To .Rows.Count - mvarSumRowCount - 1
                                            cell = mvarDataArray.GetValue(dataRowIndex, dataColIndex)
                                            ' All measures write into the same bottom row, and a
                                            ' column only gets a value from the measure whose
                                            ' cells it holds, since other measures find no
                                            ' matching cells there and leave the cell untouched.
                                            If (Not (cell Is Nothing) AndAlso cell.CellMeasure.Equals(Me.QueryMeasures(outerIndex).MeasureName)) Then
                                                ' loop through list of Measures
                                                numSums = numSums + 1
                                                If CommonRoutines.IsNumericVariant(cell.CellValue) AndAlso Not cell.CellIsNull Then
                                                    isNumeric = True
                                                    percent = (cell.CellFormattedValue.ToString.IndexOf("%") <> -1)
                                                    sumCell = sumCell + cell.CellValue
                                                End If
                                            End If
                                            dataRowIndex = dataRowIndex + 1
                                        Next
                                        If isNumeric Then
                                            ' Row mvarRowCount + mvarFixedRowCount is the last
                                            ' grid row, the one reserved by mvarSumRowCount = 1.
                                            .Item(mvarRowCount + mvarFixedRowCount, middleIndex) = FormatNumber(sumCell, 2, TriState.True, TriState.False, TriState.True)
                                        End If
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount, middleIndex, sumsBottomStyle)
                                        dataColIndex = dataColIndex + 1
                                    Next
                                Next
                                ' TotalsFor
                                rowIndex = mvarFixedRowCount
                                ' Corner totals: each sum column is added down its data rows using
                                ' the text already written by the first pass, and the result goes
                                ' into the bottom row of that column.
                                For middleIndex = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                                    ' loop through column
                                    sumCell = 0
                                    numSums = 0
                                    isNumeric = False
                                    percent = False
                                    For innerIndex = rowIndex To .Rows.Count - mvarSumRowCount - 1
                                        numSums = numSums + 1
                                        bottomValue = .Item(innerIndex, middleIndex)
                                        ' A grid cell with no value counts as 0, so rows without a
                                        ' sum still let the column be added.
                                        If bottomValue Is Nothing Then bottomValue = 0
                                        percent = (bottomValue.ToString.IndexOf("%") <> -1)
                                        ' if % then strip the percent sign
                                        If percent Then bottomValue = Left(bottomValue, Len(bottomValue) - 1)
                                        If CommonRoutines.IsNumericVariant(bottomValue) Then
                                            isNumeric = True
                                            ' The values read back are the formatted strings from
                                            ' FormatNumber, so they are converted with CDbl before
                                            ' being added.
                                            sumCell = sumCell + CDbl(bottomValue)
                                        End If
                                    Next
                                    If isNumeric Then
                                        .Item(mvarRowCount + mvarFixedRowCount, middleIndex) = FormatNumber(sumCell, 2, TriState.True, TriState.False, TriState.True)
                                    End If
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount, middleIndex, sumsRightBottomStyle)
                                Next

                                ' Each column is sized to its content after all sums are present,
                                ' before the header captions are written.
                                For outerIndex = 0 To .Cols.Count - 1
                                    .AutoSizeCol(outerIndex)
                                Next
                                ' Add Rows Table Extension
                                rowIndex = 0
                                ' Add Column Heirarchical Captions
                                For outerIndex = 0 To mvarFixedRowCount - 1
                                    ' The captions start at the first sum column and cover every
                                    ' fixed header row; with 2 fixed rows and measures captioned
                                    ' Sales and Cost, both header rows of columns 7 and 8 read
                                    ' "Total for Sales" and "Total for Cost".
                                    colIndex = mvarColumnCount + mvarFixedColumnCount
                                    For middleIndex = 0 To Me.QueryMeasures.Count - 1
                                        .Item(rowIndex, colIndex) = "Total for " & Me.QueryMeasures(middleIndex).MeasureCaption
                                        .SetCellStyle(rowIndex, colIndex, extraColumnHeaderStyle)
                                        ' Column merging joins the repeated caption down the
                                        ' header rows into one cell.
                                        .Cols(colIndex).AllowMerging = True
                                        colIndex = colIndex + 1
                                    Next
                                    rowIndex = rowIndex + 1
                                Next
                                .Redraw = True
                            End With
                        ' Position 1 mirrors position 0 with rows and columns swapped: a single
                        ' sum column on the right and one sum row per measure at the bottom.
                        Case 1
                            With MyGridControl
                                .Redraw = False
                                .AllowMerging = AllowMergingEnum.Free
                                ' Add Row Table Extension
                                colIndex = .Cols.Count - 1
                                ' Add Heirarchical Captions
                                For outerIndex = 0 To mvarFixedRowCount - 1
                                    ' Every fixed row of the last column gets the "Sum" caption,
                                    ' merged down through the column merge setting.
                                    .Item(outerIndex, colIndex) = "Sum"
                                    .SetCellStyle(outerIndex, colIndex, extraColumnHeaderStyle)
                                Next
                                .Cols(colIndex).AllowMerging = True
                                rowIndex = mvarRowCount + mvarFixedRowCount
                                For outerIndex = 0 To Me.QueryMeasures.Count - 1
                                    ' Each measure's sum row gets the caption "Total for" plus the
                                    ' measure caption in all fixed columns, and the row allows
                                    ' merging so these join into one cell.
                                    For middleIndex = 0 To mvarFixedColumnCount - 1
                                        ' Add Heirarchical Captions
                                        .Item(rowIndex, middleIndex) = "Total for " & Me.QueryMeasures(outerIndex).MeasureCaption
                                        .SetCellStyle(rowIndex, middleIndex, extraRowHeaderStyle)
                                    Next
                                    ' Allow fixed columns to be merged.
                                    .Rows(rowIndex).AllowMerging = True
                                    rowIndex = rowIndex + 1
                                Next
                                ' Add Rows
                                For outerIndex = 0 To Me.QueryMeasures.Count - 1
                                    ' Bottom rows: for each measure and each data column, the
                                    ' measure's cells are added down the column and written into
                                    ' that measure's own sum row.
                                    rowIndex = mvarFixedRowCount
                                    dataColIndex = mvarQueryStaticReportPanel.FixedColumnCount
                                    For middleIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        ' loop through column
                                        sumCell = 0
                                        numSums = 0
                                        isNumeric = False
                                        percent = False
                                        dataRowIndex = mvarQueryStaticReportPanel.FixedRowCount
                                        For innerIndex = rowIndex To .Rows.Count - mvarSumRowCount - 1
                                            ' As in position 0, the array indexes start at the
                                            ' panel's fixed counts and move in step with the grid
                                            ' indexes.
                                            cell = mvarDataArray.GetValue(dataRowIndex, dataColIndex)
                                            If Not (cell Is Nothing) Then
                                                If (cell.CellMeasure.Equals(Me.QueryMeasures(outerIndex).MeasureName)) Then
                                                    numSums = numSums + 1
                                                    If CommonRoutines.IsNumericVariant(cell.CellValue) AndAlso Not cell.CellIsNull Then
                                                        isNumeric = True
                                                        percent = (cell.CellFormattedValue.ToString.IndexOf("%") <> -1)
                                                        sumCell = sumCell + cell.CellValue
                                                    End If
                                                End If
                                            End If
                                            dataRowIndex = dataRowIndex + 1
                                        Next
                                        If isNumeric Then
                                            ' Measure number outerIndex maps to grid row
                                            ' mvarRowCount + mvarFixedRowCount + outerIndex, so
                                            ' with 4 data rows, 2 fixed rows and 3 measures the
                                            ' sum rows are 6, 7 and 8.
                                            .Item(mvarRowCount + mvarFixedRowCount + outerIndex, middleIndex) = FormatNumber(sumCell, 2, TriState.True, TriState.False, TriState.True)
                                        End If
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount + outerIndex, middleIndex, sumsBottomStyle)
                                        dataColIndex = dataColIndex + 1
                                    Next
                                Next

                                ' TotalsFor
                                For outerIndex = 0 To Me.QueryMeasures.Count - 1
                                    ' Right-hand column: for each measure and each data row, the
                                    ' matching cells across the row are added and written into the
                                    ' single sum column.
                                    rowIndex = mvarFixedRowCount
                                    dataRowIndex = mvarQueryStaticReportPanel.FixedRowCount
                                    For middleIndex = rowIndex To .Rows.Count - mvarSumRowCount - 1
                                        ' loop through row
                                        sumCell = 0
                                        numSums = 0
                                        isNumeric = False
                                        percent = False
                                        dataColIndex = mvarQueryStaticReportPanel.FixedColumnCount
                                        For innerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            cell = mvarDataArray.GetValue(dataRowIndex, dataColIndex)
                                            If Not (cell Is Nothing) Then
                                                If (cell.CellMeasure.Equals(Me.QueryMeasures(outerIndex).MeasureName)) Then
                                                    numSums = numSums + 1
                                                    If CommonRoutines.IsNumericVariant(cell.CellValue) AndAlso Not cell.CellIsNull Then
                                                        isNumeric = True
                                                        percent = (cell.CellFormattedValue.ToString.IndexOf("%") <> -1)
                                                        sumCell = sumCell + cell.CellValue
                                                    End If
                                                End If
                                            End If
                                            dataColIndex = dataColIndex + 1
                                        Next
                                        If isNumeric Then
                                            ' Every measure writes into the same column
                                            ' mvarColumnCount + mvarFixedColumnCount; in a row
                                            ' holding numeric cells of more than one measure, the
                                            ' measure processed last leaves its sum in the cell.
                                            .Item(middleIndex, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(sumCell, 2, TriState.True, TriState.False, TriState.True)
                                        End If
                                        .SetCellStyle(middleIndex, mvarColumnCount + mvarFixedColumnCount, sumsRightStyle)
                                        dataRowIndex = dataRowIndex + 1
                                    Next
                                Next

                                ' Corner cells: each per-measure sum row is added across its data
                                ' columns using the formatted values already written by the
                                ' bottom-rows pass.
                                rowIndex = mvarFixedRowCount + mvarRowCount
                                For middleIndex = rowIndex To .Rows.Count - 1
                                    ' loop through row
                                    sumCell = 0
                                    numSums = 0
                                    isNumeric = False
                                    percent = False
                                    For innerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        numSums = numSums + 1
                                        rightValue = .Item(middleIndex, innerIndex)
                                        ' An empty grid cell is treated as 0 so that the
                                        ' conversion and percent test below do not fail on
                                        ' Nothing.
                                        If rightValue Is Nothing Then rightValue = 0
                                        percent = (rightValue.ToString.IndexOf("%") <> -1)
                                        ' if % then strip the percent sign
                                        If percent Then rightValue = Left(rightValue, Len(rightValue) - 1)
                                        If CommonRoutines.IsNumericVariant(rightValue) Then
                                            isNumeric = True
                                            sumCell = sumCell + CDbl(rightValue)
                                        End If
                                    Next
                                    If isNumeric Then
                                        ' The total for the whole sum row lands in the sum column
                                        ' of that row, where the two summary areas cross.
                                        .Item(middleIndex, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(sumCell, 2, TriState.True, TriState.False, TriState.True)
                                    End If
                                    .SetCellStyle(middleIndex, mvarColumnCount + mvarFixedColumnCount, sumsRightBottomStyle)
                                Next

                                ' Columns are sized once more after the sums are written so the
                                ' new figures fit.
                                For outerIndex = 0 To .Cols.Count - 1
                                    .AutoSizeCol(outerIndex)
                                Next
                                .Redraw = True
                            End With
                    End Select

                End If
                ' After the Select, all columns and rows are sized again so the wrapped captions
                ' and merged cells get their final size.
                MyGridControl.AutoSizeCols()
                MyGridControl.AutoSizeRows()
            End If
        End Sub

    End Class
End Namespace
