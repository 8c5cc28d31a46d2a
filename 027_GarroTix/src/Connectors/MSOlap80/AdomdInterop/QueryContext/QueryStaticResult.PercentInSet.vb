' Recomputes each data cell of a result grid as a share of a per-measure denominator, then fills
' the sum rows and sum columns with percentage totals for the "percent in set" display.
' ShowPercentInSetData passes the grid to ShowPercentInSetDataFast_1, which sizes the grid, builds
' its styles and branches on MeasureAxisPosition. With measures on columns (0) it divides by
' NovaSuma and fills one sum column per measure plus a single sum row. With measures on rows (1)
' it divides by each measure's MeasureTotalSum and fills one sum row per measure plus a single sum
' column. Each cell is matched to its measure through the QueryStaticReportCell in its user data
' and GetFastQueryMeasure, and values are stored as fractions and shown through a "0.00%" format.
#Region " Imports "

Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Expressions

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult


#Region " Private - User Interface Members "

#End Region

#Region " Private - Formating for single view "

#End Region

#Region " Public - Percent in Total / Total in Total "

#Region " Public - Percent In Total "

    ''' <summary>
    ''' Both axis branches make two passes per measure: one writes the cell percentages and the
    ''' totals on one side, and the other recomputes the percentages from the raw cell values to
    ''' fill the opposite side. Percentages are fractions, so a value of 50 over a denominator of
    ''' 200 is stored as 0.25 and shown as 25.00%.
    ''' </summary>
    Private Sub ShowPercentInSetDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        ' Denominator for the current measure when measures are on columns; it is reloaded from
        ' NovaSuma at the start of each measure in both column passes.
        Dim MyMeasureSumper As Double = 0
        Dim jjFIXED As Integer
        Dim HasMeasure As Boolean
        Dim CountOfFindedRows As Integer
        Dim ChangeColumnNumber As Boolean
        Dim MyPercentNorm As Double
        Dim MyPercentageValue As Double
        Dim TempMyPercent As Double
        Dim MyReportCell As QueryStaticReportCell
        Dim MyQueryMeasure As QueryMeasure
        Dim MyCellStyle As Global.C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBottom As Global.C1.Win.C1FlexGrid.CellStyle
        Dim MyInnerFixedStyle As Global.C1.Win.C1FlexGrid.CellStyle
        Dim MyInnerFixedRowStyle As Global.C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleRight As Global.C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleRB As Global.C1.Win.C1FlexGrid.CellStyle

        ' Returns before the grid is resized or touched, so the grid keeps its previous layout.
        If Me.mvarColumnHeirarchies Is Nothing Then Exit Sub

        ' Sum counts are reset first, so any MeasureAxisPosition other than 0 or 1 leaves no sum
        ' rows or columns.
        Me.mvarSumRowCount = 0
        Me.mvarSumColumnCount = 0

        If Me.mvarColumnHeirarchies Is Nothing Then Exit Sub

        ' Measures on columns need one sum column per measure and one shared sum row. Measures on
        ' rows need the reverse.
        Select Case MeasureAxisPosition
            Case 0
                Me.mvarSumRowCount = 1

                Me.mvarSumColumnCount = Me.QueryMeasures.Count
            Case 1
                Me.mvarSumRowCount = Me.QueryMeasures.Count
                Me.mvarSumColumnCount = 1
        End Select

        ' Sum rows and columns are appended after the data area, so their first index is the fixed
        ' count plus the data count. For example, 2 fixed columns and 10 data columns put the
        ' first sum column at index 12.
        With MyGridControl
            .Cols.Count = Me.mvarColumnCount + Me.mvarFixedColumnCount + Me.mvarSumColumnCount
            .Rows.Count = Me.mvarRowCount + Me.mvarFixedRowCount + Me.mvarSumRowCount
        End With

        MyCellStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
        MyCellStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
        MyCellStyleRB = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")

        MyInnerFixedStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        MyInnerFixedRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        ' Each branch has its own Try, so an error is reported under its axis label and the code
        ' still reaches the Redraw reset at the end of the method.
        Select Case MeasureAxisPosition
                'Kada se mere u kolonama.
            Case 0

                Try

                    With MyGridControl

                        ' Painting is suspended while every cell is rewritten and is turned back
                        ' on only after the Select block ends.
                        .Redraw = False

                        AllowMerge(MyGridControl)

                        ' Writes the fixed header cells, including the localized percent-in-set
                        ' caption, before any data cell is recalculated.
                        MeasuresInCOLSsetFixedCols(MyGridControl, MyInnerFixedRowStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET)

                        MeasuresInCOLSsetFixedRows(MyGridControl, MyInnerFixedStyle)
                        CalculateNewSums(MyGridControl)

                        For jj As Integer = 0 To Me.QueryMeasures.Count - 1
                            jjFIXED = Me.mvarFixedRowCount
                            ' The denominator is fixed per measure. A zero value makes every
                            ' matching cell 0 and leaves its sum cell unwritten.
                            MyMeasureSumper = NovaSuma(Me.QueryMeasures(jj))


                            ' Only data rows are walked. The trailing sum row is excluded by
                            ' subtracting mvarSumRowCount.
                            For ii As Integer = Me.mvarFixedRowCount To .Rows.Count - Me.mvarSumRowCount - 1

                                ' Jumping to the label at the end of the row loop means hidden
                                ' rows get neither cell percentages nor a right-hand total.
                                If Not .Rows(ii).Visible Then GoTo Loop_1
                                MyPercentNorm = 0
                                TempMyPercent = 0
                                HasMeasure = False

                                For kk As Integer = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1
                                    MyReportCell = Nothing
                                    MyQueryMeasure = Nothing


                                    ' Only cells whose user data is a QueryStaticReportCell take
                                    ' part. Header cells and cells holding plain numbers are left
                                    ' alone.
                                    If Not .GetUserData(ii, kk) Is Nothing AndAlso .GetUserData(ii, kk).GetType() Is GetType(QueryStaticReportCell) Then MyReportCell = .GetUserData(ii, kk)

                                    If Not MyReportCell Is Nothing Then MyQueryMeasure = GetFastQueryMeasure(MyGridControl, ii, kk)


                                    If Not MyQueryMeasure Is Nothing Then

                                        ' Cells are compared to the current measure by
                                        ' MeasureName, so each pass over the columns rewrites only
                                        ' the cells that belong to measure jj.
                                        If MyQueryMeasure.MeasureName.Equals(Me.QueryMeasures(jj).MeasureName) Then

                                            HasMeasure = True

                                            MyCellStyle = .GetCellStyle(ii, kk)

                                            If MyQueryMeasure.IsNumeric Then

                                                ' A null cell, a zero value or a zero denominator
                                                ' all produce 0, which avoids dividing by zero.
                                                If Not MyReportCell.CellIsNull AndAlso CType(MyReportCell.CellValue, Double) <> 0 AndAlso MyMeasureSumper <> 0 Then

                                                    MyPercentageValue = CType(MyReportCell.CellValue, Double) / MyMeasureSumper

                                                    ' TempMyPercent keeps the raw values so the row
                                                    ' total is computed as one division at the end. For
                                                    ' example, 50 and 30 over 200 give 0.25 and 0.15 in
                                                    ' the cells and 80/200 = 0.4 in the sum column.
                                                    MyPercentNorm += MyPercentageValue
                                                    TempMyPercent += CType(MyReportCell.CellValue, Double)

                                                    .Item(ii, kk) = MyPercentageValue
                                                    MyCellStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, ii, kk, MyCellStyle, "This_diss_data_cell_PSET_")

                                                Else

                                                    .Item(ii, kk) = 0
                                                    MyCellStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, ii, kk, MyCellStyle, "This_diss_data_cell_PSET_")

                                                End If

                                            Else

                                                ' Non-numeric measures are not converted to
                                                ' percentages. Their cells are handed to
                                                ' MyCellIfNotValue instead.
                                                MyCellIfNotValue(MyGridControl, ii, kk, MyReportCell, MyQueryMeasure)

                                            End If

                                            If Not MyCellStyle Is Nothing Then .SetCellStyle(ii, kk, MyCellStyle)

                                        End If

                                    End If
                                Next

                                ' The sum cell is styled only when this row held at least one cell
                                ' of the measure, so rows without it keep their previous sum-cell
                                ' style.
                                If HasMeasure Then

                                    If Me.QueryMeasures(jj).IsNumeric Then

                                        If MyMeasureSumper <> 0 Then

                                            ' The sum column for measure jj sits at data end plus
                                            ' jj, in QueryMeasures order. The value is also stored
                                            ' as user data, which replaces any report cell there.
                                            .Item(ii, mvarColumnCount + mvarFixedColumnCount + jj) = TempMyPercent / MyMeasureSumper
                                            .SetUserData(ii, mvarColumnCount + mvarFixedColumnCount + jj, TempMyPercent / MyMeasureSumper)

                                        End If

                                    End If

                                    SetPercentageCellStyle(MyGridControl, Me.QueryMeasures(jj), ii, mvarColumnCount + mvarFixedColumnCount + jj, MyCellStyleRight, "This_PSER_Right_")

                                End If

