' Shows the solution client's registered projects (called workspaces in messages) as a tree and
' turns user actions on that tree into calls on other panels of the main form. Each node's Tag
' holds its model object, and every action dispatches on the exact runtime type of that Tag. A
' mouse-down selects the node under the cursor, records it in the inherited mvarSelectedNode field
' and rebuilds the shared popup menu for that node's type. A later double-click or load request
' reads that same selection and forwards the project or solution to the workspace explorer.
' Creating, removing and deleting a project go through RegisterProject and UnRegisterProject on
' the solution client and then update the tree nodes to match.
Imports System.Windows.Forms
Imports System.IO

Imports C1.Win.C1FlexGrid

Imports SP=GarroTix.Connectors.MSOlap80.AdomdInterop
Imports SPE=GarroTix.Connectors.MSOlap80.ErrorInfo
Imports SPL=GarroTix.Common.Licensing

Imports GarroTix.Common.AlphaImageList

Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Inherits its tree, popup menu, menu items, tooltip and selected-node field from ObjectExplorer
''' and overrides the members that decide what the tree holds and which menu entries apply.
''' </summary>
Public Class ProjectExplorer
    Inherits ObjectExplorer

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        If FormMain.MainForm.ProductEdition = SPL.License.ProductLevelEnum.ELM Then
        Else
        End If

        'Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub
#End Region

