' Lets the user browse the registered report servers and their folders in a tree, pick a server or
' folder, and optionally create a new folder under it. The tree loads on demand: each server and
' folder node starts with one placeholder child, and the BeforeExpand handler swaps that
' placeholder for real child folders through AddFolders, connecting to the server on first use.
' Mouse clicks and folder loads set the shared selected node and enable the OK and new-folder
' buttons by node type. OK and Cancel record the outcome in a flag and only hide the form, so the
' caller reads DialogOk and SelectedItem afterwards.
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.ReportingServices.ObjectModel
Imports System.Net

Namespace GarroTix.CubePlayer.Viewer
Public Class PopuRSExplorer

    ''' <summary>
    ''' The node last clicked or last loaded by AddFolders; it drives button state, folder creation
    ''' and SelectedItem, and every mouse-down clears it before a new hit test.
    ''' </summary>
    Private mvarSelectedNode As TreeNode

    ''' <summary>
    ''' Caption of the placeholder child that gives unloaded nodes an expand glyph; the expand
    ''' handlers and ButtonFolder_Click treat a node with exactly one child bearing this caption as
    ''' not yet loaded.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"

    ''' <summary>
    ''' Set only by the OK and Cancel handlers, so it stays False if the form is closed any other
    ''' way.
    ''' </summary>
    Private mvarDialogOk As Boolean

    Public Sub New()
        MyBase.New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent()
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonFolder.Text = My.Resources.CubePlayerLocalization.ELEMENT_NEW_FOLDER
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonFolder.Image = FormMain.MainForm.ImageList16.Images(0)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            Icon = FormMain.MainForm.Icon
        Catch ex As Exception
        End Try

        mvarSelectedNode = Nothing

        ' The tree is built in the constructor, so each new instance reflects the Servers
        ' collection as it is at that moment.
        InitialiseControlState()

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch: one root tagged with the Servers collection and one
    ''' collapsed server node per registered server, each with a placeholder child. Calling it again
    ''' discards every previously loaded folder node. With no servers the root is still added, just
    ''' empty.
    ''' </summary>
    Friend Sub InitialiseControlState()

        TreeViewControl.ImageList = FormMain.MainForm.ImageList16
        TreeViewControl.Nodes.Clear()

        ' BeginUpdate and EndUpdate stop the tree from repainting while nodes are added.
        TreeViewControl.BeginUpdate()
        Dim rootNode As New TreeNode("Registered Servers")
        rootNode.ImageIndex = 188
        rootNode.SelectedImageIndex = 188
        ' The root carries the Servers collection as its Tag; the selection code matches that type
        ' and leaves both buttons disabled for it.
        rootNode.Tag = FormMain.MainForm.ReportClient.Servers

        Dim server As Server


        If FormMain.MainForm.ReportClient.Servers.Count > 0 Then

            For Each server In FormMain.MainForm.ReportClient.Servers
                AddServer(rootNode, server)
            Next

        End If
        ' The root's children are server nodes, never a lone placeholder, so the BeforeExpand
        ' check loads nothing for it.
        rootNode.Expand()
        TreeViewControl.Nodes.Add(rootNode)
        TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' The placeholder means nothing is fetched from the server until the user expands this node.
    ''' </summary>
    Private Sub AddServer(ByRef MyRootNode As TreeNode, ByRef MyServer As Server)

        Dim serverNode As New TreeNode(MyServer.Name)
        serverNode.ImageIndex = 187
        serverNode.SelectedImageIndex = 187
        serverNode.Tag = MyServer

        Dim dummyNode As New TreeNode(DUMMY_NODE_CAPTION)
        serverNode.Nodes.Add(dummyNode)

        serverNode.Collapse()
        MyRootNode.Nodes.Add(serverNode)

    End Sub

    ''' <summary>
    ''' Appends one folder node with no placeholder; it is used after creating a folder under a
    ''' parent that is already loaded, and a new folder has no children to expand.
    ''' </summary>
    Private Sub AddFolder(ByRef MyRootNode As TreeNode, ByRef MyFolder As Folder)

        Dim folderNode As New TreeNode(MyFolder.Name)
        folderNode.ImageIndex = 0
        folderNode.SelectedImageIndex = 1
        folderNode.Tag = MyFolder
        MyRootNode.Nodes.Add(folderNode)

    End Sub

    ''' <summary>
    ''' Loads the children of a server or folder node once its placeholder is gone. For a server it
    ''' connects first if needed, adds a node with a placeholder for each Folder item, then selects
    ''' the server and sets the buttons; for a folder it only adds the child folders. A node with no
    ''' Tag, or a Tag of another type, gets nothing.
    ''' </summary>
    Private Sub AddFolders(ByVal MyParentNode As TreeNode)

        If MyParentNode.Tag Is Nothing Then

        Else

            ' The wait cursor is set on the main form, not on this dialog, and the reset at the
            ' end is skipped if an exception escapes.
            FormMain.MainForm.Cursor = Cursors.WaitCursor

            ' Select Case True runs the first Case whose condition is True; GetType Is compares
            ' exact types, so a subclass of Server or Folder matches neither case.
            Select Case True

                Case MyParentNode.Tag.GetType Is GetType(Server)

                    ' -----------------------------------------------------------------------
                    ' Add the folders by the list of servers and after charge this sub
                    ' -----------------------------------------------------------------------

                    Dim server As Server = DirectCast(MyParentNode.Tag, Server)

                    If Not server.IsConnected Then
                        Dim tmpErr As VirtualErrorInfoBase = Nothing
                        Dim credential As ICredentials = Nothing
                        ' Connects with a Nothing credential; failures come back through tmpErr
                        ' and IsConnected rather than as an exception.
                        server.Connect_OLD(credential, tmpErr)

                        ' On a failed connection with an error, the error is shown and a
                        ' placeholder is put back so the user can expand again to retry. Without
                        ' an error object the code falls through, adds nothing, and leaves the
                        ' node with no children.
                        If Not server.IsConnected Then
                            If Not tmpErr Is Nothing Then
                                MessageBox.Show(tmpErr.Description, tmpErr.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)

                                Dim dummyNode As New TreeNode(DUMMY_NODE_CAPTION)
                                MyParentNode.Nodes.Add(dummyNode)

                                Exit Select
                            End If
                        End If
                    End If


                    If server.IsConnected Then

                        If server.CatalogItems.Count > 0 Then

                            For Each catalogItemBase As Object In server.CatalogItems

                                ' -----------------------------------------------------------------------
                                ' At the moment we treat only folders. Standard report with cube decision
                                ' will be provided ad hoc at CP3P
                                ' -----------------------------------------------------------------------

                                Dim tNode As TreeNode = Nothing

                                ' Only items whose exact type is Folder become nodes; every other
                                ' catalog item is skipped.
                                If catalogItemBase.GetType Is GetType(Folder) Then

                                    tNode = New TreeNode(DirectCast(catalogItemBase, Folder).Name)
                                    tNode.ImageIndex = 0
                                    tNode.SelectedImageIndex = 1
                                    tNode.Tag = catalogItemBase
                                    MyParentNode.Nodes.Add(tNode)

                                    Dim dummyNode As New TreeNode(DUMMY_NODE_CAPTION)
                                    tNode.Nodes.Add(dummyNode)

                                End If

                            Next

                            ' If expanding here raises BeforeExpand again, the node now holds real
                            ' children or none, so the placeholder check returns without
                            ' reloading.
                            If MyParentNode.Nodes.Count > 0 Then MyParentNode.Expand()

                            Dim selectedItemText As String = ""
                            ' Selecting the server here mirrors the mouse-down handler, so the
                            ' buttons reflect the new connection even when the node was expanded
                            ' without being clicked; being connected, both buttons end up enabled.
                            TreeViewControl.SelectedNode = MyParentNode
                            mvarSelectedNode = MyParentNode
                            Select Case True
                                Case mvarSelectedNode.Tag.GetType Is GetType(Servers)

                                Case mvarSelectedNode.Tag.GetType Is GetType(Server)
                                    ButtonFolder.Enabled = DirectCast(mvarSelectedNode.Tag, Server).IsConnected
                                    ButtonOk.Enabled = DirectCast(mvarSelectedNode.Tag, Server).IsConnected
                                Case mvarSelectedNode.Tag.GetType Is GetType(Folder)
                                    ButtonFolder.Enabled = True
                                    ButtonOk.Enabled = True
                            End Select
                        End If
                    End If


                ' Folder children come from the folder's own CatalogItems with no connect step; a
                ' Nothing or empty collection adds no nodes.
                Case MyParentNode.Tag.GetType Is GetType(Folder)

                    ' -----------------------------------------------------------------------
                    ' Add the folders of standard report server
                    ' -----------------------------------------------------------------------

                    Dim cFolder As Folder = DirectCast(MyParentNode.Tag, Folder)

                    If Not cFolder.CatalogItems Is Nothing Then
                        If cFolder.CatalogItems.Count > 0 Then

                            For Each catalogItemBase As Object In cFolder.CatalogItems

                                ' -----------------------------------------------------------------------
                                ' At the moment we treat only folders. Standard report with cube decision
                                ' will be provided ad hoc at CP3P
                                ' -----------------------------------------------------------------------

                                If catalogItemBase.GetType Is GetType(Folder) Then

                                    Dim tNode As New TreeNode(DirectCast(catalogItemBase, Folder).Name)
                                    tNode.ImageIndex = 0
                                    tNode.SelectedImageIndex = 1
                                    tNode.Tag = catalogItemBase
                                    MyParentNode.Nodes.Add(tNode)

                                    Dim dummyNode As New TreeNode(DUMMY_NODE_CAPTION)
                                    tNode.Nodes.Add(dummyNode)

                                End If

                            Next

                        End If
                    End If
            End Select

            FormMain.MainForm.Cursor = Cursors.Default

        End If


    End Sub

    ''' <summary>
    ''' Returns the node only when the point lies inside the node's Bounds rectangle, which covers
    ''' its label; GetNodeAt alone would also report the node for a point elsewhere on its row, such
    ''' as the indent left of the label.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode

        Dim _treeNode As TreeNode

        _treeNode = TreeViewControl.GetNodeAt(x, y)

        ' TreeNode Contain if a node is displayed at a certain position. After we need to check
        ' if the not contained cursor in the bounds defined by the TreeNode.
        ' The bounds are relative to the TreeView, not the client area of the form. 
        If Not _treeNode Is Nothing Then

            Dim pt As New Point
            pt.X = x
            pt.Y = y
            Dim bounds As Rectangle = _treeNode.Bounds
            If bounds.Contains(pt) Then
                Return _treeNode
            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Both buttons are disabled and the selection cleared first, so a click on empty space or
    ''' outside a label leaves nothing selected and OK disabled. A server node then enables the
    ''' buttons only when connected, a folder node enables both, and the root enables neither.
    ''' </summary>
    Private Sub OnTreeViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown

        ButtonFolder.Enabled = False
        ButtonOk.Enabled = False

        If Not mvarSelectedNode Is Nothing Then mvarSelectedNode = Nothing

        ' -----------------------------------------------------------------------
        ' System.Windows.Forms.TreeView.GetNodeAt take
        ' point coordinates are relative to the top-left corner of the control itself
        ' -----------------------------------------------------------------------

        Dim tNode As TreeNode = NodeHitTest(e.X, e.Y)

        If tNode Is Nothing Then Exit Sub
        ' Placeholder nodes have no Tag, so clicking one leaves nothing selected.
        If tNode.Tag Is Nothing Then Exit Sub

        TreeViewControl.SelectedNode = tNode
        mvarSelectedNode = tNode

        Select Case True

            Case mvarSelectedNode.Tag.GetType Is GetType(Servers)

            Case mvarSelectedNode.Tag.GetType Is GetType(Server)
                ButtonFolder.Enabled = DirectCast(mvarSelectedNode.Tag, Server).IsConnected
                ButtonOk.Enabled = DirectCast(mvarSelectedNode.Tag, Server).IsConnected

            Case mvarSelectedNode.Tag.GetType Is GetType(Folder)
                ButtonFolder.Enabled = True
                ButtonOk.Enabled = True

        End Select

    End Sub
    ''' <summary>
    ''' Replaces the placeholder with real children the first time a node expands; a node whose
    ''' children are anything other than a single placeholder returns at once, so folders are never
    ''' loaded twice.
    ''' </summary>
    Private Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand

        Dim tNode As TreeNode = e.Node
        If tNode Is Nothing Then
        Else

            If tNode.GetNodeCount(False) <> 1 Or tNode.Nodes(0).Text <> DUMMY_NODE_CAPTION Then Exit Sub

            tNode.Nodes.Clear()

            AddFolders(tNode)

        End If

    End Sub

    ''' <summary>
    ''' After expanding, a node that still holds only the placeholder, as after a failed connection,
    ''' is collapsed again so it looks unloaded and can be retried.
    ''' </summary>
    Private Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand

        Dim tNode As TreeNode = e.Node
        tNode = e.Node
        If tNode Is Nothing Then
        Else

            If tNode.GetNodeCount(False) = 1 AndAlso tNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then

                tNode.Collapse()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Hide rather than Close keeps the form and its selection alive for the caller to read
    ''' DialogOk and SelectedItem.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Asks for a name and description through DialogFolder, creates the folder on the report
    ''' server under the selected server's root or the selected folder's path, then records it in
    ''' the parent's CatalogItems and in the tree.
    ''' </summary>
    Private Sub ButtonFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonFolder.Click

        Dim itemName As String = ""
        Dim itemLocation As String = ""

        If mvarSelectedNode Is Nothing Then
        Else

            ' Any exception in creating the folder is caught and shown in a message, and the tree
            ' is left as it is.
            If mvarSelectedNode.Tag Is Nothing Then Exit Sub

            Dim dialog As New DialogFolder
            dialog.ShowDialog(FormMain.MainForm)
            If dialog.DialogOk Then
                itemName = dialog.ItemName
                itemLocation = dialog.ItemLocation
            End If
            ' The dialog was shown with the main form as owner, so it is detached from that form's
            ' owned forms before being disposed.
            FormMain.MainForm.RemoveOwnedForm(dialog)
            dialog.Dispose()
            dialog = Nothing

            ' A cancelled dialog leaves itemName empty, and an empty name also stops here.
            If itemName = "" Then Exit Sub

            Try
                ' props(0) declares a one-element array, upper bound 0, holding the Description
                ' property.
                Dim props(0) As GarroTix.ReportingServices.ReportingServices2005.Property
                Dim prop As New GarroTix.ReportingServices.ReportingServices2005.Property

                prop.Name = "Description"
                ' The location text from the dialog becomes the folder's Description; the variable
                ' is then reused for the parent path.
                prop.Value = itemLocation
                props(0) = prop

                Dim server As Server = Nothing
                Select Case True
                    Case mvarSelectedNode.Tag.GetType Is GetType(Server)
                        server = DirectCast(mvarSelectedNode.Tag, Server)
                        ' A server node creates at the catalog root "/"; a folder node uses its
                        ' catalog item's path. With the root node selected the Tag is Servers,
                        ' server stays Nothing and the method exits.
                        itemLocation = "/"
                    Case mvarSelectedNode.Tag.GetType Is GetType(Folder)
                        server = DirectCast(mvarSelectedNode.Tag, Folder).Server
                        itemLocation = DirectCast(mvarSelectedNode.Tag, Folder).CatalogItem.Path
                End Select

                If server Is Nothing Then Exit Sub

                If itemLocation = "" Then Exit Sub

                server.CreateFolder(itemName, itemLocation, props)

                ' The new item is looked up by name on the parent object and added to its
                ' CatalogItems unless already there, so later loads from that collection include
                ' it.
                Dim catalogItemBase As CatalogItem = Nothing
                Select Case True
                    Case mvarSelectedNode.Tag.GetType Is GetType(Server)
                        catalogItemBase = DirectCast(mvarSelectedNode.Tag, Server).GetCatalogItemByName(itemName)
                    Case mvarSelectedNode.Tag.GetType Is GetType(Folder)
                        catalogItemBase = DirectCast(mvarSelectedNode.Tag, Folder).GetCatalogItemByName(itemName)
                End Select

                If catalogItemBase Is Nothing Then Exit Sub

                Select Case True
                    Case mvarSelectedNode.Tag.GetType Is GetType(Server)
                        If Not DirectCast(mvarSelectedNode.Tag, Server).CatalogItems.Contains(catalogItemBase) Then DirectCast(mvarSelectedNode.Tag, Server).CatalogItems.Add(catalogItemBase)
                    Case mvarSelectedNode.Tag.GetType Is GetType(Folder)
                        If Not DirectCast(mvarSelectedNode.Tag, Folder).CatalogItems.Contains(catalogItemBase) Then DirectCast(mvarSelectedNode.Tag, Folder).CatalogItems.Add(catalogItemBase)
                End Select

                ' If the parent was never expanded, its placeholder is replaced by a full load
                ' that now includes the new folder; otherwise only the new node is appended, so
                ' loaded siblings are not duplicated.
                If mvarSelectedNode.GetNodeCount(False) = 1 Then
                    If mvarSelectedNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then

                        mvarSelectedNode.Nodes.Clear()

                        AddFolders(mvarSelectedNode)

                        Exit Sub

                    End If
                End If

                AddFolder(mvarSelectedNode, catalogItemBase)

            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Resources.CubePlayerLocalization.ELEMENT_NEW_FOLDER, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' True only after the user pressed OK.
    ''' </summary>
    ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Returns the selected node's Tag: the Servers collection for the root, a Server or a Folder,
    ''' or Nothing when no node is selected.
    ''' </summary>
    ReadOnly Property SelectedItem() As Object

        Get
            If mvarSelectedNode Is Nothing Then Return Nothing
            If mvarSelectedNode.Tag Is Nothing Then Return Nothing
            Return mvarSelectedNode.Tag
        End Get

    End Property

End Class
End Namespace
