' Builds a tree of hierarchy levels and members on demand, tracks whether any member or measure
' node is checked to enable the OK button, and gathers the checked items into an MDX string and a
' measure list. AddMembers expands a node tagged with a Level or Member, fetching members through
' a selection routine when the set is large and directly otherwise; placeholder members get no
' node of their own, and AddCascadeMembers lifts their children up instead. Nodes that have
' children get an untagged dummy child so they show an expander before their level is loaded.
' CheckNodeSelected relies on that dummy to skip unexpanded branches. The recursive
' UpdatButtonStatus sets mvarIsNodeChecked, which the parameterless overload reads for the second
' tab.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class DialogPopupParamHeirarchyMembers

    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "CLASSES"

    ''' <summary>
    ''' A typed list of Measure objects where identity for Add and the string indexer is the
    ''' UniqueName, found by a linear scan.
    ''' </summary>
    Private Class InternalMeasures

        Inherits System.Collections.CollectionBase

        ''' <summary>
        ''' A new measure is appended at the end, so with two items stored the new one goes in at
        ''' index 2 and 2 is returned.
        ''' </summary>
        Public Function Add(ByVal MyCategory As Measure) As Integer
            ' Duplicates are found by UniqueName, and the index returned for a duplicate is that
            ' of the stored item with the same name.
            If CheckingExistingItem(MyCategory.UniqueName) = False Then
                Me.Insert(Me.List.Count, MyCategory)
                Return (Me.List.Count - 1)
            Else
                Return IndexOf(Me.Item(MyCategory.UniqueName))
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Measure)
            Me.List.Insert(MyIndex, MyCategory)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Measure
            Get
                Return Me.List.Item(Index)
            End Get
        End Property

        ''' <summary>
        ''' Returns the first measure whose UniqueName matches exactly (case-sensitive Equals), or
        ''' Nothing when the list is empty or nothing matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As Measure
            Get
                If MyBase.Count <= 0 Then
                    Return Nothing
                End If

                Dim MyMeasure As Measure

                Dim I As Integer
                For I = 0 To MyBase.Count - 1
                    MyMeasure = Me.Item(I)

                    If MyMeasure.UniqueName.Equals(Mykey) = True Then
                        Return MyMeasure
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Remove, Contains and IndexOf go through the underlying list's object comparison, not the
        ''' UniqueName scan used by Add and the string indexer.
        ''' </summary>
        Public Sub Remove(ByVal Category As Measure)
            Me.List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As Measure) As Boolean
            Return Me.List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As Measure) As Integer
            Return Me.List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Same scan as the string indexer, reduced to a yes/no answer for Add.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean

            If MyBase.Count <= 0 Then
                Return False
            End If

            Dim MyMeasure As Measure

            Dim I As Integer
            For I = 0 To MyBase.Count - 1
                MyMeasure = Me.Item(I)

                If MyMeasure.UniqueName.Equals(Key) = True Then
                    Return True
                End If
            Next

            Return False


        End Function


    End Class


#End Region


    ''' <summary>
    ''' Fills ParentNode with one node per child of its tagged Level or Member; placeholder members
    ''' are flattened into ParentNode through AddCascadeMembers.
    ''' </summary>
    Private Sub AddMembers(ByVal ParentNode As System.Windows.Forms.TreeNode)
        If ParentNode Is Nothing Then Exit Sub
        ' Dummy nodes carry no Tag, so expanding a dummy or any untagged node does nothing.
        If ParentNode.Tag Is Nothing Then Exit Sub

        Dim childNode As System.Windows.Forms.TreeNode
        Dim nextLvlNode As System.Windows.Forms.TreeNode
        Dim childMember As Member
        Dim nextLvlMember As Member

        Dim MyMembers As Members

        Dim I As Boolean

        Me.Cursor = Cursors.WaitCursor
        I = True
        ' Select Case True runs the first Case whose expression is True; GetType Is compares exact
        ' types, so a subclass of Level or Member matches neither branch.
        Select Case I
            Case ParentNode.Tag.GetType Is GetType(Level)
                Dim MyLevel As Level = ParentNode.Tag

                ' The level test uses >=, so with a threshold of 1000 a level of exactly 1000
                ' members goes through SelectLevelMembers, while a member branch only does so
                ' above 1000.
                If MyLevel.Cardinality >= MyLevel.Server.LargeLevelTreshold Then
                    MyMembers = SelectLevelMembers(MyLevel)
                Else
                    MyMembers = MyLevel.AdomdMembers
                End If

                ' BeginUpdate stops repainting while many nodes are added; it is paired with
                ' EndUpdate after the loop.
                TreeViewControl.BeginUpdate()

                If Not MyMembers Is Nothing Then
                    If MyMembers.Count > 0 Then

                        For Each childMember In MyMembers

                            ' Image index 33 is used for members with an empty MemberExpression
                            ' and 34 for those that have one.
                            If childMember.MemberExpression = "" Then
                                childNode = New TreeNode(childMember.MemberCaption, 33, 33)
                            Else
                                childNode = New TreeNode(childMember.MemberCaption, 34, 34)
                            End If

                            ' The Tag keeps the member so later expansion, the check scans and
                            ' CheckNodeSelected can read it back.
                            childNode.Tag = childMember

                            ParentNode.Nodes.Add(childNode)

                            ' A dummy child makes the node expandable without loading the next
                            ' level now.
                            If childMember.MemberChildrenCardinality > 0 Then
                                nextLvlNode = New TreeNode(DUMMY_NODE_CAPTION)
                                childNode.Nodes.Add(nextLvlNode)
                            End If

                        Next
                    End If
                End If

                TreeViewControl.EndUpdate()

            Case ParentNode.Tag.GetType Is GetType(Member)
                Dim MyParentMember As Member = ParentNode.Tag

                ' Both counts must exceed the threshold: with threshold 1000, cardinality 5000 but
                ' TrueChildCount 200, the children are loaded directly through AdomdChildren.
                If MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold Then
                    If MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold Then
                        MyMembers = SelectChildMembers(MyParentMember)
                    Else
                        MyMembers = MyParentMember.AdomdChildren
                    End If
                Else
                    MyMembers = MyParentMember.AdomdChildren
                End If

                TreeViewControl.BeginUpdate()

                If Not MyMembers Is Nothing Then
                    If MyMembers.Count > 0 Then

                        For Each nextLvlMember In MyMembers

                            ' A placeholder gets no node; its real descendants are added straight
                            ' under ParentNode.
                            If nextLvlMember.MemberIsPlaceholder Then
                                AddCascadeMembers(nextLvlMember, ParentNode)
                            Else
                                If nextLvlMember.MemberExpression = "" Then
                                    nextLvlNode = New TreeNode(nextLvlMember.MemberCaption, 33, 33)
                                Else
                                    nextLvlNode = New TreeNode(nextLvlMember.MemberCaption, 34, 34)
                                End If

                                nextLvlNode.Tag = nextLvlMember

                                ParentNode.Nodes.Add(nextLvlNode)

                                If nextLvlMember.MemberChildrenCardinality > 0 Then
                                    childNode = New TreeNode(DUMMY_NODE_CAPTION)
                                    nextLvlNode.Nodes.Add(childNode)
                                End If
                            End If

                        Next

                    End If
                End If

                TreeViewControl.EndUpdate()


        End Select

        If ParentNode.GetNodeCount(False) = 0 Then
            'Metto nell'area di vista un dummy node, così da poterla espandere
            childNode = New TreeNode(DUMMY_NODE_CAPTION)
            ParentNode.Nodes.Add(childNode)
        End If

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Uses the same fetch rule as the Member branch of AddMembers and recurses through nested
    ''' placeholders, so every real descendant found lands as a direct child of MyParentNode.
    ''' </summary>
    Private Sub AddCascadeMembers(ByRef MyParentMember As Member, ByRef MyParentNode As TreeNode)
        Dim MyChildMember As Member
        Dim MyFisrtLvlNode As TreeNode
        Dim MyNextLvlNode As TreeNode

        Dim MyMembers As Members

        If MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold Then
            If MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold Then
                MyMembers = SelectChildMembers(MyParentMember)
            Else
                MyMembers = MyParentMember.AdomdChildren
            End If
        Else
            MyMembers = MyParentMember.AdomdChildren
        End If

        If Not MyMembers Is Nothing Then
            If MyMembers.Count > 0 Then

                For Each MyChildMember In MyMembers

                    If MyChildMember.MemberIsPlaceholder Then
                        ' MyParentNode is passed unchanged, so a chain of placeholders collapses
                        ' to a single tree level.
                        AddCascadeMembers(MyChildMember, MyParentNode)
                    Else
                        If MyChildMember.MemberExpression = "" Then
                            MyNextLvlNode = New TreeNode(MyChildMember.MemberCaption, 33, 33)
                        Else
                            MyNextLvlNode = New TreeNode(MyChildMember.MemberCaption, 34, 34)
                        End If

                        MyNextLvlNode.Tag = MyChildMember

                        MyParentNode.Nodes.Add(MyNextLvlNode)

                        If MyChildMember.MemberChildrenCardinality > 0 Then
                            MyFisrtLvlNode = New TreeNode(DUMMY_NODE_CAPTION)
                            MyNextLvlNode.Nodes.Add(MyFisrtLvlNode)
                        End If

                    End If

                Next

            End If
        End If


    End Sub

    ''' <summary>
    ''' Depth-first search for any checked node tagged Member or Measure; dummy nodes are skipped by
    ''' the Tag test but their subtrees are still searched. This method only ever sets
    ''' mvarIsNodeChecked to True, never back to False.
    ''' </summary>
    Private Sub UpdatButtonStatus(ByVal MyTreeNode As System.Windows.Forms.TreeNode)

        Dim MyTreeChildNode As TreeNode
        Dim X As Boolean

        ' Once the flag is set, every call, including each recursive one, returns at once.
        If mvarIsNodeChecked = True Then
            Exit Sub
        End If

        For Each MyTreeChildNode In MyTreeNode.Nodes

            If Not MyTreeChildNode.Tag Is Nothing Then
                X = True
                Select Case X
                    Case MyTreeChildNode.Tag.GetType Is GetType(Member)
                        If MyTreeChildNode.Checked = True Then
                            mvarIsNodeChecked = True
                            ' Exit Sub leaves only this level of the recursion; outer loops keep
                            ' going, but their further recursive calls stop at the flag check.
                            Exit Sub
                        End If
                    Case MyTreeChildNode.Tag.GetType Is GetType(Measure)
                        If MyTreeChildNode.Checked = True Then
                            mvarIsNodeChecked = True
                            Exit Sub
                        End If
                End Select
            End If

            If MyTreeChildNode.Nodes.Count > 0 Then
                UpdatButtonStatus(MyTreeChildNode)
            End If

        Next MyTreeChildNode


    End Sub

    ''' <summary>
    ''' Sets Checked on every node in the subtree whose Measure has the same UniqueName as
    ''' mvarSelectedMeasure, which must therefore be set whenever a measure node is reached.
    ''' </summary>
    Private Sub CheckAllMeasureNodes(ByVal MyTreeNode As System.Windows.Forms.TreeNode, ByVal nodeChecked As Boolean)

        Dim MyTreeChildNode As System.Windows.Forms.TreeNode
        Dim MyMeasureObject As Measure

        For Each MyTreeChildNode In MyTreeNode.Nodes
            If Not MyTreeChildNode.Tag Is Nothing Then
                If MyTreeChildNode.Tag.GetType Is GetType(Measure) Then
                    MyMeasureObject = MyTreeChildNode.Tag
                    If MyMeasureObject.UniqueName.Equals(mvarSelectedMeasure.UniqueName) = True Then
                        ' Setting TreeNode.Checked raises the tree's check events, and
                        ' mvarFirstPass is True only while that assignment runs.
                        mvarFirstPass = True
                        MyTreeChildNode.Checked = nodeChecked
                        mvarFirstPass = False
                    End If
                End If
            End If

            If MyTreeChildNode.Nodes.Count > 0 Then
                CheckAllMeasureNodes(MyTreeChildNode, nodeChecked)
            End If

        Next MyTreeChildNode

    End Sub

    ''' <summary>
    ''' Appends the UniqueName of each checked Member plus "|" to mvarMdxCommand, so two members A
    ''' and B give "A|B|" after any existing text, since the string is never cleared here. Checked
    ''' measures go into mvarInternalMeasures, created on first need, with duplicate UniqueNames
    ''' ignored by Add.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)

        Dim MyTreeChildNode As System.Windows.Forms.TreeNode
        Dim MyMemberObject As Member
        Dim MyMeasureObject As Measure
        Dim X As Boolean

        For Each MyTreeChildNode In MyNodes

            If MyTreeChildNode.Checked Then

                If Not MyTreeChildNode.Tag Is Nothing Then
                    X = True
                    Select Case X
                        Case MyTreeChildNode.Tag.GetType Is GetType(Member)
                            MyMemberObject = MyTreeChildNode.Tag
                            mvarMdxCommand = mvarMdxCommand & MyMemberObject.UniqueName & "|"
                        Case MyTreeChildNode.Tag.GetType Is GetType(Measure)
                            MyMeasureObject = MyTreeChildNode.Tag
                            If mvarInternalMeasures Is Nothing Then
                                mvarInternalMeasures = New InternalMeasures
                            End If
                            mvarInternalMeasures.Add(MyMeasureObject)
                    End Select
                End If

            End If

            ' A node whose only child is the dummy has never been expanded, so I = 1 marks it and
            ' the empty Case 1 skips recursion into it.
            If MyTreeChildNode.GetNodeCount(False) > 0 Then
                Dim I As Integer = 0

                If MyTreeChildNode.GetNodeCount(False) = 1 Then
                    If MyTreeChildNode.Nodes.Item(0).Text = DUMMY_NODE_CAPTION Then
                        I = 1
                    End If
                End If

                Select Case I

                    Case 1

                    Case Else
                        CheckNodeSelected(MyTreeChildNode.Nodes)

                End Select
            End If

        Next

    End Sub

    ''' <summary>
    ''' On the first tab OK needs a selected item, and on the second a checked tree node; on any
    ''' other tab Enabled is left as it is.
    ''' </summary>
    Private Sub UpdatButtonStatus()

        Select Case tabMain.SelectedPageIndex
            Case 0
                ButtonOk.Enabled = Not mvarSelectedItem Is Nothing
            Case 1
                ButtonOk.Enabled = mvarIsNodeChecked
        End Select

    End Sub

    ''' <summary>
    ''' Enter, Escape and F1 call the OK, Cancel and Help click handlers with a Nothing sender and
    ''' empty arguments.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Enter
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ButtonOk_Click(Nothing, System.EventArgs.Empty)

            'Escape
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Escape Then
            ButtonCancel_Click(Nothing, System.EventArgs.Empty)

            'F1
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F1 Then
            ButtonHelp_Click(Nothing, System.EventArgs.Empty)

        End If

    End Sub


End Class
