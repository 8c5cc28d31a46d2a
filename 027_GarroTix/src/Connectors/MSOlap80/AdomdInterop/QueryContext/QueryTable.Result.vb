' Sorts the body rows of the result grid by a clicked column and then brings the objects attached
' to cells back in line with their new row positions. Each sort method checks the column against
' mvarLastSortedCol to pick the direction in mvarSortMode. It sorts the rows between the fixed
' header rows and the summary rows inside BeginUpdate/EndUpdate, then reapplies the results mode.
' The two longer variants also write new row indices into the cell and member objects, copy each
' cell back into mvarDataArray and rebuild mvarTableRowParser's hierarchies in the new row order.
' A nested group of rank helpers holds a value, index, rank and null flag per entry and lets
' entries with equal values share one rank.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Enums
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Type
Imports C1.Win.C1FlexGrid.Util.CellEnumerator
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Structs
Imports System
Imports GarroTixAdomdConstants.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ConstantsDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult



    ''' <summary>
    ''' Sorts by a result column, choosing ColumnStringComparer when MyStringComparer is True and
    ''' ColumnComparer otherwise, then resyncs cell user data, mvarDataArray and the row parser
    ''' hierarchies with the new row order.
    ''' </summary>
    Friend Sub SortGridByColumn1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, Optional ByRef MyImageList16Olap As ImageList = Nothing, Optional ByVal MyStringComparer As Boolean = False)
        Dim i As Integer, j As Integer
        Dim c As CellRange
        Dim myHie As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserHeirarchy
        Dim myQueryTableParserLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel
        Dim al As System.Collections.ArrayList
        Dim myCol As Integer
        Dim myQueryTableParserHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserHeirarchy
        Dim myQueryTableParserLevel1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel

        ' Returning here leaves mvarSortMode and mvarLastSortedCol untouched, so the next click on
        ' the same column still counts as the first click.
        If mvarDataArray Is Nothing Then
            Exit Sub
        End If

        ' Repeated clicks on one column alternate direction. For example, clicking column 3 gives
        ' ascending, clicking it again gives descending and a third click gives ascending again;
        ' clicking column 5 after that starts over at ascending.
        If Me.mvarLastSortedCol = MyColumn Then
            If Me.mvarSortMode = SortModeEnum.modeDescending Then
                Me.mvarSortMode = SortModeEnum.modeAscending
            Else
                Me.mvarSortMode = SortModeEnum.modeDescending
            End If
        Else
            Me.mvarSortMode = SortModeEnum.modeAscending
        End If

        Me.mvarLastSortedCol = MyColumn

        Try

            With MyGridControl
                .BeginUpdate()

                Select Case mvarSortMode
                    Case SortModeEnum.modeAscending
                        If MyStringComparer Then
                            ' The comparer gets the grid, this result and the column, and sorts
                            ' Me.RowCount rows starting at the first non-fixed row, so the fixed
                            ' header rows are never moved.
                            .Sort(.Rows.Fixed, Me.RowCount, New ColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.modeAscending))
                        Else
                            .Sort(.Rows.Fixed, Me.RowCount, New ColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.modeAscending))

                        End If
                    Case SortModeEnum.modeDescending
                        If MyStringComparer Then
                            .Sort(.Rows.Fixed, Me.RowCount, New ColumnStringComparer(MyGridControl, Me, MyColumn, SortModeEnum.modeDescending))
                        Else
                            .Sort(.Rows.Fixed, Me.RowCount, New ColumnComparer(MyGridControl, Me, MyColumn, SortModeEnum.modeDescending))

                        End If
                    Case SortModeEnum.modeNone
                        ' The range covers only the clicked column's body cells. With 2 fixed
                        ' rows, 20 rows in all and 1 summary row, it runs from row 2 to row 18, so
                        ' the summary row stays at the bottom.
                        c = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                        .Sort(SortFlags.AsDisplayed, c)

                End Select


                ' The first pass walks every non-summary column from 0. Each QueryTableCellMember
                ' learns its new Row, and each QueryTableCell gets its CellRowOriginal and is
                ' stored at the same [row, column] in mvarDataArray so the array mirrors the
                ' sorted grid. The GetType checks match exact types only, so derived types fall
                ' through both branches.
                For i = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                    For j = 0 To .Cols.Count - mvarSumColumnCount - 1
                        If Not .GetUserData(i, j) Is Nothing Then

                            If .GetUserData(i, j).GetType Is GetType(QueryTableCellMember) Then
                                CType(.GetUserData(i, j), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCellMember).Row = i

                            ElseIf .GetUserData(i, j).GetType Is GetType(QueryTableCell) Then
                                CType(.GetUserData(i, j), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell).CellRowOriginal = i
                                mvarDataArray.SetValue(.GetUserData(i, j), i, j)
                            End If

                          
                        End If
                    Next
                Next


                ' The second pass starts at column 1 and updates QueryTableParserMember rows.
                ' QueryTableCell objects are written to mvarDataArray again at the same positions,
                ' which gives the same result as the first pass.
                For i = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                    For j = 1 To .Cols.Count - mvarSumColumnCount - 1
                        If Not .GetUserData(i, j) Is Nothing Then

                            If .GetUserData(i, j).GetType Is GetType(QueryTableParserMember) Then
                                CType(.GetUserData(i, j), QueryTableParserMember).Row = i

                            ElseIf .GetUserData(i, j).GetType Is GetType(QueryTableCell) Then
                                CType(.GetUserData(i, j), QueryTableCell).CellRowOriginal = i
                                mvarDataArray.SetValue(.GetUserData(i, j), i, j)
                            End If

                        End If
                    Next
                Next

                ' Repainting is turned back on before the hierarchy rebuild. An Exit Try below
                ' skips the rebuild, and the results mode is still reapplied at the end.
                .EndUpdate()

                ' The hierarchy rebuild needs a row parser that has at least one hierarchy.
                If mvarTableRowParser Is Nothing Then Exit Try
                If mvarTableRowParser.Hierarchies Is Nothing Then Exit Try
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Try

                al = New ArrayList()
                ' The last fixed row is the header row that carries the QueryTableParserLevel user
                ' data for each row-header column. With 2 fixed rows this is row 1.
                myCol = .Rows.Fixed - 1
                For Each myHie In mvarTableRowParser.Hierarchies

                    ' Members are gathered into a clone, so myHie keeps its original ParserMembers
                    ' for the lookups further down until the whole collection is replaced.
                    myQueryTableParserHeirarchy = myHie.Clone()

                    ' Each row-header column whose header holds a level is matched to the clone's
                    ' level by hierarchy unique name and level unique name. Its body-row members
                    ' are then cloned and appended top to bottom, so the level's member list
                    ' follows the sorted order. A column whose level is not found in this
                    ' hierarchy is skipped.
                    For i = 1 To mvarFixedColumnCount - 1
                        If Not .GetUserData(myCol, i) Is Nothing AndAlso .GetUserData(myCol, i).GetType Is GetType(QueryTableParserLevel) Then
                            myQueryTableParserLevel = Nothing
                            myQueryTableParserLevel = myQueryTableParserHeirarchy.TableLevels(myQueryTableParserHeirarchy.HiearchyUniqueName, CType(CType(.GetUserData(myCol, i), QueryTableParserLevel).Level, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName)
                            If Not myQueryTableParserLevel Is Nothing Then
                                For j = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                                    If Not .GetUserData(j, i) Is Nothing AndAlso .GetUserData(j, i).GetType Is GetType(QueryTableParserMember) Then
                                        myQueryTableParserLevel.ParserMembers.Add((CType(.GetUserData(j, i), QueryTableParserMember).Clone()))
                                    End If
                                Next
                            End If
                        End If

                    Next

                    ' The first level decides the order of the hierarchy's own ParserMembers. For
                    ' each of its members, the original member with the same unique name is taken
                    ' from myHie; a name that myHie does not hold is dropped.
                    If myQueryTableParserHeirarchy.TableLevels.Count > 0 Then
                        myQueryTableParserLevel1 = myQueryTableParserHeirarchy.TableLevels(0)
                        If myQueryTableParserLevel1.ParserMembers.Count > 0 Then
                            For i = 0 To myQueryTableParserLevel1.ParserMembers.Count - 1

                                If Not myHie.ParserMembers.Item(myQueryTableParserLevel1.ParserMembers(i).UniqueName) Is Nothing Then

                                    myQueryTableParserHeirarchy.ParserMembers.Add(myHie.ParserMembers.Item(myQueryTableParserLevel1.ParserMembers(i).UniqueName))
                                End If
                            Next

                        End If
                    End If
                    al.Add(myQueryTableParserHeirarchy)
                Next


                ' Clearing and refilling the existing Hierarchies collection keeps the same
                ' collection object, so other references to it see the rebuilt hierarchies.
                If al.Count > 0 Then
                    mvarTableRowParser.Hierarchies.Clear()
                    For i = 0 To al.Count - 1
                        mvarTableRowParser.Hierarchies.Add(CType(al.Item(i), QueryTableParserHeirarchy))
                    Next
                End If

            End With

        Catch ex As Exception
            ' On any exception, repainting is switched back on and the exception is discarded.
            ' Whatever was already updated before the failure stays as it is, and the results mode
            ' step below still runs.
            MyGridControl.EndUpdate()
        End Try

        ' Outside extended mode, the saved mode is restored by going through modeNone first, so it
        ' is set afresh on the reordered rows. Extended mode uses its own SetExtendedAfterSort
        ' step instead.
        If Me.mvarResultsMode <> GridResultsModeEnum.modeExtended Then
            Dim mvarResultsModeCurrent As GridResultsModeEnum
            mvarResultsModeCurrent = Me.mvarResultsMode
            Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.modeNone)
            Me.SetTableResultsMode(MyGridControl, mvarResultsModeCurrent)
        Else
            Me.SetExtendedAfterSort(MyGridControl)
        End If

    End Sub

    ''' <summary>
    ''' Sorts by an extra column using the same direction toggle and ExtraColumnComparer. Unlike the
    ''' other two methods, it does not check mvarDataArray and touches neither cell user data nor
    ''' the row parser, so only the grid rows move.
    ''' </summary>
    Friend Sub SortGridByExtraColumn(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        Dim c As CellRange
        If mvarLastSortedCol = MyColumn Then
            If Me.mvarSortMode = SortModeEnum.modeDescending Then
                Me.mvarSortMode = SortModeEnum.modeAscending
            Else
                Me.mvarSortMode = SortModeEnum.modeDescending
            End If
        Else
            Me.mvarSortMode = SortModeEnum.modeAscending
        End If
        mvarLastSortedCol = MyColumn
        Try
            With MyGridControl
                .BeginUpdate()
                Select Case Me.mvarSortMode
                    Case SortModeEnum.modeAscending
                        ' ExtraColumnComparer gets only the grid and the column, not this result,
                        ' and sorts Me.RowCount rows from the first non-fixed row.
                        .Sort(.Rows.Fixed, Me.RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.modeAscending))
                    Case SortModeEnum.modeDescending
                        .Sort(.Rows.Fixed, Me.RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.modeDescending))
                    Case SortModeEnum.modeNone
                        ' As in SortGridByColumn1, the range stops just above the summary rows so
                        ' they keep their place.
                        c = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                        .Sort(SortFlags.AsDisplayed, c)
                End Select
                ' EndUpdate sits inside the Try; if Sort throws, the Catch ends the update instead
                ' and the exception is discarded.
                .EndUpdate()
            End With
        Catch ex As Exception
            MyGridControl.EndUpdate()
        End Try

        ' The results mode is reapplied whether or not the sort succeeded.
        If Me.mvarResultsMode <> GridResultsModeEnum.modeExtended Then
            Dim mvarResultsModeCurrent As GridResultsModeEnum
            mvarResultsModeCurrent = Me.mvarResultsMode
            Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.modeNone)
            Me.SetTableResultsMode(MyGridControl, mvarResultsModeCurrent)
        Else
            Me.SetExtendedAfterSort(MyGridControl)
        End If
    End Sub

    ''' <summary>
    ''' Sorts by an extra column with ExtraColumnComparer, then does the same user data,
    ''' mvarDataArray and hierarchy resync as SortGridByColumn1.
    ''' </summary>
    Friend Sub SortGridByExtraColumn1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        Dim i As Integer, j As Integer
        Dim c As CellRange
        Dim myHie As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserHeirarchy
        Dim myQueryTableParserLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel
        Dim al As System.Collections.ArrayList
        Dim myCol As Integer
        Dim myQueryTableParserHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserHeirarchy
        Dim myQueryTableParserLevel1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel

        ' A missing data array stops the method before any sort state changes.
        If mvarDataArray Is Nothing Then
            Exit Sub
        End If

        ' Same toggle rule: a repeated column flips the direction, and a new column starts
        ' ascending.
        If Me.mvarLastSortedCol = MyColumn Then
            If Me.mvarSortMode = SortModeEnum.modeDescending Then
                Me.mvarSortMode = SortModeEnum.modeAscending
            Else
                Me.mvarSortMode = SortModeEnum.modeDescending
            End If
        Else
            Me.mvarSortMode = SortModeEnum.modeAscending
        End If

        Me.mvarLastSortedCol = MyColumn

        Try

            With MyGridControl
                .BeginUpdate()
                Select Case Me.mvarSortMode
                    Case SortModeEnum.modeAscending
                        .Sort(.Rows.Fixed, Me.RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.modeAscending))
                    Case SortModeEnum.modeDescending
                        .Sort(.Rows.Fixed, Me.RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.modeDescending))
                    Case SortModeEnum.modeNone
                        c = .GetCellRange(.Rows.Fixed, MyColumn, .Rows.Count - mvarSumRowCount - 1, MyColumn)
                        .Sort(SortFlags.AsDisplayed, c)
                End Select


                ' Refreshes Row on QueryTableCellMember and CellRowOriginal on QueryTableCell in
                ' every non-summary column, and mirrors each cell into mvarDataArray at its sorted
                ' position.
                For i = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                    For j = 0 To .Cols.Count - mvarSumColumnCount - 1
                        If Not .GetUserData(i, j) Is Nothing Then

                            If .GetUserData(i, j).GetType Is GetType(QueryTableCellMember) Then
                                CType(.GetUserData(i, j), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCellMember).Row = i
                            ElseIf .GetUserData(i, j).GetType Is GetType(QueryTableCell) Then
                                CType(.GetUserData(i, j), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell).CellRowOriginal = i
                                mvarDataArray.SetValue(.GetUserData(i, j), i, j)
                            End If


                        End If
                    Next
                Next


                ' Starting at column 1, refreshes QueryTableParserMember rows and stores
                ' QueryTableCell objects again.
                For i = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                    For j = 1 To .Cols.Count - mvarSumColumnCount - 1
                        If Not .GetUserData(i, j) Is Nothing Then
                            If .GetUserData(i, j).GetType Is GetType(QueryTableParserMember) Then
                                CType(.GetUserData(i, j), QueryTableParserMember).Row = i
                            ElseIf .GetUserData(i, j).GetType Is GetType(QueryTableCell) Then
                                CType(.GetUserData(i, j), QueryTableCell).CellRowOriginal = i
                                mvarDataArray.SetValue(.GetUserData(i, j), i, j)
                            End If
                        End If
                    Next
                Next

                ' Repainting resumes before the hierarchy rebuild, and an Exit Try below skips
                ' only the rebuild, not the results mode step.
                .EndUpdate()


                ' The rebuild needs a parser that has at least one hierarchy.
                If mvarTableRowParser Is Nothing Then Exit Try
                If mvarTableRowParser.Hierarchies Is Nothing Then Exit Try
                If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Try

                al = New ArrayList()
                ' The header row with level user data is the last fixed row.
                myCol = .Rows.Fixed - 1
                For Each myHie In mvarTableRowParser.Hierarchies

                    myQueryTableParserHeirarchy = myHie.Clone()

                    ' For each row-header column whose header is a QueryTableParserLevel of this
                    ' hierarchy, the members in its body rows are cloned into that level in the
                    ' sorted order.
                    For i = 1 To mvarFixedColumnCount - 1
                        If Not .GetUserData(myCol, i) Is Nothing Then
                            If .GetUserData(myCol, i).GetType Is GetType(QueryTableParserLevel) Then
                                myQueryTableParserLevel = Nothing
                                myQueryTableParserLevel = myQueryTableParserHeirarchy.TableLevels(myQueryTableParserHeirarchy.HiearchyUniqueName, CType(CType(.GetUserData(myCol, i), QueryTableParserLevel).Level, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName)
                                If Not myQueryTableParserLevel Is Nothing Then
                                    For j = .Rows.Fixed To .Rows.Count - mvarSumRowCount - 1
                                        If Not .GetUserData(j, i) Is Nothing Then
                                            If .GetUserData(j, i).GetType Is GetType(QueryTableParserMember) Then
                                                myQueryTableParserLevel.ParserMembers.Add((CType(.GetUserData(j, i), QueryTableParserMember).Clone()))
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If

                    Next

                    ' The first level's member order is copied to the hierarchy's ParserMembers
                    ' using the originals from myHie; unknown names are left out.
                    If myQueryTableParserHeirarchy.TableLevels.Count > 0 Then
                        myQueryTableParserLevel1 = myQueryTableParserHeirarchy.TableLevels(0)
                        If myQueryTableParserLevel1.ParserMembers.Count > 0 Then
                            For i = 0 To myQueryTableParserLevel1.ParserMembers.Count - 1

                                If Not myHie.ParserMembers.Item(myQueryTableParserLevel1.ParserMembers(i).UniqueName) Is Nothing Then

                                    myQueryTableParserHeirarchy.ParserMembers.Add(myHie.ParserMembers.Item(myQueryTableParserLevel1.ParserMembers(i).UniqueName))
                                End If
                            Next
                        End If
                    End If
                    al.Add(myQueryTableParserHeirarchy)
                Next


                ' The parser's own Hierarchies collection is refilled in place with the rebuilt
                ' clones.
                If al.Count > 0 Then
                    mvarTableRowParser.Hierarchies.Clear()
                    For i = 0 To al.Count - 1
                        mvarTableRowParser.Hierarchies.Add(CType(al.Item(i), QueryTableParserHeirarchy))
                    Next
                End If

            End With
        Catch ex As Exception
            ' Repainting resumes after a failure, and the exception goes no further.
            MyGridControl.EndUpdate()
        End Try

        ' The results mode is reset through modeNone, or SetExtendedAfterSort runs in extended
        ' mode, as in the other sort methods.
        If Me.mvarResultsMode <> GridResultsModeEnum.modeExtended Then
            Dim mvarResultsModeCurrent As GridResultsModeEnum
            mvarResultsModeCurrent = Me.mvarResultsMode
            Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.modeNone)
            Me.SetTableResultsMode(MyGridControl, mvarResultsModeCurrent)
        Else
            Me.SetExtendedAfterSort(MyGridControl)
        End If

    End Sub

