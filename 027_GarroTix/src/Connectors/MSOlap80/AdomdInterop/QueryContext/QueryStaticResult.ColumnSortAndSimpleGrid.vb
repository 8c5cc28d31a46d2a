' Sorts a static query's result grid by one column, then copies the sorted cell objects back into
' the backing data array so that later rebuilds show the new order. It also sizes and styles the
' grid from the report panel's counts. PrepareSimpleGridInfo works out the fixed row and column
' counts, and PrepareSimpleGrid uses them to lay out the control. The sort methods rely on those
' same counts to map grid cells to array positions. After a sort, non-table modes are rebuilt by
' switching to Normal and back, while table mode only redraws its exception cells.
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Positions
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region "local members"

#End Region

        ''' <summary>
        ''' Sorts the data rows ascending, with the comparer chosen by the flag and the column
        ''' index, and then writes the reordered cells back into mvarDataArray.
        ''' </summary>
        Friend Sub SortGridByColumnAsc(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                       ByVal MyColumn As Integer, _
                                       Optional ByVal MyStringComparer As Boolean = False)

            ' Without a data array there is nothing to write back to, so the grid is left
            ' unsorted.
            If mvarDataArray Is Nothing Then Return
            ' Recorded before sorting, so it is kept even when the sort below fails.
            mvarLastSortedCol = MyColumn
            Dim MyRowCounter As Integer, MyColCounter As Integer, MyFixedGridRow As Integer, MyFixedGridCol As Integer
            Dim MyIntRowCount As Integer, MyIntColCount As Integer
            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange

            Dim MyOldResultsMode As GridResultsModeEnum

            Try
                With MyGridControl
                    .Redraw = False
                    If MyStringComparer = True Then
                        ' The sort covers every row from the first non-fixed row through RowCount,
                        ' so header rows keep their place.
                        .Sort(.Rows.Fixed, RowCount, New StaticColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                    Else
                        ' Columns just after the data and fixed columns hold sums. With
                        ' ColumnCount 5, FixedColumnCount 2 and SumColumnCount 3, columns 7, 8 and
                        ' 9 use the extra-column comparer and every other column uses the plain
                        ' one.
                        If MyColumn >= Me.ColumnCount + Me.FixedColumnCount _
                            AndAlso MyColumn < Me.ColumnCount + Me.FixedColumnCount + Me.SumColumnCount Then
                            .Sort(.Rows.Fixed, RowCount, New StaticExtraColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                        Else
                            .Sort(.Rows.Fixed, RowCount, New StaticColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                        End If
                    End If

                    Try
                        ' Grid rows start after mvarFixedRowCount, but array rows start after the
                        ' panel's own fixed count. The two differ when PrepareSimpleGridInfo
                        ' raised the fixed count to fit the hierarchies.
                        MyIntRowCount = mvarFixedRowCount
                        MyFixedGridRow = mvarQueryStaticReportPanel.FixedRowCount

                        For MyRowCounter = 0 To mvarRowCount - 1
                            MyIntColCount = mvarFixedColumnCount
                            MyFixedGridCol = mvarQueryStaticReportPanel.FixedColumnCount
                            For MyColCounter = 0 To mvarColumnCount - 1
                                ' Only an exact QueryStaticReportCell is copied. Empty cells,
                                ' other objects and subclasses leave the array entry as it was.
                                If Not .GetUserData(MyIntRowCount, MyIntColCount) Is Nothing AndAlso GetType(Solutions.QueryStaticReportCell) Is .GetUserData(MyIntRowCount, MyIntColCount).GetType Then
                                    mvarDataArray.SetValue(.GetUserData(MyIntRowCount, MyIntColCount), MyFixedGridRow, MyFixedGridCol)
                                End If
                                MyIntColCount += 1
                                MyFixedGridCol += 1
                            Next MyColCounter
                            MyFixedGridRow += 1
                            MyIntRowCount += 1
                        Next MyRowCounter
                    Catch MyException As Exception

                    End Try
                    ' If the sort itself throws, the outer handler skips this line and redraw
                    ' stays off.
                    .Redraw = True

                End With

            Catch MyException As Exception

            End Try

            ' Switching to Normal and back to the previous mode makes SetTableResultsMode rebuild
            ' the grid from the reordered array.
            If Not Me.mvarResultsMode = GridResultsModeEnum.Table Then
                MyOldResultsMode = mvarResultsMode
                SetTableResultsMode(MyGridControl, GridResultsModeEnum.Normal, Nothing, Nothing)
                SetTableResultsMode(MyGridControl, MyOldResultsMode, Nothing, Nothing)
            Else
                ' Table mode is not rebuilt, so only the exception display is refreshed.
                If IsExceptionDefined Then DisplayExceptions(MyGridControl, False)
            End If

        End Sub

        ''' <summary>
        ''' Descending twin of SortGridByColumnAsc, with the same comparer choice, write-back
        ''' mapping and mode refresh.
        ''' </summary>
        Friend Sub SortGridByColumnDesc(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                        ByVal MyColumn As Integer, _
                                        Optional ByVal MyStringComparer As Boolean = False)

            If mvarDataArray Is Nothing Then Return
            mvarLastSortedCol = MyColumn
            Dim MyRowCounter As Integer, MyColCounter As Integer, MyFixedGridRow As Integer, MyFixedGridCol As Integer
            Dim MyIntRowCount As Integer, MyIntColCount As Integer
            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange

            Dim MyOldResultsMode As GridResultsModeEnum

            Try
                With MyGridControl
                    .Redraw = False
                    If MyStringComparer = True Then
                        .Sort(.Rows.Fixed, RowCount, New StaticColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                    Else
                        If MyColumn >= Me.ColumnCount + Me.FixedColumnCount _
                            AndAlso MyColumn < Me.ColumnCount + Me.FixedColumnCount + Me.SumColumnCount Then
                            .Sort(.Rows.Fixed, RowCount, New StaticExtraColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                        Else
                            .Sort(.Rows.Fixed, RowCount, New StaticColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                        End If
                    End If

                    Try
                        MyIntRowCount = mvarFixedRowCount
                        MyFixedGridRow = mvarQueryStaticReportPanel.FixedRowCount

                        For MyRowCounter = 0 To mvarRowCount - 1
                            MyIntColCount = mvarFixedColumnCount
                            MyFixedGridCol = mvarQueryStaticReportPanel.FixedColumnCount
                            For MyColCounter = 0 To mvarColumnCount - 1
                                If Not .GetUserData(MyIntRowCount, MyIntColCount) Is Nothing AndAlso GetType(Solutions.QueryStaticReportCell) Is .GetUserData(MyIntRowCount, MyIntColCount).GetType Then
                                    mvarDataArray.SetValue(.GetUserData(MyIntRowCount, MyIntColCount), MyFixedGridRow, MyFixedGridCol)
                                End If
                                MyIntColCount += 1
                                MyFixedGridCol += 1
                            Next MyColCounter
                            MyFixedGridRow += 1
                            MyIntRowCount += 1
                        Next MyRowCounter
                    Catch MyException As Exception

                    End Try
                    .Redraw = True

                End With

            Catch MyException As Exception

            End Try

            If Not Me.mvarResultsMode = GridResultsModeEnum.Table Then
                MyOldResultsMode = mvarResultsMode
                SetTableResultsMode(MyGridControl, GridResultsModeEnum.Normal, Nothing, Nothing)
                SetTableResultsMode(MyGridControl, MyOldResultsMode, Nothing, Nothing)
            Else
                If IsExceptionDefined Then DisplayExceptions(MyGridControl, False)
            End If

        End Sub

#Region "Positions interface "

        ''' <summary>
        ''' Reads and writes MeasuresInColumn directly, with no conversion.
        ''' </summary>
        Public Property MeasuresAreInAxis() As Integer

            Get
                Return MeasuresInColumn
            End Get
            Set(ByVal Value As Integer)
                MeasuresInColumn = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Copies the panel's counts, then widens the fixed area so that each column hierarchy gets
        ''' a header row and each row hierarchy gets a header column.
        ''' </summary>
        Protected Overridable Sub PrepareSimpleGridInfo()

            mvarFixedRowCount = mvarQueryStaticReportPanel.FixedRowCount
            mvarFixedColumnCount = mvarQueryStaticReportPanel.FixedColumnCount
            mvarRowCount = mvarQueryStaticReportPanel.RowCount
            mvarColumnCount = mvarQueryStaticReportPanel.ColumnCount

            Dim MyIntRowCol As Integer = 0


            ' A missing or empty column hierarchy set leaves the fixed rows as they are, and the
            ' row hierarchies are still applied.
            If Not mvarColumnHeirarchies Is Nothing AndAlso mvarColumnHeirarchies.Count > 0 Then
                MyIntRowCol += mvarColumnHeirarchies.Count
                ' The count is only raised, never lowered. A panel with one fixed row and three
                ' column hierarchies ends with three fixed rows, while four panel rows and two
                ' hierarchies keep four.
                If MyIntRowCol >= mvarFixedRowCount Then mvarFixedRowCount = MyIntRowCol
            End If

            Dim MyIntColCount As Integer = 0

            ' A missing or empty row hierarchy set leaves mvarFixedColumnCount at the panel's
            ' value.
            If mvarRowHeirarchies Is Nothing Then Return
            If mvarRowHeirarchies.Count <= 0 Then Return
            MyIntColCount += mvarRowHeirarchies.Count
            If MyIntColCount >= mvarFixedColumnCount Then mvarFixedColumnCount = MyIntColCount

        End Sub

        ''' <summary>
        ''' Clears the grid and sizes it from the counts set by PrepareSimpleGridInfo, keeping
        ''' header columns visible through freezing rather than as fixed columns.
        ''' </summary>
        Protected Overridable Sub PrepareSimpleGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            GridHelperClass.ClearGrid(MyGridControl)

            If Not MyGridControl.Styles Is Nothing AndAlso MyGridControl.Styles.Count > 0 Then
                Dim MyReportStyle As C1.Win.C1FlexGrid.CellStyle
                For Each MyReportStyle In MyGridControl.Styles
                    If MyReportStyle.Name = "DataStyle" Then
                        ' Clears the number format of the first style named DataStyle, so data
                        ' cells show their values unformatted.
                        MyGridControl.Styles(MyReportStyle.Name).Format = ""
                        Exit For
                    End If
                Next
            End If
            ' Keeps the current font family and style but fixes the size at 8.25 points.
            Dim myNewFont As New Font(MyGridControl.Font.FontFamily, 8.25F, MyGridControl.Font.Style)

            With MyGridControl

                ' Runs before the counts are read, because the row and column totals below use the
                ' fixed counts it may adjust.
                CorrectFixedRowCols()
                .Font = myNewFont
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount

                .Tree.Column = -1
                ' When there are no data rows, one zero-height row is added so the grid still has
                ' a non-fixed row below the headers.
                If mvarFixedRowCount >= .Rows.Count Then
                    .Rows.Count = mvarFixedRowCount + 1
                    .Rows(mvarFixedRowCount).Height = 0
                End If
                .Rows.Fixed = mvarFixedRowCount
                ' When there are no data columns, the same padding is applied as a single
                ' zero-width column.
                If mvarFixedColumnCount >= .Cols.Count Then
                    .Cols.Count = mvarFixedColumnCount + 1

                    .Cols(mvarFixedColumnCount).Width = 0

                End If
                ' Header columns are frozen rather than fixed, so they stay in view while
                ' scrolling but are not fixed cells.
                .Cols.Fixed = 0
                .AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
                .Cols.Frozen = mvarFixedColumnCount

            End With

        End Sub

    End Class
End Namespace
