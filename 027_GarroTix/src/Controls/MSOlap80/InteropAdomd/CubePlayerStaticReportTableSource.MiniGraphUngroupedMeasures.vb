' Builds the mini-graph layout of a FlexGrid report whose measures are not grouped. It reads one
' configuration per measure, clears and rebuilds the grid's custom merged ranges in the header and
' data area, and creates one renderer at the top-left cell of each merged range. It then loads the
' renderers' data and sizes columns and rows. Which merge branch runs depends on where
' QueryStaticResult puts the measures (columns, rows or filter), on how many header rows hold
' hierarchy members, and on each configuration's MergeColumns and MergeRows flags. When
' bSamoRendaj is True, the merging and renderer creation are skipped and only existing renderers
' get the new settings; column and row sizing still run. MeasureMap, MeasuresRow and varMiniGraph
' are shared state read throughout, and EnumerateMeasures runs before any of them are used.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OlapDimensions
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource


#Region "PrepareMinigraph"

        ''' <summary>
        ''' measureDisplayTypes holds one mini-graph configuration per entry, and each entry names
        ''' its measure under the "measure" value. On the normal path, Nothing in
        ''' measureDisplayTypes just means no configurations, and the method ends early at the
        ''' MeasureCount check. With bSamoRendaj set to True, the list is walked at Startlinija to
        ''' refresh renderers that already exist. Any exception not caught inside is handled by the
        ''' outer Catch, which turns painting back on and passes the exception to Ostalo.E.
        ''' </summary>
        Private Sub SetMiniGraph_DoNotGroupMeasures(ByVal measureDisplayTypes As List(Of GarroTix.MiniGraph.IMiniGraphConfiguration), Optional ByVal bSamoRendaj As Boolean = False)
            Try
                ' Maps a grid column name to the measure name shown in that column. It is filled
                ' only when measures sit on columns, and it is read at the end of the merge stage
                ' to decide vertical (MergeRows) merging per column.
                Dim MeasureNameReportRow As New Dictionary(Of String, String)

                ' True only when measures lie on rows. It selects the row-wise MergeRows pass
                ' after EndMeasureMerge instead of the column-wise one.
                Dim bOnlyOneMemberSelected As Boolean = False

                Dim MeasureName As String = Nothing
                Dim currentMeasureNem As String = Nothing
                Dim currentMemberName As String = Nothing
                Dim cRange As CellRange

                ' Every member access that starts with a dot below goes to GridQueryControl, the
                ' C1FlexGrid being laid out.
                With GridQueryControl

                    ' Configuration lookup by measure name. When two configurations name the same
                    ' measure, the first one is kept and later ones are ignored, although
                    ' MeasureCount still counts them.
                    Dim MeasureNameEnum_MeasureDisplayType As New Dictionary(Of String, GarroTix.MiniGraph.IMiniGraphConfiguration)
                    ' Holds a column index inside the fixed columns, namely the column whose first
                    ' data row carries a [Measures] member. It stays -1 when there is no such
                    ' column or when measures are not on rows.
                    Dim MeasuresFixedRow As Integer = -1

                    ' Counts every configuration entry, duplicates included. A value of zero makes
                    ' the method stop right after the header captions are restored, without
                    ' building any graphs.
                    Dim MeasureCount As Integer = 0

                    ' These are inclusive upper bounds that leave out the total rows and total
                    ' columns. For example, a grid with 20 rows and 2 sum rows gives RowCount =
                    ' 17, and a grid with 10 columns and 1 sum column gives RowColumnCount = 8.
                    ' Every loop below runs "To" these values.
                    Dim RowCount As Integer = .Rows.Count - 1 - QueryStaticResult.SumRowCount
                    Dim RowColumnCount As Integer = .Cols.Count - 1 - QueryStaticResult.SumColumnCount

                    ' Runs before anything below reads MeasureMap or measure data from
                    ' QueryStaticResult.
                    EnumerateMeasures(True)

                    ' Errors from clearing or from PrepareMeasureStyles are swallowed here, and
                    ' execution carries on with the layout.
                    Try
                        If Not bSamoRendaj Then
                            ' Drops all previous graphs first, so the early exit on the next line
                            ' leaves the grid with no mini-graphs rather than stale ones.
                            varMiniGraph.Clear()

                            If mvarResultsMode <> GridResultsModeEnum.ModeSumRows Then Exit Sub

                            PrepareMeasureStyles()
                        Else
                            ' Jumps past all merge rebuilding, the empty-configuration exit and
                            ' the large-grid prompt. Existing merged ranges and renderers stay as
                            ' they are, and only renderer settings and sizing are redone.
                            GoTo Startlinija
                        End If
                    Catch ex As Exception
                    End Try

                    ' Measures on rows is the only case that uses the row-wise MergeRows pass
                    ' further down.
                    If QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnRow Then
                        bOnlyOneMemberSelected = True
                    End If


                    If measureDisplayTypes IsNot Nothing Then

                        For Each mesaureConfiguration As GarroTix.MiniGraph.IMiniGraphConfiguration In measureDisplayTypes

                            ' Each configuration is matched to a measure by this string, so it
                            ' must equal the measure names used as MeasureMap keys and returned by
                            ' GetFastQueryMeasure.
                            MeasureName = mesaureConfiguration.GetValue(Of String)("measure")

                            If MeasureNameEnum_MeasureDisplayType.ContainsKey(MeasureName) Then

                            Else
                                MeasureNameEnum_MeasureDisplayType.Add(MeasureName, mesaureConfiguration)
                            End If


                            MeasureCount += 1

                            ' Column mapping is built only when the measure has an entry in
                            ' MeasureMap and measures lie on columns. Both sides of Or are
                            ' evaluated, but neither side has side effects.
                            If Not MeasureMap.ContainsKey(MeasureName) Or Not Me.QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnCol Then
                                Continue For
                            End If

                            ' The list holds the names of the grid columns that show this measure.
                            ' The same names are used later to find the columns through
                            ' .Cols(name).
                            Dim arrsPosToKeepMember As List(Of String) = MeasureMap(MeasureName)

                            For Each strPosToKeepMember As String In arrsPosToKeepMember
                                ' A column name that appears again keeps the measure written
                                ' last for it.
                                MeasureNameReportRow(strPosToKeepMember) = MeasureName

                            Next strPosToKeepMember
                        Next

                    End If


                    ' Removes every earlier merge and turns merging off, so that the header
                    ' rewrite and the autosize below see single, unmerged cells.
                    .MergedRanges.Clear()
                    .AllowMerging = AllowMergingEnum.None

                    ' Painting stays suspended through the whole rebuild. Every way out after this
                    ' point sets Redraw back to True: the two early exits, the normal end and the
                    ' outer Catch.
                    .Redraw = False

                    Dim i As Integer
                    ' Columns hidden by an earlier layout are shown again, so none of them stay
                    ' hidden once the rebuild is finished.
                    For i = 0 To .Cols.Count - 1


                        .Cols(i).Visible = True

                    Next
                    ' Autosizes columns 0 through RowColumnCount using only rows 0 to Rows.Fixed,
                    ' that is, the header rows plus the first data row, so the sum columns keep
                    ' their widths.
                    .AutoSizeCols(0, 0, GridQueryControl.Rows.Fixed, RowColumnCount, 0, AutoSizeFlags.None)

                    ' The scan below runs from row 0 through RowToStart inclusive. If there are no
                    ' data rows (Fixed equals Count), the value is lowered by one so the scan
                    ' stays inside the grid. For example, Fixed = 3 and Count = 3 gives RowToStart
                    ' = 2.
                    Dim RowToStart As Integer = .Rows.Fixed
                    If .Rows.Fixed = .Rows.Count Then
                        RowToStart -= 1
                    End If

                    ' With measures on columns, header captions may have been replaced by merged
                    ' range text from an earlier run. Each header cell whose user data is a report
                    ' member gets its MemberCaption back, and only cells whose text differs are
                    ' written.
                    If QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnCol Then

                        For row As Integer = 0 To RowToStart
                            For col As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount

                                Dim qMember As Object = .GetUserData(row, col)
                                If TypeOf qMember Is QueryStaticReportMember Then
                                    Dim MemberCaption As String = CType(qMember, QueryStaticReportMember).MemberCaption

                                    If .Item(row, col).ToString = MemberCaption Then

                                    Else
                                        .Item(row, col) = MemberCaption
                                    End If

                                End If

                            Next col

                        Next row

                    End If

                    ' FixedOnly is an interim mode. It is either replaced by Free on the early
                    ' exit or changed further below.
                    .AllowMerging = AllowMergingEnum.FixedOnly

                    ' With no configurations there is nothing to draw. Free merging is restored,
                    ' QueryStaticResult sizes rows and columns, and the method ends.
                    If MeasureCount < 1 Then
                        .AllowMerging = AllowMergingEnum.Free

                        If Not QueryStaticResult Is Nothing Then
                            QueryStaticResult.AutoSizeRandC(GridQueryControl)
                        End If

                        .Redraw = True

                        Exit Sub

                    End If


                    ' Uses the query result's own row and column counts. For example, 300 × 70 =
                    ' 21000 cells asks the user, while 200 × 100 = 20000 does not, because the
                    ' test is strictly greater. Answering No leaves the grid unmerged and
                    ' autosized, with no graphs.
                    If (QueryStaticResult.RowCount * QueryStaticResult.ColumnCount) > 20000 Then
                        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0028_20000_CELLS & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z0028_20000_CELLS_1 & "?", "CubePlayer", _
                                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            .AutoSizeCols()
                            .Redraw = True
                            Exit Sub
                        End If
                    End If

                    OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.WaitForm, My.Resources.CubePlayerLocalization.Z0029_PREPARING_MINIGRAPHS & ".")

                    ' The resize mode ends up as Columns only. It is switched to Both later only
                    ' when a manual row height is applied.
                    .AllowResizing = AllowResizingEnum.Both

                    .AllowResizing = AllowResizingEnum.Columns
                    .SelectionMode = SelectionModeEnum.CellRange
                    .FocusRect = FocusRectEnum.None

                    ' In Custom mode, only the ranges explicitly placed in MergedRanges are
                    ' merged. Every merge from here on must be added by hand.
                    .AllowMerging = AllowMergingEnum.Custom

                    .MergedRanges.Clear()
                    cRange = .GetCellRange(.Rows.Fixed, QueryStaticResult.FixedColumnCount, RowCount, RowColumnCount)

                    ' For measures on rows, this looks for the fixed column whose first data row
                    ' carries a member with a unique name starting with "[measures]."
                    ' (case-insensitive). The first such column is stored in MeasuresFixedRow for
                    ' the MergeRows pass.
                    If QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnRow Then
                        For colIndex As Integer = 0 To FixedColumnCount
                            Dim qMember As Object = .GetUserData(.Rows.Fixed, colIndex)
                            If TypeOf qMember Is QueryStaticReportMember Then
                                If CType(qMember, QueryStaticReportMember).MemberUniqueName.ToLower.StartsWith("[measures].") Then
                                    MeasuresFixedRow = colIndex
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    Dim MergedRowsForMiniGraphFinale As New List(Of CellRange)
                    ' Each entry pairs a level caption with a header row index, listed top to
                    ' bottom. Only header rows other than MeasuresRow are included, and only those
                    ' whose first data column holds a report member.
                    Dim RowHeirarhiesMergedRows As New List(Of KeyValuePair(Of String, Integer))

                    ' This is the header row that receives the "left - right" caption of each
                    ' merged graph range; it stays -1 until set.
                    ' LastRowHeirarchy_LevelCaption_RowIndex is the header row above it whose
                    ' members define the parent groups, and -1 means there is none.
                    Dim FirstRowHeirarchyMember_RowIndex As Integer = -1
                    Dim LastRowHeirarchy_LevelCaption_RowIndex As Integer = -1
                    ' Left column of the range currently being built in the column walks below.
                    Dim StartColOffset As Integer = -1

                    ' Set inside the column walks. True means the block that just ended belongs to
                    ' a measure whose configuration asks for merged columns.
                    Dim firstOffsetCol As Boolean = False

                    For RowIndex As Integer = 0 To .Rows.Fixed - 1

                        ' The code treats a negative MeasuresRow as "no measures header row", so
                        ' then no header row is excluded.
                        If Not (RowIndex = MeasuresRow) Then

                            Dim CurentMesaureInFilterName As Object = .GetUserData(RowIndex, QueryStaticResult.FixedColumnCount)
                            If TypeOf CurentMesaureInFilterName Is QueryStaticReportMember Then
                                RowHeirarhiesMergedRows.Add(New KeyValuePair(Of String, Integer)(CType(CurentMesaureInFilterName, QueryStaticReportMember).LevelCaption, RowIndex))
                            End If
                        End If
                    Next RowIndex

                    If RowHeirarhiesMergedRows.Count > 0 Then
                        ' The bottom-most hierarchy header row becomes the caption row.
                        FirstRowHeirarchyMember_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value


                        ' Count minus one is used as a list position when a measures row exists;
                        ' without one, the value becomes -1. For example, hierarchy rows 0 and 1
                        ' with MeasuresRow 2 give position 1, which is row 1. Hierarchy row 0
                        ' alone with MeasuresRow 1 gives position 0, which is row 0.
                        LastRowHeirarchy_LevelCaption_RowIndex = RowHeirarhiesMergedRows.Count
                        If MeasuresRow > -1 Then
                            LastRowHeirarchy_LevelCaption_RowIndex -= 1
                        ElseIf MeasuresRow = -1 Then
                            LastRowHeirarchy_LevelCaption_RowIndex = -1
                        End If

                        If LastRowHeirarchy_LevelCaption_RowIndex = -1 Then

                        Else
                            LastRowHeirarchy_LevelCaption_RowIndex = RowHeirarhiesMergedRows(LastRowHeirarchy_LevelCaption_RowIndex).Value
                        End If

                    End If

                    ' Under FixedOnly, GetMergedRange returns the grid's automatic header merges.
                    ' These are captured as explicit ranges so they survive the switch to Custom
                    ' mode. The caption row is left out, so its cells stay separate and can be
                    ' merged per measure later. The switch back to Custom must come after the
                    ' capture, or GetMergedRange would return only explicit ranges.
                    .AllowMerging = AllowMergingEnum.FixedOnly

                    For rowIndexMerge As Integer = 0 To .Rows.Fixed - 1
                        If Not (rowIndexMerge = FirstRowHeirarchyMember_RowIndex) Then
                            For colIndex As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                                cRange = .GetMergedRange(rowIndexMerge, colIndex)
                                MergedRowsForMiniGraphFinale.Add(cRange)
                            Next
                        End If
                    Next

                    .AllowMerging = AllowMergingEnum.Custom

                    For Each cRange In MergedRowsForMiniGraphFinale
                        .MergedRanges.Add(cRange, True)
                    Next


                    ' This picks the header row from which member names or level captions are read
                    ' later. With one hierarchy row, it is GridRowNumberCorrection when no measure
                    ' is specified and otherwise the parent row. With several hierarchy rows, it
                    ' is Count - 2 without a measure and the parent row minus one with a measure.
                    Dim RowIndexForFuture As Integer = 0

                    If RowHeirarhiesMergedRows.Count = 1 Then
                        If Not QueryStaticResult.MeasureSpecified Then
                            RowIndexForFuture = 0 + GridRowNumberCorrection
                        Else
                            RowIndexForFuture = LastRowHeirarchy_LevelCaption_RowIndex

                        End If

                    ElseIf RowHeirarhiesMergedRows.Count > 1 Then
                        If Not QueryStaticResult.MeasureSpecified Then
                            RowIndexForFuture = RowHeirarhiesMergedRows.Count - 2
                        Else
                            RowIndexForFuture = LastRowHeirarchy_LevelCaption_RowIndex - 1
                        End If

                    End If


                    ' With one hierarchy row and the measures row below it, that row takes the
                    ' captions and there is no parent row. With several hierarchy rows, all three
                    ' branches give the same result, and MeasuresRow can never equal a listed row
                    ' because that row was excluded above. For example, rows 0, 1 and 3 with
                    ' MeasuresRow 2 give caption row 3 and parent row 1.
                    If RowHeirarhiesMergedRows.Count = 1 Then

                        If MeasuresRow > RowHeirarhiesMergedRows(0).Value Then

                            FirstRowHeirarchyMember_RowIndex = RowHeirarhiesMergedRows(0).Value
                            LastRowHeirarchy_LevelCaption_RowIndex = -1

                        End If


                    ElseIf RowHeirarhiesMergedRows.Count > 1 Then
                        If MeasuresRow > RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value Then

                            FirstRowHeirarchyMember_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value
                            LastRowHeirarchy_LevelCaption_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 2).Value

                        ElseIf MeasuresRow > RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 2).Value Then

                            FirstRowHeirarchyMember_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value
                            LastRowHeirarchy_LevelCaption_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 2).Value

                        ElseIf MeasuresRow < RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 2).Value Then

                            FirstRowHeirarchyMember_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value
                            LastRowHeirarchy_LevelCaption_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 2).Value
                        End If
                    End If

                    Dim rangeCaption As String = ""
                    Dim rangeCaptionRigt As String = ""
                    ' MeasureColumn is True, so every merged caption range below gets the text
                    ' "left member caption - right member caption".
                    Dim MeasureColumn As Boolean = True

                    ' Measures on rows are handled after this If, in the branch for several
                    ' hierarchy rows.
                    If QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnRow Then

                    Else
                        ' Case with one hierarchy row, no parent row, at least one measure and an
                        ' empty MeasureMap. The whole data width becomes one range in the caption
                        ' row and in every data row, but only if the measure found at the first
                        ' data column has MergeColumns set. This case has no jump at its end, but
                        ' every later case needs MeasureMap.Count > 0, so none of them also runs.
                        If LastRowHeirarchy_LevelCaption_RowIndex = -1 AndAlso RowHeirarhiesMergedRows.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count >= 1 AndAlso MeasureMap.Count = 0 Then
                            'Merge all measures from first to last column
                            RowIndexForFuture = 0

                            StartColOffset = QueryStaticResult.FixedColumnCount

                            ' The measure under the caption row's first data column decides
                            ' whether the single full-width block merges at all.
                            currentMeasureNem = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, FirstRowHeirarchyMember_RowIndex, StartColOffset).MeasureName

                            If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) Then

                                If Not MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                    GoTo EndMeasureMerge
                                End If

                            Else
                                GoTo EndMeasureMerge
                            End If

                            ' The name is cut from the last "].[" to the end, with the closing
                            ' bracket dropped, after "].&[" is normalised to "].[". For example,
                            ' "[Geo].[City].&[Oslo]" becomes "[Geo].[City].[Oslo]" and then
                            ' "Oslo". A caption without "].[" gives LastIndexOf = -1 and is cut
                            ' from index 2. The same steps recur in every branch below.
                            currentMemberName = CType(.GetUserData(RowIndexForFuture, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).LevelCaption
                            currentMemberName = Replace(currentMemberName, "].&[", "].[")
                            currentMemberName = currentMemberName.Substring(currentMemberName.LastIndexOf("].[") + 3)
                            currentMemberName = currentMemberName.Substring(0, currentMemberName.Length - 1)

                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, RowColumnCount)

                            If MeasureColumn Then
                                ' For example, columns captioned "Jan" through "Dec" produce the
                                ' text "Jan - Dec" on the merged caption range.
                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, RowColumnCount), QueryStaticReportMember).MemberCaption
                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt

                            Else
                                cRange.Data = currentMemberName

                            End If

                            .MergedRanges.Add(cRange, True)

                            ' Each data row gets the same column span merged, so the span has a
                            ' single top-left cell where one renderer is placed later.
                            For RowO As Integer = .Rows.Fixed To RowCount

                                cRange = .GetCellRange(RowO, cRange.LeftCol, RowO, cRange.RightCol)
                                .MergedRanges.Add(cRange, True)
                            Next RowO

                        End If

                        ' Case with one hierarchy row, exactly one measure and a non-empty
                        ' MeasureMap. The full-width merge is the same as in the previous case,
                        ' after which the jump skips the remaining cases and the generic merging.
                        If RowHeirarhiesMergedRows.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count = 1 AndAlso MeasureMap.Count > 0 Then

                            StartColOffset = QueryStaticResult.FixedColumnCount

                            currentMeasureNem = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, FirstRowHeirarchyMember_RowIndex, StartColOffset).MeasureName

                            If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) Then
                                If Not MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                    GoTo EndMeasureMerge
                                End If

                            Else
                                GoTo EndMeasureMerge
                            End If

                            currentMemberName = CType(.GetUserData(RowIndexForFuture, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).LevelCaption
                            currentMemberName = Replace(currentMemberName, "].&[", "].[")
                            currentMemberName = currentMemberName.Substring(currentMemberName.LastIndexOf("].[") + 3)
                            currentMemberName = currentMemberName.Substring(0, currentMemberName.Length - 1)

                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, RowColumnCount)

                            If MeasureColumn Then
                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, RowColumnCount), QueryStaticReportMember).MemberCaption
                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt

                            Else
                                cRange.Data = currentMemberName

                            End If

                            .MergedRanges.Add(cRange, True)

                            For RowO As Integer = .Rows.Fixed To RowCount

                                cRange = .GetCellRange(RowO, cRange.LeftCol, RowO, cRange.RightCol)
                                .MergedRanges.Add(cRange, True)
                            Next RowO

                            GoTo EndMeasureMerge
                        End If

                        ' Case with one hierarchy row and several measures on columns. The walk
                        ' along the measures header row cuts a block wherever the measure's unique
                        ' name changes, and also at the last column.
                        If RowHeirarhiesMergedRows.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count > 1 AndAlso MeasureMap.Count > 0 AndAlso QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnCol Then

                            Dim firstOneOffsetGraph As Boolean = False
                            Dim secondOneOffsetGraph As Boolean = False

                            StartColOffset = QueryStaticResult.FixedColumnCount

                            ' At each block boundary, currentMemberName is reset to the new
                            ' block's measure unique name at the end of the step. That keeps the
                            ' comparison below correct even though it is overwritten with a
                            ' caption while a range is built.
                            currentMemberName = CType(.GetUserData(MeasuresRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                            For col As Integer = FixedColumnCount To RowColumnCount
                                Dim nextMeasureName As String = CType(.GetUserData(MeasuresRow, col), QueryStaticReportMember).MemberUniqueName

                                ' firstOneOffsetGraph marks a column that starts a new measure.
                                ' secondOneOffsetGraph marks the last data column. Either one ends
                                ' the current block.
                                If Not currentMemberName = nextMeasureName Then
                                    firstOneOffsetGraph = True
                                Else
                                    firstOneOffsetGraph = False
                                End If

                                If col = RowColumnCount Then
                                    secondOneOffsetGraph = True
                                Else
                                    secondOneOffsetGraph = False
                                End If

                                If (firstOneOffsetGraph Or secondOneOffsetGraph) Then

                                    Dim coll As Integer = col
                                    ' The measure of the block's first column decides whether this
                                    ' block merges.
                                    currentMeasureNem = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, FirstRowHeirarchyMember_RowIndex, StartColOffset).MeasureName

                                    If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) Then
                                        If MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                            firstOffsetCol = True
                                        Else
                                            firstOffsetCol = False
                                        End If

                                    Else
                                        firstOffsetCol = False
                                    End If

                                    If firstOffsetCol Then

                                        If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) Then
                                            If Not MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                                StartColOffset = coll
                                                Continue For
                                            End If

                                        Else
                                            StartColOffset = coll
                                            Continue For
                                        End If

                                        currentMemberName = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, coll), QueryStaticReportMember).LevelCaption
                                        currentMemberName = Replace(currentMemberName, "].&[", "].[")
                                        currentMemberName = currentMemberName.Substring(currentMemberName.LastIndexOf("].[") + 3)
                                        currentMemberName = currentMemberName.Substring(0, currentMemberName.Length - 1)

                                        ' A block ends at col - 1 when a new measure starts at
                                        ' col, or when col is not the last column. It includes col
                                        ' only at the last column when the measure is unchanged.
                                        ' For example, with columns 1..5 holding M1 M1 M1 M2 M2,
                                        ' column 4 closes 1..3 and column 5 closes 4..5. A new
                                        ' measure in the last column alone stays an unmerged
                                        ' single cell.
                                        If Not secondOneOffsetGraph Or (secondOneOffsetGraph AndAlso firstOneOffsetGraph) Then
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, col - 1)

                                            If MeasureColumn Then
                                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col - 1), QueryStaticReportMember).MemberCaption
                                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                            Else
                                                cRange.Data = currentMemberName
                                            End If
                                        Else
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, col)

                                            If MeasureColumn Then
                                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col), QueryStaticReportMember).MemberCaption
                                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                            Else
                                                cRange.Data = currentMemberName
                                            End If
                                        End If

                                        .MergedRanges.Add(cRange, True)

                                        ' Data rows are merged only for spans wider than one
                                        ' column, since a single cell needs no merge.
                                        If Not cRange.IsSingleCell Then
                                            For RowO As Integer = .Rows.Fixed To RowCount

                                                cRange = .GetCellRange(RowO, cRange.LeftCol, RowO, cRange.RightCol)
                                                .MergedRanges.Add(cRange, True)
                                            Next RowO
                                        End If

                                    End If

                                    ' Moves the block start to the column that ended the block,
                                    ' and the new block's measure name becomes the value to
                                    ' compare against.
                                    StartColOffset = coll
                                    currentMemberName = nextMeasureName
                                    firstOneOffsetGraph = False
                                End If

                            Next col

                            GoTo EndMeasureMerge
                        End If

                        ' Case with several hierarchy rows and measures on columns. Blocks are cut
                        ' when the measure changes, or when the member in the parent header row
                        ' changes under the same measure, and also at the last column.
                        If RowHeirarhiesMergedRows.Count > 1 AndAlso MeasureMap.Count > 0 AndAlso QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnCol Then

                            StartColOffset = QueryStaticResult.FixedColumnCount

                            Dim PreviousMeasureName As String = ""
                            Dim currentMeasureName As String = ""
                            Dim firstOneOffsetGraph As Boolean = False
                            Dim secondOneOffsetGraph As Boolean = False

                            ' The parent row's member unique names define the groups. A change
                            ' there starts a new block even when the measure stays the same.
                            RowIndexForFuture = LastRowHeirarchy_LevelCaption_RowIndex
                            currentMemberName = CType(.GetUserData(RowIndexForFuture, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                            ' Without a measures header row, every column uses the same fixed
                            ' measure name, either DefaultQueryMeasure or the first query measure.
                            ' Only member changes can then cut blocks.
                            If MeasuresRow < 0 Then
                                If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                    PreviousMeasureName = QueryStaticResult.DefaultQueryMeasure.MeasureName
                                Else
                                    PreviousMeasureName = QueryStaticResult.QueryMeasures(0).MeasureName
                                End If

                            Else
                                PreviousMeasureName = CType(.GetUserData(MeasuresRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                            End If

                            For col As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                                Dim nextMeasureName As String = CType(.GetUserData(RowIndexForFuture, col), QueryStaticReportMember).MemberUniqueName

                                If MeasuresRow < 0 Then
                                    If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                        currentMeasureName = QueryStaticResult.DefaultQueryMeasure.MeasureName
                                    Else
                                        currentMeasureName = QueryStaticResult.QueryMeasures(0).MeasureName
                                    End If
                                Else
                                    currentMeasureName = CType(.GetUserData(MeasuresRow, col), QueryStaticReportMember).MemberUniqueName
                                End If


                                If Not PreviousMeasureName = currentMeasureName Then
                                    firstOneOffsetGraph = True
                                Else
                                    firstOneOffsetGraph = False
                                    If Not nextMeasureName = currentMemberName Then
                                        firstOneOffsetGraph = True
                                    End If

                                End If

                                If col = RowColumnCount Then
                                    secondOneOffsetGraph = True
                                Else
                                    secondOneOffsetGraph = False

                                End If

                                If (firstOneOffsetGraph Or secondOneOffsetGraph) Then

                                    ' The block's measure is looked up by name in QueryMeasures.
                                    ' Merging needs its Display to exist, to have a graph type
                                    ' other than none, and to have MergeColumns set. The
                                    ' configuration lookup below must agree as well.
                                    Dim qm As QueryMeasure = Me.QueryStaticResult.QueryMeasures(PreviousMeasureName)

                                    If Not qm Is Nothing AndAlso Not qm.Display Is Nothing Then

                                        If qm.Display.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.none AndAlso qm.Display.MergeColumns Then
                                            firstOffsetCol = True

                                        Else
                                            firstOffsetCol = False

                                        End If
                                    Else
                                        firstOffsetCol = False
                                    End If

                                    If firstOffsetCol Then

                                        currentMeasureNem = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, FirstRowHeirarchyMember_RowIndex, StartColOffset).MeasureName

                                        If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) Then
                                            If Not MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                                ' The bookkeeping at the end of the block is done
                                                ' here before Continue For, so the next block starts
                                                ' at this column.
                                                StartColOffset = col
                                                currentMemberName = nextMeasureName
                                                PreviousMeasureName = currentMeasureName
                                                Continue For
                                            End If
                                        Else
                                            StartColOffset = col
                                            currentMemberName = nextMeasureName
                                            PreviousMeasureName = currentMeasureName
                                            Continue For
                                        End If

                                        currentMemberName = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col), QueryStaticReportMember).LevelCaption
                                        currentMemberName = Replace(currentMemberName, "].&[", "].[")
                                        currentMemberName = currentMemberName.Substring(currentMemberName.LastIndexOf("].[") + 3)
                                        currentMemberName = currentMemberName.Substring(0, currentMemberName.Length - 1)

                                        If Not secondOneOffsetGraph Or (secondOneOffsetGraph AndAlso firstOneOffsetGraph) Then
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, col - 1)

                                            If MeasureColumn Then
                                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col - 1), QueryStaticReportMember).MemberCaption
                                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                            Else
                                                cRange.Data = currentMemberName
                                            End If
                                        Else
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, col)

                                            If MeasureColumn Then
                                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col), QueryStaticReportMember).MemberCaption
                                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                            Else
                                                cRange.Data = currentMemberName
                                            End If
                                        End If

                                        .MergedRanges.Add(cRange, True)

                                        ' Unlike the one-hierarchy case, data rows are merged here
                                        ' even when the range is a single column.
                                        For RowO As Integer = .Rows.Fixed To RowCount

                                            cRange = .GetCellRange(RowO, cRange.LeftCol, RowO, cRange.RightCol)
                                            .MergedRanges.Add(cRange, True)
                                        Next RowO

                                    End If

                                    ' This bookkeeping starts the next block at the boundary
                                    ' column and carries the current member and measure forward
                                    ' for the next comparison.
                                    StartColOffset = col
                                    currentMemberName = nextMeasureName
                                    PreviousMeasureName = currentMeasureName
                                End If

                            Next col

                            GoTo EndMeasureMerge
                        End If
                    End If

                    ' Reached when no case above jumped to EndMeasureMerge, such as measures on
                    ' rows or the empty-MeasureMap case. With one hierarchy row, each data row
                    ' whose measure (taken from column 0) has MergeColumns set is merged across
                    ' the full data width.
                    If RowHeirarhiesMergedRows.Count = 1 Then

                        For rowIndex As Integer = .Rows.Fixed To RowCount
                            currentMeasureNem = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, rowIndex, 0).MeasureName

                            If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) AndAlso MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                cRange = .GetCellRange(rowIndex, QueryStaticResult.FixedColumnCount, rowIndex, RowColumnCount)
                                .MergedRanges.Add(cRange, True)
                            End If
                        Next

                        ' Only the first query measure that has a configuration decides this step,
                        ' because of the Exit For. If it has MergeColumns off, the full-width
                        ' caption range is unmerged, each caption cell gets its own member caption
                        ' back, and the method jumps to EndMeasureMerge. Otherwise the caption row
                        ' is merged across the full width with the "left - right" text.
                        If LastRowHeirarchy_LevelCaption_RowIndex = -1 AndAlso RowHeirarhiesMergedRows.Count = 1 AndAlso QueryStaticResult.QueryMeasures.Count >= 1 Then
                            ' Errors in this step are swallowed, so the work after EndMeasureMerge
                            ' still runs.
                            Try
                                RowIndexForFuture = 0
                                StartColOffset = QueryStaticResult.FixedColumnCount

                                For Each measColDispaly As QueryMeasure In QueryStaticResult.QueryMeasures
                                    If MeasureNameEnum_MeasureDisplayType.ContainsKey(measColDispaly.MeasureName) Then
                                        If Not MeasureNameEnum_MeasureDisplayType(measColDispaly.MeasureName).MergeColumns Then
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, RowColumnCount)
                                            ' Removal works only when an equal range is present.
                                            ' Contains is checked first, so a missing range is
                                            ' simply skipped.
                                            If .MergedRanges.Contains(cRange) Then .MergedRanges.Remove(cRange)

                                            For colIndex As Integer = StartColOffset To RowColumnCount
                                                .SetData(FirstRowHeirarchyMember_RowIndex, colIndex, CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, colIndex), QueryStaticReportMember).MemberCaption)
                                            Next

                                            GoTo EndMeasureMerge
                                        End If

                                        Exit For
                                    End If
                                Next

                                currentMemberName = CType(.GetUserData(RowIndexForFuture, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).LevelCaption
                                currentMemberName = Replace(currentMemberName, "].&[", "].[")
                                currentMemberName = currentMemberName.Substring(currentMemberName.LastIndexOf("].[") + 3)
                                currentMemberName = currentMemberName.Substring(0, currentMemberName.Length - 1)

                                cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, RowColumnCount)

                                If MeasureColumn Then
                                    rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                    rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, RowColumnCount), QueryStaticReportMember).MemberCaption
                                    cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                Else
                                    cRange.Data = currentMemberName
                                End If

                                .MergedRanges.Add(cRange, True)
                            Catch ex As Exception
                            End Try
                        End If

                    Else
                        ' Case with measures on rows and several hierarchy rows. Any configured
                        ' measure with MergeColumns off cancels column merging: the caption row is
                        ' restored cell by cell and the method jumps to EndMeasureMerge.
                        If RowHeirarhiesMergedRows.Count > 1 AndAlso QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnRow Then

                            StartColOffset = QueryStaticResult.FixedColumnCount

                            Dim PreviousRowMember As String = ""
                            Dim PreviousMeasureMemberName As String = ""
                            Dim oneColOffsetGraph As Boolean = False
                            Dim twoColOffsetGraph As Boolean = False

                            RowIndexForFuture = LastRowHeirarchy_LevelCaption_RowIndex

                            For Each measColDispaly As QueryMeasure In QueryStaticResult.QueryMeasures
                                If MeasureNameEnum_MeasureDisplayType.ContainsKey(measColDispaly.MeasureName) Then
                                    If Not MeasureNameEnum_MeasureDisplayType(measColDispaly.MeasureName).MergeColumns Then
                                        cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, RowColumnCount)
                                        If .MergedRanges.Contains(cRange) Then .MergedRanges.Remove(cRange)

                                        For colIndex As Integer = StartColOffset To RowColumnCount
                                            .SetData(FirstRowHeirarchyMember_RowIndex, colIndex, CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, colIndex), QueryStaticReportMember).MemberCaption)
                                        Next

                                        GoTo EndMeasureMerge
                                    End If
                                End If
                            Next

                            currentMemberName = CType(.GetUserData(RowIndexForFuture, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                            PreviousRowMember = CType(.GetUserData(RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                            ' Captions go on the bottom hierarchy row. The same row was picked
                            ' earlier when there are several hierarchy rows.
                            FirstRowHeirarchyMember_RowIndex = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 1).Value

                            ' Each merged header range in the parent row gives the column span for
                            ' a caption-row range. That span is also merged in every data row
                            ' whose measure has MergeColumns set. For example, a parent member
                            ' spanning columns 2..5 gives caption text "first - last" on 2..5.
                            ' colIndex then jumps to 5, so the next step starts at column 6.
                            For colIndex As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                                ' In Custom mode this returns the explicit header range captured
                                ' before the switch, or a single cell if none covers the column.
                                cRange = .GetMergedRange(RowIndexForFuture, colIndex)
                                Dim measureRange As CellRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, cRange.LeftCol, FirstRowHeirarchyMember_RowIndex, cRange.RightCol)
                                .MergedRanges.Add(measureRange, True)
                                rangeCaption = CType(.GetUserData(measureRange.TopRow, measureRange.LeftCol), QueryStaticReportMember).MemberCaption
                                rangeCaptionRigt = CType(.GetUserData(measureRange.TopRow, measureRange.RightCol), QueryStaticReportMember).MemberCaption
                                measureRange.Data = rangeCaption & " - " & rangeCaptionRigt

                                For rowIndex As Integer = .Rows.Fixed To RowCount
                                    currentMeasureNem = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, rowIndex, 0).MeasureName
                                    Try
                                        If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) AndAlso MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                            cRange = .GetCellRange(rowIndex, cRange.LeftCol, rowIndex, cRange.RightCol)
                                            .MergedRanges.Add(cRange, True)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next

                                ' Changing the loop variable skips the rest of the span. The
                                ' data-row ranges keep the parent's LeftCol and RightCol, so
                                ' RightCol still marks the end of the span.
                                colIndex = cRange.RightCol
                            Next

                            StartColOffset = QueryStaticResult.FixedColumnCount
                            PreviousRowMember = ""
                            PreviousMeasureMemberName = ""
                            oneColOffsetGraph = False
                            twoColOffsetGraph = False

                            ' The second pass walks the second-to-last hierarchy row. Caption
                            ' ranges are cut where that row's member changes or where the measure
                            ' changes, and only the caption row is merged in this pass.
                            RowIndexForFuture = RowHeirarhiesMergedRows(RowHeirarhiesMergedRows.Count - 2).Value
                            currentMemberName = CType(.GetUserData(RowIndexForFuture, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName

                            If MeasuresRow < 0 Then
                                If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                    PreviousRowMember = QueryStaticResult.DefaultQueryMeasure.MeasureName
                                Else
                                    PreviousRowMember = QueryStaticResult.QueryMeasures(0).MeasureName
                                End If

                            Else
                                PreviousRowMember = CType(.GetUserData(MeasuresRow, QueryStaticResult.FixedColumnCount), QueryStaticReportMember).MemberUniqueName
                            End If

                            For col As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                                Dim MeasureMemberName As String = CType(.GetUserData(RowIndexForFuture, col), QueryStaticReportMember).MemberUniqueName
                                If MeasuresRow < 0 Then
                                    If Not QueryStaticResult.DefaultQueryMeasure Is Nothing Then
                                        PreviousMeasureMemberName = QueryStaticResult.DefaultQueryMeasure.MeasureName
                                    Else
                                        PreviousMeasureMemberName = QueryStaticResult.QueryMeasures(0).MeasureName
                                    End If

                                Else
                                    PreviousMeasureMemberName = CType(.GetUserData(MeasuresRow, col), QueryStaticReportMember).MemberUniqueName
                                End If

                                If Not PreviousRowMember = PreviousMeasureMemberName Then
                                    oneColOffsetGraph = True
                                Else
                                    oneColOffsetGraph = False

                                    If Not MeasureMemberName = currentMemberName Then
                                        oneColOffsetGraph = True
                                    End If
                                End If

                                If col = RowColumnCount Then
                                    twoColOffsetGraph = True
                                Else
                                    twoColOffsetGraph = False

                                End If

                                If (oneColOffsetGraph Or twoColOffsetGraph) Then

                                    ' The block's measure must have a Display with a graph type
                                    ' other than none and MergeColumns set before a caption range
                                    ' is built.
                                    Dim qm As QueryMeasure = Me.QueryStaticResult.QueryMeasures(PreviousRowMember)

                                    If Not qm Is Nothing AndAlso Not qm.Display Is Nothing Then

                                        If qm.Display.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.none AndAlso qm.Display.MergeColumns Then
                                            firstOffsetCol = True

                                        Else
                                            firstOffsetCol = False

                                        End If
                                    Else
                                        firstOffsetCol = False
                                    End If

                                    If firstOffsetCol Then

                                        currentMeasureNem = PreviousRowMember

                                        If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMeasureNem) Then
                                            If Not MeasureNameEnum_MeasureDisplayType(currentMeasureNem).MergeColumns Then
                                                ' Continue For here skips the bookkeeping at the end
                                                ' of the step. StartColOffset, currentMemberName and
                                                ' PreviousRowMember keep their old values, so the
                                                ' open block carries on into the next columns.
                                                Continue For
                                            End If
                                        Else
                                            Continue For
                                        End If

                                        currentMemberName = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col), QueryStaticReportMember).LevelCaption
                                        currentMemberName = Replace(currentMemberName, "].&[", "].[")
                                        currentMemberName = currentMemberName.Substring(currentMemberName.LastIndexOf("].[") + 3)
                                        currentMemberName = currentMemberName.Substring(0, currentMemberName.Length - 1)

                                        ' The end column follows the same rule as in the
                                        ' column-wise walks: col - 1 when the block ended because
                                        ' of a change, and col at the last column when nothing
                                        ' changed.
                                        If Not twoColOffsetGraph Or (twoColOffsetGraph AndAlso oneColOffsetGraph) Then
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, col - 1)

                                            If MeasureColumn Then
                                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col - 1), QueryStaticReportMember).MemberCaption
                                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                            Else
                                                cRange.Data = currentMemberName
                                            End If
                                        Else
                                            cRange = .GetCellRange(FirstRowHeirarchyMember_RowIndex, StartColOffset, FirstRowHeirarchyMember_RowIndex, col)

                                            If MeasureColumn Then
                                                rangeCaption = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, StartColOffset), QueryStaticReportMember).MemberCaption
                                                rangeCaptionRigt = CType(.GetUserData(FirstRowHeirarchyMember_RowIndex, col), QueryStaticReportMember).MemberCaption
                                                cRange.Data = rangeCaption & " - " & rangeCaptionRigt
                                            Else
                                                cRange.Data = currentMemberName
                                            End If
                                        End If

                                        .MergedRanges.Add(cRange, True)

                                    End If

                                    StartColOffset = col
                                    currentMemberName = MeasureMemberName
                                    PreviousRowMember = PreviousMeasureMemberName
                                End If

                            Next col
                        Else

                        End If
                    End If

