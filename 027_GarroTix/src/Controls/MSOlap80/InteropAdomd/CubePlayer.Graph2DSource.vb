' Builds the right-click context menu for a cell of the 3D chart that shows cube query results.
' The handler asks QueryTableResult for the members behind the clicked row and column. It clears
' the shared drill, filter and isolate submenus and refills them with one entry per member. It
' then appends to PopupMenu only the submenus that ended up with entries. Each member entry
' carries its member in Tag, and group entries carry the whole member collection, so the handlers
' wired through AddressOf take their context from the clicked item.
Option Strict Off
Option Explicit On


Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.Common
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Common.CommonDefinitions
Imports GarroTix.Utility.Strings

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

#Region "XXX descrip"
#End Region

#Region "XXX events"
#End Region

#Region "XXX variables"
#End Region

    '---------------------------------------------------------------------------------------------------------------
#Region "XXX properties"
#End Region

    '---------------------------------------------------------------------------------------------------------------
#Region "XXX methods"
#End Region

#Region "XXX event handlers"

    ''' <summary>
    ''' Handles a mouse-up on a chart cell identified by MyRow and MyColumn. The chart control and
    ''' mouse arguments are not read here. The method only appends to PopupMenu and does not clear
    ''' it.
    ''' </summary>
    Private Sub OnFullMouseUp3D(ByRef MyGraphControl As C1Chart3D, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim qtmc As QueryTableParserMember
        ' Nothing is passed as the third argument. The returned collection is the single source
        ' for every entry built below.
        Dim qtms As QueryTableParserMembers = QueryTableResult.GetDrillElementsForFullDisplay(MyRow, MyColumn, Nothing)
        Dim mnu As ToolStripMenuItem
        Dim i As Integer
        ' A cell with no drill members gets no menu changes at all, not even the clearing below.
        If qtms Is Nothing Then Exit Sub
        If qtms.Count <= 0 Then Exit Sub

        ' Every submenu is emptied before being refilled, because these menu items are fields
        ' reused across clicks.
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
        Me.menuPushToFilter.DropDownItems.Clear()

        ' The culture is resolved only on the first call and then assigned to the localization
        ' resources, so the "more options" captions below are read in that culture.
        If mvarCulture Is Nothing Then
            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            My.Resources.CubePlayerLocalization.Culture = mvarCulture
        End If
        ' Only the icon of the push-to-filter group changes between dashboard DA mode and other
        ' modes; its entries are the same.
        If Me.QueryTableResult.IsItDashboard AndAlso Me.QueryTableResult.IsItDAmode Then
            Me.menuPushToFilter.Image = Me.ImageList16.Images.Item(206)
        Else
            Me.menuPushToFilter.Image = Me.ImageList16.Images.Item(11)
        End If
        ' Each member always gets a push-to-filter, a filter and an isolate entry, in that order.
        ' The filter and isolate lists therefore hold the same members at the same indexes.
        For Each qtmc In qtms

            mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(33), AddressOf OnMenuPushToFilter)
            mnu.Tag = qtmc
            Me.menuPushToFilter.DropDownItems.Add(mnu)

            mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(33), AddressOf OnFilterMember)
            mnu.Tag = qtmc
            Me.menuFilter.DropDownItems.Add(mnu)

            mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(33), AddressOf OnIsolateMember)
            mnu.Tag = qtmc
            Me.menuIsolate.DropDownItems.Add(mnu)

            ' Drill-down entries are offered only for members that have children.
            If qtmc.ChildCount > 0 Then
                mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(69), AddressOf DrillDownSetMenuClicked)
                mnu.Tag = qtmc
                Me.menuDrillDownSet.DropDownItems.Add(mnu)
                ' The new set entry is passed along with the member so that further items can hang
                ' under it. PrepareDescendantLevels does the same for the member entry.
                Me.PrepareSetDescendantLevels(qtmc, mnu)

                ' The level entry is captioned with the level name rather than the member name,
                ' and its icon is picked from the member's level depth.
                mnu = New ToolStripMenuItem(qtmc.LevelCaption, Me.ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(qtmc.LevelDepth)), AddressOf DrillDownLevelMenuClicked)
                mnu.Tag = qtmc
                Me.menuDrillDownLevel.DropDownItems.Add(mnu)

                mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(33), AddressOf DrillDownMemberMenuClicked)
                mnu.Tag = qtmc
                Me.menuDrillDownMember.DropDownItems.Add(mnu)
                Me.PrepareDescendantLevels(qtmc, mnu)
            End If

            ' Depth 0 means there is nothing above the member, so drill-up entries are built only
            ' for deeper members.
            If qtmc.LevelDepth > 0 Then
                mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(69), AddressOf DrillUpSetMenuClicked)
                mnu.Tag = qtmc
                Me.menuDrillUpSet.DropDownItems.Add(mnu)

                ' Drill-up-member is skipped when the member's parent unique name equals the
                ' hierarchy unique name.
                If Not qtmc.GetParentMemberUniqueName.Equals(qtmc.HierarchyUniqueName) Then
                    mnu = New ToolStripMenuItem(qtmc.Caption, Me.ImageList16Olap.Images(33), AddressOf DrillUpMemberMenuClicked)
                    mnu.Tag = qtmc
                    Me.menuDrillUpMember.DropDownItems.Add(mnu)
                End If

            End If
        Next
        ' Any exception while building the extra filter entries is swallowed. If that happens,
        ' menuFilter is not added to the popup.
        If Me.menuFilter.DropDownItems.Count > 0 Then
            Try
                Me.menuFilter.DropDownItems.Add(New ToolStripSeparator)
                ' The bound is the isolate count, which equals the number of member entries in
                ' menuFilter at this point, so the separator just added is never reached. The
                ' bound is evaluated once, so the entries appended inside the loop are not
                ' revisited.
                For i = 0 To Me.menuIsolate.DropDownItems.Count - 1 Step 1
                    If Not Me.menuFilter.DropDownItems(i).GetType Is GetType(ToolStripSeparator) Then
                        ' The caption is taken from the isolate entry at the same index, which
                        ' names the same member as the filter entry. The Tag is copied from the
                        ' filter entry.
                        mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & CType(Me.menuIsolate.DropDownItems(i).Tag, QueryTableParserMember).Caption, Nothing, AddressOf OnFilterMemberMoreOptions)
                        mnu.Tag = CType(Me.menuFilter.DropDownItems(i).Tag, QueryTableParserMember)
                        Me.menuFilter.DropDownItems.Add(mnu)
                    End If
                Next
                ' A separator is placed before the filter group in the popup.
                Me.PopupMenu.Items.Add(New ToolStripSeparator)
                Me.PopupMenu.Items.Add(Me.menuFilter)
            Catch ex As Exception
            End Try
        End If
        ' With 2 members, adding the separator gives 3 items, so the loop runs i = 0 to 2. It
        ' skips the separator at index 2 and appends 2 "more options" entries, for 5 items in all.
        If Me.menuIsolate.DropDownItems.Count > 0 Then
            Try
                Me.menuIsolate.DropDownItems.Add(New ToolStripSeparator)
                ' The For bound counts the separator and is fixed when the loop starts, so the
                ' appended entries are never looped over.
                For i = 0 To Me.menuIsolate.DropDownItems.Count - 1 Step 1
                    If Not Me.menuIsolate.DropDownItems(i).GetType Is GetType(ToolStripSeparator) Then
                        mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & CType(Me.menuIsolate.DropDownItems(i).Tag, QueryTableParserMember).Caption, Nothing, AddressOf OnIsolateMemberMoreOptions)
                        mnu.Tag = CType(Me.menuIsolate.DropDownItems(i).Tag, QueryTableParserMember)
                        Me.menuIsolate.DropDownItems.Add(mnu)
                    End If
                Next
                Me.PopupMenu.Items.Add(Me.menuIsolate)
            Catch ex As Exception
            End Try
        End If
        ' Push-to-filter appears whenever at least one member was found, because every member adds
        ' an entry here.
        If Me.menuPushToFilter.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(New ToolStripSeparator)
            Me.PopupMenu.Items.Add(Me.menuPushToFilter)
        End If

        ' The drill-down header is shown when any of the three drill-down lists has entries. Its
        ' Tag holds the full member collection for its handler.
        If Me.menuDrillDownMember.DropDownItems.Count > 0 Or Me.menuDrillDownLevel.DropDownItems.Count > 0 Or Me.menuDrillDownSet.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(New ToolStripSeparator)
            Me.PopupMenu.Items.Add(Me.menuDrillDownCell)
            menuDrillDownCell.Tag = qtms
        End If
        ' A "more options" entry is added only when a group holds two or more member entries. With
        ' one member, the single entry is the only choice.
        If Me.menuDrillDownSet.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(menuDrillDownSet)
            ' The separator and "more options" entry are appended after the count is checked, so
            ' they do not count toward the threshold.
            If Me.menuDrillDownSet.DropDownItems.Count >= 2 Then
                Me.menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownSetMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillDownSet.DropDownItems.Add(mnu)
            End If
        End If
        If Me.menuDrillDownLevel.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(menuDrillDownLevel)
            If Me.menuDrillDownLevel.DropDownItems.Count >= 2 Then
                Me.menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillDownLevel.DropDownItems.Add(mnu)
            End If
        End If
        ' No step in the loop above adds to the extended menus directly. They appear only if they
        ' hold items by this point.
        If Me.menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(menuDrillDownLevelExtended)
            If Me.menuDrillDownLevelExtended.DropDownItems.Count >= 2 Then
                Me.menuDrillDownLevelExtended.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelExtendedMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillDownLevelExtended.DropDownItems.Add(mnu)
            End If
        End If
        ' Same pattern as the set and level groups: the group is shown if it is non-empty, and the
        ' "more options" entry, tagged with the whole collection, is added when it has at least
        ' two entries.
        If Me.menuDrillDownMember.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(Me.menuDrillDownMember)
            If Me.menuDrillDownMember.DropDownItems.Count >= 2 Then
                Me.menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillDownMember.DropDownItems.Add(mnu)
            End If
        End If
        If Me.menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(Me.menuDrillDownMemberExtended)
            If Me.menuDrillDownMemberExtended.DropDownItems.Count >= 2 Then
                Me.menuDrillDownMemberExtended.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberExtendedMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillDownMemberExtended.DropDownItems.Add(mnu)
            End If
        End If

        ' The drill-up header and its collection Tag follow the same rule as the drill-down
        ' header, based on the set and member drill-up lists.
        If Me.menuDrillUpSet.DropDownItems.Count > 0 Or Me.menuDrillUpMember.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(New ToolStripSeparator)
            Me.PopupMenu.Items.Add(Me.menuDrillUpCell)
            menuDrillUpCell.Tag = qtms
        End If
        If Me.menuDrillUpSet.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(menuDrillUpSet)
            ' Drill-up set can hold more entries than drill-up member, because the member list
            ' skips members whose parent is the hierarchy itself.
            If Me.menuDrillUpSet.DropDownItems.Count >= 2 Then
                Me.menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpSetMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillUpSet.DropDownItems.Add(mnu)
            End If
        End If
        ' The "more options" entry for drill-up member is added only when at least two members
        ' passed the parent-name check.
        If Me.menuDrillUpMember.DropDownItems.Count > 0 Then
            Me.PopupMenu.Items.Add(Me.menuDrillUpMember)
            If Me.menuDrillUpMember.DropDownItems.Count >= 2 Then
                Me.menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpMemberMoreOptions)
                mnu.Tag = qtms
                Me.menuDrillUpMember.DropDownItems.Add(mnu)
            End If
        End If
    End Sub

#End Region

#Region "XXX helper methods"
#End Region

End Class
End Namespace
