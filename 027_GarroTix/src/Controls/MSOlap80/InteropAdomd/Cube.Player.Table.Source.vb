' Builds filter menu entries for a dimension's hierarchies and handles clicks on the add, remove
' and replace filter menu items. AddFilterHierarchies fills a dimension's menu item with one child
' per hierarchy. Each child is tagged with its Server.Heirarchy and wired to OnAddFilterClicked.
' For SQLAS dimensions, hierarchies that belong to a group are nested under a display-folder item
' tagged with the Server.HierarchyGroup. The click handlers read the clicked item's Tag, resolve a
' level or a parser member from it, and hand the result to OnAddFilter, OnRemoveFilter or
' OnReplaceFilter.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Expects DimensionNode.Tag to hold a Server.Dimension. Entries are appended to the node's
        ''' existing DropDownItems, so calling this twice adds ungrouped hierarchies twice, while
        ''' folder items are looked up and reused.
        ''' </summary>
        Private Sub AddFilterHierarchies(ByVal DimensionNode As ToolStripMenuItem)

            Dim dimension As Server.Dimension = DimensionNode.Tag
            ' A dimension without true hierarchies gets no entries at all.
            If dimension.HasTrueHierarchies Then
                If dimension.ServerType = Server.OlapServerType.SQLAS Then
                    For Each hierarchy As Server.Heirarchy In dimension.Heirarchies
                        If hierarchy.HierarchyGroup Is Nothing Then
                            ' The icon shows the hierarchy origin: 48 for parent-child, 47 for
                            ' parent and 46 for normal. An origin matching none of these cases
                            ' adds no entry.
                            Select Case hierarchy.HierarchyOrigin
                                Case Server.HierarchyOriginEnum.ParentChild
                                    Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(48), AddressOf OnAddFilterClicked)
                                    ' The caption replaces the name as display text only when it
                                    ' is non-empty and differs from the name. The Tag keeps the
                                    ' hierarchy object, so the click handler never depends on the
                                    ' text.
                                    If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                                        tsMI.Text = hierarchy.Caption
                                    End If
                                    tsMI.Tag = hierarchy
                                    DimensionNode.DropDownItems.Add(tsMI)
                                Case Server.HierarchyOriginEnum.Parent
                                    Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(47), AddressOf OnAddFilterClicked)
                                    If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                                        tsMI.Text = hierarchy.Caption
                                    End If
                                    tsMI.Tag = hierarchy
                                    DimensionNode.DropDownItems.Add(tsMI)
                                Case Server.HierarchyOriginEnum.Normal
                                    Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(46), AddressOf OnAddFilterClicked)
                                    If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                                        tsMI.Text = hierarchy.Caption
                                    End If
                                    tsMI.Tag = hierarchy
                                    DimensionNode.DropDownItems.Add(tsMI)
                            End Select
                        Else
                            ' A grouped hierarchy goes under a folder item matched through its
                            ' DisplayFolder rather than directly under the dimension node.
                            Dim selectedHierarchyGroup As Server.HierarchyGroup = Nothing
                            Dim bFound As Boolean = False
                            Dim tsMIChosenDisplayFolder As ToolStripMenuItem = Nothing
                            If Not dimension.HierarchyGroups Is Nothing Then
                                If dimension.HierarchyGroups.Count > 0 Then

                                    ' The group is looked up by the hierarchy's DisplayFolder. If
                                    ' the lookup yields Nothing, the hierarchy is left out of the
                                    ' menu.
                                    selectedHierarchyGroup = dimension.HierarchyGroups(hierarchy.DisplayFolder)

                                    If Not selectedHierarchyGroup Is Nothing Then
                                        If DimensionNode.DropDownItems.Count > 0 Then
                                            ' The scan looks for a folder item whose Tag is
                                            ' exactly a Server.HierarchyGroup with a matching
                                            ' name. Hierarchy items, which are tagged with
                                            ' Server.Heirarchy, are passed over.
                                            For Each tsMIChosenDisplayFolder In DimensionNode.DropDownItems
                                                If Not tsMIChosenDisplayFolder.Tag Is Nothing Then
                                                    If GetType(Server.HierarchyGroup) Is tsMIChosenDisplayFolder.Tag.GetType() Then
                                                        If DirectCast(tsMIChosenDisplayFolder.Tag, Server.HierarchyGroup).Name.Equals(hierarchy.DisplayFolder) Then
                                                            bFound = True
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Else
                                            bFound = False
                                        End If
                                        ' Each folder item is created once, with icon 0 and no
                                        ' click handler, so clicking it only opens its submenu.
                                        ' For example, with two hierarchies in folder "A", the
                                        ' first creates the "A" item and the second finds it and
                                        ' nests under it.
                                        If Not bFound Then
                                            tsMIChosenDisplayFolder = New ToolStripMenuItem(selectedHierarchyGroup.Name, ImageList16Olap.Images(0))
                                            tsMIChosenDisplayFolder.Tag = selectedHierarchyGroup
                                            DimensionNode.DropDownItems.Add(tsMIChosenDisplayFolder)
                                        End If
                                        If Not tsMIChosenDisplayFolder Is Nothing Then
                                            Select Case hierarchy.HierarchyOrigin
                                                Case Server.HierarchyOriginEnum.ParentChild
                                                    Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(48), AddressOf OnAddFilterClicked)
                                                    If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                                                        tsMI.Text = hierarchy.Caption
                                                    End If
                                                    tsMI.Tag = hierarchy
                                                    tsMIChosenDisplayFolder.DropDownItems.Add(tsMI)
                                                Case Server.HierarchyOriginEnum.Parent
                                                    Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(47), AddressOf OnAddFilterClicked)
                                                    If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                                                        tsMI.Text = hierarchy.Caption
                                                    End If
                                                    tsMI.Tag = hierarchy
                                                    tsMIChosenDisplayFolder.DropDownItems.Add(tsMI)
                                                Case Server.HierarchyOriginEnum.Normal
                                                    Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(46), AddressOf OnAddFilterClicked)
                                                    If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                                                        tsMI.Text = hierarchy.Caption
                                                    End If
                                                    tsMI.Tag = hierarchy
                                                    tsMIChosenDisplayFolder.DropDownItems.Add(tsMI)
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Other server types get a flat list using icon 11, with no folders and no
                    ' distinction by origin.
                    For Each hierarchy As Server.Heirarchy In dimension.Heirarchies
                        Dim tsMI As New ToolStripMenuItem(hierarchy.Name, ImageList16Olap.Images(11), AddressOf OnAddFilterClicked)
                        If hierarchy.Caption <> "" AndAlso Not hierarchy.Caption.Equals(hierarchy.Name) Then
                            tsMI.Text = hierarchy.Caption
                        End If
                        tsMI.Tag = hierarchy
                        DimensionNode.DropDownItems.Add(tsMI)
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Resolves the level to filter on from the clicked item's Tag. A Server.Heirarchy tag uses
        ''' its first level. A Server.Dimension tag uses the first level of its first hierarchy.
        ''' </summary>
        Private Sub OnAddFilterClicked(ByVal sender As Object, ByVal e As EventArgs)

            Dim hierarchyType As String = String.Empty
            Dim levelToUse As Server.Level = Nothing

            If sender Is Nothing Then Exit Sub
            ' The sender's type is compared exactly, so a subclass of ToolStripMenuItem is
            ' ignored.
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

            Dim tsMI As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

            If tsMI Is Nothing Then Exit Sub

            If tsMI.Tag Is Nothing Then Exit Sub

            Try
                ' Select Case True runs the first branch whose exact type test holds. Any other
                ' Tag type leaves levelToUse as Nothing.
                Select Case True
                    Case GetType(Server.Dimension) Is tsMI.Tag.GetType()
                        Dim t As Server.Dimension = DirectCast(tsMI.Tag, Server.Dimension)
                        ' An empty Heirarchies or Levels collection throws here. The empty Catch
                        ' swallows it, levelToUse stays Nothing, and the click does nothing.
                        levelToUse = DirectCast(t.Heirarchies(0).Levels(0), Server.Level)
                    Case GetType(Server.Heirarchy) Is tsMI.Tag.GetType()
                        Dim t As Server.Heirarchy = DirectCast(tsMI.Tag, Server.Heirarchy)
                        levelToUse = DirectCast(t.Levels(0), Server.Level)
                End Select
            Catch ex As Exception

            End Try

            If Not levelToUse Is Nothing Then
                ' SenderAddFilter is assigned before OnAddFilter runs, so the originating menu
                ' item is already stored when that call starts.
                SenderAddFilter = sender
                OnAddFilter(levelToUse)
            End If

        End Sub

        ''' <summary>
        ''' Handles a remove click whose item Tag is a QueryContext.QueryTableParserMember. The
        ''' member's Level and UniqueName are passed to OnRemoveFilter.
        ''' </summary>
        Private Sub OnRemoveFilterClicked(ByVal sender As Object, ByVal e As EventArgs)

            Dim hierarchyType As String = String.Empty
            Dim member As QueryContext.QueryTableParserMember = Nothing

            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

            Dim tsMI As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

            If tsMI Is Nothing Then Exit Sub

            If tsMI.Tag Is Nothing Then Exit Sub

            ' Only an exact QueryTableParserMember tag passes this check, so the cast below works
            ' on a matching type.
            If Not GetType(QueryContext.QueryTableParserMember) Is tsMI.Tag.GetType() Then Exit Sub

            Try
                member = DirectCast(tsMI.Tag, QueryContext.QueryTableParserMember)
            Catch ex As Exception

            End Try

            If member Is Nothing Then Exit Sub

            ' A member with no Level is ignored and no removal is requested.
            If Not member.Level Is Nothing Then
                OnRemoveFilter(member.Level, member.UniqueName)
            End If

        End Sub

        ''' <summary>
        ''' Mirrors OnRemoveFilterClicked with the same sender and Tag checks, but passes the
        ''' member's Level and UniqueName to OnReplaceFilter.
        ''' </summary>
        Private Sub OnReplaceFilterClicked(ByVal sender As Object, ByVal e As EventArgs)

            Dim hierarchyType As String = String.Empty
            Dim member As QueryContext.QueryTableParserMember = Nothing

            If sender Is Nothing Then Exit Sub
            If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

            Dim tsMI As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

            If tsMI Is Nothing Then Exit Sub

            If tsMI.Tag Is Nothing Then Exit Sub

            If Not GetType(QueryContext.QueryTableParserMember) Is tsMI.Tag.GetType() Then Exit Sub

            Try
                member = DirectCast(tsMI.Tag, QueryContext.QueryTableParserMember)
            Catch ex As Exception

            End Try

            If member Is Nothing Then Exit Sub

            ' As in the remove handler, a member without a Level produces no call.
            If Not member.Level Is Nothing Then
                OnReplaceFilter(member.Level, member.UniqueName)
            End If

        End Sub


    End Class
End Namespace
