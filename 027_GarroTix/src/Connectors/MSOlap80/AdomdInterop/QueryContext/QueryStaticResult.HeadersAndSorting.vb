' Refreshes the header captions of a C1FlexGrid from the report objects stored as cell user data,
' and sorts the grid body either with the grid's own column sort or with custom row comparers. The
' repaint methods read mvarFixedRowCount, mvarFixedColumnCount, mvarRowCount and mvarColumnCount
' to find the header band. Each sort method follows the same sequence: choose a direction, sort
' the grid, copy the moved QueryStaticReportCell objects back into mvarDataArray, then re-apply
' the current results mode or redisplay exceptions. mvarLastSortedCol and mvarSortMode carry the
' toggle state from one sort call to the next.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region "Declarations"

#End Region

#Region "Internal Function RepaintRowHeaders(ByRef MyGridControl As C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintRowHeaders"

        ''' <summary>
        ''' Rewrites the row-header band: every fixed column (0 to mvarFixedColumnCount - 1) across
        ''' every grid row (0 to mvarFixedRowCount + mvarRowCount - 1), so the top-left corner cells
        ''' are included too. A caption from the cell's user data wins over the cell's current text.
        ''' The limit applied here is TableColumnHeaderLength, while RepaintColumnHeaders uses
        ''' TableRowHeaderLength.
        ''' </summary>
        Friend Overloads Sub RepaintRowHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintRowHeaders

            Dim i As Integer
            Dim j As Integer
            Dim MyString As String

            ' With no row hierarchies the grid is left exactly as it was, including its Redraw
            ' state and sizes.
            If mvarRowHeirarchies Is Nothing Then Exit Sub
            If mvarRowHeirarchies.Count <= 0 Then Exit Sub

            With MyGridControl

                ' Redraw is switched off so the grid does not repaint for every cell write; it is
                ' switched back on only after the auto-size calls.
                .Redraw = False

                For i = 0 To mvarFixedColumnCount - 1
                    For j = 0 To mvarFixedRowCount + mvarRowCount - 1
                        MyString = ""
                        If Not .Item(j, i) Is Nothing Then
                            MyString = CStr(.Item(j, i))
                        End If
                        ' The type tests use exact type equality, so a subclass of any of these
                        ' report types falls through and keeps the cell's existing text.
                        If Not .GetUserData(j, i) Is Nothing Then

                            Select Case True
                                Case .GetUserData(j, i).GetType Is GetType(QueryStaticReportMember)
                                    MyString = CType(.GetUserData(j, i), QueryStaticReportMember).MemberCaption
                                Case .GetUserData(j, i).GetType Is GetType(QueryStaticReportLevel)
                                    MyString = CType(.GetUserData(j, i), QueryStaticReportLevel).LevelCaption
                                ' Brackets are stripped from the unique name, e.g.
                                ' "[Date].[Calendar]" becomes "Date.Calendar".
                                Case .GetUserData(j, i).GetType Is GetType(QueryStaticReportHierarchy)
                                    MyString = CType(.GetUserData(j, i), QueryStaticReportHierarchy).HierarchyUniqueName
                                    MyString = Replace(MyString, "[", "")
                                    MyString = Replace(MyString, "]", "")
                            End Select

                        End If
                        ' An empty result leaves the cell untouched, so a cell with neither text
                        ' nor a recognised user-data object is not overwritten.
                        If MyString <> "" Then
                            ' Truncation only applies when the limit is positive; zero or a
                            ' negative value disables it. With a limit of 10, "Product Category
                            ' Name" (21 chars) becomes "Product Ca..." (13 chars, since the
                            ' ellipsis is added after cutting). Inside this branch Min always
                            ' returns the limit, because the string is already longer than it.
                            If MyString.Length > TableColumnHeaderLength AndAlso TableColumnHeaderLength > 0 Then
                                MyString = MyString.Substring(0, System.Math.Min(TableColumnHeaderLength, MyString.Length)) + "..."
                            End If
                            .Item(j, i) = MyString
                        End If
                    Next
                Next

                ' Sizes are recomputed after all captions are written, so widths fit the truncated
                ' text rather than the full captions.
                .AutoSizeCols()
                .AutoSizeRows()

                .Redraw = True

            End With

        End Sub

#End Region

#Region "Internal Function RepaintColumnHeaders(ByRef MyGridControl As C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintColumnHeaders"

        ''' <summary>
        ''' Mirror of RepaintRowHeaders for the column-header band: the fixed rows (0 to
        ''' mvarFixedRowCount - 1) over the data columns only, starting at mvarFixedColumnCount. The
        ''' corner cells are therefore handled solely by RepaintRowHeaders. Truncation here uses
        ''' TableRowHeaderLength.
        ''' </summary>
        Friend Overloads Sub RepaintColumnHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintColumnHeaders

            Dim i As Integer
            Dim j As Integer
            Dim MyString As String

            If mvarColumnHeirarchies Is Nothing Then Exit Sub
            If mvarColumnHeirarchies.Count <= 0 Then Exit Sub

            With MyGridControl

                .Redraw = False

                ' The column range is offset by the fixed columns; e.g. with 2 fixed columns and 5
                ' data columns, i runs 2 to 6.
                For i = mvarFixedColumnCount To mvarFixedColumnCount + mvarColumnCount - 1
                    For j = 0 To mvarFixedRowCount - 1
                        MyString = ""
                        If Not .Item(j, i) Is Nothing Then
                            MyString = CStr(.Item(j, i))
                        End If
                        If Not .GetUserData(j, i) Is Nothing Then

                            Select Case True
                                Case .GetUserData(j, i).GetType Is GetType(QueryStaticReportMember)
                                    MyString = CType(.GetUserData(j, i), QueryStaticReportMember).MemberCaption
                                Case .GetUserData(j, i).GetType Is GetType(QueryStaticReportLevel)
                                    MyString = CType(.GetUserData(j, i), QueryStaticReportLevel).LevelCaption
                                Case .GetUserData(j, i).GetType Is GetType(QueryStaticReportHierarchy)
                                    MyString = CType(.GetUserData(j, i), QueryStaticReportHierarchy).HierarchyUniqueName
                                    MyString = Replace(MyString, "[", "")
                                    MyString = Replace(MyString, "]", "")
                            End Select

                        End If
                        If MyString <> "" Then
                            ' Same rule as the row headers: a non-positive limit disables
                            ' truncation, and an over-long caption keeps its first limit
                            ' characters plus "...".
                            If MyString.Length > TableRowHeaderLength AndAlso TableRowHeaderLength > 0 Then
                                MyString = MyString.Substring(0, System.Math.Min(TableRowHeaderLength, MyString.Length)) + "..."
                            End If
                            .Item(j, i) = MyString
                        End If
                    Next
                Next

                .AutoSizeCols()
                .AutoSizeRows()

                .Redraw = True

            End With

        End Sub

#End Region

#Region "Internal ReadOnly Property LastSortedCol() As Integer"

        ''' <summary>
        ''' Holds the column passed to the most recent call of any of the four sort methods;
        ''' SortGridByRow and SortGridByColumn compare against it to decide whether to flip
        ''' direction.
        ''' </summary>
        Friend ReadOnly Property LastSortedCol() As Integer
            Get
                Return mvarLastSortedCol
            End Get
        End Property

