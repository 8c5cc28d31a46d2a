Imports System.IO
Imports System.Reflection
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>The control panel's tiles as the start page makes them.</summary>
<Collection("Program")>
Public Class ControlPanelTileTests

    Private ReadOnly mvarMain As FormMain

    Public Sub New(ByVal program As ProgramFixture)
        mvarMain = program.MainWindow
    End Sub

    ''' <summary>
    ''' Each default tile, saved as the control panel saves a tile (its style string) and read back,
    ''' keeps the border colour it is drawn in (an empty border is drawn in the active caption colour).
    ''' </summary>
    <Fact>
    Public Sub DefaultTiles_KeepTheirBorderColourWhenSaved()
        Using MyPage As New FormStartPage()
            Dim MyPanel As SuperTree = CType(GetType(FormStartPage).GetProperty("MainPanel", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(MyPage, Nothing), SuperTree)
            For Each MyLevel As SuperLevel In MyPanel.SuperLevels
                For Each MyNode As SuperNode In MyLevel.SuperNodes
                    Dim MyRead As SuperNode = MyNode.Clone()
                    MyRead.ParseString(MyNode.BuildString())
                    Assert.Equal(If(MyNode.BorderColor.IsEmpty, SystemColors.ActiveCaption, MyNode.BorderColor).ToArgb(), MyRead.BorderColor.ToArgb())
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Drags the node as the left button does (its tree's ItemDrag) with the pointer over the tile,
    ''' where the button is let go once the panel takes the drag, as a user drops it there.
    ''' </summary>
    Private Shared Sub DragOnto(ByVal MyTree As TreeView, ByVal MyNode As TreeNode, ByVal MyContainer As Control, ByVal MyTile As SuperNode)
        MyContainer.Refresh()
        Dim MyPoint As Point = MyContainer.PointToScreen(New Point(MyTile.DrawBounds.X + MyTile.DrawBounds.Width \ 2, MyTile.DrawBounds.Y + MyTile.DrawBounds.Height \ 2))
        ' The pointer moves onto the tile (from beside it, should it be there already).
        Cursor.Position = MyPoint + New Size(2, 2)
        Cursor.Position = MyPoint
        Dim MyTaken As Boolean = False
        Dim MyOver As DragEventHandler = Sub(o, e) MyTaken = MyTaken OrElse e.Effect <> DragDropEffects.None
        Dim MyAnswers As Integer = 0
        ' Let go where the panel takes it; a drag the panel never takes is given up.
        Dim MyLetGo As QueryContinueDragEventHandler = Sub(o, e)
                                                           MyAnswers += 1
                                                           If MyTaken Then e.Action = DragAction.Drop Else If MyAnswers > 50 Then e.Action = DragAction.Cancel
                                                       End Sub
        AddHandler MyContainer.DragOver, MyOver
        AddHandler MyTree.QueryContinueDrag, MyLetGo
        Try
            ' The tree's page was not shown: it gets its window, as showing the page gives it one.
            Dim MyWindow As IntPtr = MyTree.Handle
            GetType(TreeView).GetMethod("OnItemDrag", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyTree, {New ItemDragEventArgs(MouseButtons.Left, MyNode)})
            Application.DoEvents()
        Finally
            RemoveHandler MyContainer.DragOver, MyOver
            RemoveHandler MyTree.QueryContinueDrag, MyLetGo
        End Try
    End Sub

    ''' <summary>
    ''' A static report of Registered Objects > Reports and a file of the Local Repository, dragged
    ''' onto a report group of the control panel, each become a tile of that group holding it.
    ''' </summary>
    <Fact>
    Public Sub StaticReportAndLocalRepositoryFile_DraggedOntoThePanel_BecomeTiles()
        mvarMain.Show()
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        MyPanel.Activate()
        Dim MyContainer As Control = CType(WorkspaceTests.Member(MyPanel, "MainPanel"), SuperTree).SuperTreeContainer
        Dim MyGroup As SuperNode = CType(WorkspaceTests.Member(MyPanel, "SNDefaultReport1"), SuperNode)
        Dim MyExplorers As Object = WorkspaceTests.Member(mvarMain, "DCProjectExplorer")
        Dim MyReports As StaticReportExplorer = CType(WorkspaceTests.Member(MyExplorers, "StaticReportExplorerControl"), StaticReportExplorer)
        Dim MyFiles As LocalFilesRepostioryExplorer = CType(WorkspaceTests.Member(MyExplorers, "LFRepostioryExplorer"), LocalFilesRepostioryExplorer)
        Dim MyFolder As LocalRepositoryFolder = CType(WorkspaceTests.Member(mvarMain, "CPConfiguration"), CPConfiguration).LocalRepositories(0).LocalRepositoryFolders.Cast(Of LocalRepositoryFolder)().First(Function(f) f.FolderType = LocalRepositoryFileEnum.StaticReport)
        Dim MyName As String = "Tile" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim MyFile As String = Path.Combine(MyFolder.DisplayLocation.Replace("\", "/"), MyName & ".sreport-cfg")
        File.WriteAllText(MyFile, "<StaticReport name=""" & MyName & """ description=""""><QueryStaticReports /></StaticReport>")
        Dim MyCount As Integer = MyGroup.SuperLevel.SuperNodes.Count
        Try
            Dim MyReport As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport(mvarMain.SolutionClient, MyFile)
            WorkspaceTests.Run(MyReports, "AddStaticReport_StartUp", MyReport)
            DragOnto(MyReports.TreeViewControl, MyReports.TreeViewControl.SelectedNode, MyContainer, MyGroup)
            Assert.Equal(MyCount + 1, MyGroup.SuperLevel.SuperNodes.Count)
            Assert.Same(MyReport, MyGroup.SuperLevel.SuperNodes(MyCount).Tag)

            WorkspaceTests.Run(MyFiles, "AddFile", MyFile)
            Dim MyNode As TreeNode = MyFiles.TreeViewControl.SelectedNode
            Assert.IsType(Of LocalRepositoryFile)(MyNode.Tag)
            DragOnto(MyFiles.TreeViewControl, MyNode, MyContainer, MyGroup)
            Assert.Equal(MyCount + 2, MyGroup.SuperLevel.SuperNodes.Count)
            Assert.Same(MyNode.Tag, MyGroup.SuperLevel.SuperNodes(MyCount + 1).Tag)
        Finally
            While MyGroup.SuperLevel.SuperNodes.Count > MyCount
                MyGroup.SuperLevel.SuperNodes.RemoveAt(MyCount)
            End While
            WorkspaceTests.Run(MyPanel.StartPage, "SaveReport", False)
            If MyReports.TreeViewControl.SelectedNode IsNot Nothing AndAlso MyReports.TreeViewControl.SelectedNode.Text = MyName Then MyReports.TreeViewControl.SelectedNode.Remove()
            File.Delete(MyFile)
        End Try
    End Sub
End Class