#Region "Overrided Methods"

    ''' <summary>
    ''' Rebuilds the tree from scratch. The guards stop the rebuild on a disposed control or tree
    ''' and in design mode, where FormMain.MainForm is not reached. The nodes are cleared before the
    ''' solution-client check, so the tree is left empty when there is no client.
    ''' </summary>
    Friend Overrides Sub InitailiseControlState()
        If Me.IsDisposed Then Exit Sub
        If Me.DesignMode Then Exit Sub

        If Me.TreeViewControl.IsDisposed Then Exit Sub

        Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16
        Me.PreparePopupMenu()
        Me.TreeViewControl.SelectedNode = Nothing
        Me.TreeViewControl.Nodes.Clear()

        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub

        ' BeginUpdate and EndUpdate suppress redrawing while each project and its solutions are
        ' added, giving one repaint instead of one per node.
        Me.TreeViewControl.BeginUpdate()
        Me.AddProjects(FormMain.MainForm.SolutionClient.Projects)
        Me.TreeViewControl.EndUpdate()

        ' GetNodeCount(True) counts nodes in all subtrees, so a result above zero means at least
        ' one root node exists and Nodes.Item(0) is valid. The first root is stored both in the
        ' tree and in mvarSelectedNode, because the mouse and double-click handlers read the
        ' field.
        If Me.TreeViewControl.GetNodeCount(True) > 0 Then
            Me.TreeViewControl.SelectedNode = Me.TreeViewControl.Nodes.Item(0)
            MyBase.mvarSelectedNode = Me.TreeViewControl.Nodes.Item(0)
            PaintSelectedNode()
        End If
    End Sub

    Friend Overrides Sub LoadItemInWorkspace()
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub

        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        Dim CheckType As Boolean = True

        ' The Select Case True idiom runs the first Case whose expression is True. The test is an
        ' exact type match, so a Tag of a type derived from Project or Solution falls to Case
        ' Else.
        Select Case CheckType
            Case Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(SP.Solutions.Project)
                Me.LoadItemInWorkspace(CType(Me.TreeViewControl.SelectedNode.Tag, SP.Solutions.Project), False)
            Case Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(SP.Solutions.Solution)
                Me.LoadItemInWorkspace(CType(Me.TreeViewControl.SelectedNode.Tag, SP.Solutions.Solution), False, False, False, False)
            Case Else
                'Nothing to do
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' A project whose Solutions collection is null or empty is ignored without a message.
    ''' Otherwise the docked workspace explorer is made visible and brought to the front, its tab
    ''' control is switched to page index 3, and the project is handed to its explorer control.
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As SP.Solutions.Project, Optional ByVal MyCreateDesigner As Boolean = True)
        If MyItem Is Nothing Then Exit Sub
        If MyItem.Solutions Is Nothing Then Exit Sub
        If MyItem.Solutions.Count <= 0 Then Exit Sub

        If FormMain.MainForm.DCWorkspaceExplorer Is Nothing Then Exit Sub
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then Exit Sub

        FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
        FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
        FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3

        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, MyCreateDesigner)
    End Sub

    ''' <summary>
    ''' Works like the project overload but with no check on the solution's content. Only the item
    ''' and MyCreateDesigner are forwarded; the explorer control receives False for the three
    ''' remaining flags whatever the caller passes.
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As SP.Solutions.Solution, Optional ByVal MyCreateDesigner As Boolean = True, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyRunParameter As Boolean = False, Optional ByVal MyCheckEditorInclude As Boolean = False)
        If FormMain.MainForm.DCWorkspaceExplorer Is Nothing Then Exit Sub
        If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing Then Exit Sub

        FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
        FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
        FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3

        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(MyItem, MyCreateDesigner, False, False, False)
    End Sub

    ''' <summary>
    ''' Image index 2 is used for both the normal and the selected image. AddSolutions fills the
    ''' child nodes before the root is attached, and the node is then collapsed so only the project
    ''' line shows.
    ''' </summary>
    Friend Overrides Sub AddProject(ByVal MyProject As SP.Solutions.Project)
        Dim MyNewNode As New TreeNode(MyProject.ItemName, 2, 2)

        MyNewNode.Tag = MyProject

        Me.AddSolutions(MyNewNode)
        Me.TreeViewControl.Nodes.Add(MyNewNode)

        If MyNewNode Is Nothing = False Then MyNewNode.Collapse()
    End Sub

    ''' <summary>
    ''' Returns True only when the modal wizard ends with DialogOk and RegisterProject succeeds. A
    ''' cancelled wizard returns False silently, and a failed registration shows a message and also
    ''' returns False. The dialog is closed and disposed in every case before the result is
    ''' examined.
    ''' </summary>
    Friend Overrides Function CreateProject() As Boolean
        Dim MyMessage As String = ""
        Dim MyErrorInfo As SPE.VirtualErrorInfoBase = Nothing
        Dim MyNewProject As SP.Solutions.Project = Nothing
        Dim WizardCreateProject As New DialogCreateWorkspace(FormMain.MainForm.SolutionClient)

        WizardCreateProject.ShowDialog(Me)
        If WizardCreateProject.DialogOk Then
            If FormMain.MainForm.SolutionClient.RegisterProject(WizardCreateProject.Project, MyErrorInfo) Then
                MyNewProject = WizardCreateProject.Project
            Else
                MyMessage &= "Could not add the workspace" & vbCrLf

                MyMessage &= "Error registering the workspace ."

                MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        WizardCreateProject.Close()
        WizardCreateProject.Dispose()
        WizardCreateProject = Nothing

        If MyNewProject Is Nothing Then
            Return False
        Else
            ' Cloning runs only when a workspace explorer control exists and already has a project
            ' loaded. It passes the dashboard names and paths from the dashboard generator. With
            ' no loaded project the new project is added as the wizard produced it.
            If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing = False Then
                If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project Is Nothing = False Then
                    ' Finalmente Cloneamos el proyecto con sus soluciones y conexiones ... pero todavia no las queries
                    MyNewProject.Clone(FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.Project, FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.GetDashboardNamesAndPaths(), True)
                Else
                    ' Clone not possible
                End If
            Else
                ' Not needed to clone
            End If
        End If

        ' Cloned or not (no workspace open to clone from), the registered workspace is added.
        Me.AddProject(MyNewProject)

        Return True
    End Function

    ''' <summary>
    ''' Removal only unregisters the project and leaves its files on disk. The node is removed only
    ''' when UnRegisterProject reports success; a failure leaves the tree unchanged with no message.
    ''' </summary>
    Friend Overrides Sub RemoveItem(ByVal MyProject As SP.Solutions.Project, ByVal MyNode As TreeNode)
        If MessageBox.Show("'" & MyProject.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_REMOVED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim MyErrorInfo As SPE.VirtualErrorInfoBase = Nothing

            If FormMain.MainForm.SolutionClient.UnRegisterProject(MyProject, MyErrorInfo) Then
                MyNode.Remove()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletion runs only after a Yes answer. The project is taken off the start page first, then
    ''' unregistered, and only on successful unregistration are the node, the location directory
    ''' (recursively) and the project file removed.
    ''' </summary>
    Friend Overrides Sub DeleteItem(ByVal MyProject As SP.Solutions.Project, ByVal MyNode As TreeNode)
        If MessageBox.Show("'" & MyProject.ItemName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            ' An exception at any step ends the remaining steps and its message is shown.
            Try
                ' Location and file path are read before the project leaves the start page and the
                ' solution client, and are used afterwards for the disk deletion.
                Dim MyLocation As String = MyProject.ItemLocation
                Dim MyFile As String = MyProject.ItemFile

                FormMain.MainForm.DCStartPage.StartPage.RemoveWorkspace(MyProject)

                Dim MyErrorInfo As SPE.VirtualErrorInfoBase = Nothing

                If FormMain.MainForm.SolutionClient.UnRegisterProject(MyProject, MyErrorInfo) Then
                    ' The node is removed before any disk work, so an IO exception here leaves the
                    ' node gone while files may remain; the exception message is then shown by the
                    ' Catch block.
                    MyNode.Remove()

                    Dim MyDirectoryInfo As New DirectoryInfo(MyLocation)

                    If MyDirectoryInfo.Exists Then
                        MyDirectoryInfo.Delete(True)
                    End If

                    If File.Exists(MyFile) Then
                        File.Delete(MyFile)
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the localized resource strings to the shared menu items that this explorer places
    ''' in its popup menu, so their captions follow the current resources.
    ''' </summary>
    Friend Sub ResetLocalization()
        Me.MenuClear.Text = My.Resources.CubePlayerLocalization.MENU_TGS_CLEAR

        Me.MenuLoadItem.Text = My.Resources.CubePlayerLocalization.MENU_LOAD_IN_WORKSPACE
        Me.MenuExecuteItem.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
        Me.MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        Me.MenuRename.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
        Me.MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
        Me.MenuRemove.Text = My.Resources.CubePlayerLocalization.MENU_REMOVE

        Me.MenuClearInternalQueries.Text = My.Resources.CubePlayerLocalization.MENU_CLEAR_HISTORY
        Me.MenuClearParameters.Text = My.Resources.CubePlayerLocalization.MENU_CLEAR_ALL_PARAMETERS
    End Sub

    ''' <summary>
    ''' Runs on every mouse-down, including the press that precedes a double-click. It resets the
    ''' previous node's colours and forgets it, then empties the popup menu and the Add and Clear
    ''' submenus, because the same item instances are re-added for each hit.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Me.mvarTooltip Is Nothing Then Me.mvarTooltip.ToolTipText = ""

        If Me.mvarSelectedNode Is Nothing = False Then
            Me.mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            Me.mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor

            Me.mvarSelectedNode = Nothing
        End If

        Me.PopupMenu.Items.Clear()
        Me.MenuAdd.DropDownItems.Clear()
        Me.MenuClear.DropDownItems.Clear()

        Dim MyNode As TreeNode = Me.NodeHitTest(e.X, e.Y)

        ' Clicking empty space or an untagged node leaves mvarSelectedNode as Nothing and the
        ' popup menu empty, so a following double-click does nothing.
        If MyNode Is Nothing Then
            ' For showing alwais the selected node on blue
            PaintSelectedNode()

            Exit Sub
        End If

        If MyNode.Tag Is Nothing Then
            ' For showing alwais the selected node on blue
            PaintSelectedNode()

            Exit Sub
        End If

        Me.TreeViewControl.SelectedNode = MyNode
        Me.mvarSelectedNode = MyNode

        ' For showing alwais the selected node on blue
        PaintSelectedNode()

        ' Menu content depends on the exact Tag type; an unlisted type gets an empty menu. For
        ' example, a QueryEditor with two histories and no parameters gets a Clear submenu whose
        ' history entry is enabled and whose parameters entry is disabled.
        Dim CheckType As Boolean = True

        Select Case CheckType
            Case MyNode.Tag.GetType Is GetType(SP.Solutions.Project)
                Me.PopupMenu.Items.Add(Me.MenuLoadItem)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)
                Me.PopupMenu.Items.Add(Me.MenuRemove)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)
                Me.PopupMenu.Items.Add(Me.MenuRename)
                Me.PopupMenu.Items.Add(Me.MenuDelete)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)
                Me.PopupMenu.Items.Add(Me.MenuProperties)

            Case MyNode.Tag.GetType Is GetType(SP.Solutions.Solution)
                Me.PopupMenu.Items.Add(Me.MenuLoadItem)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuRename)
                Me.PopupMenu.Items.Add(Me.MenuDelete)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuProperties)
            Case MyNode.Tag.GetType Is GetType(SP.Solutions.QueryDesigner)
                ' Enabled is reset to False before the count check because the menu item is shared
                ' across clicks and would otherwise keep the state set for a previously clicked
                ' node.
                Me.MenuClearInternalQueries.Enabled = False

                If DirectCast(MyNode.Tag, SP.Solutions.QueryDesigner).QueryHistories.Count > 0 Then Me.MenuClearInternalQueries.Enabled = True
                Me.PopupMenu.Items.Add(Me.MenuExport)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuClearInternalQueries)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuRename)
                Me.PopupMenu.Items.Add(Me.MenuDelete)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuProperties)
            Case MyNode.Tag.GetType Is GetType(SP.Solutions.QueryEditor)

                Me.MenuClearInternalQueries.Enabled = False
                Me.MenuClearParameters.Enabled = False

                If DirectCast(MyNode.Tag, SP.Solutions.QueryEditor).QueryHistories.Count > 0 Then Me.MenuClearInternalQueries.Enabled = True
                If DirectCast(MyNode.Tag, SP.Solutions.QueryEditor).QueryParameters.Count > 0 Then Me.MenuClearParameters.Enabled = True

                Me.MenuClear.DropDownItems.Add(Me.MenuClearInternalQueries)
                Me.MenuClear.DropDownItems.Add(Me.MenuClearParameters)

                Me.PopupMenu.Items.Add(Me.MenuClear)

                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuRename)
                Me.PopupMenu.Items.Add(Me.MenuDelete)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuProperties)

            Case MyNode.Tag.GetType Is GetType(SP.Solutions.QueryParameters)
                ' The parameters-clear entry is enabled only when the collection holds at least
                ' one parameter; an empty collection still shows the entry, disabled.
                Me.MenuClearParameters.Enabled = False

                If DirectCast(MyNode.Tag, SP.Solutions.QueryParameters).Count > 0 Then
                    Me.MenuExecuteItem.Enabled = True
                    Me.MenuClearParameters.Enabled = True
                End If

                Me.PopupMenu.Items.Add(Me.MenuClearParameters)

            Case MyNode.Tag.GetType Is GetType(SP.Solutions.QueryParameter)
                Me.PopupMenu.Items.Add(Me.MenuRename)
                Me.PopupMenu.Items.Add(Me.MenuDelete)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuProperties)
            Case MyNode.Tag.GetType Is GetType(SP.Solutions.QueryHistories)
                ' The history-clear entry is enabled only when the collection is non-empty; an
                ' empty one shows the entry disabled.
                Me.MenuClearInternalQueries.Enabled = False

                If DirectCast(MyNode.Tag, SP.Solutions.QueryHistories).Count > 0 Then
                    Me.MenuClearInternalQueries.Enabled = True
                End If

                Me.PopupMenu.Items.Add(Me.MenuClearInternalQueries)
            Case MyNode.Tag.GetType Is GetType(SP.Solutions.QueryHistory)
                Me.PopupMenu.Items.Add(Me.MenuRename)
                Me.PopupMenu.Items.Add(Me.MenuDelete)
                Me.PopupMenu.Items.Add(New ToolStripSeparator)

                Me.PopupMenu.Items.Add(Me.MenuProperties)
        End Select
    End Sub

    ''' <summary>
    ''' Relies on the mouse-down handler having set mvarSelectedNode for the node under the cursor.
    ''' Only Project and Solution tags are loaded, both with the designer flag False;
    ''' double-clicking any other node type has no effect here.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.mvarSelectedNode Is Nothing Then Exit Sub

        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub

        Dim CheckType As Boolean = True

        Select Case CheckType
            Case Me.mvarSelectedNode.Tag.GetType Is GetType(SP.Solutions.Project)
                Me.LoadItemInWorkspace(CType(Me.mvarSelectedNode.Tag, SP.Solutions.Project), False)
            Case Me.mvarSelectedNode.Tag.GetType Is GetType(SP.Solutions.Solution)
                Me.LoadItemInWorkspace(CType(Me.mvarSelectedNode.Tag, SP.Solutions.Solution), False, False, False, False)
            Case Else
                'Nothing to do
        End Select
    End Sub

#End Region

End Class
End Namespace
