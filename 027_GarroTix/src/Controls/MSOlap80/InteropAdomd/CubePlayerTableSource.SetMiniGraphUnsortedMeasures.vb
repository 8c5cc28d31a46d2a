' Lays out the query result grid for mini-graph display: it merges header and data cells around
' the configured measures, creates chart renderers for the merged groups, loads their data, then
' sets column widths and row heights. A full rebuild reads the configurations into a lookup keyed
' by measure name and a map from grid column to measure. It records the grid's own header merges
' and picks one merge strategy from the header level rows, the axis the measures lie on and the
' contents of MeasureMap. Renderers are placed at the top-left cell of each merged range,
' collected into one list and loaded in a single MiniGraph_DataLoad call. Column widths are then
' read back from the renderer found in each column's first data row. The sizing, row height and
' filtering steps at the end run on both the full rebuild and the reconfigure path.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.MiniGraph
Imports C1.Win.C1FlexGrid
Imports GarroTix.Orion


Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "MiniGraph"

        ''' <summary>
        ''' Merges header and data cells for the configured measures, creates a renderer per merged
        ''' cell group, then sizes columns and rows. With bSamoRendaj False the whole layout is
        ''' rebuilt. With True, only existing renderers are reconfigured before sizing.
        ''' </summary>
        Private Sub SetMiniGraph_DoNotSortMeasures(ByVal measureDisplayTypes As List(Of IMiniGraphConfiguration), Optional ByVal bSamoRendaj As Boolean = False)
            ' The many CType casts of UserData to Member assume that the chosen header cells hold
            ' Member objects. A cell holding anything else makes the cast throw, and the layout
            ' then stops at the handler below with the merges made so far left in the grid.
            Try

                ' Maps a grid column name to the unique name of the configured measure shown in
                ' it. It is filled only on a full rebuild with measures on columns, and only the
                ' MergeRows pass for columns reads it.
                Dim colMeasure As New Dictionary(Of String, String)
                ' Set when measures lie on rows (MeasuresAxisPosition 1). It selects the row-wise
                ' MergeRows pass near the end instead of the column-wise one.
                Dim bUseRowMeasures As Boolean = False

                ' flex and GridQueryControl name the same grid object; both names are used below.
                Dim flex As C1FlexGrid = GridQueryControl

                ' Keyed by the "measure" value of each configuration. Every merge decision below
                ' looks up MergeColumns or MergeRows here, so a measure without a configuration is
                ' never merged.
                Dim miniGraphHashTable As New Dictionary(Of String, IMiniGraphConfiguration)
                ' Holds the grid column names that MeasureMap lists for one measure, or the names
                ' of all data columns when none are mapped.
                Dim measures As List(Of String)

                ' Column index of the fixed column that holds measure members when measures lie on
                ' rows. It stays -1 when no column matches, and the row-wise MergeRows pass reads
                ' the merged range at this column.
                Dim fDropPosition As Integer = -1

                ' Counts the configurations read. Zero after reading means no mini-graphs and
                ' takes the plain-grid exit.
                Dim cRowColSpan As Integer = 0

                ' Receives a clone of one configuration per created renderer, so each renderer
                ' gets its own Coordinates.
                Dim config As IMiniGraphConfiguration

                Dim i As Integer

                ' cr is reused for header spans, data-row spans and row header groups. Several
                ' passes read its columns after reassigning it, so at any point it holds the range
                ' assigned last.
                Dim mergeCellRangeMeasuresPosition As CellRange
                Dim cr As CellRange
                Dim cpRange As CellRange
                ' Row counter for several loops. Some loops also assign it inside the body to jump
                ' over a merged group.
                Dim lay As Integer
                Dim iRow As Integer
                Dim iCol As Integer

                Dim uniqueColumnName As String
                Dim strMeasureName As String
                Dim measure_column As Integer
                Dim current_member_unique_name As String
                Dim currentMemberUniqueName As String

                ' Holds the renderer created last. Each new renderer also goes into
                ' renderersToFill for the single data load.
                Dim lastLevelRenderer As IGraphRenderer

                ' Row of the lowest level header, which gets the per-measure merges; -1 until
                ' found.
                Dim iRow2render_levelLast_firstRow As Integer
                ' Starts as an index into the level list, then holds the row of the level above
                ' the lowest one; -1 means there is none.
                Dim iRow2render_levelLast_lastRow As Integer
                ' First column of the span being built while scanning header columns for
                ' boundaries.
                Dim iCol2render_singleMeasure_firstCol As Integer

                Dim levelPair As KeyValuePair(Of String, Integer)
                ' QueryMeasure found by a measure unique name. Its Display flags decide whether a
                ' span in the multi-level cases may merge at all.
                Dim rangeMeasureLevels As QueryMeasure
                Dim cRangeMeasureLevels As QueryMeasure

                ' Last header row index that the caption restore visits.
                Dim iRow2render_fixedLast As Integer
                Dim iRow2render_countboxes_last As Integer
                Dim iCol2render_lastcolumn As Integer
                Dim iRowCount As Integer
                Dim iColCount As Integer

                Dim strMeasureFormat As String

                Dim strMeasureLevel As String
                Dim strMeasureCaption As String

                Dim bologlc As Boolean
                Dim strFastQueryMeasure As String

                Dim bFirstColumn As Boolean

                Dim iColMerge_firstCol As Integer

                ' Header row that level names or upper-level members are read from. Each case
                ' below sets it again before use.
                Dim iRow2render_names As Integer

                Dim bFirstCell As Boolean

                ' Marks a column that starts a new group, either through a change of measure or
                ' through a change of upper-level member.
                Dim bFirstColumnCell As Boolean
                ' Marks the last data column before the sum columns, which closes the last group.
                Dim bLastColumnCell As Boolean

                ' Measure unique name of the group being built and of the current column in the
                ' multi-level case for measures on columns.
                Dim dblSecondColumnMemberInfo_sumLevel As String
                Dim dblSecondColumnMemberInfo_sumName As String
                ' The same pair for the multi-level case with measures on rows.
                Dim dblsecondcolmembinfo_sumLevel As String
                Dim dblsecondcolmembinfo_sumName As String

                ' First fixed column that the corner merge and the downward row header merge
                ' touch.
                Dim iCol2_startcorrection As Integer
                Dim i2 As Integer

                ' Renderer found in the first data row of a column during sizing. When it is
                ' Nothing, the column is autosized instead.
                Dim varMiniGraph_Renderer As IGraphRenderer
                Dim bAutoWidth As Boolean
                Dim dwidth As Decimal
                Dim dMaxValue As Double
                Dim LongestMeasureString As String
                Dim longestString As String
                Dim iFirstHeaderRow As Integer
                Dim colPosition2 As Integer
                ' Size of the widest text found for a column. Only its Width is used.
                Dim measureWidth As System.Drawing.SizeF
                Dim LegendWidth As Integer

                ' These are the last data row and column before the sum rows and columns. Example:
                ' 20 rows with 2 sum rows give row 17. The counts also subtract the grid
                ' corrections, and zero data rows or columns ends the method before the grid is
                ' changed.
                iRow2render_countboxes_last = flex.Rows.Count - 1 - QueryTableResult.SumRowCount
                iCol2render_lastcolumn = flex.Cols.Count - 1 - QueryTableResult.SumColumnCount
                ' The corrections are subtracted only for this emptiness test. The bounds above,
                ' which all later loops use, keep them.
                iRowCount = flex.Rows.Count - 1 - QueryTableResult.SumRowCount - GridRowNumberCorrection
                iColCount = flex.Cols.Count - 1 - QueryTableResult.SumColumnCount - GridColumnNumberCorrection

                ' Returning here skips EnumerateMeasures and leaves the renderers, the merges and
                ' Redraw as they were.
                If iColCount = 0 Or iRowCount = 0 Then
                    Exit Sub
                End If

                ' Called on both paths before any measure lookup below.
                EnumerateMeasures(True)


                ' Full rebuild. Everything up to the matching Else runs only when bSamoRendaj is
                ' False.
                If bSamoRendaj = False Then


                    ' Renderers are cleared only on a full rebuild. The bSamoRendaj path below
                    ' updates the renderers kept in varMiniGraph.Renderers.
                    varMiniGraph.Clear()


                    ' Because this exit comes after the Clear, leaving graphic mode leaves no
                    ' renderers behind.
                    If mvarResultsMode <> GridResultsModeEnum.gremGraphic Then Exit Sub

                    ' Called only after graphic mode has been confirmed.
                    PrepareMeasureStyles()

                    If QueryTableResult.MeasuresAxisPosition = 1 Then bUseRowMeasures = True

                    ' A Nothing list leaves cRowColSpan at 0, which later leads to the plain-grid
                    ' exit.
                    If Not (measureDisplayTypes Is Nothing) Then
                        For Each minigraphConfig In measureDisplayTypes
                            ' The same string is compared below with member UniqueName values and
                            ' with QueryMeasure.MeasureName, so it must be written the way both of
                            ' them write it.
                            uniqueColumnName = minigraphConfig.GetValue(Of String)("measure")
                            ' A second configuration for the same measure, or a column already
                            ' mapped, makes Dictionary.Add throw. The outer handler then ends the
                            ' method before Redraw is switched off.
                            miniGraphHashTable.Add(uniqueColumnName, minigraphConfig)
                            cRowColSpan += 1

                            ' True only when the measure is in MeasureMap and measures lie on
                            ' columns (MeasuresAxisPosition 0). cRowColSpan still counts every
                            ' configuration.
                            If Not (MeasureMap.ContainsKey(uniqueColumnName) = False _
                                Or QueryTableResult.MeasuresAxisPosition <> 0) Then

                                ' Each entry is a grid column name, and later code uses it as
                                ' flex.Cols(name).
                                measures = MeasureMap(uniqueColumnName)
                                For Each measureColumn In measures
                                    colMeasure.Add(measureColumn, uniqueColumnName)
                                Next
                            End If
                        Next

                    End If

                    ' Merges are dropped and merging is off while columns are auto-sized, so
                    ' widths come from single cells. Redraw stays off until one of the exits below
                    ' turns it back on.
                    flex.MergedRanges.Clear()

                    flex.AllowMerging = AllowMergingEnum.None
                    flex.Redraw = False
                    ' Hidden columns are shown again so that every column takes part in sizing.
                    ' Columns covered by a merge later get width 0 instead of being hidden.
                    For lay = 0 To flex.Cols.Count - 1
                        flex.Cols(lay).Visible = True
                    Next

                    ' Sizes columns by the header rows and the first data row only.
                    flex.AutoSizeCols(0, 0, GridQueryControl.Rows.Fixed, iCol2render_lastcolumn, 0, AutoSizeFlags.None)

                    ' When every row is fixed, the loop stops at the last row instead of one past
                    ' it. Example: 3 fixed rows out of 3 gives 2.
                    iRow2render_fixedLast = flex.Rows.Fixed
                    If flex.Rows.Fixed = flex.Rows.Count Then iRow2render_fixedLast -= 1

                    ' Header cells holding a Member get their caption back, replacing any merged
                    ' label written by an earlier pass. Unchanged text is not rewritten.
                    If QueryTableResult.MeasuresAxisPosition = 0 Then
                        ' Because iRow2render_fixedLast normally equals Rows.Fixed, the loop also
                        ' visits the first data row. Example: 2 fixed rows out of 10 give rows 0
                        ' to 2.
                        For iRow = 0 To iRow2render_fixedLast
                            For iCol = Me.FixedColumnCount To iCol2render_lastcolumn
                                Dim cellData = flex.GetUserData(iRow, iCol)
                                If TypeOf (cellData) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                    strMeasureFormat = CType(cellData, Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                    If flex(iRow, iCol).ToString() <> strMeasureFormat Then
                                        flex(iRow, iCol) = strMeasureFormat
                                    End If
                                End If
                            Next
                        Next
                    End If

                    ' FixedOnly holds only until the choice below. The plain-grid exit sets Free,
                    ' and the chart path sets Custom.
                    flex.AllowMerging = AllowMergingEnum.FixedOnly

                    ' Without any configuration the grid shows plain values with free merging.
                    If cRowColSpan < 1 Then

                        ' Free merging lets the grid merge equal neighbouring cells by itself,
                        ' since no custom ranges exist on this exit.
                        flex.AllowMerging = AllowMergingEnum.Free
                        flex.AutoSizeCols()
                        flex.AutoSizeRows()
                        flex.Redraw = True
                        Exit Sub
                    End If


                    ' Over 20000 result cells the user may decline, and the grid is then sized and
                    ' shown without charts.
                    If QueryTableResult.RowCount * QueryTableResult.ColumnCount > 20000 Then
                        ' Only the answer No returns. Yes continues with the full chart layout.
                        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0028_20000_CELLS & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0028_20000_CELLS_1 & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                            ' On this exit merging stays FixedOnly, MergedRanges stays empty and
                            ' rows keep their height.
                            flex.AutoSizeCols()
                            flex.Redraw = True
                            Exit Sub
                        End If

                    End If

                    ' Progress text sent through OnPropertyChanged before the merge work begins.
                    OnPropertyChanged(PropertyEnum.ProgressStatusMessage, _
                        String.Concat(My.Resources.CubePlayerLocalization.Z0029_PREPARING_MINIGRAPHS, ".") _
                    )

                    ' Only the second assignment holds, so rows cannot be resized until the final
                    ' line of the method.
                    flex.AllowResizing = AllowResizingEnum.Both
                    flex.AllowResizing = AllowResizingEnum.Columns


                    ' Cell-range selection with no focus rectangle stays in effect after the
                    ' method returns.
                    flex.SelectionMode = SelectionModeEnum.CellRange
                    flex.FocusRect = FocusRectEnum.None

                    ' From here on, only ranges placed in MergedRanges are merged, so every merge
                    ' below must be added on purpose.
                    flex.AllowMerging = AllowMergingEnum.Custom


                    flex.MergedRanges.Clear()

                    ' Finds the first fixed column (0 to FixedColumnCount) whose first data row
                    ' holds a member of the measures hierarchy. The compare ignores case, and the
                    ' "." suffix stops a hierarchy whose name merely starts with measuresHUn from
                    ' matching. fDropPosition stays -1 if no column matches.
                    If QueryTableResult.MeasuresAxisPosition = 1 Then
                        ' The range includes FixedColumnCount itself, so the first data column is
                        ' checked as well. Example: FixedColumnCount 2 checks columns 0, 1 and 2.
                        For measure_column = 0 To FixedColumnCount

                            ' Only the first data row is read, so the measures column is taken
                            ' from that row alone.
                            Dim cellData = flex.GetUserData(flex.Rows.Fixed, measure_column)

                            If TypeOf (cellData) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                If CType(cellData, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName.ToLower().StartsWith(Me.measuresHUn.ToLower() + ".") Then


                                    fDropPosition = measure_column


                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Holds header ranges to re-add after the switch to Custom merging.
                    Dim iEnterableMeasuresSequences As New List(Of CellRange)
                    ' Pairs the level name of each header level row with its row number, in row
                    ' order.
                    Dim iMeasuresHierarhyDistances As New List(Of KeyValuePair(Of String, Integer))


                    iRow2render_levelLast_firstRow = -1
                    iRow2render_levelLast_lastRow = -1
                    iCol2render_singleMeasure_firstCol = -1

                    bologlc = False

                    ' Collects header rows other than MeasuresRow whose first data column holds a
                    ' Member, from top to bottom. The last entry is the lowest level row.
                    For iRow = 0 To flex.Rows.Fixed - 1
                        ' The measures row is skipped, so measure members never count as a level.
                        If iRow <> Me.MeasuresRow Then
                            Dim cellData = flex.GetUserData(iRow, Me.FixedColumnCount)

                            If TypeOf (cellData) Is Microsoft.AnalysisServices.AdomdClient.Member Then

                                iMeasuresHierarhyDistances.Add(New KeyValuePair(Of String, Integer) _
                                    (CType(cellData, Microsoft.AnalysisServices.AdomdClient.Member).LevelName, iRow))

                            End If
                        End If
                    Next


                    ' With MeasuresRow set, lastRow first lands on the same entry as firstRow;
                    ' with MeasuresRow -1 it is -1. The checks against MeasuresRow below set both
                    ' again.
                    If iMeasuresHierarhyDistances.Count > 0 Then
                        ' The last entry is the lowest level header row.
                        levelPair = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1)
                        iRow2render_levelLast_firstRow = levelPair.Value

                        iRow2render_levelLast_lastRow = iMeasuresHierarhyDistances.Count
                        If MeasuresRow > -1 Then
                            iRow2render_levelLast_lastRow -= 1
                        Else
                            If MeasuresRow = -1 Then
                                iRow2render_levelLast_lastRow = -1
                            Else
                                iRow2render_levelLast_lastRow -= 0
                            End If
                        End If

                        If iRow2render_levelLast_lastRow = -1 Then
                        Else
                            ' Turns the entry index into a row number. Example: level rows 1 and 2
                            ' with MeasuresRow 0 give Count 2, then index 1, then row 2.
                            levelPair = iMeasuresHierarhyDistances(iRow2render_levelLast_lastRow)
                            iRow2render_levelLast_lastRow = levelPair.Value
                        End If
                    End If

                    ' GetMergedRange is read while merging is FixedOnly, so it returns the grid's
                    ' automatic merges of equal header cells. These ranges are stored and re-added
                    ' after the switch to Custom, which keeps them. The lowest level row is left
                    ' out so it can be merged per measure below.
                    flex.AllowMerging = AllowMergingEnum.FixedOnly
                    ' Each header cell adds its range, so a span covering three columns is stored
                    ' three times. A cell that is not merged adds its own single-cell range.
                    For iRow = 0 To flex.Rows.Fixed - 1
                        If iRow <> iRow2render_levelLast_firstRow Then
                            For iCol = Me.FixedColumnCount To iCol2render_lastcolumn
                                cr = flex.GetMergedRange(iRow, iCol)
                                iEnterableMeasuresSequences.Add(cr)
                            Next
                        End If
                    Next

                    flex.AllowMerging = AllowMergingEnum.Custom
                    For Each mergedRange In iEnterableMeasuresSequences
                        flex.MergedRanges.Add(mergedRange, True)
                    Next


                    ' Stays 0 when no level rows were found.
                    iRow2render_names = 0

                    If iMeasuresHierarhyDistances.Count = 1 Then

                        If QueryTableResult.MeasureNotSpecified Then
                            iRow2render_names = 0 + GridRowNumberCorrection
                        Else
                            iRow2render_names = iRow2render_levelLast_lastRow
                        End If
                    ElseIf iMeasuresHierarhyDistances.Count > 1 Then

                        If QueryTableResult.MeasureNotSpecified Then
                            iRow2render_names = iMeasuresHierarhyDistances.Count - 2
                        Else
                            iRow2render_names = iRow2render_levelLast_lastRow - 1
                        End If

                    End If

                    ' With one level, lastRow becomes -1 only when MeasuresRow lies below that
                    ' level. With two or more levels, every branch picks the bottom level row and
                    ' the one above it.
                    If iMeasuresHierarhyDistances.Count = 1 Then

                        If MeasuresRow > iMeasuresHierarhyDistances(0).Value Then

                            iRow2render_levelLast_firstRow = iMeasuresHierarhyDistances(0).Value
                            iRow2render_levelLast_lastRow = -1

                        End If

                    ElseIf iMeasuresHierarhyDistances.Count > 1 Then
                        If MeasuresRow > iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1).Value Then

                            iRow2render_levelLast_firstRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1).Value
                            iRow2render_levelLast_lastRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 2).Value

                        ElseIf MeasuresRow > iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 2).Value Then

                            iRow2render_levelLast_firstRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1).Value
                            iRow2render_levelLast_lastRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 2).Value

                        ElseIf MeasuresRow < iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 2).Value Then

                            iRow2render_levelLast_firstRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1).Value
                            iRow2render_levelLast_lastRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 2).Value
                        End If
                    End If

                    ' bFirstCell is not changed anywhere later in this method, so every header
                    ' span below gets the "first - last" label and not the level name.
                    strMeasureName = ""
                    strMeasureCaption = ""
                    bFirstCell = True

                    ' Select Case True with a single Case True is a block that Exit Select can
                    ' leave from any depth, including from inside the column and measure loops.
                    ' The code after End Select still runs.
                    Select Case True
                        Case True

                            ' The empty Then branch sends measures on rows past all four column
                            ' cases.
                            If QueryTableResult.MeasuresAxisPosition = 1 Then

                            Else


                                ' Case of one level, no upper level and an empty MeasureMap. The
                                ' lowest header row and every data row are merged across all data
                                ' columns when the measure has MergeColumns. Without a
                                ' configuration, or with MergeColumns off, the merge block ends
                                ' untouched. This case has no Exit Select at its end, so the
                                ' row-based pass after it still runs.
                                If iRow2render_levelLast_lastRow = -1 AndAlso iMeasuresHierarhyDistances.Count = 1 AndAlso QueryTableResult.QueryMeasures.Count >= 1 AndAlso MeasureMap.Count = 0 Then

                                    ' The level name is read from row 0 at the first data column.
                                    iRow2render_names = 0
                                    iCol2render_singleMeasure_firstCol = FixedColumnCount
                                    ' The measure found at the first data column of the lowest
                                    ' level row decides for the whole row of columns.
                                    strFastQueryMeasure = QueryTableResult.GetFastQueryMeasure(flex, iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol).MeasureName
                                    If miniGraphHashTable.ContainsKey(strFastQueryMeasure) Then
                                        If miniGraphHashTable(strFastQueryMeasure).MergeColumns = False Then
                                            Exit Select
                                        End If
                                    Else
                                        Exit Select
                                    End If

                                    ' Level names are cut to their last bracketed part after
                                    ' "].&[" is turned into "].[". For example, "[Time].[Year]"
                                    ' becomes "Year". The name must end with "]".
                                    strMeasureLevel = CType(flex.GetUserData(iRow2render_names, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                    strMeasureLevel = Replace(strMeasureLevel, "].&[", "].[")
                                    ' When "].[" is not present, LastIndexOf returns -1 and the
                                    ' cut starts at index 2.
                                    strMeasureLevel = strMeasureLevel.Substring(strMeasureLevel.LastIndexOf("].[") + 3)
                                    strMeasureLevel = strMeasureLevel.Substring(0, strMeasureLevel.Length - 1)

                                    ' The span covers the lowest level row from the first data
                                    ' column to the last column before the sum columns.
                                    cr = flex.GetCellRange(iRow2render_levelLast_firstRow _
                                        , iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol2render_lastcolumn)


                                    If bFirstCell = True Then
                                        strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                        strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_lastcolumn), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                        ' The header label is the first and last member captions
                                        ' of the span, e.g. "Jan - Dec" for twelve merged month
                                        ' columns.
                                        cr.Data = strMeasureName + " - " + strMeasureCaption
                                    Else
                                        ' Level label, e.g. "Month", used instead of the caption
                                        ' pair.
                                        cr.Data = strMeasureLevel
                                    End If

                                    ' Every data row is merged over the same columns, so its chart
                                    ' spans the group.
                                    flex.MergedRanges.Add(cr, True)

                                    ' Sum rows lie past iRow2render_countboxes_last and are never
                                    ' merged.
                                    For iRow = flex.Rows.Fixed To iRow2render_countboxes_last
                                        ' cr is replaced by the data-row range, but it keeps the
                                        ' same columns, so later rows use the same span.
                                        cr = flex.GetCellRange(iRow, cr.LeftCol, iRow, cr.RightCol)

                                        flex.MergedRanges.Add(cr, True)
                                    Next


                                ElseIf iRow2render_levelLast_lastRow = -1 AndAlso iMeasuresHierarhyDistances.Count = 0 AndAlso QueryTableResult.QueryMeasures.Count >= 1 AndAlso MeasureMap.Count > 0 Then

                                    ' Case of no level rows and a non-empty MeasureMap: every
                                    ' header cell of row 0 becomes its own merged range.
                                    iRow2render_levelLast_firstRow = 0
                                    iCol2render_singleMeasure_firstCol = FixedColumnCount
                                    currentMemberUniqueName = CType((flex.GetUserData(MeasuresRow, Me.FixedColumnCount)), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                                    For iCol = FixedColumnCount To iCol2render_lastcolumn
                                        ' Reads the measure member shown in each column at
                                        ' MeasuresRow.
                                        current_member_unique_name = CType((flex.GetUserData(MeasuresRow, iCol)), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                        ' Overwritten just below when the column's own measure has
                                        ' a configuration.
                                        strFastQueryMeasure = QueryTableResult.GetFastQueryMeasure(flex, iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol).MeasureName

                                        ' Only the measure member of this column is looked up, so
                                        ' one configured measure next to unconfigured ones changes
                                        ' only its own entry.
                                        If miniGraphHashTable.ContainsKey(current_member_unique_name) Then
                                            strFastQueryMeasure = current_member_unique_name
                                            If miniGraphHashTable(strFastQueryMeasure).MergeColumns = True Then
                                                ' miniGraphHashTable holds the same objects as
                                                ' measureDisplayTypes. Clearing MergeColumns here
                                                ' therefore also changes what the renderer pass
                                                ' below sees for this measure.
                                                miniGraphHashTable(strFastQueryMeasure).MergeColumns = False
                                                bologlc = False
                                            Else

                                                bologlc = False
                                            End If

                                        Else

                                            bologlc = False
                                        End If

                                        ' Each range covers a single cell, so in this case no
                                        ' header text spans several columns.
                                        cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol, iRow2render_levelLast_firstRow, iCol)

                                        flex.MergedRanges.Add(cr, True)
                                    Next

                                    Exit Select

                                ElseIf iMeasuresHierarhyDistances.Count = 1 AndAlso QueryTableResult.QueryMeasures.Count > 1 AndAlso MeasureMap.Count > 0 AndAlso QueryTableResult.MeasuresAxisPosition = 0 Then

                                    ' The flags are evaluated again for every column inside the
                                    ' loop.
                                    bFirstColumnCell = False
                                    bLastColumnCell = False

                                    iCol2render_singleMeasure_firstCol = FixedColumnCount
                                    ' Reference measure for the first span, taken from the first
                                    ' data column.
                                    currentMemberUniqueName = CType((flex.GetUserData(MeasuresRow, Me.FixedColumnCount)), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                                    For iCol = FixedColumnCount To iCol2render_lastcolumn
                                        current_member_unique_name = CType((flex.GetUserData(MeasuresRow, iCol)), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                        ' A different measure member from the span's reference
                                        ' marks the start of a new group.
                                        If currentMemberUniqueName <> current_member_unique_name Then
                                            bFirstColumnCell = True
                                        Else
                                            bFirstColumnCell = False
                                        End If
                                        If iCol = iCol2render_lastcolumn Then
                                            bLastColumnCell = True
                                        Else
                                            bLastColumnCell = False
                                        End If

                                        If bFirstColumnCell Or bLastColumnCell Then
                                            iColMerge_firstCol = iCol
                                            ' Read at the span's first column, so it is the
                                            ' measure of the group that is ending, not of the
                                            ' column that starts the next one.
                                            strFastQueryMeasure = QueryTableResult.GetFastQueryMeasure(flex, iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol).MeasureName
                                            If miniGraphHashTable.ContainsKey(strFastQueryMeasure) Then
                                                If miniGraphHashTable(strFastQueryMeasure).MergeColumns = True Then
                                                    bFirstColumn = True
                                                Else
                                                    bFirstColumn = False
                                                End If
                                            Else
                                                bFirstColumn = False
                                            End If

                                            If bFirstColumn = True Then
                                                If miniGraphHashTable.ContainsKey(strFastQueryMeasure) Then
                                                    If miniGraphHashTable(strFastQueryMeasure).MergeColumns = False Then
                                                        iCol2render_singleMeasure_firstCol = iColMerge_firstCol
                                                        Continue For
                                                    End If
                                                Else
                                                    iCol2render_singleMeasure_firstCol = iColMerge_firstCol
                                                    Continue For

                                                End If

                                                ' The level name comes from the boundary column, not
                                                ' from the span's first column.
                                                strMeasureLevel = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iColMerge_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                                strMeasureLevel = Replace(strMeasureLevel, "].&[", "].[")
                                                strMeasureLevel = strMeasureLevel.Substring(strMeasureLevel.LastIndexOf("].[") + 3)
                                                strMeasureLevel = strMeasureLevel.Substring(0, strMeasureLevel.Length - 1)

                                                ' A group ends either at a change of measure, where
                                                ' it spans up to the previous column, or at the last
                                                ' column without a change, where it includes that
                                                ' column. Example: data columns 2 to 7, with measure
                                                ' A in 2-4 and B in 5-7, give a merge of 2-4 at
                                                ' column 5 and 5-7 at column 7. When the last column
                                                ' itself starts a new measure, it stays unmerged.
                                                If (bLastColumnCell = False) Or (bLastColumnCell = True AndAlso bFirstColumnCell = True) Then

                                                    ' The span ends just before the boundary column,
                                                    ' which belongs to the next group.
                                                    cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol - 1)

                                                    If bFirstCell = True Then

                                                        strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                                        strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol - 1), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                                        cr.Data = strMeasureName + " - " + strMeasureCaption

                                                    Else
                                                        cr.Data = strMeasureLevel

                                                    End If

                                                Else

                                                    ' At the last column without a change of measure,
                                                    ' the span runs up to and includes that column.
                                                    cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol)

                                                    If bFirstCell = True Then
                                                        strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                                        strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                                        cr.Data = strMeasureName + " - " + strMeasureCaption

                                                    Else
                                                        cr.Data = strMeasureLevel

                                                    End If

                                                End If

                                                ' The header span is added even when it covers a
                                                ' single cell.
                                                flex.MergedRanges.Add(cr, True)

                                                ' Data rows are merged only when the header span
                                                ' covers more than one column.
                                                If cr.IsSingleCell = False Then

                                                    For iRow = flex.Rows.Fixed To iRow2render_countboxes_last
                                                        cr = flex.GetCellRange(iRow, cr.LeftCol, iRow, cr.RightCol)

                                                        flex.MergedRanges.Add(cr, True)
                                                    Next


                                                End If

                                            End If

                                            ' The next span starts at the boundary column whether
                                            ' or not the ended span was merged.
                                            iCol2render_singleMeasure_firstCol = iColMerge_firstCol
                                            ' The measure of the boundary column becomes the
                                            ' reference for the next comparison.
                                            currentMemberUniqueName = current_member_unique_name

                                            bFirstColumnCell = False
                                        End If
                                    Next

                                    Exit Select

                                ElseIf iMeasuresHierarhyDistances.Count > 1 AndAlso MeasureMap.Count > 0 AndAlso QueryTableResult.MeasuresAxisPosition = 0 Then

                                    iCol2render_singleMeasure_firstCol = FixedColumnCount

                                    dblSecondColumnMemberInfo_sumLevel = ""
                                    dblSecondColumnMemberInfo_sumName = ""

                                    bFirstColumnCell = False
                                    bLastColumnCell = False

                                    ' The names row is the level row above the lowest one, whose
                                    ' members split the spans.
                                    iRow2render_names = iRow2render_levelLast_lastRow

                                    ' Holds the unique name of the upper-level member at the first
                                    ' data column here, not a level name, until a merge sets it
                                    ' again.
                                    strMeasureLevel = CType(flex.GetUserData(iRow2render_names, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                    ' Without a measures row every column has the same measure:
                                    ' DefaultQueryMeasure when it is set, otherwise the first
                                    ' query measure.
                                    If MeasuresRow < 0 Then
                                        If QueryTableResult.DefaultQueryMeasure IsNot Nothing Then
                                            dblSecondColumnMemberInfo_sumLevel = QueryTableResult.DefaultQueryMeasure.MeasureName
                                        Else
                                            dblSecondColumnMemberInfo_sumLevel = QueryTableResult.QueryMeasures(0).MeasureName
                                        End If
                                    Else
                                        dblSecondColumnMemberInfo_sumLevel = CType(flex.GetUserData(MeasuresRow, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                    End If

                                    For iCol = FixedColumnCount To iCol2render_lastcolumn
                                        currentMemberUniqueName = CType(flex.GetUserData(iRow2render_names, iCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                        If MeasuresRow < 0 Then
                                            If QueryTableResult.DefaultQueryMeasure IsNot Nothing Then
                                                dblSecondColumnMemberInfo_sumName = QueryTableResult.DefaultQueryMeasure.MeasureName
                                            Else
                                                dblSecondColumnMemberInfo_sumName = QueryTableResult.QueryMeasures(0).MeasureName
                                            End If
                                        Else
                                            dblSecondColumnMemberInfo_sumName = CType(flex.GetUserData(MeasuresRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                        End If

                                        ' A new group starts when either the measure or the
                                        ' upper-level member changes. Example: one measure, with
                                        ' upper member A over columns 2-4 and B over 5-7, gives a
                                        ' boundary at column 5, and the span 2-4 is closed there.
                                        If dblSecondColumnMemberInfo_sumLevel <> dblSecondColumnMemberInfo_sumName Then
                                            bFirstColumnCell = True
                                        Else
                                            bFirstColumnCell = False

                                            If currentMemberUniqueName <> strMeasureLevel Then
                                                bFirstColumnCell = True
                                            End If
                                        End If

                                        If iCol = iCol2render_lastcolumn Then
                                            bLastColumnCell = True
                                        Else
                                            bLastColumnCell = False
                                        End If

                                        If bFirstColumnCell Or bLastColumnCell Then

                                            ' Both the measure's Display.MergeColumns and the
                                            ' configuration's MergeColumns must be on for the span
                                            ' to merge.
                                            rangeMeasureLevels = QueryTableResult.QueryMeasures(dblSecondColumnMemberInfo_sumLevel)
                                            ' A measure missing from QueryMeasures or without
                                            ' Display never merges.
                                            If Not rangeMeasureLevels Is Nothing AndAlso Not rangeMeasureLevels.Display Is Nothing Then

                                                If rangeMeasureLevels.Display.MergeColumns Then
                                                    bFirstColumn = True
                                                Else
                                                    bFirstColumn = False
                                                End If

                                            Else
                                                bFirstColumn = False

                                            End If


                                            If bFirstColumn Then
                                                ' Read at the span's first column, so it is the
                                                ' measure of the ending group.
                                                strFastQueryMeasure = QueryTableResult.GetFastQueryMeasure(flex, iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol).MeasureName
                                                ' OrElse keeps the dictionary indexer from running
                                                ' for a missing key, which would throw.
                                                If Not miniGraphHashTable.ContainsKey(strFastQueryMeasure) OrElse miniGraphHashTable(strFastQueryMeasure).MergeColumns = False Then
                                                    ' The span is not merged. The reference moves to
                                                    ' this column so that the next group starts here.
                                                    iCol2render_singleMeasure_firstCol = iCol
                                                    strMeasureLevel = currentMemberUniqueName
                                                    dblSecondColumnMemberInfo_sumLevel = dblSecondColumnMemberInfo_sumName
                                                    Continue For
                                                End If

                                                ' The level name comes from the lowest level row at
                                                ' the boundary column.
                                                strMeasureLevel = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                                strMeasureLevel = Replace(strMeasureLevel, "].&[", "].[")
                                                strMeasureLevel = strMeasureLevel.Substring(strMeasureLevel.LastIndexOf("].[") + 3)
                                                strMeasureLevel = strMeasureLevel.Substring(0, strMeasureLevel.Length - 1)

                                                If (bLastColumnCell = False) Or (bLastColumnCell = True AndAlso bFirstColumnCell = True) Then
                                                    cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol - 1)

                                                    If bFirstCell = True Then
                                                        strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                                        strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol - 1), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                                        cr.Data = strMeasureName + " - " + strMeasureCaption

                                                    Else
                                                        cr.Data = strMeasureLevel

                                                    End If

                                                Else
                                                    ' At the last column with no change, the span
                                                    ' includes that column.
                                                    cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol)

                                                    If bFirstCell = True Then
                                                        strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                                        strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                                        cr.Data = strMeasureName + " - " + strMeasureCaption

                                                    Else
                                                        cr.Data = strMeasureLevel

                                                    End If

                                                End If

                                                flex.MergedRanges.Add(cr, True)

                                                ' In this case every data row is merged over the
                                                ' span, without a per-row measure check.
                                                For iRow = flex.Rows.Fixed To iRow2render_countboxes_last
                                                    cr = flex.GetCellRange(iRow, cr.LeftCol, iRow, cr.RightCol)

                                                    flex.MergedRanges.Add(cr, True)
                                                Next

                                            End If

                                            ' The boundary column starts the next group, and its
                                            ' member and measure become the new reference.
                                            iCol2render_singleMeasure_firstCol = iCol
                                            strMeasureLevel = currentMemberUniqueName
                                            dblSecondColumnMemberInfo_sumLevel = dblSecondColumnMemberInfo_sumName

                                        End If


                                    Next

                                    Exit Select

                                End If


                            End If

                            ' Reached for measures on rows, after the single-measure case above,
                            ' or when no case matched. Each data row whose measure, found from
                            ' column 0, has MergeColumns is merged across all data columns.
                            If iMeasuresHierarhyDistances.Count = 1 Then
                                ' Each data row before the sum rows is checked on its own.
                                For lay = flex.Rows.Fixed To iRow2render_countboxes_last

                                    ' The row's measure is read at column 0, so it must be
                                    ' identifiable from the first fixed column.
                                    strFastQueryMeasure = QueryTableResult.GetFastQueryMeasure(flex, lay, 0).MeasureName
                                    If miniGraphHashTable.ContainsKey(strFastQueryMeasure) = False Then Continue For


                                    If miniGraphHashTable(strFastQueryMeasure).MergeColumns = True Then
                                        ' The span runs from the first data column to the last
                                        ' column before the sum columns.
                                        cr = flex.GetCellRange(lay, Me.FixedColumnCount, lay, iCol2render_lastcolumn)
                                        flex.MergedRanges.Add(cr, True)
                                    End If
                                Next

                                ' Only one level row, and no level above it, leads into the header
                                ' relabel below.
                                If iRow2render_levelLast_lastRow = -1 AndAlso iMeasuresHierarhyDistances.Count = 1 AndAlso QueryTableResult.QueryMeasures.Count >= 1 Then

                                    ' Failures in this header relabel are ignored. Merges made so
                                    ' far stay, and sizing continues.
                                    Try

                                        iRow2render_names = 0
                                        iCol2render_singleMeasure_firstCol = FixedColumnCount
                                        ' Only the first measure in QueryMeasures that has a
                                        ' configuration decides. With MergeColumns off, the header
                                        ' merge is removed, the captions are put back and the
                                        ' merge block ends.
                                        For Each qmeasure As QueryMeasure In QueryTableResult.QueryMeasures
                                            If miniGraphHashTable.ContainsKey(qmeasure.MeasureName) = True Then

                                                If miniGraphHashTable(qmeasure.MeasureName).MergeColumns = False Then

                                                    ' This is the full span of the lowest level row, the
                                                    ' same range the single-measure case merges.
                                                    cr = flex.GetCellRange(iRow2render_levelLast_firstRow, _
                                                        iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol2render_lastcolumn)
                                                    If flex.MergedRanges.Contains(cr) Then
                                                        flex.MergedRanges.Remove(cr)
                                                    End If

                                                    strMeasureName = ""
                                                    For i = iCol2render_singleMeasure_firstCol To iCol2render_lastcolumn
                                                        strMeasureName = CStr(flex.GetData(iRow2render_levelLast_firstRow, i))
                                                        ' Each column's header text is put back to its own
                                                        ' member caption, replacing the merged label.
                                                        flex.SetData(iRow2render_levelLast_firstRow, i, CType(flex.GetUserData(iRow2render_levelLast_firstRow, i), Microsoft.AnalysisServices.AdomdClient.Member).Caption)
                                                    Next
                                                    ' Exit Select here also leaves the For Each and the
                                                    ' Try, and the method goes on after End Select.
                                                    Exit Select

                                                End If
                                                Exit For
                                            End If
                                        Next qmeasure


                                        ' strFastQueryMeasure is reused here to hold the short
                                        ' level name.
                                        strFastQueryMeasure = CType(flex.GetUserData(iRow2render_names, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                        strFastQueryMeasure = Replace(strFastQueryMeasure, "].&[", "].[")
                                        strFastQueryMeasure = strFastQueryMeasure.Substring(strFastQueryMeasure.LastIndexOf("].[") + 3)
                                        strFastQueryMeasure = strFastQueryMeasure.Substring(0, strFastQueryMeasure.Length - 1)


                                        ' The single span over all data columns of the lowest
                                        ' level row gets the merged label.
                                        cr = flex.GetCellRange(iRow2render_levelLast_firstRow _
                                            , iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol2render_lastcolumn)


                                        If bFirstCell = True Then
                                            strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_lastcolumn), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                            cr.Data = strMeasureName + " - " + strMeasureCaption
                                        Else
                                            cr.Data = strFastQueryMeasure
                                        End If

                                        flex.MergedRanges.Add(cr, True)

                                    Catch ex As Exception

                                    End Try
                                End If
                            ElseIf iMeasuresHierarhyDistances.Count > 1 AndAlso QueryTableResult.MeasuresAxisPosition = 1 Then
                                iCol2render_singleMeasure_firstCol = FixedColumnCount

                                dblsecondcolmembinfo_sumLevel = ""
                                dblsecondcolmembinfo_sumName = ""

                                ' The names row is the level row above the lowest one.
                                iRow2render_names = iRow2render_levelLast_lastRow

                                ' Unlike the single-level case, any configured measure with
                                ' MergeColumns off restores per-column captions and ends the merge
                                ' block.
                                For Each qmeasure As QueryMeasure In QueryTableResult.QueryMeasures
                                    ' The measures are checked in QueryMeasures order, and the
                                    ' first configured one with MergeColumns off ends the merge
                                    ' block.
                                    If miniGraphHashTable.ContainsKey(qmeasure.MeasureName) = True Then

                                        If miniGraphHashTable(qmeasure.MeasureName).MergeColumns = False Then

                                            cr = flex.GetCellRange(iRow2render_levelLast_firstRow, _
                                                iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol2render_lastcolumn)
                                            If flex.MergedRanges.Contains(cr) Then
                                                flex.MergedRanges.Remove(cr)
                                            End If

                                            strMeasureName = ""
                                            For i = iCol2render_singleMeasure_firstCol To iCol2render_lastcolumn
                                                strMeasureName = CStr(flex.GetData(iRow2render_levelLast_firstRow, i))
                                                ' Each column gets its own member caption back,
                                                ' replacing the merged label.
                                                flex.SetData(iRow2render_levelLast_firstRow, i, CType(flex.GetUserData(iRow2render_levelLast_firstRow, i), Microsoft.AnalysisServices.AdomdClient.Member).Caption)
                                            Next
                                            Exit Select
                                        End If
                                    End If
                                Next qmeasure


                                strMeasureLevel = CType(flex.GetUserData(iRow2render_names, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName


                                ' Each span of the upper level row is copied to the lowest level
                                ' row and labelled "first - last". Data rows are merged over the
                                ' same span only where the row's measure has MergeColumns.
                                dblsecondcolmembinfo_sumLevel = CType(flex.GetUserData(iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1).Value, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                ' The lowest level header row gets the spans copied from the row
                                ' above.
                                iRow2render_levelLast_firstRow = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 1).Value
                                For iCol = Me.FixedColumnCount To iCol2render_lastcolumn
                                    ' The merged range of the upper-level row gives the columns of
                                    ' one upper member.
                                    cr = flex.GetMergedRange(iRow2render_names, iCol)

                                    ' Same columns in the lowest level row. Example: an upper
                                    ' member merged over columns 5-7 gives a lowest-row span of
                                    ' 5-7, labelled with the captions at columns 5 and 7, such as
                                    ' "Jan - Mar".
                                    mergeCellRangeMeasuresPosition = flex.GetCellRange(iRow2render_levelLast_firstRow, cr.LeftCol, iRow2render_levelLast_firstRow, cr.RightCol)

                                    flex.MergedRanges.Add(mergeCellRangeMeasuresPosition, True)
                                    strMeasureName = CType(flex.GetUserData(mergeCellRangeMeasuresPosition.TopRow, mergeCellRangeMeasuresPosition.LeftCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                    strMeasureCaption = CType(flex.GetUserData(mergeCellRangeMeasuresPosition.TopRow, mergeCellRangeMeasuresPosition.RightCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                    mergeCellRangeMeasuresPosition.Data = strMeasureName + " - " + strMeasureCaption

                                    For iRow = flex.Rows.Fixed To iRow2render_countboxes_last
                                        ' Each data row's measure is read at column 0, so rows
                                        ' with different measures can differ in merging under the
                                        ' same header span.
                                        strFastQueryMeasure = QueryTableResult.GetFastQueryMeasure(flex, iRow, 0).MeasureName

                                        ' A failure for one row is ignored, and the remaining rows
                                        ' are still checked.
                                        Try

                                            If miniGraphHashTable.ContainsKey(strFastQueryMeasure) = True Then

                                                If miniGraphHashTable(strFastQueryMeasure).MergeColumns = True Then

                                                    ' Uses the columns of the upper span, not of any
                                                    ' range built before it.
                                                    cr = flex.GetCellRange(iRow, cr.LeftCol, iRow, cr.RightCol)

                                                    flex.MergedRanges.Add(cr, True)

                                                End If

                                            End If

                                        Catch ex As Exception

                                        End Try


                                    Next iRow

                                    ' Jumps to the end of the span so Next continues with the next
                                    ' span. cr may by now be a data-row range, but it covers the
                                    ' same columns.
                                    iCol = cr.RightCol

                                Next iCol


                                ' Second pass over the lowest level row. Spans split on a change
                                ' of measure or of upper level member, and they are merged only
                                ' for measures with a chart type and MergeColumns. Data rows are
                                ' not merged here.
                                iCol2render_singleMeasure_firstCol = FixedColumnCount

                                dblsecondcolmembinfo_sumLevel = ""
                                dblsecondcolmembinfo_sumName = ""

                                bFirstColumnCell = False
                                bLastColumnCell = False

                                ' Row of the level above the lowest one, whose members split the
                                ' spans in this pass.
                                iRow2render_names = iMeasuresHierarhyDistances(iMeasuresHierarhyDistances.Count - 2).Value
                                ' Unique name of the upper member at the first data column, the
                                ' first reference for changes.
                                strMeasureLevel = CType(flex.GetUserData(iRow2render_names, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName


                                If MeasuresRow < 0 Then
                                    If QueryTableResult.DefaultQueryMeasure IsNot Nothing Then
                                        dblsecondcolmembinfo_sumLevel = QueryTableResult.DefaultQueryMeasure.MeasureName
                                    Else
                                        dblsecondcolmembinfo_sumLevel = QueryTableResult.QueryMeasures(0).MeasureName
                                    End If
                                Else
                                    dblsecondcolmembinfo_sumLevel = CType(flex.GetUserData(MeasuresRow, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                End If


                                For iCol = FixedColumnCount To iCol2render_lastcolumn
                                    currentMemberUniqueName = CType(flex.GetUserData(iRow2render_names, iCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                    If MeasuresRow < 0 Then
                                        If QueryTableResult.DefaultQueryMeasure IsNot Nothing Then
                                            dblsecondcolmembinfo_sumName = QueryTableResult.DefaultQueryMeasure.MeasureName
                                        Else
                                            dblsecondcolmembinfo_sumName = QueryTableResult.QueryMeasures(0).MeasureName
                                        End If
                                    Else
                                        dblsecondcolmembinfo_sumName = CType(flex.GetUserData(MeasuresRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                    End If

                                    ' As in the column case, a change of measure or of upper
                                    ' member starts a new group.
                                    If dblsecondcolmembinfo_sumLevel <> dblsecondcolmembinfo_sumName Then
                                        bFirstColumnCell = True
                                    Else
                                        bFirstColumnCell = False

                                        If currentMemberUniqueName <> strMeasureLevel Then
                                            bFirstColumnCell = True
                                        End If

                                    End If

                                    If iCol = iCol2render_lastcolumn Then
                                        bLastColumnCell = True
                                    Else
                                        bLastColumnCell = False
                                    End If

                                    If bFirstColumnCell Or bLastColumnCell Then

                                        ' The span's measure is looked up by unique name, and a
                                        ' missing one does not merge.
                                        rangeMeasureLevels = QueryTableResult.QueryMeasures(dblsecondcolmembinfo_sumLevel)
                                        If Not rangeMeasureLevels Is Nothing AndAlso Not rangeMeasureLevels.Display Is Nothing Then

                                            ' This pass also requires a chart type, unlike the
                                            ' column-based multi-level case, which checks
                                            ' MergeColumns alone.
                                            If rangeMeasureLevels.Display.MiniGraphType <> MiniGraphType.None AndAlso rangeMeasureLevels.Display.MergeColumns Then
                                                bFirstColumn = True
                                            Else
                                                bFirstColumn = False
                                            End If

                                        Else
                                            bFirstColumn = False

                                        End If

                                        If bFirstColumn Then
                                            ' The span's reference measure is used directly, not a
                                            ' measure looked up in the grid.
                                            strFastQueryMeasure = dblsecondcolmembinfo_sumLevel
                                            If miniGraphHashTable.ContainsKey(strFastQueryMeasure) Then
                                                If miniGraphHashTable(strFastQueryMeasure).MergeColumns = False Then
                                                    ' Continue For skips the reset at the end of the
                                                    ' boundary block, so the span start and the
                                                    ' reference measure stay where they were.
                                                    Continue For
                                                End If
                                            Else
                                                Continue For

                                            End If

                                            ' The level name comes from the lowest level row at
                                            ' the boundary column.
                                            strMeasureLevel = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                            strMeasureLevel = Replace(strMeasureLevel, "].&[", "].[")
                                            strMeasureLevel = strMeasureLevel.Substring(strMeasureLevel.LastIndexOf("].[") + 3)
                                            strMeasureLevel = strMeasureLevel.Substring(0, strMeasureLevel.Length - 1)

                                            If (bLastColumnCell = False) Or (bLastColumnCell = True AndAlso bFirstColumnCell = True) Then
                                                ' The span ends just before the boundary column.
                                                cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol - 1)

                                                If bFirstCell = True Then
                                                    strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                                    strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol - 1), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                                    cr.Data = strMeasureName + " - " + strMeasureCaption

                                                Else
                                                    cr.Data = strMeasureLevel

                                                End If

                                            Else

                                                cr = flex.GetCellRange(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol, iRow2render_levelLast_firstRow, iCol)

                                                If bFirstCell = True Then
                                                    strMeasureName = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol2render_singleMeasure_firstCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                                    strMeasureCaption = CType(flex.GetUserData(iRow2render_levelLast_firstRow, iCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                                    cr.Data = strMeasureName + " - " + strMeasureCaption

                                                Else
                                                    cr.Data = strMeasureLevel

                                                End If

                                            End If

                                            flex.MergedRanges.Add(cr, True)

                                        End If

                                        ' The boundary column starts the next group, and its
                                        ' members become the new reference.
                                        iCol2render_singleMeasure_firstCol = iCol
                                        strMeasureLevel = currentMemberUniqueName
                                        dblsecondcolmembinfo_sumLevel = dblsecondcolmembinfo_sumName

                                    End If

                                Next iCol

                            End If
                    End Select

                    ' Merges the top-left corner above the last header row. Example: 3 fixed rows,
                    ' FixedColumnCount 2 and GridColumnNumberCorrection 1 give rows 0-1 of column
                    ' 1. With one fixed row, only row 0 is merged.
                    iCol2_startcorrection = GridColumnNumberCorrection

                    ' Both checks use And, so both are always evaluated. Columns before
                    ' GridColumnNumberCorrection stay out of the corner range.
                    If FixedColumnCount > 0 And flex.Rows.Fixed > 0 Then
                        If flex.Rows.Fixed > 1 Then
                            cr = flex.GetCellRange(0, iCol2_startcorrection, flex.Rows.Fixed - 2, FixedColumnCount - 1)
                        Else
                            cr = flex.GetCellRange(0, iCol2_startcorrection, 0, FixedColumnCount - 1)
                        End If
                        flex.MergedRanges.Add(cr, True)
                    End If

                    ' Row header columns are merged downward where a cell shows the same text as
                    ' the one above, and each column is compared on its own. A cell already in a
                    ' merged range is skipped. A run extends the range above it, so three equal
                    ' cells form one range.
                    For i2 = iCol2_startcorrection To FixedColumnCount - 1
                        ' Starting one row below the first data row keeps the row above inside the
                        ' data rows. Sum rows are not merged.
                        For lay = flex.Rows.Fixed + 1 To iRow2render_countboxes_last
                            cr = flex.GetMergedRange(lay, i2)
                            If cr.IsSingleCell = True And cr.IsValid = True Then
                                ' The compare uses displayed text, so different members with equal
                                ' captions also merge.
                                If flex.GetDataDisplay(lay, i2) = flex.GetDataDisplay(lay - 1, i2) Then
                                    cr = flex.GetMergedRange(lay - 1, i2)
                                    cr = flex.GetCellRange(cr.TopRow, cr.LeftCol, lay _
                                    , cr.RightCol)
                                    flex.MergedRanges.Add(cr, True)
                                End If

                            End If
                        Next lay
                    Next i2


                    ' With measures on rows, each data column of a row whose measure has MergeRows
                    ' is merged down over that row's header group, read at fDropPosition.
                    If bUseRowMeasures Then
                        For lay = flex.Rows.Fixed To iRow2render_countboxes_last
                            ' The row's measure is read at the first data column.
                            cRangeMeasureLevels = QueryTableResult.GetFastQueryMeasure(flex, lay, Me.FixedColumnCount)
                            ' A row whose measure cannot be found is skipped.
                            If cRangeMeasureLevels IsNot Nothing Then
                                strFastQueryMeasure = cRangeMeasureLevels.MeasureName
                                If miniGraphHashTable.ContainsKey(strFastQueryMeasure) = True Then

                                    If miniGraphHashTable(strFastQueryMeasure).MergeRows = True Then
                                        For i2 = Me.FixedColumnCount To iCol2render_lastcolumn
                                            ' The existing merged range in this row gives the data
                                            ' column span to extend downward.
                                            cr = flex.GetMergedRange(lay, i2)

                                            If QueryTableResult.MeasuresAxisPosition = 1 Then
                                                ' cpRange is the merged group of the measures column
                                                ' in this row, made by the row header merge above.
                                                cpRange = flex.GetMergedRange(lay, fDropPosition)
                                            Else
                                                cpRange = flex.GetMergedRange(lay, 0)
                                            End If

                                            ' Combines the group's rows with the data span's
                                            ' columns. Example: a header group over rows 5-7 and
                                            ' data column 3 give rows 5-7 of column 3.
                                            cr = flex.GetCellRange(cpRange.TopRow, cr.LeftCol, cpRange.BottomRow, cr.RightCol)

                                            flex.MergedRanges.Add(cr, True)

                                            ' Skips to the bottom of the group so Next lay starts
                                            ' at the next group.
                                            lay = cr.BottomRow

                                        Next i2
                                    End If

                                End If

                            End If

                        Next lay
                    Else
                        ' With measures on columns, a MergeRows measure column is merged over each
                        ' row header group of column GridColumnNumberCorrection. It keeps the
                        ' column span found in the first data row.
                        For i2 = Me.FixedColumnCount To iCol2render_lastcolumn
                            ' colMeasure is empty unless measures lie on columns, so with measures
                            ' in a filter this pass merges nothing.
                            If colMeasure.ContainsKey(flex.Cols(i2).Name) Then
                                strFastQueryMeasure = colMeasure(flex.Cols(i2).Name)
                                If miniGraphHashTable.ContainsKey(strFastQueryMeasure) Then


                                    If miniGraphHashTable(strFastQueryMeasure).MergeRows = True Then
                                        ' The column span is taken from the first data row, so
                                        ' groups keep the column merges made there.
                                        cr = flex.GetMergedRange(flex.Rows.Fixed, i2)
                                        For lay = flex.Rows.Fixed To iRow2render_countboxes_last
                                            ' Row header groups are read from column
                                            ' GridColumnNumberCorrection, the first column the row
                                            ' header merge touches.
                                            cpRange = flex.GetMergedRange(lay, GridColumnNumberCorrection)


                                            cr = flex.GetCellRange(cpRange.TopRow, cr.LeftCol, cpRange.BottomRow, cr.RightCol)


                                            flex.MergedRanges.Add(cr, True)
                                            ' Jumps to the bottom of the group, so Next starts at
                                            ' the row after it.
                                            lay = cr.BottomRow
                                        Next lay

                                    End If


                                End If
                            End If
                        Next i2


                    End If

                End If


                ' Collects every renderer created on the full rebuild so that their data is loaded
                ' in one call.
                Dim renderersToFill As IList(Of IGraphRenderer) = New List(Of IGraphRenderer)
                lastLevelRenderer = Nothing
                config = Nothing

                ' With bSamoRendaj set, no merging or renderer creation happens. Matching
                ' renderers get the new display flags and values, and their BufferedImage is set
                ' to Nothing. measureDisplayTypes must not be Nothing on this path.
                If bSamoRendaj Then


                    ' On this path measureDisplayTypes is read without a Nothing check.
                    For Each minigraphConfig In measureDisplayTypes


                        uniqueColumnName = minigraphConfig.GetValue(Of String)("measure")


                        For Each renderer In varMiniGraph.Renderers
                            ' Renderers are matched by their configuration's "measure" value, so
                            ' every renderer of a measure gets the same update.
                            If renderer.Configuration.GetValue(Of String)("measure") <> uniqueColumnName Then
                                Continue For
                            End If
                            renderer.BufferedImage = Nothing
                            renderer.Configuration.Inverted = minigraphConfig.Inverted
                            renderer.Configuration.Grayscale = minigraphConfig.Grayscale
                            renderer.Configuration.Spread = minigraphConfig.Spread
                            renderer.Configuration.Stacked = minigraphConfig.Stacked

                            ' The cast requires ConfigurationValues to be a Dictionary(Of String,
                            ' Object) at run time. Anything else throws into the outer handler.
                            minigraphConfig.CopyValues(CType(renderer.Configuration.ConfigurationValues, Dictionary(Of String, Object)))
                        Next renderer
                    Next
                Else


                    ' measureDisplayTypes is non-Nothing here, because a Nothing or empty list has
                    ' already left at the cRowColSpan check above.
                    For Each minigraphConfig In measureDisplayTypes

                        uniqueColumnName = minigraphConfig.GetValue(Of String)("measure")

                        ' A configuration whose measure is not in MeasureMap gets no renderer.
                        If MeasureMap.ContainsKey(uniqueColumnName) = False Then
                            Continue For

                        End If


                        ' The progress message is sent once for each configuration that gets
                        ' renderers.
                        OnPropertyChanged(PropertyEnum.ProgressStatusMessage, _
                            My.Resources.CubePlayerLocalization.Z0029_CREATING_RENDERERS)

                        ' Measures on columns: renderers are placed by the columns MeasureMap
                        ' lists for the measure.
                        If QueryTableResult.MeasuresAxisPosition = 0 Then

                            measures = MeasureMap(uniqueColumnName)

                            ' With no measure specified and no mapped columns, every data column
                            ' gets a renderer.
                            If measures.Count = 0 AndAlso QueryTableResult.MeasureNotSpecified Then
                                measures = New List(Of String)
                                ' Example: FixedColumnCount 2 and last data column 6 give the
                                ' names of columns 2 to 6.
                                For iCol = FixedColumnCount To iCol2render_lastcolumn
                                    measures.Add(flex.Cols(iCol).Name)
                                Next
                            End If

                            For Each column In measures

                                ' Sum rows are left out, so they never get a renderer.
                                For iRow = flex.Rows.Fixed To iRow2render_countboxes_last

                                    ' The merged range at this cell decides whether the cell is
                                    ' the top-left of a group.
                                    mergeCellRangeMeasuresPosition = flex.GetMergedRange(iRow, flex.Cols(column).Index)

                                    ' Only the top-left cell of a merged range gets a renderer, so
                                    ' a merged group shows one chart.
                                    If mergeCellRangeMeasuresPosition.TopRow = iRow AndAlso _
                                        mergeCellRangeMeasuresPosition.LeftCol = flex.Cols(column).Index Then

                                        ' This reduces to: a chart type is set, or MergeColumns or
                                        ' MergeRows is on. Otherwise no renderer is made, and a
                                        ' single cell only gets its formatted value.
                                        If minigraphConfig.MiniGraphType <> MiniGraphType.None OrElse _
                                            minigraphConfig.MergeColumns OrElse _
                                            (minigraphConfig.MergeColumns = False AndAlso minigraphConfig.MergeRows) Then


                                            ' The cell is added to the Coordinates of the object
                                            ' returned by Poly.Clone, not to minigraphConfig
                                            ' itself.
                                            config = GarroTix.Orion.Poly.Clone(Of IMiniGraphConfiguration)(minigraphConfig)

                                            ' The coordinate is given by row index and column
                                            ' name.
                                            config.Coordinates.Add(New GarroTix.MiniGraph.RowCol(iRow, column))


                                            ' The new renderer uses the cloned configuration, and
                                            ' its coordinate is the top-left cell of the group.
                                            lastLevelRenderer = varMiniGraph.CreateRenderer(config)
                                            ' Stored at the group's top-left cell through
                                            ' Me.MiniGraph.
                                            Me.MiniGraph(iRow, mergeCellRangeMeasuresPosition.LeftCol) = lastLevelRenderer

                                            renderersToFill.Add(lastLevelRenderer)

                                        Else

                                            ' Failures while writing the cell text are ignored,
                                            ' and the loop continues.
                                            Try
                                                ' Only single cells get the formatted value in Clip;
                                                ' merged ranges keep their text.
                                                If mergeCellRangeMeasuresPosition.IsSingleCell Then


                                                    ' Only cells whose UserData is an ADOMD Cell get the
                                                    ' formatted value.
                                                    If TypeOf (flex.GetUserData(mergeCellRangeMeasuresPosition.TopRow, mergeCellRangeMeasuresPosition.LeftCol)) Is Microsoft.AnalysisServices.AdomdClient.Cell Then

                                                        If flex.GetUserData(mergeCellRangeMeasuresPosition.TopRow, mergeCellRangeMeasuresPosition.LeftCol) Is Nothing Then
                                                            mergeCellRangeMeasuresPosition.Clip = String.Empty
                                                        Else
                                                            mergeCellRangeMeasuresPosition.Clip = CType(flex.GetUserData(mergeCellRangeMeasuresPosition.TopRow, mergeCellRangeMeasuresPosition.LeftCol), Microsoft.AnalysisServices.AdomdClient.Cell).FormattedValue
                                                        End If


                                                    End If
                                                End If
                                            Catch ex As Exception

                                            End Try

                                        End If


                                    End If
                                Next iRow

                            Next column

                        Else
                            ' Measures in a filter or on rows: renderers are placed by rows
                            ' instead of MeasureMap columns.
                            If QueryTableResult.MeasureInFilter Or QueryTableResult.MeasuresAxisPosition = 1 Then

                                For Each gridCol As C1.Win.C1FlexGrid.Column In GridQueryControl.Cols

                                    ' Fixed columns get no renderer.
                                    If gridCol.Index < FixedColumnCount Then
                                        Continue For
                                    End If

                                    ' Sum rows are left out.
                                    For iRow = flex.Rows.Fixed To iRow2render_countboxes_last
                                        ' Every data row needs UserData here. Its string form is
                                        ' compared with the measure's unique name, and a row
                                        ' without UserData throws into the outer handler.
                                        If flex.Rows(iRow).UserData.ToString <> uniqueColumnName Then
                                            Continue For
                                        End If

                                        mergeCellRangeMeasuresPosition = flex.GetMergedRange(iRow, gridCol.Index)

                                        ' Only the top-left cell of a merged range gets a
                                        ' renderer.
                                        If mergeCellRangeMeasuresPosition.TopRow = iRow AndAlso _
                                            mergeCellRangeMeasuresPosition.LeftCol = gridCol.Index Then

                                            ' Same renderer test as in the column-based case.
                                            If minigraphConfig.MiniGraphType <> MiniGraphType.None OrElse _
                                                minigraphConfig.MergeColumns OrElse _
                                                (minigraphConfig.MergeColumns = False AndAlso minigraphConfig.MergeRows) Then


                                                config = GarroTix.Orion.Poly.Clone(Of IMiniGraphConfiguration)(minigraphConfig)

                                                ' The coordinate is given by row index and column
                                                ' name.
                                                config.Coordinates.Add(New GarroTix.MiniGraph.RowCol(iRow, gridCol.Name))


                                                lastLevelRenderer = varMiniGraph.CreateRenderer(config)
                                                ' Stored at the group's top-left cell through
                                                ' Me.MiniGraph.
                                                Me.MiniGraph(iRow, mergeCellRangeMeasuresPosition.LeftCol) = lastLevelRenderer

                                                renderersToFill.Add(lastLevelRenderer)
                                            End If
                                        End If
                                    Next iRow
                                Next gridCol
                            End If
                        End If
                    Next

                    ' The data load runs once for all renderers created above.
                    Try
                        ' A load failure is shown to the user, and the method still sizes columns
                        ' and rows.
                        MiniGraph_DataLoad(renderersToFill)
                    Catch ex As Exception
                        ' The message starts with a fixed text, followed by the exception message.
                        System.Windows.Forms.MessageBox.Show("SetMiniGraph - renderersToFIll" + vbNewLine + ex.Message, "CubePlayer", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                    OnPropertyChanged(PropertyEnum.ProgressStatusMessage,
                                      "!30;100;" + My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)

                    ' Keeps the last column at its computed width.
                    flex.ExtendLastCol = False
                End If

                ' Used only to measure text, with Me.Font rather than the grid's cell styles.
                Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(Me.Handle)

                Dim bManualRowHeightSet As Boolean = False
                ' Zero means no manual height was found, and rows are autosized.
                Dim RowHeight As Decimal = 0

                ' A grid with one row or one column skips column sizing entirely.
                If flex.Rows.Count > 1 AndAlso
                flex.Cols.Count > 1 Then

                    ' Fixed columns are autosized over all rows, including the sum rows.
                    flex.AutoSizeCols(0, 0, flex.Rows.Count - 1, FixedColumnCount - 1, 0, AutoSizeFlags.None)

                    ' Fixed cell text that does not fit ends in an ellipsis instead of being cut.
                    flex.Styles.Fixed.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                    For iCol = Me.FixedColumnCount To iCol2render_lastcolumn
                        ' The merged range is read in the last data row. Example: a range over
                        ' columns 4-6 there gives widths of 0 to columns 5 and 6.
                        mergeCellRangeMeasuresPosition = flex.GetMergedRange(iRow2render_countboxes_last, iCol)
                        ' A column whose cell in the last data row lies inside a range starting
                        ' further left gets width 0. The group's width is then carried by its
                        ' first column alone.
                        If mergeCellRangeMeasuresPosition.LeftCol <> iCol Then
                            flex.Cols(iCol).Width = 0
                        Else
                            ' The renderer is looked up in the first data row only. A column
                            ' without one there is autosized.
                            varMiniGraph_Renderer = varMiniGraph(flex.Rows.Fixed, iCol)
                            ' A renderer exists only where the full rebuild created one or kept
                            ' one.
                            If varMiniGraph_Renderer IsNot Nothing Then

                                ' The "width" value applies only when manual_width is set and a
                                ' chart type is chosen. Otherwise the width is computed from text.
                                bAutoWidth = Not varMiniGraph_Renderer.Configuration.GetValue(Of Boolean)("manual_width")
                                If Not bAutoWidth AndAlso _
                                    varMiniGraph_Renderer.Configuration.MiniGraphType <> MiniGraphType.None Then

                                    dwidth = varMiniGraph_Renderer.Configuration.GetValue(Of Decimal)("width")
                                    ' Convert.ToInt32 rounds the decimal, e.g. a width of 120.6
                                    ' gives 121.
                                    flex.Cols(iCol).Width = Convert.ToInt32(dwidth)


                                Else


                                    ' Without a chart type, the value text uses the measure's own
                                    ' format.
                                    If varMiniGraph_Renderer.Configuration.MiniGraphType = MiniGraphType.None Then


                                        ' The format string comes from the "Query_Measure_Format"
                                        ' value of the configuration.
                                        strMeasureFormat = varMiniGraph_Renderer.Configuration.GetValue(Of String)("Query_Measure_Format")

                                        ' max_value is formatted as the longest expected value
                                        ' text.
                                        dMaxValue = varMiniGraph_Renderer.Configuration.GetValue(Of Double)("max_value")

                                        LongestMeasureString = dMaxValue.ToString(strMeasureFormat)
                                    Else
                                        ' Charted measures use the "number_format" value instead.
                                        strMeasureFormat = varMiniGraph_Renderer.Configuration.GetValue(Of String)("number_format")
                                        dMaxValue = varMiniGraph_Renderer.Configuration.GetValue(Of Double)("max_value")

                                        LongestMeasureString = dMaxValue.ToString(strMeasureFormat)

                                        ' The bound with the larger magnitude is formatted.
                                        ' Example: max_value 120 and min_value -450 give 120 > 450
                                        ' false, so "-450" in number_format is measured.
                                        If varMiniGraph_Renderer.Configuration.GetValue(Of Double)("max_value") > _
                                            varMiniGraph_Renderer.Configuration.GetValue(Of Double)("min_value") * -1 Then

                                            dMaxValue = varMiniGraph_Renderer.Configuration.GetValue(Of Double)("max_value")

                                            LongestMeasureString = dMaxValue.ToString(strMeasureFormat)

                                        Else

                                            dMaxValue = varMiniGraph_Renderer.Configuration.GetValue(Of Double)("min_value")

                                            LongestMeasureString = dMaxValue.ToString(strMeasureFormat)

                                        End If

                                    End If

                                    'find longest cell value for width calculation
                                    longestString = String.Empty

                                    ' Header rows before GridRowNumberCorrection are not measured.
                                    iFirstHeaderRow = GridRowNumberCorrection
                                    For colPosition2 = iFirstHeaderRow To flex.Rows.Fixed - 1
                                        ' Each header cell of the column is measured with Me.Font,
                                        ' and the widest text is kept.
                                        If gr.MeasureString(flex(colPosition2, iCol).ToString, Me.Font).Width > _
                                            gr.MeasureString(longestString, Me.Font).Width Then

                                            longestString = flex(colPosition2, iCol).ToString

                                        End If
                                    Next colPosition2

                                    ' Header text gets 20 extra width; the value text gets none at
                                    ' this step.
                                    If gr.MeasureString(longestString, Me.Font).Width > _
                                        gr.MeasureString(LongestMeasureString, Me.Font).Width Then

                                        measureWidth = gr.MeasureString(longestString, Me.Font)
                                        measureWidth.Width += 20
                                    Else
                                        measureWidth = gr.MeasureString(LongestMeasureString, Me.Font)
                                    End If

                                    ' A legend adds width only when a chart type is set.
                                    LegendWidth = 0
                                    If varMiniGraph_Renderer.Configuration.GetValue(Of Boolean)("legend") AndAlso _
                                        varMiniGraph_Renderer.Configuration.MiniGraphType <> MiniGraphType.None Then

                                        ' A positive LegendWidth is rounded to an integer width.
                                        If varMiniGraph_Renderer.Configuration.GetValue(Of Decimal)("LegendWidth") > 0 Then

                                            LegendWidth = Convert.ToInt32(varMiniGraph_Renderer.Configuration.GetValue(Of Decimal)("LegendWidth"))
                                        Else
                                            ' A legend with no positive LegendWidth reserves 100.
                                            LegendWidth = 100
                                        End If
                                    End If

                                    ' Example with text 80 wide and a 100 legend: Chart gives 80 +
                                    ' 60 + 100 = 240. Another chart type over 3 merged columns
                                    ' gives 15 + 80 + 30 + 100 = 225, and None gives 15 + 80 = 95.
                                    ' Convert.ToInt32 rounds a half to the even integer.
                                    If varMiniGraph_Renderer.Configuration.MiniGraphType = MiniGraphType.Chart Then
                                        ' Chart width is the text width plus 60 plus the legend,
                                        ' and it does not depend on the merged span.
                                        flex.Cols(iCol).Width = Convert.ToInt32(measureWidth.Width + 60 + LegendWidth)
                                    ElseIf varMiniGraph_Renderer.Configuration.MiniGraphType = MiniGraphType.None Then
                                        flex.Cols(iCol).Width = Convert.ToInt32(15 + measureWidth.Width)
                                    Else
                                        flex.Cols(iCol).Width = Convert.ToInt32(15 + measureWidth.Width + ((mergeCellRangeMeasuresPosition.RightCol _
                                            - mergeCellRangeMeasuresPosition.LeftCol + 1) * 10) + LegendWidth)
                                    End If

                                    ' The floor is 60 plus the legend width. For example, None
                                    ' with text 30 wide gives 45, which is raised to 60.
                                    If flex.Cols(iCol).Width < 60 + LegendWidth Then
                                        ' Raises the width to the floor, e.g. a legend of 100
                                        ' gives a minimum width of 160.
                                        flex.Cols(iCol).Width = 60 + LegendWidth
                                    Else
                                        flex.Cols(iCol).Width = flex.Cols(iCol).Width
                                    End If

                                End If
                            Else
                                ' A column without a renderer in the first data row is autosized.
                                flex.AutoSizeCol(iCol)
                            End If
                        End If
                    Next iCol

                    ' Sent after all data columns have been sized.
                    OnPropertyChanged(PropertyEnum.ProgressStatusMessage, _
                        "!90;100;" + My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)

                End If
                ' The Graphics object is released after measuring. An exception before this point
                ' skips the release.
                gr.Dispose()

                ' Sent after sizing and before the row heights are set.
                OnPropertyChanged(PropertyEnum.ProgressStatusMessage, _
                    "!100;100;" + My.Resources.CubePlayerLocalization.Z0029_TABLE)


                ' The tallest positive "hight" among measures with "manual_hight" set wins, and it
                ' applies to data rows only. Key names are read as spelled. Any failure while
                ' reading falls back to automatic row heights.
                Try
                    ' Every query measure is checked, not only those that have a configuration.
                    For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                        If measure.Display IsNot Nothing Then

                            ' A measure without the "manual_hight" value set is ignored, whatever
                            ' its "hight".
                            bManualRowHeightSet = measure.Display.GetValue(Of Boolean)("manual_hight")

                            If bManualRowHeightSet = True Then
                                If measure.Display.GetValue(Of Decimal)("hight") > 0 Then


                                    If measure.Display.GetValue(Of Decimal)("hight") > RowHeight Then

                                        RowHeight = measure.Display.GetValue(Of Decimal)("hight")
                                    End If
                                End If
                            End If
                        End If

                    Next
                Catch ex As Exception
                    ' Any failure while reading resets the height to 0, so rows are autosized.
                    RowHeight = 0
                End Try

                If RowHeight > 0 Then

                    ' Rows from the first data row on are set, sum rows included.
                    For iRow = flex.Rows.Fixed To flex.Rows.Count - 1
                        flex.Rows(iRow).Height = Convert.ToInt32(RowHeight)
                    Next iRow
                Else
                    ' Without a manual height, the grid sizes all rows to their content.
                    flex.AutoSizeRows()
                End If

                ' Redraw is turned on again after all merges and sizes are set.
                flex.Redraw = True

                ' Filtering is switched only while MiniGraph is active; otherwise it keeps its
                ' earlier setting.
                If Me.MiniGraph.Active Then
                    ' Filtering is allowed only when MiniGraph_CheckIfAllNumberic accepts the
                    ' query measures.
                    If MiniGraph_CheckIfAllNumberic(QueryTableResult.QueryMeasures) Then
                        flex.AllowFiltering = True
                    Else
                        flex.AllowFiltering = False
                    End If
                End If


                ' Nothing is sent as the progress message after the layout has finished.
                OnPropertyChanged(PropertyEnum.ProgressStatusMessage, Nothing)
            Catch ex As Exception
                ' Any exception ends the body here and is passed to Ostalo.E.
                GridQueryControl.Redraw = True
                ' Redraw is turned on before the exception is passed on, so the grid does not stay
                ' frozen.
                GarroTix.Utility.Ostalo.E(ex)
            End Try

            ' Reached after the body completes or after a caught exception. The Exit Sub returns
            ' inside the Try skip it, so resizing then stays as Columns only.
            GridQueryControl.AllowResizing = AllowResizingEnum.Both

        End Sub
#End Region


    End Class


End Namespace
