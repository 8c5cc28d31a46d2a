' Fills a C1FlexGrid with a percent-in-set view of query results: each numeric data cell shows its
' share of its measure's total, and extra sum rows and columns show how those shares add up.
' ShowPercentInSetData sizes the grid, then builds one of two layouts depending on whether
' measures sit on columns or rows. It reads raw values from the QueryTableCell objects stored as
' cell user data and writes the percentages into the visible grid. In the columns layout,
' CalculateNewSums_FullView must run before NovaSuma_FullView, because for a filtered grid the
' denominator is the FilteredSum it stores on each QueryMeasure.
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
	Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region " Properties "

#End Region

#Region " Functions and Methods "

        ''' <summary>
        ''' Builds the percent-in-set grid. Nothing is drawn when there is no column axis, and the
        ''' fast variant is used when there is no data array. Otherwise it adds sum rows and columns
        ''' and makes two passes per measure, first across each row and then down each column,
        ''' dividing every numeric cell by the measure's total and summing those shares. Percentages
        ''' are written as fractions and shown with the "0.00%" format, so 0.15 displays as 15.00%.
        ''' </summary>
        Private Sub ShowPercentInSetData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

            ' Running total of the percentages along one row or one column. It is reset before
            ' each row or column is scanned, so it never carries over between them.
            Dim myMeasurePartSumCell As Double = 0
            Dim myRowCellCount As Integer

            Dim mystyletop As CellStyle
            Dim mystylebottom As CellStyle
            Dim mystyleFixedROW_Global As CellStyle
            Dim mystyleright As CellStyle
            Dim mystylerightbottom As CellStyle

            ' r walks grid rows, c indexes QueryMeasures and rr holds the first data row (just
            ' below the fixed rows) where each scan starts.
            Dim r, c, rr As Integer

            '### Case parameters
            Dim mycell As QueryTableCell
            Dim myMeasurePartValueCell As Double
            Dim ThisMeasureHasCells As Boolean
            Dim myColCellCount As Integer
            Dim X As Boolean
            Dim myColumnsPercentSumCells As Double
        

            '###APPLY CELLS

            '### Validations


            If mvarColumnAxis Is Nothing Then


            Else


                ' Without a data array, the work goes to ShowPercentInSetDataFast with the same
                ' grid and image list.
                If mvarDataArray Is Nothing Then

                    '###Here you call the equal function with some changes in the styles
                    ShowPercentInSetDataFast(MyGridControl, MyImageList16Olap)

                Else

                    ' The sum counts are reset and then set from the measure placement, because
                    ' the grid size and every loop bound below depend on them.
                    mvarSumRowCount = 0
                    mvarSumColumnCount = 0

                    If mvarColumnAxis Is Nothing Then
                        Exit Sub
                    Else

                        ' Measures on columns give one grand-total row and one sum column per
                        ' measure. Measures on rows give one sum row per measure and a single sum
                        ' column.
                        Select Case MeasuresAxisPosition

                            Case PlaceOnAxis.Columns
                                mvarSumRowCount = 1
                                mvarSumColumnCount = QueryMeasures.Count

                            Case PlaceOnAxis.Rows

                                mvarSumRowCount = QueryMeasures.Count
                                mvarSumColumnCount = 1

                        End Select

                      
                        With MyGridControl

                            ' Example: 4 data columns, 1 fixed column and 2 measures on columns
                            ' give 4 + 1 + 2 = 7 columns, with the last two holding the
                            ' per-measure row totals.
                            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount

                        End With

                        ' The styles are fetched once by name and passed into the loops. The
                        ' totals code changes their Format, so every cell that uses them shares
                        ' that change.
                        mystylebottom = StyleBottom(MyGridControl, "QueryPercentInSetBottomStyle") '486
                        mystyleright = StyleRight(MyGridControl, "QueryPercentInSetRightStyle") '486
                        mystylerightbottom = StyleRightBottom(MyGridControl, "QueryPercentInSetRightBottomStyle") '486

                        mystyletop = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")

                        mystyleFixedROW_Global = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                        Select Case MeasuresAxisPosition

                            Case PlaceOnAxis.Columns

                                Try
                                    With MyGridControl

                                        ' Drawing is suspended during the many cell writes. The
                                        ' Catch blocks do not rethrow, so after an error is
                                        ' reported, control still reaches the Redraw = True that
                                        ' follows the Select.
                                        .Redraw = False

                                        'Step 1.1: First of all, the merge 
                                        AllowMerge(MyGridControl)
                                        'Step 1.1. Set fixed cells in the FIXED COLS
                                        'Always need to set the critical part of the FIXED COLS, with some functions of this module
                                        MeasuresInCOLSsetFixedCols(MyGridControl, mystyleFixedROW_Global, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET)
                                        MeasuresInCOLSsetFixedRows(MyGridControl, mystyletop) '###THis fucntion is internally protected considering the grid type

                                        ' Must run before NovaSuma_FullView below: for a filtered
                                        ' grid, the denominator is the FilteredSum this call
                                        ' writes for each numeric measure.
                                        CalculateNewSums_FullView(MyGridControl)

                                        ' First pass: for each measure, every visible data row
                                        ' gets its cells converted to percentages, and the
                                        ' measure's own sum column gets the row total.
                                        For c = 0 To QueryMeasures.Count - 1 'The criteria for the measure cell setting

                                            ' Data rows start right after the fixed header rows.
                                            ' The loop below stops before the grand-total row at
                                            ' the bottom.
                                            rr = mvarFixedRowCount 'This one contains the information about sum of values, if the cell does not have that

                                            '### Find sum from measure, for the column
                                            myColumnsPercentSumCells = NovaSuma_FullView(QueryMeasures(c))

                                            'With the measure name, goes look for the respective values in the queried rows

                                            For r = rr To .Rows.Count - mvarSumRowCount - 1  'The r is the row that will contain the value of the measure in the same

                                                ' Hidden (filtered-out) rows are skipped entirely,
                                                ' so they get neither percentages nor a row total.
                                                If Not .Rows(r).Visible Then

                                                Else

                                                    myMeasurePartSumCell = 0

                                                    ThisMeasureHasCells = False

                                                    ' Only the data columns are scanned, between the
                                                    ' fixed columns on the left and the sum columns on
                                                    ' the right.
                                                    For q As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                                        mycell = MyGridControl.GetUserData(r, q)

                                                        If Not mycell Is Nothing Then

                                                            ' Only cells belonging to measure c are converted in
                                                            ' this pass. Cells of other measures in the same row
                                                            ' wait for their own measure's iteration.
                                                            If mycell.CellMeasure.Equals(QueryMeasures(c).MeasureName) Then  'This one is the data cell for measure column (c)

                                                                ThisMeasureHasCells = True '### Only sum the values of a measure if the measure has a value

                                                                If mycell.IsNumericCell Then
                                                                    ' A zero total would divide by zero, so the cell
                                                                    ' shows 0 instead.
                                                                    If Not myColumnsPercentSumCells = 0 Then

                                                                        ' Example: with a measure total of 200, a cell
                                                                        ' holding 30 becomes 0.15 and one holding 20 becomes
                                                                        ' 0.10, giving a row total of 0.25.
                                                                        myMeasurePartValueCell = CDbl(mycell.ValueOriginal) / myColumnsPercentSumCells

                                                                        myMeasurePartSumCell = myMeasurePartSumCell + myMeasurePartValueCell

                                                                        .Item(r, q) = myMeasurePartValueCell

                                                                    Else

                                                                        myMeasurePartValueCell = 0
                                                                        .Item(r, q) = myMeasurePartValueCell

                                                                    End If

                                                                    ' The cell's existing style is reused if it has one;
                                                                    ' otherwise a per-measure named style is looked up
                                                                    ' or created once. Setting Format changes that style
                                                                    ' object itself, so all cells sharing it also show
                                                                    ' percentages.
                                                                    Dim cs As CellStyle
                                                                    cs = .GetCellStyle(r, q)

                                                                    If cs Is Nothing Then

                                                                        If Not .Styles("This_diss_data_cell_" & QueryMeasures(c).MeasureName) Is Nothing Then
                                                                            cs = .Styles("This_diss_data_cell_" & QueryMeasures(c).MeasureName)
                                                                        Else
                                                                            cs = .Styles.Add("This_diss_data_cell_" & QueryMeasures(c).MeasureName)
                                                                        End If
                                                                    End If

                                                                    cs.Format = "0.00%"
                                                                    .SetCellStyle(r, q, cs)

                                                                    ' The fraction is also stored on the cell object,
                                                                    ' while ValueOriginal still holds the raw number
                                                                    ' used for later totals.
                                                                    mycell.PercentInSet = myMeasurePartValueCell

                                                                Else

                                                                    ' Non-numeric cells add nothing to the row total and
                                                                    ' keep showing their original value.
                                                                    myMeasurePartValueCell = 0

                                                                    myMeasurePartSumCell = myMeasurePartSumCell + myMeasurePartValueCell

                                                                    .Item(r, q) = mycell.ValueOriginal

                                                                End If


                                                            End If

                                                        End If

                                                    Next

                                                    ' A row total is written only when the row held at
                                                    ' least one cell of this measure, and only for
                                                    ' numeric measures. Rows without such cells leave
                                                    ' the sum column untouched.
                                                    If ThisMeasureHasCells Then

                                                        If QueryMeasures(c).IsNumeric Then

                                                            ' The sum column for measure c sits after all data
                                                            ' columns. Example: 4 data columns, 1 fixed column
                                                            ' and c = 1 give column 6. The same value is also
                                                            ' stored as user data on that cell.
                                                            .Item(r, mvarColumnCount + mvarFixedColumnCount + c) = myMeasurePartSumCell
                                                            .SetUserData(r, mvarColumnCount + mvarFixedColumnCount + c, myMeasurePartSumCell)

                                                        End If

                                                        Dim cs As CellStyle = Nothing
                                                        ' One right-edge style per measure name is created
                                                        ' from the shared right style on first use and
                                                        ' reused for every later row.
                                                        If Not .Styles("This_diss_data_Bit_Right_" & QueryMeasures(c).MeasureName) Is Nothing Then
                                                            cs = .Styles("This_diss_data_Bit_Right_" & QueryMeasures(c).MeasureName)
                                                        Else
                                                            cs = .Styles.Add("This_diss_data_Bit_Right_" & QueryMeasures(c).MeasureName, mystyleright)
                                                        End If

                                                        cs.Format = "0.00%"
                                                        .SetCellStyle(r, mvarColumnCount + mvarFixedColumnCount + c, cs) 'Set it in the left, because the sum number desapears if the column is filtered.

                                                    End If

                                                End If

                                            Next

                                        Next


                                        'GRAND TOTALS HERE --> that inform the total values of the Percent in set, in rows.
                                        'Here, as we want to calculate the data values for the percent in set, then the PercentInSet should only be applied once for each GrandTotal Row cell.

                                        For c = 0 To QueryMeasures.Count - 1 'The criteria for the measure cell setting

                                            rr = mvarFixedRowCount 'This one contains the information about sum of values, if the cell does not have that

                                            '### Find sum from measure, for the column
                                            myColumnsPercentSumCells = NovaSuma_FullView(QueryMeasures(c))

                                            'With the measure name, goes look for the respective values in the queried rows

                                            For q As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                                ' Second pass: for each data column, the percentages
                                                ' of the visible rows are summed into the single
                                                ' grand-total row at the bottom.
                                                myMeasurePartSumCell = 0

                                                ThisMeasureHasCells = False

                                                ' Rows run from the first data row up to, but not
                                                ' including, the grand-total row. Hidden rows are
                                                ' skipped, matching the row pass above.
                                                For r = rr To .Rows.Count - mvarSumRowCount - 1  'The r is the row that will contain the value of the measure in the same

                                                    If Not .Rows(r).Visible Then

                                                    Else

                                                        mycell = MyGridControl.GetUserData(r, q)

                                                        If Not mycell Is Nothing Then

                                                            ' A data column here holds a single measure, so
                                                            ' meeting a cell of another measure ends the scan of
                                                            ' this column. The column is then left for that
                                                            ' measure's own iteration.
                                                            If mycell.CellMeasure.Equals(QueryMeasures(c).MeasureName) Then  'This one is the data cell for measure column (c)

                                                                ThisMeasureHasCells = True '### Only sum the values of a measure if the measure has a value

                                                                If mycell.IsNumericCell Then
                                                                    If Not myColumnsPercentSumCells = 0 Then

                                                                        ' The same denominator is used as in the row pass,
                                                                        ' so the bottom totals add up the same fractions.
                                                                        ' Example: with a total of 200, cells of 30, 50 and
                                                                        ' 120 give 0.15 + 0.25 + 0.60 = 1.00.
                                                                        myMeasurePartValueCell = CDbl(mycell.ValueOriginal) / myColumnsPercentSumCells

                                                                        myMeasurePartSumCell = myMeasurePartSumCell + myMeasurePartValueCell

                                                                    Else

                                                                        myMeasurePartValueCell = 0

                                                                    End If

                                                                End If

                                                            Else

                                                                Exit For

                                                            End If

                                                        End If

                                                    End If

                                                Next

                                                If ThisMeasureHasCells Then

                                                    If QueryMeasures(c).IsNumeric Then

                                                        ' The grand-total row comes directly after the data
                                                        ' rows. Example: 10 data rows and 2 fixed rows give
                                                        ' row 12.
                                                        .Item(mvarRowCount + mvarFixedRowCount, q) = myMeasurePartSumCell
                                                        
                                                    End If

                                                    'Style cell - right up side
                                                    Dim cs As CellStyle = Nothing
                                                    If cs Is Nothing Then
                                                        ' A per-measure bottom style is created from the
                                                        ' shared bottom style on first use. Each grand-total
                                                        ' cell of that measure then gets the percent format.
                                                        If Not .Styles("This_diss_data_Bit_" & QueryMeasures(c).MeasureName) Is Nothing Then
                                                            cs = .Styles("This_diss_data_Bit_" & QueryMeasures(c).MeasureName)
                                                        Else
                                                            cs = .Styles.Add("This_diss_data_Bit_" & QueryMeasures(c).MeasureName, mystylebottom)
                                                        End If
                                                    End If

                                                    cs.Format = "0.00%"
                                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount, q, cs) 

                                                End If

                                            Next

                                        Next

                                        '###################################################

                                        MeasuresInCOLUMNS_DataRightCorner_FullView(MyGridControl, mystylerightbottom, "This_PSET_dis_style_", "PSET")

                                        ' Filtering is switched on for this layout, and the filter
                                        ' and right-column formatting are told that the values are
                                        ' percentages.
                                        SetFiltersOnGridOn(MyGridControl)
                                        SetFullViewFilterFormatedView(MyGridControl, "%")
                                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "%")

                                    End With

                                Catch ex As Exception
                                    ' Errors are reported with "Axis 0" to mark the
                                    ' measures-on-columns layout. The method then continues with
                                    ' the redraw below.
                                    ErrorMessage("Percent In Set - Full View", ex.Message, "Axis 0")
                                End Try


                            ' Measures on rows: every measure has its own sum row at the bottom,
                            ' and there is one shared sum column on the right.
                            Case PlaceOnAxis.Rows

                                Try
                                    With MyGridControl

                                        .Redraw = False

                                        'Step 1.1: First of all, the merge 
                                        AllowMerge(MyGridControl)
                                        'Step 1.1. Set fixed cells in the FIXED COLS
                                        'Always need to set the critical part of the FIXED COLS, with some functions of this module
                                        'Step 1.1.1.2: The last thing to do, in order to complete the FIXED COLSLEFT and adjust the file to be called for multiple aggregations. 
                                        MeasuresInROWSsetFixedRows(MyGridControl, mystyletop, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET) '###THis fucntion is internally protected considering the grid type
                                        ' Fixed rows are set before the fixed columns here, the
                                        ' reverse of the columns layout. Each call receives the
                                        ' style built for its own header area.
                                        MeasuresInROWSsetFIXEDCols(MyGridControl, mystyleFixedROW_Global)


                                        ' First pass for this layout: for each measure and each
                                        ' data column, matching cells are converted down the
                                        ' column, and the column total goes to the measure's own
                                        ' sum row.
                                        For c = 0 To QueryMeasures.Count - 1 'The criteria for the measure cell setting

                                            rr = mvarFixedRowCount 'This one contains the information about sum of values, if the cell does not have that

                                            For q As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                                myMeasurePartSumCell = 0
                                                ThisMeasureHasCells = False

                                                mycell = Nothing

                                                ' Unlike the columns layout, hidden rows are not
                                                ' skipped in this pass.
                                                For r = rr To .Rows.Count - mvarSumRowCount - 1 'The r is the row that will contain the value of the measure in the same

                                                    mycell = MyGridControl.GetUserData(r, q)
                                                    If Not mycell Is Nothing Then

                                                        If mycell.CellMeasure.Equals(QueryMeasures(c).MeasureName) Then  'This one is the data cell for measure column (c)

                                                            ThisMeasureHasCells = True '### Only sum the values of a measure if the measure has a value 

                                                            Dim cs As CellStyle

                                                            ' A numeric cell is converted only when it actually
                                                            ' holds a value. Empty numeric cells fall to the
                                                            ' branch below and are left without a value.
                                                            If mycell.IsNumericCell AndAlso Not mycell.ValueOriginal Is Nothing Then

                                                                ' The denominator here is the measure's
                                                                ' MeasureTotalSum, whether or not the grid is
                                                                ' filtered. A zero total yields 0. Example: a total
                                                                ' of 400 and a cell of 100 give 0.25.
                                                                myMeasurePartValueCell = If(Me.QueryMeasures(c).MeasureTotalSum = 0, 0, CDbl(mycell.ValueOriginal) / Me.QueryMeasures(c).MeasureTotalSum)

                                                                myMeasurePartSumCell = myMeasurePartSumCell + myMeasurePartValueCell

                                                                .Item(r, q) = myMeasurePartValueCell

                                                                mycell.PercentInSet = myMeasurePartValueCell
                                                                cs = .GetCellStyle(r, q)

                                                                ' Only an existing cell style gets the percent
                                                                ' format. Cells without a style keep the grid's
                                                                ' default formatting.
                                                                If Not cs Is Nothing Then

                                                                    cs.Format = "0.00%"
                                                                    .SetCellStyle(r, q, cs)
                                                                End If
                                                            Else

                                                                ' Non-numeric cells keep their existing style, and
                                                                ' show their raw value when one is present.
                                                                cs = .GetCellStyle(r, q)

                                                                If Not mycell.ValueOriginal Is Nothing Then
                                                                    .Item(r, q) = mycell.ValueOriginal
                                                                End If

                                                            End If

                                                            If Not cs Is Nothing Then

                                                                '### Configure cell format for percent
                                                                .SetCellStyle(r, q, cs)
                                                                
                                                            End If

                                                        End If

                                                    End If

                                                Next

                                                If ThisMeasureHasCells Then

                                                    ' After the loop, mycell holds whatever the last
                                                    ' scanned row returned for this column. So the total
                                                    ' is written only when that row held a cell and the
                                                    ' measure is numeric.
                                                    If Not mycell Is Nothing AndAlso QueryMeasures(c).IsNumeric Then

                                                        ' Each measure's sum row follows the data rows in
                                                        ' measure order. Example: 10 data rows, 2 fixed rows
                                                        ' and c = 1 give row 13.
                                                        .Item(mvarRowCount + mvarFixedRowCount + c, q) = myMeasurePartSumCell
                                                        ' mystylebottom is one shared style object, so this
                                                        ' Format change applies to every sum-row cell
                                                        ' already styled with it.
                                                        mystylebottom.Format = "0.00%"

                                                    End If

                                                End If

                                                ' Every sum-row cell of this measure gets the bottom
                                                ' style, even when the column had no cells of the
                                                ' measure.
                                                .SetCellStyle(mvarRowCount + mvarFixedRowCount + c, q, mystylebottom)

                                            Next

                                        Next


                                        'GRAND TOTALS HERE --> that inform the total values of the Percent in set, in rows.
                                        'Here, as we want to calculate the data values for the percent in set, then the PercentInSet should only be applied once for each GrandTotal Row cell.

                                        For c = 0 To QueryMeasures.Count - 1

                                            ' Second pass for this layout: each data row's
                                            ' percentages are summed across the data columns into
                                            ' the single sum column on the right.
                                            rr = mvarFixedRowCount

                                            mycell = Nothing

                                            For r = rr To .Rows.Count - mvarSumRowCount - 1 'The r is the row that will contain the value of the measure in the same

                                                myMeasurePartSumCell = 0

                                                myRowCellCount = 0
                                                ThisMeasureHasCells = False
                                                X = False

                                                For q As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                                    mycell = MyGridControl.GetUserData(r, q)

                                                    If Not mycell Is Nothing Then

                                                        If mycell.CellMeasure.Equals(QueryMeasures(c).MeasureName) Then  'This one is the data cell for measure column (c)

                                                            ThisMeasureHasCells = True '### Only sum the values of a measure if the measure has a value 

                                                            If mycell.IsNumericCell Then

                                                                myMeasurePartValueCell = If(Me.QueryMeasures(c).MeasureTotalSum = 0, 0, CDbl(mycell.ValueOriginal) / Me.QueryMeasures(c).MeasureTotalSum)

                                                                myMeasurePartSumCell = myMeasurePartSumCell + myMeasurePartValueCell

                                                            End If

                                                        Else

                                                            ' A row here holds one measure, so the first cell of
                                                            ' another measure ends the scan. The row's total is
                                                            ' then written during that measure's own iteration.
                                                            Exit For


                                                        End If

                                                    End If

                                                Next

                                                If ThisMeasureHasCells Then

                                                    If Not mycell Is Nothing AndAlso QueryMeasures(c).IsNumeric Then

                                                        ' With measures on rows there is only one sum
                                                        ' column, right after the data columns. The total is
                                                        ' written as a value and also stored as user data.
                                                        .Item(r, mvarColumnCount + mvarFixedColumnCount) = myMeasurePartSumCell
                                                        mystyleright.Format = "0.00%"

                                                        .SetUserData(r, mvarColumnCount + mvarFixedColumnCount, myMeasurePartSumCell)

                                                    End If

                                                    ' The shared right style gets the percent format
                                                    ' above and is applied to each row that held cells
                                                    ' of the measure.
                                                    .SetCellStyle(r, mvarColumnCount + mvarFixedColumnCount, mystyleright)

                                                End If


                                            Next

                                        Next

                                        '###################################################

                                        MeasuresInROWSdataRightCorner(MyGridControl, mystylerightbottom, "This_PSET_data_Bit_Right_COrner1_", "PSET")

                                        ' This layout turns grid filtering off, whereas the
                                        ' columns layout turns it on.
                                        SetFiltersOnGridOff(MyGridControl)

                                    End With

                                Catch ex As Exception
                                    ' Errors are reported with "Axis 1" to mark the
                                    ' measures-on-rows layout.
                                    ErrorMessage("Percent In Set - Full View", ex.Message, "Axis 1")
                                End Try


                        End Select

                        ' Drawing resumes once, after either layout, so the grid repaints with all
                        ' values and styles in place.
                        MyGridControl.Redraw = True

                    End If

                End If

            End If


        End Sub

        ''' <summary>
        ''' Sets FilteredSum and FilteredAverage for every numeric measure. When the grid is
        ''' filtered, they are summed from the visible rows. Otherwise they are copied from the
        ''' measure's full total. Non-numeric measures are left as they were.
        ''' </summary>
        Private Sub CalculateNewSums(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid)

            Dim myRowSum As Double
            Dim rc As Integer

            Dim mycell As Cell

            Try

                myRowSum = 0

                With ThisGrid

                    ' Filtered grid: each numeric measure is recomputed from the data columns that
                    ' belong to it, reading values from the Cell user data.
                    If Me.IsGridFiltered Then

                        '## Enquanto não houver resposta, fazemos por nossa conta a maneira como se pode somar todos os dados filtrados!!!!
                        For Each qm As QueryMeasure In Me.QueryMeasures

                            myRowSum = 0

                            rc = 0

                            Dim mqm As QueryMeasure = Nothing

                            If qm.IsNumeric Then
                                'Os filtered cols é que determinam o trabalho a fazer, pois nos grids flat apenas tem uma col a analisar.


                                For fqc As Integer = mvarFixedColumnCount To mvarColumnCount + mvarFixedColumnCount - 1

                                    ' A column's measure is identified from its cell in the first
                                    ' data row. Only columns whose measure name matches qm are
                                    ' summed.
                                    mqm = GetFastQueryMeasure(ThisGrid, mvarFixedRowCount, fqc)

                                    If Not mqm Is Nothing AndAlso mqm.MeasureName = qm.MeasureName Then

                                        'Here, we calculate the value for the filtered data, of the full view columns!!

                                        For fqr As Integer = mvarFixedRowCount To mvarRowCount + mvarFixedRowCount - 1

                                            ' Hidden rows are ignored, so the sum reflects only
                                            ' what the filter leaves visible.
                                            If .Rows(fqr).Visible = False Then

                                            Else

                                                mycell = Nothing
                                                ' Only user data of exactly type Cell is read. Other
                                                ' objects, including other types of cell, are
                                                ' treated as empty.
                                                If Not .GetUserData(fqr, fqc) Is Nothing AndAlso .GetUserData(fqr, fqc).GetType Is GetType(Cell) Then
                                                    mycell = .GetUserData(fqr, fqc)
                                                End If

                                                If Not mycell Is Nothing Then

                                                    ' Values that cannot be converted to Double are
                                                    ' skipped without affecting the sum.
                                                    Try
                                                        myRowSum = myRowSum + CDbl(mycell.Value)

                                                    Catch ex As Exception

                                                    End Try

                                                End If


                                                ' Every visible row counts toward the average, even
                                                ' when it held no cell. Example: visible values 10
                                                ' and 20 plus one empty row give a sum of 30, a
                                                ' count of 3 and an average of 10.
                                                rc = rc + 1

                                            End If

                                        Next

                                    End If

                                Next

                                ' FilteredSum is written even when no column matched, in which
                                ' case it becomes 0. The average is left unchanged when no rows
                                ' were counted.
                                Me.QueryMeasures(qm.MeasureName).FilteredSum = myRowSum

                                If Not rc = 0 Then

                                    Me.QueryMeasures(qm.MeasureName).FilteredAverage = myRowSum / rc

                                End If

                            End If


                        Next


                    Else

                        ' Unfiltered grid: the filtered figures simply mirror the full totals, so
                        ' later percentages divide by MeasureTotalSum.
                        For Each qm As QueryMeasure In Me.QueryMeasures

                            myRowSum = 0

                            If qm.IsNumeric Then

                                Me.QueryMeasures(qm.MeasureName).FilteredSum = Me.QueryMeasures(qm.MeasureName).MeasureTotalSum

                                ' The average uses MeasureTrueCellCount and is skipped when that
                                ' count is 0, which avoids dividing by zero.
                                If Not Me.QueryMeasures(qm.MeasureName).MeasureTrueCellCount = 0 Then

                                    Me.QueryMeasures(qm.MeasureName).FilteredAverage = Me.QueryMeasures(qm.MeasureName).MeasureTotalSum / Me.QueryMeasures(qm.MeasureName).MeasureTrueCellCount
                                End If

                            End If


                        Next

                    End If

                End With

            Catch ex As Exception

                ' Any failure is shown as a fixed error dialog, and the measures keep whatever
                ' values were already set.
                MessageBox.Show("CalculateNewSums Dynamic QTS 20143", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End Sub

        ''' <summary>
        ''' Does the same work as CalculateNewSums for the full view. It reads QueryTableCell user
        ''' data and uses ValueOriginal and IsNumericCell, so the filtered totals are built from raw
        ''' values rather than displayed percentages.
        ''' </summary>
        Private Sub CalculateNewSums_FullView(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid)

            Dim myCellValueSum_FullView As Double
            Dim mycellValue As Double
            Dim myCell As QueryTableCell
            Dim myVisibleRowCount As Integer


            Try

                myCellValueSum_FullView = 0
                mycellValue = 0

                With ThisGrid

                    If Me.IsGridFiltered Then

                        '## Enquanto não houver resposta, fazemos por nossa conta a maneira como se pode somar todos os dados filtrados!!!!
                        For Each mQueryMeasure As QueryMeasure In Me.QueryMeasures

                            myCellValueSum_FullView = 0

                            myVisibleRowCount = 0

                            Dim mqm As QueryMeasure = Nothing

                            If mQueryMeasure.IsNumeric Then
                                'Os filtered cols é que determinam o trabalho a fazer, pois nos grids flat apenas tem uma col a analisar.

                                For fqc As Integer = mvarFixedColumnCount To mvarColumnCount + mvarFixedColumnCount - 1

                                    ' The measure of each data column is looked up with
                                    ' GetFullQueryMeasure, passing the column before the first
                                    ' data row.
                                    mqm = GetFullQueryMeasure(ThisGrid, fqc, mvarFixedRowCount)

                                    If Not mqm Is Nothing AndAlso mqm.MeasureName = mQueryMeasure.MeasureName Then

                                        'Here, we calculate the value for the filtered data, of the full view columns!!

                                        For fqr As Integer = mvarFixedRowCount To mvarRowCount + mvarFixedRowCount - 1

                                            If .Rows(fqr).Visible = False Then

                                            Else

                                                myCell = ThisGrid.GetUserData(fqr, fqc)

                                                ' The visible-row count rises before the null check,
                                                ' so empty visible rows also lower the average.
                                                myVisibleRowCount = myVisibleRowCount + 1

                                                If Not myCell Is Nothing Then

                                                    If myCell.IsNumericCell Then

                                                        ' Only cells marked numeric are added. Non-numeric
                                                        ' cells still count as visible rows.
                                                        mycellValue = CDbl(myCell.ValueOriginal)

                                                        myCellValueSum_FullView = myCellValueSum_FullView + mycellValue

                                                    End If

                                                End If

                                            End If

                                        Next

                                    End If

                                Next

                                ' This FilteredSum is the denominator that NovaSuma_FullView
                                ' returns to the percent-in-set code while the grid is filtered.
                                Me.QueryMeasures(mQueryMeasure.MeasureName).FilteredSum = myCellValueSum_FullView

                                If Not myVisibleRowCount = 0 Then

                                    Me.QueryMeasures(mQueryMeasure.MeasureName).FilteredAverage = myCellValueSum_FullView / myVisibleRowCount

                                End If

                            End If


                        Next


                    Else

                        For Each qm As QueryMeasure In Me.QueryMeasures

                            myCellValueSum_FullView = 0

                            If qm.IsNumeric Then

                                ' Unfiltered: FilteredSum is set to the full total, and the
                                ' average is computed only when MeasureTrueCellCount is nonzero.
                                Me.QueryMeasures(qm.MeasureName).FilteredSum = Me.QueryMeasures(qm.MeasureName).MeasureTotalSum

                                If Not Me.QueryMeasures(qm.MeasureName).MeasureTrueCellCount = 0 Then

                                    Me.QueryMeasures(qm.MeasureName).FilteredAverage = Me.QueryMeasures(qm.MeasureName).MeasureTotalSum / Me.QueryMeasures(qm.MeasureName).MeasureTrueCellCount
                                End If

                            End If


                        Next

                    End If

                End With

            Catch ex As Exception

                ' Failures are reported by the same dialog as in CalculateNewSums, and the
                ' measures keep their previous values.
                MessageBox.Show("CalculateNewSums Dynamic QTS 20143", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End Sub

        ''' <summary>
        ''' Chooses the denominator for a measure: FilteredSum when the grid is filtered, otherwise
        ''' MeasureTotalSum. FilteredSum is only current if CalculateNewSums or
        ''' CalculateNewSums_FullView has just run.
        ''' </summary>
        Private Function NovaSuma(ByVal qm As QueryMeasure) As Double

            Dim newsum As Double = 0

            Try

                If Me.IsGridFiltered Then

                    newsum = qm.FilteredSum

                Else

                    newsum = qm.MeasureTotalSum

                End If

            Catch ex As Exception
                ' On failure an error dialog is shown and 0 is returned, which the percent code
                ' treats as "no total" and shows as 0.
                MessageBox.Show("NovaSuma Dynamic QTS 20160", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return newsum

        End Function

        ''' <summary>
        ''' Same choice as NovaSuma, used by the columns layout right after
        ''' CalculateNewSums_FullView has refreshed FilteredSum. Example: a filtered grid whose
        ''' visible rows sum to 150 yields 150; unfiltered, it yields the full MeasureTotalSum.
        ''' </summary>
        Private Function NovaSuma_FullView(ByVal qm As QueryMeasure) As Double

            Dim newsum As Double = 0

            Try

                If Me.IsGridFiltered Then

                    newsum = qm.FilteredSum

                Else

                    newsum = qm.MeasureTotalSum

                End If

            Catch ex As Exception
                ' On failure an error dialog is shown and 0 is returned, so the affected cells
                ' display 0.
                MessageBox.Show("NovaSuma Dynamic QTS 20160", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Return newsum

        End Function

#End Region

    End Class

End Namespace
