' Builds the 2D graph's right-click menu: one routine shows or enables each menu item from the
' permission flags of the current query table result, and the other rebuilds the member-specific
' submenus when a legend label is released. The legend handler reads the members stored in the
' label's Tag, clears the filter, isolate, drill-down and drill-up submenus, and adds one item per
' eligible member with that member in the item's Tag. It then adds only the non-empty parent menus
' to the popup menu, each group led by a separator. A submenu with two or more entries also gets a
' trailing "more options" item that carries the whole member collection.
Imports System.Globalization
Imports System.Resources
Imports System.Windows.Forms
Imports System.Linq

Imports C1.Win.C1Chart
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.My.Resources
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortInformationDefinitions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports CubePlayerLocalization = GarroTix.My.Resources.CubePlayerLocalization
Imports GarroTix.Common.Tooltips

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
	Inherits CubePlayerGraph2DSource


	''' <summary>
	''' Every menu field is checked for Nothing before use, so a menu that was never created is
	''' skipped and the remaining items are still adjusted.
	''' </summary>
	Private Sub SetTableMDXRestrictions()

		Dim lQT As QueryTableResult

		DefaultEditionSetup()

		' All flags in this pass are read from one reference to QueryTableResult.
		lQT = QueryTableResult

		' The empty branches skip the work when there is no popup menu or no REMOVE_DIMENSION
		' item; only Enabled is changed, so that item stays visible but greyed out when the flag
		' is false.
		If PopupMenu Is Nothing Then
		ElseIf PopupMenu.Items("REMOVE_DIMENSION") Is Nothing Then
		Else
			PopupMenu.Items("REMOVE_DIMENSION").Enabled = lQT.bRemoveDimension_QTR
		End If

		' Isolate and add-dimension are hidden as well as disabled, while add/remove members,
		' create measure and organize members below only lose Enabled and stay visible.
		If Not menuIsolate Is Nothing Then
			menuIsolate.Visible = lQT.bIsolate_QTR
			menuIsolate.Enabled = lQT.bIsolate_QTR
		End If

		If Not menuAddDimension Is Nothing Then
			menuAddDimension.Visible = lQT.bAddDimension_QTR
			menuAddDimension.Enabled = lQT.bAddDimension_QTR
		End If

		If Not menuAddRemoveMembers Is Nothing Then
			menuAddRemoveMembers.Enabled = lQT.bAddRemoveMembers_QTR
		End If

		If Not menuCreateMeasure Is Nothing Then
			menuCreateMeasure.Enabled = lQT.bCreateMeasure_QTR
		End If

		If Not menuOrganizeMembers Is Nothing Then
			menuOrganizeMembers.Enabled = lQT.bOrganizeMembers_QTR
		End If

		If Not menuDrillDownCell Is Nothing Then
			' In the designer the drill-down cell header is always hidden and disabled whatever
			' bDrillDown_QTR says; the other drill-down entries still follow the flag.
			If CubePlayerResultsTableSource.IsItDesigner Then
				menuDrillDownCell.Enabled = False
				menuDrillDownCell.Visible = False
			Else
				menuDrillDownCell.Enabled = lQT.bDrillDown_QTR
				menuDrillDownCell.Visible = lQT.bDrillDown_QTR
			End If

		End If

		' Every drill-down variant, including the internal ones, shares the single bDrillDown_QTR
		' flag.
		If Not menuDrillDownSet Is Nothing Then
			menuDrillDownSet.Enabled = lQT.bDrillDown_QTR
			menuDrillDownSet.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuDrillDownLevel Is Nothing Then
			menuDrillDownLevel.Enabled = lQT.bDrillDown_QTR
			menuDrillDownLevel.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuDrillDownLevelExtended Is Nothing Then
			menuDrillDownLevelExtended.Enabled = lQT.bDrillDown_QTR
			menuDrillDownLevelExtended.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuDrillDownMember Is Nothing Then
			menuDrillDownMember.Enabled = lQT.bDrillDown_QTR
			menuDrillDownMember.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuDrillDownMemberExtended Is Nothing Then
			menuDrillDownMemberExtended.Enabled = lQT.bDrillDown_QTR
			menuDrillDownMemberExtended.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuInternalDrillDownLevel Is Nothing Then
			menuInternalDrillDownLevel.Enabled = lQT.bDrillDown_QTR
			menuInternalDrillDownLevel.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuInternalDrillDownMember Is Nothing Then
			menuInternalDrillDownMember.Enabled = lQT.bDrillDown_QTR
			menuInternalDrillDownMember.Visible = lQT.bDrillDown_QTR
		End If

		If Not menuInternalDrillDownSet Is Nothing Then
			menuInternalDrillDownSet.Enabled = lQT.bDrillDown_QTR
			menuInternalDrillDownSet.Visible = lQT.bDrillDown_QTR
		End If

		' The drill-up entries follow bDrillUp_QTR instead of the drill-down flag.
		If Not menuInternalDrillUpMember Is Nothing Then
			menuInternalDrillUpMember.Enabled = lQT.bDrillUp_QTR
			menuInternalDrillUpMember.Visible = lQT.bDrillUp_QTR
		End If

		If Not menuInternalDrillUpSet Is Nothing Then
			menuInternalDrillUpSet.Enabled = lQT.bDrillUp_QTR
			menuInternalDrillUpSet.Visible = lQT.bDrillUp_QTR
		End If

		If Not menuDrillUpCell Is Nothing Then
			' Same designer override as the drill-down cell header.
			If CubePlayerResultsTableSource.IsItDesigner Then
				menuDrillUpCell.Enabled = False
				menuDrillUpCell.Visible = False
			Else
				menuDrillUpCell.Enabled = lQT.bDrillUp_QTR
				menuDrillUpCell.Visible = lQT.bDrillUp_QTR
			End If

		End If

		If Not menuDrillUpSet Is Nothing Then
			menuDrillUpSet.Enabled = lQT.bDrillUp_QTR
			menuDrillUpSet.Visible = lQT.bDrillUp_QTR
		End If

		If Not menuDrillUpMember Is Nothing Then
			menuDrillUpMember.Enabled = lQT.bDrillUp_QTR
			menuDrillUpMember.Visible = lQT.bDrillUp_QTR
		End If

		If Not menuDrillThrough Is Nothing Then
			menuDrillThrough.Enabled = lQT.bDrillThrough_QTR
			menuDrillThrough.Visible = lQT.bDrillThrough_QTR
		End If

		' The table filter, add filter and remove filter entries only follow bFilter_QTR for
		' Enabled.
		If Not menuTableFilters Is Nothing Then
			menuTableFilters.Enabled = lQT.bFilter_QTR
		End If

		If Not menuAddFilter Is Nothing Then
			menuAddFilter.Enabled = lQT.bFilter_QTR
		End If

		If Not menuRemoveFilter Is Nothing Then
			menuRemoveFilter.Enabled = lQT.bFilter_QTR
		End If

		' menuFilter, the legend's member filter submenu, is governed by bRemove_QTR rather than
		' bFilter_QTR, for both Visible and Enabled.
		If Not menuFilter Is Nothing Then
			menuFilter.Visible = lQT.bRemove_QTR
			menuFilter.Enabled = lQT.bRemove_QTR
		End If

	End Sub

	''' <summary>
	''' Fills the popup menu for the legend label that was clicked, using the cell members stored in
	''' the label's Tag.
	''' </summary>
	Protected Sub OnFastLegendMouseUp(ByRef MyGraphControl As C1.Win.C1Chart.C1Chart, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef MyGraphLabel As GraphLabel, ByRef MyQueryGraph2DAllMember As QueryGraph2DAllMember)

		If MyGraphLabel.Tag Is Nothing Then Exit Sub
		' GetType compares exact types, so a Tag whose type derives from QueryAdomdCellMembers is
		' rejected here as well.
		If MyGraphLabel.Tag.GetType IsNot GetType(QueryAdomdCellMembers) Then Exit Sub

		Dim thisMember As Member
		Dim thisQueryAdomdCellMembers As QueryAdomdCellMembers = CType(MyGraphLabel.Tag, QueryAdomdCellMembers)
		If thisQueryAdomdCellMembers Is Nothing Then Exit Sub
		' An empty member collection exits before any submenu is cleared, so the entries from the
		' previous click remain.
		If thisQueryAdomdCellMembers.Count <= 0 Then Exit Sub

		' Clearing first keeps repeated clicks from stacking duplicate entries; the internal drill
		' menus are not cleared here.
		menuDrillDownCell.DropDownItems.Clear()
		menuDrillDownSet.DropDownItems.Clear()
		menuDrillDownLevel.DropDownItems.Clear()
		menuDrillDownLevelExtended.DropDownItems.Clear()
		menuDrillDownMember.DropDownItems.Clear()
		menuDrillDownMemberExtended.DropDownItems.Clear()
		menuDrillUpCell.DropDownItems.Clear()
		menuDrillUpSet.DropDownItems.Clear()
		menuDrillUpMember.DropDownItems.Clear()
		menuFilter.DropDownItems.Clear()
		menuIsolate.DropDownItems.Clear()

		' The culture is set only when none is stored yet, and is then handed to the localization
		' resources that supply the "more options" captions below.
		If mvarCulture Is Nothing Then
			mvarCulture = Globalization.CultureInfo.CurrentCulture
			mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
			CubePlayerLocalization.Culture = mvarCulture
		End If

		Dim tempToolStripMenuItem As ToolStripMenuItem
		' Each member always gets a filter entry and an isolate entry, so the two submenus end up
		' with the same count.
		For Each thisMember In thisQueryAdomdCellMembers
			tempToolStripMenuItem = New ToolStripMenuItem(thisMember.Caption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnFilterFastMember))
			tempToolStripMenuItem.Tag = thisMember
			menuFilter.DropDownItems.Add(tempToolStripMenuItem)

			tempToolStripMenuItem = New ToolStripMenuItem(thisMember.Caption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnIsolateFastMember))
			tempToolStripMenuItem.Tag = thisMember
			menuIsolate.DropDownItems.Add(tempToolStripMenuItem)

			' Only members that have children can be drilled down. Each one gets a set entry, a
			' level entry and a member entry.
			If thisMember.ChildCount > 0 Then

				tempToolStripMenuItem = New ToolStripMenuItem(thisMember.Caption, ImageList16Olap.Images(69), AddressOf DrillDownSetMenuClicked)
				tempToolStripMenuItem.Tag = thisMember
				menuDrillDownSet.DropDownItems.Add(tempToolStripMenuItem)
				' PrepareSetDescendantLevels receives the set entry; the variable is then
				' reassigned, so PrepareDescendantLevels below receives the member entry.
				PrepareSetDescendantLevels(thisMember, tempToolStripMenuItem)
				' The level entry is captioned from the cube's parent level caption rather than
				' the member caption, and its icon index comes from the member's level depth.
				tempToolStripMenuItem = New ToolStripMenuItem(QueryTableResult.mvarSelectedCube.GetParentLevelCaption(thisMember), ImageList16Olap.Images(IconHelper.GetLevelIconIndex(thisMember.LevelDepth)), AddressOf DrillDownLevelMenuClicked)
				tempToolStripMenuItem.Tag = thisMember
				menuDrillDownLevel.DropDownItems.Add(tempToolStripMenuItem)

				tempToolStripMenuItem = New ToolStripMenuItem(thisMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownMemberMenuClicked)
				tempToolStripMenuItem.Tag = thisMember
				menuDrillDownMember.DropDownItems.Add(tempToolStripMenuItem)

				PrepareDescendantLevels(thisMember, tempToolStripMenuItem)
			End If

			' Members at depth 0 cannot be drilled up; deeper members always get a drill-up set
			' entry.
			If thisMember.LevelDepth > 0 Then

				tempToolStripMenuItem = New ToolStripMenuItem(thisMember.Caption, ImageList16Olap.Images(69), AddressOf DrillUpSetMenuClicked)
				tempToolStripMenuItem.Tag = thisMember
				menuDrillUpSet.DropDownItems.Add(tempToolStripMenuItem)
                ' A drill-up member entry is added only when the parent name derived from the
                ' member's unique name differs from the hierarchy name the selected cube reports
                ' for it.
                If GetParentMemberUniqueName(thisMember.UniqueName) <> QueryTableResult.mvarSelectedCube.GetParentHeirarchyUniqueName(thisMember) Then
                    tempToolStripMenuItem = New ToolStripMenuItem(thisMember.Caption, ImageList16Olap.Images(33), AddressOf DrillUpMemberMenuClicked)
                    tempToolStripMenuItem.Tag = thisMember
                    menuDrillUpMember.DropDownItems.Add(tempToolStripMenuItem)
                End If

            End If
		Next

		' Because the collection is non-empty and each member adds to both submenus, this test
		' holds on every call that reaches it.
		If menuFilter.DropDownItems.Count > 0 AndAlso menuIsolate.DropDownItems.Count > 0 Then

			tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New EventHandler(AddressOf OnFilterMemberMoreOptions))
			' Unlike the drill "more options" items, this one is tagged with only the first
			' member, not the whole collection.
			tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers.Item(0)

			menuFilter.DropDownItems.Add(New ToolStripSeparator())
			menuFilter.DropDownItems.Add(tempToolStripMenuItem)

			PopupMenu.Items.Add(New ToolStripSeparator())

			PopupMenu.Items.Add(menuFilter)
			PopupMenu.Items.Add(menuIsolate)
		End If

		' Or evaluates all three counts. The header appears when any of the member, level or set
		' submenus has entries; the extended menus do not count toward this test.
		If menuDrillDownMember.DropDownItems.Count > 0 Or menuDrillDownLevel.DropDownItems.Count > 0 Or menuDrillDownSet.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(New ToolStripSeparator())
			PopupMenu.Items.Add(menuDrillDownCell)
			' The header carries the whole collection in its Tag for handlers that act on the cell
			' as a unit.
			menuDrillDownCell.Tag = thisQueryAdomdCellMembers
		End If

		If menuDrillDownSet.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillDownSet)
			' With two members that have children, this submenu holds two entries, then a
			' separator and "more options"; with one member it holds only that entry.
			If menuDrillDownSet.DropDownItems.Count >= 2 Then
				menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillDownSetMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillDownSet.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

		If menuDrillDownLevel.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillDownLevel)
			If menuDrillDownLevel.DropDownItems.Count >= 2 Then
				menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillDownLevelMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillDownLevel.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

		' The extended level menu follows the same add-if-non-empty and two-or-more rule as the
		' others.
		If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillDownLevelExtended)
			If menuDrillDownLevelExtended.DropDownItems.Count >= 2 Then
				menuDrillDownLevelExtended.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillDownLevelExtendedMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillDownLevelExtended.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

		If menuDrillDownMember.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillDownMember)
			If menuDrillDownMember.DropDownItems.Count >= 2 Then
				menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillDownMemberMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillDownMember.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

		' Same rule for the extended member menu.
		If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillDownMemberExtended)
			If menuDrillDownMemberExtended.DropDownItems.Count >= 2 Then
				menuDrillDownMemberExtended.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillDownMemberExtendedMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillDownMemberExtended.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

		' The drill-up header is added when either drill-up submenu has entries; a depth-0 member
		' contributes nothing here.
		If menuDrillUpSet.DropDownItems.Count > 0 Or menuDrillUpMember.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(New ToolStripSeparator())
			PopupMenu.Items.Add(menuDrillUpCell)
			menuDrillUpCell.Tag = thisQueryAdomdCellMembers
		End If

		If menuDrillUpSet.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillUpSet)
			If menuDrillUpSet.DropDownItems.Count >= 2 Then
				menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillUpSetMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillUpSet.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

		' The member drill-up submenu can hold fewer entries than the set drill-up submenu,
		' because of the parent-name check above.
		If menuDrillUpMember.DropDownItems.Count > 0 Then
			PopupMenu.Items.Add(menuDrillUpMember)
			If menuDrillUpMember.DropDownItems.Count >= 2 Then
				menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator())
				tempToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, New EventHandler(AddressOf DrillUpMemberMoreOptions))
				tempToolStripMenuItem.Tag = thisQueryAdomdCellMembers
				menuDrillUpMember.DropDownItems.Add(tempToolStripMenuItem)
			End If
		End If

	End Sub

End Class
End Namespace
