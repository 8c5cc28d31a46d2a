' Handles mouse and drag events for a query designer's dimension tree, and refreshes the
' popup-menu captions from localized resources. Mouse-down clears the previous highlight, finds
' the node under the cursor and stores it in mvarSelectedNode. It then enables context-menu items
' according to the exact runtime type of the object in the node's Tag. Mouse-up shows that popup
' menu on a right click. Item drag uses the enabled state of the add-to menu items as its
' permission, then starts a copy drag whose payload is the result of the tagged object's Clone,
' keyed by the object's type.
Imports GarroTix.Connectors.MSOlap80

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Restores the tree's own colors on the previously highlighted node and forgets it, so a
        ' click that hits nothing leaves no node highlighted.
        If Not (mvarSelectedNode Is Nothing) Then
            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        ' Refresh and search are turned off on every click, and clear-cache is set on both later
        ' paths; other items keep their earlier state unless a branch below sets them.
        menuRefresh.Enabled = False
        menuSearchMembers.Enabled = False

        ' While the parent is busy, no node is selected. This branch and the two exits below share
        ' the same repaint-and-notify sequence, raising IsAddinChanging with Nothing.
        If (Me.IsCPParentBusy = True) Then
            PaintSelectedNode()
            RaiseEvent PropertyChanged(Me, PropertyEnum.IsAddinChanging, Nothing)
            Exit Sub
        End If

        ' Hit-tests the click coordinates; a click on empty space or on a node without a Tag takes
        ' the same early exit.
        Dim node As TreeNode = Me.NodeHitTest(e.X, e.Y)
        If node Is Nothing Then
            PaintSelectedNode()
            RaiseEvent PropertyChanged(Me, PropertyEnum.IsAddinChanging, Nothing)
            Exit Sub
        End If

        Dim item As Object = node.Tag
        If item Is Nothing Then
            PaintSelectedNode()
            RaiseEvent PropertyChanged(Me, PropertyEnum.IsAddinChanging, Nothing)
            Exit Sub
        End If

        ' The node is stored both on the control and in mvarSelectedNode before painting, so the
        ' paint call and the later cases that read mvarSelectedNode.Tag see this node.
        Me.TreeViewControl.SelectedNode = node
        mvarSelectedNode = node
        PaintSelectedNode()

        ' Cached member hierarchies (node names beginning "Cached|Members") get a restricted menu:
        ' refresh and search on, the listed other items off, and ItemSelected is not raised for
        ' them.
        If (item.GetType Is GetType(AdomdInterop.Server.Heirarchy)) AndAlso (node.Name.StartsWith("Cached|Members")) Then
            menuRefresh.Enabled = True
            menuSearchMembers.Enabled = True

            menuProperties.Enabled = False
            MenuExportLocal.Enabled = False
            MenuExportMaster.Enabled = False
            MenuExport.Enabled = False

            menuCreateCalculatedMember.Enabled = False
            MenuImport.Enabled = False

            menuCreateCalculatedSet.Enabled = False
            menuOlapAddMembers.Enabled = False

            menuOlapAddToColumns.Enabled = False
            menuOlapAddToFilter.Enabled = False
            menuOlapAddToMeasures.Enabled = False
            menuOlapAddToMemberProperties.Enabled = False
            menuOlapAddToRows.Enabled = False
            menuClear.Enabled = False

            ' GetNodeCount(False) counts direct children only; for example, a cached node with 3
            ' child nodes enables clear-cache, and one with 0 disables it.
            If (mvarSelectedNode.GetNodeCount(False) > 0) Then
                menuClearCache.Enabled = True
            Else
                menuClearCache.Enabled = False

            End If

            Exit Sub

        End If

        ' Every other tagged node reaches this point; ItemSelected carries the Tag object to
        ' listeners before the menu is adjusted.
        menuClearCache.Enabled = False

        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, item)

        Dim b As Boolean = True
        ' Select Case True runs only the first case whose test is True. Types are compared exactly
        ' with Is, so a subclass of a listed type matches none of them. mvarSelectedNode.Tag in
        ' the later cases is the same object as item.
        Select Case True
            Case item.GetType Is GetType(AdomdInterop.Server.Heirarchy)
                If (node.Name.StartsWith("Cached|Members")) Then
                    menuRefresh.Enabled = True
                    menuSearchMembers.Enabled = True
                Else
                    ' Hierarchies that are not cached can be refreshed and searched, but adding
                    ' members and creating calculated sets or members are turned off.
                    menuRefresh.Enabled = True
                    menuSearchMembers.Enabled = True
                    menuOlapAddMembers.Enabled = False
                    menuOlapAddMembersToColumns.Enabled = False
                    menuOlapAddMembersToRows.Enabled = False
                    menuOlapAddMembersToFilter.Enabled = False
                    menuCreateCalculatedSet.Enabled = False
                    menuCreateCalculatedMember.Enabled = False
                End If

            Case item.GetType Is GetType(AdomdInterop.Server.Level)
                menuRefresh.Enabled = True
                ' Measure levels can be refreshed but not searched for members.
                If (CType(item, AdomdInterop.Server.Level).IsMeasureLevel = False) Then
                    menuSearchMembers.Enabled = True
                End If
                ' Add-members needs more than one child node: 1 child leaves it off, 2 turn it on.
                If Not (node.Nodes Is Nothing) AndAlso (node.Nodes.Count > 1) Then
                    menuOlapAddMembers.Enabled = True
                Else
                    menuOlapAddMembers.Enabled = False
                End If

            Case item.GetType Is GetType(AdomdInterop.Server.Member)
                ' Only members whose MemberChildrenCardinality is above 0 get refresh and search;
                ' a member with 0 still gets clear-member, which is also made visible.
                If (CType(item, AdomdInterop.Server.Member).MemberChildrenCardinality > 0) Then
                    menuRefresh.Enabled = True
                    menuSearchMembers.Enabled = True
                End If
                menuClearMember.Enabled = True
                menuClearMember.Visible = True

                Exit Select
            Case item.GetType Is GetType(AdomdInterop.Server.LocalCalculatedMembers)
                menuRefresh.Enabled = True
                Exit Select
            Case item.GetType Is GetType(AdomdInterop.Server.LocalCalculatedSets)
                menuRefresh.Enabled = True
                MenuExportLocal.Enabled = True
                ' Export to master follows IsMasterLicense, while export to local is always on for
                ' this type.
                MenuExportMaster.Enabled = Me.IsMasterLicense
                Exit Select
            Case item.GetType Is GetType(AdomdInterop.Server.NamedSetGroups)
                menuRefresh.Enabled = True
                Exit Select
            Case item.GetType Is GetType(AdomdInterop.Server.NamedSetGroup)
                menuRefresh.Enabled = True
                Exit Select
            Case item.GetType Is GetType(AdomdInterop.Server.NamedSet)
                menuRefresh.Enabled = True
                ' Edit, delete and local export are all gated on menuDelete existing, including
                ' menuEdit.
                If Not menuDelete Is Nothing Then
                    menuEdit.Enabled = True
                    menuDelete.Enabled = True
                    MenuExportLocal.Enabled = True
                End If
                Exit Select
            Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.CPMeasureGroup)
                Dim s As AdomdInterop.Server.CPMeasureGroup = CType(mvarSelectedNode.Tag, AdomdInterop.Server.CPMeasureGroup)
                ' Among measure groups, only calculated ones (mgCalculated) can be refreshed.
                If (s.MeasureGroupType = AdomdInterop.Server.MeasureGroupEnum.mgCalculated) Then
                    menuRefresh.Enabled = True
                End If
            Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.Dimension)
                Dim d As AdomdInterop.Server.Dimension = CType(mvarSelectedNode.Tag, AdomdInterop.Server.Dimension)
                ' Among dimensions, only the measure dimension can be refreshed.
                If (d.IsMeasureDimension = True) Then
                    menuRefresh.Enabled = True
                End If
            Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.KPI)
                Dim k As AdomdInterop.Server.KPI = CType(mvarSelectedNode.Tag, AdomdInterop.Server.KPI)
            Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.CPInnerQueryGroups)
                ' The create item is enabled only when the menu has that entry; refresh is enabled
                ' either way.
                If Not (MenuCreateInnerQueryGroup Is Nothing) Then
                    MenuCreateInnerQueryGroup.Enabled = True
                End If
                menuRefresh.Enabled = True
            Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.CPInnerQueryGroup)
                If Not (MenuCreateInnerQuery Is Nothing) Then
                    MenuCreateInnerQuery.Enabled = True
                End If
                menuRefresh.Enabled = True
        End Select

        ' Properties is on for every node that reaches here, including types no case matched.
        menuProperties.Enabled = True

        ' Find is available only when a Cube node is selected; every other selection turns it off.
        menuFind.Enabled = (mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.Cube))

    End Sub

    ''' <summary>
    ''' Opens the context menu on a right-button release over a tagged node, provided the menu has
    ''' at least one item.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim node As TreeNode = Me.NodeHitTest(e.X, e.Y)
        If node Is Nothing Then
            Exit Sub
        End If

        If node.Tag Is Nothing Then
            Exit Sub
        End If

        If (PopupMenu.Items.Count = 0) Then Exit Sub

        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' e.X and e.Y are relative to the tree control, so they are converted to screen
            ' coordinates for Show.
            Dim pt As New Point(e.X, e.Y)
            PopupMenu.Show(Me.TreeViewControl.PointToScreen(pt))
        End If
    End Sub

    Protected Overrides Sub OnTreeViewItemDrag( _
                    ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        ' Only left-button drags start a drag-and-drop.
        If (e.Button <> Windows.Forms.MouseButtons.Left) Then
            Exit Sub
        End If

        ' A drag is refused when all four add-to targets (columns, filter, measures, rows) are
        ' disabled. Their state comes from mouse-down and any other code that sets these items.
        If ((menuOlapAddToColumns.Enabled = False) _
            AndAlso (menuOlapAddToFilter.Enabled = False) _
            AndAlso (menuOlapAddToMeasures.Enabled = False) _
            AndAlso (menuOlapAddToRows.Enabled = False)) Then
            Exit Sub
        End If

        Try
            If TypeOf e.Item Is TreeNode Then
                Dim node As TreeNode = CType(e.Item, TreeNode)
                Dim item As Object = node.Tag
                If Not (item Is Nothing) Then
                    Dim t As Type = item.GetType
                    ' aa is True, so each Case compares True with a type test and the first
                    ' matching type wins, just as with Select Case True.
                    Dim aa As Boolean = True
                    Select Case True
                        Case aa = (t Is GetType(AdomdInterop.Server.Heirarchy))
                            ' For each supported type the drag payload becomes the value returned
                            ' by that type's Clone, not the node's Tag. Some overloads also pass
                            ' the item's Name.
                            item = CType(item, AdomdInterop.Server.Heirarchy).Clone( _
                                                CType(item, AdomdInterop.Server.Heirarchy))
                        Case aa = (t Is GetType(AdomdInterop.Server.Level))
                            item = CType(item, AdomdInterop.Server.Level).Clone(CType(item, AdomdInterop.Server.Level))
                        Case aa = (t Is GetType(AdomdInterop.Server.Member))
                            item = CType(item, AdomdInterop.Server.Member).Clone(CType(item, AdomdInterop.Server.Member))
                        Case aa = (t Is GetType(AdomdInterop.Server.Measure))
                            ' A Measure is rebuilt as a new global-scope measure in the original's
                            ' measure group, then filled by Clone from the original with three
                            ' empty strings.
                            Dim a As New AdomdInterop.Server.Measure( _
                                        CType(item, AdomdInterop.Server.Measure).MeasureGroup, _
                                        AdomdInterop.Server.MeasureScopeEnum.msGlobal)
                            item = a.Clone(CType(item, AdomdInterop.Server.Measure), _
                                    "", "", "")
                        Case aa = (t Is GetType(AdomdInterop.Server.CPMeasureGroup))
                            item = CType(item, AdomdInterop.Server.CPMeasureGroup).Clone(CType(item, AdomdInterop.Server.CPMeasureGroup))
                        Case aa = (t Is GetType(AdomdInterop.Server.LocalCalculatedMember))
                            item = CType(item, AdomdInterop.Server.LocalCalculatedMember).Clone( _
                                        CType(item, AdomdInterop.Server.LocalCalculatedMember), CType(item, AdomdInterop.Server.LocalCalculatedMember).Name)
                        Case aa = (t Is GetType(AdomdInterop.Server.LocalCalculatedSet))
                            item = CType(item, AdomdInterop.Server.LocalCalculatedSet).Clone( _
                                        CType(item, AdomdInterop.Server.LocalCalculatedSet), CType(item, AdomdInterop.Server.LocalCalculatedSet).Name)
                        Case aa = (t Is GetType(AdomdInterop.Server.NamedSet))
                            item = CType(item, AdomdInterop.Server.NamedSet).Clone( _
                                        CType(item, AdomdInterop.Server.NamedSet), CType(item, AdomdInterop.Server.NamedSet).Name)
                        Case aa = (t Is GetType(AdomdInterop.Server.CPInnerQuery))
                            item = CType(item, AdomdInterop.Server.CPInnerQuery).Clone()
                        ' Any other tagged type starts no drag.
                        Case Else
                            Exit Sub
                    End Select
                    'put item in datasource and begin drag...
                    Dim data As New DataObject()
                    Dim effects As DragDropEffects = DragDropEffects.Copy
                    ' The payload is stored under the original runtime type t, so a drop target
                    ' must ask for that same type to read it; Copy is the only effect offered.
                    data.SetData(t, item)
                    Me.TreeViewControl.DoDragDrop(data, effects)
                End If
            End If
        Catch ex As Exception
            ' Any exception from cloning or from DoDragDrop is shown in an error box and does not
            ' leave the event handler.
            MessageBox.Show("d-n-d" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies localized captions to the popup menu after the base class has reset its own.
    ''' </summary>
    Public Overrides Sub ResetLocalization()
        MyBase.ResetLocalization()
        ' The empty Catch means that if any assignment throws, every caption after it is skipped
        ' without notice.
        Try
            menuCut.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CUT
            menuCopy.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_COPY
            menuPaste.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PASTE
            menuDelete.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
            menuProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PROPERTIES
            menuRefresh.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_REFRESH
            menuSearchMembers.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_SEARCH_MEMBERS

            menuOlapAddToRows.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_ROWS
            menuOlapAddToColumns.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_COLUMNS
            menuOlapAddToFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_FILTER
            menuOlapAddToMeasures.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_DATA
            menuOlapAddToMemberProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_MEMBER_PROPERTIES
            menuClear.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR
            menuClearRows.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_ROWS
            menuClearColumns.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_COLUMNS
            menuClearFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_FILTER
            menuClearMeasures.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_DATA
            menuClearMemberProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_MEMBER_PROPERTY
            menuOlapAddMembers.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_MEMBERS
            menuOlapAddMembersToRows.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_MEMBERS_TO_ROWS
            menuOlapAddMembersToColumns.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_MEMBERS_TO_COLUMNS
            menuOlapAddMembersToFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_MEMBERS_TO_FILTER

            ' Creation items are captioned only in the display modes that use them; in other modes
            ' their text is left as it was.
            If (Me.mvarDisplayMode = DisplayModeEnum.Dimension_Master) OrElse _
                (Me.mvarDisplayMode = DisplayModeEnum.Dimension_Viewer) Then
                menuCreateCalculatedMember.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_MEMBER
                menuCreateCalculatedSet.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_SET
            End If

            If (Me.mvarDisplayMode = DisplayModeEnum.NamedSet_Viewer) Then
                menuCreateNamedSetGroup.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_NAMED_SET_GROUP
                menuCreateNamedSet.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_NAMED_SET
            End If

            If (mvarDisplayMode = DisplayModeEnum.Measure_Viewer) Then
                menuCreateMeasureGroup.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_MEASURE_GROUP
                menuCreateMeasure.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_MEASURE
            End If

            If (Me.mvarDisplayMode = DisplayModeEnum.Kpi_Viewer) Then
                menuViewKPIs.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_VIEW_KPIS
            End If

            menuEdit.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT

            MenuExport.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_CATALOG
            MenuImport.Text = My.Resources.CubePlayerLocalization.MENU_IMPORT_FROM_CATALOG

            menuClearCache.Text = My.Resources.CubePlayerLocalization.Z0035_CLEAR_CACHE
            menuClearMember.Text = My.Resources.CubePlayerLocalization.Z0035_CLEAR_MEMBER

            ' The Find caption is prefixed with the literal shortcut text "Ctrl+F - " before the
            ' localized word.
            menuFind.Text = "Ctrl+F - " & My.Resources.CubePlayerLocalization.Z0036_FIND

            menuCubeViews.Text = My.Resources.CubePlayerLocalization.Z0049_CUBE_VIEWS
            menuSort.Text = My.Resources.CubePlayerLocalization.Z0050_SORT

            ' The sort submenu is indexed by position: entry 0 gets the by-name caption and entry
            ' 1 the by-design caption. Fewer than two entries raise an exception, which the Catch
            ' swallows.
            menuSort.DropDownItems(0).Text = My.Resources.CubePlayerLocalization.Z0050_SORT_BY_NAME
            menuSort.DropDownItems(1).Text = My.Resources.CubePlayerLocalization.Z0050_SORT_BY_DESIGN

        Catch ex As Exception

        End Try
    End Sub

#Region " popupMenu "

#End Region

#Region " common localization strings "

#End Region

End Class
End Namespace
