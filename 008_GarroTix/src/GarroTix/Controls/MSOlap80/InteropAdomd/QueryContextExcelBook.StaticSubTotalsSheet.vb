' Exports a pivot-style FlexGrid into a new worksheet of this C1XLBook, after expanding its
' subtotal rows. SaveSheetSubTotals first picks a unique sheet name and copies the grid's row and
' column sizes. It then fills four regions in turn: the fixed row-header columns of the data rows,
' the fixed header rows over the data columns, the data cells, and the top-left corner where fixed
' rows meet fixed columns. Values go through SetCellValue, and styles go through
' GetStyleFromFlexCell with a region tag (C, R, D or RC); the shared mvarStyles table is replaced
' with an empty one before any style is built. Runs of equal header cells become merged ranges,
' gated by DaLiDaSpanamRow and DaLiDaSpanamColumn except in the corner, and PrepareForMapPoint
' runs last when requested.
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.C1Excel
Imports GarroTix.MiniGraph
Imports GarroTix.Controls
Imports System.Globalization
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerSpecialReports

Namespace GarroTix.Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryContextExcelBook
        Inherits C1.C1Excel.C1XLBook

        ''' <summary>
        ''' Builds one sheet from MyGridControl. MyQueryTableResult supplies only the fixed row and
        ''' column counts, the data row and column counts and the display mode; every value and
        ''' style comes from the grid itself.
        ''' </summary>
        Private Sub SaveSheetSubTotals(ByRef MyQueryTableResult As QueryContext.QueryStaticResult, ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MySheetName As String, Optional ByVal bMapPoint As Boolean = False, Optional ByVal columnsToKeep As Dictionary(Of String, List(Of String)) = Nothing)

            Dim MyStyleIndex As Integer
            Dim StyleXLAux As XLStyle = Nothing

            Dim myRow, myCol As Integer
            Dim mySheet As XLSheet
            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange
            Dim MyXLCell As C1.C1Excel.XLCell
            Dim myXLColumn As XLColumn
            Dim myXLRow As XLRow

            Dim mongr As GarroTix.MiniGraph.IGraphRenderer

            Dim fUseDrawFunction As Boolean = (MyGridControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw)
            Dim gridTable As CubePlayerStaticReportTableSource = Nothing

            'If the caller is the report designer
            If TypeOf MyGridControl.Parent Is CubePlayerStaticReportTableSource Then
                gridTable = DirectCast(MyGridControl.Parent, CubePlayerStaticReportTableSource)
            End If

            'Expand subtotals
            GridExpandTreeSubtotals(MyGridControl)

            Try

                ' Names are cut to 30 characters, below Excel's 31-character limit on sheet names.
                If MySheetName.Length > 30 Then MySheetName = MySheetName.Substring(0, System.Math.Min(30, MySheetName.Length))
                If Me.Sheets.Count > 0 Then
                    Dim fSheetExists As Boolean = False
                    For Each mySheet In Me.Sheets
                        ' The match ignores case, as Excel does for sheet names, so "SALES"
                        ' collides with an existing "Sales".
                        If mySheet.Name.ToUpper.Equals(MySheetName.ToUpper) Then
                            fSheetExists = True
                            Exit For
                        End If
                    Next

                    If fSheetExists Then
                        ' On a clash the base is cut to 25 characters, so a suffix of up to six
                        ' digits (at most 100000) keeps the name within 31. For example, with
                        ' "Sales" and "Sales1" present, the loop tries "Sales1" and then settles
                        ' on "Sales2".
                        MySheetName = MySheetName.Substring(0, System.Math.Min(25, MySheetName.Length))
                        Dim baseSheetName As String = MySheetName
                        For i As Integer = 1 To 100000
                            MySheetName = baseSheetName & i.ToString
                            fSheetExists = False
                            For idx As Integer = 0 To Me.Sheets.Count - 1
                                ' This suffix check also ignores case.
                                If Me.Sheets(idx).Name.ToUpper.Equals(MySheetName.ToUpper) Then
                                    fSheetExists = True
                                    Exit For
                                End If
                            Next
                            If Not fSheetExists Then
                                Exit For
                            End If
                        Next
                    End If
                End If

                mySheet = Me.Sheets.Add(MySheetName)
                ' The sheet is added before the result is checked, so a Nothing result still
                ' leaves an empty, uniquely named sheet in the book.
                If mySheet Is Nothing OrElse MyQueryTableResult Is Nothing Then
                    Exit Sub
                End If

                With mySheet
                    'Set default worksheet properties to match flex grid 
                    .Book.DefaultFont = MyGridControl.Font
                    ' FlexGrid sizes are in pixels and C1Excel sizes are in twips, hence
                    ' PixelsToTwips for every height and width copied.
                    .DefaultRowHeight = C1XLBook.PixelsToTwips(MyGridControl.Rows.DefaultSize)
                    .DefaultColumnWidth = C1XLBook.PixelsToTwips(MyGridControl.Cols.DefaultSize)
                End With

                ' mvarStyles is a class field; it is replaced here, before any
                ' GetStyleFromFlexCell call of this export.
                mvarStyles = New Hashtable
                ' One sheet row is created per grid row and one sheet column per grid column,
                ' fixed ones included, so grid cell (r, c) maps directly to sheet cell (r, c) in
                ' every later loop.
                For myRow = 0 To MyGridControl.Rows.Count - 1
                    myXLRow = New C1.C1Excel.XLRow
                    ' Rows without a display style get no explicit height.
                    If Not MyGridControl.Rows(myRow) Is Nothing AndAlso Not MyGridControl.Rows(myRow).StyleDisplay Is Nothing Then
                        myXLRow.Height = C1XLBook.PixelsToTwips(MyGridControl.Rows(myRow).Height)
                    End If
                    myXLRow.Visible = MyGridControl.Rows(myRow).Visible

                    mySheet.Rows.Add(myXLRow)
                Next
                For myCol = 0 To MyGridControl.Cols.Count - 1
                    myXLColumn = New C1.C1Excel.XLColumn
                    myXLColumn.Visible = MyGridControl.Cols(myCol).Visible
                    mySheet.Columns.Add(myXLColumn)
                    mySheet.Columns(myCol).Width = C1XLBook.PixelsToTwips(MyGridControl.Cols(myCol).Width)
                    ' Each column gets its own fresh XLStyle of this book rather than sharing one
                    ' instance.
                    StyleXLAux = New XLStyle(Me)
                    myXLColumn.Style = StyleXLAux
                Next
                ' adjust_col is 1 in every display mode except DataInPageColumns. It widens the
                ' row-header pass by one column and starts the data pass one column later. For
                ' example, with FixedColumnCount = 2, headers cover columns 0 to 2 and data starts
                ' at column 3.
                Dim adjust_col As Integer = 0

                ' No capture MeasureNames como dato en DIV
                If Not MyQueryTableResult.DisplayMode = QueryContext.DisplayModeEnum.DataInPageColumns Then
                    adjust_col = 1
                End If

                'filas muestra
                If MyQueryTableResult.FixedColumnCount > 0 Then
                    ' The inner handler swallows per-cell failures, so one bad header cell skips
                    ' only that cell; this outer handler catches anything escaping the loops
                    ' themselves.
                    Try
                        For myCol = 0 To MyQueryTableResult.FixedColumnCount + adjust_col - 1
                            For myRow = MyQueryTableResult.FixedRowCount To MyGridControl.Rows.Count - 1
                                Try
                                    MyCellRange = MyGridControl.GetCellRange(myRow, myCol)
                                    MyXLCell = mySheet(myRow, myCol)
                                    SetCellValue(MyCellRange, MyXLCell, True, False)
                                    ' Tag "C" marks row-header cells for GetStyleFromFlexCell; a
                                    ' Nothing style leaves the cell's default style in place.
                                    StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "C", MyCellRange.StyleDisplay.Format)
                                    If Not StyleXLAux Is Nothing Then
                                        MyXLCell.Style = StyleXLAux
                                    End If
                                    ' For example, mergedRows = 3 at row 5 merges rows 5 to 7 in
                                    ' this column, once, at the run's first row.
                                    Dim mergedRows As Integer = CountSameRows(MyGridControl, myRow, myCol)
                                    'If row spanam option is checked then merge cell
                                    If DaLiDaSpanamRow Then
                                        ' A run is merged only from its first row: either the
                                        ' first data row, or a row where the row above does not
                                        ' report exactly mergedRows + 1 equal rows. For example,
                                        ' counts of 4 at row 4 and 3 at row 5 mean row 5 lies
                                        ' inside the run begun at row 4, so it adds nothing.
                                        If mergedRows > 1 AndAlso (myRow = MyQueryTableResult.FixedRowCount OrElse CountSameRows(MyGridControl, myRow - 1, myCol) <> mergedRows + 1) Then
                                            Dim rangeToMerge As New XLCellRange(myRow, myRow + mergedRows - 1, myCol, myCol)
                                            ' Contains keeps the same range from being added
                                            ' twice.
                                            If Not mySheet.MergedCells.Contains(rangeToMerge) Then
                                                mySheet.MergedCells.Add(rangeToMerge)
                                            End If
                                        End If
                                    End If
                                Catch x As Exception

                                End Try

                            Next
                        Next
                    Catch ex As Exception

                    End Try
                End If

                ' Header rows over data columns start at FixedColumnCount without adjust_col, so
                ' they also cover the extra header column. This pass has no per-cell handler, so
                ' any error here goes to the outer handler.
                If MyQueryTableResult.FixedRowCount > 0 Then   'finales

                    For myRow = 0 To MyQueryTableResult.FixedRowCount - 1
                        For myCol = MyQueryTableResult.FixedColumnCount To MyGridControl.Cols.Count - 1
                            MyCellRange = MyGridControl.GetCellRange(myRow, myCol)
                            MyXLCell = mySheet(myRow, myCol)
                            SetCellValue(MyCellRange, MyXLCell, True, False)
                            StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "R", MyCellRange.StyleDisplay.Format)
                            If Not StyleXLAux Is Nothing Then
                                MyXLCell.Style = StyleXLAux
                            End If

                            Dim mergedCols As Integer = CountSameCols(MyGridControl, myRow, myCol)
                            'If col spanam option is checked then merge cell
                            If DaLiDaSpanamColumn Then
                                ' This is the row test turned sideways. For example, counts of 3
                                ' at column 4 and 2 at column 5 mean column 5 lies inside the run
                                ' begun at column 4, so only column 4 adds a merge covering
                                ' columns 4 to 6.
                                If mergedCols > 1 AndAlso (myCol = MyQueryTableResult.FixedColumnCount OrElse CountSameCols(MyGridControl, myRow, myCol - 1) <> mergedCols + 1) Then
                                    Dim rangeToMerge As New XLCellRange(myRow, myRow, myCol, myCol + mergedCols - 1)
                                    If Not mySheet.MergedCells.Contains(rangeToMerge) Then
                                        mySheet.MergedCells.Add(rangeToMerge)
                                    End If
                                End If
                            End If
                        Next
                    Next

                End If

                ' LastIsNumber and MyValue are reset for each cell, while fDefinedFormat is set
                ' once here and passed to every GetFormat call.
                Dim LastIsNumber As Boolean = True
                Dim MyValue As Object = Nothing
                Dim fDefinedFormat As Boolean = True

                ' Data cells are filled only when the result has both rows and columns; otherwise
                ' the sheet keeps only its headers.
                If MyQueryTableResult.RowCount > 0 AndAlso MyQueryTableResult.ColumnCount > 0 Then
                    For myRow = MyQueryTableResult.FixedRowCount To MyGridControl.Rows.Count - 1
                        For myCol = MyQueryTableResult.FixedColumnCount + adjust_col To MyGridControl.Cols.Count - 1

                            LastIsNumber = True
                            MyValue = Nothing

                            ' The value source goes in this order: user data that is a
                            ' QueryStaticReportCell wins; otherwise the grid's own cell value is
                            ' used, with an empty grid cell written as an empty string.
                            If Not MyGridControl.GetUserData(myRow, myCol) Is Nothing Then
                                Try

                                    Dim fOwnerDataUse As Boolean = True

                                    ' fOwnerDataUse is always True here, so fuse reduces to
                                    ' whether the user data is exactly a QueryStaticReportCell;
                                    ' any other user-data type leaves MyValue Nothing.
                                    Dim fuse As Boolean = (fOwnerDataUse = (MyGridControl.GetUserData(myRow, myCol).GetType = GetType(QueryStaticReportCell)))

                                    If fuse Then
                                        Dim cell As QueryStaticReportCell = CType(MyGridControl.GetUserData(myRow, myCol), QueryStaticReportCell)
                                        ' A null cell leaves MyValue Nothing and LastIsNumber
                                        ' True, so it takes the numeric style path with no value.
                                        If Not cell.CellIsNull Then
                                            ' Strings and dates are flagged as non-numeric so they
                                            ' get a date or empty format instead of a number
                                            ' format; every other type is treated as a number.
                                            If cell.CellValue.GetType = GetType(System.String) Then
                                                LastIsNumber = False
                                                MyValue = cell.CellValue
                                            ElseIf cell.CellValue.GetType = GetType(DateTime) Then
                                                LastIsNumber = False
                                                MyValue = cell.CellValue
                                            Else
                                                MyValue = cell.CellValue
                                            End If
                                        End If

                                    End If
                                Catch x As Exception
                                    MessageBox.Show(x.Message, "CP1", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            Else

                                ' Values read straight from the grid keep LastIsNumber True
                                ' whatever their type, so they take the numeric style path below.
                                If Not MyGridControl(myRow, myCol) Is Nothing Then

                                    Dim fuse As Boolean = True
                                    Try
                                        If fuse Then
                                            MyValue = MyGridControl(myRow, myCol)
                                        End If
                                    Catch x As Exception
                                        MessageBox.Show(x.Message, "CP1", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End Try

                                Else
                                    MyValue = ""   '25-11-2007
                                End If

                            End If

                            MyCellRange = MyGridControl.GetCellRange(myRow, myCol)
                            MyXLCell = mySheet(myRow, myCol)

                            Try
                                If LastIsNumber Then
                                    ' When the cell shows no text, GetFormat gets an empty
                                    ' fallback format instead of the grid style's format.
                                    If MyCellRange.DataDisplay = "" Then
                                        StyleXLAux = Nothing
                                        StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "D", GetFormat(MyCellRange.DataDisplay, MyValue, fDefinedFormat, ""))
                                    Else
                                        StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "D", GetFormat(MyCellRange.DataDisplay, MyValue, fDefinedFormat, MyCellRange.Style.Format))
                                    End If
                                Else
                                    Try

                                        ' The short-date pattern of the current culture is used
                                        ' only when MyValue is not Nothing and IsDate accepts it;
                                        ' other non-numeric values get an empty format.
                                        If Not (MyValue Is Nothing OrElse Not IsDate(MyValue)) Then
                                            StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "D", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                                        Else
                                            StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "D", "")
                                        End If
                                    Catch x As Exception
                                        MessageBox.Show(x.Message, "CP2", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End Try
                                End If

                            Catch x As Exception
                                MessageBox.Show(x.Message, "CP3", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try

                            Try
                                ' The value is written even when no style was built. The CP1 to
                                ' CP4 message-box captions show which step of a data cell failed,
                                ' and the loop then continues with the next cell.
                                MyXLCell.Value = MyValue
                                If Not StyleXLAux Is Nothing Then
                                    MyXLCell.Style = StyleXLAux
                                    ' When fDefinedFormat holds and the grid cell's style has its
                                    ' own format string, that format replaces the one the style
                                    ' got from GetFormat.
                                    If fDefinedFormat Then
                                        If Not MyCellRange.Style.Format = "" Then MyXLCell.Style.Format = MyCellRange.Style.Format
                                    End If
                                End If
                            Catch x As Exception
                                MessageBox.Show(x.Message, "CP4", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        Next
                    Next
                End If

                ' The corner pass runs after the data pass and covers columns 0 to
                ' FixedColumnCount - 1 of the header rows, meeting the header-row pass that began
                ' at FixedColumnCount.
                If MyQueryTableResult.FixedRowCount > 0 Then
                    'finales de mdi
                    For myRow = 0 To MyQueryTableResult.FixedRowCount - 1
                        For myCol = 0 To MyQueryTableResult.FixedColumnCount - 1
                            MyCellRange = MyGridControl.GetCellRange(myRow, myCol)
                            MyXLCell = mySheet(myRow, myCol)
                            SetCellValue(MyCellRange, MyXLCell, True, False)
                            StyleXLAux = GetStyleFromFlexCell(MyCellRange.StyleDisplay, "RC", MyCellRange.StyleDisplay.Format)
                            If Not StyleXLAux Is Nothing Then
                                MyXLCell.Style = StyleXLAux
                            End If
                            ' Corner cells that show no text take the back colour of the grid's
                            ' TableRowHeaderStyle, when that style exists.
                            If Not MyCellRange.DataDisplay Is Nothing AndAlso MyCellRange.DataDisplay = "" Then
                                If Not MyGridControl.Styles("TableRowHeaderStyle") Is Nothing Then
                                    MyXLCell.Style.BackColor = MyGridControl.Styles("TableRowHeaderStyle").BackColor
                                End If
                            End If
                            Dim mergedCols As Integer = CountSameCols(MyGridControl, myRow, myCol)
                            ' Corner runs are merged horizontally regardless of
                            ' DaLiDaSpanamColumn, using the same start-of-run test with column 0
                            ' as the first column.
                            If mergedCols > 1 AndAlso (myCol = 0 OrElse CountSameCols(MyGridControl, myRow, myCol - 1) <> mergedCols + 1) Then
                                Dim rangeToMerge As New XLCellRange(myRow, myRow, myCol, myCol + mergedCols - 1)
                                If Not mySheet.MergedCells.Contains(rangeToMerge) Then
                                    mySheet.MergedCells.Add(rangeToMerge)
                                End If
                            End If
                        Next
                    Next
                End If

                ' MapPoint preparation runs last, on the filled sheet, with the caller's
                ' columnsToKeep map, which may be Nothing.
                If bMapPoint Then
                    PrepareForMapPoint(MyGridControl, mySheet, columnsToKeep)
                End If

            Catch ex As Exception
                ' Any exception escaping the steps above is only shown to the user; the sheet
                ' stays in the book with whatever was written so far.
                MessageBox.Show(ex.Message)
            Finally

            End Try

        End Sub

    End Class
End Namespace
