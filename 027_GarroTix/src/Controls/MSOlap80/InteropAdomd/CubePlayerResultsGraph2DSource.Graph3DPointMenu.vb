' Builds the context menu for a point clicked on a 3D chart. The clicked chart row is mapped to a
' grid row, and the query result is asked for the cube members behind that cell. Each member then
' gets its own tagged entry in the shared Filter, Isolate, Push-to-filter, Drill-down and Drill-up
' submenus. A submenu is attached to PopupMenu only if it received entries, and a "more options"
' entry is appended when a submenu holds two or more choices. ClearAllMenues runs before any item
' is added, and the three restriction routines run only after the menu is complete.
Imports C1.Win.C1Input
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports C1.C1Preview
Imports C1.C1Preview.Export
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution.QuerySolution
Imports System.Drawing.Drawing2D
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Database
Imports GarroTix.CP3.Expressions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

#Region "Declarations"

    ' Query

#End Region

    ''' <summary>
    ''' Returns without building anything when QueryTableSource or its GridQueryControl is Nothing,
    ''' or when the clicked cell yields no members. MyRow arrives as a chart row index and may be
    ''' rewritten to a grid row index before the lookup. The popup is built in a fixed order:
    ''' filter, isolate, push-to-filter, drill-down, drill-up, each group preceded by a separator
    ''' where one is added.
    ''' </summary>
    Private Sub OnFastMouseUp3D(ByRef MyGraphControl As C1Chart3D, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As MouseEventArgs)
        If QueryTableSource Is Nothing Then
        Else
            If QueryTableSource.GridQueryControl Is Nothing Then
            Else
                Dim MyGridRow As Integer
                Dim Member As Member

                Dim MyQueryCellMembers As QueryAdomdCellMembers = Nothing
                Member = Nothing

                ' The counter starts one below the first data row, so the first visible data row
                ' raises it to FixedRowCount itself.
                MyGridRow = 0 + QueryTableResult.FixedRowCount - 1

                ' With a filtered grid, hidden rows are skipped so that the Nth visible row
                ' matches chart row N. Example: FixedRowCount = 1 and grid row 2 hidden; visible
                ' rows 1, 3, 4 get counters 1, 2, 3, so MyRow = 2 becomes grid row 3. Without a
                ' filter, the chart row is used unchanged.
                If QueryTableResult.IsGridFiltered = True Then
                    ' The range covers every data row, from FixedRowCount to FixedRowCount +
                    ' RowCount - 1. If no visible row matches, MyRow keeps its incoming value.
                    For i As Integer = QueryTableResult.FixedRowCount To QueryTableResult.RowCount + QueryTableResult.FixedRowCount - 1

                        If Grid.Rows(i).Visible = True Then
                            MyGridRow += 1
                            If MyRow = MyGridRow Then
                                MyRow = i
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Resolves the members that identify the chosen cell; these drive every submenu
                ' built below.
                MyQueryCellMembers = QueryTableResult.GetFastDrillDownElements(QueryTableSource.GridQueryControl, MyRow, MyColumn)

                If MyQueryCellMembers Is Nothing Then Exit Sub
                If MyQueryCellMembers.Count <= 0 Then Exit Sub

                ClearAllMenues()

                ' The culture is set only once per instance, and the second assignment is the one
                ' kept. It is pushed onto the localization resources before the "more options"
                ' captions below are read from them.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                End If

                ' The Push-to-filter icon depends on whether the result is a dashboard in DA mode.
                If QueryTableResult.IsItDashboard AndAlso QueryTableResult.IsItDAmode Then
                    menuPushToFilter.Image = ImageList16.Images(206)
                Else
                    menuPushToFilter.Image = ImageList16.Images(11)
                End If

                ' Every member gets one Push-to-filter, one Filter and one Isolate entry.
                ' Drill-down entries are added only for members with children, and drill-up
                ' entries only for members below the top level (LevelDepth > 0). Each entry
                ' carries its Member in Tag for the click handler.
                For Each MyMember As Member In MyQueryCellMembers

                    Dim ToolStripItem As ToolStripItem
                    ToolStripItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf OnMenuPushToFilter)
                    ToolStripItem.Tag = MyMember
                    menuPushToFilter.DropDownItems.Add(ToolStripItem)

                    ToolStripItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf OnFilterFastMember)
                    ToolStripItem.Tag = MyMember
                    menuFilter.DropDownItems.Add(ToolStripItem)

                    ToolStripItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf OnIsolateFastMember)
                    ToolStripItem.Tag = MyMember
                    menuIsolate.DropDownItems.Add(ToolStripItem)

                    ' Three drill-down entries are made: set, level and member. The set and member
                    ' entries are also passed to the Prepare routines together with the member.
                    If MyMember.ChildCount > 0 Then
                        Dim ToolStripItem1 As ToolStripMenuItem
                        ToolStripItem1 = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(69), AddressOf DrillDownSetMenuClicked)
                        ToolStripItem1.Tag = MyMember
                        menuDrillDownSet.DropDownItems.Add(ToolStripItem1)
                        PrepareSetDescendantLevels(MyMember, ToolStripItem1)

                        ' The level entry is captioned with the cube's parent level caption for
                        ' the member, and its icon is chosen from the member's level depth.
                        ToolStripItem1 = New ToolStripMenuItem(QueryTableResult.mvarSelectedCube.GetParentLevelCaption(MyMember), ImageList16Olap.Images(AdomdControlBase.IconHelper.GetLevelIconIndex(MyMember.LevelDepth)) _
                        , AddressOf DrillDownLevelMenuClicked)
                        ToolStripItem1.Tag = MyMember
                        menuDrillDownLevel.DropDownItems.Add(ToolStripItem1)

                        ToolStripItem1 = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownMemberMenuClicked)
                        ToolStripItem1.Tag = MyMember
                        menuDrillDownMember.DropDownItems.Add(ToolStripItem1)
                        PrepareDescendantLevels(MyMember, ToolStripItem1)
                    End If

                    If MyMember.LevelDepth > 0 Then
                        ToolStripItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(69), AddressOf DrillUpSetMenuClicked)
                        ToolStripItem.Tag = MyMember
                        menuDrillUpSet.DropDownItems.Add(ToolStripItem)

                        ' The drill-up-member entry is added only when the member's parent unique
                        ' name differs from the hierarchy parent name the cube reports for it.
                        If Not GetParentMemberUniqueName(MyMember.UniqueName) = QueryTableResult.mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember) Then
                            ToolStripItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillUpMemberMenuClicked)
                            ToolStripItem.Tag = MyMember
                            menuDrillUpMember.DropDownItems.Add(ToolStripItem)
                        End If
                    End If

                Next

                ' Any exception here is discarded. If it is thrown before the PopupMenu additions,
                ' the Filter submenu is simply left off the popup.
                If menuFilter.DropDownItems.Count > 0 Then

                    Try

                        menuFilter.DropDownItems.Add(New ToolStripSeparator)

                        ' The bound is the Isolate count, which at this point still equals the
                        ' member count because Isolate has no separator yet. With 3 members,
                        ' Filter holds entries 0..2 plus a separator at 3. The loop visits 0..2
                        ' and appends "more options" entries at 4..6. The caption comes from the
                        ' Isolate entry and the Tag from the Filter entry at the same index; both
                        ' hold the same Member because they were added in the same iteration.
                        For i As Integer = 0 To menuIsolate.DropDownItems.Count - 1

                            If Not menuFilter.DropDownItems(i).GetType Is GetType(ToolStripSeparator) Then
                                Dim ToolStripItem As ToolStripItem
                                ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & CType(menuIsolate.DropDownItems(i).Tag, Member).Caption, Nothing, AddressOf OnFilterMemberMoreOptions)
                                ToolStripItem.Tag = CType(menuFilter.DropDownItems(i).Tag, Member)
                                menuFilter.DropDownItems.Add(ToolStripItem)
                            End If

                        Next

                        PopupMenu.Items.Add(New ToolStripSeparator)
                        PopupMenu.Items.Add(menuFilter)

                    Catch ex As Exception
                    End Try

                End If

                If menuIsolate.DropDownItems.Count > 0 Then

                    Try

                        menuIsolate.DropDownItems.Add(New ToolStripSeparator)

                        ' A For bound is evaluated once, so this loop covers the member entries
                        ' plus the separator just added; the separator is skipped by the type
                        ' test. The "more options" entries appended during the loop lie beyond the
                        ' bound and are not visited.
                        For i As Integer = 0 To menuIsolate.DropDownItems.Count - 1
                            If Not menuIsolate.DropDownItems(i).GetType Is GetType(ToolStripSeparator) Then
                                Dim ToolStripItem As ToolStripItem
                                ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & CType(menuIsolate.DropDownItems(i).Tag, Member).Caption, Nothing, AddressOf OnIsolateMemberMoreOptions)
                                ToolStripItem.Tag = CType(menuIsolate.DropDownItems(i).Tag, Member)
                                menuIsolate.DropDownItems.Add(ToolStripItem)
                            End If
                        Next

                        PopupMenu.Items.Add(menuIsolate)

                    Catch ex As Exception
                    End Try

                End If

                ' Push-to-filter gets no "more options" entry; it is attached after its own
                ' separator.
                If menuPushToFilter.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(New ToolStripSeparator)
                    PopupMenu.Items.Add(menuPushToFilter)
                End If

                ' The drill-down header is shown when any drill-down submenu has entries. It is
                ' tagged with the whole member collection, not with a single member.
                If menuDrillDownMember.DropDownItems.Count > 0 Or menuDrillDownLevel.DropDownItems.Count > 0 Or menuDrillDownSet.DropDownItems.Count > 0 Then

                    PopupMenu.Items.Add(New ToolStripSeparator)
                    PopupMenu.Items.Add(menuDrillDownCell)
                    menuDrillDownCell.Tag = MyQueryCellMembers

                End If

                If menuDrillDownSet.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownSet)

                    ' A "more options" entry is added only when there are two or more choices. It
                    ' carries the full member collection rather than one member.
                    If menuDrillDownSet.DropDownItems.Count >= 2 Then

                        menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownSetMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillDownSet.DropDownItems.Add(ToolStripItem)

                    End If

                End If

                If menuDrillDownLevel.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownLevel)
                    If menuDrillDownLevel.DropDownItems.Count >= 2 Then

                        menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillDownLevel.DropDownItems.Add(ToolStripItem)

                    End If
                End If


                ' This extended submenu receives no entries in the loop above, so it is attached
                ' only if it already holds entries at this point.
                If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownLevelExtended)
                    If menuDrillDownLevelExtended.DropDownItems.Count >= 2 Then

                        menuDrillDownLevelExtended.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelExtendedMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillDownLevelExtended.DropDownItems.Add(ToolStripItem)

                    End If
                End If

                If menuDrillDownMember.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownMember)

                    If menuDrillDownMember.DropDownItems.Count >= 2 Then

                        menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillDownMember.DropDownItems.Add(ToolStripItem)

                    End If

                End If


                ' Like the extended level menu, this submenu is attached only when it already
                ' holds entries, and it gets "more options" only with two or more.
                If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
                    PopupMenu.Items.Add(menuDrillDownMemberExtended)

                    If menuDrillDownMemberExtended.DropDownItems.Count >= 2 Then

                        menuDrillDownMemberExtended.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberExtendedMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillDownMemberExtended.DropDownItems.Add(ToolStripItem)

                    End If

                End If

                ' The drill-up header appears when either drill-up submenu has entries, and it is
                ' tagged with the full member collection.
                If menuDrillUpSet.DropDownItems.Count > 0 Or menuDrillUpMember.DropDownItems.Count > 0 Then

                    PopupMenu.Items.Add(New ToolStripSeparator)
                    PopupMenu.Items.Add(menuDrillUpCell)
                    menuDrillUpCell.Tag = MyQueryCellMembers

                End If

                If menuDrillUpSet.DropDownItems.Count > 0 Then

                    PopupMenu.Items.Add(menuDrillUpSet)
                    If menuDrillUpSet.DropDownItems.Count >= 2 Then

                        menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpSetMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillUpSet.DropDownItems.Add(ToolStripItem)

                    End If

                End If

                ' Drill-up-member entries exist only for members that passed the parent-name test
                ' in the loop, so this submenu can be empty while Drill-up-set is not.
                If menuDrillUpMember.DropDownItems.Count > 0 Then

                    PopupMenu.Items.Add(menuDrillUpMember)
                    If menuDrillUpMember.DropDownItems.Count >= 2 Then

                        menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator)
                        Dim ToolStripItem As ToolStripItem
                        ToolStripItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpMemberMoreOptions)
                        ToolStripItem.Tag = MyQueryCellMembers
                        menuDrillUpMember.DropDownItems.Add(ToolStripItem)

                    End If

                End If

                ' These are called after the popup is fully assembled, so they act on the items
                ' added above.
                SetGraphEditionRestrictions()
                SetDesignerTableOperationRestrictions()
                SetTableMDXRestrictions()

            End If
        End If
    End Sub

End Class
End Namespace
