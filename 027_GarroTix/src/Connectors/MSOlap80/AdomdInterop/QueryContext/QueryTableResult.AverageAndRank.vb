' Fills a C1FlexGrid with "average" and "rank" views of a query result by adding summary rows and
' columns beside the data cells. ShowAverageData and ShowRankData use a full-view path when
' mvarDataArray holds data and hand off to a fast variant when it is Nothing. Each path first
' sizes the grid from the class's row, column and fixed counts plus extra counts set by which axis
' carries the measures. It then builds named cell styles, fills headers and the extra cells with
' redraw off, and finally sets filters and formatting before redraw is switched back on. Failures
' inside an axis branch are caught and shown in a message box rather than rethrown, so the grid
' keeps whatever was written before the failure.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Resources

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult


    ''' <summary>
    ''' Shows the source, then the axis label, then a blank line and the exception text in a modal
    ''' error box titled "CubePlayer". For example, ("Average - Full View", "x", "Axis 0") shows
    ''' "Average - Full View - Axis 0" followed by "x".
    ''' </summary>
    Private Sub ErrorMessage(ByVal MySource As String, ByVal ExMessage As String, ByVal MyAxis As String)
        MessageBox.Show(MySource & " - " & MyAxis & vbCrLf & vbCrLf & ExMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Full-view average display. The optional image list is not used here and is only forwarded to
    ''' the fast variant when there is no data array.
    ''' </summary>
    Private Sub ShowAverageData( _
                 ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)
        Dim myStyleMeasureExtraRow As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureExtraColumn As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalColumn As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalRow As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalRowExtra As C1.Win.C1FlexGrid.CellStyle
        ' Without a column axis the grid is left untouched.
        If mvarColumnAxis Is Nothing Then Exit Sub
        ' A missing data array sends the whole job to the fast path, so none of the code in the
        ' Else block runs.
        If mvarDataArray Is Nothing Then
            ShowAverageDataFast(MyGridControl, MyImageList16Olap)
        Else

            ' The extra counts are reset first, so a MeasuresAxisPosition other than 0 or 1 adds
            ' no summary rows or columns.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            If mvarColumnAxis Is Nothing Then Exit Sub

            ' Position 0 means the measures run along the columns, so one extra bottom row and one
            ' extra column per measure are added. With 3 measures that gives 1 extra row and 3
            ' extra columns; position 1 swaps the two counts.
            Select Case Me.MeasuresAxisPosition
                Case 0
                    mvarSumRowCount = 1
                    mvarSumColumnCount = Me.QueryMeasures.Count
                Case 1
                    mvarSumRowCount = Me.QueryMeasures.Count
                    mvarSumColumnCount = 1
            End Select

            With MyGridControl
                ' With 10 data columns, 2 fixed columns and 3 summary columns, the grid gets 15
                ' columns, and the summary cells sit after the data cells.
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
            End With


            ' The style names start with "QueryAverage", which keeps these styles apart from the
            ' "QueryRank" styles used by the rank view.
            myStyleMeasureTotalColumn = StyleBottom(MyGridControl, "QueryAverageBottomStyle")
            myStyleMeasureTotalRow = StyleRight(MyGridControl, "QueryAverageRightStyle")
            myStyleMeasureTotalRowExtra = StyleRightBottom(MyGridControl, "QueryAverageRightBottomStyle")
            myStyleMeasureExtraColumn = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
            myStyleMeasureExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

            Select Case MeasuresAxisPosition
                Case 0
                    Try
                        With MyGridControl
                            ' Redraw stays off while the cells are filled and is only turned back
                            ' on after the Select, so it is restored even when an exception is
                            ' caught.
                            .Redraw = False
                            AllowMerge(MyGridControl)

                            MeasuresInCOLSsetFixedCols(MyGridControl, myStyleMeasureExtraRow, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE)
                            MeasuresInCOLSsetFixedRows(MyGridControl, myStyleMeasureExtraColumn)

                            ' The right summary column is filled first, then the bottom row, then
                            ' the cell where the two meet. Each call gets its own style key prefix
                            ' and the "AVG" operation.
                            MeasuresInCOLUMNS_DataRight_FullView(MyGridControl, myStyleMeasureTotalRow, "This_Avg_data_Bit_Right_", "AVG")
                            MeasuresInCOLUMNS_DataBottom_FullView(MyGridControl, myStyleMeasureTotalColumn, "This_Avg_data_Bit_Bottom_", "AVG")
                            MeasuresInCOLUMNS_DataRightCorner_FullView(MyGridControl, myStyleMeasureTotalRowExtra, "This_Avg_Diss_Style_Right_Corner", "AVG")


                        End With

                        ' In full view, formatting is applied after the filters are switched on;
                        ' axis 0 enables grid filtering, while axis 1 below disables it.
                        SetFiltersOnGridOn(MyGridControl)
                        SetFullViewFilterFormatedView(MyGridControl, "")
                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0.0, 0.0, "")

                    Catch ex As Exception

                        ' The error is only reported here; the method goes on to restore redraw
                        ' afterwards.
                        ErrorMessage("Average - Full View", ex.Message, "Axis 0")
                    End Try

                Case 1
                    Try

                        With MyGridControl
                            .Redraw = False
                            AllowMerge(MyGridControl)

                            MeasuresInROWSsetFixedRows(MyGridControl, myStyleMeasureExtraColumn, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE)
                            MeasuresInROWSsetFIXEDCols(MyGridControl, myStyleMeasureExtraRow)
                            MeasuresInROWS_DataBottom_FullView(MyGridControl, myStyleMeasureTotalColumn, "This_Avg_data_Bit_Axis1_bottom_", "AVG")

                            MeasuresInROWS_DataRight_FullView(MyGridControl, myStyleMeasureTotalRow, "This_Avg_data_Bit_Axis1_Right_", "AVG")
                            MeasuresInROWSdataRightCorner(MyGridControl, myStyleMeasureTotalRowExtra, "This_Avg_data_Bit_Axis1_Right_Corner_", "AVG")
                        End With

                        SetFiltersOnGridOff(MyGridControl)

                    Catch ex As Exception

                        ErrorMessage("Average - Full View", ex.Message, "Axis 1")
                    End Try

            End Select

            With MyGridControl
                .Redraw = True
            End With
        End If
    End Sub
    ''' <summary>
    ''' Fast average display. It sizes the grid and builds the styles exactly as the full view does,
    ''' but it fills cells with the non-FullView helpers and uses the partial-view format instead of
    ''' the full-view one.
    ''' </summary>
    Friend Sub ShowAverageDataFast( _
                 ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)
        Dim myStyleMeasureExtraRow As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureExtraColumn As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalColumn As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalRow As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalRowExtra As C1.Win.C1FlexGrid.CellStyle
        If mvarColumnAxis Is Nothing Then Exit Sub

        mvarSumRowCount = 0
        mvarSumColumnCount = 0
        ' This repeats the check made a few lines above and changes nothing at runtime.
        If mvarColumnAxis Is Nothing Then Exit Sub

        Select Case Me.MeasuresAxisPosition
            Case 0
                mvarSumRowCount = 1
                mvarSumColumnCount = Me.QueryMeasures.Count
            Case 1
                mvarSumRowCount = Me.QueryMeasures.Count
                mvarSumColumnCount = 1
        End Select

        With MyGridControl
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount

        End With


        myStyleMeasureTotalColumn = StyleBottom(MyGridControl, "QueryAverageBottomStyle")
        myStyleMeasureTotalRow = StyleRight(MyGridControl, "QueryAverageRightStyle")
        myStyleMeasureTotalRowExtra = StyleRightBottom(MyGridControl, "QueryAverageRightBottomStyle")
        myStyleMeasureExtraColumn = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        myStyleMeasureExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case MeasuresAxisPosition
            Case 0
                Try
                    With MyGridControl
                        .Redraw = False
                        AllowMerge(MyGridControl)

                        ' The partial-view format is applied before any headers or summary cells
                        ' are written, whereas the full view formats only after the filters are
                        ' set.
                        SetPartialViewFilterFormatedView(MyGridControl, "")

                        MeasuresInCOLSsetFixedCols(MyGridControl, myStyleMeasureExtraRow, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE)
                        MeasuresInCOLSsetFixedRows(MyGridControl, myStyleMeasureExtraColumn)
                        ' The fill order matches the full view: right column, bottom row, then
                        ' corner, each with its own style key prefix.
                        MeasuresInCOLSdataRight(MyGridControl, myStyleMeasureTotalRow, "This_Avg_Style_Right_", "AVG")
                        MeasuresInCOLSdataBottom(MyGridControl, myStyleMeasureTotalColumn, "This_Avg_Bottom_Row_Style_", "AVG")
                        MeasuresInCOLSdataRightCorner(MyGridControl, myStyleMeasureTotalRowExtra, "This_Avg_Right_Corner_", "AVG")

                    End With

                    SetFiltersOnGridOn(MyGridControl)
                    ' Both axis branches of the fast view call the right extra column formatting,
                    ' unlike the full view, whose axis-1 branch does not.
                    RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0.0, 0.0, "")

                Catch ex As Exception

                    ErrorMessage("Average - Fast View", ex.Message, "Axis 0")
                End Try

            Case 1
                Try
                    With MyGridControl
                        .Redraw = False
                        AllowMerge(MyGridControl)
                        MeasuresInROWSsetFixedRows(MyGridControl, myStyleMeasureExtraColumn, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_AVERAGE)
                        MeasuresInROWSsetFIXEDCols(MyGridControl, myStyleMeasureExtraRow)
                        MeasuresInROWSdataBottom(MyGridControl, myStyleMeasureTotalColumn, "This_Avg_Right_Bottom_", "AVG")
                        MeasuresInROWSdataRight(MyGridControl, myStyleMeasureTotalRow, "This_Avg_Right_Column_", "AVG")
                        MeasuresInROWSdataRightCorner(MyGridControl, myStyleMeasureTotalRowExtra, "This_Avg_Right_Corner_", "AVG")

                    End With

                    SetFiltersOnGridOff(MyGridControl)
                    ' Axis 1 disables filtering but still formats the right extra column with the
                    ' same neutral arguments used for axis 0.
                    RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0.0, 0.0, "")

                Catch ex As Exception

                    ErrorMessage("Average - Fast View", ex.Message, "Axis 1")
                End Try

        End Select

        With MyGridControl
            .Redraw = True
        End With
    End Sub
    ''' <summary>
    ''' Full-view rank display. It ranks the data cells, sums each measure into extra cells along
    ''' one direction only, and then ranks those sums. Without a data array it hands off to
    ''' ShowRankDataFast.
    ''' </summary>
    Private Sub ShowRankData( _
               ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)
        Dim myStyleMeasureExtraRow As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureExtraColumn As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalColumn As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalRow As C1.Win.C1FlexGrid.CellStyle
        Dim myStyleMeasureTotalRowExtra As C1.Win.C1FlexGrid.CellStyle
        ' Holds the running sum for one measure over a single row or column and is reset before
        ' each one.
        Dim mySumNumericValue As Double
        Dim myNumericCell As Boolean
        Dim i As Integer
        Dim j As Integer
        If mvarColumnAxis Is Nothing Then Exit Sub
        If mvarDataArray Is Nothing Then
            ShowRankDataFast(MyGridControl, MyImageList16Olap)
        Else

            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            If mvarColumnAxis Is Nothing Then Exit Sub
            ' Unlike the average view, rank adds summary cells in one direction only. Axis 0 adds
            ' one extra column per measure and no extra row, while axis 1 does the reverse.
            Select Case Me.MeasuresAxisPosition
                Case 0
                    mvarSumRowCount = 0
                    mvarSumColumnCount = Me.QueryMeasures.Count
                Case 1
                    mvarSumRowCount = Me.QueryMeasures.Count
                    mvarSumColumnCount = 0
            End Select

            With MyGridControl
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount


            End With

            myStyleMeasureTotalColumn = StyleBottom(MyGridControl, "QueryRankBottomStyle")
            myStyleMeasureTotalRow = StyleRight(MyGridControl, "QueryRankRightStyle")
            myStyleMeasureTotalRowExtra = StyleRightBottom(MyGridControl, "QueryRankRightBottomStyle")
            myStyleMeasureExtraColumn = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
            myStyleMeasureExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

            Select Case MeasuresAxisPosition
                Case 0
                    Try
                        With MyGridControl
                            .Redraw = False
                            AllowMerge(MyGridControl)

                            MeasuresInCOLSsetFixedRows(MyGridControl, myStyleMeasureExtraColumn)


                            ' Each data column is ranked before any summary columns are filled.
                            ' The range runs from the first non-fixed column to the last data
                            ' column.
                            For j = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                CalculateColumnRank(MyGridControl, j, True)
                            Next

                            ' For each measure and each data row, this adds up the original values
                            ' of the numeric cells tagged with that measure's name. The result
                            ' goes into that measure's own extra column at index fixed columns +
                            ' data columns + measure index.
                            For i = 0 To Me.QueryMeasures.Count - 1
                                For j = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    ' Hidden rows jump straight to the label, so they get no sum,
                                    ' no user data and no style in the extra columns.
                                    If Not .Rows(j).Visible Then GoTo Continue_for
                                    mySumNumericValue = 0
                                    myNumericCell = False

                                    ' Any exception while scanning a row, such as a failed cast or
                                    ' CDbl, silently ends the scan for that row, and whatever had
                                    ' been summed up to then is still used.
                                    Try
                                        For k As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            ' User data that is not a QueryTableCell makes the
                                            ' cast throw, and the Try above catches it.
                                            Dim myUserDataAux1 As QueryTableCell = CType(MyGridControl.GetUserData(j, k), QueryTableCell)
                                            If Not myUserDataAux1 Is Nothing Then
                                                If myUserDataAux1.CellMeasure.Equals(Me.QueryMeasures(i).MeasureName) Then
                                                    If myUserDataAux1.IsNumericCell Then
                                                        myNumericCell = True
                                                        mySumNumericValue += CDbl(myUserDataAux1.ValueOriginal)
                                                    End If
                                                End If
                                            End If
                                        Next

                                    Catch ex As Exception
                                    End Try
                                    ' FormatNumber gives 2 decimals, a leading zero, a minus sign
                                    ' instead of parentheses, and digit grouping, so 1234.5 shows
                                    ' as 1,234.50 in an English culture.
                                    If myNumericCell Then
                                        If Me.QueryMeasures(i).IsNumeric Then
                                            .Item(j, mvarColumnCount + mvarFixedColumnCount + i) = FormatNumber(mySumNumericValue, 2, TriState.True, TriState.False, TriState.True)
                                            ' The raw Double sum is stored as user data next to
                                            ' the formatted text.
                                            .SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, mySumNumericValue)
                                        End If
                                    Else
                                        ' A row with no numeric cell for this measure gets 0.0 as
                                        ' user data and no text. If the measure itself is not
                                        ' numeric but some cells are, neither text nor user data
                                        ' is set.
                                        .SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, 0.0)
                                    End If


                                    ' The style is applied to every visible row, whether or not a
                                    ' value was written.
                                    .SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount + i, myStyleMeasureTotalRow)
Continue_for:
                                Next

                            Next

                            ' Only after the sums are in place is each extra column ranked,
                            ' running from the first summary column to the last grid column.
                            For j = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                                CalculateExtraColumnRank(MyGridControl, j, True)
                            Next
                        End With

                        SetFiltersOnGridOn(MyGridControl)
                        ' Rank passes "I" as the format argument to both formatting calls, where
                        ' the average view passes an empty string.
                        SetFullViewFilterFormatedView(MyGridControl, "I")

                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0.0, 0.0, "I")

                    Catch ex As Exception

                        ErrorMessage("Rank - Full View", ex.Message, "Axis 0")
                    End Try

                Case 1
                    Try
                        With MyGridControl
                            .Redraw = False
                            AllowMerge(MyGridControl)

                            MeasuresInROWSsetFIXEDCols(MyGridControl, myStyleMeasureExtraRow)

                            ' Axis 1 mirrors axis 0 by ranking each data row before any summary
                            ' rows are filled.
                            For i = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                CalculateRowRank(MyGridControl, i, True)
                            Next

                            ' The sums here run down each data column into the extra row fixed
                            ' rows + data rows + measure index. Unlike axis 0, hidden columns are
                            ' not skipped, there is no per-cell Try, and no user data is stored
                            ' for the sum.
                            For i = 0 To Me.QueryMeasures.Count - 1
                                For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    mySumNumericValue = 0
                                    myNumericCell = False
                                    For k As Integer = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                        Dim myUserDataAux1 As QueryTableCell = CType(MyGridControl.GetUserData(k, j), QueryTableCell)
                                        If Not myUserDataAux1 Is Nothing Then
                                            If myUserDataAux1.CellMeasure.Equals(Me.QueryMeasures(i).MeasureName) Then
                                                If myUserDataAux1.IsNumericCell Then
                                                    myNumericCell = True
                                                    ' A failed CDbl here is caught only by the branch's
                                                    ' outer Try, which ends the whole axis-1 fill,
                                                    ' including the ranking of the extra rows.
                                                    mySumNumericValue += CDbl(myUserDataAux1.ValueOriginal)
                                                End If
                                            End If
                                        End If
                                    Next
                                    If myNumericCell Then
                                        .Item(mvarRowCount + mvarFixedRowCount + i, j) = FormatNumber(mySumNumericValue, 2, TriState.True, TriState.False, TriState.True)
                                    End If

                                    ' The bottom style is applied even to cells that got no sum.
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount + i, j, myStyleMeasureTotalColumn)
                                Next
                            Next
                            ' Each summary row is ranked after all the sums are written.
                            For i = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                                CalculateExtraRowRank(MyGridControl, i, True)
                            Next
                        End With

                        ' Filtering is switched off for axis 1, and no formatting calls follow in
                        ' this branch.
                        SetFiltersOnGridOff(MyGridControl)
                    Catch ex As Exception

                        ErrorMessage("Rank - Full View", ex.Message, "Axis 1")
                    End Try

            End Select

            ' Redraw is restored here for both axes, including after a caught error.
            With MyGridControl
                .Redraw = True
            End With
        End If
    End Sub

End Class

End Namespace
