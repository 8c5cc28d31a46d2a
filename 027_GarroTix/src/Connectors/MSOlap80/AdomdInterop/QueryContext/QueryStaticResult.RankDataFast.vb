' Turns the measure values in an OLAP result grid into ranks and adds one total line per measure,
' which is ranked as well. The grid is first grown by one extra column or row per query measure,
' on the side where the measures sit (MeasureAxisPosition). Cell values are read from each cell's
' user data (QueryStaticReportCell) and ranked across a column or a row. Only the displayed Item
' text and the style are then replaced. Because user data is left in place, the later total passes
' still add up the original values rather than the ranks. Totals are stored as Double user data in
' the extra lines and ranked in a final pass of the same kind.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

    ''' <summary>
    ''' Fills MyGridControl in three passes: rank the data cells, write the per-measure totals into
    ''' the extra lines, then rank those totals. Errors are caught and shown in message boxes rather
    ''' than thrown to the caller. Redraw is always switched back on at the end unless the method
    ''' exits at the very start. MyImageList16Olap is accepted but not read here.
    ''' </summary>
    Private Sub ShowRankDataFast_1(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        ' Without column hierarchies nothing is sized or drawn, and Redraw is left as it was.
        ' Otherwise the extra-line counts start at zero before the axis decides them.
        If mvarColumnHeirarchies Is Nothing Then
            Exit Sub
        Else
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
        End If

        If mvarColumnHeirarchies Is Nothing Then Exit Sub

        ' One extra line per measure is added on the measure axis: columns when measures are on
        ' columns, rows when they are on rows. For any other axis value both counts stay 0 and no
        ' extra lines are made.
        Select Case MeasureAxisPosition
            Case AxisEnum.xlColumns
                mvarSumRowCount = 0
                mvarSumColumnCount = Me.QueryMeasures.Count
            Case AxisEnum.xlRows
                mvarSumRowCount = Me.QueryMeasures.Count
                mvarSumColumnCount = 0
        End Select

        With MyGridControl
            ' The grid is sized to data, fixed and extra lines together. For example, 4 data
            ' columns, 1 fixed column and 2 measures give 7 columns, with the measure totals in
            ' columns 5 and 6.
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
        End With

        ' Named styles come from helpers. The right style goes on the total column cells, the
        ' bottom style on the total row cells and as the base for new rank styles in the rows
        ' case, and the fixed styles on the extra headers.
        Dim MyCellStyleQueryBottom As CellStyle = StyleBottom(MyGridControl, "QueryRankBottomStyle")
        Dim MyCellStyleQueryRight As CellStyle = StyleRight(MyGridControl, "QueryRankRightStyle")
        Dim MyCellStyleQueryRightBottom As CellStyle = StyleRightBottom(MyGridControl, "QueryRankRightBottomStyle")
        Dim MyCellStyleFixedCol As CellStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        Dim MyCellStyleFixedRow As CellStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case MeasureAxisPosition

            Case AxisEnum.xlColumns

                ' The inner Try shows a message box and skips the remaining passes. The outer Try
                ' reports through ErrorMessage anything raised outside it.
                Try
                    With MyGridControl
                        Try
                            .Redraw = False
                            Dim ColKey As Integer
                            Dim RowKey, MeasureCounter As Integer
                            Dim ThereIsNumericValue As Boolean
                            Dim QueryMeasureResult As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell
                            Dim QueryMeasureTemp As QueryMeasure
                            Dim RankQueryMeasure As QueryMeasure = Nothing
                            AllowMerge(MyGridControl)
                            ' Writes the headers for the extra measure columns using the
                            ' extra-column header style before any data is ranked.
                            MeasuresInCOLSsetFixedRows(MyGridControl, MyCellStyleFixedCol)
                            ' The upper bound equals mvarColumnCount + mvarFixedColumnCount - 1,
                            ' so only data columns are ranked here. The total columns are ranked
                            ' in the third pass.
                            For ColKey = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                ' A fresh collection per column means ranks are counted within one
                                ' column only.
                                Dim rankSetterCollection As New QueryStaticResult.RankSetters()
                                ThereIsNumericValue = False
                                For RowKey = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    ' Hidden rows get no setter at all, so they keep their
                                    ' displayed value and use up no rank number.
                                    If Not .Rows(RowKey).Visible Then Continue For
                                    Dim rankSetter As New QueryStaticResult.RankSetter()
                                    ' Index holds the grid row, so after sorting each rank can be
                                    ' written back to the row it came from.
                                    rankSetter.Index = RowKey
                                    QueryMeasureResult = Nothing
                                    QueryMeasureTemp = Nothing
                                    If Not .GetUserData(RowKey, ColKey) Is Nothing Then
                                        ' The type check is an exact match on
                                        ' QueryStaticReportCell. Any other user data, including
                                        ' the Double totals, is not treated as a value here.
                                        If .GetUserData(RowKey, ColKey).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then QueryMeasureResult = CType(.GetUserData(RowKey, ColKey), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                        If Not QueryMeasureResult Is Nothing Then
                                            If Not QueryMeasureResult.CellIsNull Then
                                                QueryMeasureTemp = GetFastQueryMeasure(MyGridControl, RowKey, ColKey)
                                            End If
                                        End If
                                        ' Null cells, cells without a measure and non-numeric
                                        ' measures leave the setter without IsNull = False. These
                                        ' are blanked below if the column has at least one numeric
                                        ' value.
                                        If Not QueryMeasureTemp Is Nothing AndAlso QueryMeasureTemp.IsNumeric Then
                                            ThereIsNumericValue = True
                                            rankSetter.IsNull = False
                                            RankQueryMeasure = QueryMeasureTemp
                                            ' CellValue is converted with CDbl. A value that
                                            ' cannot convert throws, which the inner Catch turns
                                            ' into the "Measures in columns" message and stops all
                                            ' later passes.
                                            rankSetter.Value = CDbl(QueryMeasureResult.CellValue)
                                        End If
                                    End If
                                    rankSetterCollection.Add(rankSetter)
                                Next
                                ' A column with no numeric value is left exactly as it was: no
                                ' ranks, no blanks, no style change.
                                If ThereIsNumericValue AndAlso rankSetterCollection.Count > 0 Then
                                    rankSetterCollection.Sort(New RankComparer())
                                    Dim rank As Integer = 1
                                    ' Ranks are given from the end of the sorted list, so the
                                    ' entry RankComparer puts last gets rank 1. Entries that are
                                    ' null, or whose Rank is already nonzero (for example set by
                                    ' SetRankForFamily), are skipped and use no number. With three
                                    ' non-null entries sorted [x, y, z] and no others touched, z =
                                    ' 1, y = 2, x = 3.
                                    For RowKey = rankSetterCollection.Count - 1 To 0 Step -1
                                        If Not rankSetterCollection.Item(RowKey).IsNull AndAlso rankSetterCollection.Item(RowKey).Rank = 0 Then
                                            rankSetterCollection.Item(RowKey).Rank = rank
                                            rankSetterCollection.Item(RowKey).SetRankForFamily(rankSetterCollection)
                                            rank += 1
                                        End If
                                    Next
                                    Dim rankCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                                    ' ThereIsNumericValue guarantees RankQueryMeasure was set
                                    ' during this column, so its MeasureName can be used to build
                                    ' the style name.
                                    QueryMeasureTemp = RankQueryMeasure
                                    For Each rankSetter As QueryStaticResult.RankSetter In rankSetterCollection
                                        If Not rankSetter.IsNull Then
                                            ' The rank replaces the displayed value, while the
                                            ' cell's user data still holds the report cell for the
                                            ' totals pass.
                                            .Item(rankSetter.Index, ColKey) = rankSetter.Rank
                                            rankCellStyle = .GetCellStyle(rankSetter.Index, ColKey)
                                            ' A cell with its own style keeps it and only its
                                            ' Format changes. Otherwise one style per measure name
                                            ' is shared by all such rank cells: created on first
                                            ' use and looked up afterwards. The lookup is relied
                                            ' on to return Nothing for an unknown name.
                                            If rankCellStyle Is Nothing Then
                                                If Not .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName) Is Nothing Then
                                                    rankCellStyle = .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                                Else
                                                    rankCellStyle = .Styles.Add("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                                End If
                                            End If
                                            rankCellStyle.Format = "#,###"
                                            .SetCellStyle(rankSetter.Index, ColKey, rankCellStyle)
                                        Else
                                            ' Entries without a numeric value are shown empty but
                                            ' get the same style and format as ranked cells, so
                                            ' the column looks uniform.
                                            .Item(rankSetter.Index, ColKey) = ""
                                            rankCellStyle = .GetCellStyle(rankSetter.Index, ColKey)
                                            If rankCellStyle Is Nothing Then
                                                If Not .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName) Is Nothing Then
                                                    rankCellStyle = .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                                Else
                                                    rankCellStyle = .Styles.Add("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                                End If
                                            End If
                                            rankCellStyle.Format = "#,###"
                                            .SetCellStyle(rankSetter.Index, ColKey, rankCellStyle)
                                        End If
                                    Next
                                    rankSetterCollection.Clear()
                                    rankSetterCollection = Nothing
                                End If

                            Next
                            ' Second pass: for each measure and each visible row, add up that
                            ' measure's values across the data columns. For example, a row holding
                            ' 10 and 5 for measure A puts 15 in A's total column. Despite its
                            ' name, RowMaxValue holds a sum.
                            For MeasureCounter = 0 To Me.QueryMeasures.Count - 1
                                Dim RowMaxValue As Double
                                For RowKey = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    If Not .Rows(RowKey).Visible Then Continue For
                                    RowMaxValue = 0
                                    ThereIsNumericValue = False
                                    For ColKey = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        QueryMeasureResult = Nothing
                                        QueryMeasureTemp = Nothing
                                        If Not .GetUserData(RowKey, ColKey) Is Nothing Then
                                            If .GetUserData(RowKey, ColKey).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then QueryMeasureResult = CType(.GetUserData(RowKey, ColKey), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                            If Not QueryMeasureResult Is Nothing Then
                                                If Not QueryMeasureResult.CellIsNull Then
                                                    QueryMeasureTemp = GetFastQueryMeasure(MyGridControl, RowKey, ColKey)
                                                End If
                                            End If
                                            ' Only cells whose measure name equals the current
                                            ' measure are added, so each total column collects one
                                            ' measure even when data columns mix measures.
                                            If Not QueryMeasureTemp Is Nothing AndAlso QueryMeasureTemp.MeasureName.Equals(Me.QueryMeasures.Item(MeasureCounter).MeasureName) Then
                                                If QueryMeasureTemp.IsNumeric Then
                                                    ThereIsNumericValue = True
                                                    ' The value comes from the report cell's CellValue,
                                                    ' not from the rank now shown in Item, so totals are
                                                    ' of the original data.
                                                    RowMaxValue = RowMaxValue + CDbl(QueryMeasureResult.CellValue)
                                                End If
                                            End If
                                        End If
                                    Next

                                    If ThereIsNumericValue Then
                                        ' The total column for measure k is mvarColumnCount +
                                        ' mvarFixedColumnCount + k. With 4 data columns and 1
                                        ' fixed column, measure 0 goes to column 5. The Double
                                        ' stored as user data is what the third pass ranks.
                                        .Item(RowKey, mvarColumnCount + mvarFixedColumnCount + MeasureCounter) = RowMaxValue
                                        .SetUserData(RowKey, mvarColumnCount + mvarFixedColumnCount + MeasureCounter, RowMaxValue)
                                        .Cols(mvarColumnCount + mvarFixedColumnCount + MeasureCounter).Format = "#,###"
                                    Else
                                        ' The literal 0 is stored as an Integer, so the third
                                        ' pass, which accepts only Double, treats this row as
                                        ' having no total and blanks it.
                                        .SetUserData(RowKey, mvarColumnCount + mvarFixedColumnCount + MeasureCounter, 0)
                                        .Cols(mvarColumnCount + mvarFixedColumnCount + MeasureCounter).Format = "#,###"
                                    End If
                                    .SetCellStyle(RowKey, mvarColumnCount + mvarFixedColumnCount + MeasureCounter, MyCellStyleQueryRight)
                                    ' Row height only grows, to fit the total style's font plus
                                    ' RowHeightConstant.
                                    If MyCellStyleQueryRight.Font.Height + RowHeightConstant > .Rows(RowKey).Height Then .Rows(RowKey).Height = MyCellStyleQueryRight.Font.Height + RowHeightConstant
                                Next
                            Next

                            ' This range covers exactly the extra total columns, one per measure,
                            ' because Cols.Count was sized with mvarSumColumnCount.
                            For ColKey = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                                Dim rankSetterCollection As New QueryStaticResult.RankSetters()
                                ThereIsNumericValue = False
                                For RowKey = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    If Not .Rows(RowKey).Visible Then Continue For
                                    Dim rankSetter As New QueryStaticResult.RankSetter()
                                    rankSetter.Index = RowKey
                                    If Not .GetUserData(RowKey, ColKey) Is Nothing Then
                                        ' Only Double user data written by the totals pass is
                                        ' ranked. Integer zeros and report cells are skipped.
                                        If .GetUserData(RowKey, ColKey).GetType Is GetType(Double) Then
                                            ThereIsNumericValue = True
                                            rankSetter.IsNull = False
                                            rankSetter.Value = CDbl(.GetUserData(RowKey, ColKey))
                                        End If
                                    End If
                                    rankSetterCollection.Add(rankSetter)
                                Next
                                If ThereIsNumericValue AndAlso rankSetterCollection.Count > 0 Then
                                    rankSetterCollection.Sort(New RankComparer())
                                    Dim rank As Integer = 1
                                    For RowKey = rankSetterCollection.Count - 1 To 0 Step -1
                                        If Not rankSetterCollection.Item(RowKey).IsNull AndAlso rankSetterCollection.Item(RowKey).Rank = 0 Then
                                            rankSetterCollection.Item(RowKey).Rank = rank
                                            rankSetterCollection.Item(RowKey).SetRankForFamily(rankSetterCollection)
                                            rank += 1
                                        End If
                                    Next
                                    For Each rankSetter As QueryStaticResult.RankSetter In rankSetterCollection
                                        If Not rankSetter.IsNull Then
                                            ' Ranks and blanks replace the displayed totals
                                            ' without any style change, so the right style set in
                                            ' the totals pass stays. The Double in user data stays
                                            ' as well.
                                            .Item(rankSetter.Index, ColKey) = rankSetter.Rank
                                        Else
                                            .Item(rankSetter.Index, ColKey) = ""
                                        End If
                                    Next
                                    rankSetterCollection.Clear()
                                    rankSetterCollection = Nothing
                                End If
                                ' The format is set on every total column, even one with nothing
                                ' ranked.
                                .Cols(ColKey).Format = "#,###"
                            Next

                            ' The filter helpers run only after all three passes have written
                            ' their values and ranks.
                            SetFiltersOnGridOn(MyGridControl)
                            SetPartialViewFilterFormatedView(MyGridControl, "I")
                            RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "I")
                        Catch ex As Exception
                            MessageBox.Show("Error Rank - Measures in columns", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End With
                Catch ex As Exception
                    ErrorMessage("Rank - Fast View", ex.Message, "Axis 0")
                End Try

            Case AxisEnum.xlRows

                Try
                    With MyGridControl
                        ' Here Redraw is switched off outside any inner Try, so every failure in
                        ' this branch reaches the single Catch at the end.
                        .Redraw = False
                        Dim ColKey As Integer
                        Dim RowKey, MeasureCounter As Integer
                        Dim ThereIsNumericValue As Boolean
                        Dim QueryMeasureResult As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell
                        Dim QueryMeasureTemp As QueryMeasure
                        Dim RankQueryMeasure As QueryMeasure = Nothing

                        AllowMerge(MyGridControl)

                        '=======================================================
                        'Rank Heading - Rows
                        '=======================================================
                        ColKey = mvarRowCount + mvarFixedRowCount
                        ' Rank captions go into the extra rows, starting at mvarRowCount +
                        ' mvarFixedRowCount; in this header block ColKey holds a row index and
                        ' RowKey a column index. With 10 data rows and 2 fixed rows, the captions
                        ' for two measures land in rows 12 and 13. The caption is repeated across
                        ' every fixed column, and AllowMerging on the row lets those copies merge.
                        For MeasureCounter = 0 To Me.QueryMeasures.Count - 1
                            For RowKey = 0 To mvarFixedColumnCount - 1
                                .Item(ColKey, RowKey) = "Rank for " & Me.QueryMeasures(MeasureCounter).MeasureCaption
                                .SetCellStyle(ColKey, RowKey, MyCellStyleFixedRow)
                                If MyCellStyleFixedRow.Font.Height + RowHeightConstant > .Rows(ColKey).Height Then .Rows(ColKey).Height = MyCellStyleFixedRow.Font.Height + RowHeightConstant
                            Next
                            .Rows(ColKey).AllowMerging = True
                            ColKey = ColKey + 1
                        Next
                        '=======================================================

                        For ColKey = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            ' Each data row is ranked across its data columns. From here on in
                            ' this branch ColKey is the row and RowKey the column. Unlike the
                            ' columns case, visibility is not checked, so every column takes part.
                            Dim rankSetterCollection As New RankSetters()
                            ThereIsNumericValue = False
                            ' The bound stops before the extra columns, of which there are none
                            ' here because mvarSumColumnCount is 0 in this branch.
                            For RowKey = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                Dim rankSetter As New QueryStaticResult.RankSetter()
                                rankSetter.Index = RowKey
                                QueryMeasureResult = Nothing
                                QueryMeasureTemp = Nothing
                                If Not .GetUserData(ColKey, RowKey) Is Nothing Then
                                    If .GetUserData(ColKey, RowKey).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then QueryMeasureResult = _
                                        CType(.GetUserData(ColKey, RowKey), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                    ' A value is taken only from a non-null report cell whose
                                    ' measure from GetFastQueryMeasure is numeric.
                                    If Not QueryMeasureResult Is Nothing AndAlso Not QueryMeasureResult.CellIsNull Then
                                        QueryMeasureTemp = _
                                            GetFastQueryMeasure(MyGridControl, ColKey, RowKey)
                                    End If
                                    If Not QueryMeasureTemp Is Nothing AndAlso QueryMeasureTemp.IsNumeric Then
                                        ThereIsNumericValue = True
                                        rankSetter.IsNull = False
                                        RankQueryMeasure = QueryMeasureTemp
                                        ' Failure in CDbl here falls through to the branch's
                                        ' single Catch, which skips the rest of the branch.
                                        rankSetter.Value = CDbl(QueryMeasureResult.CellValue)
                                    End If
                                End If
                                rankSetterCollection.Add(rankSetter)
                            Next

                            If ThereIsNumericValue AndAlso rankSetterCollection.Count > 0 Then
                                rankSetterCollection.Sort(New RankComparer())
                                Dim rank As Integer = 1
                                ' The same descending walk as in the columns case: the entry
                                ' sorted last gets rank 1, and null or already-ranked entries use
                                ' no number.
                                For RowKey = rankSetterCollection.Count - 1 To 0 Step -1
                                    If Not rankSetterCollection.Item(RowKey).IsNull AndAlso rankSetterCollection.Item(RowKey).Rank = 0 Then
                                        rankSetterCollection.Item(RowKey).Rank = rank
                                        rankSetterCollection.Item(RowKey).SetRankForFamily(rankSetterCollection)
                                        rank += 1
                                    End If
                                Next
                                Dim rankCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                                ' Set in this row, since ThereIsNumericValue is true, so the
                                ' per-measure style name is built from a measure found in this
                                ' row.
                                QueryMeasureTemp = RankQueryMeasure
                                For Each rankSetter As QueryStaticResult.RankSetter In rankSetterCollection
                                    If Not rankSetter.IsNull Then
                                        ' Writes the rank into row ColKey at the column saved in
                                        ' Index, leaving the report cell in user data for the
                                        ' totals pass.
                                        .Item(ColKey, rankSetter.Index) = rankSetter.Rank

                                        rankCellStyle = .GetCellStyle(ColKey, rankSetter.Index)
                                        If rankCellStyle Is Nothing Then
                                            If Not .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName) Is Nothing Then
                                                rankCellStyle = .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                            Else
                                                rankCellStyle = .Styles.Add("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                            End If
                                        End If
                                        rankCellStyle.Format = "#,###"
                                        .SetCellStyle(ColKey, rankSetter.Index, rankCellStyle)
                                    Else
                                        ' Non-numeric cells in a ranked row are blanked and styled
                                        ' the same way as ranked cells.
                                        .Item(ColKey, rankSetter.Index) = ""
                                        rankCellStyle = .GetCellStyle(ColKey, rankSetter.Index)
                                        If rankCellStyle Is Nothing Then
                                            If Not .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName) Is Nothing Then
                                                rankCellStyle = .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                            Else
                                                rankCellStyle = .Styles.Add("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                            End If
                                        End If
                                        rankCellStyle.Format = "#,###"
                                        .SetCellStyle(ColKey, rankSetter.Index, rankCellStyle)
                                    End If
                                Next
                                rankSetterCollection.Clear()
                                rankSetterCollection = Nothing
                            End If

                        Next

                        '=======================================================

                        Try
                            Dim CornerCellStyle As CellStyle = Nothing
                            ' For each measure and data column, values of that measure are added
                            ' down all data rows, hidden rows included. Only report cells count,
                            ' so ranks written above do not change the sums.
                            For MeasureCounter = 0 To Me.QueryMeasures.Count - 1
                                RowKey = mvarFixedRowCount
                                Dim ColTotalValue As Double
                                For ColKey = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    ColTotalValue = 0
                                    ThereIsNumericValue = False
                                    For RowKey = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                        QueryMeasureResult = Nothing
                                        QueryMeasureTemp = Nothing
                                        If Not .GetUserData(RowKey, ColKey) Is Nothing Then
                                            If .GetUserData(RowKey, ColKey).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then QueryMeasureResult = _
                                                CType(.GetUserData(RowKey, ColKey), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                            If Not QueryMeasureResult Is Nothing Then
                                                If Not QueryMeasureResult.CellIsNull Then
                                                    QueryMeasureTemp = GetFastQueryMeasure(MyGridControl, RowKey, ColKey)
                                                End If
                                            End If
                                            ' Matching on measure name keeps each total row to a
                                            ' single measure.
                                            If Not QueryMeasureTemp Is Nothing AndAlso QueryMeasureTemp.MeasureName.Equals(Me.QueryMeasures.Item(MeasureCounter).MeasureName) Then
                                                If QueryMeasureTemp.IsNumeric Then
                                                    ThereIsNumericValue = True
                                                    ColTotalValue = ColTotalValue + CDbl(QueryMeasureResult.CellValue)
                                                End If
                                            End If
                                        End If
                                    Next

                                    If ThereIsNumericValue Then
                                        Try
                                            ' The total is written only when the measure itself is
                                            ' numeric. Otherwise the cell holds no Double and is
                                            ' blanked by the final pass.
                                            If Me.QueryMeasures(MeasureCounter).IsNumeric Then
                                                ' The total row for measure k is mvarRowCount +
                                                ' mvarFixedRowCount + k. This is the same row that
                                                ' received the "Rank for" caption above.
                                                .Item(mvarRowCount + mvarFixedRowCount + MeasureCounter, ColKey) = ColTotalValue
                                                .SetUserData(mvarRowCount + mvarFixedRowCount + MeasureCounter, ColKey, ColTotalValue)
                                            End If
                                        Catch ex As Exception
                                            MessageBox.Show("1")
                                        End Try
                                    End If
                                    ' The bottom style is applied to every total cell, whether or
                                    ' not a total was written.
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount + MeasureCounter, ColKey, MyCellStyleQueryBottom)
                                Next

                            Next
                        Catch ex As Exception
                            ' Exit Select leaves the branch, skipping the ranking of totals and
                            ' SetFiltersOnGridOff. Redraw is still switched back on after the
                            ' Select.
                            MessageBox.Show("Rank - Fill Bottom", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Select
                        End Try

                        ' This range covers only the per-measure total rows added at the bottom.
                        For RowKey = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                            Dim rankSetterCollection As New QueryStaticResult.RankSetters
                            ThereIsNumericValue = False
                            For ColKey = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                                Dim rankSetter As New QueryStaticResult.RankSetter()
                                rankSetter.Index = ColKey
                                If Not .GetUserData(RowKey, ColKey) Is Nothing Then

                                    ' Only the Double totals written above are ranked. Columns
                                    ' with no numeric total are blanked, provided the row has at
                                    ' least one total.
                                    If .GetUserData(RowKey, ColKey).GetType Is GetType(Double) Then
                                        ThereIsNumericValue = True
                                        rankSetter.IsNull = False
                                        rankSetter.Value = CDbl(.GetUserData(RowKey, ColKey))
                                    End If
                                End If
                                rankSetterCollection.Add(rankSetter)
                            Next
                            If ThereIsNumericValue AndAlso rankSetterCollection.Count > 0 Then

                                rankSetterCollection.Sort(New RankComparer())
                                Dim rank As Integer = 1
                                ' Ranks are counted across columns within one total row, using the
                                ' same descending walk as the earlier passes.
                                For ColKey = rankSetterCollection.Count - 1 To 0 Step -1
                                    If Not rankSetterCollection.Item(ColKey).IsNull AndAlso rankSetterCollection.Item(ColKey).Rank = 0 Then
                                        rankSetterCollection.Item(ColKey).Rank = rank
                                        rankSetterCollection.Item(ColKey).SetRankForFamily(rankSetterCollection)
                                        rank += 1
                                    End If
                                Next

                                Dim rankCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

                                For Each rankSetter As QueryStaticResult.RankSetter In rankSetterCollection
                                    If Not rankSetter.IsNull Then
                                        .Item(RowKey, rankSetter.Index) = rankSetter.Rank
                                        rankCellStyle = .GetCellStyle(RowKey, rankSetter.Index)
                                        If rankCellStyle Is Nothing Then
                                            ' The style name uses QueryMeasureTemp as it was left
                                            ' by the totals pass, that is, the measure of the last
                                            ' cell examined. A newly added style is based on the
                                            ' bottom style, so it keeps the look of the total row.
                                            If Not .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName) Is Nothing Then
                                                rankCellStyle = .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                            Else
                                                rankCellStyle = .Styles.Add("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName, MyCellStyleQueryBottom)
                                            End If
                                        End If
                                        rankCellStyle.Format = "#,###"
                                        .SetCellStyle(RowKey, rankSetter.Index, rankCellStyle)
                                    Else

                                        ' Columns without a total are emptied but styled like the
                                        ' ranked cells in the same row.
                                        .Item(RowKey, rankSetter.Index) = ""
                                        rankCellStyle = .GetCellStyle(RowKey, rankSetter.Index)
                                        If rankCellStyle Is Nothing Then
                                            If Not .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName) Is Nothing Then
                                                rankCellStyle = .Styles.Item("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName)
                                            Else
                                                rankCellStyle = .Styles.Add("This_diss_data_rank_s_" & QueryMeasureTemp.MeasureName, MyCellStyleQueryBottom)
                                            End If
                                        End If
                                        rankCellStyle.Format = "#,###"
                                        .SetCellStyle(RowKey, rankSetter.Index, rankCellStyle)

                                    End If
                                Next
                                rankSetterCollection.Clear()
                                rankSetterCollection = Nothing

                            End If

                        Next

                        ' This branch ends by switching filters off, while the columns branch ends
                        ' by switching them on and applying its filter formatting.
                        SetFiltersOnGridOff(MyGridControl)
                    End With

                Catch ex As Exception
                    MessageBox.Show("Error Rank -Measures in rows", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

        End Select

        ' Runs after either branch, including after a caught error or an Exit Select, so the grid
        ' repaints once with all passes applied.
        MyGridControl.Redraw = True


    End Sub

End Class
End Namespace
