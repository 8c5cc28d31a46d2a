' Builds a flat range-analysis table from a pivot-style source grid of query results and renders
' it into a target grid. The first part walks the source grid's data area and turns header members
' and numeric measure cells into RangeRowStatic entries in the form's RangeRowsStatic collection.
' That collection is filled only while it is empty, so later calls render the rows already held.
' The second part lays out the target grid from those rows: one header row, one column per member
' and per measure, then one row per range row, using styles copied from the source grid where it
' has them. SetOnlyCellStyle gives each measure its own named style so data cells keep that
' measure's format.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisViewStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm
#Region "Prepare LISTS, Grids"
    ''' <summary>
    ''' Collection runs only for the two properties-on-columns display modes and only while
    ''' RangeRowsStatic is empty. Any other mode, or an already filled collection, goes straight to
    ''' rendering whatever rows are held.
    ''' </summary>
    Private Sub PrepareRangeAnalysisRows(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Select Case QueryTableResult.DisplayMode
            Case DisplayModeEnum.PropertiesOnColumns, DisplayModeEnum.PropertiesOnColumnsAndProperties
                If Me.RangeRowsStatic.Count > 0 Then
                    Exit Select
                End If
                ' Any exception ends collection silently. Rows added before it stay in
                ' RangeRowsStatic and are still rendered below.
                Try
                    Dim LMeasureIsInColumns As Boolean = False
                    ' The flag becomes True as soon as any column hierarchy reports
                    ' IsMeasureHeirarchy as False. With no column hierarchies it stays False, and
                    ' the per-row branch is used.
                    If ((QueryTableResult.ColumnHeirarchies).Count > 0) Then
                        For Each CH As QueryStaticReportHierarchy In QueryTableResult.ColumnHeirarchies
                            If Not CH.IsMeasureHeirarchy Then
                                LMeasureIsInColumns = True
                            End If
                        Next
                    End If
                    If (LMeasureIsInColumns) Then
                        ' Builds one range row per qualifying data cell. Its members are the row's
                        ' header members from the fixed columns plus the column's header members
                        ' from the fixed rows. Rows run from FixedRowCount up to the last row
                        ' before the sum rows, e.g. 12 rows with FixedRowCount 2 and SumRowCount 1
                        ' give rows 2 to 10.
                        With MySourceGrid
                            'loop all rows from Fixed to Count beside sums
                            For lRow As Integer = Me.QueryTableResult.FixedRowCount To .Rows.Count - Me.QueryTableResult.SumRowCount - 1
                                ' Columns are bounded the same way, e.g. 8 columns with
                                ' FixedColumnCount 2 and SumColumnCount 2 give columns 2 to 5.
                                For lColumn As Integer = Me.QueryTableResult.FixedColumnCount To .Cols.Count - QueryTableResult.SumColumnCount - 1
                                    Dim LSourceCell As QueryStaticReportCell = Nothing
                                    Dim LSourceMeasure As QueryMeasure = Nothing
                                    ' Only user data whose exact runtime type is
                                    ' QueryStaticReportCell counts. Header members and empty cells
                                    ' are skipped.
                                    If .GetUserData(lRow, lColumn) IsNot Nothing AndAlso .GetUserData(lRow, lColumn).GetType() Is GetType(QueryStaticReportCell) Then
                                        LSourceCell = CType(.GetUserData(lRow, lColumn), QueryStaticReportCell)
                                    End If
                                    If LSourceCell IsNot Nothing Then
                                        LSourceMeasure = Me.QueryTableResult.GetFastQueryMeasure(MySourceGrid, lRow, lColumn)
                                    End If
                                    If LSourceMeasure IsNot Nothing Then
                                        ' Measures not present in RangeMeasuresStatic are ignored,
                                        ' and so are non-numeric measures.
                                        If Me.RangeMeasuresStatic.Item(LSourceMeasure.MeasureName) IsNot Nothing Then
                                            'Measure found, pass this ONE
                                            If LSourceMeasure.IsNumeric Then
                                                ' The row is built against RangeMeasuresStatic, so
                                                ' its measure slots can be looked up by measure name
                                                ' when the value is stored.
                                                Dim lRow1Static As New RangeRowStatic(Me.RangeMeasuresStatic)
                                                If Me.QueryTableResult.FixedColumnCount > 0 Then
                                                    For ixCol As Integer = 0 To Me.QueryTableResult.FixedColumnCount - 1
                                                        If (.GetUserData(lRow, ixCol) IsNot Nothing) AndAlso .GetUserData(lRow, ixCol).GetType() Is (GetType(QueryStaticReportMember)) Then
                                                            Dim lCurrentRS1 As QueryStaticReportMember = CType(.GetUserData(lRow, ixCol), QueryStaticReportMember)
                                                            ' Members of the measures level are dropped, so the
                                                            ' measure itself never appears as a member column.
                                                            If lCurrentRS1.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                                                Dim LCurrentRowMember As New RangeRowMemberStatic(lCurrentRS1, "")
                                                                lRow1Static.RangeRowMembersStatic.Add(LCurrentRowMember)
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                                ' This uses the grid's own Rows.Fixed, while the
                                                ' loop bounds above use
                                                ' QueryTableResult.FixedRowCount.
                                                If .Rows.Fixed > 0 Then
                                                    For lixR As Integer = 0 To .Rows.Fixed - 1
                                                        If (.GetUserData(lixR, lColumn) IsNot Nothing) AndAlso .GetUserData(lixR, lColumn).GetType() Is (GetType(QueryStaticReportMember)) Then
                                                            Dim lCurrentRS1 As QueryStaticReportMember = CType(.GetUserData(lixR, lColumn), QueryStaticReportMember)
                                                            If lCurrentRS1.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                                                Dim LCurrentRowMember As New RangeRowMemberStatic(lCurrentRS1, "")
                                                                lRow1Static.RangeRowMembersStatic.Add(LCurrentRowMember)
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                                If lRow1Static.RangeRowMembersStatic.Count > 0 Then
                                                    ' Add with True returns the row instance that is
                                                    ' kept, and the cell value is written into that
                                                    ' returned instance. With no members, the row is not
                                                    ' added and the value goes only into the local
                                                    ' instance.
                                                    lRow1Static = Me.RangeRowsStatic.Add(lRow1Static, True)
                                                End If
                                                ' A null cell leaves the measure slot unset.
                                                If Not LSourceCell.CellIsNull Then
                                                    lRow1Static.RangeRowMeasuresStatic(LSourceMeasure.MeasureName).CellValue = LSourceCell
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End With
                    Else
                        ' Builds one range row per source row. Members come from the fixed
                        ' columns, and every qualifying cell in the row fills its measure's slot,
                        ' so several measures share one range row.
                        With MySourceGrid
                            'loop all rows from Fixed to Count beside sums
                            For lRow As Integer = Me.QueryTableResult.FixedRowCount To .Rows.Count - Me.QueryTableResult.SumRowCount - 1
                                Dim lRow1Static As New RangeRowStatic(Me.RangeMeasuresStatic)
                                If Me.QueryTableResult.FixedColumnCount > 0 Then
                                    For ixCol As Integer = 0 To Me.QueryTableResult.FixedColumnCount - 1
                                        If (.GetUserData(lRow, ixCol) IsNot Nothing) AndAlso .GetUserData(lRow, ixCol).GetType() Is (GetType(QueryStaticReportMember)) Then
                                            Dim lCurrentRS1 As QueryStaticReportMember = CType(.GetUserData(lRow, ixCol), QueryStaticReportMember)
                                            If lCurrentRS1.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                                Dim LCurrentRowMember As New RangeRowMemberStatic(lCurrentRS1, "")
                                                lRow1Static.RangeRowMembersStatic.Add(LCurrentRowMember)
                                            End If
                                        End If
                                    Next
                                End If
                                For lColumn As Integer = Me.QueryTableResult.FixedColumnCount To .Cols.Count - Me.QueryTableResult.SumColumnCount - 1
                                    Dim LSourceCell As QueryStaticReportCell = Nothing
                                    Dim LSourceMeasure As QueryMeasure = Nothing
                                    If .GetUserData(lRow, lColumn) IsNot Nothing AndAlso .GetUserData(lRow, lColumn).GetType() Is GetType(QueryStaticReportCell) Then
                                        LSourceCell = CType(.GetUserData(lRow, lColumn), QueryStaticReportCell)
                                    End If
                                    If LSourceCell IsNot Nothing Then
                                        LSourceMeasure = Me.QueryTableResult.GetFastQueryMeasure(MySourceGrid, lRow, lColumn)
                                    End If
                                    If LSourceMeasure IsNot Nothing Then
                                        If Me.RangeMeasuresStatic.Item(LSourceMeasure.MeasureName) IsNot Nothing Then
                                            'Measure found, pass this ONE
                                            If LSourceMeasure.IsNumeric Then
                                                If Not LSourceCell.CellIsNull Then
                                                    lRow1Static.RangeRowMeasuresStatic(LSourceMeasure.MeasureName).CellValue = LSourceCell
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' A row with no header members is discarded, even if it had
                                ' measure values.
                                If lRow1Static.RangeRowMembersStatic.Count > 0 Then
                                    Me.RangeRowsStatic.Add(lRow1Static)
                                End If
                            Next
                        End With
                    End If
                Catch ex As Exception
                End Try
            Case Else
        End Select
        ' If nothing was collected, the target grid is left untouched.
        If Me.RangeRowsStatic.Count = 0 Then
            Exit Sub
        End If
        With MyTargetGrid
            Dim lTargetCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim lTargetRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Dim lTargetColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            ' Each of the three styles is copied from the source grid's style of the same name
            ' when present, by adding a target style based on it. Otherwise a default is built
            ' from the source font and system colours.
            If MySourceGrid.Styles.Item("TableRowHeaderStyle") IsNot Nothing Then
                lTargetRowHeaderStyle = MySourceGrid.Styles.Item("TableRowHeaderStyle")
            End If
            If lTargetRowHeaderStyle Is Nothing Then
                lTargetRowHeaderStyle = .Styles.Add("TableRowHeaderStyle")
                lTargetRowHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                lTargetRowHeaderStyle.BackColor = SystemColors.ControlLight
                lTargetRowHeaderStyle.ForeColor = SystemColors.ControlText
                lTargetRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            Else
                lTargetRowHeaderStyle = .Styles.Add("TableRowHeaderStyle", lTargetRowHeaderStyle)
            End If
            If MySourceGrid.Styles.Item("TableColumnHeaderStyle") IsNot Nothing Then
                lTargetColumnHeaderStyle = MySourceGrid.Styles.Item("TableColumnHeaderStyle")
            End If
            If lTargetColumnHeaderStyle Is Nothing Then
                lTargetColumnHeaderStyle = .Styles.Add("TableColumnHeaderStyle")
                lTargetColumnHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                lTargetColumnHeaderStyle.BackColor = SystemColors.ControlLight
                lTargetColumnHeaderStyle.ForeColor = SystemColors.ControlText
                lTargetColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
            Else
                lTargetColumnHeaderStyle = .Styles.Add("TableColumnHeaderStyle", lTargetColumnHeaderStyle)
            End If
            If MySourceGrid.Styles.Item("DataStyle") IsNot Nothing Then
                lTargetCellStyle = MySourceGrid.Styles.Item("DataStyle")
            End If
            If lTargetCellStyle Is Nothing Then
                'RightCenter
                lTargetCellStyle = .Styles.Add("DataStyle")
                lTargetCellStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                lTargetCellStyle.BackColor = Color.White
                lTargetCellStyle.ForeColor = SystemColors.ControlText
                lTargetCellStyle.TextAlign = TextAlignEnum.RightCenter
                lTargetCellStyle.Border.Color = SystemColors.Control
            Else
                lTargetCellStyle = .Styles.Add("DataStyle", lTargetCellStyle)
            End If
            .BeginUpdate()
            ' The layout is sized from the first range row, so every row is expected to carry as
            ' many members and measures as item 0. For example, 2 members, 3 measures and 40 rows
            ' give 5 columns and 41 rows, header included.
            .Cols.Count = Me.RangeRowsStatic.Item(0).RangeRowMembersStatic.Count + Me.RangeRowsStatic.Item(0).RangeRowMeasuresStatic.Count
            .Rows.Count = Me.RangeRowsStatic.Count + 1
            .Cols.Fixed = Me.RangeRowsStatic.Item(0).RangeRowMembersStatic.Count
            .Rows.Fixed = 1
            ' These fields record the dimensions before the hidden Group column is inserted, so
            ' the recorded fixed column count excludes it.
            mvarFixedColumnCount = Me.RangeRowsStatic.Item(0).RangeRowMembersStatic.Count
            mvarFixedRowCount = 1
            mvarColumnCount = Me.RangeRowsStatic.Item(0).RangeRowMeasuresStatic.Count
            mvarRowCount = Me.RangeRowsStatic.Count
            Dim lIxRow As Integer = 0
            Dim lIxCol As Integer = -1
            ' Fixed columns are reset to 0 here. A single fixed column is restored once the Group
            ' column is inserted.
            .Cols.Fixed = 0
            .AllowFiltering = True
            ' Member header cells carry the member only as user data; no caption text is written
            ' to them.
            For Each CM As RangeRowMemberStatic In Me.RangeRowsStatic.Item(0).RangeRowMembersStatic
                lIxCol += 1
                .SetCellStyle(lIxRow, lIxCol, lTargetRowHeaderStyle)
                .SetUserData(lIxRow, lIxCol, CM.MemberStatic)
                .Cols.Item(lIxCol).DataType = GetType(String)
            Next
            ' Each measure column takes its data type and original format string from its measure.
            ' The column's UserData keeps the measure as well.
            For Each CM As RangeRowMeasureStatic In Me.RangeRowsStatic.Item(0).RangeRowMeasuresStatic
                lIxCol += 1
                .Item(lIxRow, lIxCol) = CM.Caption
                .SetCellStyle(lIxRow, lIxCol, lTargetRowHeaderStyle)
                .SetUserData(lIxRow, lIxCol, CM.QueryMeasure)
                .Cols.Item(lIxCol).UserData = CM.QueryMeasure
                .Cols.Item(lIxCol).DataType = CM.QueryMeasure.MeasureSystemType
                .Cols.Item(lIxCol).Format = CM.QueryMeasure.FormatStringOriginal
            Next
            ' Data rows start below the single header row, and each row's UserData holds its
            ' RangeRowStatic.
            lIxRow = 1
            Select Case Me.QueryTableResult.DisplayMode
                Case DisplayModeEnum.PropertiesOnColumns
                    For Each CR As RangeRowStatic In Me.RangeRowsStatic
                        lIxCol = -1
                        .Rows.Item(lIxRow).UserData = CR
                        For Each CM As RangeRowMemberStatic In CR.RangeRowMembersStatic
                            lIxCol += 1
                            ' In PropertiesOnColumns mode, the member caption is prefixed with the
                            ' text GetTokenSpace returns for that member and the "· " token. Other
                            ' modes show the plain caption.
                            .Item(lIxRow, lIxCol) = Me.GetTokenSpace(CM.MemberStatic, "· ") & CM.Caption
                            .SetCellStyle(lIxRow, lIxCol, lTargetColumnHeaderStyle)
                            .SetUserData(lIxRow, lIxCol, CM.MemberStatic)
                        Next
                        For Each CM As RangeRowMeasureStatic In CR.RangeRowMeasuresStatic
                            lIxCol += 1
                            .Item(lIxRow, lIxCol) = CM.Value
                            ' The first data row creates the measure's "New_Style_" style based on
                            ' the data style, and later rows reuse it.
                            Me.SetOnlyCellStyle(MyTargetGrid, CM.QueryMeasure, lIxRow, lIxCol, lTargetCellStyle, "New_Style_")
                            .SetUserData(lIxRow, lIxCol, CM.CellValue)
                        Next
                        lIxRow += 1
                    Next
                Case Else
                    For Each CR As RangeRowStatic In Me.RangeRowsStatic
                        lIxCol = -1
                        .Rows.Item(lIxRow).UserData = CR
                        For Each CM As RangeRowMemberStatic In CR.RangeRowMembersStatic
                            lIxCol += 1
                            .Item(lIxRow, lIxCol) = CM.Caption
                            .SetCellStyle(lIxRow, lIxCol, lTargetColumnHeaderStyle)
                            .SetUserData(lIxRow, lIxCol, CM.MemberStatic)
                        Next
                        For Each CM As RangeRowMeasureStatic In CR.RangeRowMeasuresStatic
                            lIxCol += 1
                            .Item(lIxRow, lIxCol) = CM.Value
                            Me.SetOnlyCellStyle(MyTargetGrid, CM.QueryMeasure, lIxRow, lIxCol, lTargetCellStyle, "New_Style_")
                            .SetUserData(lIxRow, lIxCol, CM.CellValue)
                        Next
                        lIxRow += 1
                    Next
            End Select

            ' A hidden "Group" column is inserted at index 0, shifting every other column right by
            ' one. It becomes the only fixed column, because Cols.Fixed was 0.
            .Cols.Insert(0)
            .Cols.Fixed += 1
            .Cols.Item(0).Visible = False
            .Cols.Item(0).Style = lTargetColumnHeaderStyle
            .Item(0, 0) = "Group"
            .SetCellStyle(0, 0, lTargetRowHeaderStyle)
            .AllowSorting = AllowSortingEnum.None
            ' With one fixed row and one fixed column, this range covers only the Group header
            ' cell.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                Dim lNewRange As CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                If Not lNewRange.StyleNew.Equals(lTargetRowHeaderStyle) Then
                    lNewRange.Style = lTargetRowHeaderStyle
                End If
            End If
            ' Heights are the font height plus 2, e.g. a header font 15 pixels high gives 17-pixel
            ' rows. They change only when the style's font is taller than the grid font and the
            ' source query had fixed rows.
            If MyTargetGrid.Font.Height < lTargetRowHeaderStyle.Font.Height AndAlso Me.QueryTableResult.FixedRowCount > 0 Then
                'Set Fixed and ColumnMembers Rows Heights best to fit Styles
                For lixR2 As Integer = 0 To .Rows.Fixed - 1
                    .Rows.Item(lixR2).Height = lTargetRowHeaderStyle.Font.Height + 2
                Next
            End If
            ' Data rows first take the height of the column header style.
            If MyTargetGrid.Font.Height < lTargetColumnHeaderStyle.Font.Height AndAlso Me.QueryTableResult.FixedColumnCount > 0 AndAlso Me.QueryTableResult.RowCount > 0 Then
                For lIxR As Integer = .Rows.Fixed To .Rows.Count - 1
                    .Rows.Item(lIxR).Height = lTargetColumnHeaderStyle.Font.Height + 2
                Next
            End If
            ' The data style height replaces that only when the data font is also taller than the
            ' row header font.
            If MyTargetGrid.Font.Height < lTargetCellStyle.Font.Height AndAlso lTargetCellStyle.Font.Height > lTargetRowHeaderStyle.Font.Height AndAlso Me.QueryTableResult.ColumnCount > 0 AndAlso Me.QueryTableResult.RowCount > 0 Then
                'Set Data Rect Heights best to fit Styles
                For lixR2 As Integer = .Rows.Fixed To .Rows.Count - 1
                    .Rows.Item(lixR2).Height = lTargetCellStyle.Font.Height + 2
                Next
            End If
            ' Every column is autosized, the hidden Group column included, before EndUpdate
            ' repaints the grid.
            For lixC As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(lixC)
            Next
            .EndUpdate()
        End With
    End Sub
    ''' <summary>
    ''' Gives each measure its own style named prefix plus MeasureName, e.g. "New_Style_Sales" for a
    ''' measure named Sales. The style is created from cStyle on first use and reused afterwards.
    ''' cStyle is ByVal, so reassigning it leaves the caller's style unchanged.
    ''' </summary>
    Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
        Try
            If Not ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                cStyle = ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName)
            Else
                cStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, cStyle)
            End If
            ' The format is reset on every call: the measure's FormatString if non-empty,
            ' otherwise an empty format whether the measure is numeric or not.
            If ThisQM.FormatString <> "" Then
                cStyle.Format = ThisQM.FormatString
            ElseIf ThisQM.IsNumeric Then
                cStyle.Format = ""
            Else
                cStyle.Format = ""
            End If
            ThisGrid.SetCellStyle(Row, Column, cStyle)
            ' Rows only grow here, never shrink. Any exception is swallowed, leaving the cell with
            ' whatever style it already had.
            If cStyle.Font.Height + 2 > ThisGrid.Rows.Item(Row).Height Then
                ThisGrid.Rows.Item(Row).Height = cStyle.Font.Height + 2
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
End Namespace
