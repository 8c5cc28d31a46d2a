' Lays out the query results grid for mini graphs and creates their renderers. On a full pass it
' groups the measure rows or columns, turns the grid's automatic header grouping into explicit
' custom merges, and adds header and data-row spans according to each configuration's MergeColumns
' and MergeRows. It then makes one renderer for the top-left cell of each span and hands the new
' renderers to MiniGraph_DataLoad. Both the full pass and the bSamoRendaj pass then set column
' widths from each renderer's configuration and from measured text, set row heights from any
' manual height or by auto-sizing, and switch filtering. EnumerateMeasures runs before MeasureMap
' is read, and varMiniGraph, MeasureMap and the grid's MergedRanges are the state that later steps
' and later calls rely on.
Option Strict Off
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Lays out the query grid for mini graphs. It orders measure rows or columns, merges
        ''' header and data cells from each measure's MergeColumns and MergeRows settings, and
        ''' creates one renderer per merged cell. Then it sizes columns and rows. When bSamoRendaj
        ''' is True the layout, merges and renderers from the last full run are kept, and only the
        ''' settings of the existing renderers are refreshed from measureDisplayTypes.
        ''' measureDisplayTypes is iterated without a Nothing check on both renderer paths.
        ''' </summary>
        Public Sub SetMiniGraph(ByVal measureDisplayTypes As List(Of MiniGraph.IMiniGraphConfiguration), Optional ByVal bSamoRendaj As Boolean = False)
            ' When the column hierarchies are missing or empty the method returns before the Try.
            ' The grid, its merges and the existing renderers are left exactly as the previous
            ' call set them.
            If QueryTableResult.CPColumnQueryHierarchies Is Nothing Then Exit Sub
            If QueryTableResult.CPColumnQueryHierarchies Is Nothing OrElse QueryTableResult.CPColumnQueryHierarchies.Count = 0 Then Exit Sub
            ' When measures are not to be sorted, the whole job, including the bSamoRendaj
            ' handling, goes to SetMiniGraph_DoNotSortMeasures. Nothing below runs for that call.
            If QueryTableResult.DoNotSortMeasuresMiniGraph Then
                SetMiniGraph_DoNotSortMeasures(measureDisplayTypes, bSamoRendaj)
                Exit Sub
            End If
            Try
                ' Maps a binding column name to its measure name. Entries are added only when
                ' MeasuresAxisPosition is Row. The map is read in the merge step after izlezi when
                ' bIsMeasCol is False, to find the configuration that governs a data column.
                Dim dictMeasNames As New Dictionary(Of String, String)
                ' True only when MeasuresAxisPosition is Column. After izlezi it chooses between
                ' the row-driven MergeRows pass and the column-driven one. It stays False on the
                ' bSamoRendaj path, which never reaches that step.
                Dim bIsMeasCol As Boolean = False
                Dim grd As C1.Win.C1FlexGrid.C1FlexGrid = Me.GridQueryControl
                ' Keyed by each configuration's "measure" value. Add throws on a repeated measure
                ' name. The outer Catch then ends the method after varMiniGraph has already been
                ' cleared, so the grid is left without renderers.
                Dim graphProps As New Dictionary(Of String, MiniGraph.IMiniGraphConfiguration)
                ' Set by the Column branch to the fixed column whose first data row holds the
                ' measure member. The MergeRows pass later uses it as the default column whose
                ' vertical ranges decide how data rows are grouped.
                Dim iMeasureCol As Integer = -1
                ' Counts the configurations added to graphProps. Only the test against 1 below
                ' reads it, to take the short route when nothing is configured.
                Dim highestuniqueMeasureColNumber As Integer = 0
                ' Trailing summary rows are excluded from merging and renderers. With 50 rows and
                ' 2 summary rows, finalRow is 47. finalCol below works the same for summary
                ' columns.
                Dim finalRow As Integer = grd.Rows.Count - 1 - QueryTableResult.SumRowCount

                Dim finalCol As Integer = grd.Cols.Count - 1 - QueryTableResult.SumColumnCount

                ' A working range that is reused for header spans, data spans and the renderer
                ' lookup. Each GetCellRange or GetMergedRange replaces it, so every read refers to
                ' the most recent assignment.
                Dim crTobeMerged As C1.Win.C1FlexGrid.CellRange

                ' Runs on both paths before MeasureMap is read, both by the configuration loop
                ' here and by the renderer loop further down.
                Call EnumerateMeasures(True)

                ' The empty Then branch sends a bSamoRendaj call past the whole layout block to
                ' the renderer section. Column sizing, row heights, numeric display and filtering
                ' still run for it afterwards.
                If bSamoRendaj Then
                Else
                    ' Renderers from the previous run are dropped only on the full path. The
                    ' bSamoRendaj path below reuses varMiniGraph.Renderers.
                    varMiniGraph.Clear()

                    ' In any other results mode the method returns with the renderers cleared and
                    ' nothing rebuilt.
                    If mvarResultsMode <> GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.QueryResults Then Exit Sub

                    ' Runs only on a full pass in QueryResults mode, and before any header text is
                    ' restored or any range is merged.
                    Call PrepareMeasureStyles()
                    If QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Column Then bIsMeasCol = True
                    ' A Nothing list skips this loop. graphProps then stays empty and the counter
                    ' stays 0, so the method leaves at the no-configuration check below and never
                    ' reaches the renderer loop.
                    If Not measureDisplayTypes Is Nothing Then
                        For Each md As MiniGraph.IMiniGraphConfiguration In measureDisplayTypes
                            ' The "measure" value is the only link between a configuration and a
                            ' measure. The renderer loops and the bSamoRendaj update read the same
                            ' key, so a configuration whose value names no mapped measure gets no
                            ' renderer.
                            Dim measName As String = md.GetValue(Of String)("measure")
                            graphProps.Add(measName, md)
                            highestuniqueMeasureColNumber += 1
                            ' Column-name-to-measure entries are kept only when measures lie on
                            ' columns. They are read in the measures-on-columns merge below.
                            If Not MeasureMap.ContainsKey(measName) Or QueryTableResult.MeasuresAxisPosition <> QueryTableResult.enumMeasureAxisPosition.Row Then Continue For
                            ' Every binding column of the measure is recorded. A column name
                            ' already added for another measure makes Add throw, which ends the
                            ' layout in the outer Catch.
                            Dim members As List(Of String) = MeasureMap(measName)
                            For Each bindingFieldName As String In members
                                dictMeasNames.Add(bindingFieldName, measName)
                            Next
                        Next
                    End If

                    ' Old merges are removed and merging is turned off before visibility is reset
                    ' and columns are auto-sized, so this first sizing works on single cells and
                    ' not on spans from the last run.
                    grd.MergedRanges.Clear()
                    grd.AllowMerging = AllowMergingEnum.None

                    ' Every later return turns Redraw back on.
                    grd.Redraw = False
                    'strt: reset columns visibility

                    For i As Integer = 0 To grd.Cols.Count - 1
                        ' Columns hidden in an earlier run are shown again. The width step at the
                        ' end narrows covered columns to width 0 and does not hide them.
                        grd.Cols(i).Visible = True
                    Next
                    ' Nothing converts to 0 here under Option Strict Off. Sizing covers the header
                    ' rows and the first data row, and leaves out the summary columns.
                    grd.AutoSizeCols(0, 0, GridQueryControl.Rows.Fixed, finalCol, Nothing, Nothing)

                    ' This is the upper bound of the caption-restoring loop. Because the loop runs
                    ' up to and including Rows.Fixed, it also visits the first data row whenever
                    ' the grid has one.
                    Dim lastFixedRow As Integer = grd.Rows.Fixed

                    ' When the grid has only fixed rows, Rows.Fixed is past the last row, so the
                    ' loop below stops one row earlier.
                    If grd.Rows.Fixed = grd.Rows.Count Then
                        lastFixedRow -= 1
                    End If
                    'end: reset columns visibility
                    If QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Row Then
                        ' The scan runs over the header rows and the first data row, from the
                        ' first data column to finalCol, so summary columns keep their text.
                        For row As Integer = 0 To lastFixedRow
                            For col As Integer = FixedColumnCount To finalCol
                                Dim o As Object = grd.GetUserData(row, col)


                                ' Earlier runs write "first - last" range text into these header
                                ' cells. Captions are restored from the Member kept in UserData
                                ' before merging again.
                                If TypeOf (o) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                    Dim caption As String = DirectCast(o, Microsoft.AnalysisServices.AdomdClient.Member).Caption

                                    If grd(row, col).ToString <> caption Then
                                        grd(row, col) = caption
                                    End If
                                End If
                            Next
                        Next
                    End If
                    ' FixedOnly is only a temporary setting. If the size check passes, merging is
                    ' switched to Custom further down.
                    grd.AllowMerging = AllowMergingEnum.FixedOnly
                    ' With no configurations there is nothing to render. Free merging and plain
                    ' auto-sizing are used instead.
                    If highestuniqueMeasureColNumber < 1 Then
                        grd.AllowMerging = AllowMergingEnum.Free
                        grd.AutoSizeCols()
                        grd.AutoSizeRows()
                        grd.Redraw = True
                        Exit Sub
                    End If

                    ' Asks before building over 20000 cells. 250 rows by 100 columns is 25000 and
                    ' asks. On No, the grid keeps FixedOnly merging and no renderers are made.
                    If QueryTableResult.RowCount * QueryTableResult.ColumnCount > 20000 Then
                        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0028_20000_CELLS & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0028_20000_CELLS_1 & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                            ' On No only the columns are auto-sized. Merges stay cleared, row
                            ' heights are left as they are, and no renderers exist, because
                            ' varMiniGraph was cleared above.
                            grd.AutoSizeCols()
                            grd.Redraw = True
                            Exit Sub
                        End If
                    End If

                    'strt: add merge cols
                    Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ObavestiStatusniBar, My.Resources.CubePlayerLocalization.Z0029_PREPARING_MINIGRAPHS & ".")

                    ' Setting Both and then Columns leaves only column resizing allowed while the
                    ' layout is built. The statement after the Try sets Both again once the method
                    ' finishes or fails.
                    grd.AllowResizing = AllowResizingEnum.Both
                    grd.AllowResizing = AllowResizingEnum.Columns
                    grd.SelectionMode = SelectionModeEnum.CellRange
                    grd.FocusRect = FocusRectEnum.None

                    grd.AllowMerging = AllowMergingEnum.Custom

                    grd.MergedRanges.Clear()

                    ' The first range on this path covers all data cells except the summary rows
                    ' and summary columns.
                    crTobeMerged = grd.GetCellRange(grd.Rows.Fixed, FixedColumnCount, finalRow, finalCol)

                    ' The enumeration order of MeasureMap sets the left-to-right order of the
                    ' measure column blocks in the Row branch below.
                    Dim meme As Dictionary(Of String, List(Of String)).Enumerator = MeasureMap.GetEnumerator

                    If QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Column Then
                        ' The bound includes FixedColumnCount itself, which is the first data
                        ' column, so a measure member in the first data column is also found.
                        For col As Integer = 0 To FixedColumnCount
                            ' Looks for the measure column among columns 0 to FixedColumnCount in
                            ' the first data row, by a case-insensitive prefix of measuresHUn plus
                            ' ".". iMeasureCol stays -1 if none matches.
                            Dim o As Object = grd.GetUserData(grd.Rows.Fixed, col)
                            If TypeOf (o) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                If DirectCast(o, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName.ToLower.StartsWith(measuresHUn.ToLower & ".") Then
                                    iMeasureCol = col
                                    Exit For
                                End If
                            End If
                        Next

                        ' Moved rows are placed from QueryTableResult.FixedRowCount, not from
                        ' grd.Rows.Fixed. fixedRowNum only grows, so rows end up grouped in
                        ' QueryMeasures order.
                        Dim fixedRowNum As Integer = QueryTableResult.FixedRowCount
                        Dim iCurrentRow As Integer = 0
                        For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            iCurrentRow = fixedRowNum
                            ' Moving a matched row up to fixedRowNum shifts the rows already
                            ' scanned down by one, so row + 1 is still the next unscanned row.
                            ' Each pass starts after the rows already placed. For measures A, B
                            ' and rows B1, A1, B2, A2 the result is A1, A2, B1, B2.
                            For row As Integer = iCurrentRow To grd.Rows.Count - 1
                                If grd.GetUserData(row, iMeasureCol).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    ' The match compares the member's UniqueName with MeasureName,
                                    ' ignoring case.
                                    If qm.MeasureName.ToLower = DirectCast(grd.GetUserData(row, iMeasureCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName.ToLower Then
                                        grd.Rows.Move(grd.Rows(row).Index, fixedRowNum)
                                        fixedRowNum += 1
                                    End If
                                End If
                            Next
                        Next
                    ElseIf QueryTableResult.QueryMeasures.Count > 1 AndAlso QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Row Then

                        ' currentCol is the next free slot. Starting at the first data column, the
                        ' measure blocks are packed next to each other, and columns that belong to
                        ' no mapped measure end up to their right. With a single query measure
                        ' this branch is skipped and no column is moved.
                        Dim currentCol As Integer = FixedColumnCount
                        While meme.MoveNext
                            Dim dd As KeyValuePair(Of String, List(Of String)) = meme.Current
                            For Each s As String In dd.Value
                                ' Moves each measure's binding columns next to each other,
                                ' starting at the first data column, in MeasureMap order.
                                grd.Cols.Move(grd.Cols(s).Index, currentCol)
                                currentCol += 1
                            Next
                        End While

                    End If
                    'end: add merge cols

                    Dim mergedVCells As New List(Of C1.Win.C1FlexGrid.CellRange)

                    ' measureListRow is the header row that receives the "first - last" range
                    ' captions. It starts as -1 when no level row was found.
                    Dim measureListRow As Integer = -1
                    ' measureRow first holds an index into hhhh and is later turned into a grid
                    ' row number, or stays -1 when there is no measures row.
                    Dim measureRow As Integer = -1


                    ' The first column of the run that is being built. Each branch below starts it
                    ' at FixedColumnCount.
                    Dim measureCol As Integer = -1

                    ' Tells whether the measure of the current run allows merging across columns.
                    ' It is recomputed for each run before it is tested.
                    Dim bIsCurrentMeasMerged As Boolean = False
                    '
                    ' ** moj deo
                    '
                    Dim hhhh As New List(Of KeyValuePair(Of String, Integer))


                    ' Collects each header row except the measures row whose first data-column
                    ' cell holds a Member, top to bottom, as level name and row index.
                    For fixedRow As Integer = 0 To grd.Rows.Fixed - 1
                        If fixedRow <> Me.MeasuresRow Then
                            Dim o As Object = grd.GetUserData(fixedRow, Me.FixedColumnCount)
                            If TypeOf (o) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                hhhh.Add(New KeyValuePair(Of String, Integer)(DirectCast(o, Microsoft.AnalysisServices.AdomdClient.Member).LevelName, fixedRow))
                            End If
                        End If
                    Next

                    ' measureListRow starts as the deepest collected level row. The checks further
                    ' down may choose a different row.
                    If hhhh.Count > 0 Then
                        Dim o As KeyValuePair(Of String, Integer) = hhhh(hhhh.Count - 1)
                        measureListRow = o.Value

                        ' Example: with three level rows and MeasuresRow 1, measureRow becomes
                        ' index 2, the deepest level, and the Else below turns that index into its
                        ' grid row. With MeasuresRow -1 it stays -1 and no lookup is done.
                        measureRow = hhhh.Count
                        If Me.MeasuresRow > -1 Then
                            measureRow -= 1
                        ElseIf Me.MeasuresRow = -1 Then
                            measureRow = -1
                        Else
                            measureRow -= 0
                        End If

                        If measureRow = -1 Then
                        Else

                            o = hhhh(measureRow)
                            measureRow = o.Value

                        End If

                    End If

                    ' FixedOnly is switched on only so that GetMergedRange returns the automatic
                    ' merge of equal adjacent header cells. Those ranges are recorded here and
                    ' added as explicit ranges once Custom merging is back on, which fixes the
                    ' automatic header grouping in place.
                    grd.AllowMerging = AllowMergingEnum.FixedOnly
                    ' Every header row except measureListRow is recorded. Leaving that row out
                    ' lets the branches below place their own spans on it instead of the automatic
                    ' grouping.
                    For row As Integer = 0 To grd.Rows.Fixed - 1
                        If row <> measureListRow Then

                            '
                            ' StartCol
                            '
                            For col As Integer = Me.FixedColumnCount To finalCol
                                crTobeMerged = grd.GetMergedRange(row, col)
                                ' A run of equal header cells is recorded once for each column it
                                ' covers. Adding the same range again later replaces the earlier
                                ' copy, so one range remains.
                                mergedVCells.Add(crTobeMerged)
                            Next
                            '
                            ' EndCol
                            '
                        End If
                    Next

                    '
                    ' e.moj deo
                    '
                    grd.AllowMerging = AllowMergingEnum.Custom

                    For Each crt As C1.Win.C1FlexGrid.CellRange In mergedVCells
                        ' The True argument makes the collection drop ranges that overlap the new
                        ' one. The order of the Add calls through the rest of this method
                        ' therefore decides which merge survives.
                        grd.MergedRanges.Add(crt, True)
                    Next

                    ' The header row taken as the parent level when spans are built. With one
                    ' level it is measureRow, or GridRowNumberCorrection when no measure is
                    ' specified. With several levels it is measureRow - 1, or hhhh.Count - 2 when
                    ' no measure is specified.
                    Dim iStartRowMergeList As Integer = 0
                    If hhhh.Count = 1 Then
                        If QueryTableResult.MeasureNotSpecified Then

                            iStartRowMergeList = 0 + GridRowNumberCorrection

                        Else

                            iStartRowMergeList = measureRow
                        End If

                    ElseIf hhhh.Count > 1 Then

                        If QueryTableResult.MeasureNotSpecified Then

                            iStartRowMergeList = hhhh.Count - 2

                        Else

                            iStartRowMergeList = measureRow - 1

                        End If

                    End If

                    ' With a single level that lies above MeasuresRow, that level row becomes
                    ' measureListRow and measureRow is set back to -1. The first two header
                    ' branches below test for this value.
                    If hhhh.Count = 1 Then
                        Dim o As KeyValuePair(Of String, Integer) = hhhh(0)
                        If Me.MeasuresRow > o.Value Then

                            Dim oo As KeyValuePair(Of String, Integer) = hhhh(0)
                            measureListRow = oo.Value
                            measureRow = -1

                        Else

                        End If
                    ElseIf hhhh.Count > 1 Then
                        ' MeasuresRow is never one of the collected rows, so one of these three
                        ' tests always holds. With two or more levels, measureListRow is always
                        ' the last level row and measureRow the level row above it.
                        If Me.MeasuresRow > hhhh(hhhh.Count - 1).Value Then

                            Dim oo As KeyValuePair(Of String, Integer) = hhhh(hhhh.Count - 1)
                            measureListRow = oo.Value
                            oo = hhhh(hhhh.Count - 2)
                            measureRow = oo.Value

                        ElseIf Me.MeasuresRow > hhhh(hhhh.Count - 2).Value Then

                            Dim oo As KeyValuePair(Of String, Integer) = hhhh(hhhh.Count - 1)
                            measureListRow = oo.Value
                            oo = hhhh(hhhh.Count - 2)
                            measureRow = oo.Value

                        ElseIf Me.MeasuresRow < hhhh(hhhh.Count - 2).Value Then
                            Dim oo As KeyValuePair(Of String, Integer) = hhhh(hhhh.Count - 1)
                            measureListRow = oo.Value
                            oo = hhhh(hhhh.Count - 2)
                            measureRow = oo.Value

                        End If
                    End If



                    ' These hold the captions of the first and last member of a span, which are
                    ' joined into the "first - last" text shown in the merged header.
                    Dim sFromField As String = ""
                    Dim sToField As String = ""
                    ' bFirstRun is never set to False in this method, so merged level headers
                    ' always show "first caption - last caption". The level name worked out into
                    ' nazNivo is only used by the other branch.
                    Dim bFirstRun As Boolean = True
                    ' nazNivo is reused for unrelated values: a shortened level name, a member
                    ' UniqueName used as a run key, a cell's old text, and a measure name. Each
                    ' use assigns it before reading it.
                    Dim nazNivo As String
                    ' The UniqueName of the member in the row being scanned at the current column.
                    ' Comparing it with the run key shows where a span ends.
                    Dim sCurrentField As String

                    If QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Column Then

                    ElseIf measureRow = -1 AndAlso hhhh.Count = 1 AndAlso QueryTableResult.QueryMeasures.Count >= 1 AndAlso Me.MeasureMap.Count = 0 Then

                        ' Case of one level, no measures row and no mapped measures. The whole
                        ' level row is spanned from the first data column to finalCol when the
                        ' first data column's measure has MergeColumns. Otherwise control goes
                        ' straight to izlezi. For data columns 2 to 13 with captions Jan to Dec
                        ' the header reads "Jan - Dec".
                        iStartRowMergeList = 0
                        measureCol = FixedColumnCount
                        Dim measuresNam As String = Me.QueryTableResult.GetFastQueryMeasure(grd, measureListRow, measureCol).MeasureName
                        If graphProps.ContainsKey(measuresNam) Then
                            If Not graphProps(measuresNam).MergeColumns Then GoTo izlezi
                        Else
                            GoTo izlezi
                        End If
                        nazNivo = DirectCast(grd.GetUserData(iStartRowMergeList, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).LevelName

                        ' Reduces a level name to its last part. "[Date].[Calendar].[Month]"
                        ' becomes "Month", and "&[" keys are treated like "[" parts. Without any
                        ' "].[", LastIndexOf gives -1 and the cut starts at index 2.
                        nazNivo = Replace(nazNivo, "].&[", "].[")
                        nazNivo = nazNivo.Substring(nazNivo.LastIndexOf("].[") + 3)
                        nazNivo = nazNivo.Substring(0, nazNivo.Length - 1)
                        ' measureListRow here is the single level row chosen above, so the span
                        ' sits on the row that holds the members.
                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, finalCol)

                        If bFirstRun Then
                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                            sToField = DirectCast(grd.GetUserData(measureListRow, finalCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                            crTobeMerged.Data = sFromField & " - " & sToField
                        Else
                            crTobeMerged.Data = nazNivo
                        End If
                        ' Each data row is merged over the same columns as its header, so one
                        ' renderer covers the span.
                        grd.MergedRanges.Add(crTobeMerged, True)
                        For fixedRow As Integer = grd.Rows.Fixed To finalRow
                            crTobeMerged = grd.GetCellRange(fixedRow, crTobeMerged.LeftCol, fixedRow, crTobeMerged.RightCol)
                            grd.MergedRanges.Add(crTobeMerged, True)
                        Next

                    ElseIf measureRow = -1 AndAlso hhhh.Count = 0 AndAlso QueryTableResult.QueryMeasures.Count >= 1 AndAlso Me.MeasureMap.Count > 0 Then
                        Dim grid As QueryMeasure = Nothing

                        Dim bIsMultiMeasure As Boolean = False

                        Dim bFound As Boolean = False

                        ' Case of no level rows. Each data column's cell in row 0 is added as its
                        ' own single-cell range, which removes any wider automatic merge recorded
                        ' there, so no header in that row spans two columns.
                        measureListRow = 0
                        measureCol = FixedColumnCount

                        nazNivo = DirectCast(grd.GetUserData(MeasuresRow, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                        For currentCol As Integer = FixedColumnCount To finalCol
                            sCurrentField = DirectCast(grd.GetUserData(MeasuresRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                            Dim current As Integer = currentCol
                            Dim measuresNam As String = Me.QueryTableResult.GetFastQueryMeasure(grd, measureListRow, measureCol).MeasureName

                            If graphProps.ContainsKey(sCurrentField) Then
                                measuresNam = sCurrentField
                                If graphProps(measuresNam).MergeColumns Then
                                    ' This writes into the caller's configuration object, since
                                    ' graphProps holds the same instances as measureDisplayTypes.
                                    ' The measure then also has MergeColumns False in the renderer
                                    ' loop below and in any later call that reuses the list.
                                    graphProps(measuresNam).MergeColumns = False
                                    bIsCurrentMeasMerged = False
                                Else
                                    bIsCurrentMeasMerged = False
                                End If
                            Else
                                bIsCurrentMeasMerged = False
                            End If
                            ' Adding a single-cell range with True drops any recorded range that
                            ' overlaps this cell.
                            crTobeMerged = grd.GetCellRange(measureListRow, currentCol, measureListRow, currentCol)
                            grd.MergedRanges.Add(crTobeMerged, True)
                        Next
                        GoTo izlezi
                    ElseIf hhhh.Count = 1 AndAlso QueryTableResult.QueryMeasures.Count > 1 AndAlso Me.MeasureMap.Count > 0 AndAlso QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Row Then
                        Dim grid As QueryMeasure = Nothing

                        Dim bFound As Boolean = False

                        Dim bIsMultiMeasure As Boolean = False
                        ' Runs are keyed by the measure member's UniqueName in MeasuresRow.
                        ' nazNivo holds the key of the current run and measureCol its first
                        ' column. A run ends when the key changes (bFound) or at finalCol
                        ' (bIsMultiMeasure).
                        measureCol = FixedColumnCount
                        nazNivo = DirectCast(grd.GetUserData(MeasuresRow, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName

                        For currentCol As Integer = FixedColumnCount To finalCol
                            sCurrentField = DirectCast(grd.GetUserData(MeasuresRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            Dim measureValue As String = sCurrentField
                            If nazNivo <> sCurrentField Then
                                bFound = True
                            Else
                                bFound = False
                            End If

                            ' Example: keys A A A B B in columns 2 to 6. At column 5 the key
                            ' changes, so columns 2 to 4 form one span. At column 6 the
                            ' last-column rule closes 5 to 6. If the key changes exactly at
                            ' finalCol, the span before it ends at finalCol - 1 and the last
                            ' column gets no range of its own.
                            If currentCol = finalCol Then
                                bIsMultiMeasure = True
                            Else
                                bIsMultiMeasure = False
                            End If

                            If bFound Or bIsMultiMeasure Then
                                Dim current As Integer = currentCol
                                ' The merge decision uses the measure found at the run's first
                                ' column in measureListRow, not the measure of the column that
                                ' ended the run.
                                Dim measuresNam As String = Me.QueryTableResult.GetFastQueryMeasure(grd, measureListRow, measureCol).MeasureName
                                If graphProps.ContainsKey(measuresNam) Then
                                    If graphProps(measuresNam).MergeColumns Then
                                        bIsCurrentMeasMerged = True
                                    Else
                                        bIsCurrentMeasMerged = False
                                    End If
                                Else
                                    bIsCurrentMeasMerged = False
                                End If

                                If bIsCurrentMeasMerged Then
                                    If graphProps.ContainsKey(measuresNam) Then
                                        If Not graphProps(measuresNam).MergeColumns Then
                                            measureCol = current
                                            Continue For
                                        End If
                                    Else
                                        measureCol = current
                                        Continue For
                                    End If
                                    nazNivo = DirectCast(grd.GetUserData(measureListRow, current), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                    nazNivo = Replace(nazNivo, "].&[", "].[")
                                    nazNivo = nazNivo.Substring(nazNivo.LastIndexOf("].[") + 3)
                                    nazNivo = nazNivo.Substring(0, nazNivo.Length - 1)
                                    If Not bIsMultiMeasure Or (bIsMultiMeasure AndAlso bFound) Then
                                        ' A run ended by a change stops before currentCol. A run
                                        ' ended only by the last column includes it.
                                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, currentCol - 1)
                                        If bFirstRun Then
                                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            sToField = DirectCast(grd.GetUserData(measureListRow, currentCol - 1), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            crTobeMerged.Data = sFromField & " - " & sToField
                                        Else
                                            crTobeMerged.Data = nazNivo
                                        End If
                                    Else
                                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, currentCol)
                                        If bFirstRun Then
                                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            sToField = DirectCast(grd.GetUserData(measureListRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            crTobeMerged.Data = sFromField & " - " & sToField
                                        Else
                                            crTobeMerged.Data = nazNivo
                                        End If
                                    End If
                                    grd.MergedRanges.Add(crTobeMerged, True)
                                    ' Data rows are merged only when the header span covers more
                                    ' than one column.
                                    If Not crTobeMerged.IsSingleCell Then
                                        For fixedRow As Integer = grd.Rows.Fixed To finalRow
                                            crTobeMerged = grd.GetCellRange(fixedRow, crTobeMerged.LeftCol, fixedRow, crTobeMerged.RightCol)
                                            grd.MergedRanges.Add(crTobeMerged, True)
                                        Next
                                    End If
                                End If
                                ' The next run starts at the column that ended this one, whether
                                ' or not a range was added for the run that just ended.
                                measureCol = current
                                nazNivo = sCurrentField
                                bFound = False
                            End If
                        Next
                        GoTo izlezi
                        ' strart: else ( if measAsis = row )

                    ElseIf hhhh.Count > 1 AndAlso Me.MeasureMap.Count > 0 AndAlso QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Row Then

                        ' Case of several levels with mapped measures on rows. A run breaks when
                        ' either the measure or the parent-level member in iStartRowMergeList
                        ' changes, so spans never cross a parent group or a measure boundary.
                        measureCol = FixedColumnCount
                        Dim sFromAttrib As String = ""
                        Dim sToAttrib As String = ""

                        Dim bIsMultiMeasureA As Boolean = False
                        Dim bIsMultiMeasureF As Boolean = False

                        iStartRowMergeList = measureRow

                        nazNivo = DirectCast(grd.GetUserData(iStartRowMergeList, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        ' Without a measures row every column gets the same measure name, either
                        ' the default query measure or the first one. Only a change of parent
                        ' member can then break a run.
                        If MeasuresRow < 0 Then
                            If Not QueryTableResult.DefaultQueryMeasure Is Nothing Then
                                sFromAttrib = QueryTableResult.DefaultQueryMeasure.MeasureName
                            Else
                                sFromAttrib = QueryTableResult.QueryMeasures.Item(0).MeasureName
                            End If
                        Else
                            sFromAttrib = DirectCast(grd.GetUserData(MeasuresRow, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        End If

                        For currentCol As Integer = FixedColumnCount To finalCol
                            sCurrentField = DirectCast(grd.GetUserData(iStartRowMergeList, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            If MeasuresRow < 0 Then
                                If Not QueryTableResult.DefaultQueryMeasure Is Nothing Then
                                    sToAttrib = QueryTableResult.DefaultQueryMeasure.MeasureName
                                Else
                                    sToAttrib = QueryTableResult.QueryMeasures.Item(0).MeasureName
                                End If
                            Else
                                sToAttrib = DirectCast(grd.GetUserData(MeasuresRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            End If

                            If sFromAttrib <> sToAttrib Then
                                bIsMultiMeasureA = True
                            Else
                                bIsMultiMeasureA = False
                                If sCurrentField <> nazNivo Then
                                    bIsMultiMeasureA = True
                                End If
                            End If

                            If currentCol = finalCol Then
                                bIsMultiMeasureF = True
                            Else
                                bIsMultiMeasureF = False
                            End If

                            If bIsMultiMeasureA Or bIsMultiMeasureF Then
                                ' The measure is looked up by name. A Nothing result, or a measure
                                ' without Display, counts as not merged. Display.MergeColumns
                                ' decides first, and the configuration of the measure at the run's
                                ' first column must also allow merging.
                                Dim tQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = QueryTableResult.QueryMeasures(sFromAttrib)

                                If Not tQM Is Nothing AndAlso Not tQM.Display Is Nothing Then
                                    If tQM.Display.MergeColumns Then
                                        bIsCurrentMeasMerged = True
                                    Else
                                        bIsCurrentMeasMerged = False
                                    End If
                                Else
                                    bIsCurrentMeasMerged = False
                                End If
                                If bIsCurrentMeasMerged Then

                                    Dim measuresNam As String = Me.QueryTableResult.GetFastQueryMeasure(grd, measureListRow, measureCol).MeasureName

                                    If graphProps.ContainsKey(measuresNam) Then
                                        ' Both Continue For jumps skip the update of measureCol,
                                        ' nazNivo and sFromAttrib, so the current run keeps
                                        ' growing into the next group.
                                        If Not graphProps(measuresNam).MergeColumns Then Continue For
                                    Else
                                        Continue For
                                    End If

                                    nazNivo = DirectCast(grd.GetUserData(measureListRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                    nazNivo = Replace(nazNivo, "].&[", "].[")
                                    nazNivo = nazNivo.Substring(nazNivo.LastIndexOf("].[") + 3)
                                    nazNivo = nazNivo.Substring(0, nazNivo.Length - 1)

                                    ' The same rule as in the single-level branch: a run ended by
                                    ' a change stops one column short, and a run ended only by the
                                    ' last column includes finalCol.
                                    If Not bIsMultiMeasureF Or (bIsMultiMeasureF AndAlso bIsMultiMeasureA) Then
                                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, currentCol - 1)
                                        If bFirstRun Then
                                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            sToField = DirectCast(grd.GetUserData(measureListRow, currentCol - 1), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            crTobeMerged.Data = sFromField & " - " & sToField
                                        Else
                                            crTobeMerged.Data = nazNivo
                                        End If
                                    Else
                                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, currentCol)
                                        If bFirstRun Then
                                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            sToField = DirectCast(grd.GetUserData(measureListRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            crTobeMerged.Data = sFromField & " - " & sToField
                                        Else
                                            crTobeMerged.Data = nazNivo
                                        End If
                                    End If

                                    grd.MergedRanges.Add(crTobeMerged, True)
                                    ' Unlike the single-level branch, the data rows are merged
                                    ' here even when the header span is a single cell.
                                    For fixedRow As Integer = grd.Rows.Fixed To finalRow
                                        crTobeMerged = grd.GetCellRange(fixedRow, crTobeMerged.LeftCol, fixedRow, crTobeMerged.RightCol)
                                        grd.MergedRanges.Add(crTobeMerged, True)
                                    Next

                                End If
                                measureCol = currentCol
                                nazNivo = sCurrentField
                                sFromAttrib = sToAttrib

                            End If
                        Next
                        GoTo izlezi
                    End If

                    ' This second chain also runs after the measures-on-columns case above, which
                    ' merges nothing in the first chain.
                    If hhhh.Count = 1 Then

                        ' The loop stops at finalRow, so summary rows keep their separate cells.
                        For fixedRow As Integer = grd.Rows.Fixed To finalRow

                            ' Each data row is matched to its measure through column 0. Rows whose
                            ' measure has MergeColumns are merged across the whole data width.
                            Dim measuresNam As String = Me.QueryTableResult.GetFastQueryMeasure(grd, fixedRow, 0).MeasureName
                            If Not graphProps.ContainsKey(measuresNam) Then Continue For

                            If graphProps(measuresNam).MergeColumns Then
                                crTobeMerged = grd.GetCellRange(fixedRow, FixedColumnCount, fixedRow, finalCol)
                                grd.MergedRanges.Add(crTobeMerged, True)
                            End If

                        Next


                        ' The single-level header span is built after the data-row merges. Any
                        ' exception inside is swallowed, so control still reaches izlezi with the
                        ' merges made so far.
                        If measureRow = -1 AndAlso hhhh.Count = 1 AndAlso QueryTableResult.QueryMeasures.Count >= 1 Then

                            Try

                                iStartRowMergeList = 0
                                measureCol = FixedColumnCount

                                Dim allAreAlike As Boolean = False

                                ' Only the first query measure that has a configuration decides,
                                ' because of the Exit For below. With MergeColumns False the
                                ' full-width level header is removed, every level cell gets its
                                ' Member caption back, and merging ends.
                                For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                                    If graphProps.ContainsKey(qm.MeasureName) Then
                                        If graphProps(qm.MeasureName).MergeColumns = False Then

                                            Dim fm As CellRange = grd.GetCellRange(measureListRow, measureCol, measureListRow, finalCol)
                                            crTobeMerged = fm
                                            If grd.MergedRanges.Contains(crTobeMerged) Then
                                                grd.MergedRanges.Remove(crTobeMerged)

                                            End If
                                            nazNivo = ""
                                            For col As Integer = measureCol To finalCol
                                                nazNivo = grd.GetData(measureListRow, col)
                                                grd.SetData(measureListRow, col, DirectCast(grd.GetUserData(measureListRow, col), Microsoft.AnalysisServices.AdomdClient.Member).Caption)

                                            Next
                                            GoTo izlezi
                                        End If
                                        Exit For
                                    End If
                                Next

                                nazNivo = DirectCast(grd.GetUserData(iStartRowMergeList, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                nazNivo = Replace(nazNivo, "].&[", "].[")
                                nazNivo = nazNivo.Substring(nazNivo.LastIndexOf("].[") + 3)
                                nazNivo = nazNivo.Substring(0, nazNivo.Length - 1)

                                ' The level header covers the full data width, whatever the
                                ' automatic grouping recorded. Because it is added with True, it
                                ' replaces those recorded groups on this row.
                                crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, finalCol)
                                If bFirstRun Then
                                    sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                    sToField = DirectCast(grd.GetUserData(measureListRow, finalCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                    crTobeMerged.Data = sFromField & " - " & sToField
                                Else
                                    crTobeMerged.Data = nazNivo
                                End If
                                grd.MergedRanges.Add(crTobeMerged, True)
                            Catch ex As Exception

                            End Try


                        End If
                    ElseIf hhhh.Count > 1 AndAlso QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Column Then
                        measureCol = FixedColumnCount

                        Dim sFromAttrib As String = ""

                        Dim sToAttrib As String = ""

                        ' iStartRowMergeList is the level above the deepest one. Its spans,
                        ' recorded earlier from the automatic grouping, are what this branch
                        ' copies downwards.
                        iStartRowMergeList = measureRow

                        ' Unlike the single-level case, any configured measure with MergeColumns
                        ' False stops the merge here, not only the first one.
                        For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            If graphProps.ContainsKey(qm.MeasureName) Then
                                If graphProps(qm.MeasureName).MergeColumns = False Then

                                    crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, finalCol)
                                    If grd.MergedRanges.Contains(crTobeMerged) Then
                                        grd.MergedRanges.Remove(crTobeMerged)
                                    End If
                                    nazNivo = ""
                                    For col As Integer = measureCol To finalCol
                                        nazNivo = grd.GetData(measureListRow, col)
                                        grd.SetData(measureListRow, col, DirectCast(grd.GetUserData(measureListRow, col), Microsoft.AnalysisServices.AdomdClient.Member).Caption)
                                    Next
                                    GoTo izlezi
                                End If
                            End If
                        Next
                        nazNivo = DirectCast(grd.GetUserData(iStartRowMergeList, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        sFromAttrib = DirectCast(grd.GetUserData(hhhh(hhhh.Count - 1).Value, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        ' measureListRow is set again to the deepest level row, which receives the
                        ' copied spans.
                        measureListRow = hhhh(hhhh.Count - 1).Value
                        ' Each span of the parent level row, taken from the header merges recorded
                        ' earlier, is copied onto the deepest level row with a "first - last"
                        ' caption. Data rows of measures with MergeColumns get the same span.
                        For currentCol As Integer = FixedColumnCount To finalCol
                            ' Example: if the parent spans columns 2 to 5, the deepest row gets
                            ' one range 2 to 5 with the captions of columns 2 and 5, and the data
                            ' rows of merging measures get 2 to 5 as well.
                            crTobeMerged = grd.GetMergedRange(iStartRowMergeList, currentCol)
                            Dim crToLast As C1.Win.C1FlexGrid.CellRange = grd.GetCellRange(measureListRow, crTobeMerged.LeftCol, measureListRow, crTobeMerged.RightCol)
                            grd.MergedRanges.Add(crToLast, True)

                            sFromField = DirectCast(grd.GetUserData(crToLast.TopRow, crToLast.LeftCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                            sToField = DirectCast(grd.GetUserData(crToLast.TopRow, crToLast.RightCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                            crToLast.Data = sFromField & " - " & sToField
                            For fixedRow As Integer = grd.Rows.Fixed To finalRow
                                ' nazNivo here holds the row's measure name, read through column
                                ' 0.
                                nazNivo = QueryTableResult.GetFastQueryMeasure(grd, fixedRow, 0).MeasureName
                                Try
                                    If graphProps.ContainsKey(nazNivo) Then
                                        If graphProps(nazNivo).MergeColumns Then

                                            crTobeMerged = grd.GetCellRange(fixedRow, crTobeMerged.LeftCol, fixedRow, crTobeMerged.RightCol)

                                            grd.MergedRanges.Add(crTobeMerged, True)

                                        End If
                                    End If
                                Catch ex As Exception
                                    Dim sss As Integer = 1
                                End Try
                            Next
                            currentCol = crTobeMerged.RightCol
                            currentCol += 1
                        Next

                        measureCol = FixedColumnCount

                        sFromAttrib = ""

                        sToAttrib = ""

                        Dim bIsMultiMeasureA As Boolean = False
                        Dim bIsMultiMeasureF As Boolean = False

                        ' A second pass over the deepest level row uses the level above it as
                        ' parent. It adds only header ranges, no data row ranges, and needs a
                        ' graph type other than None as well as MergeColumns.
                        iStartRowMergeList = hhhh(hhhh.Count - 2).Value

                        nazNivo = DirectCast(grd.GetUserData(iStartRowMergeList, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        If MeasuresRow < 0 Then
                            If Not QueryTableResult.DefaultQueryMeasure Is Nothing Then
                                sFromAttrib = QueryTableResult.DefaultQueryMeasure.MeasureName
                            Else
                                sFromAttrib = QueryTableResult.QueryMeasures.Item(0).MeasureName
                            End If
                        Else
                            sFromAttrib = DirectCast(grd.GetUserData(MeasuresRow, FixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                        End If

                        For currentCol As Integer = FixedColumnCount To finalCol
                            sCurrentField = DirectCast(grd.GetUserData(iStartRowMergeList, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            If MeasuresRow < 0 Then
                                If Not QueryTableResult.DefaultQueryMeasure Is Nothing Then
                                    sToAttrib = QueryTableResult.DefaultQueryMeasure.MeasureName
                                Else
                                    sToAttrib = QueryTableResult.QueryMeasures.Item(0).MeasureName
                                End If
                            Else
                                sToAttrib = DirectCast(grd.GetUserData(MeasuresRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            End If

                            If sFromAttrib <> sToAttrib Then
                                bIsMultiMeasureA = True
                            Else
                                bIsMultiMeasureA = False
                                If sCurrentField <> nazNivo Then
                                    bIsMultiMeasureA = True
                                End If
                            End If

                            If currentCol = finalCol Then
                                bIsMultiMeasureF = True
                            Else
                                bIsMultiMeasureF = False
                            End If

                            If bIsMultiMeasureA Or bIsMultiMeasureF Then
                                ' The measure is looked up by sFromAttrib, the measure of the run
                                ' itself, not through GetFastQueryMeasure. Display must name a
                                ' graph type and allow merging.
                                Dim tQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = QueryTableResult.QueryMeasures(sFromAttrib)
                                If Not tQM Is Nothing AndAlso Not tQM.Display Is Nothing Then
                                    If tQM.Display.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.None AndAlso tQM.Display.MergeColumns Then
                                        bIsCurrentMeasMerged = True
                                    Else
                                        bIsCurrentMeasMerged = False
                                    End If
                                Else
                                    bIsCurrentMeasMerged = False
                                End If
                                If bIsCurrentMeasMerged Then

                                    Dim measuresNam As String = sFromAttrib

                                    If graphProps.ContainsKey(measuresNam) Then
                                        If Not graphProps(measuresNam).MergeColumns Then Continue For
                                    Else
                                        Continue For
                                    End If

                                    nazNivo = DirectCast(grd.GetUserData(measureListRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).LevelName
                                    nazNivo = Replace(nazNivo, "].&[", "].[")
                                    nazNivo = nazNivo.Substring(nazNivo.LastIndexOf("].[") + 3)
                                    nazNivo = nazNivo.Substring(0, nazNivo.Length - 1)

                                    If Not bIsMultiMeasureF Or (bIsMultiMeasureF AndAlso bIsMultiMeasureA) Then
                                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, currentCol - 1)
                                        If bFirstRun Then
                                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            sToField = DirectCast(grd.GetUserData(measureListRow, currentCol - 1), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            crTobeMerged.Data = sFromField & " - " & sToField
                                        Else
                                            crTobeMerged.Data = nazNivo
                                        End If
                                    Else
                                        crTobeMerged = grd.GetCellRange(measureListRow, measureCol, measureListRow, currentCol)
                                        If bFirstRun Then
                                            sFromField = DirectCast(grd.GetUserData(measureListRow, measureCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            sToField = DirectCast(grd.GetUserData(measureListRow, currentCol), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                            crTobeMerged.Data = sFromField & " - " & sToField
                                        Else
                                            crTobeMerged.Data = nazNivo
                                        End If
                                    End If

                                    grd.MergedRanges.Add(crTobeMerged, True)

                                End If
                                measureCol = currentCol
                                nazNivo = sCurrentField
                                sFromAttrib = sToAttrib
                            End If
                        Next

                    Else
                    End If
' Every header branch jumps here. The code below always runs on a full layout pass and merges the
' fixed hierarchy columns and the MergeRows spans.
izlezi:

                    Dim hidingManuallyColMeasurement As Boolean = False

                    ' The first fixed column that takes part in merging. Columns to the left of
                    ' GridColumnNumberCorrection are never merged in the steps below.
                    Dim currentCol1 As Integer = GridColumnNumberCorrection

                    'strt: merge hierarchies columns
                    If FixedColumnCount > 0 And grd.Rows.Fixed > 0 Then

                        If grd.Rows.Fixed > 1 Then
                            ' Merges the top-left corner block above the last header row. With 3
                            ' fixed rows, rows 0-1 are merged over columns
                            ' GridColumnNumberCorrection to FixedColumnCount - 1, leaving row 2
                            ' for the hierarchy captions.
                            crTobeMerged = grd.GetCellRange(0, currentCol1, grd.Rows.Fixed - 2, FixedColumnCount - 1)
                        Else
                            ' With a single fixed row, the corner spans rows 0 to
                            ' GridRowNumberCorrection.
                            crTobeMerged = grd.GetCellRange(0, currentCol1, 0 + GridRowNumberCorrection, FixedColumnCount - 1)
                        End If
                        grd.MergedRanges.Add(crTobeMerged, True)
                    End If
                    ' Row headers are merged top-down. A cell not yet merged whose displayed text
                    ' equals the cell above extends the range above it by one row, so "2020",
                    ' "2020", "2021" gives one two-row range. Only the text is compared.
                    For c As Integer = currentCol1 To FixedColumnCount - 1
                        ' The loop starts one row below the first data row because each row is
                        ' compared with the row above it. The first data row can only begin a
                        ' range.
                        For row As Integer = grd.Rows.Fixed + 1 To finalRow
                            crTobeMerged = grd.GetMergedRange(row, c)

                            ' Only single cells that are not yet merged are tested. GetMergedRange
                            ' on the row above returns that row's whole range, so a run of equal
                            ' texts keeps growing from its top row.
                            If crTobeMerged.IsSingleCell = True And crTobeMerged.IsValid = True Then

                                If grd.GetDataDisplay(row, c) = grd.GetDataDisplay(row - 1, c) Then


                                    crTobeMerged = grd.GetMergedRange(row - 1, c)
                                    crTobeMerged = grd.GetCellRange(crTobeMerged.TopRow, crTobeMerged.LeftCol, row, crTobeMerged.RightCol)

                                    grd.MergedRanges.Add(crTobeMerged, True)
                                End If
                            End If
                        Next
                    Next

                    If bIsMeasCol Then
                        ' The row-header column whose vertical ranges set the span of a data
                        ' column. The -2 start value is always overwritten before it is used.
                        Dim tscrm As Integer = -2
                        For rrr As Integer = grd.Rows.Fixed To finalRow
                            ' The measure of each data row is read at the first data column. Rows
                            ' whose lookup returns Nothing are not merged vertically.
                            Dim tQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Me.QueryTableResult.GetFastQueryMeasure(grd, rrr, FixedColumnCount)
                            If Not tQM Is Nothing Then
                                nazNivo = tQM.MeasureName

                                If graphProps.ContainsKey(nazNivo) Then
                                    If graphProps(nazNivo).MergeRows Then
                                        For ccc As Integer = FixedColumnCount To finalCol

                                            crTobeMerged = grd.GetMergedRange(rrr, ccc)

                                            If QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Column Then
                                                tscrm = iMeasureCol
                                                If QueryTableResult.MG_ManualRowsColumnToMergeCollection.Count > 0 Then
                                                    If QueryTableResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(tQM.MeasureName) Then
                                                        ' MG_ManualRowsColumnToMergeCollection holds 1-based
                                                        ' column numbers. 3 selects column 2, and 0 keeps
                                                        ' the default column.
                                                        If QueryTableResult.MG_ManualRowsColumnToMergeCollection(tQM.MeasureName) - 1 > -1 Then
                                                            tscrm = QueryTableResult.MG_ManualRowsColumnToMergeCollection(tQM.MeasureName) - 1
                                                        ElseIf QueryTableResult.MG_ManualRowsColumnToMergeCollection(tQM.MeasureName) - 1 = -1 Then

                                                        End If
                                                    End If
                                                End If
                                                ' The vertical span of this data column follows the
                                                ' merged range in the chosen row-header column, so
                                                ' MergeRows groups rows the way that header is
                                                ' grouped.
                                                Dim measTobeMerged As CellRange = grd.GetMergedRange(rrr, tscrm)

                                                crTobeMerged = grd.GetCellRange(measTobeMerged.TopRow, crTobeMerged.LeftCol, measTobeMerged.BottomRow, crTobeMerged.RightCol)
                                            Else
                                                tscrm = GridColumnNumberCorrection
                                                If QueryTableResult.MG_ManualRowsColumnToMergeCollection.Count > 0 Then
                                                    If QueryTableResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(tQM.MeasureName) Then
                                                        If QueryTableResult.MG_ManualRowsColumnToMergeCollection(tQM.MeasureName) - 1 > -1 Then
                                                            tscrm = QueryTableResult.MG_ManualRowsColumnToMergeCollection(tQM.MeasureName) - 1
                                                        End If
                                                    End If
                                                End If
                                                Dim measTobeMerged As CellRange = grd.GetMergedRange(rrr, tscrm)
                                                ' With exactly one row hierarchy the data column is
                                                ' merged from FixedRowCount down to finalRow in one
                                                ' range, whatever the header grouping is.
                                                If QueryTableResult.CPRowQueryHierarchies.Count = 1 Then
                                                    crTobeMerged = grd.GetCellRange(QueryTableResult.FixedRowCount, crTobeMerged.LeftCol, finalRow, crTobeMerged.RightCol)
                                                Else
                                                    crTobeMerged = grd.GetCellRange(measTobeMerged.TopRow, crTobeMerged.LeftCol, measTobeMerged.BottomRow, crTobeMerged.RightCol)
                                                End If
                                            End If

                                            grd.MergedRanges.Add(crTobeMerged, True)
                                            ' Continues after the merged span. The For adds 1, so
                                            ' the next row read is BottomRow + 1.
                                            rrr = crTobeMerged.BottomRow
                                        Next

                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' When bIsMeasCol is False, each data column is matched to its measure
                        ' through dictMeasNames. Columns of measures that were not recorded there
                        ' are not merged vertically.
                        Dim iMergeCol As Integer = GridColumnNumberCorrection
                        For ccc As Integer = FixedColumnCount To finalCol
                            If dictMeasNames.ContainsKey(grd.Cols(ccc).Name) Then
                                nazNivo = dictMeasNames(grd.Cols(ccc).Name)
                                If graphProps.ContainsKey(nazNivo) Then
                                    ' With exactly one row hierarchy the column is merged over the
                                    ' whole data height instead, in the Else below.
                                    If graphProps(nazNivo).MergeRows AndAlso QueryTableResult.CPRowQueryHierarchies.Count <> 1 Then
                                        crTobeMerged = grd.GetMergedRange(grd.Rows.Fixed, ccc)

                                        For rr As Integer = grd.Rows.Fixed To finalRow

                                            ' iMergeCol defaults to GridColumnNumberCorrection. A
                                            ' manual entry of 0 instead spans the column from
                                            ' FixedRowCount to finalRow in one range and ends the
                                            ' scan of that column.
                                            iMergeCol = GridColumnNumberCorrection
                                            If QueryTableResult.MG_ManualRowsColumnToMergeCollection.Count > 0 Then
                                                If QueryTableResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(nazNivo) Then
                                                    If QueryTableResult.MG_ManualRowsColumnToMergeCollection(nazNivo) - 1 > -1 Then
                                                        iMergeCol = QueryTableResult.MG_ManualRowsColumnToMergeCollection(nazNivo) - 1
                                                    ElseIf QueryTableResult.MG_ManualRowsColumnToMergeCollection(nazNivo) - 1 = -1 Then

                                                        crTobeMerged = grd.GetCellRange(QueryTableResult.FixedRowCount, crTobeMerged.LeftCol, finalRow, crTobeMerged.RightCol)
                                                        grd.MergedRanges.Add(crTobeMerged, True)

                                                        Exit For
                                                    End If
                                                End If
                                            End If


                                            Dim measTobeMerged As CellRange = grd.GetMergedRange(rr, iMergeCol)

                                            ' The vertical extent comes from the header merge in
                                            ' iMergeCol at row rr, while LeftCol and RightCol come
                                            ' from the range first found at the first data row, so
                                            ' horizontal spans made earlier are kept.
                                            crTobeMerged = grd.GetCellRange(measTobeMerged.TopRow, crTobeMerged.LeftCol, measTobeMerged.BottomRow, crTobeMerged.RightCol)
                                            grd.MergedRanges.Add(crTobeMerged, True)
                                            rr = crTobeMerged.BottomRow
                                            rr += 1
                                        Next
                                    Else
                                        If graphProps(nazNivo).MergeRows Then

                                            crTobeMerged = grd.GetMergedRange(grd.Rows.Fixed, ccc)

                                            crTobeMerged = grd.GetCellRange(grd.Rows.Fixed, crTobeMerged.LeftCol, finalRow, crTobeMerged.RightCol)
                                            grd.MergedRanges.Add(crTobeMerged, True)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'end: merge hierarchies columns
                End If

                ' Holds only the renderers created in this call, which are then passed to
                ' MiniGraph_DataLoad. On the bSamoRendaj path it stays empty, and that call is
                ' never made.
                Dim renderers As IList(Of MiniGraph.IGraphRenderer) = New List(Of MiniGraph.IGraphRenderer)

                Dim renderer As MiniGraph.IGraphRenderer = Nothing

                Dim config As MiniGraph.IMiniGraphConfiguration = Nothing

                Dim iRendered As Integer = 0
                Dim iGridColumnOnRenderer As Integer = 0
                If bSamoRendaj Then

                    ' Settings are copied into the existing renderers whose "measure" value
                    ' matches. Nothing is recreated, and the merges from the last full run are
                    ' kept.
                    For Each md As MiniGraph.IMiniGraphConfiguration In measureDisplayTypes
                        Dim measName As String = md.GetValue(Of String)("measure")
                        For Each r As GarroTix.MiniGraph.IGraphRenderer In varMiniGraph.Renderers

                            ' Every renderer whose "measure" value matches is updated, because a
                            ' measure has one renderer for each merged cell.
                            If r.Configuration.GetValue(Of String)("measure") = measName Then
                                r.BufferedImage = Nothing
                                r.Configuration.Inverted = md.Inverted
                                r.Configuration.Grayscale = md.Grayscale
                                r.Configuration.Spread = md.Spread
                                r.Configuration.Stacked = md.Stacked
                                md.CopyValues(r.Configuration.ConfigurationValues)
                            End If
                        Next
                    Next

                Else

                    ' On the full path renderers are made for the top-left cell of each span. With
                    ' MeasuresAxisPosition Row they come from the measure's columns, and
                    ' otherwise, when the measure is in the filter or on columns, from rows whose
                    ' UserData names the measure.
                    For Each md As MiniGraph.IMiniGraphConfiguration In measureDisplayTypes
                        Dim measName As String = md.GetValue(Of String)("measure")
                        ' Measures without an entry in MeasureMap get no renderers.
                        If Not MeasureMap.ContainsKey(measName) Then Continue For
                        iGridColumnOnRenderer = 0
                        ' The status bar gets one message for each configuration processed.
                        OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ObavestiStatusniBar, My.Resources.CubePlayerLocalization.Z0029_CREATING_RENDERERS)


                        If QueryTableResult.MeasuresAxisPosition = Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult.enumMeasureAxisPosition.Row Then
                            ' The measure's binding columns come from MeasureMap and are then
                            ' located by name, so the earlier column moves do not change which
                            ' columns belong to the measure.
                            Dim lstFields As List(Of String) = MeasureMap(measName)
                            ' When no measure is specified and none is mapped, every data column
                            ' is rendered for this configuration.
                            If lstFields.Count = 0 AndAlso QueryTableResult.MeasureNotSpecified Then
                                lstFields = New List(Of String)
                                For currentCol As Integer = FixedColumnCount To finalCol
                                    lstFields.Add(grd.Cols(currentCol).Name)
                                Next
                            End If

                            For Each fieldName As String In lstFields
                                iGridColumnOnRenderer += 1
                                ' Rows run from the first data row to finalRow, so summary rows
                                ' get no renderer and no text.
                                For currentRow As Integer = grd.Rows.Fixed To finalRow
                                    crTobeMerged = grd.GetMergedRange(currentRow, grd.Cols(fieldName).Index)
                                    ' Only the top-left cell of a merged range gets a renderer. It
                                    ' is stored at that row and the range's left column, and
                                    ' covered cells are skipped.
                                    If crTobeMerged.TopRow = currentRow AndAlso crTobeMerged.LeftCol = grd.Cols(fieldName).Index Then
                                        ' A renderer is made when a graph type or any merge is
                                        ' set. Otherwise a single cell only gets the ADOMD cell's
                                        ' FormattedValue as text.
                                        If md.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.None OrElse md.MergeColumns OrElse md.MergeRows Then
                                            ' config is a clone of md that receives one
                                            ' coordinate: the current row and the binding column
                                            ' name.
                                            config = GarroTix.Orion.Poly.Clone(Of MiniGraph.IMiniGraphConfiguration)(md)


                                            config.Coordinates.Add(New MiniGraph.RowCol(currentRow, fieldName))

                                            renderer = Me.varMiniGraph.CreateRenderer(config)

                                            ' The renderer is stored under the row and the span's
                                            ' left column. The width step later reads renderers at
                                            ' the first data row.
                                            Me.MiniGraph.Item(currentRow, crTobeMerged.LeftCol) = renderer
                                            renderers.Add(renderer)
                                        Else
                                            Try
                                                If crTobeMerged.IsSingleCell Then
                                                    'calculate minigraphic
                                                    If TypeOf grd.GetUserData(crTobeMerged.TopRow, crTobeMerged.LeftCol) Is Microsoft.AnalysisServices.AdomdClient.Cell Then
                                                        If grd.GetUserData(crTobeMerged.TopRow, crTobeMerged.LeftCol) Is Nothing Then
                                                            crTobeMerged.Clip = String.Empty
                                                        Else
                                                            crTobeMerged.Clip = DirectCast(grd.GetUserData(crTobeMerged.TopRow, crTobeMerged.LeftCol), Microsoft.AnalysisServices.AdomdClient.Cell).FormattedValue
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                Dim sss As Integer = 2
                                            End Try
                                        End If
                                    End If
                                Next


                            Next

                        Else
                            If (Me.QueryTableResult.MeasureInFilter Or QueryTableResult.MeasuresAxisPosition = QueryTableResult.enumMeasureAxisPosition.Column) Then

                                ' Every grid column is visited and fixed ones are skipped by
                                ' index. Unlike the Row path, this path has no text fallback when
                                ' neither a graph nor merging is set.
                                For Each col As C1.Win.C1FlexGrid.Column In Me.GridQueryControl.Cols
                                    iGridColumnOnRenderer += 1
                                    If col.Index < FixedColumnCount Then
                                        Continue For
                                    End If
                                    For currentRow As Integer = grd.Rows.Fixed To finalRow
                                        ' With measures on rows, data rows are matched by the
                                        ' measure name kept in the row's UserData.
                                        If grd.Rows(currentRow).UserData.ToString <> measName Then

                                            Continue For
                                        End If
                                        crTobeMerged = grd.GetMergedRange(currentRow, col.Index)

                                        ' The same top-left rule as above, so a span over several
                                        ' rows or columns gets exactly one renderer.
                                        If crTobeMerged.TopRow = currentRow AndAlso crTobeMerged.LeftCol = col.Index Then
                                            If md.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.None OrElse md.MergeColumns OrElse md.MergeRows Then
                                                config = GarroTix.Orion.Poly.Clone(Of MiniGraph.IMiniGraphConfiguration)(md)


                                                config.Coordinates.Add(New MiniGraph.RowCol(currentRow, col.Name))

                                                renderer = Me.varMiniGraph.CreateRenderer(config)

                                                Me.MiniGraph.Item(currentRow, crTobeMerged.LeftCol) = renderer
                                                renderers.Add(renderer)
                                            End If
                                        End If
                                    Next
                                Next

                            End If


                        End If
                    Next 'measureDisplayTypes
                    Try
                        ' A load failure is shown to the user, but sizing and the rest of the
                        ' layout still run.
                        MiniGraph_DataLoad(renderers)
                    Catch ax As Exception
                        System.Windows.Forms.MessageBox.Show("SetMiniGraph - renderersToFIll" & vbNewLine & ax.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    ' The prefixes "!30;100;", "!70;100;" and "!100;100;" are sent in that order
                    ' as the steps advance.
                    Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ObavestiStatusniBar, "!30;100;" & My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)
                    ' ExtendLastCol is off so the last column keeps its computed width instead of
                    ' filling the grid.
                    grd.ExtendLastCol = False

                End If

                ' Text is measured in the control's own device context, on both paths. The
                ' Graphics object is disposed once sizing is done.
                Dim g As Graphics = Graphics.FromHwnd(Me.Handle)

                Dim bHasManualHight As Boolean = False

                ' Holds the largest manual row height found among the measures, or 0 when none is
                ' set.
                Dim tempHight As Decimal = 0

                Dim sNumberFormat As String
                Dim dValue As Double
                Dim sMaxValue As String
                Dim sWidestCaption As String
                Dim textSize As SizeF
                Dim legendWidth As Integer

                ' Sizing needs at least two rows and two columns. Row-header columns are
                ' auto-sized over all rows, then each data column up to finalCol gets a width, and
                ' summary columns keep theirs.
                If grd.Rows.Count > 1 AndAlso grd.Cols.Count > 1 Then

                    grd.AutoSizeCols(0, 0, grd.Rows.Count - 1, FixedColumnCount - 1, Nothing, Nothing)

                    ' Header text that no longer fits its narrowed column is cut with an ellipsis.
                    grd.Styles.Fixed.Trimming = StringTrimming.EllipsisCharacter

                    ' Spans are read at finalRow, the last non-summary row, so the horizontal
                    ' extent of a data-row merge, not of a header, decides which columns are
                    ' narrowed to 0.
                    For fixedCol As Integer = FixedColumnCount To finalCol
                        crTobeMerged = grd.GetMergedRange(finalRow, fixedCol)
                        ' Columns covered by a merged range that starts further left are hidden
                        ' with width 0. The range then draws at the width of its leftmost column.
                        If crTobeMerged.LeftCol <> fixedCol Then
                            grd.Cols(fixedCol).Width = 0
                        Else

                            ' Sizing follows the renderer in the first data row. Columns with none
                            ' there are auto-sized.
                            renderer = Me.varMiniGraph(grd.Rows.Fixed, fixedCol)
                            If Not renderer Is Nothing Then
                                ' bHasNumbers is False when "manual_width" is set. A graph column
                                ' then takes the configured "width" as is.
                                Dim bHasNumbers As Boolean = Not renderer.Configuration.GetValue(Of Boolean)("manual_width")
                                If bHasNumbers = False AndAlso renderer.Configuration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.None Then
                                    Dim w As Decimal = renderer.Configuration.GetValue(Of Decimal)("width")
                                    ' CInt rounds to the nearest even integer, so a configured
                                    ' width of 120.5 becomes 120.
                                    grd.Cols(fixedCol).Width = CInt(w)
                                Else
                                    ' For a None graph the measured value is max_value in the
                                    ' Query_Measure_Format format. Graphs use number_format
                                    ' together with the larger magnitude rule below.
                                    If renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.None Then
                                        sNumberFormat = renderer.Configuration.GetValue(Of String)("Query_Measure_Format")
                                        dValue = renderer.Configuration.GetValue(Of Double)("max_value")
                                        sMaxValue = dValue.ToString(sNumberFormat)
                                    Else
                                        sNumberFormat = renderer.Configuration.GetValue(Of String)("number_format")
                                        dValue = renderer.Configuration.GetValue(Of Double)("max_value")
                                        sMaxValue = dValue.ToString(sNumberFormat)
                                        ' The value whose formatted text is measured is the larger
                                        ' of max and -min. Max 120 with min -500 measures "-500".
                                        If renderer.Configuration.GetValue(Of Double)("max_value") > renderer.Configuration.GetValue(Of Double)("min_value") * -1 Then
                                            dValue = renderer.Configuration.GetValue(Of Double)("max_value")
                                            sMaxValue = dValue.ToString(sNumberFormat)
                                        Else
                                            dValue = renderer.Configuration.GetValue(Of Double)("min_value")
                                            sMaxValue = dValue.ToString(sNumberFormat)
                                        End If
                                    End If
                                    sWidestCaption = String.Empty
                                    ' Caption rows start at GridRowNumberCorrection. The widest
                                    ' header caption competes with the value text for the width.
                                    Dim iFirstRow As Integer = GridRowNumberCorrection
                                    For captionRow As Integer = iFirstRow To grd.Rows.Fixed - 1
                                        If g.MeasureString(grd(captionRow, fixedCol).ToString, Font).Width > g.MeasureString(sWidestCaption, Font).Width Then
                                            sWidestCaption = grd(captionRow, fixedCol).ToString
                                        End If
                                    Next
                                    ' A wider header caption gets 20 extra points over the
                                    ' measured text.
                                    If g.MeasureString(sWidestCaption, Font).Width > g.MeasureString(sMaxValue, Font).Width Then
                                        textSize = g.MeasureString(sWidestCaption, Font)
                                        textSize.Width = textSize.Width + 20
                                    Else
                                        textSize = g.MeasureString(sMaxValue, Font)
                                    End If
                                    ' Reset for each column, so a legend reserves space only in
                                    ' columns whose own renderer shows one.
                                    legendWidth = 0
                                    If renderer.Configuration.GetValue(Of Boolean)("legend") AndAlso renderer.Configuration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.None Then
                                        If renderer.Configuration.GetValue(Of Decimal)("LegendWidth") > 0 Then
                                            legendWidth = CInt(renderer.Configuration.GetValue(Of Decimal)("LegendWidth"))
                                        Else
                                            ' A legend with no positive LegendWidth reserves 100.
                                            legendWidth = 100
                                        End If
                                    End If
                                    ' Pie: text + 60 + legend. None: 15 + text. Other graphs add
                                    ' 10 per merged column: text 80 over 4 columns with legend 100
                                    ' gives 15 + 80 + 40 + 100 = 235. The floor is 60 + legend.
                                    If renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.Pie Then
                                        grd.Cols(fixedCol).Width = CInt(textSize.Width + 60 + legendWidth)
                                    ElseIf renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.None Then
                                        grd.Cols(fixedCol).Width = CInt(15 + textSize.Width)
                                    Else
                                        grd.Cols(fixedCol).Width = CInt(15 + textSize.Width + (crTobeMerged.RightCol - crTobeMerged.LeftCol + 1) * 10 + legendWidth)
                                    End If
                                    If grd.Cols(fixedCol).Width < 60 + legendWidth Then
                                        grd.Cols(fixedCol).Width = 60 + legendWidth
                                    Else
                                        grd.Cols(fixedCol).Width = grd.Cols(fixedCol).Width
                                    End If
                                End If
                            Else


                                ' Columns with no renderer in the first data row are sized to
                                ' their content.
                                grd.AutoSizeCol(fixedCol)

                            End If
                        End If
                    Next
                    Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ObavestiStatusniBar, "!70;100;" & My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)
                End If
                ' Disposed after sizing. It is not used after this point.
                g.Dispose()

                ' Measures with no graph and no merging get the plain numeric display instead of a
                ' renderer.
                For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    If qm.Display IsNot Nothing Then
                        If qm.Display.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.None AndAlso qm.Display.MergeColumns = False AndAlso qm.Display.MergeRows = False Then
                            ' Called with GridQueryResults and the measure name for each measure
                            ' whose Display sets no graph and no merge.
                            QueryTableResult.ShowMiniGraphNumericNoMergeFast(Me.GridQueryResults, Nothing, qm.MeasureName)
                        End If
                    End If
                Next

                Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ObavestiStatusniBar, "!100;100;" & My.Resources.CubePlayerLocalization.Z0029_TABLE)

                ' Uses the largest positive "hight" among measures with "manual_hight". For 40 and
                ' 60 the height is 60. Any failure while reading falls back to AutoSizeRows.
                Try
                    For Each qm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        If Not qm.Display Is Nothing Then
                            bHasManualHight = qm.Display.GetValue(Of Boolean)("manual_hight")
                            If bHasManualHight Then
                                If qm.Display.GetValue(Of Decimal)("hight") > 0 Then
                                    If qm.Display.GetValue(Of Decimal)("hight") > tempHight Then
                                        tempHight = qm.Display.GetValue(Of Decimal)("hight")
                                    End If
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                    tempHight = 0
                End Try

                ' A positive manual height is applied as is, and only when there is none are the
                ' rows auto-sized.
                If tempHight > 0 Then
                    For currentRow As Integer = grd.Rows.Fixed To grd.Rows.Count - 1
                        ' Applies to every data row, summary rows included. The Decimal is
                        ' converted to Integer under Option Strict Off.
                        grd.Rows(currentRow).Height = tempHight
                    Next
                Else
                    grd.AutoSizeRows()
                End If

                ' Redraw is turned back on only after merges, widths and heights are all final, so
                ' the grid is repainted once.
                grd.Redraw = True

                'strt: set filter
                If Me.MiniGraph.Active Then
                    ' Filtering is only changed while mini graphs are active, and is allowed only
                    ' when every measure is numeric.
                    If MiniGraph_CheckIfAllNumberic(QueryTableResult.QueryMeasures) Then
                        ' Filtering is switched on or off as a whole grid setting. Nothing here
                        ' applies it to single columns.
                        grd.AllowFiltering = True
                    Else
                        grd.AllowFiltering = False
                    End If
                End If
                'end: set filter
                Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ObavestiStatusniBar, Nothing)
            Catch ex As Exception
                ' Redraw is turned back on first, so a failure partway through the layout does not
                ' leave the grid without repainting, and then the exception goes to
                ' GarroTix.Utility.Ostalo.E.
                GridQueryControl.Redraw = True
                GarroTix.Utility.Ostalo.E(ex)
            End Try
            ' Outside the Try, so it runs after normal completion and after a caught exception,
            ' but not after the earlier Exit Sub returns.
            GridQueryControl.AllowResizing = AllowResizingEnum.Both

        End Sub


    End Class

End Namespace
