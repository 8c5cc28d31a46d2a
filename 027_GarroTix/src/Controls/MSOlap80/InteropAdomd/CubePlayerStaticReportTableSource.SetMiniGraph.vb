' Lays out a C1FlexGrid of static cube query results so that mini graphs can be drawn in it. It
' regroups measure rows or columns, replaces the grid's automatic merging with an explicit list of
' merged ranges, creates a graph renderer for the top-left cell of each merged block, and then
' sizes columns and rows. SetMiniGraph runs as one long pass whose stages share local state:
' miniGraphInfo and measureAliases built from the passed configurations, the caption-row indexes
' found in lColOfMeasuresAndCaption, and the CellRange variable cr reused by every merge step.
' Order matters: header merges are captured while AllowMerging is FixedOnly and re-added after
' switching to Custom, so later GetMergedRange calls read back from MergedRanges. With bSamoRendaj
' True all layout is skipped and only the existing renderers take the new settings before sizing.
' Progress goes out through OnPropertyChanged with the MiniGraphDependency key, and any exception
' goes to Ostalo.E after Redraw is turned back on.
Imports C1.Win.C1FlexGrid
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource


        ''' <summary>
        ''' measureDisplayTypes holds one configuration per measure, each naming its measure under
        ''' the "measure" key. bSamoRendaj True keeps the current grid layout and only refreshes the
        ''' existing renderers. A Nothing list leaves miniGraphInfo empty, which on a full rebuild
        ''' takes the early exit for "no mini graphs placed".
        ''' </summary>
        Public Sub SetMiniGraph(ByVal measureDisplayTypes As List(Of IMiniGraphConfiguration), Optional ByVal bSamoRendaj As Boolean = False)
            ' When DoNotSortMeasuresMiniGraph is set, the whole job goes to
            ' SetMiniGraph_DoNotGroupMeasures and nothing below runs. The measure-grouping row and
            ' column moves further down therefore never happen for such results.
            If QueryStaticResult.DoNotSortMeasuresMiniGraph = True Then
                SetMiniGraph_DoNotGroupMeasures(measureDisplayTypes, bSamoRendaj)
                Return
            End If

            Try

                ' measureAliases maps each grid column name back to the measure that owns it. It
                ' is only filled when measures sit on the column axis, and it is read by the
                ' column-wise row merging near the end.
                Dim measureAliases As New Dictionary(Of String, String)
                Dim bTwoLevelsForMeasures As Boolean = False

                Dim varQueryGrid As C1FlexGrid = GridQueryControl
                ' miniGraphInfo keys each configuration by its measure name. Every later
                ' MergeColumns or MergeRows decision looks the measure up here, and a measure
                ' missing from it is treated as not merged.
                Dim miniGraphInfo As New Dictionary(Of String, IMiniGraphConfiguration)
                ' lastFixedMeasureColumnIndex is set by the row-axis scan below and later gives
                ' the column whose merged ranges define the vertical extent of measure rows.
                ' sourceRowIndex only counts configurations, and a count of zero ends the method
                ' early.
                Dim lastFixedMeasureColumnIndex As Integer = -1, sourceRowIndex As Integer = 0

                ' Despite its name this is a row index: the last grid row before the SumRowCount
                ' summary rows. Most data-row loops below stop here, so summary rows get no merges
                ' or renderers from them. Example: 30 rows with 2 sum rows gives 27.
                Dim iMeaLastCol As Integer = varQueryGrid.Rows.Count() - 1 - QueryStaticResult.SumRowCount
                ' Last data column before the SumColumnCount summary columns. With 12 columns and
                ' 1 sum column it is 10. Column loops run from FixedColumnCount up to this value.
                Dim iLastCol As Integer = varQueryGrid.Cols.Count - 1 - QueryStaticResult.SumColumnCount
                ' This call comes before any read of MeasureMap in the configuration loop below.
                EnumerateMeasures(True)

                ' The empty Catch swallows failures in clearing or style preparation, so layout
                ' still proceeds. The Exit Sub for non-data results mode also sits in this Try and
                ' leaves before Redraw is ever switched off.
                Try
                    ' With bSamoRendaj, the jump to qqq bypasses clearing, all merging and
                    ' renderer creation. The renderers already held only get their settings
                    ' refreshed there, and column and row sizing then run as usual.
                    If bSamoRendaj = True Then GoTo qqq

                    ' varMiniGraph is emptied only on a full rebuild. The bSamoRendaj path keeps
                    ' it, because that path works on the renderers it holds.
                    varMiniGraph.Clear()
                    If mvarResultsMode <> GridResultsModeEnum.Data Then Exit Sub
                    PrepareMeasureStyles()
                Catch ex As Exception

                End Try

                ' MeasureAxisPosition 1 means measures are on the row axis. The flag chosen here
                ' decides which of the two MergeRows passes near the end runs: the one following
                ' measure rows or the one following measure columns.
                If QueryStaticResult.MeasureAxisPosition = 1 Then bTwoLevelsForMeasures = True

                ' Each configuration is registered under its "measure" value. Dictionary.Add
                ' throws on a repeated measure name, which ends the whole method in the outer
                ' Catch.
                If measureDisplayTypes Is Nothing = False Then
                    ' Measure display Types: measureName to measureDisplay
                    For Each mgc As IMiniGraphConfiguration In measureDisplayTypes

                        Dim sMeasure As String = mgc.GetValue(Of String)("measure")
                        miniGraphInfo.Add(sMeasure, mgc)
                        sourceRowIndex += 1

                        ' Column aliases are only built in column-axis mode and only for measures
                        ' present in MeasureMap. Configurations for other measures are still kept
                        ' in miniGraphInfo and counted.
                        If MeasureMap.ContainsKey(sMeasure) = False Or QueryStaticResult.MeasureAxisPosition <> 0 Then
                            Continue For
                        End If

                        Dim measureCalc As List(Of String) = MeasureMap(sMeasure)
                        ' Each column name listed for the measure maps back to it. Example:
                        ' MeasureMap("[Measures].[Sales]") = {"c3","c4"} gives aliases c3 and c4,
                        ' both pointing to Sales. A column listed under two measures would make
                        ' Add throw.
                        For Each measureRowCol As String In measureCalc
                            measureAliases.Add(measureRowCol, sMeasure)
                        Next

                    Next
                End If

                ' The grid is reset to no merging and painting is suspended, so the many moves and
                ' merge changes below do not repaint one at a time. Every later exit sets Redraw
                ' back to True, including the outer Catch.
                varQueryGrid.MergedRanges.Clear()
                varQueryGrid.AllowMerging = AllowMergingEnum.None
                varQueryGrid.Redraw = False

                ' All columns are made visible again. The width step at the end narrows covered
                ' columns to zero instead of hiding them.
                For i As Integer = 0 To varQueryGrid.Cols.Count - 1
                    varQueryGrid.Cols(i).Visible = True
                Next

                ' Columns 0 to iLastCol are sized using only rows 0 through Rows.Fixed, which are
                ' the header rows plus the first data row. Header captions therefore drive the
                ' starting widths.
                varQueryGrid.AutoSizeCols(0, 0, GridQueryControl.Rows.Fixed, iLastCol, 0, AutoSizeFlags.None)
                ' measureFixedRows is the inclusive upper bound of the caption loop. When the grid
                ' has only fixed rows it is lowered by one, so the missing row Rows.Fixed is never
                ' read. Example: Fixed 3 and Count 3 loops rows 0 to 2, while Fixed 3 and Count 10
                ' loops rows 0 to 3.
                Dim measureFixedRows As Integer = varQueryGrid.Rows.Fixed
                If varQueryGrid.Rows.Fixed = varQueryGrid.Rows.Count Then measureFixedRows -= 1
                Dim sMeasureCaption As String


                ' In column-axis mode, each header cell holding a QueryStaticReportMember is set
                ' back to its MemberCaption. Combined "first - last" labels that this method
                ' writes into merged ranges later thus start again from plain captions. Only cells
                ' whose text differs are written.
                If QueryStaticResult.MeasureAxisPosition = 0 Then
                    For i As Integer = 0 To measureFixedRows
                        For j As Integer = QueryStaticResult.FixedColumnCount To iLastCol
                            Dim measureMember As Object = varQueryGrid.GetUserData(i, j)
                            If TypeOf (measureMember) Is QueryStaticReportMember Then
                                sMeasureCaption = CType(measureMember, QueryStaticReportMember).MemberCaption
                                If varQueryGrid(i, j).ToString <> sMeasureCaption Then
                                    varQueryGrid(i, j) = sMeasureCaption
                                End If
                            End If
                        Next
                    Next
                End If
                ' FixedOnly lets the grid merge equal neighbouring header cells on its own. The
                ' two early exits below keep or change this setting.
                varQueryGrid.AllowMerging = AllowMergingEnum.FixedOnly

                ' Calculating merged important rows and columns
                If sourceRowIndex < 1 Then
                    ' There is no MiniGraphs placed
                    varQueryGrid.AllowMerging = AllowMergingEnum.Free
                    ' With no configurations, the grid switches to Free merging, so equal
                    ' neighbouring data cells merge too. The method then returns without creating
                    ' renderers.
                    If QueryStaticResult Is Nothing = False Then QueryStaticResult.AutoSizeRandC(varQueryGrid)
                    varQueryGrid.Redraw = True
                    Exit Sub
                End If


                ' Large results ask the user before graphs are built. The product of RowCount and
                ' ColumnCount is compared, so 250 rows by 100 columns (25000) prompts while 100 by
                ' 100 does not. Answering No autosizes the columns and returns with FixedOnly
                ' merging and no renderers.
                If QueryStaticResult.RowCount * QueryStaticResult.ColumnCount > 20000 Then
                    If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0028_20000_CELLS & "." & vbNewLine & _
                            My.Resources.CubePlayerLocalization.Z0028_20000_CELLS_1 & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        varQueryGrid.AutoSizeCols()
                        varQueryGrid.Redraw = True
                        Exit Sub
                    End If
                End If
                ' Progress messages reach listeners through OnPropertyChanged with the
                ' MiniGraphDependency key. The last such call at the end of the method passes
                ' Nothing.
                OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.MiniGraphDependency, My.Resources.CubePlayerLocalization.Z0029_PREPARING_MINIGRAPHS & ".")

                varQueryGrid.AllowResizing = AllowResizingEnum.Both
                varQueryGrid.AllowResizing = AllowResizingEnum.Columns

                varQueryGrid.SelectionMode = SelectionModeEnum.CellRange
                varQueryGrid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None

                ' From here the grid merges only what is in MergedRanges. Every GetMergedRange
                ' call made while Custom is active therefore returns ranges this method has added,
                ' which is how later steps read back earlier merges.
                varQueryGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
                varQueryGrid.MergedRanges.Clear()

                Dim cr As CellRange = varQueryGrid.GetCellRange(varQueryGrid.Rows.Fixed, QueryStaticResult.FixedColumnCount, iMeaLastCol, iLastCol)
                Dim measureUniqueName As String
                Dim measureMinGraphDisplay As IGraphRenderer

                ' Set measures to first rows
                ' If measure is on the ROW-axis

                Dim measureEnumerator As Dictionary(Of String, List(Of String)).Enumerator = MeasureMap.GetEnumerator

                ' Measures on rows: first find the fixed column whose member in the first data row
                ' is a measure, meaning its unique name starts with "[measures]." in any letter
                ' case. The loop includes column FixedColumnCount itself, and if nothing matches
                ' the index stays -1.
                If QueryStaticResult.MeasureAxisPosition = 1 Then
                    ' Measures are on row-axis

                    For j As Integer = 0 To FixedColumnCount
                        Dim m As Object = varQueryGrid.GetUserData(varQueryGrid.Rows.Fixed, j)
                        If TypeOf m Is QueryStaticReportMember Then
                            If CType(m, QueryStaticReportMember).MemberUniqueName.ToLower.StartsWith("[measures].") Then
                                lastFixedMeasureColumnIndex = j
                                Exit For
                            End If
                        End If
                    Next


                    Dim rc As Integer = QueryStaticResult.FixedRowCount
                    Dim isExisting As Integer = 0

                    ' Rows are regrouped so that each measure's rows form one block, in
                    ' QueryMeasures order, starting at FixedRowCount. Example with rows B,A,B,A
                    ' and measures A then B: the A pass moves rows to give A,A,B,B and advances rc
                    ' by two. The B pass then finds the B rows already in place.
                    For Each qm As QueryMeasure In QueryStaticResult.QueryMeasures
                        isExisting = rc
                        For j As Integer = isExisting To varQueryGrid.Rows.Count - 1
                            If varQueryGrid.GetUserData(j, lastFixedMeasureColumnIndex).GetType Is GetType(QueryStaticReportMember) Then
                                If qm.MeasureName.ToLower = CType(varQueryGrid.GetUserData(j, lastFixedMeasureColumnIndex), QueryStaticReportMember).MemberUniqueName.ToLower Then
                                    ' A matching row only moves up to rc, which is at most j, so
                                    ' rows below j keep their positions and the scan misses none.
                                    ' The row that now sits at j was already checked.
                                    varQueryGrid.Rows.Move(varQueryGrid.Rows(j).Index, rc)
                                    rc += 1
                                End If
                            End If
                        Next
                    Next

                ElseIf QueryStaticResult.QueryMeasures.Count > 1 AndAlso QueryStaticResult.MeasureAxisPosition = 0 Then
                    ' Measures on columns with more than one measure: the columns listed in
                    ' MeasureMap move into consecutive positions after the fixed columns, in the
                    ' dictionary's enumeration order. Example with FixedColumnCount 2, Sales
                    ' {s1,s2} and Cost {c1}: s1 goes to 2, s2 to 3 and c1 to 4, so each measure's
                    ' columns are adjacent.
                    Dim colIndex As Integer = QueryStaticResult.FixedColumnCount
                    While measureEnumerator.MoveNext
                        For Each sMeasure As String In measureEnumerator.Current.Value
                            varQueryGrid.Cols.Move(varQueryGrid.Cols(sMeasure).Index, colIndex)
                            colIndex += 1
                        Next
                    End While
                End If

                ' lMeaMergesList collects the header merges the grid computes in FixedOnly mode.
                ' lColOfMeasuresAndCaption pairs a LevelCaption with its row index for each header
                ' row, other than MeasuresRow, whose first data column holds a member.
                Dim lMeaMergesList As New List(Of CellRange)
                Dim lColOfMeasuresAndCaption As New List(Of KeyValuePair(Of String, Integer))
                Dim iRowOfMeasures As Integer = -1
                Dim iRowOfLastCaption As Integer = -1
                Dim iColOfFixedMea As Integer = -1
                Dim bSkipMeaList As Boolean = False
                Dim rmOffsetUniqueName As String

                ' MeasuresRow is used as a header row index, with negative values meaning there is
                ' none. The row it points to is left out of the caption list.
                For i As Integer = 0 To varQueryGrid.Rows.Fixed - 1
                    If i <> MeasuresRow Then
                        Dim rmMember As Object = varQueryGrid.GetUserData(i, QueryStaticResult.FixedColumnCount)
                        If TypeOf (rmMember) Is QueryStaticReportMember Then
                            lColOfMeasuresAndCaption.Add(New KeyValuePair(Of String, Integer)(CType(rmMember, QueryStaticReportMember).LevelCaption, i))
                        End If
                    End If

                Next
                ' iRowOfMeasures becomes the lowest caption row. iRowOfLastCaption starts as a
                ' list position: the last entry when MeasuresRow is above -1, and -1 when
                ' MeasuresRow is -1. A valid position is then turned into that entry's row index.
                If lColOfMeasuresAndCaption.Count > 0 Then
                    iRowOfMeasures = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value
                    iRowOfLastCaption = lColOfMeasuresAndCaption.Count

                    If MeasuresRow > -1 Then
                        iRowOfLastCaption -= 1
                    Else
                        If MeasuresRow = -1 Then
                            iRowOfLastCaption = -1
                        Else : iRowOfLastCaption -= 0
                        End If

                    End If
                    If iRowOfLastCaption <> -1 Then
                        iRowOfLastCaption = lColOfMeasuresAndCaption(iRowOfLastCaption).Value
                    End If
                End If

                varQueryGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly

                ' While merging is FixedOnly, GetMergedRange returns the grid's own automatic
                ' merge for each header cell. These ranges are recorded for every header row
                ' except iRowOfMeasures, over the data columns.
                For i As Integer = 0 To varQueryGrid.Rows.Fixed - 1
                    If i <> iRowOfMeasures Then
                        For j As Integer = QueryStaticResult.FixedColumnCount To iLastCol
                            cr = varQueryGrid.GetMergedRange(i, j)
                            lMeaMergesList.Add(cr)
                        Next
                    End If
                Next

                ' Switching back to Custom drops the automatic merges, so the recorded ones are
                ' added explicitly below and the mini graph merges are layered on top of them.
                varQueryGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom

                ' The number column handled for DoIHaveColNumbers (column 0) and the one returned
                ' by Find_RowNumbersColumns are kept out of merging.
                If QueryStaticResult.DoIHaveColNumbers = True Then
                    varQueryGrid.Cols(0).AllowMerging = False
                End If

                If QueryStaticResult.DoIHaveRowNumbers = True Then
                    Dim iGridColNumbersIndex As Integer = Find_RowNumbersColumns()
                    varQueryGrid.Cols(iGridColNumbersIndex).AllowMerging = False
                End If

                ' Re-adding the captured header merges puts them into MergedRanges. The
                ' multi-caption-row pass below later reads the parent row's spans back from here.
                For Each cr In lMeaMergesList
                    varQueryGrid.MergedRanges.Add(cr, True)
                Next

                ' I have top row of measures or right column of measures
                Dim iMeaTotColOrRow As Integer = 0
                ' iMeaTotColOrRow picks the parent caption row. With one caption row it is row 0
                ' plus GridRowNumberCorrection when no measure is specified, otherwise
                ' iRowOfLastCaption. With several it is the second-to-last list position, or one
                ' above iRowOfLastCaption. Most branches below overwrite it before use.
                If lColOfMeasuresAndCaption.Count = 1 Then
                    If QueryStaticResult.MeasureSpecified = False Then
                        iMeaTotColOrRow = 0 + GridRowNumberCorrection
                    Else
                        iMeaTotColOrRow = iRowOfLastCaption
                    End If
                ElseIf lColOfMeasuresAndCaption.Count > 1 Then
                    If QueryStaticResult.MeasureSpecified = False Then
                        iMeaTotColOrRow = lColOfMeasuresAndCaption.Count - 2
                    Else
                        iMeaTotColOrRow = iRowOfLastCaption - 1
                    End If
                End If

                ' This is the final choice of the measure caption row and its parent. Example with
                ' caption rows 0 and 1 and MeasuresRow 2: iRowOfMeasures becomes 1 and
                ' iRowOfLastCaption 0. With a single caption row above MeasuresRow,
                ' iRowOfLastCaption becomes -1. When MeasuresRow equals the second-to-last entry's
                ' row, no branch matches and the earlier values remain.
                If lColOfMeasuresAndCaption.Count = 1 Then
                    If MeasuresRow > lColOfMeasuresAndCaption(0).Value Then
                        iRowOfMeasures = lColOfMeasuresAndCaption(0).Value
                        iRowOfLastCaption = -1
                    Else
                    End If
                ElseIf lColOfMeasuresAndCaption.Count > 1 Then
                    If MeasuresRow > lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value Then
                        iRowOfMeasures = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value
                        iRowOfLastCaption = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 2).Value
                    ElseIf MeasuresRow > lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 2).Value Then
                        iRowOfMeasures = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value
                        iRowOfLastCaption = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 2).Value
                    ElseIf MeasuresRow < lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 2).Value Then
                        iRowOfMeasures = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value
                        iRowOfLastCaption = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 2).Value
                    End If
                End If


                Dim sColCaption As String = ""
                Dim sColValueCaption As String = ""
                ' bPaint stays True, so each merged header shows the captions of its first and
                ' last columns joined by " - ", for example "Red - Blue".
                Dim bPaint As Boolean = True
                If QueryStaticResult.MeasureAxisPosition = 1 Then
                Else

                    ' Column-axis case with a single caption row, no parent caption row and an
                    ' empty MeasureMap. The measure is read at the first data column, and unless
                    ' miniGraphInfo has it with MergeColumns True, all column merging is skipped.
                    ' This case does not jump away after merging, but since MeasureMap is empty
                    ' none of the later cases can match, and control reaches the
                    ' single-caption-row block below.
                    If iRowOfLastCaption = -1 AndAlso lColOfMeasuresAndCaption.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count >= 1 AndAlso MeasureMap.Count = 0 Then
                        ' Paint
                        iMeaTotColOrRow = 0
                        iColOfFixedMea = QueryStaticResult.FixedColumnCount
                        measureUniqueName = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, iRowOfMeasures, iColOfFixedMea).MeasureName
                        If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                            If miniGraphInfo.Item(measureUniqueName).MergeColumns = False Then
                                GoTo skipToEnd
                            End If
                        Else
                            GoTo skipToEnd
                        End If

                        ' The level caption is trimmed to its last bracketed part: "].&[" becomes
                        ' "].[", the text after the last "].[" is kept, and the closing bracket is
                        ' dropped. Example: "[Product].[Color].&[Red]" gives "Red". The result is
                        ' only used as a label when bPaint is False.
                        rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).LevelCaption
                        rmOffsetUniqueName = Replace(rmOffsetUniqueName, "].&[", "].[")
                        rmOffsetUniqueName = rmOffsetUniqueName.Substring(rmOffsetUniqueName.LastIndexOf("].[") + 3)
                        rmOffsetUniqueName = rmOffsetUniqueName.Substring(0, rmOffsetUniqueName.Length - 1)

                        ' The whole caption row across the data columns becomes one header. Each
                        ' data row is then merged over the same columns so that one mini graph
                        ' spans them, and each row range reuses the LeftCol and RightCol of the
                        ' previous one.
                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, iLastCol)
                        If bPaint = True Then
                            sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                            sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iLastCol), QueryStaticReportMember).MemberCaption
                            cr.Data = sColCaption & " - " & sColValueCaption
                        Else
                            cr.Data = rmOffsetUniqueName
                        End If
                        varQueryGrid.MergedRanges.Add(cr, True)
                        For k As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                            cr = varQueryGrid.GetCellRange(k, cr.LeftCol, k, cr.RightCol)
                            varQueryGrid.MergedRanges.Add(cr, True)
                        Next

                    End If

                    ' Single caption row and exactly one query measure with a non-empty
                    ' MeasureMap: the same full-width merge as above, followed by a jump straight
                    ' to the row-header merging.
                    If lColOfMeasuresAndCaption.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count = 1 AndAlso MeasureMap.Count > 0 Then
                        iColOfFixedMea = QueryStaticResult.FixedColumnCount
                        measureUniqueName = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, iRowOfMeasures, iColOfFixedMea).MeasureName
                        If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                            If miniGraphInfo.Item(measureUniqueName).MergeColumns = False Then
                                GoTo skipToEnd
                            End If
                        Else
                            GoTo skipToEnd
                        End If

                        rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).LevelCaption
                        rmOffsetUniqueName = Replace(rmOffsetUniqueName, "].&[", "].[")
                        rmOffsetUniqueName = rmOffsetUniqueName.Substring(rmOffsetUniqueName.LastIndexOf("].[") + 3)
                        rmOffsetUniqueName = rmOffsetUniqueName.Substring(0, rmOffsetUniqueName.Length - 1)

                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, iLastCol)
                        If bPaint = True Then
                            sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                            sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iLastCol), QueryStaticReportMember).MemberCaption
                            cr.Data = sColCaption & " - " & sColValueCaption
                        Else
                            cr.Data = rmOffsetUniqueName
                        End If
                        varQueryGrid.MergedRanges.Add(cr, True)
                        For k As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                            cr = varQueryGrid.GetCellRange(k, cr.LeftCol, k, cr.RightCol)
                            varQueryGrid.MergedRanges.Add(cr, True)
                        Next
                        GoTo skipToEnd
                    End If

                    ' Single caption row, several measures on columns: the columns are cut into
                    ' runs that share the same measure member in MeasuresRow. Each finished run
                    ' whose measure has MergeColumns True is merged in the caption row and across
                    ' all data rows. Example with columns 1 to 5 holding A,A,B,B,B: at column 3
                    ' the run 1–2 closes, and at the last column the run 3–5 closes.
                    If lColOfMeasuresAndCaption.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count > 1 AndAlso MeasureMap.Count > 0 AndAlso QueryStaticResult.MeasureAxisPosition = 0 Then
                        Dim qmNext As QueryMeasure = Nothing
                        Dim bIsContinueMerge As Boolean = False
                        Dim bIsBreakMerge As Boolean = False
                        iColOfFixedMea = QueryStaticResult.FixedColumnCount
                        rmOffsetUniqueName = CType(varQueryGrid.GetUserData(MeasuresRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                        Dim sNextUniqueName As String
                        Dim sNext As String
                        ' IReference is in FixedColumn
                        For i As Integer = FixedColumnCount To iLastCol
                            sNextUniqueName = CType(varQueryGrid.GetUserData(MeasuresRow, i), QueryStaticReportMember).MemberUniqueName
                            sNext = sNextUniqueName

                            ' bIsContinueMerge marks the first column of a new measure. The run to
                            ' close then spans iColOfFixedMea to i-1.
                            If rmOffsetUniqueName <> sNextUniqueName Then
                                bIsContinueMerge = True
                            Else
                                ' the same reference member
                                bIsContinueMerge = False
                            End If

                            ' last column coming
                            If i = iLastCol Then
                                bIsBreakMerge = True
                            Else
                                bIsBreakMerge = False
                            End If

                            ' A run closes when the measure changes or the last column is reached.
                            ' The measure is looked up at the run's first column, so its
                            ' configuration decides for the whole run.
                            If bIsContinueMerge = True Or bIsBreakMerge = True Then

                                iMeaTotColOrRow = i

                                measureUniqueName = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, iRowOfMeasures, iColOfFixedMea).MeasureName
                                If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                    If miniGraphInfo.Item(measureUniqueName).MergeColumns = True Then
                                        bSkipMeaList = True
                                    Else : bSkipMeaList = False
                                    End If

                                Else : bSkipMeaList = False
                                End If

                                If bSkipMeaList = True Then

                                    If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                        If miniGraphInfo.Item(measureUniqueName).MergeColumns = False Then
                                            iColOfFixedMea = iMeaTotColOrRow
                                            GoTo skipPaint
                                        End If
                                    Else
                                        iColOfFixedMea = iMeaTotColOrRow
                                        GoTo skipPaint
                                    End If


                                    rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iRowOfMeasures, iMeaTotColOrRow), QueryStaticReportMember).LevelCaption
                                    rmOffsetUniqueName = Replace(rmOffsetUniqueName, "].&[", "].[")
                                    rmOffsetUniqueName = rmOffsetUniqueName.Substring(rmOffsetUniqueName.LastIndexOf("].[") + 3)
                                    rmOffsetUniqueName = rmOffsetUniqueName.Substring(0, rmOffsetUniqueName.Length - 1)


                                    ' we don't have the same member (value), or it's end of FirstLevelrow
                                    If bIsBreakMerge = False Or (bIsBreakMerge = True AndAlso bIsContinueMerge = True) Then
                                        ' When the measure changed, the run ends at the previous
                                        ' column. At the last column with no change, the current
                                        ' column is included.
                                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, i - 1)
                                        If bPaint = True Then
                                            sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                            sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, i - 1), QueryStaticReportMember).MemberCaption
                                            cr.Data = sColCaption & " - " & sColValueCaption
                                        Else
                                            cr.Data = rmOffsetUniqueName
                                        End If
                                    Else
                                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, i)
                                        If bPaint = True Then
                                            sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                            sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, i), QueryStaticReportMember).MemberCaption
                                            cr.Data = sColCaption & " - " & sColValueCaption
                                        Else
                                            cr.Data = rmOffsetUniqueName
                                        End If
                                    End If
                                    varQueryGrid.MergedRanges.Add(cr, True)

                                    ' A one-column run needs no row merges, so data rows are only
                                    ' merged for wider runs.
                                    If cr.IsSingleCell = False Then
                                        For k As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                                            cr = varQueryGrid.GetCellRange(k, cr.LeftCol, k, cr.RightCol)
                                            varQueryGrid.MergedRanges.Add(cr, True)
                                        Next
                                    End If

                                End If
                                ' The next run starts at the current column with that column's
                                ' measure. This happens even when the finished run was not merged.
                                iColOfFixedMea = iMeaTotColOrRow
                                rmOffsetUniqueName = sNextUniqueName
                                bIsContinueMerge = False
                            End If
