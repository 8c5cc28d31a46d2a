Imports System.IO
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class WorkspaceExplorer

    ''' <summary>
    ''' Copies a designer into another solution, with the same naming and retargeting rules as
    ''' GetEditorObject, in the destination's Designers folder. Returns Nothing when the user
    ''' declines or the copy cannot be written, validated or registered.
    ''' </summary>
    Private Function GetDesignerObject(ByRef MySource As Solution, ByRef MyDestination As Solution, ByRef myItem As QueryDesigner) As QueryDesigner
        Dim mvarErrorInfo As VirtualErrorInfoBase = Nothing
        Dim mvarItemName As String = myItem.ItemName
        Dim mvarLocation As String = Project.ItemLocation & "\" & MyDestination.ItemName & "\Designers"
        Try
            If MySource.ItemName.ToUpper.Equals(MyDestination.ItemName.ToUpper) Then
                Return GetDesignerQueryFile(MyDestination, myItem, GetCopyFileName(mvarLocation, mvarItemName, ".designer-cfg"), mvarItemName, mvarErrorInfo)
            End If
            Dim mvarFilename As String
            If MyDestination.QueryDesigners.Count > 0 AndAlso MyDestination.QueryDesigners.Item(mvarItemName) IsNot Nothing Then
                mvarFilename = GetCopyFileName(mvarLocation, mvarItemName, ".designer-cfg")
            Else
                mvarFilename = mvarLocation & "\" & mvarItemName & ".designer-cfg"
            End If
            If MySource.ServerName.ToUpper.Equals(MyDestination.ServerName.ToUpper) AndAlso MySource.DatabaseName.ToUpper.Equals(MyDestination.DatabaseName.ToUpper) AndAlso MySource.CubeName.ToUpper.Equals(MyDestination.CubeName.ToUpper) Then
                Return GetDesignerQueryFile(MyDestination, myItem, mvarFilename, mvarItemName, mvarErrorInfo)
            End If
            If ServerDBCube(MySource.ServerName, MySource.DatabaseName, MySource.CubeName, MyDestination.ServerName, MyDestination.DatabaseName, MyDestination.CubeName) = System.Windows.Forms.DialogResult.No Then
                Return Nothing
            End If
            Return GetDesignerQueryFile_WrongSolution(MyDestination, myItem, mvarFilename, mvarItemName, mvarErrorInfo)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Save As of a workspace designer: its file goes to the local repository's designers folder.
    ''' </summary>
    Private Sub SaveQueryDesigner(ByVal MyItem As QueryDesigner)
        If MyItem Is Nothing OrElse String.IsNullOrEmpty(MyItem.ItemFile) Then Exit Sub
        If Not File.Exists(MyItem.ItemFile) Then Exit Sub
        FormMain.MainForm.MoveDesignerToLocalRepository(New FileInfo(MyItem.ItemFile))
    End Sub

    ''' <summary>
    ''' Opens the query editor in the MDX editor window.
    ''' </summary>
    Friend Sub EditItem(ByVal MyItem As QueryEditor)
        If MyItem Is Nothing Then Exit Sub
        ' An editor already open for this query is brought to the front instead of a second one.
        For Each MyContent As GarroTix.DockingManager.DockContent In FormMain.MainForm.DockingManager.Documents
            If TypeOf MyContent Is FormMDXQuerySource AndAlso MyContent.Tag Is MyItem Then
                MyContent.Show(FormMain.MainForm.DockingManager)
                MyContent.BringToFront()
                Exit Sub
            End If
        Next
        Dim MyDocument As New FormMDXQuerySource(MyItem)
        If MyItem.ItemName.Length > 35 Then
            MyDocument.Text = MyItem.ItemName.Substring(0, 35) + "..."
        Else
            MyDocument.Text = MyItem.ItemName
        End If
        MyDocument.TabText = MyDocument.Text
        MyDocument.DockAreas = GarroTix.DockingManager.DockAreas.Document
        MyDocument.CloseButton = True
        MyDocument.HideOnClose = False
        MyDocument.Show(FormMain.MainForm.DockingManager)
        MyDocument.BringToFront()
    End Sub

    Friend Sub EditItem(ByVal MyItem As CPHistory)
        If MyItem Is Nothing Then Exit Sub
        EditItem(MyItem, MyItem.MdxCommand)
    End Sub

    ''' <summary>
    ''' Edits the MDX of a panel, designer, editor or history (MyItem gives the server, database,
    ''' cube and name): a new workspace solution gets one editor holding MyMdx, which opens in the
    ''' MDX editor.
    ''' </summary>
    Friend Sub EditItem(ByVal MyItem As Object, ByVal MyMdx As String)
        If MyItem Is Nothing Then Exit Sub
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        Dim solutionName As String = Me.GetSolutionName(1, 100000)
        Dim MySolution As New Solution(Project)
        Dim MyReportDirectory As New DirectoryInfo(Project.ItemLocation & "\" & solutionName)
        If MyReportDirectory.Exists Then Exit Sub
        MyReportDirectory.Create()
        MyReportDirectory.CreateSubdirectory("Designers")
        MyReportDirectory.CreateSubdirectory("Editors")
        MyReportDirectory.CreateSubdirectory("Documents")
        Dim reportName As String = "Query"
        If CheckItemName(CStr(MyItem.ItemName), False) Then reportName = CStr(MyItem.ItemName)
        MySolution.ItemName = solutionName
        MySolution.DisplayName = reportName
        MySolution.ServerName = CStr(MyItem.ServerName)
        MySolution.DatabaseName = CStr(MyItem.DatabaseName)
        MySolution.CubeName = CStr(MyItem.CubeName)
        If Not Project.RegisterSolution(MySolution, MyErrorInfo) Then Exit Sub
        Dim MyQueryEditor As QueryEditor = Nothing
        If Not HelperClass.CreateQueryFile(MySolution.QueryEditors, MyQueryEditor, MyErrorInfo, reportName, "") Then Exit Sub
        If MyQueryEditor Is Nothing Then Exit Sub
        MyQueryEditor.MdxCommand = MyMdx
        If Not MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo) Then Exit Sub
        AddSolution(MySolution, False, False)
        mvarFindNode = Nothing
        Me.FindTreeNode(MyQueryEditor, TreeViewControl.Nodes, True)
        If mvarFindNode IsNot Nothing Then MyQueryEditor = CType(mvarFindNode.Tag, QueryEditor)
        EditItem(MyQueryEditor)
    End Sub

    ''' <summary>
    ''' Opens an MDX query file (.mdx) in a new query editor on the connection of the solution
    ''' selected in the tree (else the workspace's first solution). Without a file name a file
    ''' dialog asks for one.
    ''' </summary>
    Friend Sub AddExistingM4Item(ByVal MyFileName As String)
        If String.IsNullOrEmpty(MyFileName) Then
            Using MyDialog As New System.Windows.Forms.OpenFileDialog()
                MyDialog.Filter = "MDX (*.mdx)|*.mdx"
                If MyDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
                MyFileName = MyDialog.FileName
            End Using
        End If
        If Not File.Exists(MyFileName) Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_FILE_NOT_FOUND & vbNewLine & MyFileName, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If Project Is Nothing Then Exit Sub
        Dim MyNode As System.Windows.Forms.TreeNode = TreeViewControl.SelectedNode
        While MyNode IsNot Nothing AndAlso Not TypeOf MyNode.Tag Is Solution
            MyNode = MyNode.Parent
        End While
        Dim MySolution As Solution = Nothing
        If MyNode IsNot Nothing Then
            MySolution = CType(MyNode.Tag, Solution)
        ElseIf Project.Solutions IsNot Nothing AndAlso Project.Solutions.Count > 0 Then
            MySolution = Project.Solutions(0)
        End If
        If MySolution Is Nothing Then Exit Sub
        EditItem(MySolution, File.ReadAllText(MyFileName))
    End Sub

    ''' <summary>
    ''' Opens a briefing book (.bbk): its queries become the editors of a new solution on the cube
    ''' the file names, as the remote files explorer builds one from a Manager4 file, and are
    ''' loaded into the workspace (the user picks when there are several).
    ''' </summary>
    Friend Sub AddExistingProclarity(ByVal MyFileName As String)
        If Not File.Exists(MyFileName) Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00063_FILE_NOT_FOUND & vbNewLine & MyFileName, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim MySolution As Solution = FormMain.MainForm.DCProjectExplorer.tvRFRepository.GetSolution(New CPExistingFile(MyFileName))
        If MySolution Is Nothing OrElse MySolution.QueryEditors Is Nothing OrElse MySolution.QueryEditors.Count <= 0 Then Exit Sub
        Dim MyChooseQueries As Boolean = MySolution.QueryEditors.Count > 1
        If MyChooseQueries Then
            Using MyDialog As New DialogMultipleQueries(MySolution)
                MyDialog.ShowDialog(Me)
                If Not MyDialog.DialogOk Then Exit Sub
            End Using
        End If
        LoadItemInWorkspace(MySolution, False, True, True, MyChooseQueries)
    End Sub

    ''' <summary>
    ''' Shows a solution just registered in the workspace project: the tree is built anew from the
    ''' project and the solution's node selected; with MyCreateDesigner a new designer opens on it.
    ''' </summary>
    Friend Overrides Sub AddSolution(ByRef MySolution As Solution, Optional ByVal MyCreateDesigner As Boolean = True, Optional ByVal MyCheckEditorInclude As Boolean = False)
        If MySolution Is Nothing OrElse Project Is Nothing Then Exit Sub
        TreeViewControl.ImageList = FormMain.MainForm.ImageList16
        TreeViewControl.Nodes.Clear()
        AddProject(Project)
        mvarFindNode = Nothing
        FindTreeNode(MySolution, Nothing, True)
        If MyCreateDesigner Then CreateQueryDesignerItem(True)
    End Sub

    ''' <summary>
    ''' An editor from a repository or a document, as the designer overload loads a designer: its
    ''' file is copied under its own name into the Editors folder of a new workspace solution on its
    ''' cube, and with MyRunItem it runs (through its parameters with MyRunWithParameters when it
    ''' has some).
    ''' </summary>
    Friend Overrides Sub LoadItemInWorkspace(ByVal MyItem As QueryEditor, Optional ByVal MyRunItem As Boolean = False, Optional ByVal MyRunWithParameters As Boolean = False, Optional ByVal MyDynamicDocument As Boolean = False)
        If MyItem Is Nothing OrElse Project Is Nothing Then Exit Sub
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        Dim MySolution As New Solution(Project)
        MySolution.ItemName = GetSolutionName(1, 100000)
        Dim MyDirectory As New DirectoryInfo(Project.ItemLocation & "\" & MySolution.ItemName)
        If MyDirectory.Exists Then Exit Sub
        MyDirectory.Create()
        MyDirectory.CreateSubdirectory("Designers")
        Dim MyEditors As DirectoryInfo = MyDirectory.CreateSubdirectory("Editors")
        MyDirectory.CreateSubdirectory("Documents")
        MySolution.ItemDescription = MyItem.ItemDescription
        MySolution.DisplayName = MyItem.ItemName
        MySolution.ServerName = MyItem.ServerName
        MySolution.DatabaseName = MyItem.DatabaseName
        MySolution.CubeName = MyItem.CubeName
        If Not Project.RegisterSolution(MySolution, MyErrorInfo) Then Exit Sub
        Dim MyFile As String = MyEditors.FullName & "\" & MyItem.ItemName & ".editor-cfg"
        File.Copy(MyItem.ItemFile, MyFile)
        Dim MyEditor As New QueryEditor(MySolution, MyFile)
        If Not MyEditor.IsValidDocument OrElse Not MySolution.RegisterEditorQuery(MyEditor, MyErrorInfo) Then Exit Sub
        AddSolution(MySolution, False, False)
        mvarFindNode = Nothing
        FindTreeNode(MyEditor, TreeViewControl.Nodes, True)
        If mvarFindNode Is Nothing OrElse Not MyRunItem Then Exit Sub
        MyEditor = CType(mvarFindNode.Tag, QueryEditor)
        If MyRunWithParameters AndAlso MyEditor.QueryParameters.Count > 0 Then
            ExecuteWithParameters(MyEditor, MyDynamicDocument, Nothing)
        Else
            ExecuteItem(MyEditor, mvarFindNode, False, MyDynamicDocument)
        End If
    End Sub

    ''' <summary>
    ''' New Parameter of a query's menu (a designer, an editor or its parameters group):
    ''' DialogCreateQueryParameter defines the parameter on that query, which registers it, and it
    ''' gets its node in the query's parameters group.
    ''' </summary>
    Friend Overrides Sub CreateNewParameter()
        If mvarSelectedNode Is Nothing Then Exit Sub
        Dim MyQuery As QueryBase = TryCast(mvarSelectedNode.Tag, QueryBase)
        If TypeOf mvarSelectedNode.Tag Is QueryParameters Then MyQuery = CType(mvarSelectedNode.Tag, QueryParameters).Parent
        If MyQuery Is Nothing Then Exit Sub
        Dim MyDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCreateQueryParameter(MyQuery, GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCreateQueryParameter.EditModeEnum.EditModeAdd, FormMain.MainForm.SelectedLanguage)
        MyDialog.ShowDialog(Me)
        Dim MyParameter As QueryParameter = Nothing
        If MyDialog.DialogOk Then MyParameter = MyQuery.RegisterQueryParameter(MyDialog.QueryParameter)
        MyDialog.Close()
        MyDialog.Dispose()
        If MyParameter Is Nothing Then Exit Sub
        ' The query's parameter collection may hold the copy it read back from the saved query:
        ' the node shows that one, as the tree shows it after a restart.
        If MyQuery.QueryParameters.Item(MyParameter.MdxParameterName) IsNot Nothing Then MyParameter = MyQuery.QueryParameters.Item(MyParameter.MdxParameterName)
        mvarFindNode = Nothing
        FindTreeNode(MyQuery.QueryParameters, Nothing, False)
        If mvarFindNode Is Nothing Then Exit Sub
        AddQueryParameter(mvarFindNode, MyParameter)
        mvarFindNode.Expand()
    End Sub

    ''' <summary>
    ''' New Solution of the workspace project's menu: a solution on the registered connection the
    ''' user picks, made as Connect to Workspace makes one (no designer opened).
    ''' </summary>
    Friend Overrides Sub CreateSolution()
        Dim MyDialog As New DialogPopupSelectConnection()
        MyDialog.InitailiseConnectionsState()
        MyDialog.ShowDialog(Me)
        Dim MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection = Nothing
        If MyDialog.DialogOk Then MyConnection = MyDialog.Connection
        MyDialog.Close()
        If MyConnection IsNot Nothing Then FormMain.MainForm.DCWorkspaceExplorer.ConnectToWorkspace(MyConnection, False, False)
    End Sub

    ''' <summary>
    ''' The solution of the selected node or of its nearest parent that holds one.
    ''' </summary>
    Private Function SelectedSolution() As Solution
        Dim MyNode As TreeNode = TreeViewControl.SelectedNode
        While MyNode IsNot Nothing AndAlso Not TypeOf MyNode.Tag Is Solution
            MyNode = MyNode.Parent
        End While
        If MyNode Is Nothing Then Return Nothing
        Return CType(MyNode.Tag, Solution)
    End Function

    ''' <summary>
    ''' A new empty designer in the selected solution, shown in the tree and, with MyOpenItem,
    ''' opened in the query designer.
    ''' </summary>
    Friend Overrides Sub CreateQueryDesignerItem(Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyIncludeMdx As Boolean = False, Optional ByVal UseName As Boolean = False)
        Dim MySolution As Solution = SelectedSolution()
        If MySolution Is Nothing Then Exit Sub
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        Dim MyDesigner As QueryDesigner = HelperClass.CreateDesignerFile(MySolution, "Designer")
        If MyDesigner Is Nothing OrElse Not MySolution.RegisterDesignerQuery(MyDesigner, MyErrorInfo) Then Exit Sub
        AddSolution(MySolution, False)
        mvarFindNode = Nothing
        FindTreeNode(MyDesigner, Nothing, True)
        ' The designer registered in the solution is the node's one, not the local instance.
        If MyOpenItem AndAlso mvarFindNode IsNot Nothing Then ViewItem(CType(mvarFindNode.Tag, QueryDesigner), mvarFindNode)
    End Sub

    ''' <summary>
    ''' A new empty query editor in the selected solution, shown in the tree and, with MyOpenItem,
    ''' opened in the MDX editor.
    ''' </summary>
    Friend Overrides Sub CreateQueryEditorItem(Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyIncludeMdx As Boolean = False)
        Dim MySolution As Solution = SelectedSolution()
        If MySolution Is Nothing Then Exit Sub
        Dim MyErrorInfo As VirtualErrorInfoBase = Nothing
        Dim MyQueryEditor As QueryEditor = Nothing
        If Not HelperClass.CreateQueryFile(MySolution.QueryEditors, MyQueryEditor, MyErrorInfo, "Query", "") Then Exit Sub
        If Not MySolution.RegisterEditorQuery(MyQueryEditor, MyErrorInfo) Then Exit Sub
        AddSolution(MySolution, False)
        mvarFindNode = Nothing
        FindTreeNode(MyQueryEditor, Nothing, True)
        If mvarFindNode IsNot Nothing Then MyQueryEditor = CType(mvarFindNode.Tag, QueryEditor)
        If MyOpenItem Then EditItem(MyQueryEditor)
    End Sub

End Class
End Namespace
