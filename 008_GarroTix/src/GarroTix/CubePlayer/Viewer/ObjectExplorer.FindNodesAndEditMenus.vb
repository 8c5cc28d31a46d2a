' Finds tree nodes by object ID, or by a query parameter's project, solution, parent and item
' names, searching depth-first and storing the hit in mvarFindNode. Both search methods return at
' once while mvarFindNode is set, so a caller must clear it before each new search. When asked to
' select the hit, they restore the old selected node's colours, make the hit the tree's selected
' node, raise OnSelectedNodeChanged and repaint it. The class also checks item names against a
' fixed set of characters and walks from the first top-level node down to project, designer and
' editor nodes. It exports a selected query designer's file to the catalog once the configuration
' checks pass, and leaves the other edit menu handlers empty and overridable.
Imports System.IO
Imports Microsoft.Win32

Imports GarroTix.Common
Imports GarroTix.Utility

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.EventConnectors.MSOLap80
Imports GarroTix.Connectors.EventSinks.MSOlap80

Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdConstants

Imports GarroTix.CubePlayer
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.Tools

Namespace GarroTix.CubePlayer.Viewer
	Partial Public Class ObjectExplorer
		Inherits BaseHeaderTreeView

		'_______________________________________________________________________
		'Find the treenode using the objectId
		Friend Overridable Sub FindTreeNode(ByVal MyObjectId As String, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
			' This guard stops new recursive calls once a match is stored, but loops already
			' running in ancestor calls still test the tags of their remaining siblings.
			If Not mvarFindNode Is Nothing Then Exit Sub
			' With no collection given, the search starts at the tree's top-level nodes.
			If MyNodes Is Nothing Then MyNodes = Me.TreeViewControl.Nodes

			Dim lvarNode As TreeNode = Nothing
			Dim lvarType As Type
			Dim lvarColor As System.Drawing.Color

			' Each node's tag is tested before its children are searched, so the order is
			' pre-order depth-first.
			For Each lvarNode In MyNodes
				'__
				If Not lvarNode.Tag Is Nothing Then
					lvarType = lvarNode.Tag.GetType
					'__
					If lvarType.IsSubclassOf(GetType(BaseObject)) Then
						If CType(lvarNode.Tag, BaseObject).ObjectID.Equals(MyObjectId) Then
							If MySelectNode Then
								' The previous highlight is reset to the tree's own colours before
								' the new node takes its place.
								If Not Me.mvarSelectedNode Is Nothing Then
									Me.mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
									Me.mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
									Me.mvarSelectedNode = Nothing
								End If
								Me.mvarSelectedNode = lvarNode
								Me.TreeViewControl.SelectedNode = Me.mvarSelectedNode
								' The tree's selection is set before the event is raised, so
								' handlers of OnSelectedNodeChanged see the new node.
								Me.OnSelectedNodeChanged()
								Me.PaintSelectedNode()
							End If
							mvarFindNode = lvarNode
							Exit Sub
						End If
					ElseIf lvarType.IsSubclassOf(GetType(BaseCollectionObject)) Then
						If CType(lvarNode.Tag, BaseCollectionObject).ObjectID.Equals(MyObjectId) Then
							If MySelectNode Then
								If Not Me.mvarSelectedNode Is Nothing Then
									Me.mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
									Me.mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
									Me.mvarSelectedNode = Nothing
								End If
								Me.mvarSelectedNode = lvarNode
								Me.TreeViewControl.SelectedNode = Me.mvarSelectedNode
								Me.OnSelectedNodeChanged()
								Me.PaintSelectedNode()
							End If
							mvarFindNode = lvarNode
							Exit Sub
						End If
					End If
				End If
				'__
				If lvarNode.Nodes.Count > 0 Then
					' Recursion passes the same ID and select flag; the guard at the top ends each
					' call once a match is stored.
					FindTreeNode(MyObjectId, lvarNode.Nodes, MySelectNode)
				End If
			Next
		End Sub
		'_______________________________________________________________________
		'Find the treenode of a query parameter
		Friend Overridable Sub FindTreeNode(ByRef MyItem As QueryParameter, Optional ByVal MyNodes As TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
			If Not mvarFindNode Is Nothing Then Exit Sub
			If MyNodes Is Nothing Then MyNodes = Me.TreeViewControl.Nodes

			Dim lvarItem As QueryParameter
			Dim lvarNode As TreeNode = Nothing
			Dim lvarColor As System.Drawing.Color

			For Each lvarNode In MyNodes
				'__
				If Not lvarNode.Tag Is Nothing Then
					' Comparing FullName needs an exact type match, so a subclass of
					' QueryParameter is skipped.
					If lvarNode.Tag.GetType().FullName = GetType(QueryParameter).FullName Then
						lvarItem = CType(lvarNode.Tag, QueryParameter)
						' All four names must be equal for a match. For example, a parameter with
						' a matching project, solution and item name but a different parent name
						' falls into the empty branch and is skipped.
						If Not lvarItem.Project.ItemName.Equals(MyItem.Project.ItemName) OrElse Not lvarItem.Solution.ItemName.Equals(MyItem.Solution.ItemName) OrElse Not lvarItem.Parent.ItemName.Equals(MyItem.Parent.ItemName) OrElse Not lvarItem.ItemName.Equals(MyItem.ItemName) Then
						Else
							If MySelectNode Then
								If Not mvarSelectedNode Is Nothing Then
									mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
									mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
									mvarSelectedNode = Nothing
								End If
								mvarSelectedNode = lvarNode
								TreeViewControl.SelectedNode = mvarSelectedNode
								OnSelectedNodeChanged()
								PaintSelectedNode()
							End If
							mvarFindNode = lvarNode
							Exit Sub
						End If
					End If
				End If
				'__
				If lvarNode.Nodes.Count > 0 Then
					FindTreeNode(MyItem, lvarNode.Nodes, MySelectNode)
				End If
			Next
		End Sub
		'_______________________________________________________________________
		'check an item's name for unwanted characters
		Protected Overridable Function CheckItemName(ByVal MyCheckName As String, Optional ByVal MyFireMessage As Boolean = True) As Boolean
			' Leading and trailing spaces are trimmed first, so they never cause a failure.
			Dim lvarCheckedName As String = MyCheckName.Trim
			Dim lvarChars() As Char = {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}
			'__
			'Test the string for characters in myChars()
			If Not lvarCheckedName.IndexOfAny(lvarChars) = -1 Then
				' Passing False for MyFireMessage gives a silent check that only returns the
				' result.
				If MyFireMessage Then
					MessageBox.Show("Invalid item name." & vbCr _
					  & "Since item naming is strictly followed.Item cannot contain any of the following character." & vbCr _
					  & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", _
					  "Item Name checking", _
					  MessageBoxButtons.OK, _
					  MessageBoxIcon.Exclamation)
				End If
				Return False
			Else
				Return True
			End If
		End Function
		'_______________________________________________________________________
		'Returns the project's treenode 
		Friend Overridable Function GetProjectsNode() As TreeNode
			Dim lvarNode As TreeNode
			' GetNodeCount(True) counts nodes in all subtrees, so zero means the tree is empty.
			If Me.TreeViewControl.GetNodeCount(True) = 0 Then
				Return Nothing
			Else
				' The first top-level node is taken as the node that holds all projects.
				lvarNode = Me.TreeViewControl.Nodes.Item(0)
				If lvarNode Is Nothing Then
					Return Nothing
				Else
					Return lvarNode
				End If
			End If
		End Function
		'_______________________________________________________________________
		'Returns a project node checking by name
		Protected Overridable Function GetProjectNodebyName(ByVal MyName As String) As TreeNode
			Dim lvarNode As TreeNode
			Dim lvarProjectsNode As TreeNode = GetProjectsNode()
			If lvarProjectsNode Is Nothing Then
				Return Nothing
			Else
				'_
				If lvarProjectsNode.GetNodeCount(False) = 0 Then
					Return Nothing
				Else
					For Each lvarNode In lvarProjectsNode.Nodes
						' Matching is on the displayed text with String.Equals, which is
						' case-sensitive, and the first equal child is returned.
						If lvarNode.Text.Equals(MyName) Then
							Return lvarNode
						End If
					Next
				End If
			End If
			Return Nothing
		End Function
		'_______________________________________________________________________
		'Returns a project node checking by Id
		Protected Overridable Function GetProjectNodebyID(ByVal MyID As String) As TreeNode
			Dim lvarNode As TreeNode
			Dim lvarProjectsNode As TreeNode = GetProjectsNode()
			If lvarProjectsNode Is Nothing Then
				Return Nothing
			Else
				'_
				If lvarProjectsNode.GetNodeCount(False) = 0 Then
					Return Nothing
				Else
					For Each lvarNode In lvarProjectsNode.Nodes
						If Not lvarNode.Tag Is Nothing Then
							' Only children whose tag is exactly a Project are compared by
							' ObjectID; any other child is passed over.
							If lvarNode.Tag.GetType().FullName = GetType(Project).FullName Then
								If CType(lvarNode.Tag, Project).ObjectID.Equals(MyID) Then
									Return lvarNode
								End If
							End If
						End If
					Next
				End If
			End If
			Return Nothing
		End Function
		'_______________________________________________________________________
		'Returns the query designers node
		Protected Overridable Function GetSolutionDesignersNode(ByVal MySolutionNode As TreeNode) As TreeNode
			Dim lvarNode As TreeNode
			'__
			'start checking
			If MySolutionNode Is Nothing Then Return Nothing
			' A solution node without a tag is rejected even when it has children.
			If MySolutionNode.Tag Is Nothing Then Return Nothing
			If MySolutionNode.GetNodeCount(False) = 0 Then Return Nothing
			'__
			'loop thru the solution node
			For Each lvarNode In MySolutionNode.Nodes
				'__
				'Check if the Node Type By Name and Return designers node
				If Not lvarNode.Tag Is Nothing Then
					' Only direct children are searched, and the first one tagged exactly as
					' QueryDesigners is returned.
					If lvarNode.Tag.GetType().FullName = GetType(QueryDesigners).FullName Then
						Return lvarNode
					End If
				End If
			Next
			Return Nothing
		End Function
		'_______________________________________________________________________
		'Returns the query editors node
		Protected Overridable Function GetSolutionEditorsNode(ByVal MySolutionNode As TreeNode) As TreeNode
			Dim lvarNode As TreeNode
			'__
			'start checking
			If MySolutionNode Is Nothing Then Return Nothing
			If MySolutionNode.Tag Is Nothing Then Return Nothing
			If MySolutionNode.GetNodeCount(False) = 0 Then Return Nothing
			'__
			'loop thru the solution node
			For Each lvarNode In MySolutionNode.Nodes
				'__
				'Check if the Node Type By Name and Return editors node
				If Not lvarNode.Tag Is Nothing Then
					' As with the designers node, only the first direct child tagged exactly as
					' QueryEditors is returned.
					If lvarNode.Tag.GetType().FullName = GetType(QueryEditors).FullName Then
						Return lvarNode
					End If
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Handles wires each click to an Overridable method, so an override in a derived class
		''' receives the click even though these bodies are empty.
		''' </summary>
		Protected Overridable Sub OnMenuEdit(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEdit.Click
		End Sub
		Protected Overridable Sub OnMenuEditWith(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEditWith.Click
		End Sub
		Protected Overridable Sub OnMenuSaveAs(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveAs.Click
		End Sub
		Protected Overridable Sub OnMenuCopy(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCopy.Click
		End Sub
		Protected Overridable Sub OnMenuCut(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCut.Click
		End Sub
		Protected Overridable Sub OnMenuPaste(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPaste.Click
		End Sub
		Protected Overridable Sub OnMenuMoveUp(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveUp.Click
		End Sub
		Protected Overridable Sub OnMenuMoveDown(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveDown.Click
		End Sub
		Protected Overridable Sub OnMenuExport(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExport.Click
			' Any exception ends the export and its message is shown to the user.
			Try
				' A missing configuration or a Nothing catalog folder ends the export silently,
				' while an empty folder string leads to the prompt below.
				If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
				If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
				If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
					If MessageBox.Show("Catalog is not configured. Do you want to Configure ?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
						Exit Sub
					Else
						' The configuration is checked again after the dialog, since the folder
						' may still be unset if the user does not complete it.
						FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
						If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then Exit Sub
					End If
				End If
				'__
				If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
				If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
				'__
				If True = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDesigner)) Then
					' Export also needs CataLogDesigner to name a directory that exists; otherwise
					' it ends without a message.
					If FormMain.MainForm.CPConfiguration.CataLogDesigner Is Nothing Then Exit Sub
					If FormMain.MainForm.CPConfiguration.CataLogDesigner.Equals(String.Empty) Then Exit Sub
					Dim lvarCatalogFolder As New DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogDesigner)
					If Not lvarCatalogFolder.Exists Then Exit Sub
					Dim lvarItem As QueryDesigner = Nothing
					lvarItem = CType(Me.TreeViewControl.SelectedNode.Tag, QueryDesigner)
					If lvarItem Is Nothing Then Exit Sub
					' If the designer's item file is not on disk, nothing is exported and no
					' message is shown.
					Dim lvarFileInfo As New FileInfo(lvarItem.ItemFile)
					If lvarFileInfo.Exists Then
						FormMain.MainForm.ExportDesignerToCatalog(lvarFileInfo)
					End If
				End If
			Catch lvarEx As Exception
				MessageBox.Show(lvarEx.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try
		End Sub

	End Class

End Namespace
