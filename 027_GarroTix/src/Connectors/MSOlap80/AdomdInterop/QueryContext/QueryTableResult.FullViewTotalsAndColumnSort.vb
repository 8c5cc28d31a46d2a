' Fills the total rows and total columns of a query result grid in full view, and sorts the grid
' by a column. ShowSummaryBothData sizes the grid for the extra total rows and columns. With
' measures on the columns axis, it first fills per-row totals into the right-hand columns, then
' per-column totals into the bottom row, and last the corner cells, which are built from the
' right-hand totals, so this order matters. The two sort methods store the sorted column and mode
' in shared fields and sort only the data rows, so the total rows stay at the bottom. Afterwards
' they reapply the expanded or collapsed results mode. Every step locates cells through the shared
' counts mvarFixedRowCount, mvarFixedColumnCount, mvarRowCount, mvarColumnCount, mvarSumRowCount
' and mvarSumColumnCount.
#Region "Imports"

Imports GarroTix.ADOMD.Interop.DataObjects.Data
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1_C1Preview = C1.C1Preview

Imports GarroTix.Connectors.MSOlap80.ADOMD.Multidimensional
Imports System.Runtime.InteropServices

Imports GarroTix.CP3.Expressions.ADOMD

Imports GarroTix.Controls
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports System.Drawing.Printing

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "Data Members"

#Region "Variables"

#End Region

#End Region

