' Shows the ABC analysis client's groups and analyses as a tree and drives the actions on them:
' building the tree, context menus, renaming, deleting, creating and opening analyses.
' InitialiseControlState builds the tree once: a root node tagged with the client, group nodes
' tagged with groups, and leaf nodes tagged with parameters. The handlers choose what to do from
' the exact runtime type of a node's Tag. Mouse-down selects and highlights a node and fills the
' popup menu, mouse-up shows it, and the menu handlers then act on TreeViewControl.SelectedNode.
' Each change goes through FormMain.MainForm.ABCAnalysisClient first and reaches the tree only
' when the client reports success or returns a new object.
Option Explicit On
Namespace GarroTix.CubePlayer.Viewer
Public Class ControlABCAnalysisExplorer

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        Call InitializeComponent()

        ' No node starts highlighted; the mouse-down handler and FindTreeNode read this field to
        ' restore the colours of the previously highlighted node.
        mvarSelectedNode = Nothing
    End Sub
#End Region

    ' New parameter...
    Friend Sub NewAnalysis()
        ' This proceeds once the tree has been built. The new analysis is added under the root
        ' node with no group.
        If FormMain.MainForm.ABCAnalysisClient Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups Is Nothing Then
            Exit Sub
        End If
        ' The root node must already exist, because the new analysis is hung under Nodes(0). Until
        ' InitialiseControlState has built the tree, this call does nothing.
        If Me.TreeViewControl.GetNodeCount(True) = 0 Then
            Exit Sub
        End If
        Dim MyNode As System.Windows.Forms.TreeNode
        MyNode = Me.TreeViewControl.Nodes.Item(0)
        If MyNode Is Nothing Then
            Exit Sub
        End If

        Dim MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        MyConnection = Nothing

        ' The connection is taken only when the dialog reports OK, and DialogOk and Connection are
        ' read before Close. Cancelling leaves MyConnection as Nothing, and the method returns
        ' without registering anything.
        Dim MyDialog As New DialogSelectConnection
        Call MyDialog.InitailiseConnectionsState()
        Call MyDialog.ShowDialog()
        If MyDialog.DialogOk = True Then
            MyConnection = MyDialog.Connection
        End If
        Call MyDialog.Close()
        MyDialog = Nothing
        If MyConnection Is Nothing Then
            Exit Sub
        End If

        Dim MyABCAnalysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
        ' Passing Nothing as the group registers the analysis at client level, matching its
        ' placement directly under the root node. The new leaf is added, and the analysis is
        ' opened at once, only when the client returns a parameter.
        MyABCAnalysisParameter = FormMain.MainForm.ABCAnalysisClient.RegisterABCAnalysisParameter(MyConnection, Nothing)
        If Not MyABCAnalysisParameter Is Nothing Then
            Call AddABCAnalysisParameter(MyNode, MyABCAnalysisParameter)
            Call Me.ExecuteItem(MyABCAnalysisParameter)
        End If
    End Sub
    ''' <summary>
    ''' Lists a group registered outside the tree (an analysis imported from a catalog) under the
    ''' root with its analyses; a tree not built yet lists it when it is built.
    ''' </summary>
    Friend Sub AddABCAnalysisGroupNode(ByVal MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
        ' GetNodeCount(False) counts only top-level nodes, so zero means the root does not exist
        ' yet and the group is left for the full build to pick up.
        If Me.TreeViewControl.GetNodeCount(False) = 0 Then Exit Sub
        Call AddABCAnalysisGroup(Me.TreeViewControl.Nodes(0), MyGroup)
        ' Nodes.Add appends, so LastNode is the group node created on the previous line, and the
        ' group's own analyses become its children.
        Call AddABCAnalysisParameters(Me.TreeViewControl.Nodes(0).LastNode, MyGroup)
    End Sub
    ''' <summary>
    ''' All three client objects must exist, or nothing is prepared at all. The popup items are
    ''' recreated on every call, but the tree is filled only while it is empty, so later calls do
    ''' not duplicate nodes.
    ''' </summary>
    Friend Sub InitialiseControlState()
        If FormMain.MainForm.SolutionClient Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.ABCAnalysisClient Is Nothing Then
            Exit Sub
        End If

        Call PreparePopupMenu()

        If Me.TreeViewControl.GetNodeCount(True) = 0 Then
            Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16
            ' BeginUpdate and EndUpdate bracket the whole fill so the control does not repaint
            ' once for each added node.
            Me.TreeViewControl.BeginUpdate()

            Me.TreeViewControl.Nodes.Clear()

            Dim MyNode As New System.Windows.Forms.TreeNode("ABC Analysis Root", 0, 0)
            ' The root's Tag is the client itself. The mouse-down, new-group and new-analysis
            ' handlers recognise the root by this type.
            MyNode.Tag = FormMain.MainForm.ABCAnalysisClient
            If Not FormMain.MainForm.ABCAnalysisClient Is Nothing Then
                ' Groups are added before the client-level analyses, so under the root all group
                ' nodes come first, followed by the ungrouped analyses.
                Call AddABCAnalysisGroups(MyNode)
                Call AddABCAnalysisParameters(MyNode)
            End If
            ' The root is attached to the control only after its subtree is complete, and it is
            ' expanded once it is in the tree so the first level is visible.
            Me.TreeViewControl.Nodes.Add(MyNode)
            MyNode.Expand()

            Me.TreeViewControl.EndUpdate()
        End If
    End Sub
    ''' <summary>
    ''' Replaces the hard-coded English captions with the localized resource strings. Any exception
    ''' is swallowed, so items set before a failure keep the new text and the rest keep their
    ''' previous text.
    ''' </summary>
    Friend Sub ResetLocalization()
        Try
            MenuExecute.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            MenuRename.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
            MenuNewGroup.Text = My.Resources.CubePlayerLocalization.ELEMENT_NEW_GROUP
            MenuNewAnalysis.Text = My.Resources.CubePlayerLocalization.ELEMENT_NEW_ANALYSIS
        Catch MyException As Exception

        End Try
    End Sub

#Region "Privates"
    ''' <summary>
    ''' Assigning new items to these fields rewires their Click handlers, because the Handles
    ''' clauses below require WithEvents fields. The mouse-down handler then adds these same
    ''' instances to PopupMenu.
    ''' </summary>
    Private Sub PreparePopupMenu()
        Try
            MenuNewGroup = New System.Windows.Forms.ToolStripMenuItem("New Group")
            MenuNewAnalysis = New System.Windows.Forms.ToolStripMenuItem("New Analysis...")
            MenuDelete = New System.Windows.Forms.ToolStripMenuItem("Delete")
            MenuRename = New System.Windows.Forms.ToolStripMenuItem("Rename")
            MenuExecute = New System.Windows.Forms.ToolStripMenuItem("Run")

            ' Now set images if possible.. overwrite image
            If FormMain.MainForm.ImageList16 IsNot Nothing AndAlso FormMain.MainForm.ImageList16.Images.Count > 0 Then
                MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
                MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)
                MenuExecute.Image = FormMain.MainForm.ImageList16.Images(106)
                MenuNewAnalysis.Image = FormMain.MainForm.ImageList16.Images(163)
                MenuNewGroup.Image = FormMain.MainForm.ImageList16.Images(0)
            End If

            ' The localization runs last so that its texts override the captions passed to the
            ' constructors above.
            Call ResetLocalization()
        Catch MyException As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds one node for each top-level group of the client and recurses into it. Nothing is added
    ''' when the collection is Nothing or empty.
    ''' </summary>
    Private Sub AddABCAnalysisGroups(ByVal MyNode As System.Windows.Forms.TreeNode)
        If FormMain.MainForm.ABCAnalysisClient Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups.Count <= 0 Then
            Exit Sub
        End If

        For Each MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup In FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups
            Dim MyNewNode As System.Windows.Forms.TreeNode
            MyNewNode = New System.Windows.Forms.TreeNode(MyGroup.Name, 0, 0)
            MyNewNode.Tag = MyGroup
            MyNode.Nodes.Add(MyNewNode)

            ' Depth-first order: a group's subgroups are built before its own analyses, so inside
            ' any group node the subgroup nodes come first.
            Call Me.AddABCAnalysisGroups(MyNewNode, MyGroup)
            Call Me.AddABCAnalysisParameters(MyNewNode, MyGroup)
        Next

    End Sub
    ''' <summary>
    ''' Recursive overload for the subgroups of one group. It stops when the group or its subgroup
    ''' collection is Nothing or empty, which ends the recursion at leaf groups.
    ''' </summary>
    Private Sub AddABCAnalysisGroups(ByVal MyNode As System.Windows.Forms.TreeNode, ByRef MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
        If MyGroup Is Nothing Then
            Exit Sub
        End If
        If MyGroup.ABCAnalysisGroups Is Nothing Then
            Exit Sub
        End If
        If MyGroup.ABCAnalysisGroups.Count <= 0 Then
            Exit Sub
        End If

        For Each MyGroupItem As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup In MyGroup.ABCAnalysisGroups
            Dim MyNewNode As System.Windows.Forms.TreeNode
            MyNewNode = New System.Windows.Forms.TreeNode(MyGroupItem.Name, 0, 0)
            MyNewNode.Tag = MyGroupItem
            MyNode.Nodes.Add(MyNewNode)

            Call Me.AddABCAnalysisGroups(MyNewNode, MyGroupItem)
            Call Me.AddABCAnalysisParameters(MyNewNode, MyGroupItem)
        Next

    End Sub
    ''' <summary>
    ''' Adds a single group node without children. It is used for freshly registered groups, which
    ''' have no content yet. The parent must carry a Tag, or the call silently adds nothing.
    ''' </summary>
    Private Sub AddABCAnalysisGroup(ByVal MyNode As System.Windows.Forms.TreeNode, ByRef MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
        If Not MyNode Is Nothing AndAlso Not MyNode.Tag Is Nothing AndAlso Not MyGroup Is Nothing Then
            Dim MyNewNode As System.Windows.Forms.TreeNode
            MyNewNode = New System.Windows.Forms.TreeNode(MyGroup.Name, 0, 0)
            MyNewNode.Tag = MyGroup
            MyNode.Nodes.Add(MyNewNode)
        End If
    End Sub
    ''' <summary>
    ''' Adds a single analysis leaf under the given node. As in AddABCAnalysisGroup, a parent
    ''' without a Tag, or a Nothing parameter, results in no node being added.
    ''' </summary>
    Private Sub AddABCAnalysisParameter(ByVal MyNode As System.Windows.Forms.TreeNode, ByRef MyABCAnalysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
        If Not MyNode Is Nothing AndAlso Not MyNode.Tag Is Nothing AndAlso Not MyABCAnalysisParameter Is Nothing Then
            Dim MyNewNode As System.Windows.Forms.TreeNode
            MyNewNode = New System.Windows.Forms.TreeNode(MyABCAnalysisParameter.Name, 163, 163)
            MyNewNode.Tag = MyABCAnalysisParameter
            MyNode.Nodes.Add(MyNewNode)
        End If
    End Sub
    ''' <summary>
    ''' Adds leaves for the parameters held directly by the client, not by any group. It returns
    ''' early when that collection is Nothing or empty.
    ''' </summary>
    Private Sub AddABCAnalysisParameters(ByVal MyNode As System.Windows.Forms.TreeNode)
        If FormMain.MainForm.ABCAnalysisClient Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisParameters Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisParameters.Count <= 0 Then
            Exit Sub
        End If

        For Each MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter In FormMain.MainForm.ABCAnalysisClient.ABCAnalysisParameters
            Dim MyNewNode As System.Windows.Forms.TreeNode
            MyNewNode = New System.Windows.Forms.TreeNode(MyItem.Name, 163, 163)
            MyNewNode.Tag = MyItem
            MyNode.Nodes.Add(MyNewNode)
        Next
    End Sub
    ''' <summary>
    ''' Adds leaves for the analyses held directly by one group. The group-level builders and
    ''' AddABCAnalysisGroupNode call it after the group's node exists.
    ''' </summary>
    Private Sub AddABCAnalysisParameters(ByVal MyNode As System.Windows.Forms.TreeNode, ByRef MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
        If MyGroup Is Nothing Then
            Exit Sub
        End If
        If MyGroup.ABCAnalysisParameters Is Nothing Then
            Exit Sub
        End If
        If MyGroup.ABCAnalysisParameters.Count <= 0 Then
            Exit Sub
        End If

        For Each MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter In MyGroup.ABCAnalysisParameters
            Dim MyNewNode As System.Windows.Forms.TreeNode
            MyNewNode = New System.Windows.Forms.TreeNode(MyItem.Name, 163, 163)
            MyNewNode.Tag = MyItem
            MyNode.Nodes.Add(MyNewNode)
        Next

    End Sub
    ''' <summary>
    ''' Trims the name and rejects it if it contains any of the nine listed characters. For example,
    ''' "Sales/2024" fails because of the '/', while " Sales 2024 " passes once trimmed. The warning
    ''' box appears only when MyFireMessage is True, and the result is still False when it is
    ''' suppressed.
    ''' </summary>
    Protected Overridable Function CheckItemName(ByVal MyCheckName As String, Optional ByVal MyFireMessage As Boolean = True) As Boolean
        Dim MyStrippedName As String = MyCheckName.Trim
        Dim MyInvalidChars() As Char = {"\", "/", ":", "*", "?", """", "<", ">", "|"}
        If MyStrippedName.IndexOfAny(MyInvalidChars) = -1 Then
            Return True
        Else
            If MyFireMessage = True Then
                MessageBox.Show("Invalid item name." & Microsoft.VisualBasic.ControlChars.Cr & _
                                "Since item naming is strictly followed." & _
                                "Item cannot contain any of the following character." & Microsoft.VisualBasic.ControlChars.Cr & _
                                "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return False
        End If
    End Function
#End Region

#Region "Mouse Events"
    ''' <summary>
    ''' Runs on every mouse press, before the click-up handler. It first restores the default
    ''' colours of the previously highlighted node, then empties the popup so that a press on blank
    ''' space or an untagged node leaves nothing to show.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not mvarSelectedNode Is Nothing Then
            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If
        Me.PopupMenu.Items.Clear()

        ' Select the node clicked.
        Dim MyNode As System.Windows.Forms.TreeNode
        ' When the hit test finds nothing, PaintSelectedNode is still called so the cleared
        ' highlight is repainted, but the selection and menu stay empty.
        MyNode = NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then
            PaintSelectedNode()
            Exit Sub
        End If
        If MyNode.Tag Is Nothing Then
            PaintSelectedNode()
            Exit Sub
        End If
        Me.TreeViewControl.SelectedNode = MyNode
        mvarSelectedNode = MyNode
        Me.PaintSelectedNode()
        ' Select Case True with GetType Is compares exact runtime types, so an instance of a
        ' derived type falls into Case Else and gets no menu. Root nodes offer only creation,
        ' group nodes add Delete and Rename, and analysis nodes offer Run, Delete and Rename.
        Select Case True
            Case (MyNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisClient))
                PopupMenu.Items.Add(MenuNewGroup)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(MenuNewAnalysis)

            Case (MyNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))
                PopupMenu.Items.Add(MenuNewGroup)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(MenuNewAnalysis)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(MenuDelete)
                PopupMenu.Items.Add(MenuRename)

            Case (MyNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))
                PopupMenu.Items.Add(MenuExecute)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(MenuDelete)
                PopupMenu.Items.Add(MenuRename)

            Case Else

        End Select

    End Sub
    ''' <summary>
    ''' The menu is shown only for a right-button release, and only if mouse-down put items in it. A
    ''' left click still builds the menu, but it is cleared again on the next press.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If PopupMenu.Items.Count <= 0 Then
            Exit Sub
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim P As New Point(e.X, e.Y)
            ' The mouse coordinates are relative to the tree control, so they are converted to
            ' screen coordinates for PopupMenu.Show.
            PopupMenu.Show(Me.TreeViewControl.PointToScreen(P))
        End If
    End Sub
#End Region

#Region "Labelling Edit"
    ''' <summary>
    ''' Commits a rename typed into a node label. A Nothing label means the edit ended without a
    ''' change, so label editing is simply switched off again.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        If e.Label Is Nothing Then
            TreeViewControl.LabelEdit = False
        ElseIf e.Label.Length <= 0 Then
            ' An empty label is rejected: the edit is cancelled, the message is shown, and
            ' BeginEdit reopens the editor so the user stays in the rename.
            e.CancelEdit = True
            MessageBox.Show("Invalid name." & Microsoft.VisualBasic.ControlChars.Cr & _
                            "The name cannot be blank", "Node Label Edit")
            e.Node.BeginEdit()
        Else
            If CheckItemName(e.Label) = True Then
                ' Stop editing without canceling the label change.
                If e.Label.Length > 0 Then
                    ' A label of only spaces, such as "   ", passes the length test and the
                    ' character check, so it is caught here and the editor is silently reopened.
                    If e.Label.Trim.Equals(String.Empty) Then
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                        Exit Sub
                    End If
                End If
                If e.Node Is Nothing Then
                    Exit Sub
                End If
                If e.Node.Tag Is Nothing Then
                    Exit Sub
                End If

                Dim MyABCAnalysisGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup = Nothing

                Select Case True
                    Case (e.Node.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))
                        MyABCAnalysisGroup = CType(e.Node.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
                        ' The client decides whether the rename is allowed. Only when it returns
                        ' True is the edit committed with EndEdit(False) and LabelEdit turned off.
                        ' Otherwise the new text is discarded and editing restarts.
                        If FormMain.MainForm.ABCAnalysisClient.RenameABCAnalysisGroup(MyABCAnalysisGroup, e.Label) = True Then
                            e.Node.EndEdit(False)
                            TreeViewControl.LabelEdit = False
                        Else
                            e.CancelEdit = True
                            e.Node.BeginEdit()
                        End If
                    Case (e.Node.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))
                        Dim MyABCAnalysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter = CType(e.Node.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                        If FormMain.MainForm.ABCAnalysisClient.RenameABCAnalysisParameter(MyABCAnalysisParameter, e.Label) = True Then
                            e.Node.EndEdit(False)
                            ' Besides the tree label, the main form is told about the new analysis
                            ' name through RenameItem.
                            FormMain.MainForm.RenameItem(MyABCAnalysisParameter)
                            TreeViewControl.LabelEdit = False
                        Else
                            e.CancelEdit = True
                            e.Node.BeginEdit()
                        End If
                    Case Else
                        ' Nodes of any other tag type, such as the root, never keep an edited
                        ' label.
                        e.CancelEdit = True
                End Select
            Else
                e.CancelEdit = True
                e.Node.BeginEdit()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Label editing is allowed only on group and analysis nodes. The root cancels the edit, and a
    ''' missing node or tag switches label editing off entirely.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        If e.Node Is Nothing Then
            TreeViewControl.LabelEdit = False
        ElseIf e.Node.Tag Is Nothing Then
            TreeViewControl.LabelEdit = False
        Else
            Select Case True
                Case e.Node.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)

                Case (e.Node.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))

                Case Else
                    e.CancelEdit = True
            End Select
        End If
    End Sub
