' Fills a C1FlexGrid, whose data positions already carry query Cell objects as user data, with a
' difference view. For each measure, consecutive cells along a line are replaced by the change
' from the cell before, while the first cell keeps its own value. MeasuresAxisPosition picks the
' layout. With 0, each data row is a line read left to right and a totals row is appended; with 1,
' each data column is a line read top to bottom and a totals column is appended. Each layout runs
' two passes per measure: the data cells are captured into DifferenceSetter lists and rewritten,
' then line totals are written and turned into changes in the same way. Derived styles are created
' once per name in the grid's style collection and reused, and painting stays suspended until the
' work is done.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.CP3.Expressions.ExpressionOperands

Imports CubesPlayerResizeBar.ResizeBar

Imports Microsoft.AnalysisServices.AdomdClient

#End Region

#Region "QueryTableResult class"

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


    Partial Public Class QueryTableResult
        Inherits QueryResult

#Region "Display Show Difference Data Fast"


        ''' <summary>
        ''' Rebuilds the difference view in place on the given grid. Measure membership and values
        ''' are read only from the Cell objects in the grid's user data, so those must be in place
        ''' before this runs. The grid is sized first, then the work branches on
        ''' MeasuresAxisPosition. An exception inside either branch is handed to ErrorMessage
        ''' instead of being propagated, and redraw is switched back on afterwards.
        ''' </summary>
        Friend Sub ShowDifferenceDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

            Dim CellStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DifBottomStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DifRightStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DifferenceData As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim DifRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
            Dim ExtraColumnStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FirstValueStyle As C1.Win.C1FlexGrid.CellStyle
            ' Style of the position-0 totals row, looked up or created per measure in the second
            ' pass.
            Dim RowSum As C1.Win.C1FlexGrid.CellStyle


            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim l As Integer
            ' Cursors over a DifferenceSetter list: This is the earlier cell, Next the later cell
            ' whose grid item gets overwritten, and Last the first cell of a full line, which
            ' keeps its own value.
            Dim DifferenceSetterNext As DifferenceSetter
            Dim DifferenceSetterThis As DifferenceSetter
            Dim DifferenceSetterLast As DifferenceSetter
            Dim TotalRows As Integer
            ' Value about to be written to a cell: a captured first value, a ratio such as 0.25
            ' for a rise of a quarter, -1 for a drop to zero, or NaN when the previous value is
            ' zero.
            Dim SumRange As Double
            Dim DataChanged As Boolean
            Dim ColumnFixedCount As Integer
            Dim MeasureDone As Boolean
            Dim CellValue As Cell
            Dim QMeasure As QueryMeasure
            Dim SumValue As Double
            ' Ordered DifferenceSetter entries of one measure along one line. Adjacent entries are
            ' compared, so the order they are added in is the order of comparison.
            Dim myarraylist As ArrayList


            ' Without a column axis there is nothing to lay out. Otherwise both totals counts are
            ' reset first, so a MeasuresAxisPosition other than 0 or 1 sizes the grid with no
            ' totals line at all.
            If mvarColumnAxis Is Nothing Then
                Return
            Else
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
            End If


            If mvarColumnAxis Is Nothing Then
                Exit Sub
            End If


            ' Position 0 reserves one totals row below the data and position 1 one totals column
            ' to its right. These counts size the grid and also bound every data loop below, which
            ' stop just before the totals line.
            Select Case Me.MeasuresAxisPosition
                Case 0
                    mvarSumRowCount = 1
                    mvarSumColumnCount = 0
                Case 1
                    mvarSumRowCount = 0
                    mvarSumColumnCount = 1
            End Select

            With MyGridControl

                ' Example for position 0: 8 data columns and 1 fixed column give 9 columns; 10
                ' data rows, 2 fixed rows and the totals row give 13 rows. The totals row index
                ' mvarRowCount + mvarFixedRowCount is then 12, the last row.
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount

            End With

            ' Named base styles are built before branching. DifBottomStyle is the base every
            ' totals style is copied from, CellStyle is passed as the header style for position 0,
            ' and ExtraColumnStyle is passed as the header style for position 1.
            DifBottomStyle = StyleBottom(MyGridControl, "QueryDifferenceBottomStyle")
            DifRightStyle = StyleRight(MyGridControl, "QueryDifferenceRightStyle")
            DifRightBottomStyle = StyleRightBottom(MyGridControl, "QueryDifferenceRightBottomStyle")
            ExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
            CellStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

            Select Case Me.MeasuresAxisPosition
                Case 0


                    ' Position 0: each data row is one line, and a measure's cells are compared
                    ' from left to right across it.
                    Try

                        With MyGridControl

                            ' Painting is suspended while many items and styles change. It is
                            ' turned back on in the Catch below and after the Select.
                            .Redraw = False

                            AllowMerge(MyGridControl)

                            ' The filtered-view formatting is applied in mode "D" before any value
                            ' is rewritten, and the fixed columns receive the localized difference
                            ' caption.
                            SetPartialViewFilterFormatedView(MyGridControl, "D")
                            MeasuresInCOLSsetFixedCols(MyGridControl, CellStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE)

                            ' First pass: for every measure and every data row, collect that
                            ' measure's cells from left to right, then rewrite each one as the
                            ' change relative to the cell before it.
                            For i = 0 To Me.QueryMeasures.Count - 1

                                TotalRows = mvarFixedRowCount

                                ' Rows run from the first row after the fixed header rows up to
                                ' the row before the totals row.
                                For j = TotalRows To .Rows.Count - mvarSumRowCount - 1

                                    myarraylist = New ArrayList

                                    ' Columns cover the data columns only. In this branch the
                                    ' totals column count is zero, so the last grid column is
                                    ' included.
                                    For k = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                        CellValue = Nothing
                                        QMeasure = Nothing

                                        ' Only user data whose runtime type is exactly Cell is
                                        ' used. Anything else leaves CellValue as Nothing.
                                        If Not .GetUserData(j, k) Is Nothing AndAlso .GetUserData(j, k).GetType() Is GetType(Cell) Then

                                            CellValue = DirectCast(.GetUserData(j, k), Cell)

                                        End If

                                        ' The empty If acts as a probe. When CellValue is Nothing,
                                        ' reading Value throws, the exception is swallowed and
                                        ' Continue For moves to the next column, so positions
                                        ' without a Cell never reach the list.
                                        Try
                                            If Not CellValue.Value Is Nothing Then
                                            End If
                                        Catch exval As Exception
                                            Continue For
                                        End Try

                                        ' The measure is resolved from the grid position for any
                                        ' Cell present, including one whose Value is Nothing. Such
                                        ' a cell still joins the list and is valued as zero below.
                                        If Not CellValue Is Nothing AndAlso Not CellValue.Value Is Nothing Then
                                            QMeasure = GetFastQueryMeasure(MyGridControl, j, k)
                                        ElseIf Not CellValue Is Nothing Then
                                            QMeasure = GetFastQueryMeasure(MyGridControl, j, k)
                                        End If

                                        ' Cells of other measures are ignored, so a measure's
                                        ' cells are compared only with cells of the same measure
                                        ' even when measures are interleaved across columns. The
                                        ' names are compared with String.Equals, which is
                                        ' case-sensitive.
                                        If Not QMeasure Is Nothing AndAlso QMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then


                                            ' Row, column and value are captured before anything
                                            ' is overwritten. The ratio loops read these captured
                                            ' values, not the grid, so rewriting an earlier cell
                                            ' does not change the next comparison.
                                            DifferenceSetterThis = New DifferenceSetter
                                            DifferenceSetterThis.Row = j
                                            DifferenceSetterThis.Column = k

                                            If QMeasure.IsNumeric Then
                                                If Not (CellValue.Value Is Nothing) Then
                                                    ' The value is converted with CType. A value that
                                                    ' cannot become a Double throws, which ends the
                                                    ' whole branch in the Catch below.
                                                    DifferenceSetterThis.Value = CType(CellValue.Value, Double)
                                                Else
                                                    ' An empty numeric cell counts as zero. The cell
                                                    ' after it then gets NaN and is cleared, and the
                                                    ' cell itself becomes -1, shown as -100.00%, when
                                                    ' the one before it is non-zero.
                                                    DifferenceSetterThis.Value = 0
                                                End If
                                            End If

                                            myarraylist.Add(DifferenceSetterThis)

                                        End If


                                    Next k



                                    ' A line with a single matching cell has nothing to compare,
                                    ' so that cell keeps whatever the grid already shows.
                                    If myarraylist.Count > 1 Then


                                        ' A full line holds mvarColumnCount / QueryMeasures.Count
                                        ' cells of the measure. The / operator yields a Double, so
                                        ' 12 columns and 3 measures make a line of 4 match. With
                                        ' 10 columns and 3 measures the target is 3.33, and the
                                        ' Else branch runs for every line.
                                        If myarraylist.Count = mvarColumnCount / Me.QueryMeasures.Count Then

                                            ' In a full line the first entry keeps its own value.
                                            ' It is written back as the captured number, and
                                            ' GetAndSetFirstCSDifference receives the "My_Style_"
                                            ' prefix together with that cell's position and
                                            ' measure.
                                            DifferenceSetterLast = CType(myarraylist(0), DifferenceSetter)

                                            If Not DifferenceSetterLast Is Nothing Then

                                                SumRange = DifferenceSetterLast.Value

                                                If Me.QueryMeasures(i).IsNumeric Then


                                                    ' Double.Equals treats NaN as equal to NaN, unlike
                                                    ' the = operator, so this test does catch NaN. A NaN
                                                    ' value clears the cell instead of showing it.
                                                    If SumRange.Equals(System.Double.NaN) Then
                                                        .Item(DifferenceSetterLast.Row, DifferenceSetterLast.Column) = Nothing
                                                    Else
                                                        .Item(DifferenceSetterLast.Row, DifferenceSetterLast.Column) = SumRange
                                                    End If

                                                End If


                                                GetAndSetFirstCSDifference(MyGridControl, Me.QueryMeasures(i), DifferenceSetterLast.Row, DifferenceSetterLast.Column, "My_Style_")

                                            End If

                                            ' Entry l is compared with entry l-1 and written over
                                            ' entry l, so entry 0 is never overwritten here.
                                            ' Example: captured values 200, 250 and 0 leave 200,
                                            ' then write 0.25, then -1.
                                            For l = 1 To myarraylist.Count - 1
                                                Dim RatioStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                    ' Change rules: a previous value of zero gives NaN,
                                                    ' which clears the cell; a current value of zero
                                                    ' gives -1; otherwise the result is current/previous
                                                    ' - 1. For example, 80 after 100 gives -0.2, shown
                                                    ' as -20.00%.
                                                    If DifferenceSetterThis.Value <> 0.0# Then
                                                        If DifferenceSetterNext.Value <> 0.0# Then
                                                            SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                        Else
                                                            SumRange = -1
                                                        End If
                                                    Else
                                                        SumRange = System.Double.NaN
                                                    End If

                                                    ' The cell's present style is read so that the
                                                    ' percent style can be derived from it. The derived
                                                    ' style keeps the source style's other settings and
                                                    ' changes only the format.
                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If SumRange.Equals(System.Double.NaN) Then
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                    Else
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                    End If

                                                    If Not tempstyle Is Nothing Then

                                                        ' One percent style is kept for each combination of
                                                        ' source style name and measure name. An existing
                                                        ' one is reused and a missing one is added from the
                                                        ' cell's style. Either way its format is reset to
                                                        ' two-decimal percent before it is applied.
                                                        If Not .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            RatioStyle = .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            RatioStyle = .Styles.Add("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If

                                                        RatioStyle.Format = "0.00%"
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, RatioStyle)

                                                    End If

                                                End If

                                            Next l


                                        Else

                                            ' Partial line: the loop runs exactly once, with This
                                            ' and Next both on entry 0. The first cell keeps its
                                            ' captured value and gets a style carrying the
                                            ' measure's own format string rather than a percent
                                            ' format.
                                            For l = 1 To 1

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l - 1), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                    SumRange = DifferenceSetterNext.Value

                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If Me.QueryMeasures(i).IsNumeric Then

                                                        If SumRange.Equals(System.Double.NaN) Then
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                        Else
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                        End If

                                                    Else

                                                    End If

                                                    If Not tempstyle Is Nothing Then

                                                        ' The first-value style name joins a fixed prefix,
                                                        ' the cell's current style name and the measure
                                                        ' name. Cells that started with different styles
                                                        ' therefore keep separate derived styles.
                                                        If Not .Styles("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            FirstValueStyle = .Styles("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            FirstValueStyle = .Styles.Add("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If

                                                        FirstValueStyle.Format = Me.QueryMeasures(i).FormatStringToUse
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, FirstValueStyle)

                                                    End If

                                                End If

                                            Next l


                                            ' Every later entry then becomes its change against
                                            ' the entry before it, using the same zero and NaN
                                            ' rules as in the full-line case.
                                            For l = 1 To myarraylist.Count - 1
                                                Dim RatioStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then


                                                    If DifferenceSetterThis.Value <> 0 Then
                                                        If DifferenceSetterNext.Value <> 0 Then

                                                            SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1

                                                        Else
                                                            SumRange = -1
                                                        End If
                                                    Else
                                                        SumRange = System.Double.NaN
                                                    End If

                                                    ' The change is written here before the style is
                                                    ' read. It is written again below only for numeric
                                                    ' measures, so for a non-numeric measure this first
                                                    ' write is the one that remains.
                                                    If SumRange.Equals(System.Double.NaN) Then
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                    Else
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                    End If

                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If Me.QueryMeasures(i).IsNumeric Then

                                                        If SumRange.Equals(System.Double.NaN) Then
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                        Else
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                        End If


                                                    End If

                                                    If Not tempstyle Is Nothing Then

                                                        If Not .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            RatioStyle = .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            RatioStyle = .Styles.Add("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If
                                                        RatioStyle.Format = "0.00%"
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, RatioStyle)

                                                    End If

                                                End If

                                            Next l

                                        End If

                                    End If

                                Next j

                            Next i




                            ' Second pass, totals. For each measure, every data column is summed
                            ' down the visible data rows and the sum goes into the totals row. The
                            ' sums are then turned into changes between consecutive columns.
                            For i = 0 To Me.QueryMeasures.Count - 1

                                TotalRows = mvarFixedRowCount


                                ' One list per measure gathers that measure's column totals from
                                ' left to right.
                                myarraylist = New ArrayList

                                For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                    ' MeasureDone records whether the column contains this measure
                                    ' at all. Columns of other measures get no total and no list
                                    ' entry for it.
                                    SumValue = 0
                                    MeasureDone = False

                                    For k = TotalRows To .Rows.Count - mvarSumRowCount - 1

                                        CellValue = Nothing
                                        QMeasure = Nothing

                                        ' Hidden rows are skipped, so the totals follow the rows
                                        ' that the filters leave visible.
                                        If Not .Rows(k).Visible Then
                                            Continue For
                                        End If

                                        ' The loop variables swap roles here: k is the row and j
                                        ' the column.
                                        If Not .GetUserData(k, j) Is Nothing AndAlso .GetUserData(k, j).GetType() Is GetType(Cell) Then

                                            CellValue = DirectCast(.GetUserData(k, j), Cell)

                                        End If

                                        Try
                                            If Not CellValue.Value Is Nothing Then
                                            End If
                                        Catch exval As Exception
                                            Continue For
                                        End Try

                                        ' The measure is looked up only for Cells that hold a
                                        ' value, so empty positions add nothing to the total.
                                        If Not CellValue Is Nothing AndAlso Not CellValue.Value Is Nothing Then
                                            QMeasure = GetFastQueryMeasure(MyGridControl, k, j)
                                        End If

                                        If Not QMeasure Is Nothing AndAlso QMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then
                                            MeasureDone = True
                                            If QMeasure.IsNumeric Then
                                                ' The sum is built from the Cell values kept in user
                                                ' data, not from the grid items that the first pass
                                                ' rewrote as percentages.
                                                SumValue += CType(CellValue.Value, Double)
                                            End If
                                        End If

                                    Next k


                                    If MeasureDone Then

                                        ' The first QueryMeasures.Count data columns keep the
                                        ' measure's own format for their totals. Later columns are
                                        ' formatted as percent because their totals become changes
                                        ' below. Example: with 1 fixed column and 2 measures,
                                        ' columns 1 and 2 use the measure format.
                                        If (j < mvarFixedColumnCount + Me.QueryMeasures.Count) Then

                                            RowSum = Nothing

                                            If Not .Styles("This_This_data_Diff_SBot_" & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                RowSum = .Styles("This_This_data_Diff_SBot_" & Me.QueryMeasures(i).MeasureName)

                                            Else
                                                ' Totals styles are derived from DifBottomStyle and
                                                ' cached under the measure name, so later runs reuse
                                                ' them and only their format is refreshed.
                                                RowSum = .Styles.Add("This_This_data_Diff_SBot_" & Me.QueryMeasures(i).MeasureName, DifBottomStyle)
                                            End If

                                            RowSum.Format = Me.QueryMeasures(i).FormatStringToUse

                                        Else

                                            RowSum = Nothing

                                            If Not .Styles("This_This_data_Diff_All_" & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                RowSum = .Styles("This_This_data_Diff_All_" & Me.QueryMeasures(i).MeasureName)

                                            Else
                                                RowSum = .Styles.Add("This_This_data_Diff_All_" & Me.QueryMeasures(i).MeasureName, DifBottomStyle)
                                            End If

                                            RowSum.Format = "0.00%"

                                        End If

                                        ' The sum is displayed only for numeric measures. A list
                                        ' entry is still added for a non-numeric measure, and it
                                        ' carries a sum of zero.
                                        If Me.QueryMeasures(i).IsNumeric Then
                                            .Item(mvarRowCount + mvarFixedRowCount, j) = SumValue
                                        End If

                                        DifferenceSetterThis = New DifferenceSetter
                                        DifferenceSetterThis.Row = mvarRowCount + mvarFixedRowCount
                                        DifferenceSetterThis.Column = j
                                        DifferenceSetterThis.Value = SumValue


                                        myarraylist.Add(DifferenceSetterThis)
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount, j, RowSum)

                                        ' The totals row is made taller when the style's font
                                        ' height plus RowHeightConstant needs more room. It is
                                        ' never made shorter here.
                                        If RowSum.Font.Height + RowHeightConstant > .Rows(mvarRowCount + mvarFixedRowCount).Height Then

                                            .Rows(mvarRowCount + mvarFixedRowCount).Height = RowSum.Font.Height + RowHeightConstant

                                        End If

                                    End If

                                Next j

                                ' With at least two column totals, each total after the first is
                                ' replaced by its change from the previous total, using the same
                                ' zero and NaN rules as the data cells. Example: totals 400 then
                                ' 500 leave 400 and write 0.25. No style is touched, because the
                                ' percent styles were assigned when the totals were written.
                                If myarraylist.Count > 1 Then


                                    If myarraylist.Count = mvarColumnCount / Me.QueryMeasures.Count Then
                                        For l = 1 To myarraylist.Count - 1

                                            DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                            DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                            If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                If DifferenceSetterThis.Value <> 0.0# Then
                                                    If DifferenceSetterNext.Value <> 0.0# Then
                                                        SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                    Else
                                                        SumRange = -1
                                                    End If
                                                Else
                                                    SumRange = System.Double.NaN
                                                End If

                                                If SumRange.Equals(System.Double.NaN) Then
                                                    .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                Else
                                                    .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                End If


                                            End If

                                        Next l

                                    Else

                                        For l = 1 To myarraylist.Count - 1

                                            DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                            DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                            If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                If DifferenceSetterThis.Value <> 0.0# Then
                                                    If DifferenceSetterNext.Value <> 0.0# Then
                                                        SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                    Else
                                                        SumRange = -1
                                                    End If
                                                Else
                                                    SumRange = System.Double.NaN
                                                End If

                                                If SumRange.Equals(System.Double.NaN) Then
                                                    .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                Else
                                                    .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                End If

                                            End If

                                        Next l

                                    End If

                                End If

                            Next i

                        End With

                        ' Grid filters are switched on through SetFiltersOnGridOn only after all
                        ' values and styles are in place.
                        SetFiltersOnGridOn(MyGridControl)

                    Catch exsortdata As Exception

                        ' Any exception in this branch skips the remaining work, is reported with
                        ' the "Axis 0" tag, and restores redraw so the grid is not left frozen.
                        ErrorMessage("Difference - Fast View", exsortdata.Message, "Axis 0")
                        MyGridControl.Redraw = True

                    End Try

                ' Position 1: each data column is one line, and a measure's cells are compared
                ' from top to bottom down it. Totals go into the appended column on the right.
                Case 1

                    Try

                        With MyGridControl

                            .Redraw = False

                            AllowMerge(MyGridControl)

                            ' The fixed rows receive the localized difference caption and the
                            ' extra column header style before any data is rewritten.
                            MeasuresInROWSsetFixedRows(MyGridControl, ExtraColumnStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE)

                            For i = 0 To Me.QueryMeasures.Count - 1


                                TotalRows = mvarFixedRowCount


                                ' The first pass mirrors position 0 with the loops turned: j walks
                                ' the data columns and k the data rows inside each column.
                                For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                    SumValue = 0
                                    ColumnFixedCount = 0
                                    DataChanged = False
                                    MeasureDone = False


                                    ' A fresh list for each measure and column holds that
                                    ' measure's cells in top-to-bottom order.
                                    myarraylist = New ArrayList

                                    For k = TotalRows To .Rows.Count - mvarSumRowCount - 1

                                        CellValue = Nothing
                                        QMeasure = Nothing


                                        If Not .GetUserData(k, j) Is Nothing AndAlso .GetUserData(k, j).GetType() Is GetType(Cell) Then

                                            CellValue = DirectCast(.GetUserData(k, j), Cell)

                                        End If

                                        Try
                                            If Not CellValue.Value Is Nothing Then
                                            End If
                                        Catch exval As Exception
                                            Continue For
                                        End Try

                                        ' Only Cells holding a value are looked up. Empty
                                        ' positions therefore never enter the list, whereas in
                                        ' position 0 they count as zero.
                                        If Not CellValue Is Nothing AndAlso Not CellValue.Value Is Nothing Then
                                            QMeasure = GetFastQueryMeasure(MyGridControl, k, j)
                                        End If

                                        If Not QMeasure Is Nothing AndAlso QMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then

                                            DifferenceSetterThis = New DifferenceSetter

                                            DifferenceSetterThis.Row = k
                                            DifferenceSetterThis.Column = j

                                            ' The lookup above requires a non-Nothing value, so a
                                            ' value is present to convert here. A value that
                                            ' cannot convert to Double still throws into the
                                            ' Catch.
                                            If QMeasure.IsNumeric Then
                                                DifferenceSetterThis.Value = CType(CellValue.Value, Double)
                                            End If

                                            myarraylist.Add(DifferenceSetterThis)
                                        End If

                                    Next k

                                    If myarraylist.Count > 1 Then


                                        ' A full column holds mvarRowCount / QueryMeasures.Count
                                        ' cells of the measure; for example, 12 rows and 4
                                        ' measures give 3. Both outcomes style the first cell with
                                        ' the measure format and turn the rest into percent
                                        ' changes.
                                        If myarraylist.Count = mvarRowCount / Me.QueryMeasures.Count Then

                                            ' Runs once, with This and Next both on entry 0. The
                                            ' first cell is rewritten with its captured value and
                                            ' styled with the measure's format string.
                                            For l = 1 To 1

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l - 1), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                    SumRange = DifferenceSetterNext.Value

                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If Me.QueryMeasures(i).IsNumeric Then

                                                        If SumRange.Equals(System.Double.NaN) Then
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                        Else
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                        End If

                                                    End If

                                                    If Not tempstyle Is Nothing Then

                                                        If Not .Styles("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            FirstValueStyle = .Styles("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            FirstValueStyle = .Styles.Add("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If


                                                        FirstValueStyle.Format = Me.QueryMeasures(i).FormatStringToUse
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, FirstValueStyle)


                                                    End If

                                                End If

                                            Next l


                                            ' Each later cell becomes its change against the cell
                                            ' above it. For non-numeric measures no value is
                                            ' written, but the percent style is still applied.
                                            For l = 1 To myarraylist.Count - 1
                                                Dim RatioStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                    If DifferenceSetterThis.Value <> 0.0# Then
                                                        If DifferenceSetterNext.Value <> 0.0# Then
                                                            SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                        Else
                                                            SumRange = -1
                                                        End If
                                                    Else
                                                        SumRange = System.Double.NaN
                                                    End If

                                                    If Me.QueryMeasures(i).IsNumeric Then

                                                        If SumRange.Equals(System.Double.NaN) Then
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                        Else
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                        End If

                                                    End If


                                                    ' The style is read after the value is written. The
                                                    ' derived percent style is cached under the source
                                                    ' style name plus the measure name, as in position
                                                    ' 0.
                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If Not tempstyle Is Nothing Then

                                                        If Not .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            RatioStyle = .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            RatioStyle = .Styles.Add("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If
                                                        RatioStyle.Format = "0.00%"
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, RatioStyle)

                                                    End If

                                                End If

                                            Next l


                                        Else

                                            For l = 1 To 1

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l - 1), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                    SumRange = DifferenceSetterNext.Value

                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If Me.QueryMeasures(i).IsNumeric Then

                                                        If SumRange.Equals(System.Double.NaN) Then
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                        Else
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                        End If

                                                    End If

                                                    If Not tempstyle Is Nothing Then

                                                        If Not .Styles("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            FirstValueStyle = .Styles("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            FirstValueStyle = .Styles.Add("This_This_data_Diff_SBot_First_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If

                                                        FirstValueStyle.Format = Me.QueryMeasures(i).FormatStringToUse
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, FirstValueStyle)

                                                    End If

                                                End If

                                            Next l


                                            For l = 1 To myarraylist.Count - 1

                                                Dim RatioStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

                                                DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                                DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                                If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                    If DifferenceSetterThis.Value <> 0 Then
                                                        If DifferenceSetterNext.Value <> 0 Then
                                                            SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                        Else
                                                            SumRange = -1
                                                        End If
                                                    Else
                                                        SumRange = System.Double.NaN
                                                    End If

                                                    If Me.QueryMeasures(i).IsNumeric Then

                                                        If SumRange.Equals(System.Double.NaN) Then
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                        Else
                                                            .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                        End If

                                                    End If


                                                    Dim tempstyle As C1.Win.C1FlexGrid.CellStyle = .GetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column)

                                                    If Not tempstyle Is Nothing Then

                                                        If Not .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                            RatioStyle = .Styles("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName)

                                                        Else
                                                            RatioStyle = .Styles.Add("First_And_Second_" & tempstyle.Name & Me.QueryMeasures(i).MeasureName, tempstyle)
                                                        End If
                                                        RatioStyle.Format = "0.00%"
                                                        .SetCellStyle(DifferenceSetterNext.Row, DifferenceSetterNext.Column, RatioStyle)

                                                    End If

                                                End If

                                            Next l

                                        End If

                                    End If

                                Next j

                            Next i


                            ' Second pass for position 1. For each data row, the measure's cells
                            ' are summed across all data columns into the totals column. The row
                            ' totals are then turned into changes between consecutive rows.
                            For i = 0 To Me.QueryMeasures.Count - 1

                                TotalRows = mvarFixedRowCount

                                myarraylist = New ArrayList

                                For j = TotalRows To .Rows.Count - mvarSumRowCount - 1

                                    SumValue = 0
                                    ColumnFixedCount = 0
                                    DataChanged = False
                                    MeasureDone = False

                                    ' Here j is the row and k the column. Only Cells with a value
                                    ' are looked up, so empty positions add nothing to the sum.
                                    For k = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                        CellValue = Nothing
                                        QMeasure = Nothing

                                        If Not .GetUserData(j, k) Is Nothing AndAlso .GetUserData(j, k).GetType() Is GetType(Cell) Then

                                            CellValue = DirectCast(.GetUserData(j, k), Cell)

                                        End If

                                        Try
                                            If Not CellValue.Value Is Nothing Then
                                            End If
                                        Catch exval As Exception
                                            Continue For
                                        End Try

                                        If Not CellValue Is Nothing AndAlso Not CellValue.Value Is Nothing Then

                                            QMeasure = GetFastQueryMeasure(MyGridControl, j, k)

                                        End If

                                        If Not QMeasure Is Nothing AndAlso QMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then
                                            MeasureDone = True
                                            If QMeasure.IsNumeric Then
                                                ' The sum uses the original Cell values from user
                                                ' data, not the percentages the first pass put into
                                                ' the grid items.
                                                SumValue += CType(CellValue.Value, Double)
                                            End If
                                        End If

                                    Next k

                                    If MeasureDone Then

                                        ' The first QueryMeasures.Count data rows keep the
                                        ' measure's format for their totals, and later rows use
                                        ' percent. Example: with 2 fixed rows and 3 measures, rows
                                        ' 2 to 4 use the measure format.
                                        If (j < mvarFixedRowCount + Me.QueryMeasures.Count) Then

                                            ' CellStyle is reused as a working variable here,
                                            ' because the header style it held has already been
                                            ' applied. The style it ends up with is cached under a
                                            ' name that includes "114" and the measure name.
                                            CellStyle = DifBottomStyle

                                            If Not .Styles("This_This_data_Diff_SBot114_" & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                CellStyle = .Styles("This_This_data_Diff_SBot114_" & Me.QueryMeasures(i).MeasureName)

                                            Else
                                                CellStyle = .Styles.Add("This_This_data_Diff_SBot114_" & Me.QueryMeasures(i).MeasureName, DifBottomStyle)
                                            End If

                                            CellStyle.Format = Me.QueryMeasures(i).FormatStringToUse

                                        Else

                                            CellStyle = DifBottomStyle

                                            If Not .Styles("This_This_data_Diff_All114_" & Me.QueryMeasures(i).MeasureName) Is Nothing Then

                                                CellStyle = .Styles("This_This_data_Diff_All114_" & Me.QueryMeasures(i).MeasureName)

                                            Else
                                                CellStyle = .Styles.Add("This_This_data_Diff_All114_" & Me.QueryMeasures(i).MeasureName, DifBottomStyle)
                                            End If

                                            CellStyle.Format = "0.00%"

                                        End If

                                        If Me.QueryMeasures(i).IsNumeric Then
                                            ' The total goes into the appended column at index
                                            ' mvarColumnCount + mvarFixedColumnCount, which is the
                                            ' last grid column.
                                            .Item(j, mvarColumnCount + mvarFixedColumnCount) = SumValue
                                        End If

                                        DifferenceSetterThis = New DifferenceSetter
                                        DifferenceSetterThis.Row = j
                                        DifferenceSetterThis.Column = mvarColumnCount + mvarFixedColumnCount
                                        DifferenceSetterThis.Value = SumValue


                                        myarraylist.Add(DifferenceSetterThis)
                                        .SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount, CellStyle)

                                        ' The data row grows when the totals style's font plus
                                        ' RowHeightConstant needs more height, and it never
                                        ' shrinks here.
                                        If CellStyle.Font.Height + RowHeightConstant > .Rows(j).Height Then

                                            .Rows(j).Height = CellStyle.Font.Height + RowHeightConstant

                                        End If

                                    End If

                                Next j

                                ' With at least two row totals, each total after the first is
                                ' replaced by its change from the total above it. Only numeric
                                ' measures get the value written, and the styles assigned when the
                                ' totals were written are kept.
                                If myarraylist.Count > 1 Then


                                    If myarraylist.Count = mvarRowCount / Me.QueryMeasures.Count Then

                                        For l = 1 To myarraylist.Count - 1

                                            DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                            DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                            If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                If DifferenceSetterThis.Value <> 0.0# Then
                                                    If DifferenceSetterNext.Value <> 0.0# Then
                                                        SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                    Else
                                                        SumRange = -1
                                                    End If
                                                Else
                                                    SumRange = System.Double.NaN
                                                End If


                                                If Me.QueryMeasures(i).IsNumeric Then

                                                    If SumRange.Equals(System.Double.NaN) Then
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                    Else
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                    End If

                                                End If


                                            End If

                                        Next l

                                    Else

                                        For l = 1 To myarraylist.Count - 1

                                            DifferenceSetterThis = CType(myarraylist(l - 1), DifferenceSetter)
                                            DifferenceSetterNext = CType(myarraylist(l), DifferenceSetter)

                                            If Not DifferenceSetterNext Is Nothing AndAlso Not DifferenceSetterThis Is Nothing Then

                                                If DifferenceSetterThis.Value <> 0.0# Then
                                                    If DifferenceSetterNext.Value <> 0.0# Then
                                                        SumRange = (DifferenceSetterNext.Value / DifferenceSetterThis.Value) - 1
                                                    Else
                                                        SumRange = -1
                                                    End If
                                                Else
                                                    SumRange = System.Double.NaN
                                                End If


                                                If Me.QueryMeasures(i).IsNumeric Then

                                                    If SumRange.Equals(System.Double.NaN) Then
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = Nothing
                                                    Else
                                                        .Item(DifferenceSetterNext.Row, DifferenceSetterNext.Column) = SumRange
                                                    End If

                                                End If


                                            End If

                                        Next l

                                    End If


                                End If

                            Next i

                            ' This branch ends with SetFiltersOnGridOff, whereas position 0 ends
                            ' with SetFiltersOnGridOn.
                            SetFiltersOnGridOff(MyGridControl)

                        End With

                    Catch exsortdata As Exception

                        ' Errors in this branch are reported with the "Axis 1" tag, and redraw is
                        ' restored before the method continues.
                        ErrorMessage("Difference - Fast View", exsortdata.Message, "Axis 1")
                        MyGridControl.Redraw = True

                    End Try

            End Select

            ' Redraw is re-enabled after both branches finish or fail. With an axis position
            ' outside 0 and 1, the resized grid is redrawn without any difference values.
            With MyGridControl
                .Redraw = True
            End With

        End Sub

#End Region

    End Class

End Namespace

#End Region
