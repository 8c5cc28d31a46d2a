' Searches the explorer's tree for the node whose Tag holds a given solution-tree object, can
' select and highlight that node, and records it in mvarFindNode. Each overload walks the nodes
' depth-first, checking a node before its children. A node is a candidate only when the exact
' runtime type of its Tag matches, and only then are the names of the item and its owners
' compared. mvarFindNode is the shared latch: the FindTreeNode overloads do nothing when it is
' already set and set it on a match, so a caller must clear it before a fresh search and can read
' it afterwards. TreeNodeOperation clears the latch itself and can also rename the matched node.
#Region "Imports"
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Analysis
Imports C1.Win.C1Ribbon
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Common
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80
Imports System.Runtime.InteropServices
Imports GarroTix.Common.Tooltips
Imports System.Windows.Forms.ToolBar
Imports GarroTix.Reporting
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dimensions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeSources.Filters
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeSources
#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ObjectExplorer
    Inherits BaseHeaderTreeView

#Region "Variables"
#End Region

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As Solution,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' A Solution node matches when its project name and its own item name both equal MyItem's.
        ' MySelectNode defaults to False, because Nothing converts to False for a Boolean, so by
        ' default the match is only recorded and not selected.
        Dim objTreeNode As TreeNode = Nothing
        Dim nSolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
        Dim newColor As Color
        ' A node found by an earlier call blocks this whole search. The same guard also makes the
        ' recursive calls below return at once after a deeper frame has matched.
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            ' Only the top-level call passes no collection, so the walk starts at the control's
            ' root nodes; recursive calls pass a child collection.
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    ' Comparing the full type name admits only Tags whose runtime type is exactly
                    ' Solution; an object of a derived type would not match.
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution" Then
                        ' The Tag is assigned without a cast. The type-name check just above
                        ' ensures the conversion from Object succeeds.
                        nSolution = objTreeNode.Tag
                        ' For example, with MyItem named S1 in project P1, a node tagged with
                        ' solution S1 of project P2 is passed over, and the walk goes on into that
                        ' node's children.
                        If nSolution.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nSolution.ItemName.Equals(MyItem.ItemName) Then
                            If MySelectNode Then
                                ' The old selection gets the control's own colours back before the
                                ' new node takes over, so this code leaves only one node
                                ' highlighted.
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                ' The change notification runs only after both mvarSelectedNode
                                ' and the control's SelectedNode point at the new node, and
                                ' painting comes after the notification.
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            ' Recording the node makes every later recursive call, and any later
                            ' call made before the latch is cleared, return at the guard.
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                ' Children are searched only after the node itself fails to match, which gives
                ' pre-order depth-first order; MySelectNode is passed down unchanged.
                If objTreeNode.Nodes.Count > 0 Then
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryDesigner,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' A designer matches on three names taken from MyItem: its project, its solution and its
        ' own item name.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner" Then
                        nObject = objTreeNode.Tag
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) AndAlso _
                            nObject.ItemName.Equals(MyItem.ItemName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    ' This overload also resets the control's current selection to
                                    ' fixed white and black and clears it, before the remembered
                                    ' node gets the control's colours. That covers a control
                                    ' selection that differs from mvarSelectedNode, but it runs
                                    ' only when mvarSelectedNode is set.
                                    If Not TreeViewControl.SelectedNode Is Nothing Then
                                        TreeViewControl.SelectedNode.BackColor = Color.White
                                        TreeViewControl.SelectedNode.ForeColor = Color.Black
                                        TreeViewControl.SelectedNode = Nothing
                                    End If
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                ' Example: root P1 holds solution S1, which holds designer D1. The root and S1
                ' fail the type test, so the walk recurses twice and matches D1 in the third
                ' frame, which sets mvarFindNode. The two outer frames then go on through their
                ' remaining siblings, and the recursive calls those siblings make return at the
                ' guard.
                If objTreeNode.Nodes.Count > 0 Then
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryDesigners,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' A collection node is compared without an item name of its own, so the match is the first
        ' node of this type under the same project and solution, in walk order.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigners
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigners" Then
                        nObject = objTreeNode.Tag
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then

                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            ' The node is recorded even when MySelectNode is False, so a caller
                            ' can locate the collection node without changing the selection.
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Finds a specific solution object in collection and rename it
    ''' </summary>
    ''' <param name="MyItem">The Object type of solution</param>
    ''' <param name="operation">The operation; renamenode renames the node</param>
    ''' <param name="name">Only used with rename operation</param>
    Friend Overridable Sub TreeNodeOperation(ByRef MyItem As QueryEditor, ByVal operation As String, ByVal name As String,
                                             Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                             Optional ByVal MySelectNode As Boolean = Nothing)
        ' Walks the tree for the QueryEditor node with MyItem's project, solution and item names
        ' and, for the "renamenode" operation, sets that node's text to name; any other operation
        ' value only finds and optionally selects. On return mvarFindNode holds the matched node,
        ' or Nothing when no node matched, because every entry clears it and only a match sets it.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
        ' The latch is cleared on every call, recursive ones included, so the guard below never
        ' exits. After a match, the calling frames stop walking once the recursive call returns.
        mvarFindNode = Nothing
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                ' Each node the loop reaches is reset to the control's background and black text
                ' before its Tag is examined, which clears leftover highlighting on nodes passed
                ' before the match.
                objTreeNode.BackColor = TreeViewControl.BackColor
                objTreeNode.ForeColor = Color.Black
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor" Then
                        nObject = objTreeNode.Tag
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) AndAlso _
                            nObject.ItemName.Equals(MyItem.ItemName) Then
                            ' The new name is applied to the matched node, whether or not it
                            ' is selected.
                            If operation = "renamenode" Then
                                objTreeNode.Text = name
                            End If
                            ' MySelectNode defaults to False, so a plain rename leaves the current
                            ' selection and the mvarSelectedNode field as they were.
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    TreeNodeOperation(MyItem, operation, name, objTreeNode.Nodes, MySelectNode)
                    ' Because of this exit, nodes after the match in every frame are not reached
                    ' by the loop and keep whatever colours they had.
                    If Not mvarFindNode Is Nothing Then Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryEditor,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' Matches by project, solution and item name like TreeNodeOperation, but it never renames
        ' and never clears the latch, so it does nothing when mvarFindNode is already set.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                ' The loop resets each node it passes to the control's background and black text.
                ' Outer frames keep looping after a deeper match, so their later siblings are
                ' reset too. The matched node is also reset here, before any selection repaints
                ' it.
                objTreeNode.BackColor = TreeViewControl.BackColor
                objTreeNode.ForeColor = Color.Black
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor" Then
                        nObject = objTreeNode.Tag
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) AndAlso _
                            nObject.ItemName.Equals(MyItem.ItemName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    ' The recursive call passes the same MyItem and flag; once a child frame
                    ' matches, this loop still visits its remaining siblings, recolouring them and
                    ' testing their Tags.
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryEditors,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' As with the designer collection, an editor collection node matches on project and
        ' solution names alone, so the first such node under that pair in walk order is taken.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditors
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditors" Then
                        nObject = objTreeNode.Tag
                        ' Both sides read Project and Solution from the tagged object and from
                        ' MyItem; if either is Nothing on a checked node, the access throws rather
                        ' than skipping the node.
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryHistory,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' A history entry matches on four names: project, solution, its Parent's item name and its
        ' own item name. Entries with the same name under different parents are therefore told
        ' apart.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory" Then
                        nObject = objTreeNode.Tag
                        ' For example, entries named H1 under parents A and B of the same project
                        ' and solution are separate nodes; only the one whose Parent name equals
                        ' MyItem.Parent's is recorded.
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) AndAlso _
                            nObject.Parent.ItemName.Equals(MyItem.Parent.ItemName) AndAlso _
                            nObject.ItemName.Equals(MyItem.ItemName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryHistories,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' A histories node has no own-name test. It is told apart by its Parent's item name and by
        ' the full name of the Parent's runtime type, so two parents with one name but different
        ' types lead to different nodes.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    If objTreeNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories" Then
                        nObject = objTreeNode.Tag
                        ' Example: MyItem is in project P1, solution S1, and its Parent is named
                        ' R1. A histories node in P1 and S1 whose Parent is also named R1 but is
                        ' of another type fails the last test, and the walk goes on into its
                        ' children.
                        If nObject.Project.ItemName.Equals(MyItem.Project.ItemName) AndAlso _
                            nObject.Solution.ItemName.Equals(MyItem.Solution.ItemName) AndAlso _
                            nObject.Parent.ItemName.Equals(MyItem.Parent.ItemName) AndAlso _
                            nObject.Parent.GetType.FullName.Equals(MyItem.Parent.GetType.FullName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    ' Descent and the latch work as in the other overloads: a match deeper down
                    ' sets mvarFindNode, and the later recursive calls in outer loops return at
                    ' the guard.
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds a specific solution object and makes it current object
    ''' </summary>
    ''' <param name="MyItem">Solution object to be found</param>
    ''' <param name="MyNodes">Search through collection only</param>
    ''' <param name="MySelectNode">Select the node</param>
    Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryParameters,
                                          Optional ByVal MyNodes As TreeNodeCollection = Nothing,
                                          Optional ByVal MySelectNode As Boolean = Nothing)
        ' Parameters are matched only through their Parent: its project, solution and item names
        ' must equal those of MyItem.Parent. MyItem.Parent must therefore be set, or the
        ' comparison throws.
        Dim objTreeNode As TreeNode = Nothing
        Dim nObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameters
        Dim newColor As Color
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        Else
            If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
            For Each objTreeNode In MyNodes
                If Not objTreeNode.Tag Is Nothing Then
                    ' This type test compares Type objects directly instead of full names; it
                    ' likewise accepts only the exact runtime type QueryParameters.
                    If objTreeNode.Tag.GetType Is GetType(QueryParameters) Then
                        nObject = objTreeNode.Tag
                        If nObject.Parent.Project.ItemName.Equals(MyItem.Parent.Project.ItemName) AndAlso _
                            nObject.Parent.Solution.ItemName.Equals(MyItem.Parent.Solution.ItemName) AndAlso _
                            nObject.Parent.ItemName.Equals(MyItem.Parent.ItemName) Then
                            If MySelectNode Then
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                mvarSelectedNode = objTreeNode
                                TreeViewControl.SelectedNode = mvarSelectedNode
                                OnSelectedNodeChanged()
                                ' Selection follows the same order as the other overloads: restore
                                ' the old node, point both references at the match, notify, then
                                ' paint.
                                PaintSelectedNode()
                            End If
                            mvarFindNode = objTreeNode
                            Exit Sub
                        End If
                    End If
                End If
                If objTreeNode.Nodes.Count > 0 Then
                    ' Only nodes with children are descended into, so leaf nodes cost a single
                    ' type test each.
                    FindTreeNode(MyItem, objTreeNode.Nodes, MySelectNode)
                End If
            Next
        End If
    End Sub

End Class 'ObjectExplorer
End Namespace
