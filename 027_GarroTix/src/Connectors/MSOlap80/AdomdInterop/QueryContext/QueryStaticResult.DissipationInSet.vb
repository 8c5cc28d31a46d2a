' Replaces each measure value in a C1FlexGrid with its deviation from that measure's average, and
' adds total cells that sum those deviations. ShowDissipationInSetDataFast_1 sizes the grid from
' the query's row, column and measure counts, builds the total styles, then branches on
' MeasureAxisPosition. Position 0 gives one total column per measure on the right and a single
' total row at the bottom. Position 1 gives one total row per measure at the bottom and a single
' total column on the right. Each grid cell is tied to its measure through the
' QueryStaticReportCell stored as user data and through GetFastQueryMeasure, so both must be in
' place before the call.
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements QueryContext.ITableResult


#Region " Dissipation Methods "

    ''' <summary>
    ''' Fills MyGridControl in place and does nothing when mvarColumnHeirarchies is Nothing.
    ''' MyImageList16Olap is accepted but never read here. Redraw is switched off inside each branch
    ''' and switched back on after the branch, so the grid repaints only once, when all values and
    ''' totals are written.
    ''' </summary>
    Private Sub ShowDissipationInSetDataFast_1(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        Dim dataStyle, bottomStyle, extraColumnStyle, extraRowStyle, rightStyle, rightBottomStyle As CellStyle
        Dim measureIndex, outerIndex, innerIndex As Integer
        Dim average As Double = 0
        Dim found As Boolean
        Dim startIndex As Integer
        Dim measure As QueryMeasure = Nothing
        Dim sum As Double
        Dim cell As QueryStaticReportCell
        Dim value As Double

        If mvarColumnHeirarchies Is Nothing Then
        Else
            ' The sum counts are reset first, so an axis position other than 0 or 1 adds no total
            ' rows or columns. In that case the grid is only resized and styled, and nothing is
            ' filled.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            If mvarColumnHeirarchies Is Nothing Then
                Exit Sub
            End If

            Select Case MeasureAxisPosition
                Case 0
                    mvarSumRowCount = 1
                    mvarSumColumnCount = Me.QueryMeasures.Count
                Case 1
                    mvarSumRowCount = Me.QueryMeasures.Count
                    mvarSumColumnCount = 1
            End Select

            With MyGridControl
                ' For example, 3 data columns, 1 fixed column and 2 measures on axis 0 give 3 + 1
                ' + 2 = 6 columns. The totals then go in columns 4 and 5.
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
            End With

            ' These styles are built once, before either branch, and are reused for every total
            ' cell and for the corner cell.
            bottomStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
            rightStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
            rightBottomStyle = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
            extraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
            extraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

            Select Case MeasureAxisPosition
                Case 0
                    Try
                        With MyGridControl
                            .Redraw = False
                            AllowMerge(MyGridControl)
                            MeasuresInCOLSsetFixedCols(MyGridControl, extraRowStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)
                            MeasuresInCOLSsetFixedRows(MyGridControl, extraColumnStyle)
                            ' Runs before the loops below overwrite data cells with deviations.
                            CalculateNewSums(MyGridControl)

                            For measureIndex = 0 To Me.QueryMeasures.Count - 1
                                startIndex = mvarFixedRowCount
                                ' average changes only for a numeric measure with true cells.
                                ' Otherwise it is 0.
                                average = 0
                                If Me.QueryMeasures(measureIndex).IsNumeric AndAlso Me.QueryMeasures(measureIndex).MeasureTrueCellCount <> 0 Then
                                    average = Me.QueryMeasures(measureIndex).FilteredAverage
                                End If
                                ' Row pass: for each measure, walk the visible data rows and read
                                ' across the data columns. Hidden rows are skipped and get no
                                ' total.
                                For outerIndex = startIndex To .Rows.Count - mvarSumRowCount - 1
                                    sum = 0
                                    found = False
                                    If Not .Rows(outerIndex).Visible Then
                                    Else
                                        For innerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            cell = Nothing
                                            measure = Nothing
                                            ' GetType() Is GetType(...) is an exact type test, so
                                            ' a subclass of QueryStaticReportCell is not matched.
                                            ' Cells with no user data are passed over.
                                            If .GetUserData(outerIndex, innerIndex) IsNot Nothing AndAlso .GetUserData(outerIndex, innerIndex).GetType() Is GetType(QueryStaticReportCell) Then
                                                cell = CType(.GetUserData(outerIndex, innerIndex), QueryStaticReportCell)
                                            End If
                                            If Not cell Is Nothing Then
                                                measure = GetFastQueryMeasure(MyGridControl, outerIndex, innerIndex)
                                            End If
                                            ' A row can hold cells of several measures, so only
                                            ' cells whose measure name matches the current measure
                                            ' are rewritten in this pass. The other cells are left
                                            ' for their own measure's pass.
                                            If measure IsNot Nothing AndAlso measure.MeasureName.Equals(Me.QueryMeasures(measureIndex).MeasureName) Then
                                                found = True
                                                If measure.IsNumeric Then
                                                    If cell.CellIsNull Then
                                                        ' A null numeric cell counts as zero. With an
                                                        ' average of 20 and cells 10, null and 40, the
                                                        ' deviations are -10, -20 and 20, and the row total
                                                        ' is -10.
                                                        value = 0 - average
                                                    Else
                                                        value = cell.CellValue - average
                                                    End If
                                                    sum += value
                                                    .Item(outerIndex, innerIndex) = value
                                                    ' The format string is set on the whole column, not
                                                    ' only on this cell.
                                                    .Cols(innerIndex).Format = Me.QueryMeasures(measureIndex).FormatString
                                                Else
                                                    ' Non-numeric values are copied unchanged and are
                                                    ' not added to the row total.
                                                    .Item(outerIndex, innerIndex) = cell.CellValue
                                                End If
                                                GetAndSetCellStyle(MyGridControl, Me.QueryMeasures(measureIndex), outerIndex, innerIndex, "My_Style_")
                                            End If
                                        Next
                                        If found Then
                                            If Me.QueryMeasures(measureIndex).IsNumeric Then
                                                ' The right-hand total column depends on the
                                                ' measure. With 3 data columns and 1 fixed column,
                                                ' measure 1 goes to column 3 + 1 + 1 = 5. The sum is
                                                ' also stored as user data on that cell.
                                                .Item(outerIndex, mvarColumnCount + mvarFixedColumnCount + measureIndex) = sum
                                                .SetUserData(outerIndex, mvarColumnCount + mvarFixedColumnCount + measureIndex, sum)
                                            End If
                                            ' The style is applied whenever the measure was found
                                            ' in the row, including for a non-numeric measure
                                            ' whose total cell holds no value.
                                            SetOnlyCellStyle(MyGridControl, Me.QueryMeasures(measureIndex), outerIndex, mvarColumnCount + mvarFixedColumnCount + measureIndex, rightStyle, "This_Diss_Style_")
                                        End If
                                    End If
                                Next
                            Next

                            ' Column pass for the bottom total row. It recomputes deviations from
                            ' the report cells rather than reading the values already written to
                            ' the grid.
                            For measureIndex = 0 To Me.QueryMeasures.Count - 1
                                startIndex = mvarFixedRowCount
                                measure = Nothing
                                average = 0
                                If Me.QueryMeasures(measureIndex).IsNumeric AndAlso Me.QueryMeasures(measureIndex).MeasureTrueCellCount <> 0 Then
                                    average = Me.QueryMeasures(measureIndex).FilteredAverage
                                End If
                                ' Here outerIndex walks the data columns and innerIndex walks the
                                ' rows, the reverse of the pass above.
                                For outerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    sum = 0
                                    found = False
                                    For innerIndex = startIndex To .Rows.Count - mvarSumRowCount - 1
                                        If Not .Rows(innerIndex).Visible Then
                                        Else
                                            cell = Nothing
                                            measure = Nothing
                                            If .GetUserData(innerIndex, outerIndex) IsNot Nothing AndAlso .GetUserData(innerIndex, outerIndex).GetType() Is GetType(QueryStaticReportCell) Then
                                                cell = CType(.GetUserData(innerIndex, outerIndex), QueryStaticReportCell)
                                            End If
                                            If Not cell Is Nothing Then
                                                measure = GetFastQueryMeasure(MyGridControl, innerIndex, outerIndex)
                                            End If
                                            If Not measure Is Nothing Then
                                                If measure.MeasureName.Equals(Me.QueryMeasures(measureIndex).MeasureName) Then
                                                    found = True
                                                    ' A null cell adds -average without a numeric check.
                                                    ' For a non-numeric measure the average stays 0, so
                                                    ' such a cell adds nothing.
                                                    If cell.CellIsNull Then
                                                        value = 0 - average
                                                        sum += value
                                                    Else
                                                        If measure.IsNumeric Then
                                                            value = cell.CellValue - average
                                                            sum += value
                                                        End If
                                                    End If
                                                Else
                                                    ' The column scan stops at the first visible cell
                                                    ' that belongs to a different measure, so rows below
                                                    ' it are not summed for the current measure. Cells
                                                    ' without a report cell do not stop the scan.
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                    If found Then
                                        If Me.QueryMeasures(measureIndex).IsNumeric Then
                                            ' All measures share one bottom row, at index
                                            ' mvarRowCount + mvarFixedRowCount. A column's total
                                            ' is written only by a measure that was found in that
                                            ' column.
                                            .Item(mvarRowCount + mvarFixedRowCount, outerIndex) = sum
                                        End If
                                        dataStyle = ReturnCellStyle(MyGridControl, Me.QueryMeasures(measureIndex), mvarRowCount + mvarFixedRowCount, outerIndex, bottomStyle, "This_diss_data_Bit_SBot_")
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount, outerIndex, dataStyle)
                                        ' The row height only grows, to fit the font height plus
                                        ' RowHeightConstant. It is never reduced.
                                        If dataStyle.Font.Height + RowHeightConstant > .Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                            .Rows(mvarRowCount + mvarFixedRowCount).Height = dataStyle.Font.Height + RowHeightConstant
                                        End If
                                    End If
                                Next
                            Next

                            ' The corner cell where the right total columns and the bottom total
                            ' row meet is styled after all totals are written.
                            MeasuresInCOLS_NOTHING_Right_corner(MyGridControl, rightBottomStyle, "None", "SUM")
                            SetFiltersOnGridOn(MyGridControl)
                            SetPartialViewFilterFormatedView(MyGridControl, "")
                            RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "")
                        End With
                    Catch ex As Exception
                        ' Any error in the axis 0 fill is reported, and the grid is left partly
                        ' filled. Because the exception is caught, Redraw is still restored below.
                        ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 0")
                    End Try

                Case 1
                    Try
                        With MyGridControl
                            .Redraw = False
                            AllowMerge(MyGridControl)
                            ' Measures on rows: the header rows and columns are set up in the
                            ' mirrored order of axis 0.
                            MeasuresInROWSsetFixedRows(MyGridControl, extraColumnStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)
                            MeasuresInROWSsetFIXEDCols(MyGridControl, extraRowStyle)
                            ' Errors raised while filling values and totals are caught here and
                            ' shown to the user. SetFiltersOnGridOff still runs afterwards.
                            Try
                                For measureIndex = 0 To Me.QueryMeasures.Count - 1
                                    average = 0
                                    If Me.QueryMeasures(measureIndex).IsNumeric AndAlso Me.QueryMeasures(measureIndex).MeasureTrueCellCount <> 0 Then
                                        ' Here the average is the plain mean, not FilteredAverage.
                                        ' For example, MeasureTotalSum 60 over
                                        ' MeasureTrueCellCount 3 gives 20.
                                        average = Me.QueryMeasures(measureIndex).MeasureTotalSum / Me.QueryMeasures(measureIndex).MeasureTrueCellCount
                                    End If
                                    startIndex = mvarFixedRowCount
                                    ' Column pass first. Unlike axis 0, row visibility is not
                                    ' checked, so every data row contributes.
                                    For outerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        sum = 0
                                        found = False
                                        For innerIndex = startIndex To .Rows.Count - mvarSumRowCount - 1
                                            cell = Nothing
                                            measure = Nothing
                                            If .GetUserData(innerIndex, outerIndex) IsNot Nothing AndAlso .GetUserData(innerIndex, outerIndex).GetType() Is GetType(QueryStaticReportCell) Then
                                                cell = CType(.GetUserData(innerIndex, outerIndex), QueryStaticReportCell)
                                            End If
                                            If Not cell Is Nothing Then
                                                measure = GetFastQueryMeasure(MyGridControl, innerIndex, outerIndex)
                                            End If
                                            If measure IsNot Nothing AndAlso measure.MeasureName.Equals(Me.QueryMeasures(measureIndex).MeasureName) Then
                                                found = True
                                                If measure.IsNumeric Then
                                                    ' A null or empty numeric value is treated as zero
                                                    ' and written as -average. With an average of 20,
                                                    ' such a cell shows -20 and adds -20 to the column
                                                    ' total.
                                                    If Not cell.CellIsNull AndAlso Not String.IsNullOrEmpty(CStr(cell.CellValue)) Then
                                                        If cell.CellIsNull Then
                                                            value = -average
                                                        Else
                                                            value = cell.CellValue - average
                                                        End If
                                                        sum += value
                                                        .Item(innerIndex, outerIndex) = value
                                                    Else
                                                        value = -average
                                                        sum += value
                                                        .Item(innerIndex, outerIndex) = value
                                                    End If
                                                Else
                                                    ' Null non-numeric cells keep whatever the grid
                                                    ' already holds.
                                                    If Not cell.CellIsNull Then
                                                        .Item(innerIndex, outerIndex) = cell.CellValue
                                                    End If
                                                End If
                                                GetAndSetCellStyle(MyGridControl, Me.QueryMeasures(measureIndex), innerIndex, outerIndex, "My_Style_")
                                            End If
                                        Next
                                        ' Each measure gets its own bottom row, at mvarRowCount +
                                        ' mvarFixedRowCount + measureIndex. The found flag and sum
                                        ' are passed on so the helper decides what to write in
                                        ' that cell.
                                        MeasuresInROWBottom(MyGridControl, Nothing, Me.QueryMeasures(measureIndex), measureIndex, mvarRowCount + mvarFixedRowCount + measureIndex, outerIndex, found, sum, 1, bottomStyle, "This_Bottom_Style_Diss_MyMeasures_M_")
                                    Next
                                Next

                                ' Row pass second: it must run after the column pass, because it
                                ' sums the deviations that pass wrote into the grid.
                                For measureIndex = 0 To Me.QueryMeasures.Count - 1
                                    startIndex = mvarFixedRowCount
                                    ' The average is not reset here and is not used in this pass,
                                    ' since the sums come from grid items.
                                    If Me.QueryMeasures(measureIndex).IsNumeric AndAlso Me.QueryMeasures(measureIndex).MeasureTrueCellCount <> 0 Then
                                        average = Me.QueryMeasures(measureIndex).MeasureTotalSum / Me.QueryMeasures(measureIndex).MeasureTrueCellCount
                                    End If
                                    For outerIndex = startIndex To .Rows.Count - mvarSumRowCount - 1
                                        sum = 0
                                        found = False
                                        For innerIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            cell = Nothing
                                            measure = Nothing
                                            If .GetUserData(outerIndex, innerIndex) IsNot Nothing AndAlso .GetUserData(outerIndex, innerIndex).GetType() Is GetType(QueryStaticReportCell) Then
                                                cell = CType(.GetUserData(outerIndex, innerIndex), QueryStaticReportCell)
                                            End If
                                            If Not cell Is Nothing Then
                                                measure = GetFastQueryMeasure(MyGridControl, outerIndex, innerIndex)
                                            End If
                                            If measure IsNot Nothing AndAlso measure.MeasureName.Equals(Me.QueryMeasures(measureIndex).MeasureName) Then
                                                found = True
                                                If measure.IsNumeric Then
                                                    If Not .Item(outerIndex, innerIndex) Is Nothing Then
                                                        ' CDbl throws if a grid item is not numeric. That
                                                        ' error is caught by the inner Catch, and
                                                        ' SetFiltersOnGridOff still runs.
                                                        value = CDbl(.Item(outerIndex, innerIndex))
                                                        sum += value
                                                    End If
                                                End If
                                            End If
                                        Next
                                        ' A single right total column, at mvarColumnCount +
                                        ' mvarFixedColumnCount, serves every measure. The measure
                                        ' argument is whatever was left from the last column
                                        ' scanned, so it may be Nothing.
                                        MeasuresInROWRightColumn(MyGridControl, measure, Me.QueryMeasures(measureIndex), outerIndex, mvarColumnCount + mvarFixedColumnCount, found, sum, 1, rightStyle, "This_diss_data_r_")
                                    Next
                                Next

                                MeasuresInROWS_NOTHING_Right_corner(MyGridControl, rightBottomStyle, "None", "SUM")
                            Catch innerEx As Exception
                                ErrorMessage("Dissipation - Fast View", innerEx.Message, "Axis 1")
                            End Try
                            SetFiltersOnGridOff(MyGridControl)
                        End With
                    Catch ex As Exception
                        ' Catches errors from the header setup, and errors from the filter step
                        ' that follows the inner Try.
                        ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 1")
                    End Try
            End Select

            ' Runs after either branch, including after caught errors. It is skipped only if the
            ' sizing or style steps above throw, because those steps sit outside any Try.
            MyGridControl.Redraw = True
        End If
    End Sub

    ''' <summary>
    ''' Entry point for the dissipation view. It calls the fast routine without an image list.
    ''' </summary>
    Private Sub ShowDissipationInSetData(ByRef MyGridControl As C1FlexGrid)
        ShowDissipationInSetDataFast_1(MyGridControl)
    End Sub

#End Region

#Region " SERIES "

    ''' <summary>
    ''' Hands the grid straight to ShowPercentInSeriesDataFast_1, passing it ByRef as received.
    ''' </summary>
    Private Sub ShowPercentInSeriesData(ByRef MyGridControl As C1FlexGrid)
        ShowPercentInSeriesDataFast_1(MyGridControl)
    End Sub

#End Region

End Class
End Namespace
