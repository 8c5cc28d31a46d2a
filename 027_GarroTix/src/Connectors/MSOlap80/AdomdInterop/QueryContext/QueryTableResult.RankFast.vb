' Turns an OLAP fast-view grid into a rank view: each data cell is replaced by its rank among its
' neighbours, and one extra total column or row is added per measure, which is ranked in turn.
' ShowRankDataFast sizes the grid from the axis counts and picks a branch from
' MeasuresAxisPosition. Position 0 ranks each data column down its visible rows and appends
' per-measure row totals on the right. Position 1 ranks each data row across its columns and
' appends per-measure column totals at the bottom. Totals are summed from the ADOMD Cell objects
' kept as cell user data, so they use the source values even after the displayed text has become a
' rank.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.GarroTixGlobals
Imports GarroTix.Connectors.MSOlap80.GarroTixGlobals.DirectionConstants
Imports GarroTix.Connectors.MSOlap80.GarroTixGlobals.SortOrderConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.GarroTixUtility.ProgressBarManagement
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports GarroTix.CommonDefinitions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "MeasureInCols"

        ''' <summary>
        ''' Works in four passes per branch: rank the data cells, sum per-measure totals into the
        ''' extra cells, rank those totals, then apply filter formatting. Every ranking pass uses
        ''' the same steps: collect RankSetter entries, sort them with RankComparer, hand out ranks
        ''' from the end of the sorted list, and write the rank or a blank back into the grid.
        ''' Repainting is suspended for the whole run and turned back on at the end.
        ''' </summary>
        Private Sub ShowRankDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)
            If mvarColumnAxis Is Nothing Then
                Exit Sub
            End If
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            If mvarColumnAxis Is Nothing Then
                Exit Sub
            End If

            ' Both sum counts were reset to zero just above, so an axis position other than 0 or 1
            ' adds no extra rows or columns; the grid is only resized and redrawn.
            Select Case Me.MeasuresAxisPosition
                Case 0
                    mvarSumRowCount = 0
                    mvarSumColumnCount = Me.QueryMeasures.Count
                Case 1
                    mvarSumRowCount = Me.QueryMeasures.Count
                    mvarSumColumnCount = 0
            End Select

            With MyGridControl
                ' With measures in columns the extra total columns sit right after the data
                ' columns. For example, 4 data columns, 1 fixed column and 2 measures give 7
                ' columns, and the totals go to indexes 5 and 6 (mvarColumnCount +
                ' mvarFixedColumnCount + measure index).
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
            End With
            ' These styles are built once by helper calls and shared by every cell they are later
            ' applied to. The bottom style is also used as the base for the bottom rank styles in
            ' the measures-in-rows branch.
            Dim MyCellStyleBottomRank As C1.Win.C1FlexGrid.CellStyle = StyleBottom(MyGridControl, "QueryRankBottomStyle")
            Dim MyCellStyleRightRank As C1.Win.C1FlexGrid.CellStyle = StyleRight(MyGridControl, "QueryRankRightStyle")
            Dim MyCellStyleRightBottomRank As C1.Win.C1FlexGrid.CellStyle = StyleRightBottom(MyGridControl, "QueryRankRightBottomStyle")
            Dim MyCellStyleFixedExtraColRank As C1.Win.C1FlexGrid.CellStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
            Dim MyCellStyleFixedExtraRankRank As C1.Win.C1FlexGrid.CellStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")
            Dim MyColPos As Integer
            Dim MyRowPos As Integer
            Dim MyPos As Integer
            Dim MyHasValues As Boolean
            Dim MyFirstCol As Integer
            Dim MyFirstRow As Integer
            Dim MyQueryMeasure As QueryMeasure = Nothing
            Dim MyValue As Double
            Dim MyCell As Microsoft.AnalysisServices.AdomdClient.Cell
            Select Case Me.MeasuresAxisPosition
                Case 0
                    'Rank for measures in columns 
                    Try
                        With MyGridControl
                            Try
                                .Redraw = False
                                AllowMerge(MyGridControl)
                                MeasuresInCOLSsetFixedRows(MyGridControl, MyCellStyleFixedExtraColRank)
                                ' The upper bound leaves out the extra total columns, so only data
                                ' columns are ranked here. Each data column gets its own
                                ' RankSetters list, so ranks restart at 1 in every column.
                                For MyColPos = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                    Dim MyRanksList As RankSetters
                                    Dim MyRankSetter As RankSetter
                                    Dim MyRank As Integer
                                    Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle
                                    MyRanksList = New RankSetters
                                    MyHasValues = False
                                    Dim MyColumnMeasure As QueryMeasure = Nothing
                                    For MyRowPos = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                        ' Hidden rows get no entry, so they neither take a rank
                                        ' nor push the ranks of visible rows down, and their cell
                                        ' contents are left as they are.
                                        If .Rows(MyRowPos).Visible Then
                                            MyRankSetter = New RankSetter
                                            MyRankSetter.Index = MyRowPos
                                            MyCell = Nothing
                                            MyQueryMeasure = Nothing
                                            If Not (.GetUserData(MyRowPos, MyColPos) Is Nothing) AndAlso _
                                                .GetUserData(MyRowPos, MyColPos).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                                MyCell = .GetUserData(MyRowPos, MyColPos)
                                            End If
                                            ' If the user data was not an ADOMD Cell, MyCell is
                                            ' still Nothing and reading Value throws. The GoTo
                                            ' then skips the Add, so such a row gets no list entry
                                            ' and its grid cell is not rewritten by this pass.
                                            Try
                                                If Not (MyCell.Value Is Nothing) Then
                                                End If
                                            Catch ex As Exception
                                                GoTo VaiAvanti0
                                            End Try
                                            If Not (MyCell Is Nothing) AndAlso Not (MyCell.Value Is Nothing) Then
                                                MyQueryMeasure = GetFastQueryMeasure(MyGridControl, MyRowPos, MyColPos)
                                            End If
                                            ' Only cells whose measure reports IsNumeric have
                                            ' their value stored and IsNull cleared. A cell
                                            ' holding a non-numeric measure, or a Cell whose Value
                                            ' is Nothing, is still added but keeps RankSetter's
                                            ' own IsNull setting, so the write-back below blanks
                                            ' it.
                                            If Not (MyQueryMeasure Is Nothing) AndAlso MyQueryMeasure.IsNumeric Then
                                                MyHasValues = True
                                                MyRankSetter.IsNull = False
                                                MyRankSetter.Value = MyCell.Value
                                                MyColumnMeasure = MyQueryMeasure
                                            End If
                                            MyRanksList.Add(MyRankSetter)
                                        End If
VaiAvanti0:
                                    Next
                                    If MyQueryMeasure Is Nothing Then MyQueryMeasure = MyColumnMeasure
                                    ' A column with no numeric value at all is left untouched: no
                                    ' sort, no ranks, no style change.
                                    If MyHasValues AndAlso MyRanksList.Count > 0 Then
                                        'Sort
                                        MyRanksList.Sort(New RankComparer())
                                        'Set Rank
                                        MyRank = 1
                                        ' Ranks are handed out from the last sorted entry
                                        ' backwards, so the entry RankComparer puts last gets rank
                                        ' 1. After each assignment SetRankForFamily gets the whole
                                        ' list. Any entry it gives a nonzero Rank is skipped by
                                        ' the Rank = 0 test, and the counter moves on only for
                                        ' entries still unranked. For sorted [A, B, C]: C=1, B=2,
                                        ' A=3. If the call for C had also ranked B, A would get 2.
                                        For MyRowPos = MyRanksList.Count - 1 To 0 Step -1
                                            If Not (MyRanksList(MyRowPos).IsNull) AndAlso MyRanksList(MyRowPos).Rank = 0 Then
                                                MyRanksList(MyRowPos).Rank = MyRank
                                                MyRanksList(MyRowPos).SetRankForFamily(MyRanksList)
                                                MyRank = MyRank + 1
                                            End If
                                        Next
                                        'Set Rank Values
                                        MyCellStyle = Nothing
                                        For Each MyRankSetter In MyRanksList
                                            If Not MyRankSetter.IsNull Then
                                                ' Only the displayed item changes. The cell's user
                                                ' data still holds the ADOMD Cell, and the totals
                                                ' pass below reads its values from there.
                                                .Item(MyRankSetter.Index, MyColPos) = MyRankSetter.Rank
                                                MyCellStyle = .GetCellStyle(MyRankSetter.Index, MyColPos)
                                                If MyCellStyle Is Nothing Then
                                                    ' MyQueryMeasure is whatever the row loop left in
                                                    ' it: the measure found on the last visible row
                                                    ' visited in this column, or the last numeric one
                                                    ' found when that row had none. The style name
                                                    ' follows that measure.
                                                    If Not (.Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName) Is Nothing) Then
                                                        MyCellStyle = .Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                    Else
                                                        MyCellStyle = .Styles.Add("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                    End If
                                                End If
                                                ' The format is set on the style object itself, so
                                                ' it also applies to every other cell sharing that
                                                ' style.
                                                MyCellStyle.Format = "#,###"
                                                .SetCellStyle(MyRankSetter.Index, MyColPos, MyCellStyle)
                                            Else
                                                ' Entries still marked null are blanked, so a
                                                ' non-numeric cell in a ranked column shows nothing
                                                ' rather than its old value.
                                                .Item(MyRankSetter.Index, MyColPos) = Nothing
                                                MyCellStyle = .GetCellStyle(MyRankSetter.Index, MyColPos)
                                                If MyCellStyle Is Nothing Then
                                                    If Not (.Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName) Is Nothing) Then
                                                        MyCellStyle = .Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                    Else
                                                        MyCellStyle = .Styles.Add("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                    End If
                                                End If
                                                MyCellStyle.Format = "#,###"
                                                .SetCellStyle(MyRankSetter.Index, MyColPos, MyCellStyle)
                                            End If
                                        Next
                                        MyRanksList.Clear()
                                        MyRanksList = Nothing
                                    End If
                                Next
                                ' Row totals: for each measure, every visible data row sums its
                                ' numeric cells of that measure across all data columns into that
                                ' measure's extra column. For example, with Jan-Sales 10, Jan-Qty
                                ' 3 and Feb-Sales 5, the Sales total is 15 and the Qty total is 3.
                                For MyColPos = 0 To Me.QueryMeasures.Count - 1
                                    MyFirstRow = mvarFixedRowCount
                                    For MyRowPos = MyFirstRow To .Rows.Count - mvarSumRowCount - 1
                                        If .Rows(MyRowPos).Visible Then
                                            MyValue = 0
                                            MyHasValues = False
                                            For MyPos = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                                MyCell = Nothing
                                                MyQueryMeasure = Nothing
                                                If Not (.GetUserData(MyRowPos, MyPos) Is Nothing) AndAlso _
                                                    .GetUserData(MyRowPos, MyPos).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                                    MyCell = .GetUserData(MyRowPos, MyPos)
                                                End If
                                                Try
                                                    If Not (MyCell.Value Is Nothing) Then
                                                    End If
                                                Catch ex As Exception
                                                    GoTo VaiAvantiMEas
                                                End Try

                                                If Not (MyCell Is Nothing) AndAlso Not (MyCell.Value Is Nothing) Then
                                                    MyQueryMeasure = GetFastQueryMeasure(MyGridControl, MyRowPos, MyPos)
                                                End If
                                                ' Cells are matched to the measure of this pass by
                                                ' MeasureName, so each data cell adds only to the
                                                ' total of its own measure.
                                                If Not (MyQueryMeasure Is Nothing) AndAlso MyQueryMeasure.MeasureName.Equals(Me.QueryMeasures(MyColPos).MeasureName) Then
                                                    If MyQueryMeasure.IsNumeric Then
                                                        MyHasValues = True
                                                        MyValue = MyValue + CDbl(MyCell.Value)
                                                    End If
                                                End If
VaiAvantiMEas:
                                            Next
                                            If MyHasValues Then
                                                ' The total is stored both as the item and as Double
                                                ' user data. The ranking pass below reads the user
                                                ' data, because the item is about to be overwritten
                                                ' by a rank.
                                                .Item(MyRowPos, mvarColumnCount + mvarFixedColumnCount + MyColPos) = MyValue
                                                .SetUserData(MyRowPos, mvarColumnCount + mvarFixedColumnCount + MyColPos, MyValue)
                                                .Cols(mvarColumnCount + mvarFixedColumnCount + MyColPos).Format = "#,###"
                                            Else
                                                ' The literal 0 is boxed as an Integer, not a
                                                ' Double. The next pass accepts only Double user
                                                ' data, so a row with no values for this measure is
                                                ' left unranked and blank instead of ranking as
                                                ' zero.
                                                .SetUserData(MyRowPos, mvarColumnCount + mvarFixedColumnCount + MyColPos, 0)
                                                .Cols(mvarColumnCount + mvarFixedColumnCount + MyColPos).Format = "#,###"
                                            End If
                                            .SetCellStyle(MyRowPos, mvarColumnCount + mvarFixedColumnCount + MyColPos, MyCellStyleRightRank)
                                            ' A row only ever grows here, to fit the total style's
                                            ' font plus RowHeightConstant. A row that is already
                                            ' taller keeps its height.
                                            If MyCellStyleRightRank.Font.Height + RowHeightConstant > .Rows(MyRowPos).Height Then
                                                .Rows(MyRowPos).Height = MyCellStyleRightRank.Font.Height + RowHeightConstant
                                            End If
                                        End If
                                    Next
                                Next
                                ' The per-measure totals are now ranked down their visible rows,
                                ' one extra column at a time. The Double total stays in user data
                                ' while the shown item becomes its rank.
                                MyFirstCol = mvarColumnCount + mvarFixedColumnCount
                                For MyPos = MyFirstCol To .Cols.Count - 1
                                    'Set Column Rank
                                    Dim MyRanksList As RankSetters
                                    Dim MyRankSetter As RankSetter
                                    Dim MyRank As Integer
                                    MyRanksList = New RankSetters
                                    MyHasValues = False
                                    For MyRowPos = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                        If .Rows(MyRowPos).Visible Then
                                            MyRankSetter = New RankSetter
                                            MyRankSetter.Index = MyRowPos
                                            ' Only Double user data counts. Unlike the first pass,
                                            ' rows without it are still added to the list, so they
                                            ' are blanked by the write-back if the column has any
                                            ' value.
                                            If Not (.GetUserData(MyRowPos, MyPos) Is Nothing) AndAlso _
                                                .GetUserData(MyRowPos, MyPos).GetType() Is GetType(Double) Then
                                                MyHasValues = True
                                                MyRankSetter.IsNull = False
                                                MyRankSetter.Value = .GetUserData(MyRowPos, MyPos)
                                            End If
                                            MyRanksList.Add(MyRankSetter)
                                        End If
                                    Next
                                    If MyHasValues AndAlso MyRanksList.Count > 0 Then
                                        'Sort
                                        MyRanksList.Sort(New RankComparer())
                                        'Set Rank
                                        MyRank = 1
                                        For MyRowPos = MyRanksList.Count - 1 To 0 Step -1
                                            If Not (MyRanksList(MyRowPos).IsNull) AndAlso MyRanksList(MyRowPos).Rank = 0 Then
                                                MyRanksList(MyRowPos).Rank = MyRank
                                                MyRanksList(MyRowPos).SetRankForFamily(MyRanksList)
                                                MyRank = MyRank + 1
                                            End If
                                        Next
                                        'Set Rank Values
                                        For Each MyRankSetter In MyRanksList
                                            If Not MyRankSetter.IsNull Then
                                                .Item(MyRankSetter.Index, MyPos) = MyRankSetter.Rank
                                            Else
                                                .Item(MyRankSetter.Index, MyPos) = Nothing
                                            End If
                                        Next
                                        MyRanksList.Clear()
                                        MyRanksList = Nothing
                                    End If
                                    ' The column format is applied even when no rank was written,
                                    ' so every extra column ends up with the same number format.
                                    .Cols(MyPos).Format = "#,###"
                                Next
                                ' Filter and extra-column formatting run only after all ranks and
                                ' totals have been written. They are skipped if anything above
                                ' threw, because control then goes to the catch.
                                SetFiltersOnGridOn(MyGridControl)
                                SetPartialViewFilterFormatedView(MyGridControl, "I")
                                RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "I")

                            Catch ex As Exception
                                ' This handler catches everything thrown in the grid work, reports
                                ' it, and lets the method go on to turn repainting back on at the
                                ' end.
                                MessageBox.Show("Error Rank - Measures in columns", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        End With
                    Catch ex As Exception
                        ErrorMessage("Rank - Fast View", ex.Message, "Axis 0")
                    End Try
                Case 1
                    Try
                        With MyGridControl
                            .Redraw = False
                            AllowMerge(MyGridControl)
                            ' Measures in rows: each measure gets one extra row starting at
                            ' mvarRowCount + mvarFixedRowCount. Every fixed column of that row is
                            ' labelled "Rank for " plus the measure caption. For example, 1 fixed
                            ' row, 2 data rows and measures Sales and Qty give labelled rows 3 and
                            ' 4.
                            MyFirstRow = mvarRowCount + mvarFixedRowCount
                            For MyColPos = 0 To Me.QueryMeasures.Count - 1
                                For MyRowPos = 0 To mvarFixedColumnCount - 1
                                    .Item(MyFirstRow, MyRowPos) = "Rank for " & Me.QueryMeasures(MyColPos).MeasureCaption
                                    .SetCellStyle(MyFirstRow, MyRowPos, MyCellStyleFixedExtraRankRank)
                                    If MyCellStyleFixedExtraRankRank.Font.Height + RowHeightConstant > .Rows(MyFirstRow).Height Then
                                        .Rows(MyFirstRow).Height = MyCellStyleFixedExtraRankRank.Font.Height + RowHeightConstant
                                    End If
                                Next
                                ' Every fixed cell of the row holds the same label, so allowing
                                ' merges on the row lets them show as one caption.
                                .Rows(MyFirstRow).AllowMerging = True
                                MyFirstRow = MyFirstRow + 1
                            Next
                            ' From here on MyColPos holds a row index and MyRowPos a column index.
                            ' Each data row is ranked across its data columns. Column visibility
                            ' is not checked, so every data column takes part.
                            For MyColPos = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                'Set Row Rank
                                Dim MyRanksList As RankSetters
                                Dim MyRankSetter As RankSetter
                                Dim MyRank As Integer
                                Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle
                                MyRanksList = New RankSetters
                                MyHasValues = False
                                Dim MyRowMeasure As QueryMeasure = Nothing
                                For MyRowPos = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                    MyRankSetter = New RankSetter
                                    MyRankSetter.Index = MyRowPos
                                    MyCell = Nothing
                                    MyQueryMeasure = Nothing
                                    If Not (.GetUserData(MyColPos, MyRowPos) Is Nothing) AndAlso _
                                        .GetUserData(MyColPos, MyRowPos).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                        MyCell = .GetUserData(MyColPos, MyRowPos)
                                    End If
                                    ' As in the column branch, a column whose user data is not an
                                    ' ADOMD Cell makes the probe throw. That column gets no entry
                                    ' and its cell is not rewritten.
                                    Try
                                        If Not (MyCell.Value Is Nothing) Then
                                        End If
                                    Catch ex As Exception
                                        GoTo NonInserire1
                                    End Try
                                    If Not (MyCell Is Nothing) AndAlso Not (MyCell.Value Is Nothing) Then
                                        MyQueryMeasure = GetFastQueryMeasure(MyGridControl, MyColPos, MyRowPos)
                                    End If
                                    If Not (MyQueryMeasure Is Nothing) AndAlso MyQueryMeasure.IsNumeric Then
                                        MyHasValues = True
                                        MyRankSetter.IsNull = False
                                        MyRankSetter.Value = MyCell.Value
                                        MyRowMeasure = MyQueryMeasure
                                    End If

                                    MyRanksList.Add(MyRankSetter)
NonInserire1:
                                Next
                                ' MyQueryMeasure keeps whatever the last column visited left in
                                ' it. Only when that is Nothing does it fall back to the last
                                ' numeric measure found in the row, which then names the shared
                                ' rank style.
                                If MyQueryMeasure Is Nothing Then MyQueryMeasure = MyRowMeasure
                                If MyHasValues AndAlso MyRanksList.Count > 0 Then
                                    'Sort
                                    MyRanksList.Sort(New RankComparer())
                                    'Set Rank
                                    MyRank = 1
                                    For MyRowPos = MyRanksList.Count - 1 To 0 Step -1
                                        If Not (MyRanksList(MyRowPos).IsNull) AndAlso MyRanksList(MyRowPos).Rank = 0 Then
                                            MyRanksList(MyRowPos).Rank = MyRank
                                            MyRanksList(MyRowPos).SetRankForFamily(MyRanksList)
                                            MyRank = MyRank + 1
                                        End If
                                    Next
                                    'Set Rank Values
                                    MyCellStyle = Nothing
                                    For Each MyRankSetter In MyRanksList
                                        If Not MyRankSetter.IsNull Then
                                            .Item(MyColPos, MyRankSetter.Index) = MyRankSetter.Rank
                                            MyCellStyle = .GetCellStyle(MyColPos, MyRankSetter.Index)
                                            If MyCellStyle Is Nothing Then
                                                ' A cell with no style of its own gets a style named
                                                ' after the measure, created on first use and reused
                                                ' for later cells of the same measure.
                                                If Not (.Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName) Is Nothing) Then
                                                    MyCellStyle = .Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                Else
                                                    MyCellStyle = .Styles.Add("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                End If
                                            End If
                                            MyCellStyle.Format = "#,###"
                                            .SetCellStyle(MyColPos, MyRankSetter.Index, MyCellStyle)
                                        Else
                                            .Item(MyColPos, MyRankSetter.Index) = Nothing
                                            MyCellStyle = .GetCellStyle(MyColPos, MyRankSetter.Index)
                                            If MyCellStyle Is Nothing Then
                                                If Not (.Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName) Is Nothing) Then
                                                    MyCellStyle = .Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                Else
                                                    MyCellStyle = .Styles.Add("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                End If
                                            End If
                                            MyCellStyle.Format = "#,###"
                                            .SetCellStyle(MyColPos, MyRankSetter.Index, MyCellStyle)
                                        End If
                                    Next
                                    MyRanksList.Clear()
                                    MyRanksList = Nothing
                                End If
                            Next
                            'Set Bottom Totals
                            Try
                                ' Bottom totals: for each measure, every data column sums its
                                ' numeric cells of that measure over all data rows into that
                                ' measure's extra row. Row visibility is not checked here, unlike
                                ' in the column branch.
                                For MyColPos = 0 To Me.QueryMeasures.Count - 1
                                    MyFirstRow = mvarFixedRowCount
                                    For MyRowPos = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        MyValue = 0
                                        MyHasValues = False
                                        For MyPos = MyFirstRow To .Rows.Count - mvarSumRowCount - 1
                                            MyCell = Nothing
                                            MyQueryMeasure = Nothing
                                            If Not (.GetUserData(MyPos, MyRowPos) Is Nothing) AndAlso _
                                                .GetUserData(MyPos, MyRowPos).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                                                MyCell = .GetUserData(MyPos, MyRowPos)
                                            End If
                                            Try
                                                If Not (MyCell.Value Is Nothing) Then
                                                End If
                                            Catch ex As Exception
                                                GoTo VaiAvantiMEas1
                                            End Try
                                            If Not (MyCell Is Nothing) AndAlso Not (MyCell.Value Is Nothing) Then
                                                MyQueryMeasure = GetFastQueryMeasure(MyGridControl, MyPos, MyRowPos)
                                            End If
                                            If Not (MyQueryMeasure Is Nothing) AndAlso MyQueryMeasure.MeasureName.Equals(Me.QueryMeasures(MyColPos).MeasureName) Then
                                                If MyQueryMeasure.IsNumeric Then
                                                    MyHasValues = True
                                                    MyValue = MyValue + CDbl(MyCell.Value)
                                                End If
                                            End If
VaiAvantiMEas1:
                                        Next
                                        If MyHasValues Then
                                            Try
                                                ' A total is written only when the measure of this
                                                ' pass is itself numeric. Columns with no matching
                                                ' values get no Double user data, so the bottom rank
                                                ' pass leaves them blank.
                                                If Me.QueryMeasures(MyColPos).IsNumeric Then
                                                    .Item(mvarRowCount + mvarFixedRowCount + MyColPos, MyRowPos) = MyValue
                                                    .SetUserData(mvarRowCount + mvarFixedRowCount + MyColPos, MyRowPos, MyValue)
                                                End If
                                            Catch ex As Exception
                                                MessageBox.Show("1")
                                            End Try
                                        End If
                                        ' The bottom style is applied whether or not a total was
                                        ' written, so the whole extra row shares one look.
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount + MyColPos, MyRowPos, MyCellStyleBottomRank)
                                    Next
                                Next
                            Catch ex As Exception
                                MessageBox.Show("Rank - Fill Bottom", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                ' A failure while filling totals leaves the branch early. That
                                ' skips the bottom ranking and SetFiltersOnGridOff, and goes
                                ' straight to turning repainting back on.
                                Exit Select
                            End Try
                            ' Each extra total row is ranked across the data columns, using the
                            ' Double totals stored in user data.
                            MyFirstRow = mvarRowCount + mvarFixedRowCount
                            For MyColPos = MyFirstRow To .Rows.Count - 1
                                'Set Bottom Rank
                                Dim MyRanksList As RankSetters
                                Dim MyRankSetter As RankSetter
                                Dim MyRank As Integer
                                Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle
                                MyRanksList = New RankSetters
                                MyHasValues = False
                                For MyRowPos = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                    MyRankSetter = New RankSetter
                                    MyRankSetter.Index = MyRowPos
                                    If Not (.GetUserData(MyColPos, MyRowPos) Is Nothing) AndAlso _
                                        .GetUserData(MyColPos, MyRowPos).GetType() Is GetType(Double) Then
                                        MyHasValues = True
                                        MyRankSetter.IsNull = False
                                        MyRankSetter.Value = .GetUserData(MyColPos, MyRowPos)
                                    End If
                                    MyRanksList.Add(MyRankSetter)
                                Next
                                If MyHasValues AndAlso MyRanksList.Count > 0 Then
                                    'Sort
                                    MyRanksList.Sort(New RankComparer())
                                    'Set Rank
                                    MyRank = 1
                                    For MyRowPos = MyRanksList.Count - 1 To 0 Step -1
                                        If Not (MyRanksList(MyRowPos).IsNull) AndAlso MyRanksList(MyRowPos).Rank = 0 Then
                                            MyRanksList(MyRowPos).Rank = MyRank
                                            MyRanksList(MyRowPos).SetRankForFamily(MyRanksList)
                                            MyRank = MyRank + 1
                                        End If
                                    Next
                                    'Set Rank Values
                                    MyCellStyle = Nothing
                                    For Each MyRankSetter In MyRanksList
                                        If Not MyRankSetter.IsNull Then
                                            .Item(MyColPos, MyRankSetter.Index) = MyRankSetter.Rank
                                            MyCellStyle = .GetCellStyle(MyColPos, MyRankSetter.Index)
                                            If MyCellStyle Is Nothing Then
                                                ' MyQueryMeasure still holds what the bottom-totals
                                                ' loop last left in it, so every bottom rank row
                                                ' uses the same measure-named style when a cell has
                                                ' none.
                                                If Not (.Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName) Is Nothing) Then
                                                    MyCellStyle = .Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                Else
                                                    ' New styles here are created from the bottom style,
                                                    ' so bottom rank cells keep its look with only the
                                                    ' number format changed.
                                                    MyCellStyle = .Styles.Add("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName, MyCellStyleBottomRank)
                                                End If
                                            End If
                                            MyCellStyle.Format = "#,###"
                                        Else
                                            .Item(MyColPos, MyRankSetter.Index) = Nothing
                                            MyCellStyle = .GetCellStyle(MyColPos, MyRankSetter.Index)
                                            If MyCellStyle Is Nothing Then
                                                If Not (.Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName) Is Nothing) Then
                                                    MyCellStyle = .Styles("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName)
                                                Else
                                                    MyCellStyle = .Styles.Add("This_diss_data_rank_s_" & MyQueryMeasure.MeasureName, MyCellStyleBottomRank)
                                                End If
                                            End If
                                            MyCellStyle.Format = "#,###"
                                        End If
                                        ' The style is applied once after either branch; ranked
                                        ' and blanked cells get it the same way.
                                        .SetCellStyle(MyColPos, MyRankSetter.Index, MyCellStyle)
                                    Next
                                    MyRanksList.Clear()
                                    MyRanksList = Nothing
                                End If
                            Next
                            ' The measures-in-rows branch ends with SetFiltersOnGridOff, while the
                            ' column branch ends with SetFiltersOnGridOn and the extra-column
                            ' formatting calls.
                            SetFiltersOnGridOff(MyGridControl)
                        End With
                    Catch ex As Exception
                        MessageBox.Show("Error Rank -Measures in rows", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
            End Select
            ' Runs for every axis position and after any caught error, so the grid always repaints
            ' once all passes are done.
            MyGridControl.Redraw = True
        End Sub

#End Region

    End Class

End Namespace
