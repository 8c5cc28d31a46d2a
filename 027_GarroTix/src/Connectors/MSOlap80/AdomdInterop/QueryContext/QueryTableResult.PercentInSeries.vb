#Region " Imports "

Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Data.Common
Imports C1.C1Preview
Imports GarroTixAdomdConstants
Imports GarroTixCommonErrorInfo
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.Tooltips
Imports GarroTix.CP3.Expressions
Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Imports Dss = GarroTixAdomdServer2000

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region " Attributes "

#End Region

#Region " Percent In Series "

#Region " Show Percent In Series Data "

    ''' <summary>
    ''' Rewrites the data cells as each cell's share of its column total (measures on columns) or
    ''' row total (measures on rows). It then fills the extra total rows and columns and their
    ''' styles.
    ''' </summary>
    Private Sub ShowPercentInSeriesData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        With Me

            Const LeftBottomStyleName As String = "QueryPercentInSeriesBottomStyle" 'Chage this name from the Left Bottom Style
            Const RightStyleName As String = "QueryPercentInSeriesRightStyle" 'Chage this name from the Right Style
            Const RightBottomStyleName As String = "QueryPercentInSeriesRightBottomStyle" 'Chage this name from the Right Bottom Style

            Dim StrStyleFORMAT As CellStyle = Nothing
            Dim StyleLeftBottom As CellStyle
            Dim StyleFixedForExtraColumn As CellStyle
            Dim StyleFixedForExtraRow As CellStyle
            Dim RightStyle As CellStyle
            Dim RightBottomStyle As CellStyle

            Dim mvarColumnIndex As Integer
            Dim mvarRowIndex As Integer
            Dim mvarPercentInSeriesMeasureTotal As Double = 0

            Dim i As Integer
            Dim Flag As Boolean
            Dim mvarPercentInSeriesCounter As Integer
            Dim mvarPercentInSeriesTotal As Double
            Dim mvarPercentInSeriesValue As Double

            Dim oCell As QueryTableCell

            ' Without a column axis the grid is left untouched.
            If .mvarColumnAxis Is Nothing Then

                'Do nothing

            Else

                ' With no data array the work is handed to ShowPercentInSeriesDataFast and nothing
                ' below runs.
                If .mvarDataArray Is Nothing Then

                    ShowPercentInSeriesDataFast(MyGridControl, MyImageList16Olap)

                Else

                    ' Both counts are reset on every call, so extras from an earlier layout are
                    ' not carried over.
                    .mvarSumRowCount = 0
                    .mvarSumColumnCount = 0

                    If .mvarColumnAxis Is Nothing Then Exit Sub
                    ' For any other axis position both counts stay 0. The grid is then sized
                    ' without extra rows or columns, and neither branch below fills it.
                    Select Case Me.MeasuresAxisPosition

                        Case enuQueryAxis.COLUMNS
                            'Measures are on COLUMNS - Question: Should I replace the Change of Direction with the command ShowPercentInSeriesDataFast? I will not do something similar now. I have to find the faster way to fill the data on the grid
                            .mvarSumRowCount = 1 'Add one row in the bottom of the table
                            .mvarSumColumnCount = .QueryMeasures.Count
                        Case enuQueryAxis.ROWS
                            'Measures are on ROWS
                            .mvarSumRowCount = .QueryMeasures.Count
                            .mvarSumColumnCount = 1

                    End Select

                    With MyGridControl
                        ' E.g. 5 data columns, 2 fixed columns and 3 measures on columns give 10
                        ' grid columns. The extra ones always sit after the data columns.
                        .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                        .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                    End With

                    StyleLeftBottom = StyleBottom(MyGridControl, LeftBottomStyleName)
                    RightStyle = StyleRight(MyGridControl, RightStyleName)
                    RightBottomStyle = StyleRightBottom(MyGridControl, RightBottomStyleName)
                    StyleFixedForExtraColumn = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                    StyleFixedForExtraRow = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                    'Load Data Version Jan 04, 2006
                    Select Case Me.MeasuresAxisPosition

                        Case enuQueryAxis.COLUMNS
                            'Measures are on COLUMNS - Done - 7

                            Try

                                With MyGridControl

                                    'Stop the Re-Draw for a second
                                    .Redraw = False

                                    Me.AllowMerge(MyGridControl)

                                    Me.MeasuresInCOLSsetFixedCols(MyGridControl, StyleFixedForExtraRow, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES)

                                    Me.MeasuresInCOLSsetFixedRows(MyGridControl, StyleFixedForExtraColumn)

                                    'Calculate the new sums - Full View
                                    Me.CalculateNewSums_FullView(MyGridControl)

                                    ' Measures on columns: each data column is scaled by its own
                                    ' total over the visible rows. The extra total columns on the
                                    ' right are left out. Hidden rows add nothing to the total and
                                    ' keep whatever they showed.
                                    For mvarColumnIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                        'Clear the Percent in Set Summary
                                        mvarPercentInSeriesTotal = 0
                                        ' Totals and fractions are always taken from
                                        ' oCell.ValueOriginal, never from the grid item, so
                                        ' running this again over a grid that already shows
                                        ' percentages does not divide a percentage a second time.
                                        For mvarRowIndex = mvarFixedRowCount To MyGridControl.Rows.Count - mvarSumRowCount - 1
                                            'Percent In Set Summary

                                            'First get the total
                                            If MyGridControl.Rows(mvarRowIndex).Visible = False Then
                                                'Hidden Row

                                                'No need to rise the counter

                                            Else
                                                'Visible Row

                                                oCell = MyGridControl.GetUserData(mvarRowIndex, mvarColumnIndex)

                                                If Not oCell Is Nothing Then
                                                    If oCell.IsNumericCell = True Then
                                                        mvarPercentInSeriesValue = oCell.ValueOriginal
                                                        mvarPercentInSeriesTotal += mvarPercentInSeriesValue
                                                    End If
                                                End If

                                            End If

                                        Next mvarRowIndex

                                        For mvarRowIndex = mvarFixedRowCount To MyGridControl.Rows.Count - mvarSumRowCount - 1
                                            'Percent In Set Data Cell Format

                                            If MyGridControl.Rows(mvarRowIndex).Visible = False Then
                                                'Hidden Row

                                                'No need to format

                                            Else
                                                'Visible Row

                                                oCell = MyGridControl.GetUserData(mvarRowIndex, mvarColumnIndex)

                                                If Not oCell Is Nothing Then
                                                    ' A zero total, an empty value or a non-numeric cell
                                                    ' keeps its original value here. In the
                                                    ' measures-on-rows branch, a zero total shows 0
                                                    ' instead.
                                                    If oCell.IsNumericCell = True AndAlso Not oCell.ValueOriginal Is Nothing AndAlso mvarPercentInSeriesTotal <> 0 Then
                                                        ' E.g. visible values 2, 3 and 5 in one column give
                                                        ' a total of 10, so the cells show 0.2, 0.3 and 0.5,
                                                        ' formatted as 20.00%, 30.00% and 50.00%.
                                                        mvarPercentInSeriesValue = CDbl(oCell.ValueOriginal) / mvarPercentInSeriesTotal

                                                        'Set the Value as Percent in the Grid Control
                                                        .Item(mvarRowIndex, mvarColumnIndex) = mvarPercentInSeriesValue

                                                        'Set the New value
                                                        oCell.PercentInSet = mvarPercentInSeriesValue

                                                        'Set the Percentage Format
                                                        StrStyleFORMAT = .GetCellStyle(mvarRowIndex, mvarColumnIndex)

                                                        If StrStyleFORMAT Is Nothing Then
                                                            ' The named style is shared by every cell of the
                                                            ' same measure that has no style of its own, so the
                                                            ' format set here applies to all of those cells.
                                                            If Not .Styles("This_diss_data_cell_" & oCell.QueryMeasure.MeasureName) Is Nothing Then
                                                                'Style found already
                                                                StrStyleFORMAT = .Styles("This_diss_data_cell_" & oCell.QueryMeasure.MeasureName)
                                                            Else
                                                                'Style not found already
                                                                StrStyleFORMAT = .Styles.Add("This_diss_data_cell_" & oCell.QueryMeasure.MeasureName)
                                                            End If

                                                            StrStyleFORMAT.Format = "0.00%"
                                                        Else
                                                            StrStyleFORMAT.Format = "0.00%"
                                                        End If

                                                    Else
                                                        'Keep the same NumberFormat

                                                        StrStyleFORMAT = .GetCellStyle(mvarRowIndex, mvarColumnIndex)
                                                        If StrStyleFORMAT Is Nothing Then
                                                            If Not .Styles("This_diss_data_cell_" & oCell.QueryMeasure.MeasureName) Is Nothing Then
                                                                'Style found already
                                                                StrStyleFORMAT = .Styles("This_diss_data_cell_" & oCell.QueryMeasure.MeasureName)
                                                            Else
                                                                'Style not found already
                                                                StrStyleFORMAT = .Styles.Add("This_diss_data_cell_" & oCell.QueryMeasure.MeasureName)
                                                            End If
                                                        End If

                                                        If Not oCell.ValueOriginal Is Nothing Then
                                                            .Item(mvarRowIndex, mvarColumnIndex) = oCell.ValueOriginal

                                                        End If

                                                    End If

                                                    If Not StrStyleFORMAT Is Nothing Then
                                                        .SetCellStyle(mvarRowIndex, mvarColumnIndex, StrStyleFORMAT)
                                                    End If

                                                End If

                                            End If
                                        Next mvarRowIndex

                                    Next mvarColumnIndex

                                    ' Each measure owns one extra right column, in measure order:
                                    ' mvarColumnCount + mvarFixedColumnCount + counter. E.g. 4
                                    ' data columns, 1 fixed column and 2 measures put the second
                                    ' measure's column at index 6.
                                    For mvarPercentInSeriesCounter = 0 To Me.QueryMeasures.Count - 1
                                        'Get the percent in series for every measure value

                                        'First get the total for that specific measure value
                                        mvarPercentInSeriesMeasureTotal = NovaSuma_FullView(Me.QueryMeasures(mvarPercentInSeriesCounter))

                                        For mvarRowIndex = mvarFixedRowCount To MyGridControl.Rows.Count - mvarSumRowCount - 1
                                            'Add the values for the newely added Extra Right Column

                                            If MyGridControl.Rows(mvarRowIndex).Visible = False Then
                                                'Hidden Row

                                                'No need to add the Percent In Set Data

                                            Else
                                                'Visible Row

                                                mvarPercentInSeriesValue = 0
                                                ' Flag tells whether this row has at least one cell
                                                ' of the current measure. Only such rows get a value
                                                ' and a style in that measure's extra column.
                                                Flag = False
                                                i = 0

                                                For mvarColumnIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                                    'Expand in Columns

                                                    oCell = MyGridControl.GetUserData(mvarRowIndex, mvarColumnIndex)

                                                    If Not oCell Is Nothing Then

                                                        If oCell.CellMeasure.Equals(Me.QueryMeasures(mvarPercentInSeriesCounter).MeasureName) = True Then
                                                            'Find the Measure Column on which we should displau the Percent in Series
                                                            Flag = True
                                                            'Rise the counter
                                                            i = i + 1
                                                            If oCell.IsNumericCell = True AndAlso Not oCell.ValueOriginal Is Nothing Then
                                                                'The cell is numeric
                                                                mvarPercentInSeriesTotal = oCell.ValueOriginal
                                                                mvarPercentInSeriesValue += mvarPercentInSeriesTotal
                                                            Else
                                                                'Do Nothing - The cell is not numeric - so I will be keeping the value to NOTHING
                                                            End If

                                                        End If

                                                    End If

                                                Next mvarColumnIndex

                                                If Flag = True Then

                                                    If Me.QueryMeasures(mvarPercentInSeriesCounter).IsNumeric = True Then

                                                        'The cell is numeric and change is allowed
                                                        'Add a new column and Populate it with the Percent in Series Data
                                                        'Note: I need to know from which measure should be calcilated the TOTAL

                                                        'Check that the denominator from the % is different from zero. - Microsoft.Msdn.com, 5984 [Query Problem] Percent In Series shows NaN or Zero
                                                        If mvarPercentInSeriesMeasureTotal <> 0 Then

                                                            ' The extra column's user data is a plain Double,
                                                            ' not a QueryTableCell as in the data columns, so
                                                            ' code reading GetUserData over the whole grid must
                                                            ' not assume the cell type. Item and user data get
                                                            ' the same fraction, e.g. a row sum of 30 against a
                                                            ' measure total of 120 stores 0.25.
                                                            .Item(mvarRowIndex, mvarColumnCount + mvarFixedColumnCount + mvarPercentInSeriesCounter) = mvarPercentInSeriesValue / mvarPercentInSeriesMeasureTotal
                                                            'Addition - Microsoft.Msdn.com, 5984 [Query Problem] Percent In Series shows NaN or Zero
                                                            .SetUserData(mvarRowIndex, mvarColumnCount + mvarFixedColumnCount + mvarPercentInSeriesCounter, mvarPercentInSeriesValue / mvarPercentInSeriesMeasureTotal)
                                                        End If

                                                    Else
                                                        'Do Nothing - The cell is not Numeric and it can't be changed
                                                    End If

                                                    ' This runs for every row that holds the measure,
                                                    ' whether or not a value was written.
                                                    Me.SetPercentageCellStyle(MyGridControl, Me.QueryMeasures(mvarPercentInSeriesCounter), mvarRowIndex, mvarColumnCount + mvarFixedColumnCount + mvarPercentInSeriesCounter, RightStyle, "This_PSER_Full_Right_")

                                                End If

                                            End If

                                        Next mvarRowIndex

                                    Next mvarPercentInSeriesCounter

                                    ' Fills the single bottom total row for the data columns.
                                    Me.MeasuresInCOLUMNS_DataBottom_FullView(MyGridControl, StyleLeftBottom, "This_PSER_diss_bottom_style_", "PSER")

                                    ' In this branch there is exactly one extra bottom row, at
                                    ' index mvarRowCount + mvarFixedRowCount. Its cells under the
                                    ' extra right columns are blanked and get the corner style.
                                    For mvarColumnIndex = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                                        'Add an empty cell in the right bottom corner for the sum in every column

                                        'Set an empty string in the cell
                                        .Item(mvarRowCount + mvarFixedRowCount, mvarColumnIndex) = ""

                                        'Addition - 7874 [Prodcution - Field and Headers used in Quick Measures Revision]
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount, mvarColumnIndex, RightBottomStyle)

                                    Next mvarColumnIndex

                                End With

                                'Version Jan 20, 2006
                                SetFullViewFilterFormatedView(MyGridControl, "%")
                                'Enable the filter menu in full View
                                SetFiltersOnGridOn(MyGridControl)
                                'Set the Filters Values
                                RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "%")

                            Catch ex As Exception
                                ErrorMessage("Percent In Series - Full View", ex.Message, "Axis 0")
                            End Try

                        Case enuQueryAxis.ROWS
                            'Measures are on ROWS - Done - 7

                            Try

                                With MyGridControl

                                    'Stop the Re-Draw for a second
                                    .Redraw = False

                                    Me.AllowMerge(MyGridControl)
                                    Me.MeasuresInROWSsetFixedRows(MyGridControl, StyleFixedForExtraColumn, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES)
                                    Me.MeasuresInROWSsetFIXEDCols(MyGridControl, StyleFixedForExtraRow)

                                    ' Measures on rows: each row is scaled by its own total over
                                    ' the data columns. Unlike the columns branch, hidden rows are
                                    ' processed too.
                                    For mvarRowIndex = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                        'Go through -
                                        'Get the total sum for every row

                                        mvarPercentInSeriesTotal = 0
                                        For mvarColumnIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            'Expand in Column

                                            oCell = MyGridControl.GetUserData(mvarRowIndex, mvarColumnIndex)

                                            If Not oCell Is Nothing Then

                                                If oCell.IsNumericCell = True Then
                                                    mvarPercentInSeriesValue = oCell.ValueOriginal
                                                    mvarPercentInSeriesTotal = mvarPercentInSeriesTotal + mvarPercentInSeriesValue
                                                Else
                                                    'There is no need to add data to the counter
                                                End If

                                            End If

                                        Next mvarColumnIndex

                                        'Set the percent data cells

                                        For mvarColumnIndex = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            'Expand in Column

                                            oCell = MyGridControl.GetUserData(mvarRowIndex, mvarColumnIndex)

                                            If Not oCell Is Nothing Then
                                                If oCell.IsNumericCell = True Then
                                                    'Changes allowed only in numeric cells

                                                    If Not oCell.ValueOriginal Is Nothing AndAlso mvarPercentInSeriesTotal <> 0 Then
                                                        mvarPercentInSeriesValue = CDbl(oCell.ValueOriginal) / mvarPercentInSeriesTotal
                                                        'Set the Value
                                                        .Item(mvarRowIndex, mvarColumnIndex) = mvarPercentInSeriesValue
                                                        oCell.PercentInSet = mvarPercentInSeriesValue

                                                        'Change the Color of the cell
                                                        StrStyleFORMAT = .GetCellStyle(mvarRowIndex, mvarColumnIndex)

                                                        StrStyleFORMAT = Me.GetAndSetPercentageCellStyle(MyGridControl, oCell.QueryMeasure, mvarRowIndex, mvarColumnIndex, StrStyleFORMAT, "This_diss_data_cell_PSER_")

                                                    Else
                                                        ' A zero row total or an empty value shows 0 and
                                                        ' stores PercentInSet = 0. The cell still gets the
                                                        ' percentage style.
                                                        .Item(mvarRowIndex, mvarColumnIndex) = 0
                                                        oCell.PercentInSet = 0

                                                        'Change the Color of the cell
                                                        StrStyleFORMAT = .GetCellStyle(mvarRowIndex, mvarColumnIndex)

                                                        StrStyleFORMAT = Me.GetAndSetPercentageCellStyle(MyGridControl, oCell.QueryMeasure, mvarRowIndex, mvarColumnIndex, StrStyleFORMAT, "This_diss_data_cell_PSER_")

                                                    End If
                                                Else
                                                    ' Non-numeric cells keep their original value and
                                                    ' their current style.
                                                    StrStyleFORMAT = .GetCellStyle(mvarRowIndex, mvarColumnIndex)
                                                    .Item(mvarRowIndex, mvarColumnIndex) = oCell.ValueOriginal

                                                End If

                                            End If

                                            If Not StrStyleFORMAT Is Nothing Then .SetCellStyle(mvarRowIndex, mvarColumnIndex, StrStyleFORMAT)
                                            StrStyleFORMAT = Nothing

                                        Next mvarColumnIndex

                                    Next mvarRowIndex

                                    'Done Correctly - Corrected Version - Dec 13, 2005
                                    Me.MeasuresInROWS_DataRight_FullView(MyGridControl, StyleLeftBottom, "None", "PSER")

                                    Me.MeasuresInROWS_DataBottom_FullView(MyGridControl, StyleLeftBottom, "This_PSER_Style_Bottom_", "PSER")

                                    ' Here mvarSumColumnCount is 1, so the last column is the only
                                    ' extra one. Each extra bottom row's cell in it is blanked and
                                    ' gets the corner style.
                                    For mvarRowIndex = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                                        'Add an empty cell in the right bottom corner for the sum in every column

                                        'Set an empty string in the cell
                                        .Item(mvarRowIndex, .Cols.Count - 1) = ""

                                        .SetCellStyle(mvarRowIndex, .Cols.Count - 1, RightBottomStyle)

                                    Next mvarRowIndex

                                End With

                                'Version Jan 20, 2006
                                Me.SetFiltersOnGridOff(MyGridControl)

                            Catch ex As Exception
                                ErrorMessage("Percent In Series - Full View", ex.Message, "Axis 1")
                            End Try

                    End Select

                    ' Exceptions in both branches are caught, so this line is reached even after a
                    ' failure and the grid always repaints. It also runs when MeasuresAxisPosition
                    ' matches neither case.
                    MyGridControl.Redraw = True

                End If

            End If

        End With

    End Sub

#End Region

#Region " Set Filters On/Off "

    Public Sub SetFiltersOnGridOff(ByRef ThisgridControl As C1.Win.C1FlexGrid.C1FlexGrid) Implements ITableResult.SetFiltersOnGridOff
        ' LockFilter is True only while AllowFiltering changes, and is False again when this
        ' returns normally.
        LockFilter = True
        ThisgridControl.AllowFiltering = False
        LockFilter = False
    End Sub

    Public Sub SetFiltersOnGridOn(ByRef ThisgridControl As C1.Win.C1FlexGrid.C1FlexGrid) Implements ITableResult.SetFiltersOnGridOn
        ' LockFilter is True only while AllowFiltering changes, and is False again when this
        ' returns normally.
        LockFilter = True
        ThisgridControl.AllowFiltering = True
        LockFilter = False
    End Sub

#End Region

#End Region

End Class

End Namespace
