' The start page's tab menu and the node commands that run through its own members.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormStartPage

    Private Sub MenuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' As the other documents' tab menus: the pane's documents are handed to the main form to close.
    ''' </summary>
    Private Sub MenuCloseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAll.Click
        CloseDocumentsOfPane(True)
    End Sub

    Private Sub MenuCloseAllExceptMe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAllExceptMe.Click
        CloseDocumentsOfPane(False)
    End Sub

    Private Sub CloseDocumentsOfPane(ByVal MyIncludeMe As Boolean)
        If Me.DockHandler.PanelPane Is Nothing OrElse Me.DockHandler.PanelPane.Contents Is Nothing Then Exit Sub
        Dim dockcontents As New ArrayList
        For Each dc As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
            If MyIncludeMe OrElse dc IsNot Me Then dockcontents.Add(dc)
        Next
        If dockcontents.Count = 0 Then Exit Sub
        FormMain.MainForm.CloseDocumentsForThisPanel(dockcontents, False)
    End Sub

    Private Sub MenuMoveLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMoveLeft.Click
        MoveUpDown(True, mvarSelectedNode)
    End Sub

    Private Sub MenuMoveRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMoveRight.Click
        MoveUpDown(False, mvarSelectedNode)
    End Sub

    Private Sub MenuNewGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewGroup.Click
        AddReportGroup()
    End Sub

    ''' <summary>
    ''' As the main form's New Connection (the connections explorer's dialog); the new connection
    ''' also gets its node in the panel's connections.
    ''' </summary>
    Private Sub MenuNewConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewConnection.Click, MenuAddNewConnection.Click
        If FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
        If FormMain.MainForm.DCProjectExplorer.ConnectionsExplorerControl Is Nothing Then Exit Sub
        FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_CONNECTION
        Dim MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection = FormMain.MainForm.DCProjectExplorer.ConnectionsExplorerControl.GetNewConnection()
        If MyConnection IsNot Nothing Then InvokeNodePropertyChanged(SNDefaultConnection, Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.PropertyEnum.UNDEFINED, MyConnection)
    End Sub

    ''' <summary>
    ''' As the main form's Open Workspace (the project explorer registers the chosen workspace);
    ''' the workspace also gets its node in the panel's workspaces.
    ''' </summary>
    Private Sub MenuAddExistingWorkspace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAddExistingWorkspace.Click
        If FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
        Dim MyProject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project = FormMain.MainForm.DCProjectExplorer.AddExistingProject()
        If MyProject IsNot Nothing Then InvokeNodePropertyChanged(SNDefaultWorkspace, Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.PropertyEnum.UNDEFINED, MyProject)
    End Sub

End Class
End Namespace
