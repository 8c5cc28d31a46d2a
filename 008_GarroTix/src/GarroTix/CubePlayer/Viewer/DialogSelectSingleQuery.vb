' Builds a tree of solution, dashboard or static report items and lets the user pick one leaf: a
' query designer, a query editor, a dashboard panel or a static report panel. The caller sets
' TkoZove, then calls one InitialiseControlState overload, which fills the tree through the Add
' helpers and then adjusts the buttons through TkoMeJeZvao. A mouse-down records the node under
' the cursor and enables OK only for a selectable tag. OK or a double-click sets mvarDialogOk and
' hides the form, and the caller then reads SelectedObject and, after it, UseParentName.
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogSelectSingleQuery
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
#Region " Variables "
	''' <summary>
	''' Holds the last clicked node whose Tag is one of the four selectable types. Every mouse-down
	''' clears it first, so it is Nothing after a click on a folder or on empty space.
	''' </summary>
	Private mvarSelectedNode As TreeNode
	''' <summary>
	''' Read by TkoMeJeZvao during InitialiseControlState and again on every mouse-down, so it must
	''' be set before InitialiseControlState is called. The value "Static" turns the dialog into a
	''' view-only tree.
	''' </summary>
	Public TkoZove As [String] = ""
#End Region
#Region " Constructor "
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		Me.InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		mvarSelectedNode = Nothing

		' Any failure here, such as missing resources or no main form, is swallowed. The dialog
		' then keeps its designer defaults for every assignment after the one that failed.
		Try
			Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
			Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
			Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

			ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
			ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
			ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
			Me.Icon = FormMain.MainForm.Icon
		Catch ex As Exception
		End Try

	End Sub 'New
#End Region
#Region "InitializeControlState"

	''' <summary>
	''' Tags the root with the Solution itself, which is not a selectable type, so clicking the root
	''' never enables OK. Each of the three folders is added only when its collection is non-null
	''' and non-empty. If anything throws after BeginUpdate, the exception is swallowed and
	''' EndUpdate is skipped.
	''' </summary>
	Friend Overloads Sub InitialiseControlState(ByRef MyName As [String], ByRef MySolution As Solution)
		Try
			Me.TreeviewControl.ImageList = FormMain.MainForm.ImageList16
			Me.TreeviewControl.BeginUpdate()

			Dim RootNode As New TreeNode(MyName, 102, 102)
			RootNode.Tag = MySolution
			AddQueryDesignersItems(MySolution.QueryDesigners, RootNode)
			AddQueryEditorsItems(MySolution.QueryEditors, RootNode)
			AddQueryDashboardsItems(MySolution.QueryDashboards, RootNode)

			Me.TreeviewControl.Nodes.Add(RootNode)
			Me.TreeviewControl.ExpandAll()

			Me.TreeviewControl.EndUpdate()

			Me.TkoMeJeZvao()
		Catch ex As Exception
		End Try
	End Sub 'InitialiseControlState

	''' <summary>
	''' Shows a single dashboard as the root. Its groups and panels are attached below it by
	''' AddQueryDashBoardsGroups, which accepts the root because its Tag is exactly a
	''' QueryDashBoard.
	''' </summary>
	Friend Overloads Sub InitialiseControlState(ByRef MyName As [String], ByRef MyQueryDashBoard As QueryDashBoard)
		Try
			Me.TreeviewControl.ImageList = FormMain.MainForm.ImageList16
			Me.TreeviewControl.BeginUpdate()

			Dim RootNode As New TreeNode(MyName, 114, 114)
			RootNode.Tag = MyQueryDashBoard
			AddQueryDashBoardsGroups(RootNode)

			Me.TreeviewControl.Nodes.Add(RootNode)
			Me.TreeviewControl.ExpandAll()

			Me.TreeviewControl.EndUpdate()

			Me.TkoMeJeZvao()
		Catch ex As Exception
		End Try
	End Sub 'InitialiseControlState
	''' <summary>
	''' In "Static" mode OK is hidden, and Cancel is relabelled and re-imaged as Accept. It becomes
	''' the only way to close the dialog, and that path leaves mvarDialogOk False.
	''' </summary>
	Private Sub TkoMeJeZvao()
		If Me.TkoZove = "Static" Then
			Me.ButtonOk.Enabled = False
			Me.ButtonOk.Visible = False
			Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
			Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
		End If
	End Sub

	''' <summary>
	''' Adds one child per valid report. Invalid reports are skipped silently, so an all-invalid
	''' report leaves only the root node.
	''' </summary>
	Friend Overloads Sub InitialiseControlState(ByRef MyName As [String], ByRef MyStaticReport As StaticReport)
		Try
			Me.TreeviewControl.ImageList = FormMain.MainForm.ImageList16
			Me.TreeviewControl.BeginUpdate()

			Dim FirstGrouopNode As New TreeNode(MyName, 112, 112)
			FirstGrouopNode.Tag = MyStaticReport
			If MyStaticReport.QueryStaticReports.Count > 0 Then
				Dim BaseItem As QueryStaticReport
				Dim QueryDesignerNode As TreeNode
				For Each BaseItem In MyStaticReport.QueryStaticReports
					If BaseItem.IsValidDocument = True Then

						QueryDesignerNode = New TreeNode(BaseItem.ItemName, 111, 111)
						' The child starts tagged with the whole collection, which is not
						' selectable. AddQueryStaticReport replaces this tag with the panel when
						' the report has exactly one panel, which makes the node itself
						' selectable.
						QueryDesignerNode.Tag = MyStaticReport.QueryStaticReports

						AddQueryStaticReport(BaseItem, QueryDesignerNode)
						FirstGrouopNode.Nodes.Add(QueryDesignerNode)

					End If
				Next
			End If

			Me.TreeviewControl.Nodes.Add(FirstGrouopNode)
			Me.TreeviewControl.ExpandAll()

			Me.TreeviewControl.EndUpdate()

			Me.TkoMeJeZvao()
		Catch ex As Exception
		End Try
	End Sub 'InitialiseControlState

	''' <summary>
	''' An invalid report adds no node at all, leaving the tree empty. EndUpdate still runs in that
	''' case.
	''' </summary>
	Friend Overloads Sub InitialiseControlState(ByRef MyName As [String], ByRef MyItem As QueryStaticReport)
		Try
			Me.TreeviewControl.ImageList = FormMain.MainForm.ImageList16
			Me.TreeviewControl.BeginUpdate()

			If MyItem.IsValidDocument = True Then
				Dim QueryDesignerNode As New TreeNode(MyItem.ItemName, 111, 111)
				QueryDesignerNode.Tag = MyItem

				AddQueryStaticReport(MyItem, QueryDesignerNode)

				Me.TreeviewControl.Nodes.Add(QueryDesignerNode)
				Me.TreeviewControl.ExpandAll()

			End If

			Me.TreeviewControl.EndUpdate()

			Me.TkoMeJeZvao()
		Catch ex As Exception
		End Try
	End Sub 'InitialiseControlState

