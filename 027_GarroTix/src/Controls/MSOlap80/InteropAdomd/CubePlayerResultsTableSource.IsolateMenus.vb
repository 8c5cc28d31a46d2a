' Builds context-menu trees of "best" and "worst" choices for a grid cell. Each tree holds two
' groups, and each group offers the counts 5, 10, 15, 20 and 25 plus a "more options" entry.
' PrepareDescendantMembersExtendedFast reads the cell under the mouse through mvarMouseRow,
' mvarMouseCol, GridQueryControl and QueryTableResult. For each drill-down member, it builds one
' submenu with an entry for the member itself and one entry per deeper level, and it calls the
' member and descendant-level builders to fill them. The builders come in pairs: one overload
' takes a QueryTableCell and a QueryMeasure, the other takes a raw AdomdClient Cell and wires the
' "Fast" click handlers. Every leaf item carries the cell in its Tag, and level group headers
' carry the Level, so a handler can recover both from the clicked item. Every method swallows its
' exceptions, which leaves the menu partly built.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

        ''' <summary>
        ''' Rebuilds menuDrillDownMemberExtended for the cell at the current mouse position. The
        ''' mouse row and column must already be set, because the measure and drill-down elements
        ''' are looked up from them and not from MyCell.
        ''' </summary>
        Protected Overrides Sub PrepareDescendantMembersExtendedFast(ByRef MyCell As Object)
            Try
                ' The menu is emptied before any early exit, so items from an earlier cell never
                ' remain. Any rejected input leaves the menu empty rather than stale.
                Me.menuDrillDownMemberExtended.DropDownItems.Clear()
                If MyCell Is Nothing Then Exit Sub
                ' The type must match Cell exactly; a subclass of Cell is rejected here.
                If Not MyCell.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then Exit Sub
                Dim MyOlapCell As Microsoft.AnalysisServices.AdomdClient.Cell = CType(MyCell, Microsoft.AnalysisServices.AdomdClient.Cell)
                If MyOlapCell Is Nothing Then Exit Sub
                Dim MyQueryMeasure As QueryMeasure = Nothing
                ' If no measure resolves at the mouse position, the method stops and builds no
                ' menu.
                MyQueryMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, mvarMouseRow, mvarMouseCol)
                If MyQueryMeasure Is Nothing Then Exit Sub
                ' These are the members on the cell's axes that can be drilled into; an empty
                ' collection also ends the method with no menu.
                Dim MyDrillDownElements As QueryAdomdCellMembers = QueryTableResult.GetFastDrillDownElements(GridQueryControl, mvarMouseRow, mvarMouseCol, Nothing)
                If MyDrillDownElements Is Nothing Then Exit Sub
                If MyDrillDownElements.Count <= 0 Then Exit Sub

                For Each MyMemberSet As Microsoft.AnalysisServices.AdomdClient.Member In MyDrillDownElements
                    Dim MyLevel As Level = Nothing
                    ' The member's level is found by its unique level name in the selected cube,
                    ' so the member's level must exist in that cube.
                    MyLevel = QueryTableResult.SelectedCube.LevelFromUniqueName(MyMemberSet.LevelName)
                    ' A member is skipped when its level is unknown, when it has no children, or
                    ' when its level is the last one. In each of those cases there is nothing
                    ' below it to isolate.
                    If MyLevel Is Nothing OrElse MyMemberSet.ChildCount <= 0 OrElse MyLevel.NextLevel Is Nothing Then Continue For

                    ' The top item shows the member caption with image 33. Its Tag holds the
                    ' member, so the member can be read back from the menu.
                    Dim MyMainMenuItem As ToolStripMenuItem = New ToolStripMenuItem(MyMemberSet.Caption, ImageList16Olap.Images.Item(33))
                    MyMainMenuItem.Tag = MyMemberSet

                    ' Moves to the level directly below the member before the loop, so the loop
                    ' lists only the levels deeper than the member.
                    MyLevel = MyLevel.NextLevel
                    ' The first child entry repeats the member caption and holds the member-scoped
                    ' best/worst groups, built from the raw cell.
                    Dim MyDrillDownMenuItem As ToolStripMenuItem = New ToolStripMenuItem(MyMemberSet.Caption, ImageList16Olap.Images.Item(33))
                    MyDrillDownMenuItem.Tag = MyMemberSet
                    PrepareIsolateMemberMenus(MyOlapCell, MyDrillDownMenuItem)
                    MyMainMenuItem.DropDownItems.Add(MyDrillDownMenuItem)
                    ' The separator divides the member's own entry from the per-level entries that
                    ' follow. For example, a member with two deeper levels B and C yields the
                    ' entries member, separator, B, C.
                    MyMainMenuItem.DropDownItems.Add(New ToolStripSeparator())

                    ' Walks down the hierarchy one level at a time and adds one entry per level
                    ' until NextLevel is Nothing. The loop therefore always ends, as long as the
                    ' chain of levels does.
                    Do While Not MyLevel Is Nothing
                        ' The icon is chosen from the level's depth through IconHelper, so deeper
                        ' levels can show different images.
                        MyDrillDownMenuItem = New ToolStripMenuItem(MyLevel.Caption, ImageList16Olap.Images.Item(IconHelper.GetLevelIconIndex(MyLevel.Depth)))
                        MyDrillDownMenuItem.Tag = MyMemberSet
                        ' Each level entry gets its own best/worst groups, scoped to that level.
                        ' The groups are tagged with the level, and their leaves are tagged with
                        ' the cell.
                        PrepareIsolateDecendantLevelMenus(MyOlapCell, MyDrillDownMenuItem, MyLevel)
                        MyMainMenuItem.DropDownItems.Add(MyDrillDownMenuItem)
                        ' Both branches together amount to moving to NextLevel. The Nothing branch
                        ' is the loop's exit.
                        If Not MyLevel.NextLevel Is Nothing Then
                            MyLevel = MyLevel.NextLevel
                        Else
                            MyLevel = Nothing
                        End If
                    Loop
                    ' The member item is attached only after its submenu is complete. An exception
                    ' partway through drops that member and every member after it, but keeps those
                    ' already added.
                    Me.menuDrillDownMemberExtended.DropDownItems.Add(MyMainMenuItem)

                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Builds the best/worst level groups for the query-table path. Each group header is tagged
        ''' with MyLevel, and each leaf is tagged with MyTableCell. All leaves in a group share one
        ''' handler, so the handler must tell the counts apart by the item's Text.
        ''' </summary>
        Private Overloads Sub PrepareIsolateLevelMenus(ByRef MyTableCell As QueryTableCell, ByRef MyMeasure As QueryMeasure, ByRef MyMenu As ToolStripMenuItem, ByRef MyLevel As Level)
            Try
                ' The "best" header is added to MyMenu before its children. If a later line
                ' throws, a partly filled group stays visible.
                Dim GBMenu As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
                GBMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(GBMenu)
                Dim _Item As ToolStripMenuItem

                ' The caption "5" is the only thing that separates this item from its siblings.
                ' Changing the caption changes what the shared handler sees.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                ' "More options" uses the same handler as the numeric items. The handler has to
                ' recognise this caption as distinct from a count.
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)

                ' The "worst" group reuses the GBMenu variable, so the first group must be fully
                ' filled before this reassignment.
                GBMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
                GBMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(GBMenu)
                ' The worst leaves mirror the best leaves, with the same counts, separator and
                ' handler-per-group pattern. Only the handler differs.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Same layout as the query-table overload, but the leaves carry a raw AdomdClient Cell.
        ''' They are wired to the Fast handlers, which must expect a Cell in Tag and a Level in the
        ''' parent's Tag.
        ''' </summary>
        Private Overloads Sub PrepareIsolateLevelMenus(ByRef MyTableCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByRef MyMenu As ToolStripMenuItem, ByRef MyLevel As Level)
            Try
                Dim GBMenu As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
                GBMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(GBMenu)
                Dim _Item As ToolStripMenuItem

                ' Every leaf in this group points to OnIsolateLevelBestFast. The count comes only
                ' from the caption.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateLevelBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateLevelBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateLevelBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateLevelBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateLevelBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                ' The "more options" entry goes after the separator and shares the best handler.
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateLevelBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)

                ' Second group, built in the same order as the first. It holds five counts, a
                ' separator, then "more options", for seven entries per group.
                GBMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
                GBMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(GBMenu)
                ' The worst leaves go to OnIsolateLevelWorstFast and carry the same cell as the
                ' best leaves.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateLevelWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateLevelWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateLevelWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateLevelWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateLevelWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateLevelWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Member-scoped variant for the query-table path. Unlike the level builders, the group
        ''' headers get no Tag, so a handler can only learn the scope from the leaf's cell and from
        ''' which handler it is.
        ''' </summary>
        Private Overloads Sub PrepareIsolateMemberMenus(ByRef MyTableCell As QueryTableCell, ByRef MyMeasure As QueryMeasure, ByRef MyMenu As ToolStripMenuItem)
            Try
                Dim GBMenu As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
                ' The header is attached before it is filled. If an exception occurs, an empty or
                ' partial "best" group remains.
                MyMenu.DropDownItems.Add(GBMenu)
                Dim _Item As ToolStripMenuItem

                ' Each leaf shares OnIsolateMemberBest, and MyTableCell is its only context.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateMemberBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateMemberBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateMemberBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateMemberBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateMemberBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateMemberBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)

                ' The header is untagged, as in the best group; the worst choices differ only by
                ' their handler.
                GBMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
                MyMenu.DropDownItems.Add(GBMenu)
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateMemberWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateMemberWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateMemberWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateMemberWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateMemberWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateMemberWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Raw-cell counterpart of the member builder, called by
        ''' PrepareDescendantMembersExtendedFast for each member's first submenu entry. Its leaves
        ''' go to the Fast member handlers.
        ''' </summary>
        Private Overloads Sub PrepareIsolateMemberMenus(ByRef MyTableCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByRef MyMenu As ToolStripMenuItem)
            Try
                Dim GBMenu As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
                MyMenu.DropDownItems.Add(GBMenu)
                Dim _Item As ToolStripMenuItem

                ' The Tag is the AdomdClient Cell passed in, so the member handler receives the
                ' same cell object for every count.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateMemberBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateMemberBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateMemberBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateMemberBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateMemberBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                ' "More options" closes the best group and is handled by the same Fast handler as
                ' the counts.
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateMemberBestFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)

                ' The worst group follows the same seven-entry layout.
                GBMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
                MyMenu.DropDownItems.Add(GBMenu)
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateMemberWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateMemberWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateMemberWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateMemberWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateMemberWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateMemberWorstFast)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds the descendant-level groups for the query-table path. It mirrors
        ''' PrepareIsolateLevelMenus, with the headers tagged with MyLevel and the leaves tagged
        ''' with MyTableCell, but the leaves go to the descendant-level handlers.
        ''' </summary>
        Private Overloads Sub PrepareIsolateDecendantLevelMenus(ByRef MyTableCell As QueryTableCell, ByRef MyMeasure As QueryMeasure, ByRef MyMenu As ToolStripMenuItem, ByRef MyLevel As Level)
            Try
                ' The Level tag on the header lets a handler find which level is meant by reading
                ' the clicked leaf's owner item.
                Dim GBMenu As ToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_BEST)
                GBMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(GBMenu)
                Dim _Item As ToolStripMenuItem

                ' All five count items and the options entry share OnIsolateDescendantLevelBest,
                ' so the caption decides the count.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateDescendantLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateDescendantLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateDescendantLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateDescendantLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateDescendantLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateDescendantLevelBest)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)

                ' Second header, again tagged with the same level, so both groups resolve to the
                ' same level in their handlers.
                GBMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_WORST)
                GBMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(GBMenu)
                ' The worst leaves carry the same cell and differ from the best leaves only by
                ' handler.
                _Item = New ToolStripMenuItem("5", Nothing, AddressOf OnIsolateDescendantLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("10", Nothing, AddressOf OnIsolateDescendantLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("15", Nothing, AddressOf OnIsolateDescendantLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("20", Nothing, AddressOf OnIsolateDescendantLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                _Item = New ToolStripMenuItem("25", Nothing, AddressOf OnIsolateDescendantLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
                GBMenu.DropDownItems.Add(New ToolStripSeparator)
                ' The final "more options" entry completes the worst group. Every header in this
                ' file ends with this same entry after a separator.
                _Item = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf OnIsolateDescendantLevelWorst)
                _Item.Tag = MyTableCell
                GBMenu.DropDownItems.Add(_Item)
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Namespace
