Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
' The document tab menu of the dashboard: its items and the commands they run.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource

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

    Private Sub MenuNewWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewWindow.Click
        OnMenuNewWindow(sender, e)
    End Sub

    ''' <summary>
    ''' Opens this document's query in the editor, as the main form's Edit in Editor does.
    ''' </summary>
    Private Sub MenuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEdit.Click
        FormMain.MainForm.OnMenuEditInEditor(sender, e)
    End Sub

    ''' <summary>
    ''' The dashboard shown gets the name typed in the rename dialog, in its own document (new or
    ''' opened from a file, a working copy); one registered under the name it shows (saved so) is
    ''' renamed through the client too (its entry and file follow); their nodes and this tab show the
    ''' new name.
    ''' </summary>
    Private Sub MenuRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        Dim MyDashBoard As QueryDashBoard = Me.QueryDashBoard
        If MyDashBoard Is Nothing Then Exit Sub
        Dim MyClient As Client = FormMain.MainForm.SolutionClient
        Dim MyNames As New ArrayList
        For Each MyOther As QueryDashBoard In MyClient.QueryDashBoards
            MyNames.Add(MyOther.ItemName)
        Next
        Dim MyDialog As New DialogRenameItem(MyDashBoard.ItemName, MyNames)
        MyDialog.ShowDialog(Me)
        Dim MyName As String = If(MyDialog.DialogOk, MyDialog.NewName, "")
        MyDialog.Dispose()
        If MyName = "" OrElse MyName = MyDashBoard.ItemName Then Exit Sub
        Dim MyRegistered As QueryDashBoard = MyClient.QueryDashBoards.Item(MyDashBoard.ItemName)
        ' The nodes are found by their files, which the client's rename changes.
        Dim MyNodes As New List(Of TreeNode)
        For Each MyItem As QueryDashBoard In {MyDashBoard, MyRegistered}
            If MyItem Is Nothing Then Continue For
            For Each MyExplorer As DashBoardExplorer In {FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl, FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl}
                MyExplorer.FindNode = Nothing
                MyExplorer.FindTreeNode(MyItem, Nothing, False)
                If Not MyExplorer.FindNode Is Nothing Then MyNodes.Add(MyExplorer.FindNode)
            Next
        Next
        If Not MyRegistered Is Nothing Then
            If Not MyClient.RenameDashBoard(MyRegistered, MyName, Nothing) Then Exit Sub
            ' The control panel keeps a registered dashboard by its name, as the explorer's rename saves it.
            FormMain.MainForm.DCStartPage.StartPage.SaveReport(True)
        End If
        MyDashBoard.ChangeDashboardName(MyName)
        ' Its own file follows as the client's rename moves a registered one: the nodes open it by its file.
        Dim MyFile As String = MyDashBoard.ItemLocation & "\" & MyName & ".dashboard-cfg"
        If MyRegistered Is Nothing AndAlso System.IO.File.Exists(MyDashBoard.ItemFile) AndAlso Not System.IO.File.Exists(MyFile) Then
            System.IO.File.Move(MyDashBoard.ItemFile, MyFile)
            MyDashBoard.ItemFile = MyFile
        End If
        MyDashBoard.SaveDocument()
        For Each MyNode As TreeNode In MyNodes
            MyNode.Text = MyName
        Next
        Me.Text = MyName
        Me.TabText = MyName
    End Sub

End Class
End Namespace
