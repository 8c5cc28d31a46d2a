' Renders an ADOMD cell set into a C1FlexGrid as an indented pivot table. Column-axis member
' captions fill the fixed rows, row-axis member captions fill the fixed columns, and cell values
' fill the data area. The single method reads class state prepared elsewhere: the axes and cell
' set, the selected cube, the pivot position and level-count dictionaries, the query hierarchy
' lists and the fixed and total row and column counts. Headers are written before data because the
' header pass can insert grid rows and raise mvarRowCount, which bounds the data loops. The data
' loops call GetFastQueryMeasure with grid coordinates and skip rows where it finds nothing. The
' outcome is reported through OnPropertyChanged as State_Ready or State_Error.
Imports C1.Win.C1FlexGrid


Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Common
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ConnectorDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ConnectorDefinitions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult


#Region " Public Methods "
    ''' <summary>
    ''' Fills the whole grid in one pass with redraw switched off. The order is: WITH-member
    ''' detection, column headers, row headers, labels of the last fixed row, data cells, measure
    ''' averages, and finally merging and sorting settings. MyResultsModeEnum is only stored into
    ''' mvarResultsMode at the end. MyImageList16KPI is only tested for Nothing on the 2005 KPI
    ''' path, while MyImageList32KPI is also handed to SetKPI. Any exception that escapes the inner
    ''' blocks is wrapped in an ApplicationError and raised as State_Error rather than reaching the
    ''' caller. The elapsed time is recorded in either case.
    ''' </summary>
    Private Sub DisplayPartialCellset_Pivot(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                   Optional ByVal MyResultsModeEnum As GridResultsModeEnum = GridResultsModeEnum.OlapNavigator, _
                                   Optional ByRef MyImageList16KPI As ImageList = Nothing, _
                                   Optional ByRef MyImageList32KPI As ImageList = Nothing, _
                                   Optional ByRef MyImageList16Olap As ImageList = Nothing)

        ' Holds the start tick count for the moment. The last line of the method replaces it with
        ' the elapsed time in seconds, so the field reads as a duration only once the method has
        ' returned.
        mvarQueryDisplayTime = Now.Ticks

        Try

            ' Redraw stays off while thousands of individual Item, SetCellStyle, SetUserData and
            ' SetCellImage calls run below. It is set again inside the With block after
            ' PrepareFastGridForDisplay.
            MyGridControl.Redraw = False
            ' -1 stands for no sorted column. It matches the AllowSorting None setting applied
            ' near the end, so no earlier sort state is carried into the refilled grid.
            mvarLastSortedCol = -1

            ' PrepareFastGrid runs before the three styles are obtained from the grid.
            ' PrepareFastGridForDisplay runs later inside the With block, before any header cell
            ' is written.
            PrepareFastGrid(MyGridControl)

            ' These three styles are obtained once per fill and shared by reference by the cells
            ' that use them. TableRowHeaderStyle styles the column-axis captions and the top-left
            ' corner block. TableColumnHeaderStyle styles the row-axis captions and is the base of
            ' the per-level indent styles. DataStyle is the starting style of every data cell.
            Dim TableRowHeaderStyle As CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            Dim TableColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim DataStyle As CellStyle = StyleData(MyGridControl, "DataStyle")

            ' Both flags stay False unless the query has a WITH clause that yields at least one
            ' member. IsWithMemberPresent decides whether non-measure captions are looked up in
            ' QueryWithMembers when their icon is chosen.
            Dim IsWithMemberPresent As Boolean = False
            Dim IsWithMeasurePresent As Boolean = False

            ' ExtractWithMembers runs only for a non-empty WithClause and fills QueryWithMembers.
            ' The icon code later indexes that collection by member unique name and treats a
            ' Nothing result as a member that is not a WITH member.
            If WithClause <> "" Then

                ExtractWithMembers()

                If QueryWithMembers.Count > 0 Then
                    IsWithMemberPresent = QueryWithMembers.IsWithMemberPresent()
                    IsWithMeasurePresent = QueryWithMembers.IsWithMeasurePresent()
                End If
            End If

            ' th caches the cube level of the last member handled. Every section reuses it while
            ' the next member's LevelName equals th.UniqueName and calls LevelFromUniqueName again
            ' otherwise. The value is shared by the column pass, the row pass and the collapse
            ' pass, so the level found last in one section is the starting point of the next.
            Dim th As Server.Level = Nothing
            ' CPTableMemberProperties is emptied here, and both axis passes then add one
            ' CPTableMemberProperty per property-bearing non-measure member they write. After the
            ' fill it therefore holds this cell set's members in the order they were written.
            Me.CPTableMemberProperties.Clear()

            With MyGridControl

                .Redraw = False

                PrepareFastGridForDisplay(MyGridControl)

                ' The column header pass runs only when a column axis exists. Without one, th is
                ' still Nothing when the row pass starts, and the collapse pass does not run.
                If Not (mvarColumnAxis Is Nothing) Then

                    ' check all axis
                    ' mixed display in columns axis?
                    If IsMixedTable = True Then

                        ' A mixed table hands the entire column-header layout to
                        ' DisplayPartialCellset_Excel_Columns with the same grid, mode and image
                        ' lists. Neither of the two column layouts below runs in that case.
                        DisplayPartialCellset_Excel_Columns(MyGridControl, MyResultsModeEnum, MyImageList16KPI, MyImageList32KPI, MyImageList16Olap)

                    Else
                        '---------------------------------------
                        ' Columns axis related options
                        '---------------------------------------
                        If TableRowHeaderLength > 0 Then
                            ' A positive TableRowHeaderLength selects the flat layout. Each
                            ' column-axis position becomes one grid column starting at
                            ' mvarFixedColumnCount, and the tuple's members are stacked down the
                            ' fixed rows from GridRowNumberCorrection, each followed by one row
                            ' per member property. Example: a two-member tuple whose first member
                            ' has two properties uses relative rows 0 to 3, holding the member,
                            ' its two properties and then the second member.
                            Dim c As Integer = mvarFixedColumnCount
                            Dim k As Microsoft.AnalysisServices.AdomdClient.Member
                            Dim myMember As String = ""
                            Dim p As Position

                            For Each p In mvarColumnAxis.Positions
                                ' The row restarts for each position, so tuples line their members
                                ' up on the same rows as long as each tuple carries the same
                                ' number of properties per member.
                                Dim r As Integer = 0 + GridRowNumberCorrection
                                For Each k In p.Members
                                    myMember = k.Caption
                                    ' The level lookup is skipped while consecutive members share
                                    ' the cached level name. If LevelFromUniqueName returns
                                    ' Nothing, the caption is written bare: no level prefix, no
                                    ' icon and no property rows.
                                    If th Is Nothing Then
                                        th = mvarSelectedCube.LevelFromUniqueName(k.LevelName)
                                    Else
                                        If Not th.UniqueName.Equals(k.LevelName) Then
                                            th = mvarSelectedCube.LevelFromUniqueName(k.LevelName)
                                        End If
                                    End If

                                    If Not (th Is Nothing) Then

                                        ' GetTokenSpace supplies the level-dependent prefix placed
                                        ' before the caption. The prefix counts toward the
                                        ' TableRowHeaderLength limit checked below, so deeper
                                        ' members keep less of their own text when truncated.
                                        myMember = th.GetTokenSpace("· ") & myMember
                                        myMember = myMember

                                        If Not MyImageList16Olap Is Nothing Then

                                            ' For measure captions, image 30 is used when the cube
                                            ' measure is found and has an empty MemberExpression.
                                            ' Image 31 is used when the measure has an expression
                                            ' or when MeasureFromUniqueName finds nothing.
                                            ' Non-measure captions get 34 only when WITH members
                                            ' exist and QueryWithMembers holds this unique name,
                                            ' and 33 in every other case.
                                            If th.IsMeasureLevel Then

                                                Dim mm As Server.Measure = Nothing
                                                mm = th.MeasureFromUniqueName(k.UniqueName)

                                                If Not mm Is Nothing Then
                                                    If mm.MemberExpression = "" Then
                                                        .SetCellImage(r, c, MyImageList16Olap.Images(30))
                                                    Else
                                                        .SetCellImage(r, c, MyImageList16Olap.Images(31))
                                                    End If
                                                Else
                                                    .SetCellImage(r, c, MyImageList16Olap.Images(31))
                                                End If

                                            Else
                                                If IsWithMemberPresent Then
                                                    If QueryWithMembers(k.UniqueName) Is Nothing Then
                                                        .SetCellImage(r, c, MyImageList16Olap.Images(33))
                                                    Else
                                                        .SetCellImage(r, c, MyImageList16Olap.Images(34))
                                                    End If
                                                Else
                                                    .SetCellImage(r, c, MyImageList16Olap.Images(33))
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' A caption longer than the limit keeps its first
                                    ' TableRowHeaderLength characters plus "...". Example: with a
                                    ' limit of 8, "· Calendar 2004" becomes "· Calend...". A
                                    ' caption exactly at the limit is kept whole.
                                    If myMember.Length > TableRowHeaderLength Then
                                        .Item(r, c) = myMember.Substring(0, System.Math.Min(TableRowHeaderLength, myMember.Length)) & "..."
                                    Else
                                        .Item(r, c) = myMember
                                    End If

                                    .SetCellStyle(r, c, TableRowHeaderStyle)
                                    ' The Member object itself is the cell's user data. The
                                    ' collapse pass and the fixed-header pass later read it back
                                    ' with an exact GetType test against AdomdClient.Member, so
                                    ' this tag has to stay the Member.
                                    .SetUserData(r, c, k)

                                    ' Properties are listed only for non-measure members whose
                                    ' level was resolved. The member is first recorded in
                                    ' CPTableMemberProperties after ExtractMemberProperty. Each
                                    ' value then goes one row further down with the suffix "
                                    ' (MP)", is styled like the caption and is tagged with its
                                    ' MemberProperty. CStr turns a Nothing value into an empty
                                    ' string before the suffix is added.
                                    If Not th Is Nothing AndAlso Not th.IsMeasureLevel Then
                                        If Not k.MemberProperties Is Nothing AndAlso k.MemberProperties.Count > 0 Then

                                            Dim MP As CPTableMemberProperty = New CPTableMemberProperty(k, th)
                                            MP.ExtractMemberProperty()
                                            Me.CPTableMemberProperties.Add(MP)

                                            For t As Integer = 0 To k.MemberProperties.Count - 1
                                                .Item(r + t + 1, c) = CStr(k.MemberProperties(t).Value) & " (MP)"
                                                .SetCellStyle(r + t + 1, c, TableRowHeaderStyle)
                                                .SetUserData(r + t + 1, c, k.MemberProperties(t))
                                            Next

                                            ' r first skips the property rows and then the member
                                            ' row itself, so the next tuple member lands directly
                                            ' below the previous member's last property.
                                            r = r + k.MemberProperties.Count
                                        End If
                                    End If

                                    r = r + 1
                                Next k
                                c = c + 1
                            Next p
                        Else
                            ' With no length limit, the column axis is drawn as a pivot. Each
                            ' tuple member occupies a band of rows reserved for its query
                            ' hierarchy. The band height comes from
                            ' PivotColumnsHierarchiesLevelCount and its start from
                            ' PivotColumnsHierarchiesPosition, both looked up by the upper-cased
                            ' hierarchy unique name. CPColumnQueryHierarchies is indexed by the
                            ' member's place in the tuple, so it has to list the column
                            ' hierarchies in tuple order.
                            Dim c As Integer = mvarFixedColumnCount

                            Try
                                Dim MyCount As Integer = 0
                                Dim MyPosition As Integer = 0
                                Dim LevelDepth As Integer = 0
                                Dim K As Integer = 0
                                Dim MyLevel As Integer = 0
                                Dim RealMyCount As Integer = 0
                                Dim myMember As Microsoft.AnalysisServices.AdomdClient.Member
                                Dim p As Position

                                For Each p In mvarColumnAxis.Positions
                                    Dim r As Integer = 0 + GridRowNumberCorrection
                                    ' MyCount starts at -1 so the increment at the top of the
                                    ' member loop turns it into the zero-based index of the member
                                    ' within the tuple.
                                    MyCount = -1
                                    For Each myMember In p.Members

                                        '  Levels range- from 0 to MaxDepth-1  -------------------------
                                        MyCount = MyCount + 1
                                        MyPosition = 0
                                        Try
                                            ' The same level cache as in the flat layout,
                                            ' continued from whatever level was resolved last.
                                            If th Is Nothing Then
                                                th = mvarSelectedCube.LevelFromUniqueName(myMember.LevelName)
                                            Else
                                                If Not th.UniqueName.Equals(myMember.LevelName) Then
                                                    th = mvarSelectedCube.LevelFromUniqueName(myMember.LevelName)
                                                End If
                                            End If

                                            ' When the hierarchy has no level-count entry,
                                            ' RealMyCount keeps the value set for the previous
                                            ' member, or 0 for the very first one. That value
                                            ' decides both how many rows are filled and how far r
                                            ' advances.
                                            If PivotColumnsHierarchiesLevelCount.ContainsKey(CPColumnQueryHierarchies(MyCount).UniqueName.ToUpper) Then
                                                RealMyCount = PivotColumnsHierarchiesLevelCount(CPColumnQueryHierarchies(MyCount).UniqueName.ToUpper)
                                            End If

                                            If Not (th Is Nothing) Then

                                                MyPosition = 0
                                                ' A LevelDepth of 0 is handled as 1, so the top
                                                ' level and the first level below it map to the same
                                                ' row of the band.
                                                If myMember.LevelDepth > 0 Then
                                                    LevelDepth = myMember.LevelDepth
                                                Else
                                                    LevelDepth = 1
                                                End If

                                                ' MyPosition is the offset from r to the member's
                                                ' own level row, chosen so that r + MyPosition
                                                ' equals the band start plus LevelDepth - 1.
                                                ' Example: a band starting at row 2, LevelDepth 3
                                                ' and r at 2 give MyPosition 2 + 3 - 1 - 2 = 2, so
                                                ' the member's style, tag and icon go to row 4.
                                                ' Without a position entry MyPosition stays 0.
                                                If PivotColumnsHierarchiesPosition.ContainsKey(CPColumnQueryHierarchies(MyCount).UniqueName.ToUpper) Then
                                                    MyPosition = PivotColumnsHierarchiesPosition(CPColumnQueryHierarchies(MyCount).UniqueName.ToUpper) + LevelDepth - 1 - r
                                                End If

                                            End If

                                            ' The caption is written into every row of the band
                                            ' (RealMyCount rows from r), each tagged with the
                                            ' member. The collapse pass later decides, row by row,
                                            ' which copies keep an icon or are overwritten.
                                            ' Setting TextAlign changes the shared
                                            ' TableRowHeaderStyle object itself, so every cell
                                            ' already using that style is left-aligned as well.
                                            For K = 0 To RealMyCount - 1
                                                .Item(r + K, c) = th.GetTokenSpace("· ") & myMember.Caption
                                                TableRowHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
                                                .SetCellStyle(r + K, c, TableRowHeaderStyle)
                                                .SetUserData(r + K, c, myMember)
                                            Next K

                                        Catch ex As Exception

                                        End Try


                                        Try

                                            ' Icons are placed at the member's level row r +
                                            ' MyPosition. Without WITH members, the icon depends
                                            ' on the member at the same tuple index in the next
                                            ' position, which is how the expand and collapse
                                            ' images are derived in this layout.
                                            If Not th Is Nothing Then
                                                If Not MyImageList16Olap Is Nothing Then
                                                    If th.IsMeasureLevel Then

                                                        Dim mm As Server.Measure = Nothing
                                                        mm = th.MeasureFromUniqueName(myMember.UniqueName)
                                                        ' For measure levels MyPosition is forced to 0. The
                                                        ' measure icon, and the style and tag step below,
                                                        ' then sit on row r, the first row of the band,
                                                        ' rather than on a computed level row.
                                                        MyPosition = 0
                                                        If Not mm Is Nothing Then
                                                            If mm.MemberExpression = "" Then
                                                                .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(30))
                                                            Else
                                                                .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(31))
                                                            End If
                                                        Else
                                                            .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(31))
                                                        End If

                                                    Else
                                                        If IsWithMemberPresent Then
                                                            If QueryWithMembers(myMember.UniqueName) Is Nothing Then
                                                                .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(33))
                                                            Else
                                                                .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(34))
                                                            End If
                                                        Else

                                                            ' Without WITH members, only members with LevelDepth
                                                            ' above 0 and a following position get an icon. The
                                                            ' member at the same index in the next position
                                                            ' decides: 65 when it differs and is deeper, and 64
                                                            ' when it differs and is not deeper or is the same
                                                            ' member. Members of the last position get no icon
                                                            ' from this step.
                                                            If myMember.LevelDepth > 0 Then

                                                                If p.Ordinal < mvarColumnAxis.Positions.Count - 1 Then
                                                                    If Not (mvarColumnAxis.Positions(p.Ordinal + 1).Members(MyCount)) Is Nothing Then
                                                                        If myMember.UniqueName <> mvarColumnAxis.Positions(p.Ordinal + 1).Members(MyCount).UniqueName Then
                                                                            If myMember.LevelDepth < mvarColumnAxis.Positions(p.Ordinal + 1).Members(MyCount).LevelDepth Then
                                                                                .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(65))
                                                                            Else
                                                                                .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(64))
                                                                            End If
                                                                        Else
                                                                            .SetCellImage(r + MyPosition, c, MyImageList16Olap.Images(64))
                                                                        End If
                                                                    End If
                                                                End If

                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        Catch ex As Exception

                                        End Try


                                        ' Re-applies the left-aligned style and the member tag at
                                        ' the member's own row. When th was Nothing, MyPosition is
                                        ' still 0 at this point, so the tag lands on r.
                                        Try
                                            TableRowHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
                                            .SetCellStyle(r + MyPosition, c, TableRowHeaderStyle)
                                            .SetUserData(r + MyPosition, c, myMember)
                                        Catch ex As Exception

                                        End Try

                                        ' Property rows start directly below the member's level
                                        ' row. r then advances by MyPosition plus the property
                                        ' count, and the band height is added after that. Example:
                                        ' MyPosition 2, one property and a band of 3 move r down
                                        ' by 2 + 1 + 3 = 6.
                                        If Not th Is Nothing AndAlso Not th.IsMeasureLevel Then
                                            If Not myMember.MemberProperties Is Nothing AndAlso myMember.MemberProperties.Count > 0 Then
                                                Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember, th)
                                                MP.ExtractMemberProperty()
                                                Me.CPTableMemberProperties.Add(MP)

                                                For t As Integer = 0 To myMember.MemberProperties.Count - 1
                                                    .Item(r + t + 1 + MyPosition, c) = CStr(myMember.MemberProperties(t).Value) & " (MP)"
                                                    .SetCellStyle(r + t + 1 + MyPosition, c, TableRowHeaderStyle)
                                                    .SetUserData(r + t + 1 + MyPosition, c, myMember.MemberProperties(t))
                                                Next
                                                r = r + MyPosition + myMember.MemberProperties.Count
                                            End If
                                        End If
                                        r = r + RealMyCount
                                    Next myMember
                                    c = c + 1
                                Next p

                                ' Members Collapse Operations
                                Dim MyCountMember As Integer = 0

                                Try
                                Catch ex As Exception
                                End Try

                                ' Columns COLAPSE OPERATIONS
                                Dim myCollapseRow As Integer = GridRowNumberCorrection
                                Dim myCollapsePosition As Integer = 0

                                ' This second pass over the column headers runs after all columns
                                ' are written. For each non-measure column hierarchy it walks the
                                ' rows of that hierarchy's band and compares every header cell
                                ' with its left neighbour. The comparison decides the icons, and
                                ' whether the right cell's member, style and text are copied into
                                ' the left cell. myCollapseRow starts at GridRowNumberCorrection
                                ' and advances only past non-measure bands.
                                Try

                                    For MyCountMember = 0 To CPColumnQueryHierarchies.Count - 1

                                        If Not CPColumnQueryHierarchies(MyCountMember).IsMeasureHierarchy Then

                                            ' Band height and start are looked up as in the first
                                            ' pass. A missing height key again keeps the previous
                                            ' value of RealMyCount.
                                            If PivotColumnsHierarchiesLevelCount.ContainsKey(CPColumnQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                                RealMyCount = PivotColumnsHierarchiesLevelCount(CPColumnQueryHierarchies(MyCountMember).UniqueName.ToUpper)
                                            End If

                                            If PivotColumnsHierarchiesPosition.ContainsKey(CPColumnQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                                myCollapsePosition = PivotColumnsHierarchiesPosition(CPColumnQueryHierarchies(MyCountMember).UniqueName.ToUpper)
                                            End If

                                            ' The row counter is absolute. Each branch below works
                                            ' with the relative row MyPositionCounter -
                                            ' myCollapseRow, where 0 is the band's first row.
                                            For MyPositionCounter As Integer = myCollapseRow To myCollapseRow + RealMyCount - 1

                                                ' Columns are scanned right to left, from
                                                ' FixedColumnCount + ColumnCount - 2 down to
                                                ' FixedColumnCount + 1, always comparing column j
                                                ' with j - 1. A copy writes into j - 1 before j - 1
                                                ' is itself compared with j - 2, so one member's
                                                ' text, style and tag can spread leftwards across a
                                                ' run of cells in a single row. Example:
                                                ' FixedColumnCount 1 and ColumnCount 5 scan columns
                                                ' 4, 3 and 2.
                                                For myCollapseMemberCounter As Integer = FixedColumnCount + ColumnCount - 2 To FixedColumnCount + 1 Step -1
                                                    Dim MyMemberElementProperty As Microsoft.AnalysisServices.AdomdClient.Member
                                                    ' Only pairs in which both cells are tagged with
                                                    ' exactly an AdomdClient.Member take part, since the
                                                    ' test uses GetType Is and not TypeOf. Property
                                                    ' cells, empty cells and subclasses are passed over
                                                    ' unchanged.
                                                    If Not MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter) Is Nothing AndAlso _
                                                       MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                                                        MyMemberElementProperty = CType(MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter), Microsoft.AnalysisServices.AdomdClient.Member)
                                                        If Not MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter - 1) Is Nothing AndAlso _
                                                           MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter - 1).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                                                            Dim MyMemberParentNeighbour As Microsoft.AnalysisServices.AdomdClient.Member
                                                            MyMemberParentNeighbour = CType(MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter - 1), _
                                                                                                    Microsoft.AnalysisServices.AdomdClient.Member)

                                                            ' depth=0 is Measures
                                                            If MyMemberElementProperty.LevelDepth = 0 Then
                                                                ' Depth-0 members lose their icon in every row of
                                                                ' the band.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter, Nothing)
                                                            ElseIf (MyMemberElementProperty.LevelDepth = 1 Or MyMemberElementProperty.LevelDepth = 1) AndAlso _
                                                                MyMemberParentNeighbour.LevelDepth > 1 AndAlso _
                                                                MyPositionCounter - myCollapseRow = 0 Then

                                                                ' On the band's first row, a depth-1 member whose
                                                                ' left neighbour is deeper than 1 is copied into the
                                                                ' neighbour cell together with its style and text.
                                                                ' Both cells then show image 65.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter, MyImageList16Olap.Images(65))
                                                                MyGridControl.SetUserData(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter))
                                                                MyGridControl.SetCellStyle(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetCellStyle(MyPositionCounter, myCollapseMemberCounter))
                                                                .Item(MyPositionCounter, myCollapseMemberCounter - 1) = .Item(MyPositionCounter, myCollapseMemberCounter)
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter - 1, MyImageList16Olap.Images(65))

                                                            ElseIf MyMemberElementProperty.LevelDepth = MyMemberParentNeighbour.LevelDepth AndAlso _
                                                               MyMemberElementProperty.UniqueName <> MyMemberParentNeighbour.UniqueName AndAlso _
                                                               MyPositionCounter - myCollapseRow = 0 Then

                                                                ' First row, equal depth, different members: only
                                                                ' the left cell gets 64, and the right cell keeps
                                                                ' the icon it received in the first pass.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter - 1, MyImageList16Olap.Images(64))

                                                            ElseIf MyMemberElementProperty.LevelDepth = MyMemberParentNeighbour.LevelDepth AndAlso _
                                                               MyMemberElementProperty.UniqueName = MyMemberParentNeighbour.UniqueName AndAlso _
                                                               MyPositionCounter - myCollapseRow = 0 Then

                                                                ' First row with the same member on both sides: both
                                                                ' cells get 64.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter - 1, MyImageList16Olap.Images(64))
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter, MyImageList16Olap.Images(64))

                                                            ElseIf (MyMemberElementProperty.LevelDepth = 1 Or MyMemberElementProperty.LevelDepth = 1) AndAlso _
                                                                MyMemberParentNeighbour.LevelDepth > 1 AndAlso _
                                                                MyPositionCounter - myCollapseRow = 0 Then

                                                                MyGridControl.SetUserData(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter))
                                                                MyGridControl.SetCellStyle(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetCellStyle(MyPositionCounter, myCollapseMemberCounter))
                                                                .Item(MyPositionCounter, myCollapseMemberCounter - 1) = .Item(MyPositionCounter, myCollapseMemberCounter)

                                                            ElseIf MyMemberElementProperty.LevelDepth < MyMemberParentNeighbour.LevelDepth AndAlso _
                                                                MyPositionCounter - myCollapseRow > 0 AndAlso _
                                                                MyMemberElementProperty.LevelDepth < MyPositionCounter - myCollapseRow + 1 Then

                                                                ' Below the first row, a right member shallower than
                                                                ' its neighbour is handled by comparing its depth
                                                                ' with the relative row plus 1. A lower depth clears
                                                                ' the right icon. An equal depth, meaning the
                                                                ' member's own level row, copies it leftwards with
                                                                ' 65 on both cells. Example: depth 2 at relative row
                                                                ' 1 is its own row and is copied, and at relative
                                                                ' row 2 its icon is cleared.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter, Nothing)

                                                            ElseIf MyMemberElementProperty.LevelDepth < MyMemberParentNeighbour.LevelDepth AndAlso _
                                                                MyPositionCounter - myCollapseRow > 0 AndAlso _
                                                                MyMemberElementProperty.LevelDepth = MyPositionCounter - myCollapseRow + 1 Then

                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter, MyImageList16Olap.Images(65))
                                                                MyGridControl.SetUserData(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter))
                                                                MyGridControl.SetCellStyle(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetCellStyle(MyPositionCounter, myCollapseMemberCounter))
                                                                .Item(MyPositionCounter, myCollapseMemberCounter - 1) = .Item(MyPositionCounter, myCollapseMemberCounter)
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter - 1, MyImageList16Olap.Images(65))

                                                            ElseIf MyMemberElementProperty.LevelDepth = MyMemberParentNeighbour.LevelDepth AndAlso _
                                                              MyMemberElementProperty.UniqueName = MyMemberParentNeighbour.UniqueName AndAlso _
                                                              MyMemberElementProperty.LevelDepth = MyPositionCounter - myCollapseRow + 1 Then

                                                                ' The same member at its own level row: the left
                                                                ' cell takes whatever image the right cell shows
                                                                ' now, so an icon set earlier in this scan is
                                                                ' carried one column further left.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter - 1, .GetCellImage(MyPositionCounter, myCollapseMemberCounter))

                                                            ElseIf MyMemberElementProperty.LevelDepth = MyMemberParentNeighbour.LevelDepth AndAlso _
                                                                MyMemberElementProperty.UniqueName <> MyMemberParentNeighbour.UniqueName AndAlso _
                                                                MyMemberElementProperty.LevelDepth = MyPositionCounter - myCollapseRow + 1 Then

                                                                ' Different members of equal depth at their own
                                                                ' level row: the left cell gets 64.
                                                                .SetCellImage(MyPositionCounter, myCollapseMemberCounter - 1, MyImageList16Olap.Images(64))

                                                            ElseIf MyMemberElementProperty.LevelDepth < MyMemberParentNeighbour.LevelDepth Then

                                                                ' In the remaining shallower cases, the right member
                                                                ' is copied into the left cell without icons while
                                                                ' the neighbour's depth exceeds the relative row by
                                                                ' more than one. Example: neighbour depth 4 at
                                                                ' relative row 2 gives 4 - 2 = 2, so the copy
                                                                ' happens. At relative row 3 it gives 1, so it does
                                                                ' not.
                                                                If MyMemberParentNeighbour.LevelDepth - (MyPositionCounter - myCollapseRow) > 1 Then
                                                                    MyGridControl.SetUserData(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter))
                                                                    MyGridControl.SetCellStyle(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetCellStyle(MyPositionCounter, myCollapseMemberCounter))
                                                                    .Item(MyPositionCounter, myCollapseMemberCounter - 1) = .Item(MyPositionCounter, myCollapseMemberCounter)
                                                                End If
                                                            ElseIf (MyMemberElementProperty.LevelDepth = 0 Or MyMemberElementProperty.LevelDepth = 1) AndAlso _
                                                                  MyMemberParentNeighbour.LevelDepth > 1 AndAlso _
                                                                  MyPositionCounter <= 1 Then

                                                                MyGridControl.SetUserData(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter))
                                                                MyGridControl.SetCellStyle(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetCellStyle(MyPositionCounter, myCollapseMemberCounter))
                                                                .Item(MyPositionCounter, myCollapseMemberCounter - 1) = th.GetTokenSpace("· ") & MyMemberElementProperty.Caption

                                                            ElseIf MyMemberElementProperty.LevelDepth = MyMemberParentNeighbour.LevelDepth AndAlso _
                                                               MyMemberElementProperty.UniqueName <> MyMemberParentNeighbour.UniqueName Then

                                                            ElseIf MyMemberElementProperty.LevelDepth = MyMemberParentNeighbour.LevelDepth AndAlso _
                                                               MyMemberElementProperty.UniqueName = MyMemberParentNeighbour.UniqueName Then

                                                                Dim myCollapseCheck As Integer = 0

                                                            ElseIf MyMemberElementProperty.LevelDepth < MyMemberParentNeighbour.LevelDepth AndAlso _
                                                               MyMemberElementProperty.LevelDepth - 1 = MyPositionCounter - myCollapseRow Then

                                                                MyGridControl.SetUserData(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetUserData(MyPositionCounter, myCollapseMemberCounter))
                                                                MyGridControl.SetCellStyle(MyPositionCounter, myCollapseMemberCounter - 1, MyGridControl.GetCellStyle(MyPositionCounter, myCollapseMemberCounter))
                                                                .Item(MyPositionCounter, myCollapseMemberCounter - 1) = th.GetTokenSpace("· ") & MyMemberElementProperty.Caption

                                                            Else
                                                            End If

                                                        End If
                                                    End If
                                                Next myCollapseMemberCounter
                                            Next MyPositionCounter

                                            ' Only non-measure hierarchies move the band start,
                                            ' each by its own height.
                                            myCollapseRow = myCollapseRow + RealMyCount
                                        End If
                                    Next
                                Catch ex As Exception

                                End Try

                                myCollapseRow = GridRowNumberCorrection
                                myCollapsePosition = 0
                            Catch ex As Exception
                                ' Errors outside the blocks with empty Catch clauses are rethrown
                                ' to the outer Catch, which reports State_Error.
                                Throw
                            End Try
                        End If
                    End If
                End If


                ' check all axis
                If Not (mvarRowAxis Is Nothing) AndAlso Not (mvarRowAxis.Positions Is Nothing) AndAlso mvarRowAxis.Positions.Count > 0 Then

                    '---------------------------------------
                    ' Rows grid part of the result
                    '---------------------------------------
                    Dim myFirstColumn As Integer
                    ' Calculate the first column
                    myFirstColumn = GridColumnNumberCorrection

                    ' Refresh client datasource
                    If Not RowAxis Is Nothing AndAlso RowAxis.Positions.Count > 0 AndAlso Not ColumnAxis Is Nothing AndAlso ColumnAxis.Positions.Count > 0 Then
                    End If

                    ' A positive TableColumnHeaderLength selects the flat row layout. Each
                    ' row-axis position becomes one grid row from mvarFixedRowCount, and its
                    ' members run left to right from GridColumnNumberCorrection, each followed by
                    ' one column per member property. Unlike the column axis, property values are
                    ' written as raw values, without the " (MP)" suffix and without CStr.
                    If TableColumnHeaderLength > 0 Then
                        Dim r As Integer = mvarFixedRowCount
                        Dim c As Integer
                        Dim MyMember As String = ""
                        Dim myp As Position
                        For Each myp In mvarRowAxis.Positions
                            ' c restarts at the first header column for every position, so tuples
                            ' of equal shape align member by member in the same columns.
                            c = myFirstColumn
                            For Each mymembr As Microsoft.AnalysisServices.AdomdClient.Member In myp.Members
                                MyMember = mymembr.Caption

                                ' The level cache continues from the level last resolved by the
                                ' column pass.
                                If th Is Nothing Then
                                    th = mvarSelectedCube.LevelFromUniqueName(mymembr.LevelName)
                                Else
                                    If Not th.UniqueName.Equals(mymembr.LevelName) Then
                                        th = mvarSelectedCube.LevelFromUniqueName(mymembr.LevelName)
                                    End If
                                End If

                                If Not th Is Nothing Then
                                    ' As on the column axis, the level prefix is part of the text
                                    ' measured by the truncation below.
                                    MyMember = th.GetTokenSpace("· ") & MyMember

                                    ' Icon rules match the flat column layout: 30 or 31 for
                                    ' measures, and 33 or 34 for other members depending on WITH
                                    ' membership.
                                    If Not MyImageList16Olap Is Nothing Then
                                        If th.IsMeasureLevel Then

                                            Dim mm As Server.Measure = Nothing
                                            mm = th.MeasureFromUniqueName(mymembr.UniqueName)

                                            If Not mm Is Nothing Then
                                                If mm.MemberExpression = "" Then
                                                    .SetCellImage(r, c, MyImageList16Olap.Images(30))
                                                Else
                                                    .SetCellImage(r, c, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                .SetCellImage(r, c, MyImageList16Olap.Images(31))
                                            End If

                                        Else
                                            If IsWithMemberPresent Then
                                                If QueryWithMembers(mymembr.UniqueName) Is Nothing Then
                                                    .SetCellImage(r, c, MyImageList16Olap.Images(33))
                                                Else
                                                    .SetCellImage(r, c, MyImageList16Olap.Images(34))
                                                End If
                                            Else
                                                .SetCellImage(r, c, MyImageList16Olap.Images(33))
                                            End If
                                        End If

                                    End If
                                End If

                                ' Example: with a limit of 5, "· North America" becomes "·
                                ' Nor...". A caption at or under the limit is written unchanged.
                                If MyMember.Length > TableColumnHeaderLength Then
                                    .Item(r, c) = MyMember.Substring(0, System.Math.Min(TableColumnHeaderLength, MyMember.Length)) & "..."
                                Else
                                    .Item(r, c) = MyMember
                                End If
                                .SetCellStyle(r, c, TableColumnHeaderStyle)
                                ' The Member is the cell's tag. The fixed-header pass reads the
                                ' tag in the first scrollable row of each fixed column to label
                                ' that column.
                                .SetUserData(r, c, mymembr)

                                If Not th Is Nothing AndAlso Not th.IsMeasureLevel Then
                                    If Not mymembr.MemberProperties Is Nothing AndAlso mymembr.MemberProperties.Count > 0 Then

                                        Dim MP As CPTableMemberProperty = New CPTableMemberProperty(mymembr, th)
                                        MP.ExtractMemberProperty()
                                        Me.CPTableMemberProperties.Add(MP)

                                        For t As Integer = 0 To mymembr.MemberProperties.Count - 1
                                            .Item(r, c + t + 1) = mymembr.MemberProperties(t).Value
                                            .SetCellStyle(r, c + t + 1, TableColumnHeaderStyle)
                                            .SetUserData(r, c + t + 1, mymembr.MemberProperties(t))
                                        Next
                                        ' c skips the property columns before the final step for
                                        ' the member itself, so the next tuple member starts right
                                        ' after the last property column.
                                        c = c + mymembr.MemberProperties.Count
                                    End If
                                End If

                                c = c + 1
                            Next mymembr

                            ' One grid row per position: the flat layout never inserts rows, so
                            ' mvarRowCount is left as prepared.
                            r = r + 1
                        Next
                    Else
                        ' Without a limit, the row headers are drawn as an indented pivot. The
                        ' number of members per tuple and the property total are both taken from
                        ' the first position only, so every later position is treated as having
                        ' the same shape. An empty row axis never reaches this point, because the
                        ' enclosing test requires at least one position.
                        Dim myFilledColumnsCount As Integer = 0

                        Dim myUsedLevelsCount As Integer = mvarRowAxis.Positions(0).Members.Count
                        Dim myTuplesCount As Integer = mvarRowAxis.Positions.Count

                        Dim currentColumnIndex As Integer = myFirstColumn

                        Try
                            Dim myLastParent As String = ""
                            Dim refreshUserInterface As Boolean = False
                            Dim myMaxDepth As Integer = 0
                            Dim myPosition As Integer = 0
                            Dim actualLevel As Integer = 0
                            ' The ordinal of the last position. Members of that position are
                            ' flagged with isLastNeighbouringMember, which prevents row insertion
                            ' and skips the icons that need a following position.
                            Dim myMyLastMember As Integer = mvarRowAxis.Positions.Count - 1
                            Dim isLastNeighbouringMember As Boolean = False
                            Dim existsAtLeastOneCollapsedMember As Boolean = False
                            Dim currentTupleConcated As String = ""
                            Dim currentTupleConcatedHasMeasureHierarchy As Boolean = False
                            Dim myRowHeaderPropertiesTotalCount As Integer = 0
                            Dim selectedCellStyle As CellStyle
                            Dim myMember_holder As Microsoft.AnalysisServices.AdomdClient.Member
                            Dim myp As Position
                            Dim r As Integer

                            ' Sums the property counts of the first position's members. A non-zero
                            ' total together with more than one row hierarchy selects the first
                            ' family of layouts below. Both families share the same two
                            ' measures-in-rows layouts and differ in their final branch, where the
                            ' first family widens the header area for properties.
                            For Each myMember_holder In mvarRowAxis.Positions(0).Members
                                If myMember_holder.MemberProperties.Count > 0 Then
                                    myRowHeaderPropertiesTotalCount = myRowHeaderPropertiesTotalCount + myMember_holder.MemberProperties.Count
                                End If
                            Next

                            If CPRowQueryHierarchies.Count > 1 AndAlso myRowHeaderPropertiesTotalCount > 0 Then
                                ' Measures axis position 1 --> Rows
                                If MeasuresAxisPosition = 1 Then
                                    ' MeasuresAxisPosition 1 puts measures on rows. When
                                    ' MeasurePositionInRows is above 0, the tuple-wise layout
                                    ' walks position by position and inserts grid rows, so the
                                    ' nested members of one tuple each get their own row.
                                    ' Otherwise the hierarchy-wise layout in the Else walks one
                                    ' tuple index at a time down all positions.
                                    If Me.MeasurePositionInRows > 0 Then
                                        r = mvarFixedRowCount
                                        For myPositionIndex As Integer = 0 To mvarRowAxis.Positions.Count - 1
                                            myp = mvarRowAxis.Positions(myPositionIndex)
                                            ' currentTupleConcated collects the unique names of
                                            ' the non-measure members seen so far in this
                                            ' position. After the position it becomes
                                            ' myLastParent, so the next position can tell when its
                                            ' leading members repeat the previous tuple.
                                            currentTupleConcated = ""

                                            For MyCountMember As Integer = 0 To myp.Members.Count - 1
                                                ' myPosition is 0 at the start of every position in
                                                ' this layout, so myMaxDepth starts at the member
                                                ' index and is raised to the member's LevelDepth
                                                ' when that is deeper.
                                                myMaxDepth = MyCountMember + myPosition
                                                isLastNeighbouringMember = False
                                                existsAtLeastOneCollapsedMember = False

                                                ' If the indexer throws, myMember_holder keeps the
                                                ' member from the previous iteration. Only a Nothing
                                                ' value skips the index.
                                                Try
                                                    myMember_holder = myp.Members(MyCountMember)
                                                Catch ex As Exception
                                                End Try
                                                If myMember_holder Is Nothing Then
                                                    Continue For
                                                End If

                                                If myp.Ordinal = myMyLastMember Then
                                                    isLastNeighbouringMember = True
                                                End If

                                                If Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then
                                                    currentTupleConcated = currentTupleConcated & myMember_holder.UniqueName
                                                Else
                                                    currentTupleConcatedHasMeasureHierarchy = True
                                                End If

                                                ' Each member has three outcomes. If it equals the
                                                ' member at the same index in the previous position,
                                                ' and is not a measure, nothing is written and r
                                                ' stays. If the concatenated prefix equals the
                                                ' previous tuple's concatenation, r only moves down
                                                ' one row. Otherwise the member is written. Example:
                                                ' after (A, X), the position (A, Y) skips A as a
                                                ' repeat and then writes Y.
                                                If myp.Ordinal > 0 _
                                                        AndAlso mvarRowAxis.Positions(myp.Ordinal - 1).Members(MyCountMember).UniqueName = myMember_holder.UniqueName _
                                                        AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then

                                                ElseIf myLastParent = currentTupleConcated AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then

                                                    r = r + 1
                                                Else
                                                    If myMember_holder.LevelDepth > myMaxDepth Then
                                                        myMaxDepth = myMember_holder.LevelDepth
                                                    End If

                                                    If (Not isLastNeighbouringMember) AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then
                                                        ' For every position except the last, a written
                                                        ' non-measure member first inserts a new grid row at
                                                        ' r and raises mvarRowCount, which later bounds the
                                                        ' data loops. The flag then moves r past that row
                                                        ' once the member is written.
                                                        .Rows.Insert(r)
                                                        mvarRowCount += 1
                                                        existsAtLeastOneCollapsedMember = True
                                                    End If

                                                    .Item(r, currentColumnIndex) = myMember_holder.Caption
                                                    If th Is Nothing Then
                                                        th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                    Else
                                                        If Not th.UniqueName.Equals(myMember_holder.LevelName) Then
                                                            th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                        End If
                                                    End If

                                                    ' actualLevel chooses the indent style. The default
                                                    ' is myPosition + LevelDepth. A measure hierarchy
                                                    ' with a pivot position p uses p unchanged. Any
                                                    ' other hierarchy with pivot position p uses p - 1 +
                                                    ' LevelDepth, plus 1 at depth 0. Example: p = 2
                                                    ' gives level 2 for both depth 0 and depth 1, and
                                                    ' level 4 for depth 3.
                                                    actualLevel = myPosition + myMember_holder.LevelDepth

                                                    If Not (th Is Nothing) Then

                                                        If CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then
                                                            If PivotRowsHierarchiesPosition.ContainsKey(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                                                actualLevel = PivotRowsHierarchiesPosition(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper)
                                                            End If
                                                        Else
                                                            If PivotRowsHierarchiesPosition.ContainsKey(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                                                Dim backPosition As Integer = 0
                                                                If myMember_holder.LevelDepth = 0 Then
                                                                    backPosition = 1
                                                                End If

                                                                actualLevel = PivotRowsHierarchiesPosition(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) - 1 + myMember_holder.LevelDepth + backPosition
                                                            End If
                                                        End If

                                                        ' The caption is written twice: bare first, and
                                                        ' again with the level prefix once the level is
                                                        ' known. An unresolved level therefore leaves the
                                                        ' bare caption.
                                                        .Item(r, currentColumnIndex) = th.GetTokenSpace("· ") & myMember_holder.Caption

                                                        If Not MyImageList16Olap Is Nothing Then
                                                            If th.IsMeasureLevel Then

                                                                Dim mm As Server.Measure = Nothing
                                                                mm = th.MeasureFromUniqueName(myMember_holder.UniqueName)

                                                                If Not mm Is Nothing Then
                                                                    If mm.MemberExpression = "" Then
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(30))
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                    End If
                                                                Else
                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                End If

                                                            Else
                                                                If IsWithMemberPresent Then
                                                                    If QueryWithMembers(myMember_holder.UniqueName) Is Nothing Then
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(33))
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(34))
                                                                    End If
                                                                Else
                                                                    ' ImageList Expand/Collapse
                                                                    If Not isLastNeighbouringMember Then
                                                                        ' No icon is set for the last position or for
                                                                        ' members at the deepest level of their query
                                                                        ' hierarchy, where LevelDepth equals Levels.Count -
                                                                        ' 1. Otherwise the member at the same index in the
                                                                        ' next position decides: 65 when it differs and is
                                                                        ' deeper, and 64 when it differs and is not deeper
                                                                        ' or is identical.
                                                                        If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                            If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                                If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                    If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                    Else
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                    End If
                                                                                Else
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        ' There is one indent style per level, named after
                                                        ' the base style plus "_" and the level. It is
                                                        ' cloned from TableColumnHeaderStyle on first use
                                                        ' with ImageSpacing 5 and a left margin of 14 per
                                                        ' level, and later members of the same level reuse
                                                        ' it. Example: level 3 creates the "_3" style with a
                                                        ' left margin of 42.
                                                        If Not .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString()) Is Nothing Then
                                                            selectedCellStyle = .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString())
                                                        Else
                                                            selectedCellStyle = .Styles.Add(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString(), TableColumnHeaderStyle)
                                                            selectedCellStyle.ImageSpacing = 5
                                                            selectedCellStyle.Margins = New System.Drawing.Printing.Margins(14 * actualLevel, 1, 1, 1)
                                                        End If
                                                        .SetCellStyle(r, currentColumnIndex, selectedCellStyle)
                                                        .SetUserData(r, currentColumnIndex, myMember_holder)

                                                        If Not th.IsMeasureLevel Then

                                                            If Not myMember_holder.MemberProperties Is Nothing AndAlso myMember_holder.MemberProperties.Count > 0 Then

                                                                Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember_holder, th)
                                                                MP.ExtractMemberProperty()
                                                                Me.CPTableMemberProperties.Add(MP)

                                                                ' Property values go into the columns to the right
                                                                ' of the caption, on the same row, each tagged with
                                                                ' its MemberProperty.
                                                                For t As Integer = 0 To myMember_holder.MemberProperties.Count - 1
                                                                    .Item(r, currentColumnIndex + t + 1) = myMember_holder.MemberProperties(t).Value
                                                                    .SetCellStyle(r, currentColumnIndex + t + 1, TableColumnHeaderStyle)
                                                                    .SetUserData(r, currentColumnIndex + t + 1, myMember_holder.MemberProperties(t))
                                                                Next
                                                            End If

                                                        End If

                                                    Else
                                                        ' Without a resolved level, the member gets the
                                                        ' plain base style and its tag, but no prefix, icon
                                                        ' or indent.
                                                        .SetCellStyle(r, currentColumnIndex, TableColumnHeaderStyle)
                                                        .SetUserData(r, currentColumnIndex, myMember_holder)
                                                    End If

                                                    ' currentColumnIndex moves only by the property
                                                    ' count of the first position's member at this
                                                    ' index, and this layout never resets it per
                                                    ' position. With no properties, every member of
                                                    ' every position therefore shares one column and is
                                                    ' told apart by row and indent.
                                                    currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count

                                                    If existsAtLeastOneCollapsedMember Then
                                                        r = r + 1
                                                    End If
                                                End If
                                            Next

                                            ' After each position r moves down once more, so each
                                            ' tuple ends on a row of its own. myLastParent keeps
                                            ' the whole concatenation for the next position's
                                            ' prefix test.
                                            r = r + 1
                                            myPosition = 0
                                            myMaxDepth = 0
                                            myLastParent = currentTupleConcated
                                        Next
                                    Else
                                        ' In the hierarchy-wise layout, all positions are walked
                                        ' for each tuple index from the first scrollable row, one
                                        ' grid row per position. A non-measure member that repeats
                                        ' the previous row's member, or any depth-0 member outside
                                        ' the last position, leaves its cell untouched and only
                                        ' moves r down. myLastParent is not reset between indexes,
                                        ' so the first position of an index is compared with the
                                        ' last member of the previous index.
                                        For MyCountMember As Integer = 0 To myUsedLevelsCount - 1
                                            r = mvarFixedRowCount
                                            ' myMaxDepth starts at the index plus the accumulated
                                            ' offset and is raised to the deepest member written.
                                            ' After the index it is added to myPosition, which
                                            ' pushes the indent levels of later hierarchies
                                            ' further right. Example: index 0 with members down to
                                            ' depth 2 leaves myPosition 2, and index 1 then starts
                                            ' at 1 + 2 = 3, so its depth-1 member is indented at
                                            ' level 3.
                                            myMaxDepth = MyCountMember + myPosition
                                            isLastNeighbouringMember = False

                                            For Each myp In mvarRowAxis.Positions
                                                myMember_holder = myp.Members(MyCountMember)

                                                If Not myMember_holder Is Nothing Then
                                                    If myp.Ordinal = myMyLastMember Then
                                                        isLastNeighbouringMember = True
                                                    End If

                                                    If (myLastParent = myMember_holder.UniqueName AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy) _
                                                        Or (myMember_holder.LevelDepth = 0 AndAlso Not isLastNeighbouringMember AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy) Then

                                                        r = r + 1
                                                    Else
                                                        myLastParent = myMember_holder.UniqueName
                                                        If myMember_holder.LevelDepth > myMaxDepth Then
                                                            myMaxDepth = myMember_holder.LevelDepth
                                                        End If

                                                        .Item(r, currentColumnIndex) = myMember_holder.Caption
                                                        ' In this layout the indent ignores
                                                        ' PivotRowsHierarchiesPosition and depends only on
                                                        ' the accumulated offset and the member's depth.
                                                        actualLevel = myPosition + myMember_holder.LevelDepth

                                                        If th Is Nothing Then
                                                            th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                        Else
                                                            If Not th.UniqueName.Equals(myMember_holder.LevelName) Then
                                                                th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                            End If
                                                        End If

                                                        If Not (th Is Nothing) Then

                                                            .Item(r, currentColumnIndex) = th.GetTokenSpace("· ") & myMember_holder.Caption

                                                            If Not MyImageList16Olap Is Nothing Then
                                                                If th.IsMeasureLevel Then

                                                                    Dim mm As Server.Measure = Nothing
                                                                    mm = th.MeasureFromUniqueName(myMember_holder.UniqueName)

                                                                    If Not mm Is Nothing Then
                                                                        If mm.MemberExpression = "" Then
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(30))
                                                                        Else
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                        End If
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                    End If

                                                                Else
                                                                    ' Icon rules are the same as in the tuple-wise
                                                                    ' layout, reached here through ElseIf: WITH
                                                                    ' membership takes precedence, then the
                                                                    ' next-position comparison unless the member is in
                                                                    ' the last position.
                                                                    If IsWithMemberPresent Then
                                                                        If QueryWithMembers(myMember_holder.UniqueName) Is Nothing Then
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(33))
                                                                        Else
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(34))
                                                                        End If
                                                                    ElseIf Not isLastNeighbouringMember Then
                                                                        ' ImageList Expand/Collapse
                                                                        If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                            If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                                If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                    If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                    Else
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                    End If
                                                                                Else
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            ' The indent styles are shared with the other row
                                                            ' layouts through the same level-based names, so a
                                                            ' level created here is reused by any later fill on
                                                            ' the same grid.
                                                            If Not .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString()) Is Nothing Then
                                                                selectedCellStyle = .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString())
                                                            Else
                                                                selectedCellStyle = .Styles.Add(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString(), TableColumnHeaderStyle)
                                                                selectedCellStyle.ImageSpacing = 5
                                                                selectedCellStyle.Margins = New System.Drawing.Printing.Margins(14 * actualLevel, 1, 1, 1)
                                                            End If
                                                            .SetCellStyle(r, currentColumnIndex, selectedCellStyle)
                                                            .SetUserData(r, currentColumnIndex, myMember_holder)

                                                            If Not th.IsMeasureLevel Then

                                                                If Not myMember_holder.MemberProperties Is Nothing AndAlso myMember_holder.MemberProperties.Count > 0 Then

                                                                    Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember_holder, th)
                                                                    MP.ExtractMemberProperty()
                                                                    Me.CPTableMemberProperties.Add(MP)

                                                                    For t As Integer = 0 To myMember_holder.MemberProperties.Count - 1
                                                                        .Item(r, currentColumnIndex + t + 1) = myMember_holder.MemberProperties(t).Value
                                                                        .SetCellStyle(r, currentColumnIndex + t + 1, TableColumnHeaderStyle)
                                                                        .SetUserData(r, currentColumnIndex + t + 1, myMember_holder.MemberProperties(t))
                                                                    Next
                                                                End If

                                                            End If

                                                        Else
                                                            .SetCellStyle(r, currentColumnIndex, TableColumnHeaderStyle)
                                                            .SetUserData(r, currentColumnIndex, myMember_holder)
                                                        End If

                                                        ' Each written member occupies exactly one row in
                                                        ' this layout. No rows are inserted, so mvarRowCount
                                                        ' is unchanged.
                                                        r = r + 1
                                                    End If
                                                End If
                                            Next

                                            myPosition = myPosition + myMaxDepth
                                            ' With no properties the column stays the same, so all
                                            ' hierarchies write into one column. Cells that a
                                            ' later hierarchy skips keep the caption an earlier
                                            ' hierarchy wrote there.
                                            currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                        Next
                                    End If

                                Else
                                    ' No Measures or Measures in Columns: display the Properties top-down
                                    Dim myHasProperties As Boolean = False
                                    ' This top-down layout serves the case with no measures or
                                    ' with measures in columns. Each tuple index is walked down
                                    ' all positions as in the hierarchy-wise layout, but member
                                    ' properties widen the header area, and
                                    ' PivotTable_UsedColumnsInRowHeaders tracks the added columns.
                                    ' myHasProperties records whether the current index wrote any
                                    ' property, and myPreviousHasProperties keeps the previous
                                    ' index's flag.
                                    Dim myPreviousHasProperties As Boolean = False
                                    currentColumnIndex = 0 + GridColumnNumberCorrection

                                    For MyCountMember As Integer = 0 To myUsedLevelsCount - 1
                                        myPreviousHasProperties = myHasProperties
                                        r = mvarFixedRowCount

                                        ' The indent offset starts at the hierarchy's pivot
                                        ' position. It is 0 instead when the previous index wrote
                                        ' properties, and index + myPosition when the hierarchy
                                        ' has no pivot entry.
                                        If PivotRowsHierarchiesPosition.ContainsKey(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                            If myHasProperties Then
                                                myMaxDepth = 0
                                            Else
                                                myMaxDepth = PivotRowsHierarchiesPosition(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper)
                                            End If
                                        Else
                                            myMaxDepth = MyCountMember + myPosition
                                        End If

                                        isLastNeighbouringMember = False
                                        myHasProperties = False

                                        For Each myp In mvarRowAxis.Positions
                                            myMember_holder = myp.Members(MyCountMember)

                                            If Not myMember_holder Is Nothing Then
                                                If myp.Ordinal = myMyLastMember Then
                                                    isLastNeighbouringMember = True
                                                End If

                                                ' The skip test adds MyCountMember <> last index, so
                                                ' repeats are hidden in every hierarchy except the
                                                ' innermost, whose captions are written on every
                                                ' row. A skipped member still goes to
                                                ' ApplyMemberStyle when it has properties or the
                                                ' previous index had them. Its row then gets the
                                                ' indent style, tag and property values without a
                                                ' caption, using the actualLevel and th left by the
                                                ' last written member.
                                                If (myLastParent = myMember_holder.UniqueName AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy AndAlso MyCountMember <> myUsedLevelsCount - 1) _
                                                    Or (myMember_holder.LevelDepth = 0 AndAlso Not isLastNeighbouringMember AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy) Then

                                                    myLastParent = myMember_holder.UniqueName
                                                    If myMember_holder.MemberProperties.Count > 0 Then
                                                        GoTo ApplyMemberStyle
                                                    End If
                                                    If myPreviousHasProperties Then
                                                        GoTo ApplyMemberStyle
                                                    End If
                                                    r = r + 1
                                                    Continue For
                                                End If

                                                myLastParent = myMember_holder.UniqueName
                                                .Item(r, currentColumnIndex) = myMember_holder.Caption
                                                ' The indent is myMaxDepth + LevelDepth, so with a
                                                ' pivot position p a member at depth d is indented
                                                ' at level p + d. Example: p 1 and depth 2 give
                                                ' level 3.
                                                actualLevel = myMaxDepth + myMember_holder.LevelDepth

                                                If th Is Nothing Then
                                                    th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                Else
                                                    If Not th.UniqueName.Equals(myMember_holder.LevelName) Then
                                                        th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                    End If
                                                End If

                                                ' An unresolved level jumps to ApplyDefaultStyle, so
                                                ' the bare caption keeps the base style and its tag,
                                                ' with no prefix, icon or properties.
                                                If th Is Nothing Then
                                                    GoTo ApplyDefaultStyle
                                                End If

                                                .Item(r, currentColumnIndex) = th.GetTokenSpace("· ") & myMember_holder.Caption

                                                If Not MyImageList16Olap Is Nothing Then
                                                    If th.IsMeasureLevel Then

                                                        Dim mm As Server.Measure = Nothing
                                                        mm = th.MeasureFromUniqueName(myMember_holder.UniqueName)

                                                        If Not mm Is Nothing Then
                                                            If mm.MemberExpression = "" Then
                                                                .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(30))
                                                            Else
                                                                .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                            End If
                                                        Else
                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                        End If

                                                    Else
                                                        ' In this layout, when WITH members are present, a
                                                        ' member that is not in QueryWithMembers gets the
                                                        ' expand/collapse pair instead of 33, and WITH
                                                        ' members get 34. Without WITH members the pair
                                                        ' follows the same next-position rules as the other
                                                        ' layouts.
                                                        If IsWithMemberPresent Then
                                                            If QueryWithMembers(myMember_holder.UniqueName) Is Nothing Then
                                                                ' ImageList Expand/Collapse
                                                                If Not isLastNeighbouringMember Then
                                                                    If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                        If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                            If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                Else
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                End If
                                                                            Else
                                                                                .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(34))
                                                            End If
                                                        Else
                                                            ' ImageList Expand/Collapse
                                                            If Not isLastNeighbouringMember Then
                                                                If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                    If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                        If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                            If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                            Else
                                                                                .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                            End If
                                                                        Else
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

' Shared tail for written members and for skipped members routed here: the indent style, the
' member tag and the property values to the right. Setting myHasProperties in this tail is what
' changes the column advance after the index.
ApplyMemberStyle:
                                                If Not .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString()) Is Nothing Then
                                                    selectedCellStyle = .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString())
                                                Else
                                                    selectedCellStyle = .Styles.Add(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString(), TableColumnHeaderStyle)
                                                    selectedCellStyle.ImageSpacing = 5
                                                    selectedCellStyle.Margins = New System.Drawing.Printing.Margins(14 * actualLevel, 1, 1, 1)
                                                End If
                                                .SetCellStyle(r, currentColumnIndex, selectedCellStyle)
                                                .SetUserData(r, currentColumnIndex, myMember_holder)

                                                If Not th.IsMeasureLevel Then

                                                    If Not myMember_holder.MemberProperties Is Nothing AndAlso myMember_holder.MemberProperties.Count > 0 Then

                                                        myHasProperties = True
                                                        Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember_holder, th)
                                                        MP.ExtractMemberProperty()
                                                        Me.CPTableMemberProperties.Add(MP)

                                                        For t As Integer = 0 To myMember_holder.MemberProperties.Count - 1
                                                            .Item(r, currentColumnIndex + t + 1) = myMember_holder.MemberProperties(t).Value
                                                            .SetCellStyle(r, currentColumnIndex + t + 1, TableColumnHeaderStyle)
                                                            .SetUserData(r, currentColumnIndex + t + 1, myMember_holder.MemberProperties(t))
                                                        Next
                                                    End If

                                                End If
                                                ' Jumps over ApplyDefaultStyle so that only the r +
                                                ' 1 at NextMemberRow follows.
                                                GoTo NextMemberRow

ApplyDefaultStyle:
                                                .SetCellStyle(r, currentColumnIndex, TableColumnHeaderStyle)
                                                .SetUserData(r, currentColumnIndex, myMember_holder)

NextMemberRow:
                                                r = r + 1
                                            End If
                                        Next

                                        ' After each index the column advances by n, the first
                                        ' position's property count for this index, or by n + 1.
                                        ' It is n + 1 when the index wrote properties and is
                                        ' either index 0 or follows an index that also had them,
                                        ' and n in every other case.
                                        ' PivotTable_UsedColumnsInRowHeaders grows by the same
                                        ' amount. Example: index 0 with 2 properties moves 3
                                        ' columns, a following index with 2 properties moves 3
                                        ' again, and one without properties moves 0.
                                        If myHasProperties AndAlso Not myPreviousHasProperties AndAlso MyCountMember = 0 Then
                                            currentColumnIndex = currentColumnIndex + (1 + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count)
                                            PivotTable_UsedColumnsInRowHeaders = PivotTable_UsedColumnsInRowHeaders + (1 + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count)
                                        ElseIf myHasProperties AndAlso Not myPreviousHasProperties Then
                                            currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                            PivotTable_UsedColumnsInRowHeaders = PivotTable_UsedColumnsInRowHeaders + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                        ElseIf myHasProperties Then
                                            currentColumnIndex = currentColumnIndex + (1 + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count)
                                            PivotTable_UsedColumnsInRowHeaders = PivotTable_UsedColumnsInRowHeaders + (1 + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count)
                                        ElseIf Not myHasProperties AndAlso myPreviousHasProperties Then
                                            currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                            PivotTable_UsedColumnsInRowHeaders = PivotTable_UsedColumnsInRowHeaders + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                        Else
                                            currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                            PivotTable_UsedColumnsInRowHeaders = PivotTable_UsedColumnsInRowHeaders + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                        End If

                                        ' myPosition only feeds the fallback offset, index +
                                        ' myPosition, used for a hierarchy without a pivot entry.
                                        myPosition = myPosition + myMaxDepth
                                    Next
                                End If

                            Else
                                ' Measures axis position 1 --> Rows
                                If MeasuresAxisPosition = 1 Then
                                    ' This is the same tuple-wise layout used when rows carry
                                    ' properties across several hierarchies: grid rows are
                                    ' inserted for the written non-measure members, and the column
                                    ' moves only by property counts. It applies here to
                                    ' single-hierarchy or property-free row axes.
                                    If Me.MeasurePositionInRows > 0 Then
                                        r = mvarFixedRowCount
                                        For myPositionIndex As Integer = 0 To mvarRowAxis.Positions.Count - 1
                                            myp = mvarRowAxis.Positions(myPositionIndex)
                                            currentTupleConcated = ""

                                            For MyCountMember As Integer = 0 To myp.Members.Count - 1
                                                myMaxDepth = MyCountMember + myPosition
                                                isLastNeighbouringMember = False
                                                existsAtLeastOneCollapsedMember = False

                                                Try
                                                    myMember_holder = myp.Members(MyCountMember)
                                                Catch ex As Exception
                                                End Try
                                                If myMember_holder Is Nothing Then
                                                    Continue For
                                                End If

                                                If myp.Ordinal = myMyLastMember Then
                                                    isLastNeighbouringMember = True
                                                End If

                                                If Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then
                                                    currentTupleConcated = currentTupleConcated & myMember_holder.UniqueName
                                                Else
                                                    currentTupleConcatedHasMeasureHierarchy = True
                                                End If

                                                ' As above, a repeat of the previous position's
                                                ' member writes nothing, and a repeated tuple prefix
                                                ' only moves r one row.
                                                If myp.Ordinal > 0 _
                                                        AndAlso mvarRowAxis.Positions(myp.Ordinal - 1).Members(MyCountMember).UniqueName = myMember_holder.UniqueName _
                                                        AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then

                                                ElseIf myLastParent = currentTupleConcated AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then

                                                    r = r + 1
                                                Else
                                                    If myMember_holder.LevelDepth > myMaxDepth Then
                                                        myMaxDepth = myMember_holder.LevelDepth
                                                    End If

                                                    ' Row insertion again raises mvarRowCount. The data
                                                    ' pass for non-2005 servers relies on that count
                                                    ' exceeding the position count to skip the inserted
                                                    ' rows.
                                                    If (Not isLastNeighbouringMember) AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then
                                                        .Rows.Insert(r)
                                                        mvarRowCount += 1
                                                        existsAtLeastOneCollapsedMember = True
                                                    End If

                                                    .Item(r, currentColumnIndex) = myMember_holder.Caption
                                                    If th Is Nothing Then
                                                        th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                    Else
                                                        If Not th.UniqueName.Equals(myMember_holder.LevelName) Then
                                                            th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                        End If
                                                    End If

                                                    ' The same indent rule applies: the pivot position
                                                    ' replaces the offset when present, and depth 0
                                                    ' shares the indent of depth 1.
                                                    actualLevel = myPosition + myMember_holder.LevelDepth

                                                    If Not (th Is Nothing) Then

                                                        If CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy Then
                                                            If PivotRowsHierarchiesPosition.ContainsKey(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                                                actualLevel = PivotRowsHierarchiesPosition(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper)
                                                            End If
                                                        Else
                                                            If PivotRowsHierarchiesPosition.ContainsKey(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                                                Dim backPosition As Integer = 0
                                                                If myMember_holder.LevelDepth = 0 Then
                                                                    backPosition = 1
                                                                End If

                                                                actualLevel = PivotRowsHierarchiesPosition(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) - 1 + myMember_holder.LevelDepth + backPosition
                                                            End If
                                                        End If

                                                        .Item(r, currentColumnIndex) = th.GetTokenSpace("· ") & myMember_holder.Caption

                                                        If Not MyImageList16Olap Is Nothing Then
                                                            If th.IsMeasureLevel Then

                                                                Dim mm As Server.Measure = Nothing
                                                                mm = th.MeasureFromUniqueName(myMember_holder.UniqueName)

                                                                If Not mm Is Nothing Then
                                                                    If mm.MemberExpression = "" Then
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(30))
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                    End If
                                                                Else
                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                End If

                                                            Else
                                                                If IsWithMemberPresent Then
                                                                    If QueryWithMembers(myMember_holder.UniqueName) Is Nothing Then
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(33))
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(34))
                                                                    End If
                                                                Else
                                                                    ' ImageList Expand/Collapse
                                                                    If Not isLastNeighbouringMember Then
                                                                        If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                            If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                                If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                    If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                    Else
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                    End If
                                                                                Else
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        If Not .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString()) Is Nothing Then
                                                            selectedCellStyle = .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString())
                                                        Else
                                                            selectedCellStyle = .Styles.Add(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString(), TableColumnHeaderStyle)
                                                            selectedCellStyle.ImageSpacing = 5
                                                            selectedCellStyle.Margins = New System.Drawing.Printing.Margins(14 * actualLevel, 1, 1, 1)
                                                        End If
                                                        .SetCellStyle(r, currentColumnIndex, selectedCellStyle)
                                                        .SetUserData(r, currentColumnIndex, myMember_holder)

                                                        If Not th.IsMeasureLevel Then

                                                            If Not myMember_holder.MemberProperties Is Nothing AndAlso myMember_holder.MemberProperties.Count > 0 Then

                                                                Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember_holder, th)
                                                                MP.ExtractMemberProperty()
                                                                Me.CPTableMemberProperties.Add(MP)

                                                                For t As Integer = 0 To myMember_holder.MemberProperties.Count - 1
                                                                    .Item(r, currentColumnIndex + t + 1) = myMember_holder.MemberProperties(t).Value
                                                                    .SetCellStyle(r, currentColumnIndex + t + 1, TableColumnHeaderStyle)
                                                                    .SetUserData(r, currentColumnIndex + t + 1, myMember_holder.MemberProperties(t))
                                                                Next
                                                            End If

                                                        End If

                                                    Else
                                                        .SetCellStyle(r, currentColumnIndex, TableColumnHeaderStyle)
                                                        .SetUserData(r, currentColumnIndex, myMember_holder)
                                                    End If

                                                    ' The column advance is again driven by the first
                                                    ' position's property counts and is never reset per
                                                    ' position.
                                                    currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count

                                                    If existsAtLeastOneCollapsedMember Then
                                                        r = r + 1
                                                    End If
                                                End If
                                            Next

                                            r = r + 1
                                            myPosition = 0
                                            myMaxDepth = 0
                                            myLastParent = currentTupleConcated
                                        Next
                                    Else
                                        ' This is the same hierarchy-wise layout as in the first
                                        ' family: repeats and non-final depth-0 members only move
                                        ' r, and myPosition accumulates each index's deepest level
                                        ' to push later indents right.
                                        For MyCountMember As Integer = 0 To myUsedLevelsCount - 1
                                            r = mvarFixedRowCount
                                            myMaxDepth = MyCountMember + myPosition
                                            isLastNeighbouringMember = False

                                            For Each myp In mvarRowAxis.Positions
                                                myMember_holder = myp.Members(MyCountMember)

                                                If Not myMember_holder Is Nothing Then
                                                    If myp.Ordinal = myMyLastMember Then
                                                        isLastNeighbouringMember = True
                                                    End If

                                                    If (myLastParent = myMember_holder.UniqueName AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy) _
                                                        Or (myMember_holder.LevelDepth = 0 AndAlso Not isLastNeighbouringMember AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy) Then

                                                        r = r + 1
                                                    Else
                                                        myLastParent = myMember_holder.UniqueName
                                                        If myMember_holder.LevelDepth > myMaxDepth Then
                                                            myMaxDepth = myMember_holder.LevelDepth
                                                        End If

                                                        .Item(r, currentColumnIndex) = myMember_holder.Caption
                                                        actualLevel = myPosition + myMember_holder.LevelDepth

                                                        If th Is Nothing Then
                                                            th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                        Else
                                                            If Not th.UniqueName.Equals(myMember_holder.LevelName) Then
                                                                th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                            End If
                                                        End If

                                                        If Not (th Is Nothing) Then

                                                            .Item(r, currentColumnIndex) = th.GetTokenSpace("· ") & myMember_holder.Caption

                                                            If Not MyImageList16Olap Is Nothing Then
                                                                If th.IsMeasureLevel Then

                                                                    Dim mm As Server.Measure = Nothing
                                                                    mm = th.MeasureFromUniqueName(myMember_holder.UniqueName)

                                                                    If Not mm Is Nothing Then
                                                                        If mm.MemberExpression = "" Then
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(30))
                                                                        Else
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                        End If
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                    End If

                                                                Else
                                                                    If IsWithMemberPresent Then
                                                                        If QueryWithMembers(myMember_holder.UniqueName) Is Nothing Then
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(33))
                                                                        Else
                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(34))
                                                                        End If
                                                                    ElseIf Not isLastNeighbouringMember Then
                                                                        ' ImageList Expand/Collapse
                                                                        If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                            If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                                If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                    If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                    Else
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                    End If
                                                                                Else
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            If Not .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString()) Is Nothing Then
                                                                selectedCellStyle = .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString())
                                                            Else
                                                                selectedCellStyle = .Styles.Add(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString(), TableColumnHeaderStyle)
                                                                selectedCellStyle.ImageSpacing = 5
                                                                selectedCellStyle.Margins = New System.Drawing.Printing.Margins(14 * actualLevel, 1, 1, 1)
                                                            End If
                                                            .SetCellStyle(r, currentColumnIndex, selectedCellStyle)
                                                            .SetUserData(r, currentColumnIndex, myMember_holder)

                                                            If Not th.IsMeasureLevel Then

                                                                If Not myMember_holder.MemberProperties Is Nothing AndAlso myMember_holder.MemberProperties.Count > 0 Then

                                                                    Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember_holder, th)
                                                                    MP.ExtractMemberProperty()
                                                                    Me.CPTableMemberProperties.Add(MP)

                                                                    For t As Integer = 0 To myMember_holder.MemberProperties.Count - 1
                                                                        .Item(r, currentColumnIndex + t + 1) = myMember_holder.MemberProperties(t).Value
                                                                        .SetCellStyle(r, currentColumnIndex + t + 1, TableColumnHeaderStyle)
                                                                        .SetUserData(r, currentColumnIndex + t + 1, myMember_holder.MemberProperties(t))
                                                                    Next
                                                                End If

                                                            End If

                                                        Else
                                                            .SetCellStyle(r, currentColumnIndex, TableColumnHeaderStyle)
                                                            .SetUserData(r, currentColumnIndex, myMember_holder)
                                                        End If

                                                        ' One row per written member, with no insertion.
                                                        r = r + 1
                                                    End If
                                                End If
                                            Next

                                            ' The accumulated offset and the property-count column
                                            ' step are applied once per tuple index.
                                            myPosition = myPosition + myMaxDepth
                                            currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                        Next
                                    End If

                                Else
                                    ' No Measures or Measures in Columns
                                    '---------------------------------------
                                    ' Rows grid part of the result
                                    '---------------------------------------
                                    For MyCountMember As Integer = 0 To myUsedLevelsCount - 1
                                        ' This plain top-down layout has no GoTo routing and no
                                        ' column widening. Skipped members only advance r and
                                        ' update myLastParent, and the column moves by the first
                                        ' position's property count per index. The indent offset
                                        ' is the hierarchy's pivot position when present, and
                                        ' index + myPosition otherwise.
                                        r = mvarFixedRowCount

                                        If PivotRowsHierarchiesPosition.ContainsKey(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper) Then
                                            myMaxDepth = PivotRowsHierarchiesPosition(CPRowQueryHierarchies(MyCountMember).UniqueName.ToUpper)
                                        Else
                                            myMaxDepth = MyCountMember + myPosition
                                        End If

                                        isLastNeighbouringMember = False

                                        For Each myp In mvarRowAxis.Positions
                                            myMember_holder = myp.Members(MyCountMember)

                                            If Not myMember_holder Is Nothing Then
                                                If myp.Ordinal = myMyLastMember Then
                                                    isLastNeighbouringMember = True
                                                End If

                                                ' Repeats are hidden for every index except the
                                                ' last, and depth-0 members are hidden except in the
                                                ' last position. Measure hierarchies are written on
                                                ' every row.
                                                If (myLastParent = myMember_holder.UniqueName AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy AndAlso MyCountMember <> myUsedLevelsCount - 1) _
                                                    Or (myMember_holder.LevelDepth = 0 AndAlso Not isLastNeighbouringMember AndAlso Not CPRowQueryHierarchies(MyCountMember).IsMeasureHierarchy) Then

                                                    r = r + 1
                                                    myLastParent = myMember_holder.UniqueName
                                                Else
                                                    myLastParent = myMember_holder.UniqueName
                                                    .Item(r, currentColumnIndex) = myMember_holder.Caption
                                                    actualLevel = myMaxDepth + myMember_holder.LevelDepth

                                                    If th Is Nothing Then
                                                        th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                    Else
                                                        If Not th.UniqueName.Equals(myMember_holder.LevelName) Then
                                                            th = mvarSelectedCube.LevelFromUniqueName(myMember_holder.LevelName)
                                                        End If
                                                    End If

                                                    If Not (th Is Nothing) Then

                                                        .Item(r, currentColumnIndex) = th.GetTokenSpace("· ") & myMember_holder.Caption

                                                        If Not MyImageList16Olap Is Nothing Then
                                                            If th.IsMeasureLevel Then

                                                                Dim mm As Server.Measure = Nothing
                                                                mm = th.MeasureFromUniqueName(myMember_holder.UniqueName)

                                                                If Not mm Is Nothing Then
                                                                    If mm.MemberExpression = "" Then
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(30))
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                    End If
                                                                Else
                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(31))
                                                                End If

                                                            Else
                                                                ' As in the property-aware branch, non-WITH members
                                                                ' get the expand/collapse pair when WITH members are
                                                                ' present, and WITH members get 34.
                                                                If IsWithMemberPresent Then
                                                                    If QueryWithMembers(myMember_holder.UniqueName) Is Nothing Then
                                                                        ' ImageList Expand/Collapse
                                                                        If Not isLastNeighbouringMember Then
                                                                            If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                                If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                                    If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                        If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                        Else
                                                                                            .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                        End If
                                                                                    Else
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(34))
                                                                    End If
                                                                Else
                                                                    ' ImageList Expand/Collapse
                                                                    If Not isLastNeighbouringMember Then
                                                                        If myMember_holder.LevelDepth <> CPRowQueryHierarchies(MyCountMember).Levels.Count - 1 Then
                                                                            If Not (mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember)) Is Nothing Then
                                                                                If myMember_holder.UniqueName <> mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).UniqueName Then
                                                                                    If myMember_holder.LevelDepth < mvarRowAxis.Positions(myp.Ordinal + 1).Members(MyCountMember).LevelDepth Then
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(65))
                                                                                    Else
                                                                                        .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                    End If
                                                                                Else
                                                                                    .SetCellImage(r, currentColumnIndex, MyImageList16Olap.Images(64))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        If Not .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString()) Is Nothing Then
                                                            selectedCellStyle = .Styles(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString())
                                                        Else
                                                            selectedCellStyle = .Styles.Add(TableColumnHeaderStyle.Name & "_" & actualLevel.ToString(), TableColumnHeaderStyle)
                                                            selectedCellStyle.ImageSpacing = 5
                                                            selectedCellStyle.Margins = New System.Drawing.Printing.Margins(14 * actualLevel, 1, 1, 1)
                                                        End If
                                                        .SetCellStyle(r, currentColumnIndex, selectedCellStyle)
                                                        .SetUserData(r, currentColumnIndex, myMember_holder)

                                                        If Not th.IsMeasureLevel Then

                                                            If Not myMember_holder.MemberProperties Is Nothing AndAlso myMember_holder.MemberProperties.Count > 0 Then

                                                                Dim MP As CPTableMemberProperty = New CPTableMemberProperty(myMember_holder, th)
                                                                MP.ExtractMemberProperty()
                                                                Me.CPTableMemberProperties.Add(MP)

                                                                For t As Integer = 0 To myMember_holder.MemberProperties.Count - 1
                                                                    .Item(r, currentColumnIndex + t + 1) = myMember_holder.MemberProperties(t).Value
                                                                    .SetCellStyle(r, currentColumnIndex + t + 1, TableColumnHeaderStyle)
                                                                    .SetUserData(r, currentColumnIndex + t + 1, myMember_holder.MemberProperties(t))
                                                                Next
                                                            End If

                                                        End If

                                                    Else
                                                        .SetCellStyle(r, currentColumnIndex, TableColumnHeaderStyle)
                                                        .SetUserData(r, currentColumnIndex, myMember_holder)
                                                    End If

                                                    r = r + 1
                                                End If
                                            End If
                                        Next

                                        ' myPosition only matters for hierarchies without a pivot
                                        ' entry, whose offset is index + myPosition.
                                        myPosition = myPosition + myMaxDepth
                                        currentColumnIndex = currentColumnIndex + mvarRowAxis.Positions(0).Members(MyCountMember).MemberProperties.Count
                                    Next
                                End If
                            End If

                        Catch ex As Exception
                            ' Rethrown to the outer Catch, which reports State_Error.
                            Throw
                        End Try
                    End If

                    ' remove last column border
                    If FixedColumnCount > 0 AndAlso FixedRowCount > 0 Then
                        ' Labels the last fixed row above each fixed column from the tag in the
                        ' first scrollable row. A Member gives its parent hierarchy through
                        ' GetParentHeirarchy, and a MemberProperty gives its name plus " (MP)".
                        ' The label cell is tagged with that hierarchy or property. This pass runs
                        ' only inside the row-axis block, so without row positions the label row
                        ' is not touched.
                        Dim lastFixedColumn As String = ""

                        If Not .Rows Is Nothing AndAlso .Rows.Fixed >= 1 AndAlso Not .Cols Is Nothing AndAlso mvarFixedColumnCount > 0 Then

                            For myColumn As Integer = 0 To mvarFixedColumnCount - 1

                                ' The exact GetType test means only cells tagged directly with a
                                ' Member or a MemberProperty get a label. Other fixed columns keep
                                ' their existing label.
                                If Not .GetUserData(.Rows.Fixed, myColumn) Is Nothing AndAlso .GetUserData(.Rows.Fixed, myColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    Dim fr As Microsoft.AnalysisServices.AdomdClient.Member = CType(.GetUserData(.Rows.Fixed, myColumn), Microsoft.AnalysisServices.AdomdClient.Member)
                                    Dim th0 As Server.Heirarchy = mvarSelectedCube.GetParentHeirarchy(fr)
                                    lastFixedColumn = ""
                                    If Not th0 Is Nothing Then
                                        lastFixedColumn = th0.UniqueName
                                        ' The unique name is shortened by turning "].[" into "."
                                        ' and then dropping the first and last character. Example:
                                        ' "[Product].[Category]" becomes "[Product.Category]" and
                                        ' then "Product.Category".
                                        lastFixedColumn = Replace(lastFixedColumn, "].[", ".")
                                        lastFixedColumn = lastFixedColumn.Substring(1, lastFixedColumn.Length - 2)
                                        ' The label is truncated with TableColumnHeaderLength, as
                                        ' row captions are, but only when that limit is positive.
                                        If TableColumnHeaderLength > 0 Then
                                            If lastFixedColumn.Length > TableColumnHeaderLength Then
                                                lastFixedColumn = lastFixedColumn.Substring(0, System.Math.Min(TableColumnHeaderLength, lastFixedColumn.Length)) & "..."
                                            End If
                                        End If
                                        .Item(.Rows.Fixed - 1, myColumn) = lastFixedColumn
                                        .SetUserData(.Rows.Fixed - 1, myColumn, th0)
                                        If Not MyImageList16Olap Is Nothing Then
                                            ' A hierarchy that is not its own dimension gets 48,
                                            ' 47 or 46 by HierarchyOrigin on a 2005 server, with
                                            ' 46 also for any other origin, and 11 on other
                                            ' servers. A hierarchy equal to its dimension gets 6
                                            ' for a standard dimension, 9 for a time dimension, 10
                                            ' for a measure dimension and 6 otherwise.
                                            If Not th0.UniqueName.Equals(th0.Dimension.UniqueName) Then
                                                If th0.ServerType = OlapServerType.SqlServerAnalysisService2005 Then
                                                    Select Case th0.HierarchyOrigin
                                                        Case HierarchyOriginEnum.AttributeHierarchy
                                                            .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(48))
                                                        Case HierarchyOriginEnum.UserInvisibleHierarchy
                                                            .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(47))
                                                        Case HierarchyOriginEnum.UserHierarchy
                                                            .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(46))
                                                        Case Else
                                                            .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(46))
                                                    End Select
                                                Else
                                                    .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(11))
                                                End If

                                            Else
                                                ' Comparing True with each flag makes the chain test
                                                ' the dimension flags in a fixed order: standard
                                                ' first, then time, then measure.
                                                Dim standardDimensionPos As Boolean = True
                                                If standardDimensionPos = th0.Dimension.IsStandardDimension Then
                                                    .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(6))
                                                ElseIf standardDimensionPos = th0.Dimension.IsTimeDimension Then
                                                    .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(9))
                                                ElseIf standardDimensionPos = th0.Dimension.IsMeasureDimension Then
                                                    .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(10))
                                                Else
                                                    .SetCellImage(.Rows.Fixed - 1, myColumn, MyImageList16Olap.Images(6))
                                                End If
                                            End If
                                        End If
                                    End If
                                ElseIf Not .GetUserData(.Rows.Fixed, myColumn) Is Nothing AndAlso .GetUserData(.Rows.Fixed, myColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                    Dim myProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty = CType(.GetUserData(.Rows.Fixed, myColumn), Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                                    lastFixedColumn = myProperty.Name & " (MP)"
                                    If TableColumnHeaderLength > 0 Then
                                        If lastFixedColumn.Length > TableColumnHeaderLength Then
                                            lastFixedColumn = lastFixedColumn.Substring(0, System.Math.Min(TableColumnHeaderLength, lastFixedColumn.Length)) & "..."
                                        End If
                                    End If
                                    .Item(.Rows.Fixed - 1, myColumn) = lastFixedColumn
                                    .SetUserData(.Rows.Fixed - 1, myColumn, myProperty)
                                End If
                            Next
                        End If

                    End If

                End If

                ' GetCellPropertyToDisplay picks, once for the whole cell set, which cell property
                ' GetCellValue shows for every data cell below.
                Dim myMemberProperryName As String = GetCellPropertyToDisplay(mvarCellSet)
                Dim myQueryMeasure As QueryMeasure = Nothing


                ' Each measure's cell counter is reset and MeasuresPrepare is called before any
                ' data cell is read. The data loops add to the counters through
                ' IncreaseTrueCellCount, and MeasureAverageValueCalculate runs after them.
                If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then
                    For Each myQueryMeasure In Me.QueryMeasures
                        myQueryMeasure.ResetCellCount()
                    Next
                    MeasuresPrepare()
                End If

                ' A cell set with no cells writes no data and also skips the average calculation,
                ' which sits inside the Else.
                If mvarCellSet.Cells Is Nothing Or mvarCellSet.Cells.Count = 0 Then

                Else

                    ' With no axes the cell set holds a single value, which is written to the
                    ' grid's top-left cell.
                    If mvarCellSet.Axes.Count = 0 Then
                        ' No column or Row axes
                        .Item(0, 0) = GetCellValue(mvarCellSet(0), myMemberProperryName)
                    ElseIf mvarCellSet.Axes.Count = 1 Then
                        '---------------------------------------
                        ' Rows grid part of the result
                        '---------------------------------------
                        Dim r As Integer = mvarFixedRowCount
                        ' With one axis, the grid is filled from mvarFixedRowCount for
                        ' mvarRowCount rows and mvarColumnCount columns. mvarCellSet.Item is read
                        ' by the column index alone, so every row shows the same sequence of
                        ' cells.
                        Dim c As Integer = mvarFixedColumnCount
                        Dim myCell As Cell

                        For myRowCounter As Integer = 0 To mvarRowCount - 1
                            c = mvarFixedColumnCount
                            For myIndex As Integer = 0 To mvarColumnCount - 1

                                Dim myCellStyle As CellStyle = DataStyle

                                myQueryMeasure = Nothing
                                myCell = mvarCellSet.Item(myIndex)
                                .Item(r, c) = GetCellValue(myCell, myMemberProperryName)

                                Try
                                    If Not myCell Is Nothing AndAlso Not myCell.Value Is Nothing Then
                                        ' The measure for a cell is resolved from its grid
                                        ' coordinates by GetFastQueryMeasure. A measure with a KPI
                                        ' hands the cell to SetKPI with MyImageList32KPI. Errors
                                        ' here are ignored, so one bad cell does not stop the row.
                                        myQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                        If Not myQueryMeasure Is Nothing Then

                                            myQueryMeasure.PrepareMeasureDataType(myCell)

                                        End If

                                        If Not myQueryMeasure Is Nothing AndAlso Not myQueryMeasure.KPI Is Nothing Then
                                            SetKPI(MyGridControl, myQueryMeasure, myCell, MyImageList32KPI, myCellStyle, c, r)
                                        End If

                                    End If
                                Catch ex As Exception

                                End Try

                                ' The counter is raised whenever a measure was resolved for the
                                ' cell, even if a later step inside the Try failed.
                                If Not myQueryMeasure Is Nothing Then
                                    myQueryMeasure.IncreaseTrueCellCount(0)
                                End If

                                .SetCellStyle(r, c, DataStyle)
                                .SetUserData(r, c, myCell)

                                c = c + 1
                            Next
                            r = r + 1
                        Next
                    Else

                        ' With two or more axes, the layout depends on the cube's server type.
                        ' Server types listed in neither Case write no data cells.
                        Select Case mvarSelectedCube.ServerType
                            Case OlapServerType.SqlServerAnalysisService2003, OlapServerType.SqlServerAnalysisService2008, OlapServerType.Atoti2008, OlapServerType.MSOLAP100
                                ' excel display - normal cube

                                '---------------------------------------
                                ' Rows grid part of the result
                                '---------------------------------------
                                Dim r As Integer = mvarFixedRowCount
                                Dim c As Integer = mvarFixedColumnCount
                                Dim myCell As Cell
                                ' myCellRow counts cell-set rows separately from grid rows,
                                ' because the row header pass may have inserted grid rows that
                                ' have no cell-set row.
                                Dim myCellRow As Integer = 0

                                For myRowCounter As Integer = 0 To mvarRowCount - 1
                                    c = mvarFixedColumnCount
                                    ' Rows inserted for row headers carry no measure and use no cell set row.
                                    If MeasuresAxisPosition = 1 AndAlso Not mvarRowAxis Is Nothing AndAlso mvarRowCount > mvarRowAxis.Positions.Count _
                                       AndAlso GetFastQueryMeasure(MyGridControl, r, mvarFixedColumnCount) Is Nothing Then
                                        ' A skipped row advances r but not myCellRow. Example:
                                        ' three row positions with one inserted header row give
                                        ' mvarRowCount 4, so the inserted row is passed over and
                                        ' cell-set rows 0 to 2 fill the other three grid rows.
                                        r = r + 1
                                        Continue For
                                    End If
                                    For myIndex As Integer = 0 To mvarColumnCount - 1

                                        Dim myCellStyle As CellStyle = DataStyle

                                        ' CellSet.Cells takes the column ordinal first and the row
                                        ' ordinal second.
                                        myCell = CellSet.Cells(myIndex, myCellRow)
                                        .Item(r, c) = GetCellValue(myCell, myMemberProperryName)

                                        If Not myCell Is Nothing Then
                                            myQueryMeasure = Nothing
                                            myQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                            If Not myQueryMeasure Is Nothing Then
                                                ' Each cell starts with DataStyle. It is replaced by
                                                ' "<caption>_MeasureStyle" when that style exists,
                                                ' then by GetMeasureStyle when the numeric value
                                                ' passes Applayable. For an empty value of a measure
                                                ' that has exceptions and does not exclude empty
                                                ' cells, "<caption>_MINIMUM" is used instead.
                                                If Not .Styles(myQueryMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                    myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MeasureStyle")
                                                End If

                                                myQueryMeasure.IncreaseTrueCellCount(0)

                                                ' Reading Value is tried once on its own. If that
                                                ' throws, the cell is handled as empty through
                                                ' EmptyCellStyle1 instead of failing the fill.
                                                Try
                                                    If Not myCell.Value Is Nothing Then
                                                    End If
                                                Catch ex As Exception

                                                    GoTo EmptyCellStyle1
                                                End Try

                                                If Not myCell.Value Is Nothing Then
                                                    myQueryMeasure.PrepareMeasureDataType(myCell)
                                                    If myQueryMeasure.IsNumeric Then
                                                        If IsNumeric(myCell.Value) Then
                                                            If myQueryMeasure.Applayable(CDbl(myCell.Value)) Then
                                                                myCellStyle = GetMeasureStyle(MyGridControl, myQueryMeasure, CDbl(myCell.Value))
                                                            End If
                                                        Else
                                                            ' A numeric measure that receives a non-numeric
                                                            ' value is marked IsFailedMeasure and keeps the
                                                            ' style chosen so far.
                                                            myQueryMeasure.IsFailedMeasure = True
                                                        End If
                                                    End If

                                                Else
EmptyCellStyle1:
                                                    If myQueryMeasure.IsExceptionDefined AndAlso Not myQueryMeasure.ExcludeEmptyCells Then

                                                        ' control that the blank style exists
                                                        If Not .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                            myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The chosen style, and the Cell object as user data, are
                                        ' set whether or not a measure was found.
                                        .SetCellStyle(r, c, myCellStyle)
                                        .SetUserData(r, c, myCell)

                                        c = c + 1
                                    Next
                                    r = r + 1
                                    myCellRow = myCellRow + 1
                                Next

                            ' On 2005 servers, the KPI path requires IsKPIdefined and both KPI
                            ' image lists. Otherwise the no-KPI layouts below are used.
                            Case OlapServerType.SqlServerAnalysisService2005
                                If IsKPIdefined AndAlso Not MyImageList16KPI Is Nothing AndAlso Not MyImageList32KPI Is Nothing Then
                                    '---------------------------------------
                                    ' Rows grid part of the result
                                    '---------------------------------------
                                    Dim r As Integer = mvarFixedRowCount
                                    Dim c As Integer = mvarFixedColumnCount
                                    Dim myCell As Cell

                                    For myRowCounter As Integer = 0 To mvarRowCount - 1
                                        c = mvarFixedColumnCount
                                        For myIndex As Integer = 0 To mvarColumnCount - 1

                                            Dim myCellStyle As CellStyle = DataStyle

                                            ' Here the cell-set row is the loop counter itself.
                                            ' Inserted header rows are not skipped, unlike on the
                                            ' path for the other server types.
                                            myCell = CellSet.Cells(myIndex, myRowCounter)
                                            .Item(r, c) = GetCellValue(myCell, myMemberProperryName)

                                            If Not myCell Is Nothing Then
                                                myQueryMeasure = Nothing
                                                myQueryMeasure = GetFastQueryMeasure(MyGridControl, r, c)
                                                If Not myQueryMeasure Is Nothing Then
                                                    If Not .Styles(myQueryMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                        myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MeasureStyle")
                                                    End If

                                                    myQueryMeasure.IncreaseTrueCellCount(0)

                                                    Try
                                                        If Not myCell.Value Is Nothing Then
                                                        End If
                                                    Catch ex As Exception

                                                        GoTo EmptyCellStyle2
                                                    End Try

                                                    If Not myCell.Value Is Nothing Then
                                                        myQueryMeasure.PrepareMeasureDataType(myCell)
                                                        If myQueryMeasure.IsNumeric Then
                                                            ' A numeric measure with a KPI is styled by SetKPI.
                                                            ' Only numeric measures without a KPI go through
                                                            ' Applayable and GetMeasureStyle.
                                                            If Not myQueryMeasure.KPI Is Nothing Then
                                                                SetKPI(MyGridControl, myQueryMeasure, myCell, MyImageList32KPI, myCellStyle, c, r)
                                                            Else
                                                                If myQueryMeasure.IsNumeric Then
                                                                    If IsNumeric(myCell.Value) Then
                                                                        If myQueryMeasure.Applayable(CDbl(myCell.Value)) Then
                                                                            myCellStyle = GetMeasureStyle(MyGridControl, myQueryMeasure, CDbl(myCell.Value))
                                                                        End If
                                                                    Else
                                                                        myQueryMeasure.IsFailedMeasure = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Else
EmptyCellStyle2:
                                                        If myQueryMeasure.IsExceptionDefined AndAlso Not myQueryMeasure.ExcludeEmptyCells Then

                                                            ' control that the blank style exists
                                                            If Not .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            .SetCellStyle(r, c, myCellStyle)
                                            .SetUserData(r, c, myCell)

                                            c = c + 1
                                        Next
                                        r = r + 1
                                    Next
                                Else
                                    ' Excel Display - No KPI
                                    Dim newExcelCol As Boolean = False
                                    '---------------------------------------
                                    ' Rows grid part of the result
                                    '---------------------------------------
                                    Dim r1 As Integer = mvarFixedRowCount
                                    Dim c As Integer
                                    Dim myCell As Cell
                                    Dim myMemberPropNameHolder As String
                                    Dim InternalCounterCol As Integer = 0
                                    Dim InternalCounterCol2 As Integer = -1
                                    Dim myCellStyle As CellStyle

                                    ' The no-KPI layout runs row by row when measures are not on
                                    ' axis 0. When measures are on axis 0 it runs column by column
                                    ' and takes each column's measure from its first data row.
                                    If MeasuresAxisPosition <> 0 Then
                                        For InternalCounterRow As Integer = 0 To mvarRowCount - 1
                                            c = mvarFixedColumnCount
                                            newExcelCol = False
                                            ' InternalCounterCol2 is the cell-set row. It is
                                            ' raised at the start of every grid row and lowered
                                            ' again when the row has no measure at its first data
                                            ' column, so such rows use no cell-set row.
                                            InternalCounterCol2 = InternalCounterCol2 + 1
                                            myQueryMeasure = Nothing
                                            ' The whole row is styled with the measure found at
                                            ' its first data column.
                                            myQueryMeasure = GetFastQueryMeasure(MyGridControl, r1, mvarFixedColumnCount)

                                            If myQueryMeasure Is Nothing Then
                                                r1 = r1 + 1
                                                InternalCounterCol2 = InternalCounterCol2 - 1
                                                Continue For
                                            End If

                                            For myIndex As Integer = 0 To mvarColumnCount - 1
                                                myCellStyle = DataStyle
                                                myCell = CellSet.Cells(myIndex, InternalCounterCol2)

                                                If Not myCell Is Nothing Then
                                                    If Not myQueryMeasure Is Nothing Then

                                                        If Not .Styles(myQueryMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                            myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MeasureStyle")
                                                        End If

                                                        myQueryMeasure.IncreaseTrueCellCount(0)

                                                        Try
                                                            If Not myCell.Value Is Nothing Then
                                                            End If
                                                        Catch ex As Exception

                                                            GoTo EmptyCellStyle3

                                                        End Try

                                                        If Not myCell.Value Is Nothing Then
                                                            myQueryMeasure.PrepareMeasureDataType(myCell)
                                                            If myQueryMeasure.IsNumeric Then
                                                                If IsNumeric(myCell.Value) Then
                                                                    If myQueryMeasure.Applayable(CDbl(myCell.Value)) Then
                                                                        myCellStyle = GetMeasureStyle(MyGridControl, myQueryMeasure, CDbl(myCell.Value))
                                                                    End If
                                                                Else
                                                                    myQueryMeasure.IsFailedMeasure = True
                                                                End If
                                                            End If

                                                        Else
EmptyCellStyle3:
                                                            If myQueryMeasure.IsExceptionDefined AndAlso Not myQueryMeasure.ExcludeEmptyCells Then
                                                                ' control that the blank style exists
                                                                If Not .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                    myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM")
                                                                End If
                                                            End If

                                                        End If
                                                    Else
                                                        newExcelCol = True
                                                    End If
                                                End If

                                                ' The style is always set, but the value and tag are
                                                ' written only when a measure was resolved.
                                                .SetCellStyle(r1, c, myCellStyle)
                                                If Not myQueryMeasure Is Nothing Then
                                                    .SetUserData(r1, c, myCell)
                                                    .Item(r1, c) = GetCellValue(myCell, myMemberProperryName)
                                                End If

                                                'CELL CAPTION
                                                c = c + 1
                                            Next
                                            r1 = r1 + 1
                                        Next

                                        myMemberPropNameHolder = ""

                                    Else
                                        ' In the column-by-column fill, r1 restarts at
                                        ' mvarFixedRowCount for each column, and the measure found
                                        ' in the column's first data row styles every cell in that
                                        ' column. Columns without a measure get their values,
                                        ' DataStyle and tags only.
                                        c = mvarFixedColumnCount

                                        Dim UnitLoopsX As DbType = DbType.AnsiString

                                        Try
                                            'FOR EACH COLUMN
                                            For myIndex As Integer = 0 To mvarColumnCount - 1

                                                r1 = mvarFixedRowCount
                                                myQueryMeasure = Nothing

                                                myQueryMeasure = GetFastQueryMeasure(MyGridControl, r1, c)

                                                myCellStyle = DataStyle
                                                If Not myQueryMeasure Is Nothing Then

                                                    ' FOR EACH ROW
                                                    For InternalCounterRow As Integer = 0 To mvarRowCount - 1
                                                        myCell = CellSet.Cells(myIndex, InternalCounterRow)
                                                        .Item(r1, c) = GetCellValue(myCell, myMemberProperryName)

                                                        If Not myCell Is Nothing Then
                                                            ' Each step for a cell sits in its own Try. A
                                                            ' failure in counting, typing or styling leaves the
                                                            ' cell with the style chosen so far, and the loop
                                                            ' continues. An exception outside those blocks stops
                                                            ' the remaining columns without reporting.
                                                            Try
                                                                myQueryMeasure.IncreaseTrueCellCount(0)
                                                            Catch ex As Exception

                                                            End Try

                                                            Try
                                                                If Not myCell.Value Is Nothing Then

                                                                End If
                                                            Catch ex As Exception

                                                                GoTo EmptyCellStyle4

                                                            End Try

                                                            If Not myCell.Value Is Nothing Then

                                                                Try
                                                                    myQueryMeasure.PrepareMeasureDataType(myCell)
                                                                Catch ex As Exception

                                                                End Try

                                                                Try
                                                                    If myQueryMeasure.IsNumeric Then
                                                                        If IsNumeric(myCell.Value) Then
                                                                            If myQueryMeasure.Applayable(CDbl(myCell.Value)) Then
                                                                                myCellStyle = GetMeasureStyle(MyGridControl, myQueryMeasure, CDbl(myCell.Value))
                                                                            End If
                                                                        Else
                                                                            myQueryMeasure.IsFailedMeasure = True
                                                                        End If
                                                                    End If
                                                                Catch ex As Exception

                                                                End Try

                                                            Else
EmptyCellStyle4:
                                                                If myQueryMeasure.IsExceptionDefined Then
                                                                    If Not myQueryMeasure.ExcludeEmptyCells Then
                                                                        ' control that the blank style exists
                                                                        If Not .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                            myCellStyle = .Styles(myQueryMeasure.MeasureCaption & "_MINIMUM")
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                        End If
                                                        .SetCellStyle(r1, c, myCellStyle)
                                                        .SetUserData(r1, c, myCell)
                                                        r1 = r1 + 1
                                                    Next
                                                Else
                                                    For InternalCounterRow As Integer = 0 To mvarRowCount - 1
                                                        myCell = CellSet.Cells(myIndex, InternalCounterRow)
                                                        .Item(r1, c) = GetCellValue(myCell, myMemberProperryName)
                                                        .SetCellStyle(r1, c, myCellStyle)
                                                        .SetUserData(r1, c, myCell)
                                                        r1 = r1 + 1
                                                    Next
                                                End If
                                                c = c + 1
                                            Next
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                        End Select

                    End If

                    ' Averages are computed once all cells have been counted, and only for
                    ' measures flagged as numeric.
                    For Each myIteratingMeasure As QueryMeasure In Me.QueryMeasures
                        If myIteratingMeasure.IsNumeric Then
                            myIteratingMeasure.MeasureAverageValueCalculate(0)
                        End If
                    Next
                End If


                If .Rows.Fixed > 0 AndAlso mvarFixedColumnCount > 0 Then
                    ' The top-left corner block, covering all fixed rows by all fixed columns, is
                    ' given TableRowHeaderStyle unless its StyleNew already equals that style.
                    Dim myCellRange As CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, mvarFixedColumnCount - 1)

                    If Not myCellRange.StyleNew.Equals(TableRowHeaderStyle) Then
                        myCellRange.Style = TableRowHeaderStyle
                    End If
                End If

                Dim myLastFixedColumn As String = ""


                ' Sorting is switched off for the pivot, in line with the sorted-column reset at
                ' the start. After AllowMerge, each fixed column and fixed row is flagged
                ' AllowMerging, so equal neighbouring header captions, such as the repeated band
                ' captions of the column pass, are eligible to merge.
                .AllowSorting = AllowSortingEnum.None

                AllowMerge(MyGridControl)

                Dim myMergeIndex As Integer
                For myMergeIndex = 0 To mvarFixedColumnCount - 1
                    .Cols.Item(myMergeIndex).AllowMerging = True
                Next myMergeIndex
                For myMergeIndex = 0 To .Rows.Fixed - 1
                    .Rows.Item(myMergeIndex).AllowMerging = True
                Next myMergeIndex

            End With

            ' State_Ready is raised only when every step above has finished or had its error
            ' caught locally.
            Me.OnPropertyChanged(PropertyEnum.State_Ready, Nothing)

        Catch ex As Exception

            ' Any exception that reaches this point is wrapped as a critical processing
            ' ApplicationError, kept in mvarLastError and sent with State_Error. The method then
            ' continues with the lines after the Try.
            mvarLastError = New ApplicationError(ErrorTypeEnum.Processing, ErrorSeverityEnum.Critic, ex, "QueryResult")
            Me.OnPropertyChanged(PropertyEnum.State_Error, CObj(mvarLastError))

        End Try

        ' These lines run after success and after failure alike: the sum counters are zeroed and
        ' the results mode is stored.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0
        mvarResultsMode = MyResultsModeEnum

        ' Elapsed ticks are in 100-nanosecond units, so dividing by 10,000,000 gives seconds.
        ' Example: 25,000,000 ticks give 2.5.
        mvarQueryDisplayTime = (Now.Ticks - mvarQueryDisplayTime) / 10000000.0#
    End Sub

#End Region

End Class


End Namespace
