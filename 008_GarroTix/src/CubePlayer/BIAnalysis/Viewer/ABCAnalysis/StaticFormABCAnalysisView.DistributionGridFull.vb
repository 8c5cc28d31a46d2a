' Builds a target FlexGrid that holds only the numeric cells of one measure, taken from a source
' crosstab grid, together with that grid's header rows and columns. It clears the target and
' registers its styles first. It then branches on QueryTableResult.MeasureAxisPosition to size the
' grid, copy the matching cells, copy the headers, and adjust row heights, merging and column
' widths. Each copied cell is also handed to StaticABCAnalysisMeasure.AddRangeCell when that
' measure object is set. The method reads QueryTableResult and writes the sizes it uses into the
' form's mvar layout fields.
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHelper
Imports GarroTix.CommonDefinitions.Utility
Imports GarroTix.CommonDefinitions.Errors

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class StaticFormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm


    'Set Options in Distibutuion Grid
    Private Sub PrepareDistibutionGridFull(ByRef MyMeasure As QueryMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Any exception from clearing the grid or its styles is swallowed, so style setup and
        ' filling still run on a grid that may not have been fully reset.
        Try
            GridHelperClass.ClearGrid(MyTargetGrid)
            GridHelperClass.ClearGridStyles(MyTargetGrid)
            MyTargetGrid.Styles.Highlight.Clear()
            MyTargetGrid.Styles.EmptyArea.BackColor = System.Drawing.Color.LightSteelBlue
        Catch ex As Exception

        End Try

        Dim DataStyle, ColumnHeaderStyle, RowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

        RowHeaderStyle = Nothing
        ColumnHeaderStyle = Nothing
        DataStyle = Nothing

        'Copy RowHeaderStyle from Source Grid
        If Not (MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing) Then RowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
        ' The source grid's named style is looked up first; a default is built only when the
        ' source has no style of that name.
        If RowHeaderStyle Is Nothing Then        'set default if it was not set after theme adoption
            RowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            RowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            RowHeaderStyle.BackColor = SystemColors.ControlLight
            RowHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
            RowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        Else
            ' The source style is not assigned directly; a new target style named
            ' TableRowHeaderStyle is added, built from the source grid's style.
            RowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", RowHeaderStyle)
        End If

        'Copy ColumnHeaderStyle from Source Grid
        If Not (MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing) Then ColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
        If ColumnHeaderStyle Is Nothing Then
            ColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            ColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            ColumnHeaderStyle.BackColor = SystemColors.ControlLight
            ColumnHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
            ColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        Else
            ColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", ColumnHeaderStyle)
        End If

        'Copy DataStyle from Source Grid
        If Not (MySourceGrid.Styles("DataStyle") Is Nothing) Then DataStyle = MySourceGrid.Styles("DataStyle")
        ' A measure-specific style overrides the generic DataStyle because it is checked second.
        ' For a caption of "Sales" the name looked up is "Sales_MeasureStyle".
        If Not (MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle") Is Nothing) Then DataStyle = MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle")
        If DataStyle Is Nothing Then
            DataStyle = MyTargetGrid.Styles.Add("DataStyle")
            DataStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            DataStyle.BackColor = System.Drawing.Color.White
            DataStyle.ForeColor = System.Drawing.SystemColors.ControlText
            DataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            ' This border colour is passed on to every A–F style in the branch below, so in the
            ' default case the A–F borders use SystemColors.Control.
            DataStyle.Border.Color = SystemColors.Control
        Else
            DataStyle = MyTargetGrid.Styles.Add("DataStyle", DataStyle)
        End If
        'Filter Styles
        Dim AStyle, BStyle, CStyle, DStyle, EStyle, FStyle As C1.Win.C1FlexGrid.CellStyle
        ' The six filter styles are added to the target grid under the fixed names AStyle to
        ' FStyle. This method itself gives each copied value cell DataStyle, not one of these.
        If Not (Me.StaticABCAnalysisMeasure Is Nothing) Then
            With MyTargetGrid
                ' Each filter style starts from the matching style of StaticABCAnalysisMeasure.
                ' Its border and alignment are then taken from DataStyle, and its format from the
                ' measure's FormatString, so filtered cells format numbers the same way as plain
                ' data cells.
                AStyle = .Styles.Add("AStyle", Me.StaticABCAnalysisMeasure.StyleA)
                AStyle.Border.Color = DataStyle.Border.Color
                AStyle.TextAlign = DataStyle.TextAlign
                AStyle.Format = MyMeasure.FormatString

                BStyle = .Styles.Add("BStyle", Me.StaticABCAnalysisMeasure.StyleB)
                BStyle.Border.Color = DataStyle.Border.Color
                BStyle.TextAlign = DataStyle.TextAlign
                BStyle.Format = MyMeasure.FormatString

                CStyle = .Styles.Add("CStyle", Me.StaticABCAnalysisMeasure.StyleC)
                CStyle.Border.Color = DataStyle.Border.Color
                CStyle.TextAlign = DataStyle.TextAlign
                CStyle.Format = MyMeasure.FormatString

                DStyle = .Styles.Add("DStyle", Me.StaticABCAnalysisMeasure.StyleD)
                DStyle.Border.Color = DataStyle.Border.Color
                DStyle.TextAlign = DataStyle.TextAlign
                DStyle.Format = MyMeasure.FormatString

                EStyle = .Styles.Add("EStyle", Me.StaticABCAnalysisMeasure.StyleE)
                EStyle.Border.Color = DataStyle.Border.Color
                EStyle.TextAlign = DataStyle.TextAlign
                EStyle.Format = MyMeasure.FormatString

                FStyle = .Styles.Add("FStyle", Me.StaticABCAnalysisMeasure.StyleF)
                FStyle.Border.Color = DataStyle.Border.Color
                FStyle.TextAlign = DataStyle.TextAlign
                FStyle.Format = MyMeasure.FormatString
            End With
        Else
            ' Without an analysis measure, each band gets a fixed background colour with dark
            ' borders and right alignment. These styles still use the measure's FormatString.
            With MyTargetGrid
                AStyle = .Styles.Add("AStyle")
                AStyle.Font = New Font(MyTargetGrid.Font, FontStyle.Regular)
                AStyle.BackColor = System.Drawing.Color.LightBlue
                AStyle.ForeColor = System.Drawing.SystemColors.ControlText
                AStyle.Border.Color = System.Drawing.SystemColors.ControlDark
                AStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                AStyle.Format = MyMeasure.FormatString

                BStyle = .Styles.Add("BStyle")
                BStyle.Font = New Font(MyTargetGrid.Font, FontStyle.Regular)
                BStyle.BackColor = System.Drawing.Color.Moccasin
                BStyle.ForeColor = System.Drawing.SystemColors.ControlText
                BStyle.Border.Color = System.Drawing.SystemColors.ControlDark
                BStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                BStyle.Format = MyMeasure.FormatString

                CStyle = .Styles.Add("CStyle")
                CStyle.Font = New Font(MyTargetGrid.Font, FontStyle.Regular)
                CStyle.BackColor = System.Drawing.Color.LightGray
                CStyle.ForeColor = System.Drawing.SystemColors.ControlText
                CStyle.Border.Color = System.Drawing.SystemColors.ControlDark
                CStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                CStyle.Format = MyMeasure.FormatString

                DStyle = .Styles.Add("DStyle")
                DStyle.Font = New Font(MyTargetGrid.Font, FontStyle.Regular)
                DStyle.BackColor = System.Drawing.Color.LightSteelBlue
                DStyle.ForeColor = System.Drawing.SystemColors.ControlText
                DStyle.Border.Color = System.Drawing.SystemColors.ControlDark
                DStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                DStyle.Format = MyMeasure.FormatString

                EStyle = .Styles.Add("EStyle")
                EStyle.Font = New Font(MyTargetGrid.Font, FontStyle.Regular)
                EStyle.BackColor = System.Drawing.Color.LightYellow
                EStyle.ForeColor = System.Drawing.SystemColors.ControlText
                EStyle.Border.Color = System.Drawing.SystemColors.ControlDark
                EStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                EStyle.Format = MyMeasure.FormatString

                FStyle = .Styles.Add("FStyle")
                FStyle.Font = New Font(MyTargetGrid.Font, FontStyle.Regular)
                FStyle.BackColor = System.Drawing.Color.LightPink
                FStyle.ForeColor = System.Drawing.SystemColors.ControlText
                FStyle.Border.Color = System.Drawing.SystemColors.ControlDark
                FStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                FStyle.Format = MyMeasure.FormatString
            End With
        End If

        Dim FixedRowCount As Integer
        Dim FixedColumnCount As Integer

        FixedRowCount = QueryTableResult.FixedRowCount
        FixedColumnCount = QueryTableResult.FixedColumnCount

        ' Case 0 treats the measure as laid out across columns and case 1 as laid out across rows.
        ' There is no Case Else, so any other position leaves the grid cleared, with only its
        ' styles registered.
        Select Case QueryTableResult.MeasureAxisPosition
            Case 0
                With MyTargetGrid
                    .Redraw = False
                    Dim DifferentMeasures As Integer = 0
                    Dim ColumnsCount As Integer = 0

                    'count different mesaures
                    For iColumn As Integer = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                        ' This reads only the DataArray row at index FixedRowCount. Every cell in
                        ' that row must hold a QueryStaticReportCell, because CellMeasure is read
                        ' without a Nothing check and no Try covers this part.
                        Dim CurrentTypedValue As QueryStaticReportCell = CType(QueryTableResult.DataArray.GetValue(FixedRowCount, iColumn), QueryStaticReportCell)

                        ' DifferentMeasures counts the columns of that row whose measure name
                        ' matches MyMeasure, and this count becomes the number of target data
                        ' columns.
                        If CurrentTypedValue.CellMeasure.Equals(MyMeasure.MeasureName) Then DifferentMeasures = DifferentMeasures + 1

                    Next
                    'read crosstab result
                    ColumnsCount = QueryTableResult.DataArray.GetUpperBound(0) - QueryTableResult.DataArray.GetLowerBound(0) + 1

                    'fill grid

                    .Cols.Count = QueryTableResult.FixedColumnCount + DifferentMeasures
                    ' ColumnsCount is the length of DataArray's first dimension. For bounds 0 to 9
                    ' it is 10, and with FixedRowCount 2 the grid gets 12 rows.
                    .Rows.Count = QueryTableResult.FixedRowCount + ColumnsCount
                    ' The layout is recorded in instance fields: here DifferentMeasures is stored
                    ' as the column count and ColumnsCount as the row count.
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = DifferentMeasures
                    mvarRowCount = ColumnsCount

                    ' Only column 0 is made fixed, and it is hidden. Any further header columns up
                    ' to FixedColumnCount stay scrollable and are styled as headers by the loop
                    ' below.
                    .Cols.Fixed = 1
                    .Cols(0).Visible = False
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    If QueryTableResult.FixedColumnCount > 0 Then
                        For iCol As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(iCol).Style = ColumnHeaderStyle
                        Next
                    End If

                    For iRow = 0 To .Rows.Fixed - 1
                        .Rows(iRow).Style = RowHeaderStyle
                    Next
                    'assign Data Style to all Cells in Data Range
                    If .Cols.Count - QueryTableResult.FixedColumnCount - 1 > 0 Then
                        ' This loop runs only when at least two data columns exist. With
                        ' FixedColumnCount 2 and Cols.Count 3, the test gives 3 - 2 - 1 = 0 and
                        ' the loop is skipped. The single data column still gets DataStyle cell by
                        ' cell during the copy.
                        For iCol As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(iCol).Style = DataStyle
                        Next
                    End If
                    'copy cell value from source sheet
                    Dim TargetRow = QueryTableResult.FixedRowCount
                    Dim TargetColumn = QueryTableResult.FixedColumnCount


                    ' Source rows run from the first data row up to, but not including, the
                    ' trailing SumRowCount total rows. The inner loop likewise leaves out
                    ' SumColumnCount total columns.
                    For iRow As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        TargetColumn = QueryTableResult.FixedColumnCount
                        For iCol As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                            Dim CellValue As QueryStaticReportCell = Nothing
                            Dim QueryMeasure As QueryMeasure = Nothing
                            ' The check uses exact type identity, so user data of a type derived
                            ' from QueryStaticReportCell is treated as no cell and skipped.
                            If Not MySourceGrid.GetUserData(iRow, iCol) Is Nothing AndAlso MySourceGrid.GetUserData(iRow, iCol).GetType Is GetType(QueryStaticReportCell) Then
                                CellValue = CType(MySourceGrid.GetUserData(iRow, iCol), QueryStaticReportCell)
                            End If

                            If Not CellValue Is Nothing Then
                                ' The measure is looked up by the cell's CellMeasure key in
                                ' QueryTableResult.QueryMeasures. Only a measure whose name
                                ' matches MyMeasure and is numeric lets the cell through.
                                QueryMeasure = QueryTableResult.QueryMeasures(CellValue.CellMeasure)
                            End If
                            If (Not QueryMeasure Is Nothing) AndAlso QueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso QueryMeasure.IsNumeric Then
                                'copy Column Headers if any
                                If MyTargetGrid(0, TargetColumn) Is Nothing Then
                                    'assign col header value

                                    For i As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                        ' Column headers are copied only while row 0 of this
                                        ' target column is still Nothing. They are therefore taken
                                        ' from the first source row that fills the column, and
                                        ' later rows reuse them.
                                        .Item(i, TargetColumn) = MySourceGrid.Item(i, iCol)
                                        .SetCellStyle(i, TargetColumn, MySourceGrid.GetCellStyle(i, iCol))
                                        .SetUserData(i, TargetColumn, MySourceGrid.GetUserData(i, iCol))
                                    Next
                                End If
                                ' Value, user data and DataStyle are set on the cell itself, so
                                ' data cells are styled even when the column-wide style step was
                                ' skipped.
                                .Item(TargetRow, TargetColumn) = CellValue.CellValue
                                .SetUserData(TargetRow, TargetColumn, MySourceGrid.GetUserData(iRow, iCol))
                                .SetCellStyle(TargetRow, TargetColumn, DataStyle)

                                ' The cell is registered with the analysis measure using the user
                                ' data just stored on the target cell. That is the same
                                ' QueryStaticReportCell read from the source.
                                If Not (Me.StaticABCAnalysisMeasure Is Nothing) Then Me.StaticABCAnalysisMeasure.AddRangeCell(MyTargetGrid, TargetRow, TargetColumn, .GetUserData(TargetRow, TargetColumn))

                                ' TargetColumn advances only on a match, so matching cells are
                                ' packed into adjacent target columns. Source columns of other
                                ' measures leave no gaps.
                                TargetColumn = TargetColumn + 1

                            End If
                        Next
                        ' In this case the target row advances for every source row, matched or
                        ' not, so target rows stay aligned with source rows. That is why the
                        ' row-header copy below can use the same row indices for both grids.
                        TargetRow = TargetRow + 1
                    Next


                    If QueryTableResult.FixedColumnCount > 0 Then
                        For iCol As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            ' This copies the header columns for all fixed rows plus RowCount data
                            ' rows, including cell styles and user data, straight from the source
                            ' at the same positions.
                            For iRow As Integer = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                .Item(iRow, iCol) = MySourceGrid.Item(iRow, iCol)
                                .SetCellStyle(iRow, iCol, MySourceGrid.GetCellStyle(iRow, iCol))
                                .SetUserData(iRow, iCol, MySourceGrid.GetUserData(iRow, iCol))
                            Next
                        Next
                    End If

                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        ' Because Cols.Fixed is 1, the corner range covers column 0 of the fixed
                        ' rows only. StyleNew gives the range its own style, which is replaced by
                        ' RowHeaderStyle when they differ.
                        Dim MyCorner As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not MyCorner.StyleNew.Equals(RowHeaderStyle) Then MyCorner.Style = RowHeaderStyle
                    End If

                    ' Rows grow only when a style font is taller than the grid font, with 2 pixels
                    ' added. For example, a grid font height of 13 and a header font height of 16
                    ' give header rows of 18.
                    If (.Font.Height < RowHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedRowCount > 0) Then
                        For row As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(row).Height = RowHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' This sets the data rows to the column-header font height when the header
                    ' columns need more room than the grid font. The DataStyle step below may
                    ' overwrite these heights.
                    If (.Font.Height < ColumnHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For row As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(row).Height = ColumnHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' Data rows take the DataStyle font height only when it exceeds both the grid
                    ' font and the row-header font. Because this runs last, it wins over the
                    ' column-header heights set just before.
                    If (.Font.Height < DataStyle.Font.Height) AndAlso (DataStyle.Font.Height > RowHeaderStyle.Font.Height) AndAlso (QueryTableResult.ColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For row As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(row).Height = DataStyle.Font.Height + 2
                        Next
                    End If

                    ' Free merging is limited to the header columns and header rows, so adjacent
                    ' equal header captions can merge while data cells stay separate.
                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
                    For iCol As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        .Cols(iCol).AllowMerging = True
                    Next
                    For iRow As Integer = 0 To .Rows.Fixed - 1
                        .Rows(iRow).AllowMerging = True
                    Next

                    For iCol As Integer = 0 To .Cols.Count - 1
                        ' Column widths are measured only after all values and headers are in
                        ' place. Redraw stays off until the end, so the grid repaints once.
                        .AutoSizeCol(iCol)
                    Next

                    .Redraw = True
                End With
            ' Measures lie along the rows here, so the same steps run with rows and columns
            ' swapped. Target rows are also compacted, as described below.
            Case 1
                With MyTargetGrid
                    .Redraw = False
                    Dim DifferentMeasures As Integer = 0
                    Dim ColumnsCount As Integer = 0

                    'count different mesaures
                    For iRow As Integer = QueryTableResult.DataArray.GetLowerBound(0) To QueryTableResult.DataArray.GetUpperBound(0)
                        ' Only DataArray column FixedColumnCount is read, and each cell there must
                        ' hold a QueryStaticReportCell. DifferentMeasures counts the rows of that
                        ' column that belong to MyMeasure.
                        Dim CurrentTypedValue As QueryStaticReportCell = CType(QueryTableResult.DataArray.GetValue(iRow, FixedColumnCount), QueryStaticReportCell)
                        'different measure value is always defined in FixedColumnCount column
                        If CurrentTypedValue.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            DifferentMeasures = DifferentMeasures + 1

                        End If
                    Next
                    'read crosstab result
                    ColumnsCount = QueryTableResult.DataArray.GetUpperBound(1) - QueryTableResult.DataArray.GetLowerBound(1) + 1

                    'fill grid

                    .Cols.Count = QueryTableResult.FixedColumnCount + ColumnsCount
                    ' DifferentMeasures sets the number of target data rows. The layout fields
                    ' then record ColumnsCount as the column count and DifferentMeasures as the
                    ' row count.
                    .Rows.Count = QueryTableResult.FixedRowCount + DifferentMeasures
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = ColumnsCount
                    mvarRowCount = DifferentMeasures

                    .Cols.Fixed = 1
                    .Cols(0).Visible = False
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    If QueryTableResult.FixedColumnCount > 0 Then
                        For iCol As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(iCol).Style = ColumnHeaderStyle
                        Next
                    End If

                    For iRow = 0 To .Rows.Fixed - 1
                        .Rows(iRow).Style = RowHeaderStyle
                    Next
                    'assign Data Style to all Cells in Data Range
                    If .Cols.Count - QueryTableResult.FixedColumnCount - 1 > 0 Then
                        For iCol As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(iCol).Style = DataStyle
                        Next
                    End If
                    'copy cell value from source sheet
                    Dim TargetRow = QueryTableResult.FixedRowCount
                    Dim TargetColumn = QueryTableResult.FixedColumnCount


                    For iRow As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        TargetColumn = QueryTableResult.FixedColumnCount
                        ' This flag records whether the current source row produced any matching
                        ' cell, and it is reset for each source row.
                        Dim ValueColumnsCopied As Boolean = False
                        For iCol As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                            Dim CellValue As QueryStaticReportCell = Nothing
                            Dim QueryMeasure As QueryMeasure = Nothing
                            If Not MySourceGrid.GetUserData(iRow, iCol) Is Nothing AndAlso MySourceGrid.GetUserData(iRow, iCol).GetType Is GetType(QueryStaticReportCell) Then
                                CellValue = CType(MySourceGrid.GetUserData(iRow, iCol), QueryStaticReportCell)
                            End If

                            If Not CellValue Is Nothing Then
                                QueryMeasure = QueryTableResult.QueryMeasures(CellValue.CellMeasure)
                            End If
                            If (Not QueryMeasure Is Nothing) AndAlso QueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso QueryMeasure.IsNumeric Then
                                'copy Row Headers if any
                                If MyTargetGrid(TargetRow, 0) Is Nothing Then
                                    'assign row header value

                                    For i As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                        ' Row headers are copied from the source row's header
                                        ' columns only while column 0 of the target row is still
                                        ' empty. They are therefore taken once, from the first
                                        ' matching cell of the row.
                                        .Item(TargetRow, i) = MySourceGrid.Item(iRow, i)
                                        .SetCellStyle(TargetRow, i, MySourceGrid.GetCellStyle(iRow, i))
                                        .SetUserData(TargetRow, i, MySourceGrid.GetUserData(iRow, i))
                                    Next
                                End If
                                .Item(TargetRow, TargetColumn) = CellValue.CellValue
                                .SetUserData(TargetRow, TargetColumn, MySourceGrid.GetUserData(iRow, iCol))
                                .SetCellStyle(TargetRow, TargetColumn, DataStyle)

                                If Not (Me.StaticABCAnalysisMeasure Is Nothing) Then Me.StaticABCAnalysisMeasure.AddRangeCell(MyTargetGrid, TargetRow, TargetColumn, .GetUserData(TargetRow, TargetColumn))
                                If ValueColumnsCopied = False Then
                                    ValueColumnsCopied = True
                                End If
                                ' Matching cells in one source row are packed into adjacent target
                                ' columns, starting again at FixedColumnCount for each row.
                                TargetColumn = TargetColumn + 1

                            End If
                        Next
                        ' The target row advances only when something was copied, so rows of other
                        ' measures leave no gaps. For source rows holding M1, M2, M1 and MyMeasure
                        ' M1, the two M1 rows land at FixedRowCount and FixedRowCount + 1.
                        If ValueColumnsCopied = True Then
                            TargetRow = TargetRow + 1
                        End If
                    Next


                    If QueryTableResult.FixedRowCount > 0 Then
                        For iRow As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            ' Column headers are copied for all fixed rows across the header
                            ' columns plus ColumnCount data columns, at the same positions as in
                            ' the source. This relies on the target columns being in source order.
                            For iCol As Integer = 0 To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                .Item(iRow, iCol) = MySourceGrid.Item(iRow, iCol)
                                .SetCellStyle(iRow, iCol, MySourceGrid.GetCellStyle(iRow, iCol))
                                .SetUserData(iRow, iCol, MySourceGrid.GetUserData(iRow, iCol))
                            Next
                        Next
                    End If

                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        Dim MyCorner As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        ' As in the first case, only column 0 of the fixed rows forms the corner,
                        ' and it is given RowHeaderStyle when its style differs.
                        If Not MyCorner.StyleNew.Equals(RowHeaderStyle) Then MyCorner.Style = RowHeaderStyle
                    End If

                    ' Header rows take the row-header font height plus 2 pixels, but only when
                    ' that font is taller than the grid font.
                    If (.Font.Height < RowHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedRowCount > 0) Then
                        For row As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(row).Height = RowHeaderStyle.Font.Height + 2
                        Next
                    End If

                    If (.Font.Height < ColumnHeaderStyle.Font.Height) AndAlso (QueryTableResult.FixedColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For row As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(row).Height = ColumnHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' This runs after the column-header height step and overwrites it for data
                    ' rows. It applies only when the DataStyle font is taller than both the grid
                    ' font and the row-header font.
                    If (.Font.Height < DataStyle.Font.Height) AndAlso (DataStyle.Font.Height > RowHeaderStyle.Font.Height) AndAlso (QueryTableResult.ColumnCount > 0) AndAlso (QueryTableResult.RowCount > 0) Then
                        For row As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(row).Height = DataStyle.Font.Height + 2
                        Next
                    End If

                    ' Merging is allowed only on the header columns and the fixed rows, so that
                    ' repeated header captions can merge.
                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
                    For iCol As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                        .Cols(iCol).AllowMerging = True
                    Next
                    For iRow As Integer = 0 To .Rows.Fixed - 1
                        .Rows(iRow).AllowMerging = True
                    Next

                    For iCol As Integer = 0 To .Cols.Count - 1
                        ' Columns are auto-sized after all copying is done, and redraw is turned
                        ' back on only afterwards.
                        .AutoSizeCol(iCol)
                    Next

                    .Redraw = True
                End With
        End Select

    End Sub

End Class
End Namespace
