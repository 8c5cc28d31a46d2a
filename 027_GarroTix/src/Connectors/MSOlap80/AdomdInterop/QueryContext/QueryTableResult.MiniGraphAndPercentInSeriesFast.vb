' Fills a C1FlexGrid with the values of the query result in two display modes: a numeric fill of
' one chosen measure with no total rows or columns, and a percent-in-series view where each value
' becomes its share of its column or row total. Both methods read each cell's source value from
' the grid's user data, which must hold a Cell object, and find the cell's measure through
' GetFastQueryMeasure, so that user data must already be on the grid before either is called.
' MeasuresAxisPosition picks the layout: with 0 the series run down columns, and with 1 they run
' along rows. The mvarSumRowCount and mvarSumColumnCount fields are set at the start of each
' method and decide the grid size and every loop bound, so they are state shared with the helpers
' that fill the total areas. Redraw is turned off while cells are written and turned back on at
' the end.
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubesPlayer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult

#Region " Create Tables "

#Region " Dissipation - Fast View not a step actually in memory calculations "

    ''' <summary>
    ''' Writes the value of every data cell whose measure matches ControlQueryMeasureUN. Both sum
    ''' counts end at zero, so the grid holds only fixed and data rows and columns. Cells with no
    ''' Cell in their user data, or with no measure found, keep whatever the grid already shows.
    ''' </summary>
    Friend Sub ShowMiniGraphNumericNoMergeFast(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing, Optional ByVal ControlQueryMeasureUN As String = "") Implements ITableResult.ShowMiniGraphNumericNoMergeFast

        Dim MyQueryMeasure As QueryMeasure = Nothing

        Dim ValueSum As Double = 0.0
        Dim MyStyleBottom As CellStyle
        Dim MyStyleFixedExtraRow As CellStyle
        Dim MyStyleFixedExtraCol As CellStyle
        Dim MyStyleRight As CellStyle
        Dim MyStyleRightBottom As CellStyle
        Dim i As Integer
        Dim c As Integer
        Dim r As Integer
        Dim FirstRow As Integer
        Dim HasOneRow As Boolean
        Dim MyCellValue As Double
        Dim MyCell As Cell

        If mvarColumnAxis Is Nothing Then
            Exit Sub
        End If

        ' The sum counts are fields shared with the other display methods. They are reset here so
        ' that a count left by an earlier view does not enlarge the grid or shorten the loops
        ' below.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0

        If mvarColumnAxis Is Nothing Then Exit Sub

        ' Both axis positions give zero sum rows and columns in this view. Any other position also
        ' leaves them at zero and skips all filling below, so only the resize and the final Redraw
        ' take effect.
        Select Case MeasuresAxisPosition
            Case 0
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
            Case 1
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
        End Select

        ' Sizing example: 5 data columns, 1 fixed column and no sum columns give 6 grid columns;
        ' rows are sized the same way.
        With MyGridControl
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
        End With

        MyStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
        MyStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
        MyStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
        MyStyleFixedExtraCol = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        MyStyleFixedExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case MeasuresAxisPosition
            Case 0
                Try
                    With MyGridControl
                        ' Redraw stays off while cells are written. It is turned back on after the
                        ' Select even when an error occurs, because each Catch reports the error
                        ' and lets the method continue.
                        .Redraw = False
                        CalculateNewSums(MyGridControl)

                        ' Outer loop per query measure. A cell is written only on the pass whose
                        ' measure name equals its own, so each matching cell is written once for
                        ' each query measure with that name.
                        For i = 0 To QueryMeasures.Count - 1
                            FirstRow = mvarFixedRowCount
                            For r = FirstRow To .Rows.Count - mvarSumRowCount - 1
                                ' Hidden rows are skipped here, so rows that are filtered out keep
                                ' their current contents.
                                If .Rows(r).Visible = False Then
                                    Continue For
                                End If

                                ValueSum = 0.0
                                HasOneRow = False

                                For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    MyCell = Nothing
                                    MyQueryMeasure = Nothing
                                    ' The type test is exact: user data of any other type,
                                    ' including a type derived from Cell, is not taken as a source
                                    ' cell.
                                    If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Cell) Then
                                        MyCell = CType(.GetUserData(r, c), Cell)
                                    End If

                                    If MyCell IsNot Nothing Then
                                        MyQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                    End If

                                    ' Only cells of the measure named by ControlQueryMeasureUN go
                                    ' further. Cells with no measure pass this test, but the next
                                    ' test drops them.
                                    If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.MeasureName <> ControlQueryMeasureUN Then
                                        Continue For
                                    End If

                                    If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.MeasureName.Equals(QueryMeasures(i).MeasureName) Then
                                        ' The empty If only reads MyCell.Value. If that read
                                        ' throws, the value write is skipped and control jumps
                                        ' straight to styling, so the cell keeps its old content.
                                        Try
                                            If MyCell.Value IsNot Nothing Then
                                            End If
                                        Catch ex As Exception
                                            GoTo ApplyStyleAxis0
                                        End Try

                                        HasOneRow = True

                                        ' Example: a Cell value of 12.5 is written as the Double
                                        ' 12.5 and the whole column takes the measure's
                                        ' FormatString. An empty value is written as 0.
                                        If MyQueryMeasure.IsNumeric Then
                                            If MyCell.Value Is Nothing Then
                                                MyCellValue = 0
                                            Else
                                                MyCellValue = CType(MyCell.Value, Double)
                                            End If
                                            .Item(r, c) = MyCellValue
                                            ' The format is set for the whole column, so the last
                                            ' matching cell in a column decides that column's
                                            ' format.
                                            .Cols(c).Format = Me.QueryMeasures(i).FormatString
                                        Else
                                            .Item(r, c) = MyCell.Value
                                        End If
ApplyStyleAxis0:
                                        ' Styling runs for every matching cell, including cells
                                        ' whose value read failed.
                                        GetAndSetCellStyle(MyGridControl, Me.QueryMeasures(i), r, c, "My_Style_")
                                    End If

                                Next

                            Next

                        Next
                    End With
                Catch ex As Exception
                    ' Reports the failure with its axis number. Cells written before the error
                    ' keep their new values.
                    ErrorMessage("Dissipation - Fast View", ex.Message, "Axis " & "0")
                End Try
            Case 1
                Try
                    With MyGridControl
                        ' Unlike axis 0, this layout walks columns first and does not skip hidden
                        ' rows.
                        .Redraw = False
                        ' Any exception in this fill is passed on from here, so the
                        ' outer ErrorMessage reports it.
                        Try
                            For i = 0 To QueryMeasures.Count - 1
                                FirstRow = mvarFixedRowCount
                                For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    ValueSum = 0.0
                                    HasOneRow = False

                                    For r = FirstRow To .Rows.Count - mvarSumRowCount - 1

                                        MyCell = Nothing
                                        MyQueryMeasure = Nothing
                                        If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Cell) Then
                                            MyCell = CType(.GetUserData(r, c), Cell)
                                        End If

                                        If MyCell IsNot Nothing Then
                                            MyQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                        End If

                                        ' Same filter as axis 0: only cells of the control measure
                                        ' are written.
                                        If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.MeasureName <> ControlQueryMeasureUN Then
                                            Continue For
                                        End If

                                        If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.MeasureName.Equals(QueryMeasures(i).MeasureName) Then
                                            HasOneRow = True

                                            Try
                                                If MyCell.Value IsNot Nothing Then
                                                End If
                                            Catch ex As Exception
                                                GoTo ApplyStyleAxis1
                                            End Try

                                            If MyQueryMeasure.IsNumeric Then
                                                ' Numeric cells whose value is Nothing or whose text
                                                ' is empty are written as 0. Any other value is cast
                                                ' to Double, so text that is not a number throws and
                                                ' ends the whole fill. This layout also never sets a
                                                ' column format.
                                                If MyCell.Value IsNot Nothing AndAlso Not String.IsNullOrEmpty(CStr(MyCell.Value)) Then
                                                    If MyCell.Value Is Nothing Then
                                                        MyCellValue = 0
                                                    Else
                                                        MyCellValue = CType(MyCell.Value, Double)
                                                    End If
                                                    .Item(r, c) = MyCellValue
                                                Else
                                                    MyCellValue = 0
                                                    .Item(r, c) = MyCellValue
                                                End If
                                            Else
                                                ' For a non-numeric measure with no value, the grid
                                                ' cell is left untouched.
                                                If Not MyCell.Value Is Nothing Then
                                                    .Item(r, c) = MyCell.Value
                                                End If
                                            End If
ApplyStyleAxis1:
                                            GetAndSetCellStyle(MyGridControl, Me.QueryMeasures(i), r, c, "My_Style_")
                                        End If
                                    Next

                                Next
                            Next
                        Catch ex As Exception
                            Throw
                        End Try
                    End With
                Catch ex As Exception
                    ErrorMessage("Dissipation - Fast View", ex.Message, "Axis " & "1")
                End Try

        End Select

        ' Runs for every axis position, including after an error was reported.
        MyGridControl.Redraw = True

    End Sub

#End Region

    ''' <summary>
    ''' Replaces each data value with its share of its series total: per column when
    ''' MeasuresAxisPosition is 0, and per row when it is 1. After the loops, helper calls fill the
    ''' extra total rows, total columns and corner.
    ''' </summary>
    Friend Sub ShowPercentInSeriesDataFast(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing) Implements ITableResult.ShowPercentInSeriesDataFast
        If mvarColumnAxis Is Nothing Then Exit Sub

        Dim MyStyle As CellStyle = Nothing
        Dim MyStyleBottom As CellStyle
        Dim MyStyleFixedExtraRow As CellStyle
        Dim MyStyleFixedExtraCol As CellStyle
        Dim MyStyleRight As CellStyle
        Dim MyStyleRightBottom As CellStyle
        Dim i As Integer
        Dim c As Integer
        Dim r As Integer
        Dim MyQueryMeasure As QueryMeasure
        Dim ValueSum As Double = 0.0
        Dim MyCell As Cell
        Dim MyCellValue As Double
        Dim flgNumeric As Boolean = True

        mvarSumRowCount = 0
        mvarSumColumnCount = 0

        If mvarColumnAxis Is Nothing Then Exit Sub

        ' Example: with 3 query measures on axis 0, the grid gets 1 total row and 3 total columns;
        ' on axis 1 it gets 3 total rows and 1 total column. The data loops stop before these
        ' counts, so they never touch the total area.
        Select Case MeasuresAxisPosition
            Case 0
                mvarSumRowCount = 1
                mvarSumColumnCount = QueryMeasures.Count
            Case 1
                mvarSumRowCount = QueryMeasures.Count
                mvarSumColumnCount = 1
        End Select

        With MyGridControl
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
        End With

        MyStyleBottom = StyleBottom(MyGridControl, "QueryPercentInSeriesBottomStyle")

        MyStyleRight = StyleRight(MyGridControl, "QueryPercentInSeriesRightStyle")
        MyStyleRightBottom = StyleRightBottom(MyGridControl, "QueryPercentInSeriesRightBottomStyle")
        MyStyleFixedExtraCol = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        MyStyleFixedExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case MeasuresAxisPosition
            Case 0
                Try
                    With MyGridControl

                        .Redraw = False
                        AllowMerge(MyGridControl)
                        SetPartialViewFilterFormatedView(MyGridControl, "%")
                        MeasuresInCOLSsetFixedCols(MyGridControl, MyStyleFixedExtraRow, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES)
                        MeasuresInCOLSsetFixedRows(MyGridControl, MyStyleFixedExtraCol)

                        ' On axis 0 only, CalculateNewSums runs before the percentages replace the
                        ' data values; axis 1 does not call it.
                        CalculateNewSums(MyGridControl)

                        ' Here i holds the first data row, not a measure index.
                        i = mvarFixedRowCount
                        ' Each column takes two passes: the first sums it and the second divides.
                        ' Every share needs the complete total before any cell in the column is
                        ' overwritten.
                        For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                            ValueSum = 0.0
                            For r = i To .Rows.Count - mvarSumRowCount - 1
                                MyCell = Nothing
                                MyQueryMeasure = Nothing
                                ' Hidden rows are left out of the total. The second pass has no
                                ' visibility check, so it still converts hidden rows against this
                                ' visible-only total.
                                If .Rows(r).Visible = False Then
                                    Continue For
                                End If

                                If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Cell) Then
                                    MyCell = CType(.GetUserData(r, c), Cell)
                                End If

                                If MyCell IsNot Nothing Then
                                    MyQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                End If

                                Try
                                    ' A cell whose Value read throws is left out of the total.
                                    If MyCell.Value IsNot Nothing Then
                                    End If
                                Catch ex As Exception
                                    Continue For
                                End Try

                                ' One non-numeric value of a numeric measure stops the sum for this
                                ' column. The check below then stops all later columns as well, and
                                ' they are not converted.
                                If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.IsNumeric AndAlso MyCell.Value IsNot Nothing AndAlso Not IsNumeric(MyCell.Value) Then
                                    flgNumeric = False
                                    Exit For
                                End If

                                ' Only cells of numeric measures that hold a value are added.
                                ' Non-numeric measures and empty cells add nothing.
                                If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.IsNumeric AndAlso MyCell.Value IsNot Nothing Then
                                    MyCellValue = CType(MyCell.Value, Double)
                                    ValueSum = ValueSum + MyCellValue
                                End If
                            Next

                            If flgNumeric = False Then
                                Exit For
                            End If

                            ' The second pass starts again from the first data row and overwrites
                            ' each cell with its share.
                            For r = i To .Rows.Count - mvarSumRowCount - 1
                                MyCell = Nothing
                                MyQueryMeasure = Nothing
                                MyStyle = Nothing
                                If .GetUserData(r, c) IsNot Nothing AndAlso .GetUserData(r, c).GetType() Is GetType(Cell) Then
                                    MyCell = CType(.GetUserData(r, c), Cell)
                                End If

                                If MyCell IsNot Nothing Then
                                    MyQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                End If

                                ' Cells with no measure keep both their value and their style.
                                If Not MyQueryMeasure Is Nothing Then
                                    ' The current style is read first so the percentage helper can
                                    ' build on it. It is applied back after the branch below.
                                    MyStyle = .GetCellStyle(r, c)
                                    If MyQueryMeasure.IsNumeric Then
                                        Try
                                            If MyCell.Value IsNot Nothing Then
                                            End If
                                        Catch ex As Exception
                                            GoTo ZeroValueAxis0
                                        End Try
                                        ' Worked example: a column holding 2, 3 and 5 has ValueSum
                                        ' 10, so its cells become 0.2, 0.3 and 0.5. A zero value,
                                        ' an empty value or a zero total gives 0, which also keeps
                                        ' the division from dividing by zero.
                                        If MyCell.Value IsNot Nothing AndAlso CType(MyCell.Value, Double) <> 0 AndAlso ValueSum <> 0.0 Then
                                            MyCellValue = CType(MyCell.Value, Double) / ValueSum
                                            .Item(r, c) = MyCellValue
                                            MyStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, r, c, MyStyle, "This_diss_data_cell_PSER_")
                                        Else
