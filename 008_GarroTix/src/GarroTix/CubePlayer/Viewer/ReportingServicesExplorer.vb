' Shows a tree of registered report servers with their folders and reports, and turns the node
' under the mouse into context-menu actions: register, connect, disconnect, create folders,
' delete, open a report viewer, or run a dataset's MDX. The root node's Tag is the report client's
' Servers collection, and every other node's Tag is the object-model item it stands for.
' Mouse-down reads the exact type of that Tag to enable menu items, and each handler checks the
' Tag again before acting. Folder contents load lazily, when a node whose only child is the
' placeholder caption is about to expand. Running a dataset opens an ADOMD connection, writes
' prompted parameter values into the MDX text, checks the cellset shape, writes an editor file
' into a newly created workspace solution and opens a docked results window for it, all through
' the shared main form.
Imports GarroTix.Connectors.MSOlap80.ADOMD
Imports GarroTix.Connectors.MSOlap80.ADOMD.Constants
Imports GarroTix.Connectors.MSOlap80.ADOMD.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.ctl.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.ADOMD.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Core.Data.Helpers
Imports GarroTix.CubePlayer
Imports Microsoft.AnalysisServices.AdomdClient

Namespace GarroTix.CubePlayer.Viewer
Public Class ReportingServicesExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region " Private fields "
    ''' <summary>
    ''' Used both as the catalog root path and as the separator that GetCleanPath puts between a
    ''' parent path and an item name.
    ''' </summary>
    Private Const Root As String = "/"
    ''' <summary>
    ''' Caption of the placeholder child that marks a node whose real children are not loaded yet.
    ''' BeforeExpand, AfterExpand, NewFolder and Refresh all recognise an unloaded node by exactly
    ''' one child with this text, so a real item with this exact name would be taken for the
    ''' placeholder.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    Private mvarFindNode As TreeNode
    ''' <summary>
    ''' Report remembered by Copy. Mouse-down enables Paste on server and report nodes only while
    ''' this is set, and Paste sets it back to Nothing.
    ''' </summary>
    Private source As ReportingServices.ObjectModel.Report = Nothing
#End Region

    Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.mvarSelectedNode = Nothing
        Me.mvarFindNode = Nothing

        ' The tooltip helper is bound to the native handle of the inner tree control, so it can
        ' only be created after InitializeComponent has built that control.
        Me.mvarTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32(), _
                                            "", True, 1000, True, _
                                            SystemColors.InactiveCaptionText, Color.Black)

        ' The Connect item's click is wired with AddHandler rather than a Handles clause.
        ' OnMenuRefresh and ExecuteEX also call OnMenuConnect directly, and both have the server
        ' node selected at the time of the call.
        AddHandler Me.MenuConnect.Click, AddressOf Me.OnMenuConnect

    End Sub

#Region " Control state management "

    Friend Sub ResetLocalization()
        ' Captions come from the localisation resources. If a lookup throws, the assignments after
        ' it are skipped and those items keep their current text, with no error raised.
        Try
            Me.MenuRegister.Text = My.Resources.CubePlayerLocalization.MENU_REGISTER_NEW_SERVER
            Me.MenuUnregister.Text = My.Resources.CubePlayerLocalization.MENU_UNREGISTER_SERVER
            Me.MenuConnect.Text = My.Resources.CubePlayerLocalization.MENU_CONNECT
            Me.MenuDisconnect.Text = My.Resources.CubePlayerLocalization.MENU_DISCONNECT
            Me.MenuNewFolder.Text = My.Resources.CubePlayerLocalization.MENU_NEW_FOLDER
            Me.MenuViewReport.Text = My.Resources.CubePlayerLocalization.MENU_VIEW_REPORT
            Me.MenuExecute.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            Me.MenuCopy.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_COPY
            Me.MenuPaste.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_PASTE
            Me.MenuEdit.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_EDIT
            Me.MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            Me.MenuRefresh.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REFRESH
            Me.MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the report client's registered servers and resets the context
    ''' menu. RegisterNewServer uses it to show a newly registered server.
    ''' </summary>
    Friend Sub InitialiseControlState()
        Me.MenuRegister.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(187)
        Me.MenuNewFolder.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(0)
        Me.MenuExecute.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(106)
        Me.MenuCopy.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(24)
        Me.MenuPaste.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(25)
        Me.MenuDelete.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(28)
        Me.MenuRefresh.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(29)
        Me.MenuProperties.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(30)
        ' Every item starts disabled, and mouse-down enables the ones that fit the clicked node.
        Me.MenuRegister.Enabled = False
        Me.MenuUnregister.Enabled = False
        Me.MenuConnect.Enabled = False
        Me.MenuDisconnect.Enabled = False
        Me.MenuNewFolder.Enabled = False
        Me.MenuViewReport.Enabled = False
        Me.MenuExecute.Enabled = False
        Me.MenuCopy.Enabled = False
        Me.MenuPaste.Enabled = False
        Me.MenuEdit.Enabled = False
        Me.MenuDelete.Enabled = False
        Me.MenuRefresh.Enabled = False
        Me.MenuProperties.Enabled = False
        Me.TreeViewControl.ImageList = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16

        ' The old nodes, their expansion state and any loaded folder contents are discarded.
        ' BeginUpdate holds repainting until the new root is in place.
        Me.TreeViewControl.Nodes.Clear()
        Me.TreeViewControl.BeginUpdate()

        Dim MyRootNode As New TreeNode(My.Resources.ControlStrings.STR_WORKSPACE_EXPLORER_REGISTERED_SERVERS)
        MyRootNode.ImageIndex = 188
        MyRootNode.SelectedImageIndex = 188
        ' The root's Tag is the Servers collection itself. Mouse-down recognises the root by this
        ' exact type and enables only Register for it. OnMenuRegister adds the new server node
        ' under the selected node, which is therefore this root.
        MyRootNode.Tag = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ReportClient.Servers
        If GarroTix.CubePlayer.Viewer.FormMain.MainForm.ReportClient.Servers.Count > 0 Then
            For Each MyServer As ReportingServices.ObjectModel.Server In GarroTix.CubePlayer.Viewer.FormMain.MainForm.ReportClient.Servers
                Me.AddServer(MyRootNode, MyServer)
            Next
        End If
        ' The root is expanded before it is added, so the server list is already open on first
        ' display.
        MyRootNode.Expand()
        Me.TreeViewControl.Nodes.Add(MyRootNode)
        Me.TreeViewControl.EndUpdate()
    End Sub

#End Region

    ''' <summary>
    ''' Registers a server without needing a tree selection. It prompts for a name and a location
    ''' and registers them with the report client. On success with a returned server it rebuilds the
    ''' whole tree rather than inserting a single node.
    ''' </summary>
    Friend Sub RegisterNewServer()
        Dim MyStringName As String = ""
        Dim MyStringLocation As String = ""

        Dim MyForm As DialogRegisterServer = New DialogRegisterServer()
        MyForm.ShowDialog(FormMain.MainForm)
        If MyForm.DialogOk Then
            MyStringName = MyForm.ItemName
            MyStringLocation = MyForm.ItemLocation
        End If
        ' The dialog is detached from the main form and disposed before its values are used, so
        ' only the two strings copied above outlive it.
        FormMain.MainForm.RemoveOwnedForm(MyForm)
        MyForm.Dispose()
        MyForm = Nothing

        ' Cancelling leaves both strings empty, and so does confirming with a blank field; either
        ' case jumps to the end without calling the client.
        If MyStringName = "" Then GoTo Cleanup
        If MyStringLocation = "" Then GoTo Cleanup

        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyResult As Boolean = False
        Dim MyServer As ReportingServices.ObjectModel.Server = Nothing
        ' RegisterCategory returns the new server and any error through its arguments and reports
        ' success as its return value. MyError is not shown to the user here.
        MyResult = FormMain.MainForm.ReportClient.RegisterCategory(MyServer, MyStringName, MyStringLocation, MyError)
        If MyResult Then
            If Not MyServer Is Nothing Then
                Me.InitialiseControlState()
            End If
        End If
Cleanup:

    End Sub

#Region " Private implementation "

    ''' <summary>
    ''' Adds one server node, with image 187 for both normal and selected state and the Server
    ''' object as Tag. No placeholder child is added here.
    ''' </summary>
    Private Sub AddServer(ByRef MyRootNode As TreeNode, _
                            ByRef MyServer As ReportingServices.ObjectModel.Server)
        Dim NewNode As New TreeNode(MyServer.Name)
        NewNode.ImageIndex = 187
        NewNode.SelectedImageIndex = 187
        NewNode.Tag = MyServer
        MyRootNode.Nodes.Add(NewNode)
    End Sub

    ''' <summary>
    ''' Adds a folder node that changes from image 0 to image 1 when selected. Its Tag is the Folder
    ''' object, which mouse-down, NewFolder, Refresh and Delete read for its server and catalog
    ''' path.
    ''' </summary>
    Private Sub AddFolder(ByRef MyRootNode As TreeNode, _
                            ByRef MyFolder As ReportingServices.ObjectModel.Folder)
        Dim NewNode As New TreeNode(MyFolder.Name)
        NewNode.ImageIndex = 0
        NewNode.SelectedImageIndex = 1
        NewNode.Tag = MyFolder
        MyRootNode.Nodes.Add(NewNode)
    End Sub

    ''' <summary>
    ''' Joins a catalog path and an item name with exactly one slash. For MyPath "/" and MyItem
    ''' "Sales" the result is "/Sales", and for "/Finance" and "Q1" it is "/Finance/Q1". Without the
    ''' root test the first case would give "//Sales".
    ''' </summary>
    Private Function GetCleanPath(ByVal MyPath As String, ByVal MyItem As String) As String
        Dim MyReturn As String = ""
        If MyPath = Root Then
            MyReturn = Root & MyItem
        Else
            MyReturn = MyPath & Root & MyItem
        End If
        Return MyReturn
    End Function

#End Region

