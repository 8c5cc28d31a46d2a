' Puts one measure's stored cell values into a C1FlexGrid for display, runs the display routine
' for the chosen results mode, copies a measure's values out into a Double array, sets the format
' of the summary columns, and works out the grid's fixed row and column counts. Each data cell
' carries a QueryStaticReportCell in its user data, and GetFastQueryMeasure maps a grid position
' to the QueryMeasure behind it. Every routine takes its loop bounds from shared count fields:
' mvarFixedRowCount and mvarFixedColumnCount, set by PrepareFullGridInfo, and mvarSumRowCount and
' mvarSumColumnCount, which mark off summary rows and columns at the grid's end.
' MeasureAxisPosition picks which of two loop layouts each routine uses: measures spread across
' columns or down rows.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionInformation
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionInformation
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants.AdomdConstants
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

        ''' <summary>
        ''' Sets both sum counts to zero before dispatching, so the routine for each mode starts
        ''' with no summary rows or columns counted. The chosen mode is stored in mvarResultsMode.
        ''' </summary>
        Friend Sub SetTableResultsModeFast_AfterFilter(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyResultsMode As GridResultsModeEnum = GridResultsModeEnum.Value)
            mvarSumRowCount = 0
            mvarSumColumnCount = 0

            mvarResultsMode = MyResultsMode
            Select Case mvarResultsMode
                ' Value mode calls nothing, and the grid keeps the values already in its cells.
                Case GridResultsModeEnum.Value
                    'Not needed Because when we dissipate we set the values
                Case GridResultsModeEnum.Average
                    ' The average, percent, rank, summary and dissipation routines get Nothing as
                    ' their second argument. Difference and MaxMin take only the grid.
                    ShowAverageDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.Difference
                    ShowDifferenceDataFast_1(MyGridControl)
                Case GridResultsModeEnum.MaxMin
                    ShowMaxMinDataFast_1(MyGridControl)
                Case GridResultsModeEnum.PercentInSeries
                    ShowPercentInSeriesDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.PercentInSet
                    ShowPercentInSetDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.Rank
                    ShowRankDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.SummaryRight
                    ShowSummaryRightDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.SummaryBottom
                    ShowSummaryBottomDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.SummaryBoth
                    ShowSummaryBothDataFast_1(MyGridControl, Nothing)
                Case GridResultsModeEnum.Dissipation
                    ShowDissipationInSetDataFast_1(MyGridControl, Nothing)
            End Select
        End Sub

        ''' <summary>
        ''' Writes the stored values of one measure back into the grid as display data. A cell
        ''' changes only when its user data is a QueryStaticReportCell and its measure name equals
        ''' both ControlQueryMeasureUN and the name of the QueryMeasures entry being looped. Cells
        ''' of other measures are left untouched.
        ''' </summary>
        Public Sub ShowMiniGraphNumericNoMergeFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing, Optional ByVal ControlQueryMeasureUN As String = "") Implements ITableResult.ShowMiniGraphNumericNoMergeFast
            Dim Row As Integer
            Dim Sum As Double
            Dim FoundMeasure As QueryMeasure = Nothing
            Dim Found As Boolean

            Sum = 0

            ' Leaves before touching the grid when no column hierarchies are set, so the grid is
            ' neither resized nor frozen.
            If mvarColumnHeirarchies Is Nothing Then Return

            ' With zero sum counts, the resize below and every loop bound cover the whole data
            ' area, and no room is kept for summary rows or columns.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0

            If mvarColumnHeirarchies Is Nothing Then Exit Sub

            Select Case MeasureAxisPosition
                Case CrossJoinAxisEnum.MeasureInColumn
                    mvarSumRowCount = 0
                    mvarSumColumnCount = 0
                Case CrossJoinAxisEnum.MeasureInRow
                    mvarSumRowCount = 0
                    mvarSumColumnCount = 0
            End Select

            With MyGridControl
                ' The grid size is the data count plus the fixed count plus the sum count. For
                ' example, 10 data columns, 3 fixed and 0 sums give 13 columns.
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
            End With

            Dim BottomStyle As C1.Win.C1FlexGrid.CellStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
            Dim RightStyle As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
            Dim RightBottomStyle As C1.Win.C1FlexGrid.CellStyle = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

            Dim FixedExtraColStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
            Dim FixedExtraRowStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

            Dim MeasureIndex As Integer
            Dim ColumnIndex As Integer
            Dim RowIndex As Integer


            Select Case MeasureAxisPosition
                Case CrossJoinAxisEnum.MeasureInColumn
                    Try
                        With MyGridControl
                            ' Redraw stays off through the loops so the grid is not repainted
                            ' after each cell. It is turned back on at the end of the method,
                            ' whichever branch ran.
                            .Redraw = False
                            ' CalculateNewSums is called only in the measure-in-column layout,
                            ' before any values are written.
                            CalculateNewSums(MyGridControl)
                            For MeasureIndex = 0 To Me.QueryMeasures.Count - 1
                                Row = mvarFixedRowCount
                                For RowIndex = Row To .Rows.Count - mvarSumRowCount - 1
                                    Sum = 0
                                    Found = False
                                    ' This branch skips hidden rows, such as rows removed by a
                                    ' filter. The MeasureInRow branch writes into hidden rows as
                                    ' well.
                                    If (.Rows(RowIndex).Visible = True) Then
                                        For ColumnIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            Dim TheResults As QueryStaticReportCell = Nothing
                                            FoundMeasure = Nothing
                                            If (Not .GetUserData(RowIndex, ColumnIndex) Is Nothing) Then
                                                ' GetType Is compares the exact runtime type, so
                                                ' user data of any other type, subclasses included,
                                                ' is treated as no report cell.
                                                If (.GetUserData(RowIndex, ColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                                    TheResults = .GetUserData(RowIndex, ColumnIndex)
                                                End If
                                            End If
                                            If (Not TheResults Is Nothing) Then
                                                ' A cell's measure is looked up from its row and
                                                ' column only when the cell holds a report cell.
                                                ' Otherwise FoundMeasure stays Nothing and the cell
                                                ' is skipped.
                                                FoundMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)
                                            End If
                                            If (Not FoundMeasure Is Nothing) Then
                                                If (FoundMeasure.MeasureName = ControlQueryMeasureUN) Then
                                                    ' The outer loop runs over every query measure, so a
                                                    ' cell is written once for each QueryMeasures entry
                                                    ' with a matching name. When names are unique, that
                                                    ' is once.
                                                    If (Not FoundMeasure Is Nothing) AndAlso (FoundMeasure.MeasureName.Equals(Me.QueryMeasures(MeasureIndex).MeasureName)) Then
                                                        Found = True
                                                        If FoundMeasure.IsNumeric Then
                                                            Dim CellValue As Double
                                                            ' A null cell shows 0. A non-null value is assigned
                                                            ' to a Double, and a value that cannot be converted
                                                            ' raises an error, which the Catch below reports.
                                                            If TheResults.CellIsNull Then
                                                                CellValue = 0
                                                            Else
                                                                CellValue = TheResults.CellValue
                                                            End If
                                                            Sum += CellValue

                                                            .SetData(RowIndex, ColumnIndex, CellValue)

                                                            ' The format is set per column, so the last measure
                                                            ' written into a column decides how every cell in
                                                            ' that column displays.
                                                            .Cols(ColumnIndex).Format = Me.QueryMeasures(MeasureIndex).FormatString
                                                        Else
                                                            ' Non-numeric measures get the cell's raw value with
                                                            ' no conversion.
                                                            .SetData(RowIndex, ColumnIndex, TheResults.CellValue)
                                                        End If

                                                        ' The style is set per cell under the "My_Style_"
                                                        ' prefix after the value is in place, for numeric
                                                        ' and non-numeric measures alike.
                                                        GetAndSetCellStyle(MyGridControl, Me.QueryMeasures(MeasureIndex), RowIndex, ColumnIndex, "My_Style_")
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Next RowIndex
                            Next
                        End With
                    Catch ex As System.Exception
                        ' An error anywhere in this branch is shown as a message and not passed
                        ' on. The loops stop at the cell that failed.
                        ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 0")
                    End Try
                Case CrossJoinAxisEnum.MeasureInRow
                    Try
                        With MyGridControl
                            .Redraw = False

                            ' This inner Catch passes errors from the loops on to the outer Catch,
                            ' which reports them with the "Axis 1" message below.
                            Try
                                For MeasureIndex = 0 To Me.QueryMeasures.Count - 1
                                    Row = mvarFixedRowCount
                                    'loop columns to find measure to sum
                                    For ColumnIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        'Check and see if rows have sums for this column
                                        Sum = 0
                                        Found = False
                                        ' Here columns form the outer loop and rows the inner one,
                                        ' to match measures laid out down the rows.
                                        For RowIndex = Row To .Rows.Count - mvarSumRowCount - 1
                                            Dim TheResults As QueryStaticReportCell = Nothing
                                            FoundMeasure = Nothing
                                            If (Not .GetUserData(RowIndex, ColumnIndex) Is Nothing) Then
                                                If (.GetUserData(RowIndex, ColumnIndex).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                                    TheResults = .GetUserData(RowIndex, ColumnIndex)
                                                End If
                                            End If
                                            If (Not TheResults Is Nothing) Then
                                                FoundMeasure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)
                                            End If

                                            If (Not FoundMeasure Is Nothing) AndAlso (FoundMeasure.MeasureName = ControlQueryMeasureUN) Then
                                                If (Not FoundMeasure Is Nothing) AndAlso (FoundMeasure.MeasureName.Equals(Me.QueryMeasures(MeasureIndex).MeasureName)) Then
                                                    Found = True

                                                    If FoundMeasure.IsNumeric Then
                                                        Dim CellValue As Double
                                                        ' A null cell or an empty value is written as 0.
                                                        ' Only a non-null, non-empty value is converted to
                                                        ' Double.
                                                        If (TheResults.CellIsNull = False) AndAlso (Not String.IsNullOrEmpty(TheResults.CellValue)) Then
                                                            If TheResults.CellIsNull Then
                                                                CellValue = 0
                                                            Else
                                                                CellValue = TheResults.CellValue
                                                            End If
                                                            .SetData(RowIndex, ColumnIndex, CellValue)
                                                        Else
                                                            CellValue = 0
                                                            Sum += CellValue
                                                            .SetData(RowIndex, ColumnIndex, CellValue)
                                                        End If
                                                    Else
                                                        ' A null cell of a non-numeric measure keeps
                                                        ' whatever data the grid already holds.
                                                        If TheResults.CellIsNull = False Then .SetData(RowIndex, ColumnIndex, TheResults.CellValue)
                                                    End If

                                                    GetAndSetCellStyle(MyGridControl, Me.QueryMeasures(MeasureIndex), RowIndex, ColumnIndex, "My_Style_")
                                                End If
                                            End If
                                        Next

                                    Next
                                Next
                            Catch ex As System.Exception
                                Throw
                            End Try
                        End With
                    Catch ex As System.Exception
                        ' Errors from this layout, including those passed on by the inner Catch,
                        ' are shown with the "Axis 1" label and stop the loops.
                        ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 1")
                    End Try
            End Select

            ' This runs after both Catch blocks, so a failure inside the loops does not leave the
            ' grid with Redraw off.
            MyGridControl.Redraw = True
        End Sub

        ''' <summary>
        ''' Sets the data type and display format of each summary column to the right of the data
        ''' area. Each column's measure comes from its header text in the last fixed row.
        ''' </summary>
        Private Sub RightExtraColumnFilterFormatStyle(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal Myfound As Boolean, ByVal mysum As Double, ByVal mycount As Double, _
                                                          Optional ByVal StringFormat As String = "My_Right_Corner_Style")
            Dim style As C1.Win.C1FlexGrid.CellStyle
            Dim co As Integer
            Try
                ' The range covers only the sum columns. For example, 10 data columns, 3 fixed and
                ' 2 sums give columns 13 and 14, and with no sums the loop does nothing.
                For co = mvarColumnCount + mvarFixedColumnCount To mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount - 1
                    ' The measure name is the header text minus its last three characters, so
                    ' "UnitsAvg" becomes "Units". A header shorter than three characters throws,
                    ' and the Catch ends the whole loop.
                    Dim MeasureName As String = MyGrid(mvarFixedRowCount - 1, co).ToString.Substring(0, MyGrid(mvarFixedRowCount - 1, co).ToString.Length - 3)
                    style = MyStyle
                    ' The measure is looked up first by a unique name built as [Measures].[name].
                    ' If that gives Nothing, the first measure whose caption equals the name is
                    ' used.
                    Dim TheMeasure As QueryMeasure = Me.QueryMeasures(String.Format("[Measures].[{0}]", MeasureName))
                    If (TheMeasure Is Nothing) Then
                        For Each mymeasure As QueryMeasure In Me.QueryMeasures
                            If (MeasureName = mymeasure.MeasureCaption) Then
                                TheMeasure = mymeasure
                                Exit For
                            End If
                        Next
                    End If
                    If (Not TheMeasure Is Nothing) Then
                        ' "%" gives a percent format with two decimals, "I" gives a grouped
                        ' integer format, and any other value, including the default, gives the
                        ' measure's original format string. All three set the column to the
                        ' measure's system type.
                        If (StringFormat = "%") Then
                            MyGrid.Cols(co).DataType = TheMeasure.MeasureSystemType
                            MyGrid.Cols(co).Format = "#,#0.00%"
                        ElseIf (StringFormat = "I") Then
                            MyGrid.Cols(co).DataType = TheMeasure.MeasureSystemType
                            MyGrid.Cols(co).Format = "#,###"
                        Else
                            MyGrid.Cols(co).DataType = TheMeasure.MeasureSystemType
                            MyGrid.Cols(co).Format = TheMeasure.FormatStringOriginal
                        End If
                    Else
                        ' A header that matches no measure makes the column a String column with
                        ' no format, so its values show as plain text.
                        MyGrid.Cols(co).DataType = GetType(String)
                        MyGrid.Cols(co).Format = ""
                    End If
                Next
            Catch ex As System.Exception
                ' One failing column stops the loop, and the columns after it keep their earlier
                ' type and format.
                ErrorMessage("RightCorner Style", ex.Message, " ")
            End Try
        End Sub

        ''' <summary>
        ''' Only the Fast and FastOnDemand display modes return data. In any other mode the function
        ''' ends with no Return, so the caller gets Nothing.
        ''' </summary>
        Public Function GetMeasureData(ByRef MyMeasure As QueryMeasure, ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid) As Array Implements ITableResult.GetMeasureData

            Select Case Me.DisplayMode

                Case DisplayModeEnum.Fast, DisplayModeEnum.FastOnDemand
                    Return GetMeasureDataFast(MyMeasure, MyGridControl)
            End Select

        End Function


        ''' <summary>
        ''' Copies one measure's numeric values from the grid into a two-dimensional Double array
        ''' whose indices both start at 1. A first pass counts matching cells along one line of data
        ''' to size the array, and a second pass fills it from the whole data area. Each data row or
        ''' column must therefore hold no more matching cells than that first line, or the fill goes
        ''' past the array's bounds.
        ''' </summary>
        Public Function GetMeasureDataFast(ByRef MyMeasure As QueryMeasure, ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid) As Array
            Dim tempvalue As Array = Nothing
            Dim FixedRow As Integer
            Dim FixedColumn As Integer
            Dim Row As Integer
            Dim Column As Integer
            Dim TotalNumberofRows, TotalNumberofColumns As Integer
            Dim Found As Boolean
            Dim myMSCTempvalue As QueryMeasure

            Select Case MeasureAxisPosition

                Case CrossJoinAxisEnum.MeasureInColumn
                    FixedRow = mvarFixedRowCount
                    FixedColumn = mvarFixedColumnCount
                    With MyGridControl
                        TotalNumberofRows = 0
                        Dim TotalNumberofMeasures As Integer = 0
                        'Count TotalNumberofColumns equal to Measures
                        For Column = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                            myMSCTempvalue = Nothing
                            If (Not .GetUserData(FixedRow, Column) Is Nothing) Then
                                If (.GetUserData(FixedRow, Column).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                    myMSCTempvalue = GetFastQueryMeasure(MyGridControl, FixedRow, Column)
                                End If
                            End If
                            If (Not myMSCTempvalue Is Nothing) Then
                                If (myMSCTempvalue.MeasureName.Equals(MyMeasure.MeasureName)) Then
                                    TotalNumberofMeasures += 1
                                End If
                            End If
                        Next
                        ' The row count uses the grid's own Rows.Fixed, not mvarFixedRowCount. For
                        ' example, 12 rows, 0 sums and 2 fixed give 10 array rows.
                        TotalNumberofRows = .Rows.Count - mvarSumRowCount - .Rows.Fixed
                        Dim RowDim() As Integer = {TotalNumberofRows, TotalNumberofMeasures}
                        Dim ColDim() As Integer = {1, 1}
                        ' Lower bounds of {1,1} give indices 1 to rows and 1 to measures. Double
                        ' elements start at 0, so any cell that is skipped reads as 0.
                        tempvalue = Array.CreateInstance(GetType(Double), RowDim, ColDim)
                        TotalNumberofRows = 0
                        Dim MeasureIndex As Integer = 0

                        For Row = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            'Increment Row Number
                            TotalNumberofRows += 1
                            ' MeasureIndex restarts on each row and goes up only for matching
                            ' numeric cells. A row with more such cells than the first data row
                            ' raises an index error, which nothing here catches.
                            MeasureIndex = 0
                            'Loop columns to find measure to sum
                            For Column = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Dim TheResults As QueryStaticReportCell = Nothing
                                myMSCTempvalue = Nothing
                                If (Not .GetUserData(Row, Column) Is Nothing) Then
                                    If (.GetUserData(Row, Column).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                        TheResults = .GetUserData(Row, Column)
                                    End If
                                End If
                                If (Not TheResults Is Nothing) Then
                                    myMSCTempvalue = GetFastQueryMeasure(MyGridControl, Row, Column)
                                End If

                                ' Filling also requires IsNumeric, which the sizing pass did not.
                                ' For a non-numeric measure the array is sized but stays all zero.
                                If (Not myMSCTempvalue Is Nothing) AndAlso (myMSCTempvalue.MeasureName.Equals(MyMeasure.MeasureName)) AndAlso (myMSCTempvalue.IsNumeric = True) Then
                                    MeasureIndex += 1
                                    'Set Value to 0 to check for nulls
                                    tempvalue.SetValue(0, TotalNumberofRows, MeasureIndex)
                                    If myMSCTempvalue.IsNumeric AndAlso Not TheResults.CellIsNull Then
                                        ' Values below -1E+308 become 0, and values above 1E+308
                                        ' are capped at 1E+308. So negative infinity is stored as
                                        ' 0 and positive infinity as 1E+308, and null cells keep
                                        ' the 0 set just before.
                                        If (TheResults.CellValue < -1E+308) Then
                                            tempvalue.SetValue(0, TotalNumberofRows, MeasureIndex)
                                        ElseIf (TheResults.CellValue > 1E+308) Then
                                            tempvalue.SetValue(1E+308, TotalNumberofRows, MeasureIndex)
                                        Else
                                            tempvalue.SetValue(TheResults.CellValue, TotalNumberofRows, MeasureIndex)
                                        End If
                                    End If
                                End If
                            Next
                        Next Row
                    End With


                Case CrossJoinAxisEnum.MeasureInRow

                    FixedRow = mvarFixedRowCount
                    FixedColumn = mvarFixedColumnCount
                    With MyGridControl
                        TotalNumberofRows = 0
                        Dim TotalNumberofMeasures As Integer = 0
                        ' Sizing counts the rows whose cell in the first data column belongs to
                        ' the measure, and that count becomes the first dimension.
                        For Row = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            myMSCTempvalue = Nothing
                            If (Not .GetUserData(Row, FixedColumn) Is Nothing) Then
                                If (.GetUserData(Row, FixedColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                    myMSCTempvalue = GetFastQueryMeasure(MyGridControl, Row, FixedColumn)
                                End If
                            End If

                            If (Not myMSCTempvalue Is Nothing) Then
                                If (myMSCTempvalue.MeasureName.Equals(MyMeasure.MeasureName)) Then
                                    TotalNumberofMeasures += 1
                                End If
                            End If
                        Next

                        ' The second dimension spans every data column. For example, 8 columns, 2
                        ' fixed and 0 sums give 6.
                        TotalNumberofColumns = .Cols.Count - mvarSumColumnCount - mvarFixedColumnCount
                        Dim RowDim() As Integer = {TotalNumberofMeasures, TotalNumberofColumns}
                        Dim ColDim() As Integer = {1, 1}
                        tempvalue = Array.CreateInstance(GetType(Double), RowDim, ColDim)
                        TotalNumberofRows = 0
                        TotalNumberofColumns = 0

                        ' The array row index goes up only at the first matching numeric cell of a
                        ' grid row, tracked by Found, so rows of other measures are left out. For
                        ' example, rows A, B, A, B and measure A over 3 columns give a 2 by 3
                        ' array, with grid rows 1 and 3 filling array rows 1 and 2.
                        For Row = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            TotalNumberofColumns = 0
                            Found = False
                            'Loop columns to find measure to sum
                            For Column = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Dim TheResults As QueryStaticReportCell = Nothing
                                myMSCTempvalue = Nothing
                                If (Not .GetUserData(Row, Column) Is Nothing) Then
                                    If (.GetUserData(Row, Column).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                        TheResults = .GetUserData(Row, Column)
                                    End If
                                End If

                                If (Not TheResults Is Nothing) Then
                                    myMSCTempvalue = GetFastQueryMeasure(MyGridControl, Row, Column)
                                End If

                                If (Not myMSCTempvalue Is Nothing) Then
                                    If (myMSCTempvalue.MeasureName.Equals(MyMeasure.MeasureName)) Then
                                        If (myMSCTempvalue.IsNumeric = True) Then
                                            If (Not Found) Then
                                                Found = True
                                                TotalNumberofRows += 1
                                            End If

                                            'Increment Column Number
                                            TotalNumberofColumns += 1
                                            'Set Value to 0 to check for nulls
                                            tempvalue.SetValue(0, TotalNumberofRows, TotalNumberofColumns)
                                            ' Null cells and out-of-range values are handled the
                                            ' same way as in the measure-in-column layout: null
                                            ' stays 0, values below -1E+308 become 0, and values
                                            ' above 1E+308 become 1E+308.
                                            If myMSCTempvalue.IsNumeric AndAlso Not TheResults.CellIsNull Then
                                                If (TheResults.CellValue < -1E+308) Then
                                                    tempvalue.SetValue(0, TotalNumberofRows, TotalNumberofColumns)
                                                ElseIf (TheResults.CellValue > 1E+308) Then
                                                    tempvalue.SetValue(1E+308, TotalNumberofRows, TotalNumberofColumns)
                                                Else
                                                    tempvalue.SetValue(TheResults.CellValue, TotalNumberofRows, TotalNumberofColumns)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next Row
                    End With
            End Select

            ' Returns Nothing when MeasureAxisPosition matches neither layout.
            Return tempvalue
        End Function


        ''' <summary>
        ''' Takes the grid counts from the panel, then sets the fixed row count to what the
        ''' hierarchies need and raises the fixed column count, never lowering it, to what they
        ''' need. Fixed rows are one per column hierarchy plus one per
        ''' level. For example, 2 hierarchies with 3 and 1 levels need 2 + 4 = 6. Fixed columns are
        ''' the sum of row-hierarchy levels plus 1, so 2 levels need 3.
        ''' </summary>
        Protected Overridable Sub PrepareFullGridInfo()
            ' Filter.FixedRowCount can return the to many rows if a row is hidden in the report. So we built the FixedRowcount
            ' based on the HierarchyLevels.Count.
            mvarFixedRowCount = mvarQueryStaticReportPanel.FixedRowCount
            ' The same way need to assign correct FixedColumncount.
            mvarFixedColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
            ' The data row and column counts always come from the panel, and only the fixed counts
            ' are worked out again below.
            mvarRowCount = mvarQueryStaticReportPanel.RowCount
            mvarColumnCount = mvarQueryStaticReportPanel.ColumnCount

            Dim TempFixedRowCount As Integer = 0
            ' With no column hierarchies, or an empty collection, the method ends here and both
            ' fixed counts keep the panel's values.
            If (mvarColumnHeirarchies Is Nothing) Then Exit Sub
            If (mvarColumnHeirarchies.Count <= 0) Then Exit Sub
            TempFixedRowCount += mvarColumnHeirarchies.Count

            For Each myhierarchy As QueryStaticReportHierarchy In mvarColumnHeirarchies
                TempFixedRowCount += myhierarchy.QueryStaticReportLevels.Count
            Next

            mvarFixedRowCount = TempFixedRowCount

            Dim TempFixedColumnCount As Integer = 0
            ' With no row hierarchies the fixed row count has already been replaced, but the fixed
            ' column count keeps the panel's value.
            If (mvarRowHeirarchies Is Nothing) Then Exit Sub
            If (mvarRowHeirarchies.Count <= 0) Then Exit Sub
            For Each myhierarchy As QueryStaticReportHierarchy In mvarRowHeirarchies
                TempFixedColumnCount += myhierarchy.QueryStaticReportLevels.Count
            Next
            TempFixedColumnCount += 1
            If (TempFixedColumnCount > mvarFixedColumnCount) Then
                mvarFixedColumnCount = TempFixedColumnCount
            End If

        End Sub

    End Class

End Namespace