#End Region
#Region " Add Items "

	''' <summary>
	''' Skips a null or empty collection entirely, so no empty "Designers" folder ever appears. The
	''' folder is tagged with the collection, which keeps it unselectable.
	''' </summary>
	Private Sub AddQueryDesignersItems(ByRef MyQueryDesigners As QueryDesigners, ByVal MyParentNode As TreeNode)
		If MyQueryDesigners Is Nothing Then
			Exit Sub
		ElseIf MyQueryDesigners.Count <= 0 Then
			Exit Sub
		End If

		Dim DesignersFolderNode As New TreeNode("Designers", 0, 0)
		DesignersFolderNode.Tag = MyQueryDesigners
		MyParentNode.Nodes.Add(DesignersFolderNode)

		Dim DesignerNode As TreeNode
		For Each BaseItem As QueryDesigner In MyQueryDesigners
			DesignerNode = New TreeNode(BaseItem.ItemName, 6, 6)
			DesignerNode.Tag = BaseItem
			DesignersFolderNode.Nodes.Add(DesignerNode)
		Next

	End Sub 'AddQueryDesignersItems

	''' <summary>
	''' Same pattern as the designers, using image 7 and a "Queries" folder.
	''' </summary>
	Private Sub AddQueryEditorsItems(ByRef MyQueryDesigners As QueryEditors, ByVal MyParentNode As TreeNode)
		If MyQueryDesigners Is Nothing Then
			Exit Sub
		ElseIf MyQueryDesigners.Count <= 0 Then
			Exit Sub
		End If

		Dim QueriesFolderNode As New TreeNode("Queries", 0, 0)
		QueriesFolderNode.Tag = MyQueryDesigners
		MyParentNode.Nodes.Add(QueriesFolderNode)

		Dim DesignerNode As TreeNode
		For Each BaseItem As QueryEditor In MyQueryDesigners
			DesignerNode = New TreeNode(BaseItem.ItemName, 7, 7)
			DesignerNode.Tag = BaseItem
			QueriesFolderNode.Nodes.Add(DesignerNode)
		Next

	End Sub 'AddQueryEditorsItems

	''' <summary>
	''' Each dashboard node is tagged with its QueryDashBoard before AddQueryDashBoardsGroups runs,
	''' because that helper checks the tag's exact type.
	''' </summary>
	Private Sub AddQueryDashboardsItems(ByRef MyQueryDashboards As QueryDashBoards, ByVal MyParentNode As TreeNode)
		If MyQueryDashboards Is Nothing Then
			Exit Sub
		ElseIf MyQueryDashboards.Count <= 0 Then
			Exit Sub
		End If

		Dim DashBoardsFolderNode As New TreeNode("Dashboards", 0, 0)
		DashBoardsFolderNode.Tag = MyQueryDashboards
		MyParentNode.Nodes.Add(DashBoardsFolderNode)

		Dim DashboardNode As TreeNode
		For Each BaseItem As QueryDashBoard In MyQueryDashboards
			DashboardNode = New TreeNode(BaseItem.ItemName, 114, 114)
			DashboardNode.Tag = BaseItem
			DashBoardsFolderNode.Nodes.Add(DashboardNode)
			AddQueryDashBoardsGroups(DashboardNode)
		Next

	End Sub 'AddQueryDashboardsItems

	''' <summary>
	''' GetNodeAt returns the node for the whole row, including the indentation and the blank area
	''' right of the label. The Bounds check narrows a hit to the label rectangle, so a click beside
	''' the text returns Nothing and clears the selection.
	''' </summary>
	Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode

		Dim MyNode As TreeNode = Me.TreeviewControl.GetNodeAt(x, y)
		If MyNode IsNot Nothing Then
			Dim p As Point = Nothing
			p.X = x
			p.Y = y
			If MyNode.Bounds.Contains(p) Then
				Return MyNode
			End If
		End If

		Return Nothing

	End Function 'NodeHitTest

	''' <summary>
	''' The tag type test is exact, so a subclass of QueryDashBoard is rejected. Existing children
	''' are cleared first so that repeated calls do not duplicate nodes.
	''' </summary>
	Private Sub AddQueryDashBoardsGroups(ByVal MyRootNode As TreeNode)

		If MyRootNode Is Nothing Then
			Exit Sub
		ElseIf MyRootNode.Tag Is Nothing Then
			Exit Sub
		ElseIf MyRootNode.Tag.GetType IsNot GetType(QueryDashBoard) Then
			Exit Sub
		End If

		MyRootNode.Nodes.Clear()

		' The folder is added before the emptiness check. A dashboard without groups therefore
		' still shows an untagged, empty "Groups" node.
		Dim GroupsNode As TreeNode = MyRootNode.Nodes.Add("Groups")
		GroupsNode.ImageIndex = 0
		GroupsNode.SelectedImageIndex = 0
		Dim DashBoard As QueryDashBoard = DirectCast(MyRootNode.Tag, QueryDashBoard)

		If DashBoard.QueryDashBoardGroups Is Nothing Then
			Exit Sub
		ElseIf DashBoard.QueryDashBoardGroups.Count <= 0 Then
			Exit Sub
		End If

		GroupsNode.Tag = DashBoard.QueryDashBoardGroups

		For Each group As QueryDashBoardGroup In DashBoard.QueryDashBoardGroups
			Dim node As TreeNode = GroupsNode.Nodes.Add(group.ItemName)
			node.ImageIndex = 107
			node.SelectedImageIndex = 107
			node.Tag = group

			Me.AddQueryDashBoardsPanels(node)
		Next

		GroupsNode.ExpandAll()

	End Sub 'AddQueryDashBoardsGroups

	''' <summary>
	''' Mirrors AddQueryDashBoardsGroups one level down. It also leaves an empty, untagged "Panels"
	''' node when a group has no panels.
	''' </summary>
	Private Sub AddQueryDashBoardsPanels(ByVal MyRootNode As TreeNode)

		If MyRootNode Is Nothing Then
			Exit Sub
		ElseIf MyRootNode.Tag Is Nothing Then
			Exit Sub
		ElseIf MyRootNode.Tag.GetType IsNot GetType(QueryDashBoardGroup) Then
			Exit Sub
		End If

		MyRootNode.Nodes.Clear()

		Dim PanelsNode As TreeNode = MyRootNode.Nodes.Add("Panels")
		PanelsNode.ImageIndex = 0
		PanelsNode.SelectedImageIndex = 0
		Dim Group As QueryDashBoardGroup = DirectCast(MyRootNode.Tag, QueryDashBoardGroup)

		If Group.QueryDashBoardPanels Is Nothing Then
			Exit Sub
		ElseIf Group.QueryDashBoardPanels.Count <= 0 Then
			Exit Sub
		End If

		PanelsNode.Tag = Group.QueryDashBoardPanels

		For Each panel As QueryDashBoardPanel In Group.QueryDashBoardPanels
			Dim node As TreeNode = PanelsNode.Nodes.Add(panel.ItemName)
			node.ImageIndex = 108
			node.SelectedImageIndex = 108
			node.Tag = panel
		Next

	End Sub 'AddQueryDashBoardsPanels

	''' <summary>
	''' First counts the panels across all groups, then picks a layout from that count. For example,
	''' one group with one panel gives a count of 1, so the node is retagged with that panel and
	''' gets no children. Two groups with one panel each give a count of 2, so the full Groups and
	''' Panels subtree is built instead.
	''' </summary>
	Private Sub AddQueryStaticReport(ByVal MyItem As QueryStaticReport, ByVal MyNode As TreeNode)

		Dim PanelsCount As Integer = 0
		Dim BaseGroup As QueryStaticReportGroup = Nothing
		Dim BasePanel As QueryStaticReportPanel = Nothing

		If MyItem.IsValidDocument = True Then
			' BasePanel is declared outside the loops and keeps the last panel visited. Case 1
			' relies on this, because with exactly one panel that last value is the only panel.
			For Each BaseGroup In MyItem.QueryStaticReportGroups
				If BaseGroup.QueryStaticReportPanels IsNot Nothing Then
					If BaseGroup.QueryStaticReportPanels.Count > 0 Then
						For Each BasePanel In BaseGroup.QueryStaticReportPanels
							PanelsCount += 1
						Next
					End If
				End If
			Next
		End If

		Select Case PanelsCount
			Case 0
				Exit Sub
			Case 1
				If BasePanel Is Nothing Then
					Exit Sub
				End If
				MyNode.Tag = BasePanel
			' A "Panels" node is added for every group whose collection is non-null, even when
			' that collection is empty. In that case the "Panels" node simply has no children.
			Case Is > 1
				Dim GroupsNode As TreeNode
				Dim BaseNode2 As TreeNode
				GroupsNode = MyNode.Nodes.Add("Groups")
				GroupsNode.ImageIndex = 0
				GroupsNode.SelectedImageIndex = 0
				GroupsNode.Tag = MyItem.QueryStaticReportGroups

				For Each BaseGroup In MyItem.QueryStaticReportGroups
					BaseNode2 = GroupsNode.Nodes.Add(BaseGroup.ItemName)
					BaseNode2.ImageIndex = 107
					BaseNode2.SelectedImageIndex = 107
					BaseNode2.Tag = BaseGroup

					If BaseGroup.QueryStaticReportPanels IsNot Nothing Then
						Dim PanelsNode As TreeNode
						PanelsNode = BaseNode2.Nodes.Add("Panels")
						PanelsNode.ImageIndex = 0
						PanelsNode.SelectedImageIndex = 0
						PanelsNode.Tag = BaseGroup.QueryStaticReportPanels

						If BaseGroup.QueryStaticReportPanels.Count > 0 Then
							Dim BaseNode3 As TreeNode
							For Each BasePanel In BaseGroup.QueryStaticReportPanels
								BaseNode3 = PanelsNode.Nodes.Add(BasePanel.ItemName)
								BaseNode3.ImageIndex = 108
								BaseNode3.SelectedImageIndex = 108
								BaseNode3.Tag = BasePanel
							Next
						End If
					End If

				Next
		End Select

	End Sub 'AddQueryStaticReport