#End Region

#Region "Internal Sub SortGridByRow(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer)"

        ''' <summary>
        ''' Sorts the data rows by a single grid column using the grid's built-in sort, toggling
        ''' direction on repeated calls. It then copies the cells back into mvarDataArray so the
        ''' array matches the new on-screen row order.
        ''' </summary>
        Friend Sub SortGridByRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer)

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
            Dim i As Integer
            Dim j As Integer
            Dim ThisRowIndex As Integer
            Dim ThatRowIndex As Integer
            Dim MyResultsMode As GridResultsModeEnum

            ' Without a data array there is nothing to resynchronise, so the grid is not sorted at
            ' all and the toggle state is not changed.
            If IsNothing(mvarDataArray) Then Exit Sub

            ' A repeat call on the same column flips the direction, and any other column starts
            ' ascending. Clicking column 3 three times gives Ascending, Descending, Ascending. If
            ' the stored mode is None, a repeat call goes to Descending.
            If mvarLastSortedCol = MyColumn Then
                If mvarSortMode = SortModeEnum.Descending Then
                    mvarSortMode = SortModeEnum.Ascending
                Else
                    mvarSortMode = SortModeEnum.Descending
                End If
            Else
                mvarSortMode = SortModeEnum.Ascending
            End If

            mvarLastSortedCol = MyColumn

            Try

                With MyGridControl

                    ' The range runs from the first non-fixed row to the row just before the
                    ' trailing sum rows, so totals stay at the bottom. With 12 rows, 2 fixed and 1
                    ' sum row, rows 2 to 10 are sorted.
                    MyCellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)

                    .Redraw = False

                    ' mvarSortMode was just set to Ascending or Descending, so the AsDisplayed
                    ' branch is not reached from this path.
                    Select Case mvarSortMode
                        Case SortModeEnum.Ascending : .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, MyCellRange)
                        Case SortModeEnum.Descending : .Sort(C1.Win.C1FlexGrid.SortFlags.Descending, MyCellRange)
                        Case SortModeEnum.None : .Sort(C1.Win.C1FlexGrid.SortFlags.AsDisplayed, MyCellRange)
                    End Select

                    Try

                        ' Grid coordinates start after this object's fixed rows and columns, while
                        ' array coordinates start after the report panel's fixed counts. The two
                        ' cursors advance in lockstep, so cell (i, j) of the data block maps
                        ' between the two origins.
                        ThatRowIndex = mvarFixedRowCount
                        ThisRowIndex = mvarQueryStaticReportPanel.FixedRowCount

                        For i = 0 To mvarRowCount - 1

                            Dim ThatColIndex As Integer
                            Dim ThisColIndex As Integer

                            ThatColIndex = mvarFixedColumnCount
                            ThisColIndex = mvarQueryStaticReportPanel.FixedColumnCount

                            For j = 0 To mvarColumnCount - 1

                                ' Only QueryStaticReportCell objects are copied back; an array
                                ' slot whose grid cell holds anything else keeps its previous
                                ' value. Errors during the copy are swallowed so that Redraw is
                                ' still restored below.
                                If Not .GetUserData(ThatRowIndex, ThatColIndex) Is Nothing AndAlso
                                   .GetUserData(ThatRowIndex, ThatColIndex).GetType Is GetType(QueryStaticReportCell) Then
                                    mvarDataArray.SetValue(.GetUserData(ThatRowIndex, ThatColIndex), ThisRowIndex, ThisColIndex)
                                End If

                                ThatColIndex += 1
                                ThisColIndex += 1

                            Next

                            ThisRowIndex += 1
                            ThatRowIndex += 1

                        Next

                    Catch e As Exception
                        'do nothing
                    End Try

                    .Redraw = True

                End With

            Catch e As Exception
                'do nothing
            End Try

            ' In a non-Normal results mode, the mode is saved, reset to None, then set again, so
            ' it is applied afresh to the reordered rows. In Normal mode, any recorded exceptions
            ' are displayed again instead.
            If mvarResultsMode <> GridResultsModeEnum.Normal Then
                MyResultsMode = mvarResultsMode
                SetTableResultsMode(MyGridControl, GridResultsModeEnum.None, Nothing, Nothing)
                SetTableResultsMode(MyGridControl, MyResultsMode, Nothing, Nothing)
            ElseIf IsExceptionDefined Then
                DisplayExceptions(MyGridControl, False)
            End If

        End Sub

#End Region

#Region "Internal Sub SortGridByRowAsc(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer)"

        ''' <summary>
        ''' Same sort-and-resync sequence as SortGridByRow, but always ascending with no toggle.
        ''' </summary>
        Friend Sub SortGridByRowAsc(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer)

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
            Dim i As Integer
            Dim j As Integer
            Dim ThisRowIndex As Integer
            Dim ThatRowIndex As Integer
            Dim MyResultsMode As GridResultsModeEnum

            If IsNothing(mvarDataArray) Then Exit Sub

            ' The column is recorded but mvarSortMode is not updated. A following SortGridByRow on
            ' the same column therefore flips from whatever direction an earlier toggling call
            ' left, not from ascending.
            mvarLastSortedCol = MyColumn

            Try

                With MyGridControl

                    ' Same range as SortGridByRow, from .Rows.Fixed down to just above the sum
                    ' rows.
                    MyCellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)

                    .Redraw = False

                    .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, MyCellRange)

                    Try

                        ThatRowIndex = mvarFixedRowCount
                        ThisRowIndex = mvarQueryStaticReportPanel.FixedRowCount

                        For i = 0 To mvarRowCount - 1

                            Dim ThatColIndex As Integer
                            Dim ThisColIndex As Integer

                            ThatColIndex = mvarFixedColumnCount
                            ThisColIndex = mvarQueryStaticReportPanel.FixedColumnCount

                            For j = 0 To mvarColumnCount - 1

                                If Not .GetUserData(ThatRowIndex, ThatColIndex) Is Nothing AndAlso
                                   .GetUserData(ThatRowIndex, ThatColIndex).GetType Is GetType(QueryStaticReportCell) Then
                                    mvarDataArray.SetValue(.GetUserData(ThatRowIndex, ThatColIndex), ThisRowIndex, ThisColIndex)
                                End If

                                ThatColIndex += 1
                                ThisColIndex += 1

                            Next

                            ThisRowIndex += 1
                            ThatRowIndex += 1

                        Next

                    Catch e As Exception
                        'do nothing
                    End Try

                    .Redraw = True

                End With

            Catch e As Exception
                'do nothing
            End Try

            If mvarResultsMode <> GridResultsModeEnum.Normal Then
                MyResultsMode = mvarResultsMode
                SetTableResultsMode(MyGridControl, GridResultsModeEnum.None, Nothing, Nothing)
                SetTableResultsMode(MyGridControl, MyResultsMode, Nothing, Nothing)
            ElseIf IsExceptionDefined Then
                DisplayExceptions(MyGridControl, False)
            End If

        End Sub

