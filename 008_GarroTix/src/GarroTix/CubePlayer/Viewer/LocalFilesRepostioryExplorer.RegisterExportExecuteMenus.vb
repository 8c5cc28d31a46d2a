' Handles the context-menu commands of the local repository tree: registering a dashboard, dynamic
' document or static report file into the solution, exporting a file to its configured catalog
' folder, mailing or running a file, refreshing a branch and choosing the default root. Register,
' export and default-root read TreeViewControl.SelectedNode. Mail, execute and refresh read the
' mvarSelectedNode field, and refresh fills that field from the tree selection when it is empty.
' Where a file is needed, the node's Tag must be exactly a LocalRepositoryFile, or, except for
' export, a CPCatalogFile resolved through GetLocalRepositoryFile. The work is handed on to
' FormMain.MainForm, its SolutionClient and the project explorer controls.
Imports GarroTix.CubePlayer.Common
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.IO
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer

	Partial Public Class LocalFilesRepostioryExplorer
		Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

		''' <summary>
		''' Registers the selected file as a live solution object. The user picks a name and a
		''' target in DialogExportToRegisteredObjects, and any existing object or file in that slot
		''' is cleared. The file is then copied into the solution directory for its kind,
		''' registered, and added to the matching explorer tree. The three branches repeat these
		''' steps with a different directory, extension, collection and explorer control. Other file
		''' types fall through and do nothing.
		''' </summary>
		Private Sub OnMenuRegister(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRegister.Click
			Try
				If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
				If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

				Dim vRepositoryFile As LocalRepositoryFile = Nothing

				' GetType Is compares exact types, so a subclass of either type leaves
				' vRepositoryFile as Nothing and the handler exits at the next check.
				Select Case True
					Case TreeViewControl.SelectedNode.Tag.GetType Is GetType(LocalRepositoryFile)
						vRepositoryFile = DirectCast(TreeViewControl.SelectedNode.Tag, LocalRepositoryFile)
					Case TreeViewControl.SelectedNode.Tag.GetType() Is GetType(CPCatalogFile)
						vRepositoryFile = DirectCast(TreeViewControl.SelectedNode.Tag, CPCatalogFile).GetLocalRepositoryFile()
				End Select
				If vRepositoryFile Is Nothing Then Exit Sub

				Select Case vRepositoryFile.FileType
					Case LocalRepositoryFileEnum.QueryDashboard
						Dim vNewFileName As String = ""
						Dim vExportedObjectName As String = ""
						Dim vNewLocation As String = ""
						Dim vDialogOk = False

						Dim vReplacing As Boolean = False
						Dim vExportedFileName As String = ""

						Dim vFile As System.IO.FileInfo
						vFile = New FileInfo(vRepositoryFile.DisplayFile)
						If Not vFile.Exists Then Exit Sub

						' Strips separators and the extension from the file name to form the
						' default object name; for example, Sales.dashboard-cfg becomes Sales.
						' FileInfo.Name holds no directory, so the first Replace normally changes
						' nothing.
						vExportedObjectName = Replace(vFile.Name, vFile.DirectoryName, "")
						vExportedObjectName = Replace(vExportedObjectName, "\", "")
						vExportedObjectName = Replace(vExportedObjectName, "/", "")
						vExportedObjectName = Replace(vExportedObjectName, vFile.Extension, "")

						' The dialog is preloaded with that name, the dashboard directory and
						' extension, and replacing allowed. On OK, the handler reads back
						' ItemName, ItemFile and AllowReplacing; ItemFile is the target path used
						' for the delete and copy below.
						Dim frmDash As New DialogExportToRegisteredObjects
						frmDash.ItemName = vExportedObjectName
						frmDash.ItemLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
						frmDash.ItemExtension = ".dashboard-cfg"
						frmDash.AllowReplacing = True
						frmDash.ShowDialog()
						If frmDash.DialogOk Then
							vDialogOk = True
							vExportedObjectName = frmDash.ItemName
							vNewFileName = frmDash.ItemFile
							vNewLocation = frmDash.ItemLocation
							vReplacing = frmDash.AllowReplacing
						End If
						' The form is closed and disposed whether or not the user confirmed.
						frmDash.Close()
						frmDash.Dispose()
						frmDash = Nothing
						If Not vDialogOk Then
							Exit Sub
						Else
							' vDialogOk is reused from here on. It now means the target slot is
							' free, and it stays False unless one of the paths below clears the
							' slot.
							vDialogOk = False

							Dim vDashBoard As QueryDashBoard

							' When replacing and the collection is non-empty, an object registered
							' under that name is unregistered and its tree node removed. When the
							' collection is empty, a file left at the target path is deleted
							' instead. A non-empty collection without that name, or an empty
							' collection with no file at the path, leaves vDialogOk False and ends
							' in ErrorCanNotRegisterObject.
							If vReplacing Then
								If FormMain.MainForm.SolutionClient.QueryDashBoards.Count > 0 Then
									vDashBoard = FormMain.MainForm.SolutionClient.QueryDashBoards(vExportedObjectName)
									If Not vDashBoard Is Nothing Then
										' FindNode is cleared first, so the Remove below can only
										' act on the node found for this dashboard and not on one
										' left over from an earlier search.
										FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode = Nothing
										FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindTreeNode(vDashBoard, Nothing, False)

										Dim vErrorUnRegister As VirtualErrorInfoBase = Nothing
										' If unregistering fails, the node stays in the tree and
										' vDialogOk stays False.
										If vDashBoard.Client.UnRegisterDashBoard(vDashBoard, vErrorUnRegister) Then
											If Not FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode Is Nothing Then FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.FindNode.Remove()

											vDialogOk = True
										End If
									End If
								Else
									If System.IO.File.Exists(vNewFileName) Then
										System.IO.File.Delete(vNewFileName)
										vDialogOk = True
									End If
								End If
							Else
								vDialogOk = True
							End If

							If Not vDialogOk Then
								FormMain.MainForm.ErrorCanNotRegisterObject()
								Exit Sub
							End If

							' File.Copy is called without overwrite, so the target must be gone by
							' now; if it still exists the copy throws and the outer Catch reports
							' the error and ends the handler.
							System.IO.File.Copy(vFile.FullName, vNewFileName)
							' Only the dashboard branch writes the chosen name into the copied
							' file, on the name attribute of the QueryDashBoard element. The other
							' two branches copy the file unchanged.
							GarroTix.Utility.Ostalo.RenameXmlDocument(vNewFileName, "//QueryDashBoard", "name", vExportedObjectName)

							Dim Errorinfo As VirtualErrorInfoBase = Nothing

							' Registration is given the copy in the dashboard directory, not the
							' source file. If RegisterDashBoard returns Nothing, the handler exits
							' without a message and Errorinfo is not read.
							vFile = New System.IO.FileInfo(vNewFileName)
							If Not vFile.Exists Then Exit Sub

							Dim NewDashBoard As QueryDashBoard = FormMain.MainForm.SolutionClient.RegisterDashBoard(vFile, Errorinfo)
							If NewDashBoard Is Nothing Then Exit Sub

							FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddQueryDashBoard(NewDashBoard, False, -1, True)
						End If

					' Same flow as the dashboard case, using the dynamic document directory, the
					' .dyndoc-cfg extension and the QueryDynamicDocuments collection.
					Case LocalRepositoryFileEnum.QueryDynamicDocuments
						Dim vNewFileName As String = ""
						Dim vExportedObjectName As String = ""
						Dim vNewLocation As String = ""
						Dim vDialogOk = False

						Dim vReplacing As Boolean = False
						Dim vExportedFileName As String = ""

						Dim vFile As System.IO.FileInfo
						vFile = New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If Not vFile.Exists Then Exit Sub

						vExportedObjectName = Replace(vFile.Name, vFile.DirectoryName, "")
						vExportedObjectName = Replace(vExportedObjectName, "\", "")
						vExportedObjectName = Replace(vExportedObjectName, "/", "")
						vExportedObjectName = Replace(vExportedObjectName, vFile.Extension, "")

						Dim frmDash As New DialogExportToRegisteredObjects
						frmDash.ItemName = vExportedObjectName
						frmDash.ItemLocation = FormMain.MainForm.SolutionClient.DynamicDocumentDirectory
						frmDash.ItemExtension = ".dyndoc-cfg"
						frmDash.AllowReplacing = True
						frmDash.ShowDialog()
						If frmDash.DialogOk Then
							vDialogOk = True
							vExportedObjectName = frmDash.ItemName
							vNewFileName = frmDash.ItemFile
							vNewLocation = frmDash.ItemLocation
							vReplacing = frmDash.AllowReplacing
						End If
						frmDash.Close()
						frmDash.Dispose()
						frmDash = Nothing
						If Not vDialogOk Then
							Exit Sub
						Else
							vDialogOk = False

							Dim vDashBoard As QueryDynamicDocument

							If vReplacing Then
								If FormMain.MainForm.SolutionClient.QueryDynamicDocuments.Count > 0 Then
									vDashBoard = FormMain.MainForm.SolutionClient.QueryDynamicDocuments(vExportedObjectName)
									If Not vDashBoard Is Nothing Then
										FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.FindNode = Nothing
										' The explorer tree is searched with the document's
										' Solution rather than the document itself, matching the
										' AddSolution call used after registration.
										FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.FindTreeNode(vDashBoard.Solution, Nothing, False)

										Dim vErrorUnRegister As VirtualErrorInfoBase = Nothing
										If vDashBoard.Client.UnRegisterQueryDynamicDocument(vDashBoard, vErrorUnRegister) Then
											If Not FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.FindNode Is Nothing Then FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.FindNode.Remove()

											vDialogOk = True
										End If
									End If
								Else
									If System.IO.File.Exists(vNewFileName) Then
										System.IO.File.Delete(vNewFileName)
										vDialogOk = True
									End If
								End If
							Else
								vDialogOk = True
							End If

							If Not vDialogOk Then
								FormMain.MainForm.ErrorCanNotRegisterObject()
								Exit Sub
							End If

							System.IO.File.Copy(vFile.FullName, vNewFileName)

							Dim Errorinfo As VirtualErrorInfoBase = Nothing

							vFile = New System.IO.FileInfo(vNewFileName)
							If Not vFile.Exists Then Exit Sub

							Dim NewDynamicDocument As QueryDynamicDocument = FormMain.MainForm.SolutionClient.RegisterQueryDynamicDocument(vFile, Errorinfo)
							If NewDynamicDocument Is Nothing Then Exit Sub
							' The flag is set on the new solution before it is added to the
							' dynamic document tree.
							NewDynamicDocument.Solution.IsDynamicDocumentSolution = True
							FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.AddSolution(NewDynamicDocument.Solution, False, , True)
						End If

					' Same flow again for static reports. Here the registration call takes an
					' extra True argument, and the new report is added to the tree through
					' AddStaticReport_StartUp.
					Case LocalRepositoryFileEnum.QueryStaticReport
						Dim vNewFileName As String = ""
						Dim vExportedObjectName As String = ""
						Dim vNewLocation As String = ""
						Dim vDialogOk = False

						Dim vReplacing As Boolean = False
						Dim vExportedFileName As String = ""

						Dim vFile As System.IO.FileInfo
						vFile = New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If Not vFile.Exists Then Exit Sub

						vExportedObjectName = Replace(vFile.Name, vFile.DirectoryName, "")
						vExportedObjectName = Replace(vExportedObjectName, "\", "")
						vExportedObjectName = Replace(vExportedObjectName, "/", "")
						vExportedObjectName = Replace(vExportedObjectName, vFile.Extension, "")

						Dim frmDash As New DialogExportToRegisteredObjects
						frmDash.ItemName = vExportedObjectName
						frmDash.ItemLocation = FormMain.MainForm.SolutionClient.StaticReportDirectory
						frmDash.ItemExtension = ".sreport-cfg"
						frmDash.AllowReplacing = True
						frmDash.ShowDialog()
						If frmDash.DialogOk Then
							vDialogOk = True
							vExportedObjectName = frmDash.ItemName
							vNewFileName = frmDash.ItemFile
							vNewLocation = frmDash.ItemLocation
							vReplacing = frmDash.AllowReplacing
						End If
						frmDash.Close()
						frmDash.Dispose()
						frmDash = Nothing
						If Not vDialogOk Then
							Exit Sub
						Else
							vDialogOk = False

							Dim vStaticReport As StaticReport

							If vReplacing Then
								If FormMain.MainForm.SolutionClient.StaticReports.Count > 0 Then
									vStaticReport = FormMain.MainForm.SolutionClient.StaticReports(vExportedObjectName)
									If Not vStaticReport Is Nothing Then
										FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode = Nothing
										FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindTreeNode(vStaticReport, Nothing, False)

										Dim vErrorUnRegister As VirtualErrorInfoBase = Nothing
										If vStaticReport.Client.UnRegisterStaticReport(vStaticReport, vErrorUnRegister) Then
											If Not FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode Is Nothing Then FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.FindNode.Remove()

											vDialogOk = True
										End If
									End If
								Else
									If System.IO.File.Exists(vNewFileName) Then
										System.IO.File.Delete(vNewFileName)
										vDialogOk = True
									End If
								End If
							Else
								vDialogOk = True
							End If

							If Not vDialogOk Then
								FormMain.MainForm.ErrorCanNotRegisterObject()
								Exit Sub
							End If

							System.IO.File.Copy(vFile.FullName, vNewFileName)

							Dim Errorinfo As VirtualErrorInfoBase = Nothing

							vFile = New System.IO.FileInfo(vNewFileName)
							If Not vFile.Exists Then Exit Sub

							Dim vNewStaticReport As StaticReport = FormMain.MainForm.SolutionClient.RegisterStaticReport(vFile, Errorinfo, True)
							If vNewStaticReport Is Nothing Then Exit Sub
							FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.AddStaticReport_StartUp(vNewStaticReport, False, -1)
						End If

				End Select

			Catch ex As Exception
				Ostalo.E(ex)
			Finally
				' Any exception above is reported and ends the handler; the cursor is
				' restored.
				Me.Cursor = Cursors.Default
			End Try
		End Sub

		''' <summary>
		''' Exports the selected local file to the catalog folder configured for its type, through
		''' the matching FormMain export method. A missing root catalog folder prompts the user to
		''' configure one. Every other missing piece, from the per-type folder to the source file,
		''' ends the handler silently.
		''' </summary>
		Private Sub OnMenuExport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExport.Click
			Try
				If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub

				If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
				' An empty catalog folder offers the configuration command. All three checks are
				' then repeated, because the user may have cancelled or left the setting empty.
				If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
					If MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MY_NOT_CONFIGURED, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
					FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, EventArgs.Empty)
					If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
					If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
					If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then Exit Sub

				End If

				If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
				If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

				' Unlike registration, only a Tag of exactly LocalRepositoryFile is exported;
				' CPCatalogFile nodes end the handler here.
				If Not TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepositoryFile) Then Exit Sub
				Dim vRepositoryFile As LocalRepositoryFile = DirectCast(TreeViewControl.SelectedNode.Tag, LocalRepositoryFile)
				If vRepositoryFile Is Nothing Then Exit Sub

				' Each case needs its own catalog folder setting to be non-empty and to exist on
				' disk, and the source file to exist. File types without a case are ignored.
				Select Case vRepositoryFile.FileType
					Case LocalRepositoryFileEnum.QueryABC
						If FormMain.MainForm.CPConfiguration.CataLogABC Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CataLogABC.Equals(String.Empty) Then Exit Sub

						Dim DirInfo As New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogABC)
						If Not DirInfo.Exists Then Exit Sub

						Dim vFile As New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If vFile.Exists Then
							FormMain.MainForm.ExportABCToCatalog(vFile)
						End If

					Case LocalRepositoryFileEnum.QueryDashboard
						If FormMain.MainForm.CPConfiguration.CataLogDashboard Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CataLogDashboard.Equals(String.Empty) Then Exit Sub

						Dim DirInfo As New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogDashboard)
						If Not DirInfo.Exists Then Exit Sub

						Dim vFile As New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If vFile.Exists Then
							FormMain.MainForm.ExportDashboardToCatalog(vFile)
						End If

					Case LocalRepositoryFileEnum.Designer
						If FormMain.MainForm.CPConfiguration.CataLogDesigner Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CataLogDesigner.Equals(String.Empty) Then Exit Sub

						Dim DirInfo As New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogDesigner)
						If Not DirInfo.Exists Then Exit Sub

						Dim vFile As New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If vFile.Exists Then
							FormMain.MainForm.ExportDesignerToCatalog(vFile)
						End If

					Case LocalRepositoryFileEnum.QueryDynamicDocuments
						If FormMain.MainForm.CPConfiguration.CataLogDynDoc Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CataLogDynDoc.Equals(String.Empty) Then Exit Sub

						Dim DirInfo As New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogDynDoc)
						If Not DirInfo.Exists Then Exit Sub

						Dim vFile As New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If vFile.Exists Then
							FormMain.MainForm.ExportDyndocToCatalog(vFile)
						End If

					Case LocalRepositoryFileEnum.QueryStaticReport
						If FormMain.MainForm.CPConfiguration.CataLogStaticReport Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CataLogStaticReport.Equals(String.Empty) Then Exit Sub

						Dim DirInfo As New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogStaticReport)
						If Not DirInfo.Exists Then Exit Sub

						Dim vFile As New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If vFile.Exists Then
							FormMain.MainForm.ExportStaticReportToCatalog(vFile)
						End If
					Case LocalRepositoryFileEnum.ControlPanel
						If FormMain.MainForm.CPConfiguration.CataLogControlPanel Is Nothing Then Exit Sub
						If FormMain.MainForm.CPConfiguration.CataLogControlPanel.Equals(String.Empty) Then Exit Sub

						Dim DirInfo As New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogControlPanel)
						If Not DirInfo.Exists Then Exit Sub

						Dim vFile As New System.IO.FileInfo(vRepositoryFile.DisplayFile)
						If vFile.Exists Then
							FormMain.MainForm.ExportControlPanelToCatalog(vFile)
						End If

				End Select

			Catch ex As Exception
				Ostalo.E(ex)
			End Try
		End Sub

		''' <summary>
		''' Mails the selected file by passing its DisplayFile path to FormMain.MailFromAnyWhere. It
		''' reads mvarSelectedNode rather than the tree selection and has no Try block, so an
		''' exception here propagates to the caller.
		''' </summary>
		Public Sub OnMenuMail(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If mvarSelectedNode Is Nothing Then
				Exit Sub
			Else
				If mvarSelectedNode.Tag Is Nothing Then Exit Sub
				Select Case True
					Case mvarSelectedNode.Tag.GetType Is GetType(LocalRepositoryFile)
						Dim vLocalRepositoryFile As LocalRepositoryFile = DirectCast(mvarSelectedNode.Tag, LocalRepositoryFile)
						FormMain.MainForm.MailFromAnyWhere(Me, New System.EventArgs, vLocalRepositoryFile.DisplayFile)
					' A catalog file is mailed through the local file that GetLocalRepositoryFile
					' maps it to.
					Case mvarSelectedNode.Tag.GetType Is GetType(CPCatalogFile)
						Dim vRepositoryFile As LocalRepositoryFile = DirectCast(mvarSelectedNode.Tag, CPCatalogFile).GetLocalRepositoryFile
						FormMain.MainForm.MailFromAnyWhere(Me, New System.EventArgs, vRepositoryFile.DisplayFile)
				End Select
				FormMain.MainForm.Cursor = Cursors.Default
			End If

		End Sub

		''' <summary>
		''' Runs the file behind mvarSelectedNode through RunRepositoryFile, resolving a
		''' CPCatalogFile to its local file first, and then resets the main form's cursor.
		''' </summary>
		Public Sub OnMenuExecute(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExecute.Click
			If mvarSelectedNode Is Nothing Then
				Exit Sub
			Else
				If mvarSelectedNode.Tag Is Nothing Then Exit Sub
				Select Case True
					Case mvarSelectedNode.Tag.GetType Is GetType(LocalRepositoryFile)
						Dim vRepositoryFile As LocalRepositoryFile = DirectCast(mvarSelectedNode.Tag, LocalRepositoryFile)
						RunRepositoryFile(vRepositoryFile)

					Case mvarSelectedNode.Tag.GetType() Is GetType(CPCatalogFile)
						Dim vRepositoryFile As LocalRepositoryFile = DirectCast(mvarSelectedNode.Tag, CPCatalogFile).GetLocalRepositoryFile()
						RunRepositoryFile(vRepositoryFile)

				End Select
				FormMain.MainForm.Cursor = Cursors.Default
			End If
		End Sub

		''' <summary>
		''' Runs a file given only by its path by wrapping it in a new LocalRepositoryFile. No tree
		''' node is involved and the path is not checked before RunRepositoryFile.
		''' </summary>
		Public Sub OnROExecute(ByVal FileNameToRun As String)
			Dim RepositoryFile As LocalRepositoryFile = New LocalRepositoryFile(FileNameToRun)
			Me.RunRepositoryFile(RepositoryFile)
			FormMain.MainForm.Cursor = Cursors.Default
		End Sub

		''' <summary>
		''' Rebuilds the child nodes of the remembered node when its Tag is a repository, a
		''' repository folder or a catalog folder.
		''' </summary>
		Private Sub OnMenuRefresh(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRefresh.Click
			Try
				' When no node is remembered, the tree selection is stored in mvarSelectedNode. It
				' then stays the remembered node for the mail and execute commands, which read
				' that field.
				If mvarSelectedNode Is Nothing Then
					If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
					mvarSelectedNode = TreeViewControl.SelectedNode
				End If

				If mvarSelectedNode.Tag Is Nothing Then Exit Sub

				Select Case True
					Case mvarSelectedNode.Tag.GetType() Is GetType(LocalRepository)
						Dim vLocalRepository As LocalRepository = DirectCast(mvarSelectedNode.Tag, LocalRepository)
						Try
							' The model collections are cleared together with the tree nodes, so
							' the Add calls rebuild from empty instead of appending to old
							' entries. Exceptions in the repository and repository folder cases
							' are swallowed without notice, while the catalog folder case passes
							' them to Ostalo.E.
							vLocalRepository.LocalRepositoryFolders.Clear()
							mvarSelectedNode.Nodes.Clear()
							AddLocalRepositoryFolders(vLocalRepository, mvarSelectedNode)
						Catch ex As Exception

						End Try

					Case mvarSelectedNode.Tag.GetType() Is GetType(LocalRepositoryFolder)
						Dim vLocalRepositoryFolder As LocalRepositoryFolder = DirectCast(mvarSelectedNode.Tag, LocalRepositoryFolder)
						Try
							vLocalRepositoryFolder.LocalRepositoryFiles.Clear()
							vLocalRepositoryFolder.LocalRepositoryFolders.Clear()
							mvarSelectedNode.Nodes.Clear()
							AddFolders(mvarSelectedNode)
							AddFiles(mvarSelectedNode)
							mvarSelectedNode.Expand()
						Catch ex As Exception

						End Try

					Case mvarSelectedNode.Tag.GetType() Is GetType(CPCatalogFolder)
						Dim vCalalogFolder As CPCatalogFolder = DirectCast(mvarSelectedNode.Tag, CPCatalogFolder)
						Try
							vCalalogFolder.CPCatalogFiles.Clear()
							vCalalogFolder.CPCatalogFolders.Clear()
							mvarSelectedNode.Nodes.Clear()
							AddFolders(mvarSelectedNode)
							AddFiles(mvarSelectedNode)
							mvarSelectedNode.Expand()
						Catch ex As Exception
							Ostalo.E(ex)
						End Try
					' Other Tag types, such as files, have nothing to rebuild; only the cursor is
					' reset.
					Case Else
						FormMain.MainForm.Cursor = Cursors.Default
						Exit Sub

				End Select
				FormMain.MainForm.Cursor = Cursors.Default
			Catch ex As Exception
				Ostalo.E(ex)
			End Try
		End Sub

		''' <summary>
		''' Makes the selected repository the default root. Its DisplayLocation becomes RootFolder,
		''' and the working directories are initialised again with False.
		''' </summary>
		Private Sub OnMenuDefault(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDefault.Click
			If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
			If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
			If Not TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepository) Then Exit Sub

			FormMain.MainForm.CPConfiguration.RootFolder = DirectCast(TreeViewControl.SelectedNode.Tag, LocalRepository).DisplayLocation
			FormMain.MainForm.CPConfiguration.InitailiseWorkingDirectories(False)

			' TreeViewControl.Nodes holds only root-level nodes, so only those are reset to
			' regular. The selected node is then underlined to mark the new default.
			For Each vNode As TreeNode In TreeViewControl.Nodes
				vNode.NodeFont = New Font(TreeViewControl.Font, FontStyle.Regular)
			Next
			TreeViewControl.SelectedNode.NodeFont = New Font(TreeViewControl.Font, FontStyle.Underline)

			' The control panel menus are prepared again after the root folder and working
			' directories have been reset.
			FormMain.MainForm.PrepareControlPanelMenus()

			FormMain.MainForm.Cursor = Cursors.Default
		End Sub
	End Class
End Namespace