Loop_1:
                            Next

                        Next

                        ' Second pass: each data column is summed down its visible rows into the
                        ' single bottom sum row.
                        For jj As Integer = 0 To Me.QueryMeasures.Count - 1

                            jjFIXED = Me.mvarFixedRowCount
                            MyMeasureSumper = NovaSuma(Me.QueryMeasures(jj))


                            For kk As Integer = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1


                                MyPercentNorm = 0
                                TempMyPercent = 0
                                HasMeasure = False

                                ' Scanning starts at the first data row. Hidden rows are skipped,
                                ' so the bottom total reflects only visible rows.
                                For ii As Integer = jjFIXED To .Rows.Count - Me.mvarSumRowCount - 1
                                    If Not .Rows(ii).Visible Then Continue For

                                    MyReportCell = Nothing
                                    MyQueryMeasure = Nothing

                                    If Not .GetUserData(ii, kk) Is Nothing AndAlso .GetUserData(ii, kk).GetType() Is GetType(QueryStaticReportCell) Then MyReportCell = .GetUserData(ii, kk)

                                    ' Null cells are not looked up, so they neither set HasMeasure
                                    ' nor stop the scan.
                                    If Not MyReportCell Is Nothing AndAlso Not MyReportCell.CellIsNull Then MyQueryMeasure = GetFastQueryMeasure(MyGridControl, ii, kk)


                                    If Not MyQueryMeasure Is Nothing Then

                                        ' The first cell that belongs to another measure ends the
                                        ' scan of this column. This keeps a column of a different
                                        ' measure from being totalled under measure jj.
                                        If MyQueryMeasure.MeasureName.Equals(Me.QueryMeasures(jj).MeasureName) Then

                                            HasMeasure = True

                                            If MyQueryMeasure.IsNumeric AndAlso CType(MyReportCell.CellValue, Double) <> 0 AndAlso MyMeasureSumper <> 0 Then

                                                MyPercentageValue = CType(MyReportCell.CellValue, Double) / MyMeasureSumper

                                                MyPercentNorm += MyPercentageValue

                                            End If

                                        Else

                                            GoTo Loop_2

                                        End If

                                    End If
                                Next