ZeroValueAxis0:
                                            .Item(r, c) = 0
                                            MyStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, r, c, MyStyle, "This_diss_data_cell_PSER_")
                                        End If
                                    Else
                                        ' Non-numeric measures go to MyCellIfNotValue instead of
                                        ' being divided.
                                        MyCellIfNotValue(MyGridControl, r, c, MyCell, MyQueryMeasure)
                                    End If
                                End If
                                If Not MyStyle Is Nothing Then
                                    .SetCellStyle(r, c, MyStyle)
                                End If
                            Next
                        Next

                        ' After the column loop, the right total columns, bottom total row and
                        ' corner are filled and the filters are turned back on. These steps also
                        ' run when the loop stopped early on a non-numeric value.
                        MeasuresInCOLSdataRight(MyGridControl, MyStyleRight, "This_PSER_Style_Right_", "PSER")
                        MeasuresInCOLSdataBottom(MyGridControl, MyStyleBottom, "This_PSER_Style_Bottom", "PSER")
                        MeasuresInCOLS_NOTHING_Right_corner(MyGridControl, MyStyleRightBottom, "None", "SUM")
                        SetFiltersOnGridOn(MyGridControl)
                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "%")
                    End With
                Catch ex As Exception
                    ' Reports the failure with its axis number. Redraw is still restored below.
                    ErrorMessage("Percent In Series - Fast View", ex.Message, "Axis " & "0")
                End Try
            Case 1
                Try
                    With MyGridControl
                        .Redraw = False
                        AllowMerge(MyGridControl)
                        ' Axis 1 sets up its headers but skips both the partial view filter step
                        ' and CalculateNewSums used on axis 0.
                        MeasuresInROWSsetFixedRows(MyGridControl, MyStyleFixedExtraCol, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES)
                        MeasuresInROWSsetFIXEDCols(MyGridControl, MyStyleFixedExtraRow)
                        Try
                            ' The loop names are swapped in this layout: i walks data rows and r
                            ' walks data columns, so GetUserData(i, r) reads row i, column r.
                            For i = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                ValueSum = 0.0
                                ' This layout has no visibility check, so every data column counts
                                ' toward the row total.
                                For r = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    MyCell = Nothing
                                    MyQueryMeasure = Nothing
                                    If .GetUserData(i, r) IsNot Nothing AndAlso .GetUserData(i, r).GetType() Is GetType(Cell) Then
                                        MyCell = CType(.GetUserData(i, r), Cell)
                                    End If

                                    If MyCell IsNot Nothing Then
                                        MyQueryMeasure = GetFastQueryMeasure(MyGridControl, i, r)
                                    End If

                                    Try
                                        If MyCell.Value IsNot Nothing Then
                                        End If
                                    Catch ex As Exception
                                        Continue For
                                    End Try

                                    ' There is no IsNumeric test before this cast. A value of a
                                    ' numeric measure that is not a number makes the cast throw;
                                    ' the inner handler catches it, and all remaining rows are
                                    ' then left unconverted.
                                    If MyQueryMeasure IsNot Nothing AndAlso MyCell.Value IsNot Nothing AndAlso MyQueryMeasure.IsNumeric Then
                                        MyCellValue = CType(MyCell.Value, Double)
                                        ValueSum = ValueSum + MyCellValue
                                    End If
                                Next

                                ' The second pass over the same row replaces each value with its
                                ' share of the row total computed above.
                                For r = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    MyCell = Nothing
                                    MyQueryMeasure = Nothing
                                    MyStyle = Nothing
                                    If .GetUserData(i, r) IsNot Nothing AndAlso .GetUserData(i, r).GetType() Is GetType(Cell) Then
                                        MyCell = CType(.GetUserData(i, r), Cell)
                                    End If

                                    If MyCell IsNot Nothing Then
                                        MyQueryMeasure = GetFastQueryMeasure(MyGridControl, i, r)
                                    End If

                                    If Not MyQueryMeasure Is Nothing Then
                                        MyStyle = .GetCellStyle(i, r)
                                        If MyQueryMeasure.IsNumeric Then
                                            Try
                                                If MyCell.Value IsNot Nothing Then
                                                End If
                                            Catch ex As Exception
                                                GoTo ZeroValueAxis1
                                            End Try
                                            ' Unlike axis 0, zero values are not singled out,
                                            ' since 0 divided by a nonzero total is 0 anyway.
                                            ' Example: a row holding 4 and 12 has a total of 16,
                                            ' so the cells become 0.25 and 0.75.
                                            If MyCell.Value IsNot Nothing AndAlso ValueSum <> 0.0 Then
                                                MyCellValue = CType(MyCell.Value, Double) / ValueSum
                                                .Item(i, r) = MyCellValue
                                                MyStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, i, r, MyStyle, "This_diss_data_cell_PSER_")
                                            Else
