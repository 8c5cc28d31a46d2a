' Handles two context-menu commands of the explorer tree: deleting the item behind the selected
' node, and creating a subfolder under it. Each handler reads the selected TreeNode and picks a
' branch by the exact runtime type of its Tag. Deletion asks the user to confirm, then unregisters
' or deletes the item on disk. It removes matching SuperNodes from the start page's SuperLevels
' and saves that report, updates the parent folder object, and removes the tree node. When a
' handler runs past its Select block, it resets the main form's cursor.
#Region " Imports "

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.ABCAnalysis.AdomdConstants
Imports GarroTix.ABCAnalysis.FileLibrary
Imports GarroTix.Common.Error
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.CP3.Expressions
Imports GarroTix.CubePlayer.ResourceLibrary
Imports GarroTix.CubePlayer.Viewer.EditorControl
Imports GarroTix.DockingManager
Imports GarroTix.Excel
Imports GarroTix.Interop.Repository
Imports GarroTix.Utility
Imports System.ComponentModel
Imports System.IO
Imports Cydalio.SuperLibrary.Controls.DimensionTree
#End Region
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class LocalFilesRepostioryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    ''' <summary>
    ''' Deletes whatever the selected node stands for. A node with no selection or no Tag returns at
    ''' once, and the whole step is skipped.
    ''' </summary>
    Public Sub OnMenuDelete(ByVal sender As Object, ByVal e As EventArgs) Handles MenuDelete.Click

        If Me.TreeViewControl.SelectedNode Is Nothing Then
            Return
        End If
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then
            Return
        End If
        ' A folder marked as not deleteable is refused here, before any prompt appears. The test
        ' uses exact type equality, so a subclass of LocalRepositoryFolder is not stopped by this
        ' guard or by the matching Case below.
        If Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepositoryFolder) AndAlso _
            Not CType(Me.TreeViewControl.SelectedNode.Tag, LocalRepositoryFolder).IsDeleteable Then

            Return
        End If
        ' The same not-deleteable guard applies to catalog folders. It runs before the Select, so
        ' a refused folder never reaches its branch.
        If Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(CPCatalogFolder) AndAlso _
            Not CType(Me.TreeViewControl.SelectedNode.Tag, CPCatalogFolder).IsDeleteable Then

            Return
        End If
        
        ' Select Case True runs only the first Case whose expression is True. A Tag of any other
        ' type matches no Case and nothing happens apart from the cursor reset.
        Select Case True

            ' A LocalRepository is only unregistered from the configuration and nothing is deleted
            ' from disk, which is why the prompt uses the "will be removed" text.
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepository)
                Dim oLocalRepository As LocalRepository
                oLocalRepository = CType(Me.TreeViewControl.SelectedNode.Tag, LocalRepository)

                If MessageBox.Show( _
                    "'" & oLocalRepository.DisplayLocation & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_REMOVED, _
                    "CubePlayer", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Return
                End If

                Try
                    ' The comparison is case-insensitive because both sides are upper-cased. For
                    ' example, "C:\Reports" and "c:\REPORTS" both count as the default root folder
                    ' and are refused. Any exception while comparing ends the command without a
                    ' message.
                    If oLocalRepository.DisplayLocation.ToUpper.Equals(MainForm.CPConfiguration.RootFolder.ToUpper) Then
                        MessageBox.Show( _
                            My.Resources.CubePlayerLocalization.Z00063_CAN_NOT_EXCLUDE_DEFAULT, _
                            "CubePlayer", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Asterisk)
                        Return
                    End If
                Catch ex As Exception
                    Return
                End Try

                ' The tree node is removed only when UnregisterLocalRepository returns True. On
                ' False the node stays and no message is shown.
                If MainForm.CPConfiguration.UnregisterLocalRepository(oLocalRepository) Then

                    Me.TreeViewControl.SelectedNode.Remove()
                End If

            ' Folder branch: the confirmed folder is deleted recursively from disk, the start page
            ' is cleaned, and the folder is detached from its parent folder object and from the
            ' tree.
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepositoryFolder)
                Try
                    Dim oParentLocalRepositoryFolder As LocalRepositoryFolder = Nothing
                    Dim oLocalRepositoryFolder As LocalRepositoryFolder
                    oLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Tag, LocalRepositoryFolder)
                    ' FullName gives the absolute path of DisplayLocation. That path appears in
                    ' the prompt and is the key compared against start-page files below.
                    Dim oDirectoryInfo As New DirectoryInfo(oLocalRepositoryFolder.DisplayLocation)

                    If MessageBox.Show( _
                        "'" & oDirectoryInfo.FullName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                        "CubePlayer", _
                        MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Return
                    End If

                    ' The parent's folder object is read from the tree. Only a
                    ' LocalRepositoryFolder parent is captured, so under any other parent
                    ' DeleteFolder is not called and only the tree node is removed.
                    If Me.TreeViewControl.SelectedNode.Parent IsNot Nothing AndAlso Me.TreeViewControl.SelectedNode.Parent.Tag IsNot Nothing Then

                        If Me.TreeViewControl.SelectedNode.Parent.Tag.GetType Is GetType(LocalRepositoryFolder) Then
                            oParentLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Parent.Tag, LocalRepositoryFolder)
                        End If
                    End If

                    ' When the directory no longer exists, the disk and start-page steps are
                    ' skipped, but the folder is still detached from its parent and removed from
                    ' the tree.
                    If oDirectoryInfo.Exists Then
                        Try
                            ' Matches are collected first and removed in a second pass, because
                            ' removing from SuperNodes inside the For Each over that same
                            ' collection would break the enumeration.
                            Dim olstNodesToDelete As New Collections.ArrayList()

                            ' Only levels of type Nodes that hold at least one SuperNode are
                            ' scanned. A SuperNode matches when its Tag is a LocalRepositoryFile
                            ' whose DisplayLocation equals this folder's full path, ignoring case.
                            For Each oSuperLevel As SuperLevel In MainForm.DCStartPage.MainPanel.SuperLevels
                                If oSuperLevel.LevelType = SuperLevelTypeEnum.Nodes AndAlso oSuperLevel.SuperNodes.Count > 0 Then
                                    For Each oSuperNode As SuperNode In oSuperLevel.SuperNodes

                                        If oSuperNode.Tag IsNot Nothing AndAlso oSuperNode.Tag.GetType() Is GetType(LocalRepositoryFile) Then

                                            Dim oLocalRepositoryFile As LocalRepositoryFile
                                            oLocalRepositoryFile = CType(oSuperNode.Tag, LocalRepositoryFile)

                                            If oLocalRepositoryFile.DisplayLocation.ToUpper.Equals(oDirectoryInfo.FullName.ToUpper) Then
                                                olstNodesToDelete.Add(oSuperNode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next

                            If olstNodesToDelete.Count > 0 Then
                                Dim oEnumeratorSuperNodes As Collections.IEnumerator
                                oEnumeratorSuperNodes = olstNodesToDelete.GetEnumerator
                                While oEnumeratorSuperNodes.MoveNext()

                                    If oEnumeratorSuperNodes.Current.GetType Is GetType(SuperNode) Then
                                        Dim oSuperNode As SuperNode = CType(oEnumeratorSuperNodes.Current, SuperNode)

                                        ' A matched node whose CanBeDeleted is False, or which has
                                        ' no SuperLevel, stays on the start page even though the
                                        ' directory is deleted next.
                                        If oSuperNode IsNot Nothing AndAlso oSuperNode.CanBeDeleted AndAlso oSuperNode.SuperLevel IsNot Nothing Then
                                            oSuperNode.SuperLevel.SuperNodes.Remove(oSuperNode)
                                        End If
                                    End If
                                End While

                                ' The start page is saved whenever at least one match was found,
                                ' even if every match was skipped as not deletable.
                                MainForm.DCStartPage.StartPage.SaveReport(True)
                            End If
                        Catch ex As Exception

                        End Try

                        ' Recursive delete of the directory and everything in it. It runs even if
                        ' the start-page cleanup above failed, because that failure is swallowed.
                        ' If this call throws, the message below appears, the tree node and the
                        ' parent object stay as they were, and start-page removals already saved
                        ' stay saved.
                        oDirectoryInfo.Delete(True)
                    End If

                    If oParentLocalRepositoryFolder IsNot Nothing Then

                        ' Detaches the folder from the parent's in-memory model so that it matches
                        ' the disk.
                        oParentLocalRepositoryFolder.DeleteFolder(oLocalRepositoryFolder)
                    End If

                    ' The node is removed last, so it disappears only when every earlier step in
                    ' this Try succeeded.
                    Me.TreeViewControl.SelectedNode.Remove()

                Catch ex As Exception
                    MessageBox.Show( _
                        "Error: " & ex.Message, _
                        "CubePlayer", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
                End Try 
            ' Catalog-folder branch: the same sequence as the LocalRepositoryFolder branch. It
            ' captures a CPCatalogFolder parent and matches start-page SuperNodes whose Tag is a
            ' CPCatalogFile.
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(CPCatalogFolder)
                Try
                    Dim oParentLocalRepositoryFolder As CPCatalogFolder = Nothing
                    Dim oLocalRepositoryFolder As CPCatalogFolder
                    oLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Tag, CPCatalogFolder)
                    Dim oDirectoryInfo As New DirectoryInfo(oLocalRepositoryFolder.DisplayLocation)

                    If MessageBox.Show( _
                        "'" & oDirectoryInfo.FullName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                        "CubePlayer", _
                        MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Return
                    End If

                    ' Only a CPCatalogFolder parent is captured for DeleteFolder. Any other parent
                    ' leaves the variable Nothing.
                    If Me.TreeViewControl.SelectedNode.Parent IsNot Nothing AndAlso Me.TreeViewControl.SelectedNode.Parent.Tag IsNot Nothing Then

                        If Me.TreeViewControl.SelectedNode.Parent.Tag.GetType Is GetType(CPCatalogFolder) Then
                            oParentLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Parent.Tag, CPCatalogFolder)
                        End If
                    End If

                    If oDirectoryInfo.Exists Then
                        Try
                            Dim olstNodesToDelete As New Collections.ArrayList()

                            For Each oSuperLevel As SuperLevel In MainForm.DCStartPage.MainPanel.SuperLevels
                                If oSuperLevel.LevelType = SuperLevelTypeEnum.Nodes AndAlso oSuperLevel.SuperNodes.Count > 0 Then
                                    For Each oSuperNode As SuperNode In oSuperLevel.SuperNodes

                                        ' Start-page nodes are matched by DisplayLocation against
                                        ' the directory's full path, ignoring case, as in the
                                        ' folder branch above.
                                        If oSuperNode.Tag IsNot Nothing AndAlso oSuperNode.Tag.GetType() Is GetType(CPCatalogFile) Then

                                            Dim oLocalRepositoryFile As CPCatalogFile
                                            oLocalRepositoryFile = CType(oSuperNode.Tag, CPCatalogFile)

                                            If oLocalRepositoryFile.DisplayLocation.ToUpper.Equals(oDirectoryInfo.FullName.ToUpper) Then
                                                olstNodesToDelete.Add(oSuperNode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next

                            If olstNodesToDelete.Count > 0 Then
                                Dim oEnumeratorSuperNodes As Collections.IEnumerator
                                oEnumeratorSuperNodes = olstNodesToDelete.GetEnumerator
                                While oEnumeratorSuperNodes.MoveNext()

                                    If oEnumeratorSuperNodes.Current.GetType Is GetType(SuperNode) Then
                                        Dim oSuperNode As SuperNode = CType(oEnumeratorSuperNodes.Current, SuperNode)

                                        If oSuperNode IsNot Nothing AndAlso oSuperNode.CanBeDeleted AndAlso oSuperNode.SuperLevel IsNot Nothing Then
                                            oSuperNode.SuperLevel.SuperNodes.Remove(oSuperNode)
                                        End If
                                    End If
                                End While

                                MainForm.DCStartPage.StartPage.SaveReport(True)
                            End If
                        Catch ex As Exception

                        End Try

                        ' The recursive delete follows the start-page cleanup. A throw here skips
                        ' the parent update and the tree removal and shows the error below.
                        oDirectoryInfo.Delete(True)
                    End If

                    If oParentLocalRepositoryFolder IsNot Nothing Then

                        oParentLocalRepositoryFolder.DeleteFolder(oLocalRepositoryFolder)
                    End If

                    Me.TreeViewControl.SelectedNode.Remove()

                Catch ex As Exception
                    MessageBox.Show( _
                        "Error: " & ex.Message, _
                        "CubePlayer", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
                End Try


            ' Single catalog file: the prompt names DisplayName, while every disk operation and
            ' comparison uses the full path in DisplayFile.
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(CPCatalogFile)

                Dim oCPCatalogFile As CPCatalogFile
                oCPCatalogFile = CType(Me.TreeViewControl.SelectedNode.Tag, CPCatalogFile)

                If MessageBox.Show( _
                    "'" & oCPCatalogFile.DisplayName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                    "CubePlayer", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Return
                End If

                Try
                    Dim oParentCPCatalogFolder As CPCatalogFolder = Nothing

                    ' The parent CPCatalogFolder is captured before the node is removed, because
                    ' the parent's CPCatalogFiles list must drop this file afterwards.
                    If Me.TreeViewControl.SelectedNode.Parent IsNot Nothing Then

                        If Me.TreeViewControl.SelectedNode.Parent.Tag.GetType Is GetType(CPCatalogFolder) Then
                            oParentCPCatalogFolder = CType(Me.TreeViewControl.SelectedNode.Parent.Tag, CPCatalogFolder)
                        End If
                    End If

                    ' When the file is already gone, the tree node is left in place, but the
                    ' parent's CPCatalogFiles list still drops the entry below.
                    If File.Exists(oCPCatalogFile.DisplayFile) Then

                        Try
                            ' The file is deleted before its node is removed. If File.Delete
                            ' throws, the node stays, the error is shown, and Exit Select skips
                            ' the parent update.
                            File.Delete(oCPCatalogFile.DisplayFile)
                            Me.TreeViewControl.SelectedNode.Remove()
                            Try
                                ' Failures in the start-page cleanup are swallowed, so they never
                                ' undo the file deletion or block the parent update below.
                                Dim olstNodesToDelete As New Collections.ArrayList()

                                For Each oSuperLevel As SuperLevel In MainForm.DCStartPage.MainPanel.SuperLevels
                                    If oSuperLevel.LevelType = SuperLevelTypeEnum.Nodes AndAlso oSuperLevel.SuperNodes.Count > 0 Then
                                        For Each oSuperNode As SuperNode In oSuperLevel.SuperNodes

                                            ' A SuperNode matches on the full file path
                                            ' (DisplayFile), ignoring case, so only shortcuts to
                                            ' this exact file are removed.
                                            If Not oSuperNode.Tag Is Nothing AndAlso oSuperNode.Tag.GetType Is GetType(CPCatalogFile) Then

                                                Dim oLocalRepositoryFile As CPCatalogFile
                                                oLocalRepositoryFile = CType(oSuperNode.Tag, CPCatalogFile)
                                                If oLocalRepositoryFile.DisplayFile.ToUpper.Equals(oCPCatalogFile.DisplayFile.ToUpper) Then
                                                    olstNodesToDelete.Add(oSuperNode)
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                                If olstNodesToDelete.Count > 0 Then
                                    Dim oEnumeratorSuperNodes As Collections.IEnumerator
                                    oEnumeratorSuperNodes = olstNodesToDelete.GetEnumerator

                                    While oEnumeratorSuperNodes.MoveNext()
                                        If oEnumeratorSuperNodes.Current.GetType Is GetType(SuperNode) Then
                                            Dim oSuperNode As SuperNode = CType(oEnumeratorSuperNodes.Current, SuperNode)

                                            If oSuperNode IsNot Nothing AndAlso oSuperNode.CanBeDeleted AndAlso oSuperNode.SuperLevel IsNot Nothing Then
                                                oSuperNode.SuperLevel.SuperNodes.Remove(oSuperNode)
                                            End If
                                        End If
                                    End While
                                    ' The start page is saved only when at least one SuperNode
                                    ' matched.
                                    MainForm.DCStartPage.StartPage.SaveReport(True)
                                End If
                            Catch ex As Exception
                            End Try 

                        Catch ex As Exception
                            MessageBox.Show( _
                                "Error: " & ex.Message, _
                                "CubePlayer", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                            ' Exit Select jumps to the cursor reset after End Select, so the
                            ' parent folder keeps its entry for the file that could not be
                            ' deleted.
                            Exit Select
                        End Try
                    End If

                    ' Runs when the file was missing or its deletion succeeded.
                    If oParentCPCatalogFolder IsNot Nothing Then

                        ' The Count check skips Remove when the list is empty.
                        If oParentCPCatalogFolder.CPCatalogFiles.Count > 0 Then
                            oParentCPCatalogFolder.CPCatalogFiles.Remove(oCPCatalogFile)
                        End If
                        ' Only for a NamedSet parent folder does MainForm rebuild its control
                        ' panel menus after the file leaves the list.
                        If oParentCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.NamedSet Then

                            MainForm.PrepareControlPanelMenus()
                        End If
                    End If

                Catch ex As Exception
                End Try


            ' Repository file branch: the same steps as the catalog-file branch, using
            ' LocalRepositoryFolder parents and LocalRepositoryFile tags. Here the parent's Tag is
            ' checked for Nothing before its type is read.
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepositoryFile)
                Dim oLocalRepositoryFile As LocalRepositoryFile
                oLocalRepositoryFile = CType(Me.TreeViewControl.SelectedNode.Tag, LocalRepositoryFile)

                If MessageBox.Show( _
                    "'" & oLocalRepositoryFile.DisplayName & "' " & My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                    "CubePlayer", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Return
                End If

                Try

                    Dim oParentLocalRepositoryFolder As LocalRepositoryFolder = Nothing

                    ' A parent node without a Tag, or with a Tag of another type, leaves the
                    ' parent variable Nothing, so the parent-list update below is skipped.
                    If Me.TreeViewControl.SelectedNode.Parent IsNot Nothing AndAlso Me.TreeViewControl.SelectedNode.Parent.Tag IsNot Nothing Then

                        If Me.TreeViewControl.SelectedNode.Parent.Tag.GetType Is GetType(LocalRepositoryFolder) Then
                            oParentLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Parent.Tag, LocalRepositoryFolder)
                        End If
                    End If

                    ' A missing file leaves the tree node in place while the parent's
                    ' LocalRepositoryFiles list still drops the entry.
                    If File.Exists(oLocalRepositoryFile.DisplayFile) Then
                        Try
                            File.Delete(oLocalRepositoryFile.DisplayFile)
                            Me.TreeViewControl.SelectedNode.Remove()
                            Try
                                Dim olstNodesToDelete As New Collections.ArrayList()

                                For Each oSuperLevel As SuperLevel In MainForm.DCStartPage.MainPanel.SuperLevels
                                    If oSuperLevel.LevelType = SuperLevelTypeEnum.Nodes AndAlso oSuperLevel.SuperNodes.Count > 0 Then

                                        For Each oSuperNode As SuperNode In oSuperLevel.SuperNodes
                                            If Not oSuperNode.Tag Is Nothing AndAlso oSuperNode.Tag.GetType Is GetType(LocalRepositoryFile) Then

                                                ' A separate variable keeps the file being deleted
                                                ' distinct from each start-page candidate.
                                                ' Candidates match by full path, ignoring case.
                                                Dim oLocalRepositoryFileCheck As LocalRepositoryFile
                                                oLocalRepositoryFileCheck = CType(oSuperNode.Tag, LocalRepositoryFile)
                                                If oLocalRepositoryFileCheck.DisplayFile.ToUpper.Equals(oLocalRepositoryFile.DisplayFile.ToUpper) Then
                                                    olstNodesToDelete.Add(oSuperNode)
                                                End If
                                            End If
                                        Next
                                    End If
                                Next

                                If olstNodesToDelete.Count > 0 Then
                                    Dim oEnumeratorSuperNodes As Collections.IEnumerator
                                    oEnumeratorSuperNodes = olstNodesToDelete.GetEnumerator
                                    While oEnumeratorSuperNodes.MoveNext()
                                        If oEnumeratorSuperNodes.Current.GetType Is GetType(SuperNode) Then
                                            Dim oSuperNode As SuperNode = CType(oEnumeratorSuperNodes.Current, SuperNode)

                                            If oSuperNode IsNot Nothing AndAlso oSuperNode.CanBeDeleted AndAlso oSuperNode.SuperLevel IsNot Nothing Then
                                                oSuperNode.SuperLevel.SuperNodes.Remove(oSuperNode)
                                            End If
                                        End If
                                    End While
                                    ' The report is saved only when the scan found at least one
                                    ' match.
                                    MainForm.DCStartPage.StartPage.SaveReport(True)
                                End If
                            Catch ex As Exception

                            End Try 

                        Catch ex As Exception
                            MessageBox.Show( _
                                "Error " & ex.Message, _
                                "CubePlayer", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                            ' After a failed delete, control leaves the Select, so the parent
                            ' folder's list is not changed.
                            Exit Select
                        End Try 
                    End If
                    ' Runs when the file was not found or was deleted.
                    If oParentLocalRepositoryFolder IsNot Nothing Then

                        ' The list is changed only when it has entries. Afterwards the control
                        ' panel menus are rebuilt, but only for a ControlPanel parent folder.
                        If oParentLocalRepositoryFolder.LocalRepositoryFiles.Count > 0 Then
                            oParentLocalRepositoryFolder.LocalRepositoryFiles.Remove(oLocalRepositoryFile)
                        End If
                        If oParentLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.ControlPanel Then

                            MainForm.PrepareControlPanelMenus()
                        End If
                    End If
                Catch ex As Exception

                End Try

        End Select

        ' Runs after any branch finishes or leaves through Exit Select. An early Return skips it.
        MainForm.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Creates a subfolder under the selected folder node. A node with no selection or no Tag, or
    ''' with a Tag that is neither folder type, is ignored.
    ''' </summary>
    Private Sub OnMenuNewFolder(ByVal sender As Object, ByVal e As EventArgs) Handles MenuNewFolder.Click

        If Me.TreeViewControl.SelectedNode Is Nothing Then
            Return
        End If
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then
            Return
        End If
        Select Case True
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(LocalRepositoryFolder)
                Dim oParentLocalRepositoryFolder As LocalRepositoryFolder
                oParentLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Tag, LocalRepositoryFolder)
                Dim oLocalRepositoryFolder As LocalRepositoryFolder
                ' CreateFolder on the parent folder object does the work. A result of Nothing, or
                ' one whose IsValid is False, adds no tree node.
                oLocalRepositoryFolder = oParentLocalRepositoryFolder.CreateFolder

                If oLocalRepositoryFolder IsNot Nothing AndAlso oLocalRepositoryFolder.IsValid Then
                    Dim oTreeNode As TreeNode
                    ' Image index 0 is the normal icon and 1 the selected icon, the same pair the
                    ' CPCatalogFolder branch uses.
                    oTreeNode = New TreeNode(oLocalRepositoryFolder.DisplayName, 0, 1)
                    oTreeNode.Tag = oLocalRepositoryFolder
                    ' A child with the DUMMY_NODE_CAPTION text makes the new node show an expand
                    ' glyph even though this method adds no real children.
                    oTreeNode.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
                    ' The new node is added under the selected node. The selection itself does not
                    ' change.
                    Me.TreeViewControl.SelectedNode.Nodes.Add(oTreeNode)
                End If
            Case Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(CPCatalogFolder)
                Dim oParentLocalRepositoryFolder As CPCatalogFolder
                oParentLocalRepositoryFolder = CType(Me.TreeViewControl.SelectedNode.Tag, CPCatalogFolder)
                Dim oLocalRepositoryFolder As CPCatalogFolder
                ' Catalog folders follow the same steps: the parent CPCatalogFolder creates the
                ' subfolder, and a node is added only for a non-null, valid result.
                oLocalRepositoryFolder = oParentLocalRepositoryFolder.CreateFolder

                If oLocalRepositoryFolder IsNot Nothing AndAlso oLocalRepositoryFolder.IsValid Then
                    Dim oTreeNode As TreeNode
                    oTreeNode = New TreeNode(oLocalRepositoryFolder.DisplayName, 0, 1)
                    oTreeNode.Tag = oLocalRepositoryFolder
                    oTreeNode.Nodes.Add(New TreeNode(DUMMY_NODE_CAPTION))
                    Me.TreeViewControl.SelectedNode.Nodes.Add(oTreeNode)
                End If

        End Select

        ' Resets the main form's cursor after either branch, or after no branch matched. The early
        ' Returns above skip this reset.
        MainForm.Cursor = Cursors.Default
    End Sub

End Class
End Namespace