Loop_2:
                                If HasMeasure Then

                                    If Me.QueryMeasures(jj).IsNumeric Then

                                        ' The bottom total is the sum of the column's percentages,
                                        ' for example 0.25 + 0.15 = 0.40.
                                        .Item(mvarRowCount + mvarFixedRowCount, kk) = MyPercentNorm

                                    End If

                                    ' The format is set on the shared bottom style object, so
                                    ' every cell given this style displays its fraction as a
                                    ' percentage.
                                    MyCellStyleBottom.Format = "0.00%"

                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount, kk, MyCellStyleBottom)

                                    ' The row is only grown, never shrunk, so it is at least tall
                                    ' enough for the style's font plus RowHeightConstant.
                                    If MyCellStyleBottom.Font.Height + RowHeightConstant > .Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                        .Rows(mvarRowCount + mvarFixedRowCount).Height = MyCellStyleBottom.Font.Height + RowHeightConstant
                                    End If

                                End If

                            Next
                        Next

                        ' Fills the bottom-right corner cell, where the sum row and the sum
                        ' columns cross.
                        MeasuresInCOLSdataRightCorner(MyGridControl, MyCellStyleRB, "This_PSET_dis_corner_right_", "PSET")

                    End With

                    ' Filter handling is switched on only in the measures-on-columns branch. The
                    ' rows branch switches it off.
                    SetFiltersOnGridOn(MyGridControl)
                    SetPartialViewFilterFormatedView(MyGridControl, "%")
                    RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "%")

                Catch ex As Exception

                    ' The error message is shown and the method continues to restore Redraw
                    ' instead of rethrowing.
                    ErrorMessage("Percent In Set - Fast View", ex.Message, "Axis 0")

                End Try


            ' Measures on rows: the same steps as above, but with MeasureTotalSum as the
            ' denominator and the sum row and sum column roles swapped.
            Case 1
                'Kada se mere u redovina.

