' Fills the shared popup menu with filter, isolate, push-to-filter and drill submenus, built from
' OLAP members, after a mouse-up on a full chart point or on a full legend entry. Both handlers
' first clear the same submenu fields, then make one menu item per member and store that member in
' the item's Tag so the click handler can recover it. They then append each non-empty submenu to
' PopupMenu in a fixed order, with separators between groups. A "More Options" entry is added only
' when a submenu holds at least two entries. The culture field and the localization resource
' culture are shared and set on first use by either handler.
#Region "Imports"

Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Imports C1.Win.C1Chart
Imports C1.C1PrintDocument

Imports GarroTix.Common
Imports GarroTix.Common.Resources

Imports GarroTix.CP3.Addin.Common

Imports System.Drawing

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Controls
Imports GarroTix.Controls.CommonLocalization
Imports GarroTix.Controls.CubePlayerLocalization
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    ''' <summary>
    ''' This is the source for the 2D Chart
    ''' </summary>
    Partial Public Class CubePlayerResultsGraph2DSource
        Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource

#Region "Menu"

        ''' <summary>
        ''' Refreshes the menu for a full plot
        ''' </summary>
        Private Sub OnFullMouseUp(ByRef MyGraphControl As C1Chart, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' Builds the menu for the point at MyRow/MyColumn. The members come from
            ' QueryTableResult for that cell, and nothing is changed when it returns no members.
            ' Each member always gets a filter, an isolate and a push-to-filter entry. It gets
            ' drill-down entries only when it has children, and drill-up entries only when its
            ' level depth is above zero. For example, member A (3 children, depth 1) and member B
            ' (no children, depth 0) give filter {A,B}, isolate {A,B}, push {A,B}, and one A entry
            ' in each drill submenu.
            Dim MyMemberAux As QueryTableParserMember
            Dim MyQueryTableParserMember As QueryTableParserMembers
            Dim MyMenuItem As ToolStripMenuItem
            Dim i As Integer
            Dim j As Integer
            Dim ex As Exception

            Dim MyQueryTableParserDrillElement As QueryTableParserMembers = Nothing

            ' The third argument is set to Nothing before the call, and only the returned
            ' collection is used below. The drill-cell and More Options items carry that whole
            ' collection in their Tag.
            MyQueryTableParserMember = QueryTableResult.GetDrillElementsForFullDisplay(MyRow, MyColumn, MyQueryTableParserDrillElement)

            ' Returning early on Nothing or an empty collection leaves every submenu and PopupMenu
            ' as the previous call left them.
            If (MyQueryTableParserMember IsNot Nothing) AndAlso (MyQueryTableParserMember.Count > 0) Then

                ' The submenu objects are fields that are reused across clicks, so they are
                ' emptied first. Without this, the entries from earlier clicks would pile up with
                ' the new ones.
                Me.menuDrillDownCell.DropDownItems.Clear()
                Me.menuDrillDownSet.DropDownItems.Clear()
                Me.menuDrillDownLevel.DropDownItems.Clear()
                Me.menuDrillDownLevelExtended.DropDownItems.Clear()
                Me.menuDrillDownMember.DropDownItems.Clear()
                Me.menuDrillDownMemberExtended.DropDownItems.Clear()

                Me.menuDrillUpCell.DropDownItems.Clear()
                Me.menuDrillUpSet.DropDownItems.Clear()
                Me.menuDrillUpMember.DropDownItems.Clear()

                ' Push-to-filter is cleared and refilled only in this handler. The legend handler
                ' does not offer it.
                Me.menuFilter.DropDownItems.Clear()
                Me.menuIsolate.DropDownItems.Clear()
                Me.menuPushToFilter.DropDownItems.Clear()

                ' The culture is set only once, on the first call, and is then shared with the
                ' legend handler. The second assignment replaces the current culture, and that
                ' result becomes the culture of the localization resources used for the More
                ' Options captions.
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture

                    mvarCulture = CultureInfo.CreateSpecificCulture("")

                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                End If

                ' Both dashboard flags must be true to get the alternative push-to-filter icon.
                ' Otherwise the default image index is used.
                If (QueryTableResult.IsItDashboard = True) AndAlso _
                    (QueryTableResult.IsItDAmode = True) Then

                    menuPushToFilter.Image = ImageList16.Images.Item(206)
                Else

                    menuPushToFilter.Image = ImageList16.Images.Item(11)
                End If

                ' Each entry keeps its member in Tag. The click handlers named in the constructor
                ' use that Tag to know which member was chosen, so a new item must set Tag the
                ' same way.
                For Each MyMemberAux In MyQueryTableParserMember
                    MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.OnMenuPushToFilter)
                    MyMenuItem.Tag = MyMemberAux
                    menuPushToFilter.DropDownItems.Add(MyMenuItem)

                    MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.OnFilterMember)
                    MyMenuItem.Tag = MyMemberAux
                    menuFilter.DropDownItems.Add(MyMenuItem)

                    MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.OnIsolateMember)
                    MyMenuItem.Tag = MyMemberAux
                    menuIsolate.DropDownItems.Add(MyMenuItem)

                    'If there is at least one child member, drill down options are available
                    If MyMemberAux.ChildCount > 0 Then

                        ' The drill-down set entry uses the member caption and the set icon. It is
                        ' then passed to PrepareSetDescendantLevels together with its member.
                        MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.DrillDownSet), AddressOf Me.DrillDownSetMenuClicked)
                        MyMenuItem.Tag = MyMemberAux
                        menuDrillDownSet.DropDownItems.Add(MyMenuItem)

                        Me.PrepareSetDescendantLevels(MyMemberAux, MyMenuItem)

                        ' The level entry is captioned with the member's level caption, not the
                        ' member caption. Its icon index comes from the level depth, so members on
                        ' different levels get different icons.
                        MyMenuItem = New ToolStripMenuItem(MyMemberAux.LevelCaption, ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(MyMemberAux.LevelDepth)), AddressOf Me.DrillDownLevelMenuClicked)
                        MyMenuItem.Tag = MyMemberAux
                        menuDrillDownLevel.DropDownItems.Add(MyMenuItem)

                        MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.DrillDownMemberMenuClicked)
                        MyMenuItem.Tag = MyMemberAux
                        menuDrillDownMember.DropDownItems.Add(MyMenuItem)

                        ' PrepareDescendantLevels receives the member-drill entry just created,
                        ' not the top submenu.
                        Me.PrepareDescendantLevels(MyMemberAux, MyMenuItem)
                    End If

                    'If is not top level, drill up options are available
                    If MyMemberAux.LevelDepth > 0 Then

                        ' Drill-up set is offered for every member below the top level (depth
                        ' above 0), whatever its parent is.
                        MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.DrillDownSet), AddressOf Me.DrillUpSetMenuClicked)
                        MyMenuItem.Tag = MyMemberAux
                        menuDrillUpSet.DropDownItems.Add(MyMenuItem)

                        ' When the parent unique name equals the hierarchy unique name, the member
                        ' gets drill-up set but no drill-up member entry. A depth-1 member
                        ' directly under its hierarchy therefore appears in only one drill-up
                        ' submenu.
                        If (MyMemberAux.GetParentMemberUniqueName().Equals(MyMemberAux.HierarchyUniqueName) = False) Then

                            MyMenuItem = New ToolStripMenuItem(MyMemberAux.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.DrillUpMemberMenuClicked)
                            MyMenuItem.Tag = MyMemberAux
                            menuDrillUpMember.DropDownItems.Add(MyMenuItem)
                        End If
                    End If
                Next

                ' Adds a separator and then per-member "More Options" entries to the filter
                ' submenu. Any exception raised while doing so is caught and discarded, and
                ' PopupMenu.Items.Add is then skipped, so the filter submenu is not shown.
                If menuFilter.DropDownItems.Count > 0 Then
                    Try
                        menuFilter.DropDownItems.Add(New ToolStripSeparator())

                        ' A VB For loop computes its upper bound once, before the first pass, so
                        ' items added inside the loop are not visited again. The bound comes from
                        ' the isolate submenu, which holds only the member entries at this point,
                        ' so the index never reaches the separator just added to the filter
                        ' submenu.
                        For j = 0 To menuIsolate.DropDownItems.Count - 1
                            If menuFilter.DropDownItems(j).GetType Is GetType(ToolStripSeparator) = False Then
                                ' The caption is the localized More Options text, a dash and the
                                ' member caption, for example "More Options - A". The member comes
                                ' from the isolate entry at the same index, and the Tag comes from
                                ' the filter entry at that index. Both were added in the same loop
                                ' pass, so they hold the same member.
                                MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & DirectCast(menuIsolate.DropDownItems(j).Tag, QueryTableParserMember).Caption, Nothing, AddressOf OnFilterMemberMoreOptions)
                                MyMenuItem.Tag = DirectCast(menuFilter.DropDownItems(j).Tag, QueryTableParserMember)
                                menuFilter.DropDownItems.Add(MyMenuItem)
                            End If
                        Next

                        ' A separator goes before the filter submenu so that it opens a new group
                        ' in PopupMenu.
                        PopupMenu.Items.Add(New ToolStripSeparator())
                        PopupMenu.Items.Add(menuFilter)

                    Catch ex
                    End Try
                End If

                ' Same More Options build for the isolate submenu, except that no separator is
                ' placed in PopupMenu before it. Isolate therefore sits in the same group as
                ' filter.
                If menuIsolate.DropDownItems.Count > 0 Then
                    Try
                        menuIsolate.DropDownItems.Add(New ToolStripSeparator())

                        ' The separator is added before the bound is computed, so the bound
                        ' includes it. With members A and B the count is 3, and i runs from 0 to
                        ' 2. The entry at index 2 is the separator and the type test skips it, so
                        ' the submenu ends as A, B, separator, More Options - A, More Options - B.
                        For i = 0 To menuIsolate.DropDownItems.Count - 1
                            If menuIsolate.DropDownItems(i).GetType Is GetType(ToolStripSeparator) = False Then
                                MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & DirectCast(menuIsolate.DropDownItems(i).Tag, QueryTableParserMember).Caption, Nothing, AddressOf OnIsolateMemberMoreOptions)
                                MyMenuItem.Tag = DirectCast(menuIsolate.DropDownItems(i).Tag, QueryTableParserMember)
                                menuIsolate.DropDownItems.Add(MyMenuItem)
                            End If
                        Next

                        ' This is added only when no exception occurred during the More Options
                        ' loop.
                        PopupMenu.Items.Add(menuIsolate)

                    Catch ex
                    End Try
                End If

                ' Push-to-filter gets its own separator and comes after filter and isolate.
                If menuPushToFilter.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(New ToolStripSeparator())
                    PopupMenu.Items.Add(menuPushToFilter)
                End If

                ' The drill-down header item is added when any of the three filled drill-down
                ' submenus has entries. The extended submenus are not part of this test.
                If (menuDrillDownMember.DropDownItems.Count > 0) Or (menuDrillDownLevel.DropDownItems.Count > 0) Or (menuDrillDownSet.DropDownItems.Count > 0) Then
                    PopupMenu.Items.Add(New ToolStripSeparator())
                    PopupMenu.Items.Add(menuDrillDownCell)
                    ' The header's Tag holds the full member collection of the cell, not a single
                    ' member.
                    menuDrillDownCell.Tag = MyQueryTableParserMember
                End If

                ' The submenus are appended after their header, in the order set, level, level
                ' extended, member, member extended. This fixes their position in PopupMenu.
                If menuDrillDownSet.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownSet)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillDownSet.DropDownItems.Count >= 2 Then
                        ' The threshold counts only the items placed directly in this submenu.
                        ' With one child-bearing member and nothing else added to it, the count is
                        ' 1, so no More Options entry appears.
                        menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator())
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownSetMoreOptions)
                        ' More Options carries the whole member collection in its Tag rather than
                        ' a single member, so its handler gets every member of the cell.
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillDownSet.DropDownItems.Add(MyMenuItem)
                    End If
                End If

                ' Level entries are counted separately from set entries. They have the same count
                ' after the loop, because each child-bearing member adds one entry to each.
                If menuDrillDownLevel.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownLevel)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillDownLevel.DropDownItems.Count >= 2 Then
                        menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator)
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownLevelMoreOptions)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillDownLevel.DropDownItems.Add(MyMenuItem)
                    End If
                End If

                ' The loop adds nothing to the extended level submenu. It is shown only if it is
                ' non-empty at this point.
                If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownLevelExtended)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================    
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillDownLevelExtended.DropDownItems.Count >= 2 Then
                        menuDrillDownLevelExtended.DropDownItems.Add(New ToolStripSeparator)
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownLevelExtendedMoreOptions)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillDownLevelExtended.DropDownItems.Add(MyMenuItem)
                    End If
                End If

                ' The member submenu gets the same More Options rule and the same Tag as the level
                ' and set submenus.
                If menuDrillDownMember.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownMember)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillDownMember.DropDownItems.Count >= 2 Then
                        menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator)
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownMemberMoreOptions)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillDownMember.DropDownItems.Add(MyMenuItem)
                    End If
                End If

                ' The extended member submenu, like the extended level one, gets no items directly
                ' from the loop. It is checked for entries the same way.
                If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownMemberExtended)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================    
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillDownMemberExtended.DropDownItems.Count >= 2 Then
                        menuDrillDownMemberExtended.DropDownItems.Add(New ToolStripSeparator)
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownMemberExtendedMoreOptions)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillDownMemberExtended.DropDownItems.Add(MyMenuItem)
                    End If
                End If

                ' The drill-up group gets its own header and separator when either drill-up
                ' submenu has entries. Members at depth 0 only never produce this group.
                If menuDrillUpSet.DropDownItems.Count > 0 Or menuDrillUpMember.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(New ToolStripSeparator())
                    PopupMenu.Items.Add(menuDrillUpCell)
                    ' As with drill-down, the header's Tag is the full cell collection.
                    menuDrillUpCell.Tag = MyQueryTableParserMember
                End If

                ' More Options for drill-up uses the drill-up caption resource. It is added at two
                ' or more direct entries, for example when two depth-1 members are in the cell.
                If menuDrillUpSet.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillUpSet)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillUpSet.DropDownItems.Count >= 2 Then
                        menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator)
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf Me.DrillUpSetMoreOptions)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillUpSet.DropDownItems.Add(MyMenuItem)
                    End If
                End If

                ' Drill-up member can have fewer entries than drill-up set, because of the
                ' parent/hierarchy test above. So it may reach the More Options threshold of two
                ' less often.
                If menuDrillUpMember.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillUpMember)

                    'Menu order convention
                    'Member
                    '================================
                    'Set/Level
                    'Set/Level / Set - KeepParentMembers
                    'Set/Level / Set - Parents At Top
                    'Set/Level / Set - Send to Filter on Parents At Top
                    '================================
                    'DrillDown - More Options ... (all above excepting member)
                    If menuDrillUpMember.DropDownItems.Count >= 2 Then
                        menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator)
                        MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf Me.DrillUpMemberMoreOptions)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillUpMember.DropDownItems.Add(MyMenuItem)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles the mouse click on the legend when it is displayed full
        ''' </summary>
        Protected Sub OnFullLegendMouseUp(ByRef MyGraphControl As C1Chart, ByVal e As System.Windows.Forms.MouseEventArgs, _
            ByRef MyGraphLabel As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GraphLabel, ByRef MyQueryGraph2DAllMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember)
            ' Builds the menu for a legend entry. It works from the members in the label's Tag,
            ' keeping only those on the columns axis. It exits without changes unless the Tag is a
            ' non-empty members collection with at least one columns-axis member. Unlike the point
            ' handler, it offers no push-to-filter. It also has a single filter More Options entry
            ' and no isolate More Options.
            Dim MyQueryTableParserMember As QueryTableParserMember
            Dim MyMemberAux As QueryTableParserMember
            Dim MyQueryTableParserMemberAux As QueryTableParserMembers
            Dim MyMenuItem As ToolStripMenuItem

            ' A label with no Tag has no members behind it, so no menu is built.
            If MyGraphLabel.Tag Is Nothing Then

                Exit Sub
            End If

            ' The exact runtime type is compared, so a Tag of any other type, including a derived
            ' one, makes the method return.
            If MyGraphLabel.Tag.GetType IsNot GetType(QueryTableParserMembers) Then

                Exit Sub
            End If

            ' An empty collection would produce only empty submenus, so the method stops here.
            If CType(MyGraphLabel.Tag, QueryTableParserMembers).Count <= 0 Then

                Exit Sub
            End If

            ' A new collection keeps the label's own collection unchanged. Only the copy receives
            ' the filtered members.
            MyQueryTableParserMemberAux = New QueryTableParserMembers

            For Each MyMemberAux In CType(MyGraphLabel.Tag, QueryTableParserMembers)

                ' Only members on the columns axis are kept. Members of other axes in the same
                ' label produce no menu entries.
                If MyMemberAux.TableAxisIndex = TableAxisIndexEnum.ColumnsIndex Then
                    MyQueryTableParserMemberAux.Add(MyMemberAux, True)
                End If
            Next

            If MyQueryTableParserMemberAux Is Nothing Then

                Exit Sub
            End If

            ' When the label held no columns-axis members, the method returns before clearing
            ' anything. The submenus then keep their previous contents.
            If MyQueryTableParserMemberAux.Count <= 0 Then

                Exit Sub
            End If

            ' The same shared submenu fields as in the point handler are reused, so they are
            ' emptied before refilling. Push-to-filter is left untouched here.
            Me.menuDrillDownCell.DropDownItems.Clear()
            Me.menuDrillDownSet.DropDownItems.Clear()
            Me.menuDrillDownLevel.DropDownItems.Clear()
            Me.menuDrillDownLevelExtended.DropDownItems.Clear()
            Me.menuDrillDownMember.DropDownItems.Clear()
            Me.menuDrillDownMemberExtended.DropDownItems.Clear()

            Me.menuDrillUpCell.DropDownItems.Clear()
            Me.menuDrillUpSet.DropDownItems.Clear()
            Me.menuDrillUpMember.DropDownItems.Clear()

            Me.menuFilter.DropDownItems.Clear()
            Me.menuIsolate.DropDownItems.Clear()

            ' This shares the one-time culture setup with the point handler. Whichever handler
            ' runs first sets the localization culture.
            If mvarCulture Is Nothing Then
                mvarCulture = CultureInfo.CurrentCulture

                mvarCulture = CultureInfo.CreateSpecificCulture("")

                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

            ' Each columns-axis member gets filter and isolate entries. Drill entries follow the
            ' same child-count and level-depth rules as in the point handler.
            For Each MyQueryTableParserMember In MyQueryTableParserMemberAux
                MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.OnFilterMember)
                MyMenuItem.Tag = MyQueryTableParserMember
                menuFilter.DropDownItems.Add(MyMenuItem)

                MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.OnIsolateMember)
                MyMenuItem.Tag = MyQueryTableParserMember
                menuIsolate.DropDownItems.Add(MyMenuItem)

                'If there is at least one child member, drill down options are available
                If MyQueryTableParserMember.ChildCount > 0 Then

                    ' The set entry is built and then passed to PrepareSetDescendantLevels, in the
                    ' same way as the point menu does.
                    MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.DrillDownSet), AddressOf Me.DrillDownSetMenuClicked)
                    MyMenuItem.Tag = MyQueryTableParserMember
                    menuDrillDownSet.DropDownItems.Add(MyMenuItem)

                    Me.PrepareSetDescendantLevels(MyQueryTableParserMember, MyMenuItem)

                    MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.LevelCaption, ImageList16Olap.Images(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(MyQueryTableParserMember.LevelDepth)), AddressOf Me.DrillDownLevelMenuClicked)
                    MyMenuItem.Tag = MyQueryTableParserMember
                    menuDrillDownLevel.DropDownItems.Add(MyMenuItem)

                    MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.DrillDownMemberMenuClicked)
                    MyMenuItem.Tag = MyQueryTableParserMember
                    menuDrillDownMember.DropDownItems.Add(MyMenuItem)

                    Me.PrepareDescendantLevels(MyQueryTableParserMember, MyMenuItem)
                End If

                'If is not top level, drill up options are available
                If MyQueryTableParserMember.LevelDepth > 0 Then

                    ' Drill-up set needs only a depth above zero. Drill-up member also needs a
                    ' parent other than the hierarchy itself.
                    MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.DrillDownSet), AddressOf Me.DrillUpSetMenuClicked)
                    MyMenuItem.Tag = MyQueryTableParserMember
                    menuDrillUpSet.DropDownItems.Add(MyMenuItem)

                    ' The same parent/hierarchy test as in the point handler decides whether a
                    ' drill-up member entry is made.
                    If (MyQueryTableParserMember.GetParentMemberUniqueName().Equals(MyQueryTableParserMember.HierarchyUniqueName) = False) Then

                        MyMenuItem = New ToolStripMenuItem(MyQueryTableParserMember.Caption, ImageList16Olap.Images(GarroTix.Connectors.MSOlap80.AdomdControlBase.ImageList16MembersEnum.Member), AddressOf Me.DrillUpMemberMenuClicked)
                        MyMenuItem.Tag = MyQueryTableParserMember
                        menuDrillUpMember.DropDownItems.Add(MyMenuItem)
                    End If
                End If
            Next

            ' Each loop pass adds one entry to both filter and isolate, so after the loop both are
            ' non-empty exactly when the filtered set is. The early return above already made sure
            ' of that.
            If (menuFilter.DropDownItems.Count > 0 AndAlso menuIsolate.DropDownItems.Count > 0) Then
                MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, AddressOf Me.OnFilterMemberMoreOptions)
                ' Only the first filtered member is tagged. With columns members X and Y, the
                ' single More Options entry opens on X.
                MyMenuItem.Tag = MyQueryTableParserMemberAux(0)
                menuFilter.DropDownItems.Add(New ToolStripSeparator())
                menuFilter.DropDownItems.Add(MyMenuItem)

                ' Filter and isolate are appended together after one separator, in the same group
                ' as the point menu. Isolate gets no More Options entry here.
                PopupMenu.Items.Add(New ToolStripSeparator())
                PopupMenu.Items.Add(menuFilter)
                PopupMenu.Items.Add(menuIsolate)
            End If

            ' Same header rule as the point handler. The header appears when any of the set, level
            ' or member drill-down submenus has entries.
            If (menuDrillDownMember.DropDownItems.Count > 0) Or (menuDrillDownLevel.DropDownItems.Count > 0) Or (menuDrillDownSet.DropDownItems.Count > 0) Then
                PopupMenu.Items.Add(New ToolStripSeparator())
                PopupMenu.Items.Add(menuDrillDownCell)
                ' The header's Tag is the filtered columns-axis collection, not the label's
                ' original Tag.
                menuDrillDownCell.Tag = MyQueryTableParserMemberAux
            End If

            ' The set submenu comes first, and More Options is added at two or more direct
            ' entries.
            If menuDrillDownSet.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillDownSet)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillDownSet.DropDownItems.Count >= 2 Then
                    menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator())
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownSetMoreOptions)
                    ' The drill-down More Options entries here also carry the filtered collection
                    ' in their Tag.
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillDownSet.DropDownItems.Add(MyMenuItem)
                End If
            End If

            If menuDrillDownLevel.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillDownLevel)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillDownLevel.DropDownItems.Count >= 2 Then
                    menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator)
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownLevelMoreOptions)
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillDownLevel.DropDownItems.Add(MyMenuItem)
                End If
            End If

            ' The extended submenus are shown only when non-empty. The loop above adds nothing to
            ' them directly.
            If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillDownLevelExtended)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================    
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillDownLevelExtended.DropDownItems.Count >= 2 Then
                    menuDrillDownLevelExtended.DropDownItems.Add(New ToolStripSeparator)
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownLevelExtendedMoreOptions)
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillDownLevelExtended.DropDownItems.Add(MyMenuItem)
                End If
            End If

            If menuDrillDownMember.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillDownMember)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillDownMember.DropDownItems.Count >= 2 Then
                    menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator)
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownMemberMoreOptions)
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillDownMember.DropDownItems.Add(MyMenuItem)
                End If
            End If

            If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillDownMemberExtended)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================    
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillDownMemberExtended.DropDownItems.Count >= 2 Then
                    menuDrillDownMemberExtended.DropDownItems.Add(New ToolStripSeparator)
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf Me.DrillDownMemberExtendedMoreOptions)
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillDownMemberExtended.DropDownItems.Add(MyMenuItem)
                End If
            End If

            ' The drill-up group appears only when some columns-axis member is below the top
            ' level.
            If menuDrillUpSet.DropDownItems.Count > 0 Or menuDrillUpMember.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(New ToolStripSeparator())
                PopupMenu.Items.Add(menuDrillUpCell)
                ' This gives the drill-up header the same filtered collection used by the
                ' drill-down header.
                menuDrillUpCell.Tag = MyQueryTableParserMemberAux
            End If

            ' Drill-up set is checked first, with the same More Options threshold of two direct
            ' entries.
            If menuDrillUpSet.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillUpSet)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillUpSet.DropDownItems.Count >= 2 Then
                    menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator)
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf Me.DrillUpSetMoreOptions)
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillUpSet.DropDownItems.Add(MyMenuItem)
                End If
            End If

            ' The drill-up member submenu is last in the popup order. Its More Options entry uses
            ' the drill-up caption and the filtered collection.
            If menuDrillUpMember.DropDownItems.Count > 0 Then
                PopupMenu.Items.Add(menuDrillUpMember)

                'Menu order convention
                'Member
                '================================
                'Set/Level
                'Set/Level / Set - KeepParentMembers
                'Set/Level / Set - Parents At Top
                'Set/Level / Set - Send to Filter on Parents At Top
                '================================
                'DrillDown - More Options ... (all above excepting member)
                If menuDrillUpMember.DropDownItems.Count >= 2 Then
                    menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator)
                    MyMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf Me.DrillUpMemberMoreOptions)
                    MyMenuItem.Tag = MyQueryTableParserMemberAux
                    menuDrillUpMember.DropDownItems.Add(MyMenuItem)
                End If
            End If

        End Sub

#End Region

    End Class


End Namespace
