' Keeps the explorer tree's query-history groups in step with query designers and editors, and
' controls how tree nodes are renamed and dragged. The AddHistory overloads look up an item's node
' by ObjectID through FindTreeNode and read the match from the shared FindNode property. They then
' find or create a child group tagged with a QueryHistories collection and add history nodes,
' either one at a time or by rebuilding the whole group through AddHistories.
' OnTreeViewBeforeLabelEdit limits editing to four tag types, and OnTreeViewAfterLabelEdit
' validates the new text and hands the rename to the owning object. Node tags carry the model
' objects, and the label-edit and drag handlers choose their branch by the tag's exact type name.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ObjectExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region "Internal"
    ''' <summary>
    ''' Appends a single history node under the designer's node, creating the history group the
    ''' first time; calling it twice with the same item gives two nodes, since nothing checks for
    ''' duplicates.
    ''' </summary>
    Friend Overridable Sub AddHistory(ByRef MyParent As QueryDesigner, ByRef MyItem As QueryHistory)

        ' FindNode is cleared first so that a match left over from an earlier search is not read
        ' as this search's result when FindTreeNode finds nothing.
        FindNode = Nothing
        FindTreeNode(MyParent.ObjectID, Nothing, True)

        If FindNode Is Nothing Then
            Exit Sub
        End If

        ' A node without a tag is not treated as an item node, so no history group is attached to
        ' it.
        If FindNode.Tag Is Nothing Then
            Exit Sub
        End If


        Dim internalQueriesNode As TreeNode = Nothing

        If FindNode.GetNodeCount(False) > 0 Then
            Dim tempNode As TreeNode

            ' Only direct children are scanned, and the first child whose tag is exactly a
            ' QueryHistories wins; a subclass of QueryHistories would not match GetType
            ' comparison.
            For Each tempNode In FindNode.Nodes
                If Not tempNode.Tag Is Nothing Then

                    If tempNode.Tag.GetType Is GetType(QueryHistories) Then
                        internalQueriesNode = tempNode
                        Exit For
                    End If

                End If
            Next
        End If

        If internalQueriesNode Is Nothing Then
            ' The new group is tagged with the designer's own QueryHistories collection, which is
            ' what later calls recognise it by.
            internalQueriesNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE, 0, 0)
            internalQueriesNode.Tag = MyParent.QueryHistories
            FindNode.Nodes.Add(internalQueriesNode)
        End If


        If Not internalQueriesNode Is Nothing Then
            Dim newNode As New TreeNode(MyItem.ItemName, 17, 17)

            newNode.Tag = MyItem
            internalQueriesNode.Nodes.Add(newNode)

        End If

    End Sub

    ''' <summary>
    ''' Unlike the designer overload, this one rebuilds the whole history group from the editor's
    ''' collection instead of appending one entry.
    ''' </summary>
    Friend Overridable Sub AddHistory(ByRef MyItem As QueryEditor)

        FindNode = Nothing
        FindTreeNode(MyItem.ObjectID, Nothing, True)

        If FindNode Is Nothing Then
            Exit Sub
        End If

        If FindNode.Tag Is Nothing Then
            Exit Sub
        End If


        Dim internalQueriesNode As TreeNode = Nothing

        If FindNode.GetNodeCount(False) > 0 Then
            Dim tempNode As TreeNode

            For Each tempNode In FindNode.Nodes
                If Not tempNode.Tag Is Nothing Then

                    If tempNode.Tag.GetType Is GetType(QueryHistories) Then
                        internalQueriesNode = tempNode
                        Exit For
                    End If

                End If
            Next
        End If

        If internalQueriesNode Is Nothing Then
            internalQueriesNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE, 0, 0)
            internalQueriesNode.Tag = MyItem.QueryHistories
            FindNode.Nodes.Add(internalQueriesNode)
        Else
            ' An existing group is emptied before the rebuild, so entries removed from the
            ' collection disappear from the tree and none are listed twice.
            internalQueriesNode.Nodes.Clear()
        End If

        ' MyItem is a QueryEditor, so this resolves to the QueryEditor overload of AddHistories;
        ' if that overload exits early, the group is left empty.
        AddHistories(MyItem, internalQueriesNode)

    End Sub


    ''' <summary>
    ''' Fills the given group node with one node per history item, in collection order, using image
    ''' index 17 for both the normal and the selected state.
    ''' </summary>
    Protected Overridable Sub AddHistories( _
        ByRef MyQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, _
        ByVal MyInternalQueriesNode As System.Windows.Forms.TreeNode)

        ' A disposed control, design-time hosting or a disposed inner tree makes the method return
        ' without touching any node.
        If Me.IsDisposed Then
            Exit Sub
        End If

        If Me.DesignMode Then
            Exit Sub
        End If

        If Me.TreeViewControl.IsDisposed Then
            Exit Sub
        End If

        ' Selection is cleared before nodes are added, so any previous selection is dropped even
        ' when the collection then turns out to be empty.
        Me.TreeViewControl.SelectedNode = Nothing

        If MyQueryDesigner.QueryHistories Is Nothing Then
            Exit Sub
        End If


        ' An empty collection returns here, before BeginUpdate, so no BeginUpdate is left without
        ' its EndUpdate.
        If MyQueryDesigner.QueryHistories.Count <= 0 Then
            Exit Sub
        End If


        ' BeginUpdate suspends repainting while the nodes are added; EndUpdate below must run to
        ' repaint the tree.
        TreeViewControl.BeginUpdate()

        Dim mdxHistItem As QueryHistory

        Dim newNode As TreeNode

        For Each mdxHistItem In MyQueryDesigner.QueryHistories

            newNode = New TreeNode(mdxHistItem.ItemName, 17, 17)

            newNode.Tag = mdxHistItem
            MyInternalQueriesNode.Nodes.Add(newNode)

        Next
        TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Same steps as the QueryDesigner overload, reading the history collection from a QueryEditor
    ''' instead.
    ''' </summary>
    Protected Overridable Sub AddHistories( _
        ByRef MyQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, _
        ByVal MyInternalQueriesNode As System.Windows.Forms.TreeNode)

        If Me.IsDisposed Then
            Exit Sub
        End If

        If Me.DesignMode Then
            Exit Sub
        End If

        If Me.TreeViewControl.IsDisposed Then
            Exit Sub
        End If

        Me.TreeViewControl.SelectedNode = Nothing

        If MyQueryDesigner.QueryHistories Is Nothing Then
            Exit Sub
        End If


        If MyQueryDesigner.QueryHistories.Count <= 0 Then
            Exit Sub
        End If


        TreeViewControl.BeginUpdate()

        Dim mdxHistItem As QueryHistory

        Dim newNode As TreeNode

        For Each mdxHistItem In MyQueryDesigner.QueryHistories

            newNode = New TreeNode(mdxHistItem.ItemName, 17, 17)

            newNode.Tag = mdxHistItem
            MyInternalQueriesNode.Nodes.Add(newNode)

        Next
        TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Adds one leaf node for a parameter, shown by its MdxParameterName with image index 103 and
    ''' tagged with the parameter; no duplicate check is made.
    ''' </summary>
    Protected Overridable Sub AddQueryParameter( _
        ByVal MyParametersNode As System.Windows.Forms.TreeNode, _
        ByRef MyParameter As QueryParameter)

        Dim newNode As New TreeNode(MyParameter.MdxParameterName, 103, 103)
        newNode.Tag = MyParameter
        MyParametersNode.Nodes.Add(newNode)

    End Sub

    ''' <summary>
    ''' Browsable(False) hides the property from the designer's property grid; the value always
    ''' comes from the main form's SolutionClient.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SolutionClient() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client
        Get
            Return FormMain.MainForm.SolutionClient
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Shared result slot for tree searches: the AddHistory overloads set it to Nothing, call
    ''' FindTreeNode and then read it as the match.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property FindNode() As System.Windows.Forms.TreeNode
        Get
            Return mvarFindNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            mvarFindNode = value
        End Set
    End Property

    Protected Overrides Sub OnTreeViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)

        ' WinForms passes a Nothing label when the edit ends without a change, so label editing is
        ' switched off for the tree instead of attempting a rename.
        If e.Label Is Nothing Then
            Me.TreeViewControl.LabelEdit = False
        ElseIf e.Label.Length <= 0 Then
            e.CancelEdit = True
            System.Windows.Forms.MessageBox.Show("Invalid name." + ControlChars.Cr + _
               "The name cannot be blank", "Node Label Edit")
            e.Node.BeginEdit()
        Else
            ' CheckItemName must accept the text before any rename runs; if it refuses, the edit
            ' is cancelled and reopened at the end of this method.
            If Me.CheckItemName(e.Label, True) Then

                If e.Label.Length > 0 Then
                    ' Whitespace-only text such as "   " passes the length test but trims to
                    ' empty, so the edit is cancelled and reopened without a message.
                    If e.Label.Trim.Equals(System.String.Empty) Then
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                        Exit Sub
                    End If
                End If

                ' Dispatch compares exact type names, so only tags whose runtime type is exactly
                ' one of these four classes are renamed; any other tag falls through with the edit
                ' left as typed.
                Dim className As String = e.Node.Tag.GetType.FullName

                If className = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project).FullName Then
                    Dim itm As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project = CType(e.Node.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project)

                    If Not itm Is Nothing Then

                        Dim errInfo As VirtualErrorInfoBase = Nothing

                        ' Projects are renamed through the solution client, and on success the
                        ' workspace is saved so the new name is stored.
                        If FormMain.MainForm.SolutionClient.RenameProject(itm, e.Label, errInfo) Then
                            e.Node.Tag = itm
                            ' EndEdit(False) commits the label; each failed rename instead cancels
                            ' and reopens the edit so the old name stays on the node.
                            e.Node.EndEdit(False)
                            FormMain.MainForm.DCStartPage.StartPage.SaveWorkspace(True)
                        Else
                            e.CancelEdit = True
                            e.Node.BeginEdit()
                        End If

                    End If

                ElseIf className = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName Then
                    Dim itm As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = CType(e.Node.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                    If Not itm Is Nothing Then

                        Dim errInfo As VirtualErrorInfoBase = Nothing

                        If itm.Project.RenameSolution(itm, e.Label, errInfo) Then
                            e.Node.Tag = itm
                            e.Node.EndEdit(False)


                            ' The re-save loops work on the Solution tagged on the currently
                            ' selected node, not on e.Node, and run only when that selected node
                            ' holds a Solution.
                            If (Me.TreeViewControl.SelectedNode.Tag.GetType.FullName = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName) Then

                                Dim mySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                                ' Every query editor, designer and dashboard of the solution is
                                ' saved back to its own ItemFile after the rename.
                                For Each tempEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor In mySolution.QueryEditors

                                    tempEditor.ItemFile = tempEditor.ItemFile
                                    tempEditor.Save(tempEditor.ItemFile, True, True)

                                Next

                                For Each tempDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner In mySolution.QueryDesigners

                                    tempDesigner.ItemFile = tempDesigner.ItemFile
                                    tempDesigner.Save(tempDesigner.ItemFile, True, True)

                                Next

                                For Each tempGroup As QueryDashBoard In mySolution.QueryDashboards

                                    tempGroup.ItemFile = tempGroup.ItemFile
                                    ' Dashboards use the single-argument Save, unlike editors and
                                    ' designers, which pass two extra True flags.
                                    tempGroup.Save(tempGroup.ItemFile)

                                Next
                            End If


                        Else
                            e.CancelEdit = True
                            e.Node.BeginEdit()
                        End If

                    End If

                ElseIf className = GetType(QueryDesigner).FullName Then

                    Dim itm As QueryDesigner = CType(e.Node.Tag, QueryDesigner)

                    If Not itm Is Nothing Then

                        Dim errInfo As VirtualErrorInfoBase = Nothing

                        ' Designer and editor queries are renamed through their owning Solution,
                        ' and on success the main form is told via RenameItem.
                        If itm.Solution.RenameDesignerQuery(itm, e.Label, errInfo) Then
                            e.Node.Tag = itm
                            e.Node.EndEdit(False)
                            FormMain.MainForm.RenameItem(itm)

                        Else
                            e.CancelEdit = True
                            e.Node.BeginEdit()
                        End If

                    End If

                ElseIf className = GetType(QueryEditor).FullName Then

                    Dim itm As QueryEditor = CType(e.Node.Tag, QueryEditor)

                    If Not itm Is Nothing Then

                        Dim errInfo As VirtualErrorInfoBase = Nothing

                        If itm.Solution.RenameEditorQuery(itm, e.Label, errInfo) Then
                            e.Node.Tag = itm
                            e.Node.EndEdit(False)
                            FormMain.MainForm.RenameItem(itm)


                        Else
                            e.CancelEdit = True
                            e.Node.BeginEdit()
                        End If

                    End If


                End If


            Else

                e.CancelEdit = True
                e.Node.BeginEdit()

            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs before editing starts: a missing node or tag turns label editing off for the whole
    ''' tree, and any tag outside the four renamable types cancels only this edit.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)

        If e.Node Is Nothing Then
            Me.TreeViewControl.LabelEdit = False
            Exit Sub
        End If

        If e.Node.Tag Is Nothing Then
            Me.TreeViewControl.LabelEdit = False
            Exit Sub
        End If

        Select Case e.Node.Tag.GetType.FullName

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project).FullName
                Exit Select

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution).FullName
                Exit Select

            Case GetType(QueryDesigner).FullName
                Exit Select

            Case GetType(QueryEditor).FullName
                Exit Select


            Case Else
                e.CancelEdit = True
        End Select


    End Sub

    ''' <summary>
    ''' Starts a copy drag for Project, QueryDesigner, QueryEditor and QueryHistory nodes and, once
    ''' the drag ends, puts back the earlier selection when the dragged node was a different one.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        'Set the drag node and initiate the DragDrop
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        If TypeOf e.Item Is System.Windows.Forms.TreeNode Then

            Dim nodeDrag As System.Windows.Forms.TreeNode

            nodeDrag = CType(e.Item, System.Windows.Forms.TreeNode)

            Dim tagValue As Object = nodeDrag.Tag
            If tagValue Is Nothing Then
                Exit Sub
            End If

            Dim dragNodeType As System.Type = tagValue.GetType
            Dim fullName As String = dragNodeType.FullName

            ' The allowed types are matched by hard-coded full names, so a renamed class or a
            ' subclass stops being draggable; Solution nodes can be renamed but not dragged.
            If fullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project" Then

            ElseIf fullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner" Then

            ElseIf fullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor" Then

            ElseIf fullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory" Then

            Else
                Exit Sub
            End If
            Dim dctData As New System.Windows.Forms.DataObject()
            Dim effect As System.Windows.Forms.DragDropEffects = System.Windows.Forms.DragDropEffects.Copy
            ' The data is keyed by the tag's runtime type, so a drop target has to ask for that
            ' same type to get the model object back.
            dctData.SetData(dragNodeType, tagValue)
            ' Do the DragDrop
            Me.TreeViewControl.DoDragDrop(dctData, effect)


            ' DoDragDrop returns only after the drag finishes, so the selection repair below runs
            ' once the drop or cancel is over.
            Dim neOdabrani As String = String.Empty
            Dim odabrani As String = String.Empty

            neOdabrani = CType(e.Item, TreeNode).FullPath

            ' With no earlier selection, odabrani stays empty, so any dragged path differs and the
            ' selection is set to Nothing.
            If Not prijašnjiOdabrani Is Nothing Then
                odabrani = prijašnjiOdabrani.FullPath
            End If

            ' Paths are compared as strings: dragging "Sol\Proj\Q1" while prijašnjiOdabrani is
            ' "Sol\Proj\Q2" differs, so selection goes back to Q2; dragging Q2 itself changes
            ' nothing.
            If Not neOdabrani = odabrani Then

                If Not Me.TreeViewControl.SelectedNode Is Nothing Then
                    ' Colours on both the tree's selected node and mvarSelectedNode are reset
                    ' before the selection moves, so neither keeps the highlight after
                    ' PaintSelectedNode repaints the new one.
                    Me.TreeViewControl.SelectedNode.BackColor = System.Drawing.Color.White
                    Me.TreeViewControl.SelectedNode.ForeColor = System.Drawing.Color.Black
                End If

                If Not mvarSelectedNode Is Nothing Then
                    mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
                    mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
                End If

                Me.TreeViewControl.SelectedNode = prijašnjiOdabrani
                mvarSelectedNode = prijašnjiOdabrani
                PaintSelectedNode()

            End If


        End If
    End Sub

End Class

End Namespace
