' Copies a FlexGrid of cube query results into a new worksheet of this C1XLBook, keeping row
' heights, column widths, visibility, cell styles and runs of repeated header labels as merged
' cells. SaveSheetSubTotals first calls GridExpandTreeSubtotals, resets the cube number culture
' and picks a sheet name not already in the book. It then writes the grid layout, the row-header
' columns, the column-header rows, the fact cells and finally the top-left corner block, in that
' order. Each fact value comes from the object stored as user data on the grid cell, and the
' result's ResultsMode chooses which field of it is written. Most failures are caught per cell so
' the export goes on; for ADOMD value reads, ErrorFlagg and ErrorQuestion decide whether it stops.
Imports System.Globalization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Licensing

Imports C1.C1Excel
Imports GarroTix.Common.AlphaImageList
Imports System.Data.OleDb
Imports GarroTix.Utility
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Namespace GarroTix.Controls.MSOlap80.InteropAdomd
Partial Public Class QueryContextExcelBook
    Inherits C1XLBook

    ''ERROR dvizenja
    Dim ErrorFlagg As Boolean

    ''' <summary>
    ''' Sheet cells use the same row and column indexes as the grid, so the worksheet mirrors the
    ''' grid one to one, including fixed header rows and columns. Passing bMapPoint as True adds a
    ''' final PrepareForMapPoint pass that gets columnsToKeep.
    ''' </summary>
    Public Sub SaveSheetSubTotals(ByRef MyQueryTableResult As QueryContext.QueryTableResult, ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MySheetName As String, Optional ByVal bMapPoint As Boolean = False, Optional ByVal columnsToKeep As Dictionary(Of String, List(Of String)) = Nothing)
        Dim bColor As Boolean = (MyGridControl.DrawMode = DrawModeEnum.OwnerDraw)
        Dim oCurrentTableResultsSource As CubePlayerResultsTableSource = Nothing
        If TypeOf (MyGridControl.Parent) Is CubePlayerResultsTableSource Then
            oCurrentTableResultsSource = MyGridControl.Parent
        End If

        ' EXPLODES SUBTOTAL FIELD 
        GridExpandTreeSubtotals(MyGridControl)
        ' Any exception escaping the inner handlers ends the export here and goes to Ostalo.E,
        ' leaving the sheet as far as it was filled.
        Try

            Dim myIEnumerator As System.Collections.IEnumerator

            Dim currentCell As CellRange
            Dim spread As Integer, i As Integer, j As Integer
            Dim intOffset As Integer

            Dim cellXL As XLCell
            Dim cellRangeXL As XLCellRange
            Dim columnXL As XLColumn
            Dim rowXL As XLRow
            Dim sheetXL As XLSheet

            Dim styleXL As XLStyle = Nothing

            Try
                ' mvarCubeCulture is cleared first, so DiscoverNumberFormat works out the culture
                ' again for the cube of this result.
                Me.mvarCubeCulture = Nothing
                Me.DiscoverNumberFormat(MyQueryTableResult.SelectedCube)
            Catch ex As Exception
                Me.mvarCubeCulture = Nothing
                Me.DiscoverNumberFormat(MyQueryTableResult.SelectedCube)
            End Try

            ' Names longer than 30 characters are cut to their first 30, so a 35-character name
            ' keeps characters 1 to 30.
            If MySheetName.Length > 30 Then
                MySheetName = MySheetName.Substring(0, System.Math.Min(30, MySheetName.Length))
            End If

            If Me.Sheets.Count > 0 Then

                Dim bSheetExists As Boolean

                bSheetExists = False

                For Each currentSheet As C1.C1Excel.XLSheet In Me.Sheets
                    If currentSheet.Name.ToUpper.Equals(MySheetName.ToUpper) Then
                        bSheetExists = True
                        Exit For
                    End If
                Next

                If bSheetExists Then

                    ' Before a numeric suffix is added the base is cut to 25 characters, which
                    ' leaves room for up to five suffix digits within the 30-character limit.
                    MySheetName = MySheetName.Substring(0, System.Math.Min(25, MySheetName.Length))
                    Dim baseSheetName As String = MySheetName

                    ' The first free suffix wins: with "Sales" and "Sales1" present the new sheet
                    ' is "Sales2". This search ignores case.
                    For i = 1 To 100000

                        MySheetName = baseSheetName & i.ToString
                        bSheetExists = False

                        For j = 0 To Me.Sheets.Count - 1
                            If Me.Sheets(j).Name.ToUpper.Equals(MySheetName.ToUpper) Then
                                bSheetExists = True
                                Exit For
                            End If
                        Next

                        If Not bSheetExists Then
                            Exit For
                        End If

                    Next

                End If
            End If

            ' The sheet is added before MyQueryTableResult is checked, so a Nothing result still
            ' leaves an empty sheet with the chosen name in the book.
            sheetXL = Me.Sheets.Add(MySheetName)

            If sheetXL Is Nothing Then
                Exit Sub
            End If

            If MyQueryTableResult Is Nothing Then
                Exit Sub
            End If

            With sheetXL
                ' The grid's font and default row and column sizes become the sheet defaults; grid
                ' sizes are in pixels and are converted to twips.
                .Book.DefaultFont = MyGridControl.Font
                .DefaultRowHeight = C1XLBook.PixelsToTwips(MyGridControl.Rows.DefaultSize)
                .DefaultColumnWidth = C1XLBook.PixelsToTwips(MyGridControl.Cols.DefaultSize)

            End With

            ' The style table is replaced with an empty one before any cell style is built in this
            ' export.
            mvarStyles = New Hashtable

            ''' 4) Columen dimensions
            For i = 0 To MyGridControl.Rows.Count - 1
                ' One XLRow is added per grid row, so sheet row i is grid row i. A height is set
                ' only when the grid row has a display style; otherwise the sheet default height
                ' applies.
                rowXL = New XLRow
                If Not MyGridControl.Rows(i) Is Nothing Then
                    If Not CType(MyGridControl.Rows(i), RowCol).StyleDisplay Is Nothing Then
                        rowXL.Height = C1XLBook.PixelsToTwips(MyGridControl.Rows(i).Height)
                    End If
                End If

                ' Hidden grid rows stay hidden in the sheet.
                rowXL.Visible = CType(MyGridControl.Rows(i), RowCol).Visible

                sheetXL.Rows.Add(rowXL)
            Next

            For i = 0 To MyGridControl.Cols.Count - 1
                ' Each column gets the grid column's visibility, its width in twips and its own
                ' new XLStyle object.
                columnXL = New XLColumn
                columnXL.Visible = CType(MyGridControl.Cols(i), RowCol).Visible
                sheetXL.Columns.Add(columnXL)
                sheetXL.Columns(i).Width = C1XLBook.PixelsToTwips(MyGridControl.Cols(i).Width)

                styleXL = New XLStyle(Me)
                columnXL.Style = styleXL

            Next

            '7) Save Column Labels
            intOffset = 0
            ' In any display mode other than Table, one more leading column is treated as a
            ' row-header column, and the fact loop starts one column later.
            If MyQueryTableResult.DisplayMode <> QueryContext.DisplayModeEnum.Table Then
                intOffset = 1
            End If

            If MyQueryTableResult.FixedColumnCount > 0 Then
                Try
                    ' Row-header block: the first FixedColumnCount plus intOffset columns, from
                    ' the first non-fixed row down. With FixedColumnCount 2 in a non-Table mode,
                    ' columns 0 to 2 are written here.
                    For j = 0 To (MyQueryTableResult.FixedColumnCount + intOffset) - 1
                        For i = MyQueryTableResult.FixedRowCount To MyGridControl.Rows.Count - 1
                            ' A failure on one cell is dropped without a report and the loop goes
                            ' on to the next row.
                            Try
                                currentCell = MyGridControl.GetCellRange(i, j)

                                '1/2) Values

                                cellXL = sheetXL(i, j)
                                ' The header value is copied with SetCellValue, and the style uses
                                ' category "C" with the grid cell's display format.
                                SetCellValue(currentCell, cellXL, True, False)

                                '3) Style
                                styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "C", currentCell.StyleDisplay.Format)

                                If Not styleXL Is Nothing Then
                                    cellXL.Style = styleXL
                                End If

                                ' A vertical merge starts only at the top of a run: on the first
                                ' data row, or where the count for the row above is not exactly
                                ' one larger. If counts are 3, 2, 1 for rows 5 to 7, row 5 merges
                                ' rows 5 to 7; rows 6 and 7 are skipped because the row above has
                                ' spread + 1. Merging is done only when DaLiDaSpanamRow is set.
                                spread = CountSameRows(MyGridControl, i, j)
                                If Me.DaLiDaSpanamRow Then
                                    If spread > 1 AndAlso (i = MyQueryTableResult.FixedRowCount OrElse CountSameRows(MyGridControl, i - 1, j) <> spread + 1) Then
                                        cellRangeXL = New C1.C1Excel.XLCellRange(i, i + spread - 1, j, j)
                                        ' The Contains check keeps an identical range from being
                                        ' added twice.
                                        If Not sheetXL.MergedCells.Contains(cellRangeXL) Then
                                            sheetXL.MergedCells.Add(cellRangeXL)
                                        End If
                                    End If
                                End If

                            Catch exc As Exception
                            End Try
                        Next
                    Next
                Catch exc As Exception
                End Try
            End If
            If MyQueryTableResult.FixedRowCount > 0 Then
                ' Column-header block: the fixed rows, from column FixedColumnCount to the last
                ' column. It also covers the extra intOffset column's header cells, which the
                ' row-header block does not reach.
                For j = 0 To MyQueryTableResult.FixedRowCount - 1
                    For i = MyQueryTableResult.FixedColumnCount To MyGridControl.Cols.Count - 1
                        currentCell = MyGridControl.GetCellRange(j, i)

                        cellXL = sheetXL(j, i)
                        SetCellValue(currentCell, cellXL, True, False)

                        ' Column-header cells use style category "R", and runs are merged across
                        ' columns only when DaLiDaSpanamColumn is set.
                        styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "R", currentCell.StyleDisplay.Format)

                        If Not styleXL Is Nothing Then
                            cellXL.Style = styleXL
                        End If


                        spread = CountSameCols(MyGridControl, j, i)
                        If Me.DaLiDaSpanamColumn Then
                            ' The same start-of-run rule as for rows, applied sideways: the first
                            ' non-fixed column, or a left neighbour whose count is not spread + 1.
                            ' Counts 2, 1 in columns 4 and 5 give a single range over columns 4 to
                            ' 5.
                            If spread > 1 AndAlso (i = MyQueryTableResult.FixedColumnCount OrElse CountSameCols(MyGridControl, j, i - 1) <> spread + 1) Then
                                cellRangeXL = New C1.C1Excel.XLCellRange(j, j, i, i + spread - 1)
                                If Not sheetXL.MergedCells.Contains(cellRangeXL) Then
                                    sheetXL.MergedCells.Add(cellRangeXL)
                                End If
                            End If
                        End If

                    Next
                Next

            End If

            ''8) Save Facts
            'not sure how dates are saved

            Dim bIsNumeric As Boolean = True
            Dim myqccellValue As QueryTableCell
            Dim myadomdcellValue As Microsoft.AnalysisServices.AdomdClient.Cell
            Dim strValue As String
            Dim qvalue As Object = Nothing
            Dim bIsFormatted As Boolean = True

            ' Fact cells are written only when the result has at least one row and one column.
            If Not MyQueryTableResult.RowCount <= 0 AndAlso Not MyQueryTableResult.ColumnCount <= 0 Then
                For i = MyQueryTableResult.FixedRowCount To MyGridControl.Rows.Count - 1

                    For j = MyQueryTableResult.FixedColumnCount + intOffset To MyGridControl.Cols.Count - 1
                        ' Each cell starts as numeric; only string or date values clear the flag,
                        ' and a non-numeric cell later gets a date or empty format instead of one
                        ' from GetFormat.
                        bIsNumeric = True
                        ' A value that cannot be read leaves the cell empty, not the previous cell's.
                        qvalue = Nothing

                        If True Then
                            If Not MyGridControl.GetUserData(i, j) Is Nothing Then
                                Try
                                    Select Case True
                                        ' A QueryTableCell yields ValueOriginal. A string value
                                        ' counts as text only when its measure is not numeric; a
                                        ' date always counts as non-numeric.
                                        Case MyGridControl.GetUserData(i, j).GetType() Is GetType(QueryTableCell)
                                            myqccellValue = MyGridControl.GetUserData(i, j)
                                            qvalue = myqccellValue.ValueOriginal

                                            If Not myqccellValue.ValueOriginal Is Nothing Then
                                                If myqccellValue.ValueOriginal.GetType Is GetType(String) AndAlso Not myqccellValue.QueryMeasure.IsNumeric Then
                                                    bIsNumeric = False
                                                    qvalue = myqccellValue.ValueOriginal
                                                ElseIf myqccellValue.ValueOriginal.GetType Is GetType(Date) Then
                                                    bIsNumeric = False
                                                    qvalue = myqccellValue.ValueOriginal
                                                End If

                                                ' In Rank mode the cell's rank is written instead of
                                                ' its value.
                                                If MyQueryTableResult.ResultsMode = GridResultsModeEnum.Rank Then
                                                    qvalue = myqccellValue.CellRank
                                                End If

                                                ' In the workflow and Banding modes a numeric cell
                                                ' is written as its PercentInSet; a text or date
                                                ' cell keeps its original value.
                                                If (MyQueryTableResult.ResultsMode = GridResultsModeEnum.DimesionMeasureWorkflow Or MyQueryTableResult.ResultsMode = GridResultsModeEnum.Banding Or MyQueryTableResult.ResultsMode = GridResultsModeEnum.MeasuresWorkflow Or MyQueryTableResult.ResultsMode = GridResultsModeEnum.PropertyWorkflow) AndAlso bIsNumeric Then
                                                    qvalue = myqccellValue.PercentInSet
                                                End If
                                            Else
                                                strValue = ""
                                            End If

                                        ' For an ADOMD Cell, the mode picks the source: Cube mode
                                        ' with formatted values writes the raw Value and marks it
                                        ' unformatted. LogicalResultsView writes the raw Value but
                                        ' keeps the grid format. Any other mode writes the grid's
                                        ' own cell content.
                                        Case MyGridControl.GetUserData(i, j).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                                            myadomdcellValue = MyGridControl.GetUserData(i, j)
                                            If MyQueryTableResult.ResultsMode = QueryContext.GridResultsModeEnum.Cube AndAlso Not MyQueryTableResult.IsNonFormatedValue Then

                                                Try
                                                    qvalue = myadomdcellValue.Value
                                                Catch ex As Exception
                                                    ' Once ErrorFlagg is set, failed value reads are
                                                    ' passed over silently. Otherwise the error is
                                                    ' reported, and the whole export ends if
                                                    ' ErrorQuestion returns True.
                                                    If Not Me.ErrorFlagg Then
                                                        GarroTix.Utility.Ostalo.E(ex)
                                                        If ErrorQuestion() Then
                                                            Exit Sub
                                                        End If
                                                    End If
                                                End Try

                                                bIsFormatted = False
                                            ElseIf MyQueryTableResult.ResultsMode = QueryContext.GridResultsModeEnum.LogicalResultsView Then
                                                Try
                                                    qvalue = myadomdcellValue.Value
                                                Catch ex As Exception
                                                    If Not Me.ErrorFlagg Then
                                                        GarroTix.Utility.Ostalo.E(ex)
                                                        If ErrorQuestion() Then
                                                            Exit Sub
                                                        End If
                                                    End If
                                                End Try
                                                bIsFormatted = True
                                                ''' Tuka e vo pitanje prikaz na teekstot !!!
                                            Else

                                                qvalue = MyGridControl.Item(i, j)
                                                bIsFormatted = True
                                            End If


                                            ''A sega prv ke treba da proverime control/SetcellValue
                                            If Not myadomdcellValue.Value Is Nothing Then
                                                If myadomdcellValue.Value.GetType Is GetType(String) Then
                                                    bIsNumeric = False
                                                    Try
                                                        qvalue = myadomdcellValue.Value
                                                    Catch ex As Exception
                                                        If Not Me.ErrorFlagg Then
                                                            GarroTix.Utility.Ostalo.E(ex)
                                                            If ErrorQuestion() Then
                                                                Exit Sub
                                                            End If
                                                        End If
                                                    End Try
                                                ElseIf myadomdcellValue.Value.GetType Is GetType(Date) Then
                                                    bIsNumeric = False

                                                    Try
                                                        qvalue = myadomdcellValue.Value
                                                    Catch ex As Exception
                                                        If Not Me.ErrorFlagg Then
                                                            GarroTix.Utility.Ostalo.E(ex)
                                                            If ErrorQuestion() Then
                                                                Exit Sub
                                                            End If
                                                        End If
                                                    End Try
                                                End If
                                            End If

                                        ' User data of any other type is written to the sheet
                                        ' unchanged.
                                        Case True
                                            qvalue = MyGridControl.GetUserData(i, j)
                                    End Select
                                Catch ex As Exception
                                    GarroTix.Utility.Ostalo.E(ex)
                                End Try
                            Else
                                ' Without user data the grid's own content is written, and an
                                ' empty grid cell becomes an empty string.
                                If Not MyGridControl.Item(i, j) Is Nothing Then
                                    Try
                                        Dim bSetValue As Boolean = True
                                        If bSetValue = True Then
                                            qvalue = MyGridControl.Item(i, j)
                                        End If
                                    Catch ex As Exception
                                        GarroTix.Utility.Ostalo.E(ex)
                                    End Try
                                Else
                                    qvalue = ""
                                End If

                            End If
                        End If
                        '3) Style
                        currentCell = MyGridControl.GetCellRange(i, j)
                        cellXL = sheetXL(i, j)


                        '3/4)  Values


                        Try
                            If bIsNumeric Then

                                ' With no display text the style is built with an empty base
                                ' format; otherwise the grid cell's own format is passed to
                                ' GetFormat with the value and the formatted flag.
                                If currentCell.DataDisplay = "" Then
                                    styleXL = Nothing
                                    styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "D", GetFormat(currentCell.DataDisplay, qvalue, bIsFormatted, ""))
                                Else
                                    styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "D", GetFormat(currentCell.DataDisplay, qvalue, bIsFormatted, currentCell.Style.Format)) '200801

                                End If
                            Else

                                'naveluvanje namesto * ******

                                Try

                                    ' A value that IsDate accepts gets the current culture's short
                                    ' date pattern. Other text gets no number format.
                                    If Not qvalue Is Nothing AndAlso IsDate(qvalue) Then
                                        styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "D", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                                    Else
                                        styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "D", "") '200801 
                                    End If

                                Catch ex As Exception
                                    GarroTix.Utility.Ostalo.E(ex)
                                End Try
                            End If
                        Catch ex As Exception
                            GarroTix.Utility.Ostalo.E(ex)
                        End Try
                        Try
                            ' The value is written even when no style could be built. When the
                            ' value counts as formatted and the grid cell style has a format, that
                            ' format replaces the one on the sheet style.
                            cellXL.Value = qvalue
                            If Not styleXL Is Nothing Then
                                cellXL.Style = styleXL
                                If bIsFormatted Then
                                    If Not currentCell.Style.Format = "" Then
                                        cellXL.Style.Format = currentCell.Style.Format
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            GarroTix.Utility.Ostalo.E(ex)
                        End Try

                    Next
                Next

            End If

            '5) Row Labels
            'not sure how dates are saved

            '4/5) save 
            '' Ako korisnikot ne selektiral zatoa sto e nestandardniot prikaz

            If MyQueryTableResult.FixedRowCount > 0 Then
                ' The top-left corner, fixed rows by fixed columns, is written last with style
                ' category "RC", over any cells the earlier blocks wrote there.
                For i = 0 To MyQueryTableResult.FixedRowCount - 1
                    For j = 0 To MyQueryTableResult.FixedColumnCount - 1
                        currentCell = MyGridControl.GetCellRange(i, j)


                        cellXL = sheetXL(i, j)
                        SetCellValue(currentCell, cellXL, True, False)

                        styleXL = GetStyleFromFlexCell(currentCell.StyleDisplay, "RC", currentCell.StyleDisplay.Format)
                        If Not styleXL Is Nothing Then
                            cellXL.Style = styleXL
                        End If

                        ' An empty corner cell takes the back colour of the grid's
                        ' TableRowHeaderStyle, when that style exists.
                        If Not currentCell.DataDisplay Is Nothing AndAlso currentCell.DataDisplay = "" Then
                            If Not MyGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
                                cellXL.Style.BackColor = MyGridControl.Styles("TableRowHeaderStyle").BackColor
                            End If
                        End If

                        ' Corner cells always merge sideways from the start of a run, whatever the
                        ' DaLiDaSpanam flags say. A run starts at column 0 or where the left
                        ' neighbour's count is not spread + 1.
                        spread = CountSameCols(MyGridControl, i, j)
                        If spread > 1 AndAlso (j = 0 OrElse CountSameCols(MyGridControl, i, j - 1) <> spread + 1) Then
                            cellRangeXL = New C1.C1Excel.XLCellRange(i, i, j, j + spread - 1)
                            If Not sheetXL.MergedCells.Contains(cellRangeXL) Then
                                sheetXL.MergedCells.Add(cellRangeXL)
                            End If
                        End If

                    Next
                Next

            End If

            ' The MapPoint pass runs only after every cell is written, so it sees the finished
            ' sheet and gets columnsToKeep as given, which may be Nothing.
            If bMapPoint Then
                PrepareForMapPoint(MyGridControl, sheetXL, columnsToKeep)
            End If

        Catch ex As Exception
            ' Every exception caught here is passed to Ostalo.E, and the method then returns
            ' normally.
            GarroTix.Utility.Ostalo.E(ex)
        Finally
        End Try


    End Sub
End Class
End Namespace
