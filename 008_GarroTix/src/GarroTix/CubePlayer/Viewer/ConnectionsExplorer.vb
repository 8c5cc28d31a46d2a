' Lists the registered OLAP cube connections in a single-column list view and handles the actions
' on them through a context menu, double-click and drag. The list is rebuilt from
' SolutionClient.InteropAdomdServerClient.Connections, and each item's Tag holds its Connection.
' mvarSelectedListItem tracks the item that later menu handlers act on: mouse-down sets it, fills
' the popup and enables items, then mouse-up shows the popup. Menu items are created by
' InitialiseControlState, labelled by ResetLocalization and gated by product edition in
' SetEditionRestrictionsConnectionExplorer. Renames, reorders and server/database/cube changes go
' through RenameConnection and are then written back to the start page, repository files or a
' configuration file.
Option Explicit On

Imports GarroTix.CubePlayer.MDI
Imports GarroTix.CubePlayer.ExtendedObjects
Imports GarroTix.CubePlayer.HelperClasses
Imports GarroTix.Xml.Schema
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.IO
Imports System.Security.AccessControl
Imports GarroTix.Common

Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Relies on the base list view's ListViewControl, PopupMenu and NodeHitTest. The handlers expect
''' each item's Tag to be a Connection and check its exact type before acting.
''' </summary>
Public Class ConnectionsExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Clears both item trackers and creates the tooltip helper. The helper is bound to
    ''' ListViewControl's window handle, so it must be created after InitializeComponent has built
    ''' the control. Reading Handle forces that handle to be created.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '''' This call is required by the Windows Form Designer.
        InitializeComponent()
        '''' Add any initialization after the InitializeComponent() call

        mvarSelectedListItem = Nothing
        mvarMouseOverListItem = Nothing
        mvarTooltip = New GarroTix.Common.Tooltips(ListViewControl.Handle.ToInt32, "", True, 1000, True, _
            Color.LightYellow, Color.Black)
    End Sub

