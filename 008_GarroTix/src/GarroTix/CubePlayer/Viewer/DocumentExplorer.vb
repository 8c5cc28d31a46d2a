' Manages the explorer tree of dynamic documents: a working folder under the workspace's solution
' directory holds copies of query documents, and the copies, not the sources, are loaded and
' listed. CreateDynamicDocumentDirectory wipes and recreates that folder, then
' CreateDynamicDocumentProjectFile writes an empty project file there and loads it as the dynamic
' project. The Add and GetSolutionFrom methods share one sequence. They derive a name, ask
' GetWorkingFileName for a target path and refuse one that already exists. They then copy the
' source there, load it as a QueryDynamicDocument, record its original name, location and file,
' and either list the solution in the tree or run it. InitialiseControlState builds the context
' menu and loads any existing dynamic solutions, and ResetLocalization relabels the items it
' created.
#Region " Imports "

Imports System.IO
Imports System.Xml

#Region " Imports Custom Libraries "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80.Common.Xml.Schemas
Imports GarroTix.Connectors.MSOlap80.DimensionTree
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.Util
Imports GarroTix.Connectors.MSOlap80.Olap.Query
Imports GarroTix.Connectors.MSOlap80.DimensionBrowser
Imports GarroTix.Connectors.MSOlap80.FunctionBrowser
Imports GarroTix.Connectors.MSOlap80.Data
Imports GarroTix.Connectors.MSOlap80.Common.Xml
Imports GarroTix.Orion.Core
Imports GarroTix.Compatibility

#End Region

#End Region

#Region " DocumentExplorer "

Namespace GarroTix.CubePlayer.Viewer
	Partial Public Class DocumentExplorer
		Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView


