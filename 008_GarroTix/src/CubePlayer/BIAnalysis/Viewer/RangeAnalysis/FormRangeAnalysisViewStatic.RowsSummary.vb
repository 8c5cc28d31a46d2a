' Builds a per-row summary grid for the static range analysis view from a query result grid that
' is already filled. For each data row of the source grid, it collects the row's member headers
' from the fixed columns and adds up each numeric measure across all data columns. The result is
' cached in RangeRowsStatic, so later calls skip the scan. It then copies or creates three named
' cell styles on the target grid and lays out the cached rows: one header row, member columns,
' measure columns, and a hidden leading "Group" column.
Imports CubePlayer.Common.ODBO.ClientServices

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DataProvider
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports System.Drawing.Drawing2D


Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

    Partial Public Class FormRangeAnalysisViewStatic
        Inherits C1.Win.C1Ribbon.C1RibbonForm

 
        ''' <summary>
        ''' Reads QueryTableResult, RangeMeasuresStatic and RangeRowsStatic, and writes
        ''' RangeRowsStatic and the four mvar count fields. The source grid must still match
        ''' QueryTableResult's layout, because the scan bounds come from the result object while the
        ''' cell data comes from the grid.
        ''' </summary>
        Private Sub PrepareRangeAnalysisRowsSummary(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)

            ' Only these two display modes scan the source grid. Any other mode renders whatever
            ' RangeRowsStatic already holds, or returns if it is empty.
            Select Case QueryTableResult.DisplayMode

                Case DisplayModeEnum.Standart, DisplayModeEnum.NoTopNII

                    ' A filled RangeRowsStatic is reused as is, so repeated calls only rebuild the
                    ' target grid.
                    If Not RangeRowsStatic.Count > 0 Then

                        Try

                            With MySourceGrid

                                ' Skips the fixed header rows at the top and the sum rows at the
                                ' bottom. With 2 fixed rows, 1 sum row and 13 grid rows, it visits
                                ' rows 2 to 11.
                                For loopRow As Integer = QueryTableResult.FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1

                                    ' The new row is built against RangeMeasuresStatic, so its
                                    ' measure entries can be indexed by measure name further down.
                                    Dim myNewRange As New RangeRowStatic(RangeMeasuresStatic)

                                    If .Cols.Fixed > 0 Then

                                        For loopFixedColumn As Integer = 0 To .Cols.Fixed - 1

                                            ' The check compares exact types, so user data of any
                                            ' other type, including subclasses, adds nothing to
                                            ' the row header.
                                            If Not .GetUserData(loopRow, loopFixedColumn) Is Nothing AndAlso .GetUserData(loopRow, loopFixedColumn).GetType Is GetType(QueryStaticReportMember) Then

                                                Dim myReportMemberStatic As QueryStaticReportMember = .GetUserData(loopRow, loopFixedColumn)

                                                ' The measures level is left out, so only dimension
                                                ' members label the row.
                                                If Not myReportMemberStatic.LevelUniqueName = "[Measures].[MeasuresLevel]" Then

                                                    Dim myNewRangeRowMember As New RangeRowMemberStatic(myReportMemberStatic, "")
                                                    myNewRange.RangeRowMembersStatic.Add(myNewRangeRowMember)

                                                End If

                                            End If

                                        Next

                                    End If

                                    ' The total and both flags are reset for every measure, so a
                                    ' percent flag from one measure cannot carry over to the next.
                                    For Each myQueryMeasure As QueryMeasure In QueryTableResult.QueryMeasures

                                        Dim myRangeMeasureSummary As Double = 0
                                        Dim numericMeasure As Boolean = False
                                        Dim percentMeasure As Boolean = False
                                        Dim numericMeasureCount As Integer = 0

                                        ' Only data columns are visited; the result's sum columns
                                        ' on the right are excluded so existing totals are not
                                        ' counted twice.
                                        For loopColumn As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - QueryTableResult.SumColumnCount - 1

                                            Dim myQueryStaticReportCell As QueryStaticReportCell = Nothing
                                            Dim myQueryMeasureCell As QueryMeasure = Nothing

                                            If Not MySourceGrid.GetUserData(loopRow, loopColumn) Is Nothing AndAlso MySourceGrid.GetUserData(loopRow, loopColumn).GetType Is GetType(QueryStaticReportCell) Then
                                                myQueryStaticReportCell = MySourceGrid.GetUserData(loopRow, loopColumn)
                                            End If

                                            If Not myQueryStaticReportCell Is Nothing Then
                                                ' The measure is resolved from the grid position
                                                ' only for report cells; all other cells keep
                                                ' Nothing and are skipped.
                                                myQueryMeasureCell = QueryTableResult.GetFastQueryMeasure(MySourceGrid, loopRow, loopColumn)
                                            End If

                                            ' The RangeMeasuresStatic check guarantees that the
                                            ' name lookups on the measure collections below find
                                            ' an entry.
                                            If Not myQueryMeasureCell Is Nothing AndAlso myQueryMeasureCell.MeasureName.Equals(myQueryMeasure.MeasureName) AndAlso Not RangeMeasuresStatic(myQueryMeasureCell.MeasureName) Is Nothing AndAlso myQueryMeasureCell.IsNumeric Then
                                                
                                                numericMeasure = True

                                                numericMeasureCount += 1

                                                ' Null cells add nothing, and a measure whose cells
                                                ' in this row are all null never gets a CellValue
                                                ' assigned here.
                                                If Not myQueryStaticReportCell.CellIsNull Then
                                                    myRangeMeasureSummary += myQueryStaticReportCell.CellValue


                                                    If Not myQueryStaticReportCell.CellFormattedValue Is Nothing Then
                                                        ' The flag follows the last non-null cell that has a
                                                        ' formatted value: "12%" sets it, and a later "3.5"
                                                        ' clears it again.
                                                        percentMeasure = Not (myQueryStaticReportCell.CellFormattedValue.IndexOf("%") = -1)
                                                    End If

                                                    ' The running total is written after each cell, so
                                                    ' the stored value ends as the sum of all non-null
                                                    ' cells. For example, 4, null, 6 stores 4, then 10.
                                                    myNewRange.RangeRowMeasuresStatic(myQueryMeasure.MeasureName).CellValue = myRangeMeasureSummary
                                                End If

                                            End If

                                        Next

                                        ' IsPercent on the shared measure definition is only set
                                        ' to True here, never reset. One percent row therefore
                                        ' marks the measure for every row.
                                        If numericMeasure AndAlso percentMeasure Then
                                            RangeMeasuresStatic(myQueryMeasure.MeasureName).IsPercent = True
                                        End If
                                    Next

                                    ' Rows without any dimension member are dropped, even when
                                    ' they carried measure values.
                                    If myNewRange.RangeRowMembersStatic.Count > 0 Then
                                        RangeRowsStatic.Add(myNewRange)
                                    End If

                                Next

                            End With

                        Catch ex As Exception

                            ' Clearing on failure keeps a half-built list out of the cache, so the
                            ' next call scans again.
                            RangeRowsStatic.Clear()
                            Throw

                        End Try

                    End If

            End Select

            ' With nothing to show, the target grid is left untouched.
            If RangeRowsStatic.Count = 0 Then Exit Sub

            Dim myTableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim myTableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim myDataStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

            ' Each named style is taken from the source grid when present. Otherwise it is created
            ' on the target grid with defaults based on the source grid's font.
            If Not MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing Then
                myTableRowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
            End If

            If myTableRowHeaderStyle Is Nothing Then

                myTableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")

                myTableRowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                myTableRowHeaderStyle.BackColor = SystemColors.ControlLight
                myTableRowHeaderStyle.ForeColor = SystemColors.ControlText
                myTableRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            Else

                ' The target grid gets its own style of this name, based on the style found in the
                ' source grid.
                myTableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", myTableRowHeaderStyle)

            End If

            If Not MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing Then
                myTableColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
            End If

            If myTableColumnHeaderStyle Is Nothing Then

                myTableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")

                myTableColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                myTableColumnHeaderStyle.BackColor = SystemColors.ControlLight
                myTableColumnHeaderStyle.ForeColor = SystemColors.ControlText
                myTableColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

            Else

                myTableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", myTableColumnHeaderStyle)


            End If

            If Not MySourceGrid.Styles("DataStyle") Is Nothing Then
                myDataStyle = MySourceGrid.Styles("DataStyle")
            End If

            If myDataStyle Is Nothing Then

                myDataStyle = MyTargetGrid.Styles.Add("DataStyle")

                myDataStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                myDataStyle.BackColor = Color.White
                myDataStyle.ForeColor = SystemColors.ControlText
                myDataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                myDataStyle.Border.Color = SystemColors.Control

            Else

                myDataStyle = MyTargetGrid.Styles.Add("DataStyle", myDataStyle)


            End If

            With MyTargetGrid
                .Redraw = False

                ' The shape comes from the first range row, so all rows must have the same member
                ' and measure counts. For example, 2 members, 3 measures and 10 rows give 5
                ' columns, 11 rows and 2 fixed columns.
                .Cols.Count = RangeRowsStatic.Item(0).RangeRowMembersStatic.Count + RangeRowsStatic.Item(0).RangeRowMeasuresStatic.Count

                .Rows.Count = RangeRowsStatic.Count + 1

                .Cols.Fixed = RangeRowsStatic.Item(0).RangeRowMembersStatic.Count

                .Rows.Fixed = 1

                ' These counts exclude the hidden column inserted below; in that example they are
                ' 2, 1, 3 and 10.
                mvarFixedColumnCount = RangeRowsStatic.Item(0).RangeRowMembersStatic.Count
                mvarFixedRowCount = 1
                mvarColumnCount = RangeRowsStatic.Item(0).RangeRowMeasuresStatic.Count
                mvarRowCount = RangeRowsStatic.Count

                Dim headerRow As Integer = 0
                Dim targetColumn As Integer = -1

                ' Member header cells get a style and the member as user data, but no text.
                For Each myRangeRowHeader As RangeRowMemberStatic In RangeRowsStatic.Item(0).RangeRowMembersStatic

                    targetColumn += 1

                    .SetCellStyle(headerRow, targetColumn, myTableRowHeaderStyle)
                    .SetUserData(headerRow, targetColumn, myRangeRowHeader.MemberStatic)

                Next

                ' The QueryMeasure is stored both on the header cell and on the whole column, so
                ' either one can supply it.
                For Each myRangeRowHeaderMeasure As RangeRowMeasureStatic In RangeRowsStatic.Item(0).RangeRowMeasuresStatic

                    targetColumn += 1

                    .Item(headerRow, targetColumn) = myRangeRowHeaderMeasure.Caption
                    .SetCellStyle(headerRow, targetColumn, myTableRowHeaderStyle)
                    .SetUserData(headerRow, targetColumn, myRangeRowHeaderMeasure.QueryMeasure)

                    .Cols(targetColumn).UserData = myRangeRowHeaderMeasure.QueryMeasure

                Next

                Dim currentRow As Integer = 1

                ' Data rows start at 1, in RangeRowsStatic order, and each grid row keeps its
                ' RangeRowStatic as row user data.
                For Each myRangeRow As RangeRowStatic In RangeRowsStatic

                    targetColumn = -1

                    .Rows(currentRow).UserData = myRangeRow

                    For Each myRangeRowHeader As RangeRowMemberStatic In myRangeRow.RangeRowMembersStatic

                        targetColumn += 1

                        .Item(currentRow, targetColumn) = myRangeRowHeader.Caption
                        .SetCellStyle(currentRow, targetColumn, myTableColumnHeaderStyle)
                        .SetUserData(currentRow, targetColumn, myRangeRowHeader.MemberStatic)

                    Next

                    For Each myRangeRowMeasures As RangeRowMeasureStatic In myRangeRow.RangeRowMeasuresStatic

                        targetColumn += 1

                        ' The cell shows the measure's Value, while its user data keeps the summed
                        ' CellValue.
                        .Item(currentRow, targetColumn) = myRangeRowMeasures.Value
                        .SetCellStyle(currentRow, targetColumn, myDataStyle)
                        .SetUserData(currentRow, targetColumn, myRangeRowMeasures.CellValue)

                    Next

                    currentRow += 1

                Next

                ' Inserting at 0 shifts every column right, and raising Cols.Fixed keeps all
                ' member columns fixed. The example grid becomes 6 columns with 3 fixed.
                .Cols.Insert(0)
                .Cols.Fixed += 1
                .Cols(0).Visible = False
                .Cols(0).Style = myTableColumnHeaderStyle

                .Item(0, 0) = "Group"
                .SetCellStyle(0, 0, myTableRowHeaderStyle)

                ' With sorting off, rows stay aligned with RangeRowsStatic order.
                .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then

                    ' The range covers the top-left corner, the header row across the hidden
                    ' column and all member columns.
                    Dim cr As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                    If Not cr.StyleNew.Equals(myTableRowHeaderStyle) Then
                        cr.Style = myTableRowHeaderStyle
                    End If

                End If

                ' Heights add 2 pixels of padding to the font height, so 15 becomes 17. The row
                ' ranges come from this grid's fixed rows; the conditions test the source result.
                If .Font.Height < myTableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                    For loopRow As Integer = 0 To .Rows.Fixed - 1
                        .Rows(loopRow).Height = myTableRowHeaderStyle.Font.Height + 2
                    Next
                End If

                ' Data rows take the column-header style's height when its font is taller than the
                ' grid font; the next block may override these heights.
                If .Font.Height < myTableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                    For loopRow As Integer = .Rows.Fixed To .Rows.Count - 1
                        .Rows(loopRow).Height = myTableColumnHeaderStyle.Font.Height + 2
                    Next
                End If

                ' The data-style height applies only when that font exceeds both the grid font and
                ' the row header font. With fonts of 13, 15 and 14 pixels respectively, data rows
                ' become 17 pixels tall.
                If .Font.Height < myDataStyle.Font.Height AndAlso myDataStyle.Font.Height > myTableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                    For loopRow As Integer = .Rows.Fixed To .Rows.Count - 1
                        .Rows(loopRow).Height = myDataStyle.Font.Height + 2
                    Next
                End If

                ' Autosizing runs after text and heights are final, including on hidden column 0.
                For loopColumn As Integer = 0 To .Cols.Count - 1
                    .AutoSizeCol(loopColumn)
                Next

                ' Drawing is restored only once the layout is complete, so the grid repaints once.
                .Redraw = True
            End With

        End Sub

    End Class

End Namespace