skipPaint:
                        Next
                        GoTo skipToEnd
                    End If

                    ' Several caption rows with measures on columns: a run also breaks when the
                    ' member in the parent caption row changes, so no graph spans two parent
                    ' members. Without a measure row, the measure comes from DefaultQueryMeasure
                    ' or the first query measure, so only parent changes split runs. Example with
                    ' parent members X,X,Y,Y and one measure: the runs are columns 1–2 and 3–4.
                    If lColOfMeasuresAndCaption.Count > 1 AndAlso MeasureMap.Count > 0 AndAlso QueryStaticResult.MeasureAxisPosition = 0 Then
                        iColOfFixedMea = QueryStaticResult.FixedColumnCount
                        Dim sNextUniqueName As String = ""
                        Dim sValueUniqueName As String = ""
                        Dim bIsContinueMerge As Boolean = False
                        Dim bIsBreakMerge As Boolean = False
                        Dim sMemberUniqueName As String
                        iMeaTotColOrRow = iRowOfLastCaption


                        rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                        ' Find row index of Measures offset row (FirstLevelRow)
                        ' and row intex of measure totals := (LastMeasureRowHeirarchy) row

                        ' Find measure value
                        If MeasuresRow < 0 Then
                            If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                sNextUniqueName = QueryStaticResult.DefaultQueryMeasure.MeasureName
                            Else
                                sNextUniqueName = QueryStaticResult.QueryMeasures(0).MeasureName
                            End If
                        Else
                            sNextUniqueName = CType(varQueryGrid.GetUserData(MeasuresRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                        End If

                        For i As Integer = QueryStaticResult.FixedColumnCount To iLastCol

                            ' Get MeasureCaption row index
                            ' row FirstLevelRow is actually offse (from zero) offset start of MeasureCaption
                            sMemberUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, i), QueryStaticReportMember).MemberUniqueName

                            ' Get measure value
                            If MeasuresRow < 0 Then
                                If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                    sValueUniqueName = QueryStaticResult.DefaultQueryMeasure.MeasureName
                                Else
                                    sValueUniqueName = QueryStaticResult.QueryMeasures(0).MeasureName
                                End If
                            Else
                                sValueUniqueName = CType(varQueryGrid.GetUserData(MeasuresRow, i), QueryStaticReportMember).MemberUniqueName
                            End If

                            ' A column starts a new run if its measure differs from the run's
                            ' measure, or if the measure is the same but its parent member
                            ' differs.
                            If sNextUniqueName <> sValueUniqueName Then
                                bIsContinueMerge = True
                            Else
                                ' the same reference member
                                bIsContinueMerge = False
                                If sMemberUniqueName <> rmOffsetUniqueName Then
                                    bIsContinueMerge = True
                                End If
                            End If

                            ' last column coming
                            If i = iLastCol Then
                                bIsBreakMerge = True
                            Else
                                bIsBreakMerge = False
                            End If

                            If bIsContinueMerge = True Or bIsBreakMerge = True Then

                                ' Merging needs two checks. The measure's own Display must exist
                                ' and have MergeColumns True, and the configuration found at the
                                ' run's first column must also have MergeColumns True. A Nothing
                                ' measure or Display counts as no merge.
                                Dim defMea As QueryMeasure = QueryStaticResult.QueryMeasures(sNextUniqueName)
                                ' Determine the column in MG for current measure
                                If defMea Is Nothing OrElse defMea.Display Is Nothing = True Then
                                    bSkipMeaList = False
                                Else
                                    If defMea.Display.MergeColumns = True Then
                                        bSkipMeaList = True
                                    Else : bSkipMeaList = False
                                    End If
                                End If

                                If bSkipMeaList = True Then
                                    measureUniqueName = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, iRowOfMeasures, iColOfFixedMea).MeasureName
                                    If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                        If miniGraphInfo.Item(measureUniqueName).MergeColumns = False Then
                                            GoTo skipPaint1
                                        End If
                                    Else
                                        GoTo skipPaint1
                                    End If


                                    rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iRowOfMeasures, i), QueryStaticReportMember).LevelCaption
                                    rmOffsetUniqueName = Replace(rmOffsetUniqueName, "].&[", "].[")
                                    rmOffsetUniqueName = rmOffsetUniqueName.Substring(rmOffsetUniqueName.LastIndexOf("].[") + 3)
                                    rmOffsetUniqueName = rmOffsetUniqueName.Substring(0, rmOffsetUniqueName.Length - 1)


                                    ' Is current member the same as the member from parent row member
                                    '  on whose bounds we intend to display text?

                                    If bIsBreakMerge = False Or (bIsBreakMerge = True AndAlso bIsContinueMerge = True) Then
                                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, i - 1)
                                        If bPaint = True Then
                                            sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                            sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, i - 1), QueryStaticReportMember).MemberCaption
                                            cr.Data = sColCaption & " - " & sColValueCaption
                                        Else
                                            cr.Data = rmOffsetUniqueName
                                        End If
                                    Else
                                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, i)
                                        If bPaint = True Then
                                            sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                            sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, i), QueryStaticReportMember).MemberCaption
                                            cr.Data = sColCaption & " - " & sColValueCaption
                                        Else
                                            cr.Data = rmOffsetUniqueName
                                        End If
                                    End If
                                    varQueryGrid.MergedRanges.Add(cr, True)

                                    ' In this case data rows are merged for every closed run,
                                    ' one-column runs included.
                                    For k As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                                        cr = varQueryGrid.GetCellRange(k, cr.LeftCol, k, cr.RightCol)
                                        varQueryGrid.MergedRanges.Add(cr, True)
                                    Next

                                End If
                                ' The next run starts at column i, with that column's parent
                                ' member and measure.
                                iColOfFixedMea = i
                                rmOffsetUniqueName = sMemberUniqueName
                                sNextUniqueName = sValueUniqueName
                            End If
