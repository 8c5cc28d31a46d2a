' Handles three context-menu commands of the local repository tree view. Import lets the user pick
' one configuration file, whose extension is set by the selected folder's FolderType, copies it
' into that folder's DisplayLocation and rebuilds the folder's node. Copy keeps the selected
' node's tag on the Copy menu item's own Tag. File content turns the selected file into a static
' report and shows it in a query selection dialog. Import and File content read
' TreeViewControl.SelectedNode, while Copy and the import refresh use mvarSelectedNode. Every Tag
' check compares exact types, so instances of derived types are ignored.
#Region "References"
Option Explicit On
Option Strict On

Imports System.IO
Imports GarroTix.Controls.Win.BasicSolution

#End Region

Namespace GarroTix.CubePlayer.Viewer

	Partial Public Class LocalFilesRepostioryExplorer
		Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

		''' <summary>
		''' Acts only when the selected node's Tag is exactly a LocalRepositoryFolder; any other
		''' selection returns without a message. The five FolderType branches repeat the same steps,
		''' differing only in dialog filter, starting catalog directory and target extension, so a
		''' change to one branch usually belongs in all five. A FolderType outside the five cases
		''' does nothing.
		''' </summary>
		Private Sub OnMenuImport(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuImport.Click

			Dim fullPathFile As String = ""
			Dim LRProfieFolder As LocalRepositoryFolder
			Dim filename As String = ""
			Dim destFile As String = ""
			Dim OpenDialog1 As OpenFileDialog
			Dim sourceFile As FileInfo
			Dim msg As String = ""

			If TreeViewControl.SelectedNode Is Nothing Then
				Exit Sub
			Else

				If TreeViewControl.SelectedNode.Tag Is Nothing Then
					Exit Sub
				Else
					If TreeViewControl.SelectedNode.Tag.GetType() IsNot GetType(LocalRepositoryFolder) Then
						Exit Sub
					Else
						LRProfieFolder = DirectCast(TreeViewControl.SelectedNode.Tag, LocalRepositoryFolder)
						'check for extension of basic solution file that is selected for import
						'take LocalRepositoryFolder.FileType and compare to file.extension
						'this will ensure that only a specific file can be imported in specific folder
						Select Case LRProfieFolder.FolderType

							Case LocalRepositoryFileEnum.GarroTix_CubePlayer_AbcAnalysis
								' Any exception from the dialog, the copy or the tree refresh is
								' shown to the user in a message box.
								Try
									OpenDialog1 = New OpenFileDialog
									OpenDialog1.Filter = "CubePlayer ABC+ Analyis (.abcAnalysis-cfg)|*.abcAnalysis-cfg"
									OpenDialog1.Multiselect = False

									' The starting directory is set only for a non-empty catalog
									' path; otherwise the dialog keeps its own default.
									If FormMain.MainForm.CPConfiguration.MasterCataLogABC IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCataLogABC <> "" Then
										OpenDialog1.InitialDirectory = FormMain.MainForm.CPConfiguration.MasterCataLogABC
									End If

									If OpenDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
										fullPathFile = OpenDialog1.FileName
									End If

									' A cancelled dialog leaves fullPathFile empty. This Exit Sub
									' still runs the Finally below, as does every early exit
									' inside the Try, so the dialog is disposed in every case.
									If fullPathFile = "" Then
										Exit Sub
									End If

									sourceFile = New FileInfo(fullPathFile)
									' A file that no longer exists ends the import without a
									' message.
									If sourceFile.Exists Then
										' Reduces the chosen file to its base name. For example,
										' C:\In\Sales.abcAnalysis-cfg has Name
										' Sales.abcAnalysis-cfg. The directory and slash
										' replacements change nothing there, and removing the
										' extension .abcAnalysis-cfg leaves Sales. Replace removes
										' every occurrence of the extension text, not only the
										' trailing one.
										filename = Replace(sourceFile.Name, sourceFile.DirectoryName, "")
										filename = Replace(filename, "\", "")
										filename = Replace(filename, "/", "")
										filename = Replace(filename, sourceFile.Extension, "")
									Else
										Exit Sub
									End If

									' The target always gets this branch's fixed extension and a
									' backslash separator, so Sales becomes
									' DisplayLocation\Sales.abcAnalysis-cfg.
									destFile = LRProfieFolder.DisplayLocation & "\" & filename & ".abcAnalysis-cfg"

									If destFile = "" Then
										Exit Sub
									End If

									' An existing target needs the user's confirmation. Answering
									' No returns before the refresh, leaving the folder and the
									' tree as they were.
									If File.Exists(destFile) Then
										msg = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS

										' The two localized texts are joined with no separator, so
										' any spacing must come from the resource strings
										' themselves.
										msg &= My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT
										If System.Windows.Forms.MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
											' The copy itself overwrites the existing target. A
											' file chosen from this very folder is the target, and
											' stays as it is.
											If Not sourceFile.FullName.Equals(New FileInfo(destFile).FullName, StringComparison.OrdinalIgnoreCase) Then File.Copy(fullPathFile, destFile, True)
										Else
											Exit Sub
										End If
									Else
										' No overwrite flag here, because the target was just
										' found missing. If a file appears there in between,
										' File.Copy throws and the Catch below shows its message.
										File.Copy(fullPathFile, destFile)
									End If

									' The folder's file list and the node's children are both
									' cleared before AddFolders and AddFiles run, so the node is
									' filled again from scratch rather than having entries added
									' on top of the old ones. The refresh works on
									' mvarSelectedNode, so the copied file shows under the chosen
									' folder only when that field holds the node read at the top.
									LRProfieFolder.LocalRepositoryFiles.Clear()
									Me.mvarSelectedNode.Nodes.Clear()
									Me.AddFolders(Me.mvarSelectedNode)
									Me.AddFiles(Me.mvarSelectedNode)
									Me.mvarSelectedNode.Expand()

								Catch ex As Exception
									' An exception after a successful copy skips the refresh, so
									' the tree may not show the new file until it is rebuilt some
									' other way.
									System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								Finally
									If OpenDialog1 IsNot Nothing Then OpenDialog1.Dispose()
								End Try

							' Same steps as the analysis branch, using the dashboard extension and
							' the MasterCataLogDashboard starting directory.
							Case LocalRepositoryFileEnum.GarroTix_CubePlayer_DashboardConfiguration
								Try
									OpenDialog1 = New OpenFileDialog
									OpenDialog1.Filter = "CubePlayer Dashboard (.dashboard-cfg)|*.dashboard-cfg"
									OpenDialog1.Multiselect = False

									If FormMain.MainForm.CPConfiguration.MasterCataLogDashboard IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCataLogDashboard <> "" Then
										OpenDialog1.InitialDirectory = FormMain.MainForm.CPConfiguration.MasterCataLogDashboard
									End If

									If OpenDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
										fullPathFile = OpenDialog1.FileName
									End If

									If fullPathFile = "" Then
										Exit Sub
									End If

									sourceFile = New FileInfo(fullPathFile)
									If sourceFile.Exists Then
										filename = Replace(sourceFile.Name, sourceFile.DirectoryName, "")
										filename = Replace(filename, "\", "")
										filename = Replace(filename, "/", "")
										filename = Replace(filename, sourceFile.Extension, "")
									Else
										Exit Sub
									End If

									destFile = LRProfieFolder.DisplayLocation & "\" & filename & ".dashboard-cfg"

									If destFile = "" Then
										Exit Sub
									End If

									If File.Exists(destFile) Then
										msg = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS

										msg &= My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT
										If System.Windows.Forms.MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
											If Not sourceFile.FullName.Equals(New FileInfo(destFile).FullName, StringComparison.OrdinalIgnoreCase) Then File.Copy(fullPathFile, destFile, True)
										Else
											Exit Sub
										End If
									Else
										File.Copy(fullPathFile, destFile)
									End If

									LRProfieFolder.LocalRepositoryFiles.Clear()
									Me.mvarSelectedNode.Nodes.Clear()
									Me.AddFolders(Me.mvarSelectedNode)
									Me.AddFiles(Me.mvarSelectedNode)
									Me.mvarSelectedNode.Expand()

								Catch ex As Exception
									System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								Finally
									If OpenDialog1 IsNot Nothing Then OpenDialog1.Dispose()
								End Try

							' Same steps as the analysis branch, using the designer extension and
							' the MasterCataLogDesigner starting directory.
							Case LocalRepositoryFileEnum.GarroTix_CubePlayer_DesignerConfiguration
								Try
									OpenDialog1 = New OpenFileDialog
									OpenDialog1.Filter = "CubePlayer Designer (.designer-cfg)|*.designer-cfg"
									OpenDialog1.Multiselect = False

									If FormMain.MainForm.CPConfiguration.MasterCataLogDesigner IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCataLogDesigner <> "" Then
										OpenDialog1.InitialDirectory = FormMain.MainForm.CPConfiguration.MasterCataLogDesigner
									End If

									If OpenDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
										fullPathFile = OpenDialog1.FileName
									End If

									If fullPathFile = "" Then
										Exit Sub
									End If

									sourceFile = New FileInfo(fullPathFile)
									If sourceFile.Exists Then
										filename = Replace(sourceFile.Name, sourceFile.DirectoryName, "")
										filename = Replace(filename, "\", "")
										filename = Replace(filename, "/", "")
										filename = Replace(filename, sourceFile.Extension, "")
									Else
										Exit Sub
									End If

									destFile = LRProfieFolder.DisplayLocation & "\" & filename & ".designer-cfg"

									If destFile = "" Then
										Exit Sub
									End If

									If File.Exists(destFile) Then
										msg = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS

										msg &= My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT
										If System.Windows.Forms.MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
											If Not sourceFile.FullName.Equals(New FileInfo(destFile).FullName, StringComparison.OrdinalIgnoreCase) Then File.Copy(fullPathFile, destFile, True)
										Else
											Exit Sub
										End If
									Else
										File.Copy(fullPathFile, destFile)
									End If

									LRProfieFolder.LocalRepositoryFiles.Clear()
									Me.mvarSelectedNode.Nodes.Clear()
									Me.AddFolders(Me.mvarSelectedNode)
									Me.AddFiles(Me.mvarSelectedNode)
									Me.mvarSelectedNode.Expand()

								Catch ex As Exception
									System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								Finally
									If OpenDialog1 IsNot Nothing Then OpenDialog1.Dispose()
								End Try

							' Same steps as the analysis branch, using the dynamic document
							' extension and the MasterCataLogDynDoc starting directory.
							Case LocalRepositoryFileEnum.GarroTix_CubePlayer_DynamicDocument
								Try
									OpenDialog1 = New OpenFileDialog
									OpenDialog1.Filter = "CubePlayer Dynamic document (.dyndoc-cfg)|*.dyndoc-cfg"
									OpenDialog1.Multiselect = False

									If FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc <> "" Then
										OpenDialog1.InitialDirectory = FormMain.MainForm.CPConfiguration.MasterCataLogDynDoc
									End If

									If OpenDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
										fullPathFile = OpenDialog1.FileName
									End If

									If fullPathFile = "" Then
										Exit Sub
									End If

									sourceFile = New FileInfo(fullPathFile)
									If sourceFile.Exists Then
										filename = Replace(sourceFile.Name, sourceFile.DirectoryName, "")
										filename = Replace(filename, "\", "")
										filename = Replace(filename, "/", "")
										filename = Replace(filename, sourceFile.Extension, "")
									Else
										Exit Sub
									End If

									destFile = LRProfieFolder.DisplayLocation & "\" & filename & ".dyndoc-cfg"

									If destFile = "" Then
										Exit Sub
									End If

									If File.Exists(destFile) Then
										msg = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS

										msg &= My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT
										If System.Windows.Forms.MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
											If Not sourceFile.FullName.Equals(New FileInfo(destFile).FullName, StringComparison.OrdinalIgnoreCase) Then File.Copy(fullPathFile, destFile, True)
										Else
											Exit Sub
										End If
									Else
										File.Copy(fullPathFile, destFile)
									End If

									LRProfieFolder.LocalRepositoryFiles.Clear()
									Me.mvarSelectedNode.Nodes.Clear()
									Me.AddFolders(Me.mvarSelectedNode)
									Me.AddFiles(Me.mvarSelectedNode)
									Me.mvarSelectedNode.Expand()

								Catch ex As Exception
									System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								Finally
									If OpenDialog1 IsNot Nothing Then OpenDialog1.Dispose()
								End Try

							' Same steps as the analysis branch, using the static report extension
							' and the MasterCataLogStaticReport starting directory.
							Case LocalRepositoryFileEnum.GarroTix_CubePlayer_StaticReport
								Try
									OpenDialog1 = New OpenFileDialog
									OpenDialog1.Filter = "CubePlayer Static report (.sreport-cfg)|*.sreport-cfg"
									OpenDialog1.Multiselect = False

									If FormMain.MainForm.CPConfiguration.MasterCataLogStaticReport IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCataLogStaticReport <> "" Then
										OpenDialog1.InitialDirectory = FormMain.MainForm.CPConfiguration.MasterCataLogStaticReport
									End If

									If OpenDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
										fullPathFile = OpenDialog1.FileName
									End If

									If fullPathFile = "" Then
										Exit Sub
									End If

									sourceFile = New FileInfo(fullPathFile)
									If sourceFile.Exists Then
										filename = Replace(sourceFile.Name, sourceFile.DirectoryName, "")
										filename = Replace(filename, "\", "")
										filename = Replace(filename, "/", "")
										filename = Replace(filename, sourceFile.Extension, "")
									Else
										Exit Sub
									End If

									destFile = LRProfieFolder.DisplayLocation & "\" & filename & ".sreport-cfg"

									If destFile = "" Then
										Exit Sub
									End If

									If File.Exists(destFile) Then
										msg = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS

										msg &= My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT
										If System.Windows.Forms.MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
											If Not sourceFile.FullName.Equals(New FileInfo(destFile).FullName, StringComparison.OrdinalIgnoreCase) Then File.Copy(fullPathFile, destFile, True)
										Else
											Exit Sub
										End If
									Else
										File.Copy(fullPathFile, destFile)
									End If

									LRProfieFolder.LocalRepositoryFiles.Clear()
									Me.mvarSelectedNode.Nodes.Clear()
									Me.AddFolders(Me.mvarSelectedNode)
									Me.AddFiles(Me.mvarSelectedNode)
									Me.mvarSelectedNode.Expand()

								Catch ex As Exception
									System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
								Finally
									If OpenDialog1 IsNot Nothing Then OpenDialog1.Dispose()
								End Try

						End Select


					End If
				End If

				' Reached only when no Exit Sub fired above, including when FolderType matched
				' none of the cases; the early returns leave the cursor as it was.
				FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

			End If

		End Sub

		''' <summary>
		''' Stores the selected node's Tag object itself on MenuCopy.Tag, which is the only state
		''' this handler leaves behind. Nothing is copied on disk here.
		''' </summary>
		Private Sub OnMenuCopy(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCopy.Click

			Dim bRequired As Boolean = False

			' Any earlier stored tag is dropped first, so after a click on a node that cannot be
			' copied the menu item holds Nothing rather than the previous item.
			If Not (Me.MenuCopy.Tag Is Nothing) Then
				Me.MenuCopy.Tag = Nothing
			End If

			If mvarSelectedNode Is Nothing Then
				Exit Sub
			Else

				If mvarSelectedNode.Tag Is Nothing Then
					Exit Sub
				End If

				' Comparing True with each type test is the same as the test alone. Only the four
				' exact types LocalRepositoryFile, LocalRepositoryFolder, CPCatalogFile and
				' CPCatalogFolder are stored; any other Tag type returns before the cursor reset.
				bRequired = True
				If bRequired = (mvarSelectedNode.Tag.GetType() Is GetType(LocalRepositoryFile)) Then
					Me.MenuCopy.Tag = mvarSelectedNode.Tag
				ElseIf bRequired = (mvarSelectedNode.Tag.GetType() Is GetType(LocalRepositoryFolder)) Then
					Me.MenuCopy.Tag = mvarSelectedNode.Tag
				ElseIf bRequired = (mvarSelectedNode.Tag.GetType() Is GetType(CPCatalogFile)) Then
					Me.MenuCopy.Tag = mvarSelectedNode.Tag
				ElseIf bRequired = (mvarSelectedNode.Tag.GetType() Is GetType(CPCatalogFolder)) Then
					Me.MenuCopy.Tag = mvarSelectedNode.Tag
				Else
					Exit Sub
				End If

				FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
			End If

		End Sub

		''' <summary>
		''' Shows the content of a catalog or repository file. Both tag types supply a DisplayFile
		''' path, which is wrapped in a LocalRepositoryFile whatever its source, turned into a
		''' static report, and shown in a modal DialogSelectSingleQuery. Any exception, from the
		''' report lookup or the dialog, ends in a single error message box.
		''' </summary>
		Public Sub OnMenuFileContent(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFileContent.Click

			Try

				If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
				If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

				Dim fileName As String = ""
				Dim bRequired As Boolean = True
				' Exact type tests: CPCatalogFile is checked before LocalRepositoryFile, and any
				' other Tag, including a folder, returns.
				If bRequired = (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(CPCatalogFile)) Then
					fileName = DirectCast(TreeViewControl.SelectedNode.Tag, CPCatalogFile).DisplayFile
				ElseIf bRequired = (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepositoryFile)) Then
					fileName = DirectCast(TreeViewControl.SelectedNode.Tag, LocalRepositoryFile).DisplayFile
				Else
					Exit Sub
				End If

				' An empty or missing DisplayFile path ends the command without a message.
				If String.IsNullOrEmpty(fileName) = True Then Exit Sub

				Dim selectedFile As New FileInfo(fileName)
				If selectedFile Is Nothing Then Exit Sub

				Dim lrFile As New LocalRepositoryFile(selectedFile)
				Dim solStat As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport
				solStat = Nothing

				' Returns at once when no static report can be built from the file, so the dialog
				' is opened only for a file that yields one.
				solStat = FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF_DropOnEditor(lrFile)
				If solStat Is Nothing Then Exit Sub

				Dim sqt_MDC As Object = Nothing
				Dim columnLayoutInitialised As Boolean = False
				Dim dialogQuery As DialogSelectSingleQuery
				dialogQuery = New DialogSelectSingleQuery
				' The inner Finally disposes the dialog even when initialisation or ShowDialog
				' throws. The exception then reaches the outer Catch, so the user sees it after
				' the dialog has been released.
				Try
					' TkoZove is set before InitialiseControlState, so the dialog has the value
					' "Static" when it receives the display name and the report.
					dialogQuery.TkoZove = "Static"
					dialogQuery.InitialiseControlState(lrFile.DisplayName, solStat)
					dialogQuery.ShowDialog(Me)
					dialogQuery.Close()
				Finally
					dialogQuery.Dispose()
				End Try

			Catch ex As Exception
				' A failure at any step after the selection checks, including inside the dialog,
				' is reported here and not passed to the caller.
				System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
			End Try

		End Sub

	End Class
End Namespace
