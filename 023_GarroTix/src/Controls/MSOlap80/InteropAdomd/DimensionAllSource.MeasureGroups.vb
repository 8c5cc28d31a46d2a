' Fills the tree below a measure-dimension node with measure group nodes, display folder nodes and
' measure leaves, taking the groups from each level of the dimension's first hierarchy.
' AddMeasureGroups picks the layout from the selected cube view's type. For each group on a
' non-MONDRIAN server it calls AddMeasureDisplayFolders before AddMeasures, so folder measures
' hang under folder nodes and AddMeasures adds the rest. Group nodes carry their CPMeasureGroup in
' Tag, which both helpers read back. mvarSelectedCubeView and mvarCube are read as shared state,
' and mvarMeasureLevel is set to the first level that yields any group. Errors are shown in a
' message box instead of being thrown.
Imports GarroTix.Connectors.MSOlap80

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class DimensionAllSource
    Inherits AdomdControlBase.DimensionSource
    Implements Constants.ILocalization

#Region "Members"
#End Region

    ''' <summary>
    ''' Expects ParentNode.Tag to hold the Dimension and adds nothing unless it is the measure
    ''' dimension. Each level contributes its default groups, shaped by the view type, and then its
    ''' user groups. After that, measures with no group from the last level's "Default Group" go
    ''' directly under ParentNode.
    ''' </summary>
    Protected Overrides Sub AddMeasureGroups(ByVal ParentNode As AdomdControlBase.VisibilitySupportedNode)
        Dim defaultMeasureGroup As AdomdInterop.Server.CPMeasureGroup = Nothing
        Dim tmpDimension As AdomdInterop.Server.Dimension
        Dim tmpLevel As AdomdInterop.Server.Level
        Dim tmpLevels As AdomdInterop.Server.Levels
        Dim tmpMeasureGroup As AdomdInterop.Server.CPMeasureGroup
        Dim tmpMember As AdomdInterop.Server.Measure
        Dim tmpNode As AdomdControlBase.VisibilitySupportedNode
        Dim tmpMeasureGroups As AdomdInterop.Server.CPMeasureGroups
        Dim tmpTreeNode As TreeNode
        Dim currentMeasure As AdomdInterop.Server.Measure
        Dim currentMeasureGroupMeasure As AdomdInterop.Server.Measure
        Dim ex As Exception

        Try
            ' Implicit conversion from Tag; a Tag of another type throws here and is reported by
            ' the outer catch.
            tmpDimension = ParentNode.Tag
            If tmpDimension.IsMeasureDimension Then
                ' Only the first hierarchy's levels are read; a null or empty Levels collection
                ' skips straight to the sort.
                tmpLevels = tmpDimension.Heirarchies(0).Levels
                If tmpLevels IsNot Nothing AndAlso tmpLevels.Count > 0 Then
                    For Each tmpLevel In tmpLevels
                        tmpMeasureGroups = tmpLevel.DefaultMeasureGroups()
                        ' Read before the null check and overwritten on every level, so after the
                        ' loop it holds the last level's default group (or Nothing) for the final
                        ' block that adds ungrouped measures.
                        defaultMeasureGroup = tmpMeasureGroups("Default Group")

                        If tmpMeasureGroups IsNot Nothing AndAlso tmpMeasureGroups.Count > 0 Then
                            ' Together with the same check for user groups below, this keeps the
                            ' first level that returns groups of either kind.
                            If mvarMeasureLevel Is Nothing Then
                                mvarMeasureLevel = tmpLevel
                            End If

                            ' There are three layouts. A MeasureGroup view shows the default group
                            ' plus the group named like the view. A UserDefined view shows only
                            ' the measures the view lists. Any other type shows every default
                            ' group that has measures.
                            If mvarSelectedCubeView.Type = AdomdInterop.Server.CubeView.CubeViewTypeEnum.MeasureGroup Then
                                tmpMeasureGroup = tmpMeasureGroups("Default Group")

                                ' Group nodes from the default lists use image index 11; user
                                ' groups use 62.
                                tmpNode = New AdomdControlBase.VisibilitySupportedNode(tmpMeasureGroup.Name, 11, 11)
                                tmpNode.Tag = tmpMeasureGroup
                                ParentNode.AddNode(tmpNode)
                                For Each tmpMember In tmpMeasureGroup.Measures
                                    ' A measure is listed under the default group when it belongs
                                    ' to no group or to the group named like the view. These
                                    ' leaves get no Tag, unlike the leaves built elsewhere here.
                                    If tmpMember.MeasureGroupName = "" Or tmpMember.MeasureGroupName = mvarSelectedCubeView.Name Then
                                        ' An empty MemberExpression picks image index 30 and any
                                        ' expression picks 31; every measure leaf in this class
                                        ' follows the same rule.
                                        If tmpMember.MemberExpression = "" Then
                                            tmpTreeNode = New TreeNode(tmpMember.MemberCaption, 30, 30)
                                        Else
                                            tmpTreeNode = New TreeNode(tmpMember.MemberCaption, 31, 31)
                                        End If
                                        tmpNode.AddNode(tmpTreeNode)
                                    End If

                                Next
                                ' The group named like the view gets its own node only when it
                                ' exists and has at least one measure.
                                If tmpMeasureGroups(mvarSelectedCubeView.Name) IsNot Nothing Then
                                    If tmpMeasureGroups(mvarSelectedCubeView.Name).Measures.Count > 0 Then
                                        tmpNode = New AdomdControlBase.VisibilitySupportedNode(mvarSelectedCubeView.Name, 11, 11)
                                        tmpNode.Tag = tmpMeasureGroups(mvarSelectedCubeView.Name)
                                        ParentNode.AddNode(tmpNode)
                                    End If
                                End If

                                Try
                                    ' On non-MONDRIAN servers the folders are built first. AddMeasures
                                    ' then adds only the measures without a folder, so each
                                    ' measure appears once.
                                    If mvarCube.ServerType <> AdomdInterop.Server.OlapServerType.MONDRIAN Then
                                        'folders
                                        If tmpMeasureGroups(mvarSelectedCubeView.Name) IsNot Nothing AndAlso tmpMeasureGroups(mvarSelectedCubeView.Name).MeasureDisplayFolders IsNot Nothing AndAlso tmpMeasureGroups(mvarSelectedCubeView.Name).MeasureDisplayFolders.Count > 0 Then
                                            AddMeasureDisplayFolders(tmpNode)
                                        End If
                                        'folders

                                        AddMeasures(tmpNode)
                                    Else
                                        AddMeasures(tmpNode)
                                    End If
                                Catch ex
                                    ' Any exception while filling folders or measures is reported
                                    ' as a missing group, with the view name, and the build
                                    ' carries on with the user groups.
                                    MessageBox.Show("Measure group is missing:" + vbNewLine + vbNewLine + mvarSelectedCubeView.Name, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            ElseIf mvarSelectedCubeView.Type = AdomdInterop.Server.CubeView.CubeViewTypeEnum.UserDefined Then
                                ' DefaultMeasureGroups is called again instead of reusing
                                ' tmpMeasureGroups, and tmpNode is reset so each group's node is
                                ' created lazily.
                                For Each tmpMeasureGroup In tmpLevel.DefaultMeasureGroups()
                                    tmpNode = Nothing
                                    ' The empty Then branch skips groups with no measures.
                                    If tmpMeasureGroup.Measures Is Nothing OrElse tmpMeasureGroup.Measures.Count <= 0 Then
                                    Else
                                        For Each currentMeasure In tmpMeasureGroup.Measures
                                            Dim tmpMeasureUniqueName As String = ""
                                            ' Every measure is compared with every listed name, so
                                            ' the work grows with both counts.
                                            For Each tmpMeasureName As String In mvarSelectedCubeView.Measures

                                                ' Skipping a name equal to the one just seen filters
                                                ' only consecutive duplicates. The list A, A, B, A
                                                ' matches A twice and adds two leaves for it.
                                                If tmpMeasureUniqueName = tmpMeasureName Then
                                                    Continue For
                                                Else
                                                    tmpMeasureUniqueName = tmpMeasureName
                                                End If

                                                If tmpMeasureName = currentMeasure.UniqueName Then
                                                    ' The group node is created and attached on the
                                                    ' first match, so a group appears only when at least
                                                    ' one of its measures is listed.
                                                    If tmpNode Is Nothing Then
                                                        tmpNode = New AdomdControlBase.VisibilitySupportedNode(tmpMeasureGroup.Name, 11, 11)
                                                        tmpNode.Tag = tmpMeasureGroup
                                                        ParentNode.AddNode(tmpNode)
                                                    End If

                                                    ' MemberExpression and MemberCaption are read
                                                    ' through BaseMember; the image choice follows the
                                                    ' empty-expression rule.
                                                    If CType(currentMeasure, AdomdInterop.Server.BaseMember).MemberExpression = "" Then
                                                        tmpTreeNode = New TreeNode(CType(currentMeasure, AdomdInterop.Server.BaseMember).MemberCaption, 30, 30)
                                                    Else
                                                        tmpTreeNode = New TreeNode(CType(currentMeasure, AdomdInterop.Server.BaseMember).MemberCaption, 31, 31)
                                                    End If

                                                    tmpTreeNode.Tag = currentMeasure

                                                    ' DisplayFolder pieces split on ';' are nested one
                                                    ' inside the other, not made siblings: "A;B" puts
                                                    ' the leaf under A and then B. Empty pieces are
                                                    ' skipped below.
                                                    Dim tmpDisplayFolder As String() = CType(currentMeasure, AdomdInterop.Server.BaseMember).DisplayFolder.Split(";"c)
                                                    Dim tmpParent As AdomdControlBase.VisibilitySupportedNode = tmpNode
                                                    ' Measures of the "Default Group" go straight under
                                                    ' the group node whatever their display folder says.
                                                    If currentMeasure.MeasureGroup.Name <> "Default Group" Then
                                                        For Each t As String In tmpDisplayFolder
                                                            If t <> "" Then
                                                                ' Lookup by key finds folders because each folder
                                                                ' node gets its Name set to the piece text, so
                                                                ' measures sharing a folder share one node.
                                                                If tmpParent.Nodes.ContainsKey(t) Then
                                                                    tmpParent = tmpParent.Nodes.Item(t)
                                                                Else
                                                                    ' Folder nodes use image index 0, here and in
                                                                    ' AddMeasureDisplayFolders.
                                                                    Dim tmpNodeDF As New AdomdControlBase.VisibilitySupportedNode(t, 0, 0)
                                                                    tmpNodeDF.Name = t
                                                                    tmpParent.AddNode(tmpNodeDF)
                                                                    tmpParent = tmpNodeDF
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                    ' tmpParent is the deepest folder reached, or the
                                                    ' group node when no folder applied.
                                                    tmpParent.AddNode(tmpTreeNode)
                                                End If
                                            Next
                                        Next
                                    End If
                                Next
                            Else
                                ' A node is built for every group, but only groups with measures
                                ' get attached.
                                For Each tmpMeasureGroup In tmpMeasureGroups
                                    tmpNode = New AdomdControlBase.VisibilitySupportedNode(tmpMeasureGroup.Name, 11, 11)
                                    tmpNode.Tag = tmpMeasureGroup
                                    If tmpMeasureGroup.Measures Is Nothing OrElse tmpMeasureGroup.Measures.Count <= 0 Then
                                    Else
                                        ParentNode.AddNode(tmpNode)

                                        ' Same order as the MeasureGroup view: folders first, then
                                        ' AddMeasures adds what the folders did not take.
                                        If mvarCube.ServerType <> AdomdInterop.Server.OlapServerType.MONDRIAN Then
                                            'folders
                                            If tmpMeasureGroup.MeasureDisplayFolders IsNot Nothing AndAlso tmpMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                                                AddMeasureDisplayFolders(tmpNode)
                                            End If
                                            'folders

                                            AddMeasures(tmpNode)
                                        Else
                                            AddMeasures(tmpNode)
                                        End If
                                    End If

                                Next
                            End If
                        End If

                        ' User groups are added for every level regardless of view type, after
                        ' that level's default groups.
                        tmpMeasureGroups = tmpLevel.UserMeasureGroups()
                        If tmpMeasureGroups IsNot Nothing AndAlso tmpMeasureGroups.Count > 0 Then
                            If mvarMeasureLevel Is Nothing Then
                                mvarMeasureLevel = tmpLevel
                            End If

                            For Each tmpMeasureGroup In tmpMeasureGroups
                                ' Image index 62 sets user groups apart. They get no folder nodes
                                ' here, and AddMeasures fills them directly.
                                tmpNode = New AdomdControlBase.VisibilitySupportedNode(tmpMeasureGroup.Name, 62, 62)
                                tmpNode.Tag = tmpMeasureGroup
                                ParentNode.AddNode(tmpNode)
                                AddMeasures(tmpNode)
                            Next
                        End If
                    Next
                End If


                ' Runs once after all levels, using the last level's default group. Because `And`
                ' does not short-circuit, the server type is read even when that group is Nothing.
                If Not (defaultMeasureGroup Is Nothing) And mvarCube.Server.ServerType <> AdomdInterop.Server.OlapServerType.MONDRIAN Then
                    For Each currentMeasureGroupMeasure In defaultMeasureGroup.Measures
                        ' Only measures belonging to no group are placed directly under the
                        ' dimension node, beside the group nodes.
                        If CType(currentMeasureGroupMeasure, AdomdInterop.Server.BaseMember).MeasureGroupName = "" Then
                            If CType(currentMeasureGroupMeasure, AdomdInterop.Server.BaseMember).MemberExpression = "" Then
                                tmpTreeNode = New TreeNode(CType(currentMeasureGroupMeasure, AdomdInterop.Server.BaseMember).MemberCaption, 30, 30)
                            Else
                                tmpTreeNode = New TreeNode(CType(currentMeasureGroupMeasure, AdomdInterop.Server.BaseMember).MemberCaption, 31, 31)
                            End If
                            tmpTreeNode.Tag = currentMeasureGroupMeasure

                            ParentNode.AddNode(tmpTreeNode)
                        End If
                    Next

                End If

                ' The tree is sorted once, after all nodes exist, so the insertion order above
                ' does not decide the display order.
                Me.TreeViewControl.TreeViewNodeSorter = New TreeViewNodeSorter
                Me.TreeViewControl.Sort()
            End If

        Catch ex
            ' Any other failure stops the build, and nodes added before it stay in the tree
            ' unsorted.
            MessageBox.Show("Add MeasureGroups - CubeView" & vbNewLine & vbNewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub 'AddMeasureGroups

    ''' <summary>
    ''' Builds one measure group's folder tree under its node and puts each measure whose
    ''' DisplayFolder equals a folder's full name into that folder. Callers run it before
    ''' AddMeasures, which then leaves folder measures out.
    ''' </summary>
    Protected Overridable Sub AddMeasureDisplayFolders(ByVal ParentNode As AdomdControlBase.VisibilitySupportedNode)
        Dim measureDisplayFolder As AdomdInterop.Server.MeasureDisplayFolder

        Dim measureGroupMeasure As AdomdInterop.Server.Measure
        Dim measureGroupMeasures As AdomdInterop.Server.Measures
        Dim currentMeasureGroup As AdomdInterop.Server.CPMeasureGroup

        Dim tmpDefaultMeasureUniqueName As String = String.Empty

        Try
            ' GetType compares exact runtime types, so a Tag of a type derived from CPMeasureGroup
            ' also returns here.
            If ParentNode.Tag Is Nothing OrElse ParentNode.Tag.GetType IsNot GetType(AdomdInterop.Server.CPMeasureGroup) Then Return
            currentMeasureGroup = ParentNode.Tag

            If Not currentMeasureGroup.MeasureDisplayFolders Is Nothing Then
                ' Null folders fall through with nothing added, the same outcome as an empty list.
                If currentMeasureGroup.MeasureDisplayFolders.Count <= 0 Then Return

                ' The default name stays empty when the cube or its default measure is absent,
                ' which turns the default marker off.
                If Not currentMeasureGroup.Cube Is Nothing AndAlso Not currentMeasureGroup.Cube.DefaultMeasure Is Nothing Then tmpDefaultMeasureUniqueName = CType(currentMeasureGroup.Cube.DefaultMeasure, AdomdInterop.Server.BaseObject).UniqueName

                For Each measureDisplayFolder In currentMeasureGroup.MeasureDisplayFolders
                    ' One folder name can hold several paths separated by ';', each with levels
                    ' separated by '\'. For example, "Sales\Net;Totals" builds Sales with Net
                    ' under it, and Totals beside it, each path starting again at ParentNode.
                    For Each tmpSplit As String In Split(CType(measureDisplayFolder, AdomdInterop.Server.BaseObject).Name, ";")
                        Dim tmpDisplayFolder As String() = tmpSplit.Split("\"c)
                        Dim tmpParent As AdomdControlBase.VisibilitySupportedNode = ParentNode
                        For Each t As String In tmpDisplayFolder
                            ' Existing folder nodes are reused by key, so paths that share a
                            ' prefix merge into one branch.
                            If tmpParent.Nodes.ContainsKey(t) Then
                                tmpParent = tmpParent.Nodes.Item(t)
                            Else
                                Dim tmpNodeDF As New AdomdControlBase.VisibilitySupportedNode(t)
                                tmpNodeDF.Name = t
                                tmpNodeDF.ImageIndex = 0
                                tmpNodeDF.SelectedImageIndex = 0
                                tmpParent.AddNode(tmpNodeDF)
                                tmpParent = tmpNodeDF
                            End If
                        Next
                        ' Measure matching runs once per path, so a measure whose DisplayFolder is
                        ' "Sales\Net;Totals" is added under Net and again under Totals.
                        If currentMeasureGroup.Measures IsNot Nothing AndAlso currentMeasureGroup.Measures.Count > 0 Then
                            measureGroupMeasures = currentMeasureGroup.Measures
                            For Each measureGroupMeasure In measureGroupMeasures
                                ' The match is against the whole unsplit folder name with exact,
                                ' case-sensitive equality, so a measure in "Sales" is never placed
                                ' in the "Sales\Net" folder.
                                If measureGroupMeasure.DisplayFolder IsNot Nothing AndAlso measureGroupMeasure.DisplayFolder.Equals(CType(measureDisplayFolder, AdomdInterop.Server.BaseObject).Name) Then
                                    Dim tmpTreeNode As TreeNode
                                    If measureGroupMeasure.MemberExpression = "" Then
                                        tmpTreeNode = New TreeNode(measureGroupMeasure.MemberCaption, 30, 30)
                                    Else
                                        tmpTreeNode = New TreeNode(measureGroupMeasure.MemberCaption, 31, 31)
                                    End If
                                    ' The cube's default measure gets a space and the localized
                                    ' default suffix appended to its caption.
                                    If tmpDefaultMeasureUniqueName <> String.Empty AndAlso CType(measureGroupMeasure, AdomdInterop.Server.BaseObject).UniqueName.Equals(tmpDefaultMeasureUniqueName) Then tmpTreeNode.Text &= " " & My.Resources.CubePlayerLocalization.Z00005_DEFAULT
                                    tmpTreeNode.Tag = measureGroupMeasure
                                    tmpParent.AddNode(tmpTreeNode)
                                End If
                            Next
                        End If
                        ' The last folder node of each path takes the MeasureDisplayFolder as Tag;
                        ' intermediate folder nodes get none unless they also end some path.
                        tmpParent.Tag = measureDisplayFolder
                    Next
                Next measureDisplayFolder

            End If

        Catch ex As Exception
            ' A failure stops the folder build, and folders already added stay in the tree.
            MessageBox.Show("Add Measure Display Folders - CubeView" & vbNewLine & vbNewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub 'AddMeasureDisplayFolders

    ''' <summary>
    ''' Lists the measures of the group in ParentNode.Tag directly under ParentNode and marks the
    ''' cube's default measure.
    ''' </summary>
    Protected Overrides Sub AddMeasures(ByVal ParentNode As AdomdControlBase.VisibilitySupportedNode)
        Dim currentMeasure As AdomdInterop.Server.Measure
        Dim currentMeasureGroup As AdomdInterop.Server.CPMeasureGroup
        Dim tmpDefaultMeasureUniqueName As String = ""
        Dim tmpTreeNode As TreeNode
        Dim tmpMeasures As AdomdInterop.Server.Measures

        Try
            ' A Tag that is not a CPMeasureGroup, or is null, fails here or on the next line and
            ' is reported by the catch below.
            currentMeasureGroup = ParentNode.Tag
            If Not currentMeasureGroup.Cube Is Nothing AndAlso Not currentMeasureGroup.Cube.DefaultMeasure Is Nothing Then tmpDefaultMeasureUniqueName = CType(currentMeasureGroup.Cube.DefaultMeasure, AdomdInterop.Server.BaseObject).UniqueName

            ' A group with no measures adds no leaves and raises no error.
            If Not currentMeasureGroup.Measures Is Nothing AndAlso currentMeasureGroup.Measures.Count > 0 Then
                ' When a non-MONDRIAN group has folders, only measures without a folder are added
                ' here. Folder measures are placed by AddMeasureDisplayFolders, which the callers
                ' run first.
                If mvarCube.ServerType <> AdomdInterop.Server.OlapServerType.MONDRIAN Then
                    If Not currentMeasureGroup.MeasureDisplayFolders Is Nothing AndAlso currentMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                        tmpMeasures = currentMeasureGroup.MeasuresNoDisplayFolder
                    Else
                        tmpMeasures = currentMeasureGroup.Measures
                    End If
                Else
                    tmpMeasures = currentMeasureGroup.Measures
                End If

                ' Leaves are added in collection order; the display order comes from the sort that
                ' AddMeasureGroups runs at the end.
                For Each currentMeasure In tmpMeasures
                    If CType(currentMeasure, AdomdInterop.Server.BaseMember).MemberExpression = "" Then
                        tmpTreeNode = New TreeNode(CType(currentMeasure, AdomdInterop.Server.BaseMember).MemberCaption, 30, 30)
                    Else
                        tmpTreeNode = New TreeNode(CType(currentMeasure, AdomdInterop.Server.BaseMember).MemberCaption, 31, 31)
                    End If
                    ' Same default marker as in AddMeasureDisplayFolders, also matched by exact
                    ' unique name.
                    If tmpDefaultMeasureUniqueName <> "" AndAlso CType(currentMeasure, AdomdInterop.Server.BaseObject).UniqueName.Equals(tmpDefaultMeasureUniqueName) Then tmpTreeNode.Text = tmpTreeNode.Text + " " + My.Resources.CubePlayerLocalization.Z00005_DEFAULT
                    tmpTreeNode.Tag = currentMeasure
                    ParentNode.AddNode(tmpTreeNode)
                Next

            End If

        Catch ex As Exception
            ' A failure stops listing, and leaves already added stay under ParentNode.
            MessageBox.Show("Add Measures - CubeView" & vbNewLine & vbNewLine & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub 'AddMeasures(Sub)

End Class 'DimensionAllSource
End Namespace
