' Builds a distribution grid for one measure by copying, from a source FlexGrid into a cleared
' target grid, only the numeric cells of that measure together with their header cells. Styles
' come first: header and data styles are taken from the source grid by name when present,
' otherwise created with defaults, and six grade styles A to F come from the form's
' StaticABCAnalysisMeasure or from fixed colours. The form's QueryTableResult supplies the fixed,
' sum and data counts and the axis holding the measures. With that, the grid is sized, matching
' cells are copied and handed to StaticABCAnalysisMeasure for grading, and the layout counts are
' written to the form's mvar fields.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
    Partial Public Class StaticFormABCAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        ''************************************************************************
        '' Add New Objetf In the Distribution Cell
        ''************************************************************************
        Private Sub PrepareDistibutionGridFast( _
        ByRef MyMeasure As QueryMeasure, _
        ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
        ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid _
        )

            ''Clear All Styles for Grid
            Try

                ' Any exception from these calls or from the background change is swallowed by the
                ' empty catch below, so style preparation always continues on whatever state the
                ' target grid is left in.
                GridHelperClass.ClearGrid(MyTargetGrid)
                GridHelperClass.ClearGridStyles(MyTargetGrid)
                ' Clearing every element of the Highlight style leaves selected cells showing
                ' their own cell style instead of a highlight colour.
                MyTargetGrid.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)

                ''SET New Background
                MyTargetGrid.Styles.EmptyArea.BackColor = Color.LightSteelBlue

            Catch ex As Exception

            End Try


            ' The three base styles start as Nothing so the later Is Nothing checks can tell
            ' whether the source grid supplied a style of the required name.
            Dim TargetGridTableRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim TargetGridTableColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim TargetGridDataCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

            ' Each grade style is assigned in exactly one of the two branches below, and each one
            ' gets the measure's FormatString, so graded values display with the measure's number
            ' format.
            Dim TargetGridCellStyleA As C1.Win.C1FlexGrid.CellStyle
            Dim TargetGridCellStyleB As C1.Win.C1FlexGrid.CellStyle
            Dim TargetGridCellStyleC As C1.Win.C1FlexGrid.CellStyle
            Dim TargetGridCellStyleD As C1.Win.C1FlexGrid.CellStyle
            Dim TargetGridCellStyleE As C1.Win.C1FlexGrid.CellStyle
            Dim TargetGridCellStyleF As C1.Win.C1FlexGrid.CellStyle

            ''
            '' Prepare Stying
            '' TableRowHeader
            '' TableColumnHeader
            '' TableDataCell
            ''

            ''style table row header cells.
            If MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing = False Then
                ' A row header style found in the source only serves as the base here; the target
                ' grid gets its own style of the same name built on it further down.
                TargetGridTableRowHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
            End If

            ' Without a source style a default is created from the source grid's font in regular
            ' weight, with control colours and centred text. Example: a 9 pt bold source font
            ' gives a 9 pt regular header font.
            If TargetGridTableRowHeaderStyle Is Nothing Then
                TargetGridTableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
                TargetGridTableRowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                TargetGridTableRowHeaderStyle.BackColor = SystemColors.ControlLight
                TargetGridTableRowHeaderStyle.ForeColor = SystemColors.ControlText
                TargetGridTableRowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Else
                ' Styles.Add with a base style rebinds the variable to the style held by the
                ' target grid, and that is the one later applied to the corner range and used in
                ' the row height checks.
                TargetGridTableRowHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", TargetGridTableRowHeaderStyle)
            End If
            ''endstyle table row header cells.

            ''style table column header cells.
            If MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing = False Then
                TargetGridTableColumnHeaderStyle = MySourceGrid.Styles("TableColumnHeaderStyle")
            End If


            ' Same pattern as the row header style, but the default text is left-aligned; this
            ' style's font height is later used for the data rows, not for the header rows.
            If TargetGridTableColumnHeaderStyle Is Nothing Then
                TargetGridTableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
                TargetGridTableColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                TargetGridTableColumnHeaderStyle.BackColor = SystemColors.ControlLight
                TargetGridTableColumnHeaderStyle.ForeColor = SystemColors.ControlText
                TargetGridTableColumnHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            Else
                TargetGridTableColumnHeaderStyle = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", TargetGridTableColumnHeaderStyle)
            End If
            ''endstyle table column header cells.

            ''style table header cells.
            If MySourceGrid.Styles("DataStyle") Is Nothing = False Then
                ' The generic DataStyle is the fallback; a style named after the measure caption
                ' plus _MeasureStyle overrides it when present, so a caption of Sales looks up
                ' Sales_MeasureStyle.
                TargetGridDataCellStyle = MySourceGrid.Styles("DataStyle")
            End If
            '' if You Find The CellStyle Take IT 
            If MySourceGrid.Styles(MyMeasure.MeasureCaption + "_MeasureStyle") Is Nothing = False Then
                TargetGridDataCellStyle = MySourceGrid.Styles(MyMeasure.MeasureCaption + "_MeasureStyle")
            End If

            ' The default data style is white, right-aligned and bordered in the control colour;
            ' its border colour and alignment are copied into the grade styles when an analysis
            ' measure is set.
            If TargetGridDataCellStyle Is Nothing Then

                TargetGridDataCellStyle = MyTargetGrid.Styles.Add("DataStyle")
                TargetGridDataCellStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                TargetGridDataCellStyle.BackColor = Color.White
                TargetGridDataCellStyle.ForeColor = SystemColors.ControlText
                TargetGridDataCellStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                TargetGridDataCellStyle.Border.Color = SystemColors.Control
            Else
                ' Whichever source style was chosen, the target's copy is always named DataStyle,
                ' even when it came from the measure-specific style.
                TargetGridDataCellStyle = MyTargetGrid.Styles.Add("DataStyle", TargetGridDataCellStyle)
            End If
            ''endstyle table header cells.

            If Me.StaticABCAnalysisMeasure IsNot Nothing Then
                ' With an analysis measure, each grade style is based on its StyleA to StyleF.
                ' Only border colour, alignment and number format are forced to match the data
                ' style and the measure, so each grade keeps its own colours and font.
                With MyTargetGrid
                    TargetGridCellStyleA = .Styles.Add("AStyle", Me.StaticABCAnalysisMeasure.StyleA)
                    TargetGridCellStyleA.Border.Color = TargetGridDataCellStyle.Border.Color
                    TargetGridCellStyleA.TextAlign = TargetGridDataCellStyle.TextAlign
                    TargetGridCellStyleA.Format = MyMeasure.FormatString

                    TargetGridCellStyleB = .Styles.Add("BStyle", Me.StaticABCAnalysisMeasure.StyleB)
                    TargetGridCellStyleB.Border.Color = TargetGridDataCellStyle.Border.Color
                    TargetGridCellStyleB.TextAlign = TargetGridDataCellStyle.TextAlign
                    TargetGridCellStyleB.Format = MyMeasure.FormatString

                    TargetGridCellStyleC = .Styles.Add("CStyle", Me.StaticABCAnalysisMeasure.StyleC)
                    TargetGridCellStyleC.Border.Color = TargetGridDataCellStyle.Border.Color
                    TargetGridCellStyleC.TextAlign = TargetGridDataCellStyle.TextAlign
                    TargetGridCellStyleC.Format = MyMeasure.FormatString

                    TargetGridCellStyleD = .Styles.Add("DStyle", Me.StaticABCAnalysisMeasure.StyleD)
                    TargetGridCellStyleD.Border.Color = TargetGridDataCellStyle.Border.Color
                    TargetGridCellStyleD.TextAlign = TargetGridDataCellStyle.TextAlign
                    TargetGridCellStyleD.Format = MyMeasure.FormatString

                    TargetGridCellStyleE = .Styles.Add("EStyle", Me.StaticABCAnalysisMeasure.StyleE)
                    TargetGridCellStyleE.Border.Color = TargetGridDataCellStyle.Border.Color
                    TargetGridCellStyleE.TextAlign = TargetGridDataCellStyle.TextAlign
                    TargetGridCellStyleE.Format = MyMeasure.FormatString

                    TargetGridCellStyleF = .Styles.Add("FStyle", Me.StaticABCAnalysisMeasure.StyleF)
                    TargetGridCellStyleF.Border.Color = TargetGridDataCellStyle.Border.Color
                    TargetGridCellStyleF.TextAlign = TargetGridDataCellStyle.TextAlign
                    TargetGridCellStyleF.Format = MyMeasure.FormatString

                End With
            Else
                ' Without an analysis measure the six grades are built on the target grid's own
                ' font and differ only in background colour; all use right alignment, dark control
                ' borders and the measure's format.
                With MyTargetGrid

                    ''style colored cells.
                    TargetGridCellStyleA = .Styles.Add("AStyle")
                    TargetGridCellStyleA.Font = New Font(.Font, FontStyle.Regular)
                    TargetGridCellStyleA.BackColor = Color.LightBlue
                    TargetGridCellStyleA.ForeColor = SystemColors.ControlText
                    TargetGridCellStyleA.Border.Color = SystemColors.ControlDark
                    TargetGridCellStyleA.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    TargetGridCellStyleA.Format = MyMeasure.FormatString

                    TargetGridCellStyleB = .Styles.Add("BStyle")
                    TargetGridCellStyleB.Font = New Font(.Font, FontStyle.Regular)
                    TargetGridCellStyleB.BackColor = Color.Moccasin
                    TargetGridCellStyleB.ForeColor = SystemColors.ControlText
                    TargetGridCellStyleB.Border.Color = SystemColors.ControlDark
                    TargetGridCellStyleB.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    TargetGridCellStyleB.Format = MyMeasure.FormatString


                    TargetGridCellStyleC = .Styles.Add("CStyle")
                    TargetGridCellStyleC.Font = New Font(.Font, FontStyle.Regular)
                    TargetGridCellStyleC.BackColor = Color.LightGray
                    TargetGridCellStyleC.ForeColor = SystemColors.ControlText
                    TargetGridCellStyleC.Border.Color = SystemColors.ControlDark
                    TargetGridCellStyleC.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    TargetGridCellStyleC.Format = MyMeasure.FormatString


                    TargetGridCellStyleD = .Styles.Add("DStyle")
                    TargetGridCellStyleD.Font = New Font(.Font, FontStyle.Regular)
                    TargetGridCellStyleD.BackColor = Color.LightSteelBlue
                    TargetGridCellStyleD.ForeColor = SystemColors.ControlText
                    TargetGridCellStyleD.Border.Color = SystemColors.ControlDark
                    TargetGridCellStyleD.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    TargetGridCellStyleD.Format = MyMeasure.FormatString

                    TargetGridCellStyleE = .Styles.Add("EStyle")
                    TargetGridCellStyleE.Font = New Font(.Font, FontStyle.Regular)
                    TargetGridCellStyleE.BackColor = Color.LightYellow
                    TargetGridCellStyleE.ForeColor = SystemColors.ControlText
                    TargetGridCellStyleE.Border.Color = SystemColors.ControlDark
                    TargetGridCellStyleE.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    TargetGridCellStyleE.Format = MyMeasure.FormatString

                    TargetGridCellStyleF = .Styles.Add("FStyle")
                    TargetGridCellStyleF.Font = New Font(.Font, FontStyle.Regular)
                    TargetGridCellStyleF.BackColor = Color.LightPink
                    TargetGridCellStyleF.ForeColor = SystemColors.ControlText
                    TargetGridCellStyleF.Border.Color = SystemColors.ControlDark
                    TargetGridCellStyleF.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                    TargetGridCellStyleF.Format = MyMeasure.FormatString
                    ''end style colored cells.

                End With
            End If

            ''
            ''set newly created values.
            ''
            Select Case QueryTableResult.MeasureAxisPosition
                ' In this branch each source column is classified by measure: every source data
                ' row becomes a target row, and only the columns holding the chosen measure are
                ' kept.
                Case QueryMembersRelationShipEnum.None
                    '' replace mvar values from QueryTableResult object
                    Dim FixedRowCount As Integer = QueryTableResult.FixedRowCount
                    Dim FixedColumnCount As Integer = QueryTableResult.FixedColumnCount

                    With MyTargetGrid
                        .Redraw = False
                        Dim TotalRows As Integer = 0
                        Dim TotalCols As Integer = 0

                        ' The target width is counted from the first data row only (index
                        ' FixedRowCount). A column counts when that row holds a
                        ' QueryStaticReportCell with the same MeasureName; the trailing
                        ' SumColumnCount columns are excluded. Example: 8 source columns, 1 fixed
                        ' and 1 sum column, with data columns 1 to 6 alternating Sales and Cost,
                        ' give TotalCols 3 for Sales.
                        For ColCounter As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1
                            Dim Measure As QueryMeasure = Nothing
                            ' The GetType comparison accepts only objects whose exact runtime type
                            ' is QueryStaticReportCell; any other UserData, including Nothing, is
                            ' skipped.
                            If MySourceGrid.GetUserData(FixedRowCount, ColCounter) IsNot Nothing AndAlso MySourceGrid.GetUserData(FixedRowCount, ColCounter).GetType Is GetType(QueryStaticReportCell) Then

                                Measure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, FixedRowCount, ColCounter)

                                If Measure IsNot Nothing AndAlso Measure.MeasureName.Equals(MyMeasure.MeasureName) Then
                                    TotalCols += 1
                                End If
                            End If
                        Next

                        ' The data row count subtracts the source grid's own Rows.Fixed and the
                        ' sum rows. Example: 10 source rows with 2 fixed and 1 sum row give 7
                        ' target data rows, so the target has 9 rows once
                        ' QueryTableResult.FixedRowCount 2 is added.
                        TotalRows = MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - MySourceGrid.Rows.Fixed

                        ' The target keeps the source's fixed row and column counts, so header
                        ' cells sit at the same indices in both grids and can be copied cell for
                        ' cell.
                        .Cols.Count = QueryTableResult.FixedColumnCount + TotalCols
                        .Rows.Count = QueryTableResult.FixedRowCount + TotalRows

                        .Cols.Fixed = QueryTableResult.FixedColumnCount
                        .Rows.Fixed = QueryTableResult.FixedRowCount

                        ' These form-level fields record the target layout: the fixed counts from
                        ' QueryTableResult and the data counts just computed.
                        mvarFixedColumnCount = QueryTableResult.FixedColumnCount 'retrieve from GridColumn Field Properties.. (TotalColumn Counter)
                        mvarFixedRowCount = QueryTableResult.FixedRowCount           'retrieve from GridRow Field Properties.. (TotalColumn Counter)
                        mvarColumnCount = TotalCols
                        mvarRowCount = TotalRows
                        ''
                        '' create a grid row.
                        ''
                        Dim RowCounterTarget As Integer = QueryTableResult.FixedRowCount
                        ' RowCounterTarget advances once per source data row in this branch, even
                        ' for rows with no matching cell, so target rows stay aligned with source
                        ' rows and the fixed-column copy below can reuse the same row indices.
                        Dim ColCounterTarget As Integer = QueryTableResult.FixedColumnCount

                        For RowCounterOrigin As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                            ' ColCounterTarget restarts for every row and advances only on a
                            ' copied cell, so the k-th matching cell of a row lands in target
                            ' column FixedColumnCount + k - 1.
                            ColCounterTarget = QueryTableResult.FixedColumnCount

                            For ColCounterOrigin As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                                Dim st As QueryStaticReportCell = Nothing
                                Dim Measure As QueryMeasure = Nothing

                                ' UserData is read once for the type test and again for the cast;
                                ' a missing or differently typed object leaves st as Nothing, so
                                ' no measure is looked up and the cell is skipped.
                                If MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin) IsNot Nothing AndAlso MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin).GetType Is GetType(QueryStaticReportCell) Then
                                    st = CType(MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin), QueryStaticReportCell)
                                End If

                                ''check again the cell Value is Numeric than it is ok

                                If st IsNot Nothing Then
                                    Measure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, RowCounterOrigin, ColCounterOrigin)
                                End If

                                ' A cell is copied only when its measure has the same MeasureName
                                ' and is numeric; cells failing either test do not take up a
                                ' target column.
                                If Measure IsNot Nothing AndAlso Measure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso Measure.IsNumeric Then
                                    ''
                                    ''Get Changes
                                    ''
                                    If MyTargetGrid(0, ColCounterTarget) Is Nothing Then '' set defaults
                                        ' An empty cell in target row 0 marks a target column that
                                        ' has not yet received headers. The source column's
                                        ' fixed-row cells, each with value, style and UserData,
                                        ' are copied the first time a value lands there; with
                                        ' FixedRowCount 0 the loop does nothing.
                                        For copyirng_counter As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                            .Item(copyirng_counter, ColCounterTarget) = MySourceGrid(copyirng_counter, ColCounterOrigin)
                                            .SetCellStyle(copyirng_counter, ColCounterTarget, MySourceGrid.GetCellStyle(copyirng_counter, ColCounterOrigin))
                                            .SetUserData(copyirng_counter, ColCounterTarget, MySourceGrid.GetUserData(copyirng_counter, ColCounterOrigin))

                                        Next
                                    End If
                                    ' Value, UserData and style are set inside a try whose catch
                                    ' is empty, so a failure on one cell leaves it partly filled
                                    ' and the loop goes on; AddRangeCell below still runs for that
                                    ' cell.
                                    Try
                                        .Item(RowCounterTarget, ColCounterTarget) = st.CellValue
                                        ' The source cell's UserData is stored on the target, so
                                        ' the AddRangeCell call below, which reads UserData back
                                        ' from the target, receives the same object.
                                        .SetUserData(RowCounterTarget, ColCounterTarget, MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin))

                                        ' TargetGridDataCellStyle is a single style shared by all
                                        ' data cells, so setting Format here changes how every
                                        ' cell using it displays; the FormatString of the last
                                        ' copied cell is the one in effect.
                                        TargetGridDataCellStyle.Format = Measure.FormatString
                                        .SetCellStyle(RowCounterTarget, ColCounterTarget, TargetGridDataCellStyle)
                                    Catch ex As Exception
                                    End Try
                                    ''
                                    '' Use Grade A As a Parameter For Coloring
                                    '' id Not Set it is OK
                                    ''
                                    If Me.StaticABCAnalysisMeasure IsNot Nothing Then Me.StaticABCAnalysisMeasure.AddRangeCell(MyTargetGrid, RowCounterTarget, ColCounterTarget, .GetUserData(RowCounterTarget, ColCounterTarget))

                                    ''don't forget to copy fixed row headers.
                                    ColCounterTarget += 1
                                End If
                            Next

                            RowCounterTarget += 1
                        Next
                        ''
                        '' copy fixed column headers.
                        ''
                        If QueryTableResult.FixedColumnCount > 0 Then
                            ' Fixed columns are copied after the data, so every target row, data
                            ' rows included, gets its row labels. Rows 0 to FixedRowCount +
                            ' RowCount - 1 are copied by index from the source, which matches here
                            ' because target rows follow source rows one to one.
                            For ColCounter As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                For RowCounter As Integer = 0 To QueryTableResult.FixedRowCount + QueryTableResult.RowCount - 1
                                    .Item(RowCounter, ColCounter) = MySourceGrid(RowCounter, ColCounter)
                                    .SetCellStyle(RowCounter, ColCounter, MySourceGrid.GetCellStyle(RowCounter, ColCounter))
                                    .SetUserData(RowCounter, ColCounter, MySourceGrid.GetUserData(RowCounter, ColCounter))

                                Next
                            Next
                        End If

                        ' Sorting is disabled on the target, so its rows keep the source order.
                        .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                        ''
                        ''set names and dates to different style
                        ''changed to row height instead of font height in the case of auto resize. 
                        ''
                        If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                            ' The top-left corner block, all fixed rows by all fixed columns, gets
                            ' the row header style; the range's current style is compared first
                            ' and replaced only when different.
                            Dim cRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                            If cRange.StyleNew.Equals(TargetGridTableRowHeaderStyle) = False Then
                                cRange.Style = TargetGridTableRowHeaderStyle
                            End If
                        End If

                        ' Each height check fires only when the grid's font is shorter than a
                        ' style's font, and then sets the rows to that font's height plus 2
                        ' pixels. Example: grid font height 15 and header font height 18 make
                        ' every fixed row 20 high.
                        If .Font.Height < TargetGridTableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                            For i As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                .Rows(i).Height = TargetGridTableRowHeaderStyle.Font.Height + 2
                            Next
                        End If

                        ' The column header style sets the height of the data rows, from
                        ' FixedRowCount to the end, and only when there are fixed columns and
                        ' QueryTableResult.RowCount is positive.
                        If .Font.Height < TargetGridTableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                            For i As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = TargetGridTableColumnHeaderStyle.Font.Height + 2
                            Next
                        End If

                        ' The data style adjusts the same rows afterwards, so it overrides the
                        ' previous step, but only if its font is also taller than the row header
                        ' font and the result has both columns and rows.
                        If .Font.Height < TargetGridDataCellStyle.Font.Height AndAlso TargetGridDataCellStyle.Font.Height > TargetGridTableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                            For i As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = TargetGridDataCellStyle.Font.Height + 2
                            Next
                        End If

                        ' Merging is limited to fixed cells, and each fixed row and column is
                        ' enabled separately, so equal adjacent header labels merge while data
                        ' cells never do.
                        .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                        For i As Integer = 0 To .Cols.Fixed - 1
                            CType(.Cols(i), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
                        Next

                        For i As Integer = 0 To .Rows.Fixed - 1
                            CType(.Rows(i), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
                        Next

                        ' Every column is auto-sized after all content, styles and heights are in
                        ' place; Redraw stays off until this point, so the grid repaints once at
                        ' the end.
                        For i As Integer = 0 To .Cols.Count - 1
                            .AutoSizeCol(i)
                        Next
                        .Redraw = True
                    End With
                ' In this branch each source row is classified by measure: the first data column
                ' (index FixedColumnCount) decides which source rows belong to the measure, and
                ' all non-sum data columns are kept.
                Case QueryMembersRelationShipEnum.Rows
                    ''exceed visual change the rows to be columns.
                    '' replace mvar values from QueryTableResult object
                    Dim FixedRowCount As Integer = QueryTableResult.FixedRowCount
                    Dim FixedColumnCount As Integer = QueryTableResult.FixedColumnCount

                    Dim HasMeasureValue As Boolean = False
                    With MyTargetGrid
                        .Redraw = False

                        Dim TotalRows As Integer = 0
                        Dim TotalCols As Integer = 0

                        ' Example: 12 source rows, 1 fixed and 2 sum rows, with Sales filling data
                        ' rows 1, 4 and 7 of rows 1 to 9, give TotalRows 3 and a target of 4 rows.
                        For RowCounter As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                            Dim Measure As QueryMeasure = Nothing
                            If MySourceGrid.GetUserData(RowCounter, FixedColumnCount) IsNot Nothing AndAlso MySourceGrid.GetUserData(RowCounter, FixedColumnCount).GetType Is GetType(QueryStaticReportCell) Then

                                Measure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, RowCounter, FixedColumnCount)

                                If Measure IsNot Nothing AndAlso Measure.MeasureName.Equals(MyMeasure.MeasureName) Then
                                    TotalRows += 1
                                End If
                            End If
                        Next

                        ' Width here is every non-fixed, non-sum source column regardless of
                        ' measure; 6 columns with 2 fixed and 1 sum column give 3.
                        TotalCols = MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - QueryTableResult.FixedColumnCount

                        .Cols.Count = QueryTableResult.FixedColumnCount + TotalCols
                        .Rows.Count = QueryTableResult.FixedRowCount + TotalRows

                        .Cols.Fixed = QueryTableResult.FixedColumnCount
                        .Rows.Fixed = QueryTableResult.FixedRowCount

                        mvarFixedColumnCount = QueryTableResult.FixedColumnCount 'retrieve from GridColumn Field Properties.. (TotalColumn Counter)
                        mvarFixedRowCount = QueryTableResult.FixedRowCount           'retrieve from GridRow Field Properties.. (TotalColumn Counter)
                        mvarColumnCount = TotalCols
                        mvarRowCount = TotalRows
                        ''
                        '' create a grid row.
                        ''
                        Dim RowCounterTarget As Integer = QueryTableResult.FixedRowCount
                        ' ColCounterTarget restarts at FixedColumnCount for every source row, and
                        ' RowCounterTarget advances only when the row produced at least one copied
                        ' cell (HasMeasureValue), so rows of other measures leave no gaps in the
                        ' target.
                        Dim ColCounterTarget As Integer = QueryTableResult.FixedColumnCount

                        For RowCounterOrigin As Integer = QueryTableResult.FixedRowCount To MySourceGrid.Rows.Count - QueryTableResult.SumRowCount - 1
                            ColCounterTarget = QueryTableResult.FixedColumnCount
                            HasMeasureValue = False

                            For ColCounterOrigin As Integer = QueryTableResult.FixedColumnCount To MySourceGrid.Cols.Count - QueryTableResult.SumColumnCount - 1

                                Dim st As QueryStaticReportCell = Nothing
                                Dim Measure As QueryMeasure = Nothing

                                If MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin) IsNot Nothing AndAlso MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin).GetType Is GetType(QueryStaticReportCell) Then
                                    st = CType(MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin), QueryStaticReportCell)
                                End If
                                If st IsNot Nothing Then
                                    Measure = QueryTableResult.GetFastQueryMeasure(MySourceGrid, RowCounterOrigin, ColCounterOrigin)
                                End If

                                If Measure IsNot Nothing AndAlso Measure.MeasureName.Equals(MyMeasure.MeasureName) AndAlso Measure.IsNumeric Then
                                    ''
                                    ''Get Changes
                                    ''
                                    If MyTargetGrid(RowCounterTarget, 0) Is Nothing Then '' set defaults
                                        ' An empty cell in target column 0 marks a target row
                                        ' still without headers; the source row's fixed-column
                                        ' cells, each with value, style and UserData, are copied
                                        ' into it the first time a value lands in that row.
                                        For copyirng_counter As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                                            .Item(RowCounterTarget, copyirng_counter) = MySourceGrid(RowCounterOrigin, copyirng_counter)
                                            .SetCellStyle(RowCounterTarget, copyirng_counter, MySourceGrid.GetCellStyle(RowCounterOrigin, copyirng_counter))
                                            .SetUserData(RowCounterTarget, copyirng_counter, MySourceGrid.GetUserData(RowCounterOrigin, copyirng_counter))
                                        Next
                                    End If
                                    ' This copy is not wrapped in a try block, and the data
                                    ' style's Format is not reassigned in this branch, so the
                                    ' style keeps the format carried by the chosen DataStyle.
                                    .Item(RowCounterTarget, ColCounterTarget) = st.CellValue
                                    .SetUserData(RowCounterTarget, ColCounterTarget, MySourceGrid.GetUserData(RowCounterOrigin, ColCounterOrigin))
                                    .SetCellStyle(RowCounterTarget, ColCounterTarget, TargetGridDataCellStyle)
                                    ''
                                    '' Use Grade A As a Parameter For Coloring
                                    '' id Not Set it is OK
                                    ''
                                    If Me.StaticABCAnalysisMeasure IsNot Nothing Then Me.StaticABCAnalysisMeasure.AddRangeCell(MyTargetGrid, RowCounterTarget, ColCounterTarget, .GetUserData(RowCounterTarget, ColCounterTarget))

                                    ''don't forget to copy fixed column headers.
                                    If HasMeasureValue = False Then
                                        ' The flag turns true on the first copied cell of the row
                                        ' and stays true for the rest of that row.
                                        HasMeasureValue = True
                                    End If
                                    ColCounterTarget += 1
                                End If
                            Next

                            If HasMeasureValue Then
                                RowCounterTarget += 1
                            End If
                        Next
                        ''
                        '' copy fixed row headers.
                        ''
                        If QueryTableResult.FixedRowCount > 0 Then
                            ' Column headers are copied from the source's fixed rows for data
                            ' columns FixedColumnCount up to FixedColumnCount + ColumnCount - 1,
                            ' taking target column indices equal to the source's.
                            For RowCounter As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                For ColCounter As Integer = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                    .Item(RowCounter, ColCounter) = MySourceGrid(RowCounter, ColCounter)
                                    .SetCellStyle(RowCounter, ColCounter, MySourceGrid.GetCellStyle(RowCounter, ColCounter))
                                    .SetUserData(RowCounter, ColCounter, MySourceGrid.GetUserData(RowCounter, ColCounter))
                                Next
                            Next
                        End If

                        .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                        ''
                        ''set names and dates to different style
                        ''
                        If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                            ' The corner styling, row height, merging and auto-size steps that
                            ' follow repeat those of the other branch, now applied to the shorter
                            ' target grid.
                            Dim cRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                            If cRange.StyleNew.Equals(TargetGridTableRowHeaderStyle) = False Then
                                cRange.Style = TargetGridTableRowHeaderStyle
                            End If
                        End If


                        ' Header row heights change only when the grid font is shorter than the
                        ' row header font, using that font's height plus 2 pixels.
                        If .Font.Height < TargetGridTableRowHeaderStyle.Font.Height AndAlso QueryTableResult.FixedRowCount > 0 Then
                            For i As Integer = 0 To QueryTableResult.FixedRowCount - 1
                                .Rows(i).Height = TargetGridTableRowHeaderStyle.Font.Height + 2
                            Next
                        End If

                        If .Font.Height < TargetGridTableColumnHeaderStyle.Font.Height AndAlso QueryTableResult.FixedColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                            For i As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = TargetGridTableColumnHeaderStyle.Font.Height + 2
                            Next
                        End If

                        ' As in the other branch, the data style's height runs after the column
                        ' header step and only when its font is also taller than the row header
                        ' font.
                        If .Font.Height < TargetGridDataCellStyle.Font.Height AndAlso TargetGridDataCellStyle.Font.Height > TargetGridTableRowHeaderStyle.Font.Height AndAlso QueryTableResult.ColumnCount > 0 AndAlso QueryTableResult.RowCount > 0 Then
                            For i As Integer = QueryTableResult.FixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = TargetGridDataCellStyle.Font.Height + 2
                            Next
                        End If

                        ' Only fixed cells can merge, and every fixed row and column is enabled so
                        ' adjacent equal header labels merge.
                        .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                        For i As Integer = 0 To .Cols.Fixed - 1
                            CType(.Cols(i), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
                        Next

                        For i As Integer = 0 To .Rows.Fixed - 1
                            CType(.Rows(i), C1.Win.C1FlexGrid.RowCol).AllowMerging = True
                        Next

                        ' Columns are auto-sized once all content is in place, then Redraw is
                        ' switched back on so the finished grid paints once.
                        For i As Integer = 0 To .Cols.Count - 1
                            .AutoSizeCol(i)
                        Next
                        .Redraw = True
                    End With
            End Select

        End Sub

    End Class
End Namespace
