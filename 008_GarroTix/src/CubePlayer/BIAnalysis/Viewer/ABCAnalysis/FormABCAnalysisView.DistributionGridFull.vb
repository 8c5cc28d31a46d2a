' Fills a target C1FlexGrid with only the numeric cells of one measure, taken from a source pivot
' grid, so the ABC analysis works on a compact block of values. It first resets the target and
' resolves the header and data styles, reusing same-named styles from the source where they exist
' and creating defaults otherwise. It then registers the six styles AStyle to FStyle, built from
' ABCAnalysisMeasure when that is set. Next it branches on QueryTableResult.MeasuresAxisPosition:
' it sizes the target from DataArray and records the layout in the mvar fields. It copies the
' matching cells with their user data, hands each one to ABCAnalysisMeasure.AddRangeCell, and
' copies the dimension headers. Finally it adjusts row heights, enables merging of header cells
' and autosizes every column, all while Redraw is off.
Imports C1.Win.C1FlexGrid

Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.CP3.Expressions
Imports C1.Win.C1Input
Imports C1.C1Excel
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGridPrintable
Imports Microsoft.AnalysisServices.AdomdClient

Imports CubePlayer.ABCAnalysis
Imports CubePlayer.BIAnalysis.Viewer
Imports CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class FormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Methods "

    'Grid 
    Private Sub PrepareDistibutionGridFull(ByRef MyMeasure As QueryContext.QueryMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)

        'mostly copied from PrepareDistibutionGridSingleDimension()

        Try

            ' Any exception while clearing the target is swallowed by the empty Catch, so style
            ' setup and filling still run on whatever the grid holds.
            QueryContext.GridHelperClass.ClearGrid(MyTargetGrid)
            QueryContext.GridHelperClass.ClearGridStyles(MyTargetGrid)
            MyTargetGrid.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            MyTargetGrid.Styles.EmptyArea.BackColor = Color.LightSteelBlue

        Catch ex As Exception
        End Try

        ' Header and data styles start as Nothing so the checks below can tell whether the source
        ' grid supplied a style of that name.
        Dim RowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim ColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim DataStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

        ' The six A to F styles are registered on the target grid under the names AStyle to
        ' FStyle; these variables only hold them while their properties are set.
        Dim AStyle As C1.Win.C1FlexGrid.CellStyle
        Dim BStyle As C1.Win.C1FlexGrid.CellStyle
        Dim CStyle As C1.Win.C1FlexGrid.CellStyle
        Dim DStyle As C1.Win.C1FlexGrid.CellStyle
        Dim EStyle As C1.Win.C1FlexGrid.CellStyle
        Dim FStyle As C1.Win.C1FlexGrid.CellStyle


        '' rowheader style
        If MySourceGrid.Styles.Item("TableRowHeaderStyle") IsNot Nothing Then
            ' A source style with this name is reused for the row header cells.
            RowHeaderStyle = MySourceGrid.Styles.Item("TableRowHeaderStyle")
        End If

        If RowHeaderStyle Is Nothing Then
            ' Without a source style, a default centered header style is created from the source
            ' grid's font in regular weight.
            RowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
            RowHeaderStyle.Font = New System.Drawing.Font(MySourceGrid.Font, FontStyle.Regular)
            RowHeaderStyle.BackColor = SystemColors.ControlLight
            RowHeaderStyle.ForeColor = SystemColors.ControlText
            RowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
        Else
            ' Styles.Add with a base style registers a style of the same name on the target grid,
            ' based on the one found in the source.
            RowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", RowHeaderStyle)
        End If

        '' colheader style
        If MySourceGrid.Styles.Item("TableColumnHeaderStyle") IsNot Nothing Then
            ColumnHeaderStyle = MySourceGrid.Styles.Item("TableColumnHeaderStyle")
        End If

        If ColumnHeaderStyle Is Nothing Then
            ' The default column header style is left-aligned, unlike the centered row header
            ' default.
            ColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
            ColumnHeaderStyle.Font = New System.Drawing.Font(MySourceGrid.Font, FontStyle.Regular)
            ColumnHeaderStyle.BackColor = SystemColors.ControlLight
            ColumnHeaderStyle.ForeColor = SystemColors.ControlText
            ColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
        Else
            ColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", ColumnHeaderStyle)
        End If

        '' datastyle
        If MySourceGrid.Styles.Item("DataStyle") IsNot Nothing Then
            DataStyle = MySourceGrid.Styles.Item("DataStyle")
        End If
        ' A measure-specific style named after the caption, e.g. "Revenue_MeasureStyle" for
        ' caption "Revenue", is checked second, so it overrides a generic DataStyle when both
        ' exist.
        If MySourceGrid.Styles.Item(MyMeasure.MeasureCaption & "_MeasureStyle") IsNot Nothing Then
            DataStyle = MySourceGrid.Styles.Item(MyMeasure.MeasureCaption & "_MeasureStyle")
        End If
        If DataStyle Is Nothing Then
            ' Fallback data style: white, right-aligned, with a light border; its border colour
            ' and alignment also feed the A to F styles below when ABCAnalysisMeasure is set.
            DataStyle = MyTargetGrid.Styles.Add("DataStyle")
            DataStyle.Font = New System.Drawing.Font(MySourceGrid.Font, FontStyle.Regular)
            DataStyle.BackColor = Color.White
            DataStyle.ForeColor = SystemColors.ControlText
            DataStyle.TextAlign = TextAlignEnum.RightCenter
            DataStyle.Border.Color = SystemColors.Control
        Else
            DataStyle = MyTargetGrid.Styles.Add("DataStyle", DataStyle)
        End If

        '' create the "A" - "F" styles
        If Me.ABCAnalysisMeasure IsNot Nothing Then

            With MyTargetGrid
                ' Each A to F style starts from the matching style of ABCAnalysisMeasure, then
                ' takes border colour and alignment from DataStyle and the measure's format
                ' string, so these cells line up and format like ordinary data cells.
                AStyle = .Styles.Add("AStyle", Me.ABCAnalysisMeasure.StyleA)
                AStyle.Border.Color = DataStyle.Border.Color
                AStyle.TextAlign = DataStyle.TextAlign
                AStyle.Format = MyMeasure.FormatString

                BStyle = .Styles.Add("BStyle", Me.ABCAnalysisMeasure.StyleB)
                BStyle.Border.Color = DataStyle.Border.Color
                BStyle.TextAlign = DataStyle.TextAlign
                BStyle.Format = MyMeasure.FormatString

                CStyle = .Styles.Add("CStyle", Me.ABCAnalysisMeasure.StyleC)
                CStyle.Border.Color = DataStyle.Border.Color
                CStyle.TextAlign = DataStyle.TextAlign
                CStyle.Format = MyMeasure.FormatString

                DStyle = .Styles.Add("DStyle", Me.ABCAnalysisMeasure.StyleD)
                DStyle.Border.Color = DataStyle.Border.Color
                DStyle.TextAlign = DataStyle.TextAlign
                DStyle.Format = MyMeasure.FormatString

                EStyle = .Styles.Add("EStyle", Me.ABCAnalysisMeasure.StyleE)
                EStyle.Border.Color = DataStyle.Border.Color
                EStyle.TextAlign = DataStyle.TextAlign
                EStyle.Format = MyMeasure.FormatString

                FStyle = .Styles.Add("FStyle", Me.ABCAnalysisMeasure.StyleF)
                FStyle.Border.Color = DataStyle.Border.Color
                FStyle.TextAlign = DataStyle.TextAlign
                FStyle.Format = MyMeasure.FormatString

            End With

        Else

            'default color settings:
            ' A: https://www.w3schools.com/colors/colors_names.asp, LightBlue
            ' B: https://www.w3schools.com/colors/colors_names.asp, Moccasin
            ' C: https://www.w3schools.com/colors/colors_names.asp, LightGrey
            ' D: https://www.w3schools.com/colors/colors_names.asp, LightSteelBlue
            ' E: https://www.w3schools.com/colors/colors_names.asp, LightYellow
            ' F: LightPink - no perfect match in NamedColors list (https://www.w3schools.com/colors/colors_names.asp), "Pink" will be too bright ...

            With MyTargetGrid
                ' Without an analysis measure, the A to F styles get fixed background colours, all
                ' right-aligned with a dark border and the measure's format string; their font
                ' comes from the target grid, not the source.
                AStyle = .Styles.Add("AStyle")
                AStyle.Font = New System.Drawing.Font(MyTargetGrid.Font, FontStyle.Regular)
                AStyle.BackColor = Color.LightBlue
                AStyle.ForeColor = SystemColors.ControlText
                AStyle.Border.Color = SystemColors.ControlDark
                AStyle.TextAlign = TextAlignEnum.RightCenter
                AStyle.Format = MyMeasure.FormatString


                BStyle = .Styles.Add("BStyle")
                BStyle.Font = New System.Drawing.Font(MyTargetGrid.Font, FontStyle.Regular)
                BStyle.BackColor = Color.Moccasin
                BStyle.ForeColor = SystemColors.ControlText
                BStyle.Border.Color = SystemColors.ControlDark
                BStyle.TextAlign = TextAlignEnum.RightCenter
                BStyle.Format = MyMeasure.FormatString


                CStyle = .Styles.Add("CStyle")
                CStyle.Font = New System.Drawing.Font(MyTargetGrid.Font, FontStyle.Regular)
                CStyle.BackColor = Color.LightGray
                CStyle.ForeColor = SystemColors.ControlText
                CStyle.Border.Color = SystemColors.ControlDark
                CStyle.TextAlign = TextAlignEnum.RightCenter
                CStyle.Format = MyMeasure.FormatString

                DStyle = .Styles.Add("DStyle")
                DStyle.Font = New System.Drawing.Font(MyTargetGrid.Font, FontStyle.Regular)
                DStyle.BackColor = Color.LightSteelBlue
                DStyle.ForeColor = SystemColors.ControlText
                DStyle.Border.Color = SystemColors.ControlDark
                DStyle.TextAlign = TextAlignEnum.RightCenter
                DStyle.Format = MyMeasure.FormatString


                EStyle = .Styles.Add("EStyle")
                EStyle.Font = New System.Drawing.Font(MyTargetGrid.Font, FontStyle.Regular)
                EStyle.BackColor = Color.LightYellow
                EStyle.ForeColor = SystemColors.ControlText
                EStyle.Border.Color = SystemColors.ControlDark
                EStyle.TextAlign = TextAlignEnum.RightCenter
                EStyle.Format = MyMeasure.FormatString

                FStyle = .Styles.Add("FStyle")
                FStyle.Font = New System.Drawing.Font(MyTargetGrid.Font, FontStyle.Regular)
                FStyle.BackColor = Color.LightPink
                FStyle.ForeColor = SystemColors.ControlText
                FStyle.Border.Color = SystemColors.ControlDark
                FStyle.TextAlign = TextAlignEnum.RightCenter
                FStyle.Format = MyMeasure.FormatString

            End With

        End If

        ' The fixed counts serve as the index of the first data row or column when DataArray is
        ' probed below.
        Dim RowFix As Integer = QueryTableResult.FixedRowCount
        Dim ColumnFix As Integer = QueryTableResult.FixedColumnCount

        ' The layout depends on which axis holds the measures; any other axis value leaves the
        ' target grid cleared and only styled.
        Select Case QueryTableResult.MeasuresAxisPosition

            Case QueryContext.QueryDimensionAxisPositionEnum.Columns

                With MyTargetGrid

                    ' Redraw stays off until the grid is fully built, so the many cell updates
                    ' below do not each repaint.
                    .Redraw = False

                    Dim i As Integer
                    Dim c As Integer
                    Dim r As Integer
                    Dim j As Integer
                    Dim Rows As Integer = 0

                    ' Counts the entries along DataArray's second dimension, at first index
                    ' RowFix, that belong to the chosen measure; that count becomes the number of
                    ' target data columns, although it is held in a variable named Rows. Example:
                    ' six entries of which two carry this measure give two data columns.
                    For j = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                        ' Each probed element must be a non-null QueryTableCell, since CellMeasure
                        ' is read without a check.
                        Dim MyTest As QueryContext.QueryTableCell = QueryTableResult.DataArray.GetValue(RowFix, j)
                        If MyTest.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            Rows += 1
                        End If
                    Next

                    ' The full length of DataArray's first dimension sets the number of target
                    ' data rows, e.g. bounds 0 to 9 give ten rows below the fixed rows.
                    Dim Columns As Integer = (QueryTableResult.DataArray.GetUpperBound(0) - QueryTableResult.DataArray.GetLowerBound(0) + 1)

                    .Cols.Count = (QueryTableResult.FixedColumnCount + Rows)
                    .Rows.Count = (QueryTableResult.FixedRowCount + Columns)

                    ' These fields record the layout just built; the measure count goes to
                    ' mvarColumnCount and the first-dimension length to mvarRowCount.
                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = Rows
                    mvarRowCount = Columns

                    ' Only column 0 is frozen, whatever FixedColumnCount is, and it is hidden.
                    .Cols.Fixed = 1
                    .Cols(0).Visible = False

                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    '' Spaltenheader kopieren
                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i = 0 To QueryTableResult.FixedColumnCount - 1
                            ' Fixed dimension columns get the column header style and fixed rows
                            ' the row header style; data columns get DataStyle just below.
                            .Cols(i).Style = ColumnHeaderStyle
                        Next
                    End If

                    '' Zeilenheader kopieren
                    For r = 0 To .Rows.Fixed - 1
                        .Rows(r).Style = RowHeaderStyle
                    Next

                    ' Runs only with more than one data column (Cols.Count above FixedColumnCount
                    ' + 1); with exactly one, that column keeps its default style, though each
                    ' written cell still gets DataStyle below.
                    If .Cols.Count - (QueryTableResult.FixedColumnCount + 1) > 0 Then
                        For i = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(i).Style = DataStyle
                        Next
                    End If


                    ' Row walks target rows in step with source rows r, since it advances once per
                    ' source row whether or not a cell matched; c restarts at the first data
                    ' column for every source row.
                    Dim Row As Integer = QueryTableResult.FixedRowCount
                    c = QueryTableResult.FixedColumnCount

                    ' Trailing sum rows and sum columns of the source are left out by subtracting
                    ' SumRowCount and SumColumnCount from the loop bounds.
                    For r = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        c = QueryTableResult.FixedColumnCount

                        For i = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                            Dim MyC1Cell As QueryContext.QueryTableCell = Nothing
                            Dim MyQueryMeasure As QueryContext.QueryMeasure = Nothing

                            ' Only user data whose exact type is QueryTableCell counts; anything
                            ' else, including Nothing, leaves the cell skipped.
                            If (MySourceGrid.GetUserData(r, i) IsNot Nothing AndAlso MySourceGrid.GetUserData(r, i).GetType Is GetType(QueryContext.QueryTableCell)) Then
                                MyC1Cell = MySourceGrid.GetUserData(r, i)
                            End If

                            If MyC1Cell IsNot Nothing Then
                                ' The cell's measure name is resolved against the result's measure
                                ' collection so its name and IsNumeric flag can be checked.
                                MyQueryMeasure = QueryTableResult.QueryMeasures.Item(MyC1Cell.CellMeasure)
                            End If

                            ' Only numeric cells of the chosen measure are copied, packed left to
                            ' right from FixedColumnCount; e.g. matching source columns 4 and 7
                            ' land in target columns FixedColumnCount and FixedColumnCount + 1.
                            If (MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso MyQueryMeasure.IsNumeric) Then

                                ' An empty cell in row 0 marks a target column without a header
                                ' yet, so the fixed header rows of source column i are copied
                                ' once, by the first source row that fills column c.
                                If .Item(0, c) Is Nothing Then
                                    ' Da gehort jetzt Kopie der Zeile hin

                                    For z As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                        .Item(z, c) = MySourceGrid.Item(z, i)
                                        .SetCellStyle(z, c, MySourceGrid.GetCellStyle(z, i))
                                        .SetUserData(z, c, MySourceGrid.GetUserData(z, i))
                                    Next

                                End If

                                ' The raw ValueOriginal is written rather than the source's
                                ' displayed text, and the QueryTableCell travels along as user
                                ' data.
                                .Item(Row, c) = MyC1Cell.ValueOriginal
                                .SetUserData(Row, c, MySourceGrid.GetUserData(r, i))
                                .SetCellStyle(Row, c, DataStyle)

                                ' Each written data cell is handed to ABCAnalysisMeasure with its
                                ' target coordinates and cell data, so it is registered at the
                                ' position it now occupies.
                                If ABCAnalysisMeasure IsNot Nothing Then ABCAnalysisMeasure.AddRangeCell(MyTargetGrid, Row, c, .GetUserData(Row, c))

                                c += 1
                            End If
                        Next
                        ' Advanced unconditionally, unlike the HasData check of the row layout.
                        Row += 1
                    Next


                    '' Spaltendimension kopieren
                    If QueryTableResult.FixedColumnCount > 0 Then

                        ' Dimension columns are copied from identical source coordinates, which
                        ' lines up because target row r corresponds to source row r in this
                        ' layout.
                        For c = 0 To QueryTableResult.FixedColumnCount - 1
                            For r = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                .Item(r, c) = MySourceGrid.Item(r, c)
                                .SetCellStyle(r, c, MySourceGrid.GetCellStyle(r, c))
                                .SetUserData(r, c, MySourceGrid.GetUserData(r, c))
                            Next
                        Next

                    End If

                    ' Sorting is turned off so rows stay at the coordinates passed to
                    ' AddRangeCell.
                    .AllowSorting = AllowSortingEnum.None

                    'Spaltenheader
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        ' The top-left corner block of fixed rows and fixed columns gets the row
                        ' header style unless its style already equals it.
                        Dim anyRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not (anyRange.StyleNew.Equals(RowHeaderStyle)) Then
                            anyRange.Style = RowHeaderStyle
                        End If
                    End If


                    ' Header rows are raised to the row header font height plus 2 only when that
                    ' font is taller than the grid's; e.g. grid font 13 and header font 16 give
                    ' rows of 18.
                    If MyTargetGrid.Font.Height < RowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                        '' Gesamte Headerzeile anpassen
                        For r = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(r).Height = RowHeaderStyle.Font.Height + 2
                        Next
                    End If


                    ' Data rows take the column header font height plus 2 when it is taller than
                    ' the grid font; the inner check also needs at least one result row.
                    If MyTargetGrid.Font.Height < ColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 Then

                        '' Gesamte Col-Dimensionspalte anpassen
                        If QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                            For r = QueryTableResult.FixedRowCount To .Rows.Count - 1
                                .Rows(r).Height = ColumnHeaderStyle.Font.Height + 2
                            Next
                        End If
                    End If

                    ' Runs after the previous step, so when the data font is taller than both the
                    ' grid font and the row header font, its height plus 2 overrides the height
                    ' just set.
                    If MyTargetGrid.Font.Height < DataStyle.Font.Height AndAlso DataStyle.Font.Height > RowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then

                        '' Gesamte Datenzeilen anpassen
                        For r = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(r).Height = DataStyle.Font.Height + 2
                        Next
                    End If


                    ' Free merging lets adjacent equal values merge, but only in rows and columns
                    ' that allow it: the fixed dimension columns and the fixed header rows.
                    .AllowMerging = AllowMergingEnum.Free
                    For i = 0 To QueryTableResult.FixedColumnCount - 1
                        ' Wenn fitToWidth aktiv ist kann es nicht funktionieren
                        .Cols(i).AllowMerging = True
                    Next

                    ' Merge fix auch Spalten !!!
                    For r = 0 To .Rows.Fixed - 1
                        .Rows(r).AllowMerging = True
                    Next

                    ' Columns are sized to their content after all values and styles are set, then
                    ' painting resumes.
                    For i = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next
                    .Redraw = True
                End With
            ' Measures on rows: the target keeps all columns of DataArray and only the rows that
            ' carry the chosen measure.
            Case QueryContext.QueryDimensionAxisPositionEnum.Rows

                With MyTargetGrid

                    .Redraw = False

                    Dim i As Integer
                    Dim c As Integer
                    Dim r As Integer
                    Dim Rows As Integer = 0

                    ' Counts entries along DataArray's first dimension, at second index ColumnFix,
                    ' that belong to the measure; that count is the number of target data rows.
                    For i = QueryTableResult.DataArray.GetLowerBound(0) To QueryTableResult.DataArray.GetUpperBound(0)
                        Dim MyTest As QueryContext.QueryTableCell = QueryTableResult.DataArray.GetValue(i, ColumnFix)
                        If MyTest.CellMeasure.Equals(MyMeasure.MeasureName) Then
                            Rows += 1
                        End If
                    Next

                    ' The full length of the second dimension gives the data column count; here
                    ' mvarColumnCount and mvarRowCount take the counts without a swap.
                    Dim Columns As Integer = (QueryTableResult.DataArray.GetUpperBound(1) - QueryTableResult.DataArray.GetLowerBound(1) + 1)

                    .Cols.Count = (QueryTableResult.FixedColumnCount + Columns)
                    .Rows.Count = (QueryTableResult.FixedRowCount + Rows)

                    mvarFixedColumnCount = QueryTableResult.FixedColumnCount
                    mvarFixedRowCount = QueryTableResult.FixedRowCount
                    mvarColumnCount = Columns
                    mvarRowCount = Rows

                    ' As in the column layout, only column 0 is frozen and it is hidden.
                    .Cols.Fixed = 1
                    .Cols(0).Visible = False

                    .Rows.Fixed = QueryTableResult.FixedRowCount

                    '' Spaltenheader kopieren
                    If QueryTableResult.FixedColumnCount > 0 Then
                        For i = 0 To QueryTableResult.FixedColumnCount - 1
                            .Cols(i).Style = ColumnHeaderStyle
                        Next
                    End If

                    '' Zeilenheader kopieren
                    For r = 0 To .Rows.Fixed - 1
                        .Rows(r).Style = RowHeaderStyle
                    Next


                    ' Same guard as the column layout: the column style is set only when there is
                    ' more than one data column.
                    If .Cols.Count - (QueryTableResult.FixedColumnCount + 1) > 0 Then
                        For i = QueryTableResult.FixedColumnCount To .Cols.Count - 1
                            .Cols(i).Style = DataStyle
                        Next
                    End If


                    ' Row only advances when the source row contributed at least one matching cell
                    ' (HasData), so rows of other measures leave no gaps; e.g. source rows holding
                    ' measures X, Y, X fill target rows FixedRowCount and FixedRowCount + 1 when X
                    ' is chosen.
                    Dim Row As Integer = QueryTableResult.FixedRowCount
                    c = QueryTableResult.FixedColumnCount

                    For r = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                        c = QueryTableResult.FixedColumnCount
                        Dim HasData As Boolean = False
                        For i = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                            Dim MyC1Cell As QueryContext.QueryTableCell = Nothing
                            Dim MyQueryMeasure As QueryContext.QueryMeasure = Nothing

                            If (MySourceGrid.GetUserData(r, i) IsNot Nothing AndAlso MySourceGrid.GetUserData(r, i).GetType Is GetType(QueryContext.QueryTableCell)) Then
                                MyC1Cell = MySourceGrid.GetUserData(r, i)
                            End If

                            If MyC1Cell IsNot Nothing Then
                                MyQueryMeasure = QueryTableResult.QueryMeasures.Item(MyC1Cell.CellMeasure)
                            End If

                            If MyQueryMeasure IsNot Nothing AndAlso MyQueryMeasure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso MyQueryMeasure.IsNumeric Then

                                ' An empty column-0 cell marks a target row that has no row header
                                ' yet, so the fixed dimension columns of source row r are copied
                                ' into it once.
                                If .Item(Row, 0) Is Nothing Then
                                    ' Da gehort jetzt Kopie der Zeile hin

                                    For z As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                        .Item(Row, z) = MySourceGrid.Item(r, z)
                                        .SetCellStyle(Row, z, MySourceGrid.GetCellStyle(r, z))
                                        .SetUserData(Row, z, MySourceGrid.GetUserData(r, z))
                                    Next

                                End If

                                .Item(Row, c) = MyC1Cell.ValueOriginal
                                .SetUserData(Row, c, MySourceGrid.GetUserData(r, i))
                                .SetCellStyle(Row, c, DataStyle)

                                If ABCAnalysisMeasure IsNot Nothing Then ABCAnalysisMeasure.AddRangeCell(MyTargetGrid, Row, c, .GetUserData(Row, c))

                                If Not HasData Then HasData = True

                                c += 1
                            End If
                        Next
                        If HasData Then
                            Row += 1
                        End If
                    Next

                    '' Kopieren vom Datenaxis X
                    If QueryTableResult.FixedRowCount > 0 Then

                        ' Header rows are copied at identical coordinates across the fixed columns
                        ' and ColumnCount data columns, so target column c shows the header of
                        ' source column c.
                        For r = 0 To QueryTableResult.FixedRowCount - 1
                            For c = 0 To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                .Item(r, c) = MySourceGrid.Item(r, c)
                                .SetCellStyle(r, c, MySourceGrid.GetCellStyle(r, c))
                                .SetUserData(r, c, MySourceGrid.GetUserData(r, c))
                            Next
                        Next

                    End If

                    ' Sorting is off here too, keeping rows at the positions registered with
                    ' AddRangeCell.
                    .AllowSorting = AllowSortingEnum.None

                    'Spaltenheader
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        Dim anyRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If Not (anyRange.StyleNew.Equals(RowHeaderStyle)) Then
                            anyRange.Style = RowHeaderStyle
                        End If
                    End If


                    If MyTargetGrid.Font.Height < RowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                        '' Gesamte Headerzeile anpassen
                        For r = 0 To QueryTableResult.FixedRowCount - 1
                            .Rows(r).Height = RowHeaderStyle.Font.Height + 2
                        Next
                    End If


                    ' Unlike the column layout, the font check, FixedColumnCount and RowCount are
                    ' tested in a single condition.
                    If MyTargetGrid.Font.Height < ColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                        '' Gesamte Col-Dimensionspalte anpassen
                        For r = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(r).Height = ColumnHeaderStyle.Font.Height + 2
                        Next
                    End If


                    ' Applied last, so a taller data font wins over the column header height set
                    ' just before.
                    If MyTargetGrid.Font.Height < DataStyle.Font.Height AndAlso DataStyle.Font.Height > RowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then

                        '' Gesamte Datenzeilen anpassen
                        For r = QueryTableResult.FixedRowCount To .Rows.Count - 1
                            .Rows(r).Height = DataStyle.Font.Height + 2
                        Next
                    End If

                    ' Same merging setup as the column layout: fixed dimension columns and fixed
                    ' header rows may merge equal neighbours.
                    .AllowMerging = AllowMergingEnum.Free
                    For i = 0 To QueryTableResult.FixedColumnCount - 1
                        ' Wenn fitToWidth aktiv ist kann es nicht funktionieren
                        .Cols(i).AllowMerging = True
                    Next

                    ' Merge fix auch Spalten !!!
                    For r = 0 To .Rows.Fixed - 1
                        .Rows(r).AllowMerging = True
                    Next

                    ' Autosizing runs once all content is in place; Redraw then repaints the
                    ' finished grid.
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
