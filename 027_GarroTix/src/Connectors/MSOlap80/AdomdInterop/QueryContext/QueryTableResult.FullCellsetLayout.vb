' Lays out an OLAP query result in a C1FlexGrid, writing the header and member-property cells for
' both axes. The column-axis and row-axis parsers are built first, and they set the fixed row and
' column counts. PrepareFullGrid then sizes the grid. Next, column-axis hierarchies are written
' top-down into the header rows, and row-axis hierarchies are written left-to-right into the fixed
' columns. Each written cell keeps its parser object (hierarchy, level, member or member property)
' as user data. Completion is signalled through the Refresh property change, and any failure
' through ErrorInfo.
#Region " Imports "

Imports System.Windows.Forms
Imports C1.Win.C1Preview
Imports System.Math
Imports System.Drawing.Printing
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region " Properties Section "

#End Region

#Region " Public Methods "

#Region " Metodi per la gestione delle Modifiche "
    ''' <summary>
    ''' Fills MyGridControl with the column and row headers of the current cellset and with their
    ''' member-property cells. The image list is optional: without it, the column headers get no
    ''' icons. Several calls in the body exit early without raising Refresh.
    ''' </summary>
    Private Sub DisplayFullCellsetNoImage_HotFix(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        ' The two axis parsers add to CPTableMemberProperties, so it is emptied first to keep
        ' entries from an earlier layout out of this one.
        CPTableMemberProperties.Clear()
        ' A failure in either axis parser, as in the layout after them, is reported through
        ' ErrorInfo and stops the layout.
        Try
            MyGridControl.Redraw = False
            If mvarColumnAxis IsNot Nothing Then
                ' Each parse creates a fresh parser, so hierarchies from a previous query are
                ' never reused for this layout.
                mvarTableColumnParser = New QueryTableParser(CPAsynQuery, mvarSelectedCube, mvarColumnAxis)
                mvarTableColumnParser.PrepareTableGridInfo(CPTableMemberProperties, TableAxisIndexEnum.ColAxis)
                If mvarTableColumnParser.ParserOK Then
                    ' The fixed row count is taken only from a parser that reports success;
                    ' otherwise the previous value stays.
                    mvarFixedRowCount = mvarTableColumnParser.GetFixedRowCount
                End If
            End If
            If Me.QueryMeasures IsNot Nothing AndAlso Me.QueryMeasures.Count > 0 Then MeasuresPrepare()
            If mvarRowAxis IsNot Nothing Then
                mvarTableRowParser = New QueryTableParser(CPAsynQuery, mvarSelectedCube, mvarRowAxis)
                mvarTableRowParser.PrepareTableGridInfo(CPTableMemberProperties, TableAxisIndexEnum.RowAxis)
                If mvarTableRowParser.ParserOK Then
                    ' The extra fixed column goes beyond what the row parser counts. For example,
                    ' a parser count of 2 gives 3, so column headers start at grid column 3.
                    mvarFixedColumnCount = mvarTableRowParser.GetFixedColumnCount + 1
                End If
            End If
            ' The WITH members are extracted before CalculatedSet is computed, because the check
            ' below reads QueryWithMembers.
            ExtractWithMembers()
            Dim CalculatedSet As Boolean = False
            If Me.QueryWithMembers IsNot Nothing AndAlso Me.QueryWithMembers.Count > 0 Then
                CalculatedSet = (Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.ViewType).Count > 0)
            End If
            ' After a new layout, no column counts as sorted.
            mvarLastSortedCol = -1
            OnPropertyChanged(QueryResult.PropertyEnum.HitTestChanged, Nothing)
            ' The grid is sized by PrepareFullGrid after both fixed counts are known, and before
            ' any cell is written.
            PrepareFullGrid(MyGridControl)
            ' Row-axis headers start at this corrected column and move right one block per
            ' hierarchy.
            Dim currentColumn As Integer = GridColumnNumberCorrection
            Dim currentRow As Integer
            With MyGridControl
                .Redraw = False
                If mvarColumnAxis IsNot Nothing Then
                    ' If the column parser or its hierarchy list is missing or empty, the method
                    ' ends here, with no Refresh event and no row headers.
                    If mvarTableColumnParser Is Nothing Then Exit Sub
                    If mvarTableColumnParser.Hierarchies Is Nothing Then Exit Sub
                    If mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Sub
                    ' Each column hierarchy takes one caption row, then one row per level, then
                    ' one row per member property. Writing starts at the corrected first row.
                    currentRow = 0 + GridRowNumberCorrection
                    For Each tcs As QueryTableParserHeirarchy In mvarTableColumnParser.Hierarchies
                        Dim currentFColumn As Integer = mvarFixedColumnCount
                        ' The hierarchy caption is repeated across mvarColumnCount consecutive
                        ' cells, starting at the first non-fixed column.
                        For i As Integer = 1 To mvarColumnCount
                            ' When the dimension and hierarchy names differ, the caption is
                            ' qualified as Dimension.Hierarchy and the cell carries the hierarchy;
                            ' otherwise the cell carries the dimension.
                            If tcs.DimensionName <> tcs.HiearchyName Then
                                .Item(currentRow, currentFColumn) = GetRowHeaderCaption(tcs.DimensionName & "." & tcs.HiearchyName)
                                If tcs.Heirarchy IsNot Nothing Then .SetUserData(currentRow, currentFColumn, tcs.Heirarchy)
                                If MyImageList16Olap IsNot Nothing Then
                                    Dim h As Server.Heirarchy = mvarSelectedCube.HeirarchyFromUniqueName(tcs.Heirarchy.UniqueName)
                                    SetImage(MyGridControl, h, currentRow, currentFColumn, MyImageList16Olap)
                                End If
                            Else
                                .Item(currentRow, currentFColumn) = GetRowHeaderCaption(tcs.HiearchyName)
                                If tcs.Heirarchy IsNot Nothing AndAlso tcs.Heirarchy.Dimension IsNot Nothing Then MyGridControl.SetUserData(currentRow, currentFColumn, tcs.Heirarchy.Dimension)
                                If MyImageList16Olap IsNot Nothing Then
                                    Dim d As Server.Dimension = mvarSelectedCube.DimensionFromUniqueName(tcs.Heirarchy.Dimension.UniqueName)
                                    SetImageDimension(MyGridControl, d, currentRow, currentFColumn, MyImageList16Olap)
                                End If
                            End If
                            currentFColumn += 1
                        Next
                        ' Each level moves down one row and writes its members left to right from
                        ' the first non-fixed column.
                        For Each tcle As QueryTableParserLevel In tcs.TableLevels
                            currentRow += 1
                            currentFColumn = mvarFixedColumnCount
                            For Each tcm As QueryTableParserMember In tcle.ParserMembers
                                ' An empty caption is written as a single space rather than an
                                ' empty string.
                                If tcm.Caption <> "" Then
                                    .Item(currentRow, currentFColumn) = GetRowHeaderCaption(tcm.Caption)
                                Else
                                    .Item(currentRow, currentFColumn) = " "
                                End If
                                ' Each member cell keeps its parser member as user data, so it can
                                ' be found again from the grid.
                                .SetUserData(currentRow, currentFColumn, tcm)
                                If tcle.Level IsNot Nothing Then
                                    If tcle.Level.IsMeasureLevel Then
                                        Dim mMeasure As Server.Measure
                                        mMeasure = tcle.Level.MeasureFromUniqueName(tcm.UniqueName)
                                    Else
                                        If CalculatedSet Then
                                            Dim isCalculatedM As Boolean = False
                                            For k As Integer = 0 To Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.ViewType).Count - 1
                                                Dim imember As QueryWithMember = Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.ViewType).Item(k)
                                                If imember.UniqueName <> "" Then
                                                    If imember.UniqueName.Trim.Equals(tcm.UniqueName) Then
                                                        isCalculatedM = True
                                                        Exit For
                                                    End If
                                                Else
                                                    Dim isCalculatedS As String = ""
                                                    isCalculatedS = GetHeadText(imember.Expression)
                                                    If isCalculatedS.Contains(tcm.UniqueName) Then
                                                        isCalculatedM = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                currentFColumn += 1
                            Next
                        Next
                        ' Member-property values go below the last level row. Each member's
                        ' properties fill its own column, one row per property.
                        currentFColumn = mvarFixedColumnCount
                        Try
                            For dim1 As Integer = 0 To tcs.ParserMembers.Count - 1
                                For dim2 As Integer = 0 To tcs.Heirarchy.MemberPropertiesCount - 1
                                    If tcs.ParserMembers(dim1).Member.MemberProperties(dim2).Value IsNot Nothing Then
                                        ' Property dim2 of member dim1 lands at row
                                        ' currentRow+dim2+1, column currentFColumn+dim1. For
                                        ' example, with currentRow 3 and two properties, they fill
                                        ' rows 4 and 5.
                                        .Item(currentRow + dim2 + 1, currentFColumn + dim1) = tcs.ParserMembers(dim1).Member.MemberProperties(dim2).Value.ToString
                                        .SetUserData(currentRow + dim2 + 1, currentFColumn + dim1, tcs.ParserMembers(dim1).Member.MemberProperties(dim2))
                                    Else
                                        .Item(currentRow + dim2 + 1, currentFColumn + dim1) = ""
                                        ' A cell with no property value is written empty but still
                                        ' carries the property object.
                                        .SetUserData(currentRow + dim2 + 1, currentFColumn + dim1, tcs.ParserMembers(dim1).Member.MemberProperties(dim2))
                                    End If
                                Next
                            Next
                            ' The next hierarchy's caption row follows the property rows. For
                            ' example, with a last level row of 3 and two properties, the next
                            ' caption row is 6.
                            currentRow += 1 + tcs.Heirarchy.MemberPropertiesCount
                        Catch ex As Exception
                            ' The exception is rethrown unchanged, so it reaches the outer handler
                            ' and is reported as ErrorInfo.
                            Throw
                        End Try
                    Next
                End If
                If mvarRowAxis IsNot Nothing Then
                    ' These checks run after the column headers are written. A missing row parser
                    ' therefore leaves a grid that has column headers but no row headers and no
                    ' Refresh event.
                    If mvarTableRowParser Is Nothing Then Exit Sub
                    If mvarTableRowParser.Hierarchies Is Nothing Then Exit Sub
                    If mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Sub

                    Dim currentBRow As Integer
                    ' Row-axis captions sit two rows above the end of the fixed rows. A count of 5
                    ' starts them at row 3, and a count below 2 leaves the start at 0.
                    If mvarFixedRowCount >= 2 Then currentBRow = mvarFixedRowCount - 2
                    Dim CurrentBColumn As Integer = currentColumn
                    For Each tcs As QueryTableParserHeirarchy In mvarTableRowParser.Hierarchies
                        Dim ShowLevels As Boolean = False
                        currentRow = currentBRow
                        Dim currentFColumn As Integer = CurrentBColumn
                        ' The hierarchy caption spans one column per level plus one per member
                        ' property, all on the starting row.
                        For i As Integer = CurrentBColumn To CurrentBColumn + tcs.TableLevels.Count + tcs.Heirarchy.MemberPropertiesCount - 1
                            If tcs.DimensionName <> tcs.HiearchyName Then
                                .Item(currentRow, currentFColumn) = GetColumnHeaderCaption(tcs.DimensionName & "." & tcs.HiearchyName)
                                If tcs.Heirarchy IsNot Nothing Then .SetUserData(currentRow, currentFColumn, tcs.Heirarchy)
                            Else
                                .Item(currentRow, currentFColumn) = GetColumnHeaderCaption(tcs.HiearchyName)
                                If tcs.Heirarchy IsNot Nothing AndAlso tcs.Heirarchy.Dimension IsNot Nothing Then MyGridControl.SetUserData(currentRow, currentFColumn, tcs.Heirarchy.Dimension)
                            End If
                            currentFColumn += 1
                        Next
                        ' The next row holds the level captions, with each level in its own
                        ' column.
                        currentRow += 1
                        currentFColumn = CurrentBColumn
                        ' Members of a level are written downward under its caption. Their grid
                        ' position is stored on the parser member, so the cell can be found again
                        ' later.
                        For Each tcle As QueryTableParserLevel In tcs.TableLevels
                            .Item(currentRow, currentFColumn) = GetColumnHeaderCaption(tcle.LevelCaption)
                            .SetUserData(currentRow, currentFColumn, tcle)
                            If tcle.ParserMembers.Count > 0 Then
                                For Each tcm As QueryTableParserMember In tcle.ParserMembers
                                    currentRow += 1
                                    If tcm.Caption <> "" Then
                                        .Item(currentRow, currentFColumn) = GetColumnHeaderCaption(tcm.Caption)
                                    Else
                                        .Item(currentRow, currentFColumn) = " "
                                    End If
                                    .SetUserData(currentRow, currentFColumn, tcm)
                                    tcm.Row = currentRow
                                    tcm.Column = currentFColumn
                                    ' Only the first level that has members also updates the
                                    ' hierarchy-level ParserMembers entry of the same unique name.
                                    ' Later levels set positions on their own members only.
                                    If Not ShowLevels Then
                                        If tcs.ParserMembers(tcm.UniqueName) IsNot Nothing Then
                                            tcs.ParserMembers(tcm.UniqueName).Row = currentRow
                                            tcs.ParserMembers(tcm.UniqueName).Column = currentFColumn
                                        End If
                                    End If
                                    If tcle.Level IsNot Nothing AndAlso MyImageList16Olap IsNot Nothing Then
                                        If tcle.Level.IsMeasureLevel Then
                                            Dim mMeasure As Server.Measure
                                            mMeasure = tcle.Level.MeasureFromUniqueName(tcm.UniqueName)
                                        Else
                                            If CalculatedSet Then
                                                Dim isCalculatedM As Boolean = False
                                                For k As Integer = 0 To Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.ViewType).Count - 1
                                                    Dim imember As QueryWithMember = Me.QueryWithMembers.ItemsByQueryWithType(QueryWithTypeEnum.ViewType).Item(k)
                                                    If imember.UniqueName <> "" Then
                                                        If imember.UniqueName.Trim.Equals(tcm.UniqueName) Then
                                                            isCalculatedM = True
                                                            Exit For
                                                        End If
                                                    Else
                                                        Dim isCalculatedS As String = ""
                                                        isCalculatedS = GetHeadText(imember.Expression)
                                                        If isCalculatedS.Contains(tcm.UniqueName) Then
                                                            isCalculatedM = True
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                                ' The row moves back up to the level-caption row, so the next
                                ' level's members start on the same row in the next column. For
                                ' example, a level with 3 members returns from row r+3 to r.
                                currentRow -= tcle.ParserMembers.Count
                                ShowLevels = True
                            End If
                            currentFColumn += 1
                        Next
                        For dim1 As Integer = 0 To tcs.Heirarchy.MemberPropertiesCount - 1
                            ' Property headers are named after the first member's properties, with
                            ' " (MP)" appended. They sit on the level-caption row, to the right of
                            ' the level columns.
                            .Item(currentRow, currentFColumn) = tcs.ParserMembers(0).Member.MemberProperties(dim1).Name & " (MP)"
                            .SetUserData(currentRow, currentFColumn, tcs.ParserMembers(0).Member.MemberProperties(dim1))
                            currentFColumn += 1
                        Next
                        ' The next hierarchy starts right after this one's levels and properties.
                        ' For example, 2 levels and 1 property move the start from c to c+3.
                        CurrentBColumn += tcs.TableLevels.Count + tcs.Heirarchy.MemberPropertiesCount
                        ' The write column moves back to the first property column, so values line
                        ' up under their " (MP)" headers.
                        currentFColumn -= tcs.Heirarchy.MemberPropertiesCount
                        For dim1 As Integer = 0 To tcs.ParserMembers.Count - 1
                            For dim2 As Integer = 0 To tcs.Heirarchy.MemberPropertiesCount - 1
                                If tcs.ParserMembers(dim1).Member.MemberProperties(dim2).Value IsNot Nothing Then
                                    ' Property dim2 of member dim1 goes at row currentRow+dim1+1,
                                    ' the same row order as the members listed under the level
                                    ' captions.
                                    .Item(currentRow + dim1 + 1, currentFColumn + dim2) = tcs.ParserMembers(dim1).Member.MemberProperties(dim2).Value.ToString
                                    .SetUserData(currentRow + dim1 + 1, currentFColumn + dim2, tcs.ParserMembers(dim1).Member.MemberProperties(dim2))
                                Else
                                    .Item(currentRow + dim1 + 1, currentFColumn + dim2) = Nothing
                                    .SetUserData(currentRow + dim1 + 1, currentFColumn + dim2, tcs.ParserMembers(dim1).Member.MemberProperties(dim2))
                                End If
                            Next
                        Next
                        currentFColumn += tcs.Heirarchy.MemberPropertiesCount
                    Next
                End If

                ' The cell property shown is chosen from the cellset itself, before any cell value
                ' is read.
                Dim valueToDisplay As String = Server.CellPropertyRoutines.GetCellPropertyToDisplay(mvarCellSet)
                ' A cellset with no axes holds a single value, which goes into grid cell (0, 1).
                If mvarCellSet.Axes.Count = 0 Then
                    .Item(0, 1) = Server.CellPropertyRoutines.GetCellValue(mvarCellSet(0), valueToDisplay)
                End If
            End With
            ' The Refresh event is raised only when the layout has run to the end without an early
            ' exit or an exception.
            OnPropertyChanged(QueryResult.PropertyEnum.Refresh, Nothing)
        Catch ex As Exception
            ' Every exception, including those rethrown above, becomes a severity-3 application
            ' error. It is stored as the last error and raised through ErrorInfo instead of
            ' escaping to the caller.
            mvarLastError = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.ApplicationError, _
                                                           ErrorInfo.ErrorSeverityEnum.ErrorSeverity3, _
                                                           ex, _
                                                           "QueryResult")
            OnPropertyChanged(QueryResult.PropertyEnum.ErrorInfo, mvarLastError)
        End Try
    End Sub
#End Region

#End Region

End Class
End Namespace
