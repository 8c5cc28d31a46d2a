' Builds a view of a single measure from a pivot-style result by copying the cells of one numeric
' measure from a fully populated source grid into a target grid, along with the header rows and
' columns that label them. The method first prepares the target's header and data styles, reusing
' named styles from the source grid when they exist. It then branches on where the query placed
' its measures. In either layout it sizes the target from the query result's data array, copies
' matching cells and headers, and then sets sorting, merging, row heights and column widths. It
' reads the shared query result object and stores the resulting counts in the class's mvar fields.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Deployment.Application
Imports GarroTix.ReportingServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridColumnKeeper
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.FunctionCaptions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Functions

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Old Methods"
#Region "Prepare Distibution Grid Full"

    ''' <summary>
    ''' A cell is copied only if its user data is a QueryStaticReportCell whose measure matches
    ''' MyMeasure by name and is numeric. The source grid is only read, while the target grid is
    ''' cleared and rebuilt on every call.
    ''' </summary>
    Private Sub PrepareDistibutionGridFull(ByRef MyMeasure As QueryMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Ön formatların hazırlanması
        Try
            GridHelperClass.ClearGrid(MyTargetGrid)
            GridHelperClass.ClearGridStyles(MyTargetGrid)
            MyTargetGrid.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            MyTargetGrid.Styles.EmptyArea.BackColor = SystemColors.ControlLight
        Catch exx As Exception

        End Try

        ' Header stilinin paylaşılması
        Dim ts_GridRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim ts_GridColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim TableCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        ' The row header style uses a source style named TableRowHeaderStyle as its base if one
        ' exists. Otherwise a centred default on a light control background is built from the
        ' source grid's font.
        If Not (MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing) Then
            ts_GridRowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
        End If
        If ts_GridRowHeaderStyle Is Nothing Then
            ts_GridRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            ts_GridRowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            ts_GridRowHeaderStyle.BackColor = SystemColors.ControlLight
            ts_GridRowHeaderStyle.ForeColor = SystemColors.ControlText
            ts_GridRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        Else
            ' Registers a target style of the same name, based on the source style, so the target
            ' grid holds the style in its own collection.
            ts_GridRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", ts_GridRowHeaderStyle)
        End If

        ' The column header style follows the same pattern, but its default is left-aligned
        ' instead of centred.
        If Not (MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing) Then
            ts_GridColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
        End If
        If ts_GridColumnHeaderStyle Is Nothing Then
            ts_GridColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            ts_GridColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            ts_GridColumnHeaderStyle.BackColor = SystemColors.ControlLight
            ts_GridColumnHeaderStyle.ForeColor = SystemColors.ControlText
            ts_GridColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        Else
            ts_GridColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", ts_GridColumnHeaderStyle)
        End If

        ' The data style starts from the source's DataStyle and is replaced by a measure-specific
        ' style when one exists. That style's name is the measure caption plus _MeasureStyle, so
        ' caption Sales looks up Sales_MeasureStyle. Whichever style wins is registered on the
        ' target under the name DataStyle.
        If Not (MySourceGrid.Styles("DataStyle") Is Nothing) Then
            TableCellStyle = MySourceGrid.Styles("DataStyle")
        End If
        If Not (MySourceGrid.Styles(MyMeasure.MeasureCaption + "_MeasureStyle") Is Nothing) Then
            TableCellStyle = MySourceGrid.Styles(MyMeasure.MeasureCaption + "_MeasureStyle")
        End If
        ' If neither source style exists, a right-aligned default on white is used for the values.
        If TableCellStyle Is Nothing Then
            TableCellStyle = MyTargetGrid.Styles.Add("DataStyle")
            TableCellStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            TableCellStyle.BackColor = Color.White
            TableCellStyle.ForeColor = SystemColors.ControlText
            TableCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            TableCellStyle.Border.Color = SystemColors.Control
        Else
            TableCellStyle = MyTargetGrid.Styles.Add("DataStyle", TableCellStyle)
        End If

        ' The fixed counts give the number of header rows and columns. They serve both as offsets
        ' into the grids and, below, as indexes into DataArray.
        Dim i_FrRowCount As Integer = QueryTableResult.FixedRowCount
        Dim i_FrColCount As Integer = QueryTableResult.FixedColumnCount
        ' MeasureAxisPosition decides which axis is filtered. With measures on columns, the target
        ' keeps every data row and only the columns of MyMeasure. With measures on rows, it keeps
        ' every data column and only the rows of MyMeasure. Any other value leaves the target
        ' cleared but unsized.
        Select Case QueryTableResult.MeasureAxisPosition
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.MeasureAxisPositions.Columns
                With MyTargetGrid
                    ' Redraw stays off for the whole rebuild and is restored at the end, so the
                    ' grid repaints once instead of after each change.
                    .Redraw = False

                    Dim i_MeasureRowCount As Integer = 0
                    Dim i_MeasureColCount As Integer = 0
                    ' Counts the target data columns by sampling DataArray at row index
                    ' FixedRowCount and counting cells whose measure name equals MyMeasure's. For
                    ' example, if 3 of the 6 cells in that row belong to MyMeasure,
                    ' i_MeasureColCount is 3.
                    For i_Col As Integer = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                        Dim MeasureCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell
                        MeasureCell = QueryTableResult.DataArray.GetValue(i_FrRowCount, i_Col)
                        If MeasureCell.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            i_MeasureColCount = i_MeasureColCount + 1
                        End If
                    Next
                    ' In this layout every DataArray row becomes a target row, so the row count is
                    ' the full first-dimension span; bounds 0..4 give 5.
                    i_MeasureRowCount = QueryTableResult.DataArray.GetUpperBound(0) - QueryTableResult.DataArray.GetLowerBound(0) + 1

                    ' With 2 fixed columns and 1 fixed row, the example gives 2 + 3 = 5 columns
                    ' and 1 + 5 = 6 rows. The mvar fields keep these counts on the form for other
                    ' members.
                    .Cols.Count = QueryTableResult.FixedColumnCount + i_MeasureColCount
                    .Rows.Count = QueryTableResult.FixedRowCount + i_MeasureRowCount
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = i_MeasureColCount
                    mvarRowCount = i_MeasureRowCount
                    ' Only column 0 is fixed in the target, and it is hidden. Any further header
                    ' columns stay scrollable and are marked only by the column header style.
                    .Cols.Fixed = 1

                    .Cols(0).Visible = False
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i_Col As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(i_Col).Style = ts_GridColumnHeaderStyle
                        Next
                    End If

                    For i_Row As Integer = 0 To .Rows.Fixed - 1
                        .Rows(i_Row).Style = ts_GridRowHeaderStyle
                    Next

                    ' The data style is applied column-wide only when there are at least two data
                    ' columns. With a single data column, its cells still get the style one by one
                    ' as they are written below.
                    If .Cols.Count - QueryTableResult.FixedColumnCount - 1 > 0 Then
                        For i_Col As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(i_Col).Style = TableCellStyle
                        Next
                    End If

                    ' Write positions start just after the headers. The column position resets for
                    ' each source row. The row position advances once per source row whether or
                    ' not that row held a match, which keeps target rows aligned with source rows.
                    Dim i_MeasureRowNumber As Integer = QueryTableResult.FixedRowCount
                    Dim i_MeasureColNumber As Integer = QueryTableResult.FixedColumnCount

                    ' The loop bounds exclude the trailing sum rows and sum columns of the source
                    ' grid, so totals are never copied.
                    For i_Row As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        i_MeasureColNumber = QueryTableResult.FixedColumnCount
                        For i_Col As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1
                            Dim Cell As QueryStaticReportCell = Nothing
                            Dim Measure As QueryMeasure

                            Measure = Nothing

                            ' Only user data whose exact runtime type is QueryStaticReportCell
                            ' counts. A subclass instance or any other object leaves Cell as
                            ' Nothing, and the cell is skipped.
                            If Not (MySourceGrid.GetUserData(i_Row, i_Col) Is Nothing) AndAlso MySourceGrid.GetUserData(i_Row, i_Col).GetType Is GetType(QueryStaticReportCell) Then
                                Cell = MySourceGrid.GetUserData(i_Row, i_Col)
                            End If
                            If Not (Cell Is Nothing) Then
                                ' The measure definition is looked up by the cell's measure name
                                ' so that its IsNumeric flag can be tested.
                                Measure = QueryTableResult.QueryMeasures(Cell.CellMeasure)
                            End If

                            If Not (Measure Is Nothing) AndAlso Measure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso Measure.IsNumeric Then
                                ' The first match that lands in a target column copies every fixed
                                ' header row of that source column, including style and user data.
                                ' Once row 0 holds a value the check fails, so the headers are not
                                ' copied again.
                                If MyTargetGrid.Item(0, i_MeasureColNumber) Is Nothing Then
                                    For i_header_rows As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                        .Item(i_header_rows, i_MeasureColNumber) = MySourceGrid.Item(i_header_rows, i_Col)
                                        .SetCellStyle(i_header_rows, i_MeasureColNumber, MySourceGrid.GetCellStyle(i_header_rows, i_Col))
                                        .SetUserData(i_header_rows, i_MeasureColNumber, MySourceGrid.GetUserData(i_header_rows, i_Col))
                                    Next
                                End If

                                ' The displayed value comes from the cell object rather than the
                                ' source grid's text, and the cell object itself is carried across
                                ' as user data.
                                .Item(i_MeasureRowNumber, i_MeasureColNumber) = Cell.CellValue
                                .SetUserData(i_MeasureRowNumber, i_MeasureColNumber, MySourceGrid.GetUserData(i_Row, i_Col))
                                .SetCellStyle(i_MeasureRowNumber, i_MeasureColNumber, TableCellStyle)
                                i_MeasureColNumber = i_MeasureColNumber + 1
                            End If
                        Next
                        i_MeasureRowNumber = i_MeasureRowNumber + 1
                    Next

                    ' The fixed columns are copied position for position from the source, covering
                    ' the header rows plus RowCount data rows. The rows line up only because this
                    ' layout keeps one target row per source row.
                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i_fix_cols As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            For i_fix_rows As Integer = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                .Item(i_fix_rows, i_fix_cols) = MySourceGrid.Item(i_fix_rows, i_fix_cols)
                                .SetCellStyle(i_fix_rows, i_fix_cols, MySourceGrid.GetCellStyle(i_fix_rows, i_fix_cols))
                                .SetUserData(i_fix_rows, i_fix_cols, MySourceGrid.GetUserData(i_fix_rows, i_fix_cols))
                            Next
                        Next
                    End If

                    ' Sorting is disabled so that user clicks cannot reorder rows away from the
                    ' header cells copied for them.
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    ' The top-left corner, where fixed rows and fixed columns meet, gets the row
                    ' header style unless its style already equals it.
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        Dim rg As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not rg.StyleNew.Equals(ts_GridRowHeaderStyle) Then rg.Style = ts_GridRowHeaderStyle
                    End If

                    ' Rows grow only when a style font is taller than the grid's own font. Header
                    ' rows get the row header font height plus 2, and the next pass sets data rows
                    ' to the column header font height plus 2.
                    If (.Font.Height < ts_GridRowHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedRowCount > 0) Then
                        For i_fix_rows As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(i_fix_rows).Height = ts_GridRowHeaderStyle.Font.Height + 2
                        Next
                    End If

                    If (.Font.Height < ts_GridColumnHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For i_fix_rows As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i_fix_rows).Height = ts_GridColumnHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' This pass runs last and overrides the previous one when the data font is
                    ' taller than the row header font, so the last true condition decides the data
                    ' row height.
                    If (.Font.Height < TableCellStyle.Font.Height) AndAlso (TableCellStyle.Font.Height > ts_GridRowHeaderStyle.Font.Height) AndAlso (QueryTableResult.ColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For i_fix_rows As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i_fix_rows).Height = TableCellStyle.Font.Height + 2
                        Next
                    End If


                    ' Free merging applies only to the fixed rows and columns marked below, so
                    ' adjacent header cells with equal captions merge into one span while data
                    ' cells stay separate.
                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
                    For i_fix_cols As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        .Cols(i_fix_cols).AllowMerging = True
                    Next
                    For i_fix_rows As Integer = 0 To .Rows.Fixed - 1
                        .Rows(i_fix_rows).AllowMerging = True
                    Next
                    ' Each column, including the hidden column 0, is sized to its content after
                    ' all values are in place.
                    For i_col As Integer = 0 To .Cols.Count - 1
                        .AutoSizeCol(i_col)
                    Next
                    .Redraw = True
                End With

            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.MeasureAxisPositions.Rows
                With MyTargetGrid
                    .Redraw = False
                    Dim i_MeasureRowCount As Integer = 0
                    Dim i_MeasureColCount As Integer = 0
                    ' Counts the target data rows by sampling DataArray at column index
                    ' FixedColumnCount. For example, if 4 of 10 rows belong to MyMeasure,
                    ' i_MeasureRowCount is 4.
                    For i_Row As Integer = QueryTableResult.DataArray.GetLowerBound(0) To QueryTableResult.DataArray.GetUpperBound(0)
                        Dim MeasureCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell
                        MeasureCell = QueryTableResult.DataArray.GetValue(i_Row, i_FrColCount)
                        If MeasureCell.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            i_MeasureRowCount = i_MeasureRowCount + 1
                        End If
                    Next
                    ' This layout keeps every DataArray column, so the column count is the full
                    ' second-dimension span. With 2 fixed columns, 1 fixed row and 3 columns, the
                    ' target becomes 5 by 5.
                    i_MeasureColCount = QueryTableResult.DataArray.GetUpperBound(1) - QueryTableResult.DataArray.GetLowerBound(1) + 1

                    .Cols.Count = QueryTableResult.FixedColumnCount + i_MeasureColCount
                    .Rows.Count = QueryTableResult.FixedRowCount + i_MeasureRowCount
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = i_MeasureColCount
                    mvarRowCount = i_MeasureRowCount
                    ' The header setup is the same as in the column layout: one hidden fixed
                    ' column, FixedRowCount fixed rows, and header and data styles per row and
                    ' column.
                    .Cols.Fixed = 1

                    .Cols(0).Visible = False
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i_Col As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(i_Col).Style = ts_GridColumnHeaderStyle
                        Next
                    End If

                    For i_Row As Integer = 0 To .Rows.Fixed - 1
                        .Rows(i_Row).Style = ts_GridRowHeaderStyle
                    Next

                    If .Cols.Count - QueryTableResult.FixedColumnCount - 1 > 0 Then
                        For i_Col As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(i_Col).Style = TableCellStyle
                        Next
                    End If

                    Dim i_MeasureRowNumber As Integer = QueryTableResult.FixedRowCount
                    Dim i_MeasureColNumber As Integer = QueryTableResult.FixedColumnCount

                    ' Rows are compacted here: the row position advances only after a source row
                    ' has written at least one matching cell, so rows of other measures leave no
                    ' gaps.
                    For i_Row As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        i_MeasureColNumber = QueryTableResult.FixedColumnCount
                        ' bol_empty_row turns True once the current source row has written a
                        ' matching cell, and only then does the target row advance.
                        Dim bol_empty_row As Boolean = False
                        For i_Col As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1
                            Dim Cell As QueryStaticReportCell = Nothing
                            Dim Measure As QueryMeasure

                            Measure = Nothing


                            If Not (MySourceGrid.GetUserData(i_Row, i_Col) Is Nothing) AndAlso MySourceGrid.GetUserData(i_Row, i_Col).GetType Is GetType(QueryStaticReportCell) Then
                                Cell = MySourceGrid.GetUserData(i_Row, i_Col)
                            End If
                            If Not (Cell Is Nothing) Then
                                Measure = QueryTableResult.QueryMeasures(Cell.CellMeasure)
                            End If

                            If Not (Measure Is Nothing) AndAlso Measure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso Measure.IsNumeric Then
                                ' The first match in a target row copies that source row's fixed
                                ' header columns. The hidden column 0 acts as the marker, so the
                                ' copy happens once per target row as long as the copied value
                                ' there is not Nothing.
                                If MyTargetGrid.Item(i_MeasureRowNumber, 0) Is Nothing Then
                                    For i_header_cols As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                        .Item(i_MeasureRowNumber, i_header_cols) = MySourceGrid.Item(i_Row, i_header_cols)
                                        .SetCellStyle(i_MeasureRowNumber, i_header_cols, MySourceGrid.GetCellStyle(i_Row, i_header_cols))
                                        .SetUserData(i_MeasureRowNumber, i_header_cols, MySourceGrid.GetUserData(i_Row, i_header_cols))
                                    Next
                                End If

                                ' Values and user data are written as in the column layout. The
                                ' column position advances only on a match, so non-matching cells
                                ' in the row leave no gaps.
                                .Item(i_MeasureRowNumber, i_MeasureColNumber) = Cell.CellValue
                                .SetUserData(i_MeasureRowNumber, i_MeasureColNumber, MySourceGrid.GetUserData(i_Row, i_Col))
                                .SetCellStyle(i_MeasureRowNumber, i_MeasureColNumber, TableCellStyle)
                                If Not bol_empty_row Then
                                    bol_empty_row = True
                                End If
                                i_MeasureColNumber = i_MeasureColNumber + 1
                            End If
                        Next
                        If bol_empty_row Then
                            i_MeasureRowNumber = i_MeasureRowNumber + 1
                        End If

                    Next

                    ' The fixed header rows are copied from the source at the same positions,
                    ' covering the fixed columns plus ColumnCount data columns. The columns line
                    ' up because this layout keeps every data column.
                    If QueryTableResult.FixedRowCount > 0 Then
                        For i_fix_rows As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            For i_fix_cols As Integer = 0 To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                .Item(i_fix_rows, i_fix_cols) = MySourceGrid.Item(i_fix_rows, i_fix_cols)
                                .SetCellStyle(i_fix_rows, i_fix_cols, MySourceGrid.GetCellStyle(i_fix_rows, i_fix_cols))
                                .SetUserData(i_fix_rows, i_fix_cols, MySourceGrid.GetUserData(i_fix_rows, i_fix_cols))
                            Next
                        Next
                    End If

                    ' The finishing steps repeat those of the column layout: sorting is disabled,
                    ' the corner gets the header style, row heights follow the fonts, headers
                    ' merge, and columns are autosized.
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        Dim rg As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not rg.StyleNew.Equals(ts_GridRowHeaderStyle) Then rg.Style = ts_GridRowHeaderStyle
                    End If

                    If (.Font.Height < ts_GridRowHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedRowCount > 0) Then
                        For i_fix_rows As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(i_fix_rows).Height = ts_GridRowHeaderStyle.Font.Height + 2
                        Next
                    End If

                    If (.Font.Height < ts_GridColumnHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For i_fix_rows As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i_fix_rows).Height = ts_GridColumnHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' As in the column layout, this last height pass wins over the column header
                    ' pass when the data font is taller than the row header font.
                    If (.Font.Height < TableCellStyle.Font.Height) AndAlso (TableCellStyle.Font.Height > ts_GridRowHeaderStyle.Font.Height) AndAlso (QueryTableResult.ColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For i_fix_rows As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i_fix_rows).Height = TableCellStyle.Font.Height + 2
                        Next
                    End If

                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
                    For i_fix_cols As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        .Cols(i_fix_cols).AllowMerging = True
                    Next
                    For i_fix_rows As Integer = 0 To .Rows.Fixed - 1
                        .Rows(i_fix_rows).AllowMerging = True
                    Next
                    For i_col As Integer = 0 To .Cols.Count - 1
                        .AutoSizeCol(i_col)
                    Next
                    ' Repainting resumes only after all sizes and styles are final, so the grid
                    ' draws the finished layout once.
                    .Redraw = True
                End With
        End Select
    End Sub

#End Region
#End Region

#Region "Public Methods"
#End Region
End Class
End Namespace
