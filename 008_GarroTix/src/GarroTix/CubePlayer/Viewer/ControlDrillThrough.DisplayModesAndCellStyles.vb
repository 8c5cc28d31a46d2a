' Switches the drill-through grid between display modes (percent in series, average, normal,
' min/max highlighting) and clears those formats again. Each mode resizes the C1FlexGrid from the
' shared counters mvarColumnCount, mvarRowCount, mvarFixedRowCount and mvarFixedColumnCount. It
' also sets mvarSumRowCount and mvarSumColumnCount, which mark how many trailing rows and columns
' the data loops skip. Work runs with Redraw off, any exception goes to ErrorMessage, and Redraw
' is turned back on afterwards. Cell styles live in the grid's Styles collection under fixed or
' per-column names and are fetched or created on demand, so repeated calls reuse them. The percent
' and min/max modes overwrite cell values in place, while ClearFormats resets only styles.
Option Strict Off
Option Explicit On 


Imports System
Imports System.Runtime.InteropServices

Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility.Localization

Imports GarroTix.CP3.Expressions
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DataProviderHelper
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports System.Drawing

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class ControlDrillThrough : Inherits GarroTix.Controls.ControlBase.SuperHeaderControl


#Region "Properties"

        ''' <summary>
        ''' Names under which the percent-in-series, max and min styles are stored in the grid's
        ''' Styles collection, so every call finds the same style objects again.
        ''' </summary>
        Private Const ATTRIBUTE_TABLE_PERCENT_IN_SERIES_RIGHT_STYLE As String = "QueryPercentInSeriesRightStyle"
        Private Const ATTRIBUTE_TABLE_PERCENT_IN_SERIES_BOTTOM_STYLE As String = "QueryPercentInSeriesBottomStyle"
        Private Const ATTRIBUTE_TABLE_PERCENT_IN_SERIES_RIGHT_BOTTOM_STYLE As String = "QueryPercentInSeriesRightBottomStyle"
        Private Const ATTRIBUTE_TABLE_MAX_STYLE As String = "QueryMaxStyle"
        Private Const ATTRIBUTE_TABLE_MIN_STYLE As String = "QueryMinStyle"

