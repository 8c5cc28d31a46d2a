' Builds the Windows Forms tree behind an OLAP dimension view: inner query groups with their
' queries, hierarchies placed under display-folder nodes, and named set groups under each
' hierarchy. Every created node stores its source object in Tag, and AddInnerQueries depends on
' this by checking a node's Tag for a CPInnerQueryGroup before filling it. Display folder paths
' are first normalized by GetDimensionDisplayFolder, then walked one segment at a time by
' CreateDimensionDisplayFolder, which reuses existing child nodes keyed by caption, so groups
' sharing a path share one folder node. Each filling method catches its own exceptions, shows a
' message box and keeps whatever nodes were already added.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd

  Partial Public Class DimensionAllSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

    ''' <summary>
    ''' Builds two levels under MyNode, one node per inner query group (image 55) with one node per
    ''' query beneath it (image 56). When mvarCube is Nothing it returns at once and leaves MyNode,
    ''' including its Tag, unchanged.
    ''' </summary>
    Protected Overridable Sub AddInnerQueryGroups(ByRef MyNode As TreeNode)
      Try
        If mvarCube Is Nothing Then
          Return
        End If

        ' The Tag is set before the emptiness check, so MyNode ends up tagged with the collection
        ' even when it has no groups, or with Nothing when the collection is Nothing.
        MyNode.Tag = Cube.CPInnerQueryGroups
        If Not Cube.CPInnerQueryGroups Is Nothing AndAlso Cube.CPInnerQueryGroups.Count > 0 Then
          For Each mvarQueryGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup In Cube.CPInnerQueryGroups
            ' The same index is passed for the normal and selected image, so the icon does not
            ' change when the node is selected.
            Dim mvarGroupNode As New TreeNode(mvarQueryGroup.Name, 55, 55)
            mvarGroupNode.Tag = mvarQueryGroup
            MyNode.Nodes.Add(mvarGroupNode)

            ' A group with a Nothing or empty query collection still gets its node, just with no
            ' children.
            If Not mvarQueryGroup.CPInnerQueries Is Nothing AndAlso mvarQueryGroup.CPInnerQueries.Count > 0 Then
              For Each mvarQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery In mvarQueryGroup.CPInnerQueries
                Dim mvarQueryNode As New TreeNode(mvarQuery.Name, 56, 56)
                mvarQueryNode.Tag = mvarQuery
                mvarGroupNode.Nodes.Add(mvarQueryNode)
              Next
            End If
          Next
        End If
      Catch ex As Exception
        MessageBox.Show("Add InnerGroips - CubeView" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Sub

    ''' <summary>
    ''' Appends one node per query directly under a node whose Tag is an inner query group; any
    ''' other node is left alone. It does not clear existing children, so calling it on a group node
    ''' already filled by AddInnerQueryGroups adds every query a second time.
    ''' </summary>
    Protected Overridable Sub AddInnerQueries(ByRef MyNode As TreeNode)
      Try
        If MyNode.Tag Is Nothing Then
          Return
        End If

        ' The exact Type objects are compared, so a Tag whose type derives from CPInnerQueryGroup
        ' is also rejected.
        If MyNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup) Then
          Return
        End If

        ' The implicit conversion from Object relies on late binding; the type check above makes
        ' it succeed.
        Dim MyQueryGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup = MyNode.Tag
        If Not MyQueryGroup.CPInnerQueries Is Nothing AndAlso MyQueryGroup.CPInnerQueries.Count > 0 Then
          For Each mvarQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery In MyQueryGroup.CPInnerQueries
            Dim mvarQueryNode As New TreeNode(mvarQuery.Name, 56, 56)
            mvarQueryNode.Tag = mvarQuery
            MyNode.Nodes.Add(mvarQueryNode)
          Next
        End If
      Catch ex As Exception
        MessageBox.Show("Add InnerQueries - CubeView" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Sub

    ''' <summary>
    ''' Turns a raw display folder path into a backslash-separated path with no empty segments at
    ''' the ends. Example: "\\Sales\\\Region\" becomes "\Sales\\Region\" after the first Replace
    ''' pass, "\Sales\Region\" after the second, and "Sales\Region" once one leading and one
    ''' trailing backslash are cut. An empty string returns empty; a Nothing path throws to the
    ''' caller, since nothing here catches it.
    ''' </summary>
    Public Function GetDimensionDisplayFolder(path As String) As String
      Dim result As String

      result = path
      ' A loop is needed because one Replace pass turns three backslashes into two; it ends once
      ' no adjacent pair is left. VB strings have no escapes, so "\\" here is literally two
      ' backslash characters.
      While result.Contains("\\")
        result = result.Replace("\\", "\")
      End While

      ' Only one character is removed at each end, which is enough because the loop has already
      ' collapsed runs to a single backslash.
      If result.StartsWith("\") Then
        result = result.Substring(1)
      End If

      If result.EndsWith("\") Then
        result = result.Substring(0, result.Length - 1)
      End If

      Return result
    End Function

    ''' <summary>
    ''' Descends from parentFolder one path segment at a time, creating each missing level, and
    ''' returns the deepest node. With an empty or all-backslash path no segment qualifies and
    ''' parentFolder itself is returned.
    ''' </summary>
    Public Function CreateDimensionDisplayFolder(parentFolder As TreeNode, path As String) As TreeNode
      Dim result As TreeNode = parentFolder

      Try
        Dim folders As String() = path.Split("\"c)
        For Each folderName In folders
          ' Trim is used only for this blank test; the untrimmed segment becomes the key and
          ' caption, so " Sales" and "Sales" make two different nodes.
          If Not folderName.Trim = String.Empty Then
            ' Each step's result becomes the parent for the next segment, so "A\B" yields node B
            ' under node A under parentFolder.
            result = CreateDimensionDisplayFolderNode(result, folderName)
          End If
        Next
      Catch ex As Exception
        ' After a failure the deepest node reached so far is returned, so the caller still
        ' receives a usable node.
        MessageBox.Show("CreateDimensionDisplayFolder: " & ex.Message, "CubePlayer")
      End Try

      Return result
    End Function

    ''' <summary>
    ''' Returns the child of parentFolder keyed by caption, adding it first if missing. The
    ''' four-argument Add sets the node's Name (the key) and Text to caption with image 0 in both
    ''' states. TreeNodeCollection key lookups ignore case, so "Sales" and "sales" share one node
    ''' whose text comes from whichever was added first.
    ''' </summary>
    Public Function CreateDimensionDisplayFolderNode(parentFolder As TreeNode, caption As String) As TreeNode
      Dim myCaption As String = caption

      If Not parentFolder.Nodes.ContainsKey(myCaption) Then
        parentFolder.Nodes.Add(myCaption, caption, 0, 0)
      End If

      ' The string indexer returns the first child whose Name matches, which may be a node made
      ' elsewhere with the same Name rather than one made here.
      Return parentFolder.Nodes(myCaption)
    End Function

    ''' <summary>
    ''' Lists grouped hierarchies under their display folders, then ungrouped ones directly under
    ''' the dimension. An exception anywhere ends the fill with a message box and keeps the partial tree.
    ''' </summary>
    Protected Overrides Sub AddHierarchyGroups(DimensionNode As System.Windows.Forms.TreeNode)

      ' This cast runs before the Try, so a Tag that is not a Dimension throws to the caller. A
      ' Tag of Nothing instead fails inside the Try and is reported in a message box.
      Dim MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = DimensionNode.Tag
      ' These locals are declared outside the Try so the Finally block can clear them.
      Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
      Dim MyHeirarchyGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup
      Try
        ' First pass: one folder node per hierarchy group, holding that group's hierarchies.
        ' Ungrouped hierarchies are added later, after all folder nodes.
        If Not MyDimension.HierarchyGroups Is Nothing AndAlso MyDimension.HierarchyGroups.Count > 0 Then
          For Each MyHeirarchyGroup In MyDimension.HierarchyGroups
            Dim MyFolder As String = GetDimensionDisplayFolder(MyHeirarchyGroup.Name)
            ' If the group name normalizes to an empty path, the returned node is DimensionNode
            ' itself, and the next line then replaces the dimension node's Tag with the group.
            Dim MyFolderNode As TreeNode = CreateDimensionDisplayFolder(DimensionNode, MyFolder)
            ' When two groups normalize to the same folder path they share one node, and its Tag
            ' ends up holding the group processed last.
            MyFolderNode.Tag = MyHeirarchyGroup
            If Not MyHeirarchyGroup.Hierarchies Is Nothing AndAlso MyHeirarchyGroup.Hierarchies.Count > 0 Then
              For Each MyHeirarchy In MyHeirarchyGroup.Hierarchies
                ' The raw group name is compared, not the normalized folder, using an ordinal
                ' case-sensitive match, so a DisplayFolder of "Sales\" does not match a group
                ' named "\Sales". Two Nothing strings count as equal here.
                If String.Equals(MyHeirarchy.DisplayFolder, MyHeirarchyGroup.Name) Then
                  ' Only the three origins below get a node; a hierarchy with any other origin is
                  ' silently skipped. The three branches differ only in image index: 48 for
                  ' attribute, 47 for parent-child and 46 for user hierarchies.
                  Select Case MyHeirarchy.HierarchyOrigin
                    Case Server.HierarchyOriginEnum.Attribute
                      Dim MyHeirarchyNode As New TreeNode(MyHeirarchy.Name, 48, 48)
                      ' In VB a Nothing string compares equal to "", so a Nothing caption keeps
                      ' the name as text and the short-circuit prevents Equals being called on
                      ' Nothing. Example: Name "Geo", Caption "Geography" shows "Geography";
                      ' Caption "Geo" keeps "Geo".
                      If Not MyHeirarchy.Caption = "" AndAlso Not MyHeirarchy.Caption.Equals(MyHeirarchy.Name) Then
                        MyHeirarchyNode.Text = MyHeirarchy.Caption
                      End If
                      MyHeirarchyNode.Tag = MyHeirarchy
                      ' The hierarchy node is attached before its children are built. The
                      ' resulting child order is levels, named set groups, then the optional
                      ' cached members, member definition and set definition nodes.
                      MyFolderNode.Nodes.Add(MyHeirarchyNode)
                      AddLevels(MyHeirarchyNode)
                      AddHierarchyNamedSetGroup(MyHeirarchyNode, MyHeirarchy)

                      ' Each optional child node is controlled by its own flag and is added
                      ' independently of the other two.
                      If mvarIncludeHierarchyCache Then
                        Dim mvarCachedMembersNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, 38, 38)
                        ' The fixed Name makes this node findable by key among the hierarchy
                        ' node's children.
                        mvarCachedMembersNode.Name = "Cached|Members"
                        mvarCachedMembersNode.Tag = MyHeirarchy

                        ' Unlike the hierarchy node, this node is filled before it is attached to
                        ' its parent.
                        AddCachedMembers(mvarCachedMembersNode)
                        MyHeirarchyNode.Nodes.Add(mvarCachedMembersNode)
                      End If

                      If mvarIncludeHierarchyMemberDefinitions Then
                        Dim mvarMemberDefinitionsNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, 39, 39)
                        ' The node is tagged with the collection and added whether or not it is
                        ' filled, so an unavailable collection gives an empty node.
                        mvarMemberDefinitionsNode.Tag = MyHeirarchy.LocalCalculatedMembers
                        If MyHeirarchy.IsLocalCalculatedMembersAvailable Then
                          AddLocalCalculatedMembers(mvarMemberDefinitionsNode)
                        End If
                        MyHeirarchyNode.Nodes.Add(mvarMemberDefinitionsNode)
                      End If

                      If mvarIncludeHierarchySetDefinitions Then
                        Dim mvarSetDefinitionNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, 41, 41)
                        mvarSetDefinitionNode.Tag = MyHeirarchy.LocalCalculatedSets
                        If MyHeirarchy.IsLocalCalculatedSetsAvailable Then
                          AddLocalCalculatedSets(mvarSetDefinitionNode)
                        End If
                        MyHeirarchyNode.Nodes.Add(mvarSetDefinitionNode)
                      End If

                    ' Same steps as the attribute branch, with image 47.
                    Case Server.HierarchyOriginEnum.ParentChild
                      Dim MyHeirarchyNode As New TreeNode(MyHeirarchy.Name, 47, 47)
                      If Not MyHeirarchy.Caption = "" AndAlso Not MyHeirarchy.Caption.Equals(MyHeirarchy.Name) Then
                        MyHeirarchyNode.Text = MyHeirarchy.Caption
                      End If
                      MyHeirarchyNode.Tag = MyHeirarchy
                      MyFolderNode.Nodes.Add(MyHeirarchyNode)
                      AddLevels(MyHeirarchyNode)
                      AddHierarchyNamedSetGroup(MyHeirarchyNode, MyHeirarchy)

                      If mvarIncludeHierarchyCache Then
                        Dim mvarCachedMembersNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, 38, 38)
                        mvarCachedMembersNode.Name = "Cached|Members"
                        mvarCachedMembersNode.Tag = MyHeirarchy

                        AddCachedMembers(mvarCachedMembersNode)
                        MyHeirarchyNode.Nodes.Add(mvarCachedMembersNode)
                      End If

                      If mvarIncludeHierarchyMemberDefinitions Then
                        Dim mvarMemberDefinitionsNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, 39, 39)
                        mvarMemberDefinitionsNode.Tag = MyHeirarchy.LocalCalculatedMembers
                        If MyHeirarchy.IsLocalCalculatedMembersAvailable Then
                          AddLocalCalculatedMembers(mvarMemberDefinitionsNode)
                        End If
                        MyHeirarchyNode.Nodes.Add(mvarMemberDefinitionsNode)
                      End If

                      If mvarIncludeHierarchySetDefinitions Then
                        Dim mvarSetDefinitionNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, 41, 41)
                        mvarSetDefinitionNode.Tag = MyHeirarchy.LocalCalculatedSets
                        If MyHeirarchy.IsLocalCalculatedSetsAvailable Then
                          AddLocalCalculatedSets(mvarSetDefinitionNode)
                        End If
                        MyHeirarchyNode.Nodes.Add(mvarSetDefinitionNode)
                      End If

                    ' Same steps as the attribute branch, with image 46.
                    Case Server.HierarchyOriginEnum.User
                      Dim MyHeirarchyNode As New TreeNode(MyHeirarchy.Name, 46, 46)
                      If Not MyHeirarchy.Caption = "" AndAlso Not MyHeirarchy.Caption.Equals(MyHeirarchy.Name) Then
                        MyHeirarchyNode.Text = MyHeirarchy.Caption
                      End If
                      MyHeirarchyNode.Tag = MyHeirarchy
                      MyFolderNode.Nodes.Add(MyHeirarchyNode)
                      AddLevels(MyHeirarchyNode)
                      AddHierarchyNamedSetGroup(MyHeirarchyNode, MyHeirarchy)

                      If mvarIncludeHierarchyCache Then
                        Dim mvarCachedMembersNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, 38, 38)
                        mvarCachedMembersNode.Name = "Cached|Members"
                        mvarCachedMembersNode.Tag = MyHeirarchy

                        AddCachedMembers(mvarCachedMembersNode)
                        MyHeirarchyNode.Nodes.Add(mvarCachedMembersNode)
                      End If

                      If mvarIncludeHierarchyMemberDefinitions Then
                        Dim mvarMemberDefinitionsNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, 39, 39)
                        mvarMemberDefinitionsNode.Tag = MyHeirarchy.LocalCalculatedMembers
                        If MyHeirarchy.IsLocalCalculatedMembersAvailable Then
                          AddLocalCalculatedMembers(mvarMemberDefinitionsNode)
                        End If
                        MyHeirarchyNode.Nodes.Add(mvarMemberDefinitionsNode)
                      End If

                      If mvarIncludeHierarchySetDefinitions Then
                        Dim mvarSetDefinitionNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, 41, 41)
                        mvarSetDefinitionNode.Tag = MyHeirarchy.LocalCalculatedSets
                        If MyHeirarchy.IsLocalCalculatedSetsAvailable Then
                          AddLocalCalculatedSets(mvarSetDefinitionNode)
                        End If
                        MyHeirarchyNode.Nodes.Add(mvarSetDefinitionNode)
                      End If

                  End Select
                End If
              Next
            End If
          Next
        End If

        ' Second pass: hierarchies with no group go straight under DimensionNode, after the folder
        ' nodes. A hierarchy that has a group is left to the first pass, where it appears only if
        ' its DisplayFolder matches the group name. This collection has no Nothing check, so
        ' Nothing throws and ends up in the message box below.
        For Each MyHeirarchy In MyDimension.Heirarchies
          If (MyHeirarchy.HierarchyGroup Is Nothing) Then
            Select Case MyHeirarchy.HierarchyOrigin
              Case Server.HierarchyOriginEnum.Attribute
                ' Same steps as the grouped attribute branch, but the node is attached to
                ' DimensionNode rather than a folder node.
                Dim MyHeirarchyNode As New TreeNode(MyHeirarchy.Name, 48, 48)
                If Not MyHeirarchy.Caption = "" AndAlso Not MyHeirarchy.Caption.Equals(MyHeirarchy.Name) Then
                  MyHeirarchyNode.Text = MyHeirarchy.Caption
                End If
                MyHeirarchyNode.Tag = MyHeirarchy
                DimensionNode.Nodes.Add(MyHeirarchyNode)
                AddLevels(MyHeirarchyNode)
                AddHierarchyNamedSetGroup(MyHeirarchyNode, MyHeirarchy)

                If mvarIncludeHierarchyCache Then
                  Dim mvarCachedMembersNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, 38, 38)
                  mvarCachedMembersNode.Name = "Cached|Members"
                  mvarCachedMembersNode.Tag = MyHeirarchy

                  AddCachedMembers(mvarCachedMembersNode)
                  MyHeirarchyNode.Nodes.Add(mvarCachedMembersNode)
                End If

                If mvarIncludeHierarchyMemberDefinitions Then
                  Dim mvarMemberDefinitionsNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, 39, 39)
                  mvarMemberDefinitionsNode.Tag = MyHeirarchy.LocalCalculatedMembers
                  If MyHeirarchy.IsLocalCalculatedMembersAvailable Then
                    AddLocalCalculatedMembers(mvarMemberDefinitionsNode)
                  End If
                  MyHeirarchyNode.Nodes.Add(mvarMemberDefinitionsNode)
                End If

                If mvarIncludeHierarchySetDefinitions Then
                  Dim mvarSetDefinitionNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, 41, 41)
                  mvarSetDefinitionNode.Tag = MyHeirarchy.LocalCalculatedSets
                  If MyHeirarchy.IsLocalCalculatedSetsAvailable Then
                    AddLocalCalculatedSets(mvarSetDefinitionNode)
                  End If
                  MyHeirarchyNode.Nodes.Add(mvarSetDefinitionNode)
                End If

              Case Server.HierarchyOriginEnum.ParentChild
                ' Same as the attribute branch above, with image 47.
                Dim MyHeirarchyNode As New TreeNode(MyHeirarchy.Name, 47, 47)
                If Not MyHeirarchy.Caption = "" AndAlso Not MyHeirarchy.Caption.Equals(MyHeirarchy.Name) Then
                  MyHeirarchyNode.Text = MyHeirarchy.Caption
                End If
                MyHeirarchyNode.Tag = MyHeirarchy
                DimensionNode.Nodes.Add(MyHeirarchyNode)
                AddLevels(MyHeirarchyNode)
                AddHierarchyNamedSetGroup(MyHeirarchyNode, MyHeirarchy)

                If mvarIncludeHierarchyCache Then
                  Dim mvarCachedMembersNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, 38, 38)
                  mvarCachedMembersNode.Name = "Cached|Members"
                  mvarCachedMembersNode.Tag = MyHeirarchy

                  AddCachedMembers(mvarCachedMembersNode)
                  MyHeirarchyNode.Nodes.Add(mvarCachedMembersNode)
                End If

                If mvarIncludeHierarchyMemberDefinitions Then
                  Dim mvarMemberDefinitionsNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, 39, 39)
                  mvarMemberDefinitionsNode.Tag = MyHeirarchy.LocalCalculatedMembers
                  If MyHeirarchy.IsLocalCalculatedMembersAvailable Then
                    AddLocalCalculatedMembers(mvarMemberDefinitionsNode)
                  End If
                  MyHeirarchyNode.Nodes.Add(mvarMemberDefinitionsNode)
                End If

                If mvarIncludeHierarchySetDefinitions Then
                  Dim mvarSetDefinitionNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, 41, 41)
                  mvarSetDefinitionNode.Tag = MyHeirarchy.LocalCalculatedSets
                  If MyHeirarchy.IsLocalCalculatedSetsAvailable Then
                    AddLocalCalculatedSets(mvarSetDefinitionNode)
                  End If
                  MyHeirarchyNode.Nodes.Add(mvarSetDefinitionNode)
                End If

              Case Server.HierarchyOriginEnum.User
                ' Same as the attribute branch above, with image 46.
                Dim MyHeirarchyNode As New TreeNode(MyHeirarchy.Name, 46, 46)
                If Not MyHeirarchy.Caption = "" AndAlso Not MyHeirarchy.Caption.Equals(MyHeirarchy.Name) Then
                  MyHeirarchyNode.Text = MyHeirarchy.Caption
                End If
                MyHeirarchyNode.Tag = MyHeirarchy
                DimensionNode.Nodes.Add(MyHeirarchyNode)
                AddLevels(MyHeirarchyNode)
                AddHierarchyNamedSetGroup(MyHeirarchyNode, MyHeirarchy)

                If mvarIncludeHierarchyCache Then
                  Dim mvarCachedMembersNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, 38, 38)
                  mvarCachedMembersNode.Name = "Cached|Members"
                  mvarCachedMembersNode.Tag = MyHeirarchy

                  AddCachedMembers(mvarCachedMembersNode)
                  MyHeirarchyNode.Nodes.Add(mvarCachedMembersNode)
                End If

                If mvarIncludeHierarchyMemberDefinitions Then
                  Dim mvarMemberDefinitionsNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, 39, 39)
                  mvarMemberDefinitionsNode.Tag = MyHeirarchy.LocalCalculatedMembers
                  If MyHeirarchy.IsLocalCalculatedMembersAvailable Then
                    AddLocalCalculatedMembers(mvarMemberDefinitionsNode)
                  End If
                  MyHeirarchyNode.Nodes.Add(mvarMemberDefinitionsNode)
                End If

                If mvarIncludeHierarchySetDefinitions Then
                  Dim mvarSetDefinitionNode As New TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, 41, 41)
                  mvarSetDefinitionNode.Tag = MyHeirarchy.LocalCalculatedSets
                  If MyHeirarchy.IsLocalCalculatedSetsAvailable Then
                    AddLocalCalculatedSets(mvarSetDefinitionNode)
                  End If
                  MyHeirarchyNode.Nodes.Add(mvarSetDefinitionNode)
                End If
            End Select
          End If
        Next

      Catch ex As Exception
        ' Nodes added before the failure stay in the tree; the remaining hierarchies are not
        ' processed.
        MessageBox.Show("Add HierarchyGroups - CubeView" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
      Finally
        ' Clearing runs on both the normal and the error path.
        MyHeirarchyGroup = Nothing
        MyHeirarchy = Nothing
        MyDimension = Nothing
      End Try
    End Sub

    ''' <summary>
    ''' Adds one flat child per named set group under ParentNode, using image 0 as folder nodes do,
    ''' and fills each through AddNamedSets. Group names are not split into folder paths here.
    ''' Neither ByRef argument is reassigned.
    ''' </summary>
    Private Sub AddHierarchyNamedSetGroup(ByRef ParentNode As TreeNode, ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
      Try

        ' All four guards must pass before any node is added. The display folder collection is
        ' only tested for contents and never read, so groups are skipped whenever it is empty,
        ' even if NamedSetGroups has entries.
        If MyHeirarchy.NamedSetDisplayFolders Is Nothing Then
          Return
        End If
        If MyHeirarchy.NamedSetDisplayFolders.Count <= 0 Then
          Return
        End If

        If MyHeirarchy.NamedSetGroups Is Nothing Then
          Return
        End If
        If MyHeirarchy.NamedSetGroups.Count <= 0 Then
          Return
        End If

        Dim NamedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup
        For Each NamedSetGroup In MyHeirarchy.NamedSetGroups
          Dim NamedSetGroupNode As New TreeNode(NamedSetGroup.Name, 0, 0)
          NamedSetGroupNode.Tag = NamedSetGroup
          ' Each group is filled before it is attached to the parent. An exception ends the loop
          ' with a message box, keeping the groups already added.
          AddNamedSets(NamedSetGroupNode)
          ParentNode.Nodes.Add(NamedSetGroupNode)
        Next
      Catch ex As Exception
        MessageBox.Show("Add HierarchyNamedSetGroup - CubeView" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Sub

  End Class
End Namespace
