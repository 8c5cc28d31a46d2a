' Sorts a result grid by a column chosen from a column menu, then brings the cell and member
' objects stored behind the grid back in line with the rows they now occupy. Numeric and date
' measures are sorted with comparer objects, and other columns with the grid's own sort flags.
' Both paths then write each object's new row into it and into the shared data array. When a row
' parser with hierarchies exists, each hierarchy is rebuilt from clones so its members follow the
' new row order, and the results mode is then reapplied to the moved rows.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.MemberFilterCondition
Imports System.Data.SqlClient
Imports C1.Win.C1Preview
Imports System.Windows.Forms

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Records the requested mode and column in mvarSortMode and mvarLastSortedCol before sorting
    ''' starts. Rows below the data area (mvarSumRowCount) and columns to its right
    ''' (mvarSumColumnCount) are kept out of every sort and reindexing pass.
    ''' </summary>
    Friend Sub SortGridByColumnMenu1(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        ' With no data array there is nothing to write reindexed cells into, so the grid and the
        ' stored sort state are left unchanged.
        If mvarDataArray Is Nothing Then Exit Sub

        mvarSortMode = MySortMode
        mvarLastSortedCol = MyColumn
        Try
            Dim oQueryMeasure As QueryMeasure
            ' The measure decides which sort path runs. A column past the data columns is an extra
            ' right column: with ColumnCount 5 and FixedColumnCount 2, column 7 or above takes its
            ' measure from RightExtraColumnMeasure_Full instead.
            oQueryMeasure = GetFullQueryMeasure(MyGridControl, MyColumn, mvarFixedRowCount)
            If oQueryMeasure Is Nothing AndAlso MyColumn >= ColumnCount + FixedColumnCount Then
                oQueryMeasure = RightExtraColumnMeasure_Full(MyGridControl, 0, MyColumn, Nothing, True, 0.0R, 0.0R, "")
            End If
            ' Numeric and date values go through comparers that read typed values. Any other
            ' measure falls through to the grid's flag-based sort in the Else branch.
            If oQueryMeasure.IsNumeric Or oQueryMeasure.IsDateTime Then
                With MyGridControl
                    .BeginUpdate()

                    Select Case mvarSortMode
                        Case SortModeEnum.Ascending
                            If MyColumn >= ColumnCount + FixedColumnCount Then
                                ' This overload sorts RowCount rows starting at the first
                                ' non-fixed row, so the sum rows that follow them stay in place.
                                .Sort(.Rows.Fixed, RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.Ascending))
                            Else
                                .Sort(.Rows.Fixed, RowCount, New ColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                            End If
                        Case SortModeEnum.Descending
                            If MyColumn >= ColumnCount + FixedColumnCount Then
                                .Sort(.Rows.Fixed, RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.Descending))
                            Else
                                .Sort(.Rows.Fixed, RowCount, New ColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                            End If
                        Case SortModeEnum.None
                            ' With no sort mode, the range ends above the sum rows. For example,
                            ' 12 rows with 2 fixed rows and 1 sum row give rows 2 to 10.
                            Dim r3 As CellRange = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                            .Sort(SortFlags.AsDisplayed, r3)
                    End Select
                    ' After rows move, each object still carries its old row. This pass writes the
                    ' new row into member and cell objects and stores each cell at its new
                    ' position in mvarDataArray, which therefore has to match the grid's shape.
                    For aRow As Integer = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                        For aCol As Integer = 0 To .Cols.Count - mvarSumColumnCount - 1
                            If .GetUserData(aRow, aCol) IsNot Nothing Then
                                Select Case True
                                    ' GetType Is compares exact types, so instances of subclasses
                                    ' of these classes are skipped.
                                    Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableCellMember)
                                        CType(.GetUserData(aRow, aCol), QueryTableCellMember).Row = aRow
                                    Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableCell)
                                        CType(.GetUserData(aRow, aCol), QueryTableCell).CellRowOriginal = aRow
                                        mvarDataArray.SetValue(.GetUserData(aRow, aCol), aRow, aCol)
                                End Select
                            End If
                        Next
                    Next
                    ' This second pass starts at column 1 and picks up parser members, which the
                    ' first pass does not handle. Cells are written again with the same values.
                    For aRow As Integer = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                        For aCol As Integer = 1 To .Cols.Count - mvarSumColumnCount - 1
                            If .GetUserData(aRow, aCol) IsNot Nothing Then
                                Select Case True
                                    Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableParserMember)
                                        CType(.GetUserData(aRow, aCol), QueryTableParserMember).Row = aRow
                                    Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableCell)
                                        CType(.GetUserData(aRow, aCol), QueryTableCell).CellRowOriginal = aRow
                                        mvarDataArray.SetValue(.GetUserData(aRow, aCol), aRow, aCol)
                                End Select
                            End If
                        Next
                    Next
                    .EndUpdate()
                    ' These exits leave the Try block, so when there is no row parser or
                    ' hierarchy the rebuild is skipped and the display mode below is still reapplied.
                    If mvarTableRowParser Is Nothing Then Exit Try
                    If mvarTableRowParser.Hierarchies Is Nothing Then Exit Try
                    If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Try

                    Dim cloneList As New ArrayList
                    ' The last fixed row is the header row whose user data holds the parser level
                    ' of each row-header column.
                    Dim rR As Integer = .Rows.Fixed - 1
                    ' Each hierarchy is replaced by a clone whose levels are filled from the grid,
                    ' so the parser's member order matches the sorted rows.
                    For Each parserHeirarchy As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                        Dim clonedParserHeirarchy As QueryTableParserHeirarchy = parserHeirarchy.Clone
                        Dim clonedLevel As QueryTableParserLevel
                        ' Column 0 is not read. Only row-header columns 1 to mvarFixedColumnCount
                        ' - 1 are checked for levels.
                        For aCol As Integer = 1 To mvarFixedColumnCount - 1
                            If .GetUserData(rR, aCol) IsNot Nothing AndAlso _
                                        .GetUserData(rR, aCol).GetType Is GetType(QueryTableParserLevel) Then
                                clonedLevel = Nothing
                                ' The level is looked up in the clone by hierarchy unique name and
                                ' level unique name. If no level is found, that column adds
                                ' nothing.
                                clonedLevel = clonedParserHeirarchy.TableLevels(clonedParserHeirarchy.HiearchyUniqueName, DirectCast(DirectCast(.GetUserData(rR, aCol), QueryTableParserLevel).Level, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName)
                                If Not clonedLevel Is Nothing Then
                                    ' Members are added as clones in grid row order, so the
                                    ' rebuilt level lists them top to bottom as they are now
                                    ' shown.
                                    For aRow As Integer = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                                        If .GetUserData(aRow, aCol) IsNot Nothing AndAlso _
                                                    .GetUserData(aRow, aCol).GetType Is GetType(QueryTableParserMember) Then
                                            clonedLevel.ParserMembers.Add(
                                            DirectCast(.GetUserData(aRow, aCol), QueryTableParserMember).Clone)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' The first table level's members set the hierarchy's own member list.
                        ' Each one found in the original hierarchy by unique name is added in the
                        ' new order, and names not found there are left out.
                        If clonedParserHeirarchy.TableLevels.Count > 0 Then
                            clonedLevel = clonedParserHeirarchy.TableLevels.Item(0)
                            If clonedLevel.ParserMembers.Count > 0 Then
                                For i As Integer = 0 To clonedLevel.ParserMembers.Count - 1
                                    If parserHeirarchy.ParserMembers.Item(clonedLevel.ParserMembers(i).UniqueName) IsNot Nothing Then
                                        clonedParserHeirarchy.ParserMembers.Add(parserHeirarchy.ParserMembers.Item(clonedLevel.ParserMembers(i).UniqueName))
                                    End If
                                Next
                            End If
                        End If
                        ' Every hierarchy gets a clone, so cloneList has one entry per original
                        ' hierarchy.
                        cloneList.Add(clonedParserHeirarchy)
                    Next
                    ' The parser's list is cleared and refilled only after all clones exist,
                    ' because the For Each above enumerates that same collection.
                    If cloneList.Count > 0 Then
                        mvarTableRowParser.Hierarchies.Clear()
                        For i As Integer = 0 To cloneList.Count - 1
                            mvarTableRowParser.Hierarchies.Add(cloneList(i))
                        Next
                    End If
                End With
            Else
                ' The inner Try rethrows, so any failure on this path reaches the outer handler.
                Try
                    Dim rFull As C1.Win.C1FlexGrid.CellRange
                    With MyGridControl
                        ' The range is one column, from the first non-fixed row to the last row
                        ' above the sums. The grid's sort flags order the rows by the values in
                        ' that column.
                        rFull = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                        .BeginUpdate()
                        Select Case mvarSortMode
                            Case SortModeEnum.Ascending
                                .Sort(SortFlags.Ascending, rFull)
                            Case SortModeEnum.Descending
                                .Sort(SortFlags.Descending, rFull)
                            Case SortModeEnum.None
                                .Sort(SortFlags.AsDisplayed, rFull)
                        End Select

                        ' Here one pass covers all three object types from column 0, instead of
                        ' the two passes used on the comparer path.
                        For aRow As Integer = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                            For aCol As Integer = 0 To .Cols.Count - mvarSumColumnCount - 1
                                If .GetUserData(aRow, aCol) IsNot Nothing Then
                                    Select Case True
                                        Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableCellMember)
                                            CType(.GetUserData(aRow, aCol), QueryTableCellMember).Row = aRow
                                        Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableParserMember)
                                            CType(.GetUserData(aRow, aCol), QueryTableParserMember).Row = aRow
                                        Case .GetUserData(aRow, aCol).GetType Is GetType(QueryTableCell)
                                            CType(.GetUserData(aRow, aCol), QueryTableCell).CellRowOriginal = aRow
                                            mvarDataArray.SetValue(.GetUserData(aRow, aCol), aRow, aCol)
                                    End Select
                                End If
                            Next
                        Next

                        .EndUpdate()
                        ' Exit Try here leaves only the inner Try. Execution still reaches the
                        ' results-mode step after the outer block.
                        If mvarTableRowParser Is Nothing Then Exit Try
                        If mvarTableRowParser.Hierarchies Is Nothing Then Exit Try
                        If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Try

                        Dim cloneList As New ArrayList
                        Dim rR As Integer = .Rows.Fixed - 1
                        For Each parserHeirarchy As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                            Dim clonedParserHeirarchy As QueryTableParserHeirarchy = parserHeirarchy.Clone
                            Dim clonedLevel As QueryTableParserLevel
                            For aCol As Integer = 1 To mvarFixedColumnCount - 1
                                If .GetUserData(rR, aCol) IsNot Nothing AndAlso _
                                            .GetUserData(rR, aCol).GetType Is GetType(QueryTableParserLevel) Then
                                    clonedLevel = Nothing
                                    clonedLevel = clonedParserHeirarchy.TableLevels(clonedParserHeirarchy.HiearchyUniqueName, DirectCast(DirectCast(.GetUserData(rR, aCol), QueryTableParserLevel).Level, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName)
                                    If Not clonedLevel Is Nothing Then
                                        For aRow As Integer = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                                            If .GetUserData(aRow, aCol) IsNot Nothing AndAlso _
                                                        .GetUserData(aRow, aCol).GetType Is GetType(QueryTableParserMember) Then
                                                clonedLevel.ParserMembers.Add(
                                                DirectCast(.GetUserData(aRow, aCol), QueryTableParserMember).Clone)
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                            If clonedParserHeirarchy.TableLevels.Count > 0 Then
                                clonedLevel = clonedParserHeirarchy.TableLevels.Item(0)
                                If clonedLevel.ParserMembers.Count > 0 Then
                                    For i As Integer = 0 To clonedLevel.ParserMembers.Count - 1
                                        If parserHeirarchy.ParserMembers.Item(clonedLevel.ParserMembers(i).UniqueName) IsNot Nothing Then
                                            clonedParserHeirarchy.ParserMembers.Add(parserHeirarchy.ParserMembers.Item(clonedLevel.ParserMembers(i).UniqueName))
                                        End If
                                    Next
                                End If
                            End If
                            cloneList.Add(clonedParserHeirarchy)
                        Next
                        If cloneList.Count > 0 Then
                            mvarTableRowParser.Hierarchies.Clear()
                            For i As Integer = 0 To cloneList.Count - 1
                                mvarTableRowParser.Hierarchies.Add(cloneList(i))
                            Next
                        End If
                    End With
                Catch ex As Exception
                    Throw
                End Try
            End If
        Catch ex As Exception
            ' Any failure, including one rethrown from the inner block, ends the grid update here
            ' and is not passed to the caller. The mode step below still runs.
            MyGridControl.EndUpdate()
        End Try

        ' Switching to regular mode and back reapplies the current mode's layout to the reordered
        ' rows. Extended mode uses its own after-sort step instead.
        If mvarResultsMode <> GridResultsModeEnum.ModeExtended Then
            Dim oCurrentMode As GridResultsModeEnum
            oCurrentMode = mvarResultsMode
            SetTableResultsMode(MyGridControl, GridResultsModeEnum.ModeRegular, Nothing, Nothing)
            SetTableResultsMode(MyGridControl, oCurrentMode, Nothing, Nothing)
        Else
            SetExtendedAfterSort(MyGridControl)
        End If
    End Sub

End Class
End Namespace