#End Region

        ''' <summary>
        ''' Replaces each numeric data cell with its share of its column total and formats it as a
        ''' percentage. The first pass over a column sums the rows, and the second pass divides each
        ''' cell by that sum. Example: a column holding 10, 30 and an empty cell gives a total of
        ''' 40, and the cells become 0.25, 0.75 and 0, shown as 25.00%, 75.00% and 0.00%.
        ''' </summary>
        Private Sub ShowPercentInSeriesDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
            Dim MySumValue, MyTotal As Double
            Dim MyThisStyle As CellStyle = Nothing
            Dim MyThisBaseStyle, MyThisBaseStyleR, MyThisBaseStyleRB As CellStyle
            Dim MyFixedThisBaseStyle, MyFixedThisBaseStyleR As CellStyle

            MySumValue = 0
            MyTotal = 0
            ' The sum counters are shared with the other display modes and decide where the data
            ' loops stop, so each mode sets them before resizing.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0

            ' One trailing row is reserved here, so the total and percent loops below stop one row
            ' short of the last grid row.
            mvarSumRowCount = 1 'Add Extra Rows
            With MyGridControl
                'MUST MUST MUST set fixed row count in Form, if not you get in trouble with rowcount  -   .AddRow or AddColumn does not work 
                .Cols.Count = mvarColumnCount

                ' The row count is built from mvarFixedRowCount here, while ShowAverage and
                ' ShowNormal use mvarSumRowCount, so the grid size depends on which mode ran last.
                .Rows.Count = mvarRowCount - 1 + mvarFixedRowCount
            End With


            'here - (RowColor, UneveenFont & Fixed Header <<<<<
            MyThisBaseStyle = StyleBottom(MyGridControl, ATTRIBUTE_TABLE_PERCENT_IN_SERIES_BOTTOM_STYLE)
            ' Besides returning them, these calls make sure the named styles exist in the grid;
            ' StyleBottom, for instance, creates its style only when the name is not yet present.
            MyThisBaseStyleR = StyleRight(MyGridControl, ATTRIBUTE_TABLE_PERCENT_IN_SERIES_RIGHT_STYLE)
            MyThisBaseStyleRB = StyleRightBottom(MyGridControl, ATTRIBUTE_TABLE_PERCENT_IN_SERIES_RIGHT_BOTTOM_STYLE)
            MyFixedThisBaseStyle = StyleFixedExtraCol(MyGridControl, ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE)
            MyFixedThisBaseStyleR = StyleFixedExtraRow(MyGridControl, ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE)
            Try
                With MyGridControl
                    ' Redraw stays off while every cell is rewritten. It is switched back on after
                    ' the Try block, so an exception still leaves the grid painting.
                    .Redraw = False
                    .AllowMerging = AllowMergingEnum.FixedOnly
                    MeasuresInCOLSsetFixedCols(MyGridControl, MyFixedThisBaseStyleR, "%")
                    ' mvarSumColumnCount is 0 here, so the loop reaches the last column.
                    ' Non-numeric columns keep their values and styles untouched.
                    For IenumCol As Integer = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                        MyTotal = 0
                        If Not MyIsNumeric(.Cols(IenumCol).DataType) Then Continue For
                        ' The cells will hold fractions, so this format multiplies by 100 for
                        ' display: 0.25 shows as 25.00%.
                        .Cols(IenumCol).Format = "#,#0.00%"
                        Dim MyQMHack As QueryMeasure = Nothing
                        Dim MyTableCellHack As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                        'Get the Total.
                        For IEnumRow As Integer = mvarFixedRowCount To .Rows.Count - 1 - mvarSumRowCount
                            If .Item(IEnumRow, IenumCol) IsNot Nothing Then
                                ' A value that CDbl cannot convert counts as 0, so text in a
                                ' numeric column neither breaks the total nor adds to it.
                                Try : MySumValue = CDbl(.Item(IEnumRow, IenumCol))
                                Catch ex As Exception : MySumValue = 0 : End Try
                            Else : MySumValue = 0 : End If
                            ' Negative values reduce the total. With 5 and -5 the total is 0, and
                            ' the zero-total branch below sets both cells to 0.
                            MyTotal = MyTotal + MySumValue
                        Next

                        'Set the values...
                        For IEnumRow As Integer = mvarFixedRowCount To .Rows.Count - 1 - mvarSumRowCount
                            If .Item(IEnumRow, IenumCol) IsNot Nothing Then
                                Try : MySumValue = CDbl(.Item(IEnumRow, IenumCol))
                                Catch ex As Exception : MySumValue = 0 : End Try
                            Else : MySumValue = 0 : End If

                            If True Then
                                MyThisStyle = .GetCellStyle(IEnumRow, IenumCol)
                                ' Division happens only when the cell has a value and both the
                                ' value and the total are nonzero. This avoids dividing by zero
                                ' and turns empty cells into 0 instead of leaving them blank.
                                If Not .Item(IEnumRow, IenumCol) Is Nothing AndAlso Not MySumValue = 0 AndAlso Not MyTotal = 0 Then
                                    MySumValue = MySumValue / MyTotal
                                    .Item(IEnumRow, IenumCol) = MySumValue
                                    ' An existing cell style is kept; only a cell without one gets
                                    ' the per-column style named This_diss_data_cell_PSER_ plus
                                    ' the column index.
                                    MyThisStyle = GetAndSetPercentageCellStyle(MyGridControl, Nothing, IEnumRow, IenumCol, MyThisStyle, "This_diss_data_cell_PSER_")
                                Else
                                    .Item(IEnumRow, IenumCol) = 0
                                    MyThisStyle = GetAndSetPercentageCellStyle(MyGridControl, Nothing, IEnumRow, IenumCol, MyThisStyle, "This_diss_data_cell_PSER_")
                                End If
                            Else
                                MyCellIfNotValue(MyGridControl, IEnumRow, IenumCol, Nothing, Nothing)
                            End If
                            ' The helper returns Nothing if the style lookup failed, and in that
                            ' case the cell keeps whatever style it had.
                            If Not IsNothing(MyThisStyle) Then .SetCellStyle(IEnumRow, IenumCol, MyThisStyle)
                        Next
                    Next

                    ' Runs after all columns are converted, with the PSER tag and the fixed
                    ' extra-row style, so it sees the percentage values rather than the raw
                    ' numbers.
                    MeasuresInCOLSdataBottom(MyGridControl, MyFixedThisBaseStyleR, "This_PSER_Style_Bottom", "PSER")

                End With

            Catch ex As Exception
                ' The error is shown to the user and not rethrown, so a failure in one column
                ' leaves the columns already converted in their new state.
                ErrorMessage("Percent In Series - Fast View", ex.Message, "Axis 0")
            End Try
            MyGridControl.Redraw = True
        End Sub


        ''' <summary>
        ''' Sets up the average display. It reserves one extra bottom row and passes the A header
        ''' marker and the AVG tag to the shared bottom-row routine, which fills that row from the
        ''' data.
        ''' </summary>
        Public Sub ShowAverage(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
            Dim MyThisBaseStyle, MyThisBaseStyleR, MyThisBaseStyleRB, MyFixedThisBaseStyle, MyFixedThisBaseStyleR As CellStyle
            Dim MyCellSaver As Double = 0
            mvarSumRowCount = 1 'Add Extra Rows
            mvarSumColumnCount = 0
            With MyGridControl
                'MUST MUST MUST set fixed row count in Form, if not you get in trouble with rowcount  -   .AddRow or AddColumn does not work 
                .Cols.Count = mvarColumnCount
                ' With mvarSumRowCount at 1, this makes the row count equal mvarRowCount, leaving
                ' room for the extra bottom row.
                .Rows.Count = mvarRowCount - 1 + mvarSumRowCount
            End With
            'here - (RowColor, UneveenFont & Fixed Header <<<<<
            MyThisBaseStyle = StyleBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_BOTTOM_STYLE)
            ' The sums styles are fetched or created even though only the fixed extra-row style is
            ' passed on; the calls still register the named styles in the grid.
            MyThisBaseStyleR = StyleRight(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_STYLE)
            MyThisBaseStyleRB = StyleRightBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_BOTTOM_STYLE)
            MyFixedThisBaseStyle = StyleFixedExtraCol(MyGridControl, ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE)
            MyFixedThisBaseStyleR = StyleFixedExtraRow(MyGridControl, ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE)
            Try
                With MyGridControl
                    .Redraw = False
                    .AllowMerging = AllowMergingEnum.FixedOnly
                    MeasuresInCOLSsetFixedCols(MyGridControl, MyFixedThisBaseStyleR, "A")
                    ' The same bottom-row routine used by the percent mode, called with the AVG
                    ' tag so it produces averages instead of percentages.
                    MeasuresInCOLSdataBottom(MyGridControl, MyFixedThisBaseStyleR, "This_Sum_Bottom_Row_Style_", "AVG")
                End With
            Catch ex As Exception
                ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 0")
            End Try
            MyGridControl.Redraw = True
        End Sub

        ''' <summary>
        ''' Returns the grid to its plain layout. It clears both sum counters, so no extra row or
        ''' column is reserved, and rebuilds the data through the table routine with the NORM tag.
        ''' </summary>
        Public Sub ShowNormal(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
            Dim MyThisBaseStyle, MyThisBaseStyleR, MyThisBaseStyleRB, MyFixedThisBaseStyle, MyFixedThisBaseStyleR As CellStyle
            Dim MyCellSaver As Double = 0
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            With MyGridControl
                'MUST MUST MUST set fixed row count in Form, if not you get in trouble with rowcount  -   .AddRow or AddColumn does not work 
                .Cols.Count = mvarColumnCount
                ' With no sum rows this sets the row count to mvarRowCount - 1, which drops the
                ' extra row the average or percent modes added.
                .Rows.Count = mvarRowCount - 1 + mvarSumRowCount
            End With
            'here - (RowColor, UneveenFont & Fixed Header <<<<<
            MyThisBaseStyle = StyleBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_BOTTOM_STYLE)
            MyThisBaseStyleR = StyleRight(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_STYLE)
            MyThisBaseStyleRB = StyleRightBottom(MyGridControl, ATTRIBUTE_TABLE_SUMS_RIGHT_BOTTOM_STYLE)
            MyFixedThisBaseStyle = StyleFixedExtraCol(MyGridControl, ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE)
            MyFixedThisBaseStyleR = StyleFixedExtraRow(MyGridControl, ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE)
            Try
                With MyGridControl
                    .Redraw = False
                    .AllowMerging = AllowMergingEnum.FixedOnly
                    ' The only data step of this mode. The earlier style calls only make sure the
                    ' named styles exist.
                    MeasuresInCOLSRedataTable(MyGridControl, MyFixedThisBaseStyleR, "This_Sum_Bottom_Row_Style_", "NORM")
                End With
            Catch ex As Exception
                ErrorMessage("Sums Bottom Measures", ex.Message, "Axis 0")
            End Try
            MyGridControl.Redraw = True
        End Sub

        ''' <summary>
        ''' Marks the smallest and largest value of each numeric column with dedicated styles. A
        ''' first pass normalises the cell values and finds the extremes, and a second pass styles
        ''' the cells that equal them. Grids with fewer than two rows are left untouched.
        ''' </summary>
        Friend Sub ShowMaxMin(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim MyCellSaver As Double = 0
            Dim MyThisStyle, MyThisBaseStyleMAX, MyThisBaseStyleMin As CellStyle
            If MyGridControl.Rows.Count < 2 Then
                'No highlights at all cause all Cells are empty.
            Else
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
                With MyGridControl
                    .Cols.Count = mvarColumnCount
                    .Rows.Count = mvarRowCount - 1 + mvarSumRowCount
                End With
                ' The max style is created only once, as bold white text on light coral aligned
                ' right. After that the stored style is reused unchanged, even if it was edited
                ' meanwhile.
                If Not MyGridControl.Styles.Item(ATTRIBUTE_TABLE_MAX_STYLE) Is Nothing Then
                    MyThisBaseStyleMAX = MyGridControl.Styles.Item(ATTRIBUTE_TABLE_MAX_STYLE)
                Else
                    MyThisBaseStyleMAX = MyGridControl.Styles.Add(ATTRIBUTE_TABLE_MAX_STYLE)
                    MyThisBaseStyleMAX.Font = New Font(MyGridControl.Font, FontStyle.Bold)
                    MyThisBaseStyleMAX.BackColor = Color.LightCoral
                    MyThisBaseStyleMAX.ForeColor = Color.White
                    MyThisBaseStyleMAX.TextAlign = TextAlignEnum.RightCenter
                End If
                ' The min style follows the same rule, with white bold text on a light blue
                ' background.
                If Not MyGridControl.Styles.Item(ATTRIBUTE_TABLE_MIN_STYLE) Is Nothing Then
                    MyThisBaseStyleMin = MyGridControl.Styles.Item(ATTRIBUTE_TABLE_MIN_STYLE)
                Else
                    MyThisBaseStyleMin = MyGridControl.Styles.Add(ATTRIBUTE_TABLE_MIN_STYLE)
                    MyThisBaseStyleMin.Font = New Font(MyGridControl.Font, FontStyle.Bold)
                    MyThisBaseStyleMin.BackColor = Color.LightBlue
                    MyThisBaseStyleMin.ForeColor = Color.White
                    MyThisBaseStyleMin.TextAlign = TextAlignEnum.RightCenter
                End If

                'Highlight Min/Max Cells.
                Try
                    With MyGridControl
                        .Redraw = False
                        'Will highlite min/max cells per column.
                        For IenumCol As Integer = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                            ' These sentinels are overwritten by the first row read. A column with
                            ' no data rows would keep them, and then no cell matches either value.
                            Dim MinimumValue As Double = 1.0E+30
                            Dim MaximumValue As Double = -1.0E+30
                            If Not MyIsNumeric(.Cols(IenumCol).DataType) Then Continue For ' Columns that are not numeric are skipped.
                            'Get the Min/Max Values.
                            For IEnumRow As Integer = mvarFixedRowCount To (.Rows.Count - 1) - mvarSumRowCount
                                If Not .Item(IEnumRow, IenumCol) Is Nothing Then
                                    Try
                                        MyCellSaver = CDbl(.Item(IEnumRow, IenumCol))
                                    Catch ex As Exception
                                        MyCellSaver = 0
                                    End Try
                                Else
                                    MyCellSaver = 0
                                End If


                                If True Then
                                    If MinimumValue > MyCellSaver Then MinimumValue = MyCellSaver
                                    If MaximumValue < MyCellSaver Then MaximumValue = MyCellSaver
                                    ' The value is written back as a Double, so the second pass
                                    ' compares exactly the numbers the first pass used.
                                    .Item(IEnumRow, IenumCol) = MyCellSaver

                                    'Set Max Min Style Cells...

                                    MyThisStyle = .GetCellStyle(IEnumRow, IenumCol)
                                    If MyThisStyle Is Nothing Then 'Used to set the base style in case the Width property of cell has been changed. 
                                        If Not .Styles.Item("diss_data_cell_" & IenumCol.ToString) Is Nothing Then
                                            MyThisStyle = .Styles.Item("diss_data_cell_" & IenumCol.ToString)
                                        Else
                                            MyThisStyle = .Styles.Add("diss_data_cell_" & IenumCol.ToString)
                                        End If
                                    End If
                                    ' Every data cell of the column ends up with a style, its own
                                    ' or the per-column diss_data_cell_ style, before any min/max
                                    ' marking.
                                    .SetCellStyle(IEnumRow, IenumCol, MyThisStyle)
                                End If
                            Next
                            For IEnumRow As Integer = mvarFixedRowCount To (.Rows.Count - 1) - mvarSumRowCount
                                If Not .Item(IEnumRow, IenumCol) Is Nothing Then
                                    Try
                                        MyCellSaver = CDbl(.Item(IEnumRow, IenumCol))
                                    Catch ex As Exception
                                        'Let's skip and do not use any wrong numbers....
                                        MyCellSaver = 0
                                    End Try
                                Else
                                    'Let's skip and do not use any wrong numbers - so we avoid > or <
                                    MyCellSaver = 0
                                End If

                                If True Then
                                    MyThisStyle = Nothing
                                    ' Every cell that ties with the minimum is marked, not just
                                    ' the first. Because of the ElseIf, a column whose values are
                                    ' all equal gets the min style in every cell and no max style.
                                    If MinimumValue = MyCellSaver Then
                                        ' One style per column is shared by all of that column's
                                        ' min cells. It is created from the base min style the
                                        ' first time and fetched by name afterwards.
                                        MyThisStyle = ReturnCellStyle(MyGridControl, Nothing, IEnumRow, IenumCol, MyThisBaseStyleMin, "This_This_data_Bit_Min_")
                                        .SetCellStyle(IEnumRow, IenumCol, MyThisStyle)
                                    ElseIf MaximumValue = MyCellSaver Then
                                        MyThisStyle = ReturnCellStyle(MyGridControl, Nothing, IEnumRow, IenumCol, MyThisBaseStyleMAX, "This_This_data_Bit_Max_")
                                        .SetCellStyle(IEnumRow, IenumCol, MyThisStyle)
                                    End If
                                End If
                            Next
                        Next
                    End With
                Catch ex As Exception
                    ErrorMessage("Max Min - Fast View", ex.Message, "Axis 0")
                End Try
                MyGridControl.Redraw = True
            End If

        End Sub

        ''' <summary>
        ''' Shows a modal error box titled CubePlayer. The source and axis go on the first line,
        ''' then a blank line, then the exception message. The caller continues afterwards.
        ''' </summary>
        Private Sub ErrorMessage(ByVal MySource As String, ByVal ExMessage As String, ByVal MyAxis As String)
            MessageBox.Show(MySource + " - " + MyAxis + vbNewLine & vbNewLine + ExMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub

        ''' <summary>
        ''' Puts the plain Data style back on every data cell of each numeric column, which removes
        ''' min/max or percent styling. Cell values are not changed, so percentages or zeros written
        ''' by other modes stay in place.
        ''' </summary>
        Friend Sub ClearFormats(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Dim MyCellSaver As Double = 0
            Dim MyThisStyle, MyThisBaseStyleRB, MyThisBaseStyleMin As CellStyle
            If MyGridControl.Rows.Count < 2 Then
                'No highlights at all cause all Cells are empty.
            Else


                mvarSumRowCount = 0
                mvarSumColumnCount = 0


                'MUST MUST MUST set fixed row count in Form, not us .AddRow or AddColumn does not work 
                With MyGridControl
                    ' Unlike the display modes, this adds mvarFixedColumnCount to the column count
                    ' and uses mvarFixedRowCount for the rows. Clearing formats can therefore
                    ' change the grid's dimensions.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                    .Rows.Count = mvarRowCount - 1 + mvarFixedRowCount
                End With


                'here - (RowColor, UneveenFont & Fixed Header <<<<<
                MyThisBaseStyleRB = StylecsData(MyGridControl, "Data")

                'Clear Highlights
                Try

                    With MyGridControl
                        .Redraw = False
                        For IenumCol As Integer = mvarFixedColumnCount To .Cols.Count - 1 - mvarSumColumnCount
                            Dim MinimumValue As Double = 1.0E+30
                            Dim MaximumValue As Double = -1.0E+30
                            If Not MyIsNumeric(.Cols(IenumCol).DataType) Then Continue For
                            For IEnumRow As Integer = mvarFixedRowCount To (.Rows.Count - 1) - mvarSumRowCount
                                ' The whole column range is overwritten, including cells that were
                                ' never highlighted, so any custom per-cell style in numeric
                                ' columns is lost.
                                .SetCellStyle(IEnumRow, IenumCol, MyThisBaseStyleRB)
                            Next
                        Next
                    End With
                Catch ex As Exception
                    ErrorMessage("Clear Formats", ex.Message, "Axis 0")
                End Try
                MyGridControl.Redraw = True
            End If
        End Sub


        Private Sub MyCellIfNotValue(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, ByVal ThisTableCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal ThisQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
            ' Only empty cells are touched. They become an empty string, so the grid shows a blank
            ' instead of no value, and existing values stay as they are.
            If ThisGrid.Item(Row, Column) Is Nothing Then
                ThisGrid.Item(Row, Column) = ""
            End If
        End Sub

        ''' <summary>
        ''' Returns the style passed in when there is one. Only when it is Nothing does it look up,
        ''' or create, a per-column style named StyleString plus the column index. Example: the
        ''' default prefix and column 4 give My_Style_4.
        ''' </summary>
        Private Function GetAndSetPercentageCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, Optional ByVal StyleString As String = "My_Style_") As CellStyle
            Try
                If cStyle Is Nothing Then
                    If Not ThisGrid.Styles.Item(StyleString & Column.ToString) Is Nothing Then
                        cStyle = ThisGrid.Styles.Item(StyleString & Column.ToString)
                    Else
                        cStyle = ThisGrid.Styles.Add(StyleString & Column.ToString)
                    End If
                End If
            Catch ex As Exception : ErrorMessage("GetAndSetPercentageStyle", ex.Message, " ") : End Try
            GetAndSetPercentageCellStyle = cStyle
        End Function

        ''' <summary>
        ''' Writes each measure caption followed by " ()" into every fixed row, in columns starting
        ''' just past mvarColumnCount + mvarFixedColumnCount. Example: 5 data columns, 1 fixed
        ''' column and 3 measures fill columns 6, 7 and 8 in each fixed row.
        ''' </summary>
        Private Sub MeasuresInCOLSsetFixedRows(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As CellStyle)
            Dim MyColStart As Integer

            MyColStart = 0

            Dim RowMeasure As Integer = 0
            MyColStart = 0
            For IEnumRow As Integer = 0 To mvarFixedRowCount - 1
                ' The start column is reset for every fixed row, so every header row gets the same
                ' captions in the same columns.
                MyColStart = mvarColumnCount + mvarFixedColumnCount
                For IenumMeasures As Integer = 0 To QueryMeasures.Count - 1
                    ThisGrid.Item(RowMeasure, MyColStart) = QueryMeasures(IenumMeasures).MeasureCaption + " ()"
                    ThisGrid.SetCellStyle(RowMeasure, MyColStart, MyStyle)
                    ' Rows only grow, to the style's font height plus 2, so the captions are not
                    ' clipped. A row that is already taller keeps its height.
                    If MyStyle.Font.Height + 2 > ThisGrid.Rows(RowMeasure).Height Then ThisGrid.Rows(RowMeasure).Height = MyStyle.Font.Height + 2
                    ' Enabling merging on these columns lets the identical captions stacked in
                    ' consecutive fixed rows merge into one cell when the grid merges fixed cells.
                    ThisGrid.Cols(MyColStart).AllowMerging = True
                    MyColStart = MyColStart + 1
                Next
                RowMeasure = RowMeasure + 1
            Next
        End Sub


        ''' <summary>
        ''' Returns the per-column style named StyleStrig plus the column index. If it is missing,
        ''' it is created from ThisBaseStyle. Once the name exists it is reused as is, so later
        ''' changes to the base style do not reach it through this call.
        ''' </summary>
        Private Function ReturnCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal ThisBaseStyle As CellStyle, Optional ByVal StyleStrig As String = "My_Style_") As CellStyle
            'Used to set the base style in case the Width property of cell has been changed. 
            ReturnCellStyle = Nothing
            Try
                If Not ThisGrid.Styles.Item(StyleStrig & Column.ToString) Is Nothing Then
                    ReturnCellStyle = ThisGrid.Styles.Item(StyleStrig & Column.ToString)
                Else
                    ReturnCellStyle = ThisGrid.Styles.Add(StyleStrig & Column.ToString, ThisBaseStyle)
                End If
            Catch ex As Exception : ErrorMessage("Return Cell Style", ex.Message, " ") : End Try
        End Function


