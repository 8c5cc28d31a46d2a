' Handles the designer tree's context-menu commands for searching dimension members and for
' clearing or creating query parts. The search handler branches on the exact runtime type of the
' selected node's Tag (Level, Member or Heirarchy). It fetches candidate members through
' SelectLevelMembers, SelectChildMembers or SelectHeirarchyMembers, lets the user pick from them
' in DialogOrganizeSearchMembers, and then rebuilds or extends the tree under mvarSelectedNode
' from the chosen list. The clear commands only raise PropertyChanged with a PropertyEnum value,
' leaving the actual clearing to that event's handlers. The named-set commands create a set or a
' group through helper methods and insert a tagged node under the current TreeViewControl
' selection.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd.ConstraintHelper
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.ElementTagProcessor
Imports GarroTix.Controls.MSOlap80.AdomdConstants
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

#Region "Menus"

    ''' <summary>
    ''' Runs when the search menu item is clicked and works on mvarSelectedNode rather than the
    ''' tree's SelectedNode. Nothing happens unless that node exists and carries a Tag, because the
    ''' Tag's type picks the branch below.
    ''' </summary>
    Private Sub OnMenuSearchMembers(ByVal sender As Object, ByVal e As EventArgs) Handles menuSearchMembers.Click
        If mvarSelectedNode Is Nothing Then : Exit Sub : End If
        If mvarSelectedNode.Tag Is Nothing Then : Exit Sub : End If
        ' Hides the finder before any dialog opens; any exception from hiding it is swallowed, so
        ' it cannot stop the search.
        Try
            If Not Me Is Nothing Then
                If Not Me.finder Is Nothing Then
                    Me.finder.Hide()
                End If
            End If
        Catch ex As Exception
        End Try
        ' Compares exact runtime types, so a Tag whose type only derives from Level, Member or
        ' Heirarchy does not match here and falls through to the next test.
        Select Case mvarSelectedNode.Tag.GetType Is GetType(Level)
            Case True
' Jump target for the retry and reopen paths below. Control comes back here either for one retry
' after an empty result or after the dialog closes without OK.
startall:
                Dim collMembers As Members = Nothing
                With CType(mvarSelectedNode.Tag, Level)
                    ' Measure levels are not searched; the handler returns without touching the
                    ' tree.
                    If .IsMeasureLevel Then
                        Exit Sub
                    End If
                    ' Cleared before the query, so any value later handed to the dialog as
                    ' MDXSearchCommand was set during this call's member selection and is not left
                    ' over from an earlier search.
                    MdxSearch = ""
                    collMembers = SelectLevelMembers(CType(mvarSelectedNode.Tag, Level), "Search")
                    If collMembers Is Nothing Then : Exit Sub : End If
                    ' An empty result is retried once, and only when StartNewSearch is set. The
                    ' flag is cleared before the jump, so a second empty result exits instead of
                    ' looping. A non-empty result also clears the flag.
                    If collMembers.Count <= 0 Then
                        If StartNewSearch Then
                            StartNewSearch = False
                            GoTo startall
                        Else
                            Exit Sub
                        End If
                    Else
                        StartNewSearch = False
                    End If
                    If collMembers.Count > 0 Then
                        Dim arrCol As ArrayList = Nothing
                        ' .Heirarchy() is evaluated in the argument list while the outer With
                        ' still refers to the Level, so the dialog receives that level's hierarchy
                        ' together with the fetched members.
                        With New DialogOrganizeSearchMembers(.Heirarchy(), collMembers, False)
                            .ImageList16 = Me.ImageList16
                            .ImageList16Olap = Me.ImageList16Olap
                            .SetButtonIcons()
                            .IsItDesigner = True

                            ' to avoid double query execution
                            .MDXSearchCommand = MdxSearch

                            .ShowDialog(Me)
                            ' Members is only read when the dialog reports OK; otherwise arrCol
                            ' stays Nothing. The dialog's own reference to the list is then
                            ' dropped before it is closed and disposed, while arrCol still holds
                            ' the list.
                            If .DialogOk = True Then arrCol = .Members
                            .Members = Nothing
                            .Close()
                            .Dispose()
                        End With : GC.Collect()
                        ' Nothing here means the dialog was not confirmed, which sends control
                        ' back to startall: the members are queried again and the dialog reopens.
                        ' An OK with an empty list ends the handler and leaves the tree unchanged.
                        If arrCol Is Nothing Then : GoTo startall : End If
                        If arrCol.Count <= 0 Then : Exit Sub : End If
                        Dim myEnum As IEnumerator = arrCol.GetEnumerator
                        With TreeViewControl

                            ' The children of the selected node are replaced with the chosen
                            ' members, not merged with them. This happens inside one
                            ' BeginUpdate/EndUpdate pair, so the tree repaints once.
                            .BeginUpdate()
                            mvarSelectedNode.Nodes.Clear()

                            Do While myEnum.MoveNext
                                ' Entries of any other type in the returned list are skipped. For
                                ' example, a list of three with one non-Member entry yields two
                                ' child nodes.
                                If myEnum.Current.GetType Is GetType(Member) Then
                                    Dim mem As Member = CType(myEnum.Current, Member)
                                    Dim cNode As TreeNode = Nothing
                                    ' The image index depends only on whether MemberExpression is
                                    ' empty: 33 when it is empty and 34 otherwise, used for both
                                    ' the normal and the selected image.
                                    If mem.MemberExpression = "" Then
                                        cNode = New TreeNode(mem.MemberCaption, 33, 33)
                                    Else
                                        cNode = New TreeNode(mem.MemberCaption, 34, 34)
                                    End If
                                    cNode.Tag = mem
                                    mvarSelectedNode.Nodes.Add(cNode)
                                    ' A member with at least one child gets a single
                                    ' "_Dummy_node_" child, which gives it an expand button
                                    ' without loading its children here. A cardinality of 0 leaves
                                    ' the node a leaf.
                                    If mem.MemberChildrenCardinality > 0 Then
                                        Dim cDummyNode As New TreeNode("_Dummy_node_")
                                        cNode.Nodes.Add(cDummyNode)
                                    End If
                                End If
                            Loop
                            ' If the placeholder text is the node's only child, the node is
                            ' collapsed; otherwise it is expanded so the new members are visible.
                            If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                                mvarSelectedNode.Collapse()
                            Else
                                mvarSelectedNode.Expand()
                            End If
                            .EndUpdate()
                        End With
                        Exit Sub
                    Else
                        ' Adds each fetched member directly, without the dialog, using the same
                        ' image and placeholder rules as the dialog path.
                        With TreeViewControl
                            .BeginUpdate()
                            mvarSelectedNode.Nodes.Clear()
                            For Each itm As Member In collMembers
                                If itm.MemberExpression = "" Then
                                    Dim cNode As New TreeNode(itm.MemberCaption, 33, 33)
                                    cNode.Tag = itm
                                    mvarSelectedNode.Nodes.Add(cNode)
                                    If itm.MemberChildrenCardinality > 0 Then
                                        Dim cDummyNode As New TreeNode("_Dummy_node_")
                                        cNode.Nodes.Add(cDummyNode)
                                    End If
                                Else
                                    Dim cNode As New TreeNode(itm.MemberCaption, 34, 34)
                                    cNode.Tag = itm
                                    mvarSelectedNode.Nodes.Add(cNode)
                                    If itm.MemberChildrenCardinality > 0 Then
                                        Dim cDummyNode As New TreeNode("_Dummy_node_")
                                        cNode.Nodes.Add(cDummyNode)
                                    End If
                                End If
                            Next
                            If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                                mvarSelectedNode.Collapse()
                            Else
                                mvarSelectedNode.Expand()
                            End If
                            .EndUpdate()
                        End With
                    End If
                End With
            Case Else
                Select Case mvarSelectedNode.Tag.GetType Is GetType(Member)
                    Case True
' Same retry-and-reopen flow as the level branch, but for the children of a selected member,
' fetched through SelectChildMembers.
startallmem:
                        Dim collMembers As Members = Nothing
                        With CType(mvarSelectedNode.Tag, Member)
                            MdxSearch = ""
                            collMembers = SelectChildMembers(CType(mvarSelectedNode.Tag, Member))

                            If collMembers Is Nothing Then : Exit Sub : End If

                            If collMembers.Count <= 0 Then
                                If StartNewSearch Then
                                    StartNewSearch = False
                                    GoTo startallmem
                                Else
                                    Exit Sub
                                End If
                            End If

                            If collMembers.Count > 0 Then
                                Dim arrCol As ArrayList = Nothing
                                ' Here .Heirarchy() comes from the selected Member. Unlike the
                                ' level branch, the dialog's Members reference is not reset and no
                                ' collection is forced after disposal.
                                With New DialogOrganizeSearchMembers(.Heirarchy(), collMembers, False)
                                    .ImageList16 = Me.ImageList16
                                    .ImageList16Olap = Me.ImageList16Olap
                                    .SetButtonIcons()
                                    .IsItDesigner = True

                                    ' to avoid double query execution
                                    .MDXSearchCommand = MdxSearch

                                    .ShowDialog(Me)
                                    If .DialogOk = True Then arrCol = .Members
                                    .Close()
                                    .Dispose()
                                End With
                                ' Cancelling reruns SelectChildMembers and reopens the dialog,
                                ' matching the level branch.
                                If arrCol Is Nothing Then : GoTo startallmem : End If
                                If arrCol.Count <= 0 Then : Exit Sub : End If
                                Dim myEnum As IEnumerator = arrCol.GetEnumerator
                                With TreeViewControl
                                    .BeginUpdate()
                                    mvarSelectedNode.Nodes.Clear()
                                    Do While myEnum.MoveNext
                                        If myEnum.Current.GetType Is GetType(Member) Then
                                            Dim mem As Member = CType(myEnum.Current, Member)
                                            ' Placeholder members are not added as nodes here.
                                            ' AddCascadeMembers receives the member and the
                                            ' selected node and does the insertion itself.
                                            If mem.MemberIsPlaceholder Then
                                                Me.AddCascadeMembers(mem, mvarSelectedNode)
                                            Else
                                                Dim cNode As TreeNode = Nothing
                                                If mem.MemberExpression = "" Then
                                                    cNode = New TreeNode(mem.MemberCaption, 33, 33)
                                                Else
                                                    cNode = New TreeNode(mem.MemberCaption, 34, 34)
                                                End If
                                                cNode.Tag = mem
                                                mvarSelectedNode.Nodes.Add(cNode)
                                                If mem.MemberChildrenCardinality > 0 Then
                                                    Dim cDummyNode As New TreeNode("_Dummy_node_")
                                                    cNode.Nodes.Add(cDummyNode)
                                                End If
                                            End If
                                        End If
                                    Loop
                                    If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                                        mvarSelectedNode.Collapse()
                                    Else
                                        mvarSelectedNode.Expand()
                                    End If
                                    .EndUpdate()
                                End With
                                Exit Sub
                            Else
                                ' Direct fill from collMembers, with the same placeholder handling
                                ' through AddCascadeMembers as the dialog path.
                                With TreeViewControl
                                    .BeginUpdate()
                                    mvarSelectedNode.Nodes.Clear()
                                    For Each itm As Member In collMembers
                                        If itm.MemberIsPlaceholder Then
                                            Me.AddCascadeMembers(itm, mvarSelectedNode)
                                        Else
                                            If itm.MemberExpression = "" Then
                                                Dim cNode As New TreeNode(itm.MemberCaption, 33, 33)
                                                cNode.Tag = itm
                                                mvarSelectedNode.Nodes.Add(cNode)
                                                If itm.MemberChildrenCardinality > 0 Then
                                                    Dim cDummyNode As New TreeNode("_Dummy_node_")
                                                    cNode.Nodes.Add(cDummyNode)
                                                End If
                                            Else
                                                Dim cNode As New TreeNode(itm.MemberCaption, 34, 34)
                                                cNode.Tag = itm
                                                mvarSelectedNode.Nodes.Add(cNode)
                                                If itm.MemberChildrenCardinality > 0 Then
                                                    Dim cDummyNode As New TreeNode("_Dummy_node_")
                                                    cNode.Nodes.Add(cDummyNode)
                                                End If
                                            End If
                                        End If
                                    Next
                                    If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                                        mvarSelectedNode.Collapse()
                                    Else
                                        mvarSelectedNode.Expand()
                                    End If
                                    .EndUpdate()
                                End With
                            End If
                        End With
                    Case Else
                        ' Hierarchy search differs from the other two branches. It does not reset
                        ' MdxSearch, has no empty-result retry and does not set IsItDesigner, and
                        ' a cancelled dialog simply ends the handler without requerying.
                        Select Case mvarSelectedNode.Tag.GetType Is GetType(Heirarchy)
                            Case True
                                Dim arrMembers As Members = Nothing
                                With CType(mvarSelectedNode.Tag, Heirarchy)
                                    ' Measure hierarchies are not searched.
                                    If .IsMeasureHierarchy Then
                                        Exit Sub
                                    End If
                                    arrMembers = SelectHeirarchyMembers(CType(mvarSelectedNode.Tag, Heirarchy), "Search")
                                    If arrMembers Is Nothing Then : Exit Sub : End If
                                    If arrMembers.Count <= 0 Then : Exit Sub : End If
                                    If arrMembers.Count > 0 Then
                                        Dim arrCol As ArrayList = Nothing
                                        With New DialogOrganizeSearchMembers(CType(mvarSelectedNode.Tag, Heirarchy), arrMembers, False)
                                            .ImageList16 = Me.ImageList16
                                            .ImageList16Olap = Me.ImageList16Olap
                                            .SetButtonIcons()

                                            ' to avoid double query execution
                                            .MDXSearchCommand = MdxSearch

                                            .ShowDialog(Me)
                                            If .DialogOk = True Then arrCol = .Members
                                            .Members = Nothing
                                            .Close()
                                            .Dispose()
                                        End With : GC.Collect()
                                        If arrCol Is Nothing Then : Exit Sub : End If
                                        If arrCol.Count <= 0 Then : Exit Sub : End If

                                        Dim myEnum As IEnumerator = arrCol.GetEnumerator
                                        ' Looks for a child whose Name key, not its Text, is
                                        ' "Cached|Members". If one is found, results go beneath
                                        ' it; otherwise they go directly under the hierarchy node.
                                        ' For example, a hierarchy node holding level nodes plus a
                                        ' Cached|Members node gets its new members under that
                                        ' node, and the levels stay in place.
                                        Dim hLevel As TreeNode = Nothing
                                        For Each b As TreeNode In mvarSelectedNode.Nodes
                                            If b.Name = "Cached|Members" Then
                                                hLevel = b
                                                Exit For
                                            End If
                                        Next
                                        ' This branch has no Nodes.Clear, so the chosen members
                                        ' are appended to whatever the target node already holds,
                                        ' and repeated searches accumulate.
                                        With TreeViewControl
                                            .BeginUpdate()
                                            Do While myEnum.MoveNext
                                                If myEnum.Current.GetType Is GetType(Member) Then
                                                    Dim mem As Member = CType(myEnum.Current, Member)
                                                    Dim cNode As TreeNode = Nothing
                                                    If mem.MemberExpression = "" Then
                                                        cNode = New TreeNode(mem.MemberCaption, 33, 33)
                                                    Else
                                                        cNode = New TreeNode(mem.MemberCaption, 34, 34)
                                                    End If
                                                    cNode.Tag = mem
                                                    If hLevel Is Nothing Then
                                                        mvarSelectedNode.Nodes.Add(cNode)
                                                    Else
                                                        hLevel.Nodes.Add(cNode)
                                                    End If
                                                    If mem.MemberChildrenCardinality > 0 Then
                                                        Dim cDummyNode As New TreeNode("_Dummy_node_")
                                                        cNode.Nodes.Add(cDummyNode)
                                                    End If
                                                End If
                                            Loop
                                            ' The expand-or-collapse decision is made on the node
                                            ' that actually received the members: hLevel when it
                                            ' exists, otherwise the hierarchy node.
                                            If hLevel Is Nothing Then
                                                If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                                                    mvarSelectedNode.Collapse()
                                                Else
                                                    mvarSelectedNode.Expand()
                                                    ' The placeholder scan runs only when more than one
                                                    ' child exists and stops at the first match.
                                                    ' Exceptions inside it are swallowed, so EndUpdate
                                                    ' is still reached.
                                                    Try
                                                        If mvarSelectedNode.Nodes.Count > 1 Then
                                                            For Each g As TreeNode In mvarSelectedNode.Nodes
                                                                If g.Text = "_Dummy_node_" Then
                                                                    g.Nodes.Remove(g)
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                    Catch ex As Exception

                                                    End Try
                                                End If
                                            Else
                                                ' Same collapse/expand decision and placeholder scan
                                                ' as above, applied to the Cached|Members node.
                                                If hLevel.GetNodeCount(False) = 1 AndAlso hLevel.Nodes(0).Text = "_Dummy_node_" Then
                                                    hLevel.Collapse()
                                                Else
                                                    hLevel.Expand()
                                                    Try
                                                        If hLevel.Nodes.Count > 1 Then
                                                            For Each g As TreeNode In hLevel.Nodes
                                                                If g.Text = "_Dummy_node_" Then
                                                                    g.Nodes.Remove(g)
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                    Catch ex As Exception

                                                    End Try
                                                End If
                                            End If
                                            .EndUpdate()
                                        End With
                                    Else

                                        ' Direct fill that appends arrMembers under the hierarchy
                                        ' node itself, never under a Cached|Members child.
                                        With TreeViewControl
                                            .BeginUpdate()

                                            For Each itm As Member In arrMembers
                                                If itm.MemberExpression = "" Then
                                                    Dim cNode As New TreeNode(itm.MemberCaption, 33, 33)
                                                    cNode.Tag = itm
                                                    mvarSelectedNode.Nodes.Add(cNode)
                                                    If itm.MemberChildrenCardinality > 0 Then
                                                        Dim cDummyNode As New TreeNode("_Dummy_node_")
                                                        cNode.Nodes.Add(cDummyNode)
                                                    End If
                                                Else
                                                    Dim cNode As New TreeNode(itm.MemberCaption, 34, 34)
                                                    cNode.Tag = itm
                                                    mvarSelectedNode.Nodes.Add(cNode)
                                                    If itm.MemberChildrenCardinality > 0 Then
                                                        Dim cDummyNode As New TreeNode("_Dummy_node_")
                                                        cNode.Nodes.Add(cDummyNode)
                                                    End If
                                                End If
                                            Next

                                            If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                                                mvarSelectedNode.Collapse()
                                            Else
                                                mvarSelectedNode.Expand()
                                                Try
                                                    If mvarSelectedNode.Nodes.Count > 1 Then
                                                        For Each g As TreeNode In mvarSelectedNode.Nodes
                                                            If g.Text = "_Dummy_node_" Then
                                                                g.Nodes.Remove(g)
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            End If
                                            .EndUpdate()
                                        End With
                                    End If
                                End With
                        End Select
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Each clear command only raises PropertyChanged with its PropertyEnum value and a Nothing
    ''' argument. Clearing the columns, filter, measures, member properties or rows is left to the
    ''' event's handlers.
    ''' </summary>
    Private Sub OnMenuClearColumns( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Handles menuClearColumns.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.ColumnsClear, Nothing)
    End Sub

    ''' <summary>
    ''' Raises FilterClear; no tree node is changed here.
    ''' </summary>
    Private Sub OnMenuClearFilter( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Handles menuClearFilter.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.FilterClear, Nothing)
    End Sub

    ''' <summary>
    ''' Raises MeasuresClear; no tree node is changed here.
    ''' </summary>
    Private Sub OnMenuClearMeasures( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Handles menuClearMeasures.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.MeasuresClear, Nothing)
    End Sub

    ''' <summary>
    ''' Raises MemberPropertiesClear; no tree node is changed here.
    ''' </summary>
    Private Sub OnMenuClearMemberProperties( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Handles menuClearMemberProperties.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.MemberPropertiesClear, Nothing)
    End Sub

    ''' <summary>
    ''' Raises RowsClear; no tree node is changed here.
    ''' </summary>
    Private Sub OnMenuClearRows( _
        ByVal sender As Object, _
        ByVal e As EventArgs) Handles menuClearRows.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.RowsClear, Nothing)
    End Sub

    ''' <summary>
    ''' Works only in Metadata display mode, with a cube loaded and the tree's own SelectedNode
    ''' tagged with exactly a NamedSetGroup. Unlike the search handler, it uses
    ''' TreeViewControl.SelectedNode rather than mvarSelectedNode.
    ''' </summary>
    Private Sub OnMenuCreateNamedSet(ByVal sender As Object, ByVal e As EventArgs) Handles menuCreateNamedSet.Click
        If mvarDisplayMode <> DisplayModeEnum.Metadata Then Exit Sub
        If mvarCube Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(NamedSetGroup) Then Exit Sub
        Dim grp As NamedSetGroup = CType(TreeViewControl.SelectedNode.Tag, NamedSetGroup)
        If grp Is Nothing Then : Exit Sub : End If
        ' If CreateCalculatedNamedSet returns Nothing, no set was produced and the tree is left
        ' unchanged.
        Dim newSet As NamedSet = Me.CreateCalculatedNamedSet(grp)
        If newSet Is Nothing Then : Exit Sub : End If
        ' The new set becomes a child of the group node with image index 42 and carries the
        ' NamedSet object in its Tag, the same way the search results carry their Member.
        Dim cNode As New TreeNode(newSet.Name, 42, 42)
        cNode.Tag = newSet
        TreeViewControl.SelectedNode.Nodes.Add(cNode)
        ' SelectNode receives the parent node and the new caption to pick the new child;
        ' EnsureVisible then scrolls it into view.
        SelectNode(TreeViewControl.SelectedNode, cNode.Text)
        cNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Requires the selected node to be tagged with the NamedSetGroups collection rather than a
    ''' single group. The new group is added beneath it with image index 41, under the same
    ''' display-mode and cube checks as named-set creation.
    ''' </summary>
    Private Sub OnMenuCreateNamedSetGroup(ByVal sender As Object, ByVal e As EventArgs) Handles menuCreateNamedSetGroup.Click
        If mvarDisplayMode <> DisplayModeEnum.Metadata Then Exit Sub
        If mvarCube Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(NamedSetGroups) Then Exit Sub
        ' CreateNewNamedSetGroup takes no argument; a Nothing result leaves the tree untouched.
        Dim grp As NamedSetGroup = CreateNewNamedSetGroup()
        If grp Is Nothing Then : Exit Sub : End If
        Dim cNode As New TreeNode(grp.Name, 41, 41)
        cNode.Tag = grp
        TreeViewControl.SelectedNode.Nodes.Add(cNode)
        cNode.EnsureVisible()
        ' Here the node is scrolled into view first, and then SelectNode picks it under the
        ' selected node by the group's Name.
        SelectNode(TreeViewControl.SelectedNode, grp.Name)
    End Sub

#End Region

End Class
End Namespace
