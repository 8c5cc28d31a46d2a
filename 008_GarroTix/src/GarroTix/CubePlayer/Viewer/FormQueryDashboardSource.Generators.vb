Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

' Where the dashboard's panels go as query editors: a new workspace solution on the current
' panel's cube for new windows (as FormMain does for a dashboard panel), and the document
' generator's solution for dynamic documents.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource

    ''' <summary>
    ''' A new workspace solution, with its Designers, Editors and Documents folders, on the current
    ''' panel's server, database and cube. Nothing without a current panel or workspace.
    ''' </summary>
    Protected Overrides Function GetSolution() As Solution
        If CurrentPanelSource Is Nothing OrElse CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return Nothing
        Dim Explorer As DockContentWorkspaceExplorer = FormMain.MainForm.DCWorkspaceExplorer
        If Explorer Is Nothing OrElse Explorer.WorkspaceExplorerControl Is Nothing OrElse Explorer.SolutionDirectory Is Nothing OrElse Explorer.Project Is Nothing Then Return Nothing
        Dim SolutionName As String = Explorer.WorkspaceExplorerControl.GetSolutionName(1, 100000)
        Dim di As New System.IO.DirectoryInfo(Explorer.SolutionDirectory.FullName & "\" & SolutionName)
        If di.Exists Then Return Nothing
        di.Create()
        di.CreateSubdirectory("Designers")
        di.CreateSubdirectory("Editors")
        di.CreateSubdirectory("Documents")
        Dim NewSolution As New Solution(Explorer.Project)
        NewSolution.ItemName = SolutionName
        NewSolution.DisplayName = SolutionName
        NewSolution.ItemDescription = ""
        NewSolution.ServerName = CurrentPanelSource.QueryDashBoardPanel.ServerName
        NewSolution.DatabaseName = CurrentPanelSource.QueryDashBoardPanel.DatabaseName
        NewSolution.CubeName = CurrentPanelSource.QueryDashBoardPanel.CubeName
        Dim ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        If Not Explorer.Project.RegisterSolution(NewSolution, ErrorInfo) Then Return Nothing
        Explorer.WorkspaceExplorerControl.AddSolution(NewSolution, False, False)
        Return NewSolution
    End Function

    ''' <summary>
    ''' The current panel as a query editor of MySolution, opened in a results window of its own.
    ''' </summary>
    Protected Overrides Sub CreateNewWindow(ByRef MySolution As Solution)
        Dim MyEditor As QueryEditor = CreatePanelEditor(MySolution)
        If Not MyEditor Is Nothing Then CreateNewWindow(MyEditor)
    End Sub

    ''' <summary>
    ''' Lists the editor under its solution in the workspace explorer and runs it in a new window.
    ''' </summary>
    Protected Overrides Sub CreateNewWindow(ByRef MyEditor As QueryEditor)
        If MyEditor Is Nothing Then Exit Sub
        Dim Explorer As WorkspaceExplorer = FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl
        If Not MyEditor.Solution Is Nothing AndAlso Not MyEditor.Solution.QueryEditors Is Nothing Then
            Explorer.FindNode = Nothing
            Explorer.FindTreeNode(MyEditor.Solution.QueryEditors, Nothing, True)
            If Not Explorer.FindNode Is Nothing Then Explorer.AddQueryEditorItem(MyEditor, Explorer.FindNode)
        End If
        FormMain.MainForm.RunItem(MyEditor)
    End Sub

    ''' <summary>
    ''' Writes the current panel as a query editor file in the solution's Editors folder (as
    ''' AddtoDocumentGenerator does) and returns the editor, or Nothing.
    ''' </summary>
    Private Function CreatePanelEditor(ByVal MySolution As Solution) As QueryEditor
        If MySolution Is Nothing OrElse CurrentPanelSource Is Nothing OrElse CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return Nothing
        Dim MyItemName As String = CurrentPanelSource.QueryDashBoardPanel.ItemName
        If Not CheckItemName(MyItemName) Then Return Nothing
        Dim MyPath As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
        If Not CheckFolderExists(MyPath) Then Return Nothing
        Dim MyFileName As String = CheckFileExists(MyPath, MyItemName, False)
        If MyFileName = "" OrElse MyItemName = "" Then Return Nothing
        Dim MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim MyEditor As QueryEditor = CreateQueryFile(MySolution, MyFileName, MyItemName, MyErrorInfo)
        If MyEditor Is Nothing Then Return Nothing
        MyEditor.Paste(CurrentPanelSource.QueryDashBoardPanel, True)
        Try
            MyEditor.Show2DGraph = IsGraphPanelPresent()
        Catch ex As Exception
        End Try
        Return MyEditor
    End Function

    Public Overrides Sub AddtoDocumentGenerator()
        AddtoDocumentGenerator(FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.Solution)
    End Sub

    Public Overrides Sub AddAllPanelstoDocumentGenerator()
        AddPanelstoDocumentGenerator(FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.Solution)
    End Sub

    Protected Overrides Sub AddtoDocumentGenerator(ByRef MyEditor As QueryEditor)
        FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.AddDocument(MyEditor)
    End Sub

    Protected Overrides Sub AddPaneltoDocumentGenerator(ByRef MyEditor As QueryEditor)
        FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.AddDocument(MyEditor, False)
    End Sub

    ''' <summary>
    ''' The whole dashboard goes to the document generator as one document.
    ''' </summary>
    Friend Sub AddDocumentToDocumentGenerator()
        If Me.Tag Is Nothing OrElse Not TypeOf Me.Tag Is QueryDashBoard Then Exit Sub
        FormMain.MainForm.DCWorkspaceExplorer.DocumentGeneratorControl.AddDocument(CType(Me.Tag, QueryDashBoard))
    End Sub

End Class
End Namespace
