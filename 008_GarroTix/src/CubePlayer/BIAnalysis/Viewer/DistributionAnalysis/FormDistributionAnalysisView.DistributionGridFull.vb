' Builds a copy of a pivot result grid that keeps only the cells of one numeric measure, for the
' distribution analysis view. The single method reads layout counts and the measures axis from the
' form's QueryTableResult, and reads styles, values and cell user data from the source grid. It
' then writes the resized and restyled target grid. It also stores the target's fixed and data
' counts in the form's mvar fields, which other members of the partial class share. The source
' grid must already be filled from the same QueryTableResult, because its rows and columns are
' scanned using that result's counts.
Imports GarroTix.Common.Licensing

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class FormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Methods"


    ''' <summary>
    ''' Header and data styles are resolved first. The branch for the measures axis then sizes the
    ''' target, copies the matching cells and their headers, and finally sets row heights, merging
    ''' and column widths. A cell is kept only when its user data is a QueryTableCell whose measure
    ''' matches MyMeasure by name and is numeric. The trailing total rows and columns of the source
    ''' (SumRowCount, SumColumnCount) are never scanned. Only the Columns and Rows axis positions
    ''' are handled; any other position leaves the target cleared, with only its styles added.
    ''' </summary>
    Private Sub PrepareDistibutionGridFull(ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure,
                ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Any exception raised while clearing the target is discarded, so style setup and filling
        ' still run on whatever the grid holds.
        Try

            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(MyTargetGrid)
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGridStyles(MyTargetGrid)
            ' All highlight style elements are cleared, so selected cells are drawn without
            ' highlight colours.
            MyTargetGrid.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            MyTargetGrid.Styles.EmptyArea.BackColor = System.Drawing.SystemColors.ControlLight
        Catch ex As Exception


        End Try

        Dim TableRowHeaderCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim TableColumnHeaderCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        
        Dim mCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

        Dim i As Integer


        ' Each style is taken from the source grid by name when it exists there; otherwise a
        ' default is created on the target.
        If Not MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing Then
            TableRowHeaderCellStyle = MySourceGrid.Styles("TableRowHeaderStyle")
        End If

        ' The default row header style uses the source font at regular weight on ControlLight,
        ' centred. It styles the fixed header rows and the top-left corner block.
        If TableRowHeaderCellStyle Is Nothing Then
            TableRowHeaderCellStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            TableRowHeaderCellStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            TableRowHeaderCellStyle.BackColor = System.Drawing.SystemColors.ControlLight
            TableRowHeaderCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
            TableRowHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        Else
            ' The target gets its own style of the same name, built from the source style, instead
            ' of being assigned the source's style object.
            TableRowHeaderCellStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", TableRowHeaderCellStyle)
        End If

        If Not MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing Then
            TableColumnHeaderCellStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
        End If

        ' The default column header style is left aligned, unlike the centred row header, and it
        ' styles the fixed label columns.
        If TableColumnHeaderCellStyle Is Nothing Then
            TableColumnHeaderCellStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            TableColumnHeaderCellStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            TableColumnHeaderCellStyle.BackColor = System.Drawing.SystemColors.ControlLight
            TableColumnHeaderCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
            TableColumnHeaderCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        Else
            TableColumnHeaderCellStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", TableColumnHeaderCellStyle)
        End If


        If Not MySourceGrid.Styles("DataStyle") Is Nothing Then
            mCellStyle = MySourceGrid.Styles("DataStyle")
        End If

        ' A measure-specific style wins over the generic DataStyle because it is checked second
        ' and overwrites mCellStyle. For example, caption Sales looks up "Sales_MeasureStyle".
        ' Whichever style is found is added to the target under the name DataStyle.
        If Not MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
            mCellStyle = MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle")
        End If

        ' The default data style is right aligned on white with a Control-coloured border.
        If mCellStyle Is Nothing Then
            mCellStyle = MyTargetGrid.Styles.Add("DataStyle")
            mCellStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            mCellStyle.BackColor = Color.White
            mCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
            mCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            mCellStyle.Border.Color = System.Drawing.SystemColors.Control
        Else
            mCellStyle = MyTargetGrid.Styles.Add("DataStyle", mCellStyle)
        End If

        ' These two locals are used only as DataArray indexes when counting matching cells; the
        ' rest of the method reads QueryTableResult directly.
        Dim mFixedColumnCount As Integer = QueryTableResult.FixedColumnCount
        Dim mFixedRowCount As Integer = QueryTableResult.FixedRowCount

        Dim mQueryTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell


        ' With measures on the columns axis, the filter narrows the columns and keeps every row.
        ' With measures on the rows axis, it narrows the rows and keeps every column.
        Select Case QueryTableResult.MeasuresAxisPosition
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAxisPosition.Columns
                With MyTargetGrid
                    ' Redraw stays off until the end of the block, so the resize and the many
                    ' per-cell writes repaint only once.
                    .Redraw = False
                    Dim RowCount As Integer = 0
                    Dim ColumnCount As Integer = 0

                    Dim j As Integer

                    ' Matching cells along DataArray row index FixedRowCount are counted with a
                    ' case-sensitive Equals to size the data columns. For example, if that row
                    ' carries measures A, B, A, B and MyMeasure is A, ColumnCount is 2. With 1
                    ' fixed column, 2 fixed rows and 5 DataArray rows, the target then gets 3
                    ' columns and 7 rows.
                    For j = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                        mQueryTableCell = CType(QueryTableResult.DataArray.GetValue(mFixedRowCount, j), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                        If mQueryTableCell.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            ColumnCount = ColumnCount + 1
                        End If
                    Next

                    ' Every DataArray row is kept in this layout, so RowCount is the full length
                    ' of the first dimension.
                    RowCount = QueryTableResult.DataArray.GetUpperBound(0) - QueryTableResult.DataArray.GetLowerBound(0) + 1

                    .Cols.Count = QueryTableResult.FixedColumnCount + ColumnCount
                    .Rows.Count = QueryTableResult.FixedRowCount + RowCount

                    ' These four fields publish the target layout to the rest of the form; the
                    ' Rows branch sets them the same way.
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = ColumnCount
                    mvarRowCount = RowCount

                    '!!! To prevent Fixed columns to be overrow
                    .Cols.Fixed = 1
                    ' Only column 0 is frozen, and it is hidden; any further label columns scroll,
                    ' but they still get the column header style below.
                    .Cols(0).Visible = False
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(i).Style = TableColumnHeaderCellStyle
                        Next
                    End If

                    '!!! Stupid FlexGrid Merge Columns Problem
                    For i = 0 To .Rows.Fixed - 1
                        .Rows(i).Style = TableRowHeaderCellStyle
                    Next

                    ' Data columns get the column style only when there are at least two of them.
                    ' With 4 columns and 2 fixed, 4-2-1 = 1, so columns 2 and 3 are styled. With 3
                    ' columns and 2 fixed the test gives 0, and only the per-cell style set below
                    ' applies.
                    If (.Cols.Count - QueryTableResult.FixedColumnCount - 1) > 0 Then
                        For i = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(i).Style = mCellStyle
                        Next
                    End If


                    Dim mCol As Integer
                    Dim mRow As Integer

                    mRow = QueryTableResult.FixedRowCount
                    mCol = QueryTableResult.FixedColumnCount

                    ' Only source data rows are scanned, stopping before the trailing SumRowCount
                    ' total rows. mRow advances once per source row, so each target data row lines
                    ' up with its source row even when that row has no matching cell.
                    For y As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - 1 - QueryTableResult.SumRowCount
                        mCol = QueryTableResult.FixedColumnCount

                        ' mCol restarts at the first data column for each row and advances only on
                        ' a match, which packs this measure's cells into consecutive target
                        ' columns.
                        For x As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - 1 - QueryTableResult.SumColumnCount
                            mQueryTableCell = Nothing
                            Dim mMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                            ' GetType Is tests the exact type, so user data of a type derived from
                            ' QueryTableCell is skipped.
                            If Not MySourceGrid.GetUserData(y, x) Is Nothing AndAlso MySourceGrid.GetUserData(y, x).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                mQueryTableCell = DirectCast(MySourceGrid.GetUserData(y, x), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                            End If

                            If Not mQueryTableCell Is Nothing Then
                                mMeasure = QueryTableResult.QueryMeasures(mQueryTableCell.CellMeasure)
                            End If

                            ' Non-numeric measures are excluded even when the name matches, so a
                            ' text measure yields no data cells.
                            If Not mMeasure Is Nothing AndAlso mMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso mMeasure.IsNumeric Then
                                ' Header cells for a target column are copied only while its top
                                ' cell is empty. They therefore come from the first source column
                                ' that fills that target column, and later rows reuse them.
                                If MyTargetGrid(0, mCol) Is Nothing Then
                                    For i = 0 To QueryTableResult.FixedRowCount - 1
                                        .Item(i, mCol) = MySourceGrid.Item(i, x)
                                        .SetCellStyle(i, mCol, MySourceGrid.GetCellStyle(i, x))
                                        .SetUserData(i, mCol, MySourceGrid.GetUserData(i, x))
                                    Next
                                End If

                                ' ValueOriginal is written rather than the source's displayed
                                ' text, and the QueryTableCell travels along as user data.
                                .Item(mRow, mCol) = mQueryTableCell.ValueOriginal
                                .SetUserData(mRow, mCol, MySourceGrid.GetUserData(y, x))
                                .SetCellStyle(mRow, mCol, mCellStyle)
                                mCol = mCol + 1
                            End If
                        Next

                        mRow = mRow + 1
                    Next

                    ' The label columns are copied cell by cell, with style and user data, over
                    ' FixedRowCount plus QueryTableResult.RowCount rows; this uses the result's
                    ' RowCount, not the local count.
                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i = 0 To QueryTableResult.FixedColumnCount - 1
                            For y As Integer = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                .Item(y, i) = MySourceGrid.Item(y, i)
                                .SetCellStyle(y, i, MySourceGrid.GetCellStyle(y, i))
                                .SetUserData(y, i, MySourceGrid.GetUserData(y, i))
                            Next
                        Next
                    End If


                    ' Sorting is turned off, so rows stay in the order they were copied.
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                    ' The top-left corner block, spanning the header rows by the frozen columns,
                    ' takes the row header style. With Cols.Fixed set to 1, this block covers only
                    ' hidden column 0.
                    If (.Rows.Fixed > 0 AndAlso .Cols.Fixed > 0) Then
                        Dim rng As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)

                        'si rng di ja te les propietats correctes vol dir que ja ho has fet abans
                        If Not rng.StyleNew.Equals(TableRowHeaderCellStyle) Then
                            rng.Style = TableRowHeaderCellStyle
                        End If

                    End If

                    ' A row height grows only when the style font is at least as tall as the grid
                    ' font, and it becomes that font height plus 2. For example, a 15-pixel header
                    ' font gives 17-pixel header rows.
                    If .Font.Height <= TableRowHeaderCellStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                        For i = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(i).Height = TableRowHeaderCellStyle.Font.Height + 2
                        Next
                    End If

                    ' Data rows first take the column header height. The data style test below
                    ' then overrides it when that test also passes, so the last passing test wins.
                    If .Font.Height <= TableColumnHeaderCellStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For i = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i).Height = TableColumnHeaderCellStyle.Font.Height + 2
                        Next
                    End If

                    ' The data style height applies only if its font is also no smaller than the
                    ' row header font, and QueryTableResult reports both data columns and data
                    ' rows.
                    If .Font.Height <= mCellStyle.Font.Height AndAlso mCellStyle.Font.Height >= TableRowHeaderCellStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For i = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i).Height = mCellStyle.Font.Height + 2
                        Next
                    End If

                    ' Free merging, enabled on the label columns and header rows, lets equal
                    ' adjacent captions combine into single cells.
                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free

                    'PROBLEMA NO SE FER AUTOFIT pq salta el merging

                    For i = 0 To QueryTableResult.FixedColumnCount - 1
                        .Cols(i).AllowMerging = True
                    Next

                    For i = 0 To .Rows.Fixed - 1
                        .Rows(i).AllowMerging = True
                    Next

                    ' Columns are sized after merging is set, and the loop includes hidden column
                    ' 0.
                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next


                    .Redraw = True
                End With
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAxisPosition.Rows
                With MyTargetGrid
                    .Redraw = False
                    Dim RowCount As Integer = 0
                    Dim ColumnCount As Integer = 0

                    Dim j As Integer


                    ' Matching cells down the DataArray column at index FixedColumnCount are
                    ' counted to size the data rows. For example, measures A, B, A, B, A down that
                    ' column with MyMeasure A give RowCount 3.
                    For j = QueryTableResult.DataArray.GetLowerBound(0) To QueryTableResult.DataArray.GetUpperBound(0)
                        mQueryTableCell = CType(QueryTableResult.DataArray.GetValue(j, mFixedColumnCount), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                        If mQueryTableCell.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            RowCount = RowCount + 1
                        End If
                    Next

                    ' Every DataArray column is kept in this layout, so ColumnCount is the full
                    ' length of the second dimension.
                    ColumnCount = QueryTableResult.DataArray.GetUpperBound(1) - QueryTableResult.DataArray.GetLowerBound(1) + 1


                    .Cols.Count = QueryTableResult.FixedColumnCount + ColumnCount
                    .Rows.Count = QueryTableResult.FixedRowCount + RowCount


                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = ColumnCount
                    mvarRowCount = RowCount

                    '!!! To prevent Fixed columns to be overrow
                    .Cols.Fixed = 1
                    .Cols(0).Visible = False
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(i).Style = TableColumnHeaderCellStyle
                        Next
                    End If

                    '!!! Stupid FlexGrid Merge Columns Problem
                    For i = 0 To .Rows.Fixed - 1
                        .Rows(i).Style = TableRowHeaderCellStyle
                    Next

                    If (.Cols.Count - QueryTableResult.FixedColumnCount - 1) > 0 Then
                        For i = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(i).Style = mCellStyle
                        Next
                    End If

                    Dim mRow As Integer
                    Dim mCol As Integer

                    mRow = QueryTableResult.FixedRowCount
                    mCol = QueryTableResult.FixedColumnCount
                    ' This flag records whether the current source row produced any matching cell,
                    ' so the target only gains a row when one did.
                    Dim mMeasureRowAdded As Boolean

                    For y As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - 1 - QueryTableResult.SumRowCount
                        mCol = QueryTableResult.FixedColumnCount
                        mMeasureRowAdded = False

                        For x As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - 1 - QueryTableResult.SumColumnCount
                            mQueryTableCell = Nothing
                            Dim mMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                            If Not MySourceGrid.GetUserData(y, x) Is Nothing AndAlso MySourceGrid.GetUserData(y, x).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                mQueryTableCell = DirectCast(MySourceGrid.GetUserData(y, x), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                            End If

                            If Not mQueryTableCell Is Nothing Then
                                mMeasure = QueryTableResult.QueryMeasures(mQueryTableCell.CellMeasure)
                            End If

                            If Not mMeasure Is Nothing AndAlso mMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso mMeasure.IsNumeric Then
                                ' Row labels for a target row are copied from the source row's
                                ' fixed columns once, while cell 0 of that target row is still
                                ' empty.
                                If MyTargetGrid(mRow, 0) Is Nothing Then
                                    For i = 0 To QueryTableResult.FixedColumnCount - 1
                                        .Item(mRow, i) = MySourceGrid.Item(y, i)
                                        .SetCellStyle(mRow, i, MySourceGrid.GetCellStyle(y, i))
                                        .SetUserData(mRow, i, MySourceGrid.GetUserData(y, i))
                                    Next
                                End If
                                
                                .Item(mRow, mCol) = mQueryTableCell.ValueOriginal
                                .SetUserData(mRow, mCol, MySourceGrid.GetUserData(y, x))
                                .SetCellStyle(mRow, mCol, mCellStyle)

                                If Not mMeasureRowAdded Then
                                    mMeasureRowAdded = True
                                End If
                                
                                mCol = mCol + 1
                            End If
                        Next

                        ' Unlike the Columns branch, mRow advances only after a row with a match.
                        ' For example, if three source rows carry measures A, B, A, the first and
                        ' third land in consecutive target rows for measure A.
                        If mMeasureRowAdded Then
                            mRow = mRow + 1
                        End If
                        
                    Next

                    ' Header rows are copied across the fixed columns plus
                    ' QueryTableResult.ColumnCount columns, reusing j as the column index.
                    If QueryTableResult.FixedRowCount > 0 Then
                        For i = 0 To QueryTableResult.FixedRowCount - 1
                            For j = 0 To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                .Item(i, j) = MySourceGrid.Item(i, j)
                                .SetCellStyle(i, j, MySourceGrid.GetCellStyle(i, j))
                                .SetUserData(i, j, MySourceGrid.GetUserData(i, j))
                            Next
                        Next
                    End If


                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                    If (.Rows.Fixed > 0 AndAlso .Cols.Fixed > 0) Then
                        Dim rng As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)

                        'si rng di ja te les propietats correctes vol dir que ja ho has fet abans
                        If Not rng.StyleNew.Equals(TableRowHeaderCellStyle) Then
                            rng.Style = TableRowHeaderCellStyle
                        End If

                    End If

                    ' The same height rules as the Columns branch apply, each growing rows to font
                    ' height plus 2, with the data style test applied last.
                    If .Font.Height <= TableRowHeaderCellStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                        For i = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(i).Height = TableRowHeaderCellStyle.Font.Height + 2
                        Next
                    End If

                    If .Font.Height <= TableColumnHeaderCellStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For i = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i).Height = TableColumnHeaderCellStyle.Font.Height + 2
                        Next
                    End If

                    If .Font.Height <= mCellStyle.Font.Height AndAlso mCellStyle.Font.Height >= TableRowHeaderCellStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For i = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(i).Height = mCellStyle.Font.Height + 2
                        Next
                    End If

                    .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free

                    'PROBLEMA NO SE FER AUTOFIT pq salta el merging

                    For i = 0 To QueryTableResult.FixedColumnCount - 1
                        .Cols(i).AllowMerging = True
                    Next

                    For i = 0 To .Rows.Fixed - 1
                        .Rows(i).AllowMerging = True
                    Next

                    ' Column widths are fitted only after all values, styles and merging are set,
                    ' so each width reflects the final content.
                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next

                    .Redraw = True

                End With
        End Select
    End Sub

    
#End Region

End Class
End Namespace
