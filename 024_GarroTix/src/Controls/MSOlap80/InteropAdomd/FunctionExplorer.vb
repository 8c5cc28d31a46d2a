' Builds a tree of function groups and their functions from the control's own query client, with
' each node's Tag holding the group or function object and image 0 marking groups and image 2
' functions. InitialiseControlState must run with a caller form and image list before clicks can
' enable that form's toolbar buttons. Mouse-down sets the selection and the two header labels,
' mouse-move sets the tooltip, and dragging a function node starts a copy drag carrying that
' function object. Node kinds are told apart by comparing the full type name of the Tag.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction
Imports GarroTix.Controls.ControlBase

Namespace Controls.MSOlap80.InteropAdomd

	Public Class FunctionExplorer

		Private mvarCallerForm As Forms.MSOlap80.InteropAdomd.FormFunctionExplorer
		Private mvarImageList As ImageList

		''' <summary>
		''' Created in the constructor and exposed read-only, this client's groups are the only
		''' source of tree nodes.
		''' </summary>
		Private mvarQueryClient As QueryClient 'global variable

		'-------------------------------------------------------------------------------
		' constructor for control
		'-------------------------------------------------------------------------------
		Public Sub New()
			InitializeComponent()

			mvarCallerForm = Nothing
			mvarQueryClient = New QueryClient
			mvarShowTooltip = True
			mvarShowHeaders = True
			mvarShowMenu = True

			'-------------------------------------------------------------------------------
			' define any initialization statements required inside this procedure
			' like adding any Initialize code after the InitializeComponent() call as well
			'-------------------------------------------------------------------------------

		End Sub

		'-------------------------------------------------------------------------------
		' initializes the control state by calling methods
		' for handling dynamic states as well as static states
		'-------------------------------------------------------------------------------
		Friend Sub InitialiseControlState(ByRef MyCallerForm As Forms.MSOlap80.InteropAdomd.FormFunctionExplorer, ByRef MyImageList As ImageList)

			' A disposed control or the designer gets no tree at all.
			If Me.IsDisposed Then Exit Sub
			If Me.DesignMode Then Exit Sub
			If Me.TreeViewControl.IsDisposed Then Exit Sub

			' The tree is cleared before the checks below, so a call with nothing to show leaves
			' an empty tree and no stored caller form or image list.
			Me.TreeViewControl.SelectedNode = Nothing
			Me.TreeViewControl.Nodes.Clear()

			If MyCallerForm Is Nothing Then Exit Sub
			If MyImageList Is Nothing Then Exit Sub
			If mvarQueryClient Is Nothing Then Exit Sub
			If mvarQueryClient.QueryFunctionGroups Is Nothing Then Exit Sub
			If mvarQueryClient.QueryFunctionGroups.Count <= 0 Then Exit Sub

			' Stored only once every check has passed, so the mouse handlers see a caller form
			' only when the tree was actually filled.
			mvarCallerForm = MyCallerForm
			mvarImageList = MyImageList
			Me.TreeViewControl.ImageList = mvarImageList

			' BeginUpdate and EndUpdate stop the tree repainting once per added node.
			Me.TreeViewControl.BeginUpdate()
			Dim QueryGroup As QueryFunctionGroup
			Dim rootNode As TreeNode
			For Each QueryGroup In mvarQueryClient.QueryFunctionGroups
				' Image index 0 is used for both the normal and the selected state of a group
				' node.
				rootNode = New TreeNode(QueryGroup.DisplayName, 0, 0)
				rootNode.Tag = QueryGroup
				Me.TreeViewControl.Nodes.Add(rootNode)
				AddQueryFunction(QueryGroup, rootNode)
			Next
			Me.TreeViewControl.EndUpdate()

			' The header images reuse the node images, so the image list needs at least three
			' images or Images(2) throws.
			SHGroup.Image = mvarImageList.Images(0)
			SHFunction.Image = mvarImageList.Images(2)

			' GetNodeCount(False) counts only root nodes, so the first group is preselected while
			' the function header stays unset.
			If Me.TreeViewControl.GetNodeCount(False) > 0 Then
				Me.TreeViewControl.SelectedNode = Me.TreeViewControl.Nodes(0)

				mvarSelectedNode = Me.TreeViewControl.Nodes(0)
				SHGroup.Text = "Group : " & mvarSelectedNode.Text
				SHFunction.Text = "Function : (not selected)"
			End If

		End Sub

		''' <summary>
		''' Adds one child per function under the given group node, using image 2; a group with no
		''' functions stays a leaf.
		''' </summary>
		Private Sub AddQueryFunction(ByVal MyQueryFunctionGroup As QueryFunctionGroup, ByVal MyQueryFunctionGroupNode As TreeNode)

			If MyQueryFunctionGroup Is Nothing Then Exit Sub
			If MyQueryFunctionGroup.QueryFunctions Is Nothing Then Exit Sub
			If MyQueryFunctionGroup.QueryFunctions.Count <= 0 Then Exit Sub

			Dim queryFunction As QueryFunction
			Dim workNode As TreeNode
			For Each queryFunction In MyQueryFunctionGroup.QueryFunctions
				workNode = New TreeNode(queryFunction.DisplayName, 2, 2)
				workNode.Tag = queryFunction
				MyQueryFunctionGroupNode.Nodes.Add(workNode)
			Next

		End Sub

		'--------------------------------------------------------------------------------------
		' public properties
		'--------------------------------------------------------------------------------------
		Friend Property CallerForm() As Forms.MSOlap80.InteropAdomd.FormFunctionExplorer
			Get
				Return mvarCallerForm
			End Get
			Set(ByVal Value As Forms.MSOlap80.InteropAdomd.FormFunctionExplorer)
				' Assigns only when a caller form is already held, so this can replace the form
				' but the first one comes only from InitialiseControlState.
				If Not (mvarCallerForm Is Nothing) Then mvarCallerForm = Value
			End Set
		End Property

		Public ReadOnly Property QueryClient() As QueryClient
			Get
				Return mvarQueryClient
			End Get
		End Property

		Public Overridable Overloads Property ShowHeaders() As Boolean
			Get
				Return mvarShowHeaders
			End Get
			Set(ByVal Value As Boolean)
				' Skipping an unchanged value avoids a needless Recalculate.
				If mvarShowHeaders = Value Then Exit Property
				mvarShowHeaders = Value
				Recalculate(True)
			End Set
		End Property

		Public Overridable Overloads Property ShowMenu() As Boolean
			Get
				Return mvarShowMenu
			End Get
			Set(ByVal Value As Boolean)
				' Stored without any recalculation, unlike ShowHeaders.
				mvarShowMenu = Value
			End Set
		End Property

		Public Overridable Overloads Property ShowToolTip() As Boolean
			Get
				If Not Me.TopLevelControl Is Nothing Then
					' When the top-level form's direct base type is MainFormBase, its setting
					' overwrites the stored one on every read; a form deriving from MainFormBase
					' through another class does not match.
					If Me.TopLevelControl.GetType.BaseType Is GetType(MainFormBase) Then mvarShowTooltip = CType(Me.TopLevelControl, MainFormBase).ShowToolTip
				End If
				Return mvarShowTooltip
			End Get
			Set(ByVal Value As Boolean)
				mvarShowTooltip = Value
			End Set
		End Property


		'-------------------------------------------------------------------------------
		' handles mouse events for the treeview
		'-------------------------------------------------------------------------------
		Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

			' Everything is reset before the hit test, so a click on empty space clears the
			' headers and disables both buttons. The buttons are only touched when a caller form is
			' held, which is not the case if InitialiseControlState exited early, for example when
			' there are no groups.
			mvarSelectedNode = Nothing
			Me.TreeViewControl.SelectedNode = Nothing
			SHGroup.Text = "Group : (not selected)"
			SHFunction.Text = "Function : (not selected)"
			If Not (mvarCallerForm Is Nothing) Then
				mvarCallerForm.ToolButtonNewFunction.Enabled = False
				mvarCallerForm.ToolButtonProperties.Enabled = False
			End If

			Dim selectedNode As TreeNode
			selectedNode = NodeHitTest(e.X, e.Y)
			If (selectedNode Is Nothing) Then Exit Sub
			If (selectedNode.Tag Is Nothing) Then Exit Sub
			Dim MyObject As Object = selectedNode.Tag
			Me.TreeViewControl.SelectedNode = selectedNode
			mvarSelectedNode = selectedNode
			' A Tag of any other type leaves the node selected with both headers showing "(not
			' selected)".
			Select Case selectedNode.Tag.GetType.FullName

				Case "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunctionGroup"
					SHGroup.Text = "Group : " & CType(selectedNode.Tag, QueryFunctionGroup).DisplayName
					SHFunction.Text = "Function : (not selected)"
					' Only the Properties button is enabled here; the New Function button stays
					' disabled for both groups and functions.
					If Not (mvarCallerForm Is Nothing) Then mvarCallerForm.ToolButtonProperties.Enabled = True

				Case "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction"
					' The group header for a function comes from its parent's Tag; if that parent
					' is not a group, the function stays selected but the headers keep their reset
					' text.
					If (selectedNode.Parent Is Nothing) Then Exit Sub
					If (selectedNode.Parent.Tag Is Nothing) Then Exit Sub
					If (selectedNode.Parent.Tag.GetType.FullName <> "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunctionGroup") Then Exit Sub
					SHGroup.Text = "Group : " & CType(selectedNode.Parent.Tag, QueryFunctionGroup).DisplayName
					SHFunction.Text = "Function : " & CType(selectedNode.Tag, QueryFunction).DisplayName
					If Not (mvarCallerForm Is Nothing) Then mvarCallerForm.ToolButtonProperties.Enabled = True

			End Select

		End Sub

		'-------------------------------------------------------------------------------
		' handles mouse events for the treeview
		'-------------------------------------------------------------------------------
		Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

			Dim selectedNode As TreeNode
			Dim myToolTip As String = ""

			' The tooltip is cleared on each move while tooltips are off, so no stale text
			' remains.
			If Not ShowToolTip Then
				mvarTooltip.ToolTipText = ""
				Exit Sub
			End If

			selectedNode = NodeHitTest(e.X, e.Y)
			If (selectedNode Is Nothing) Then
				mvarTooltip.ToolTipText = ""
				Exit Sub
			End If
			If (selectedNode.Tag Is Nothing) Then
				mvarTooltip.ToolTipText = ""
				Exit Sub
			End If

			' For a Tag of any other type myToolTip stays empty, and the check below then clears
			' the tooltip.
			Select Case selectedNode.Tag.GetType.FullName

				Case "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunctionGroup"
					myToolTip = CType(selectedNode.Tag, QueryFunctionGroup).ShortTooltip

				Case "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction"
					myToolTip = CType(selectedNode.Tag, QueryFunction).ShortTooltip

			End Select

			' Assigning only on change keeps the tooltip from being reset on every mouse move over
			' the same node.
			If Not myToolTip = mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = myToolTip

		End Sub

		'-------------------------------------------------------------------------------
		' handles drag events for the treeview
		'-------------------------------------------------------------------------------
		Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

			' Only left-button drags start a drag.
			If Not (e.Button = MouseButtons.Left) Then Exit Sub

			If TypeOf e.Item Is TreeNode Then
				Dim dragNode As TreeNode = CType(e.Item, TreeNode)
				If (dragNode Is Nothing) Then Exit Sub
				If (dragNode.Tag Is Nothing) Then Exit Sub
				' Only function nodes can be dragged; groups and untagged nodes exit here.
				Select Case dragNode.Tag.GetType.FullName
					Case "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction"
					Case Else
						Exit Sub
				End Select

				Dim MyDragInfo As System.Windows.Forms.DataObject = New DataObject
				Dim myDragDropEffects As System.Windows.Forms.DragDropEffects
				myDragDropEffects = DragDropEffects.Copy

				' The data is keyed by the Tag's runtime type, so a drop target can read it back
				' with GetData(GetType(QueryFunction)).
				MyDragInfo.SetData(dragNode.Tag.GetType, dragNode.Tag)
				' DoDragDrop blocks until the drop ends and offers only Copy, so the node stays in
				' the tree.
				TreeViewControl.DoDragDrop(MyDragInfo, myDragDropEffects)
			End If

		End Sub

	End Class

End Namespace