#End Region

#Region "Internal Sub SortGridByRowDesc(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer)"

        ''' <summary>
        ''' Always-descending counterpart of SortGridByRowAsc. It records the column without
        ''' touching mvarSortMode, and resyncs the data array and results mode the same way.
        ''' </summary>
        Friend Sub SortGridByRowDesc(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer)

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
            Dim i As Integer
            Dim j As Integer
            Dim ThisRowIndex As Integer
            Dim ThatRowIndex As Integer
            Dim MyResultsMode As GridResultsModeEnum

            If IsNothing(mvarDataArray) Then Exit Sub

            mvarLastSortedCol = MyColumn

            Try

                With MyGridControl

                    ' Unlike the other two grid-range sorts, the first sorted row here is
                    ' mvarFixedRowCount rather than the grid's own .Rows.Fixed.
                    MyCellRange = .GetCellRange(mvarFixedRowCount, MyColumn, .Rows.Count - 1 - mvarSumRowCount, MyColumn)

                    .Redraw = False

                    .Sort(C1.Win.C1FlexGrid.SortFlags.Descending, MyCellRange)

                    Try

                        ThatRowIndex = mvarFixedRowCount
                        ThisRowIndex = mvarQueryStaticReportPanel.FixedRowCount

                        For i = 0 To mvarRowCount - 1

                            Dim ThatColIndex As Integer
                            Dim ThisColIndex As Integer

                            ThatColIndex = mvarFixedColumnCount
                            ThisColIndex = mvarQueryStaticReportPanel.FixedColumnCount

                            For j = 0 To mvarColumnCount - 1

                                If Not .GetUserData(ThatRowIndex, ThatColIndex) Is Nothing AndAlso
                                   .GetUserData(ThatRowIndex, ThatColIndex).GetType Is GetType(QueryStaticReportCell) Then
                                    mvarDataArray.SetValue(.GetUserData(ThatRowIndex, ThatColIndex), ThisRowIndex, ThisColIndex)
                                End If

                                ThatColIndex += 1
                                ThisColIndex += 1

                            Next

                            ThisRowIndex += 1
                            ThatRowIndex += 1

                        Next

                    Catch e As Exception
                        'do nothing
                    End Try

                    .Redraw = True

                End With

            Catch e As Exception
                'do nothing
            End Try

            If mvarResultsMode <> GridResultsModeEnum.Normal Then
                MyResultsMode = mvarResultsMode
                SetTableResultsMode(MyGridControl, GridResultsModeEnum.None, Nothing, Nothing)
                SetTableResultsMode(MyGridControl, MyResultsMode, Nothing, Nothing)
            ElseIf IsExceptionDefined Then
                DisplayExceptions(MyGridControl, False)
            End If

        End Sub

