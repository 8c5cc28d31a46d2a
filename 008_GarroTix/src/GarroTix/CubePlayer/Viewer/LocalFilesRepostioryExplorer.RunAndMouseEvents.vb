Namespace GarroTix.CubePlayer.Viewer
Partial Public Class LocalFilesRepostioryExplorer

    ''' <summary>
    ''' Opens a local repository file according to its type, as the remote files explorer does:
    ''' dashboards, documents and static reports are run by their explorers, and a designer is
    ''' added to the workspace. Other types are ignored.
    ''' </summary>
    Private Sub RunRepositoryFile(ByVal MyRepositoryFile As LocalRepositoryFile)
        If MyRepositoryFile Is Nothing Then Exit Sub
        Select Case MyRepositoryFile.FileType
            Case LocalRepositoryFileEnum.DashBoard
                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddLocalRepositoryDashBoard(MyRepositoryFile, True, False)
            Case LocalRepositoryFileEnum.DynamicDocument
                FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.AddLocalRepositoryDynamicDocument(MyRepositoryFile, False)
            Case LocalRepositoryFileEnum.StaticReport
                FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.AddExistingStaticReport(New System.IO.FileInfo(MyRepositoryFile.DisplayFile), False)
            Case LocalRepositoryFileEnum.Designers
                FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.AddExistingItem(MyRepositoryFile.DisplayFile)
        End Select
    End Sub

    ''' <summary>
    ''' A press selects the node under the mouse (none on empty space) and enables the items of the
    ''' menu, built once with these disabled, that work on its kind, as their handlers test it:
    ''' Set as default on a repository, New Folder on a folder, Refresh on a repository or folder,
    ''' Run and Open With on a file, Delete on a repository, a folder that can be deleted or a file.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mvarSelectedNode IsNot Nothing Then
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
        End If
        mvarSelectedNode = NodeHitTest(e.X, e.Y)
        If mvarSelectedNode IsNot Nothing Then TreeViewControl.SelectedNode = mvarSelectedNode
        PaintSelectedNode()
        If MenuDelete Is Nothing Then Exit Sub
        Dim MyItem As Object = Nothing
        If mvarSelectedNode IsNot Nothing Then MyItem = mvarSelectedNode.Tag
        Dim IsFolder As Boolean = TypeOf MyItem Is LocalRepositoryFolder OrElse TypeOf MyItem Is CPCatalogFolder
        Dim IsFile As Boolean = TypeOf MyItem Is LocalRepositoryFile OrElse TypeOf MyItem Is CPCatalogFile
        MenuDefault.Enabled = TypeOf MyItem Is LocalRepository
        MenuNewFolder.Enabled = IsFolder
        MenuRefresh.Enabled = IsFolder OrElse TypeOf MyItem Is LocalRepository
        MenuExecute.Enabled = IsFile
        MenuOpenWith.Enabled = IsFile
        MenuDelete.Enabled = IsFile OrElse TypeOf MyItem Is LocalRepository OrElse
            (TypeOf MyItem Is LocalRepositoryFolder AndAlso CType(MyItem, LocalRepositoryFolder).IsDeleteable) OrElse
            (TypeOf MyItem Is CPCatalogFolder AndAlso CType(MyItem, CPCatalogFolder).IsDeleteable)
    End Sub

    ''' <summary>
    ''' The right button opens the menu on the node the press selected.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Right OrElse mvarSelectedNode Is Nothing OrElse mvarSelectedNode.Tag Is Nothing Then Exit Sub
        PopupMenu.Show(TreeViewControl.PointToScreen(New Point(e.X, e.Y)))
    End Sub

    ''' <summary>
    ''' A double click runs the selected file, as its Run item does.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        OnMenuExecute(sender, e)
    End Sub

    ''' <summary>
    ''' A repository file node is dragged with the left button as a copy, its file stored under its
    ''' exact Type, as the dashboard explorer drags a dashboard (the control panel takes it as a tile).
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        If e.Button <> MouseButtons.Left OrElse Not TypeOf e.Item Is TreeNode Then Exit Sub
        Dim MyFile As Object = CType(e.Item, TreeNode).Tag
        If MyFile Is Nothing OrElse MyFile.GetType IsNot GetType(LocalRepositoryFile) Then Exit Sub
        Dim MyData As New DataObject
        MyData.SetData(GetType(LocalRepositoryFile), MyFile)
        TreeViewControl.DoDragDrop(MyData, DragDropEffects.Copy)
    End Sub

End Class
End Namespace