#End Region
#Region " Overrides "

	''' <summary>
	''' Disposes the tree view before hiding, then reports the dialog as not accepted.
	''' </summary>
	Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)

		Try
			If Me.TreeviewControl IsNot Nothing Then
				Me.TreeviewControl.Dispose()
			End If
		Catch ex As Exception
		End Try

		mvarDialogOk = False
		Me.Hide()

	End Sub 'OnButtonCancelClick

	Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
	End Sub 'OnButtonHelpClick

	Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		mvarDialogOk = True
		Me.Hide()
	End Sub 'OnButtonOkClick
#End Region
#Region " Event Handlers "

	''' <summary>
	''' Relies on the mouse-down that precedes every double-click having already set
	''' mvarSelectedNode. Checking ButtonOk.Enabled keeps "Static" mode from ever accepting.
	''' </summary>
	Private Sub TreeviewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeviewControl.DoubleClick
		If mvarSelectedNode Is Nothing Then
			Exit Sub
		ElseIf mvarSelectedNode.Tag Is Nothing Then
			Exit Sub
		ElseIf Me.ButtonOk.Enabled = True Then
			OnButtonOkClick(Nothing, System.EventArgs.Empty)
		End If
	End Sub 'TreeviewControl_DoubleClick

	''' <summary>
	''' Resets the selection and disables OK before the hit test, so any click that misses a
	''' selectable node leaves the dialog with nothing chosen.
	''' </summary>
	Private Sub OnTreeviewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeviewControl.MouseDown

		Me.TreeviewControl.SelectedNode = Nothing
		Me.mvarSelectedNode = Nothing
		Me.ButtonOk.Enabled = False
		Dim MyNode As TreeNode = Me.NodeHitTest(e.X, e.Y)

		If MyNode Is Nothing Then
			Exit Sub
		ElseIf MyNode.Tag Is Nothing Then
			Exit Sub
		End If

		' The four matching cases have empty bodies, so they fall through past End Select into the
		' code that enables OK. Only Case Else exits early.
		Select Case True
			Case MyNode.Tag.GetType Is GetType(QueryDesigner)
			Case MyNode.Tag.GetType Is GetType(QueryEditor)
			Case MyNode.Tag.GetType Is GetType(QueryDashBoardPanel)
			Case MyNode.Tag.GetType Is GetType(QueryStaticReportPanel)
			Case Else
				Exit Sub
		End Select

		Me.ButtonOk.Enabled = (Me.TkoZove <> "Static")
		Me.mvarSelectedNode = MyNode

	End Sub 'OnTreeviewControlMouseDown
#End Region
#Region " Properties "
	''' <summary>
	''' Updated only as a side effect of reading SelectedObject, so SelectedObject must be read
	''' first for this value to be current.
	''' </summary>
	Private mvarUseParentName As Boolean
	ReadOnly Property UseParentName() As Boolean
		Get
			Return mvarUseParentName
		End Get
	End Property

	''' <summary>
	''' Returns the Tag of the chosen node. Because the node was chosen on mouse-down, this is one
	''' of the four selectable types, or Nothing.
	''' </summary>
	ReadOnly Property SelectedObject() As Object
		Get
			If mvarSelectedNode Is Nothing Then
				Return Nothing
			ElseIf mvarSelectedNode.Tag Is Nothing Then
				Return Nothing
			ElseIf mvarSelectedNode.Tag.GetType() Is GetType(QueryStaticReportPanel) Then
				' The result is True when a static report panel sits outside a "Panels" folder, as
				' happens for a single-panel report whose node was retagged. For example, a
				' retagged node under the report root, whose parent is tagged StaticReport, gives
				' True. A panel under a "Panels" node, whose parent is tagged
				' QueryStaticReportPanels, gives False.
				Me.mvarUseParentName = True
				If mvarSelectedNode.Parent IsNot Nothing Then
					If mvarSelectedNode.Parent.Tag IsNot Nothing Then
						If mvarSelectedNode.Parent.Tag.GetType() Is GetType(QueryStaticReportPanels) Then
							Me.mvarUseParentName = False
						End If
					End If
				End If
			End If
			Return mvarSelectedNode.Tag

		End Get
	End Property 'SelectedObject

#End Region
End Class
End Namespace