skipPaint1:
                        Next
                        GoTo skipToEnd
                    End If
                End If

                ' This block is reached after the first column-axis case, or when no case above
                ' applied, for example with measures on rows. With one caption row, each data row
                ' whose measure (read at column 0) has MergeColumns True is merged across all data
                ' columns, so a row-axis measure gets one graph per row.
                If lColOfMeasuresAndCaption.Count = 1 Then
                    For k As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                        measureUniqueName = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, k, 0).MeasureName
                        If miniGraphInfo.ContainsKey(measureUniqueName) = False Then
                            Continue For
                        End If
                        If miniGraphInfo.Item(measureUniqueName).MergeColumns = True Then
                            cr = varQueryGrid.GetCellRange(k, QueryStaticResult.FixedColumnCount, k, iLastCol)
                            varQueryGrid.MergedRanges.Add(cr, True)
                        End If
                    Next


                    ' For the header, the first query measure found in miniGraphInfo decides.
                    ' MergeColumns False removes the full-width header merge, puts each header
                    ' cell back to its member caption, and skips the combined header. True, or no
                    ' configured measure at all, merges the caption row into one "first - last"
                    ' header. The empty Catch swallows any error here.
                    If iRowOfLastCaption = -1 AndAlso lColOfMeasuresAndCaption.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count >= 1 Then
                        Try
                            ' Paint
                            iMeaTotColOrRow = 0
                            iColOfFixedMea = QueryStaticResult.FixedColumnCount
                            Dim bSkipMea As Boolean = False

                            For Each qm As QueryMeasure In QueryStaticResult.QueryMeasures
                                If miniGraphInfo.ContainsKey(qm.MeasureName) Then
                                    If miniGraphInfo.Item(qm.MeasureName).MergeColumns = False Then
                                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, iLastCol)
                                        If varQueryGrid.MergedRanges.Contains(cr) Then
                                            varQueryGrid.MergedRanges.Remove(cr)
                                        End If
                                        Dim strValue As String = ""

                                        For g As Integer = iColOfFixedMea To iLastCol
                                            ' Change the caption from the UniqueName to MemberCaption
                                            strValue = CType(varQueryGrid.GetData(iRowOfMeasures, g), String)
                                            varQueryGrid.SetData(iRowOfMeasures, g, CType(varQueryGrid.GetUserData(iRowOfMeasures, g), QueryStaticReportMember).MemberCaption)
                                        Next
                                        GoTo skipMergingdMG_forMG_defined_forDontMergeColumnns
                                    Else
                                        Exit For
                                    End If

                                End If
                            Next

                            Dim sHier As String = ""
                            sHier = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).LevelCaption
                            sHier = Replace(sHier, "].&[", "].[")
                            sHier = sHier.Substring(sHier.LastIndexOf("].[") + 3)
                            sHier = sHier.Substring(0, sHier.Length - 1)

                            cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, iLastCol)
                            If bPaint = True Then
                                sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iLastCol), QueryStaticReportMember).MemberCaption
                                cr.Data = sColCaption & " - " & sColValueCaption
                            Else
                                cr.Data = sHier
                            End If
                            varQueryGrid.MergedRanges.Add(cr, True)
                        Catch ex As Exception

                        End Try

                    End If