ZeroValueAxis1:
                                                .Item(i, r) = 0
                                                MyStyle = GetAndSetPercentageCellStyle(MyGridControl, MyQueryMeasure, i, r, MyStyle, "This_diss_data_cell_PSER_")
                                            End If
                                        Else
                                            MyCellIfNotValue(MyGridControl, i, r, MyCell, MyQueryMeasure)
                                        End If
                                    End If
                                    If Not MyStyle Is Nothing Then
                                        .SetCellStyle(i, r, MyStyle)
                                    End If
                                Next
                            Next
                        Catch ex As Exception
                            ' Shows a plain message and continues, so the total helpers below
                            ' still run on rows that may be only partly converted.
                            MessageBox.Show("Percent in series Data Fast")
                        End Try
                        ' Fills the total column, the total rows and the corner for the row
                        ' layout. They run after every data row has been processed, or after the
                        ' loop stopped on an error.
                        MeasuresInROWS_PercentInSeries_dataRight(MyGridControl, MyStyleRight, "None", "SUM")
                        MeasuresInROWS_PercentInSeries_dataBottom(MyGridControl, MyStyleBottom, "None", "SUM")
                        MeasuresInROWS_NOTHING_Right_corner(MyGridControl, MyStyleRightBottom, "None", "SUM")
                    End With
                Catch ex As Exception
                    ErrorMessage("Percent In Series - Fast View", ex.Message, "Axis " & "1")
                End Try
        End Select

        ' Restores drawing on every path, including after either error handler has run.
        MyGridControl.Redraw = True
    End Sub

#End Region

End Class
End Namespace
