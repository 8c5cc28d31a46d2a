' Builds a compact grid that holds only one measure's numeric cells, copied out of a query result
' grid along with the headers that label them. The single routine first clears the target. It then
' looks up three cell styles by name in the source grid, falls back to built-in defaults, and
' registers them in the target. Layout facts come from QueryTableResult: fixed and sum row and
' column counts, and which axis carries the measures. These choose a copying pass for measures on
' columns or measures on rows. Each pass sizes the target, records the counts in the form's mvar
' fields, copies values, user data and headers, then sets row heights, merging and column widths
' while redraw is off.
#Region " Imports "


Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid.VisualStyles
Imports C1.Win.C1FlexGrid

#End Region

#Region " FormDistributionAnalysisView - Class "

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis

    Partial Public Class FormDistributionAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Internal methods"

        ''' <summary>
        ''' Fills MyTargetGrid from MySourceGrid for the measure whose MeasureName equals
        ''' MyMeasure.MeasureName. Each cell's measure is found through
        ''' QueryTableResult.GetFastQueryMeasure, so QueryTableResult must describe the same layout
        ''' as MySourceGrid. The trailing sum rows and columns given by SumRowCount and
        ''' SumColumnCount are left out. If MeasuresAxisPosition is neither 0 nor 1, only the
        ''' clearing and style setup run and the target stays empty.
        ''' </summary>
        Private Sub PrepareDistibutionGridFast(ByRef MyMeasure As QueryMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                                ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)

            ' Each style is first looked up in the source grid by name. Nothing means the source
            ' has no such style, and a default is built below.
            Dim TableRowHeaderStyle As CellStyle = Nothing
            Dim TableColumnHeaderStyle As CellStyle = Nothing
            Dim DataStyle As CellStyle = Nothing

            ' Any exception raised while clearing the target is caught and ignored, so style setup
            ' and copying still run on whatever the grid already holds.
            Try
                GridHelperClass.ClearGrid(MyTargetGrid)
                GridHelperClass.ClearGridStyles(MyTargetGrid)
                MyTargetGrid.Styles.Highlight.Clear(&HFFFFFF)
                MyTargetGrid.Styles.EmptyArea.BackColor = Color.LightSteelBlue
            Catch ex As Exception

            Finally
            End Try

            If (((MySourceGrid.Styles.Item("TableRowHeaderStyle")) IsNot Nothing)) Then
                TableRowHeaderStyle = MySourceGrid.Styles.Item("TableRowHeaderStyle")
            End If

            ' With no source style, a fresh one is added to the target using the source grid's
            ' font in regular weight. The row and column header defaults differ only in text
            ' alignment.
            If (TableRowHeaderStyle Is Nothing) Then
                TableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
                TableRowHeaderStyle.Font = New Drawing.Font(MySourceGrid.Font, FontStyle.Regular)
                TableRowHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
                TableRowHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
                TableRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Else
                ' Styles.Add with a base style creates a style of this name in the target's own
                ' collection, built on the source style. From here on, TableRowHeaderStyle refers
                ' to the target's style.
                TableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", TableRowHeaderStyle)
            End If

            If (((MySourceGrid.Styles.Item("TableColumnHeaderStyle")) IsNot Nothing)) Then
                TableColumnHeaderStyle = MySourceGrid.Styles.Item("TableColumnHeaderStyle")
            End If

            If (TableColumnHeaderStyle Is Nothing) Then
                TableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
                TableColumnHeaderStyle.Font = New Drawing.Font(MySourceGrid.Font, FontStyle.Regular)
                TableColumnHeaderStyle.BackColor = System.Drawing.SystemColors.ControlLight
                TableColumnHeaderStyle.ForeColor = System.Drawing.SystemColors.ControlText
                TableColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            Else
                TableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", TableColumnHeaderStyle)
            End If

            If (((MySourceGrid.Styles.Item("DataStyle")) IsNot Nothing)) Then
                DataStyle = MySourceGrid.Styles.Item("DataStyle")
            End If

            ' A style named after the measure caption takes precedence over the general DataStyle.
            ' For a caption Sales, the name looked up is Sales_MeasureStyle.
            If (((MySourceGrid.Styles.Item(MyMeasure.MeasureCaption & "_MeasureStyle")) IsNot Nothing)) Then
                DataStyle = MySourceGrid.Styles.Item(MyMeasure.MeasureCaption & "_MeasureStyle")
            End If

            ' The default data style is right aligned on white. Whichever style is chosen is added
            ' to the target under the single name DataStyle.
            If (DataStyle Is Nothing) Then
                DataStyle = MyTargetGrid.Styles.Add("DataStyle")
                DataStyle.Font = New Drawing.Font(MySourceGrid.Font, FontStyle.Regular)
                DataStyle.BackColor = Color.White
                DataStyle.ForeColor = System.Drawing.SystemColors.ControlText
                DataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                DataStyle.Border.Color = System.Drawing.SystemColors.Control
            Else
                DataStyle = MyTargetGrid.Styles.Add("DataStyle", DataStyle)
            End If

            ' Position 0 means the measures run across the columns and 1 means they run down the
            ' rows. The two branches mirror each other with rows and columns swapped.
            Select Case QueryTableResult.MeasuresAxisPosition

                Case 0

                    ' HeaderRow is the first non-fixed row, not a header row. The measure of each
                    ' column is read from that row's cell user data. HeaderCol is not used in this
                    ' branch.
                    Dim HeaderRow As Integer = QueryTableResult.FixedRowCount
                    Dim HeaderCol As Integer = QueryTableResult.FixedColumnCount

                    ' Redraw stays off until the end of the branch, so the many cell writes below
                    ' are not painted one by one.
                    MyTargetGrid.Redraw = False

                    Dim RowCount As Integer = 0
                    Dim ColumnCount As Integer = 0

                    Dim TempMeasure As QueryMeasure
                    Dim CellMM As Cell

                    Dim MyCol As Integer
                    Dim MyRow As Integer

                    'Count the columns that hold the measure
                    For Cy As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                        TempMeasure = Nothing

                        ' Only Cell user data is accepted. The type check keeps
                        ' GetFastQueryMeasure from being called on header text or empty cells.
                        If (((MySourceGrid.GetUserData(HeaderRow, Cy)) IsNot Nothing) AndAlso (MySourceGrid.GetUserData(HeaderRow, Cy).GetType Is GetType(Cell))) Then
                            TempMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, HeaderRow, Cy)
                        End If

                        ' Columns are counted by measure name alone. The copy loop below also
                        ' requires IsNumeric before placing a value.
                        If ((Not (TempMeasure Is Nothing)) AndAlso (TempMeasure.MeasureName.Equals(MyMeasure.MeasureName))) Then
                            ColumnCount = ColumnCount + 1
                        End If

                    Next

                    ' Every data row is kept in this branch. For example, 12 source rows with 2
                    ' fixed rows and 1 sum row give RowCount 9.
                    RowCount = MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - MySourceGrid.Rows.Fixed

                    ' The target keeps the source's fixed row and column counts, so header
                    ' coordinates can be copied one to one.
                    MyTargetGrid.Cols.Count = QueryTableResult.FixedColumnCount + ColumnCount
                    MyTargetGrid.Rows.Count = QueryTableResult.FixedRowCount + RowCount

                    MyTargetGrid.Cols.Fixed = QueryTableResult.FixedColumnCount
                    MyTargetGrid.Rows.Fixed = QueryTableResult.FixedRowCount

                    ' The form-level mvar fields record the fixed counts and the data counts just
                    ' computed for the prepared grid.
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount

                    mvarColumnCount = ColumnCount
                    mvarRowCount = RowCount

                    MyRow = QueryTableResult.FixedRowCount
                    MyCol = QueryTableResult.FixedColumnCount

                    'Place all measure values and style info
                    For rowIndex As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1

                        ' MyCol restarts at the first data column for each source row. MyRow
                        ' advances once per source row, so target rows line up with source data
                        ' rows one for one.
                        MyCol = QueryTableResult.FixedColumnCount

                        For colIndex As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                            CellMM = Nothing
                            TempMeasure = Nothing

                            If (((MySourceGrid.GetUserData(rowIndex, colIndex)) IsNot Nothing) AndAlso (MySourceGrid.GetUserData(rowIndex, colIndex).GetType Is GetType(Cell))) Then
                                CellMM = CType(MySourceGrid.GetUserData(rowIndex, colIndex), Cell)
                            End If

                            If (Not (CellMM Is Nothing)) Then
                                TempMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, rowIndex, colIndex)
                            End If

                            ' Matching cells are packed to the left. For example, with
                            ' FixedColumnCount 3, if source columns 3 and 5 hold the measure and
                            ' column 4 holds another, the values land in target columns 3 and 4.
                            If ((Not (TempMeasure Is Nothing)) AndAlso _
                                (TempMeasure.MeasureName.Equals(MyMeasure.MeasureName)) AndAlso (TempMeasure.IsNumeric)) Then

                                ' A target column whose row 0 is still empty has no headers yet.
                                ' The fixed rows of the supplying source column are copied into it
                                ' once, when its first value lands.
                                If (MyTargetGrid.Item(0, MyCol) Is Nothing) Then
                                    'Place all header items
                                    For header As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                        MyTargetGrid.Item(header, MyCol) = MySourceGrid.Item(header, colIndex)
                                        MyTargetGrid.SetCellStyle(header, MyCol, MySourceGrid.GetCellStyle(header, colIndex))
                                        MyTargetGrid.SetUserData(header, MyCol, MySourceGrid.GetUserData(header, colIndex))
                                    Next
                                End If

                                ' The target cell shows Cell.Value and keeps the whole Cell object
                                ' as user data, the same way the source grid holds it.
                                MyTargetGrid.Item(MyRow, MyCol) = CellMM.Value
                                MyTargetGrid.SetUserData(MyRow, MyCol, MySourceGrid.GetUserData(rowIndex, colIndex))
                                MyTargetGrid.SetCellStyle(MyRow, MyCol, DataStyle)

                                ' MyCol moves on only after a placed value, which is what closes
                                ' the gaps left by skipped columns.
                                MyCol = MyCol + 1

                            End If

                        Next

                        MyRow = MyRow + 1

                    Next

                    'Fill fixed columns
                    If (QueryTableResult.FixedColumnCount > 0) Then

                        ' The row header columns are copied unchanged. The row range uses
                        ' QueryTableResult.RowCount, not the local RowCount.
                        For FixColIndex As Integer = 0 To QueryTableResult.FixedColumnCount - 1

                            For RowFixes As Integer = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                MyTargetGrid.Item(RowFixes, FixColIndex) = MySourceGrid.Item(RowFixes, FixColIndex)
                                MyTargetGrid.SetCellStyle(RowFixes, FixColIndex, MySourceGrid.GetCellStyle(RowFixes, FixColIndex))
                                MyTargetGrid.SetUserData(RowFixes, FixColIndex, MySourceGrid.GetUserData(RowFixes, FixColIndex))
                            Next

                        Next

                    End If

                    'Setting grid properties based on data
                    MyTargetGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                    ' The top-left block where fixed rows and fixed columns meet gets the row
                    ' header style. It is assigned only when the range's current style differs.
                    If (MyTargetGrid.Rows.Fixed > 0 AndAlso MyTargetGrid.Cols.Fixed > 0) Then
                        Dim Rng As C1.Win.C1FlexGrid.CellRange = MyTargetGrid.GetCellRange(0, 0, MyTargetGrid.Rows.Fixed - 1, MyTargetGrid.Cols.Fixed - 1)

                        If (Not Rng.StyleNew.Equals(TableRowHeaderStyle)) Then
                            Rng.Style = TableRowHeaderStyle
                        End If
                    End If

                    ' Header rows get the header font height plus 2, but only when the grid's own
                    ' font is not taller. A larger grid font keeps the default heights.
                    If (MyTargetGrid.Font.Height <= TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0) Then
                        For hRowIndex As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            MyTargetGrid.Rows.Item(hRowIndex).Height = TableRowHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' Data rows can be set twice, first from the column header font and then from
                    ' the data font below. Where both conditions hold, the data font height wins
                    ' because it is applied last.
                    If (MyTargetGrid.Font.Height <= TableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0) Then
                        For hrowIndex As Integer = QueryTableResult.FixedRowCount To MyTargetGrid.Rows.Count - 1
                            MyTargetGrid.Rows.Item(hrowIndex).Height = TableColumnHeaderStyle.Font.Height + 2
                        Next
                    End If

                    ' The data font sets row heights only if it is at least as tall as the row
                    ' header font, and only when QueryTableResult reports both data rows and data
                    ' columns.
                    If (MyTargetGrid.Font.Height <= DataStyle.Font.Height AndAlso DataStyle.Font.Height >= TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0) Then
                        For hrowIndex As Integer = QueryTableResult.FixedRowCount To MyTargetGrid.Rows.Count - 1
                            MyTargetGrid.Rows.Item(hrowIndex).Height = DataStyle.Font.Height + 2
                        Next
                    End If

                    ' Only fixed cells merge. Adjacent headers with equal text combine, while
                    ' equal data values stay separate.
                    MyTargetGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                    For Cdx As Integer = 0 To MyTargetGrid.Cols.Fixed - 1
                        MyTargetGrid.Cols(Cdx).AllowMerging = True
                    Next

                    For Cdx As Integer = 0 To MyTargetGrid.Rows.Fixed - 1
                        MyTargetGrid.Rows(Cdx).AllowMerging = True
                    Next

                    ' Every column, fixed ones included, is sized to its contents after all values
                    ' and headers are in place.
                    For cdx As Integer = 0 To MyTargetGrid.Cols.Count - 1
                        MyTargetGrid.AutoSizeCol(cdx)
                    Next

                    ' Painting resumes only once the layout is final.
                    MyTargetGrid.Redraw = True

                ' In this branch all data columns are kept, and only rows carrying the measure are
                ' copied.
                Case 1

                    ' HeaderCol is the first non-fixed column; its cell user data identifies the
                    ' measure of each row. HeaderRow is not used in this branch.
                    Dim HeaderRow As Integer = QueryTableResult.FixedRowCount
                    Dim HeaderCol As Integer = QueryTableResult.FixedColumnCount

                    ' This flag is set once a value from the current source row has been placed,
                    ' so rows without the measure do not use up a target row.
                    Dim FillHorzHeaders As Boolean = False

                    MyTargetGrid.Redraw = False

                    Dim RowCount As Integer = 0
                    Dim ColumnCount As Integer = 0

                    Dim TempMeasure As QueryMeasure
                    Dim CellMM As Cell

                    Dim MyCol As Integer
                    Dim MyRow As Integer

                    'Count the rows that hold the measure
                    For Rx As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1

                        TempMeasure = Nothing

                        If (((MySourceGrid.GetUserData(Rx, HeaderCol)) IsNot Nothing) AndAlso (MySourceGrid.GetUserData(Rx, HeaderCol).GetType Is GetType(Cell))) Then
                            TempMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, Rx, HeaderCol)
                        End If

                        If ((Not (TempMeasure Is Nothing)) AndAlso (TempMeasure.MeasureName.Equals(MyMeasure.MeasureName))) Then
                            RowCount = RowCount + 1
                        End If

                    Next

                    ' All data columns are kept. For example, 10 source columns with 2 fixed
                    ' columns and 1 sum column give ColumnCount 7.
                    ColumnCount = MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - QueryTableResult.FixedColumnCount

                    MyTargetGrid.Cols.Count = QueryTableResult.FixedColumnCount + ColumnCount
                    MyTargetGrid.Rows.Count = QueryTableResult.FixedRowCount + RowCount

                    MyTargetGrid.Cols.Fixed = QueryTableResult.FixedColumnCount
                    MyTargetGrid.Rows.Fixed = QueryTableResult.FixedRowCount

                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount

                    mvarColumnCount = ColumnCount
                    mvarRowCount = RowCount

                    MyRow = QueryTableResult.FixedRowCount
                    MyCol = QueryTableResult.FixedColumnCount

                    ' Unlike the column branch, MyRow here is a write position that grows only
                    ' with rows that contributed values.
                    For rIndex As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1

                        'Place all measure values and style info
                        MyCol = QueryTableResult.FixedColumnCount
                        ' The flag is reset per source row, so a row counts only for what it
                        ' placed itself.
                        FillHorzHeaders = False

                        For cIndex As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                            CellMM = Nothing
                            TempMeasure = Nothing

                            If (Not ((MySourceGrid.GetUserData(rIndex, cIndex) Is Nothing)) AndAlso (MySourceGrid.GetUserData(rIndex, cIndex).GetType Is GetType(Cell))) Then
                                CellMM = CType(MySourceGrid.GetUserData(rIndex, cIndex), Cell)
                            End If

                            If (Not (CellMM Is Nothing)) Then
                                TempMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, rIndex, cIndex)
                            End If

                            ' Cells are accepted only when they carry a Cell, resolve to the
                            ' requested measure by name, and report a numeric measure.
                            If ((Not (TempMeasure Is Nothing)) AndAlso (TempMeasure.MeasureName.Equals(MyMeasure.MeasureName)) AndAlso (TempMeasure.IsNumeric)) Then

                                ' Row headers are written when the first value lands in a target
                                ' row, copied from the source row that supplied it.
                                If (MyTargetGrid.Item(MyRow, 0) Is Nothing) Then
                                    'Place all header items
                                    For header As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                        MyTargetGrid.Item(MyRow, header) = MySourceGrid.Item(rIndex, header)
                                        MyTargetGrid.SetCellStyle(MyRow, header, MySourceGrid.GetCellStyle(rIndex, header))
                                        MyTargetGrid.SetUserData(MyRow, header, MySourceGrid.GetUserData(rIndex, header))
                                    Next
                                End If

                                ' The displayed value and the Cell user data go to the next free
                                ' column of the current target row, styled with the resolved
                                ' DataStyle.
                                MyTargetGrid.Item(MyRow, MyCol) = CellMM.Value
                                MyTargetGrid.SetUserData(MyRow, MyCol, MySourceGrid.GetUserData(rIndex, cIndex))
                                MyTargetGrid.SetCellStyle(MyRow, MyCol, DataStyle)

                                If Not (FillHorzHeaders) Then
                                    FillHorzHeaders = True
                                End If

                                MyCol = MyCol + 1

                            End If

                        Next

                        ' MyRow advances only after a row placed something. The target therefore
                        ' holds the matching source rows packed together in their original order.
                        If (FillHorzHeaders) Then
                            MyRow = MyRow + 1
                        End If

                    Next

                    'Fill fixed rows
                    If (QueryTableResult.FixedRowCount > 0) Then

                        ' The column header rows are copied at the same positions as in the
                        ' source.
                        For FixRowIndex As Integer = 0 To QueryTableResult.FixedRowCount - 1

                            ' The column range covers QueryTableResult.ColumnCount columns,
                            ' starting right after the fixed columns.
                            For ColFixes As Integer = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                MyTargetGrid.Item(FixRowIndex, ColFixes) = MySourceGrid.Item(FixRowIndex, ColFixes)
                                MyTargetGrid.SetCellStyle(FixRowIndex, ColFixes, MySourceGrid.GetCellStyle(FixRowIndex, ColFixes))
                                MyTargetGrid.SetUserData(FixRowIndex, ColFixes, MySourceGrid.GetUserData(FixRowIndex, ColFixes))
                            Next

                        Next

                    End If

                    'Setting grid properties based on data
                    MyTargetGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                    ' As in the column branch, the corner block takes the row header style only
                    ' when its current style differs.
                    If (MyTargetGrid.Rows.Fixed > 0 AndAlso MyTargetGrid.Cols.Fixed > 0) Then
                        Dim Rng As C1.Win.C1FlexGrid.CellRange = MyTargetGrid.GetCellRange(0, 0, MyTargetGrid.Rows.Fixed - 1, MyTargetGrid.Cols.Fixed - 1)

                        If (Not Rng.StyleNew.Equals(TableRowHeaderStyle)) Then
                            Rng.Style = TableRowHeaderStyle
                        End If
                    End If

                    ' Header and data rows in this branch are padded by 4 instead of 2, again only
                    ' when the grid font is not taller than the style font.
                    If (MyTargetGrid.Font.Height <= TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0) Then
                        For hRowIndex As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            MyTargetGrid.Rows.Item(hRowIndex).Height = TableRowHeaderStyle.Font.Height + 4
                        Next
                    End If

                    ' The column header font is applied first to all non-fixed rows, so the data
                    ' font step below can replace it.
                    If (MyTargetGrid.Font.Height <= TableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0) Then
                        For hRowIndex As Integer = QueryTableResult.FixedRowCount To MyTargetGrid.Rows.Count - 1
                            MyTargetGrid.Rows.Item(hRowIndex).Height = TableColumnHeaderStyle.Font.Height + 4
                        Next
                    End If

                    ' The data font step runs last, so its heights apply whenever its conditions
                    ' hold.
                    If (MyTargetGrid.Font.Height <= DataStyle.Font.Height AndAlso DataStyle.Font.Height >= TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0) Then
                        For hRowIndex As Integer = QueryTableResult.FixedRowCount To MyTargetGrid.Rows.Count - 1
                            MyTargetGrid.Rows.Item(hRowIndex).Height = DataStyle.Font.Height + 4
                        Next
                    End If

                    ' Merging is limited to fixed cells, with every fixed row and column allowed
                    ' to merge identical neighbouring headers.
                    MyTargetGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                    For Cdx As Integer = 0 To MyTargetGrid.Cols.Fixed - 1
                        MyTargetGrid.Cols(Cdx).AllowMerging = True
                    Next

                    For Cdx As Integer = 0 To MyTargetGrid.Rows.Fixed - 1
                        MyTargetGrid.Rows(Cdx).AllowMerging = True
                    Next

                    ' Columns are sized to content once every value and header has been written.
                    For cdx As Integer = 0 To MyTargetGrid.Cols.Count - 1
                        MyTargetGrid.AutoSizeCol(cdx)
                    Next

                    ' Each row is also sized to its content here, after the explicit heights above
                    ' have been set.
                    For rdx As Integer = 0 To MyTargetGrid.Rows.Count - 1
                        MyTargetGrid.AutoSizeRow(rdx)
                    Next

                    ' Painting resumes only after column and row sizing are complete.
                    MyTargetGrid.Redraw = True

            End Select

        End Sub

#End Region

    End Class

End Namespace

#End Region