#Region "MY New Styles"

        ''' <summary>
        ''' Fetch-or-create style helper. The look is set only when the name is new, so an existing
        ''' style with the same name keeps whatever properties it has.
        ''' </summary>
        Private Function StylecsData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                StylecsData = MyGridControl.Styles.Item(StyleName)
            Else
                StylecsData = MyGridControl.Styles.Add(StyleName)
                '===================================================
                StylecsData.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                StylecsData.BackColor = Color.White
                StylecsData.ForeColor = Color.Black
                StylecsData.TextAlign = TextAlignEnum.RightCenter
                StylecsData.Border.Color = SystemColors.Control
            End If
        End Function

        ''' <summary>
        ''' Header style for fixed rows: regular font, white on steel blue, centred. It is set only
        ''' when the style is created.
        ''' </summary>
        Private Function StyleFixedRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                StyleFixedRow = MyGridControl.Styles.Item(StyleName)
            Else
                StyleFixedRow = MyGridControl.Styles.Add(StyleName)
                '===================================================
                StyleFixedRow.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                StyleFixedRow.BackColor = Color.SteelBlue
                StyleFixedRow.ForeColor = Color.White
                StyleFixedRow.TextAlign = TextAlignEnum.CenterCenter
            End If
        End Function
        ''' <summary>
        ''' Same colours as the fixed-row style, but left-aligned so row captions line up on the
        ''' left edge.
        ''' </summary>
        Private Function StyleFixedCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                StyleFixedCol = MyGridControl.Styles.Item(StyleName)
            Else
                StyleFixedCol = MyGridControl.Styles.Add(StyleName)
                '===================================================
                StyleFixedCol.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                StyleFixedCol.BackColor = Color.SteelBlue
                StyleFixedCol.ForeColor = Color.White
                StyleFixedCol.TextAlign = TextAlignEnum.LeftCenter
            End If
        End Function
        ''' <summary>
        ''' Total-row style: bold black text on light yellow, aligned right like the numbers above
        ''' it. Like the other helpers, it applies the look only when it first creates the style.
        ''' </summary>
        Private Function StyleBottom(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                StyleBottom = MyGridControl.Styles.Item(StyleName)
            Else
                StyleBottom = MyGridControl.Styles.Add(StyleName)
                StyleBottom.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Bold)
                StyleBottom.BackColor = Color.LightYellow
                StyleBottom.ForeColor = Color.Black
                StyleBottom.TextAlign = TextAlignEnum.RightCenter
            End If
        End Function
#End Region


    End Class

End Namespace
