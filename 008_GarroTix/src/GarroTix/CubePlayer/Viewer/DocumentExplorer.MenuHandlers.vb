' Handles the context-menu commands of the explorer tree. Each handler reads the Tag of the
' selected tree node and branches on its exact runtime type: Solution, QueryEditor, or in the edit
' handler QueryDashBoard. It then passes the item to services on the shared FormMain.MainForm to
' edit, rename, show properties, mail, execute, move to the local repository, or export to a
' catalog. The move and export handlers first check the folders in CPConfiguration. When a folder
' is still empty they offer to set it up, then read the configuration again before going on. They
' find the selection's dynamic document in SolutionClient's registered collection first and in its
' temporary collection second. Exceptions are caught in those three handlers and shown to the user
' in a message box.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class DocumentExplorer
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

        ''' <summary>
        ''' Opens the selected item in the workspace editor. A QueryDashBoard tag is passed to the
        ''' dashboard explorer's own edit handler. A Solution opens either a picker dialog or its
        ''' first query editor, and a QueryEditor tag is opened directly. Every query-editor path
        ''' connects to the cube before editing and reports a failed connection through
        ''' ErrorCanNotConnect.
        ''' </summary>
        Public Sub OnMenuEdit(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEdit.Click
            ' With nothing selected, the user is told through ErrorTreeViewSelection and nothing
            ' else happens.
            If TreeViewControl.SelectedNode Is Nothing Then
                ErrorTreeViewSelection()
            Else
                Dim MultiStrategy As Boolean = False
                ' The check uses GetType Is, so only an exact QueryDashBoard matches and a derived
                ' type goes on to the Select Case below.
                If TreeViewControl.SelectedNode.Tag IsNot Nothing AndAlso TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then
                    FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.OnMenuEdit(TreeViewControl.SelectedNode.Tag, System.EventArgs.Empty)
                ElseIf TreeViewControl.SelectedNode Is Nothing Then
                    Exit Sub
                Else
                    If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                    ' Select Case on GetType matches exact types only, and tags of any other type
                    ' are ignored.
                    Select Case TreeViewControl.SelectedNode.Tag.GetType
                        Case GetType(Solution)
                            Dim oSolution As Solution = CType(TreeViewControl.SelectedNode.Tag, Solution)
                            If oSolution Is Nothing Then Exit Sub
                            ' Select Case True takes the first case that is true. Both cases set
                            ' the flag, so a solution qualifies if it has at least one designer or
                            ' at least one editor. A solution holding only dashboards leaves
                            ' MultiStrategy False and exits on the next line.
                            Select Case True
                                Case oSolution.QueryDesigners.Count > 0
                                    MultiStrategy = True
                                Case oSolution.QueryEditors.Count > 0
                                    MultiStrategy = True
                            End Select
                            If MultiStrategy = False Then Exit Sub
                            ' Dashboards count double when deciding whether to ask the user. With
                            ' one editor and nothing else, Count = 1 and the direct path below
                            ' opens that editor. With one editor and one dashboard, Count = 1 + 2
                            ' = 3 and the picker dialog is shown.
                            Dim Count As Integer = oSolution.QueryDesigners.Count + oSolution.QueryEditors.Count + (oSolution.QueryDashboards.Count * 2)
                            If Count > 1 Then
                                Dim myobject As Object = Nothing
                                Dim oDialog As New DialogSelectSingleQuery
                                oDialog.InitialiseControlState(oSolution.ItemName, oSolution)
                                ' The dialog is modal. SelectedObject is read only when DialogOk
                                ' is set and before Dispose, so a cancelled dialog leaves myobject
                                ' Nothing and the handler exits.
                                oDialog.ShowDialog(FormMain.MainForm)
                                If oDialog.DialogOk Then myobject = oDialog.SelectedObject
                                FormMain.MainForm.RemoveOwnedForm(oDialog)
                                oDialog.Dispose()
                                oDialog = Nothing
                                If myobject Is Nothing Then Exit Sub
                                Select Case True
                                    ' Only a QueryEditor or a QueryDashBoardPanel chosen in the
                                    ' dialog is opened; any other selected type matches no case
                                    ' and nothing happens.
                                    Case myobject.GetType Is GetType(QueryEditor)
                                        Dim oStrategy As QueryEditor = myobject
                                        FormMain.MainForm.Cursor = Cursors.WaitCursor
                                        ' The localized status template receives the cube, server
                                        ' and database names in that order while the connection is
                                        ' being made.
                                        FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, oStrategy.CubeName, oStrategy.ServerName, oStrategy.DatabaseName))
                                        ' Cube() makes the connection, and a Nothing result means
                                        ' it failed. The status panel is switched off before the
                                        ' check so that it is reset on success and failure alike.
                                        Dim oCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = oStrategy.Cube()
                                        FormMain.MainForm.StatusBarSetPanelStatusOFF()
                                        If oCube Is Nothing Then
                                            FormMain.MainForm.ErrorCanNotConnect(oStrategy.ServerName, oStrategy.DatabaseName, oStrategy.CubeName)
                                            Exit Sub
                                        Else
                                            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(oStrategy)
                                        End If
                                    ' The server, database and cube names are copied into locals
                                    ' first, so the status bar and the error message both show the
                                    ' same values.
                                    Case myobject.GetType Is GetType(QueryDashBoardPanel)
                                        Dim oStrategy As QueryDashBoardPanel = myobject
                                        Dim iServerName As String = oStrategy.ServerName
                                        Dim iDatabaseName As String = oStrategy.DatabaseName
                                        Dim iCubeName As String = oStrategy.CubeName
                                        FormMain.MainForm.StatusbarSetPanelStatusActive(iServerName, iDatabaseName, iCubeName)
                                        Dim oCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = oStrategy.Cube
                                        FormMain.MainForm.StatusBarSetPanelStatusOFF()
                                        If oCube Is Nothing Then
                                            FormMain.MainForm.ErrorCanNotConnect(iServerName, iDatabaseName, iCubeName)
                                            Exit Sub
                                        Else
                                            ' Unlike a query editor, a dashboard panel is edited
                                            ' together with its MdxCommand, and the cursor is put
                                            ' back to the default afterwards.
                                            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(oStrategy, oStrategy.MdxCommand)
                                            FormMain.MainForm.Cursor = Cursors.Default
                                        End If
                                End Select
                            Else
                                ' This is the single-candidate path (Count <= 1). Only the first
                                ' query editor is opened. A solution with just one designer and no
                                ' editor reaches here with QueryEditors.Count = 0 and nothing is
                                ' opened.
                                If oSolution.QueryEditors.Count > 0 Then
                                    Dim oStrategy As QueryEditor = oSolution.QueryEditors(0)
                                    FormMain.MainForm.Cursor = Cursors.WaitCursor
                                    FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, oStrategy.CubeName, oStrategy.ServerName, oStrategy.DatabaseName))
                                    Dim oCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = oStrategy.Cube()
                                    FormMain.MainForm.StatusBarSetPanelStatusOFF()
                                    If oCube Is Nothing Then
                                        FormMain.MainForm.ErrorCanNotConnect(oStrategy.ServerName, oStrategy.DatabaseName, oStrategy.CubeName)
                                        Exit Sub
                                    Else
                                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(oStrategy)
                                    End If
                                End If
                            End If
                        ' A QueryEditor node goes through the same steps as above: wait cursor,
                        ' status message, connect, clear the status panel, then edit or report the
                        ' failure.
                        Case GetType(QueryEditor)
                            Dim oStrategy As QueryEditor = TreeViewControl.SelectedNode.Tag
                            FormMain.MainForm.Cursor = Cursors.WaitCursor
                            FormMain.MainForm.SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, oStrategy.CubeName, oStrategy.ServerName, oStrategy.DatabaseName))
                            Dim oCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = oStrategy.Cube()
                            FormMain.MainForm.StatusBarSetPanelStatusOFF()
                            If oCube Is Nothing Then
                                FormMain.MainForm.ErrorCanNotConnect(oStrategy.ServerName, oStrategy.DatabaseName, oStrategy.CubeName)
                                Exit Sub
                            Else
                                FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(oStrategy)
                            End If
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Starts in-place editing of the selected node's label. Only Solution and QueryEditor
        ''' nodes may be renamed.
        ''' </summary>
        Public Sub OnMenuRename(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
            If TreeViewControl.SelectedNode Is Nothing Then
                ErrorTreeViewSelection()
            Else
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                ' The empty Solution and QueryEditor cases fall out of the Select so that label
                ' editing is turned on below. Every other type turns LabelEdit off and leaves.
                Select Case TreeViewControl.SelectedNode.Tag.GetType
                    Case GetType(Solution)
                    Case GetType(QueryEditor)
                    Case Else
                        TreeViewControl.LabelEdit = False
                        Exit Sub
                End Select
                TreeViewControl.LabelEdit = True
                ' BeginEdit is called only when the node is not already being edited.
                If TreeViewControl.SelectedNode.IsEditing = False Then TreeViewControl.SelectedNode.BeginEdit()
            End If
        End Sub

        ''' <summary>
        ''' Shows the property view for a selected Solution or QueryEditor. When nothing is selected
        ''' it does nothing and shows no error, unlike the other handlers.
        ''' </summary>
        Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As EventArgs) Handles MenuProperties.Click
            If TreeViewControl.SelectedNode Is Nothing Then
            Else
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                Select Case TreeViewControl.SelectedNode.Tag.GetType
                    Case GetType(Solution)
                        Dim oStrategy As Solution = TreeViewControl.SelectedNode.Tag
                        ShowProperties.ShowProperty(oStrategy)
                    Case GetType(QueryEditor)
                        Dim oStrategy As QueryEditor = TreeViewControl.SelectedNode.Tag
                        ShowProperties.ShowProperty(oStrategy)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' This handler has no Handles clause, so it runs only when it is subscribed to an event or
        ''' called directly.
        ''' </summary>
        Public Sub OnMenuMail(ByVal sender As Object, ByVal e As EventArgs)
            If TreeViewControl.SelectedNode Is Nothing Then
                ErrorTreeViewSelection()
            Else
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                Select Case TreeViewControl.SelectedNode.Tag.GetType
                    Case GetType(Solution)
                        Dim oStrategy As Solution = TreeViewControl.SelectedNode.Tag
                        Dim iFileName As String = ""
                        ' The path is built from the solution's location and name plus a fixed
                        ' extension. For example, location "Reports" and name "Sales" give
                        ' "Reports\Sales.dyndoc-cfg". Solutions are the only type handled.
                        iFileName = oStrategy.ItemLocation & "\" & oStrategy.ItemName & "." & "dyndoc-cfg"
                        FormMain.MainForm.Cursor = Cursors.WaitCursor
                        ' The control itself is passed as the sender, together with the path of
                        ' the configuration file to mail.
                        FormMain.MainForm.MailFromAnyWhere(Me, New System.EventArgs, iFileName)
                        FormMain.MainForm.StatusBarSetPanelStatusOFF()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Runs the selected Solution or QueryEditor through ExecuteItem, passing the tree node
        ''' along with it.
        ''' </summary>
        Public Sub OnMenuExecuteItem(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExecuteItem.Click
            If TreeViewControl.SelectedNode Is Nothing Then
                ErrorTreeViewSelection()
            Else
                If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
                Select Case TreeViewControl.SelectedNode.Tag.GetType
                    Case GetType(Solution)
                        Dim oStretegy As Solution = Nothing
                        oStretegy = TreeViewControl.SelectedNode.Tag
                        ' The current location, name and file are copied into the Original*
                        ' properties before ExecuteItem runs, so the values at the start of
                        ' execution are kept.
                        oStretegy.ItemOriginalLocation = oStretegy.ItemLocation
                        oStretegy.ItemOriginalName = oStretegy.ItemName
                        oStretegy.ItemOriginalFile = oStretegy.ItemFile
                        ExecuteItem(oStretegy, TreeViewControl.SelectedNode)
                    Case GetType(QueryEditor)
                        ExecuteItem(CType(TreeViewControl.SelectedNode.Tag, QueryEditor), TreeViewControl.SelectedNode)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Moves the selected solution's dynamic document into the local repository. It then
        ''' removes the solution from the start page, the tree and its registration, and deletes the
        ''' solution's folder under the project. The guards run in this order: configuration, root
        ''' folder, dynamic document directory, selection.
        ''' </summary>
        Private Sub OnMenuMoveToLR(ByVal sender As Object, ByVal e As EventArgs) Handles MenuMoveToLR.Click
            Try
                If FormMain.MainForm.CPConfiguration Is Nothing Then
                    Exit Sub
                Else
                    ' A root folder of Nothing ends the handler silently. Only an empty string
                    ' leads to the prompt to create the repository.
                    If FormMain.MainForm.CPConfiguration.RootFolder Is Nothing Then
                        Exit Sub
                    Else
                        If FormMain.MainForm.CPConfiguration.RootFolder.Equals(String.Empty) Then
                            If System.Windows.Forms.MessageBox.Show("Local Repository is not created. Do you want to create ?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            Else
                                ' CreateLocalRepository is expected to fill RootFolder. The checks
                                ' below read the configuration again and stop if it is still
                                ' missing or empty.
                                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.CreateLocalRepository()
                            End If
                            If FormMain.MainForm.CPConfiguration Is Nothing Then
                                Exit Sub
                            Else
                                If FormMain.MainForm.CPConfiguration.RootFolder Is Nothing Then
                                    Exit Sub
                                Else
                                    If FormMain.MainForm.CPConfiguration.RootFolder.Equals(String.Empty) Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory Is Nothing Then
                    Exit Sub
                Else
                    If FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                        Exit Sub
                    End If
                End If
                ' The configured directory must exist on disk. The file that is moved still comes
                ' from the document's own ItemFile.
                Dim dir As DirectoryInfo = New DirectoryInfo(FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory)
                If dir.Exists = False Then
                    Exit Sub
                End If
                If TreeViewControl.SelectedNode Is Nothing Then
                    Exit Sub
                Else
                    If TreeViewControl.SelectedNode.Tag Is Nothing Then
                        Exit Sub
                    Else
                        If TreeViewControl.SelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution) Then
                            Dim MyQueryDyndoc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDynamicDocument = Nothing
                            Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = TreeViewControl.SelectedNode.Tag
                            ' The document is found by the solution's ItemName, first among the
                            ' registered dynamic documents and then, only if that collection is
                            ' not empty, among the temporary ones.
                            MyQueryDyndoc = FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(MySolution.ItemName)
                            If MyQueryDyndoc Is Nothing AndAlso FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then
                                MyQueryDyndoc = FormMain.MainForm.SolutionClient.TempDynamicDocuments.Item(MySolution.ItemName)
                            End If
                            If MyQueryDyndoc Is Nothing Then Exit Sub
                            Dim bMoved As Boolean = False
                            Dim sDestination As String = ""
                            ' sDestination starts empty and is handed to
                            ' MoveDyndocToLocalRepository. The same variable is later given to
                            ' AddFile.
                            Dim sourcefile As FileInfo = New FileInfo(MyQueryDyndoc.ItemFile)
                            If sourcefile.Exists Then
                                bMoved = FormMain.MainForm.MoveDyndocToLocalRepository(sourcefile, sDestination)
                            End If
                            ' If the source file is missing or the move reports failure, nothing
                            ' in the tree, the registrations or the folders is changed.
                            If bMoved = False Then
                                Exit Sub
                            End If
                            ' FindNode is cleared before the search so that an earlier match
                            ' cannot be removed from the tree further down.
                            FindNode = Nothing
                            FindTreeNode(MySolution, Nothing, True)
                            ' The registered collection is queried again to decide how to clean
                            ' up. A registered document is removed from the start page and
                            ' unregistered from SolutionClient. A temporary one is handled in the
                            ' Else branch.
                            If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(MySolution.ItemName) IsNot Nothing Then
                                FormMain.MainForm.DCStartPage.RemoveNode(MySolution)
                                Dim oErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                                ' The error-info object is passed by the call, but its contents
                                ' are not looked at afterwards.
                                FormMain.MainForm.SolutionClient.UnRegisterQueryDynamicDocument(MyQueryDyndoc, oErrorInfo)
                            Else
                                If FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then
                                    MyQueryDyndoc = FormMain.MainForm.SolutionClient.TempDynamicDocuments.Item(MySolution.ItemName)
                                End If
                                ' For a temporary document, the start-page node is removed and its
                                ' file is deleted if it still exists. The solution is then
                                ' unregistered from its project and the document is dropped from
                                ' TempDynamicDocuments.
                                If MyQueryDyndoc IsNot Nothing Then
                                    FormMain.MainForm.DCStartPage.RemoveNode(MySolution)
                                    If System.IO.File.Exists(MyQueryDyndoc.ItemFile) Then
                                        System.IO.File.Delete(MyQueryDyndoc.ItemFile)
                                    End If
                                    Dim oErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                                    MyQueryDyndoc.Project.UnRegisterSolution(MyQueryDyndoc.Solution, oErrorInfo)
                                    FormMain.MainForm.SolutionClient.TempDynamicDocuments.Remove(MyQueryDyndoc)
                                End If
                            End If
                            ' The tree node is removed only if FindTreeNode set FindNode.
                            If FindNode IsNot Nothing Then TreeViewControl.Nodes.Remove(FindNode)
                            ' The folder is ProjectLocation\SolutionName, and Delete(True) removes
                            ' it along with all of its contents.
                            Dim newdir As DirectoryInfo = New DirectoryInfo(MySolution.Project.ItemLocation & "\" & MySolution.ItemName)
                            If newdir.Exists Then
                                newdir.Delete(True)
                            End If
                            ' The moved file is added to the local repository explorer so that it
                            ' shows up there.
                            FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(sDestination)
                        Else
                            Exit Sub
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Only the message is shown. Steps finished before the exception, such as a file
                ' move or deletion, stay as they are.
                System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Exports the selected solution's dynamic document file to the catalog through
        ''' ExportDyndocToCatalog. It uses the same guard chain and document lookup as the move
        ''' handler, but changes no tree nodes, registrations or folders.
        ''' </summary>
        Private Sub OnMenuExport(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExport.Click
            Try
                If FormMain.MainForm.CPConfiguration Is Nothing Then
                    Exit Sub
                Else
                    If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then
                        Exit Sub
                    Else
                        ' An empty catalog folder leads to a localized prompt, and a CatalogFolder
                        ' of Nothing exits silently.
                        If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                            If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            Else
                                ' The configuration handler is called directly with no sender. The
                                ' configuration is then read again, because the user may have
                                ' cancelled or left the folder empty.
                                FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, System.EventArgs.Empty)
                            End If
                            If FormMain.MainForm.CPConfiguration Is Nothing Then
                                Exit Sub
                            Else
                                If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then
                                    Exit Sub
                                Else
                                    If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If FormMain.MainForm.CPConfiguration.CataLogDynDoc Is Nothing Then
                    Exit Sub
                Else
                    If FormMain.MainForm.CPConfiguration.CataLogDynDoc.Equals(String.Empty) Then
                        Exit Sub
                    End If
                End If
                ' CataLogDynDoc only has to exist; the file exported comes from the document's
                ' ItemFile.
                Dim dir As DirectoryInfo = New DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogDynDoc)
                If dir.Exists = False Then
                    Exit Sub
                End If
                If TreeViewControl.SelectedNode Is Nothing Then
                    Exit Sub
                Else
                    If TreeViewControl.SelectedNode.Tag Is Nothing Then
                        Exit Sub
                    Else
                        ' Only an exact Solution tag is exported, and any other type exits.
                        If TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution) Then
                            Exit Sub
                        Else
                            Dim MyQueryDyndoc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDynamicDocument = Nothing
                            Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = TreeViewControl.SelectedNode.Tag
                            MyQueryDyndoc = FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(MySolution.ItemName)
                            ' The temporary collection is used only when the registered lookup
                            ' returns Nothing and the temporary collection is not empty.
                            If MyQueryDyndoc Is Nothing AndAlso FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then
                                MyQueryDyndoc = FormMain.MainForm.SolutionClient.TempDynamicDocuments.Item(MySolution.ItemName)
                            End If
                            If MyQueryDyndoc Is Nothing Then Exit Sub
                            Dim CatalogDyndoc As FileInfo = New FileInfo(MyQueryDyndoc.ItemFile)
                            ' If the document's file is no longer on disk, the export is skipped
                            ' without a message.
                            If CatalogDyndoc.Exists Then
                                FormMain.MainForm.ExportDyndocToCatalog(CatalogDyndoc)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Exports to the master catalog, reading MasterCatalogFolder and MasterCataLogDynDoc in
        ''' place of the catalog settings. Otherwise it matches the catalog export step by step.
        ''' </summary>
        Private Sub OnMenuExporttoMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExportToMaster.Click
            Try
                If FormMain.MainForm.CPConfiguration Is Nothing Then
                    Exit Sub
                Else
                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then
                        Exit Sub
                    Else
                        If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                            If System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            Else
                                ' The master catalog configuration handler is called directly, and
                                ' the checks below read its result again.
                                FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, System.EventArgs.Empty)
                            End If
                            If FormMain.MainForm.CPConfiguration Is Nothing Then
                                Exit Sub
                            Else
                                If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then
                                    Exit Sub
                                Else
                                    If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc Is Nothing Then
                    Exit Sub
                Else
                    If FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc.Equals(String.Empty) Then
                        Exit Sub
                    End If
                End If
                ' The master catalog dynamic document directory must already exist; it is not
                ' created here.
                Dim dir As DirectoryInfo = New DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc)
                If dir.Exists = False Then
                    Exit Sub
                End If
                If TreeViewControl.SelectedNode Is Nothing Then
                    Exit Sub
                Else
                    If TreeViewControl.SelectedNode.Tag Is Nothing Then
                        Exit Sub
                    Else
                        If TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution) Then
                            Exit Sub
                        Else
                            Dim MyQueryDyndoc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDynamicDocument = Nothing
                            Dim MySolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = TreeViewControl.SelectedNode.Tag
                            MyQueryDyndoc = FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Item(MySolution.ItemName)
                            If MyQueryDyndoc Is Nothing AndAlso FormMain.MainForm.SolutionClient.TempDynamicDocuments.Count > 0 Then
                                MyQueryDyndoc = FormMain.MainForm.SolutionClient.TempDynamicDocuments.Item(MySolution.ItemName)
                            End If
                            If MyQueryDyndoc Is Nothing Then Exit Sub
                            Dim MasterCatalogDyndoc As FileInfo = New FileInfo(MyQueryDyndoc.ItemFile)
                            If MasterCatalogDyndoc.Exists Then
                                ' ExportDyndocToMasterCatalog is called only when the document's
                                ' file exists on disk.
                                FormMain.MainForm.ExportDyndocToMasterCatalog(MasterCatalogDyndoc)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception ends the export and is reported by its message alone.
                System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
    End Class
End Namespace