#Region " Constants "

        ''' <summary>
        ''' Name of the subfolder under the workspace solution directory.
        ''' CreateDynamicDocumentDirectory deletes it with all its contents and recreates it, so
        ''' nothing stored there survives the next call.
        ''' </summary>
        Private Const WORKSPACE_DYNAMIC_DOCUMENT_FOLDER As String = "Workspace.Dynamic.Documents"

#End Region

#Region " Member Variables "

        ''' <summary>
        ''' Full path of the working folder, recorded by CreateDynamicDocumentDirectory only after
        ''' the folder exists; if deletion or creation throws first, the previous value stays.
        ''' </summary>
        Private mvarDynamicDocumentDirectory As String

        ''' <summary>
        ''' Assigned from the generated project file even when that file proves invalid; only a
        ''' valid project gets the temp and dynamic flags.
        ''' </summary>
        Private mvarDynamicProject As Project

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Returns True only when the saved file loads as a valid Project. MyErrorInfo is filled
        ''' only when an exception is thrown; an invalid document yields False with MyErrorInfo left
        ''' as passed in.
        ''' </summary>
        Private Function CreateDynamicDocumentProjectFile(ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
            Dim MyXmlDocument As CubePlayerXmlDocument

            Try
                ' The path is built from DynamicDocumentDirectory, so the working folder must
                ' already exist; CreateDynamicDocumentDirectory calls this right after creating
                ' it.
                Dim _sProjectFileName As String = DynamicDocumentDirectory & "\QueryDynamicDocuments.project-cfg"

                MyXmlDocument = New CubePlayerXmlDocument

                ' The declaration names UTF-16, and XmlDocument.Save writes the file in the
                ' encoding its declaration names.
                Dim MyXmlDeclaration As XmlDeclaration = MyXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

                Dim MyProjectElement As XmlElement = MyXmlDocument.CreateElement("Project")
                MyProjectElement.SetAttribute("name", "QueryDynamicDocuments")
                MyProjectElement.SetAttribute("location", DynamicDocumentDirectory)
                MyProjectElement.SetAttribute("description", "")

                MyXmlDocument.AppendChild(MyProjectElement)
                ' The root is appended first and the declaration is then inserted before it,
                ' because an XML declaration must be the first node of the document.
                MyXmlDocument.InsertBefore(MyXmlDeclaration, MyProjectElement)

                Dim mySolutionsElement As XmlElement = MyXmlDocument.CreateElement("Solutions")

                MyProjectElement.AppendChild(mySolutionsElement)

                ' The saved file holds the declaration and a Project element with name, location
                ' and empty description attributes, wrapping one empty Solutions element.
                MyXmlDocument.Save(_sProjectFileName)

                mvarDynamicProject = New Project(FormMain.MainForm.SolutionClient, _sProjectFileName)
                If mvarDynamicProject.IsValidDocument Then
                    mvarDynamicProject.IsTempProject = True
                    mvarDynamicProject.IsDynamicProject = True
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                ' Any exception, whether from saving or loading, becomes a critical
                ' ApplicationError handed back through MyErrorInfo instead of being thrown.
                MyErrorInfo = New ApplicationError(ErrorTypeEnum.ApplicationError, ErrorSeverityEnum.Critical, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Does nothing when the workspace explorer has no solution directory. Any exception is
        ''' shown to the user as a warning message rather than passed on.
        ''' </summary>
        Friend Sub CreateDynamicDocumentDirectory()
            Try

                Dim MyDynamicDocumentDirectory As DirectoryInfo

                If Not FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory Is Nothing Then

                    MyDynamicDocumentDirectory = New DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName & "\" & WORKSPACE_DYNAMIC_DOCUMENT_FOLDER)
                    ' Delete(True) removes the folder recursively, discarding every working copy
                    ' left from before; if a file is still in use the call throws and control
                    ' lands in the Catch below.
                    If MyDynamicDocumentDirectory.Exists Then
                        MyDynamicDocumentDirectory.Delete(True)
                    End If

                    MyDynamicDocumentDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(WORKSPACE_DYNAMIC_DOCUMENT_FOLDER)
                    ' Stored before the project file is written, since
                    ' CreateDynamicDocumentProjectFile builds its paths from
                    ' DynamicDocumentDirectory.
                    mvarDynamicDocumentDirectory = MyDynamicDocumentDirectory.FullName

                    Dim MyErrorInfo As VirtualErrorInfoBase = Nothing

                    rem -- Create dynamic document project file
                    CreateDynamicDocumentProjectFile(MyErrorInfo)

                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' The F5, Del, F2 and F3 prefixes are label text only; no shortcut keys are bound here.
        ''' The items must already exist, so InitialiseControlState has to run first, or these
        ''' assignments throw NullReferenceException.
        ''' </summary>
        Friend Sub ResetLocalization()
            MenuExecuteItem.Text = "F5 - " & My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            MenuDelete.Text = "Del - " & My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            MenuRename.Text = "F2 - " & My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
            MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES

            MenuExport.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_CATALOG
            MenuExportToMaster.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_MASTER_CATALOG
            MenuMoveToLR.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_TO_LOCAL_REPOSITORY
            MenuEdit.Text = "F3 - " & My.Resources.CubePlayerLocalization.MENU_VIEW_EDITOR
        End Sub

        Friend Sub InitialiseControlState()

            ' English default captions, which ResetLocalization replaces.
            MenuExecuteItem = New Windows.Forms.ToolStripMenuItem("Run")
            MenuDelete = New Windows.Forms.ToolStripMenuItem("Delete")
            MenuRename = New Windows.Forms.ToolStripMenuItem("Rename")
            MenuProperties = New Windows.Forms.ToolStripMenuItem("Properties...")
            MenuExport = New Windows.Forms.ToolStripMenuItem("Export to Catalog...")
            MenuExportToMaster = New Windows.Forms.ToolStripMenuItem("Export to Master Catalog...")
            MenuMoveToLR = New Windows.Forms.ToolStripMenuItem("Move to Local Repository...")
            MenuEdit = New Windows.Forms.ToolStripMenuItem("Edit...")

            ' All images come from the main form's shared image list by index; MenuExport and
            ' MenuExportToMaster use the same index.
            MenuExecuteItem.Image = FormMain.MainForm.ImageList16.Images(16 * 6 + 10)
            MenuDelete.Image = FormMain.MainForm.ImageList16.Images(16 * 1 + 12)
            MenuRename.Image = FormMain.MainForm.ImageList16.Images(16 * 2 + 1)
            MenuProperties.Image = FormMain.MainForm.ImageList16.Images(16 * 1 + 14)
            MenuExport.Image = FormMain.MainForm.ImageList16.Images(16 * 10 + 14)
            MenuExportToMaster.Image = FormMain.MainForm.ImageList16.Images(16 * 10 + 14)
            MenuMoveToLR.Image = FormMain.MainForm.ImageList16.Images(16 * 10 + 4)

            ' PopupMenu is not created here and must already exist. Each call appends another full
            ' set of items and separators.
            PopupMenu.Items.Add(MenuExecuteItem)
            PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator)
            PopupMenu.Items.Add(MenuExport)
            PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator)
            PopupMenu.Items.Add(MenuExportToMaster)
            PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator)
            PopupMenu.Items.Add(MenuMoveToLR)
            PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator)
            PopupMenu.Items.Add(MenuEdit)
            PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator)
            PopupMenu.Items.Add(MenuRename)
            PopupMenu.Items.Add(MenuDelete)
            PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator)
            PopupMenu.Items.Add(MenuProperties)

            ' Node image indexes in the tree refer to this same shared list.
            TreeViewControl.ImageList = FormMain.MainForm.ImageList16

            ' The menu is built before these checks, so it exists even with no client, no dynamic
            ' project or no solutions; in those cases only the loading of solutions is skipped.
            If FormMain.MainForm.SolutionClient Is Nothing Then
                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then
                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.DynamicProject.Solutions Is Nothing Then
                Exit Sub
            End If
            If FormMain.MainForm.SolutionClient.DynamicProject.Solutions.Count <= 0 Then
                Exit Sub
            End If

            ' The flags are set only when the client's dynamic project has at least one solution.
            FormMain.MainForm.SolutionClient.DynamicProject.IsTempProject = True
            FormMain.MainForm.SolutionClient.DynamicProject.IsDynamicProject = True


            Dim mySolution As Solution
            ' Each solution is marked as a dynamic document solution and listed with
            ' DynamicDocumentType.None, with the open argument False.
            For Each mySolution In FormMain.MainForm.SolutionClient.DynamicProject.Solutions
                mySolution.IsDynamicDocumentSolution = True
                AddSolution(mySolution, False, DynamicDocumentType.None, True)
            Next

        End Sub


        ''' <summary>
        ''' Copies a document file from disk into the working folder, as AddLocalRepositoryDynamicDocument
        ''' does for a repository file, and then either lists it (and opens it when MyOpenItem) or runs it.
        ''' With MyCheckIsHidden the explorer is brought forward only when it is already shown.
        ''' </summary>
        Friend Sub AddExistingDynamicDocument(ByVal MyFileInfo As FileInfo, Optional ByVal MyIncludeInTree As Boolean = True, _
            Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyCheckIsHidden As Boolean = False)
            ' Returns silently on a missing client, project or source file; unlike
            ' AddLocalRepositoryDynamicDocument, a missing file gives no message.
            If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
            If DynamicProject Is Nothing Then Exit Sub
            If MyFileInfo Is Nothing OrElse Not MyFileInfo.Exists Then Exit Sub

            ' Cuts off the last extension only: for Report.q.xml with extension .xml this gives
            ' Report.q. A file named just .xml yields an empty name, and the method stops.
            Dim MyName As String = MyFileInfo.Name.Substring(0, MyFileInfo.Name.Length - MyFileInfo.Extension.Length)
            If MyName = "" Then Exit Sub
            Dim MyWorkingFile As String = GetWorkingFileName(DynamicDocumentDirectory, MyName, MyFileInfo.Extension, 100000)
            If MyWorkingFile = "" Then Exit Sub
            ' An existing working file is refused rather than overwritten. File.Copy without the
            ' overwrite flag would throw in that case, and exceptions it raises reach the caller.
            If File.Exists(MyWorkingFile) Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            File.Copy(MyFileInfo.FullName, MyWorkingFile)

            Dim MyDynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(FormMain.MainForm.SolutionClient, DynamicProject, MyWorkingFile)
            ' The copy stays in the working folder even when this check fails.
            If Not MyDynamicDocument.IsValidDocument OrElse MyDynamicDocument.Solution Is Nothing Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_IS_NOT_VALID, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The original name, folder and path go on both the document and its solution, so
            ' either one leads back to the source file.
            MyDynamicDocument.ItemOriginalName = MyName
            MyDynamicDocument.ItemOriginalLocation = MyFileInfo.DirectoryName
            MyDynamicDocument.ItemOriginalFile = MyFileInfo.FullName
            MyDynamicDocument.Type = DynamicDocumentType.Local
            MyDynamicDocument.Solution.ItemOriginalName = MyName
            MyDynamicDocument.Solution.ItemOriginalLocation = MyFileInfo.DirectoryName
            MyDynamicDocument.Solution.ItemOriginalFile = MyFileInfo.FullName

            ' Without a project explorer the document has been copied and loaded but is neither
            ' listed nor run.
            If FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
            If MyIncludeInTree Then
                If Not MyCheckIsHidden OrElse Not FormMain.MainForm.DCProjectExplorer.IsHidden Then
                    FormMain.MainForm.DCProjectExplorer.IsHidden = False
                    FormMain.MainForm.DCProjectExplorer.BringToFront()
                End If
                AddSolution(MyDynamicDocument.Solution, MyOpenItem, DynamicDocumentType.Local, True)
            Else
                ExecuteItem(MyDynamicDocument.Solution)
            End If
        End Sub

        ''' <summary>
        ''' Follows the same copy-and-load sequence for a LocalRepositoryFile, whose DisplayName,
        ''' DisplayFile and DisplayLocation supply the name, source path and original location. A
        ''' listed solution is always opened, and the explorer is brought forward only if it was
        ''' hidden.
        ''' </summary>
        Friend Sub AddLocalRepositoryDynamicDocument(ByVal MyRepositoryFile As LocalRepositoryFile, Optional ByVal MyShowInTree As Boolean = True)
            Dim MyMessage As String = ""
            Dim MyName As String = ""
            Dim MyFile As String = ""
            Dim MyFullDocumentName As String = ""
            Dim MyWorkingFile As String = ""


            If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub

            If DynamicProject Is Nothing Then Exit Sub

            MyName = MyRepositoryFile.DisplayName
            If MyName = "" Then Exit Sub
            MyFullDocumentName = MyName
            MyFile = MyRepositoryFile.DisplayFile
            ' Unlike the other methods here, a missing source file is reported to the user
            ' together with its path.
            If Not File.Exists(MyFile) Then
                MessageBox.Show("File not found." & vbCrLf & MyFile, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            rem -- Verify that the solution name does not already exist
            MyWorkingFile = GetWorkingFileName(DynamicDocumentDirectory, MyName, MyRepositoryFile.Extension, 100000)
            If MyWorkingFile = "" Then
                Exit Sub
            End If

            If File.Exists(MyWorkingFile) Then
                MyMessage = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS
                MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            File.Copy(MyFile, MyWorkingFile)

            Dim MyDynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(FormMain.MainForm.SolutionClient, DynamicProject, MyWorkingFile)
            If MyDynamicDocument.IsValidDocument Then
                MyDynamicDocument.ItemOriginalName = MyFullDocumentName
                MyDynamicDocument.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
                MyDynamicDocument.ItemOriginalFile = MyRepositoryFile.DisplayFile

                MyDynamicDocument.Type = DynamicDocumentType.Local
                ' A valid document without a solution is still reported as not valid, through the
                ' Else branch below.
                If Not MyDynamicDocument.Solution Is Nothing Then
                    MyDynamicDocument.Solution.ItemOriginalName = MyFullDocumentName
                    MyDynamicDocument.Solution.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
                    MyDynamicDocument.Solution.ItemOriginalFile = MyRepositoryFile.DisplayFile

                    If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then

                        If MyShowInTree Then
                            If FormMain.MainForm.DCProjectExplorer.IsHidden = True Then
                                FormMain.MainForm.DCProjectExplorer.IsHidden = False
                                FormMain.MainForm.DCProjectExplorer.BringToFront()
                            End If
                            AddSolution(MyDynamicDocument.Solution, True, DynamicDocumentType.Local, True)
                        Else
                            ExecuteItem(MyDynamicDocument.Solution)
                        End If



                    End If

                Else

                    MyMessage = My.Resources.CubePlayerLocalization.Z00061_IS_NOT_VALID
                    MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

            Else

                MyMessage = My.Resources.CubePlayerLocalization.Z00061_IS_NOT_VALID
                MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

        End Sub


        ''' <summary>
        ''' Registers the document in SolutionClient.TempDynamicDocuments and lists it unopened. The
        ''' solution is returned only when DCProjectExplorer exists; otherwise the function returns
        ''' Nothing, although the copy has been made and registered.
        ''' </summary>
        Friend Function GetSolutionFromRFR(ByVal MyRepositoryFile As RepositoryFile) As Solution
            Dim MyMessage As String = ""
            Dim MyName As String = ""
            Dim MyFile As String = ""
            Dim MyFullDocumentName As String = ""
            Dim MyWorkingFile As String = ""


            GetSolutionFromRFR = Nothing

            If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing

            If DynamicProject Is Nothing Then Return Nothing

            ' FileInfo.Name holds no folder, so stripping the directory and the separators
            ' normally changes nothing. Removing the extension text then turns Sales.xml into
            ' Sales, and because Replace removes every occurrence, Sales.xml.xml also becomes
            ' Sales.
            MyName = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.DirectoryName, "")
            MyName = Replace(MyName, "\", "")
            MyName = Replace(MyName, "/", "")
            MyName = Replace(MyName, MyRepositoryFile.FileInfo.Extension, "")

            If MyName = "" Then Return Nothing
            MyFullDocumentName = MyName
            MyFile = MyRepositoryFile.FileInfo.FullName

            rem -- Verify that the solution name does not already exist
            MyWorkingFile = GetWorkingFileName(DynamicDocumentDirectory, MyName, MyRepositoryFile.FileInfo.Extension, 100000)
            If MyWorkingFile = "" Then
                Return Nothing
            End If

            If File.Exists(MyWorkingFile) Then
                MyMessage = "Could not add the dashboard." & vbCrLf
                MyMessage += "DashBoard by this name already exists."
                MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

            File.Copy(MyFile, MyWorkingFile)

            Dim MyDynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(FormMain.MainForm.SolutionClient, DynamicProject, MyWorkingFile)
            If MyDynamicDocument.IsValidDocument Then
                MyDynamicDocument.ItemOriginalName = MyFullDocumentName
                MyDynamicDocument.ItemOriginalLocation = MyRepositoryFile.FileInfo.DirectoryName
                ' Built from folder and name, so Sales.xml in folder dir gives dir\Sales.xml, the
                ' same value as FullName.
                MyDynamicDocument.ItemOriginalFile = MyRepositoryFile.FileInfo.DirectoryName & "\" & MyRepositoryFile.FileInfo.Name

                MyDynamicDocument.Type = DynamicDocumentType.Local
                If Not MyDynamicDocument.Solution Is Nothing Then

                    ' Registered before the explorer check, so the client holds the document even
                    ' when no explorer is there to list it.
                    FormMain.MainForm.SolutionClient.TempDynamicDocuments.Add(MyDynamicDocument)
                    If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then

                        If FormMain.MainForm.DCProjectExplorer.IsHidden = True Then
                            FormMain.MainForm.DCProjectExplorer.IsHidden = False
                            FormMain.MainForm.DCProjectExplorer.BringToFront()
                            ' Page 4 is selected only when the explorer had been hidden; an
                            ' explorer that is already visible keeps its current page.
                            FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 4
                        End If
                        AddSolution(MyDynamicDocument.Solution, False, DynamicDocumentType.Local, True)

                        Return MyDynamicDocument.Solution
                    End If

                Else

                    ErrorMessage_CouldNotAddDocumentNotValid()
                    Return Nothing
                End If

            Else

                ErrorMessage_CouldNotAddDocumentNotValid()
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' MyShowInTree only decides whether the solution is listed, unopened; the explorer is
        ''' never brought forward. The solution is returned whether or not it is listed.
        ''' </summary>
        Friend Function GetSolutionFromLRF(ByVal MyRepositoryFile As LocalRepositoryFile, ByVal MyShowInTree As Boolean) As Solution
            Dim MyMessage As String = ""
            Dim MyName As String = ""
            Dim MyFile As String = ""
            Dim MyFullDocumentName As String = ""
            Dim MyWorkingFile As String = ""


            GetSolutionFromLRF = Nothing

            If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing

            If DynamicProject Is Nothing Then Return Nothing

            MyName = MyRepositoryFile.DisplayName
            If MyName = "" Then Return Nothing
            MyFullDocumentName = MyName
            ' There is no existence check on the source here; a missing file makes File.Copy throw
            ' FileNotFoundException, which reaches the caller.
            MyFile = MyRepositoryFile.DisplayFile

            rem -- Verify that the solution name does not already exist
            MyWorkingFile = GetWorkingFileName(DynamicDocumentDirectory, MyName, MyRepositoryFile.Extension, 100000)
            If MyWorkingFile = "" Then
                Return Nothing
            End If

            ' Every failure in this function shows the same generic message, so a name clash and
            ' an invalid document look alike to the user.
            If File.Exists(MyWorkingFile) Then
                MessageBox.Show("Could not open the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

            File.Copy(MyFile, MyWorkingFile)

            Dim MyDynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(FormMain.MainForm.SolutionClient, DynamicProject, MyWorkingFile)
            If MyDynamicDocument.IsValidDocument Then
                MyDynamicDocument.ItemOriginalName = MyFullDocumentName
                MyDynamicDocument.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
                MyDynamicDocument.ItemOriginalFile = MyRepositoryFile.DisplayFile

                MyDynamicDocument.Type = DynamicDocumentType.Local
                If Not MyDynamicDocument.Solution Is Nothing Then

                    FormMain.MainForm.SolutionClient.TempDynamicDocuments.Add(MyDynamicDocument)
                    If MyShowInTree Then
                        AddSolution(MyDynamicDocument.Solution, False, DynamicDocumentType.Local, True)
                    End If
                    Return MyDynamicDocument.Solution

                Else
                    MessageBox.Show("Could not open the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return Nothing
                End If

            Else
                MessageBox.Show("Could not open the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        End Function


#End Region


#Region " MenuItems "

        ''' <summary>
        ''' Declared WithEvents so handlers can bind with Handles. InitialiseControlState creates
        ''' every item below and places it in PopupMenu.
        ''' </summary>
        Protected Friend WithEvents PopupMenu As Windows.Forms.ContextMenuStrip
        Private WithEvents MenuExecuteItem As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuDelete As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuRename As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuProperties As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuExport As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuExportToMaster As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuMoveToLR As Windows.Forms.ToolStripMenuItem
        Private WithEvents MenuEdit As Windows.Forms.ToolStripMenuItem


#End Region

    End Class

#End Region

End Namespace
