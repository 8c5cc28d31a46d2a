' Builds the OLAP browsing tree for one dimension in a Windows Forms TreeView: hierarchies, then
' levels, then members. AddHierarchies reads the dimension from the node's Tag and adds one node
' per hierarchy. A dimension without true hierarchies instead gets measure groups, or gets its
' levels and optional folders hung directly on the dimension node. AddLevels adds a node per level
' with a depth-based icon, and AddMembers fills a level or member node with members, using
' AddCascadeMembers to flatten placeholder members. Every node's Tag holds the server object it
' shows, which the next call reads back, and nodes that may have children get a "_Dummy_node_"
' child so the TreeView shows them as expandable before real children exist.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class DimensionAllSource
    Inherits AdomdControlBase.DimensionSource
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Tree Construction functions"

    Protected Overrides Sub AddHierarchies(ByVal DimensionNode As System.Windows.Forms.TreeNode)
        ' The dimension node's Tag must already hold the Server.Dimension, because every branch
        ' below reads hierarchies and flags from it.
        Dim myDim As Server.Dimension = DimensionNode.Tag
        Dim MyHierarchy As Server.Heirarchy
        If myDim.HasTrueHierarchies Then
            For Each MyHierarchy In myDim.Heirarchies

                Dim MyHierarchyNode As New System.Windows.Forms.TreeNode(MyHierarchy.Name, OlapIcons16.Hierarchy, OlapIcons16.Hierarchy)
                ' The empty Then branch keeps the Name set above when the caption is empty or
                ' equal to it; for example, caption "Calendar Time" with name "Time" shows
                ' "Calendar Time", while caption "Time" keeps "Time".
                If MyHierarchy.Caption = "" OrElse MyHierarchy.Caption.Equals(MyHierarchy.Name) Then
                Else
                    MyHierarchyNode.Text = MyHierarchy.Caption
                End If
                ' The Tag must be set before AddLevels runs, since AddLevels finds the hierarchy
                ' through ParentNode.Tag and exits at once if the Tag is Nothing.
                MyHierarchyNode.Tag = MyHierarchy
                DimensionNode.Nodes.Add(MyHierarchyNode)
                Me.AddLevels(MyHierarchyNode)
                ' The three mvarInclude flags independently add a cached-members node and
                ' definition folders under each hierarchy, in that order, after its levels.
                If mvarIncludeHierarchyCache Then
                    Dim MyCachedMembersNode As New System.Windows.Forms.TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, OlapIcons16.MemberCache, OlapIcons16.MemberCache)
                    ' Only the cached-members node gets this fixed Name; the two definition
                    ' folders are left without one.
                    MyCachedMembersNode.Name = "Cached|Members"
                    MyCachedMembersNode.Tag = MyHierarchy
                    MyHierarchyNode.Nodes.Add(MyCachedMembersNode)
                End If
                If mvarIncludeHierarchyMemberDefinitions Then
                    Dim MemberDefinitionsNode As New System.Windows.Forms.TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, OlapIcons16.MemberDefinitionFolder, OlapIcons16.MemberDefinitionFolder)
                    ' The folder is tagged with the local calculated member collection and always
                    ' added, but filled only when the hierarchy reports them as available, so it
                    ' can appear empty.
                    MemberDefinitionsNode.Tag = MyHierarchy.LocalCalculatedMembers
                    If MyHierarchy.IsLocalCalculatedMembersAvailable Then
                        Me.AddLocalCalculatedMembers(MemberDefinitionsNode)
                    End If
                    MyHierarchyNode.Nodes.Add(MemberDefinitionsNode)
                End If
                If mvarIncludeHierarchySetDefinitions Then
                    Dim MySetDefinitionsNode As New System.Windows.Forms.TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, OlapIcons16.SetDefinitionFolder, OlapIcons16.SetDefinitionFolder)
                    MySetDefinitionsNode.Tag = MyHierarchy.LocalCalculatedSets
                    If MyHierarchy.IsLocalCalculatedSetsAvailable Then
                        Me.AddLocalCalculatedSets(MySetDefinitionsNode)
                    End If
                    MyHierarchyNode.Nodes.Add(MySetDefinitionsNode)
                End If
            Next
        Else
            ' The measure dimension shows measure groups only and none of the optional folders.
            If myDim.IsMeasureDimension Then
                Me.AddMeasureGroups(DimensionNode)
            Else
                ' With a Dimension tag, AddLevels falls back to the first hierarchy, so the levels
                ' hang directly under the dimension node.
                Me.AddLevels(DimensionNode)
                If mvarIncludeHierarchyCache Then
                    Dim MyCachedMembersNode As New System.Windows.Forms.TreeNode(My.Resources.CubePlayerLocalization.Z00002_CACHED_MEMBERS, OlapIcons16.MemberCache, OlapIcons16.MemberCache)
                    MyCachedMembersNode.Name = "Cached|Members"
                    ' The first hierarchy stands in for the whole dimension here and in the
                    ' folders below, which needs at least one entry in Heirarchies.
                    MyCachedMembersNode.Tag = myDim.Heirarchies.Item(0)
                    DimensionNode.Nodes.Add(MyCachedMembersNode)
                End If
                If mvarIncludeHierarchyMemberDefinitions Then
                    Dim MemberDefinitionsNode As New System.Windows.Forms.TreeNode(My.Resources.CubePlayerLocalization.Z00002_MEMBER_DEFINITIONS, OlapIcons16.MemberDefinitionFolder, OlapIcons16.MemberDefinitionFolder)
                    MemberDefinitionsNode.Tag = myDim.Heirarchies.Item(0).LocalCalculatedMembers
                    If myDim.Heirarchies.Item(0).IsLocalCalculatedMembersAvailable Then
                        Me.AddLocalCalculatedMembers(MemberDefinitionsNode)
                    End If
                    DimensionNode.Nodes.Add(MemberDefinitionsNode)
                End If
                If mvarIncludeHierarchySetDefinitions Then
                    Dim MySetDefinitionsNode As New System.Windows.Forms.TreeNode(My.Resources.CubePlayerLocalization.Z00002_SET_DEFINITIONS, OlapIcons16.SetDefinitionFolder, OlapIcons16.SetDefinitionFolder)
                    MySetDefinitionsNode.Tag = myDim.Heirarchies.Item(0).LocalCalculatedSets
                    If myDim.Heirarchies.Item(0).IsLocalCalculatedSetsAvailable Then
                        Me.AddLocalCalculatedSets(MySetDefinitionsNode)
                    End If
                    DimensionNode.Nodes.Add(MySetDefinitionsNode)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Adds the levels to the selected Hierarchy
    ''' </summary>
    ''' <param name="ParentNode"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub AddLevels(ByVal ParentNode As System.Windows.Forms.TreeNode)
        If ParentNode.Tag Is Nothing Then Exit Sub
        Dim SelectedHierarchy As Server.Heirarchy = Nothing
        ' Select Case True takes the first case whose test is true; the exact-type comparison
        ' means a Tag of a type derived from Dimension or Heirarchy matches neither case and the
        ' method exits below.
        Select Case True
            Case ParentNode.Tag.GetType() Is GetType(Server.Dimension)
                Dim TagDimension As Server.Dimension = CType(ParentNode.Tag, Server.Dimension)
                SelectedHierarchy = TagDimension.Heirarchies.Item(0)
            Case ParentNode.Tag.GetType() Is GetType(Server.Heirarchy)
                SelectedHierarchy = CType(ParentNode.Tag, Server.Heirarchy)
        End Select
        If SelectedHierarchy Is Nothing Then Exit Sub
        ' A hierarchy with no levels adds nothing to the node.
        If SelectedHierarchy.Levels.Count <= 0 Then Exit Sub
        Dim MyLevel As Server.Level
        Dim MyIcon As OlapIcons16
        For Each MyLevel In SelectedHierarchy.Levels
            ' Depths 0 to 15 map one-to-one to icons, and any other depth, including 16 and above,
            ' uses Level16; for example depth 3 gives Level3 and depth 20 gives Level16.
            Select Case MyLevel.Depth
                Case Is = 0
                    MyIcon = OlapIcons16.Level0
                Case Is = 1
                    MyIcon = OlapIcons16.Level1
                Case Is = 2
                    MyIcon = OlapIcons16.Level2
                Case Is = 3
                    MyIcon = OlapIcons16.Level3
                Case Is = 4
                    MyIcon = OlapIcons16.Level4
                Case Is = 5
                    MyIcon = OlapIcons16.Level5
                Case Is = 6
                    MyIcon = OlapIcons16.Level6
                Case Is = 7
                    MyIcon = OlapIcons16.Level7
                Case Is = 8
                    MyIcon = OlapIcons16.Level8
                Case Is = 9
                    MyIcon = OlapIcons16.Level9
                Case Is = 10
                    MyIcon = OlapIcons16.Level10
                Case Is = 11
                    MyIcon = OlapIcons16.Level11
                Case Is = 12
                    MyIcon = OlapIcons16.Level12
                Case Is = 13
                    MyIcon = OlapIcons16.Level13
                Case Is = 14
                    MyIcon = OlapIcons16.Level14
                Case Is = 15
                    MyIcon = OlapIcons16.Level15
                Case Else
                    MyIcon = OlapIcons16.Level16
            End Select
            Dim MyLevelNode As System.Windows.Forms.TreeNode
            ' Empty or missing captions fall back to the level name.
            If MyLevel.Caption Is Nothing OrElse MyLevel.Caption = "" Then
                MyLevelNode = New System.Windows.Forms.TreeNode(MyLevel.Name, MyIcon, MyIcon)
            Else
                MyLevelNode = New System.Windows.Forms.TreeNode(MyLevel.Caption, MyIcon, MyIcon)
            End If
            ' AddMembers later reads this Tag to know which level's members to load.
            MyLevelNode.Tag = MyLevel
            ParentNode.Nodes.Add(MyLevelNode)
            ' Only levels reporting a cardinality above zero get the placeholder child, so empty
            ' levels show no expand glyph.
            If MyLevel.Cardinality > 0 Then
                Dim DummyNode As New System.Windows.Forms.TreeNode("_Dummy_node_")
                MyLevelNode.Nodes.Add(DummyNode)
            End If
        Next
    End Sub

    Protected Overrides Sub AddMembers(ByVal ParentNode As System.Windows.Forms.TreeNode)
        ' Both early exits happen before the wait cursor is set, so the cursor is left as it was.
        If ParentNode Is Nothing Then Exit Sub
        If ParentNode.Tag Is Nothing Then Exit Sub
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Select Case True
            Case ParentNode.Tag.GetType() Is GetType(Server.Level)
                Dim MyLevel As Server.Level
                MyLevel = CType(ParentNode.Tag, Server.Level)
                Dim s As Server.Members
                ' Levels at or above the server's threshold go through SelectLevelMembers with an
                ' empty second argument instead of loading every member; with a threshold of 1000,
                ' a level of 5000 members is selected, one of 200 is loaded whole.
                If MyLevel.Cardinality >= MyLevel.Server.LargeLevelTreshold Then
                    s = Me.SelectLevelMembers(MyLevel, "")
                Else
                    s = MyLevel.AdomdMembers
                End If
                ' BeginUpdate and EndUpdate pair within each case to hold off repainting while
                ' many nodes are added.
                TreeViewControl.BeginUpdate()
                If Not s Is Nothing AndAlso s.Count > 0 Then
                    Dim MyMember As Server.Member
                    For Each MyMember In s
                        Dim MyNode As System.Windows.Forms.TreeNode
                        ' An empty MemberExpression marks a standard member; any expression gives
                        ' the calculated-member icon.
                        If MyMember.MemberExpression = "" Then
                            MyNode = New System.Windows.Forms.TreeNode(MyMember.MemberCaption, OlapIcons16.MemberStandard, OlapIcons16.MemberStandard)
                        Else
                            MyNode = New System.Windows.Forms.TreeNode(MyMember.MemberCaption, OlapIcons16.MemberCalculated, OlapIcons16.MemberCalculated)
                        End If
                        MyNode.Tag = MyMember
                        ParentNode.Nodes.Add(MyNode)

                        If MyMember.MemberChildrenCardinality > 0 Then
                            Dim DummyNode As New System.Windows.Forms.TreeNode("_Dummy_node_")
                            MyNode.Nodes.Add(DummyNode)
                        End If
                    Next
                End If
                TreeViewControl.EndUpdate()
            Case ParentNode.Tag.GetType() Is GetType(Server.Member)
                Dim MyMember As Server.Member
                MyMember = CType(ParentNode.Tag, Server.Member)
                Dim s As Server.Members
                ' SelectChildMembers is used only when both the reported children cardinality is
                ' at least the threshold and the true child count exceeds it; with threshold 1000,
                ' cardinality 1500 but a true count of 800 still loads AdomdChildren.
                If MyMember.MemberChildrenCardinality >= MyMember.Server.LargeLevelTreshold Then
                    If MyMember.TrueChildCount > MyMember.Server.LargeLevelTreshold Then
                        s = Me.SelectChildMembers(MyMember)
                    Else
                        s = MyMember.AdomdChildren
                    End If
                Else
                    s = MyMember.AdomdChildren
                End If

                TreeViewControl.BeginUpdate()
                If Not s Is Nothing AndAlso s.Count > 0 Then
                    Dim Member As Server.Member
                    For Each Member In s
                        Dim MyNode As System.Windows.Forms.TreeNode
                        ' Placeholder members get no node of their own; their real descendants are
                        ' attached straight to ParentNode.
                        If Member.MemberIsPlaceholder Then
                            Me.AddCascadeMembers(Member, ParentNode)
                        Else
                            If Member.MemberExpression = "" Then
                                MyNode = New System.Windows.Forms.TreeNode(Member.MemberCaption, OlapIcons16.MemberStandard, OlapIcons16.MemberStandard)
                            Else
                                MyNode = New System.Windows.Forms.TreeNode(Member.MemberCaption, OlapIcons16.MemberCalculated, OlapIcons16.MemberCalculated)
                            End If
                            MyNode.Tag = Member
                            ParentNode.Nodes.Add(MyNode)
                            ' A placeholder child is added only when the member reports children,
                            ' has a hierarchy, and is not on the last level; with 4 levels, a
                            ' member at depth 3 gets none.
                            If Member.MemberChildrenCardinality > 0 AndAlso Not (Member.Heirarchy Is Nothing) AndAlso Member.LevelDepth < (Member.Heirarchy.Levels.Count - 1) Then
                                Dim MyChildNode As New System.Windows.Forms.TreeNode("_Dummy_node_")
                                MyNode.Nodes.Add(MyChildNode)
                            Else
                                ' Clearing the cardinality on the member object makes later checks
                                ' treat it as childless, including the placeholder test in
                                ' AddCascadeMembers if it is reached again.
                                Member.MemberChildrenCardinality = 0
                            End If
                        End If

                    Next
                End If
                TreeViewControl.EndUpdate()
            ' Tags of other types load nothing, but still fall through to the placeholder step
            ' below.
            Case Else

        End Select

        ' When nothing was added, a single placeholder is put back so the node still shows as
        ' expandable; GetNodeCount(False) counts direct children only.
        If ParentNode.GetNodeCount(False) = 0 Then
            Dim DummyNode As New System.Windows.Forms.TreeNode("_Dummy_node_")
            ParentNode.Nodes.Add(DummyNode)
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Add Members Hierarchy based
    ''' </summary>
    ''' <param name="MyParentMember"></param>
    ''' <param name="MyParentNode"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddCascadeMembers(ByRef MyParentMember As Server.Member, ByRef MyParentNode As System.Windows.Forms.TreeNode)
        Me.Cursor = Cursors.WaitCursor
        Dim s As Server.Members
        ' The threshold test here is strictly greater than, unlike the greater-or-equal test in
        ' AddMembers, so a member whose cardinality equals the threshold loads AdomdChildren
        ' directly.
        If MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold Then
            If MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold Then
                s = Me.SelectChildMembers(MyParentMember)
            Else
                s = MyParentMember.AdomdChildren
            End If
        Else
            s = MyParentMember.AdomdChildren
        End If
        If Not s Is Nothing Then
            If s.Count > 0 Then
                For Each MyMember As Server.Member In s
                    ' The recursion flattens chains of placeholders: every non-placeholder
                    ' descendant reached through them is added to the same MyParentNode.
                    If MyMember.MemberIsPlaceholder Then
                        AddCascadeMembers(MyMember, MyParentNode)
                    Else
                        Dim MyNode As System.Windows.Forms.TreeNode
                        If MyMember.MemberExpression = "" Then
                            MyNode = New System.Windows.Forms.TreeNode(MyMember.MemberCaption, OlapIcons16.MemberStandard, OlapIcons16.MemberStandard)
                        Else
                            MyNode = New System.Windows.Forms.TreeNode(MyMember.MemberCaption, OlapIcons16.MemberCalculated, OlapIcons16.MemberCalculated)
                        End If
                        MyNode.Tag = MyMember
                        MyParentNode.Nodes.Add(MyNode)
                        ' No level-depth check is made here, so any member reporting children gets
                        ' a placeholder child.
                        If MyMember.MemberChildrenCardinality > 0 Then
                            Dim DummyNode As New System.Windows.Forms.TreeNode("_Dummy_node_")
                            MyNode.Nodes.Add(DummyNode)
                        End If
                    End If
                Next
            End If
        End If


        ' Each recursive call also resets the cursor, so after a nested call returns the cursor is
        ' already Default while the outer loop goes on.
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

#End Region

End Class
End Namespace