#Region "Rank columns"

    ''' <summary>
    ''' Typed list of RankSetter entries that SetRankForFamily scans.
    ''' </summary>
    Private Class RankSetters
        Inherits List(Of RankSetter)
    End Class

    ''' <summary>
    ''' Orders entries by Value ascending and ignores IsNull, so a null entry sorts as whatever
    ''' Value it holds, which is 0 by default.
    ''' </summary>
    Private Class RankComparer
        Implements IComparer(Of RankSetter)
        Public Function Compare(ByVal x As RankSetter, ByVal y As RankSetter) As Integer Implements System.Collections.Generic.IComparer(Of RankSetter).Compare
            Return x.Value.CompareTo(y.Value)
        End Function
    End Class

    ''' <summary>
    ''' One rankable entry. A new instance has Index, Value and Rank at 0 and IsNull True, so it is
    ''' treated as empty until a caller sets IsNull to False.
    ''' </summary>
    Private Class RankSetter
        Implements IComparable(Of Double)
        Public Sub New()
            mvarIndex = 0
            mvarValue = 0
            mvarRank = 0
            mvarIsNull = True
        End Sub

        ''' <summary>
        ''' Position of the entry as set by the caller; nothing in this class reads it.
        ''' </summary>
        Private mvarIndex As Integer
        Public Property Index() As Integer
            Get
                Return mvarIndex
            End Get
            Set(ByVal value As Integer)
                mvarIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Numeric value that drives comparisons and tie detection.
        ''' </summary>
        Private mvarValue As Double
        Public Property Value() As Double
            Get
                Return mvarValue
            End Get
            Set(ByVal value As Double)
                mvarValue = value
            End Set
        End Property

        ''' <summary>
        ''' Rank assigned by the caller; SetRankForFamily copies it to ties.
        ''' </summary>
        Private mvarRank As Integer
        Public Property Rank() As Integer
            Get
                Return mvarRank
            End Get
            Set(ByVal value As Integer)
                mvarRank = value
            End Set
        End Property

        ''' <summary>
        ''' While True, SetRankForFamily does not overwrite this entry's rank.
        ''' </summary>
        Private mvarIsNull As Boolean
        Public Property IsNull() As Boolean
            Get
                Return mvarIsNull
            End Get
            Set(ByVal value As Boolean)
                mvarIsNull = value
            End Set
        End Property

        ''' <summary>
        ''' Compares this entry's Value with a raw Double. For example, Value 2.5 against 4 gives a
        ''' negative result.
        ''' </summary>
        Public Function CompareTo(ByVal other As Double) As Integer Implements System.IComparable(Of Double).CompareTo
            Return Value.CompareTo(other)
        End Function

        ''' <summary>
        ''' Gives this entry's Rank to every non-null entry in MyMembers whose Value is exactly
        ''' equal, including this entry if it is in the list and not null. For example, with values
        ''' 7, 7 and 3 and this entry at 7 with rank 1, both 7s end up with rank 1 and the 3 keeps
        ''' its rank. The test is exact Double equality, so 7.0 and 7.0000001 are not ties.
        ''' </summary>
        Public Sub SetRankForFamily(ByRef MyMembers As RankSetters)
            For Each myMember In MyMembers
                If (Not myMember.IsNull) AndAlso (myMember.Value = Value) Then
                    myMember.Rank = Rank
                End If
            Next
        End Sub
    End Class

#End Region
End Class
End Namespace