#Region " Event handlers "

    ''' <summary>
    ''' Double-click clears the menus and the highlight the same way mouse-down does and selects the
    ''' hit node. For a server node it then runs OnMenuRefresh, which clears the server's cached
    ''' catalog and runs OnMenuConnect.
    ''' </summary>
    Private Sub OnTreeViewControlMouseDoubleClick1(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDoubleClick

        Me.MenuRegister.Enabled = False
        Me.MenuUnregister.Enabled = False
        Me.MenuConnect.Enabled = False
        Me.MenuDisconnect.Enabled = False
        Me.MenuNewFolder.Enabled = False
        Me.MenuViewReport.Enabled = False
        Me.MenuExecute.Enabled = False
        Me.MenuCopy.Enabled = False
        Me.MenuPaste.Enabled = False
        Me.MenuDelete.Enabled = False
        Me.MenuRefresh.Enabled = False
        Me.MenuProperties.Enabled = False
        Me.MenuEdit.Enabled = False

        ' The previous highlight is painted back to the tree's own colours and forgotten. A click
        ' on empty space or on a node without a Tag therefore leaves nothing selected.
        If Not Me.mvarSelectedNode Is Nothing Then
            Me.mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            Me.mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
            Me.mvarSelectedNode = Nothing
        End If

        Dim MySelectedNode As TreeNode = NodeHitTest(e.X, e.Y)

        If MySelectedNode Is Nothing Then
            Me.PaintSelectedNode()
        ElseIf MySelectedNode.Tag Is Nothing Then
            Me.PaintSelectedNode()
        Else
            Me.TreeViewControl.SelectedNode = MySelectedNode
            Me.mvarSelectedNode = MySelectedNode
            Me.PaintSelectedNode()

            Const Server As Boolean = True
            ' Select Case True runs the first Case whose expression is True. TypeOf also matches
            ' types derived from Server, unlike the exact GetType comparisons used in mouse-down.
            Select Case Server
                Case TypeOf Me.SelectedNode.Tag Is ReportingServices.ObjectModel.Server
                    Me.OnMenuRefresh(sender, e)
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Mouse-down decides the whole context menu. All items are disabled first and then re-enabled
    ''' from the exact type of the hit node's Tag, so the popup shown on mouse-up always matches the
    ''' node under the cursor.
    ''' </summary>
    Private Sub OnTreeViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown

        Me.MenuRegister.Enabled = False
        Me.MenuUnregister.Enabled = False
        Me.MenuConnect.Enabled = False
        Me.MenuDisconnect.Enabled = False
        Me.MenuNewFolder.Enabled = False
        Me.MenuViewReport.Enabled = False
        Me.MenuExecute.Enabled = False
        Me.MenuCopy.Enabled = False
        Me.MenuPaste.Enabled = False
        Me.MenuDelete.Enabled = False
        Me.MenuRefresh.Enabled = False
        Me.MenuProperties.Enabled = False
        Me.MenuEdit.Enabled = False

        If Not Me.mvarSelectedNode Is Nothing Then
            Me.mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            Me.mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
            Me.mvarSelectedNode = Nothing
        End If

        ' NodeHitTest gives the node at the click point, or Nothing for empty space. Nodes without
        ' a Tag, such as the placeholder, are handled like empty space.
        Dim MySelectedNode As TreeNode = NodeHitTest(e.X, e.Y)

        If MySelectedNode Is Nothing Then
            Me.PaintSelectedNode()
        ElseIf MySelectedNode.Tag Is Nothing Then
            Me.PaintSelectedNode()
        Else
            Me.TreeViewControl.SelectedNode = MySelectedNode
            Me.mvarSelectedNode = MySelectedNode
            Me.PaintSelectedNode()

            Const Server As Boolean = True
            Select Case Server
                ' Types are compared exactly, so a subclass of a listed type matches no Case and
                ' leaves every item disabled. VB cases do not fall through, so an empty Case below
                ' also ends the search with nothing enabled.
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Servers)
                    Me.MenuRegister.Enabled = True
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server)
                    Me.MenuUnregister.Enabled = True
                    ' Connect and Disconnect are offered on opposite values of IsConnected. New
                    ' Folder and Refresh are offered only while the server is connected.
                    Me.MenuConnect.Enabled = Not DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).IsConnected
                    Me.MenuDisconnect.Enabled = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).IsConnected
                    Me.MenuNewFolder.Enabled = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).IsConnected
                    Me.MenuRefresh.Enabled = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).IsConnected
                    Me.MenuProperties.Enabled = True
                    ' Paste becomes available here and on report nodes only after Copy has stored
                    ' a report in source.
                    Me.MenuPaste.Enabled = Not Me.source Is Nothing

                    Dim MyServer As ReportingServices.ObjectModel.Server = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server)
                    ' Editing the server's name and URL is offered only while the server is
                    ' disconnected.
                    If Not MyServer.IsConnected Then
                        Me.MenuEdit.Enabled = True
                    End If

                ' Data source nodes get no menu items.
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.DataSource)
                ' Folder nodes allow New Folder, Delete and Refresh without any check of their
                ' server's connection.
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                    Me.MenuNewFolder.Enabled = True
                    Me.MenuDelete.Enabled = True
                    Me.MenuRefresh.Enabled = True
                ' A report can be opened in the viewer, copied for a later Paste, deleted or
                ' refreshed. Execute is not enabled for it here, although OnMenuExecute also
                ' accepts a report.
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Report)
                    Me.MenuViewReport.Enabled = True
                    Me.MenuCopy.Enabled = True
                    Me.MenuDelete.Enabled = True
                    Me.MenuRefresh.Enabled = True
                    Me.MenuPaste.Enabled = Not Me.source Is Nothing
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportDataSources)
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportDataSource)
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportDataSets)
                ' Among the dataset-related nodes, only a single ReportDataSet enables Execute,
                ' which sends it to the ReportDataSet overload of Execute.
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportDataSet)
                    Me.MenuExecute.Enabled = True
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportParameters)
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportParameter)
            End Select

        End If

    End Sub

    ''' <summary>
    ''' The popup appears only for the right button and only when it has items. It opens at the
    ''' click point, converted from tree coordinates to screen coordinates.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If Me.PopupMenu.Items.Count > 0 Then

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim point As New Point(e.X, e.Y)
                Me.PopupMenu.Show(Me.TreeViewControl.PointToScreen(point))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Lazy loading: a node is filled only when its sole child is the placeholder. Any other node,
    ''' whether already loaded or without children, expands as it is.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)

        Dim ExpandingNode As TreeNode = e.Node

        If ExpandingNode Is Nothing Then Exit Sub

        If (ExpandingNode.GetNodeCount(False) <> 1) OrElse (ExpandingNode.Nodes(0).Text <> DUMMY_NODE_CAPTION) Then

            Exit Sub

        End If

        ' The placeholder is removed before loading so it never sits next to the real children.
        ExpandingNode.Nodes.Clear()

        Me.AddFoldersandReports(ExpandingNode)

    End Sub

    ''' <summary>
    ''' If the node still holds only the placeholder after expanding, it is collapsed again so the
    ''' placeholder text is never left showing as an item.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand

        Dim ExpandedNode As TreeNode = e.Node

        ExpandedNode = e.Node

        If ExpandedNode Is Nothing Then Exit Sub

        If (ExpandedNode.GetNodeCount(False) = 1) AndAlso (ExpandedNode.Nodes(0).Text = DUMMY_NODE_CAPTION) Then
            ExpandedNode.Collapse()
        End If

    End Sub

    ''' <summary>
    ''' Only left-button drags of report nodes start drag-and-drop. Every other node type, and nodes
    ''' without a Tag, are ignored.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        If e.Item.GetType Is GetType(TreeNode) Then
            Dim MyNode As TreeNode = e.Item
            Dim MyItem As Object = MyNode.Tag
            If MyItem Is Nothing Then Exit Sub
            Select Case True
                Case MyItem.GetType() Is GetType(ReportingServices.ObjectModel.Report)
                    Dim MyObject As DataObject = New DataObject()
                    Dim MyAllowedEffects As DragDropEffects = DragDropEffects.Copy
                    ' The report is stored under its own Type as the data format, so a drop target
                    ' has to ask the DataObject for that same Type to get the Report back. Copy is
                    ' the only effect offered.
                    MyObject.SetData(MyItem.GetType(), MyItem)
                    Me.TreeViewControl.DoDragDrop(MyObject, MyAllowedEffects)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Register on the root node. It uses the same prompt and registration as RegisterNewServer,
    ''' but on success it adds only the new server's node under the selected node and expands it,
    ''' leaving the rest of the tree as it is.
    ''' </summary>
    Private Sub OnMenuRegister(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRegister.Click

        If Me.SelectedNode Is Nothing Then Exit Sub

        Dim MyStringName As String = ""
        Dim MyStringLocation As String = ""
        Dim MyForm As DialogRegisterServer = New DialogRegisterServer()
        MyForm.ShowDialog(FormMain.MainForm)
        If MyForm.DialogOk Then
            MyStringName = MyForm.ItemName
            MyStringLocation = MyForm.ItemLocation
        End If
        FormMain.MainForm.RemoveOwnedForm(MyForm)
        MyForm.Dispose()
        MyForm = Nothing

        If MyStringName = "" Then Exit Sub
        If MyStringLocation = "" Then Exit Sub
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyResult As Boolean = False
        Dim MyServer As ReportingServices.ObjectModel.Server = Nothing
        MyResult = FormMain.MainForm.ReportClient.RegisterCategory(MyServer, MyStringName, MyStringLocation, MyError)
        If MyResult Then
            If Not MyServer Is Nothing Then
                ' Mouse-down enables Register only for the root, so the selected node here is the
                ' root.
                Me.AddServer(Me.SelectedNode, MyServer)
                Me.SelectedNode.Expand()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Disconnect first hides every open docked document whose Tag is a Report of this server. It
    ''' then disconnects the server and drops its child nodes.
    ''' </summary>
    Private Sub OnMenuDisconnect(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDisconnect.Click
        If Me.SelectedNode Is Nothing Then Exit Sub
        If Me.SelectedNode.Tag Is Nothing Then Exit Sub
        If Not Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server) Then Exit Sub

        Dim MyDockItemList As New System.Collections.ArrayList
        Dim MyTempForm As DockingManager.DockContent = Nothing
        Dim MyReport As GarroTix.ReportingServices.ObjectModel.Report = Nothing
        Dim MyServer As GarroTix.ReportingServices.ObjectModel.Server = CType(Me.SelectedNode.Tag, GarroTix.ReportingServices.ObjectModel.Server)

        Try

            ' The empty branches cover the cases with no active document or no documents at all,
            ' where there is nothing to scan.
            If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then 'if reportviever is not open
            ElseIf FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then 'if reportviever is not open
            Else
                For Each MyTempForm In FormMain.MainForm.DockingManager.Documents

                    If Not MyTempForm.Tag Is Nothing Then
                        If MyTempForm.Tag.GetType Is GetType(GarroTix.ReportingServices.ObjectModel.Report) Then
                            MyReport = CType(MyTempForm.Tag, GarroTix.ReportingServices.ObjectModel.Report)
                            ' Reports are matched to this server by name only, using a
                            ' case-sensitive Equals, so "Prod" and "prod" count as different
                            ' servers.
                            Dim MySameServer As Boolean = MyReport.Server.Name.Equals(MyServer.Name)

                            If MySameServer = True Then
                                MyDockItemList.Add(MyTempForm)
                            End If
                        End If
                    End If

                Next

                ' Matches are collected during the scan and hidden in a second pass, after the
                ' enumeration of Documents has finished. Hide is used, not Close.
                If MyDockItemList.Count > 0 Then
                    Dim Item As DockingManager.DockContent = Nothing
                    For Each Item In MyDockItemList
                        Item.Hide()
                    Next
                End If
            End If

        Catch ex As Exception

        End Try

        ' A separate Try lets the disconnect still run when the document scan fails. Child nodes
        ' are cleared only if Disconnect returns without throwing, and errors from either block
        ' are dropped.
        Try
            MyServer.Disconnect()
            Me.SelectedNode.Nodes.Clear()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Creates a catalog folder under a server root or under another folder. The Desktop_Viewer
    ''' edition gets a restriction message before any dialog appears.
    ''' </summary>
    Private Sub OnMenuNewFolder(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewFolder.Click

        If FormMain.MainForm.ProductEdition = Common.Licensing.License.ProductLevelEnum.Desktop_Viewer Then
            FormMain.MainForm.EditionRestrictionMessasge("RONewFolder")

            Exit Sub
        End If

        Dim MyName As String = ""
        Dim MyDescription As String = ""
        Dim MyLocation As String = ""
        If Me.SelectedNode Is Nothing Then Exit Sub
        If Me.SelectedNode.Tag Is Nothing Then Exit Sub

        Dim MyForm As DialogFolder = New DialogFolder()
        MyForm.ShowDialog(FormMain.MainForm)
        If MyForm.DialogOk Then
            MyName = MyForm.ItemName
            ' The dialog's second field becomes the folder's Description property, not a location.
            MyDescription = MyForm.ItemLocation
        End If
        FormMain.MainForm.RemoveOwnedForm(MyForm)
        MyForm.Dispose()
        MyForm = Nothing
        If MyName = "" Then Exit Sub

        ' Any error from the server or the lookups below is shown in a message, and the tree stays
        ' as it was.
        Try

            ' A one-element Property array carries the description to CreateFolder.
            Dim MyProperties(0) As ReportingServices.ReportingServices2005.Property
            Dim MyProperty As New ReportingServices.ReportingServices2005.Property
            MyProperty.Name = "Description"
            MyProperty.Value = MyDescription
            MyProperties(0) = MyProperty

            Dim MyServer As ReportingServices.ObjectModel.Server = Nothing

            ' The parent location is "/" for a server node and the folder's catalog path for a
            ' folder node. Any other Tag leaves MyServer as Nothing and the method ends silently
            ' below.
            Select Case True
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server)
                    MyServer = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server)
                    MyLocation = "/"
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                    MyServer = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).Server
                    MyLocation = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).CatalogItem.Path
            End Select

            If MyServer Is Nothing Then Exit Sub
            If MyLocation = "" Then Exit Sub

            ' The folder is created on the server first. The local object model and the tree are
            ' updated only afterwards, by looking the new item up by name in its parent.
            MyServer.CreateFolder(MyName, MyLocation, MyProperties)

            Dim MyFolder As ReportingServices.ObjectModel.CatalogItem = Nothing

            Select Case True
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server)
                    MyFolder = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).GetCatalogItemByName(MyName)
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                    MyFolder = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).GetCatalogItemByName(MyName)
            End Select


            If MyFolder Is Nothing Then Exit Sub

            ' The item is added to the parent's CatalogItems only if it is not already there, so
            ' the collection never holds it twice.
            Select Case True
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server)
                    If Not DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).CatalogItems.Contains(MyFolder) Then
                        DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server).CatalogItems.Add(MyFolder)
                    End If
                Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                    If Not DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).CatalogItems.Contains(MyFolder) Then
                        DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).CatalogItems.Add(MyFolder)
                    End If
            End Select

            ' A parent that was never expanded still holds only the placeholder. In that case the
            ' whole level is loaded through AddFoldersandReports, which covers the new folder, and
            ' the single-node insert below is skipped.
            If Me.SelectedNode.GetNodeCount(False) = 1 Then
                If Me.SelectedNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                    Me.SelectedNode.Nodes.Clear()
                    Me.AddFoldersandReports(Me.SelectedNode)
                    Exit Sub
                End If
            End If

            ' DirectCast requires the looked-up catalog item to be a Folder. Otherwise it throws,
            ' and the catch shows the message under the new-folder caption.
            Me.AddFolder(Me.SelectedNode, DirectCast(MyFolder, ReportingServices.ObjectModel.Folder))
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.CubePlayerLocalization.ELEMENT_NEW_FOLDER, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Unregister first calls the Disconnect handler directly, which also hides this server's open
    ''' reports. It then removes the registration from the report client.
    ''' </summary>
    Private Sub OnMenuUnregister(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuUnregister.Click
        If Me.SelectedNode Is Nothing Then Exit Sub
        If Me.SelectedNode.Tag Is Nothing Then Exit Sub
        If Not Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server) Then Exit Sub
        Try
            Dim MyError As VirtualErrorInfoBase = Nothing
            Dim MyResult As Boolean = False
            Dim MyServer As ReportingServices.ObjectModel.Server = _
                DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server)

            Me.OnMenuDisconnect(Nothing, EventArgs.Empty)

            MyResult = FormMain.MainForm.ReportClient.UnRegisterCategory(MyServer, MyError)
            If MyResult Then
                ' The node leaves the tree only if UnRegisterCategory succeeds. Clearing
                ' mvarSelectedNode stops later mouse handling from repainting a removed node.
                Me.SelectedNode.Remove()
                Me.mvarSelectedNode = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Execute runs either a Report, meaning all of its datasets, or a single ReportDataSet. Any
    ''' other Tag is ignored.
    ''' </summary>
    Public Sub OnMenuExecute(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExecute.Click

        If Me.SelectedNode Is Nothing Then Exit Sub
        If Me.SelectedNode.Tag Is Nothing Then Exit Sub
        Const X As Boolean = True

        Select Case X
            Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Report)
                Me.Execute(CType(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Report))
            Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.ReportDataSet)
                Me.Execute(CType(Me.SelectedNode.Tag, ReportingServices.ObjectModel.ReportDataSet))
        End Select
    End Sub

    ''' <summary>
    ''' Opens a docked report viewer for the given report and renders it immediately. ExecuteEX
    ''' builds its viewer the same way.
    ''' </summary>
    Friend Sub OnNewWindow(ByRef MyReport As ReportingServices.ObjectModel.Report)

        Try

            Dim MyViewer As New FormReportViewer(MyReport)
            ' IsTabChecking stays True while the window is created, docked and shown, and is reset
            ' after the other docked contents have been hidden.
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = True
            ' Tab titles are limited to 35 characters. A 40-character name becomes its first 35
            ' characters plus "...", 38 characters in all, and a name of 35 characters or fewer is
            ' used as it is.
            If MyReport.Name.Length > 35 Then
                MyViewer.Text = MyReport.Name.Substring(0, System.Math.Min(35, MyReport.Name.Length)) & "..."
            Else
                MyViewer.Text = MyReport.Name
            End If

            MyViewer.TabText = MyViewer.Text
            MyViewer.DockAreas = GarroTix.DockingManager.DockAreas.Document
            MyViewer.DockPadding.All = 0
            MyViewer.CloseButton = True
            MyViewer.HideOnClose = False
            MyViewer.DockPanel = GarroTix.CubePlayer.Viewer.FormMain.MainForm.DockingManager
            ' The report is stored in the window's Tag, which is how OnMenuDisconnect finds a
            ' server's open viewers.
            MyViewer.Tag = MyReport
            MyViewer.Show()

            ' The server, database and cube panels are filled only by the query windows that
            ' Execute opens, so they are blanked for a report viewer.
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = ""
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = ""
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = ""

            GarroTix.CubePlayer.Viewer.FormMain.MainForm.HideAllDockingContents()
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = False
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Refresh()
            ' DoEvents lets the main form repaint before the blocking ExecuteReport call, and the
            ' wait cursor shows while that call runs.
            Application.DoEvents()
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.WaitCursor
            MyViewer.ExecuteReport()
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
        Catch ex As Exception
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
        End Try

        ' The cursor is reset again after the Try, so it ends as Default whether ExecuteReport
        ' succeeded or threw.
        FormMain.MainForm.Cursor = Cursors.Default
    End Sub

    Private Sub OnMenuViewReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewReport.Click
        Me.ExecuteEX()
    End Sub

    ''' <summary>
    ''' With no argument, the selected node must be a Report. When a Report is passed in, the
    ''' selection is not consulted, so a report that has no node in the tree can be opened.
    ''' </summary>
    Public Sub ExecuteEX(Optional ByVal r As GarroTix.ReportingServices.ObjectModel.Report = Nothing)
        If r Is Nothing Then
            If Me.SelectedNode Is Nothing Then Exit Sub
            If Me.SelectedNode.Tag Is Nothing Then Exit Sub
            If Not Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Report) Then Exit Sub
        End If

        Try

            Dim MyReport As ReportingServices.ObjectModel.Report


            If r Is Nothing Then
                MyReport = CType(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Report)
            Else
                ' A report without a server URL is tied to a registered server. The first
                ' top-level server node whose name matches, ignoring case, is connected if needed
                ' and then replaces the report's own Server object.
                If String.IsNullOrEmpty(r.ServerUrl) Then
                    Dim srv As GarroTix.ReportingServices.ObjectModel.Server = Nothing

                    For Each itemNodeL1 As TreeNode In TreeViewControl.Nodes.Item(0).Nodes

                        ' The type is compared by its full name string rather than with GetType,
                        ' so only a Tag whose type has exactly this name counts as a server.
                        If itemNodeL1.Tag.GetType().FullName = "GarroTix.ReportingServices.ObjectModel.Server" Then
                            Dim currSrv As GarroTix.ReportingServices.ObjectModel.Server = CType(itemNodeL1.Tag, GarroTix.ReportingServices.ObjectModel.Server)
                            If currSrv.Name.ToLower = r.Server.Name.ToLower Then
                                If Not currSrv.IsConnected Then
                                    ' The matching node is selected in both the tree control and
                                    ' mvarSelectedNode before OnMenuConnect is called, the same
                                    ' state a user click on that node leaves.
                                    TreeViewControl.SelectedNode = itemNodeL1
                                    mvarSelectedNode = itemNodeL1
                                    OnMenuConnect(Nothing, EventArgs.Empty)
                                End If

                                srv = currSrv

                                Exit For
                            End If

                        End If
                    Next

                    ' Without a matching registration the report keeps its own Server object,
                    ' which is connected with two Nothing arguments if it is not yet connected.
                    If Not srv Is Nothing Then
                        r.Server = srv
                    Else
                        If Not r.Server.IsConnected Then
                            r.Server.Connect(Nothing, Nothing)
                        End If
                    End If


                End If
                MyReport = r
            End If

            ' From here on the steps match OnNewWindow: a truncated title, a docked document
            ' window with the report as Tag, blanked status panels and a synchronous ExecuteReport
            ' under a wait cursor.
            Dim MyViewer As New FormReportViewer(MyReport)
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = True
            If MyReport.Name.Length > 35 Then
                MyViewer.Text = MyReport.Name.Substring(0, System.Math.Min(35, MyReport.Name.Length)) & "..."
            Else
                MyViewer.Text = MyReport.Name
            End If

            MyViewer.TabText = MyViewer.Text
            MyViewer.DockAreas = GarroTix.DockingManager.DockAreas.Document
            MyViewer.DockPadding.All = 0
            MyViewer.CloseButton = True
            MyViewer.HideOnClose = False
            MyViewer.DockPanel = GarroTix.CubePlayer.Viewer.FormMain.MainForm.DockingManager
            MyViewer.Tag = MyReport
            MyViewer.Show()

            GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = ""
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = ""
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = ""

            GarroTix.CubePlayer.Viewer.FormMain.MainForm.HideAllDockingContents()
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = False
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Refresh()
            Application.DoEvents()
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.WaitCursor
            MyViewer.ExecuteReport()
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
        Catch ex As Exception
            GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
        End Try

        FormMain.MainForm.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Refresh reloads a server or a folder from scratch. Every other node type is ignored.
    ''' </summary>
    Private Sub OnMenuRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRefresh.Click

        If Me.SelectedNode Is Nothing Then Exit Sub
        If Me.SelectedNode.Tag Is Nothing Then Exit Sub

        Const X As Boolean = True

        Select Case X
            Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Server)
                Dim MyServer As ReportingServices.ObjectModel.Server = _
                    DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Server)
                ' For a connected server the cached catalog items and child nodes are emptied, and
                ' for a disconnected one nothing is cleared. In both cases OnMenuConnect then runs
                ' with the server node still selected.
                If MyServer.IsConnected Then
                    If Not MyServer.CatalogItems Is Nothing Then
                        If MyServer.CatalogItems.Count > 0 Then
                            MyServer.CatalogItems.Clear()
                        End If
                    End If
                    Me.SelectedNode.Nodes.Clear()
                End If
                Me.OnMenuConnect(Me, Nothing)
                Exit Sub
            Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                Dim MyFolder As ReportingServices.ObjectModel.Folder = _
                    DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder)
                If Not MyFolder.CatalogItems Is Nothing Then
                    If MyFolder.CatalogItems.Count > 0 Then
                        MyFolder.CatalogItems.Clear()
                    End If
                End If
                ' A folder drops its cached items and child nodes and gets a fresh placeholder.
                ' Collapse followed by Expand then raises BeforeExpand, which finds the
                ' placeholder and loads the folder again.
                Me.SelectedNode.Nodes.Clear()

                Dim MyTreeNode As New TreeNode(DUMMY_NODE_CAPTION)
                Me.SelectedNode.Nodes.Add(MyTreeNode)

                Me.SelectedNode.Collapse()
                Me.SelectedNode.Expand()

                Exit Sub
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Delete is limited to the Ultimate edition, and every other edition gets the restriction
    ''' message.
    ''' </summary>
    Public Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click

        If FormMain.MainForm.ProductEdition <> Common.Licensing.License.ProductLevelEnum.Ultimate Then
            FormMain.MainForm.EditionRestrictionMessasge("RODelete")
            Exit Sub
        End If

        If Me.SelectedNode Is Nothing Then Exit Sub
        If Me.SelectedNode.Tag Is Nothing Then Exit Sub

        ' The question text comes from resources with "?" appended, and only an explicit No
        ' cancels.
        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00074_DELETE_QUESTION & "?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        Dim MyName As String = ""
        Dim MyServer As ReportingServices.ObjectModel.Server = Nothing

        Const X As Boolean = True
        Select Case X
            ' Folders and reports are deleted by their full catalog path, and every other node
            ' type leaves the method.
            Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Folder)
                MyServer = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).Server
                MyName = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Folder).CatalogItem.Path
            Case Me.SelectedNode.Tag.GetType() Is GetType(ReportingServices.ObjectModel.Report)
                MyServer = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Report).Server
                MyName = DirectCast(Me.SelectedNode.Tag, ReportingServices.ObjectModel.Report).CatalogItem.Path
            Case Else
                Exit Sub
        End Select

        If MyServer Is Nothing Then Exit Sub
        If MyName = "" Then Exit Sub

        Try

            FormMain.MainForm.Cursor = Cursors.WaitCursor
            ' The delete runs inside a batch. CreateBatch supplies the ID, setting
            ' BatchHeaderValue makes DeleteItem join that batch, and ExecuteBatch commits it. The
            ' header is cleared afterwards so later calls on the same server object are not
            ' batched.
            Dim MyBatch As New ReportingServices.ReportingServices2005.BatchHeader
            MyBatch.BatchID = MyServer.CreateBatch
            MyServer.BatchHeaderValue = MyBatch
            MyServer.DeleteItem(MyName)
            MyServer.ExecuteBatch()
            MyServer.BatchHeaderValue = Nothing

            ' The node is removed only when every step above succeeded. A failure is swallowed and
            ' the node stays, and Finally restores the cursor in both cases.
            Me.SelectedNode.Remove()
            Me.mvarSelectedNode = Nothing
        Catch ex As Exception

        Finally
            FormMain.MainForm.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Runs every dataset that a report's body uses.
    ''' </summary>
    Friend Sub [Execute](ByRef MyItem As ReportingServices.ObjectModel.Report)

        Try

            ' Matrices, tables and tablixes are handled in that order, so one report can open
            ' several parameter dialogs and result windows one after another. A Nothing collection
            ' or a Nothing dataset is skipped.
            If Not MyItem.ReportBody.ReportItemsMatrixs Is Nothing AndAlso MyItem.ReportBody.ReportItemsMatrixs.Count > 0 Then
                For Each MyItemsMatrix As ReportingServices.ObjectModel.ReportItemsMatrix In MyItem.ReportBody.ReportItemsMatrixs
                    If Not MyItemsMatrix.ReportDataSet Is Nothing Then
                        Me.Execute(MyItemsMatrix.ReportDataSet)
                    End If
                Next
            End If

            If Not MyItem.ReportBody.ReportItemsTables Is Nothing AndAlso MyItem.ReportBody.ReportItemsTables.Count > 0 Then
                For Each MyItemsTable As ReportingServices.ObjectModel.ReportItemsTable In MyItem.ReportBody.ReportItemsTables
                    If Not MyItemsTable.ReportDataSet Is Nothing Then
                        Me.Execute(MyItemsTable.ReportDataSet)
                    End If
                Next
            End If

            If Not MyItem.ReportBody.ReportItemsTablixes Is Nothing AndAlso MyItem.ReportBody.ReportItemsTablixes.Count > 0 Then
                For Each MyItemsTablix As ReportingServices.ObjectModel.ReportItemsTablix In MyItem.ReportBody.ReportItemsTablixes
                    If Not MyItemsTablix.ReportDataSet Is Nothing Then
                        ' Tablix datasets run with the report's own parameter list, not with the
                        ' dataset query's parameters that the overload above uses.
                        Execute_Cudnovati_Kljunas1(MyItem, MyItemsTablix.ReportDataSet, MyItem.ReportParameters, MyItem.ReportDataSources)
                    End If
                Next
            End If

        Catch ex As Exception
            ' An exception stops the remaining datasets and is passed to
            ' GarroTix.Utility.Ostalo.E.
            GarroTix.Utility.Ostalo.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs one dataset's MDX against Analysis Services and shows the cellset in a new docked query
    ''' window. The steps are: check the query, find the cube, read server and database from the
    ''' connection string, open ADOMD, prompt for and substitute parameters, run the query, check
    ''' the cellset shape, write an editor file into a new solution, and open the results window.
    ''' </summary>
    Friend Sub [Execute](ByRef MyItem As ReportingServices.ObjectModel.ReportDataSet)

        Dim MyAdomdConnection As AdomdConnection = Nothing
        Try

            Dim MyConnectionString As String = ""
            Dim MyServer As String = ""
            Dim MyDatabase As String = ""
            Dim MyCube As String = ""
            Dim MyMdx As String = ""
            ' A dataset without a query, with empty command text or without a data source is
            ' skipped silently.
            If MyItem.ReportDataSetQuery Is Nothing Then Exit Sub
            Dim MyQuery As ReportingServices.ObjectModel.ReportDataSetQuery = MyItem.ReportDataSetQuery
            If MyQuery.CommandText = "" Then Exit Sub
            If MyQuery.ReportDataSource Is Nothing Then Exit Sub
            MyMdx = MyQuery.CommandText
            Dim MyMdxParser = New QueryMDXParser
            CommonRoutines.ParseMdxCommand(MyQuery.CommandText, MyMdxParser)
            Select Case MyQuery.ReportDataSource.DatasourceDefinition.CredentialRetrieval
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.None
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Prompt
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Store
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Integrated
            End Select

            ' The cube name comes from the parsed FROM clause. InStr is 1-based, so a result of 1
            ' means the clause starts with "(" as a subselect. The outer parentheses are then cut
            ' off and the inner SELECT is parsed for its cube. For "(SELECT x FROM [Sales])", 23
            ' characters, Mid from position 2 for 21 characters gives "SELECT x FROM [Sales]".
            If MyMdxParser.FromClause <> "" Then
                MyCube = MyMdxParser.CubeName
                If InStr(MyMdxParser.FromClause, "(") = 1 Then
                    Dim MySelect As String = ""
                    MySelect = Mid(MyMdxParser.FromClause, 2, MyMdxParser.FromClause.Length - 2)
                    Dim MySelectParser = New QueryMDXParser
                    CommonRoutines.ParseMdxCommand(MySelect, MySelectParser)
                    MyCube = MySelectParser.CubeName
                End If
            End If

            ' Server and database are read from the Data Source and Initial Catalog entries of the
            ' connection string for the OLEDB and OLEDB-MD providers, and for any provider whose
            ' name contains MSOLAP in any case. For other providers both stay empty and the editor
            ' file gets empty names. The Provider entry is read into MyConnectionString.
            Select Case MyQuery.ReportDataSource.DataProvider
                Case "OLEDB"
                    MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                    MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                    MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                Case "OLEDB-MD"
                    MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                    MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                    MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                Case Else
                    If MyQuery.ReportDataSource.DataProvider.ToUpper.Contains("MSOLAP") Then
                        MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                        MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                        MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                    End If
            End Select

            Dim MyParameters As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters
            Dim MyEmptyCellResult As Boolean = False
            Dim MyResultValue As String = ""
            Dim ii As Integer = 0

            MyAdomdConnection = New AdomdConnection
            ' The connection uses the data source's full connection string whatever the provider.
            ' Finally closes it on every way out of the Try.
            MyAdomdConnection.ConnectionString = MyQuery.ReportDataSource.ConnectionString
            MyAdomdConnection.Open()
            If MyAdomdConnection.State = ConnectionState.Open Then

                Dim MyAdomdCommand As AdomdCommand
                Dim MyCellSet As CellSet

                ' Whether to prompt depends on the dataset query's own parameter list. A dataset
                ' without parameters runs its command text unchanged.
                If MyItem.ReportDataSetQuery.ReportDataSetQueryParameters.Count > 0 Then
                    Dim MyValues As New GarroTix.Strings.CPStrings
                    Dim MyForm As New FormReportParameter
                    MyForm.InitialiseControlState()
                    For Each MyParam As ReportingServices.ObjectModel.ReportDataSetQueryParameter In MyItem.ReportDataSetQuery.ReportDataSetQueryParameters
                        ' Query parameters without a linked report parameter are neither shown nor
                        ' substituted, and they take no value index.
                        If Not MyParam.ReportParameter Is Nothing Then
                            MyForm.AddParameter(MyParam.ReportParameter)
                        End If
                    Next
                    MyForm.ShowDialog(FormMain.MainForm)
                    If MyForm.DialogOk Then
                        MyValues = MyForm.ParameterValues
                    End If
                    FormMain.MainForm.RemoveOwnedForm(MyForm)
                    MyForm.Close()
                    MyForm.Dispose()
                    MyForm = Nothing
                    Me.Refresh()
                    ' Cancelling the dialog, or confirming with no values, leaves MyValues empty,
                    ' and the dataset is not run.
                    If MyValues.Count > 0 Then

                        ' Values are positional. ii advances once per linked parameter, in the
                        ' same order in which the form received them, so the n-th value belongs to
                        ' the n-th linked parameter.
                        For Each MyParam As ReportingServices.ObjectModel.ReportDataSetQueryParameter In MyItem.ReportDataSetQuery.ReportDataSetQueryParameters
                            If Not MyParam.ReportParameter Is Nothing Then
                                Dim MyParamType As String = MyParam.ReportParameter.DataType.ToUpper
                                Select Case MyParamType
                                    ' Substitution is plain text replacement of every "@Name" in
                                    ' the MDX. String and DateTime values are wrapped in double
                                    ' quotes, while Boolean, Integer and Float values go in bare.
                                    ' For a String parameter Region with value Europe, "@Region"
                                    ' becomes "Europe" with its quotes, and an Integer parameter
                                    ' Top with value 10 turns "@Top" into 10.
                                    Case "String".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, """" & MyValues.Item(ii) & """")
                                    Case "Boolean".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, MyValues.Item(ii))
                                    Case "DateTime".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, """" & MyValues.Item(ii) & """")
                                    Case "Integer".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, (MyValues.Item(ii)))
                                    Case "Float".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, MyValues.Item(ii))
                                    ' Any other data type is left in the MDX as "@Name" but still
                                    ' uses up its value index.
                                    Case Else
                                End Select
                                ii = ii + 1
                            End If
                        Next
                    Else
                        Exit Sub
                    End If

                    ' The substituted text is sent as plain command text. The ADOMD Parameters
                    ' collection stays empty because the values are already written into the MDX.
                    MyAdomdCommand = New AdomdCommand(MyMdx)
                    MyAdomdCommand.Connection = MyAdomdConnection
                    MyAdomdCommand.Parameters.Clear()
                    MyCellSet = MyAdomdCommand.ExecuteCellSet()
                Else
                    MyAdomdCommand = New AdomdCommand(MyItem.ReportDataSetQuery.CommandText)
                    MyAdomdCommand.Connection = MyAdomdConnection
                    MyAdomdCommand.Parameters.Clear()
                    MyCellSet = MyAdomdCommand.ExecuteCellSet()
                End If

                If Not MyCellSet Is Nothing Then
                    ' The number of axes decides what counts as an empty result and whether the
                    ' result can be shown at all.
                    Select Case MyCellSet.Axes.Count
                        ' With no axes the cellset holds a single cell. A non-empty formatted
                        ' value is shown in its own dialog and the method ends there. An empty or
                        ' Nothing value falls through to the Empty CellSet warning.
                        Case 0
                            MyEmptyCellResult = True '"No Axes"
                            MyResultValue = ""
                            If Not MyCellSet(0) Is Nothing Then
                                If Not MyCellSet(0).FormattedValue Is Nothing Then
                                    MyResultValue = MyCellSet(0).FormattedValue
                                End If
                            End If
                            If MyResultValue <> "" Then
                                Dim MyEmptyResultForm As New DialogResultEmptyCellset()
                                MyEmptyResultForm.ImageList16 = FormMain.MainForm.ImageList16
                                MyEmptyResultForm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                                MyEmptyResultForm.SetButtonIcons()
                                MyEmptyResultForm.CellValue = MyResultValue
                                MyEmptyResultForm.ShowDialog(Me)
                                MyEmptyResultForm.Close()
                                MyEmptyResultForm.Dispose()
                                MyEmptyResultForm = Nothing
                                Me.Refresh()
                                FormMain.MainForm.SetPanelStatus("")
                                FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                                Exit Sub
                            End If
                        Case 1
                            MyEmptyCellResult = (MyCellSet.Axes(0).Positions.Count = 0)
                        ' Two axes count as empty when either of them has no positions.
                        Case 2
                            MyEmptyCellResult = (MyCellSet.Axes(0).Positions.Count = 0) Or (MyCellSet.Axes(1).Positions.Count = 0)
                        ' Cellsets with three or more axes are refused with an error message, and
                        ' no window opens.
                        Case Else
                            FormMain.MainForm.SetPanelStatus("")
                            FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                            Dim MyAdomdException As New ApplicationError(ErrorTypeEnum.Adomd,
                                                                ErrorSeverityEnum.High,
                                                                65535,
                                                                "Cellsets with more than two axes are not supported.",
                                                                Me.GetType.FullName,
                                                                Me.GetType.FullName & ": " & "Execute()")
                            MessageBox.Show(Me, MyAdomdException.Description, MyAdomdException.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                    End Select

                    ' An empty result is reported as a warning, and nothing is opened.
                    If MyEmptyCellResult Then
                        Dim MyAdomdException As New ApplicationError(ErrorTypeEnum.Adomd,
                                                                        ErrorSeverityEnum.High,
                                                                        65535,
                                                                        "Empty CellSet",
                                                                        Me.GetType.FullName,
                                                                        Me.GetType.FullName & ": " & "Execute()")
                        MessageBox.Show(Me, MyAdomdException.Description, MyAdomdException.Source, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' Double quotes are stripped from the server, database and cube names before
                    ' they go into the editor file. A cube name found in the cellset metadata then
                    ' replaces the parsed one.
                    MyServer = Replace(MyServer, """", "")
                    MyDatabase = Replace(MyDatabase, """", "")
                    MyCube = Replace(MyCube, """", "")
                    Me.ExtractCubeNameFromCellset(MyCellSet, MyCube)

                    Dim MyEditor As QueryEditor = Nothing
                    Dim MySolution As Solution = Nothing
                    Try
                        ' MySolution is still Nothing here, so GetQueryEditor asks GetSolution for
                        ' a fresh solution on every run.
                        MyEditor = Me.GetQueryEditor(MyServer, _
                                            MyDatabase, _
                                            MyCube, _
                                            MyItem, _
                                            MySolution, _
                                            MyMdx)
                        If MyEditor Is Nothing Then Exit Sub

                        ' If the main form will not allow another window, the editor file and
                        ' solution created above stay registered and no window opens.
                        If Not FormMain.MainForm.IsNewWindowCreateable(200) Then Exit Sub

                        Dim MyViewer As New FormQueryResultsSource(MyEditor)
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = True
                        ' The window title is the editor name, cut to 35 characters plus "..."
                        ' when longer, prefixed with the solution name and an underscore. Solution
                        ' "S1" and editor "Sales.Px" give "S1_Sales.Px".
                        If MyEditor.ItemName.Length > 35 Then
                            MyViewer.Text = MyEditor.ItemName.Substring(0, System.Math.Min(35, MyEditor.ItemName.Length)) & "..."
                        Else
                            MyViewer.Text = MyEditor.ItemName
                        End If

                        If MyEditor.Solution.ItemName <> "" Then
                            MyViewer.Text = MyEditor.Solution.ItemName & "_" & MyViewer.Text
                        End If

                        MyViewer.TabText = MyViewer.Text
                        MyViewer.DockAreas = GarroTix.DockingManager.DockAreas.Document
                        MyViewer.DockPadding.All = 0
                        MyViewer.CloseButton = True
                        MyViewer.HideOnClose = False
                        MyViewer.DockPanel = GarroTix.CubePlayer.Viewer.FormMain.MainForm.DockingManager
                        MyViewer.Tag = MyEditor
                        MyViewer.Show()

                        ' The status panels show the query's server, database and cube while the
                        ' window loads, and they are cleared after the Try whether or not it
                        ' succeeded.
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = MyEditor.ServerName
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = MyEditor.DatabaseName
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = MyEditor.CubeName

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.HideAllDockingContents()
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = False
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Refresh()
                        Application.DoEvents()
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.WaitCursor
                        If MyParameters.Count > 0 Then
                            MyViewer.ExecuteQuery(MyEditor, MyCellSet, MyParameters)
                        Else
                            MyViewer.ExecuteQuery(MyEditor, MyCellSet)
                        End If

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default

                        HelperClass.RefreshConnectionsState()
                        ' A 2D graph is opened afterwards when the editor asks for one, provided
                        ' the viewer window has not been disposed.
                        If MyEditor.Show2DGraph = True Then
                            If Not MyViewer Is Nothing Then
                                If Not MyViewer.IsDisposed Then
                                    MyViewer.OnShowGraph2D(Nothing, EventArgs.Empty)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SetPanelStatus("")
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelProgress.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
                End If
            End If

        Catch ex As AdomdConnectionException

        Catch ex As AdomdErrorResponseException

        Catch ex As AdomdUnknownResponseException

        Catch ex As AdomdCacheExpiredException

        Catch ex As AdomdException

        Catch ex As Exception

        Finally
            ' Closing here covers every exit, including the early Exit Sub statements inside the
            ' Try.
            If Not MyAdomdConnection Is Nothing Then MyAdomdConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Takes a whole ReportDataSets collection together with the report's parameters and data
    ''' sources. Its body follows the single-dataset flow of the ReportDataSet overload of Execute,
    ''' working on the local MyItem and prompting from that item's query parameters.
    ''' </summary>
    Private Sub Execute_Cudnovati_Kljunas(ByVal MyReport As ReportingServices.ObjectModel.Report, _
                                          ByVal MyItems As ReportingServices.ObjectModel.ReportDataSets, _
                                          ByVal MyParams As ReportingServices.ObjectModel.ReportParameters, _
                                          ByVal MydataSources As ReportingServices.ObjectModel.ReportDataSources)

        Dim MyItem As ReportingServices.ObjectModel.ReportDataSet = Nothing

        Try

            Dim MyConnectionString As String = ""
            Dim MyServer As String = ""
            Dim MyDatabase As String = ""
            Dim MyCube As String = ""
            Dim MyMdx As String = ""
            If MyItem.ReportDataSetQuery Is Nothing Then Exit Sub
            Dim MyQuery As ReportingServices.ObjectModel.ReportDataSetQuery = MyItem.ReportDataSetQuery
            If MyQuery.CommandText = "" Then Exit Sub
            If MyQuery.ReportDataSource Is Nothing Then Exit Sub
            MyMdx = MyQuery.CommandText
            Dim MyMdxParser = New QueryMDXParser
            CommonRoutines.ParseMdxCommand(MyQuery.CommandText, MyMdxParser)
            Select Case MyQuery.ReportDataSource.DatasourceDefinition.CredentialRetrieval
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.None
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Prompt
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Store
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Integrated
            End Select

            If MyMdxParser.FromClause <> "" Then
                MyCube = MyMdxParser.CubeName
                If InStr(MyMdxParser.FromClause, "(") = 1 Then
                    Dim MySelect As String = ""
                    MySelect = Mid(MyMdxParser.FromClause, 2, MyMdxParser.FromClause.Length - 2)
                    Dim MySelectParser = New QueryMDXParser
                    CommonRoutines.ParseMdxCommand(MySelect, MySelectParser)
                    MyCube = MySelectParser.CubeName
                End If
            End If

            Select Case MyQuery.ReportDataSource.DataProvider
                Case "OLEDB"
                    MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                    MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                    MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                Case "OLEDB-MD"
                    MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                    MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                    MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                Case Else
                    If MyQuery.ReportDataSource.DataProvider.ToUpper.Contains("MSOLAP") Then
                        MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                        MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                        MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                    End If
            End Select

            Dim MyParameters As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters
            Dim MyEmptyCellResult As Boolean = False
            Dim MyResultValue As String = ""
            Dim ii As Integer = 0

            Dim MyAdomdConnection As New AdomdConnection
            MyAdomdConnection.ConnectionString = MyQuery.ReportDataSource.ConnectionString
            MyAdomdConnection.Open()
            If MyAdomdConnection.State = ConnectionState.Open Then

                Dim MyAdomdCommand As AdomdCommand
                Dim MyCellSet As CellSet

                If MyItem.ReportDataSetQuery.ReportDataSetQueryParameters.Count > 0 Then
                    Dim MyValues As New GarroTix.Strings.CPStrings
                    Dim MyForm As New FormReportParameter
                    MyForm.InitialiseControlState()
                    For Each MyParam As ReportingServices.ObjectModel.ReportDataSetQueryParameter In MyItem.ReportDataSetQuery.ReportDataSetQueryParameters
                        If Not MyParam.ReportParameter Is Nothing Then
                            MyForm.AddParameter(MyParam.ReportParameter)
                        End If
                    Next
                    MyForm.ShowDialog(FormMain.MainForm)
                    If MyForm.DialogOk Then
                        MyValues = MyForm.ParameterValues
                    End If
                    FormMain.MainForm.RemoveOwnedForm(MyForm)
                    MyForm.Close()
                    MyForm.Dispose()
                    MyForm = Nothing
                    Me.Refresh()
                    If MyValues.Count > 0 Then

                        For Each MyParam As ReportingServices.ObjectModel.ReportDataSetQueryParameter In MyItem.ReportDataSetQuery.ReportDataSetQueryParameters
                            If Not MyParam.ReportParameter Is Nothing Then
                                Dim MyParamType As String = MyParam.ReportParameter.DataType.ToUpper
                                Select Case MyParamType
                                    Case "String".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, """" & MyValues.Item(ii) & """")
                                    Case "Boolean".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, MyValues.Item(ii))
                                    Case "DateTime".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, """" & MyValues.Item(ii) & """")
                                    Case "Integer".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, (MyValues.Item(ii)))
                                    Case "Float".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.ReportParameter.Name, MyValues.Item(ii))
                                    Case Else
                                End Select
                                ii = ii + 1
                            End If
                        Next
                    Else
                        Exit Sub
                    End If

                    MyAdomdCommand = New AdomdCommand(MyMdx)
                    MyAdomdCommand.Connection = MyAdomdConnection
                    MyAdomdCommand.Parameters.Clear()
                    MyCellSet = MyAdomdCommand.ExecuteCellSet()
                Else
                    MyAdomdCommand = New AdomdCommand(MyItem.ReportDataSetQuery.CommandText)
                    MyAdomdCommand.Connection = MyAdomdConnection
                    MyAdomdCommand.Parameters.Clear()
                    MyCellSet = MyAdomdCommand.ExecuteCellSet()
                End If

                If Not MyCellSet Is Nothing Then
                    Select Case MyCellSet.Axes.Count
                        Case 0
                            MyEmptyCellResult = True '"No Axes"
                            MyResultValue = ""
                            If Not MyCellSet(0) Is Nothing Then
                                If Not MyCellSet(0).FormattedValue Is Nothing Then
                                    MyResultValue = MyCellSet(0).FormattedValue
                                End If
                            End If
                            If MyResultValue <> "" Then
                                Dim MyEmptyResultForm As New DialogResultEmptyCellset()
                                MyEmptyResultForm.ImageList16 = FormMain.MainForm.ImageList16
                                MyEmptyResultForm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                                MyEmptyResultForm.SetButtonIcons()
                                MyEmptyResultForm.CellValue = MyResultValue
                                MyEmptyResultForm.ShowDialog(Me)
                                MyEmptyResultForm.Close()
                                MyEmptyResultForm.Dispose()
                                MyEmptyResultForm = Nothing
                                Me.Refresh()
                                FormMain.MainForm.SetPanelStatus("")
                                FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                                Exit Sub
                            End If
                        Case 1
                            MyEmptyCellResult = (MyCellSet.Axes(0).Positions.Count = 0)
                        Case 2
                            MyEmptyCellResult = (MyCellSet.Axes(0).Positions.Count = 0) Or (MyCellSet.Axes(1).Positions.Count = 0)
                        Case Else
                            FormMain.MainForm.SetPanelStatus("")
                            FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                            Dim MyAdomdException As New ApplicationError(ErrorTypeEnum.Adomd,
                                                                ErrorSeverityEnum.High,
                                                                65535,
                                                                "Cellsets with more than two axes are not supported.",
                                                                Me.GetType.FullName,
                                                                Me.GetType.FullName & ": " & "Execute()")
                            MessageBox.Show(Me, MyAdomdException.Description, MyAdomdException.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                    End Select

                    If MyEmptyCellResult Then
                        Dim MyAdomdException As New ApplicationError(ErrorTypeEnum.Adomd,
                                                                        ErrorSeverityEnum.High,
                                                                        65535,
                                                                        "Empty CellSet",
                                                                        Me.GetType.FullName,
                                                                        Me.GetType.FullName & ": " & "Execute()")
                        MessageBox.Show(Me, MyAdomdException.Description, MyAdomdException.Source, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    MyServer = Replace(MyServer, """", "")
                    MyDatabase = Replace(MyDatabase, """", "")
                    MyCube = Replace(MyCube, """", "")
                    Me.ExtractCubeNameFromCellset(MyCellSet, MyCube)

                    Dim MyEditor As QueryEditor = Nothing
                    Dim MySolution As Solution = Nothing
                    Try
                        MyEditor = Me.GetQueryEditor(MyServer, _
                                            MyDatabase, _
                                            MyCube, _
                                            MyItem, _
                                            MySolution, _
                                            MyMdx)
                        If MyEditor Is Nothing Then Exit Sub

                        If Not FormMain.MainForm.IsNewWindowCreateable(200) Then Exit Sub

                        Dim MyViewer As New FormQueryResultsSource(MyEditor)
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = True
                        If MyEditor.ItemName.Length > 35 Then
                            MyViewer.Text = MyEditor.ItemName.Substring(0, System.Math.Min(35, MyEditor.ItemName.Length)) & "..."
                        Else
                            MyViewer.Text = MyEditor.ItemName
                        End If

                        If MyEditor.Solution.ItemName <> "" Then
                            MyViewer.Text = MyEditor.Solution.ItemName & "_" & MyViewer.Text
                        End If

                        MyViewer.TabText = MyViewer.Text
                        MyViewer.DockAreas = GarroTix.DockingManager.DockAreas.Document
                        MyViewer.DockPadding.All = 0
                        MyViewer.CloseButton = True
                        MyViewer.HideOnClose = False
                        MyViewer.DockPanel = GarroTix.CubePlayer.Viewer.FormMain.MainForm.DockingManager
                        MyViewer.Tag = MyEditor
                        MyViewer.Show()

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = MyEditor.ServerName
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = MyEditor.DatabaseName
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = MyEditor.CubeName

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.HideAllDockingContents()
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = False
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Refresh()
                        Application.DoEvents()
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.WaitCursor
                        If MyParameters.Count > 0 Then
                            MyViewer.ExecuteQuery(MyEditor, MyCellSet, MyParameters)
                        Else
                            MyViewer.ExecuteQuery(MyEditor, MyCellSet)
                        End If

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default

                        HelperClass.RefreshConnectionsState()
                        If MyEditor.Show2DGraph = True Then
                            If Not MyViewer Is Nothing Then
                                If Not MyViewer.IsDisposed Then
                                    MyViewer.OnShowGraph2D(Nothing, EventArgs.Empty)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SetPanelStatus("")
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelProgress.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
                End If
            End If

        Catch ex As AdomdConnectionException

        Catch ex As AdomdErrorResponseException

        Catch ex As AdomdUnknownResponseException

        Catch ex As AdomdCacheExpiredException

        Catch ex As AdomdException

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs one tablix dataset like the ReportDataSet overload of Execute, with two differences:
    ''' the prompt lists the report parameters from MyParams rather than the dataset query's
    ''' parameters, and the empty-result test for two axes looks at a single axis.
    ''' </summary>
    Private Sub Execute_Cudnovati_Kljunas1(ByVal MyReport As ReportingServices.ObjectModel.Report, _
                                          ByVal MyItem As ReportingServices.ObjectModel.ReportDataSet, _
                                          ByVal MyParams As ReportingServices.ObjectModel.ReportParameters, _
                                          ByVal MydataSources As ReportingServices.ObjectModel.ReportDataSources)

        Dim MyAdomdConnection As AdomdConnection = Nothing
        Try

            Dim MyConnectionString As String = ""
            Dim MyServer As String = ""
            Dim MyDatabase As String = ""
            Dim MyCube As String = ""
            Dim MyMdx As String = ""
            If MyItem.ReportDataSetQuery Is Nothing Then Exit Sub
            Dim MyQuery As ReportingServices.ObjectModel.ReportDataSetQuery = MyItem.ReportDataSetQuery
            If MyQuery.CommandText = "" Then Exit Sub
            If MyQuery.ReportDataSource Is Nothing Then Exit Sub
            MyMdx = MyQuery.CommandText
            Dim MyMdxParser = New QueryMDXParser
            CommonRoutines.ParseMdxCommand(MyQuery.CommandText, MyMdxParser)
            Select Case MyQuery.ReportDataSource.DatasourceDefinition.CredentialRetrieval
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.None
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Prompt
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Store
                Case GarroTix.ReportingServices.ReportingServices2005.CredentialRetrievalEnum.Integrated
            End Select

            If MyMdxParser.FromClause <> "" Then
                MyCube = MyMdxParser.CubeName
                If InStr(MyMdxParser.FromClause, "(") = 1 Then
                    Dim MySelect As String = ""
                    MySelect = Mid(MyMdxParser.FromClause, 2, MyMdxParser.FromClause.Length - 2)
                    Dim MySelectParser = New QueryMDXParser
                    CommonRoutines.ParseMdxCommand(MySelect, MySelectParser)
                    MyCube = MySelectParser.CubeName
                End If
            End If

            Select Case MyQuery.ReportDataSource.DataProvider
                Case "OLEDB"
                    MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                    MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                    MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                Case "OLEDB-MD"
                    MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                    MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                    MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                Case Else
                    If MyQuery.ReportDataSource.DataProvider.ToUpper.Contains("MSOLAP") Then
                        MyServer = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Data Source")
                        MyDatabase = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Initial Catalog")
                        MyConnectionString = Session.ConnectStringBuilder.GetConnectionStringElementValue(MyQuery.ReportDataSource.ConnectionString, "Provider")
                    End If
            End Select

            Dim MyParameters As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters
            Dim MyEmptyCellResult As Boolean = False
            Dim MyResultValue As String = ""
            Dim ii As Integer = 0

            MyAdomdConnection = New AdomdConnection
            MyAdomdConnection.ConnectionString = MyQuery.ReportDataSource.ConnectionString
            MyAdomdConnection.Open()
            If MyAdomdConnection.State = ConnectionState.Open Then

                Dim MyAdomdCommand As AdomdCommand
                Dim MyCellSet As CellSet

                ' Prompting is driven by the report-level list. If the report has any parameters,
                ' every non-Nothing one is shown, even if the query text never uses it.
                If MyParams.Count > 0 Then
                    Dim MyValues As New GarroTix.Strings.CPStrings
                    Dim MyForm As New FormReportParameter
                    MyForm.InitialiseControlState()
                    For Each MyParam As ReportingServices.ObjectModel.ReportParameter In MyParams
                        If Not MyParam Is Nothing Then
                            MyForm.AddParameter(MyParam)
                        End If
                    Next
                    MyForm.ShowDialog(FormMain.MainForm)
                    If MyForm.DialogOk Then
                        MyValues = MyForm.ParameterValues
                    End If
                    FormMain.MainForm.RemoveOwnedForm(MyForm)
                    MyForm.Close()
                    MyForm.Dispose()
                    MyForm = Nothing
                    Me.Refresh()
                    If MyValues.Count > 0 Then

                        ' Values are matched to parameters by position in MyParams order and
                        ' substituted by the report parameter's own name, with the same quoting
                        ' rules as Execute.
                        For Each MyParam As ReportingServices.ObjectModel.ReportParameter In MyParams
                            If Not MyParam Is Nothing Then
                                Dim MyParamType As String = MyParam.DataType.ToUpper
                                Select Case MyParamType
                                    Case "String".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.Name, """" & MyValues.Item(ii) & """")
                                    Case "Boolean".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.Name, MyValues.Item(ii))
                                    Case "DateTime".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.Name, """" & MyValues.Item(ii) & """")
                                    Case "Integer".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.Name, (MyValues.Item(ii)))
                                    Case "Float".ToUpper
                                        MyMdx = Replace(MyMdx, "@" & MyParam.Name, MyValues.Item(ii))
                                    Case Else
                                End Select
                                ii = ii + 1
                            End If
                        Next
                    Else
                        Exit Sub
                    End If

                    MyAdomdCommand = New AdomdCommand(MyMdx)
                    MyAdomdCommand.Connection = MyAdomdConnection
                    MyAdomdCommand.Parameters.Clear()
                    MyCellSet = MyAdomdCommand.ExecuteCellSet()
                Else
                    MyAdomdCommand = New AdomdCommand(MyItem.ReportDataSetQuery.CommandText)
                    MyAdomdCommand.Connection = MyAdomdConnection
                    MyAdomdCommand.Parameters.Clear()
                    MyCellSet = MyAdomdCommand.ExecuteCellSet()
                End If

                If Not MyCellSet Is Nothing Then
                    Select Case MyCellSet.Axes.Count
                        Case 0
                            MyEmptyCellResult = True '"No Axes"
                            MyResultValue = ""
                            If Not MyCellSet(0) Is Nothing Then
                                If Not MyCellSet(0).FormattedValue Is Nothing Then
                                    MyResultValue = MyCellSet(0).FormattedValue
                                End If
                            End If
                            If MyResultValue <> "" Then
                                Dim MyEmptyResultForm As New DialogResultEmptyCellset()
                                MyEmptyResultForm.ImageList16 = FormMain.MainForm.ImageList16
                                MyEmptyResultForm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                                MyEmptyResultForm.SetButtonIcons()
                                MyEmptyResultForm.CellValue = MyResultValue
                                MyEmptyResultForm.ShowDialog(Me)
                                MyEmptyResultForm.Close()
                                MyEmptyResultForm.Dispose()
                                MyEmptyResultForm = Nothing
                                Me.Refresh()
                                FormMain.MainForm.SetPanelStatus("")
                                FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                                Exit Sub
                            End If
                        Case 1
                            MyEmptyCellResult = (MyCellSet.Axes(0).Positions.Count = 0)
                        Case 2
                            ' With two axes, only the second axis is tested here. No positions on
                            ' axis 1 counts as empty, while an empty axis 0 with rows present is
                            ' passed on to the viewer.
                            MyEmptyCellResult = (MyCellSet.Axes(1).Positions.Count = 0)
                        Case Else
                            FormMain.MainForm.SetPanelStatus("")
                            FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
                            Dim MyAdomdException As New ApplicationError(ErrorTypeEnum.Adomd,
                                                                ErrorSeverityEnum.High,
                                                                65535,
                                                                "Cellsets with more than two axes are not supported.",
                                                                Me.GetType.FullName,
                                                                Me.GetType.FullName & ": " & "Execute()")
                            MessageBox.Show(Me, MyAdomdException.Description, MyAdomdException.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                    End Select

                    If MyEmptyCellResult Then
                        Dim MyAdomdException As New ApplicationError(ErrorTypeEnum.Adomd,
                                                                        ErrorSeverityEnum.High,
                                                                        65535,
                                                                        "Empty CellSet",
                                                                        Me.GetType.FullName,
                                                                        Me.GetType.FullName & ": " & "Execute()")
                        MessageBox.Show(Me, MyAdomdException.Description, MyAdomdException.Source, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    MyServer = Replace(MyServer, """", "")
                    MyDatabase = Replace(MyDatabase, """", "")
                    MyCube = Replace(MyCube, """", "")
                    Me.ExtractCubeNameFromCellset(MyCellSet, MyCube)

                    Dim MyEditor As QueryEditor = Nothing
                    Dim MySolution As Solution = Nothing
                    Try
                        MyEditor = Me.GetQueryEditor(MyServer, _
                                            MyDatabase, _
                                            MyCube, _
                                            MyItem, _
                                            MySolution, _
                                            MyMdx)
                        If MyEditor Is Nothing Then Exit Sub

                        If Not FormMain.MainForm.IsNewWindowCreateable(200) Then Exit Sub

                        Dim MyViewer As New FormQueryResultsSource(MyEditor)
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = True
                        If MyEditor.ItemName.Length > 35 Then
                            MyViewer.Text = MyEditor.ItemName.Substring(0, System.Math.Min(35, MyEditor.ItemName.Length)) & "..."
                        Else
                            MyViewer.Text = MyEditor.ItemName
                        End If

                        If MyEditor.Solution.ItemName <> "" Then
                            MyViewer.Text = MyEditor.Solution.ItemName & "_" & MyViewer.Text
                        End If

                        MyViewer.TabText = MyViewer.Text
                        MyViewer.DockAreas = GarroTix.DockingManager.DockAreas.Document
                        MyViewer.DockPadding.All = 0
                        MyViewer.CloseButton = True
                        MyViewer.HideOnClose = False
                        MyViewer.DockPanel = GarroTix.CubePlayer.Viewer.FormMain.MainForm.DockingManager
                        MyViewer.Tag = MyEditor
                        MyViewer.Show()

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = MyEditor.ServerName
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = MyEditor.DatabaseName
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = MyEditor.CubeName

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.HideAllDockingContents()
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.IsTabChecking = False
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Refresh()
                        Application.DoEvents()
                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.WaitCursor
                        If MyParameters.Count > 0 Then
                            MyViewer.ExecuteQuery(MyEditor, MyCellSet, MyParameters)
                        Else
                            MyViewer.ExecuteQuery(MyEditor, MyCellSet)
                        End If

                        GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default

                        HelperClass.RefreshConnectionsState()
                        If MyEditor.Show2DGraph = True Then
                            If Not MyViewer Is Nothing Then
                                If Not MyViewer.IsDisposed Then
                                    MyViewer.OnShowGraph2D(Nothing, EventArgs.Empty)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SetPanelStatus("")
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelProgress.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelServer.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelDatabase.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.SBPanelCube.Text = ""
                    GarroTix.CubePlayer.Viewer.FormMain.MainForm.Cursor = Cursors.Default
                End If
            End If

        Catch ex As AdomdConnectionException

        Catch ex As AdomdErrorResponseException

        Catch ex As AdomdUnknownResponseException

        Catch ex As AdomdCacheExpiredException

        Catch ex As AdomdException

        Catch ex As Exception

        Finally
            If Not MyAdomdConnection Is Nothing Then MyAdomdConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new workspace solution for a query result. It needs the workspace explorer, its
    ''' control, its solution directory and its project. The name comes from the explorer control's
    ''' GetSolutionName, and a folder of that name with Designers, Editors and Documents subfolders
    ''' is created under the solution directory.
    ''' </summary>
    Private Function GetSolution(ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String) As Solution

        If FormMain.MainForm.DCWorkspaceExplorer Is Nothing Then Return Nothing
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then Return Nothing
        If FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory Is Nothing Then Return Nothing
        If FormMain.MainForm.DCWorkspaceExplorer.Project Is Nothing Then Return Nothing

        Dim MyName As String = FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.GetSolutionName(1, 100000)
        Dim MyDirectory As New IO.DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName & "\" & MyName)

        ' A solution is created only when its folder does not exist yet. An existing folder ends
        ' in the "Could not create new window" message and a Nothing result, and so does a failed
        ' RegisterSolution.
        If Not MyDirectory.Exists Then
            MyDirectory.Create()
            MyDirectory.CreateSubdirectory("Designers")
            MyDirectory.CreateSubdirectory("Editors")
            MyDirectory.CreateSubdirectory("Documents")
            Dim MySolution As New Solution(FormMain.MainForm.DCWorkspaceExplorer.Project)
            MySolution.ItemName = MyName
            MySolution.DisplayName = MyName
            MySolution.ItemDescription = ""
            MySolution.ServerName = MyServerName
            MySolution.DatabaseName = MyDatabaseName
            MySolution.CubeName = MyCubeName
            Dim MyError As VirtualErrorInfoBase = Nothing

            ' The new solution records server, database and cube, is registered with the project
            ' and, on success, is added to the explorer control.
            Dim MyResult As Boolean = FormMain.MainForm.DCWorkspaceExplorer.Project.RegisterSolution(MySolution, MyError)

            If MyResult Then
                FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddSolution(MySolution, False, False)
                Return MySolution
            End If
        End If

        MessageBox.Show(Me, "Could not create new window", "Operation Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Return Nothing

    End Function

    ''' <summary>
    ''' Writes and registers an editor file like GetQueryEditor, with three differences: it always
    ''' asks GetSolution for a new solution, it never adds the .Px suffix, and it returns nothing.
    ''' The caller receives only the solution, through the ByRef MySolution.
    ''' </summary>
    Private Sub AddParameterizedEditor(ByVal MyServerName As String, _
                                         ByVal MyDatabaseName As String,
                                         ByVal MyCubeName As String,
                                         ByRef MyItem As GarroTix.ReportingServices.ObjectModel.ReportDataSet,
                                         ByRef MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, _
                                         ByVal MyMdx As String)
        Dim MyResult As Boolean
        Dim MyOutput As String = String.Empty
        Dim MyOutputPath As String = ""
        Dim MyName As String = ""
        MySolution = GetSolution(MyServerName, MyDatabaseName, MyCubeName)

        If MySolution Is Nothing Then Exit Sub

        MyResult = False

        MyName = MyItem.Name
        ' The editor file goes under the solution's Editors folder in the project location.
        ' Project location P, solution S1 and dataset Sales give P\S1\Editors\Sales.editor-cfg.
        MyOutput = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        MyOutputPath = MyOutput & "\" & MyName & ".editor-cfg"

        If MyOutputPath = "" Then Exit Sub
        If MyName = "" Then Exit Sub

        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyQueryEditor As QueryEditor = Nothing

        Try

            Dim MyDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim MyXmlDeclaration As Xml.XmlDeclaration
            MyXmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim MyXmlRootElement As Xml.XmlElement
            MyXmlRootElement = MyDoc.CreateElement("QueryEditor")
            MyXmlRootElement.SetAttribute("name", MyName)
            MyXmlRootElement.SetAttribute("description", "")
            MyDoc.AppendChild(MyXmlRootElement)
            MyDoc.InsertBefore(MyXmlDeclaration, MyXmlRootElement)

            Dim MyXmlCDataSection As System.Xml.XmlCDataSection
            Dim MyXmlElement As Xml.XmlElement

            MyXmlElement = MyDoc.CreateElement("Server")
            MyXmlElement.SetAttribute("name", MyServerName)
            MyXmlRootElement.AppendChild(MyXmlElement)

            MyXmlElement = MyDoc.CreateElement("Database")
            MyXmlElement.SetAttribute("name", MyDatabaseName)
            MyXmlRootElement.AppendChild(MyXmlElement)

            MyXmlElement = MyDoc.CreateElement("Cube")
            MyXmlElement.SetAttribute("name", MyCubeName)
            MyXmlRootElement.AppendChild(MyXmlElement)

            MyXmlElement = MyDoc.CreateElement("QueryCommand")
            MyXmlRootElement.AppendChild(MyXmlElement)
            If MyMdx <> "" Then
                MyXmlCDataSection = MyDoc.CreateCDataSection(MyMdx)
            Else
                MyXmlCDataSection = MyDoc.CreateCDataSection(MyItem.ReportDataSetQuery.CommandText)
            End If
            MyXmlElement.AppendChild(MyXmlCDataSection)

            MyXmlElement = MyDoc.CreateElement("QueryInternalQueries")
            MyXmlRootElement.AppendChild(MyXmlElement)
            MyXmlElement = MyDoc.CreateElement("QueryParameters")
            MyXmlRootElement.AppendChild(MyXmlElement)
            MyXmlElement = MyDoc.CreateElement("QueryLayouts")
            MyXmlRootElement.AppendChild(MyXmlElement)
            MyXmlElement = MyDoc.CreateElement("QueryProperties")
            MyXmlRootElement.AppendChild(MyXmlElement)

            Dim MyStreamWriter As New System.IO.StreamWriter(MyOutputPath, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDoc.Save(MyStreamWriter)
            If Not MyStreamWriter Is Nothing Then
                MyStreamWriter.Close()
            End If

            MyQueryEditor = New QueryEditor(MySolution, MyOutputPath)
            If MyQueryEditor.IsValidDocument Then
                MyResult = MySolution.RegisterEditorQuery(MyQueryEditor, MyError)
                If MyResult Then
                    MyResult = True
                Else
                    MyResult = False
                End If
            Else
                MyResult = False
            End If
        Catch ex As Exception
        End Try

        ' Without a registered editor, the workspace explorer tree is left untouched.
        If Not MyResult Then Exit Sub

        If MyQueryEditor Is Nothing Then Exit Sub

        Try
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(MyQueryEditor.Solution.QueryEditors.ObjectID, Nothing, True)
            If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then Exit Sub
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddQueryEditorItem(MyQueryEditor, FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode)
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(MyQueryEditor.ObjectID, Nothing, True)
            If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then Exit Sub
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the editor configuration XML for a dataset and writes it to the solution's Editors
    ''' folder. It then loads the file back as a QueryEditor, registers it with the solution and
    ''' inserts it into the workspace explorer tree. It returns Nothing on any failure, and
    ''' exceptions are swallowed.
    ''' </summary>
    Private Function GetQueryEditor(ByVal MyServerName As String, _
                                    ByVal MyDatabaseName As String,
                                    ByVal MyCubeName As String,
                                    ByRef MyItem As GarroTix.ReportingServices.ObjectModel.ReportDataSet,
                                    ByRef MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution, _
                                    ByVal MyMdx As String) As QueryEditor
        Dim MyResult As Boolean
        Dim MyOutput As String = String.Empty
        Dim MyOutputPath As String = ""
        Dim MyName As String = ""

        ' A solution passed in is reused. Otherwise GetSolution creates one, and a Nothing result
        ' from it ends the method here.
        If MySolution Is Nothing Then MySolution = GetSolution(MyServerName, MyDatabaseName, MyCubeName)
        If MySolution Is Nothing Then Return Nothing

        MyResult = False

        MyName = MyItem.Name
        ' Datasets with query parameters get ".Px" appended. Dataset Sales then gives file
        ' Sales.Px.editor-cfg and editor name Sales.Px, while a dataset without parameters gives
        ' Sales.editor-cfg.
        If MyItem.ReportDataSetQuery.ReportDataSetQueryParameters.Count > 0 Then MyName &= ".Px"
        MyOutput = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        MyOutputPath = MyOutput & "\" & MyName & ".editor-cfg"

        ' A dataset with no name returns Nothing here only when it has no parameters, because the
        ' .Px suffix on its own already makes MyName non-empty.
        If MyOutputPath = "" Then Return Nothing
        If MyName = "" Then Return Nothing

        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyQueryEditor As QueryEditor = Nothing

        Try

            ' The document has a QueryEditor root with a name and an empty description. Below it
            ' are Server, Database and Cube elements with name attributes, a QueryCommand element
            ' that holds the MDX in CDATA, and four empty sections for internal queries,
            ' parameters, layouts and properties. The declaration is inserted before the root so
            ' it comes first in the file.
            Dim MyDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim MyXmlDeclaration As Xml.XmlDeclaration
            MyXmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim MyXmlRootElement As Xml.XmlElement
            MyXmlRootElement = MyDoc.CreateElement("QueryEditor")
            MyXmlRootElement.SetAttribute("name", MyName)
            MyXmlRootElement.SetAttribute("description", "")
            MyDoc.AppendChild(MyXmlRootElement)
            MyDoc.InsertBefore(MyXmlDeclaration, MyXmlRootElement)

            Dim MyXmlCDataSection As System.Xml.XmlCDataSection
            Dim MyXmlElement As Xml.XmlElement

            MyXmlElement = MyDoc.CreateElement("Server")
            MyXmlElement.SetAttribute("name", MyServerName)
            MyXmlRootElement.AppendChild(MyXmlElement)

            MyXmlElement = MyDoc.CreateElement("Database")
            MyXmlElement.SetAttribute("name", MyDatabaseName)
            MyXmlRootElement.AppendChild(MyXmlElement)

            MyXmlElement = MyDoc.CreateElement("Cube")
            MyXmlElement.SetAttribute("name", MyCubeName)
            MyXmlRootElement.AppendChild(MyXmlElement)

            MyXmlElement = MyDoc.CreateElement("QueryCommand")
            MyXmlRootElement.AppendChild(MyXmlElement)
            ' The substituted MDX is stored when there is one, and an empty MyMdx falls back to
            ' the dataset's original command text. CDATA keeps characters such as < and & in the
            ' MDX as they are.
            If MyMdx <> "" Then
                MyXmlCDataSection = MyDoc.CreateCDataSection(MyMdx)
            Else
                MyXmlCDataSection = MyDoc.CreateCDataSection(MyItem.ReportDataSetQuery.CommandText)
            End If
            MyXmlElement.AppendChild(MyXmlCDataSection)

            MyXmlElement = MyDoc.CreateElement("QueryInternalQueries")
            MyXmlRootElement.AppendChild(MyXmlElement)
            MyXmlElement = MyDoc.CreateElement("QueryParameters")
            MyXmlRootElement.AppendChild(MyXmlElement)
            MyXmlElement = MyDoc.CreateElement("QueryLayouts")
            MyXmlRootElement.AppendChild(MyXmlElement)
            MyXmlElement = MyDoc.CreateElement("QueryProperties")
            MyXmlRootElement.AppendChild(MyXmlElement)

            ' The writer overwrites any existing file of the same name and uses the application's
            ' default encoding. It is closed before QueryEditor reads the file back.
            Dim MyStreamWriter As New System.IO.StreamWriter(MyOutputPath, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDoc.Save(MyStreamWriter)
            If Not MyStreamWriter Is Nothing Then
                MyStreamWriter.Close()
            End If

            ' QueryEditor loads the file just written. Only a document it reports as valid is
            ' registered with the solution.
            MyQueryEditor = New QueryEditor(MySolution, MyOutputPath)
            If MyQueryEditor.IsValidDocument Then
                MyResult = MySolution.RegisterEditorQuery(MyQueryEditor, MyError)
                If MyResult Then
                    MyResult = True
                Else
                    MyResult = False
                End If
            Else
                MyResult = False
            End If
        Catch ex As Exception
        End Try

        If Not MyResult Then Return Nothing

        If MyQueryEditor Is Nothing Then Return Nothing

        Try
            ' FindNode is set to Nothing before each FindTreeNode call and checked after it, so a
            ' node left over from an earlier search cannot pass the check. This first search looks
            ' for the node of the solution's query-editor collection, which receives the new item.
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(MyQueryEditor.Solution.QueryEditors.ObjectID, Nothing, True)
            If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then
                Return Nothing
            End If
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddQueryEditorItem(MyQueryEditor, FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode)
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode = Nothing
            ' The second search finds the new editor's own node by its ObjectID and scrolls it
            ' into view. The editor is returned only when both searches succeed.
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindTreeNode(MyQueryEditor.ObjectID, Nothing, True)
            If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode Is Nothing Then
                Return Nothing
            End If
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.FindNode.EnsureVisible()
            Return MyQueryEditor
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces the cube name with the first cube listed in the cellset's OLAP metadata. Any
    ''' missing level in that chain, or an exception, leaves the name that was passed in unchanged.
    ''' </summary>
    Private Sub ExtractCubeNameFromCellset(ByRef MyCellSet As CellSet, ByRef MyCubeName As String)
        Try
            If MyCellSet Is Nothing Then Exit Sub
            If MyCellSet.OlapInfo Is Nothing Then Exit Sub
            If MyCellSet.OlapInfo.CubeInfo Is Nothing Then Exit Sub
            If MyCellSet.OlapInfo.CubeInfo.Cubes Is Nothing Then Exit Sub
            If MyCellSet.OlapInfo.CubeInfo.Cubes.Count <= 0 Then Exit Sub
            MyCubeName = MyCellSet.OlapInfo.CubeInfo.Cubes(0).CubeName
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds a QueryParameter from a report parameter, with the trimmed name, the given default
    ''' value, an empty description and member property names, and start position 1. If construction
    ''' or an assignment throws, whatever was built so far is returned, possibly Nothing.
    ''' </summary>
    Private Function GetParameter(ByRef MyParent As QueryBase, _
                                  ByRef MyReportParameter As GarroTix.ReportingServices.ObjectModel.ReportParameter, _
                                  ByVal MySubstitutionMode As QueryParameterSubstitutionModeEnumeration, _
                                  ByVal MyDefaultValue As String) As QueryParameter
        Dim MyReturn As QueryParameter = Nothing
        Try


            MyReturn = New QueryParameter(MyParent)
            MyReturn.MdxParameterName = Trim(MyReportParameter.Name)
            MyReturn.MdxParameterDescription = ""
            MyReturn.MdxParameterDefaultValue = MyDefaultValue
            MyReturn.MdxParameterMemberPropertyLevelName = ""
            MyReturn.MdxParameterMemberPropertyUniqueName = ""
            MyReturn.MdxParameterStartPosition = 1

            Select Case MySubstitutionMode
                Case QueryParameterSubstitutionModeEnumeration.Default
                Case QueryParameterSubstitutionModeEnumeration.CaptionProperty
                Case QueryParameterSubstitutionModeEnumeration.UniqueNameProperty
                Case QueryParameterSubstitutionModeEnumeration.NameProperty
            End Select

        Catch ex As Exception

        End Try

        Return MyReturn

    End Function

#End Region

    ''' <summary>
    ''' Properties works only for server nodes. DirectCast throws for any other Tag, accessing a
    ''' missing selection throws as well, and either exception goes to GarroTix.Utility.Ostalo.E.
    ''' Mouse-down enables the item only for servers.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuProperties.Click
        Dim MyForm As DialogProperties = New DialogProperties()
        Try
            Dim MyServer As ReportingServices.ObjectModel.Server = DirectCast(Me.TreeViewControl.SelectedNode.Tag, ReportingServices.ObjectModel.Server)
            MyForm.ShowProperty(MyServer)
            MyForm.ShowDialog(Me)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copy stores the selected report in source, which enables Paste at the next mouse-down. The
    ''' Desktop_Viewer edition gets the restriction message instead.
    ''' </summary>
    Private Sub OnMenuCopy(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopy.Click
        If FormMain.MainForm.ProductEdition = Common.Licensing.License.ProductLevelEnum.Desktop_Viewer Then
            FormMain.MainForm.EditionRestrictionMessasge("ROCopy")
            Exit Sub
        End If
        If Not Me.TreeViewControl.SelectedNode Is Nothing Then
            Me.source = CType(Me.TreeViewControl.SelectedNode.Tag, ReportingServices.ObjectModel.Report)
        End If
    End Sub

    ''' <summary>
    ''' Past the edition check, Paste only clears source, so Paste is disabled again at the next
    ''' mouse-down.
    ''' </summary>
    Private Sub OnMenuPaste(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPaste.Click
        If FormMain.MainForm.ProductEdition = Common.Licensing.License.ProductLevelEnum.Desktop_Viewer Then
            FormMain.MainForm.EditionRestrictionMessasge("ROPaste")
            Exit Sub
        End If
        Me.source = Nothing
    End Sub

    ''' <summary>
    ''' Edit renames a disconnected server and changes its URL in place. Mouse-down enables it only
    ''' for disconnected server nodes, and DirectCast requires a Server Tag.
    ''' </summary>
    Private Sub OnMenuEdit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEdit.Click
        If Not Me.TreeViewControl.SelectedNode Is Nothing Then
            Dim MyServer As ReportingServices.ObjectModel.Server = DirectCast(Me.TreeViewControl.SelectedNode.Tag, ReportingServices.ObjectModel.Server)
            Dim oldName As String = MyServer.Name
            ' UpdateServer receives the old name with "FOREDITINGONLY" appended, captured before
            ' the name changes, so a server named Prod is passed as ProdFOREDITINGONLY.
            Dim oldNameHash As String = String.Concat(oldName, "FOREDITINGONLY")
            Dim MyDialogRegisterServer As DialogRegisterServer = New DialogRegisterServer(MyServer.Name, MyServer.RegisteredUrl)
            MyDialogRegisterServer.ShowDialog(FormMain.MainForm)
            If MyDialogRegisterServer.DialogOk Then
                MyServer.Name = MyDialogRegisterServer.ItemName
                ' The new location is written to both RegisteredUrl and Url.
                MyServer.RegisteredUrl = MyDialogRegisterServer.ItemLocation
                MyServer.Url = MyDialogRegisterServer.ItemLocation

                ' The node caption follows the new name only after the report client has been
                ' given the updated server.
                FormMain.MainForm.ReportClient.UpdateServer(MyServer, oldNameHash)
                Me.TreeViewControl.SelectedNode.Text = MyServer.Name
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds a standalone Report with a name, a catalog path and a new Server object made from the
    ''' given name and URL, not taken from the tree. ExecuteEX can open such a report, and when its
    ''' ServerUrl is empty it swaps in the registered server of the same name.
    ''' </summary>
    Public Function GetReport(ByVal serverName As String, ByVal serverURL As String, ByVal rptName As String, ByVal rptPath As String) As ReportingServices.ObjectModel.Report
        Dim rep As New ReportingServices.ObjectModel.Report
        rep.Name = rptName
        rep.CatalogItem.Path = rptPath
        rep.Server = New ReportingServices.ObjectModel.Server(serverName, serverURL)

        Return rep
    End Function
End Class
End Namespace