#Region "ROWS"

                Try

                    With MyGridControl

                        .Redraw = False

                        AllowMerge(MyGridControl)

                        MeasuresInROWSsetFixedRows(MyGridControl, MyInnerFixedStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET)
                        MeasuresInROWSsetFIXEDCols(MyGridControl, MyInnerFixedRowStyle)

                        ' First pass: goes down each data column, writes the cell percentages and
                        ' fills the bottom sum row that belongs to measure jj.
                        For jj As Integer = 0 To Me.QueryMeasures.Count - 1

                            jjFIXED = Me.mvarFixedRowCount


                            For kk As Integer = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1

                                MyPercentNorm = 0
                                TempMyPercent = 0
                                HasMeasure = False

                                ' Unlike the column branch, this pass does not check row
                                ' visibility, so hidden rows are converted and counted too.
                                For ii As Integer = jjFIXED To .Rows.Count - Me.mvarSumRowCount - 1

                                    MyReportCell = Nothing
                                    MyQueryMeasure = Nothing

                                    If Not .GetUserData(ii, kk) Is Nothing AndAlso .GetUserData(ii, kk).GetType() Is GetType(QueryStaticReportCell) Then MyReportCell = .GetUserData(ii, kk)
                                    If Not MyReportCell Is Nothing Then MyQueryMeasure = GetFastQueryMeasure(MyGridControl, ii, kk)

                                    If Not MyQueryMeasure Is Nothing AndAlso MyQueryMeasure.MeasureName.Equals(Me.QueryMeasures(jj).MeasureName) Then

                                        HasMeasure = True

                                        If MyQueryMeasure.IsNumeric Then

                                            ' Each measure's own MeasureTotalSum is the
                                            ' denominator. A null cell, a zero value or a zero
                                            ' total gives 0.
                                            If Not MyReportCell.CellIsNull AndAlso CType(MyReportCell.CellValue, Double) <> 0 AndAlso Me.QueryMeasures(jj).MeasureTotalSum <> 0 Then

                                                MyPercentageValue = CType(MyReportCell.CellValue, Double) / Me.QueryMeasures(jj).MeasureTotalSum

                                                MyPercentNorm += MyPercentageValue
                                                TempMyPercent += CType(MyReportCell.CellValue, Double)

                                                .Item(ii, kk) = MyPercentageValue

                                                MyCellStyle = .GetCellStyle(ii, kk)
                                                MyCellStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, ii, kk, MyCellStyle, "This_diss_Axis1_data_cell_PSET_")

                                            Else

                                                .Item(ii, kk) = 0

                                                MyCellStyle = .GetCellStyle(ii, kk)
                                                MyCellStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, ii, kk, MyCellStyle, "This_diss_Axis1_data_cell_PSET_")

                                            End If

                                        Else

                                            ' The style is read before MyCellIfNotValue and
                                            ' written back after it, so a non-numeric cell keeps
                                            ' the style it already had.
                                            MyCellStyle = .GetCellStyle(ii, kk)
                                            MyCellIfNotValue(MyGridControl, ii, kk, MyReportCell, MyQueryMeasure)

                                        End If

                                        If Not MyCellStyle Is Nothing Then .SetCellStyle(ii, kk, MyCellStyle)

                                    End If

                                Next

                                If HasMeasure Then

                                    If Me.QueryMeasures(jj).IsNumeric Then

                                        If Me.QueryMeasures(jj).MeasureTotalSum <> 0 Then

                                            ' Each measure has its own sum row at data end plus
                                            ' jj. A zero MeasureTotalSum leaves that cell's value
                                            ' unwritten, although it is still styled.
                                            .Item((mvarRowCount + mvarFixedRowCount + jj), kk) = TempMyPercent / Me.QueryMeasures(jj).MeasureTotalSum

                                        End If

                                    End If

                                    ' The format is set on the shared bottom style object, as in
                                    ' the column branch.
                                    MyCellStyleBottom.Format = "0.00%"

                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount + jj, kk, MyCellStyleBottom)

                                    If MyCellStyleBottom.Font.Height + RowHeightConstant > .Rows(mvarRowCount + mvarFixedRowCount + jj).Height Then
                                        .Rows(mvarRowCount + mvarFixedRowCount + jj).Height = MyCellStyleBottom.Font.Height + RowHeightConstant
                                    End If

                                End If

                            Next

                        Next

                        ' Second pass: each data row is summed across its columns into the single
                        ' right-hand sum column.
                        For jj As Integer = 0 To Me.QueryMeasures.Count - 1

                            jjFIXED = Me.mvarFixedRowCount

                            ' All data rows are scanned here as well, whether visible or not.
                            For ii As Integer = jjFIXED To .Rows.Count - Me.mvarSumRowCount - 1

                                MyPercentNorm = 0
                                CountOfFindedRows = 0 'krenula sa nuleom

                                HasMeasure = False
                                ChangeColumnNumber = False

                                For kk As Integer = Me.mvarFixedColumnCount To .Cols.Count - Me.mvarSumColumnCount - 1

                                    MyReportCell = Nothing
                                    MyQueryMeasure = Nothing

                                    If Not .GetUserData(ii, kk) Is Nothing AndAlso .GetUserData(ii, kk).GetType() Is GetType(QueryStaticReportCell) Then MyReportCell = .GetUserData(ii, kk)
                                    If Not MyReportCell Is Nothing Then MyQueryMeasure = GetFastQueryMeasure(MyGridControl, ii, kk)

                                    If Not MyQueryMeasure Is Nothing AndAlso MyQueryMeasure.MeasureName.Equals(Me.QueryMeasures(jj).MeasureName) Then

                                        HasMeasure = True

                                        ' Null, zero and non-numeric cells are left out of the row
                                        ' total, as is any measure whose MeasureTotalSum is 0.
                                        If MyQueryMeasure.IsNumeric AndAlso Not MyReportCell.CellIsNull AndAlso CType(MyReportCell.CellValue, Double) <> 0 AndAlso Me.QueryMeasures(jj).MeasureTotalSum <> 0 Then

                                            MyPercentageValue = CType(MyReportCell.CellValue, Double) / Me.QueryMeasures(jj).MeasureTotalSum

                                            MyPercentNorm += MyPercentageValue

                                        End If

                                    End If

                                Next

                                ' The right-hand cell is written during the measure jj pass only
                                ' if the row held a cell of that measure. If a row held several
                                ' measures, the last matching measure's total would be the one
                                ' kept.
                                If HasMeasure Then

                                    If Me.QueryMeasures(jj).IsNumeric Then

                                        ' The single sum column sits right after the data columns.
                                        ' Its user data is set to the same fraction.
                                        .Item(ii, mvarColumnCount + mvarFixedColumnCount) = MyPercentNorm
                                        .SetUserData(ii, mvarColumnCount + mvarFixedColumnCount, MyPercentNorm)

                                    End If

                                    MyCellStyleRight.Format = "0.00%"

                                    .SetCellStyle(ii, mvarColumnCount + mvarFixedColumnCount, MyCellStyleRight)

                                    If MyCellStyleRight.Font.Height + RowHeightConstant > .Rows(ii).Height Then
                                        .Rows(ii).Height = MyCellStyleRight.Font.Height + RowHeightConstant
                                    End If

                                End If

                            Next

                        Next

                        ' Fills the corner cell where the per-measure sum rows meet the sum
                        ' column.
                        MeasuresInROWSdataRightCorner(MyGridControl, MyCellStyleRB, "This_PSET_Style_RIght_Bottom", "PSET")

                    End With

                    ' This branch applies no percent-format filter views, unlike the column
                    ' branch.
                    SetFiltersOnGridOff(MyGridControl)

                Catch ex As Exception

                    ErrorMessage("Percent In Set - Fast View", ex.Message, "Axis 1")

                End Try

#End Region

        End Select

        ' Runs after either branch, including after a caught exception, so the grid never stays
        ' frozen.
        MyGridControl.Redraw = True

    End Sub

    ''' <summary>
    ''' Entry point for the percent-in-set view. It calls the fast routine with no image list.
    ''' </summary>
    Private Sub ShowPercentInSetData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

        ShowPercentInSetDataFast_1(MyGridControl)

    End Sub

#End Region

#End Region

End Class
End Namespace
