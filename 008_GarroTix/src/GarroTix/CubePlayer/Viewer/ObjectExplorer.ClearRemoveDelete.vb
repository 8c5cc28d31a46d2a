' Handles the object explorer's clear, remove and delete actions: it reads the Tag of
' TreeViewControl.SelectedNode, branches on the Tag's runtime type and acts on the solution object
' behind it. Query-level actions follow a fixed order: a Yes/No confirmation, then the item is
' passed to FormMain.MainForm.DeleteItem, then its owner is asked to unregister it. Project and
' solution deletions skip the main-form step. In every branch the tree is changed only when the
' unregister call returns True, so nodes and the objects in their Tags stay in step. The
' parameterless entry points and the menu handlers read the selection and hand the item and its
' node to typed overloads.
#Region " Imports "

Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ObjectExplorer
    Inherits BaseHeaderTreeView


#Region " Click Events "

#Region " Remove "



    ''' <summary>
    ''' Empties the query history under a designer or editor node, or under a selected history node,
    ''' without removing the owning query. The branch is chosen by the Tag's full type name, so a
    ''' subclass of these types falls to Case Else and nothing happens.
    ''' </summary>
    Protected Overridable Sub OnMenuClearInternalQueries(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClearInternalQueries.Click
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        Select Case Me.TreeViewControl.SelectedNode.Tag.GetType().FullName
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner"
                If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE & " " & My.Resources.CubePlayerLocalization.MESSAGE_DELETE_PERMANENTLY, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
                Dim MyQueryDesigner As QueryDesigner = CType(Me.TreeViewControl.SelectedNode.Tag, QueryDesigner)
                ' The main form is told about the histories before UnRegisterHistories runs, so
                ' that call has already happened even when unregistering returns False.
                FormMain.MainForm.DeleteItem(MyQueryDesigner.QueryHistories)
                Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                If MyQueryDesigner.UnRegisterHistories(MyErrorInfo) Then
                    ' On success only the first child tagged QueryHistories has its children
                    ' cleared. The history container node itself stays, and so do any other
                    ' children of the query node.
                    If Me.TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                        For Each MyNode As TreeNode In Me.TreeViewControl.SelectedNode.Nodes
                            If Not MyNode.Tag Is Nothing Then
                                If MyNode.Tag.GetType().FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories" Then
                                    MyNode.Nodes.Clear()
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor"
                If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE & " " & My.Resources.CubePlayerLocalization.MESSAGE_DELETE_PERMANENTLY, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
                Dim MyQueryEditor As QueryEditor = CType(Me.TreeViewControl.SelectedNode.Tag, QueryEditor)
                FormMain.MainForm.DeleteItem(MyQueryEditor.QueryHistories)
                Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                If MyQueryEditor.UnRegisterHistories(MyErrorInfo) Then
                    If Me.TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                        For Each MyNode As TreeNode In Me.TreeViewControl.SelectedNode.Nodes
                            If Not MyNode.Tag Is Nothing Then
                                If MyNode.Tag.GetType().FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories" Then
                                    MyNode.Nodes.Clear()
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories"
                If Me.TreeViewControl.SelectedNode.Tag.GetType().FullName <> "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories" Then Exit Sub
                ' A history node with no children has nothing to clear, and a history object
                ' without a Parent cannot be unregistered, so both exit before the user is asked.
                If Me.TreeViewControl.SelectedNode.GetNodeCount(False) <= 0 Then Exit Sub
                Dim MyQueryHistories As QueryHistories = CType(Me.TreeViewControl.SelectedNode.Tag, QueryHistories)
                If MyQueryHistories.Parent Is Nothing Then Exit Sub
                If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE & " " & My.Resources.CubePlayerLocalization.MESSAGE_DELETE_PERMANENTLY, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
                FormMain.MainForm.DeleteItem(MyQueryHistories)
                Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                ' Here the selected node is the history container itself, so unregistering goes
                ' through its owning query (Parent).
                If MyQueryHistories.Parent.UnRegisterHistories(MyErrorInfo) Then
                    ' The first child node is saved, every child is cleared, and the saved one is
                    ' added back. For example, children [X, H1, H2] become [X]: whatever sits at
                    ' index 0 survives the clear.
                    Dim MyNode As TreeNode = Me.TreeViewControl.SelectedNode.Nodes(0)
                    Me.TreeViewControl.SelectedNode.Nodes.Clear()
                    Me.TreeViewControl.SelectedNode.Nodes.Add(MyNode)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Clears all parameters of a query editor. The selection may be the editor node or its
    ''' parameters node; both resolve to the same QueryParameters object.
    ''' </summary>
    Protected Overridable Sub OnMenuClearParameters(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClearParameters.Click
        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        Dim MyQueryParameters As QueryParameters = Nothing
        Dim MyNodes As TreeNodeCollection = Nothing
        ' For an editor node, the parameters node is searched among the editor node's own
        ' children.
        If TreeViewControl.SelectedNode.Tag.GetType() Is GetType(QueryEditor) Then
            MyNodes = TreeViewControl.SelectedNode.Nodes
            MyQueryParameters = CType(TreeViewControl.SelectedNode.Tag, QueryEditor).QueryParameters
        End If
        ' For a parameters node, the parent's children are searched instead, and the collection is
        ' re-read through its Parent. Since the Tag checks use exact type equality, at most one of
        ' the two branches sets the variables.
        If TreeViewControl.SelectedNode.Tag.GetType() Is GetType(QueryParameters) Then
            MyNodes = TreeViewControl.SelectedNode.Parent.Nodes
            MyQueryParameters = CType(TreeViewControl.SelectedNode.Tag, QueryParameters).Parent.QueryParameters
        End If
        ' An empty parameter list or an empty node collection ends the action before any prompt is
        ' shown.
        If MyQueryParameters Is Nothing Then Exit Sub
        If MyQueryParameters.Count <= 0 Then Exit Sub

        If MyNodes Is Nothing Then Exit Sub
        If MyNodes.Count <= 0 Then Exit Sub

        If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00008_TREE_VIEW_P_NODE & " " & My.Resources.CubePlayerLocalization.MESSAGE_DELETE_PERMANENTLY, _
            "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        ' FindNode is reset so that a value left over from an earlier search is not taken as a
        ' match. The check below relies on FindTreeNode setting it when the node tagged with this
        ' collection is found.
        Me.FindNode = Nothing
        FindTreeNode(MyQueryParameters, MyNodes, True)
        If FindNode Is Nothing Then Exit Sub


        ' Each parameter is passed to the main form before the whole collection is unregistered.
        ' This happens even if unregistering later returns False.
        For Each MyQueryParameter As QueryParameter In MyQueryParameters
            FormMain.MainForm.DeleteItem(MyQueryParameter)
        Next
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        ' On success only the children of the found parameters node are cleared. The node itself
        ' stays, so the editor keeps an empty parameters entry.
        If MyQueryParameters.Parent.UnRegisterQueryParameters(MyErrorInfo) Then
            FindNode.Nodes.Clear()
        End If
    End Sub

#End Region

#End Region

#Region " Methods - Delete "

    ''' <summary>
    ''' Removes the selected project from the solution client. Only a Project Tag is handled; every
    ''' other selection does nothing.
    ''' </summary>
    Friend Overridable Sub RemoveItem()
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        Select Case Me.TreeViewControl.SelectedNode.Tag.GetType().FullName
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project"
                Me.RemoveItem(CType(TreeViewControl.SelectedNode.Tag, Project), Me.TreeViewControl.SelectedNode)
        End Select

    End Sub

    ''' <summary>
    ''' The prompt shows the project name in quotes followed by the localized permanent-delete text.
    ''' Unlike DeleteItem(Project), the unregister call has no Try/Catch here, so an exception
    ''' propagates to the caller.
    ''' </summary>
    Friend Overridable Sub RemoveItem(ByVal MyProject As Project, ByVal MyNode As TreeNode)
        If Not System.Windows.Forms.MessageBox.Show("'" & MyProject.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_DELETE_PERMANENTLY, _
        "Remove Item", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        ' The node is detached only when the solution client reports the project as unregistered.
        If FormMain.MainForm.SolutionClient.UnRegisterProject(MyProject, MyErrorInfo) Then
            MyNode.Remove()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the editor queries that are not open as documents. Project, Solution and
    ''' QueryDesigners tags match empty Case branches and do nothing, because VB Case branches do
    ''' not fall through. Only a QueryEditors tag reaches the overload.
    ''' </summary>
    Friend Overridable Sub DeleteNotOpenedItems()
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        Select Case True
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(Project)
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(Solution)
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(QueryDesigners)
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(QueryEditors)
                Me.DeleteNotOpenedItems(CType(Me.TreeViewControl.SelectedNode.Tag, QueryEditors), Me.TreeViewControl.SelectedNode)

        End Select

    End Sub

    ''' <summary>
    ''' Runs two passes over the same children: the first builds the confirmation list, the second
    ''' unregisters. The open-document test is repeated in the second pass rather than carried over
    ''' from the first.
    ''' </summary>
    Friend Overridable Sub DeleteNotOpenedItems(ByVal MyItem As QueryEditors, ByVal MyParentNode As TreeNode)
        If MyParentNode.Nodes.Count <= 0 Then Exit Sub

        Dim MyString As String = ""

        ' Names are joined with line breaks. For example, children A, B and C where only B is open
        ' give "A" + newline + "C".
        For Each MyNode As TreeNode In MyParentNode.Nodes
            If (Not MyNode.Tag Is Nothing) AndAlso (MyNode.Tag.GetType() Is GetType(QueryEditor)) Then
                If Not FormMain.MainForm.IsDocumentOpenend(CType(MyNode.Tag, QueryEditor)) Then
                    If Not MyString = "" Then MyString += vbNewLine
                    MyString += CType(MyNode.Tag, QueryEditor).ItemName
                End If
            End If
        Next
        ' When every editor is open, or none exists, the method returns silently without
        ' prompting.
        If MyString = "" Then Exit Sub
        MyString += vbNewLine
        If MessageBox.Show(MyString & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        ' Nodes whose editors unregistered are collected here and removed only after the loop, so
        ' the collection being enumerated is not changed during the For Each.
        Dim MyList As New System.Collections.ArrayList
        Try
            For Each MyNode As TreeNode In MyParentNode.Nodes
                If (Not MyNode.Tag Is Nothing) AndAlso (MyNode.Tag.GetType() Is GetType(QueryEditor)) Then
                    Dim MyEditor As QueryEditor = CType(MyNode.Tag, QueryEditor)
                    If Not FormMain.MainForm.IsDocumentOpenend(MyEditor) Then
                        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                        If MyEditor.Solution.UnRegisterEditorQuery(MyEditor, MyErrorInfo) Then
                            MyList.Add(MyNode)
                        End If
                    End If
                End If
            Next
            ' Unlike DeleteItem(QueryEditors), this path does not pass the editors to
            ' FormMain.MainForm.DeleteItem. Only unopened editors are touched.
            If MyList.Count <= 0 Then Exit Sub
            For Each MyObject As Object In MyList
                If MyObject.GetType() Is GetType(TreeNode) Then
                    CType(MyObject, TreeNode).Remove()
                End If
            Next
        Catch MyException As Exception
            ' On an exception, the nodes already collected belong to editors that were
            ' unregistered, so they are removed before the error message is shown. This keeps the
            ' tree in step with what was actually deleted.
            For Each MyObject As Object In MyList
                CType(MyObject, TreeNode).Remove()
            Next
            MessageBox.Show(MyException.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches the selected node to the typed DeleteItem overload by the Tag's full type name. A
    ''' Projects tag matches an empty branch, and unlisted types, including QueryDesigners, fall to
    ''' Case Else and exit.
    ''' </summary>
    Public Overridable Sub DeleteItem()
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        Select Case Me.TreeViewControl.SelectedNode.Tag.GetType().FullName
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Projects"
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, Project), Me.TreeViewControl.SelectedNode)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, Solution), Me.TreeViewControl.SelectedNode)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, QueryDesigner), Me.TreeViewControl.SelectedNode)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, QueryEditor), Me.TreeViewControl.SelectedNode)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditors"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, QueryEditors), Me.TreeViewControl.SelectedNode)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, QueryParameter), Me.TreeViewControl.SelectedNode)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory"
                Me.DeleteItem(CType(Me.TreeViewControl.SelectedNode.Tag, QueryHistory), Me.TreeViewControl.SelectedNode)
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Same project unregistration as RemoveItem(Project), but with the will-be-deleted wording and
    ''' a catch that reports any exception in a message box. In that case the node is left in place.
    ''' </summary>
    Friend Overridable Sub DeleteItem(ByVal MyProject As Project, ByVal MyNode As TreeNode)
        If Not System.Windows.Forms.MessageBox.Show("'" & MyProject.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
        Try
            Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
            If FormMain.MainForm.SolutionClient.UnRegisterProject(MyProject, MyErrorInfo) Then
                MyNode.Remove()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The solution is unregistered through the Project it belongs to. The node is removed only on
    ''' success, and any exception is not caught here.
    ''' </summary>
    Friend Overridable Sub DeleteItem(ByVal MySolution As Solution, ByVal MyNode As TreeNode)
        If Not System.Windows.Forms.MessageBox.Show("'" & MySolution.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        If MySolution.Project.UnRegisterSolution(MySolution, MyErrorInfo) Then
            MyNode.Remove()
        End If
    End Sub

    Friend Overridable Sub DeleteItem(ByVal MyItem As QueryDesigners, ByVal MyNode As TreeNode)
    End Sub

    ''' <summary>
    ''' The designer is passed to the main form before its Solution unregisters it. The node is
    ''' removed only when UnRegisterDesignerQuery returns True.
    ''' </summary>
    Friend Overridable Sub DeleteItem(ByVal MyItem As QueryDesigner, ByVal MyNode As TreeNode)
        If Not System.Windows.Forms.MessageBox.Show("'" & MyItem.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
        FormMain.MainForm.DeleteItem(MyItem)
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        If MyItem.Solution.UnRegisterDesignerQuery(MyItem, MyErrorInfo) Then
            MyNode.Remove()
        End If
    End Sub

    ''' <summary>
    ''' Deletes every editor under the container node, open or not. There is no empty-list exit, so
    ''' the prompt appears even when no child carries a QueryEditor tag.
    ''' </summary>
    Friend Overridable Sub DeleteItem(ByVal MyItem As QueryEditors, ByVal MyParentNode As TreeNode)
        If MyParentNode.Nodes.Count <= 0 Then Exit Sub

        Dim MyString As String = ""

        For Each MyNode As TreeNode In MyParentNode.Nodes
            If (Not MyNode.Tag Is Nothing) AndAlso (MyNode.Tag.GetType() Is GetType(QueryEditor)) Then
                If Not MyString = "" Then MyString += vbNewLine
                MyString += CType(MyNode.Tag, QueryEditor).ItemName
            End If
        Next
        ' A trailing line break separates the name list from the localized will-be-deleted text.
        MyString += vbNewLine
        If MessageBox.Show(MyString & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        Dim MyList As New System.Collections.ArrayList
        Try
            ' Each editor is passed to the main form, then unregistered from its Solution. Only
            ' successfully unregistered nodes are queued, and they are removed after the loop for
            ' the same enumeration reason as in DeleteNotOpenedItems.
            For Each MyNode As TreeNode In MyParentNode.Nodes
                If (Not MyNode.Tag Is Nothing) AndAlso (MyNode.Tag.GetType() Is GetType(QueryEditor)) Then
                    Dim MyEditor As QueryEditor = CType(MyNode.Tag, QueryEditor)
                    FormMain.MainForm.DeleteItem(MyEditor)
                    Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
                    If MyEditor.Solution.UnRegisterEditorQuery(MyEditor, MyErrorInfo) Then
                        MyList.Add(MyNode)
                    End If
                End If
            Next
            If MyList.Count <= 0 Then Exit Sub
            For Each MyObject As Object In MyList
                If MyObject.GetType() Is GetType(TreeNode) Then
                    CType(MyObject, TreeNode).Remove()
                End If
            Next
        Catch MyException As Exception
            ' Nodes queued before the exception belong to editors already unregistered, so they
            ' are removed before the error is shown. Editors that had not been reached keep their
            ' nodes.
            For Each MyObject As Object In MyList
                CType(MyObject, TreeNode).Remove()
            Next
            MessageBox.Show(MyException.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Single-editor delete: confirm, pass to the main form, unregister from the editor's Solution,
    ''' and detach the node only on success.
    ''' </summary>
    Friend Overridable Sub DeleteItem(ByVal MyItem As QueryEditor, ByVal MyNode As TreeNode)
        If Not System.Windows.Forms.MessageBox.Show("'" & MyItem.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
        FormMain.MainForm.DeleteItem(MyItem)
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        If MyItem.Solution.UnRegisterEditorQuery(MyItem, MyErrorInfo) Then
            MyNode.Remove()
        End If
    End Sub


    ''' <summary>
    ''' The prompt names the parameter by MdxParameterName rather than an item name.
    ''' </summary>
    Friend Overridable Sub DeleteItem(ByVal MyItem As QueryParameter, ByVal MyNode As TreeNode)
        If Not System.Windows.Forms.MessageBox.Show("'" & MyItem.MdxParameterName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
        FormMain.MainForm.DeleteItem(MyItem)
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        ' Removal goes through the parameter's Parent. On failure the node stays, although the
        ' main form was already given the parameter.
        If MyItem.Parent.UnRegisterQueryParameter(MyItem, MyErrorInfo) Then
            MyNode.Remove()
        End If
    End Sub

#End Region


End Class
End Namespace
