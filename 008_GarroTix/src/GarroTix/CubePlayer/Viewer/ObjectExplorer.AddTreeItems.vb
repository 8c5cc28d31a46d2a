' Builds the explorer tree of projects, solutions and their query items, and sets up the popup
' menu used on it. Filling runs top-down: AddProjects makes a node per project and calls
' AddSolutions, which gives each solution three group nodes filled by the Add…Items methods, which
' call the per-item methods for designers, editors and dashboards. Every node's Tag holds the
' object it shows, and later lookups such as AddHistory identify group nodes only by the exact
' type of that Tag. FindNode is a shared field that FindTreeNode sets, so callers reset it before
' each search and read it right after. PreparePopupMenu must run before SetEditionRestrictions2,
' which changes the menu fields it creates.
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Licensing
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CP3.Expressions
Imports GarroTix.Repository
Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Input.MSOlap80
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.DockingManager

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class ObjectExplorer
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region " Methodes internes "

        ''' <summary>
        ''' Walks the docked documents and returns the first one that is exactly a
        ''' FormQueryDesignerSource whose Tag is exactly a QueryDesigner with the same ObjectID as
        ''' MyItem. It returns Nothing when none match or no documents are open.
        ''' </summary>
        Protected Friend Overridable Function GetDesignerDocument(ByRef MyItem As QueryDesigner) As DockContent

            If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then
                Return Nothing
            End If

            Dim TempDocument As DockContent
            Dim StringId As String

            For Each TempDocument In FormMain.MainForm.DockingManager.Documents
                ' StringId is reset on every pass so an id read from an earlier designer document
                ' cannot match a later document of another kind.
                StringId = ""
                ' The Is comparison on GetType matches the exact form type only, so a form class
                ' derived from FormQueryDesignerSource is never returned.
                If TempDocument.GetType Is GetType(FormQueryDesignerSource) Then
                    If Not (CType(TempDocument, Control).Tag Is Nothing) AndAlso CType(TempDocument, Control).Tag.GetType Is GetType(QueryDesigner) Then
                        StringId = CType(CType(TempDocument, Control).Tag, QueryDesigner).ObjectID
                    End If
                End If

                If MyItem.ObjectID.Equals(StringId) Then
                    Return TempDocument
                End If
            Next TempDocument

            Return Nothing

        End Function

        ''' <summary>
        ''' This method and the next three have empty bodies here, so calling them has no effect
        ''' unless a derived class overrides them.
        ''' </summary>
        Protected Overridable Sub OnSelectedNodeChanged()

        End Sub

        Friend Overridable Sub InitailiseControlState()

        End Sub

        Friend Overridable Sub InitailiseControlState(ByRef MyProject As Project)


        End Sub


        ''' <summary>
        ''' Creates new ToolStripMenuItem instances on every call and stores them in the menu
        ''' fields, replacing any items a previous call created. Items get images only when the main
        ''' form's 16-pixel image list exists.
        ''' </summary>
        Protected Overridable Sub PreparePopupMenu()

            MenuAdd = New ToolStripMenuItem("Add")
            MenuClear = New ToolStripMenuItem("Clear")

            MenuNewProject = New ToolStripMenuItem("New Project...")
            MenuExistingProject = New ToolStripMenuItem("Existing Project...")
            MenuNewSolution = New ToolStripMenuItem("New Solution...")
            MenuExistingSolution = New ToolStripMenuItem("Existing Solution...")
            MenuNewDesignerItem = New ToolStripMenuItem("New Designer Item...")
            MenuNewEditorItem = New ToolStripMenuItem("New Editor Item...")
            MenuNewExistingItem = New ToolStripMenuItem("Existing Item...")
            MenuNewQueryParameter = New ToolStripMenuItem("New Parameter...")
            MenuDelete = New ToolStripMenuItem("Delete")
            MenuDeleteNotOpened = New ToolStripMenuItem("Delete not opened")
            MenuRename = New ToolStripMenuItem("Rename")
            MenuProperties = New ToolStripMenuItem("Properties...")
            MenuRemove = New ToolStripMenuItem("Exclude")
            MenuClearInternalQueries = New ToolStripMenuItem("Clear History")
            MenuClearParameters = New ToolStripMenuItem("Clear all Parameters")

            MenuViewItem = New ToolStripMenuItem("View")
            MenuEdit = New ToolStripMenuItem("Edit...")
            MenuEditWith = New ToolStripMenuItem("Edit With...")
            MenuSaveAs = New ToolStripMenuItem("Save As...")
            MenuCut = New ToolStripMenuItem("Cut")
            MenuCopy = New ToolStripMenuItem("Copy")
            MenuPaste = New ToolStripMenuItem("Paste")
            MenuLoadItem = New ToolStripMenuItem("Load in workspace")
            MenuExecuteItem = New ToolStripMenuItem("Run in workspace")
            MenuExecuteWithParameters = New ToolStripMenuItem("Run with parameters")
            MenuExport = New ToolStripMenuItem("Export to Catalog...")


            MenuMoveUp = New ToolStripMenuItem("Move up")
            MenuMoveDown = New ToolStripMenuItem("Move down")


            ' Returning here also skips SetEditionRestrictions2, so with no image list every item
            ' keeps its default enabled state, whatever the product edition.
            If FormMain.MainForm.ImageList16 Is Nothing Then
                Exit Sub
            End If


            ' These indexes share the image list with the tree nodes: 2 is used for projects, 3
            ' for solutions, 6 for designers, 7 for editors and 103 for parameters, both here and
            ' in the node constructors below.
            MenuNewProject.Image = FormMain.MainForm.ImageList16.Images(2)
            MenuExistingProject.Image = FormMain.MainForm.ImageList16.Images(2)
            MenuNewSolution.Image = FormMain.MainForm.ImageList16.Images(3)
            MenuExistingSolution.Image = FormMain.MainForm.ImageList16.Images(3)
            MenuNewDesignerItem.Image = FormMain.MainForm.ImageList16.Images(6)
            MenuNewEditorItem.Image = FormMain.MainForm.ImageList16.Images(7)
            MenuNewQueryParameter.Image = FormMain.MainForm.ImageList16.Images(103)

            MenuCut.Image = FormMain.MainForm.ImageList16.Images(23)
            MenuCopy.Image = FormMain.MainForm.ImageList16.Images(24)
            MenuPaste.Image = FormMain.MainForm.ImageList16.Images(25)
            MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
            MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)

            MenuProperties.Image = FormMain.MainForm.ImageList16.Images(30)
            MenuClearInternalQueries.Image = FormMain.MainForm.ImageList16.Images(36)
            MenuClearParameters.Image = FormMain.MainForm.ImageList16.Images(36)

            MenuExecuteItem.Image = FormMain.MainForm.ImageList16.Images(106)
            MenuExecuteWithParameters.Image = FormMain.MainForm.ImageList16.Images(106)

            MenuSaveAs.Image = FormMain.MainForm.ImageList16.Images(21)

            MenuMoveUp.Image = FormMain.MainForm.ImageList16.Images(34)
            MenuMoveDown.Image = FormMain.MainForm.ImageList16.Images(35)

            SetEditionRestrictions2()

        End Sub

        ''' <summary>
        ''' The SPLAnalytics and SPLReporting editions disable the same four items: new designer
        ''' item, new editor item, Edit and Edit With. Any other edition leaves them as they were
        ''' created.
        ''' </summary>
        Private Sub SetEditionRestrictions2()

            If FormMain.MainForm.ProductEdition = License.ProductLevelEnum.SPLAnalytics Then

                MenuNewDesignerItem.Enabled = False
                MenuNewEditorItem.Enabled = False

                MenuEdit.Enabled = False
                MenuEditWith.Enabled = False
            ElseIf FormMain.MainForm.ProductEdition = License.ProductLevelEnum.SPLReporting Then

                MenuNewDesignerItem.Enabled = False
                MenuNewEditorItem.Enabled = False

                MenuEdit.Enabled = False
                MenuEditWith.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the whole tree from a Projects list. The tree is emptied before the
        ''' SolutionClient and list checks, so a missing client or an empty list leaves the tree
        ''' empty, not unchanged. Each project node is given its solutions before it is attached to
        ''' the tree.
        ''' </summary>
        Protected Overridable Sub AddProjects(ByRef MyProjects As Projects)

            If IsDisposed Then
                Return
            End If

            If DesignMode Then
                Exit Sub
            End If

            If TreeViewControl.IsDisposed Then
                Exit Sub
            End If

            ' Selection is cleared before the nodes are removed, so no removed node stays as the
            ' selected node.
            TreeViewControl.SelectedNode = Nothing


            TreeViewControl.Nodes.Clear()

            If FormMain.MainForm.SolutionClient Is Nothing Then
                Return
            End If


            If MyProjects Is Nothing Then Exit Sub
            If MyProjects Is Nothing Then Exit Sub
            If MyProjects.Count <= 0 Then Exit Sub

            ' BeginUpdate stops repainting while many nodes are added. EndUpdate below turns it
            ' back on.
            TreeViewControl.BeginUpdate()

            Dim P As Project
            Dim NewNode As TreeNode

            For Each P In MyProjects
                NewNode = New TreeNode(P.ItemName, 2, 2)
                NewNode.Tag = P
                AddSolutions(NewNode)
                TreeViewControl.Nodes.Add(NewNode)
            Next

            TreeViewControl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Refills the children of a node whose Tag is a Projects collection, instead of rebuilding
        ''' the root level. The node's existing children are removed even when the later checks
        ''' return early.
        ''' </summary>
        Protected Overridable Sub AddProjects(ByVal myProjectsNode As TreeNode)

            If IsDisposed Then
                Return
            End If

            If DesignMode Then
                Exit Sub
            End If

            If TreeViewControl.IsDisposed Then
                Exit Sub
            End If

            TreeViewControl.SelectedNode = Nothing


            myProjectsNode.Nodes.Clear()

            If FormMain.MainForm.SolutionClient Is Nothing Then
                Return
            End If

            If myProjectsNode Is Nothing Then Return
            If myProjectsNode.Tag Is Nothing Then Return
            ' The full type name is compared as a string, so a Tag of a class derived from
            ' Projects is rejected. Renaming that namespace would make this overload add nothing.
            If myProjectsNode.Tag.GetType.FullName <> "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Projects" Then Return

            Dim TempList As Projects

            TempList = CType(myProjectsNode.Tag, Projects)

            If TempList Is Nothing Then Return
            If TempList.Count <= 0 Then Return

            TreeViewControl.BeginUpdate()

            Dim P As Project
            Dim NewNode As TreeNode

            For Each P In TempList
                NewNode = New TreeNode(P.ItemName, 2, 2)
                NewNode.Tag = P
                AddSolutions(NewNode)
                myProjectsNode.Nodes.Add(NewNode)
            Next

            TreeViewControl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Appends one project at the root without clearing the tree, so adding the same project
        ''' twice shows it twice. ExpandAll then opens every level under the new project node.
        ''' </summary>
        Friend Overridable Sub AddProject(ByVal MyProject As Project)
            Dim NewNode As TreeNode

            NewNode = New TreeNode(MyProject.ItemName, 2, 2)
            NewNode.Tag = MyProject
            AddSolutions(NewNode)
            TreeViewControl.Nodes.Add(NewNode)

            If Not (NewNode Is Nothing) Then
                NewNode.ExpandAll()
            End If

        End Sub

        ''' <summary>
        ''' Adds one node per solution to a project node, with image 3 and three group children in a
        ''' fixed order: Designers, Queries and Dashboards. Each group's Tag is the matching
        ''' collection of the solution, which its Add…Items method reads back to fill it. Nothing is
        ''' added unless the node's Tag is exactly a Project, by full type name.
        ''' </summary>
        Protected Overridable Sub AddSolutions(ByVal MyProjectNode As TreeNode)

            If MyProjectNode Is Nothing Then Exit Sub
            If MyProjectNode.Tag Is Nothing Then Exit Sub
            If MyProjectNode.Tag.GetType.FullName <> "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project" Then Exit Sub

            Dim TempProject As Project = CType(MyProjectNode.Tag, Project)

            If TempProject.Solutions Is Nothing Then Exit Sub
            If TempProject.Solutions.Count <= 0 Then Exit Sub

            Dim S As Solution
            Dim NewSolutionNode As TreeNode
            Dim NewDesignersNode As TreeNode
            Dim NewQueriesNode As TreeNode
            Dim NewDashBoardsNode As TreeNode

            For Each S In TempProject.Solutions

                NewSolutionNode = New TreeNode(S.ItemName, 3, 3)
                NewSolutionNode.Tag = S

                NewDesignersNode = New TreeNode("Designers", 0, 0)
                NewDesignersNode.Tag = S.QueryDesigners
                ' Groups are filled while still detached and only then added to the solution node,
                ' so the visible tree receives each subtree complete.
                AddQueryDesignersItems(NewDesignersNode)

                NewQueriesNode = New TreeNode("Queries", 0, 0)
                NewQueriesNode.Tag = S.QueryEditors
                AddQueryEditorsItems(NewQueriesNode)


                NewDashBoardsNode = New TreeNode("Dashboards", 0, 0)
                NewDashBoardsNode.Tag = S.QueryDashboards
                AddQueryDashboardsItems(NewDashBoardsNode)

                NewSolutionNode.Nodes.Add(NewDesignersNode)
                NewSolutionNode.Nodes.Add(NewQueriesNode)
                NewSolutionNode.Nodes.Add(NewDashBoardsNode)
                MyProjectNode.Nodes.Add(NewSolutionNode)

                ' Each solution is expanded so its three groups show. The project node itself
                ' stays collapsed here.
                NewSolutionNode.Expand()

            Next

        End Sub

        Friend Overridable Sub AddSolution(ByRef MySolution As Solution, Optional ByVal MyCreateDesigner As Boolean = True, Optional ByVal MyCheckEditorInclude As Boolean = False)

        End Sub

        ''' <summary>
        ''' Reads the QueryDesigners collection back from the group node's Tag and adds one designer
        ''' node per entry, in collection order. An empty collection or a Tag of another exact type
        ''' leaves the group with no children.
        ''' </summary>
        Protected Overridable Sub AddQueryDesignersItems(ByVal MyQueryDesignersNode As TreeNode)

            Dim TempList As QueryDesigners


            If MyQueryDesignersNode Is Nothing Then Exit Sub
            If MyQueryDesignersNode.Tag Is Nothing Then Exit Sub
            If MyQueryDesignersNode.Tag.GetType IsNot GetType(QueryDesigners) Then Exit Sub

            TempList = CType(MyQueryDesignersNode.Tag, QueryDesigners)

            If TempList Is Nothing Then Exit Sub
            If TempList.Count <= 0 Then Exit Sub

            Dim T As QueryDesigner

            For Each T In TempList
                AddQueryDesignerItem(T, MyQueryDesignersNode)
            Next

        End Sub

        ''' <summary>
        ''' Works like the designers version, but for a QueryEditors Tag. Each entry goes through
        ''' AddQueryEditorItem, so each editor also gets a parameters child.
        ''' </summary>
        Protected Overridable Sub AddQueryEditorsItems(ByVal MyQueryEditorsNode As TreeNode)
            Dim TempList As QueryEditors

            If MyQueryEditorsNode Is Nothing Then Exit Sub
            If MyQueryEditorsNode.Tag Is Nothing Then Exit Sub
            If MyQueryEditorsNode.Tag.GetType IsNot GetType(QueryEditors) Then Exit Sub

            TempList = CType(MyQueryEditorsNode.Tag, QueryEditors)

            If TempList Is Nothing Then Exit Sub
            If TempList.Count <= 0 Then Exit Sub

            Dim T As QueryEditor

            For Each T In TempList
                AddQueryEditorItem(T, MyQueryEditorsNode)
            Next

        End Sub

        ''' <summary>
        ''' Works like the designers version, but for a QueryDashBoards Tag. Dashboard nodes get no
        ''' children.
        ''' </summary>
        Protected Overridable Sub AddQueryDashboardsItems(ByVal MyQueryDashboardsNode As TreeNode)
            Dim TempList As QueryDashBoards

            If MyQueryDashboardsNode Is Nothing Then Exit Sub
            If MyQueryDashboardsNode.Tag Is Nothing Then Exit Sub
            If MyQueryDashboardsNode.Tag.GetType IsNot GetType(QueryDashBoards) Then Exit Sub

            TempList = CType(MyQueryDashboardsNode.Tag, QueryDashBoards)

            If TempList Is Nothing Then Exit Sub
            If TempList.Count <= 0 Then Exit Sub

            Dim T As QueryDashBoard

            For Each T In TempList
                AddQueryDashboardItem(T, MyQueryDashboardsNode)
            Next
        End Sub

        ''' <summary>
        ''' Makes a designer node (image 6) with a single histories child. That child's Tag is the
        ''' designer's QueryHistories, and AddHistory later relies on that Tag to find the node
        ''' again.
        ''' </summary>
        Protected Overridable Sub AddQueryDesignerItem(ByRef MyQueryDesigner As QueryDesigner, ByVal MyNode As TreeNode)

            Dim NewDesignerNode As TreeNode
            Dim NewHistoriesNode As TreeNode

            NewDesignerNode = New TreeNode(MyQueryDesigner.ItemName, 6, 6)
            NewDesignerNode.Tag = MyQueryDesigner


            NewHistoriesNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE, 0, 0)
            NewHistoriesNode.Tag = MyQueryDesigner.QueryHistories
            AddHistories(MyQueryDesigner, NewHistoriesNode)


            NewDesignerNode.Nodes.Add(NewHistoriesNode)
            MyNode.Nodes.Add(NewDesignerNode)

        End Sub

        ''' <summary>
        ''' Makes an editor node (image 7) with two children in this order: histories first, then
        ''' parameters. Both are filled before the editor node is attached under MyNode.
        ''' </summary>
        Friend Overridable Sub AddQueryEditorItem(ByRef MyQueryEditor As QueryEditor, ByVal MyNode As TreeNode)
            Dim NewEditorNode As TreeNode
            Dim NewHistoriesNode As TreeNode
            Dim NewParametersNode As TreeNode

            NewEditorNode = New TreeNode(MyQueryEditor.ItemName, 7, 7)
            NewEditorNode.Tag = MyQueryEditor


            NewHistoriesNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE, 0, 0)
            NewHistoriesNode.Tag = MyQueryEditor.QueryHistories
            AddHistories(MyQueryEditor, NewHistoriesNode)

            NewParametersNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00008_TREE_VIEW_P_NODE, 0, 0)
            NewParametersNode.Tag = MyQueryEditor.QueryParameters
            AddQueryParameters(MyQueryEditor, NewParametersNode)


            NewEditorNode.Nodes.Add(NewHistoriesNode)
            NewEditorNode.Nodes.Add(NewParametersNode)

            MyNode.Nodes.Add(NewEditorNode)

        End Sub

        ''' <summary>
        ''' A dashboard node is a leaf with image 114 and the dashboard object as its Tag.
        ''' </summary>
        Friend Overridable Sub AddQueryDashboardItem(ByRef MyQueryDashboard As QueryDashBoard, ByVal MyNode As TreeNode)
            Dim NewDashBoardNode As TreeNode

            NewDashBoardNode = New TreeNode(MyQueryDashboard.ItemName, 114, 114)
            NewDashBoardNode.Tag = MyQueryDashboard

            MyNode.Nodes.Add(NewDashBoardNode)
        End Sub

        ''' <summary>
        ''' Appends one child per query parameter of a designer, labelled with its MdxParameterName
        ''' and shown with image 103. It does not clear the node first, so calling it again on the
        ''' same node duplicates the entries.
        ''' </summary>
        Protected Overridable Sub AddQueryParameters(ByRef MyQueryDesigner As QueryDesigner, ByVal MyParametersNode As TreeNode)
            If IsDisposed Then
                Return
            End If

            If DesignMode Then
                Exit Sub
            End If

            If TreeViewControl.IsDisposed Then
                Exit Sub
            End If

            ' Selection is cleared even when there are no parameters, because the parameter checks
            ' come after this line.
            TreeViewControl.SelectedNode = Nothing

            If MyQueryDesigner.QueryParameters Is Nothing Then Exit Sub
            If MyQueryDesigner.QueryParameters.Count <= 0 Then Exit Sub

            TreeViewControl.BeginUpdate()

            Dim P As QueryParameter
            Dim NewNode As TreeNode

            For Each P In MyQueryDesigner.QueryParameters
                NewNode = New TreeNode(P.MdxParameterName, 103, 103)
                NewNode.Tag = P
                MyParametersNode.Nodes.Add(NewNode)
            Next

            TreeViewControl.EndUpdate()
        End Sub

        ''' <summary>
        ''' Same as the designer overload but reads the editor's parameters. AddQueryEditorItem
        ''' calls it on a new, empty node, so nothing is duplicated on that path.
        ''' </summary>
        Protected Overridable Sub AddQueryParameters(ByVal MyQueryEditor As QueryEditor, ByVal MyParametersNode As TreeNode)

            If IsDisposed Then
                Return
            End If

            If DesignMode Then
                Exit Sub
            End If

            If TreeViewControl.IsDisposed Then
                Exit Sub
            End If


            TreeViewControl.SelectedNode = Nothing

            If MyQueryEditor.QueryParameters Is Nothing Then Exit Sub
            If MyQueryEditor.QueryParameters.Count <= 0 Then Exit Sub

            TreeViewControl.BeginUpdate()

            Dim P As QueryParameter
            Dim NewNode As TreeNode

            For Each P In MyQueryEditor.QueryParameters
                NewNode = New TreeNode(P.MdxParameterName, 103, 103)
                NewNode.Tag = P
                MyParametersNode.Nodes.Add(NewNode)
            Next

            TreeViewControl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Refreshes the whole history list under a designer's node. It locates the node by
        ''' ObjectID, reuses its histories child or creates one, removes that child's entries, and
        ''' then lets AddHistories add all histories again. If the designer's node is not in the
        ''' tree, nothing happens.
        ''' </summary>
        Friend Overridable Sub AddHistory(ByRef MyItem As QueryDesigner)
            Dim HistoryNode As TreeNode
            Dim TempNode As TreeNode


            ' FindNode is cleared first so a result left by an earlier search cannot be taken for
            ' this designer's node.
            FindNode = Nothing
            FindTreeNode(MyItem.ObjectID, Nothing, True)

            If FindNode Is Nothing Then Exit Sub
            If FindNode.Tag Is Nothing Then Exit Sub

            HistoryNode = Nothing

            ' GetNodeCount(False) counts only direct children, so only the designer node's own
            ' groups are searched, not histories nested deeper.
            If FindNode.GetNodeCount(False) > 0 Then
                For Each TempNode In FindNode.Nodes
                    If Not (TempNode.Tag Is Nothing) Then
                        ' The first direct child whose Tag type has exactly this full name is
                        ' taken as the histories group.
                        If TempNode.Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories" Then
                            HistoryNode = TempNode
                            Exit For
                        End If
                    End If
                Next
            End If

            If HistoryNode Is Nothing Then
                HistoryNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE, 0, 0)
                HistoryNode.Tag = MyItem.QueryHistories
                FindNode.Nodes.Add(HistoryNode)
            Else
                ' Clearing the existing entries keeps the rebuild that follows from adding every
                ' history a second time.
                HistoryNode.Nodes.Clear()
            End If

            AddHistories(MyItem, HistoryNode)

        End Sub

        ''' <summary>
        ''' Adds a single history entry under an editor's histories group, creating the group if it
        ''' is missing. Existing entries are kept, so passing the same history twice shows it twice.
        ''' </summary>
        Friend Overridable Sub AddHistory(ByRef MyParent As QueryEditor, ByRef MyItem As QueryHistory)
            Dim HistoryNode As TreeNode
            Dim ItemNode As TreeNode
            Dim TempNode As TreeNode

            FindNode = Nothing
            FindTreeNode(MyParent.ObjectID, Nothing, True)

            If FindNode Is Nothing Then Exit Sub
            If FindNode.Tag Is Nothing Then Exit Sub

            HistoryNode = Nothing

            If FindNode.GetNodeCount(False) > 0 Then
                For Each TempNode In FindNode.Nodes
                    If Not (TempNode.Tag Is Nothing) Then
                        ' This lookup compares Type objects, while the designer overload compares
                        ' full-name strings. Both accept only an exact QueryHistories Tag.
                        If TempNode.Tag.GetType Is GetType(QueryHistories) Then
                            HistoryNode = TempNode
                            Exit For
                        End If
                    End If
                Next
            End If

            If HistoryNode Is Nothing Then
                HistoryNode = New TreeNode(My.Resources.CubePlayerLocalization.Z00007_TREE_VIEW_H_NODE, 0, 0)
                HistoryNode.Tag = MyParent.QueryHistories
                FindNode.Nodes.Add(HistoryNode)
            End If

            ' HistoryNode is never Nothing here, because it was either found in the loop or just
            ' created.
            If Not (HistoryNode Is Nothing) Then
                ' A non-empty friendly name is added in parentheses without a space: ItemName "Q1"
                ' and FriendlyName "Sales" give the label "Q1(Sales)". An empty friendly name
                ' leaves the label as "Q1". Image 17 marks history entries.
                If Not (MyItem.FriendlyName = "") Then
                    ItemNode = New TreeNode(MyItem.ItemName & "(" & MyItem.FriendlyName & ")", 17, 17)
                Else
                    ItemNode = New TreeNode(MyItem.ItemName, 17, 17)
                End If
                ItemNode.Tag = MyItem
                HistoryNode.Nodes.Add(ItemNode)
            End If

        End Sub


#End Region

    End Class

End Namespace
