' Builds a subtotal tree on a C1FlexGrid for a query table result, with a layout chosen by
' DisplayMode: measure rows (hierarchical or all) or measures shown as data columns. The single
' method sizes the source grid from the result's row, column and fixed counts, and finds or
' creates the header, data and subtotal cell styles. It then asks the grid's Subtotal method for
' one tree level per fixed column, with an optional grouping column and a Sum, Count or Average
' aggregate per column taken from SubTotalsColTypes. Next it walks the node rows to write "Total
' ..." captions and apply styles, then expands and auto-sizes the tree. Redraw on the source is
' off for the whole pass, and the ByRef fixed counts report the layout back to the caller.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionDefinition
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.CP3.Expressions.Parser
Imports GarroTix.CP3.Expressions.ASTBuilder
Imports GarroTix.CP3.Expressions.Builder
Imports GarroTix.CP3.Expressions.ASTCollections
Imports GarroTix.CP3.Expressions.Data.ExpressionConstants

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region " Friend Methods "


        ''' <summary>
        ''' Takes the grid that receives the subtotals and a second grid that receives sorting,
        ''' merging, style and some cell changes. In the three handled display modes, the incoming
        ''' values of MyFixedColumnCount and MyFixedRowCount are overwritten with the result's fixed
        ''' counts. In the measure-row modes the column count is then raised by one for the tree
        ''' column inserted into the target grid. Errors in the labelling pass are caught and
        ''' reported in a message box, not raised to the caller.
        ''' </summary>
        Public Sub ShowQueryResultsSubTotals_test(ByRef MySourceGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyFixedColumnCount As Integer = 0, Optional ByRef MyFixedRowCount As Integer = 0)

            ' Without a column axis nothing is built, and the grids and the ByRef counts stay as
            ' they came in.
            If mvarColumnAxis Is Nothing Then Exit Sub

            Dim i As Integer
            Dim j As Integer
            Dim MyColumn As QueryMember
            Dim MyRow As QueryMember
            Dim MyQueryMeasure As QueryMeasure
            Dim MyMemberString As String = ""
            Dim MyMemberPath As String = ""
            Dim MyMemberCaption As String = ""
            Dim MyList As String = ""
            Dim MyTmpItems() As String
            Dim MyTmpItemsMeasures() As String
            Dim MyLastItemValue As String = ""
            Dim MyLevel As Integer = 0
            Dim MyRowLevel As Integer = 0
            Dim MyRow2 As Integer = 0
            Dim MyRow3 As Integer = 0
            Dim MyColToUse As Integer = 0
            Dim MySubtotalsStyle As C1.Win.C1FlexGrid.CellStyle
            Dim MySubtotalsCellRange As C1.Win.C1FlexGrid.CellRange
            Dim NewTreeSubtotalsStyle1 As C1.Win.C1FlexGrid.CellStyle
            Dim NewTreeSubtotalsStyle As C1.Win.C1FlexGrid.CellStyle
            Dim MySubTotalsCols As New Hashtable
            Dim arr() As String, arrm() As String
            Dim MySubTotalsText As String = ""
            Dim MyAggregateFunc As C1.Win.C1FlexGrid.AggregateEnum
            Dim MyAggregateText As String
            Dim RowIncrement As Integer
            Dim IsSubtotalAtTableTop As Boolean
            Dim MyGroupingColumn As Integer
            Dim MyLastLevel As Integer
            Dim TableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            Dim TableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DataStyle As C1.Win.C1FlexGrid.CellStyle
            Dim mvarCaption As String
            Dim mvarSubTotalText As String
            Dim MyTotalColoumn As QueryTableCell

            ' Only the three listed display modes size the grid. Any other mode keeps its size and
            ' fixed counts, and the later mode-specific blocks also do nothing for it.
            Select Case Me.DisplayMode
                Case DisplayModeEnum.ShowHierarchicalMeasureRows, DisplayModeEnum.ShowAllMeasureRows

                    ' One grid column per result column plus the fixed header columns, and
                    ' likewise for rows; for example 5 result columns and 2 fixed columns give 7
                    ' grid columns.
                    MySourceGridControl.Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    MySourceGridControl.Rows.Count = mvarRowCount + mvarFixedRowCount

                    ' An empty result would leave no row after the fixed ones, so one extra row of
                    ' height 0 is added. This keeps a non-fixed row that stays out of view.
                    If mvarFixedRowCount >= MySourceGridControl.Rows.Count Then
                        MySourceGridControl.Rows.Count = mvarFixedRowCount + 1
                        MySourceGridControl.Rows(mvarFixedRowCount).Height = 0
                    End If

                    MySourceGridControl.Rows.Fixed = mvarFixedRowCount

                    ' The same guard for columns: a zero-width column keeps one non-fixed column
                    ' after the fixed header columns.
                    If mvarFixedColumnCount >= MySourceGridControl.Cols.Count Then
                        MySourceGridControl.Cols.Count = mvarFixedColumnCount + 1
                        MySourceGridControl.Cols(mvarFixedColumnCount).Width = 0
                    End If

                    MySourceGridControl.Cols.Fixed = mvarFixedColumnCount
                    ' The caller gets the fixed counts used here. MyFixedColumnCount is raised by
                    ' one further down for the inserted tree column.
                    MyFixedColumnCount = mvarFixedColumnCount
                    MyFixedRowCount = mvarFixedRowCount
                    ' Nothing is frozen beyond the fixed columns.
                    MySourceGridControl.Cols.Frozen = 0

                ' Sized as in the measure-row modes, but only the first column is made fixed
                ' below, so the other header columns scroll with the data.
                Case DisplayModeEnum.ShowColumnMeasuresAsDataColumns
                    MySourceGridControl.Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    MySourceGridControl.Rows.Count = mvarRowCount + mvarFixedRowCount


                    If mvarFixedRowCount >= MySourceGridControl.Rows.Count Then
                        MySourceGridControl.Rows.Count = mvarFixedRowCount + 1
                        MySourceGridControl.Rows(mvarFixedRowCount).Height = 0
                    End If

                    MySourceGridControl.Rows.Fixed = mvarFixedRowCount

                    If mvarFixedColumnCount >= MySourceGridControl.Cols.Count Then
                        MySourceGridControl.Cols.Count = mvarFixedColumnCount + 1
                        MySourceGridControl.Cols(mvarFixedColumnCount).Width = 0
                    End If

                    MySourceGridControl.Cols.Fixed = 1

                    ' The ByRef column count still reports mvarFixedColumnCount, not the single
                    ' fixed grid column, and the subtotal levels below are built from this count.
                    MyFixedColumnCount = mvarFixedColumnCount
                    MyFixedRowCount = mvarFixedRowCount
                    MySourceGridControl.Cols.Frozen = 0

            End Select

            ' Each header style is taken from the source grid when it already has one. Otherwise a
            ' default with a regular font and the light control background is added to the target
            ' grid, centred for row headers and left-aligned for column headers.
            If Not MySourceGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
                TableRowHeaderStyle = MySourceGridControl.Styles("TableRowHeaderStyle")
            Else
                TableRowHeaderStyle = MyTargetGridControl.Styles.Add("TableRowHeaderStyle")
                TableRowHeaderStyle.Font = New Font(MyTargetGridControl.Font, FontStyle.Regular)
                TableRowHeaderStyle.BackColor = SystemColors.ControlLight
                TableRowHeaderStyle.ForeColor = SystemColors.ControlText
                TableRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            End If

            If Not MySourceGridControl.Styles("TableColumnHeaderStyle") Is Nothing Then
                TableColumnHeaderStyle = MySourceGridControl.Styles("TableColumnHeaderStyle")
            Else
                TableColumnHeaderStyle = MyTargetGridControl.Styles.Add("TableColumnHeaderStyle")
                TableColumnHeaderStyle.Font = New Font(MyTargetGridControl.Font, FontStyle.Regular)
                TableColumnHeaderStyle.BackColor = SystemColors.ControlLight
                TableColumnHeaderStyle.ForeColor = SystemColors.ControlText
                TableColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            End If

            ' Unlike the two header styles, a missing data style is created on the source grid,
            ' right-aligned with a white background and a border in the control colour.
            If Not MySourceGridControl.Styles("DataStyle") Is Nothing Then
                DataStyle = MySourceGridControl.Styles("DataStyle")
            Else
                DataStyle = MySourceGridControl.Styles.Add("DataStyle")
                DataStyle.Font = New Font(MySourceGridControl.Font, FontStyle.Regular)
                DataStyle.BackColor = Color.White
                DataStyle.ForeColor = SystemColors.ControlText
                DataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                DataStyle.Border.Color = SystemColors.Control
            End If

            ' Filters on the target grid are switched off before any layout change; the source
            ' grid gets the same call at the very end.
            SetFiltersOnGridOff(MyTargetGridControl)


            With MyTargetGridControl
                Try
                    ' Sorting is disabled on the target, so clicking a header cannot reorder the
                    ' rows that the subtotal pass groups.
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    Select Case Me.DisplayMode
                        Case DisplayModeEnum.ShowHierarchicalMeasureRows, DisplayModeEnum.ShowAllMeasureRows

                            ' In the measure-row modes, merging is turned on for the source
                            ' through AllowMerge. It is also turned on for the target's fixed
                            ' header columns and fixed rows, so equal adjacent header captions can
                            ' merge.
                            AllowMerge(MySourceGridControl)

                            For i = 0 To FixedColumnCount - 1
                                .Cols(i).AllowMerging = True
                            Next
                            For i = 0 To .Rows.Fixed - 1
                                .Rows(i).AllowMerging = True
                            Next

                            ' A new column 0 is inserted into the target and counted as fixed to
                            ' hold the subtotal tree. From here on MyFixedColumnCount includes it,
                            ' so subtotal levels and styling ranges span one column more than
                            ' mvarFixedColumnCount. Example: 2 result header columns give a count
                            ' of 3.
                            .Cols.Insert(0)
                            .Cols.Fixed += 1
                            MyFixedColumnCount += 1


                        ' The data-columns mode inserts no extra column; merging is enabled on the
                        ' result's own fixed header columns only.
                        Case DisplayModeEnum.ShowColumnMeasuresAsDataColumns

                            AllowMerge(MySourceGridControl)

                            For i = 0 To mvarFixedColumnCount - 1
                                .Cols(i).AllowMerging = True
                            Next
                            For i = 0 To .Rows.Fixed - 1
                                .Rows(i).AllowMerging = True
                            Next

                    End Select

                    ' Redraw is turned back on whether or not the merge setup failed, and an
                    ' exception here is swallowed so the method goes on to the styles.
                    .Redraw = True
                Catch ex As Exception
                    .Redraw = True
                End Try

            End With

            '==== Styles

            If Not MySourceGridControl.Styles("QuerySubtotalStyle") Is Nothing Then
                ' The target's subtotal style copies the source's QuerySubtotalStyle when there is
                ' one. Otherwise it is a left-aligned regular font on a honeydew background.
                MySubtotalsStyle = MyTargetGridControl.Styles.Add("QuerySubtotalStyle", MySourceGridControl.Styles("QuerySubtotalStyle"))
            Else
                MySubtotalsStyle = MyTargetGridControl.Styles.Add("QuerySubtotalStyle")
                MySubtotalsStyle.Font = New Font(MyTargetGridControl.Font, FontStyle.Regular)
                MySubtotalsStyle.BackColor = Color.Honeydew
                MySubtotalsStyle.ForeColor = System.Drawing.Color.Black
                MySubtotalsStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            End If

            ' QuerySubtotalStyle1 starts from the same base but is always right-aligned. It is the
            ' style passed for subtotal cells in the value columns.
            If Not MySourceGridControl.Styles("QuerySubtotalStyle") Is Nothing Then
                NewTreeSubtotalsStyle1 = MyTargetGridControl.Styles.Add("QuerySubtotalStyle1", MySourceGridControl.Styles("QuerySubtotalStyle"))
                NewTreeSubtotalsStyle1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            Else
                NewTreeSubtotalsStyle1 = MyTargetGridControl.Styles.Add("QuerySubtotalStyle1")
                NewTreeSubtotalsStyle1.Font = New Font(MyTargetGridControl.Font, FontStyle.Regular)
                NewTreeSubtotalsStyle1.BackColor = Color.Honeydew
                NewTreeSubtotalsStyle1.ForeColor = System.Drawing.Color.Black
                NewTreeSubtotalsStyle1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If

            With MySourceGridControl

                ' Drawing on the source is suspended for the whole subtotal pass, which inserts
                ' and restyles many rows. It is switched back on only at the end of this block.
                .Redraw = False
                ' The tree outline is drawn in column 0, the same column that level 0 of every
                ' Subtotal call groups on.
                .Tree.Column = 0
                RowIncrement = 1
                IsSubtotalAtTableTop = False

                ' NewHeaderSubtotalsStyle lives on the source grid and is created from
                ' QuerySubtotalStyle1 when absent. Either way it is forced to left alignment, so
                ' caption cells of subtotal rows are left-aligned while value cells stay
                ' right-aligned.
                If Not .Styles("NewHeaderSubtotalsStyle") Is Nothing Then
                    NewTreeSubtotalsStyle = .Styles("NewHeaderSubtotalsStyle")
                Else
                    NewTreeSubtotalsStyle = .Styles.Add("NewHeaderSubtotalsStyle", NewTreeSubtotalsStyle1)
                End If

                NewTreeSubtotalsStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                Select Case Me.DisplayMode

                    Case DisplayModeEnum.ShowHierarchicalMeasureRows, DisplayModeEnum.ShowAllMeasureRows

                        ' The local IsSubtotalAtTableTop ends up True exactly when
                        ' bIsSubtotalAtTableTop is False, that is, when subtotal rows go below
                        ' their data. The caption lookups below then read the row above a
                        ' subtotal, and otherwise the row below it.
                        If bIsSubtotalAtTableTop Then
                            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
                        Else
                            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
                            RowIncrement = -1
                            IsSubtotalAtTableTop = True
                        End If

                        ' Column 0 takes the column header style. Its fixed header cells at the
                        ' top are restyled too, unless that range already carries the subtotal
                        ' style.
                        .Cols(0).Style = TableColumnHeaderStyle

                        If .Rows.Fixed > 0 AndAlso MyFixedColumnCount > 0 Then
                            MySubtotalsCellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
                            If Not MySubtotalsCellRange.StyleNew.Equals(MySubtotalsStyle) Then
                                MySubtotalsCellRange.Style = TableColumnHeaderStyle
                            End If
                        End If


                        ' Sum is the default aggregate whenever SubTotalsColTypes gives no usable
                        ' entry, and MyLastLevel stays -1 as the marker for a grouping column that
                        ' was not found.
                        MySubTotalsText = ""
                        MyAggregateText = "Sum"
                        MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                        MyLastLevel = -1
                        ' The grouping column is found by text: GetFastMembersSubTotals is asked
                        ' for each column's text, given mvarFixedRowCount. The first column whose
                        ' text equals sSubtotalsGroupingColumn becomes SubtotalsGroupingColumn.
                        If Not String.IsNullOrEmpty(sSubtotalsGroupingColumn) Then
                            For i = 0 To .Cols.Count - 1
                                MySubTotalsText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
                                If MySubTotalsText = sSubtotalsGroupingColumn Then
                                    SubtotalsGroupingColumn = i
                                    MyLastLevel = i
                                    Exit For
                                End If
                            Next
                        End If
                        ' With an empty grouping name or no matching column, grouping is turned
                        ' off. Because the field itself is cleared, later reads of
                        ' DoIHaveSubtotalsGrouping also see False.
                        If MyLastLevel = -1 Then
                            DoIHaveSubtotalsGrouping = False
                        End If

                        MySubTotalsText = ""

                        ' Grouping is used only when the found column index is above 0; column 0
                        ' is already the level-0 group.
                        If DoIHaveSubtotalsGrouping AndAlso SubtotalsGroupingColumn > 0 Then

                            If DoIHaveSubtotalsColumnsType Then

                                ' Totals go into the columns after mvarFixedColumnCount, which
                                ' here is the last fixed column once the tree column is counted.
                                ' Each column's text is the key into SubTotalsColTypes that picks
                                ' its aggregate.
                                For i = mvarFixedColumnCount + 1 To .Cols.Count - 1
                                    MySubTotalsText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
                                    MyAggregateText = "Sum"
                                    MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                    If SubTotalsColTypes.Contains(MySubTotalsText) Then
                                        ' An entry's value is split on the "|€|€|" separator, and
                                        ' only a value with exactly two parts is used; the second
                                        ' part picks the aggregate. For example "A|€|€|Count"
                                        ' gives Count, while "A|€|€|Max" or a value without the
                                        ' separator keeps Sum.
                                        arr = Split(SubTotalsColTypes.Item(MySubTotalsText), "|€|€|")
                                        If arr.Length = 2 Then
                                            MyAggregateText = arr(1)
                                            If MyAggregateText = "Sum" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                            ElseIf MyAggregateText = "Count" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Count
                                            ElseIf MyAggregateText = "Avg" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Average
                                            End If

                                        End If
                                    End If

                                    ' Level 0 always groups on column 0 and totals column i. Each
                                    ' Subtotal call inserts the node rows that the styling loop
                                    ' below visits.
                                    .Subtotal(MyAggregateFunc, 0, 0, i)
                                    ' Levels 1 to MyFixedColumnCount - 2 group on their own
                                    ' column, and the last level groups on SubtotalsGroupingColumn
                                    ' instead. Example: with MyFixedColumnCount = 3 and grouping
                                    ' column 4, level 1 groups on column 1 and level 2 on column
                                    ' 4.
                                    For j = 1 To MyFixedColumnCount - 1
                                        If j = MyFixedColumnCount - 1 Then
                                            .Subtotal(MyAggregateFunc, j, SubtotalsGroupingColumn, SubtotalsGroupingColumn, i)
                                        Else
                                            .Subtotal(MyAggregateFunc, j, j, i)
                                        End If
                                    Next

                                Next
                            Else
                                ' Without type information every total is a Sum, over the same
                                ' columns and levels as above.
                                For i = mvarFixedColumnCount + 1 To .Cols.Count - 1

                                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, i)
                                    For j = 1 To MyFixedColumnCount - 1
                                        If j = MyFixedColumnCount - 1 Then
                                            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, SubtotalsGroupingColumn, SubtotalsGroupingColumn, i)
                                        Else
                                            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, j, i)
                                        End If
                                    Next

                                Next
                            End If

                        Else

                            If DoIHaveSubtotalsColumnsType Then

                                For i = mvarFixedColumnCount + 1 To .Cols.Count - 1
                                    MySubTotalsText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
                                    MyAggregateText = "Sum"
                                    MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                    If SubTotalsColTypes.Contains(MySubTotalsText) Then
                                        arr = Split(SubTotalsColTypes.Item(MySubTotalsText), "|€|€|")
                                        If arr.Length = 2 Then
                                            MyAggregateText = arr(1)
                                            If MyAggregateText = "Sum" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                            ElseIf MyAggregateText = "Count" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Count
                                            ElseIf MyAggregateText = "Avg" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Average
                                            End If

                                        End If
                                    End If

                                    .Subtotal(MyAggregateFunc, 0, 0, i)
                                    ' Without grouping the levels stop at MyFixedColumnCount - 2,
                                    ' so the last fixed column is not grouped; with
                                    ' MyFixedColumnCount = 3 only levels 0 and 1 are built.
                                    For j = 1 To MyFixedColumnCount - 2
                                        .Subtotal(MyAggregateFunc, j, j, i)
                                    Next

                                Next
                            Else
                                For i = mvarFixedColumnCount + 1 To .Cols.Count - 1

                                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, i)
                                    For j = 1 To MyFixedColumnCount - 2
                                        .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, j, i)
                                    Next

                                Next
                            End If

                        End If

                        Try

                            ' MyGroupingColumn is the tree level the grouping column stands in
                            ' for: the last one, MyFixedColumnCount - 1.
                            MyGroupingColumn = MyFixedColumnCount - 1
                            MyColToUse = 0
                            ' When the grouping column lies at or beyond FixedColumnCount, the
                            ' caption range widens by one column, so that column is styled like a
                            ' caption cell. Example: with mvarFixedColumnCount = 2, only column 1
                            ' is a caption cell normally, and columns 1 and 2 are with grouping.
                            If DoIHaveSubtotalsGrouping AndAlso SubtotalsGroupingColumn >= FixedColumnCount Then
                                MyColToUse = 1
                            End If

                            ' Only node rows, such as those inserted by the Subtotal calls, are
                            ' touched; data rows keep their styles.
                            For i = mvarFixedRowCount To .Rows.Count - 1
                                If .Rows(i).IsNode Then

                                    ' Column 0 is never visited, so a level-0 node gets no "Total"
                                    ' caption here. The caption text is worked out again for each
                                    ' caption column j, but does not depend on j.
                                    For j = 1 To .Cols.Count - 1
                                        If j <= mvarFixedColumnCount - 1 + MyColToUse Then
                                            MySubTotalsText = ""
                                            MyRow3 = 0
                                            MyRowLevel = 0
                                            ' A node without child nodes is an innermost group,
                                            ' whose children are plain data rows. Its caption is
                                            ' the group value from the data row next to it, in its
                                            ' level's column or, at the grouping level, in the
                                            ' grouping column. Any error, such as a null cell
                                            ' whose ToString fails, leaves the caption empty.
                                            If .Rows(i).Node.LastChild Is Nothing Then
                                                Try
                                                    MyRow3 = .Rows(i).Node.Row.Index
                                                    MyRowLevel = .Rows(i).Node.Level
                                                    If DoIHaveSubtotalsGrouping AndAlso MyGroupingColumn = .Rows(i).Node.Level Then

                                                        MyRowLevel = SubtotalsGroupingColumn
                                                    End If
                                                    ' Subtotals below data read the row above them, the
                                                    ' last row of their group; subtotals above data read
                                                    ' the row below, the first row of their group.
                                                    If IsSubtotalAtTableTop Then
                                                        MySubTotalsText = .GetData(MyRow3 - 1, MyRowLevel).ToString
                                                    Else
                                                        MySubTotalsText = .GetData(MyRow3 + 1, MyRowLevel).ToString
                                                    End If


                                                Catch ex As Exception

                                                End Try

                                            Else
                                                ' For a node with child nodes, the value is read
                                                ' from its last child's row moved up, or its first
                                                ' child's row moved down, by MyGroupingColumn - 1 -
                                                ' Level rows. Example: MyGroupingColumn = 3 and a
                                                ' level-1 node give an offset of 1, so with
                                                ' subtotals below data the row just above the last
                                                ' child is read in column 1. Level-0 nodes keep an
                                                ' empty caption.
                                                Try
                                                    MySubTotalsText = ""
                                                    If IsSubtotalAtTableTop Then
                                                        MyRow3 = .Rows(i).Node.LastChild.Row.Index
                                                        If .Rows(i).Node.Level <> 0 Then
                                                            MySubTotalsText = .GetData(MyRow3 - (MyGroupingColumn - 1 - .Rows(i).Node.Level), .Rows(i).Node.Level).ToString()
                                                        End If
                                                    Else
                                                        MyRow3 = .Rows(i).Node.FirstChild.Row.Index
                                                        If .Rows(i).Node.Level <> 0 Then
                                                            MySubTotalsText = .GetData(MyRow3 + (MyGroupingColumn - 1 - .Rows(i).Node.Level), .Rows(i).Node.Level).ToString()
                                                        End If
                                                    End If


                                                Catch ex As Exception

                                                End Try

                                            End If

                                            ' Column Level gets the "Total ..." caption in the
                                            ' tree subtotal style, and columns to its right take
                                            ' the same style. Columns to its left, the outer group
                                            ' levels, take the column header style.
                                            If j = .Rows(i).Node.Level Then
                                                .SetData(i, .Rows(i).Node.Level, "Total " & MySubTotalsText)
                                                .SetCellStyle(i, j, NewTreeSubtotalsStyle)
                                            ElseIf j > .Rows(i).Node.Level Then
                                                .SetCellStyle(i, j, NewTreeSubtotalsStyle)
                                            Else
                                                .SetCellStyle(i, j, TableColumnHeaderStyle)
                                            End If

                                        ElseIf j >= MyFixedColumnCount AndAlso j <= MySourceGridControl.Cols.Count Then

                                            MyQueryMeasure = Nothing
                                            Try
                                                ' In the measure-row modes the measure for value
                                                ' column j is looked up on the source grid, given
                                                ' mvarFixedRowCount. A failed lookup leaves the cell
                                                ' unstyled.
                                                MyQueryMeasure = GetFastQueryMeasure(MySourceGridControl, mvarFixedRowCount, j)
                                            Catch ex As Exception

                                            End Try

                                            If Not MyQueryMeasure Is Nothing Then
                                                ' Numeric measures get the right-aligned subtotal
                                                ' style. For non-numeric ones the target cell is
                                                ' emptied, so no aggregate value shows there.
                                                If MyQueryMeasure.IsNumeric Then
                                                    SetOnlyCellStyleSubTotalsOnly(MySourceGridControl, MyQueryMeasure, i, j, NewTreeSubtotalsStyle1, "This_My_Style_SubTotal_")
                                                Else
                                                    SetOnlyCellStyleSubTotals(MySourceGridControl, MyQueryMeasure, i, j, NewTreeSubtotalsStyle1, "This_My_Style_SubTotal_")
                                                    MyTargetGridControl(i, j) = ""
                                                End If
                                            End If
                                        Else
                                            ' Columns between the caption range and the first
                                            ' value column, such as the ungrouped last fixed
                                            ' column, just take the tree subtotal style.
                                            .SetCellStyle(i, j, NewTreeSubtotalsStyle)
                                        End If
                                    Next

                                End If
                            Next i


                        Catch ex As Exception
                            ' A failure anywhere in the labelling loop stops it and shows a
                            ' message box. The method then goes on to expand and size the tree.
                            MessageBox.Show("CubePlayer SubTotals Partial, Simple - new", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try


                    Case DisplayModeEnum.ShowColumnMeasuresAsDataColumns

                        ' MyRow2 is the row whose UserData later gives each value column's
                        ' measure: the first non-fixed row, or the last row when subtotals go
                        ' above data. It is set again after the Subtotal calls, once the row count
                        ' has grown.
                        MyRow2 = mvarFixedRowCount
                        ' Same placement logic as in the measure-row modes, with the local flag
                        ' True for subtotals below data.
                        If bIsSubtotalAtTableTop Then
                            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData
                            MyRow2 = .Rows.Count - 1
                        Else
                            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
                            RowIncrement = -1
                            IsSubtotalAtTableTop = True
                        End If

                        .Cols(0).Style = TableColumnHeaderStyle

                        ' The header-range test here uses the grid's Cols.Fixed, which is 1 in
                        ' this mode, rather than MyFixedColumnCount.
                        If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                            MySubtotalsCellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
                            If Not MySubtotalsCellRange.StyleNew.Equals(MySubtotalsStyle) Then
                                MySubtotalsCellRange.Style = TableColumnHeaderStyle
                            End If
                        End If

                        mvarSubTotalText = ""
                        MyAggregateText = "Sum"
                        MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                        MyLastLevel = -1
                        ' The same search for the grouping column by text as above, keeping the
                        ' column text in mvarSubTotalText.
                        If Not String.IsNullOrEmpty(sSubtotalsGroupingColumn) Then
                            For i = 0 To .Cols.Count - 1
                                mvarSubTotalText = GetFastMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
                                If mvarSubTotalText = sSubtotalsGroupingColumn Then
                                    SubtotalsGroupingColumn = i
                                    MyLastLevel = i
                                    Exit For
                                End If
                            Next
                        End If
                        If MyLastLevel = -1 Then
                            DoIHaveSubtotalsGrouping = False
                        End If


                        mvarSubTotalText = ""
                        If DoIHaveSubtotalsGrouping AndAlso SubtotalsGroupingColumn > 0 Then

                            If DoIHaveSubtotalsColumnsType Then

                                ' Totals start at the first column after the fixed header columns,
                                ' with no column skipped. The key into SubTotalsColTypes comes
                                ' from GetFullMembersSubTotals, not the fast variant used for the
                                ' grouping lookup.
                                For i = mvarFixedColumnCount To .Cols.Count - 1
                                    mvarSubTotalText = GetFullMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
                                    MyAggregateText = "Sum"
                                    MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                    If SubTotalsColTypes.Contains(mvarSubTotalText) Then
                                        arr = Split(SubTotalsColTypes.Item(mvarSubTotalText), "|€|€|")
                                        If arr.Length = 2 Then
                                            MyAggregateText = arr(1)
                                            If MyAggregateText = "Sum" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                            ElseIf MyAggregateText = "Count" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Count
                                            ElseIf MyAggregateText = "Avg" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Average
                                            End If

                                        End If
                                    End If

                                    .Subtotal(MyAggregateFunc, 0, 0, i)
                                    ' No tree column was inserted, so the levels follow the
                                    ' result's own fixed column count. With 2 header columns,
                                    ' level 0 groups on column 0 and level 1 on the grouping
                                    ' column.
                                    For j = 1 To MyFixedColumnCount - 1
                                        If j = MyFixedColumnCount - 1 Then
                                            .Subtotal(MyAggregateFunc, j, SubtotalsGroupingColumn, SubtotalsGroupingColumn, i)
                                        Else
                                            .Subtotal(MyAggregateFunc, j, j, i)
                                        End If
                                    Next

                                Next
                            Else
                                For i = mvarFixedColumnCount To .Cols.Count - 1

                                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, i)
                                    For j = 1 To MyFixedColumnCount - 1
                                        If j = MyFixedColumnCount - 1 Then
                                            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, SubtotalsGroupingColumn, SubtotalsGroupingColumn, i)
                                        Else
                                            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, j, i)
                                        End If
                                    Next

                                Next
                            End If

                        Else

                            If DoIHaveSubtotalsColumnsType Then

                                For i = mvarFixedColumnCount To .Cols.Count - 1
                                    mvarSubTotalText = GetFullMembersSubTotals(MySourceGridControl, mvarFixedRowCount, i, Nothing)
                                    MyAggregateText = "Sum"
                                    MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                    If SubTotalsColTypes.Contains(mvarSubTotalText) Then
                                        ' Same two-part split and aggregate choice as above, kept
                                        ' in arrm.
                                        arrm = Split(SubTotalsColTypes.Item(mvarSubTotalText), "|€|€|")
                                        If arrm.Length = 2 Then
                                            MyAggregateText = arrm(1)
                                            If MyAggregateText = "Sum" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Sum
                                            ElseIf MyAggregateText = "Count" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Count
                                            ElseIf MyAggregateText = "Avg" Then
                                                MyAggregateFunc = C1.Win.C1FlexGrid.AggregateEnum.Average
                                            End If

                                        End If
                                    End If

                                    .Subtotal(MyAggregateFunc, 0, 0, i)
                                    ' Without grouping, levels 0 to MyFixedColumnCount - 2 group
                                    ' on their own columns, the same rule as in the measure-row
                                    ' modes.
                                    For j = 1 To MyFixedColumnCount - 2
                                        .Subtotal(MyAggregateFunc, j, j, i)
                                    Next

                                Next
                            Else
                                For i = mvarFixedColumnCount To .Cols.Count - 1

                                    mvarCaption = "Total {0}"


                                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, i)
                                    For j = 1 To MyFixedColumnCount - 2
                                        .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, j, j, i)
                                    Next

                                Next
                            End If

                        End If

                        Try

                            ' Rows.Count is read again because the Subtotal calls have added rows.
                            ' With subtotals above data the last row is a data row holding a cell
                            ' with its measure, and with subtotals below data the first non-fixed
                            ' row is one.
                            If bIsSubtotalAtTableTop Then MyRow2 = .Rows.Count - 1

                            MyGroupingColumn = MyFixedColumnCount - 1
                            MyColToUse = 0
                            If DoIHaveSubtotalsGrouping AndAlso SubtotalsGroupingColumn >= FixedColumnCount Then
                                MyColToUse = 1
                            End If

                            For i = mvarFixedRowCount To .Rows.Count - 1
                                If .Rows(i).IsNode Then

                                    For j = 1 To .Cols.Count - 1
                                        ' The caption range and the caption lookup work as in the
                                        ' measure-row modes, including the widening for a grouping
                                        ' column.
                                        If j <= mvarFixedColumnCount - 1 + MyColToUse Then
                                            MySubTotalsText = ""
                                            MyRow3 = 0
                                            MyRowLevel = 0
                                            If .Rows(i).Node.LastChild Is Nothing Then
                                                Try
                                                    MyRow3 = .Rows(i).Node.Row.Index
                                                    MyRowLevel = .Rows(i).Node.Level
                                                    If DoIHaveSubtotalsGrouping AndAlso MyGroupingColumn = .Rows(i).Node.Level Then
                                                        MyRowLevel = SubtotalsGroupingColumn

                                                    End If
                                                    If IsSubtotalAtTableTop Then
                                                        MySubTotalsText = .GetData(MyRow3 - 1, MyRowLevel).ToString
                                                    Else
                                                        MySubTotalsText = .GetData(MyRow3 + 1, MyRowLevel).ToString
                                                    End If


                                                Catch ex As Exception

                                                End Try

                                            Else
                                                Try
                                                    MySubTotalsText = ""
                                                    ' As in the measure-row modes, the caption row is
                                                    ' found from the last child for subtotals below data
                                                    ' and from the first child otherwise.
                                                    If IsSubtotalAtTableTop Then
                                                        MyRow3 = .Rows(i).Node.LastChild.Row.Index
                                                        If .Rows(i).Node.Level <> 0 Then
                                                            MySubTotalsText = .GetData(MyRow3 - (MyGroupingColumn - 1 - .Rows(i).Node.Level), .Rows(i).Node.Level).ToString()
                                                        End If
                                                    Else
                                                        ' In this mode, with totals above the data, the
                                                        ' forward offset is counted from the first
                                                        ' child.
                                                        MyRow3 = .Rows(i).Node.FirstChild.Row.Index
                                                        If .Rows(i).Node.Level <> 0 Then
                                                            MySubTotalsText = .GetData(MyRow3 + (MyGroupingColumn - 1 - .Rows(i).Node.Level), .Rows(i).Node.Level).ToString()
                                                        End If
                                                    End If


                                                Catch ex As Exception

                                                End Try

                                            End If


                                            ' Unlike the measure-row modes, cells left of the
                                            ' node's level keep whatever style they had.
                                            If j = .Rows(i).Node.Level Then
                                                .SetData(i, .Rows(i).Node.Level, "Total " & MySubTotalsText)
                                                .SetCellStyle(i, j, NewTreeSubtotalsStyle)
                                            ElseIf j > .Rows(i).Node.Level Then
                                                .SetCellStyle(i, j, NewTreeSubtotalsStyle)
                                            End If
                                        Else
                                            ' Value columns start right after the result's fixed
                                            ' header columns. The measure comes from the
                                            ' QueryTableCell stored as UserData in row MyRow2 of
                                            ' the same column, and a missing cell or measure
                                            ' leaves the cell unstyled.
                                            If j > mvarFixedColumnCount - 1 AndAlso j <= MySourceGridControl.Cols.Count Then
                                                Try
                                                    MyTotalColoumn = MySourceGridControl.GetUserData(MyRow2, j)
                                                    MyQueryMeasure = Nothing
                                                    If Not MyTotalColoumn Is Nothing AndAlso Not MyTotalColoumn.QueryMeasure Is Nothing Then MyQueryMeasure = MyTotalColoumn.QueryMeasure

                                                    If Not MyQueryMeasure Is Nothing Then
                                                        ' Numeric measures are styled on the target grid
                                                        ' through SetOnlyCellStyle. Non-numeric ones get the
                                                        ' subtotal variant and an empty target cell, and
                                                        ' errors for one cell are swallowed so the loop
                                                        ' moves to the next column.
                                                        If MyQueryMeasure.IsNumeric Then
                                                            SetOnlyCellStyle(MyTargetGridControl, MyQueryMeasure, i, j, NewTreeSubtotalsStyle1, "This_My_Style_SubTotal_")
                                                        Else
                                                            SetOnlyCellStyleSubTotals(MyTargetGridControl, MyQueryMeasure, i, j, NewTreeSubtotalsStyle1, "This_My_Style_SubTotal_")
                                                            MyTargetGridControl(i, j) = ""
                                                        End If
                                                    End If

                                                Catch ex As Exception

                                                End Try


                                            Else
                                                .SetCellStyle(i, j, NewTreeSubtotalsStyle)
                                            End If

                                        End If
                                    Next

                                End If
                            Next i


                        Catch ex As Exception
                            ' A failure in the data-columns labelling loop is reported the same
                            ' way, and the tree is still expanded and sized afterwards.
                            MessageBox.Show("CubePlayer SubTotals Full - new", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                End Select

                ' The tree is expanded only after the captions are written. Each column is then
                ' auto-sized so the new "Total ..." captions fit.
                GridExpandTreeSubtotals(MySourceGridControl)

                For i = 0 To .Cols.Count - 1
                    .AutoSizeCol(i)
                Next

                ' The full outline is drawn, and in both layouts Tree.Show(1) opens the tree to
                ' level 1.
                .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
                Select Case Me.DisplayMode

                    Case DisplayModeEnum.ShowHierarchicalMeasureRows, DisplayModeEnum.ShowAllMeasureRows
                        .Tree.Show(1)

                    Case DisplayModeEnum.ShowColumnMeasuresAsDataColumns
                        .Tree.Show(1)
                        ' In the data-columns layout the tree column 0 is also made visible.
                        MySourceGridControl.Cols(0).Visible = True

                End Select


                ' The top-left cell takes the row header style last, over the column-0 header
                ' styling applied earlier.
                .SetCellStyle(0, 0, TableRowHeaderStyle)
                .Redraw = True
            End With

            ' Filters on the source grid are switched off last, matching the call on the target
            ' grid at the start.
            SetFiltersOnGridOff(MySourceGridControl)

        End Sub


#End Region

    End Class

End Namespace