#End Region

#Region "Mouse Move"
    ''' <summary>
    ''' Tooltips are shown only when the main form enables them, and only analysis nodes provide
    ''' text, taken from ShortTooltip. Any other position clears the tooltip.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If FormMain.MainForm.ShowToolTip = False Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        Dim MyTooltip As String = ""
        Dim MyNode As System.Windows.Forms.TreeNode
        MyNode = NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        If MyNode.Tag Is Nothing Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        Select Case True
            Case MyNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                MyTooltip = CType(MyNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter).ShortTooltip
            Case Else
        End Select
        ' The text is assigned only when it differs, so moving within the same node does not
        ' reassign the tooltip on every mouse-move event.
        If MyTooltip <> Me.mvarTooltip.ToolTipText Then
            Me.mvarTooltip.ToolTipText = MyTooltip
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Relies on the selection made by the mouse-down handler. Double-clicking an analysis node
    ''' opens it, and other node types are ignored.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.TreeViewControl.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        Select Case True
            Case Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                Dim MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
                MyItem = CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                If Not MyItem Is Nothing Then
                    Call Me.ExecuteItem(MyItem)
                End If
            Case Else

        End Select
    End Sub
#Region "Popup Events"
    ' Popup Menu
    Private Sub OnMenuNewGroup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewGroup.Click
        ' The selected node decides the parent: the root registers a top-level group with a
        ' Nothing parent, and a group node registers a subgroup of that group. Analysis nodes
        ' never show this item.
        If TreeViewControl.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If TreeViewControl.SelectedNode.Tag Is Nothing Then
            Exit Sub
        End If

        Dim MyABCAnalysisGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup = Nothing
        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisClient))
                ' Register a new group
                MyABCAnalysisGroup = FormMain.MainForm.ABCAnalysisClient.RegisterABCAnalyisisGroup(Nothing)
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))
                ' Register a new Subg
                MyABCAnalysisGroup = FormMain.MainForm.ABCAnalysisClient.RegisterABCAnalyisisGroup(CType(TreeViewControl.SelectedNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))
        End Select
        If Not MyABCAnalysisGroup Is Nothing Then
            ' The new, empty group is appended under the selected node only when the client
            ' actually returned one.
            Call Me.AddABCAnalysisGroup(TreeViewControl.SelectedNode, MyABCAnalysisGroup)
        End If
    End Sub
    ''' <summary>
    ''' The selected node decides where the analysis goes: the root gives a Nothing group, a group
    ''' node gives that group, and any other node exits before the connection dialog is opened.
    ''' </summary>
    Private Sub OnMenuNewAnalysis(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewAnalysis.Click
        If TreeViewControl.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If TreeViewControl.SelectedNode.Tag Is Nothing Then
            Exit Sub
        End If

        Dim MyAddToGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup
        MyAddToGroup = Nothing
        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisClient))
                ' None
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))
                MyAddToGroup = CType(TreeViewControl.SelectedNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
            Case Else
                Exit Sub
        End Select

        Dim MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection
        MyConnection = Nothing

        Dim MyDialog As New DialogSelectConnection
        Call MyDialog.InitailiseConnectionsState()
        Call MyDialog.ShowDialog()
        If MyDialog.DialogOk = True Then
            MyConnection = MyDialog.Connection
        End If
        Call MyDialog.Close()
        MyDialog = Nothing
        If MyConnection Is Nothing Then
            Exit Sub
        End If

        Dim MyABCAnalysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
        ' The new analysis is registered in the target group, appended as a leaf under the
        ' selected node, and opened immediately.
        MyABCAnalysisParameter = FormMain.MainForm.ABCAnalysisClient.RegisterABCAnalysisParameter(MyConnection, MyAddToGroup)
        If Not MyABCAnalysisParameter Is Nothing Then
            Call AddABCAnalysisParameter(TreeViewControl.SelectedNode, MyABCAnalysisParameter)
            Call ExecuteItem(MyABCAnalysisParameter)
        End If
    End Sub
    ''' <summary>
    ''' Runs the analysis behind the selected node; it does the same as a double-click.
    ''' </summary>
    Private Sub OnMenuExecute(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExecute.Click
        If TreeViewControl.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If TreeViewControl.SelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))
                Dim MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
                MyItem = CType(TreeViewControl.SelectedNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                If Not MyItem Is Nothing Then
                    Call Me.ExecuteItem(MyItem)
                End If
            Case Else
                Exit Sub
        End Select

    End Sub
    ''' <summary>
    ''' The client is asked to unregister the object first, and the node is removed only when that
    ''' returns True. Removing a group node also removes all child nodes under it. The root cannot
    ''' be deleted.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        If Me.TreeViewControl.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        Dim MyABCAnalysisGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup = Nothing

        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))
                MyABCAnalysisGroup = CType(TreeViewControl.SelectedNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
                If FormMain.MainForm.ABCAnalysisClient.UnRegisterABCAnalysisGroup(MyABCAnalysisGroup) = True Then
                    Call TreeViewControl.SelectedNode.Remove()
                End If
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))
                Dim MyABCAnalysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
                MyABCAnalysisParameter = CType(TreeViewControl.SelectedNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                If FormMain.MainForm.ABCAnalysisClient.UnRegisterABCAnalysisParameter(MyABCAnalysisParameter) = True Then
                    Call TreeViewControl.SelectedNode.Remove()
                End If
            Case Else
                Exit Sub
        End Select

    End Sub
    ''' <summary>
    ''' Starts an in-place rename on group or analysis nodes. LabelEdit is switched on just for this
    ''' edit, and the after-edit handler switches it off again. For other nodes it is switched off.
    ''' </summary>
    Private Sub OnMenuRename(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        If TreeViewControl.SelectedNode Is Nothing Then
            Exit Sub
        End If
        If TreeViewControl.SelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisGroup))

            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter))

            Case Else
                TreeViewControl.LabelEdit = False
                Exit Sub
        End Select
        TreeViewControl.LabelEdit = True
        If TreeViewControl.SelectedNode.IsEditing = False Then
            TreeViewControl.SelectedNode.BeginEdit()
        End If
    End Sub

#End Region

#Region "Execute"
    ''' <summary>
    ''' Opens the designer for an analysis, or brings its existing page forward. It exits quietly
    ''' when the server, database or cube name is Nothing or blank after trimming.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
        ' Create a new page... load the current query
        If MyItem Is Nothing Then
            Exit Sub
        End If
        ' Make sure data does exist.
        If MyItem.ServerName Is Nothing Then
            Exit Sub
        End If
        If MyItem.DatabaseName Is Nothing Then
            Exit Sub
        End If
        If MyItem.CubeName Is Nothing Then
            Exit Sub
        End If
        If MyItem.ServerName.Trim.Length <= 0 Then
            Exit Sub
        End If
        If MyItem.DatabaseName.Trim.Length <= 0 Then
            Exit Sub
        End If
        If MyItem.CubeName.Trim.Length <= 0 Then
            Exit Sub
        End If

        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName))

        ' The Cube property is read while the wait cursor and the connection status text are
        ' shown. Both are cleared before the Nothing check, so the message box below appears with
        ' a normal cursor.
        Dim MyDSOCubeDef As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = MyItem.Cube
        Dim MyNewPage As FormABCAnalysisDesigner

        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

        If MyDSOCubeDef Is Nothing Then
            MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.MESSAGE_CUBE_NOT_CONNECTED, MyItem.CubeName, MyItem.ServerName, MyItem.DatabaseName), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim IsABCAnalysisParameterOpened As Boolean

        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Check Open Page...
        MyNewPage = Me.CheckObjectExists(MyItem)
        If MyNewPage Is Nothing Then
            ' Create new form.
            IsABCAnalysisParameterOpened = True
            MyNewPage = New FormABCAnalysisDesigner(MyItem)

            ' Long names are cut for the tab: a 40-character name becomes its first 35 characters
            ' plus "...", giving 38 characters, while a name of exactly 35 characters is kept
            ' whole.
            If MyItem.Name.Length > 35 Then
                MyNewPage.Text = MyItem.Name.Substring(0, System.Math.Min(35, MyItem.Name.Length)) & "..."
            Else
                MyNewPage.Text = MyItem.Name
            End If
            MyNewPage.TabText = MyNewPage.Text

            ' The new page can dock only in the document area of the main form's docking manager.
            ' It is closed rather than hidden when its close button is used, so CheckObjectExists
            ' no longer finds it afterwards.
            MyNewPage.DockAreas = GarroTix.DockingManager.DockAreas.Document
            MyNewPage.DockPadding.All = 0
            MyNewPage.CloseButton = True
            MyNewPage.HideOnClose = False
            MyNewPage.DockPanel = FormMain.MainForm.DockingManager
            MyNewPage.Tag = MyItem
            MyNewPage.Show()

        Else
            MyNewPage.Show(FormMain.MainForm.DockingManager)
            MyNewPage.BringToFront()
        End If

        ' The status bar panels are updated to this analysis's server, database and cube, whether
        ' the page is new or reused.
        FormMain.MainForm.SBPanelServer.Text = MyItem.ServerName
        FormMain.MainForm.SBPanelDatabase.Text = MyItem.DatabaseName
        FormMain.MainForm.SBPanelCube.Text = MyItem.CubeName

        ' Switches the tool panels for ABC analysis: the functions, data-source, measure-source
        ' and member-property panels are hidden, and the cube explorer, ABC data panel and both
        ' graph panels are shown.
        If FormMain.MainForm.DCFunctionsExplorer.IsHidden = False Then
            FormMain.MainForm.DCFunctionsExplorer.IsHidden = True
        End If
        If FormMain.MainForm.DCCubeExplorer.IsHidden = True Then
            FormMain.MainForm.DCCubeExplorer.IsHidden = False
        End If
        If FormMain.MainForm.DCDesignerDataSource.IsHidden = False Then
            FormMain.MainForm.DCDesignerDataSource.IsHidden = True
        End If
        If FormMain.MainForm.DCDesignerMeasureSource.IsHidden = False Then
            FormMain.MainForm.DCDesignerMeasureSource.IsHidden = True
        End If
        If FormMain.MainForm.DCMemberPropertyExplorer.IsHidden = False Then
            FormMain.MainForm.DCMemberPropertyExplorer.IsHidden = True
        End If
        If FormMain.MainForm.DCABCDesignerData.IsHidden = True Then
            FormMain.MainForm.DCABCDesignerData.IsHidden = False
        End If

        If FormMain.MainForm.DCABCGraph2DSegments.IsHidden = True Then
            FormMain.MainForm.DCABCGraph2DSegments.IsHidden = False
        End If
        If FormMain.MainForm.DCABCGraph2DPareto.IsHidden = True Then
            FormMain.MainForm.DCABCGraph2DPareto.IsHidden = False
        End If

        ' Each shown panel is pointed at the matching part of this page, so they display this
        ' analysis rather than the previously active one.
        FormMain.MainForm.DCCubeExplorer.ViewItem(MyNewPage.TabDimensionBrowser)
        FormMain.MainForm.DCABCDesignerData.ViewItem(MyNewPage, MyItem)
        FormMain.MainForm.DCABCGraph2DSegments.ViewItem(MyNewPage.ABCAnalysisGraph2DSourceSegments)
        FormMain.MainForm.DCABCGraph2DPareto.ViewItem(MyNewPage.ABCAnalysisGraph2DSourcePareto)

        FormMain.MainForm.IsTabChecking = False

        ' Only a newly created page activates the panels and refreshes the menus, toolbars and
        ' connection state. Bringing an existing page forward skips this.
        If IsABCAnalysisParameterOpened = True Then
            FormMain.MainForm.DCABCDesignerData.Activate()
            FormMain.MainForm.DCCubeExplorer.Activate()

            FormMain.MainForm.InitialiseMenuState()
            FormMain.MainForm.InitialiseGeneralToolbar()
            FormMain.MainForm.InitialiseApplicationToolbar()

            HelperClass.RefreshConnectionsState()
        End If

        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Scans the open documents for a designer page whose parameter has the same ObjectID as
    ''' MyItem. It returns the first match, or Nothing when no documents are open or none matches.
    ''' </summary>
    Friend Function CheckObjectExists(ByRef MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter) As FormABCAnalysisDesigner
        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then
            Return Nothing
        End If

        For Each MyDocument As GarroTix.DockingManager.DockContent In FormMain.MainForm.DockingManager.Documents
            Dim MyObjectID As String = ""
            If TypeOf (MyDocument) Is FormABCAnalysisDesigner Then
                MyObjectID = CType(MyDocument, FormABCAnalysisDesigner).ABCAnalysisParameter.ObjectID
            End If
            If MyItem.ObjectID.Equals(MyObjectID) Then
                Return CType(MyDocument, FormABCAnalysisDesigner)
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Tree View"
    ' Find Item
    Friend Overridable Sub FindTreeNode(ByRef MyItem As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter, Optional ByVal MyNodes As System.Windows.Forms.TreeNodeCollection = Nothing, Optional ByVal MySelectNode As Boolean = False)
        ' Depth-first search for the node of an analysis whose name matches ignoring case and
        ' whose ObjectID matches exactly. With MySelectNode, the found node also becomes the
        ' selected and highlighted node.
        Dim MyFindNode As System.Windows.Forms.TreeNode = Nothing

        ' mvarFindNode works as the result and as a stop signal. A search does nothing while it
        ' still holds an earlier result, so callers must set FindNode to Nothing before each new
        ' search.
        If Not mvarFindNode Is Nothing Then
            Exit Sub
        End If

        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewControl.Nodes
        End If

        For Each MyFindNode In MyNodes

            ' Find folder node
            If Not MyFindNode.Tag Is Nothing Then

                Select Case True
                    Case MyFindNode.Tag.GetType Is GetType(GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                        Dim MyItem2 As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
                        MyItem2 = CType(MyFindNode.Tag, GarroTix.BIAnalysis.ABC.ABCAnalysisParameter)
                        If MyItem2.Name.ToUpper.Equals(MyItem.Name.ToUpper) = True AndAlso MyItem2.ObjectID.Equals(MyItem.ObjectID) = True Then
                            ' Found it
                            If MySelectNode = True Then
                                ' Unselect previous selected node
                                If Not mvarSelectedNode Is Nothing Then
                                    mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
                                    mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
                                    mvarSelectedNode = Nothing
                                End If
                                ' Select this node
                                mvarSelectedNode = MyFindNode
                                Me.TreeViewControl.SelectedNode = mvarSelectedNode
                                PaintSelectedNode()
                            End If
                            mvarFindNode = MyFindNode
                            Exit Sub
                        End If
                    Case Else
                End Select
            End If
            If MyFindNode.Nodes.Count > 0 Then
                ' Recursing with the same MySelectNode flag lets the search reach analyses nested
                ' at any group depth. Once the result is set, any further recursive call returns
                ' at once.
                Call Me.FindTreeNode(MyItem, MyFindNode.Nodes, MySelectNode)
            End If
        Next

    End Sub
    ' Selected Node
    Friend Overloads Property FindNode() As System.Windows.Forms.TreeNode
        Get
            ' Returns the node found by the last FindTreeNode call, or Nothing if no search has
            ' found anything since it was last cleared.
            Return Me.mvarFindNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            Me.mvarFindNode = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the last search result. It is shared by FindTreeNode and the FindNode property, and
    ''' only the FindNode setter clears it.
    ''' </summary>
    Protected mvarFindNode As System.Windows.Forms.TreeNode


#End Region

End Class
End Namespace
