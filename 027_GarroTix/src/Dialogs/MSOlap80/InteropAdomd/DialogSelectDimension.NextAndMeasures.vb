' Finds and builds tree nodes for a dialog that browses an OLAP cube. The GetRequiredNode
' overloads and GetRequiredNode1 search the children of a cube node for the node whose Tag matches
' a given dimension or hierarchy. OnButtonNext reads the Tag of mvarSelectedNode and, if
' RadioButtonLevel is checked, passes the chosen hierarchy to ShowLevels. Otherwise it stores a
' first level in mvarLevel and mvarHeirarchy and rebuilds TreeViewControl with that level's
' members or measure groups. For large levels, the member list comes from a
' DialogSelectMembersWarning popup through SelectLevelMembers, and AddMeasureGroups with
' AddMeasures fill the nodes under a measure level.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Common.Tooltips
Imports GarroTix.WinForms
Imports GarroTix.Forms.FormBase
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogSelectDimension
    Inherits DialogPopupBaseNoTab

#Region " Windows Form Designer generated code "

#End Region

#Region " Code for 'TreeViewControl' Control "

    ''' <summary>
    ''' Matches by UniqueName after ToUpper on both sides, so "[Time]" and "[TIME]" count as equal.
    ''' A Dimension argument can only match a childless child tagged Dimension, while a Heirarchy
    ''' argument is only looked for below children that have nodes. The type tests use Is on
    ''' GetType, so a Tag of a derived type never matches.
    ''' </summary>
    Private Function GetRequiredNode(ByVal myCubeNode As TreeNode, ByVal [MyObject] As Object) As TreeNode

        ' Returning here keeps the GetType calls below from running on a null argument.
        If ([MyObject] Is Nothing) Then
            Return Nothing
        End If

        Dim CurrentNode As TreeNode
        Dim ChildNode As TreeNode

        For Each CurrentNode In myCubeNode.Nodes

            If Not (CurrentNode.Tag Is Nothing) Then

                ' GetNodeCount(False) counts only direct children, so a dimension node is compared
                ' here only while it has no child nodes.
                If (CurrentNode.GetNodeCount(False) <= 0) Then


                    If (CurrentNode.Tag.GetType Is GetType(Server.Dimension)) AndAlso _
                            ([MyObject].GetType Is GetType(Server.Dimension)) Then

                        If DirectCast(CurrentNode.Tag, Server.Dimension).UniqueName.ToUpper _
                                .Equals(DirectCast([MyObject], Server.Dimension).UniqueName.ToUpper) Then
                            Return CurrentNode
                        End If
                    End If

                Else

                    ' The layout below a dimension node depends on Cube.ServerType. For any server
                    ' type other than these two, nothing under a node with children can match.
                    Select Case Cube.ServerType
                        Case Server.OlapServerType.Microsoft

                            For Each ChildNode In CurrentNode.Nodes

                                If Not (ChildNode.Tag Is Nothing) _
                                        AndAlso (ChildNode.Tag.GetType Is GetType(Server.Heirarchy)) _
                                        AndAlso ([MyObject].GetType Is GetType(Server.Heirarchy)) Then

                                    If DirectCast(ChildNode.Tag, Server.Heirarchy).UniqueName.ToUpper _
                                            .Equals(DirectCast([MyObject], Server.Heirarchy).UniqueName.ToUpper) Then
                                        Return ChildNode
                                    End If
                                End If
                            Next

                        ' Under Mondrian a hierarchy can sit directly under the dimension or
                        ' inside a HierarchyGroup node. Both places are searched, but only one
                        ' level into the group.
                        Case Server.OlapServerType.Mondrian

                            For Each ChildNode In CurrentNode.Nodes
                                If Not (ChildNode.Tag Is Nothing) Then
                                    If ([MyObject].GetType Is GetType(Server.Heirarchy)) Then

                                        If (ChildNode.Tag.GetType Is GetType(Server.Heirarchy)) Then

                                            If DirectCast(ChildNode.Tag, Server.Heirarchy).UniqueName.ToUpper _
                                                    .Equals(DirectCast([MyObject], Server.Heirarchy).UniqueName.ToUpper) Then
                                                Return ChildNode
                                            End If

                                        ElseIf (ChildNode.Tag.GetType Is GetType(Server.HierarchyGroup)) Then

                                            If ChildNode.Nodes.Count > 0 Then
                                                Dim NestedChildNode As TreeNode

                                                For Each NestedChildNode In ChildNode.Nodes
                                                    If NestedChildNode.Tag.GetType Is GetType(Server.Heirarchy) Then

                                                        If DirectCast(NestedChildNode.Tag, Server.Heirarchy).UniqueName.ToUpper _
                                                                .Equals(DirectCast([MyObject], Server.Heirarchy).UniqueName.ToUpper) Then
                                                            Return NestedChildNode
                                                        End If
                                                    End If
                                                Next
                                            End If

                                        End If


                                    End If
                                End If
                            Next

                    End Select
                End If
            End If

        Next CurrentNode


        Return Nothing
    End Function

    ''' <summary>
    ''' Chosen over the Object overload when the argument is typed Server.Dimension. It compares
    ''' UniqueName with plain Equals, so the match is case-sensitive, and it checks every child
    ''' tagged Dimension whether or not that child has nodes. The ByRef argument is never
    ''' reassigned.
    ''' </summary>
    Private Function GetRequiredNode(ByVal myCubeNode As TreeNode, ByRef MyDimension As Server.Dimension) As TreeNode

        If MyDimension Is Nothing Then
            Return Nothing
        End If

        Dim CurrentNode As TreeNode
        For Each CurrentNode In myCubeNode.Nodes

            ' Untagged children and children tagged with anything other than an exact
            ' Server.Dimension are skipped.
            If (CurrentNode.Tag Is Nothing) OrElse (CurrentNode.Tag.GetType IsNot GetType(Server.Dimension)) Then
                Continue For
            End If

            If DirectCast(CurrentNode.Tag, Server.Dimension).UniqueName.Equals _
                    (MyDimension.UniqueName) Then
                Return CurrentNode
            End If
        Next CurrentNode

        Return Nothing
    End Function

    ''' <summary>
    ''' Chosen for a typed Server.Heirarchy argument. It follows the same walk as the hierarchy
    ''' branch of the Object overload, but compares UniqueName case-sensitively and returns the
    ''' first hit in tree order.
    ''' </summary>
    Private Function GetRequiredNode(ByVal myCubeNode As TreeNode, ByRef MyHeirarchy As Server.Heirarchy) As TreeNode


        If MyHeirarchy Is Nothing Then
            Return Nothing
        End If

        Dim CurrentNode As TreeNode
        Dim ChildNode As TreeNode

        For Each CurrentNode In myCubeNode.Nodes

            ' Childless or untagged children cannot hold hierarchy nodes, so they are skipped
            ' before the server type is checked.
            If (CurrentNode.Tag Is Nothing) OrElse (CurrentNode.Nodes.Count <= 0) Then
                Continue For
            End If

            ' For any server type other than Microsoft and Mondrian, the Select matches no case,
            ' so the loop ends with no match and the function returns Nothing.
            Select Case Cube.ServerType
                Case Server.OlapServerType.Microsoft
                    For Each ChildNode In CurrentNode.Nodes
                        If (ChildNode.Tag Is Nothing) OrElse ChildNode.Tag.GetType IsNot GetType(Server.Heirarchy) Then
                            Continue For
                        End If

                        If DirectCast(ChildNode.Tag, Server.Heirarchy).UniqueName.Equals _
                                (MyHeirarchy.UniqueName) Then
                            Return ChildNode
                        End If
                    Next ChildNode

                ' Same two places as in the Object overload: direct hierarchy children, then
                ' children of HierarchyGroup nodes.
                Case Server.OlapServerType.Mondrian

                    For Each ChildNode In CurrentNode.Nodes
                        If Not (ChildNode.Tag Is Nothing) Then

                            If (ChildNode.Tag.GetType Is GetType(Server.Heirarchy)) Then
                                If DirectCast(ChildNode.Tag, Server.Heirarchy).UniqueName.Equals _
                                        (MyHeirarchy.UniqueName) Then
                                    Return ChildNode
                                End If

                            ElseIf (ChildNode.Tag.GetType Is GetType(Server.HierarchyGroup)) Then

                                If ChildNode.Nodes.Count > 0 Then
                                    Dim NestedChildNode As TreeNode

                                    For Each NestedChildNode In ChildNode.Nodes

                                        If NestedChildNode.Tag.GetType Is GetType(Server.Heirarchy) Then
                                            If DirectCast(NestedChildNode.Tag, Server.Heirarchy).UniqueName.Equals _
                                                (MyHeirarchy.UniqueName) Then
                                                Return NestedChildNode
                                            End If
                                        End If

                                    Next
                                End If

                            End If
                        End If
                    Next ChildNode

            End Select

        Next CurrentNode

        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike GetRequiredNode, this compares the Tag object itself through its Equals rather than
    ''' by UniqueName. It ignores the server type and looks only one level below each child, never
    ''' inside HierarchyGroup nodes.
    ''' </summary>
    Private Function GetRequiredNode1(ByVal myCubeNode As TreeNode, ByVal [MyObject] As Object) As TreeNode


        If ([MyObject] Is Nothing) Then
            Return Nothing
        End If

        Dim CurrentNode As TreeNode
        Dim ChildNode As TreeNode

        For Each CurrentNode In myCubeNode.Nodes

            If Not (CurrentNode.Tag Is Nothing) Then

                ' A childless node is tested as a dimension; a node with children is searched for
                ' hierarchy children instead.
                If (CurrentNode.GetNodeCount(False) <= 0) Then

                    If (CurrentNode.Tag.GetType Is GetType(Server.Dimension)) Then

                        If CurrentNode.Tag.Equals([MyObject]) Then
                            Return CurrentNode
                        End If

                    End If


                Else

                    For Each ChildNode In CurrentNode.Nodes

                        If Not (ChildNode.Tag Is Nothing) Then

                            If (ChildNode.Tag.GetType Is GetType(Server.Heirarchy)) Then

                                If ChildNode.Tag.Equals([MyObject]) Then
                                    Return ChildNode
                                End If

                            End If

                        End If

                    Next ChildNode
                End If

            End If


        Next CurrentNode
        Return Nothing

    End Function

    ''' <summary>
    ''' ButtonOk is disabled and mvarHeirarchy cleared before any check, so every early Exit Sub
    ''' leaves OK disabled and no hierarchy chosen.
    ''' </summary>
    Private Sub OnButtonNext(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        Me.ButtonOk.Enabled = False
        mvarHeirarchy = Nothing
        Dim mvarNewLevel As Boolean
        Dim Lvl As Server.Level = Nothing
        Dim Dmnsn As Server.Dimension
        Dim Hrrchy As Server.Heirarchy
        Dim Dmnsn1 As Server.Dimension
        Dim Hrrchy1 As Server.Heirarchy

        If (mvarSelectedNode Is Nothing) Then
            Exit Sub
        End If

        If mvarSelectedNode.Tag Is Nothing Then
            Exit Sub
        End If

        ' Select Case True runs the first case whose expression is True. Only RadioButtonLevel is
        ' tested, so every other radio state goes to Case Else.
        Select Case True

            Case RadioButtonLevel.Checked
                Hrrchy = Nothing

                If mvarSelectedNode.Tag.GetType Is GetType(Server.Cube) Then
                    Exit Sub

                    'rodesac selected dimension aris vanichebt Heirarchys
                ElseIf mvarSelectedNode.Tag.GetType Is GetType(Server.Dimension) Then

                    Dmnsn = DirectCast(mvarSelectedNode.Tag, Server.Dimension)
                    ' A dimension with true hierarchies is left alone here. Only a dimension
                    ' without them is reduced to its first hierarchy, and only after the
                    ' collection and its first item are checked for Nothing.
                    If Dmnsn.HasTrueHierarchies Then
                        Exit Sub
                    End If
                    If Dmnsn.Heirarchies Is Nothing Then Exit Sub
                    If Dmnsn.Heirarchies.Count <= 0 Then Exit Sub
                    If Dmnsn.Heirarchies(0) Is Nothing Then Exit Sub

                    Hrrchy = Dmnsn.Heirarchies(0)
                Else
                    If mvarSelectedNode.Tag.GetType Is GetType(Server.Heirarchy) Then
                        Hrrchy = DirectCast(mvarSelectedNode.Tag, Server.Heirarchy)
                    End If
                End If

                If Hrrchy Is Nothing Then
                    Exit Sub
                End If

                ' A hierarchy without levels is rejected, so mvarHeirarchy stays Nothing and
                ' ShowLevels is not called.
                If Hrrchy.Levels Is Nothing Then
                    Exit Sub
                ElseIf Hrrchy.Levels.Count <= 0 Then
                    Exit Sub
                End If

                ' mvarHeirarchy is set only once every check has passed. This branch does not
                ' change tabMain's page.
                mvarHeirarchy = Hrrchy
                Call ShowLevels(Hrrchy)


            Case Else

                ' A cube node leaves Lvl as Nothing, so the check after this If exits without
                ' touching mvarLevel or the tree.
                If mvarSelectedNode.Tag.GetType Is GetType(Server.Cube) Then
                    Lvl = Nothing

                    'rodesac selected dimension aris vanichebt Heirarchys
                ElseIf (mvarSelectedNode.Tag.GetType Is GetType(Server.Dimension)) Then

                    Dmnsn1 = DirectCast(mvarSelectedNode.Tag, Server.Dimension)
                    If Dmnsn1.HasTrueHierarchies Then
                        Exit Sub
                    End If
                    If Dmnsn1.Heirarchies Is Nothing Then Exit Sub
                    If Dmnsn1.Heirarchies.Count <= 0 Then Exit Sub
                    If Dmnsn1.Heirarchies(0) Is Nothing Then Exit Sub
                    If Dmnsn1.Heirarchies(0).Levels Is Nothing Then Exit Sub
                    If Dmnsn1.Heirarchies(0).Levels.Count <= 0 Then Exit Sub

                    ' The level used is always the first level of the dimension's first hierarchy.
                    ' mvarHeirarchy is set only after every check above has passed.
                    mvarHeirarchy = Dmnsn1.Heirarchies(0)
                    Lvl = Dmnsn1.Heirarchies(0).Levels(0)

                ElseIf (mvarSelectedNode.Tag.GetType Is GetType(Server.Heirarchy)) Then
                    Hrrchy1 = DirectCast(mvarSelectedNode.Tag, Server.Heirarchy)

                    If Hrrchy1.Levels Is Nothing Then
                        Exit Sub
                    ElseIf Hrrchy1.Levels.Count <= 0 Then
                        Exit Sub
                    End If

                    mvarHeirarchy = Hrrchy1
                    ' For a hierarchy node the first level is used as well.
                    Lvl = Hrrchy1.Levels(0)

                End If

                If Lvl Is Nothing Then
                    Exit Sub
                End If

                ' mvarNewLevel ends False, meaning the tree is rebuilt, when no level was stored
                ' yet or when the stored level differs in dimension, hierarchy or unique name. If
                ' all three names match, for example picking the same [Time] hierarchy twice, it
                ' stays True, the tree is kept and only the tab changes.
                mvarNewLevel = True
                If mvarLevel Is Nothing Then

                    mvarLevel = Lvl
                    mvarNewLevel = False

                ElseIf mvarLevel.DimensionUniqueName = Lvl.DimensionUniqueName AndAlso _
                        mvarLevel.HierarchyUniqueName = Lvl.HierarchyUniqueName AndAlso _
                        mvarLevel.UniqueName = Lvl.UniqueName Then

                    mvarNewLevel = True
                Else

                    mvarLevel = Lvl
                    mvarNewLevel = False

                End If

                If Not mvarNewLevel Then

                    If mvarLevel Is Nothing Then
                        Exit Sub
                    End If

                    'vcari tree-s da kvlav vavseb node-bs
                    Me.TreeViewControl.BeginUpdate()

                    Me.TreeViewControl.Nodes.Clear()

                    Dim MyNode As TreeNode
                    ' When the dimension and hierarchy unique names are equal, the root caption is
                    ' just the selected node's text. Otherwise it is prefixed with the dimension
                    ' name and a dot, so dimension "Time" with node text "Fiscal" gives
                    ' "Time.Fiscal".
                    If mvarLevel.DimensionUniqueName = mvarLevel.HierarchyUniqueName Then
                        MyNode = New TreeNode(mvarSelectedNode.Text, mvarSelectedNode.ImageIndex, mvarSelectedNode.ImageIndex)
                    Else
                        MyNode = New TreeNode(mvarLevel.Dimension.Name & "." & mvarSelectedNode.Text, mvarSelectedNode.ImageIndex, mvarSelectedNode.ImageIndex)

                    End If

                    ' The new root is tagged with the level's hierarchy, not with the level
                    ' itself.
                    MyNode.Tag = mvarLevel.Heirarchy

                    Me.TreeViewControl.Nodes.Add(MyNode)

                    ' A measure level shows its measure groups instead of members.
                    If (mvarLevel.IsMeasureLevel) Then

                        Call AddMeasureGroups(MyNode, mvarLevel)
                    Else

                        Dim mvarMembers As Server.Members

                        ' A level whose Cardinality is at or above the server's LargeLevelTreshold
                        ' goes through the popup; with a threshold of 1000, a cardinality of 1000
                        ' already does. If the popup is cancelled, mvarMembers is Nothing and the
                        ' root stays without children.
                        If mvarLevel.Cardinality >= mvarLevel.Server.LargeLevelTreshold Then
                            mvarMembers = SelectLevelMembers(mvarLevel)
                        Else

                            mvarMembers = mvarLevel.AdomdMembers

                        End If


                        If Not ((mvarMembers Is Nothing) OrElse (mvarMembers.Count <= 0)) Then

                            Dim MyNodeChild, MyNodeEmpty As TreeNode

                            Dim Member As Server.Member
                            For Each Member In mvarMembers
                                ' The image index depends only on whether MemberExpression is
                                ' empty.
                                If Member.MemberExpression = "" Then
                                    MyNodeChild = New TreeNode(Member.MemberCaption, 33, 33)
                                Else
                                    MyNodeChild = New TreeNode(Member.MemberCaption, 34, 34)
                                End If

                                MyNodeChild.Tag = Member
                                MyNode.Nodes.Add(MyNodeChild)

                                ' A member that reports children gets one DUMMY_NODE_CAPTION
                                ' child, so the tree shows it as expandable without its real
                                ' children being loaded here.
                                If Member.MemberChildrenCardinality > 0 Then
                                    MyNodeEmpty = New TreeNode(DUMMY_NODE_CAPTION)
                                    MyNodeChild.Nodes.Add(MyNodeEmpty)
                                End If

                            Next Member

                        End If

                    End If

                    Me.TreeViewControl.EndUpdate()


                End If

                ' The tab switches to page 1 whether or not the tree was rebuilt.
                Me.tabMain.SelectedPageIndex = 1
        End Select
    End Sub

    ''' <summary>
    ''' Shows DialogSelectMembersWarning modally over this dialog, seeded with the level. It returns
    ''' the popup's Members only when DialogOk is set and Nothing otherwise. The popup is closed and
    ''' disposed before returning, and the caller keeps only the collection reference.
    ''' </summary>
    Private Function SelectLevelMembers(ByRef StartLevel As Server.Level) As Server.Members

        Dim MembersCollection As Server.Members = Nothing

        Dim ObjForm As DialogSelectMembersWarning = New DialogSelectMembersWarning(StartLevel, "")
        ObjForm.ImageList16 = Me.ImageList16
        ObjForm.ImageList16Olap = Me.ImageList16Olap
        ' SetButtonIcons is called only after both image lists from this dialog are assigned.
        ObjForm.SetButtonIcons()

        ObjForm.ShowDialog(Me)

        If (ObjForm.DialogOk) Then
            MembersCollection = ObjForm.Members
        End If

        ObjForm.Close()
        ObjForm.Dispose()
        ObjForm = Nothing

        Return MembersCollection

    End Function

    ''' <summary>
    ''' Same flow as SelectLevelMembers, but the popup is seeded with a member instead of a level.
    ''' It returns Nothing unless the popup reports DialogOk.
    ''' </summary>
    Private Function SelectChildMembers(ByRef StartMember As Server.Member) As Server.Members

        Dim MembersCollection As Server.Members = Nothing

        Dim ObjForm As DialogSelectMembersWarning = New DialogSelectMembersWarning(StartMember, "")
        ObjForm.ImageList16 = Me.ImageList16
        ObjForm.ImageList16Olap = Me.ImageList16Olap
        ObjForm.SetButtonIcons()

        ObjForm.ShowDialog(Me)

        If (ObjForm.DialogOk) Then
            MembersCollection = ObjForm.Members
        End If

        ObjForm.Close()
        ObjForm.Dispose()
        ObjForm = Nothing

        Return MembersCollection

    End Function


    ''' <summary>
    ''' Default measure groups are appended first, then user groups, each under ParentNode. A group
    ''' collection that is Nothing or empty is skipped. Each group node is filled with its measures
    ''' right after it is added.
    ''' </summary>
    Private Sub AddMeasureGroups(ByVal ParentNode As TreeNode, ByRef MyLevel As Server.Level)

        Dim mvarMeasureGroups As Server.CPMeasureGroups
        Dim mvarMeasureGroup As Server.CPMeasureGroup
        Dim MyNode As TreeNode


        mvarMeasureGroups = MyLevel.DefaultMeasureGroups
        If Not (mvarMeasureGroups Is Nothing) Then
            If (mvarMeasureGroups.Count > 0) Then
                For Each mvarMeasureGroup In mvarMeasureGroups
                    MyNode = New TreeNode(mvarMeasureGroup.Name, 29, 29)
                    ' AddMeasures reads the group back from this Tag, so the Tag has to be set
                    ' before that call.
                    MyNode.Tag = mvarMeasureGroup
                    ParentNode.Nodes.Add(MyNode)

                    Call AddMeasures(MyNode)
                Next
            End If
        End If

        mvarMeasureGroups = MyLevel.UserMeasureGroups
        If Not (mvarMeasureGroups Is Nothing) Then
            If (mvarMeasureGroups.Count > 0) Then
                For Each mvarMeasureGroup In mvarMeasureGroups
                    MyNode = New TreeNode(mvarMeasureGroup.Name, 29, 29)
                    MyNode.Tag = mvarMeasureGroup
                    ParentNode.Nodes.Add(MyNode)

                    Call AddMeasures(MyNode)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' ParentNode.Tag must hold a Server.CPMeasureGroup, since CType converts it with no type
    ''' check. Measures become leaf nodes with no placeholder child, and a group with no measures
    ''' gets no children.
    ''' </summary>
    Private Sub AddMeasures(ByVal ParentNode As TreeNode)
        Dim MyNode As TreeNode
        Dim mvarMeasureGroup As Server.CPMeasureGroup
        Dim mvarMeasures As Server.Measures
        Dim mvarMeasure As Server.Measure

        mvarMeasureGroup = CType(ParentNode.Tag, Server.CPMeasureGroup)
        If Not (mvarMeasureGroup.Measures Is Nothing) Then
            If (mvarMeasureGroup.Measures.Count > 0) Then

                mvarMeasures = mvarMeasureGroup.Measures
                For Each mvarMeasure In mvarMeasures
                    ' As with members, the image index depends only on whether MemberExpression is
                    ' empty.
                    If (mvarMeasure.MemberExpression = "") Then
                        MyNode = New TreeNode(mvarMeasure.MemberCaption, 30, 30)
                    Else
                        MyNode = New TreeNode(mvarMeasure.MemberCaption, 31, 31)
                    End If
                    MyNode.Tag = mvarMeasure
                    ParentNode.Nodes.Add(MyNode)
                Next


            End If
        End If

    End Sub
#End Region

End Class
End Namespace
