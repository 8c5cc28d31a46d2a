' Fills a C1FlexGrid with the cells of a static query result and then applies the result's display
' options. ShowQueryResultsData sizes the grid from the stored row, column and fixed counts and
' builds the header and data styles. It writes values either with KPI status and trend images or
' as text with per-measure format strings, then sets column types and merging and calls
' ShowQueryTableResult_Finalize. The finalizer runs a fixed sequence of optional steps driven by
' the class's flags; paired applied/needs-reset flags make repeated refreshes apply or undo blank
' hiding and hierarchy captions once. The rest re-merges a grid or edits the hierarchy style
' collection.
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Windows.Forms
Imports C1.C1Preview
Imports C1.Win.C1FlexGridPrintable

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult


#Region "The Table property- Props For Table Results"

    ''' <summary>
    ''' Writes the stored result into the grid and styles every data cell. MyIncludeData controls
    ''' whether cell text is written; styles are applied either way. The KPI image lists are both
    ''' needed for the image path; if either is Nothing, KPI measures are shown as ordinary values.
    ''' </summary>
    Private Sub ShowQueryResultsData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional MyIncludeData As Boolean = True, Optional ByRef MyImageList16KPI As ImageList = Nothing, Optional ByRef MyImageList32KPI As ImageList = Nothing)
        Dim columnHeaderStyle As CellStyle
        Dim rowHeaderStyle As CellStyle
        Dim autoSizeColumn As Integer
        Dim dataCol As Integer
        Dim dataRow As Integer
        Dim colIndex As Integer
        Dim rowIndex As Integer
        Dim dataStyle As CellStyle
        Dim gridCol As Integer
        Dim gridRow As Integer
        Dim cell As QueryStaticReportCell
        Dim kpiCellStyle As CellStyle
        Dim statusIndex As Integer
        Dim trendIndex As Integer
        Dim cellStyle As CellStyle
        Dim formatString As String
        Dim measure As QueryMeasure
        Dim gridColumn As Integer

        ' Nothing is done unless column hierarchies exist, so a result that was never loaded
        ' leaves the grid as it is.
        If mvarColumnHeirarchies IsNot Nothing Then
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            With MyGridControl
                ' A tree column of -1 turns off the outline tree. The grid size is the data counts
                ' plus the fixed header counts; for example, 10 data rows under 2 fixed rows give
                ' 12 grid rows.
                .Tree.Column = -1
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount
            End With
            ' The header and data styles are rebuilt on each call, so the cells below always get
            ' fresh style objects.
            ClearSpecificGridStyles(MyGridControl)
            rowHeaderStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            columnHeaderStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            dataStyle = StyleData(MyGridControl, "DataStyle")
            ' Stripe colouring from a previous display is painted over once, and the flag is
            ' cleared so the next refresh skips this repaint.
            If DidWeHaveStripesRow Then
                RepaintRowsAfterStripes_Fast(MyGridControl, columnHeaderStyle)
                DidWeHaveStripesRow = False
            End If
            If DidWeHaveStripesCol Then
                RepaintColsAfterStripes_Fast(MyGridControl, rowHeaderStyle)
                DidWeHaveStripesCol = False
            End If
            Try
                ' The KPI path reads values from mvarDataArray. The plain path reads the cell
                ' objects already stored as user data on the grid.
                If IsKPIdefined AndAlso MyImageList16KPI IsNot Nothing AndAlso MyImageList32KPI IsNot Nothing Then
                    With MyGridControl
                        .Redraw = False
                        gridRow = mvarFixedRowCount
                        ' The data array is offset by the panel's fixed counts, while the grid is
                        ' offset by this result's own fixed counts. Both pairs of indexes advance
                        ' together, so each array cell lands on its matching grid cell.
                        dataRow = mvarQueryStaticReportPanel.FixedRowCount
                        For rowIndex = 0 To mvarRowCount - 1
                            gridCol = mvarFixedColumnCount
                            dataCol = mvarQueryStaticReportPanel.FixedColumnCount
                            For colIndex = 0 To mvarColumnCount - 1
                                cell = Nothing
                                kpiCellStyle = dataStyle
                                If MyIncludeData Then
                                    cell = CType(mvarDataArray.GetValue(dataRow, dataCol), QueryStaticReportCell)
                                    If cell IsNot Nothing Then
                                        ' A style named after the measure caption plus
                                        ' "_MeasureStyle", when the grid has one, replaces the
                                        ' default data style for this cell.
                                        If .Styles(cell.CellMeasureCaption & "_MeasureStyle") IsNot Nothing Then kpiCellStyle = .Styles(cell.CellMeasureCaption & "_MeasureStyle")
                                        ' Only measures flagged as KPI trend or KPI status with a
                                        ' non-null value can get an image. Every other cell falls
                                        ' through to the common rule: formatted text, then raw
                                        ' value, then empty.
                                        If Me.QueryMeasures(cell.CellMeasure) IsNot Nothing AndAlso (Me.QueryMeasures(cell.CellMeasure).IsKPITrend OrElse Me.QueryMeasures(cell.CellMeasure).IsKPIStatus) Then
                                            If Not cell.CellIsNull Then
                                                ' Select Case True takes the first true branch, so a
                                                ' measure flagged as both status and trend is drawn
                                                ' as a status.
                                                Select Case True
                                                    Case Me.QueryMeasures(cell.CellMeasure).IsKPIStatus
                                                        If QueryStaticReportPanel.KPIS.KPIMeasureNameStatus(cell.CellMeasure) IsNot Nothing Then
                                                            ' The cell value is converted to an integer and
                                                            ' mapped to an image index. A result of -1 means no
                                                            ' image matches, and the raw value is shown instead.
                                                            statusIndex = GetStatusIndex32(QueryStaticReportPanel.KPIS.KPIMeasureNameStatus(cell.CellMeasure), CInt(cell.CellValue))
                                                            If statusIndex <> -1 Then
                                                                ' The text is cleared so that only the centred
                                                                ' status image is visible in the cell.
                                                                .Item(gridRow, gridCol) = ""
                                                                .SetCellImage(gridRow, gridCol, MyImageList32KPI.Images(statusIndex))
                                                                kpiCellStyle.ImageAlign = ImageAlignEnum.CenterCenter
                                                            Else
                                                                .Item(gridRow, gridCol) = cell.CellValue
                                                            End If
                                                        Else
                                                            ' When the panel has no KPI status name for this
                                                            ' measure, the cell is shown as ordinary text.
                                                            If cell.CellFormattedValue IsNot Nothing Then
                                                                .Item(gridRow, gridCol) = cell.CellFormattedValue
                                                            ElseIf Not cell.CellIsNull Then
                                                                .Item(gridRow, gridCol) = cell.CellValue
                                                            Else
                                                                .Item(gridRow, gridCol) = ""
                                                            End If
                                                        End If
                                                    Case Me.QueryMeasures(cell.CellMeasure).IsKPITrend
                                                        If QueryStaticReportPanel.KPIS.KPIMeasureNameTrend(cell.CellMeasure) IsNot Nothing Then
                                                            ' Trend values follow the same mapping as status
                                                            ' values, using the trend name and the same 32-pixel
                                                            ' image list.
                                                            trendIndex = GetTrendIndex32(QueryStaticReportPanel.KPIS.KPIMeasureNameTrend(cell.CellMeasure), CInt(cell.CellValue))
                                                            If trendIndex <> -1 Then
                                                                .Item(gridRow, gridCol) = ""
                                                                .SetCellImage(gridRow, gridCol, MyImageList32KPI.Images(trendIndex))
                                                                kpiCellStyle.ImageAlign = ImageAlignEnum.CenterCenter
                                                            Else
                                                                .Item(gridRow, gridCol) = cell.CellValue
                                                            End If
                                                        Else
                                                            If cell.CellFormattedValue IsNot Nothing Then
                                                                .Item(gridRow, gridCol) = cell.CellFormattedValue
                                                            ElseIf Not cell.CellIsNull Then
                                                                .Item(gridRow, gridCol) = cell.CellValue
                                                            Else
                                                                .Item(gridRow, gridCol) = ""
                                                            End If
                                                        End If
                                                    Case Else
                                                        If cell.CellFormattedValue IsNot Nothing Then
                                                            .Item(gridRow, gridCol) = cell.CellFormattedValue
                                                        ElseIf Not cell.CellIsNull Then
                                                            .Item(gridRow, gridCol) = cell.CellValue
                                                        Else
                                                            .Item(gridRow, gridCol) = ""
                                                        End If
                                                End Select
                                            Else
                                                If cell.CellFormattedValue IsNot Nothing Then
                                                    .Item(gridRow, gridCol) = cell.CellFormattedValue
                                                ElseIf Not cell.CellIsNull Then
                                                    .Item(gridRow, gridCol) = cell.CellValue
                                                Else
                                                    .Item(gridRow, gridCol) = ""
                                                End If
                                            End If
                                        Else
                                            If cell.CellFormattedValue IsNot Nothing Then
                                                .Item(gridRow, gridCol) = cell.CellFormattedValue
                                            ElseIf Not cell.CellIsNull Then
                                                .Item(gridRow, gridCol) = cell.CellValue
                                            Else
                                                .Item(gridRow, gridCol) = ""
                                            End If
                                        End If
                                    Else
                                        ' A missing array entry becomes an empty string, so no
                                        ' stale text stays in the cell.
                                        .Item(gridRow, gridCol) = ""
                                    End If
                                End If
                                ' The style is set even when MyIncludeData is False, so a
                                ' style-only refresh still restyles every data cell.
                                .SetCellStyle(gridRow, gridCol, kpiCellStyle)
                                gridCol += 1
                                dataCol += 1
                            Next
                            gridRow += 1
                            dataRow += 1
                        Next
                        ' Only the KPI path autosizes each column, fixed header columns included,
                        ' so that the images fit.
                        For autoSizeColumn = 0 To .Cols.Count - 1
                            .AutoSizeCol(autoSizeColumn)
                        Next
                        .Redraw = True
                    End With
                Else
                    With MyGridControl
                        .Redraw = False
                        gridRow = mvarFixedRowCount
                        dataRow = mvarFixedRowCount
                        formatString = ""
                        ' When MeasureAxisPosition is 0, the loop walks column by column and picks
                        ' one format string per column. Otherwise it walks row by row and picks
                        ' one per row.
                        If MeasureAxisPosition = 0 Then
                            gridCol = mvarFixedColumnCount
                            dataCol = mvarFixedColumnCount
                            For colIndex = 0 To mvarColumnCount - 1
                                gridRow = mvarFixedRowCount
                                dataRow = mvarFixedRowCount
                                cell = Nothing
                                ' The format for the whole column is decided from the cell at the
                                ' first data row of that column.
                                If cell Is Nothing Then cell = CType(MyGridControl.GetUserData(dataRow, dataCol), QueryStaticReportCell)
                                If cell IsNot Nothing Then
                                    If cell IsNot Nothing AndAlso cell.CellMeasure IsNot Nothing Then
                                        ' Measure names are compared without regard to case. Until
                                        ' a match is found, each non-matching measure sets the
                                        ' format from the cell's formatted text: "#,#0.00%" if it
                                        ' contains a percent sign, "#,#0.00" otherwise, or empty.
                                        ' A match then sets FormatStringToUse and stops the scan.
                                        For Each queryMeasureItem As QueryMeasure In Me.QueryMeasures
                                            If queryMeasureItem.MeasureName.ToUpper() = cell.CellMeasure.ToUpper() Then
                                                formatString = queryMeasureItem.FormatStringToUse
                                                Exit For
                                            End If
                                            If cell.CellFormattedValue <> "" Then
                                                If cell.CellFormattedValue.Contains("%") Then
                                                    formatString = "#,#0.00%"
                                                Else
                                                    formatString = "#,#0.00"
                                                End If
                                            Else
                                                formatString = ""
                                            End If
                                        Next
                                    End If
                                End If
                                For rowIndex = 0 To mvarRowCount - 1
                                    cell = Nothing
                                    cellStyle = dataStyle
                                    ' With MyIncludeData False, the existing cell text is kept and
                                    ' only the style below is changed.
                                    If MyIncludeData Then
                                        cell = CType(.GetUserData(dataRow, dataCol), QueryStaticReportCell)
                                        If cell IsNot Nothing Then
                                            ' Formatted text is used unless IsNonFormatedValue is
                                            ' set. In that case the raw value is written, so the
                                            ' column format chosen above controls how it is
                                            ' displayed.
                                            If cell.CellFormattedValue IsNot Nothing AndAlso Not IsNonFormatedValue Then
                                                .Item(gridRow, gridCol) = cell.CellFormattedValue
                                            ElseIf Not cell.CellIsNull Then
                                                .Item(gridRow, gridCol) = cell.CellValue
                                            Else
                                                ' A null value becomes Nothing rather than an empty
                                                ' string, which leaves the cell empty for the
                                                ' numeric column types set later.
                                                .Item(gridRow, gridCol) = Nothing
                                            End If
                                        Else
                                            .Item(gridRow, gridCol) = ""
                                        End If
                                    End If
                                    ' The cell object is fetched again when text was skipped, so
                                    ' the measure style and format still apply.
                                    If cell Is Nothing Then cell = CType(.GetUserData(dataRow, dataCol), QueryStaticReportCell)
                                    If cell IsNot Nothing Then
                                        If .Styles(cell.CellMeasureCaption & "_MeasureStyle") IsNot Nothing Then
                                            cellStyle = .Styles(cell.CellMeasureCaption & "_MeasureStyle")
                                            ' The format chosen for this column is set on either
                                            ' the measure's own style or the default data style.
                                            cellStyle.Format = formatString
                                        Else
                                            cellStyle.Format = formatString
                                        End If
                                    End If
                                    .SetCellStyle(gridRow, gridCol, cellStyle)
                                    gridRow += 1
                                    dataRow += 1
                                Next
                                gridCol += 1
                                dataCol += 1
                            Next
                        Else
                            gridCol = mvarFixedColumnCount
                            dataCol = mvarFixedColumnCount
                            For rowIndex = 0 To mvarRowCount - 1
                                gridCol = mvarFixedColumnCount
                                dataCol = mvarFixedColumnCount
                                cell = Nothing
                                ' In row-major layout, the format for the whole row is decided
                                ' from the cell in the row's first data column. dataRow is not
                                ' reset per row here, so it follows the current row.
                                If cell Is Nothing Then cell = CType(MyGridControl.GetUserData(dataRow, dataCol), QueryStaticReportCell)
                                If cell IsNot Nothing Then
                                    If cell IsNot Nothing AndAlso cell.CellMeasure IsNot Nothing Then
                                        For Each queryMeasureItem As QueryMeasure In Me.QueryMeasures
                                            If queryMeasureItem.MeasureName.ToUpper() = cell.CellMeasure.ToUpper() Then
                                                formatString = queryMeasureItem.FormatStringToUse
                                                Exit For
                                            End If
                                            If cell.CellFormattedValue <> "" Then
                                                If cell.CellFormattedValue.Contains("%") Then
                                                    formatString = "#,#0.00%"
                                                Else
                                                    formatString = "#,#0.00"
                                                End If
                                            Else
                                                formatString = ""
                                            End If
                                        Next
                                    End If
                                End If
                                For colIndex = 0 To mvarColumnCount - 1
                                    cell = Nothing
                                    cellStyle = dataStyle
                                    If MyIncludeData Then
                                        cell = CType(.GetUserData(dataRow, dataCol), QueryStaticReportCell)
                                        If cell IsNot Nothing Then
                                            If cell.CellFormattedValue IsNot Nothing AndAlso Not IsNonFormatedValue Then
                                                .Item(gridRow, gridCol) = cell.CellFormattedValue
                                            ElseIf Not cell.CellIsNull Then
                                                .Item(gridRow, gridCol) = cell.CellValue
                                            Else
                                                .Item(gridRow, gridCol) = Nothing
                                            End If
                                        Else
                                            .Item(gridRow, gridCol) = ""
                                        End If
                                    End If
                                    If cell Is Nothing Then cell = CType(.GetUserData(dataRow, dataCol), QueryStaticReportCell)
                                    If cell IsNot Nothing Then
                                        If .Styles(cell.CellMeasureCaption & "_MeasureStyle") IsNot Nothing Then
                                            cellStyle = .Styles(cell.CellMeasureCaption & "_MeasureStyle")
                                            cellStyle.Format = formatString
                                        Else
                                            cellStyle.Format = formatString
                                        End If
                                    End If
                                    .SetCellStyle(gridRow, gridCol, cellStyle)
                                    gridCol += 1
                                    dataCol += 1
                                Next
                                gridRow += 1
                                dataRow += 1
                            Next
                        End If
                        .Redraw = True
                    End With
                End If
                ' In the column layout, each data column gets a data type from the measure found
                ' at its first data row. A numeric measure or no measure gives Decimal, using the
                ' measure's original format or "n". A non-numeric measure gives String with no
                ' format.
                If MeasureAxisPosition = 0 Then
                    measure = Nothing
                    For gridColumn = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                        measure = GetFastQueryMeasure(MyGridControl, mvarFixedRowCount, gridColumn)
                        If measure Is Nothing OrElse measure.IsNumeric Then
                            If measure IsNot Nothing Then
                                MyGridControl.Cols(gridColumn).Format = measure.FormatStringOriginal
                                MyGridControl.Cols(gridColumn).DataType = GetType(Decimal)
                            Else
                                MyGridControl.Cols(gridColumn).Format = "n"
                                MyGridControl.Cols(gridColumn).DataType = GetType(Decimal)
                            End If
                        Else
                            MyGridControl.Cols(gridColumn).Format = ""
                            MyGridControl.Cols(gridColumn).DataType = GetType(String)
                        End If
                    Next
                End If
                ' Merging is set up before finalizing, and AutoSearch then starts typed-text
                ' searches from the cursor position.
                AllowMerge(MyGridControl)
                ShowQueryTableResult_Finalize(MyGridControl)
                MyGridControl.AutoSearch = AutoSearchEnum.FromCursor
            Catch ex As Exception
                ' Any failure while filling is passed to the shared error reporter, and the method
                ' goes on to switch drawing back on.
                GarroTix.Orion.Utility.E(ex)
            End Try
            ' This runs even after a reported exception, so a failure part way through filling
            ' never leaves drawing switched off.
            MyGridControl.Redraw = True
        End If
    End Sub

    ''' <summary>
    ''' Re-applies merging and autosizes rows and columns on a grid that is already filled, without
    ''' rewriting cell values. Any exception is caught and ignored.
    ''' </summary>
    Public Sub DisplayMergeUnmerge(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional MyIncludeData As Boolean = False)
        Try
            MyGridControl.Redraw = False
            AllowMerge(MyGridControl)
            AutoSizeRandC(MyGridControl)
            MyGridControl.Redraw = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Row and column colours are applied in reversed order when the axes are swapped. The colours
    ''' tied to the same logical direction therefore keep the same precedence after a swap.
    ''' </summary>
    Private Sub RowColumnColorsFinalize(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        If DoIHaveSwapedAxes Then
            If DoIHaveRowColors Then SetTableExtendedTableProperties_SetRowColors(MyGridControl)
            If DoIHaveColumnColors Then SetTableExtendedTableProperties_SetColumnColors(MyGridControl)
        Else
            If DoIHaveColumnColors Then SetTableExtendedTableProperties_SetColumnColors(MyGridControl)
            If DoIHaveRowColors Then SetTableExtendedTableProperties_SetRowColors(MyGridControl)
        End If
    End Sub

    ''' <summary>
    ''' Applies all optional display settings to a filled grid, in a fixed order. Settings applied
    ''' later, such as bars, zero replacement and wrapping, act on the grid as the earlier steps
    ''' left it. Any exception is reported and stops the remaining steps.
    ''' </summary>
    Public Sub ShowQueryTableResult_Finalize(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        Try

            ' Column filters are switched on only when MeasureAxisPosition is 0; in any other
            ' layout they are switched off.
            If MeasureAxisPosition <> 0 Then SetFiltersOnGridOff(MyGridControl) Else SetFiltersOnGridOn(MyGridControl)

            If DoIHaveUserGroups Then SetTableExtendedTableProperties_SetUserGroups(MyGridControl)
            If DoIHaveRowNumbers Then SetTableExtendedTableProperties_SetRowNumbers(MyGridControl)
            ' Column numbers are added only when ResultsMode is something other than None.
            If DoIHaveColNumbers AndAlso ResultsMode <> GridResultsModeEnum.None Then SetTableExtendedTableProperties_SetColNumbers(MyGridControl)
            If DoIhaveNewColumnsOrder Then SetTableExtendedTableProperties_SetNewColumnOrders(MyGridControl)

            ' bColorizeRowsColsFirst decides whether row and column colours are applied before or
            ' after the range and exception highlighting.
            If Not bColorizeRowsColsFirst Then
                RowColumnColorsFinalize(MyGridControl)
                ' Ranges are drawn only if the option is on and at least one range exists, so a
                ' RangeNumber of 0 skips them.
                If DoIHaveRanges AndAlso RangeNumber > 0 Then DisplayRanges(MyGridControl, False)
                If IsExceptionDefined Then DisplayExceptions(MyGridControl, False)
            Else
                If DoIHaveRanges AndAlso RangeNumber > 0 Then DisplayRanges(MyGridControl, False)
                If IsExceptionDefined Then DisplayExceptions(MyGridControl, False)
                RowColumnColorsFinalize(MyGridControl)
            End If


            ' Blank columns are hidden only once. The needs-reset flag records that they were
            ' applied, so a later refresh with the option still on does not apply them again.
            If bIsBlanksColumns AndAlso Not bBlanksColumnNeedReset Then
                DisplayColumnBlanks(MyGridControl, False)
                bBlanksColumnNeedReset = True
            End If

            If bIsBlanksRow AndAlso Not bBlanksRowNeedReset Then
                DisplayRowBlanks(MyGridControl, False)
                bBlanksRowNeedReset = True
            End If

            ' When the option has been turned off but blanks were applied before, they are reset
            ' once and the flag is cleared.
            If Not bIsBlanksColumns AndAlso bBlanksColumnNeedReset Then
                DisplayColumnBlanksReset(MyGridControl, False)
                bBlanksColumnNeedReset = False
            End If

            If Not bIsBlanksRow AndAlso bBlanksRowNeedReset Then
                DisplayRowBlanksReset(MyGridControl, False)
                bBlanksRowNeedReset = False
            End If

            ' AndAlso binds tighter than Or, so this reads as (short names on and not yet applied)
            ' or the hierarchy caption changed. A caption change alone therefore re-applies the
            ' captions.
            If bIsShortHierarchyName AndAlso Not bHeadersNeedReset Or DoIHierarchyChangedCaption Then
                DisplayHierarchyCaption(MyGridControl, False)
                bHeadersNeedReset = True
            End If

            ' Full hierarchy captions are restored only if short names had been applied and the
            ' option is now off.
            If Not bIsShortHierarchyName AndAlso bHeadersNeedReset Then
                DisplayHierarchyCaptionReset(MyGridControl, False)
                bHeadersNeedReset = False
            End If

            If DoWeHaveRowheight Then SetTableExtendedTableProperties_SetRowHeight(MyGridControl)
            If DoWeHaveHidenColsList Then SetTableExtendedTableProperties_HideColumns(MyGridControl)
            If ColapsExpandExtraColumns Then SetTableExtendedTableProperties_ColapsExpandExtraColumns(MyGridControl)
            If bDoIHaveMergedRowsMode Then
            End If

            If DoWeHaveHierarchyStyleCollection Then SetHierarchyStyles(MyGridControl)
            ' Without an explicit frozen count, the frozen columns are the result's fixed columns
            ' beyond the grid's own fixed columns. For example, with FixedColumnCount 3 and
            ' Cols.Fixed 1, 2 columns are frozen.
            If DoWeFrozenColumns Then
                MyGridControl.Cols.Frozen = NumberOfFrozenColumns
            Else
                MyGridControl.Cols.Frozen = FixedColumnCount - MyGridControl.Cols.Fixed
            End If
            If bDoWeHaveBars Then ShowBarsOnTheGrid(MyGridControl)


            ' Zero replacement runs after bars and the other layout steps, so it acts on the final
            ' cell contents.
            If IsItReplaceNULLwithZeros Then DisplayZerosInsteadNULLs(MyGridControl, False)

            ' These settings run on every finalize, whatever the option flags are.
            SetHeaderRowHeight(MyGridControl, False)
            SetFilterViewExcelMode(MyGridControl)
            SetGridClipBoard(MyGridControl, True)
            SetColumnWrap(MyGridControl, ColumnWrap)
            SetRowWrap(MyGridControl, RowWrap)
            ' An optional background picture is stretched to fill the grid.
            If IsItStilSaSlikom_Tablica Then
                MyGridControl.BackgroundImage = StilSaSlikom_Slika_Tablica
                MyGridControl.BackgroundImageLayout = ImageLayout.Stretch
            End If
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)

        End Try
    End Sub