' All merge branches meet here, whether they jump in or fall through.
EndMeasureMerge:
                    ' First fixed column after the row-number column, which is left out of the
                    ' corner and row-header merges.
                    Dim iincAdd As Integer = GridColumnNumberCorrection

                    ' Merges the top-left corner over the fixed columns: rows 0 to Rows.Fixed - 2
                    ' when there are several header rows, otherwise rows 0 to
                    ' GridRowNumberCorrection. For example, Fixed = 3, FixedColumnCount = 3 and
                    ' iincAdd = 1 give the range (0,1)-(1,2).
                    If FixedColumnCount > 0 And (.Rows.Fixed > 0) Then
                        If .Rows.Fixed > 1 Then
                            cRange = .GetCellRange(0, iincAdd, .Rows.Fixed - 2, FixedColumnCount - 1)
                        Else
                            cRange = .GetCellRange(0, iincAdd, 0 + GridRowNumberCorrection, FixedColumnCount - 1)
                        End If
                        .MergedRanges.Add(cRange, True)
                    End If

                    'Ovde se mergeuje tutar value na fiksnoj koloni
                    For colCorrection As Integer = iincAdd To FixedColumnCount - 1

                        ' Starts one row below the first data row, because each row is compared
                        ' with the row above it. Only cells not already merged are extended, and
                        ' each added range grows from the top of the range above. For example, row
                        ' texts "East", "East", "East" end as one range over all three rows.
                        For fixedOffsetRow As Integer = .Rows.Fixed + 1 To RowCount

                            cRange = .GetMergedRange(fixedOffsetRow, colCorrection)


                            If cRange.IsSingleCell And cRange.IsValid Then


                                If .GetDataDisplay(fixedOffsetRow, colCorrection) = .GetDataDisplay(fixedOffsetRow - 1, colCorrection) Then
                                    cRange = .GetMergedRange(fixedOffsetRow - 1, colCorrection)
                                    cRange = .GetCellRange(cRange.TopRow, cRange.LeftCol, fixedOffsetRow, cRange.RightCol)
                                    .MergedRanges.Add(cRange, True)
                                End If

                            End If

                        Next fixedOffsetRow
                    Next colCorrection

                    ' For measures on rows, each data row whose measure has MergeRows set gets
                    ' every data column merged vertically over the rows spanned by the measure
                    ' caption. That caption is found in MeasuresFixedRow, or in column 0 for the
                    ' other axis positions.
                    If bOnlyOneMemberSelected Then
                        For rowIndex As Integer = .Rows.Fixed To RowCount

                            Dim rowMeasure As QueryMeasure = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, rowIndex, QueryStaticResult.FixedColumnCount)

                            If Not rowMeasure Is Nothing Then
                                currentMemberName = rowMeasure.MeasureName


                                If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMemberName) Then
                                    If MeasureNameEnum_MeasureDisplayType(currentMemberName).MergeRows Then
                                        For ColumnIndex As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                                            cRange = .GetMergedRange(rowIndex, ColumnIndex)
                                            Dim rangeMCaption As CellRange
                                            If QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnRow Then
                                                rangeMCaption = .GetMergedRange(rowIndex, MeasuresFixedRow)
                                            Else
                                                rangeMCaption = .GetMergedRange(rowIndex, 0)
                                            End If
                                            ' The vertical extent comes from the caption range,
                                            ' and the horizontal extent from whatever merge
                                            ' already covers this data cell.
                                            cRange = .GetCellRange(rangeMCaption.TopRow, cRange.LeftCol, rangeMCaption.BottomRow, cRange.RightCol)

                                            .MergedRanges.Add(cRange, True)
                                            ' Moving rowIndex to the bottom of the block keeps
                                            ' later columns on the same block and makes the outer
                                            ' loop continue after it. For example, a caption
                                            ' spanning rows 5..7 merges 5..7 in each column, and
                                            ' the next row checked is 8.
                                            rowIndex = cRange.BottomRow
                                        Next
                                    End If

                                End If

                            End If
                        Next
                    Else
                        ' For measures on columns, each column mapped to a measure with MergeRows
                        ' set is merged vertically to follow the row-header ranges in column
                        ' GridColumnNumberCorrection. The horizontal extent is taken from the
                        ' existing merge in the first data row.
                        For ColumnIndex As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                            If MeasureNameReportRow.ContainsKey(.Cols(ColumnIndex).Name) Then
                                currentMemberName = MeasureNameReportRow(.Cols(ColumnIndex).Name)
                                If MeasureNameEnum_MeasureDisplayType.ContainsKey(currentMemberName) Then
                                    If MeasureNameEnum_MeasureDisplayType(currentMemberName).MergeRows Then
                                        cRange = .GetMergedRange(.Rows.Fixed, ColumnIndex)
                                        For RowIndex As Integer = .Rows.Fixed To RowCount
                                            Dim rangeCaption1 As CellRange = .GetMergedRange(RowIndex, GridColumnNumberCorrection)
                                            cRange = .GetCellRange(rangeCaption1.TopRow, cRange.LeftCol, rangeCaption1.BottomRow, cRange.RightCol)
                                            .MergedRanges.Add(cRange, True)
                                            ' Moving RowIndex to the bottom of the row-header
                                            ' range steps over that block, so the next range
                                            ' starts below it.
                                            RowIndex = cRange.BottomRow
                                        Next
                                    End If
                                End If
                            End If
                        Next


                    End If