skipMergingdMG_forMG_defined_forDontMergeColumnns:

                ElseIf lColOfMeasuresAndCaption.Count > 1 AndAlso QueryStaticResult.MeasureAxisPosition = 1 Then
                    iColOfFixedMea = QueryStaticResult.FixedColumnCount
                    Dim sAllMeasureMembersColValueCaption As String = ""
                    Dim sAllMeasureMembersColCaption As String = ""
                    iMeaTotColOrRow = iRowOfLastCaption

                    For Each qm As QueryMeasure In QueryStaticResult.QueryMeasures
                        If miniGraphInfo.ContainsKey(qm.MeasureName) = True Then
                            If miniGraphInfo.Item(qm.MeasureName).MergeColumns = False Then
                                cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, iLastCol)
                                If varQueryGrid.MergedRanges.Contains(cr) Then
                                    varQueryGrid.MergedRanges.Remove(cr)
                                End If
                                Dim strValue As String = ""
                                ' Only one mea per each column
                                For g As Integer = iColOfFixedMea To iLastCol
                                    ' Change the caption from the UniqueName to MemberCaption
                                    strValue = CType(varQueryGrid.GetData(iRowOfMeasures, g), String)
                                    varQueryGrid.SetData(iRowOfMeasures, g, CType(varQueryGrid.GetUserData(iRowOfMeasures, g), QueryStaticReportMember).MemberCaption)
                                Next
                                GoTo skipToEnd
                            End If
                        End If
                    Next

                    ' iRowOfMeasures moves to the lowest caption row. For each span of columns
                    ' that the parent row already has merged, the same span is merged in the
                    ' lowest row and labelled "first - last". Each data row whose measure has
                    ' MergeColumns True is also merged over that span.
                    rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                    sAllMeasureMembersColCaption = CType(varQueryGrid.GetUserData(lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                    iRowOfMeasures = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 1).Value


                    ' we come here from TOP ROW of MEASURES

                    For i As Integer = QueryStaticResult.FixedColumnCount To iLastCol
                        ' This reads the parent row's merge back from MergedRanges, that is, one
                        ' of the header merges captured in FixedOnly mode and re-added above.
                        cr = varQueryGrid.GetMergedRange(iMeaTotColOrRow, i)
                        cr = varQueryGrid.GetCellRange(iRowOfMeasures, cr.LeftCol, iRowOfMeasures, cr.RightCol)
                        varQueryGrid.MergedRanges.Add(cr, True)

                        ' Change the caption from the UniqueName to MemberCaption
                        sColCaption = CType(varQueryGrid.GetUserData(cr.TopRow, cr.LeftCol), QueryStaticReportMember).MemberCaption
                        sColValueCaption = CType(varQueryGrid.GetUserData(cr.TopRow, cr.RightCol), QueryStaticReportMember).MemberCaption
                        cr.Data = sColCaption & " - " & sColValueCaption

                        For k As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                            measureUniqueName = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, k, 0).MeasureName
                            Try
                                If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                    If miniGraphInfo.Item(measureUniqueName).MergeColumns = True Then
                                        cr = varQueryGrid.GetCellRange(k, cr.LeftCol, k, cr.RightCol)
                                        varQueryGrid.MergedRanges.Add(cr, True)
                                    End If
                                End If
                            Catch ex As Exception
                                Dim iBreak As Integer = 1
                            End Try

                        Next
                        ' Setting i to the span's right column makes Next continue with the first
                        ' column after the span. cr still has the span's columns, because each row
                        ' range kept LeftCol and RightCol.
                        i = cr.RightCol
                    Next

                    ' A second pass covers the same columns, with the second-to-last caption row
                    ' as parent. Runs break on a change of measure or parent member. Only measures
                    ' with a graph type other than None, MergeColumns True and a miniGraphInfo
                    ' entry with MergeColumns True get their caption-row run merged. Data rows are
                    ' not merged in this pass.
                    iColOfFixedMea = QueryStaticResult.FixedColumnCount
                    sAllMeasureMembersColCaption = ""
                    sAllMeasureMembersColValueCaption = ""
                    Dim bIsContinueMerge As Boolean = False
                    Dim bIsBreakMerge As Boolean = False
                    Dim sMemberUniqueName As String
                    iMeaTotColOrRow = lColOfMeasuresAndCaption(lColOfMeasuresAndCaption.Count - 2).Value

                    rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                    If MeasuresRow < 0 Then
                        If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                            sAllMeasureMembersColCaption = QueryStaticResult.DefaultQueryMeasure.MeasureName
                        Else
                            sAllMeasureMembersColCaption = QueryStaticResult.QueryMeasures(0).MeasureName
                        End If
                    Else
                        sAllMeasureMembersColCaption = CType(varQueryGrid.GetUserData(MeasuresRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                    End If

                    For i As Integer = QueryStaticResult.FixedColumnCount To iLastCol

                        ' Get MeasureCaption row index
                        ' row FirstLevelRow is actually offse (from zero) offset start of MeasureCaption
                        sMemberUniqueName = CType(varQueryGrid.GetUserData(iMeaTotColOrRow, i), QueryStaticReportMember).MemberUniqueName

                        ' Get measure value
                        If MeasuresRow < 0 Then
                            If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                sAllMeasureMembersColValueCaption = QueryStaticResult.DefaultQueryMeasure.MeasureName
                            Else
                                sAllMeasureMembersColValueCaption = QueryStaticResult.QueryMeasures(0).MeasureName
                            End If
                        Else
                            sAllMeasureMembersColValueCaption = CType(varQueryGrid.GetUserData(MeasuresRow, i), QueryStaticReportMember).MemberUniqueName
                        End If


                        If sAllMeasureMembersColCaption <> sAllMeasureMembersColValueCaption Then
                            bIsContinueMerge = True
                        Else
                            ' the same reference member
                            bIsContinueMerge = False
                            If sMemberUniqueName <> rmOffsetUniqueName Then
                                bIsContinueMerge = True
                            End If
                        End If

                        ' last column coming
                        If i = iLastCol Then
                            bIsBreakMerge = True
                        Else
                            bIsBreakMerge = False
                        End If

                        If bIsContinueMerge = True Or bIsBreakMerge = True Then

                            Dim defMea As QueryMeasure = QueryStaticResult.QueryMeasures(sAllMeasureMembersColCaption)
                            ' Determine the column in MG for current measure
                            If defMea Is Nothing OrElse defMea.Display Is Nothing = True Then
                                bSkipMeaList = False
                            Else
                                If defMea.Display.MiniGraphType <> MiniGraphType.None AndAlso defMea.Display.MergeColumns = True Then
                                    bSkipMeaList = True
                                Else : bSkipMeaList = False
                                End If
                            End If

                            If bSkipMeaList = True Then

                                measureUniqueName = sAllMeasureMembersColCaption

                                If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                    If miniGraphInfo.Item(measureUniqueName).MergeColumns = False Then
                                        GoTo skipPaint2
                                    End If
                                Else
                                    GoTo skipPaint2
                                End If

                                rmOffsetUniqueName = CType(varQueryGrid.GetUserData(iRowOfMeasures, i), QueryStaticReportMember).LevelCaption

                                rmOffsetUniqueName = Replace(rmOffsetUniqueName, "].&[", "].[")
                                rmOffsetUniqueName = rmOffsetUniqueName.Substring(rmOffsetUniqueName.LastIndexOf("].[") + 3)
                                rmOffsetUniqueName = rmOffsetUniqueName.Substring(0, rmOffsetUniqueName.Length - 1)

                                ' Is current member the same as the member from parent row member
                                '  on whose bounds we intend to display text?

                                If bIsBreakMerge = False Or (bIsBreakMerge = True AndAlso bIsContinueMerge = True) Then
                                    cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, i - 1)
                                    If bPaint = True Then
                                        sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                        sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, i - 1), QueryStaticReportMember).MemberCaption
                                        cr.Data = sColCaption & " - " & sColValueCaption
                                    Else
                                        cr.Data = rmOffsetUniqueName
                                    End If
                                Else
                                    cr = varQueryGrid.GetCellRange(iRowOfMeasures, iColOfFixedMea, iRowOfMeasures, i)
                                    If bPaint = True Then
                                        sColCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, iColOfFixedMea), QueryStaticReportMember).MemberCaption
                                        sColValueCaption = CType(varQueryGrid.GetUserData(iRowOfMeasures, i), QueryStaticReportMember).MemberCaption
                                        cr.Data = sColCaption & " - " & sColValueCaption
                                    Else
                                        cr.Data = rmOffsetUniqueName
                                    End If
                                End If
                                varQueryGrid.MergedRanges.Add(cr, True)
                            End If

                            iColOfFixedMea = i
                            rmOffsetUniqueName = sMemberUniqueName
                            sAllMeasureMembersColCaption = sAllMeasureMembersColValueCaption
                        End If