#End Region

#Region "The Properties Section"

#Region "HierarchyStyleCollection"
#End Region

#Region "HidenColumns"

#End Region

#Region "IsItReplaceNULLwithZeros"

#End Region

#Region "ColapsExpandExtraColumns"

#End Region

#Region "SetRowsHeight"

#End Region

#Region "NewColumnsOrder"

#End Region

#End Region

#Region "The Quick Format Rows,Columns Section"

#End Region

#Region "The SwapAxes- Turn to vertical from horizontal"

#End Region

#Region "And the rest: RowWrap,ColumnWrap, UserGroups,Numbers..."

#End Region

#Region "Hierarchy style control section"

    ''' <summary>
    ''' Empties HierarchyStyleCollection. Only the stored collection changes here; the grid argument
    ''' is not read.
    ''' </summary>
    Public Sub ClearHierarchyStyles(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        HierarchyStyleCollection.Clear()
    End Sub

    ''' <summary>
    ''' Removes the stored style for one hierarchy, keyed by its unique name. If the hierarchy has
    ''' no stored style, nothing happens.
    ''' </summary>
    Public Sub ClearHierarchyStyle(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, hh As QueryStaticReportHierarchy)
        If HierarchyStyleCollection.ContainsKey(hh.HierarchyUniqueName) Then HierarchyStyleCollection.Remove(hh.HierarchyUniqueName)
    End Sub

#End Region

#Region "Fixed Rows/Columns"

#End Region

#Region "The MeasureAxisPosition"

#Region "MeasureMoveOnRowsPosition Properties"

#End Region
#End Region

End Class
End Namespace
