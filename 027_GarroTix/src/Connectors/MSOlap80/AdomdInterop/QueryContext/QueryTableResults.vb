' Ranks query cells and grid rows, chooses the table display mode and auto-sizes the C1FlexGrid.
' The rank routines read the cell array mvarDataArray, whose indices are used directly as grid row
' and column positions. They sort copies of the cells from highest value to lowest, number them
' from 1, copy the ranks back onto the original cells and write the ranks into the grid with a
' "#,###" style. SetTableViewQTR stores a mode in mvarResultsMode.
' SetTableResultsMode_TableExtended reads that stored mode, fills the grid through
' ShowQueryResultsData, lays the mode's extra view over it and finally calls AutoSizeRandC, whose
' limits come from the two threshold properties.
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.WinForms
Imports GarroTix.CP3.Expressions
Imports GarroTix.Orion
Imports C1.C1Preview

Imports GarroTix.Common.Tooltips

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        ''' <summary>
        ''' Ranks every cell in one original query row by value, highest first, and shows the ranks
        ''' in the grid. Non-numeric cells count as 0, so a row holding 40, 75 and a text cell gets
        ''' ranks 2, 1 and 3.
        ''' </summary>
        Private Sub CalculateRowRank(ByRef MyGridControl As C1FlexGrid, ByVal MyCheckRow As Integer, Optional ByVal MyCalculate As Boolean = True)
            Dim MyRes As QueryTableCell
            Dim MyRankCells() As QueryTableCell = Nothing

            Dim r As Integer

            Dim rank As Integer
            Dim i As Integer
            Dim j As Integer
            Dim j1 As Integer
            Dim j2 As Integer

            If mvarDataArray Is Nothing Then
                Exit Sub
            End If

            For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                    ' mvarDataArray is indexed in grid coordinates: the same i and j later address
                    ' MyGridControl.Item, so the array's bounds must lie within the grid.
                    MyRes = mvarDataArray.GetValue(i, j)

                    '   Test If it is top sorted row we are working now
                    ' One row may be sorted and the other one not at the same time.
                    If Not MyRes Is Nothing AndAlso MyRes.CellRowOriginal = MyCheckRow Then
                        If MyRankCells Is Nothing Then
                            ReDim MyRankCells(0)
                        Else
                            ReDim Preserve MyRankCells(MyRankCells.GetUpperBound(0) + 1)
                        End If
                        ' Ranking works on clones, so the value can be forced to 0 for non-numeric
                        ' cells without touching the displayed cell; each clone keeps
                        ' CellColumnOriginal so its rank can be matched back later.
                        MyRankCells(MyRankCells.GetUpperBound(0)) = MyRes.Clone(False)
                        MyRankCells(MyRankCells.GetUpperBound(0)).ValueOriginal = 0
                        If MyRes.IsNumericCell Then
                            MyRankCells(MyRankCells.GetUpperBound(0)).ValueOriginal = MyRes.ValueOriginal
                        End If
                    End If
                Next
            Next

            ' When no cell belongs to MyCheckRow the method exits with the grid untouched.
            If MyRankCells Is Nothing Then
                Exit Sub
            End If
            If MyRankCells.Length > 1 Then
                ' Calculate rank for all rows
                ' Sort by value
                For j1 = MyRankCells.GetLowerBound(0) To (MyRankCells.GetUpperBound(0) - 1)
                    For j2 = j1 + 1 To MyRankCells.GetUpperBound(0)
                        ' Swapping whenever the earlier value is smaller leaves the array in
                        ' descending order, with the largest value at index 0. Equal values are
                        ' not swapped, so ties still receive different, consecutive ranks.
                        If CDbl(MyRankCells(j1).ValueOriginal) < CDbl(MyRankCells(j2).ValueOriginal) Then
                            MyRes = MyRankCells(j1)
                            MyRankCells(j1) = MyRankCells(j2)
                            MyRankCells(j2) = MyRes
                        End If
                    Next
                Next
            End If

            r = FixedColumnCount
            rank = 1

            ' Ranks are positional: the first sorted clone gets 1 and each later one gets the next
            ' number, so n cells get ranks 1 to n.
            For j1 = MyRankCells.GetLowerBound(0) To MyRankCells.GetUpperBound(0)
                MyRankCells(j1).CellRank = rank

                r = r + 1
                rank = rank + 1
            Next


            ' Now make rank in real array
            For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                    MyRes = mvarDataArray.GetValue(i, j)
                    If Not MyRes Is Nothing AndAlso MyRes.CellRowOriginal = MyCheckRow Then
                        ' find rank 
                        For j2 = MyRankCells.GetLowerBound(0) To MyRankCells.GetUpperBound(0)
                            ' The first clone with the same original column supplies the rank for
                            ' this cell.
                            If MyRes.CellColumnOriginal = MyRankCells(j2).CellColumnOriginal Then
                                MyRes.CellRank = MyRankCells(j2).CellRank
                                Exit For
                            End If
                        Next j2
                    End If
                Next j
            Next i

            ' set cell rank
            With MyGridControl
                ' The write-back covers the whole array, not only MyCheckRow, so cells ranked by
                ' earlier calls keep showing their rank. Cells whose CellRank is 0 are left as
                ' they are, and empty slots are cleared to "".
                If Not mvarDataArray Is Nothing Then
                    For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                        For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                            MyRes = mvarDataArray.GetValue(i, j)

                            If Not MyRes Is Nothing Then
                                If MyRes.CellRank <> 0 Then
                                    ' Numeric measures show the rank number. Other measures keep
                                    ' their original value but still get the rank style.
                                    If MyRes.QueryMeasure.IsNumeric Then
                                        .Item(i, j) = MyRes.CellRank
                                    Else
                                        If Not MyRes.ValueOriginal Is Nothing Then
                                            .Item(i, j) = MyRes.ValueOriginal
                                        End If
                                    End If

                                    Dim c1Style As CellStyle = .GetCellStyle(i, j)
                                    Dim c1Style_Sub As CellStyle = Nothing
                                    ' One rank style per measure is created on first use, copied
                                    ' from the cell's current style, and reused afterwards. The
                                    ' "#,###" format shows rank 1 as "1" and rank 1234 as "1,234".
                                    If Not .Styles("This_data_Bit_Rank_Botom_" & MyRes.QueryMeasure.MeasureName) Is Nothing Then
                                        c1Style_Sub = .Styles("This_data_Bit_Rank_Botom_" & MyRes.QueryMeasure.MeasureName)
                                    Else
                                        c1Style_Sub = .Styles.Add("This_data_Bit_Rank_Botom_" & MyRes.QueryMeasure.MeasureName, c1Style)
                                    End If
                                    c1Style_Sub.Format = "#,###"
                                    .SetCellStyle(i, j, c1Style_Sub)

                                End If
                            Else
                                .Item(i, j) = ""
                            End If
                        Next j
                    Next i
                End If
            End With

        End Sub
        ''' <summary>
        ''' Ranks the grid's data rows by the value in MyColumn and overwrites that column with the
        ''' ranks. Unlike the other rank routines, it reads grid cells rather than mvarDataArray.
        ''' Any exception is swallowed, which can leave the column unchanged or only partly written.
        ''' </summary>
        Private Sub CalculateExtraColumnRank(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer, Optional ByVal MyCalculate As Boolean = True)
            Dim MyRes As RankSetter
            Dim MyRankSetters() As RankSetter = Nothing

            Dim rank As Integer

            Dim r As Integer

            Dim i As Integer
            Dim j As Integer

            Try

                With MyGridControl
                    '   Test If it is top sorted row we are working now
                    For r = mvarFixedRowCount To .Rows.Count - 1
                        If MyRankSetters Is Nothing Then
                            ReDim MyRankSetters(0)
                        Else
                            ReDim Preserve MyRankSetters(MyRankSetters.GetUpperBound(0) + 1)
                        End If
                        MyRankSetters(MyRankSetters.GetUpperBound(0)) = New RankSetter()
                        MyRankSetters(MyRankSetters.GetUpperBound(0)).Index = r
                        MyRankSetters(MyRankSetters.GetUpperBound(0)).Rank = 0
                        If CommonRoutines.IsNumericVariant(.Item(r, MyColumn)) Then
                            MyRankSetters(MyRankSetters.GetUpperBound(0)).Value = CDbl(.Item(r, MyColumn))
                        Else
                            MyRankSetters(MyRankSetters.GetUpperBound(0)).Value = 0
                        End If
                    Next

                    ' This exit is reached only when the grid has no rows below the fixed rows.
                    If MyRankSetters Is Nothing Then
                        Exit Sub
                    End If
                    If MyRankSetters.Length > 1 Then
                        ' Calculate rank for all rows
                        ' Sort by value
                        For i = MyRankSetters.GetLowerBound(0) To (MyRankSetters.GetUpperBound(0) - 1)
                            For j = i + 1 To MyRankSetters.GetUpperBound(0)
                                ' This uses the same descending exchange sort as the cell rank
                                ' routines, so ties get consecutive ranks.
                                If MyRankSetters(i).Value < MyRankSetters(j).Value Then
                                    ' Change order
                                    MyRes = MyRankSetters(i)
                                    MyRankSetters(i) = MyRankSetters(j)
                                    MyRankSetters(j) = MyRes
                                End If
                            Next
                        Next
                    End If

                    rank = 1
                    For i = MyRankSetters.GetLowerBound(0) To MyRankSetters.GetUpperBound(0)
                        MyRankSetters(i).Rank = rank
                        rank = rank + 1
                    Next

                    ' Each grid row looks up its own setter by Index, and the rank replaces the
                    ' value in MyColumn.
                    For i = mvarFixedRowCount To .Rows.Count - 1
                        For j = MyRankSetters.GetLowerBound(0) To MyRankSetters.GetUpperBound(0)
                            If MyRankSetters(j).Index = i Then
                                .Item(i, MyColumn) = MyRankSetters(j).Rank
                                Exit For
                            End If
                        Next
                    Next

                End With
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Ranks the cells of one original query column down the visible rows, highest value first,
        ''' and writes the ranks into the grid. Hidden grid rows are skipped both when collecting
        ''' and when writing, so filtered-out rows neither take a rank nor shift the ranks of the
        ''' other rows.
        ''' </summary>
        Private Sub CalculateColumnRank(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer, Optional ByVal MyCalculate As Boolean = True)
            Dim MyRes As QueryTableCell
            Dim MyRankCells() As QueryTableCell = Nothing

            Dim r As Integer
            Dim c2 As Integer

            Dim rank As Integer
            Dim i As Integer
            Dim j As Integer
            Dim j1 As Integer
            Dim j2 As Integer
            Dim sName As String = ""

            If mvarDataArray Is Nothing Then
                Exit Sub
            End If

            For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                ' MyGridControl.Rows(i) is read for each array row, so the grid needs at least as
                ' many rows as the array's first dimension.
                If Not MyGridControl.Rows(i).Visible Then
                    Continue For
                End If
                For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                    MyRes = mvarDataArray.GetValue(i, j)


                    '   Test If it is top sorted row we are working now
                    If Not MyRes Is Nothing AndAlso MyRes.CellColumnOriginal = MyColumn Then
                        If MyRankCells Is Nothing Then
                            ReDim MyRankCells(0)
                        Else
                            ReDim Preserve MyRankCells(MyRankCells.GetUpperBound(0) + 1)
                        End If
                        ' Each clone keeps CellRowOriginal, which is how its rank finds its way
                        ' back to the original cell below.
                        MyRankCells(MyRankCells.GetUpperBound(0)) = MyRes.Clone(False)
                        MyRankCells(MyRankCells.GetUpperBound(0)).ValueOriginal = 0
                        If MyRes.IsNumericCell Then
                            MyRankCells(MyRankCells.GetUpperBound(0)).ValueOriginal = MyRes.ValueOriginal
                        End If

                    End If
                Next
            Next

            If MyRankCells Is Nothing Then
                Exit Sub
            End If
            If MyRankCells.Length > 1 Then
                ' Calculate rank for all rows
                ' Sort by value
                For j1 = MyRankCells.GetLowerBound(0) To (MyRankCells.GetUpperBound(0) - 1)
                    For j2 = j1 + 1 To MyRankCells.GetUpperBound(0)
                        If CDbl(MyRankCells(j1).ValueOriginal) < CDbl(MyRankCells(j2).ValueOriginal) Then
                            MyRes = MyRankCells(j1)
                            MyRankCells(j1) = MyRankCells(j2)
                            MyRankCells(j2) = MyRes
                        End If
                    Next
                Next
            End If

            r = FixedRowCount
            rank = 1


            ' Example: visible values 300, 120 and 300 sort to 300, 300, 120 and get ranks 1, 2
            ' and 3; here the first 300 gets rank 1.
            For j1 = MyRankCells.GetLowerBound(0) To MyRankCells.GetUpperBound(0)
                MyRankCells(j1).CellRank = rank

                r = r + 1
                rank = rank + 1
            Next

            ' Now make rank in real array
            For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                If Not MyGridControl.Rows(i).Visible Then
                    Continue For
                End If
                For j = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                    MyRes = mvarDataArray.GetValue(i, j)
                    If Not MyRes Is Nothing AndAlso MyRes.CellColumnOriginal = MyColumn Then
                        ' find rank 
                        For j2 = MyRankCells.GetLowerBound(0) To MyRankCells.GetUpperBound(0)
                            ' The match is by original row, and the first clone with that row
                            ' supplies the rank.
                            If MyRes.CellRowOriginal = MyRankCells(j2).CellRowOriginal Then
                                MyRes.CellRank = MyRankCells(j2).CellRank
                                Exit For
                            End If
                        Next j2
                    End If
                Next j
            Next i


            ' set cell rank
            With MyGridControl
                ' As in the row version, every cell with a nonzero CellRank in a visible row is
                ' rewritten, and empty slots are cleared to "".
                If Not mvarDataArray Is Nothing Then
                    For r = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                        If Not MyGridControl.Rows(r).Visible Then
                            Continue For
                        End If
                        For c2 = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                            MyRes = mvarDataArray.GetValue(r, c2)

                            If Not MyRes Is Nothing Then
                                If MyRes.CellRank <> 0 Then

                                    If MyRes.QueryMeasure.IsNumeric Then
                                        '   Make value
                                        .Item(r, c2) = MyRes.CellRank
                                    Else
                                        If Not MyRes.ValueOriginal Is Nothing Then
                                            .Item(r, c2) = MyRes.ValueOriginal
                                        End If
                                    End If

                                    Dim c1Style As CellStyle = .GetCellStyle(r, c2)
                                    Dim c1Style_Sub As CellStyle = Nothing
                                    ' The rank style name includes the cell's current style name,
                                    ' so cells that start from different styles get separate rank
                                    ' styles, each copied from its base style and formatted
                                    ' "#,###".
                                    sName = ""
                                    If Not c1Style Is Nothing Then
                                        sName = c1Style.Name
                                    End If
                                    If Not .Styles("This_data_Bit_Rank_" & MyRes.QueryMeasure.MeasureName & sName) Is Nothing Then
                                        c1Style_Sub = .Styles("This_data_Bit_Rank_" & MyRes.QueryMeasure.MeasureName & sName)
                                    Else
                                        c1Style_Sub = .Styles.Add("This_data_Bit_Rank_" & MyRes.QueryMeasure.MeasureName & sName, c1Style)
                                    End If
                                    c1Style_Sub.Format = "#,###"
                                    .SetCellStyle(r, c2, c1Style_Sub)
                                End If
                            Else
                                .Item(r, c2) = ""
                            End If
                        Next c2
                    Next r
                End If

            End With

        End Sub
        ''' <summary>
        ''' Fills the grid for the mode stored in mvarResultsMode. Every mode first loads the query
        ''' data through ShowQueryResultsData and then lays its own calculation over it. The percent
        ''' modes pass False as the second argument where the other modes pass True, and only the
        ''' plain and subtotal modes pass False as the last argument.
        ''' </summary>
        Public Sub SetTableResultsMode_TableExtended(ByRef MyGridControl As C1FlexGrid, ByVal MyResultsMode As GridResultsModeEnum, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing, Optional ByRef MyImageList32Olap As System.Windows.Forms.ImageList = Nothing)
            Select Case mvarResultsMode
                ' The plain result: a new result's mode (ModeFlat, as its query's display reads) and Show As > Normal's.
                ' Each view also takes the name the Show As commands set it by (SetTableResultsMode's).
                Case GridResultsModeEnum.GridModeGrid, GridResultsModeEnum.ModeFlat, GridResultsModeEnum.QueryResults
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, False)
                Case GridResultsModeEnum.GridModeNormalPlusSubTotals, GridResultsModeEnum.NormalPlusSubTotals
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, False)

                    ' Both branches draw the subtotals the same way; the flag only records that
                    ' the subtotal view has been shown.
                    If IsNormalPlusSubTotalView Then
                        ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                    Else
                        ShowQueryResultsSubTotals_test(MyGridControl, MyGridControl, 0, 0)
                        IsNormalPlusSubTotalView = True
                    End If
                Case GridResultsModeEnum.GridModeSummaryRight, GridResultsModeEnum.SummaryInRows
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowSummaryRightData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModeSummaryBottom, GridResultsModeEnum.SummaryInColumns
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowSummaryBottomData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModeSummaryBoth, GridResultsModeEnum.SummaryInRowsAndColumns
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowSummaryBothData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModePercentInSet, GridResultsModeEnum.PercentageInSet
                    ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap, True)
                    ShowPercentInSetData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModePercentInSeries, GridResultsModeEnum.PercentInSeries
                    ShowQueryResultsData(MyGridControl, False, MyImageList16Olap, MyImageList32Olap, True)
                    ShowPercentInSeriesData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModeMaxMin, GridResultsModeEnum.Max_Min
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowMaxMinData(MyGridControl)
                Case GridResultsModeEnum.GridModeDifference, GridResultsModeEnum.Difference
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowDifferenceData(MyGridControl)
                Case GridResultsModeEnum.GridModeAverage, GridResultsModeEnum.Average
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowAverageData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModeRank, GridResultsModeEnum.Rank
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowRankData(MyGridControl, Nothing)
                Case GridResultsModeEnum.GridModeDissipation, GridResultsModeEnum.Dissipation
                    ShowQueryResultsData(MyGridControl, True, MyImageList16Olap, MyImageList32Olap, True)
                    ShowDissipationInSet(MyGridControl, Nothing)
            End Select

            ' Sizing runs after every mode. If no case matched the stored mode, the grid is only
            ' resized.
            AutoSizeRandC(MyGridControl)
        End Sub

        ''' <summary>
        ''' Auto-sizes columns and rows unless sizing is forced off or the grid is too large.
        ''' Columns are sized only with fewer columns than AutoSizeColTreshold and fewer than 10000
        ''' rows. Rows are sized only with fewer rows than AutoSizeRowTreshold and when
        ''' DoWeHaveRowheight is false. With a column threshold of 50, a grid of exactly 50 columns
        ''' is not sized.
        ''' </summary>
        Public Sub AutoSizeRandC(ByRef MyGridControl As C1FlexGrid)
            ' Redraw is switched off here, and this method does not switch it back on.
            MyGridControl.Redraw = False
            Const RowCountTreshold As Integer = 10000
            If Not bAutosizeColForceSkip Then
                If MyGridControl.Cols.Count < AutoSizeColTreshold Then
                    If MyGridControl.Rows.Count < RowCountTreshold Then
                        MyGridControl.AutoSizeCols()
                    End If
                End If
            End If

            If Not bAutosizeRowForceSkip Then
                If MyGridControl.Rows.Count < AutoSizeRowTreshold Then
                    If Not DoWeHaveRowheight Then
                        MyGridControl.AutoSizeRows()
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' When a hierarchy on an axis has an entry in HierarchyStyleCollection, auto-sizes the
        ''' rows tied to that axis: the fixed rows for column hierarchies and the data rows for row
        ''' hierarchies. Each axis is sized at most once, however many of its hierarchies match.
        ''' </summary>
        Private Sub AutoSizeRowAndCol_HierarchyStyles(ByRef MyGridControl As C1FlexGrid)
            MyGridControl.Redraw = False
            If HierarchyStyleCollection.Count = 0 Then
                Exit Sub
            End If

            Dim i As Integer
            Dim r As Integer

            Dim oTempObjectHier As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

            If Not bAutosizeColForceSkip Then
                For Each oTempObjectHier In CPColumnQueryHierarchies
                    If HierarchyStyleCollection.ContainsKey(oTempObjectHier.UniqueName) Then
                        ' Fixed rows 0 to FixedRowCount - 1 are sized, and this step is governed
                        ' by the column-skip flag.
                        For i = 0 To (FixedRowCount - 1)
                            MyGridControl.AutoSizeRow(i)
                        Next
                        Exit For
                    End If
                Next
            End If


            If Not bAutosizeRowForceSkip Then
                If Not DoWeHaveRowheight Then
                    For Each oTempObjectHier In CPRowQueryHierarchies
                        If HierarchyStyleCollection.ContainsKey(oTempObjectHier.UniqueName) Then
                            ' Data rows follow the fixed rows: with FixedRowCount 2, SumRowCount 1
                            ' and RowCount 10, this sizes rows 2 to 12.
                            For r = FixedRowCount To (FixedRowCount + SumRowCount + RowCount - 1)
                                MyGridControl.AutoSizeRow(r)
                            Next
                            Exit For
                        End If
                    Next
                End If
            End If


        End Sub


        ''' <summary>
        ''' Sets the stored mode from a view name, matching only the enum names
        ''' GridModeNormalPlusSubTotals and GridModeGrid; any other string leaves mvarResultsMode
        ''' unchanged. The grid is not redrawn here, so the new mode applies on the next
        ''' SetTableResultsMode_TableExtended call.
        ''' </summary>
        Public Sub SetTableViewQTR(ByVal TableView As String)
            Dim MyView As String = ""
            If TableView = GridResultsModeEnum.GridModeNormalPlusSubTotals.ToString Then
                mvarResultsMode = GridResultsModeEnum.GridModeNormalPlusSubTotals
            ElseIf TableView = GridResultsModeEnum.GridModeGrid.ToString Then
                mvarResultsMode = GridResultsModeEnum.GridModeGrid
            End If
        End Sub

        ''' <summary>
        ''' AutoSizeRandC auto-sizes columns only when the column count is below this value.
        ''' </summary>
        Public Property AutoSizeColTreshold() As Integer
            Get
                Return iAutoSizeColTreshold
            End Get
            Set(ByVal Value As Integer)
                iAutoSizeColTreshold = Value
            End Set
        End Property
        ''' <summary>
        ''' AutoSizeRandC auto-sizes rows only when the row count is below this value.
        ''' </summary>
        Public Property AutoSizeRowTreshold() As Integer
            Get
                Return iAutoSizeRowTreshold
            End Get
            Set(ByVal Value As Integer)
                iAutoSizeRowTreshold = Value
            End Set
        End Property

    End Class
End Namespace
