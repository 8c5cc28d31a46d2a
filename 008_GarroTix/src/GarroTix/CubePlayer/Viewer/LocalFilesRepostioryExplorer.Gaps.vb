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

End Class
End Namespace
