' The document tab menu of the designer: its items and the commands they run.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource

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

    Private Sub MenuRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRun.Click
        ExecuteManually()
    End Sub

    Private Sub MenuRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        If Me.QueryDesigner Is Nothing Then Exit Sub
        FormMain.MainForm.RenameItem(Me.QueryDesigner)
    End Sub

    Private Sub MenuNewWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewWindow.Click
        OnMenuMenuNewWindow(sender, e)
    End Sub

    ''' <summary>
    ''' Opens this document's query in the editor, as the main form's Edit in Editor does.
    ''' </summary>
    Private Sub MenuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEdit.Click
        FormMain.MainForm.OnMenuEditInEditor(sender, e)
    End Sub

End Class
End Namespace