#End Region
    ''' <summary>
    ''' Re-applies localized text to menu items that InitialiseControlState has already created; it
    ''' dereferences each field, so those items must exist. The "F5 - ", "Del - ", "F2 - " and "F3 -
    ''' " prefixes only show a key in the caption, because no shortcut key is assigned here.
    ''' </summary>
    Friend Sub ResetLocalization()
        Me.MenuNewDesigner.Text = "F5 - " & My.Resources.CubePlayerLocalization.Z00003_MENU_NEW_DESIGNER
        Me.MenuNewEditor.Text = My.Resources.CubePlayerLocalization.Z00003_MENU_NEW_EDITOR
        Me.MenuConnectToWorkspace.Text = My.Resources.CubePlayerLocalization.MENU_CONNECT_TO_WORKSPACE
        Me.MenuAddNewConnection.Text = My.Resources.CubePlayerLocalization.MENU_NEW_CONNECTION
        Me.MenuDelete.Text = "Del - " & My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        Me.MenuRename.Text = "F2 - " & My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
        Me.MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
        ' MenuRefresh gets the disconnect caption, which matches MenuRefresh_Click: that handler
        ' closes documents and disconnects rather than reloading the list.
        Me.MenuRefresh.Text = My.Resources.CubePlayerLocalization.Z00031_CONNECTION_EXPLORER_DISCONNECT
        Me.MenuEdit.Text = "F3 - " & My.Resources.CubePlayerLocalization.MENU_EDIT
        Me.MenuMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
        Me.MenuMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        ' Edition rules are reapplied here, so calling this method on its own still leaves the
        ' menus gated by edition.
        SetEditionRestrictionsConnectionExplorer()
    End Sub

    ''' <summary>
    ''' Builds fresh ToolStripMenuItem instances for every menu field. Because the fields are bound
    ''' with Handles clauses, assigning a new instance moves the Click subscription to the new item,
    ''' so the handlers below keep working after a rebuild such as the one in OnMenuEdit. New items
    ''' start enabled, which is why edition restrictions are applied at the end.
    ''' </summary>
    Friend Sub InitialiseControlState()
        ' This item is added to the popup and enabled on mouse-down, but it does not appear while
        ' Visible stays False.
        Me.MenuConnectToWorkspace = New System.Windows.Forms.ToolStripMenuItem("Connect To Workspace")
        Me.MenuConnectToWorkspace.Visible = False

        Me.MenuAddNewConnection = New System.Windows.Forms.ToolStripMenuItem("New Connection...")

        ' The designer and editor items take their captions from resources here. The others get
        ' English placeholder text, which ResetLocalization replaces.
        Me.MenuNewDesigner = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00003_MENU_NEW_DESIGNER)
        Me.MenuNewDesigner.Image = FormMain.MainForm.ImageList16.Images(6)
        Me.MenuNewEditor = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00003_MENU_NEW_EDITOR)
        Me.MenuNewEditor.Image = FormMain.MainForm.ImageList16.Images(7)

        Me.MenuDelete = New System.Windows.Forms.ToolStripMenuItem("Delete")
        Me.MenuRename = New System.Windows.Forms.ToolStripMenuItem("Rename")
        Me.MenuProperties = New System.Windows.Forms.ToolStripMenuItem("Properties...")
        Me.MenuRefresh = New System.Windows.Forms.ToolStripMenuItem("Refresh")
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem("Edit")

        Me.MenuMoveUp = New System.Windows.Forms.ToolStripMenuItem("MoveUp")
        Me.MenuMoveDown = New System.Windows.Forms.ToolStripMenuItem("MoveDown")

        ' Icons come by index from the main form's shared ImageList16. The indexes 109 and 110
        ' used here are the same ones the list items use for the connected and not-connected
        ' states.
        Me.MenuAddNewConnection.Image = FormMain.MainForm.ImageList16.Images(110)
        Me.MenuConnectToWorkspace.Image = FormMain.MainForm.ImageList16.Images(109)
        Me.MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        Me.MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)
        Me.MenuProperties.Image = FormMain.MainForm.ImageList16.Images(30)
        Me.MenuMoveUp.Image = FormMain.MainForm.ImageList16.Images(34)
        Me.MenuMoveDown.Image = FormMain.MainForm.ImageList16.Images(35)
        Me.MenuRefresh.Image = My.Resources.Disconnect.ToBitmap
        SetEditionRestrictionsConnectionExplorer()
    End Sub

    ''' <summary>
    ''' Sets each item's icon from a live lookup. For every list item holding a Connection, it asks
    ''' the ADOMD server client for the cube matching the item's server, database and cube names,
    ''' then uses 109 when that cube reports IsConnected and 110 otherwise. The error-info value
    ''' passed in is not read afterwards. RefreshConnectionsState does the same job from the
    ''' Connection's own IsCubeConnected flag and does not query the client.
    ''' </summary>
    Friend Sub RefreshConnectionsState1()
        If Me.ListViewControl.Items Is Nothing Then

            Exit Sub
        End If
        ' An empty list ends the method before the start page is reached, so the start-page nodes
        ' keep their current icons in that case.
        If Me.ListViewControl.Items.Count = 0 Then

            Exit Sub
        End If
        Dim li As ListViewItem
        For Each li In Me.ListViewControl.Items
            ' GetType Is compares exact runtime types, so a Tag holding a subclass of Connection
            ' is skipped just like an unrelated object.
            If Not li.Tag Is Nothing AndAlso li.Tag.GetType Is GetType(Connection) Then
                Dim c As Connection = li.Tag
                Dim vi As VirtualErrorInfoBase = Nothing

                Dim cc As Cube = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Cube(c.ServerName, c.DatabaseName, c.CubeName, vi, False)
                ' When the lookup returns Nothing, the item keeps whatever icon it already had.
                If Not cc Is Nothing Then
                    If cc.IsConnected Then
                        li.ImageIndex = 109
                    Else
                        li.ImageIndex = 110
                    End If
                End If
            End If

        Next
        ' Walks the start page's SNDefaultConnection super nodes from index 1 onward. Node 0 is
        ' never updated, and with fewer than two nodes nothing happens. Each object on the chain
        ' is checked for Nothing first, so a start page that has not been built yet simply ends
        ' the method.
        If Not FormMain.MainForm.DCStartPage Is Nothing Then
            If Not FormMain.MainForm.DCStartPage.SNDefaultConnection Is Nothing Then
                If Not FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel Is Nothing Then
                    If Not FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes Is Nothing Then
                        If FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes.Count > 1 Then
                            For i As Integer = 1 To FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes.Count - 1
                                Dim sn As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
                                sn = FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes(i)
                                If Not sn Is Nothing AndAlso Not sn.Tag Is Nothing AndAlso sn.Tag.GetType Is GetType(Connection) Then
                                    Dim c As Connection = sn.Tag
                                    Dim vi As VirtualErrorInfoBase = Nothing

                                    Dim cc As Cube = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Cube(c.ServerName, c.DatabaseName, c.CubeName, vi, False)
                                    If Not cc Is Nothing Then
                                        If cc.IsConnected Then
                                            sn.ImageIndex = 109
                                        Else
                                            sn.ImageIndex = 110
                                        End If
                                    End If

                                End If

                            Next
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recolours list items and start-page nodes from Connection.IsCubeConnected without calling
    ''' the server client. An empty list returns before the start page is touched, so its nodes keep
    ''' their old icons.
    ''' </summary>
    Friend Sub RefreshConnectionsState()
        If Me.ListViewControl.Items Is Nothing Then

            Exit Sub
        End If
        If Me.ListViewControl.Items.Count = 0 Then

            Exit Sub
        End If
        Dim li As ListViewItem
        For Each li In Me.ListViewControl.Items
            If Not li.Tag Is Nothing AndAlso li.Tag.GetType Is GetType(Connection) Then
                Dim c As Connection = li.Tag
                ' 109 marks a connected cube and 110 a disconnected one, the same convention
                ' InitailiseConnectionsState uses when it creates the items.
                If c.IsCubeConnected Then
                    li.ImageIndex = 109
                Else
                    li.ImageIndex = 110
                End If
            End If
        Next

        ' Same traversal as in RefreshConnectionsState1: super nodes from index 1 to Count - 1,
        ' and only those whose Tag is exactly a Connection.
        If Not FormMain.MainForm.DCStartPage Is Nothing Then
            If Not FormMain.MainForm.DCStartPage.SNDefaultConnection Is Nothing Then
                If Not FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel Is Nothing Then
                    If Not FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes Is Nothing Then
                        If FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes.Count > 1 Then
                            For i As Integer = 1 To FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes.Count - 1
                                Dim sn As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode
                                sn = FormMain.MainForm.DCStartPage.SNDefaultConnection.SuperLevel.SuperNodes(i)
                                If Not sn Is Nothing AndAlso Not sn.Tag Is Nothing AndAlso sn.Tag.GetType Is GetType(Connection) Then
                                    Dim c As Connection = sn.Tag

                                    If c.IsCubeConnected Then
                                        sn.ImageIndex = 109
                                    Else
                                        sn.ImageIndex = 110
                                    End If
                                End If

                            Next
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list from the server client's Connections in collection order, so right after
    ''' this runs list index i matches Connections(i), which MoveUp and MoveDown depend on. If any
    ''' object on the chain is Nothing or the collection is empty, the method returns before
    ''' Items.Clear, so the old items stay on screen. Afterwards the last item is selected and
    ''' becomes mvarSelectedListItem, so commands then act on the newest connection.
    ''' </summary>
    Friend Sub InitailiseConnectionsState()

        If FormMain.MainForm.SolutionClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections.Count <= 0 Then

            Exit Sub
        End If
        ' The ImageIndex values 109 and 110 set below refer to entries in this shared list.
        Me.ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        Me.ListViewControl.Items.Clear()
        Dim c As Connection
        For Each c In FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
            ' Items.Add returns the new item, and its Tag then keeps the Connection object itself.
            ' The displayed text is taken from DisplayName once, so a later rename must update
            ' Text explicitly, as OnMenuRename does.
            Dim li As ListViewItem = Me.ListViewControl.Items.Add(c.DisplayName)
            If c.IsCubeConnected Then
                li.ImageIndex = 109
            Else
                li.ImageIndex = 110
            End If
            li.Tag = c
        Next
        ' BeginUpdate suspends repainting while icons are recalculated and the selection changes;
        ' it must be paired with the EndUpdate at the end, or the control stays unpainted.
        Me.ListViewControl.BeginUpdate()
        RefreshConnectionsState()
        ' Clearing first leaves only one selected item. Items(Count - 1) exists because the early
        ' checks guarantee at least one connection.
        Me.ListViewControl.SelectedItems.Clear()
        Me.ListViewControl.Items(Me.ListViewControl.Items.Count - 1).Selected = True
        Dim indexx As Integer = -1
        Try
            indexx = Me.ListView.SelectedIndices(0)
        Catch ex As Exception
        End Try

        mvarSelectedListItem = Me.ListViewControl.Items(Me.ListViewControl.Items.Count - 1)
        Me.ListViewControl.EndUpdate()
    End Sub
    ''' <summary>
    ''' Same rebuild as InitailiseConnectionsState, except that it selects and tracks the item at
    ''' SelectedItemListView instead of the last one. MoveUp and MoveDown set that field to the
    ''' moved connection's new position before calling this. An index outside 0 to Count - 1 throws
    ''' ArgumentOutOfRangeException after the list has been rebuilt; those callers catch it.
    ''' </summary>
    Private Sub InitailiseConnectionsState_1()

        If FormMain.MainForm.SolutionClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections.Count <= 0 Then

            Exit Sub
        End If
        Me.ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        Me.ListViewControl.Items.Clear()
        Dim c As Connection
        For Each c In FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
            Dim li As ListViewItem = Me.ListViewControl.Items.Add(c.DisplayName)
            If c.IsCubeConnected Then
                li.ImageIndex = 109
            Else
                li.ImageIndex = 110
            End If
            li.Tag = c
        Next
        Me.ListViewControl.BeginUpdate()
        RefreshConnectionsState()
        Me.ListViewControl.SelectedItems.Clear()
        ' SelectedItemListView keeps its last value between calls and starts at 0.
        Me.ListViewControl.Items(Me.SelectedItemListView).Selected = True
        Dim indexx As Integer = -1
        Try
            indexx = Me.ListView.SelectedIndices(0)
        Catch ex As Exception
        End Try

        mvarSelectedListItem = Me.ListViewControl.Items(Me.SelectedItemListView)
        Me.ListViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Shows the create-connection dialog modally with the main form's solution client, language
    ''' and image lists. Only an OK result with a non-null Connection triggers a full list rebuild,
    ''' which then selects the last item, normally the new one. The dialog is closed and disposed
    ''' once ShowDialog returns, because a form shown modally is not disposed automatically when it
    ''' closes.
    ''' </summary>
    Friend Sub AddNewConnection()

        If FormMain.MainForm.SolutionClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Exit Sub
        End If

        Dim frm As New Dialogs.MSOlap80.InteropAdomd.DialogCreateCubeConnection(FormMain.MainForm.SolutionClient, FormMain.MainForm.SelectedLanguage)
        frm.ImageList16 = FormMain.MainForm.ImageList16
        frm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        frm.InitialiseControlState()

        frm.ShowDialog(Me)
        If frm.DialogOk AndAlso Not (frm.Connection Is Nothing) Then
            InitailiseConnectionsState()
        End If
        frm.Close()
        frm.Dispose()
        frm = Nothing

    End Sub

    ''' <summary>
    ''' Same dialog flow as AddNewConnection, but it hands the created Connection back to the
    ''' caller. Nothing means either that an object on the solution client chain was missing or that
    ''' the user did not confirm with a connection.
    ''' </summary>
    Friend Function GetNewConnection() As Connection
        Dim con As Connection = Nothing

        If FormMain.MainForm.SolutionClient Is Nothing Then

            Return con
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Return con
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Return con
        End If

        Dim frm As New Dialogs.MSOlap80.InteropAdomd.DialogCreateCubeConnection(FormMain.MainForm.SolutionClient, FormMain.MainForm.SelectedLanguage)
        frm.ImageList16 = FormMain.MainForm.ImageList16
        frm.ImageList16Olap = FormMain.MainForm.ImageList16Olap
        frm.InitialiseControlState()

        frm.ShowDialog(Me)
        If frm.DialogOk AndAlso Not (frm.Connection Is Nothing) Then
            con = frm.Connection

            InitailiseConnectionsState()
        End If
        frm.Close()
        frm.Dispose()
        frm = Nothing
        Return con
    End Function
    ''' <summary>
    ''' Passes the tracked Connection to the workspace explorer, with flags choosing a designer, an
    ''' editor or both. When the explorer reports success, its tab strip switches to page index 3.
    ''' Whenever a connection was tracked, the list is rebuilt afterwards, so the selection moves to
    ''' the last item. With no tracked connection the function returns at once.
    ''' </summary>
    Friend Function ConnectToWorkspace(ByVal connectDesigner As Boolean, ByVal connectEditor As Boolean) As Boolean
        If Connection Is Nothing Then
            Exit Function
        End If

        If FormMain.MainForm.DCWorkspaceExplorer.ConnectToWorkspace(Connection, connectDesigner, connectEditor) Then
            FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3
        End If
        InitailiseConnectionsState()
    End Function

    ''' <summary>
    ''' After the base layout runs, stretches the first column to the control's full width, so the
    ''' single name column fills the view.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        If Not Me.ListViewControl Is Nothing AndAlso Me.ListViewControl.Columns.Count > 0 Then
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width
        End If

    End Sub

    ''' <summary>
    ''' Each click starts by clearing the tooltip, the tracked item and the popup, and by disabling
    ''' the item-specific commands. They are re-enabled only when NodeHitTest finds an item under
    ''' the cursor whose Tag is exactly a Connection. Clicking empty space leaves the popup empty,
    ''' and OnListViewMouseUp treats that as the signal not to show a menu.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not mvarTooltip Is Nothing Then
            mvarTooltip.ToolTipText = ""
        End If


        mvarSelectedListItem = Nothing

        ' The project explorer's connect label follows the same enabled state as the menu, so both
        ' entry points agree.
        FormMain.MainForm.DCProjectExplorer.LabelConnectConnection.Enabled = False
        MenuNewDesigner.Enabled = False
        MenuNewEditor.Enabled = False
        MenuConnectToWorkspace.Enabled = False
        MenuDelete.Enabled = False
        MenuRename.Enabled = False
        MenuProperties.Enabled = False
        MenuEdit.Enabled = False

        PopupMenu.Items.Clear()

        If ListViewControl.Items Is Nothing Then
            Exit Sub
        End If

        If ListViewControl.Items.Count <= 0 Then
            Exit Sub
        End If

        ' Connection, delete, rename, edit, properties and the move commands read
        ' mvarSelectedListItem later, so it is set from the clicked point rather than from the
        ' list's own selection.
        mvarSelectedListItem = NodeHitTest(e.X, e.Y)

        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If

        If mvarSelectedListItem.Tag Is Nothing Then
            Exit Sub
        End If

        If mvarSelectedListItem.Tag.GetType IsNot GetType(Connection) Then
            Exit Sub
        End If
        FormMain.MainForm.DCProjectExplorer.LabelConnectConnection.Enabled = True
        MenuConnectToWorkspace.Enabled = True
        MenuNewDesigner.Enabled = True
        MenuNewEditor.Enabled = True
        MenuDelete.Enabled = True
        MenuRename.Enabled = True
        MenuProperties.Enabled = True

        ' Edit is offered only for a connection that is not currently connected; any exception
        ' while reading IsConnected leaves it disabled. The edition rules applied at the end turn
        ' Edit off again for each edition they handle.
        MenuEdit.Enabled = False
        Try
            Dim c As Connection = mvarSelectedListItem.Tag
            If Not c.IsConnected Then
                MenuEdit.Enabled = True
            End If
        Catch ex As Exception
        End Try

        ' The popup is rebuilt from scratch on every qualifying click, with the items in display
        ' order and new separator objects between the groups.
        PopupMenu.Items.Add(MenuNewDesigner)
        PopupMenu.Items.Add(MenuNewEditor)
        PopupMenu.Items.Add(MenuAddNewConnection)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuConnectToWorkspace)
        PopupMenu.Items.Add(MenuRefresh)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuDelete)
        PopupMenu.Items.Add(MenuRename)
        PopupMenu.Items.Add(MenuEdit)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuMoveUp)
        PopupMenu.Items.Add(MenuMoveDown)
        PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        PopupMenu.Items.Add(MenuProperties)

        ' Only reached when a Connection was hit. The edition can then disable add, connect,
        ' designer, editor and edit even though they were enabled just above.
        SetEditionRestrictionsConnectionExplorer()
    End Sub
    ''' <summary>
    ''' Enables or disables commands according to ProductEdition. EditionNoRun and PublicationOnly
    ''' get identical results: no adding, connecting, designer or editor, while delete, rename and
    ''' properties stay available. Standard allows adding, connecting and the designer, but not the
    ''' editor. Each of the three branches disables Edit, and any other edition leaves every state
    ''' untouched. The menu fields are checked for Nothing, but the project explorer labels are not,
    ''' so those labels must already exist.
    ''' </summary>
    Private Sub SetEditionRestrictionsConnectionExplorer()
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.EditionNoRun Then

            FormMain.MainForm.DCProjectExplorer.LabelConnectConnection.Enabled = False
            FormMain.MainForm.DCProjectExplorer.LabelAddConnection.Enabled = False

            If Not MenuAddNewConnection Is Nothing Then
                MenuAddNewConnection.Enabled = False
            End If
            If Not MenuConnectToWorkspace Is Nothing Then
                MenuConnectToWorkspace.Enabled = False
            End If
            If Not MenuNewDesigner Is Nothing Then
                MenuNewDesigner.Enabled = False
            End If
            If Not MenuNewEditor Is Nothing Then
                MenuNewEditor.Enabled = False
            End If
            If Not MenuDelete Is Nothing Then
                MenuDelete.Enabled = True
            End If
            If Not MenuRename Is Nothing Then
                MenuRename.Enabled = True
            End If
            If Not MenuProperties Is Nothing Then
                MenuProperties.Enabled = True
            End If
            If Not MenuEdit Is Nothing Then
                MenuEdit.Enabled = False
            End If

        ElseIf FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.PublicationOnly Then
            FormMain.MainForm.DCProjectExplorer.LabelConnectConnection.Enabled = False
            FormMain.MainForm.DCProjectExplorer.LabelAddConnection.Enabled = False

            If Not MenuAddNewConnection Is Nothing Then
                MenuAddNewConnection.Enabled = False
            End If
            If Not MenuConnectToWorkspace Is Nothing Then
                MenuConnectToWorkspace.Enabled = False
            End If
            If Not MenuNewDesigner Is Nothing Then
                MenuNewDesigner.Enabled = False
            End If
            If Not MenuNewEditor Is Nothing Then
                MenuNewEditor.Enabled = False
            End If
            If Not MenuDelete Is Nothing Then
                MenuDelete.Enabled = True
            End If
            If Not MenuRename Is Nothing Then
                MenuRename.Enabled = True
            End If
            If Not MenuProperties Is Nothing Then
                MenuProperties.Enabled = True
            End If
            If Not MenuEdit Is Nothing Then
                MenuEdit.Enabled = False
            End If

        ElseIf FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Standard Then
            FormMain.MainForm.DCProjectExplorer.LabelConnectConnection.Enabled = True
            FormMain.MainForm.DCProjectExplorer.LabelAddConnection.Enabled = True

            If Not MenuAddNewConnection Is Nothing Then
                MenuAddNewConnection.Enabled = True
            End If
            If Not MenuConnectToWorkspace Is Nothing Then
                MenuConnectToWorkspace.Enabled = True
            End If
            If Not MenuNewDesigner Is Nothing Then
                MenuNewDesigner.Enabled = True
            End If
            If Not MenuNewEditor Is Nothing Then
                MenuNewEditor.Enabled = False
            End If
            If Not MenuDelete Is Nothing Then
                MenuDelete.Enabled = True
            End If
            If Not MenuRename Is Nothing Then
                MenuRename.Enabled = True
            End If
            If Not MenuProperties Is Nothing Then
                MenuProperties.Enabled = True
            End If
            If Not MenuEdit Is Nothing Then
                MenuEdit.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the popup only for a right click that follows a mouse-down which filled it. Move Up
    ''' and Move Down depend on the list's selected index: with one item both are off; with three
    ''' items, index 0 allows only down, index 2 allows only up and index 1 allows both.
    ''' SelectedIndices(0) assumes the list has a selection whenever it holds more than one item.
    ''' The menu opens at the click point converted to screen coordinates.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If PopupMenu.Items.Count <= 0 Then
            Exit Sub
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ListViewControl.Items.Count > 1 Then
                'moze da se prebacuje
                If ListViewControl.SelectedIndices(0) = 0 Then
                    MenuMoveDown.Enabled = True
                    MenuMoveUp.Enabled = False
                ElseIf ListViewControl.SelectedIndices(0) = ListViewControl.Items.Count - 1 Then
                    MenuMoveDown.Enabled = False
                    MenuMoveUp.Enabled = True
                Else
                    MenuMoveDown.Enabled = True
                    MenuMoveUp.Enabled = True
                End If
            Else
                MenuMoveDown.Enabled = False
                MenuMoveUp.Enabled = False
            End If

            Dim p As New System.Drawing.Point(e.X, e.Y)
            Me.PopupMenu.Show(Me.ListViewControl.PointToScreen(p))
        End If
    End Sub

    ''' <summary>
    ''' While the global ShowToolTip setting is on, shows the hovered Connection's ShortTooltip. The
    ''' text is assigned only when it differs, so moving within one item does not reset the tooltip
    ''' on every event. Over empty space, or over an item with no Tag, the tooltip is cleared; a Tag
    ''' of another type leaves the previous text in place.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If FormMain.MainForm.ShowToolTip = False Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        Dim tt As String = ""
        mvarMouseOverListItem = NodeHitTest(e.X, e.Y)

        If mvarMouseOverListItem Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        If mvarMouseOverListItem.Tag Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        If mvarMouseOverListItem.Tag.GetType IsNot GetType(Connection) Then
            Exit Sub
        End If
        Dim c As Connection = mvarMouseOverListItem.Tag
        tt = c.ShortTooltip
        If Not tt = mvarTooltip.ToolTipText Then
            mvarTooltip.ToolTipText = tt
        End If

    End Sub
    ''' <summary>
    ''' Clears the tooltip text when the control loses focus.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        mvarTooltip.ToolTipText = ""
    End Sub
    ''' <summary>
    ''' Starts a copy drag for a left-dragged list item whose Tag is exactly a Connection. The data
    ''' is stored under the Connection type, so a drop target retrieves it with
    ''' GetData(GetType(Connection)). PublicationOnly shows the edition message with code "D"
    ''' instead of dragging, while every other edition, EditionNoRun included, reaches DoDragDrop.
    ''' </summary>
    Protected Overrides Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then

            If e.Item.GetType Is GetType(Windows.Forms.ListViewItem) Then
                Dim li As Windows.Forms.ListViewItem = e.Item
                Dim o As Object = li.Tag
                If o Is Nothing Then
                    Exit Sub
                End If
                Dim t As System.Type = o.GetType
                If Not t Is GetType(Connection) Then
                    Exit Sub
                End If
                Dim d As System.Windows.Forms.DataObject = New System.Windows.Forms.DataObject
                Dim e2 As System.Windows.Forms.DragDropEffects = System.Windows.Forms.DragDropEffects.Copy
                d.SetData(t, o)
                If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.PublicationOnly Then
                    FormMain.MainForm.EditionRestrictionMessasge("D")
                    Exit Sub
                Else
                    Me.ListViewControl.DoDragDrop(d, e2)
                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Double-click opens a designer for the tracked connection, except in EditionNoRun and
    ''' PublicationOnly, where it does nothing.
    ''' </summary>
    Protected Overrides Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.EditionNoRun Then

            Exit Sub
        ElseIf FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.PublicationOnly Then

            Exit Sub
        End If

        ConnectToWorkspace(True, False)
    End Sub

    ''' <summary>
    ''' Returns the tracked item's Connection, or Nothing when no item is tracked, the item has no
    ''' Tag, or the Tag is not exactly a Connection. It follows mvarSelectedListItem, not the list
    ''' view's selection, so it reflects the last mouse-down or list rebuild.
    ''' </summary>
    Public ReadOnly Property Connection() As Connection
        Get
            If mvarSelectedListItem Is Nothing Then
                Return Nothing
            End If
            If mvarSelectedListItem.Tag Is Nothing Then
                Return Nothing
            End If
            If mvarSelectedListItem.Tag.GetType IsNot GetType(Connection) Then
                Return Nothing
            End If
            Return mvarSelectedListItem.Tag
        End Get
    End Property


    ''' <summary>
    ''' The item that the menu commands act on. It is set by mouse-down and by the list rebuilds,
    ''' cleared at the start of each mouse-down, and cleared after deleting the only item.
    ''' </summary>
    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
    ''' <summary>
    ''' The position that InitailiseConnectionsState_1 selects after rebuilding; MoveUp and MoveDown
    ''' write it.
    ''' </summary>
    Private SelectedItemListView As Integer = 0
    ''' <summary>
    ''' The item under the mouse at the last move event; only the hover tooltip uses it.
    ''' </summary>
    Private mvarMouseOverListItem As System.Windows.Forms.ListViewItem
    ''' <summary>
    ''' Rewrites the configuration file at path. For each Connection element whose first ServerName,
    ''' DatabaseName and CubeName descendants exactly equal the old values, it sets them to the new
    ''' values and saves the whole document back. The comparison is case-sensitive and treats "*" as
    ''' literal text. A file with no Connection elements is left untouched. Every Connection element
    ''' must contain all three children; otherwise reading InnerText throws an exception that
    ''' reaches the caller.
    ''' </summary>
    Private Sub ChangeConnectionsXML(ByVal path As String, ByVal oldServerName As String, ByVal oldDBName As String, ByVal oldCName As String, ByVal newServerName As String, ByVal newDBName As String, ByVal newCName As String)
        Dim xmlDoc As New System.Xml.XmlDocument
        ' A null XmlResolver stops Load from resolving external DTDs or entities referenced by the
        ' file.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(path)


        Dim itemFound As Boolean = False
        Dim serverNameFound As Boolean = False


        Dim xmlConns As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("Connection")
        If xmlConns.Count <= 0 Then
            Exit Sub
        End If
        For Each xmlConn As System.Xml.XmlElement In xmlConns
            Dim xmlServerName As System.Xml.XmlElement = xmlConn.GetElementsByTagName("ServerName").Item(0)
            Dim xmlDBName As System.Xml.XmlElement = xmlConn.GetElementsByTagName("DatabaseName").Item(0)
            Dim xmlCubeName As System.Xml.XmlElement = xmlConn.GetElementsByTagName("CubeName").Item(0)

            If xmlServerName.InnerText = oldServerName AndAlso xmlDBName.InnerText = oldDBName AndAlso xmlCubeName.InnerText = oldCName Then
                xmlServerName.InnerText = newServerName
                xmlDBName.InnerText = newDBName
                xmlCubeName.InnerText = newCName
            End If
        Next xmlConn

        Dim index As Integer = 0


        ' Save overwrites the file even when no element matched.
        xmlDoc.Save(path)
    End Sub
    ''' <summary>
    ''' After the user agrees to disconnect everything, changes server, database and cube names on
    ''' the matching list connections. An old value of "*" matches any connection and leaves that
    ''' field unchanged; other old values match case-insensitively. For example, old ("*", "Sales",
    ''' "*") with new ("Srv2", "Sales2", "Cube2") sets only DatabaseName to "Sales2", on every
    ''' connection whose database is "sales" in any case, and keeps servers and cubes as they were.
    ''' The same old and new values are then applied to RegisteredMeasures.spm-cfg.
    ''' </summary>
    Public Sub ChangeConnections(ByVal oldServerName As String, ByVal oldDBName As String, ByVal oldCName As String, ByVal newServerName As String, ByVal newDBName As String, ByVal newCName As String)
        If MessageBox.Show("For this change all connections must be disconnected. Continue?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If


        ' Disconnecting and refreshing state happen before any name is changed, as the
        ' confirmation message states.
        FormMain.MainForm.OdspojiSve()
        HelperClass.RefreshConnectionsState()

        Dim li As ListViewItem
        For Each li In Me.ListViewControl.Items
            ' A list item with no Tag raises NullReferenceException here; nothing in this method
            ' catches it.
            If CType(li.Tag, Object).GetType Is GetType(Connection) Then
                Dim c As Connection = li.Tag
                Dim newSN As String = newServerName
                Dim newDBN As String = newDBName
                Dim newCN As String = newCName
                Dim isEqual As Boolean = False
                Dim dbEqual As Boolean = False
                Dim cEqual As Boolean = False
                If oldServerName = "*" Then
                    newSN = "*"
                    isEqual = True
                ElseIf oldServerName.ToUpper.Equals(c.ServerName.ToUpper) Then
                    isEqual = True
                End If
                If oldDBName = "*" Then
                    newDBN = "*"
                    dbEqual = True
                ElseIf oldDBName.ToUpper.Equals(c.DatabaseName.ToUpper) Then
                    dbEqual = True
                End If
                If oldCName = "*" Then
                    newCN = "*"
                    cEqual = True
                ElseIf oldCName.ToUpper.Equals(c.CubeName.ToUpper) Then
                    cEqual = True
                End If
                ' A connection changes only when all three fields match; the objects changed are
                ' the list items' Tags, which the rebuild took from the Connections collection.
                If isEqual AndAlso dbEqual AndAlso cEqual Then
                    If Not newSN = "*" Then
                        c.ServerName = newServerName
                    End If
                    If Not newDBN = "*" Then
                        c.DatabaseName = newDBName
                    End If
                    If Not newCN = "*" Then
                        c.CubeName = newCName
                    End If
                End If
            End If

        Next
        ' The path is relative, so it resolves against the process's current directory. In the
        ' file, "*" is not expanded and is compared as literal text.
        ChangeConnectionsXML("RegisteredMeasures.spm-cfg", oldServerName, oldDBName, oldCName, newServerName, newDBName, newCName)
    End Sub
    ''' <summary>
    ''' Edits the tracked connection's server, database and cube through a dialog and rejects "*" in
    ''' any field, the value ChangeConnections treats as a wildcard. After RenameConnection
    ''' succeeds, the menus are rebuilt and relabelled and the start page saves and refreshes. The
    ''' user may then choose to rewrite matching connections in every valid ControlPanel file of
    ''' every local repository. Any exception ends the method silently, including the one raised
    ''' when no item is tracked.
    ''' </summary>
    Public Sub OnMenuEdit(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEdit.Click
        Dim tetetete As Integer = 0
        Try
            If FormMain.MainForm.SolutionClient Is Nothing Then

                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

                Exit Sub
            End If

            Dim c As Connection = mvarSelectedListItem.Tag
            If c IsNot Nothing Then
                ' The old names are captured before the dialog and the rename, because they are
                ' the key for finding the entries to change in the repository files.
                Dim oldSName As String = c.ServerName
                Dim oldDBName As String = c.DatabaseName
                Dim oldCuName As String = c.CubeName
                Dim frm As New DialogRenameConnection(c.DisplayName, c.ServerName, c.DatabaseName, c.CubeName)

                Dim vi As VirtualErrorInfoBase = Nothing


                frm.ShowDialog()

                Dim testResult As Boolean
                If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    ' Or does not short-circuit, so all three fields are compared. Any "*" shows
                    ' the error and disposes the dialog without renaming.
                    testResult = (frm.ServerName = "*" Or frm.DatabaseName = "*" Or frm.CubeName = "*")
                    If testResult Then
                        Dim s As String = ""
                        s = "'*' " & My.Resources.CubePlayerLocalization.Z00052_NOT_VALID_NAME & "     " & vbCrLf
                        MessageBox.Show(s, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        frm.Dispose()
                        Exit Sub
                    End If
                    Dim connected As Boolean
                    ' RenameConnection receives the new display name along with server, database
                    ' and cube. A False result skips every file update, and the dialog is then
                    ' closed and disposed.
                    connected = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(c, frm.ConnectionName, vi, frm.ServerName, frm.DatabaseName, frm.CubeName)
                    If connected Then
                        ' Rebuilding the menu items resets their enabled flags; ResetLocalization
                        ' then restores the captions and the edition rules.
                        InitialiseControlState()
                        ResetLocalization()
                        FormMain.MainForm.DCStartPage.StartPage.SaveConnection(False)
                        FormMain.MainForm.DCStartPage.Refresh()
                        Dim ss As String = ""
                        ss = ss & My.Resources.CubePlayerLocalization.Z00050_CONNECTION_CHANGED & vbCrLf & vbCrLf
                        ss = ss & My.Resources.CubePlayerLocalization.Z00050_CHECK_CONTROL_PANEL & vbCrLf
                        ss = ss & My.Resources.CubePlayerLocalization.Z00050_IN_REPOSITORIES & vbCrLf & vbCrLf
                        ss = ss & c.DisplayName & vbCrLf
                        ss = ss & vbCrLf
                        ss = ss & My.Resources.CubePlayerLocalization.Z00050_CONTINUE_YES_NO & vbCrLf

                        testResult = (MessageBox.Show(ss, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)) = Windows.Forms.DialogResult.Yes
                        If testResult Then
                            ' Scans every local repository. Within each, it opens only folders
                            ' that are valid and of type ControlPanel, and reads every file in
                            ' them as text.
                            For Each v As LocalRepository In FormMain.MainForm.CPConfiguration.LocalRepositories
                                Dim repositoryNode As New TreeNode(v.DisplayLocation, 164, 164)
                                repositoryNode.Tag = v
                                testResult = (Not repositoryNode.Tag Is Nothing)
                                If testResult Then
                                    If Not repositoryNode.Tag Is Nothing Then
                                        If Not v.LocalRepositoryFolders Is Nothing Then
                                            If v.LocalRepositoryFolders.Count > 0 Then
                                                For Each f As LocalRepositoryFolder In v.LocalRepositoryFolders
                                                    If f.IsValid AndAlso f.FolderType = LocalRepositoryFileEnum.ControlPanel Then
                                                        Dim folderNode As New TreeNode(f.DisplayName, 0, 1)
                                                        folderNode.Tag = f

                                                        repositoryNode.Nodes.Add(folderNode)
                                                        Dim indexC As Integer = 0
                                                        Dim repFile As LocalRepositoryFile = Nothing
                                                        If f.LocalRepositoryFiles.Count > 0 Then
                                                            For Each repFile In f.LocalRepositoryFiles
                                                                Try
                                                                    Dim itemFound As Boolean = False
                                                                    Dim repXmlLoaded As Boolean = False
                                                                    Dim vie As VirtualErrorInfoBase = Nothing

                                                                    Dim sCubePlayerXml As String = Nothing
                                                                    Dim xmlNode As System.Xml.XmlNode = Nothing
                                                                    Dim xmlDoc As Global.Garrotix.Orion.Core.CubePlayerXmlDocument = Nothing

                                                                    ' An empty file, or one without Connection elements,
                                                                    ' is skipped. Read and parse errors are caught per
                                                                    ' file by the surrounding Try, so one failing file
                                                                    ' does not stop the loop over the rest.
                                                                    sCubePlayerXml = File.ReadAllText(repFile.DisplayFile)
                                                                    If sCubePlayerXml = "" Then
                                                                        Continue For

                                                                    End If
                                                                    xmlDoc = New Global.Garrotix.Orion.Core.CubePlayerXmlDocument
                                                                    xmlDoc.XmlResolver = Nothing
                                                                    xmlDoc.LoadXml(sCubePlayerXml)

                                                                    ' The stored layout is positional: the first child
                                                                    ' holds the display name, and children 2, 4 and 5
                                                                    ' hold server, database and cube. The loop stops at
                                                                    ' the first Connection element that has no children.
                                                                    Dim nodes As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName("Connection")
                                                                    If nodes.Count <= 0 Then
                                                                        Continue For
                                                                    End If

                                                                    Dim i As Integer = 0
                                                                    For i = 0 To nodes.Count - 1
                                                                        xmlNode = nodes.Item(i)


                                                                        If xmlNode.Name <> "Connection" Then
                                                                            Exit For
                                                                        End If
                                                                        If xmlNode.ChildNodes.Count < 1 Then
                                                                            Exit For
                                                                        End If
                                                                        Dim storedDisplayName As String = nodes.Item(i).FirstChild.InnerText
                                                                        ' The display name is compared case-insensitively
                                                                        ' with c.DisplayName as it stands after
                                                                        ' RenameConnection. An entry is rewritten only when
                                                                        ' its three stored names all equal the old values,
                                                                        ' ignoring case.
                                                                        If c.DisplayName.ToUpper.Equals(storedDisplayName.ToUpper) Then
                                                                            Dim _newCubeName As String = frm.CubeName
                                                                            Dim _newDBName As String = frm.DatabaseName
                                                                            Dim _newServerName As String = frm.ServerName
                                                                            Dim sEqual As Boolean = False
                                                                            Dim dEqual As Boolean = False
                                                                            Dim cEqual As Boolean = False
                                                                            If oldSName.ToUpper.Equals(xmlNode.ChildNodes.Item(2).InnerText.ToUpper) Then
                                                                                sEqual = True
                                                                            End If
                                                                            If oldDBName.ToUpper.Equals(xmlNode.ChildNodes.Item(4).InnerText.ToUpper) Then
                                                                                dEqual = True
                                                                            End If
                                                                            If oldCuName.ToUpper.Equals(xmlNode.ChildNodes.Item(5).InnerText.ToUpper) Then
                                                                                cEqual = True
                                                                            End If
                                                                            If sEqual AndAlso dEqual AndAlso cEqual Then
                                                                                If Not _newServerName = "*" Then
                                                                                    xmlNode.ChildNodes.Item(2).InnerText = frm.ServerName
                                                                                    repXmlLoaded = True
                                                                                End If
                                                                                If Not _newDBName = "*" Then
                                                                                    xmlNode.ChildNodes.Item(4).InnerText = frm.DatabaseName
                                                                                    repXmlLoaded = True
                                                                                End If
                                                                                If Not _newCubeName = "*" Then
                                                                                    xmlNode.ChildNodes.Item(5).InnerText = frm.CubeName
                                                                                    repXmlLoaded = True
                                                                                End If
                                                                            End If

                                                                            ' Once an entry has been changed, the file is
                                                                            ' written back with the default CubePlayer encoding,
                                                                            ' replacing its previous contents.
                                                                            If repXmlLoaded Then
                                                                                Dim sr As New System.IO.StreamWriter((repFile.DisplayFile), False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                                                                                xmlDoc.Save(sr)
                                                                                If Not sr Is Nothing Then
                                                                                    sr.Close()
                                                                                End If
                                                                                itemFound = True
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Catch ex As Exception
                                                                End Try

                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                End If

                            Next
                        End If

                    End If
                End If

                ' Reached after a non-OK result or after the update path finishes; the "*"
                ' rejection disposes the dialog on its own path.
                frm.Close()
                frm.Dispose()
                frm = Nothing
            End If
        Catch ex2 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the selected connection with the next one by exchanging their names rather than moving
    ''' objects in the collection. First the neighbour takes the selected values wrapped in "||||"
    ''' markers. Then the selected connection takes the neighbour's values. Finally the marked
    ''' connection is found by its "||||" prefix and given the selected values with every "|"
    ''' removed. With "Sales" at index 1 and "HR" at index 2, index 1 ends as "HR", index 2 as
    ''' "Sales", and the list is rebuilt with index 2 selected. At no step do two connections share
    ''' a display name. A name that itself contains "|" loses those characters.
    ''' </summary>
    Private Sub MoveDown(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveDown.Click
        Try
            Dim tetetete As Integer = 0

            If FormMain.MainForm.SolutionClient Is Nothing Then

                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

                Exit Sub
            End If
            ' The index comes from the list view. It matches the Connections index only while the
            ' list mirrors the collection order set by a rebuild.
            Dim _con As Connection = mvarSelectedListItem.Tag
            Dim c As Connection = mvarSelectedListItem.Tag

            Dim SelectedConIndex As Integer = ListViewControl.SelectedIndices(0)
            If c IsNot Nothing Then
                Dim _s1 As String = c.ServerName
                Dim _db1 As String = c.DatabaseName
                Dim _cu1 As String = c.CubeName
            End If

            Try
                Dim allConnections As Connections = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
                Dim con As Connection = Nothing
                Dim con2 As Connection = Nothing
                Dim otherDisplayName As String = ""
                Dim otherDatabaseName As String = ""
                Dim otherCubeName As String = ""
                Dim otherServerName As String = ""
                Dim selectedDatabaseName As String = ""
                Dim selectedServerName As String = ""
                Dim selectedCubeName As String = ""
                Dim selectedDisplayName As String = ""


                ' For the last item, OnListViewMouseUp disables Move Down. If this is reached
                ' anyway, Connections(SelectedConIndex + 1) throws and the Try ends the method
                ' before any rename.
                con2 = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex)
                selectedDatabaseName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).DatabaseName
                selectedCubeName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).CubeName
                selectedServerName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).ServerName
                selectedDisplayName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).DisplayName

                con = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex + 1)
                otherDatabaseName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex + 1).DatabaseName
                otherCubeName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex + 1).CubeName
                otherServerName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex + 1).ServerName
                otherDisplayName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex + 1).DisplayName

                FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(con, "||||" & selectedDisplayName & "||||", Nothing, "||||" & selectedServerName & "||||", "||||" & selectedDatabaseName & "||||", "||||" & selectedCubeName & "||||")
                FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(con2, otherDisplayName, Nothing, otherServerName, otherDatabaseName, otherCubeName)
                Dim _co As Connection
                ' If several display names start with "||||", the last one in collection order is
                ' taken.
                For Each _co In FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
                    If _co.DisplayName.StartsWith("||||") Then
                        con2 = Nothing
                        con2 = _co
                    End If
                Next
                FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(con2, Replace(selectedDisplayName, "|", ""), Nothing, Replace(selectedServerName, "|", ""), Replace(selectedDatabaseName, "|", ""), Replace(selectedCubeName, "|", ""))
                ' The rebuild selects the moved connection at its new position.
                Me.SelectedItemListView = SelectedConIndex + 1
                InitailiseConnectionsState_1()
            Catch ex As Exception

            End Try


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Mirror of MoveDown that uses the previous connection at SelectedConIndex - 1.
    ''' OnListViewMouseUp disables Move Up for index 0; a negative index would throw into the Try
    ''' before any rename. The same marker swap and "|" removal apply, and the rebuilt list selects
    ''' index SelectedConIndex - 1.
    ''' </summary>
    Private Sub MoveUp(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveUp.Click
        Try
            Dim tetetete As Integer = 0

            If FormMain.MainForm.SolutionClient Is Nothing Then

                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

                Exit Sub
            End If
            Dim _con As Connection = mvarSelectedListItem.Tag
            Dim c As Connection = mvarSelectedListItem.Tag
            Dim SelectedConIndex As Integer = ListViewControl.SelectedIndices(0)
            If c IsNot Nothing Then
                Dim _s1 As String = c.ServerName
                Dim _db1 As String = c.DatabaseName
                Dim _cu1 As String = c.CubeName
            End If

            Try
                Dim allConnections As Connections = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
                Dim con As Connection = Nothing
                Dim con2 As Connection = Nothing
                Dim otherDisplayName As String = ""
                Dim otherDatabaseName As String = ""
                Dim otherCubeName As String = ""
                Dim otherServerName As String = ""
                Dim selectedDatabaseName As String = ""
                Dim selectedServerName As String = ""
                Dim selectedCubeName As String = ""
                Dim selectedDisplayName As String = ""


                con2 = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex)
                selectedDatabaseName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).DatabaseName
                selectedCubeName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).CubeName
                selectedServerName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).ServerName
                selectedDisplayName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex).DisplayName

                con = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex - 1)
                otherDatabaseName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex - 1).DatabaseName
                otherCubeName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex - 1).CubeName
                otherServerName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex - 1).ServerName
                otherDisplayName = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(SelectedConIndex - 1).DisplayName

                FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(con, "||||" & selectedDisplayName & "||||", Nothing, "||||" & selectedServerName & "||||", "||||" & selectedDatabaseName & "||||", "||||" & selectedCubeName & "||||")
                FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(con2, otherDisplayName, Nothing, otherServerName, otherDatabaseName, otherCubeName)
                Dim _co As Connection
                For Each _co In FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections
                    If _co.DisplayName.StartsWith("||||") Then
                        con2 = Nothing
                        con2 = _co
                    End If
                Next
                FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(con2, Replace(selectedDisplayName, "|", ""), Nothing, Replace(selectedServerName, "|", ""), Replace(selectedDatabaseName, "|", ""), Replace(selectedCubeName, "|", ""))
                Me.SelectedItemListView = SelectedConIndex - 1
                InitailiseConnectionsState_1()


            Catch ex As Exception

            End Try


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens a designer, as a double-click does, but without that handler's edition checks; here
    ''' the item's Enabled state is what gates it by edition.
    ''' </summary>
    Private Sub OnMenuConnectToWorkspace(ByVal sender As Object, ByVal e As EventArgs) Handles MenuConnectToWorkspace.Click
        ConnectToWorkspace(True, False)
    End Sub

    Private Sub OnMenuAddNewConnection(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAddNewConnection.Click
        AddNewConnection()
    End Sub

    ''' <summary>
    ''' Deletes a connection after confirmation. It removes the connection from the start page and
    ''' unregisters it from the server client; on success it removes the list item and selects a
    ''' neighbour. If the tracked item's name differs from the list's selected item, ignoring case,
    ''' the list selection wins. Exceptions after the confirmation starts are swallowed.
    ''' </summary>
    Public Sub OnMenuDelete(ByVal sender As Object, ByVal e As EventArgs) Handles MenuDelete.Click
        If Connection Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Exit Sub
        End If
        Dim c As Connection = mvarSelectedListItem.Tag
        Dim s1 As String = c.DisplayName.ToUpper
        ' SelectedItems(0) assumes the list has a selection. Without one, the exception is raised
        ' before the Try and leaves the method.
        Dim s2 As String = Me.ListViewControl.SelectedItems(0).Text.ToUpper
        If Not s1 = s2 Then
            mvarSelectedListItem = Me.ListViewControl.SelectedItems(0)
            Dim ss As String = ""
            c = mvarSelectedListItem.Tag
            ' The list's selected row is marked selected again, so both trackers point at the same
            ' row before the confirmation.
            Me.ListViewControl.Items(Me.ListViewControl.SelectedItems(0).Index).Selected = True

        End If
        Try
            Dim dr As DialogResult = MessageBox.Show("'" & c.DisplayName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dr = Windows.Forms.DialogResult.Yes Then
                Dim indexx As Integer = 0
                indexx = Me.mvarSelectedListItem.Index

                ' The start page drops the connection before UnRegisterConnection runs, so the
                ' connection is removed there even when unregistering fails.
                FormMain.MainForm.DCStartPage.StartPage.RemoveConnection(c)

                Dim vi As VirtualErrorInfoBase

                vi = Nothing
                Dim connected As Boolean = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.UnRegisterConnection(c, vi)


                If connected Then


                    ' Deleting the only item leaves nothing tracked. Otherwise the next selection
                    ' keeps the same index, or steps back one when the last item was removed. With
                    ' three items, deleting index 2 selects index 1, while deleting index 0
                    ' selects index 0, which now holds the former second item.
                    If mvarSelectedListItem.Index = 0 AndAlso Me.ListViewControl.Items.Count = 1 Then
                        Me.ListViewControl.Items.Remove(Me.mvarSelectedListItem)
                        Me.mvarSelectedListItem = Nothing
                    Else
                        Dim removedIndex As Integer = mvarSelectedListItem.Index
                        If removedIndex >= Me.ListViewControl.Items.Count - 1 Then
                            indexx = Me.mvarSelectedListItem.Index - 1
                        Else
                            indexx = removedIndex
                        End If
                        Me.ListViewControl.Items.Remove(Me.mvarSelectedListItem)

                        ' All remaining items are reset to a white background and black text
                        ' before the new selection is set.
                        For jj As Integer = 0 To Me.ListViewControl.Items.Count - 1
                            Me.ListViewControl.Items.Item(jj).BackColor = Color.White
                            Me.ListViewControl.Items.Item(jj).ForeColor = Color.Black
                        Next
                        InitializeComponent()
                        Me.ListViewControl.Items(indexx).Selected = True
                        Me.mvarSelectedListItem = Me.ListViewControl.Items(indexx)
                        Me.ListViewControl.Refresh()
                    End If

                    ' After a delete, the item-specific commands stay disabled until the next
                    ' mouse-down on a connection enables them.
                    FormMain.MainForm.DCProjectExplorer.LabelConnectConnection.Enabled = False
                    MenuConnectToWorkspace.Enabled = False
                    MenuNewDesigner.Enabled = False
                    MenuNewEditor.Enabled = False
                    MenuDelete.Enabled = False
                    MenuRename.Enabled = False
                    MenuProperties.Enabled = False
                End If
            End If

        Catch ex2 As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shows the property view for the tracked item's Connection, after the same Nothing and
    ''' exact-type checks the other handlers use.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As EventArgs) Handles MenuProperties.Click
        If mvarSelectedListItem Is Nothing Then

            Exit Sub
        End If
        If mvarSelectedListItem.Tag Is Nothing Then

            Exit Sub
        End If
        If mvarSelectedListItem.Tag.GetType IsNot GetType(Connection) Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Exit Sub
        End If
        Dim c As Connection = mvarSelectedListItem.Tag
        ShowProperties.ShowProperty(c)

    End Sub
    ''' <summary>
    ''' Renames the tracked connection's display name through a dialog that receives every current
    ''' display name in collection order. Nothing happens when the dialog is cancelled, the new name
    ''' is empty, or it equals the old name ignoring case. RenameConnection gets empty strings for
    ''' server, database and cube. On success, the Connection, the list item text and the start
    ''' page's saved connections are updated.
    ''' </summary>
    Public Sub OnMenuRename(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRename.Click
        Dim indexx As Integer
        Dim oldName As String = ""

        Dim newName As String = ""
        If mvarSelectedListItem Is Nothing Then

            Exit Sub
        End If
        If mvarSelectedListItem.Tag Is Nothing Then

            Exit Sub
        End If
        If mvarSelectedListItem.Tag.GetType IsNot GetType(Connection) Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections Is Nothing Then

            Exit Sub
        End If
        If FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections.Count <= 0 Then

            Exit Sub
        End If

        Dim c As Connection = mvarSelectedListItem.Tag
        oldName = c.DisplayName
        If oldName = "" Then
            Exit Sub
        End If
        Dim s As New GarroTix.Strings.StringCollection
        For indexx = 0 To FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections.Count - 1
            s.Add(FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(indexx).DisplayName)
        Next

        Dim tf As New DialogRenameItem(oldName, s)
        tf.ShowDialog()


        ' newName stays "" when the dialog is not confirmed, so the empty check below ends the
        ' method.
        If tf.DialogOk Then
            newName = tf.NewName
        End If
        tf.Close()
        tf.Dispose()
        tf = Nothing
        If newName Is Nothing Then
            Exit Sub
        End If
        If newName = "" Then
            Exit Sub
        End If
        If newName.ToUpper.Equals(oldName.ToUpper) Then
            Exit Sub
        End If


        Dim vi As VirtualErrorInfoBase


        vi = Nothing
        Dim connected As Boolean = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.RenameConnection(c, newName, vi, "", "", "")
        If connected Then
            c.DisplayName = newName
            mvarSelectedListItem.Text = newName
            mvarSelectedListItem.Tag = c
            ' SaveConnection(False) and Refresh carry the new name to the start page. The list is
            ' not rebuilt, so the selection stays on this item.
            FormMain.MainForm.DCStartPage.StartPage.SaveConnection(False)
            FormMain.MainForm.DCStartPage.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Opens a designer for the tracked connection unless the edition is EditionNoRun or
    ''' PublicationOnly.
    ''' </summary>
    Public Sub MenuNewDesigner_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNewDesigner.Click
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.EditionNoRun Then

            Exit Sub
        End If
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.PublicationOnly Then

            Exit Sub
        End If

        ConnectToWorkspace(True, False)

    End Sub
    ''' <summary>
    ''' Opens an editor instead of a designer, with the same edition checks as the designer command.
    ''' </summary>
    Private Sub MenuNewEditor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNewEditor.Click
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.EditionNoRun Then

            Exit Sub
        End If
        If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.PublicationOnly Then

            Exit Sub
        End If
        ConnectToWorkspace(False, True)
    End Sub


    ''' <summary>
    ''' After confirmation, closes every document window, calls OdspojiSve and refreshes connection
    ''' state through HelperClass, in that order. Only a No answer cancels.
    ''' </summary>
    Private Sub MenuRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuRefresh.Click

        If MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_CLOSE_ALL_DOCUMENTS, _
                "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then

            Exit Sub
        Else
            FormMain.MainForm.OnMenuWindowsCloseAll(Nothing, EventArgs.Empty)
            FormMain.MainForm.OdspojiSve()
            HelperClass.RefreshConnectionsState()
        End If


    End Sub

    Private Sub MenuDelete_DisplayStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.DisplayStyleChanged

    End Sub

    Private Sub MenuDelete_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MenuDelete.MouseDown

    End Sub
    Private Sub ConnectionsExplorer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim dsfd As String = ""
    End Sub
End Class
End Namespace
