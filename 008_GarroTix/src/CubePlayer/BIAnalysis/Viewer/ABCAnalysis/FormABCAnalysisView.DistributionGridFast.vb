' Builds a compact copy of an OLAP result grid that holds only the numeric cells of one measure,
' for the ABC analysis view. The method first clears the target grid. It then sets up header, data
' and six class styles (A to F), taking them from the source grid or the ABC measure when present
' and using fixed defaults otherwise. Next it branches on where the query puts its measures: one
' branch keeps every data row and packs each row's matching cells into columns, the other keeps
' every data column and drops rows without matching cells. Each copied cell is passed to the ABC
' measure, and header heights, merging and column widths are set before EndUpdate repaints the
' grid.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.DimensionDesigner
Imports GarroTix.UserMessages

Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.WinForms

Imports CubePlayer.Common.Elementary

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class FormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Reads only from MySourceGrid and rebuilds MyTargetGrid from scratch. MyMeasure chooses which
    ''' cells are kept, by MeasureName, and supplies the number format. No argument is reassigned,
    ''' so ByRef has no effect on the caller's variables. Layout counts and the measure axis come
    ''' from QueryTableResult, and ABCAnalysisMeasure may be Nothing.
    ''' </summary>
    Private Sub PrepareDistibutionGridFast(ByRef MyMeasure As QueryMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)

        ' Any exception while clearing the target grid is swallowed, so style setup and copying go
        ' ahead on whatever the grid still holds.
        Try

            GridHelperClass.ClearGrid(MyTargetGrid)
            GridHelperClass.ClearGridStyles(MyTargetGrid)
            MyTargetGrid.Styles.Highlight.Clear(StyleElementFlags.All)
            MyTargetGrid.Styles.EmptyArea.BackColor = Color.LightSteelBlue

        Catch ex As Exception

        End Try

        Dim TableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim TableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim DataStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

        ' Each named style is looked up in the source grid first. A missing name yields Nothing,
        ' which sends control to the default branch that builds the style from the source grid's
        ' font and system colours.
        If Not MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing Then
            TableRowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
        End If
        If TableRowHeaderStyle Is Nothing Then

            TableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            TableRowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            TableRowHeaderStyle.BackColor = SystemColors.ControlLight
            TableRowHeaderStyle.ForeColor = SystemColors.ControlText
            TableRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
        Else
            ' Styles.Add with a base style creates a new target style under the same name, built
            ' on the source one, so later changes to it here leave the source grid's style
            ' untouched.
            TableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", TableRowHeaderStyle)

        End If

        If Not MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing Then
            TableColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
        End If
        If TableColumnHeaderStyle Is Nothing Then

            TableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            TableColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            TableColumnHeaderStyle.BackColor = SystemColors.ControlLight
            TableColumnHeaderStyle.ForeColor = SystemColors.ControlText
            TableColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
        Else
            TableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", TableColumnHeaderStyle)

        End If

        If Not MySourceGrid.Styles("DataStyle") Is Nothing Then
            DataStyle = MySourceGrid.Styles("DataStyle")
        End If

        ' The measure-specific style, named after the caption plus _MeasureStyle, is checked
        ' second, so it wins over the generic DataStyle when both exist. Example: caption Revenue
        ' looks for Revenue_MeasureStyle.
        If Not MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
            DataStyle = MySourceGrid.Styles(MyMeasure.MeasureCaption & "_MeasureStyle")
        End If
        If DataStyle Is Nothing Then

            DataStyle = MyTargetGrid.Styles.Add("DataStyle")
            DataStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
            DataStyle.BackColor = Color.White
            DataStyle.ForeColor = SystemColors.ControlText
            DataStyle.TextAlign = TextAlignEnum.RightCenter
            DataStyle.Border.Color = SystemColors.Control
        Else
            ' Whichever source style was found is registered in the target as DataStyle, so the
            ' target always ends up with a style of that name, whether copied or built from
            ' defaults.
            DataStyle = MyTargetGrid.Styles.Add("DataStyle", DataStyle)

        End If

        Dim AStyle As CellStyle
        Dim BStyle As CellStyle
        Dim CStyle As CellStyle
        Dim DStyle As CellStyle
        Dim EStyle As CellStyle
        Dim FStyle As CellStyle

        ' With an ABC measure, the class styles take their look from its StyleA to StyleF, and
        ' only border colour, alignment and number format are matched to the data cells. Without
        ' one, fixed pastel defaults are used. Either way they are registered in the target grid
        ' as AStyle to FStyle.
        If Not ABCAnalysisMeasure Is Nothing Then
            With MyTargetGrid

                AStyle = .Styles.Add("AStyle", ABCAnalysisMeasure.StyleA)
                AStyle.Border.Color = DataStyle.Border.Color
                AStyle.TextAlign = DataStyle.TextAlign
                AStyle.Format = MyMeasure.FormatString

                BStyle = .Styles.Add("BStyle", ABCAnalysisMeasure.StyleB)
                BStyle.Border.Color = DataStyle.Border.Color
                BStyle.TextAlign = DataStyle.TextAlign
                BStyle.Format = MyMeasure.FormatString

                CStyle = .Styles.Add("CStyle", ABCAnalysisMeasure.StyleC)
                CStyle.Border.Color = DataStyle.Border.Color
                CStyle.TextAlign = DataStyle.TextAlign
                CStyle.Format = MyMeasure.FormatString

                DStyle = .Styles.Add("DStyle", ABCAnalysisMeasure.StyleD)
                DStyle.Border.Color = DataStyle.Border.Color
                DStyle.TextAlign = DataStyle.TextAlign
                DStyle.Format = MyMeasure.FormatString

                EStyle = .Styles.Add("EStyle", ABCAnalysisMeasure.StyleE)
                EStyle.Border.Color = DataStyle.Border.Color
                EStyle.TextAlign = DataStyle.TextAlign
                EStyle.Format = MyMeasure.FormatString

                FStyle = .Styles.Add("FStyle", ABCAnalysisMeasure.StyleF)
                FStyle.Border.Color = DataStyle.Border.Color
                FStyle.TextAlign = DataStyle.TextAlign
                FStyle.Format = MyMeasure.FormatString

            End With
        Else


            With MyTargetGrid

                AStyle = .Styles.Add("AStyle")
                AStyle.Font = New Font(.Font, FontStyle.Regular)
                AStyle.BackColor = Color.LightBlue
                AStyle.ForeColor = SystemColors.ControlText
                AStyle.Border.Color = SystemColors.ControlDark
                AStyle.TextAlign = TextAlignEnum.RightCenter
                AStyle.Format = MyMeasure.FormatString

                BStyle = .Styles.Add("BStyle")
                BStyle.Font = New Font(.Font, FontStyle.Regular)
                BStyle.BackColor = Color.Moccasin
                BStyle.ForeColor = SystemColors.ControlText
                BStyle.Border.Color = SystemColors.ControlDark
                BStyle.TextAlign = TextAlignEnum.RightCenter
                BStyle.Format = MyMeasure.FormatString

                CStyle = .Styles.Add("CStyle")
                CStyle.Font = New Font(.Font, FontStyle.Regular)
                CStyle.BackColor = Color.LightGray
                CStyle.ForeColor = SystemColors.ControlText
                CStyle.Border.Color = SystemColors.ControlDark
                CStyle.TextAlign = TextAlignEnum.RightCenter
                CStyle.Format = MyMeasure.FormatString

                DStyle = .Styles.Add("DStyle")
                DStyle.Font = New Font(.Font, FontStyle.Regular)
                DStyle.BackColor = Color.LightSteelBlue
                DStyle.ForeColor = SystemColors.ControlText
                DStyle.Border.Color = SystemColors.ControlDark
                DStyle.TextAlign = TextAlignEnum.RightCenter
                DStyle.Format = MyMeasure.FormatString

                EStyle = .Styles.Add("EStyle")
                EStyle.Font = New Font(.Font, FontStyle.Regular)
                EStyle.BackColor = Color.LightYellow
                EStyle.ForeColor = SystemColors.ControlText
                EStyle.Border.Color = SystemColors.ControlDark
                EStyle.TextAlign = TextAlignEnum.RightCenter
                EStyle.Format = MyMeasure.FormatString

                FStyle = .Styles.Add("FStyle")
                FStyle.Font = New Font(.Font, FontStyle.Regular)
                FStyle.BackColor = Color.LightPink
                FStyle.ForeColor = SystemColors.ControlText
                FStyle.Border.Color = SystemColors.ControlDark
                FStyle.TextAlign = TextAlignEnum.RightCenter
                FStyle.Format = MyMeasure.FormatString

            End With
        End If

        ' The measure axis decides which dimension is counted from the source and which is taken
        ' whole. The two branches mirror each other and end with the same header, merging and
        ' sizing steps.
        Select Case QueryTableResult.MeasuresAxisPosition
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ColumnAxisPositionEnum.RowAxisPosition

                Dim ColCount As Integer
                Dim RowCount As Integer

                Dim FixedRowCount As Integer = QueryTableResult.FixedRowCount
                Dim FixedColumnCount As Integer = QueryTableResult.FixedColumnCount

                With MyTargetGrid
                    .BeginUpdate()

                    RowCount = 0
                    ColCount = 0
                    ' Counts target data columns by testing only the first data row, index
                    ' FixedRowCount, across all non-fixed, non-sum columns. A column counts when
                    ' that cell's Cell user data maps to a measure with the same MeasureName, and
                    ' IsNumeric is not tested here, unlike in the copy loop.
                    For c As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1
                        Dim MyQueryMeasure As QueryMeasure = Nothing
                        If Not MySourceGrid.GetUserData(FixedRowCount, c) Is Nothing AndAlso MySourceGrid.GetUserData(FixedRowCount, c).GetType() Is GetType(Cell) Then MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, FixedRowCount, c)
                        If Not MyQueryMeasure Is Nothing AndAlso MyQueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) Then
                            ColCount = ColCount + 1
                        End If

                    Next
                    ' Every non-sum data row is kept. Example: 10 source rows with 2 fixed and 1
                    ' sum row give RowCount 10 - 1 - 2 = 7, so the target gets 2 + 7 = 9 rows; if
                    ' 3 scanned columns match, it gets FixedColumnCount + 3 columns.
                    RowCount = MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - MySourceGrid.Rows.Fixed

                    ' The target is sized before any cell is written, because every later write
                    ' indexes into these rows and columns.
                    .Cols.Count = QueryTableResult.FixedColumnCount + ColCount
                    .Rows.Count = QueryTableResult.FixedRowCount + RowCount

                    .Cols.Fixed = QueryTableResult.FixedColumnCount
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    ' The resulting target layout is recorded in form-level fields for use outside
                    ' this method.
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount

                    mvarColumnCount = ColCount
                    mvarRowCount = RowCount

                    ' mcolregion is the target row and advances once per source data row, so rows
                    ' map one to one. mcolcntr is the target column; it restarts at
                    ' FixedColumnCount for each row and advances only when a cell is copied, so a
                    ' row's matching cells are packed to the left.
                    Dim mcolregion As Integer = QueryTableResult.FixedRowCount
                    Dim mcolcntr As Integer = QueryTableResult.FixedColumnCount

                    For r2 As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1

                        mcolcntr = QueryTableResult.FixedColumnCount
                        For c2 As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1
                            Dim C As Cell = Nothing
                            Dim MyQueryMeasure As QueryMeasure = Nothing
                            ' Only user data of type Cell is used; Nothing or any other object
                            ' leaves C empty and the cell is skipped.
                            If Not MySourceGrid.GetUserData(r2, c2) Is Nothing AndAlso MySourceGrid.GetUserData(r2, c2).GetType() Is GetType(Cell) Then C = MySourceGrid.GetUserData(r2, c2)
                            If Not C Is Nothing Then MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, r2, c2)

                            ' A cell is copied only when its measure has the wanted name and is
                            ' numeric; every other cell leaves the target column counter where it
                            ' is.
                            If Not MyQueryMeasure Is Nothing AndAlso MyQueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso MyQueryMeasure.IsNumeric Then

                                ' The target was cleared at the start, so an empty top header cell
                                ' marks a column that has no header yet. Its header rows are then
                                ' copied from the source column that first fills it, with text,
                                ' style and user data kept together.
                                If MyTargetGrid(0, mcolcntr) Is Nothing Then

                                    For cc As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                        .Item(cc, mcolcntr) = MySourceGrid.Item(cc, c2)
                                        .SetCellStyle(cc, mcolcntr, MySourceGrid.GetCellStyle(cc, c2))
                                        .SetUserData(cc, mcolcntr, MySourceGrid.GetUserData(cc, c2))
                                    Next
                                End If
                                ' An exception while writing the value, user data or style is
                                ' swallowed, and the cell is still handed to the ABC measure
                                ' below.
                                Try

                                    .Item(mcolregion, mcolcntr) = C.Value
                                    .SetUserData(mcolregion, mcolcntr, MySourceGrid.GetUserData(r2, c2))
                                    'DataStyle resetten
                                    DataStyle.Format = MyQueryMeasure.FormatString
                                    ' DataStyle is a single style object shared by every data
                                    ' cell, so each Format write above applies to all cells that
                                    ' use it, not only this one.
                                    .SetCellStyle(mcolregion, mcolcntr, DataStyle)

                                Catch ex As Exception

                                End Try

                                ' The placed cell is registered with the ABC measure, together
                                ' with its target position and the source Cell user data that was
                                ' just copied into it.
                                If Not ABCAnalysisMeasure Is Nothing Then ABCAnalysisMeasure.AddRangeCell(MyTargetGrid, mcolregion, mcolcntr, .GetUserData(mcolregion, mcolcntr))

                                mcolcntr = mcolcntr + 1

                            End If

                        Next
                        mcolregion = mcolregion + 1
                    Next

                    'Wenn Zeilenkopfdaten in Spaltenkopfbereichen dargestellt werden, kopieren!
                    If QueryTableResult.FixedColumnCount > 0 Then
                        ' Copies the row header columns for rows 0 to FixedRowCount +
                        ' QueryTableResult.RowCount - 1. That bound comes from the query result
                        ' rather than the local RowCount, and the same row index is used in source
                        ' and target.
                        For c As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                            For r As Integer = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                .Item(r, c) = MySourceGrid.Item(r, c)
                                .SetCellStyle(r, c, MySourceGrid.GetCellStyle(r, c))
                                .SetUserData(r, c, MySourceGrid.GetUserData(r, c))
                            Next
                        Next
                    End If
                    .AllowSorting = AllowSortingEnum.None

                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        ' The top-left block where fixed rows and fixed columns meet gets the row
                        ' header style, and only when it doesn't already have it.
                        Dim MyRange As CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not MyRange.StyleNew.Equals(TableRowHeaderStyle) Then MyRange.Style = TableRowHeaderStyle
                    End If

                    ' Header rows grow only when the header font is taller than the grid font, to
                    ' that font height plus 2 pixels. Example: grid font height 13 and header font
                    ' height 16 give header rows of height 18.
                    If .Font.Height < TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                        For cc As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows.Item(cc).Height = TableRowHeaderStyle.Font.Height + 2
                        Next
                    End If
                    ' Data rows take the column header font height, plus 2, when that font is
                    ' taller than the grid font and the query has row header columns and rows.
                    If .Font.Height < TableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For cc As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows.Item(cc).Height = TableColumnHeaderStyle.Font.Height + 2
                        Next
                    End If
                    ' The data font sets row height only when it is taller than both the grid font
                    ' and the row header font. Because this runs after the previous block, it
                    ' overrides those heights for the same rows.
                    If .Font.Height < DataStyle.Font.Height AndAlso DataStyle.Font.Height > TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For cc As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows.Item(cc).Height = DataStyle.Font.Height + 2
                        Next
                    End If
                    'Sortierung ist momentan ausgeschaltet!

                    .AllowMerging = AllowMergingEnum.FixedOnly

                    ' With AllowMergingEnum.FixedOnly, only fixed cells in rows and columns
                    ' flagged here can merge, so repeated header captions in the fixed area
                    ' collapse into spans.
                    For c As Integer = 0 To .Cols.Fixed - 1
                        .Cols(c).AllowMerging = True
                    Next
                    For r As Integer = 0 To .Rows.Fixed - 1
                        .Rows(r).AllowMerging = True
                    Next
                    ' Every column, fixed ones included, is fitted to its content while updates
                    ' are still suspended, so EndUpdate repaints the grid once.
                    For c As Integer = 0 To .Cols.Count - 1
                        .AutoSizeCol(c)
                    Next
                    .EndUpdate()
                End With

            ' Mirror of the other branch: rows are counted from the first data column and kept
            ' only when they hold a matching cell, while every non-sum data column is kept.
            Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ColumnAxisPositionEnum.ColumnAxisPosition


                Dim ColumnCount As Integer
                Dim RowCount As Integer

                Dim FixedRowCount As Integer = QueryTableResult.FixedRowCount
                Dim FixedColumnCount As Integer = QueryTableResult.FixedColumnCount

                Dim DataTargetFirstRowFound As Boolean = False

                With MyTargetGrid

                    .BeginUpdate()

                    RowCount = 0
                    ColumnCount = 0
                    For r As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        Dim MyQueryMeasure As QueryMeasure = Nothing
                        ' A row counts when its cell at column FixedColumnCount maps to a measure
                        ' with the wanted name; only that one column is checked, and IsNumeric
                        ' isn't tested.
                        If Not MySourceGrid.GetUserData(r, FixedColumnCount) Is Nothing AndAlso MySourceGrid.GetUserData(r, FixedColumnCount).GetType() Is GetType(Cell) Then MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, r, FixedColumnCount)
                        If Not MyQueryMeasure Is Nothing AndAlso MyQueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) Then
                            RowCount = RowCount + 1
                        End If

                    Next
                    ' Example: 8 source columns with 1 fixed and 1 sum column give ColumnCount 8 -
                    ' 1 - 1 = 6, so the target gets 1 + 6 = 7 columns.
                    ColumnCount = MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - QueryTableResult.FixedColumnCount

                    .Cols.Count = QueryTableResult.FixedColumnCount + ColumnCount
                    .Rows.Count = QueryTableResult.FixedRowCount + RowCount

                    .Cols.Fixed = QueryTableResult.FixedColumnCount
                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount

                    mvarColumnCount = ColumnCount
                    mvarRowCount = RowCount

                    ' mrowregion is the target row and advances only after a source row has
                    ' produced a copied cell. mcolregion is the target column; it restarts for
                    ' each row, so a row's matching cells are packed to the left.
                    Dim mrowregion As Integer = QueryTableResult.FixedRowCount
                    Dim mcolregion As Integer = QueryTableResult.FixedColumnCount


                    For r2 As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1

                        mcolregion = QueryTableResult.FixedColumnCount
                        ' Reset for each source row; it records whether this row yielded at least
                        ' one copied cell.
                        DataTargetFirstRowFound = False
                        For c2 As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1
                            Dim C As Cell = Nothing
                            Dim MyQueryMeasure As QueryMeasure = Nothing
                            If Not MySourceGrid.GetUserData(r2, c2) Is Nothing AndAlso MySourceGrid.GetUserData(r2, c2).GetType() Is GetType(Cell) Then C = MySourceGrid.GetUserData(r2, c2)
                            If Not C Is Nothing Then MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, r2, c2)

                            If Not MyQueryMeasure Is Nothing AndAlso MyQueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso MyQueryMeasure.IsNumeric Then

                                ' An empty first cell marks a target row whose row header is still
                                ' unset. The fixed columns of the current source row are then
                                ' copied into it.
                                If MyTargetGrid(mrowregion, 0) Is Nothing Then
                                    For cc As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                        .Item(mrowregion, cc) = MySourceGrid.Item(r2, cc)
                                        .SetCellStyle(mrowregion, cc, MySourceGrid.GetCellStyle(r2, cc))
                                        .SetUserData(mrowregion, cc, MySourceGrid.GetUserData(r2, cc))
                                    Next
                                End If
                                'Datensatz kopieren, Kopfdaten setzen
                                .Item(mrowregion, mcolregion) = C.Value
                                .SetUserData(mrowregion, mcolregion, MySourceGrid.GetUserData(r2, c2))
                                ' DataStyle.Format isn't set in this branch, so these cells use
                                ' whatever format DataStyle already carries from setup.
                                .SetCellStyle(mrowregion, mcolregion, DataStyle)

                                If Not ABCAnalysisMeasure Is Nothing Then ABCAnalysisMeasure.AddRangeCell(MyTargetGrid, mrowregion, mcolregion, .GetUserData(mrowregion, mcolregion))

                                If Not DataTargetFirstRowFound Then DataTargetFirstRowFound = True

                                mcolregion = mcolregion + 1

                            End If

                        Next
                        ' Source rows with no matching numeric cell don't advance the target, so
                        ' the next matching row reuses the same target row and no blank rows
                        ' appear between kept ones.
                        If DataTargetFirstRowFound Then mrowregion = mrowregion + 1
                    Next

                    'Wenn Zeilenkopfdaten in Spaltenkopfbereichen dargestellt werden, kopieren!
                    If QueryTableResult.FixedRowCount > 0 Then
                        ' Column header rows are copied for columns FixedColumnCount to
                        ' FixedColumnCount + QueryTableResult.ColumnCount - 1, using the same
                        ' column index in source and target.
                        For r As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            For c As Integer = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                .Item(r, c) = MySourceGrid.Item(r, c)
                                .SetCellStyle(r, c, MySourceGrid.GetCellStyle(r, c))
                                .SetUserData(r, c, MySourceGrid.GetUserData(r, c))

                            Next
                        Next
                    End If

                    .AllowSorting = AllowSortingEnum.None

                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        Dim MyRange As CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        ' The fixed corner block gets the row header style unless it already has
                        ' it, as in the other branch.
                        If Not MyRange.StyleNew.Equals(TableRowHeaderStyle) Then MyRange.Style = TableRowHeaderStyle
                    End If

                    ' Header rows are raised to the header font height plus 2 only when that font
                    ' is taller than the grid font.
                    If .Font.Height < TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                        For cc As Integer = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows.Item(cc).Height = TableRowHeaderStyle.Font.Height + 2
                        Next
                    End If
                    If .Font.Height < TableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For cc As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows.Item(cc).Height = TableColumnHeaderStyle.Font.Height + 2
                        Next
                    End If
                    ' The data font height wins last, and only when it exceeds both the grid font
                    ' and the row header font.
                    If .Font.Height < DataStyle.Font.Height AndAlso DataStyle.Font.Height > TableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        For cc As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows.Item(cc).Height = DataStyle.Font.Height + 2
                        Next
                    End If
                    'Sortierung ist momentan ausgeschaltet!

                    .AllowMerging = AllowMergingEnum.FixedOnly

                    ' Only the fixed rows and columns are flagged for merging, matching the
                    ' FixedOnly mode set just above.
                    For c As Integer = 0 To .Cols.Fixed - 1
                        .Cols(c).AllowMerging = True
                    Next
                    For r As Integer = 0 To .Rows.Fixed - 1
                        .Rows(r).AllowMerging = True
                    Next
                    ' Columns are fitted to content before EndUpdate, so the layout is computed
                    ' once, with no repaint between columns.
                    For c As Integer = 0 To .Cols.Count - 1
                        .AutoSizeCol(c)
                    Next
                    .EndUpdate()

                End With
        End Select

    End Sub

End Class
End Namespace