#End Region

#Region "Internal Sub SortGridByColumn(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer, Optional ByVal MyStringComparer as Boolean = false)"

        ''' <summary>
        ''' Sorts whole rows by one column with custom comparers built from the grid, this result
        ''' and the column index. MyStringComparer selects StaticColumnStringComparer instead of
        ''' StaticColumnComparer. It follows the same toggle, resync and results-mode steps as
        ''' SortGridByRow.
        ''' </summary>
        Friend Sub SortGridByColumn(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, Optional ByVal MyStringComparer As Boolean = False)

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
            Dim i As Integer
            Dim j As Integer
            Dim ThisRowIndex As Integer
            Dim ThatRowIndex As Integer
            Dim MyResultsMode As GridResultsModeEnum

            If IsNothing(mvarDataArray) Then Exit Sub

            ' Same toggle rule as SortGridByRow, sharing mvarLastSortedCol and mvarSortMode with
            ' it. A row sort followed by a column sort on the same index therefore flips
            ' direction.
            If mvarLastSortedCol = MyColumn Then
                If mvarSortMode = SortModeEnum.Descending Then
                    mvarSortMode = SortModeEnum.Ascending
                Else
                    mvarSortMode = SortModeEnum.Descending
                End If
            Else
                mvarSortMode = SortModeEnum.Ascending
            End If

            mvarLastSortedCol = MyColumn

            Try

                With MyGridControl

                    .Redraw = False

                    ' The ascending and descending branches sort RowCount rows starting at the
                    ' first non-fixed row, passing the direction to the comparer. The grid's sort
                    ' flags are used only in the None branch.
                    Select Case mvarSortMode
                        Case SortModeEnum.Ascending
                            If MyStringComparer Then
                                .Sort(.Rows.Fixed, RowCount, New StaticColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                            Else
                                .Sort(.Rows.Fixed, RowCount, New StaticColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                            End If
                        Case SortModeEnum.Descending
                            If MyStringComparer Then
                                .Sort(.Rows.Fixed, RowCount, New StaticColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                            Else
                                .Sort(.Rows.Fixed, RowCount, New StaticColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                            End If
                        Case SortModeEnum.None
                            ' Only the None branch builds a cell range, and it stops above the sum
                            ' rows like the other grid-range sorts.
                            MyCellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - 1 - mvarSumRowCount, MyColumn)
                            .Sort(C1.Win.C1FlexGrid.SortFlags.AsDisplayed, MyCellRange)
                    End Select

                    ' Same resync as the other sorts: the grid's reordered QueryStaticReportCell
                    ' objects are written into mvarDataArray, with the two origins offset by the
                    ' respective fixed counts.
                    Try

                        ThatRowIndex = mvarFixedRowCount
                        ThisRowIndex = mvarQueryStaticReportPanel.FixedRowCount

                        For i = 0 To mvarRowCount - 1

                            Dim ThatColIndex As Integer
                            Dim ThisColIndex As Integer

                            ThatColIndex = mvarFixedColumnCount
                            ThisColIndex = mvarQueryStaticReportPanel.FixedColumnCount

                            For j = 0 To mvarColumnCount - 1

                                If Not .GetUserData(ThatRowIndex, ThatColIndex) Is Nothing AndAlso
                                   .GetUserData(ThatRowIndex, ThatColIndex).GetType Is GetType(QueryStaticReportCell) Then
                                    mvarDataArray.SetValue(.GetUserData(ThatRowIndex, ThatColIndex), ThisRowIndex, ThisColIndex)
                                End If

                                ThatColIndex += 1
                                ThisColIndex += 1

                            Next

                            ThisRowIndex += 1
                            ThatRowIndex += 1

                        Next

                    Catch e As Exception
                        'do nothing
                    End Try

                    .Redraw = True

                End With

            Catch e As Exception
                'do nothing
            End Try

            ' Re-applies a non-Normal results mode by cycling through None, or otherwise redraws
            ' recorded exceptions, so overlays follow the rows to their new positions.
            If mvarResultsMode <> GridResultsModeEnum.Normal Then
                MyResultsMode = mvarResultsMode
                SetTableResultsMode(MyGridControl, GridResultsModeEnum.None, Nothing, Nothing)
                SetTableResultsMode(MyGridControl, MyResultsMode, Nothing, Nothing)
            ElseIf IsExceptionDefined Then
                DisplayExceptions(MyGridControl, False)
            End If

        End Sub

#End Region

    End Class

End Namespace