skipPaint2:
                    Next
                Else
                End If
' Every merging path ends here. Next the row headers in the fixed columns are merged, then the
' cells of measures with MergeRows.
skipToEnd:
                Dim bDoICheckTooting As Boolean = False

                ' Merging of the fixed columns starts at GridColumnNumberCorrection rather than at
                ' column 0.
                Dim level As Integer = GridColumnNumberCorrection

                If 0 <> 0 AndAlso 1 = QueryStaticResult.RowHeirarchies.Count AndAlso miniGraphInfo(measureUniqueName).MergeRows = True Then

                    ' Rows sort top to bottom

                    If FixedColumnCount > 0 And varQueryGrid.Rows.Fixed > 0 Then
                        If varQueryGrid.Rows.Fixed > 1 Then
                            cr = varQueryGrid.GetCellRange(0, 0, varQueryGrid.Rows.Fixed - 2, FixedColumnCount - 1)
                        Else
                            cr = varQueryGrid.GetCellRange(0, 0, 0, FixedColumnCount - 1)
                        End If
                        varQueryGrid.MergedRanges.Add(cr, True)
                    End If

                    For cc As Integer = 0 To FixedColumnCount - 1
                        For rr As Integer = varQueryGrid.Rows.Fixed + 1 To iMeaLastCol

                            cr = varQueryGrid.GetMergedRange(rr, cc)
                            If cr.IsSingleCell = True And cr.IsValid = True Then

                                cr = varQueryGrid.GetMergedRange(rr - 1, cc)
                                cr = varQueryGrid.GetCellRange(cr.TopRow, cr.LeftCol, rr, cr.RightCol)
                                varQueryGrid.MergedRanges.Add(cr, True)

                            End If
                        Next
                    Next

                Else

                    ' Rows are Horizontal
                    If FixedColumnCount > 0 And varQueryGrid.Rows.Fixed > 0 Then

                        ' The top-left corner above the row headers becomes one block. It covers
                        ' rows 0 to Rows.Fixed-2 when there are several fixed rows, otherwise row
                        ' 0 to 0 plus GridRowNumberCorrection, and columns level to
                        ' FixedColumnCount-1. Example: Fixed 3, FixedColumnCount 2 and level 0
                        ' merge rows 0–1 and columns 0–1.
                        If varQueryGrid.Rows.Fixed > 1 Then
                            cr = varQueryGrid.GetCellRange(0, level, varQueryGrid.Rows.Fixed - 2, FixedColumnCount - 1)
                        Else
                            cr = varQueryGrid.GetCellRange(0, level, 0 + GridRowNumberCorrection, FixedColumnCount - 1)
                        End If

                        varQueryGrid.MergedRanges.Add(cr, True)

                    End If


                    ' Equal row labels in each fixed column are joined from top to bottom. A cell
                    ' not yet inside a merge, whose displayed text equals the cell above, extends
                    ' the range above down to its own row, so runs grow one row at a time. Example
                    ' with "North" in rows 5, 6 and 7: row 6 makes 5–6, then row 7 finds 5–6 and
                    ' makes 5–7.
                    For cc As Integer = level To FixedColumnCount - 1
                        For rr As Integer = varQueryGrid.Rows.Fixed + 1 To iMeaLastCol

                            cr = varQueryGrid.GetMergedRange(rr, cc)
                            If cr.IsSingleCell = True And cr.IsValid = True Then
                                If varQueryGrid.GetDataDisplay(rr, cc) = varQueryGrid.GetDataDisplay(rr - 1, cc) Then
                                    cr = varQueryGrid.GetMergedRange(rr - 1, cc)
                                    cr = varQueryGrid.GetCellRange(cr.TopRow, cr.LeftCol, rr, cr.RightCol)
                                    varQueryGrid.MergedRanges.Add(cr, True)
                                End If
                            End If
                        Next
                    Next

                End If

                Dim cr2 As CellRange

                ' Merge Measures
                If bTwoLevelsForMeasures Then
                    ' Measures on rows: for each data row whose measure has MergeRows True, every
                    ' data column is merged vertically. The rows come from the merged range at
                    ' that row in lastFixedMeasureColumnIndex, or in the column given for the
                    ' measure in MG_ManualRowsColumnToMergeCollection when that value is above -1.
                    Dim iLastMeasureRow As Integer = -2
                    For a As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                        Dim qm As QueryMeasure = QueryStaticResult.GetFastQueryMeasure(varQueryGrid, a, QueryStaticResult.FixedColumnCount)
                        ' Rows whose measure cannot be resolved are skipped.
                        If qm Is Nothing Then
                        Else
                            measureUniqueName = qm.MeasureName
                            If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                If miniGraphInfo.Item(measureUniqueName).MergeRows = True Then
                                    ' Current measure needs to set merging
                                    For m As Integer = QueryStaticResult.FixedColumnCount To iLastCol
                                        cr = varQueryGrid.GetMergedRange(a, m)

                                        If QueryStaticResult.MeasureAxisPosition = 1 Then
                                            iLastMeasureRow = lastFixedMeasureColumnIndex
                                            If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Count > 0 AndAlso QueryStaticResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(qm.MeasureName) = True Then

                                                If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(qm.MeasureName) > -1 Then
                                                    iLastMeasureRow = QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(qm.MeasureName)
                                                Else
                                                    If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(qm.MeasureName) - 1 = -1 Then
                                                        ' merge  on word bounds
                                                    End If
                                                End If

                                            End If
                                            cr2 = varQueryGrid.GetMergedRange(a, iLastMeasureRow)
                                            cr = varQueryGrid.GetCellRange(cr2.TopRow, cr.LeftCol, cr2.BottomRow, cr.RightCol)
                                        Else
                                            iLastMeasureRow = 0
                                            If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Count > 0 AndAlso QueryStaticResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(qm.MeasureName) = True Then

                                                If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(qm.MeasureName) > -1 Then
                                                    iLastMeasureRow = QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(qm.MeasureName)
                                                End If

                                            End If
                                            cr2 = varQueryGrid.GetMergedRange(a, iLastMeasureRow)
                                            If QueryStaticResult.RowHeirarchies.Count = 1 Then
                                                cr = varQueryGrid.GetCellRange(QueryStaticResult.FixedRowCount, cr.LeftCol, iMeaLastCol, cr.RightCol)
                                            Else

                                                cr = varQueryGrid.GetCellRange(cr2.TopRow, cr.LeftCol, cr2.BottomRow, cr.RightCol)
                                            End If
                                        End If
                                        varQueryGrid.MergedRanges.Add(cr, True)
                                        ' Moving a to the block's last row makes the outer loop
                                        ' resume after the block. Because a stays inside the same
                                        ' block, each further column reads the same vertical
                                        ' extent.
                                        a = cr.BottomRow
                                    Next

                                End If
                            End If
                        End If

                    Next


                Else
                    ' Measures are col, rows are standard
                    Dim iMeasureNotMiniGraphCollor As Integer = GridColumnNumberCorrection

                    ' Measures on columns: each data column belonging to a measure with MergeRows
                    ' True is merged downward. With any row hierarchy count other than one, the
                    ' data cells follow the vertical merges of a row-header column,
                    ' GridColumnNumberCorrection by default. With exactly one, the whole column
                    ' becomes one range.
                    For j As Integer = QueryStaticResult.FixedColumnCount To iLastCol
                        ' Work on each column

                        If measureAliases.ContainsKey(varQueryGrid.Cols(j).Name) = True Then
                            measureUniqueName = measureAliases.Item(varQueryGrid.Cols(j).Name)

                            If miniGraphInfo.ContainsKey(measureUniqueName) = True Then
                                If miniGraphInfo.Item(measureUniqueName).MergeRows = True AndAlso QueryStaticResult.RowHeirarchies.Count <> 1 Then
                                    ' Current measure needs to set merging
                                    cr = varQueryGrid.GetMergedRange(varQueryGrid.Rows.Fixed, j)

                                    ' cr starts as the first data cell's range in this column,
                                    ' which may already span several columns from the column
                                    ' merges. Each row block keeps that column span, so the merges
                                    ' grow into rectangles.
                                    For r As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                                        iMeasureNotMiniGraphCollor = GridColumnNumberCorrection

                                        If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Count > 0 AndAlso QueryStaticResult.MG_ManualRowsColumnToMergeCollection.ContainsKey(measureUniqueName) = True Then
                                            ' A manual value for the measure sets the header
                                            ' column index to that value minus one. A value of
                                            ' exactly 0 instead merges the column from
                                            ' FixedRowCount down in one range and stops. Example:
                                            ' a manual value 2 follows the merges of column 1.
                                            If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(measureUniqueName) - 1 > -1 Then
                                                iMeasureNotMiniGraphCollor = QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(measureUniqueName) - 1
                                            Else
                                                If QueryStaticResult.MG_ManualRowsColumnToMergeCollection.Item(measureUniqueName) - 1 = -1 Then
                                                    ' merge within words
                                                    cr = varQueryGrid.GetCellRange(QueryStaticResult.FixedRowCount, cr.LeftCol, iMeaLastCol, cr.RightCol)
                                                    varQueryGrid.MergedRanges.Add(cr, True)
                                                    Exit For
                                                End If
                                            End If
                                        End If

                                        ' The data range takes the top and bottom rows of the
                                        ' header merge at this row. A header spanning rows 3–5
                                        ' therefore merges rows 3–5 in this column, after which r
                                        ' jumps to 5 and the next pass starts at 6.
                                        cr2 = varQueryGrid.GetMergedRange(r, iMeasureNotMiniGraphCollor)
                                        cr = varQueryGrid.GetCellRange(cr2.TopRow, cr.LeftCol, cr2.BottomRow, cr.RightCol)

                                        varQueryGrid.MergedRanges.Add(cr, True)
                                        r = cr.BottomRow
                                    Next

                                Else
                                    ' With a single row hierarchy, MergeRows turns the whole data
                                    ' column into one range, from the first data row down to
                                    ' iMeaLastCol.
                                    If miniGraphInfo.Item(measureUniqueName).MergeRows = True Then
                                        cr = varQueryGrid.GetMergedRange(varQueryGrid.Rows.Fixed, j)
                                        cr = varQueryGrid.GetCellRange(varQueryGrid.Rows.Fixed, cr.LeftCol, iMeaLastCol, cr.RightCol)
                                        varQueryGrid.MergedRanges.Add(cr, True)
                                    End If
                                End If
                            End If

                        End If
                    Next

                End If

