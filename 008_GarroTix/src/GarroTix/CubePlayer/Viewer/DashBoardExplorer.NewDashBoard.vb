Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DashBoardExplorer

    ''' <summary>
    ''' A new, empty workspace dashboard, made as FormMain.CreateExceptionDashboard makes its
    ''' dashboards: the user picks the direction, the dashboard gets one group with two empty
    ''' panels, its file goes in the workspace dashboard folder and it opens in its window, where
    ''' queries are dropped on the panels. Returns the dashboard, or Nothing when the dialog is
    ''' cancelled or the document cannot be made.
    ''' </summary>
    Friend Function CreateNewDashBoard() As QueryDashBoard
        If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing
        Dim MyDirection As QueryDocumentDirection
        Dim MyDialog As New DialogDocumentDirection
        MyDialog.ShowDialog()
        Dim MyOk As Boolean = MyDialog.DialogOk
        MyDirection = MyDialog.Direction
        MyDialog.Close()
        MyDialog.Dispose()
        If Not MyOk Then Return Nothing
        ' The stored direction is the opposite of the one picked, as for exception dashboards.
        If MyDirection = QueryDocumentDirection.Horizontal Then
            MyDirection = QueryDocumentDirection.Vertical
        Else
            MyDirection = QueryDocumentDirection.Horizontal
        End If

        Dim MyName As String = "Dashboard"
        Dim MyFile As String = GetWorkingFileName(WorkspaceDashBoardDirectory, MyName, ".dashboard-cfg")
        If MyFile = "" Then Return Nothing
        Dim MyDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient)
        MyDashBoard.Direction = MyDirection
        MyDashBoard.ItemName = MyName
        MyDashBoard.ItemFile = MyFile
        MyDashBoard.ItemLocation = WorkspaceDashBoardDirectory
        Dim MyGroup As New QueryDashBoardGroup(MyDashBoard)
        MyGroup.ItemName = "Group 1"
        MyDashBoard.QueryDashBoardGroups.Add(MyGroup)
        For i As Integer = 1 To 2
            Dim MyPanel As New QueryDashBoardPanel(MyGroup)
            MyPanel.ItemName = "Panel" & i.ToString()
            MyGroup.QueryDashBoardPanels.Add(MyPanel)
        Next
        If Not MyDashBoard.CreateXMLNode() Then Return Nothing
        MyDashBoard.Type = DashBoardType.Dynamic
        MyDashBoard.FriendlyName = MyName
        FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(MyDashBoard)
        AddQueryDashBoard(MyDashBoard, True)
        Return MyDashBoard
    End Function

    ''' <summary>
    ''' The dashboard the Registered Objects panel's Create... saves and registers: the one in the
    ''' active dashboard window, else the one selected in the Workspace panel's dashboards.
    ''' </summary>
    Friend Shared Function GetDashBoardToCreate() As QueryDashBoard
        Dim MyDocument As Object = FormMain.MainForm.DockingManager.ActiveDocument
        If TypeOf MyDocument Is FormQueryDashboardSource Then
            Dim MyDashBoard As QueryDashBoard = CType(MyDocument, FormQueryDashboardSource).QueryDashBoard
            If MyDashBoard IsNot Nothing Then Return MyDashBoard
        End If
        Dim MyNode As TreeNode = FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.TreeViewControl.SelectedNode
        If MyNode Is Nothing Then Return Nothing
        Return TryCast(MyNode.Tag, QueryDashBoard)
    End Function

End Class
End Namespace