Startlinija:
                    ' Collects only the renderers created in this call, so that MiniGraph_DataLoad
                    ' fills them in one pass.
                    Dim renderersToFIll As IList(Of GarroTix.MiniGraph.IGraphRenderer) = New List(Of GarroTix.MiniGraph.IGraphRenderer)
                    Dim renderer As GarroTix.MiniGraph.IGraphRenderer = Nothing
                    Dim renders As GarroTix.MiniGraph.IMiniGraphConfiguration = Nothing

                    ' The refresh-only path creates no renderers and loads no data. Each existing
                    ' renderer whose configuration names the same measure loses its buffered
                    ' image, so it is drawn again, and gets the new flags and values.
                    If bSamoRendaj Then
                        For Each NovoStaroOvo As GarroTix.MiniGraph.IMiniGraphConfiguration In measureDisplayTypes

                            MeasureName = NovoStaroOvo.GetValue(Of String)("measure")

                            For Each initializedRender As GarroTix.MiniGraph.IGraphRenderer In varMiniGraph.Renderers
                                If Not initializedRender.Configuration.GetValue(Of String)("measure") = MeasureName Then
                                    Continue For
                                Else
                                    initializedRender.BufferedImage = Nothing
                                    initializedRender.Configuration.Inverted = NovoStaroOvo.Inverted
                                    initializedRender.Configuration.Grayscale = NovoStaroOvo.Grayscale
                                    initializedRender.Configuration.Spread = NovoStaroOvo.Spread
                                    initializedRender.Configuration.Stacked = NovoStaroOvo.Stacked

                                    ' CopyValues is called on the incoming configuration with the
                                    ' renderer's ConfigurationValues as its argument.
                                    NovoStaroOvo.CopyValues(initializedRender.Configuration.ConfigurationValues)
                                End If
                            Next
                        Next

                    Else


                        If measureDisplayTypes IsNot Nothing Then

                            For Each mesaureConfiguration As GarroTix.MiniGraph.IMiniGraphConfiguration In measureDisplayTypes
                                MeasureName = mesaureConfiguration.GetValue(Of String)("measure")

                                ' Only measures present in MeasureMap get renderers.
                                If Not MeasureMap.ContainsKey(MeasureName) Then
                                    Continue For
                                End If

                                OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.WaitForm, My.Resources.CubePlayerLocalization.Z0029_CREATING_RENDERERS)

                                If QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnCol Then
                                    Dim arrsPosToKeepMember As List(Of String) = MeasureMap(MeasureName)

                                    ' An empty column list for an unspecified measure is replaced,
                                    ' in this local list only, by the names of all data columns.
                                    ' The entry in MeasureMap stays unchanged.
                                    If arrsPosToKeepMember.Count = 0 AndAlso Not QueryStaticResult.MeasureSpecified Then

                                        arrsPosToKeepMember = New List(Of String)


                                        For arrsNames As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                                            arrsPosToKeepMember.Add(.Cols(arrsNames).Name)
                                        Next

                                    End If

                                    For Each strPosToKeepMember As String In arrsPosToKeepMember

                                        For rowIndex As Integer = .Rows.Fixed To RowCount
                                            ' Only the top-left cell of a merged range gets a
                                            ' renderer, so a span merged across columns or rows
                                            ' shows one graph.
                                            cRange = .GetMergedRange(rowIndex, .Cols(strPosToKeepMember).Index)

                                            If cRange.TopRow = rowIndex AndAlso cRange.LeftCol = .Cols(strPosToKeepMember).Index Then

                                                ' A renderer is also made for a graph type of none
                                                ' when either merge flag is set, so merged spans
                                                ' still get drawn content.
                                                If mesaureConfiguration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.none OrElse mesaureConfiguration.MergeColumns OrElse mesaureConfiguration.MergeRows Then

                                                    ' Each renderer gets its own clone, so adding its
                                                    ' coordinate (data row, column name) does not change
                                                    ' the shared configuration or the other renderers.
                                                    renders = GarroTix.Orion.Poly.Clone(mesaureConfiguration)
                                                    renders.Coordinates.Add(New GarroTix.MiniGraph.RowCol(rowIndex, strPosToKeepMember))

                                                    renderer = varMiniGraph.CreateRenderer(renders)

                                                    Me.MiniGraph(rowIndex, cRange.LeftCol) = renderer
                                                    renderersToFIll.Add(renderer)

                                                Else

                                                    ' Cells without a renderer that hold an ADOMD Cell
                                                    ' show its FormattedValue as clip text. Errors here
                                                    ' are swallowed so one bad cell does not stop the
                                                    ' loop.
                                                    Try
                                                        If cRange.IsSingleCell Then
                                                            If TypeOf .GetUserData(cRange.TopRow, cRange.LeftCol) Is Microsoft.AnalysisServices.AdomdClient.Cell Then

                                                                If (.GetUserData(cRange.TopRow, cRange.LeftCol) Is Nothing) Then
                                                                    cRange.Clip = String.Empty
                                                                Else
                                                                    cRange.Clip = DirectCast(.GetUserData(cRange.TopRow, cRange.LeftCol), Microsoft.AnalysisServices.AdomdClient.Cell).FormattedValue
                                                                End If
                                                            End If
                                                        End If

                                                    Catch ex As Exception

                                                    End Try

                                                End If
                                            End If
                                        Next

                                    Next strPosToKeepMember

                                Else

                                    ' With the measure in the filter or on rows, a data row
                                    ' belongs to this measure when its row UserData text equals
                                    ' the measure name. Every data column, sum columns included,
                                    ' gets a renderer at the top-left cell of its merged range.
                                    If QueryStaticResult.MeasureInFilter Or QueryStaticResult.MeasureAxisPosition = CubePlayerStaticReportBaseSource.MEasureAxisEnum.OneMeasureOnRow Then
                                        For Each colGraph As Column In GridQueryControl.Cols
                                            If colGraph.Index < QueryStaticResult.FixedColumnCount Then
                                                Continue For
                                            End If
                                            For rowIndex As Integer = .Rows.Fixed To RowCount
                                                If .Rows(rowIndex).UserData.ToString = MeasureName Then
                                                    cRange = .GetMergedRange(rowIndex, colGraph.Index)

                                                    If cRange.TopRow = rowIndex AndAlso cRange.LeftCol = colGraph.Index Then

                                                        If mesaureConfiguration.MiniGraphType <> GarroTix.MiniGraph.MiniGraphType.none OrElse mesaureConfiguration.MergeColumns OrElse mesaureConfiguration.MergeRows Then

                                                            renders = GarroTix.Orion.Poly.Clone(mesaureConfiguration)
                                                            renders.Coordinates.Add(New GarroTix.MiniGraph.RowCol(rowIndex, colGraph.Name))

                                                            renderer = varMiniGraph.CreateRenderer(renders)

                                                            Me.MiniGraph(rowIndex, cRange.LeftCol) = renderer
                                                            renderersToFIll.Add(renderer)

                                                        End If
                                                    End If

                                                End If
                                            Next

                                        Next
                                    End If

                                End If

                            Next

                        End If

                        ' Data is loaded for all new renderers at once. A failure is shown in a
                        ' message box, and sizing still goes ahead.
                        Try
                            MiniGraph_DataLoad(renderersToFIll)
                        Catch ex As Exception
                            MessageBox.Show("SetMiniGraph - renderersToFIll" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                        OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.WaitForm, "!30;100;" & My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)
                        ' Stops the last column from stretching, so it keeps the width computed
                        ' below.
                        .ExtendLastCol = False

                    End If

                    Dim bImaZaracunaj As Boolean = False
                    ' Graphics object used only to measure text widths for column sizing; it is
                    ' disposed once sizing ends.
                    Dim mincgraf As Graphics = Graphics.FromHwnd(Me.Handle)

                    Dim bfoundmanual As Boolean = False
                    Dim MeasureMaxHight As Decimal = 0

                    If .Rows.Count > 1 And .Cols.Count > 1 Then
                        ' Fixed columns are sized from all rows, sum rows included.
                        .AutoSizeCols(0, 0, .Rows.Count - 1, QueryStaticResult.FixedColumnCount - 1, 0, AutoSizeFlags.None)
                        .Styles.Fixed.Trimming = StringTrimming.EllipsisCharacter

                        For colIndex As Integer = QueryStaticResult.FixedColumnCount To RowColumnCount
                            ' Columns covered by a merged range that starts further left (checked
                            ' in the last data row) get width 0. Only the range's first column is
                            ' sized. For example, a range over columns 3..5 leaves columns 4 and 5
                            ' at width 0.
                            cRange = .GetMergedRange(RowCount, colIndex)

                            If Not cRange.LeftCol = colIndex Then
                                .Cols(colIndex).Width = 0
                                Continue For

                            End If
                            ' The renderer is taken from the first data row. A column without one
                            ' is simply autosized.
                            renderer = varMiniGraph(.Rows.Fixed, colIndex)

                            If Not renderer Is Nothing Then
                                ' bImaZaracunaj is the inverse of "manual_width". A manual width
                                ' with a graph type other than none is used as it is.
                                bImaZaracunaj = Not renderer.Configuration.GetValue(Of Boolean)("manual_width")

                                If Not bImaZaracunaj AndAlso Not renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.none Then
                                    Dim fatno As Decimal = renderer.Configuration.GetValue(Of Decimal)("width")
                                    .Cols(colIndex).Width = Convert.ToInt32(fatno)
                                Else
                                    Dim displayFormat As String
                                    Dim valueInTrimMaxValue As Double
                                    Dim valueInTrim As String

                                    ' The sample text is the formatted max_value. For graph types
                                    ' other than none it is replaced by whichever of max_value and
                                    ' min_value has the larger magnitude. For example, max 120 and
                                    ' min -300 gives 120 > 300 false, so "-300" is measured.
                                    If renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.none Then
                                        displayFormat = renderer.Configuration.GetValue(Of String)("Query_Measure_Format")
                                        valueInTrimMaxValue = renderer.Configuration.GetValue(Of Double)("max_value")
                                        valueInTrim = valueInTrimMaxValue.ToString(displayFormat)
                                    Else
                                        displayFormat = renderer.Configuration.GetValue(Of String)("number_format")
                                        valueInTrimMaxValue = renderer.Configuration.GetValue(Of Double)("max_value")
                                        valueInTrim = valueInTrimMaxValue.ToString(displayFormat)


                                        If renderer.Configuration.GetValue(Of Double)("max_value") > renderer.Configuration.GetValue(Of Double)("min_value") * -1 Then
                                            valueInTrimMaxValue = renderer.Configuration.GetValue(Of Double)("max_value")
                                            valueInTrim = valueInTrimMaxValue.ToString(displayFormat)

                                        Else
                                            valueInTrimMaxValue = renderer.Configuration.GetValue(Of Double)("min_value")
                                            valueInTrim = valueInTrimMaxValue.ToString(displayFormat)
                                        End If

                                    End If

                                    ' Finds the widest header text in this column, from row
                                    ' GridRowNumberCorrection up to the last fixed row.
                                    Dim maxSizeText As String = String.Empty
                                    For colRColRow As Integer = GridRowNumberCorrection To .Rows.Fixed - 1
                                        Dim sizeOfCell As SizeF = mincgraf.MeasureString(.Item(colRColRow, colIndex).ToString(), Me.Font)
                                        If sizeOfCell.Width > mincgraf.MeasureString(maxSizeText, Me.Font).Width Then
                                            maxSizeText = .Item(colRColRow, colIndex).ToString
                                        End If
                                    Next

                                    Dim sizy As SizeF
                                    ' Header text gets 20 extra pixels when it is wider than the
                                    ' value text; value text is used without padding.
                                    If mincgraf.MeasureString(maxSizeText, Me.Font).Width > mincgraf.MeasureString(valueInTrim, Me.Font).Width Then
                                        sizy = mincgraf.MeasureString(maxSizeText, Me.Font)
                                        sizy.Width += 20
                                    Else
                                        sizy = mincgraf.MeasureString(valueInTrim, Me.Font)
                                    End If

                                    Dim FirstOperand As Integer = 0

                                    ' The legend adds its configured LegendWidth, or 100 when that
                                    ' is not positive. It is counted only for graph types other
                                    ' than none.
                                    If renderer.Configuration.GetValue(Of Boolean)("legend") AndAlso Not renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.none Then
                                        If renderer.Configuration.GetValue(Of Decimal)("LegendWidth") > 0 Then
                                            FirstOperand = Convert.ToInt32(renderer.Configuration.GetValue(Of Decimal)("LegendWidth"))
                                        Else
                                            FirstOperand = 100
                                        End If

                                    End If

                                    ' number_bar gets text + 60 + legend, and none gets 15 + text.
                                    ' Other graph types get 15 + text + 10 per spanned column +
                                    ' legend. For example, text width 50 over a 3-column span with
                                    ' no legend gives 15 + 50 + 30 = 95. Every result is then
                                    ' raised to at least 60 + legend.
                                    If renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.number_bar Then

                                        .Cols(colIndex).Width = Convert.ToInt32(sizy.Width + 60 + FirstOperand)


                                    ElseIf renderer.Configuration.MiniGraphType = GarroTix.MiniGraph.MiniGraphType.none Then


                                        .Cols(colIndex).Width = Convert.ToInt32(15 + sizy.Width)

                                    Else
                                        .Cols(colIndex).Width = Convert.ToInt32(15 + sizy.Width + (cRange.RightCol - cRange.LeftCol + 1) * 10 + FirstOperand)
                                    End If

                                    If (.Cols(colIndex).Width) < 60 + FirstOperand Then
                                        .Cols(colIndex).Width = 60 + FirstOperand

                                    Else
                                        .Cols(colIndex).Width = .Cols(colIndex).Width

                                    End If
                                End If

                            Else
                                .AutoSizeCol(colIndex)

                            End If
                        Next

                        OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.WaitForm, "!90;100;" & My.Resources.CubePlayerLocalization.Z0029_SIZING_COLUMNS)
                    End If

                    mincgraf.Dispose()
                    OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.WaitForm, "!100;100;" & My.Resources.CubePlayerLocalization.Z0029_TABLE)


                    ' Takes the largest positive "hight" among measures with "manual_hight" set.
                    ' Any error resets it to 0, which falls back to autosized rows.
                    Try


                        For Each measColDispaly As QueryMeasure In QueryStaticResult.QueryMeasures
                            If Not measColDispaly.Display Is Nothing Then
                                bfoundmanual = measColDispaly.Display.GetValue(Of Boolean)("manual_hight")
                                If bfoundmanual Then
                                    If measColDispaly.Display.GetValue(Of Decimal)("hight") > 0 Then
                                        If measColDispaly.Display.GetValue(Of Decimal)("hight") > MeasureMaxHight Then
                                            MeasureMaxHight = measColDispaly.Display.GetValue(Of Decimal)("hight")
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        MeasureMaxHight = 0
                    End Try

                    ' A manual height applies to every row from the first data row down, sum rows
                    ' included, and makes row resizing possible.
                    If MeasureMaxHight > 0 Then

                        If Not .AllowResizing = AllowResizingEnum.Both Then
                            .AllowResizing = AllowResizingEnum.Both
                        End If
                        For rowIndex As Integer = .Rows.Fixed To .Rows.Count - 1
                            .Rows(rowIndex).Height = CInt(MeasureMaxHight)
                        Next

                    Else
                        .AutoSizeRows()

                    End If
                    .Redraw = True


                    ' Filtering is switched on or off only while mini-graphs are active, and is on
                    ' only when MiniGraph_CheckIfAllNumberic accepts the query measures.
                    If Me.MiniGraph.Active Then
                        If MiniGraph_CheckIfAllNumberic(QueryStaticResult.QueryMeasures) Then
                            .AllowFiltering = True
                        Else
                            .AllowFiltering = False
                        End If

                    End If

                    ' Runs after all merges and sizing, so the row-number and column-number areas
                    ' get their merging last.
                    SetMergingForROwAndColNumbers()
                    OnPropertyChanged(CubePlayerStaticReportBaseSource.PropertyEnum.WaitForm, Nothing)
                End With
            Catch ex As Exception
                ' Painting is turned back on here, because an exception may have left Redraw False
                ' partway through the rebuild.
                GridQueryControl.Redraw = True
                Ostalo.E(ex)

            End Try
        End Sub
#End Region

    End Class
End Namespace
