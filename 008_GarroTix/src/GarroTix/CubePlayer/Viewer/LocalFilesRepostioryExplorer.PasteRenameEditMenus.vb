' Handles the paste, rename and edit context-menu commands of a tree that lists local repository
' and catalog folders and files. Paste reads the copied item from MenuCopy.Tag and the target from
' mvarSelectedNode.Tag, and picks a branch by their exact runtime types. It adds the item to the
' target folder, rebuilds that node's children, and moves the selection to the pasted child by
' display name through SelectNode. Rename opens in-place label editing for the four repository and
' catalog types. Edit loads a dashboard, dynamic document or static report from the selected file
' and passes it to the matching editor. mvarSelectedNode is state shared with the rest of the
' class, and paste and SelectNode move it to the new child.
Imports System.DirectoryServices
Imports GarroTix.CP3.Expressions

Imports GarroTix.CubePlayer.Viewer.SplashForm
Imports System.ServiceProcess
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.Common.Tooltips
Imports GarroTix.CubePlayer.Viewer.MDXEditor
Imports GarroTix.CubePlayer.Viewer.CaptionForm
Imports GarroTix.CubePlayer.Viewer.MessageBoxForm
Imports GarroTix.CubePlayer.Viewer.AboutForm
Imports GarroTix.CubePlayer.Viewer.LoginForm
Imports GarroTix.CubePlayer.Viewer.SaveAsForm
Imports GarroTix.CubePlayer.Viewer.DataSettingsDialog
Imports GarroTix.CubePlayer.Viewer.PerspectiveDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.CubeMemberDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.MemberPropertyDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.EditMeasureDialog
Imports GarroTix.CubePlayer.Viewer.CalculationDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.LinkDimensionDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.KPIDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.NamedsetsDefinitionDialog
Imports GarroTix.CubePlayer.Viewer.OutputWindowDialog
Imports GarroTix.CubePlayer.Viewer.SQLEditorForm
Imports GarroTix.CubePlayer.Viewer.LocalFilesRepostioryExplorer
Imports GarroTix.CubePlayer.Viewer.XMLASQLEditorForm

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class LocalFilesRepostioryExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    ''' <summary>
    ''' Does nothing unless there is a tracked selected node with a tag and a copied item in
    ''' MenuCopy.Tag. The copied object is the source and the selected node's tag is the
    ''' destination.
    ''' </summary>
    Private Sub OnMenuPaste(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPaste.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If MenuCopy.Tag Is Nothing Then Exit Sub
        Try
            ' Select Case True takes the first branch whose test is True. Copied-item types are
            ' tested first, so the later branches keyed on the selected node's type only see
            ' copied items that are not a LocalRepositoryFile, LocalRepositoryFolder or
            ' CPCatalogFile.
            Select Case True
                ' GetType(X) Is obj.GetType matches the exact runtime type only, so an instance of
                ' a subclass matches none of these branches.
                Case GetType(LocalRepositoryFile) Is MenuCopy.Tag.GetType
                    Select Case True
                        Case GetType(LocalRepositoryFolder) Is mvarSelectedNode.Tag.GetType
                            Dim mynewDisplayName = ""
                            Try
                                Dim mySelectedFolder As LocalRepositoryFolder = mvarSelectedNode.Tag
                                Dim mylocalRepositoryFile As LocalRepositoryFile = MenuCopy.Tag
                                If mySelectedFolder Is Nothing Then Exit Sub
                                If mylocalRepositoryFile Is Nothing Then Exit Sub

                                ' A True result means the item was added. mynewDisplayName is then
                                ' used as the label to search for among the rebuilt children.
                                If mySelectedFolder.AddItem(mylocalRepositoryFile, mynewDisplayName) = True Then
                                    ' The folder's cached file list and the node's children are
                                    ' cleared before AddFolders and AddFiles, so the rebuild
                                    ' starts empty and does not add a second set of child nodes
                                    ' next to the old ones.
                                    mySelectedFolder.LocalRepositoryFiles.Clear()
                                    mvarSelectedNode.Nodes.Clear()
                                    AddFolders(mvarSelectedNode)
                                    AddFiles(mvarSelectedNode)
                                    ' The event args carry the target node and the new display
                                    ' name as its Label into OnMenuRefresh.
                                    Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewDisplayName)
                                    OnMenuRefresh(TreeViewControl, e1)
                                    Dim myParentNode As TreeNode = mvarSelectedNode
                                    ' SelectNode searches the rebuilt children of the target for
                                    ' the new name, moves the tree selection and mvarSelectedNode
                                    ' to that child, and refreshes again.
                                    SelectNode(myParentNode, mynewDisplayName)
                                    mvarSelectedNode.Expand()
                                Else
                                    mySelectedFolder.AddItem(mylocalRepositoryFile, Nothing)
                                End If

                            Catch ex As Exception
                                Dim mstring = ""
                                mstring = ex.Message

                                ' Exceptions from adding or rebuilding are shown to the user as a
                                ' warning here, so they do not reach the outer handler.
                                MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Try
                        Case GetType(CPCatalogFolder) Is mvarSelectedNode.Tag.GetType
                            Dim mynewDisplayName = ""
                            Try
                                Dim mySelectedFolder As CPCatalogFolder = mvarSelectedNode.Tag
                                Dim mylocalRepositoryFile As LocalRepositoryFile = MenuCopy.Tag
                                If mySelectedFolder Is Nothing Then Exit Sub
                                If mylocalRepositoryFile Is Nothing Then Exit Sub

                                ' For a catalog folder target, only the CPCatalogFiles cache is
                                ' cleared, because a single file was added.
                                If mySelectedFolder.AddItem(mylocalRepositoryFile, mynewDisplayName) = True Then
                                    mySelectedFolder.CPCatalogFiles.Clear()
                                    mvarSelectedNode.Nodes.Clear()
                                    AddFolders(mvarSelectedNode)
                                    AddFiles(mvarSelectedNode)
                                    Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewDisplayName)
                                    OnMenuRefresh(TreeViewControl, e1)
                                    Dim myParentNode As TreeNode = mvarSelectedNode
                                    SelectNode(myParentNode, mynewDisplayName)
                                    mvarSelectedNode.Expand()
                                End If

                            Catch ex As Exception
                                Dim mstring = ""
                                mstring = ex.Message

                                MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Try


                    End Select
                Case GetType(LocalRepositoryFolder) Is MenuCopy.Tag.GetType
                    Select Case True
                        Case GetType(LocalRepositoryFolder) Is mvarSelectedNode.Tag.GetType
                            Dim mynewDisplayName As String = ""
                            Try
                                Dim mySelectedFolder As LocalRepositoryFolder = mvarSelectedNode.Tag
                                Dim mylocalRepositoryFolder As LocalRepositoryFolder = MenuCopy.Tag
                                If mySelectedFolder Is Nothing Then Exit Sub
                                If mylocalRepositoryFolder Is Nothing Then Exit Sub

                                ' Pasting a folder can add both a subfolder and files beneath it,
                                ' so both cached lists are cleared before the rebuild.
                                If mySelectedFolder.AddItem(mylocalRepositoryFolder, mynewDisplayName) = True Then
                                    mySelectedFolder.LocalRepositoryFolders.Clear()
                                    mySelectedFolder.LocalRepositoryFiles.Clear()
                                    mvarSelectedNode.Nodes.Clear()
                                    AddFolders(mvarSelectedNode)
                                    AddFiles(mvarSelectedNode)
                                    Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewDisplayName)
                                    OnMenuRefresh(TreeViewControl, e1)
                                    Dim myParentNode As TreeNode = mvarSelectedNode
                                    SelectNode(myParentNode, mynewDisplayName)
                                    mvarSelectedNode.Expand()
                                End If

                            Catch ex As Exception
                                Dim mstring = ""
                                mstring = ex.Message

                                MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Try

                        Case GetType(CPCatalogFolder) Is mvarSelectedNode.Tag.GetType
                            Dim mynewDisplayName = ""
                            Try
                                Dim mySelectedFolder As CPCatalogFolder = mvarSelectedNode.Tag
                                Dim mylocalRepositoryFolder As LocalRepositoryFolder = MenuCopy.Tag
                                If mySelectedFolder Is Nothing Then Exit Sub
                                If mylocalRepositoryFolder Is Nothing Then Exit Sub

                                If mySelectedFolder.AddItem(mylocalRepositoryFolder, mynewDisplayName) = True Then
                                    ' Same as the local folder case: both the file and folder
                                    ' caches of the catalog folder are dropped before the children
                                    ' are rebuilt.
                                    mySelectedFolder.CPCatalogFiles.Clear()
                                    mySelectedFolder.CPCatalogFolders.Clear()
                                    mvarSelectedNode.Nodes.Clear()
                                    AddFolders(mvarSelectedNode)
                                    AddFiles(mvarSelectedNode)
                                    Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewDisplayName)
                                    OnMenuRefresh(TreeViewControl, e1)
                                    Dim myParentNode As TreeNode = mvarSelectedNode
                                    SelectNode(myParentNode, mynewDisplayName)
                                    mvarSelectedNode.Expand()
                                End If

                            Catch ex As Exception
                                Dim mstring = ""
                                mstring = ex.Message

                                MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End Try


                    End Select
                ' A catalog file is copied by its Location path rather than through AddItem. This
                ' branch has no inner Try, so a failure here goes to the outer handler instead of
                ' a message box.
                Case GetType(CPCatalogFile) Is MenuCopy.Tag.GetType
                    Dim mycopyitem As LocalRepositoryFile

                    Dim mynewDisplayName = CType(Nothing, String)
                    Dim mySelectedFolder As ILocation = MenuCopy.Tag
                    Dim mytarget As ILocation = mvarSelectedNode.Tag

                    If mytarget Is Nothing Then Exit Sub
                    If mySelectedFolder Is Nothing Then Exit Sub
                    ' TypeOf also accepts subclasses of LocalRepositoryFolder, unlike the exact
                    ' GetType checks used elsewhere. Any other target goes to the path-based copy
                    ' below.
                    If TypeOf (mytarget) Is LocalRepositoryFolder Then
                        Dim mvartargetFolder As LocalRepositoryFolder = CType(mytarget, LocalRepositoryFolder)
                        ' CopyItem returns the new LocalRepositoryFile, or Nothing.
                        mycopyitem = LocalRepositoryFile.CopyItem(mySelectedFolder.Location, mytarget.Location)
                        If mycopyitem Is Nothing = False Then
                            ' The copy's display name is kept so the loop below can find and
                            ' select its node after the rebuild.
                            mynewDisplayName = mycopyitem.DisplayName
                            mvartargetFolder.LocalRepositoryFiles.Clear()
                            mvarSelectedNode.Nodes.Clear()
                            AddFolders(mvarSelectedNode)
                            AddFiles(mvarSelectedNode)
                            mvarSelectedNode.Expand()
                        Else
                            mvartargetFolder.AddItem(mycopyitem, Nothing)
                        End If

                    Else
                        ' The returned path is cut down to a bare name. For example,
                        ' "C:\Repo\Sales\Report.v2.xml" splits on backslashes to "Report.v2.xml",
                        ' and the text before the last dot gives "Report.v2".
                        Dim mystring As String = LocalRepositoryFile.Copy(mySelectedFolder.Location, mytarget.Location)
                        Dim mystringarray() As String = mystring.Split("\"c)
                        mynewDisplayName = mystringarray(mystringarray.Length - 1)
                        ' If the file name has no dot, LastIndexOf returns -1 and Substring(0, -1)
                        ' throws. The outer handler catches that.
                        mynewDisplayName = mynewDisplayName.Substring(0, mynewDisplayName.LastIndexOf("."c))

                        ' For a non-local target the node's children are not rebuilt here. Only a
                        ' refresh is requested.
                        OnMenuRefresh(Me, System.EventArgs.Empty)

                    End If

                    ' Selects the first child whose Text equals the new name. If none matches, the
                    ' selection stays on the target folder.
                    For Each childnode As TreeNode In mvarSelectedNode.Nodes
                        If childnode.Text = mynewDisplayName Then
                            ' Before the selection moves, the old node's colours are reset to the
                            ' tree's own colours, clearing any highlight on it.
                            mvarSelectedNode.BackColor = TreeViewControl.BackColor
                            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                            mvarSelectedNode = Nothing
                            TreeViewControl.SelectedNode = childnode
                            ' mvarSelectedNode now points at the pasted child, so later menu
                            ' commands act on it.
                            mvarSelectedNode = childnode
                            Exit For
                        End If
                    Next

                ' Reached only when the copied item is none of the three types tested above. From
                ' here on, branching is by the target node's type.
                Case GetType(CPCatalogFolder) Is mvarSelectedNode.Tag.GetType
                    Dim mySelectedFolder As CPCatalogFolder = mvarSelectedNode.Tag
                    If (GetType(CPCatalogFile) Is MenuCopy.Tag.GetType) = True Then

                        Dim mytarget As CPCatalogFile = MenuCopy.Tag
                        If mySelectedFolder Is Nothing Then Exit Sub


                        If mytarget Is Nothing Then Exit Sub
                        Dim mynewdisplayname = ""
                        Try

                            If mySelectedFolder.AddItem(mytarget, mynewdisplayname) = True Then
                                mySelectedFolder.CPCatalogFiles.Clear()
                                mvarSelectedNode.Nodes.Clear()
                                AddFolders(mvarSelectedNode)
                                AddFiles(mvarSelectedNode)
                                Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewdisplayname)
                                OnMenuRefresh(TreeViewControl, e1)
                                Dim myParentNode As TreeNode = mvarSelectedNode
                                SelectNode(myParentNode, mynewdisplayname)

                                mvarSelectedNode.Expand()
                            End If
                        Catch ex As Exception

                            Dim mstring = ""
                            mstring = ex.Message

                            MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End Try

                    ElseIf MenuCopy.Tag.GetType Is GetType(CPCatalogFolder) Then

                        Dim mytarget As CPCatalogFolder = MenuCopy.Tag
                        If mySelectedFolder Is Nothing Then Exit Sub

                        If mytarget Is Nothing Then Exit Sub


                        Dim mynewDisplayName = ""
                        Try
                            If mySelectedFolder.AddItem(mytarget, mynewDisplayName) = True Then
                                mySelectedFolder.CPCatalogFiles.Clear()
                                mySelectedFolder.CPCatalogFolders.Clear()
                                mvarSelectedNode.Nodes.Clear()
                                AddFolders(mvarSelectedNode)
                                AddFiles(mvarSelectedNode)
                                Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewDisplayName)
                                OnMenuRefresh(TreeViewControl, e1)
                                Dim myParentNode As TreeNode = mvarSelectedNode
                                SelectNode(myParentNode, mynewDisplayName)

                                mvarSelectedNode.Expand()
                            End If
                        Catch ex As Exception
                            Dim mstring = ""
                            mstring = ex.Message

                            MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End Try

                        ' Control.Refresh invalidates the control and redraws it at once.
                        Me.Refresh()
                    End If

                ' The copied tag is converted to CPCatalogFolder before the inner Try. A tag of
                ' any other type makes that conversion throw, and the outer handler catches it.
                Case GetType(LocalRepositoryFolder) Is mvarSelectedNode.Tag.GetType

                    Dim mySelectedFolder As LocalRepositoryFolder = mvarSelectedNode.Tag
                    Dim mytarget As CPCatalogFolder = MenuCopy.Tag
                    If mySelectedFolder Is Nothing Then Exit Sub


                    If mytarget Is Nothing Then Exit Sub
                    Dim mynewdisplayname = ""
                    Try

                        ' No Expand call follows in this branch. SelectNode still expands
                        ' mvarSelectedNode at its end.
                        If mySelectedFolder.AddItem(mytarget, mynewdisplayname) = True Then
                            mySelectedFolder.LocalRepositoryFolders.Clear()
                            mySelectedFolder.LocalRepositoryFiles.Clear()
                            mvarSelectedNode.Nodes.Clear()
                            AddFolders(mvarSelectedNode)
                            AddFiles(mvarSelectedNode)
                            Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewdisplayname)
                            OnMenuRefresh(TreeViewControl, e1)
                            Dim myParentNode As TreeNode = mvarSelectedNode
                            SelectNode(myParentNode, mynewdisplayname)
                        End If
                    Catch ex As Exception
                        Dim mstring = ""
                        mstring = ex.Message
                        MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try

                Case GetType(CPCatalogFolder) Is MenuCopy.Tag.GetType
                    ' A catalog folder can only be pasted here into a catalog folder target. Any
                    ' other selected type ends the command.
                    If mvarSelectedNode.Tag.GetType IsNot GetType(CPCatalogFolder) Then
                        Exit Sub
                    End If
                    Dim mySelectedFolder As CPCatalogFolder = mvarSelectedNode.Tag
                    Dim mytarget As CPCatalogFolder = MenuCopy.Tag
                    If mySelectedFolder Is Nothing Then Exit Sub


                    If mytarget Is Nothing Then Exit Sub

                    Dim mynewDisplayName = ""
                    Try

                        If mySelectedFolder.AddItem(mytarget, mynewDisplayName) = True Then
                            mySelectedFolder.CPCatalogFiles.Clear()
                            mySelectedFolder.CPCatalogFolders.Clear()
                            mvarSelectedNode.Nodes.Clear()
                            AddFolders(mvarSelectedNode)
                            AddFiles(mvarSelectedNode)
                            Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, mynewDisplayName)
                            OnMenuRefresh(TreeViewControl, e1)
                            Dim myParentNode As TreeNode = mvarSelectedNode
                            SelectNode(myParentNode, mynewDisplayName)


                            mvarSelectedNode.Expand()
                        End If
                    Catch ex As Exception
                        Dim mstring = ""
                        mstring = ex.Message

                        MessageBox.Show(mstring, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try

            End Select
            ' Resets the main form's cursor on the normal path. The reset below also covers the
            ' path through the outer Catch.
            FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' Exceptions that escape the branches' own handlers, such as failed tag conversions
            ' and the path-based copy, are passed to Ostalo.E.
            Ostalo.E(ex)
        End Try
        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Moves the tree selection and mvarSelectedNode to the child of parentNode labelled newName,
    ''' then refreshes with that name and expands the tracked node. It expects
    ''' TreeViewControl.SelectedNode to be set.
    ''' </summary>
    Public Sub SelectNode(ByVal parentNode As TreeNode, newName As String)
        Dim mySelectedNode As TreeNode = Nothing
        If parentNode.Nodes IsNot Nothing Then
            ' Matching uses the node Text, and the first equal child wins. If two siblings share a
            ' label, the earlier one is selected.
            For Each childnode As TreeNode In parentNode.Nodes
                If childnode.Text = newName Then
                    mySelectedNode = childnode
                    Exit For
                End If
            Next
        End If
        ' The currently selected node is set back to white and black before the selection changes.
        TreeViewControl.SelectedNode.BackColor = Color.White
        TreeViewControl.SelectedNode.ForeColor = Color.Black

        ' When no child matches, the selection and mvarSelectedNode stay as they were, and the
        ' refresh and Expand below act on the old node.
        If mySelectedNode Is Nothing = False Then
            TreeViewControl.SelectedNode = Nothing
            TreeViewControl.SelectedNode = mySelectedNode
            mvarSelectedNode = mySelectedNode
        End If
        ' Callers in OnMenuPaste have already called OnMenuRefresh, so on that path the refresh
        ' runs twice: once with the parent node and once with the found child.
        Dim e1 As System.Windows.Forms.NodeLabelEditEventArgs = New NodeLabelEditEventArgs(mvarSelectedNode, newName)
        OnMenuRefresh(TreeViewControl, e1)
        ' After a match, this expands the pasted item's node, not its parent.
        mvarSelectedNode.Expand()

        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Starts in-place renaming of the selected tree node for the four repository and catalog
    ''' types. WinForms then delivers the edited label through the tree's label-edit events.
    ''' </summary>
    Public Sub OnMenuRename(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        Select Case True
            Case GetType(LocalRepositoryFolder) Is mvarSelectedNode.Tag.GetType
                ' TreeNode.BeginEdit throws unless the owning TreeView has LabelEdit set to True,
                ' so the flag is set first.
                TreeViewControl.LabelEdit = True
                ' Calling BeginEdit again while a node is already being edited is skipped. Note
                ' that the node edited is TreeViewControl.SelectedNode, not mvarSelectedNode.
                If TreeViewControl.SelectedNode.IsEditing = False Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If
            Case GetType(LocalRepositoryFile) Is mvarSelectedNode.Tag.GetType
                TreeViewControl.LabelEdit = True
                If TreeViewControl.SelectedNode.IsEditing = False Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If
            Case GetType(CPCatalogFolder) Is mvarSelectedNode.Tag.GetType
                TreeViewControl.LabelEdit = True
                If TreeViewControl.SelectedNode.IsEditing = False Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If
            Case GetType(CPCatalogFile) Is mvarSelectedNode.Tag.GetType
                TreeViewControl.LabelEdit = True
                If TreeViewControl.SelectedNode.IsEditing = False Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If
            ' For any other tag type, in-place editing is switched off and the method returns
            ' before the cursor reset.
            Case Else
                TreeViewControl.LabelEdit = False
                Return
        End Select

        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Works on TreeViewControl.SelectedNode rather than mvarSelectedNode. It branches first on the
    ''' exact tag type and then on the file type. File types not listed here do nothing.
    ''' </summary>
    Public Sub OnMenuEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEdit.Click
        If TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        Dim myservername As String = ""
        Dim mydatabaseName As String = ""
        Dim myCubeName As String = ""
        Select Case True
            Case GetType(LocalRepositoryFile) Is TreeViewControl.SelectedNode.Tag.GetType
                Dim mylocalRepositoryFile As LocalRepositoryFile = TreeViewControl.SelectedNode.Tag
                If mylocalRepositoryFile Is Nothing Then Exit Sub

                Select Case mylocalRepositoryFile.FileType
                    Case LocalRepositoryFileEnum.Dashboard
                        ' The dashboard is loaded through the dashboard explorer on the main
                        ' form's project explorer. A Nothing result ends the command before the
                        ' editor is opened.
                        Dim mydashboard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = _
                         CType(FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashboardfromLRF _
                         (mylocalRepositoryFile, False), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
                        If mydashboard Is Nothing Then Exit Sub
                        EditDashboard(mydashboard)
                    Case LocalRepositoryFileEnum.DynamicDocument


                        ' The dynamic document is loaded as a Solution from the same file and
                        ' handed to EditDynamicDocument.
                        Dim mysolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = _
                         CType(FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.GetSolutionFromLRF(mylocalRepositoryFile, False), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                        EditDynamicDocument(mysolution)

                    Case LocalRepositoryFileEnum.StaticReport
                        Dim mystaticreport As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel = Nothing
                        ' Static reports from the local repository are loaded with
                        ' GetStaticReportFromLRF. The EditStaticReport overload below uses
                        ' GetStaticReportFromLRF_DropOnEditor instead.
                        Dim mySR As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport = _
                            CType(FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF(mylocalRepositoryFile), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)
                        EditStaticReport(mySR)
                End Select
            Case GetType(CPCatalogFile) Is TreeViewControl.SelectedNode.Tag.GetType
                Dim myfile As CPCatalogFile = TreeViewControl.SelectedNode.Tag
                If myfile Is Nothing Then Exit Sub
                Select Case myfile.FileType
                    Case CPCatalogObjectTypeEnum.Dashboard
                        Dim mydashboard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = _
                         CType(FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.GetDashboardfromCatalogFile(myfile, False), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
                        If mydashboard Is Nothing Then Exit Sub
                        EditDashboard(mydashboard)
                    Case CPCatalogObjectTypeEnum.Solution


                        Dim mysolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution = _
                         CType(FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.GetSolutionFromCatalogFile(myfile, False), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)

                        EditDynamicDocument(mysolution)
                    Case CPCatalogObjectTypeEnum.StaticReport
                        Dim mystaticreport As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel = Nothing

                        ' A catalog static report is opened from its DisplayFile path. An empty
                        ' path ends the command.
                        Dim mypath = myfile.DisplayFile
                        If String.IsNullOrEmpty(mypath) Then Exit Sub
                        Dim mytrgfile As New System.IO.FileInfo(mypath)
                        If mytrgfile Is Nothing Then Exit Sub
                        Dim mylocfile As New LocalRepositoryFile(mytrgfile)
                        ' The path is wrapped in a LocalRepositoryFile and sent to the main form's
                        ' LFRepostioryExplorer instance, so it takes the same route as a local
                        ' report.
                        FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.EditStaticReport(mylocfile)
                End Select
        End Select
        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Opens a local repository file as a static report by loading it with
    ''' GetStaticReportFromLRF_DropOnEditor and passing the result to the StaticReport overload of
    ''' EditStaticReport.
    ''' </summary>
    Public Sub EditStaticReport(ByVal myreport As LocalRepositoryFile)

        If myreport Is Nothing Then Exit Sub
        Dim myservername As String = ""
        Dim mydatabaseName As String = ""
        Dim myCubeName As String = ""

        Select Case True
            ' The match is on exact type, so a subclass instance, or a file whose FileType is not
            ' StaticReport, only resets the cursor.
            Case GetType(LocalRepositoryFile) Is myreport.GetType
                Dim mylocalRepositoryFile As LocalRepositoryFile = myreport
                If mylocalRepositoryFile Is Nothing Then Exit Sub

                Select Case mylocalRepositoryFile.FileType
                    Case LocalRepositoryFileEnum.StaticReport
                        Dim mystaticreport As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel = Nothing
                        Dim mySR As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport = _
                           CType(FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.GetStaticReportFromLRF_DropOnEditor(mylocalRepositoryFile), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)
                        EditStaticReport(mySR)
                End Select
        End Select
        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Lets the user pick one query panel from the dashboard, checks that its cube can be reached,
    ''' and opens that panel's MDX command in the workspace editor.
    ''' </summary>
    Public Sub EditDashboard(ByVal mysolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
        Dim myservername As String = ""
        Dim mydatabaseName As String = ""
        Dim myCubeName As String = ""
        Dim mycubeobject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Dim myresult As Object = CType(Nothing, Object)

        ' The picker dialog is initialised with the dashboard's ItemName and the dashboard itself,
        ' and is shown modally with the main form as owner.
        Dim frm As New DialogSelectSingleQuery

        frm.InitialiseControlState(mysolution.ItemName, mysolution)
        frm.ShowDialog(FormMain.MainForm)
        If frm.DialogOk = True Then
            ' SelectedObject is read only when the dialog reports DialogOk. On cancel, myresult
            ' stays Nothing and the method ends below.
            myresult = frm.SelectedObject
        End If

        ' The dialog is detached from the main form's owned forms and disposed before its result
        ' is used. myresult already holds the selected object.
        FormMain.MainForm.RemoveOwnedForm(frm)
        frm.Dispose()
        frm = Nothing

        If myresult Is Nothing Then Exit Sub
        ' Only an object whose exact type is QueryDashBoardPanel continues. Any other selection
        ' ends the method.
        If GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel) IsNot myresult.GetType Then Exit Sub
        Dim myqrv = CType(myresult, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
        myservername = myqrv.ServerName
        mydatabaseName = myqrv.DatabaseName
        myCubeName = myqrv.CubeName
        ' The status bar shows the panel's server, database and cube while the Cube property is
        ' read, then is switched off.
        FormMain.MainForm.StatusbarSetPanelStatusActive(myservername, mydatabaseName, myCubeName)
        mycubeobject = myqrv.Cube
        FormMain.MainForm.StatusBarSetPanelStatusOFF()
        If mycubeobject Is Nothing Then
            ' A Nothing cube is reported with the same server, database and cube names, and the
            ' editor is not opened.
            FormMain.MainForm.ErrorCanNotConnect(myservername, mydatabaseName, myCubeName)
            Exit Sub
        End If
        ' The workspace explorer receives both the panel and its MdxCommand text to edit.
        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(myqrv, myqrv.MdxCommand)

        FormMain.MainForm.Cursor = System.Windows.Forms.Cursors.Default

    End Sub


End Class
End Namespace
