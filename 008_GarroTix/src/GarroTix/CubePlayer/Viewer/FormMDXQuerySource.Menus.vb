' The MDX editor's menu items, its error list and its cancel button: the commands they run.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource

    ''' <summary>
    ''' As MenuCloseAll, without this document.
    ''' </summary>
    Private Sub MenuCloseAllExceptMe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAllExceptMe.Click
        If Me.DockHandler.PanelPane Is Nothing OrElse Me.DockHandler.PanelPane.Contents Is Nothing Then Exit Sub
        Dim dockcontents As New ArrayList
        For Each dc As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
            If dc IsNot Me Then dockcontents.Add(dc)
        Next
        If dockcontents.Count = 0 Then Exit Sub
        FormMain.MainForm.CloseDocumentsForThisPanel(dockcontents, False)
    End Sub

    Friend Sub OnMenuCopy(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCopy.Click
        Dim MyText As String = Me.MdxQueryEditor.ActiveTextAreaControl.SelectionManager.SelectedText
        If String.IsNullOrEmpty(MyText) Then Exit Sub
        Clipboard.SetText(MyText)
        SetMainFormMenus()
    End Sub

    Friend Sub OnMenuCut(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCut.Click
        Dim MyText As String = Me.MdxQueryEditor.ActiveTextAreaControl.SelectionManager.SelectedText
        If String.IsNullOrEmpty(MyText) Then Exit Sub
        Clipboard.SetText(MyText)
        Me.MdxQueryEditor.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()
        Me.MdxQueryEditor.MdxCommand = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Document.TextContent
        SetMainFormMenus()
    End Sub

    Private Sub MenuCheckSyntax_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCheckSyntax.Click
        CheckSyntax(True)
    End Sub

    ''' <summary>
    ''' Stops the query that runs in the background; ButtonCancel.Tag holds it while it runs.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        If TypeOf Me.ButtonCancel.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery Then
            CType(Me.ButtonCancel.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery).CancelQuery()
        End If
    End Sub

    Private Sub MenuErrorClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuErrorClearAll.Click
        Me.lvErrors.Items.Clear()
    End Sub

    Private Sub MenuErrorDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuErrorDelete.Click
        For Each MyItem As ListViewItem In Me.lvErrors.SelectedItems
            Me.lvErrors.Items.Remove(MyItem)
        Next
    End Sub

    ''' <summary>
    ''' The error menu's items follow the list: Clear All needs an error, Delete a selected one.
    ''' </summary>
    Private Sub lvErrors_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvErrors.MouseDown
        Me.MenuErrorClearAll.Enabled = Me.lvErrors.Items.Count > 0
        Me.MenuErrorDelete.Enabled = Me.lvErrors.SelectedItems.Count > 0
    End Sub

    Private Sub lvErrors_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvErrors.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.MenuErrorDelete.Enabled = Me.lvErrors.SelectedItems.Count > 0
            Me.ErrorPopupMenu.Show(Me.lvErrors, e.Location)
        End If
    End Sub

    ''' <summary>
    ''' Puts the caret on the line of the error (the Row column counts from 1).
    ''' </summary>
    Private Sub lvErrors_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lvErrors.MouseDoubleClick
        If Me.lvErrors.SelectedItems.Count = 0 Then Exit Sub
        Dim MyItem As ListViewItem = Me.lvErrors.SelectedItems(0)
        Dim MyRow As Integer
        If MyItem.SubItems.Count > 1 AndAlso Integer.TryParse(MyItem.SubItems(1).Text, MyRow) Then
            Me.MdxQueryEditor.SetLine(MyRow - 1)
        End If
        Me.MdxQueryEditor.Focus()
    End Sub

End Class
End Namespace