#Region "Procedures"


        ''' <summary>
        ''' provides data entry for MEASURES I columns with complex aggregation function - global locales
        ''' </summary>
        ''' <param name="ThisGrid"></param>
        ''' <param name="MyStyle"></param>
        ''' <param name="StringFormat"></param>
        ''' <param name="TipOperacije"></param>
        ''' <remarks></remarks>

        Private Sub MeasuresInCOLUMNS_DataRight_FullView(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                                     ByVal MyStyle As CellStyle, _
                                                     ByVal StringFormat As String, _
                                                     Optional ByVal TipOperacije As String = "SUM")
            ' For each measure, walks each visible data row across the data columns and adds up
            ' the original values of the cells that belong to that measure. The row total goes
            ' into that measure's own total column, at index mvarColumnCount +
            ' mvarFixedColumnCount + mi, which assumes the grid was sized as ShowSummaryBothData
            ' does.
            Dim ci, ri, mi As Integer
            Dim DaLiJeNum As Boolean
            Dim MySumaBroja As Double
            Dim MeasName As String = ""
            Dim DaLiJeNeNum As Boolean
            Dim CountNum As Integer
            Dim My_Style As CellStyle = Nothing

            Dim thisTableCell As QueryTableCell

            Dim FilterCount As Integer = 0

            Dim StartRow As Integer

            'Measures I columns for DATA RIGHT for FULL VIEW 
            For mi = 0 To Me.QueryMeasures.Count - 1
                StartRow = mvarFixedRowCount
                ' The row loop stops before the last mvarSumRowCount rows, so the total rows are
                ' never summed into themselves; hidden rows are skipped just below, so totals
                ' reflect only visible rows.
                For ri = StartRow To ThisGrid.Rows.Count - mvarSumRowCount - 1
                    If Not CType(ThisGrid.Rows(ri), C1.Win.C1FlexGrid.RowCol).Visible Then
                        Continue For
                    End If

                    MySumaBroja = 0 : CountNum = 0
                    DaLiJeNum = False
                    DaLiJeNeNum = False
                    ' The column range leaves out the mvarSumColumnCount trailing total columns,
                    ' so a total already written is not added back in.
                    For ci = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                        ' The user data of a data cell holds its QueryTableCell; cells without
                        ' user data, or that belong to another measure, add nothing.
                        thisTableCell = ThisGrid.GetUserData(ri, ci)

                        If thisTableCell IsNot Nothing AndAlso thisTableCell.CellMeasure.Equals(Me.QueryMeasures(mi).MeasureName) Then
                            ' CountNum counts every matching cell, numeric or not, so AVG divides
                            ' by all of them. Example: matching cells 2, 4 and one non-numeric
                            ' cell give SUM 6 and AVG 6 / 3 = 2.
                            CountNum += 1
                            DaLiJeNum = True
                            MeasName = Me.QueryMeasures(mi).MeasureName
                            If thisTableCell.IsNumericCell Then
                                MySumaBroja += CDbl(thisTableCell.ValueOriginal)
                                My_Style = ThisGrid.GetCellStyle(ri, ci)
                                If Not My_Style Is Nothing Then My_Style.Format = Me.QueryMeasures(mi).FormatStringToUse
                                ' The original value is copied into PercentInSet and written back
                                ' as the grid item, so the cell shows the raw Double under the
                                ' measure's FormatStringToUse.
                                thisTableCell.PercentInSet = CDbl(thisTableCell.ValueOriginal)
                                ThisGrid.Item(ri, ci) = CDbl(thisTableCell.ValueOriginal)
                            Else
                                My_Style = ThisGrid.GetCellStyle(ri, ci)
                                If Not My_Style Is Nothing Then My_Style.Format = Me.QueryMeasures(mi).FormatStringToUse
                            End If
                        End If
                    Next

                    ' When no cell in the row matched the measure, neither the value nor the style
                    ' of its total cell is touched.
                    If DaLiJeNum Then
                        ' Only "SUM" and "AVG" are handled here; any other TipOperacije leaves the
                        ' total cells untouched.
                        If TipOperacije = "SUM" Then
                            If Me.QueryMeasures(mi).IsNumeric Then
                                ' The total is stored both as the grid value and as the cell's
                                ' user data, so a total cell's user data is a Double, not a
                                ' QueryTableCell. For a non-numeric measure only the style is set.
                                ThisGrid.Item(ri, mvarColumnCount + mvarFixedColumnCount + mi) = MySumaBroja
                                ThisGrid.SetUserData(ri, mvarColumnCount + mvarFixedColumnCount + mi, MySumaBroja)
                            End If
                            My_Style = ReturnCellStyle(ThisGrid, Me.QueryMeasures(mi), ri, mvarColumnCount + mvarFixedColumnCount + mi, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(ri, mvarColumnCount + mvarFixedColumnCount + mi, My_Style)
                        End If

                        If TipOperacije = "AVG" Then
                            If Me.QueryMeasures(mi).IsNumeric Then
                                ' CountNum is never 0 once DaLiJeNum is True, because both are set
                                ' by the same matching cell.
                                If CountNum <> 0 Then
                                    MySumaBroja = MySumaBroja / CountNum
                                    ThisGrid.Item(ri, mvarColumnCount + mvarFixedColumnCount + mi) = MySumaBroja
                                    ThisGrid.SetUserData(ri, mvarColumnCount + mvarFixedColumnCount + mi, MySumaBroja)
                                End If
                            End If
                            My_Style = ReturnCellStyle(ThisGrid, Me.QueryMeasures(mi), ri, mvarColumnCount + mvarFixedColumnCount + mi, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(ri, mvarColumnCount + mvarFixedColumnCount + mi, My_Style)
                        End If

                    End If

                Next
            Next

            Exit Sub


        End Sub


        ''' <summary>
        ''' provides data entry for MEASURES I columns with complex aggregation function - global locales
        ''' </summary>
        ''' <param name="ThisGrid"></param>
        ''' <param name="MyStyle"></param>
        ''' <param name="StringFormat"></param>
        ''' <param name="TipOperacije"></param>
        ''' <remarks></remarks>

        Private Sub MeasuresInCOLUMNS_DataBottom_FullView(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                                     ByVal MyStyle As CellStyle, _
                                                     ByVal StringFormat As String, _
                                                     Optional ByVal TipOperacije As String = "SUM")
            ' For each measure and each data column, walks the visible data rows from top to
            ' bottom and sums the original values of that measure's cells. The result goes into
            ' the first row after the data, at index mvarRowCount + mvarFixedRowCount. Unlike the
            ' right-hand totals, these totals are not stored as user data.
            Dim ci, ri, mi As Integer
            Dim SumaDoBroj As Double = 0
            Dim DaLiJeNum As Boolean
            Dim MeasName As String = ""
            Dim DaLiJeNeNum As Boolean
            Dim CountNum As Integer
            Dim my_Style As CellStyle = Nothing

            Dim thisTableCell As QueryTableCell
            Dim MySumaBroja As Double

            Dim MyTekVal As String = ""
            Dim MyQM As QueryMeasure = Nothing
            Dim FilterCount As Integer = 0

            Dim StartRow As Integer

            'Measures I columns for DATA BOTTOM for FULL VIEW 
            For mi = 0 To Me.QueryMeasures.Count - 1
                
                StartRow = mvarFixedRowCount
                For ci = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    MySumaBroja = 0 : CountNum = 0
                    DaLiJeNum = False
                    DaLiJeNeNum = False

                    ' Only visible rows above the total rows are scanned, as in the right-hand
                    ' pass.
                    For ri = StartRow To ThisGrid.Rows.Count - mvarSumRowCount - 1

                        If Not CType(ThisGrid.Rows(ri), C1.Win.C1FlexGrid.RowCol).Visible Then
                            Continue For
                        End If

                        thisTableCell = ThisGrid.GetUserData(ri, ci) 'data cell with underneath values

                        ' Empty cells are skipped, but the first non-empty cell of another measure
                        ' ends the scan of this column and keeps only what was summed so far. A
                        ' column whose first non-empty cell belongs to another measure leaves
                        ' DaLiJeNum False and gets nothing from this pass; the pass for its own
                        ' measure fills it.
                        If thisTableCell IsNot Nothing Then
                            If thisTableCell.CellMeasure.Equals(Me.QueryMeasures(mi).MeasureName) Then
                                CountNum += 1
                                DaLiJeNum = True
                                If thisTableCell.IsNumericCell Then
                                    MySumaBroja += CDbl(thisTableCell.ValueOriginal)
                                End If
                            Else
                                Exit For
                            End If
                        End If

                    Next

                    ' The same SUM and AVG rules as in the right-hand pass apply, with CountNum
                    ' counting numeric and non-numeric matching cells alike.
                    If DaLiJeNum Then

                        If TipOperacije = "SUM" Then
                            If Me.QueryMeasures(mi).IsNumeric Then
                                ThisGrid.Item(mvarRowCount + mvarFixedRowCount, ci) = MySumaBroja
                            End If
                            my_Style = ReturnCellStyle(ThisGrid, Me.QueryMeasures(mi), mvarRowCount + mvarFixedRowCount, ci, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, ci, my_Style)
                        End If

                        If TipOperacije = "AVG" Then
                            If Me.QueryMeasures(mi).IsNumeric Then
                                If CountNum <> 0 Then
                                    MySumaBroja = MySumaBroja / CountNum
                                    ThisGrid.Item(mvarRowCount + mvarFixedRowCount, ci) = MySumaBroja
                                End If
                            End If
                            my_Style = ReturnCellStyle(ThisGrid, Me.QueryMeasures(mi), mvarRowCount + mvarFixedRowCount, ci, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, ci, my_Style)
                        End If

                        ' "PSER" skips ReturnCellStyle and applies the MyStyle object passed in
                        ' directly.
                        If TipOperacije = "PSER" Then
                            If Me.QueryMeasures(mi).IsNumeric Then
                                ' A percent-in-series total is always 1, which shows as 100%.
                                ThisGrid.Item(mvarRowCount + mvarFixedRowCount, ci) = 1
                                ' CellStyle is a reference type, so this format is set on the
                                ' caller's style object itself and shows on every other cell that
                                ' object is applied to.
                                MyStyle.Format = "0.00%"
                            End If
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, ci, MyStyle)
                        End If

                    End If

                Next
            Next

            Exit Sub


        End Sub

        ''' <summary>
        ''' provides data entry for MEASURES I columns with complex aggregation function - global locales
        ''' no need to filter with right side grid because it is global cell
        ''' </summary>
        ''' <param name="ThisGrid"></param>
        ''' <param name="MyStyle"></param>
        ''' <param name="StringFormat"></param>
        ''' <param name="TipOperacije"></param>
        ''' <remarks></remarks>

        Private Sub MeasuresInCOLUMNS_DataRightCorner_FullView(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                                     ByVal MyStyle As CellStyle, _
                                                     ByVal StringFormat As String, _
                                                     Optional ByVal TipOperacije As String = "SUM")
            ' For each right-hand total column, adds up the values already written into that
            ' column for the visible data rows and writes the grand total into the bottom total
            ' row. It reads grid items, not user data, so MeasuresInCOLUMNS_DataRight_FullView
            ' must run first.
            Dim ci, ri As Integer
            Dim DaLiJeNum As Boolean
            Dim MeasName As String = ""
            Dim CountNum As Integer
            Dim my_Style As CellStyle = Nothing

            Dim MeasureCellValue As Double
            Dim MyItem As System.Object

            Dim MyTekVal As String
            Dim MyQM As QueryMeasure
            Dim FilterCount As Integer = 0

            Dim StartRow As Integer

            'Measures I columns for DATA RIGHT CORNER for FULL VIEW 
            StartRow = mvarFixedRowCount
            ' The range starts at the first total column, mvarColumnCount + mvarFixedColumnCount,
            ' and runs to the last column of the grid.
            For ci = mvarColumnCount + mvarFixedColumnCount To ThisGrid.Cols.Count - 1
                MeasureCellValue = 0 : CountNum = 0
                DaLiJeNum = False
                For ri = StartRow To ThisGrid.Rows.Count - mvarSumRowCount - 1

                    If Not CType(ThisGrid.Rows(ri), C1.Win.C1FlexGrid.RowCol).Visible Then
                        Continue For
                    End If

                    ' CountNum counts every visible row before the value is checked, so AVG
                    ' divides by the number of visible rows. Example: row totals 10, 20 and one
                    ' empty cell give SUM 30 and AVG 30 / 3 = 10.
                    CountNum += 1
                    MyItem = ThisGrid.Item(ri, ci)
                    ' An empty cell is taken as 0, so it also sets DaLiJeNum while adding nothing
                    ' to the sum.
                    If MyItem Is Nothing Then
                        MyItem = 0
                    End If
                    If CommonRoutines.IsNumericVariant(MyItem) Then
                        DaLiJeNum = True
                        MeasureCellValue += CDbl(MyItem)
                    End If
                Next
                ' The measure is recovered from the header text in the last fixed row of this
                ' column, minus its last three characters; a 10-character header yields its first
                ' 7. A header shorter than three characters, or an empty header item, throws here.
                MyTekVal = ThisGrid.Item(mvarFixedRowCount - 1, ci).ToString.Substring(0, ThisGrid.Item(mvarFixedRowCount - 1, ci).ToString.Length - 3)
                ' The keyed lookup "[Measures].[text]" is tried first; if it yields Nothing, the
                ' text is matched against each measure's caption.
                MyQM = Me.QueryMeasures(String.Format("[Measures].[{0}]", MyTekVal))
                If MyQM Is Nothing Then
                    For Each LoopQM As QueryMeasure In Me.QueryMeasures
                        If MyTekVal = LoopQM.MeasureCaption Then
                            MyQM = LoopQM
                            Exit For
                        End If
                    Next
                End If
                ' Without a matching measure no total is written, and the cell only gets the plain
                ' MyStyle passed in.
                If Not MyQM Is Nothing Then
                    If DaLiJeNum Then

                        If TipOperacije = "SUM" Then
                            If MyQM.IsNumeric Then
                                ThisGrid.Item(mvarRowCount + mvarFixedRowCount, ci) = MeasureCellValue
                            End If
                        End If

                        If TipOperacije = "AVG" Then
                            If CountNum <> 0 Then
                                If MyQM.IsNumeric Then
                                    MeasureCellValue = MeasureCellValue / CountNum
                                    ThisGrid.Item(mvarRowCount + mvarFixedRowCount, ci) = MeasureCellValue
                                End If
                            End If
                        End If

                        ' "PSET" writes 1 for a numeric measure; the style below gets the "0.00%"
                        ' format, so the cell shows 100%.
                        If TipOperacije = "PSET" Then
                            If MyQM.IsNumeric Then
                                ThisGrid.Item(mvarRowCount + mvarFixedRowCount, ci) = 1
                            End If
                        End If

                    End If

                    ' The style is set even when DaLiJeNum is False, so the corner cell is
                    ' formatted even with no total in it.
                    my_Style = ReturnCellStyle(ThisGrid, MyQM, mvarRowCount + mvarFixedRowCount, ci, MyStyle, StringFormat)
                    If TipOperacije = "PSET" Then
                        my_Style.Format = "0.00%"
                    End If
                    ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, ci, my_Style)
                Else
                    ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, ci, MyStyle)
                End If
            Next
            Exit Sub


        End Sub

        ''' <summary>
        ''' Shows the summary row and the summary column with data in full view
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <param name="MyImageList16Olap"></param>
        ''' <remarks></remarks>

        Private Sub ShowSummaryBothData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                               Optional ByRef MyImageList16Olap As ImageList = Nothing)
            Dim ci As Integer
            Dim MeasName As String = ""
            Dim MyStyleBottom As CellStyle
            Dim MyStyleRight As CellStyle
            Dim MyStyleRightBottom As CellStyle
            Dim MyStyleFixedExtraCol As CellStyle
            Dim MyStyleFixedExtraRow As CellStyle

            Dim MyStyle As CellStyle = Nothing

            Dim valSomeSuperValue As Integer = 0

            Try

                ' Without a column axis nothing is done; without a data array, ShowSummaryDataFast
                ' does the work and this method returns.
                If mvarColumnAxis Is Nothing Then
                    Exit Sub
                ElseIf mvarDataArray Is Nothing Then
                    ShowSummaryDataFast(MyGridControl, MyImageList16Olap)
                    Exit Sub
                End If

                ' The total counts are reset, then chosen by axis: measures on columns (0) gives
                ' one total row and one total column per measure; measures on rows (1) gives one
                ' total row per measure and one total column. Any other value leaves both at 0.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                Select Case MeasuresAxisPosition

                Case 0 'Magnitudes en columnas
                    mvarSumRowCount = 1
                    mvarSumColumnCount = Me.QueryMeasures.Count
                Case 1 'Magnitudes en filas
                    mvarSumRowCount = Me.QueryMeasures.Count
                    mvarSumColumnCount = 1
                End Select

                With MyGridControl
                    ' Example: 6 data columns, 1 fixed column and 2 measures on columns give 9
                    ' columns, with totals at indexes 7 and 8. Likewise, 10 data rows and 2 fixed
                    ' rows give 13 rows, with the total row at index 12.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With


                'Estilos para las filas-columnas sumas
                MyStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                ' The total styles are fetched by name from the grid before any fill method runs,
                ' because each fill method takes one of them as its base style.
                MyStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
                MyStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
                MyStyleFixedExtraCol = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                MyStyleFixedExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                Select Case Me.MeasuresAxisPosition

                Case 0 'Measures in columns axis

                    With MyGridControl
                        ' Painting stays off while the headers and totals are filled; it is turned
                        ' back on after sizing, or in the Catch.
                        .Redraw = False
                        .AllowMerging = AllowMergingEnum.Free
                        Call MeasuresInCOLSsetFixedCols(MyGridControl, MyStyleFixedExtraRow, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                        Call MeasuresInCOLSsetFixedRows(MyGridControl, MyStyleFixedExtraCol)
                        ' The order is fixed: right totals, then bottom totals, then the corner,
                        ' which sums the values the right pass wrote.
                        Call MeasuresInCOLUMNS_DataRight_FullView(MyGridControl, MyStyleRight, "This_SumBoth_data_Bit_Right_", "SUM")
                        Call MeasuresInCOLUMNS_DataBottom_FullView(MyGridControl, MyStyleBottom, "This_SumBoth_data_Bit_Bottom_", "SUM")
                        Call MeasuresInCOLUMNS_DataRightCorner_FullView(MyGridControl, MyStyleRightBottom, "This_SumBoth_data_Bit_CornerRight_", "SUM")
                    End With

                    ' Grid filters are switched on for measures in columns, and off for measures
                    ' in rows.
                    SetFiltersOnGridOn(MyGridControl)

                    Call SetFullViewFilterFormatedView(MyGridControl, "")
                    Call RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "")

                Case 1 'Measures in rows axis

                    With MyGridControl
                        .Redraw = False
                        .AllowMerging = AllowMergingEnum.Free
                        Call MeasuresInROWSsetFixedRows(MyGridControl, MyStyleFixedExtraCol, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                        Call MeasuresInROWSsetFIXEDCols(MyGridControl, MyStyleFixedExtraRow)
                        Call MeasuresInROWS_DataBottom_FullView(MyGridControl, MyStyleBottom, "This_SumBoth_data_Bit_Bottom_", "SUM")
                        Call MeasuresInROWS_DataRight_FullView(MyGridControl, MyStyleRight, "This_SumBoth_data_Bit_Right_", "SUM")
                        Call MeasuresInROWSdataRightCorner(MyGridControl, MyStyleRightBottom, "This_Tiss_Sum_data_Bit_Right_COrner1_", "SUM")

                    End With

                    SetFiltersOnGridOff(MyGridControl)
                End Select

                ' Columns are sized after every fill step, so the widths fit the totals and
                ' headers just written.
                For ci = 0 To MyGridControl.Cols.Count - 1
                    MyGridControl.AutoSizeCol(ci)
                Next

                ' Redraw is turned back on here, after every fill and sizing step; the Catch below
                ' also turns it back on.
                MyGridControl.Redraw = True


            Catch exc As Exception
                ' Any exception ends the method here with the grid possibly only partly filled;
                ' only Redraw is restored.
                MyGridControl.Redraw = True
            End Try

        End Sub

        ''' <summary>
        ''' Sorts the grid by the given column in the given sort mode (called from the menu)
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <param name="MyColumn"></param>
        ''' <param name="MySortMode"></param>
        ''' <remarks></remarks>

        Friend Sub SortGridByColumnMenu(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                            ByVal MyColumn As Integer, _
                            ByVal MySortMode As SortModeEnum)

            ' The mode and column are stored before sorting, so they stay set even if the sort
            ' throws.
            mvarSortMode = MySortMode
            mvarLastSortedCol = MyColumn

            Try
                Dim myCellRange As CellRange

                ' The measure is read for this column at the first data row, mvarFixedRowCount.
                Dim theQM As QueryMeasure = GetFastQueryMeasure(MyGridControl, mvarFixedRowCount, MyColumn)

                ' Numeric and date-time measures sort whole rows with a comparer over RowCount
                ' rows from the first non-fixed row, which leaves the total rows out. Every other
                ' column uses the built-in sort on a one-column range that ends above the total
                ' rows.
                If (Not theQM Is Nothing AndAlso theQM.IsNumeric) Or (Not theQM Is Nothing AndAlso theQM.IsDateTime) Then
                    With MyGridControl
                        .BeginUpdate()
                        Select Case mvarSortMode
                            Case SortModeEnum.Ascending
                                ' Columns at or past ColumnCount + FixedColumnCount are the total
                                ' columns, and they use ExtraColumnComparer instead of the
                                ' per-measure comparer.
                                If MyColumn >= Me.ColumnCount + Me.FixedColumnCount Then
                                    .Sort(.Rows.Fixed, Me.RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.Ascending))
                                Else
                                    .Sort(.Rows.Fixed, Me.RowCount, New ColumnComparerByMenu(MyGridControl, Me, MyColumn, SortModeEnum.Ascending))
                                End If
                            Case SortModeEnum.Descending
                                If MyColumn >= Me.ColumnCount + Me.FixedColumnCount Then
                                    .Sort(.Rows.Fixed, Me.RowCount, New ExtraColumnComparer(MyGridControl, MyColumn, SortModeEnum.Descending))
                                Else
                                    .Sort(.Rows.Fixed, Me.RowCount, New ColumnComparerByMenu(MyGridControl, Me, MyColumn, SortModeEnum.Descending))
                                End If
                            Case SortModeEnum.Unsorted
                                ' The range runs from the first non-fixed row to the last row
                                ' above the mvarSumRowCount total rows.
                                myCellRange = .GetCellRange(.Rows.Fixed, MyColumn, ((.Rows.Count - 1) - Me.mvarSumRowCount), MyColumn)
                                .Sort(SortFlags.AsDisplayed, myCellRange)
                        End Select
                        .EndUpdate()
                    End With
                Else
                    With MyGridControl
                        myCellRange = .GetCellRange(.Rows.Fixed, MyColumn, ((.Rows.Count - 1) - Me.mvarSumRowCount), MyColumn)
                        .BeginUpdate()
                        Select Case mvarSortMode
                            Case SortModeEnum.Ascending
                                .Sort(SortFlags.Ascending, myCellRange)
                            Case SortModeEnum.Descending
                                .Sort(SortFlags.Descending, myCellRange)
                            Case SortModeEnum.Unsorted
                                .Sort(SortFlags.AsDisplayed, myCellRange)
                        End Select
                        .EndUpdate()
                    End With
                End If
            Catch exc As Exception
                ' The Catch ends the update block so the grid paints again; the error itself is
                ' dropped.
                MyGridControl.EndUpdate()
            End Try


            ' After sorting, a grid not in Collapsed mode is switched to Expanded and then back to
            ' its own mode, so that mode is rebuilt over the new row order. A collapsed grid goes
            ' through SetExtendedAfterSort instead.
            If mvarResultsMode <> GridResultsModeEnum.Collapsed Then

                Dim Temp_GridMod As GridResultsModeEnum
                ' The mode is saved before the first call, so the mode in force before the sort is
                ' the one reapplied.
                Temp_GridMod = Me.mvarResultsMode

                Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.Expanded)
                Me.SetTableResultsMode(MyGridControl, Temp_GridMod)

            Else

                SetExtendedAfterSort(MyGridControl)

            End If


        End Sub

        ''' <summary>
        ''' Sorts the grid by the given column, switching the sort direction when the same column is sorted again;
        ''' the expanded or collapsed state of the grid is restored afterwards
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <param name="MyColumn"></param>
        ''' <param name="MyQueryMeasure"></param>
        ''' <remarks></remarks>

        Friend Sub SortGridByColumn(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                            ByVal MyColumn As Integer, _
                            ByRef MyQueryMeasure As QueryMeasure)

            ' Sorting the same column again flips the direction: Descending becomes Ascending, and
            ' anything else becomes Descending. A new column always starts Ascending. Example:
            ' column 5 sorts Ascending, then Descending, then Ascending; switching to column 7
            ' gives Ascending.
            If mvarLastSortedCol = MyColumn Then
                If Me.mvarSortMode = SortModeEnum.Descending Then
                    mvarSortMode = SortModeEnum.Ascending
                Else
                    mvarSortMode = SortModeEnum.Descending
                End If
            Else
                mvarSortMode = SortModeEnum.Ascending

            End If

            mvarLastSortedCol = MyColumn

            Try
                Dim myCellRange As CellRange

                With MyGridControl
                    ' Painting is paused with Redraw here, rather than with BeginUpdate as in
                    ' SortGridByColumnMenu.
                    .Redraw = False

                    Select Case mvarSortMode
                        Case SortModeEnum.Ascending
                            ' MyQueryMeasure must not be Nothing. The error would be swallowed
                            ' below, where only Redraw is turned back on.
                            If Not MyQueryMeasure.IsNumeric Then
                                ' Only IsNumeric picks the comparer: non-numeric measures use the
                                ' string comparer and numeric ones the numeric comparer, with no
                                ' separate date-time case.
                                .Sort(.Rows.Fixed, Me.RowCount, New ColumnStringComparerFast(MyGridControl, Me, MyColumn, SortModeEnum.Ascending, MyQueryMeasure))
                            Else
                                .Sort(.Rows.Fixed, Me.RowCount, New ColumnComparerFast(MyGridControl, Me, MyColumn, SortModeEnum.Ascending, MyQueryMeasure))
                            End If
                        Case SortModeEnum.Descending

                            If Not MyQueryMeasure.IsNumeric Then
                                .Sort(.Rows.Fixed, Me.RowCount, New ColumnStringComparerFast(MyGridControl, Me, MyColumn, SortModeEnum.Descending, MyQueryMeasure))
                            Else
                                .Sort(.Rows.Fixed, Me.RowCount, New ColumnComparerFast(MyGridControl, Me, MyColumn, SortModeEnum.Descending, MyQueryMeasure))
                            End If
                        Case SortModeEnum.Unsorted
                            myCellRange = .GetCellRange(.Rows.Fixed, MyColumn, ((.Rows.Count - 1) - Me.mvarSumRowCount), MyColumn)
                            .Sort(SortFlags.AsDisplayed, myCellRange)
                    End Select
                    ' Redraw is turned back on inside the block on success, and in the Catch on
                    ' failure.
                    .Redraw = True
                End With
            Catch exc As Exception
                MyGridControl.Redraw = True
            End Try

            ' The results mode is reapplied over the new row order in the same way as in
            ' SortGridByColumnMenu.
            If mvarResultsMode <> GridResultsModeEnum.Collapsed Then

                Dim Temp_GridMod As GridResultsModeEnum
                Temp_GridMod = Me.mvarResultsMode

                Me.SetTableResultsMode(MyGridControl, GridResultsModeEnum.Expanded)
                Me.SetTableResultsMode(MyGridControl, Temp_GridMod)

            Else

                SetExtendedAfterSort(MyGridControl)

            End If

        End Sub


#End Region




    End Class

End Namespace