' The renderer stage is reached after layout, or directly from the bSamoRendaj jump.
' renderersToFill gathers the new renderers so their data can be loaded in one call.
qqq:
                Dim renderersToFill As New List(Of IGraphRenderer)
                Dim newRenderer As IGraphRenderer = Nothing
                Dim newConfiguration As IMiniGraphConfiguration = Nothing

                Dim iValue As Integer = 0
                Dim fixedRow As Integer = 0

                If bSamoRendaj Then

                    ' Refresh path: for each configuration, every renderer whose own "measure"
                    ' value matches has its buffered image dropped so it is drawn again. It takes
                    ' the Inverted, Grayscale, Spread and Stacked flags and passes its
                    ' ConfigurationValues dictionary to CopyValues. No renderer is created or
                    ' loaded here.
                    For Each mgc As IMiniGraphConfiguration In measureDisplayTypes
                        Dim sMeasure As String = mgc.GetValue(Of String)("measure")
                        For Each gr As IGraphRenderer In varMiniGraph.Renderers

                            If gr.Configuration.GetValue(Of String)("measure") = sMeasure Then
                                gr.BufferedImage = Nothing
                                gr.Configuration.Inverted = mgc.Inverted
                                gr.Configuration.Grayscale = mgc.Grayscale
                                gr.Configuration.Spread = mgc.Spread
                                gr.Configuration.Stacked = mgc.Stacked


                                mgc.CopyValues(CType(gr.Configuration.ConfigurationValues, Dictionary(Of String, Object)))

                            End If

                        Next
                    Next
                Else


                    For Each mgc As IMiniGraphConfiguration In measureDisplayTypes
                        Dim sMeasure As String = mgc.GetValue(Of String)("measure")
                        ' Configurations for measures absent from MeasureMap create nothing.
                        If MeasureMap.ContainsKey(sMeasure) = False Then Continue For
                        iValue = 0

                        OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.MiniGraphDependency, My.Resources.CubePlayerLocalization.Z0029_CREATING_RENDERERS)

                        If QueryStaticResult.MeasureAxisPosition = 0 Then

                            Dim measureCalcs As List(Of String) = MeasureMap(sMeasure)

                            ' An empty column list with no measure specified means every data
                            ' column belongs to this measure.
                            If measureCalcs.Count = 0 AndAlso QueryStaticResult.MeasureSpecified = False Then

                                measureCalcs = New List(Of String)
                                For j As Integer = QueryStaticResult.FixedColumnCount To iLastCol
                                    measureCalcs.Add(varQueryGrid.Cols(j).Name)
                                Next

                            End If

                            For Each sValue As String In measureCalcs
                                iValue += 1
                                ' Only the top-left cell of each merged range gets a renderer and
                                ' covered cells are skipped, so a block merged by the steps above
                                ' gets a single renderer for this configuration.
                                For f As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol
                                    cr = varQueryGrid.GetMergedRange(f, varQueryGrid.Cols(sValue).Index)

                                    If cr.TopRow <> f OrElse cr.LeftCol <> varQueryGrid.Cols(sValue).Index Then
                                        Continue For
                                    Else
                                        ' A renderer is made when the configuration has a graph
                                        ' type or any merging. The configuration is cloned so that
                                        ' each cell keeps its own coordinates, which hold the row
                                        ' and the column name.
                                        If mgc.MiniGraphType <> MiniGraphType.None OrElse mgc.MergeColumns = True OrElse mgc.MergeRows = True Then

                                            newConfiguration = GarroTix.Orion.Poly.Clone(Of IMiniGraphConfiguration)(mgc)

                                            newConfiguration.Coordinates.Add(New GarroTix.MiniGraph.RowCol(f, sValue))

                                            newRenderer = varMiniGraph.CreateRenderer(newConfiguration)
                                            ' The renderer is stored at the block's top-left cell
                                            ' and also queued for the data load.
                                            MiniGraph(f, cr.LeftCol) = newRenderer
                                            renderersToFill.Add(newRenderer)
                                        Else
                                            ' Otherwise, a single cell holding an ADOMD Cell shows
                                            ' its FormattedValue through Clip, and any error is
                                            ' ignored.
                                            Try
                                                If cr.IsSingleCell = True Then
                                                    If TypeOf varQueryGrid.GetUserData(cr.TopRow, cr.LeftCol) Is Microsoft.AnalysisServices.AdomdClient.Cell Then
                                                        If varQueryGrid.GetUserData(cr.TopRow, cr.LeftCol) Is Nothing Then
                                                            cr.Clip = String.Empty
                                                        Else
                                                            cr.Clip = CType(varQueryGrid.GetUserData(cr.TopRow, cr.LeftCol), Microsoft.AnalysisServices.AdomdClient.Cell).FormattedValue
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                Dim iBreak As Integer = 2
                                            End Try
                                        End If

                                    End If

                                Next
                            Next
                            Continue For
                        Else

                            ' Measures on rows or in the filter: a data row belongs to this
                            ' measure when its row UserData text equals the measure name, and the
                            ' same top-left rule decides which cells get renderers. Configurations
                            ' with no graph type and no merging are skipped.
                            If QueryStaticResult.MeasureInFilter = True Or (QueryStaticResult.MeasureAxisPosition = 1) Then
                                For Each col As Column In GridQueryControl.Cols

                                    iValue += 1

                                    If col.Index < QueryStaticResult.FixedColumnCount Then
                                        Continue For
                                    End If


                                    ' Ispravka Revision 10213
                                    For f As Integer = varQueryGrid.Rows.Fixed To iMeaLastCol

                                        If varQueryGrid.Rows(f).UserData.ToString <> sMeasure Then
                                            Continue For
                                        End If

                                        cr = varQueryGrid.GetMergedRange(f, col.Index)

                                        If cr.TopRow <> f OrElse cr.LeftCol <> col.Index Then
                                            Continue For
                                        Else
                                            If mgc.MiniGraphType = MiniGraphType.None AndAlso mgc.MergeColumns = False AndAlso mgc.MergeRows = False Then
                                                Continue For
                                            End If

                                            newConfiguration = GarroTix.Orion.Poly.Clone(Of IMiniGraphConfiguration)(mgc)

                                            newConfiguration.Coordinates.Add(New GarroTix.MiniGraph.RowCol(f, col.Name))

                                            newRenderer = varMiniGraph.CreateRenderer(newConfiguration)
                                            MiniGraph(f, cr.LeftCol) = newRenderer
                                            renderersToFill.Add(newRenderer)

                                        End If

                                    Next
                                Next
                            End If
                        End If
                    Next
                    Try
                        ' All new renderers get their data in one call. A failure is shown in a
                        ' message box, and the method carries on with sizing.
                        MiniGraph_DataLoad(renderersToFill)
                    Catch ex As Exception
                        MessageBox.Show("SetMiniGraph - renderersToFIll" & vbNewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.MiniGraphDependency, "!30;100;" & My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)

                    ' The last column is not stretched, so it keeps the width set below.
                    varQueryGrid.ExtendLastCol = False
                End If

                ' This Graphics for the control's window is used only to measure text in the
                ' control's Font. It is disposed after the width loop.
                Dim oGraphics As Graphics = Graphics.FromHwnd(Me.Handle)

                Dim bHit As Boolean = False
                Dim hi As Decimal = 0
                Dim sNumberFormat As String
                Dim sTextForAutoSize As String
                Dim sTextForAutoCol As String
                Dim su As SizeF

                If varQueryGrid.Rows.Count > 1 AndAlso varQueryGrid.Cols.Count > 1 Then
                    ' Fixed columns are autosized over all rows, and header text that does not fit
                    ' is cut with an ellipsis.
                    varQueryGrid.AutoSizeCols(0, 0, varQueryGrid.Rows.Count - 1, QueryStaticResult.FixedColumnCount - 1, 0, AutoSizeFlags.None)

                    varQueryGrid.Styles.Fixed.Trimming = StringTrimming.EllipsisCharacter


                    For col As Integer = QueryStaticResult.FixedColumnCount To iLastCol

                        ' The merged range at the last data row shows whether this column starts a
                        ' block. Columns covered by a block get width 0, so the block's width
                        ' comes from its first column alone.
                        cr = varQueryGrid.GetMergedRange(iMeaLastCol, col)
                        If cr.LeftCol <> col Then
                            varQueryGrid.Cols(col).Width = 0
                        Else
                            Dim percent As Decimal = 0

                            ' Only the renderer at the first data row decides the width, and a
                            ' column without one is autosized.
                            measureMinGraphDisplay = varMiniGraph(varQueryGrid.Rows.Fixed, col)
                            If Not measureMinGraphDisplay Is Nothing Then
                                Dim autoWidthCondition As Boolean = Not measureMinGraphDisplay.Configuration.GetValue(Of Boolean)("manual_width")
                                ' Manual width applies only to graph types other than None, and
                                ' the "width" value becomes the column width directly. Otherwise
                                ' the width is computed from sample text.
                                If autoWidthCondition = False AndAlso measureMinGraphDisplay.Configuration.MiniGraphType <> MiniGraphType.None Then
                                    percent = measureMinGraphDisplay.Configuration.GetValue(Of Decimal)("width")
                                    varQueryGrid.Cols(col).Width = Convert.ToInt32(percent)
                                Else
                                    ' The sample text is a formatted extreme value. For type None
                                    ' it is max_value in Query_Measure_Format. For graphs it uses
                                    ' number_format and whichever of max_value and min_value has
                                    ' the larger magnitude. Example: max 120 and min -300 compares
                                    ' 120 with 300 and formats -300.
                                    If measureMinGraphDisplay.Configuration.MiniGraphType = MiniGraphType.None Then
                                        sNumberFormat = measureMinGraphDisplay.Configuration.GetValue(Of String)("Query_Measure_Format")
                                        Dim d1 As Double
                                        d1 = measureMinGraphDisplay.Configuration.GetValue(Of Double)("max_value")
                                        sTextForAutoSize = d1.ToString(sNumberFormat)
                                    Else
                                        sNumberFormat = measureMinGraphDisplay.Configuration.GetValue(Of String)("number_format")
                                        Dim dDisplayCaption As Double
                                        dDisplayCaption = measureMinGraphDisplay.Configuration.GetValue(Of Double)("max_value")
                                        sTextForAutoSize = dDisplayCaption.ToString(sNumberFormat)
                                        If measureMinGraphDisplay.Configuration.GetValue(Of Double)("max_value") > (measureMinGraphDisplay.Configuration.GetValue(Of Double)("min_value") * -1) Then
                                            dDisplayCaption = measureMinGraphDisplay.Configuration.GetValue(Of Double)("max_value")
                                            sTextForAutoSize = dDisplayCaption.ToString(sNumberFormat)
                                        Else
                                            dDisplayCaption = measureMinGraphDisplay.Configuration.GetValue(Of Double)("min_value")
                                            sTextForAutoSize = dDisplayCaption.ToString(sNumberFormat)
                                        End If


                                    End If
                                    sTextForAutoCol = String.Empty

                                    ' The widest header text in this column is found from row
                                    ' GridRowNumberCorrection down to the last fixed row. If it is
                                    ' wider than the sample, its width plus 20 is used.
                                    For q As Integer = GridRowNumberCorrection To varQueryGrid.Rows.Fixed - 1

                                        If oGraphics.MeasureString(varQueryGrid(q, col).ToString, Font).Width > oGraphics.MeasureString(sTextForAutoCol, Font).Width Then
                                            sTextForAutoCol = varQueryGrid(q, col).ToString
                                        End If
                                    Next
                                    If oGraphics.MeasureString(sTextForAutoCol, Font).Width > oGraphics.MeasureString(sTextForAutoSize, Font).Width Then
                                        su = oGraphics.MeasureString(sTextForAutoCol, Font)
                                        su.Width = su.Width + 20
                                    Else
                                        su = oGraphics.MeasureString(sTextForAutoSize, Font)
                                    End If

                                    Dim iLegendWidth As Integer = 0
                                    ' A legend adds LegendWidth, or 100 when that is not above
                                    ' zero, but only for graph types other than None.
                                    If measureMinGraphDisplay.Configuration.GetValue(Of Boolean)("legend") = True AndAlso measureMinGraphDisplay.Configuration.MiniGraphType <> MiniGraphType.None Then
                                        If measureMinGraphDisplay.Configuration.GetValue(Of Decimal)("LegendWidth") > 0 Then
                                            iLegendWidth = Convert.ToInt32(measureMinGraphDisplay.Configuration.GetValue(Of Decimal)("LegendWidth"))
                                        Else
                                            iLegendWidth = 100

                                        End If
                                    End If

                                    ' Width by type: Pie adds 60 and the legend, None adds 15, and
                                    ' other graphs add 15, 10 per column in the block, and the
                                    ' legend. 60 plus the legend is the floor. Example: text 80
                                    ' wide over 3 columns with no legend gives 15 + 80 + 30 = 125.
                                    If measureMinGraphDisplay.Configuration.MiniGraphType = MiniGraphType.Pie Then
                                        varQueryGrid.Cols(col).Width = Convert.ToInt32(su.Width + 60 + iLegendWidth)
                                    ElseIf measureMinGraphDisplay.Configuration.MiniGraphType = MiniGraphType.None Then
                                        varQueryGrid.Cols(col).Width = Convert.ToInt32(15 + su.Width)
                                    Else
                                        varQueryGrid.Cols(col).Width = Convert.ToInt32(15 + su.Width + ((cr.RightCol - cr.LeftCol + 1) * 10) + iLegendWidth)
                                    End If
                                    If varQueryGrid.Cols(col).Width < 60 + iLegendWidth Then
                                        varQueryGrid.Cols(col).Width = 60 + iLegendWidth
                                    Else
                                        varQueryGrid.Cols(col).Width = varQueryGrid.Cols(col).Width
                                    End If
                                End If

                            Else
                                varQueryGrid.AutoSizeCol(col)
                            End If
                        End If
                    Next

                    OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.MiniGraphDependency, "!70;100;" & My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)
                End If
                oGraphics.Dispose()

                ' Measures with no graph type and no merging are handed to
                ' ShowMiniGraphNumericNoMergeFast on GridQueryResults.
                For Each qm As QueryMeasure In QueryStaticResult.QueryMeasures

                    If Not qm.Display Is Nothing Then
                        If qm.Display.MiniGraphType = MiniGraphType.None AndAlso qm.Display.MergeColumns = False AndAlso qm.Display.MergeRows = False Then

                            QueryStaticResult.ShowMiniGraphNumericNoMergeFast(GridQueryResults, Nothing, qm.MeasureName)
                        End If
                    End If
                Next
                OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.MiniGraphDependency, "!100;100;" & My.Resources.CubePlayerLocalization.Z0029_TABLE)


                ' The tallest manual row height among measures with manual_hight set and hight
                ' above 0 wins, so 40 and 55 give 55. Any failure while reading these values
                ' resets it to 0, which falls back to autosizing.
                Try
                    For Each qm As QueryMeasure In QueryStaticResult.QueryMeasures

                        If qm.Display Is Nothing = False Then
                            bHit = qm.Display.GetValue(Of Boolean)("manual_hight")
                            If bHit = True AndAlso qm.Display.GetValue(Of Decimal)("hight") > 0 Then
                                If qm.Display.GetValue(Of Decimal)("hight") > hi Then
                                    hi = qm.Display.GetValue(Of Decimal)("hight")
                                End If
                            End If

                        End If

                    Next
                Catch ex As Exception
                    hi = 0
                End Try

                If hi > 0 Then
                    ' Resize the height of the rows
                    If varQueryGrid.AllowResizing <> AllowResizingEnum.Both Then
                        varQueryGrid.AllowResizing = AllowResizingEnum.Both
                    End If
                    ' All rows from the first data row to the end, summary rows included, get that
                    ' height.
                    For r As Integer = varQueryGrid.Rows.Fixed To varQueryGrid.Rows.Count - 1
                        varQueryGrid.Rows(r).Height = Convert.ToInt32(hi)
                    Next

                    sNumberFormat = ""
                Else
                    varQueryGrid.AutoSizeRows()
                End If
                ' Painting resumes only after merges, widths and heights are final.
                varQueryGrid.Redraw = True
                ' With mini graphs active, filtering is allowed only when
                ' MiniGraph_CheckIfAllNumberic accepts all query measures.
                If MiniGraph.Active = True Then
                    If MiniGraph_CheckIfAllNumberic(QueryStaticResult.QueryMeasures) = True Then
                        varQueryGrid.AllowFiltering = True
                    Else
                        varQueryGrid.AllowFiltering = False
                    End If
                End If
                ' Merging for the row and column number columns is applied last, after all other
                ' merges. Listeners then get a final MiniGraphDependency notice carrying Nothing.
                SetMergingForROwAndColNumbers()
                Me.OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.MiniGraphDependency, Nothing)


            Catch ex As Exception

                ' Any failure above ends here and skips every remaining step. Redraw is still
                ' set back to True so the grid repaints.
                Ostalo.E(ex)
                GridQueryControl.Redraw = True

            End Try

        End Sub


    End Class
End Namespace
