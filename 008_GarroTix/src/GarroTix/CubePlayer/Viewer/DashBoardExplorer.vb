' Shows the solution's dashboards as a tree of dashboard, Groups header, groups, Panels header and
' panels, and carries out its context-menu commands. Imports copy a source file into the workspace
' dashboard folder under a name that no file or listed dashboard uses, load the copy, add it to
' TempQueryDashBoards, then add a node and may open it through ExecuteItem. Saving writes the
' selected dashboard to a chosen file and then registers it or passes it to the local repository
' explorer. Searches share mvarFindNode: callers set FindNode to Nothing, call FindTreeNode, then
' read FindNode. Mouse-down sets the selection and the menu state the handlers use.
Option Strict On
Option Explicit On 

Imports GarroTix.Compatibility
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Licensing
Imports GarroTix.Strings.XMLNodeNames
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.DockingManager
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Handlers tell node kinds apart by the exact run-time type of TreeNode.Tag, compared with GetType
''' Is. The kinds are QueryDashBoard, QueryDashBoardGroups, QueryDashBoardGroup,
''' QueryDashBoardPanels and QueryDashBoardPanel, so a tag of a derived type matches none of the
''' cases. Untagged nodes, such as a Groups header whose dashboard has no group collection, are
''' never selected by mouse-down.
''' </summary>
Public Class DashBoardExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    ''' <summary>
    ''' Names the folder under the solution directory that holds the working copies of imported
    ''' dashboards. CreateDashBoardDirectory also builds the same path from a literal, so both must
    ''' name the same folder.
    ''' </summary>
    Private Const WORKSPACE_DASHBOARD_FOLDER As String = "Workspace.Dashboards"

    ''' <summary>
    ''' Result slot shared by FindTreeNode and FindTreeNodeByName. While it holds a node, every
    ''' search returns at once, so it must be set to Nothing (through FindNode) before each search.
    ''' </summary>
    Private mvarFindNode As TreeNode
    ''' <summary>
    ''' Full path of the workspace dashboard folder. It is an empty string until
    ''' CreateDashBoardDirectory or the first read of WorkspaceDashBoardDirectory fills it.
    ''' </summary>
    Private mvarWorkspaceDashBoardDirectory As String
    ''' <summary>
    ''' Kept as a field, unlike the other separators, which are created inline when the popup menu
    ''' is built; it sits just above the Open With item.
    ''' </summary>
    Private MenuOpenWith_Separator As New System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' mvarSelectedNode comes from the base class; the selection and the search result both start
    ''' empty, and the workspace folder path starts unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        mvarSelectedNode = Nothing
        mvarFindNode = Nothing
        mvarWorkspaceDashBoardDirectory = ""
        ' Dashboards are root nodes; with root lines off, no lines or expand glyphs are drawn in
        ' front of them.
        Me.TreeViewControl.ShowRootLines = False
        ' The tooltip helper is bound to the tree's window handle, and reading Handle creates that
        ' handle here if it does not exist yet. Mouse-move and mouse-down later only change the
        ' tooltip text, and mouse-move reads mvarTooltip without a null check, relying on this
        ' assignment.
        mvarTooltip = New GarroTix.Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", True, 1000, True, Color.FromArgb(193, 219, 255), Color.Black)

    End Sub

    ''' <summary>
    ''' Replaces the English captions set by InitialiseControlState with localized resource strings,
    ''' putting a keyboard hint in front where there is one; for example, the Delete item reads "Del
    ''' - " followed by the localized delete text. It writes into the item instances present at call
    ''' time. InitialiseControlState replaces those instances, so captions set before it runs are
    ''' lost.
    ''' </summary>
    Friend Sub ResetLocalization()
        Me.MenuExecuteItem.Text = "F5 - " + My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
        Me.MenuNewDashboardGroup.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_GROUP
        Me.MenuNewDashboardPanel.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_PANEL
        Me.MenuDelete.Text = "Del - " + My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        Me.MenuRename.Text = "F3 - " + My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_RENAME
        Me.MenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
        Me.MenuExport.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_CATALOG
        Me.MenuExportToMaster.Text = My.Resources.CubePlayerLocalization.MENU_EXPORT_TO_MASTER_CATALOG
        Me.MenuMoveToLR.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_TO_LOCAL_REPOSITORY
        Me.MenuOpenWith.Text = My.Resources.CubePlayerLocalization.Z00127_OPEN_WITH
        Me.MenuBrowse.Text = My.Resources.CubePlayerLocalization.Z00128_BROWSE
        Me.MenuEdit.Text = "F3 - " + My.Resources.CubePlayerLocalization.MENU_VIEW_EDITOR
    End Sub

    ''' <summary>
    ''' Builds the context menu and fills the tree, reading images and the solution client from
    ''' FormMain.MainForm, so the main form and its SolutionClient must exist when it runs. The
    ''' popup menu is not cleared first, so this has to run only once per control; a second call
    ''' appends another full set of items and separators.
    ''' </summary>
    Friend Sub InitialiseControlState()
        ' The menu fields appear in Handles clauses, so they are WithEvents fields. Assigning new
        ' items moves the Click handlers below onto these instances, and the old instances lose
        ' them.
        Me.MenuExecuteItem = New ToolStripMenuItem("Run")
        Me.MenuNewDashboardGroup = New ToolStripMenuItem("New Group")
        Me.MenuNewDashboardPanel = New ToolStripMenuItem("New Panel")
        Me.MenuDelete = New ToolStripMenuItem("Delete")
        Me.MenuRename = New ToolStripMenuItem("Rename")
        Me.MenuProperties = New ToolStripMenuItem("Properties...")
        Me.MenuExport = New ToolStripMenuItem("Export to Catalog...")
        Me.MenuExportToMaster = New ToolStripMenuItem("Export to Master Catalog...")
        Me.MenuMoveToLR = New ToolStripMenuItem("Move to Local Repository...")
        Me.MenuEdit = New ToolStripMenuItem("Edit...")
        Me.MenuOpenWith = New ToolStripMenuItem("OpenWith ...")
        Me.MenuBrowse = New ToolStripMenuItem("Browse...")

        ' Images are picked by position in FormMain.MainForm.ImageList16. The new-group and
        ' new-panel items use the same positions, 107 and 108, as group and panel nodes, and both
        ' export items share one image. Edit, Open With and Browse get no image.
        Me.MenuExecuteItem.Image = FormMain.MainForm.ImageList16.Images(106)
        Me.MenuNewDashboardGroup.Image = FormMain.MainForm.ImageList16.Images(107)
        Me.MenuNewDashboardPanel.Image = FormMain.MainForm.ImageList16.Images(108)
        Me.MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        Me.MenuRename.Image = FormMain.MainForm.ImageList16.Images(33)
        Me.MenuProperties.Image = FormMain.MainForm.ImageList16.Images(30)
        Me.MenuExport.Image = FormMain.MainForm.ImageList16.Images(174)
        Me.MenuExportToMaster.Image = FormMain.MainForm.ImageList16.Images(174)
        Me.MenuMoveToLR.Image = FormMain.MainForm.ImageList16.Images(164)

        ' The order is: run; the two exports, move and edit, each after a separator; the
        ' new-group, new-panel, rename and delete block; properties; and finally Open With and
        ' Browse after the kept separator. Mouse-down switches items on and off through the
        ' fields, not by position, so reordering these lines changes only the layout.
        Me.PopupMenu.Items.Add(Me.MenuExecuteItem)
        Me.PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.MenuExport)
        Me.PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.MenuExportToMaster)
        Me.PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.MenuMoveToLR)
        Me.PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.MenuEdit)
        Me.PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.MenuNewDashboardGroup)
        Me.PopupMenu.Items.Add(Me.MenuNewDashboardPanel)
        Me.PopupMenu.Items.Add(Me.MenuRename)
        Me.PopupMenu.Items.Add(Me.MenuDelete)
        Me.PopupMenu.Items.Add(New Windows.Forms.ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.MenuProperties)
        Me.PopupMenu.Items.Add(Me.MenuOpenWith_Separator)
        Me.PopupMenu.Items.Add(Me.MenuOpenWith)
        Me.PopupMenu.Items.Add(Me.MenuBrowse)

        ' Set before any node is added, since node ImageIndex values such as 114, 107 and 108
        ' index into this list.
        Me.TreeViewControl.ImageList = FormMain.MainForm.ImageList16
        ' The tree starts with one node per registered dashboard; temporary dashboards are not
        ' included.
        AddQueryDashBoards()
    End Sub

    ''' <summary>
    ''' Deletes the workspace dashboard folder with everything in it, creates it again empty, then
    ''' caches its path, so working copies made by the import methods are lost. Nothing happens when
    ''' the workspace explorer has no solution directory. Any exception is caught and ignored,
    ''' leaving the cached path as it was.
    ''' </summary>
    Friend Sub CreateDashBoardDirectory()

        Try

            If Not FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory Is Nothing Then
                Dim workDirectory As New System.IO.DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName & "\Workspace.Dashboards")
                If workDirectory.Exists Then
                    ' The delete is recursive: files and subfolders go with the folder.
                    workDirectory.Delete(True)
                End If
                ' CreateSubdirectory with the constant gives the same folder as the literal path
                ' checked above, and its returned DirectoryInfo supplies the full path.
                workDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(WORKSPACE_DASHBOARD_FOLDER)
                mvarWorkspaceDashBoardDirectory = workDirectory.FullName
            End If
        Catch excpt As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the dashboard on the selected node to a .dashboard-cfg file named in
    ''' DialogCreateFile. With Register ticked, the file is loaded back, registered with the
    ''' solution client and given a node, replacing a registered dashboard of the same name when
    ''' replacing is allowed. Without it, the file is passed to the local repository explorer.
    ''' </summary>
    Friend Sub SaveDashBoard()
        Dim IsDone As Boolean = False
        Dim DoRegister As Boolean = False
        Dim IsOverWrite As Boolean
        Dim ActiveNodeIndex As Integer
        Dim ItemFileNew As String = ""
        Dim ItemNameNew As String = ""
        Dim ItemLocationNew As String = ""
        Dim ItemDescription As String = ""
        Dim InnerXml As String = ""
        Dim ErrorMessage As String = ""

        ' Every exception, including file and XML errors, is caught at the end and shown to the
        ' user.
        Try
            ' Only a node whose tag is exactly a QueryDashBoard can be saved; group, panel and
            ' header nodes make this return silently.
            If mvarSelectedNode Is Nothing Then Return
            If mvarSelectedNode.Tag Is Nothing Then Return
            If mvarSelectedNode.Tag.GetType IsNot GetType(QueryDashBoard) Then Return

            Dim myDashBoardSelected As QueryDashBoard = CType(mvarSelectedNode.Tag, QueryDashBoard)
            ' An empty inner XML also ends the method without a message.
            InnerXml = myDashBoardSelected.GetInnerXML()
            If Not InnerXml = "" Then

                Dim myDialogCreationFile As DialogCreateFile = New DialogCreateFile()
                myDialogCreationFile.ItemName = myDashBoardSelected.ItemName
                ' RegisteredLocation is always the solution client's dashboard folder. The
                ' starting ItemLocation is the configured dashboard folder when one is set,
                ' otherwise that same client folder.
                myDialogCreationFile.RegisteredLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
                If FormMain.MainForm.CPConfiguration.DashBoardDirectory.Equals(String.Empty) Then
                    myDialogCreationFile.ItemLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
                Else
                    myDialogCreationFile.ItemLocation = FormMain.MainForm.CPConfiguration.DashBoardDirectory
                End If
                myDialogCreationFile.ItemExtension = ".dashboard-cfg"
                ' Replacing is offered by default and the value is read back after the dialog, so
                ' the user's choice decides which branch below runs.
                myDialogCreationFile.AllowReplacing = True
                myDialogCreationFile.ShowDialog()

                ' Results are copied only on OK. On any other close, IsDone stays False and the
                ' method returns right after the dialog is disposed.
                If myDialogCreationFile.DialogOk Then
                    IsDone = True
                    ItemNameNew = myDialogCreationFile.ItemName
                    ItemFileNew = myDialogCreationFile.ItemFile
                    ItemLocationNew = myDialogCreationFile.ItemLocation
                    DoRegister = myDialogCreationFile.Register
                    ItemDescription = myDialogCreationFile.ItemDescription
                    IsOverWrite = myDialogCreationFile.AllowReplacing
                End If

                myDialogCreationFile.Close()
                myDialogCreationFile.Dispose()
                myDialogCreationFile = Nothing

                If Not IsDone Then Return
                ' From here on, IsDone means the target is free to write. Each branch below sets
                ' it only when the old dashboard or file was removed, or when nothing had to be
                ' removed.
                IsDone = False
                ' Register with replace: if the registry has dashboards, the one with the new name
                ' must be returned by Item and unregister; if the registry is empty, the target
                ' file must exist and be deleted. Register without replace always proceeds.
                ' Without register, replace needs the file to exist and be deleted, and no replace
                ' always proceeds. Example: registering as Sales with replace, when Item returns
                ' Nothing for Sales but other dashboards exist, leaves IsDone False and shows the
                ' replace warning.
                If DoRegister Then
                    If IsOverWrite Then
                        If FormMain.MainForm.SolutionClient.QueryDashBoards.Count > 0 Then
                            Dim myExistingDashBoard As QueryDashBoard = FormMain.MainForm.SolutionClient.QueryDashBoards.Item(ItemNameNew)
                            If Not myExistingDashBoard Is Nothing Then
                                ' FindNode is cleared so the search below starts fresh; the node
                                ' is matched on the existing dashboard's ItemFile, ignoring case.
                                FindNode = Nothing
                                FindTreeNode(myExistingDashBoard)
                                Dim myInfo As VirtualErrorInfoBase = Nothing
                                If myExistingDashBoard.Client.UnRegisterDashBoard(myExistingDashBoard, myInfo) Then

                                    If Not FindNode Is Nothing Then
                                        ' The removed node's position is kept so the new node can
                                        ' be inserted in the same place. When nothing was
                                        ' replaced, it keeps its default 0, so the new node is
                                        ' inserted at the top of the list.
                                        ActiveNodeIndex = FindNode.Index
                                        FindNode.Remove()
                                    End If
                                    IsDone = True
                                End If

                            End If
                        Else
                            ' With an empty registry, the target file itself must exist and be
                            ' deleted; a file that is not there leaves IsDone False and ends in
                            ' the warning below.
                            If System.IO.File.Exists(ItemFileNew) Then
                                System.IO.File.Delete(ItemFileNew)
                                IsDone = True
                            End If
                        End If
                    Else
                        IsDone = True
                    End If
                Else
                    ' An unregistered overwrite also needs the file to exist; otherwise the save
                    ' stops with the warning below.
                    If IsOverWrite Then
                        If System.IO.File.Exists(ItemFileNew) Then
                            System.IO.File.Delete(ItemFileNew)
                            IsDone = True
                        End If
                    Else
                        IsDone = True
                    End If
                End If

                ' Any branch that could not free the target ends here with a warning, and nothing
                ' is written.
                If Not IsDone Then
                    ErrorMessage = "Could not add the dashboard." & vbCrLf
                    ErrorMessage &= "Could not replace the dashboard."
                    MessageBox.Show(ErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                ' The file is built from scratch. It gets a declaration and a QueryDashBoard root
                ' carrying the new name, an empty location, the direction as the name DeclaredName
                ' returns, and the dialog's description. The selected dashboard's inner XML
                ' becomes the root's content.
                Dim myXmlDoc As New CubePlayerXmlDocument
                Dim xmlDeclaration As Xml.XmlDeclaration = _
                    myXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
                Dim xmlRoot As Xml.XmlElement = _
                    myXmlDoc.CreateElement("QueryDashBoard")

                xmlRoot.SetAttribute("name", ItemNameNew)
                xmlRoot.SetAttribute("location", "")
                xmlRoot.SetAttribute("Direction", DeclaredName(myDashBoardSelected.Direction))
                xmlRoot.SetAttribute("description", ItemDescription)
                myXmlDoc.AppendChild(xmlRoot)
                ' The declaration is inserted in front of the root after the root is appended,
                ' which puts it first in the document.
                myXmlDoc.InsertBefore(xmlDeclaration, xmlRoot)
                ' Setting InnerXml parses the string as element content, so malformed inner XML
                ' throws here and goes to the catch below before any file is opened.
                xmlRoot.InnerXml = InnerXml
                ' False overwrites any existing file. When saving to a TextWriter, XmlDocument
                ' writes the writer's encoding into the declaration, so the UTF-16 given above is
                ' replaced by the encoding EncodingUtility returns.
                Dim swriter As New System.IO.StreamWriter(ItemFileNew, False, EncodingUtility.GetDefaultCubePlayerEncoding())
                myXmlDoc.Save(swriter)
                If Not swriter Is Nothing Then
                    swriter.Close()
                End If

                ' Registered saves are reloaded from the file just written, so what gets
                ' registered is what is on disk. The new node is inserted at the position found
                ' above and is not opened.
                If DoRegister Then
                    Dim myDashboard As QueryDashBoard = _
                        New QueryDashBoard(FormMain.MainForm.SolutionClient, ItemFileNew)
                    ' A file that does not load as a valid dashboard stays on disk, unregistered,
                    ' and the user gets a warning.
                    If myDashboard.IsValidDocument Then
                        Dim myInfo As VirtualErrorInfoBase = Nothing
                        If FormMain.MainForm.SolutionClient.RegisterDashBoard(myDashboard, myInfo) Then
                            AddQueryDashBoard(myDashboard, False, ActiveNodeIndex)
                        Else
                            ErrorMessage = "Could not add the dashboard." & vbCrLf
                            ErrorMessage &= "Dashboard is not valid."
                            MessageBox.Show(ErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If
                    Else
                        ErrorMessage = "Could not add the dashboard." & vbCrLf
                        ErrorMessage &= "Dashboard is not valid."
                        MessageBox.Show(ErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                Else
                    ' Unregistered saves appear only in the local repository explorer; no node is
                    ' added to this tree.
                    FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(ItemFileNew)
                End If
            End If

        Catch excpt As Exception
            ' Any exception from the dialog, file access or XML is shown with its message; a file
            ' already written stays on disk.
            MessageBox.Show("Could not add the dashboard." & vbCrLf & excpt.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Saves a dashboard passed in by the caller, following the same dialog, replace and write
    ''' steps as SaveDashBoard. It differs in needing a solution client and a dashboard folder
    ''' before the dialog opens. After registering, it reveals the project explorer and appends the
    ''' new node at the end.
    ''' </summary>
    Friend Sub CreateQueryDashBoard(ByRef MyDashBoard As QueryDashBoard)
        Dim IsDone As Boolean = False
        Dim DoRegister As Boolean = False
        Dim IsOverWrite As Boolean
        Dim ActiveNodeIndex As Integer
        Dim ItemFileNew As String = ""
        Dim ItemNameNew As String = ""
        Dim ItemLocationNew As String = ""
        Dim ItemDescription As String = ""
        Dim InnerXml As String = ""
        Dim ErrorMessage As String = ""
        Try

            ' Without a solution client there is nothing to register against, so the call ends
            ' without a message.
            If FormMain.MainForm.SolutionClient Is Nothing Then Return
            ' GetDashBoardFileName returns an empty string when the client has no dashboard
            ' folder, which stops the save. The proposed name and file it yields are replaced by
            ' the dialog's results before they are used.
            ItemFileNew = GetDashBoardFileName(ItemNameNew)
            If ItemFileNew = "" Then Return
            InnerXml = MyDashBoard.GetInnerXML()
            If InnerXml = "" Then Return

            Dim myDialogCreationFile As DialogCreateFile = New DialogCreateFile()
            myDialogCreationFile.ItemName = MyDashBoard.ItemName
            myDialogCreationFile.RegisteredLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
            If FormMain.MainForm.CPConfiguration.DashBoardDirectory.Equals(String.Empty) Then
                myDialogCreationFile.ItemLocation = FormMain.MainForm.SolutionClient.DashBoardDirectory
            Else
                myDialogCreationFile.ItemLocation = FormMain.MainForm.CPConfiguration.DashBoardDirectory
            End If
            myDialogCreationFile.ItemExtension = ".dashboard-cfg"
            myDialogCreationFile.AllowReplacing = True
            myDialogCreationFile.ShowDialog()

            If myDialogCreationFile.DialogOk Then
                IsDone = True
                ItemNameNew = myDialogCreationFile.ItemName
                ItemFileNew = myDialogCreationFile.ItemFile
                ItemLocationNew = myDialogCreationFile.ItemLocation
                DoRegister = myDialogCreationFile.Register
                ItemDescription = myDialogCreationFile.ItemDescription
                IsOverWrite = myDialogCreationFile.AllowReplacing
            End If

            myDialogCreationFile.Close()
            myDialogCreationFile.Dispose()
            myDialogCreationFile = Nothing

            If Not IsDone Then Return
            IsDone = False
            If DoRegister Then
                ' The same decision table as in SaveDashBoard decides whether the target is free,
                ' with the same removal of the replaced node.
                If IsOverWrite Then
                    If FormMain.MainForm.SolutionClient.QueryDashBoards.Count > 0 Then
                        Dim myExistingDashBoard As QueryDashBoard = FormMain.MainForm.SolutionClient.QueryDashBoards.Item(ItemNameNew)
                        If Not myExistingDashBoard Is Nothing Then
                            FindNode = Nothing
                            FindTreeNode(myExistingDashBoard)
                            Dim myInfo As VirtualErrorInfoBase = Nothing
                            If myExistingDashBoard.Client.UnRegisterDashBoard(myExistingDashBoard, myInfo) Then

                                If Not FindNode Is Nothing Then
                                    ActiveNodeIndex = FindNode.Index
                                    FindNode.Remove()
                                End If
                                IsDone = True
                            End If

                        End If
                    Else
                        If System.IO.File.Exists(ItemFileNew) Then
                            System.IO.File.Delete(ItemFileNew)
                            IsDone = True
                        End If
                    End If
                Else
                    IsDone = True
                End If
            Else
                If IsOverWrite Then
                    If System.IO.File.Exists(ItemFileNew) Then
                        System.IO.File.Delete(ItemFileNew)
                        IsDone = True
                    End If
                Else
                    IsDone = True
                End If
            End If

            If Not IsDone Then
                ErrorMessage = "Could not add the dashboard." & vbCrLf
                ErrorMessage &= "Could not replace the dashboard."
                MessageBox.Show(ErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim myXmlDoc As New CubePlayerXmlDocument
            Dim xmlDeclaration As Xml.XmlDeclaration = _
                myXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim xmlRoot As Xml.XmlElement = _
                myXmlDoc.CreateElement("QueryDashBoard")

            xmlRoot.SetAttribute("name", ItemNameNew)
            xmlRoot.SetAttribute("location", "")
            xmlRoot.SetAttribute("Direction", DeclaredName(MyDashBoard.Direction))
            xmlRoot.SetAttribute("description", ItemDescription)
            myXmlDoc.AppendChild(xmlRoot)
            myXmlDoc.InsertBefore(xmlDeclaration, xmlRoot)
            ' Malformed inner XML throws here, before the file is opened, and is reported by the
            ' catch at the end.
            xmlRoot.InnerXml = InnerXml
            Dim swriter As New System.IO.StreamWriter(ItemFileNew, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            myXmlDoc.Save(swriter)
            If Not swriter Is Nothing Then
                swriter.Close()
            End If

            If DoRegister Then
                Dim myNewDashBoard As QueryDashBoard = _
                    New QueryDashBoard(FormMain.MainForm.SolutionClient, ItemFileNew)
                If myNewDashBoard.IsValidDocument Then
                    Dim myInfo As VirtualErrorInfoBase = Nothing
                    If FormMain.MainForm.SolutionClient.RegisterDashBoard(myNewDashBoard, myInfo) Then
                        ' The node is added only when the project explorer and its dashboard
                        ' explorer control exist; the explorer is first shown, brought forward and
                        ' switched to page 5 of TabMain. Otherwise the dashboard is registered but
                        ' gets no node.
                        If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                            FormMain.MainForm.DCProjectExplorer.IsHidden = False
                            FormMain.MainForm.DCProjectExplorer.BringToFront()

                            If Not FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl Is Nothing Then
                                FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5
                                ' Without an index argument, the node is appended at the end,
                                ' whatever position a replaced node had.
                                AddQueryDashBoard(myNewDashBoard, False)
                            End If

                        End If
                    Else
                        ErrorMessage = "Could not add the dashboard." & vbCrLf
                        ErrorMessage &= "Dashboard is not valid."
                        MessageBox.Show(ErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                Else
                    ErrorMessage = "Could not add the dashboard." & vbCrLf
                    ErrorMessage &= "Dashboard is not valid."
                    MessageBox.Show(ErrorMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
            Else
                ' Unregistered saves go to the local repository explorer only.
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(ItemFileNew)
            End If
        Catch excpt As Exception
            MessageBox.Show("Could not add the dashboard." & vbCrLf & excpt.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Imports a local repository file as a read-only copy: the file is copied into the workspace
    ''' dashboard folder, loaded, marked DashBoardStatic and added to the temporary dashboard list.
    ''' The dashboard is returned only when the project explorer exists. Every failure returns
    ''' Nothing, and so does a missing explorer, although in that case the dashboard has already
    ''' joined TempQueryDashBoards.
    ''' </summary>
    Friend Function GetDashboardfromLRF(ByVal MyRepositoryFile As LocalRepositoryFile, _
        ByVal MyShowInTree As Boolean) As QueryDashBoard

        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing
        MyReportName = MyRepositoryFile.DisplayName
        If MyReportName = "" Then Return Nothing
        MyReportFullFileName = MyRepositoryFile.DisplayFile
        ' GetWorkingFileName skips every candidate that is taken on disk or by a temporary or
        ' registered dashboard, and it may append a suffix to MyReportName through its ByRef
        ' argument. For example, with Sales already listed, MyReportName becomes Sales_1 and the
        ' path ends in Sales_1 plus the extension.
        MyWorkReportFullFileName = GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, MyRepositoryFile.Extension)
        If MyWorkReportFullFileName = "" Then Return Nothing
        ' A second check against the chosen path; a clash warns and returns without copying.
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "DashBoard by this name already exists."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        ' The copy's root name attribute is rewritten to the copy's file name without its
        ' extension, so it matches the possibly suffixed MyReportName.
        CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

        Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
        If myDashBoard.IsValidDocument Then
            ' ItemOriginalName keeps the name the loaded dashboard reports, and the original
            ' location and file point at the repository file. ItemName and FriendlyName take the
            ' working name.
            myDashBoard.ItemOriginalName = myDashBoard.ItemName
            myDashBoard.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
            myDashBoard.ItemOriginalFile = MyRepositoryFile.DisplayFile

            myDashBoard.ItemName = MyReportName
            ' For DashBoardStatic, the tree's menus disable rename, new group, new panel, and
            ' deleting groups or panels, and label edits of the dashboard node are cancelled.
            myDashBoard.Type = _
                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
            myDashBoard.FriendlyName = MyReportName
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

            If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                If MyShowInTree Then
                    AddQueryDashBoard(myDashBoard)
                End If
                ' The tag remembers the source file, and OnMenuMoveToLR reads it to find the file
                ' to move for static and file dashboards. An invalid tag is simply not stored.
                Dim MyTag As New CPExistingFile(MyRepositoryFile.DisplayFile)
                If MyTag.IsValid Then
                    myDashBoard.Tag = MyTag
                End If
                Return myDashBoard
            End If
        Else
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "Dashboard is not valid."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Runs the same import as GetDashboardfromLRF, with three differences: it first checks that
    ''' the source file exists, it uses the localized exists message on a name clash, and it can
    ''' open the dashboard at once. It returns nothing.
    ''' </summary>
    Friend Sub AddLocalRepositoryDashBoard(ByVal MyRepositoryFile As LocalRepositoryFile, _
        Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyShowInTree As Boolean = True)

        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then
            Exit Sub
        End If
        MyReportName = MyRepositoryFile.DisplayName
        If MyReportName = "" Then
            Exit Sub
        End If

        MyReportFullFileName = MyRepositoryFile.DisplayFile
        ' A missing source file is reported with its full path.
        If System.IO.File.Exists(MyReportFullFileName) = False Then
            System.Windows.Forms.MessageBox.Show("File not found." & vbCrLf & MyReportFullFileName, "CubePlayer", _
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        MyWorkReportFullFileName = GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, MyRepositoryFile.Extension)
        If MyWorkReportFullFileName = "" Then
            Exit Sub
        End If
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MyMessage = My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

            Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
            If myDashBoard.IsValidDocument Then
                myDashBoard.ItemOriginalName = myDashBoard.ItemName
                myDashBoard.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
                myDashBoard.ItemOriginalFile = MyRepositoryFile.DisplayFile

                myDashBoard.ItemName = MyReportName
                myDashBoard.Type = _
                    GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                myDashBoard.FriendlyName = MyReportName
                FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

                If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                    ' When the dashboard is not opened, the project explorer is brought forward
                    ' only if it is not already hidden; a hidden explorer stays hidden.
                    If Not MyOpenItem Then
                        If Not FormMain.MainForm.DCProjectExplorer.IsHidden Then
                            FormMain.MainForm.DCProjectExplorer.IsHidden = False
                            FormMain.MainForm.DCProjectExplorer.BringToFront()
                        End If
                    End If
                    ' -1 appends the node. MyOpenItem opens a document window through ExecuteItem,
                    ' and MyShowInTree False skips the node so that only opening can happen.
                    AddQueryDashBoard(myDashBoard, MyOpenItem, -1, MyShowInTree)
                    Dim MyTag As New CPExistingFile(MyRepositoryFile.DisplayFile)
                    If MyTag.IsValid Then
                        myDashBoard.Tag = MyTag
                    End If
                End If
            Else
                MyMessage = "Could not add the dashboard." & vbCrLf
                MyMessage &= "Dashboard is not valid."
                MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Imports a repository file given as a FileInfo, in the same steps as GetDashboardfromLRF,
    ''' with the dashboard name taken from the file name.
    ''' </summary>
    Friend Function GetDashboardFromRFR(ByVal MyRepositoryFile As RepositoryFile) As QueryDashBoard
        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing
        ' The name is the file name with slashes and the extension removed; FileInfo.Name carries
        ' no directory, so the first replacement normally changes nothing. Example: Q1
        ' Sales.dashboard-cfg gives Q1 Sales. Replace removes every occurrence of the extension
        ' text, not only the last one.
        MyReportName = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.DirectoryName, "")
        MyReportName = Replace(MyReportName, "\", "")
        MyReportName = Replace(MyReportName, "/", "")
        MyReportName = Replace(MyReportName, MyRepositoryFile.FileInfo.Extension, "")
        If MyReportName = "" Then Return Nothing
        MyReportFullFileName = MyRepositoryFile.FileInfo.FullName
        MyWorkReportFullFileName = _
            GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, MyRepositoryFile.FileInfo.Extension)
        If MyWorkReportFullFileName = "" Then Return Nothing
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "DashBoard by this name already exists."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

        Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
        If myDashBoard.IsValidDocument Then
            myDashBoard.ItemOriginalName = myDashBoard.ItemName
            myDashBoard.ItemOriginalLocation = MyRepositoryFile.FileInfo.DirectoryName
            ' The original file is rebuilt from the directory and the name, which gives the file's
            ' full path.
            myDashBoard.ItemOriginalFile = MyRepositoryFile.FileInfo.DirectoryName & "\" & MyRepositoryFile.FileInfo.Name
            myDashBoard.ItemName = MyReportName
            myDashBoard.Type = _
                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
            myDashBoard.FriendlyName = MyReportName
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

            If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                ' Only an explorer that is not hidden is brought forward and switched to page 5 of
                ' TabMain.
                If Not FormMain.MainForm.DCProjectExplorer.IsHidden Then
                    FormMain.MainForm.DCProjectExplorer.IsHidden = False
                    FormMain.MainForm.DCProjectExplorer.BringToFront()
                    FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5
                End If
                AddQueryDashBoard(myDashBoard)
                Dim MyTag As New CPExistingFile(MyRepositoryFile.FileInfo)
                If MyTag.IsValid Then
                    myDashBoard.Tag = MyTag
                End If
                Return myDashBoard
            End If
        Else
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "Dashboard is not valid."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Works like GetDashboardFromRFR, except that it returns no value, always reveals the project
    ''' explorer, and passes the open and show-in-tree options on to AddQueryDashBoard.
    ''' </summary>
    Friend Sub AddRepositoryDashBoard(ByVal MyRepositoryFile As RepositoryFile, _
        Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyShowInTree As Boolean = True)

        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
        MyReportName = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.DirectoryName, "")
        MyReportName = Replace(MyReportName, "\", "")
        MyReportName = Replace(MyReportName, "/", "")
        MyReportName = Replace(MyReportName, MyRepositoryFile.FileInfo.Extension, "")
        If MyReportName = "" Then Exit Sub
        MyReportFullFileName = MyRepositoryFile.FileInfo.FullName
        MyWorkReportFullFileName = _
            GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, MyRepositoryFile.FileInfo.Extension)
        If MyWorkReportFullFileName = "" Then Exit Sub
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "DashBoard by this name already exists."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

        Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
        If myDashBoard.IsValidDocument Then
            myDashBoard.ItemOriginalName = myDashBoard.ItemName
            myDashBoard.ItemOriginalLocation = MyRepositoryFile.FileInfo.DirectoryName
            myDashBoard.ItemOriginalFile = MyRepositoryFile.FileInfo.DirectoryName & "\" & MyRepositoryFile.FileInfo.Name
            myDashBoard.ItemName = MyReportName
            myDashBoard.Type = _
                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
            myDashBoard.FriendlyName = MyReportName
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

            If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                FormMain.MainForm.DCProjectExplorer.IsHidden = False
                FormMain.MainForm.DCProjectExplorer.BringToFront()
                FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5
                AddQueryDashBoard(myDashBoard, MyOpenItem, -1, MyShowInTree)
                Dim MyTag As New CPExistingFile(MyRepositoryFile.FileInfo)
                If MyTag.IsValid Then
                    myDashBoard.Tag = MyTag
                End If
            End If
        Else
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "Dashboard is not valid."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    ''' <summary>
    ''' Builds a new dashboard from a static report. Every report group that has panels becomes a
    ''' dashboard group with one panel per report panel, and the report panels' content is pasted
    ''' into them. The result is typed DashBoardFile and added to the temporary list, then added as
    ''' a node and opened, or only opened when MyIncludeInTree is False.
    ''' </summary>
    Friend Sub AddExistingDashBoard(ByVal MyItem As QueryStaticReport, _
        Optional ByVal MyIncludeInTree As Boolean = True)
        Dim MyMessage As String = ""
        Dim MyName As String = ""
        Dim MyFullUNCPath As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then Return
        MyName = MyItem.ItemName
        If MyName = "" Then Return
        ' The working path uses the report's name and the dashboard extension; a suffix may be
        ' added to MyName if the name is taken.
        MyFullUNCPath = GetWorkingFileName(WorkspaceDashBoardDirectory, MyName, ".dashboard-cfg")
        If MyFullUNCPath = "" Then Return

        If (System.IO.File.Exists(MyFullUNCPath)) Then
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "DashBoard by this name already exists."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        Else
            ' An invalid report, a report with no groups, or one whose groups all lack panels
            ' returns without a message.
            If Not MyItem.IsValidDocument Then Return
            If MyItem.QueryStaticReportGroups Is Nothing Then Return
            If MyItem.QueryStaticReportGroups.Count <= 0 Then Return
            Dim myFlag As Boolean = False
            ' Pre-scan: at least one group must have a panel before anything is built.
            For Each pCrtGRP As QueryStaticReportGroup In MyItem.QueryStaticReportGroups
                If Not pCrtGRP.QueryStaticReportPanels Is Nothing Then
                    If pCrtGRP.QueryStaticReportPanels.Count > 0 Then
                        myFlag = True
                        Exit For
                    End If
                End If
            Next pCrtGRP
            If Not myFlag Then Return
            Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient)
            myDashBoard.Direction = MyItem.Direction
            myDashBoard.ItemName = MyName
            myDashBoard.ItemFile = MyFullUNCPath
            myDashBoard.ItemLocation = WorkspaceDashBoardDirectory
            ' Groups without panels are skipped here, so the dashboard's groups line up only with
            ' the report groups that have panels.
            For Each pCrtGRP As QueryStaticReportGroup In MyItem.QueryStaticReportGroups
                If Not pCrtGRP.QueryStaticReportPanels Is Nothing Then
                    If pCrtGRP.QueryStaticReportPanels.Count > 0 Then
                        Dim myNewGroup As New QueryDashBoardGroup(myDashBoard)
                        myNewGroup.ItemName = pCrtGRP.ItemName
                        myDashBoard.QueryDashBoardGroups.Add(myNewGroup)
                        For Each pCrtPN As QueryStaticReportPanel In pCrtGRP.QueryStaticReportPanels
                            Dim myNewPanel As New QueryDashBoardPanel(myNewGroup)
                            myNewPanel.ItemName = pCrtPN.ItemName
                            myNewGroup.QueryDashBoardPanels.Add(myNewPanel)
                        Next pCrtPN
                    End If
                End If
            Next pCrtGRP

            Try
                ' CreateXMLNode runs before any content is pasted; if the dashboard is not valid
                ' afterwards, nothing is added.
                myDashBoard.CreateXMLNode()
                If Not myDashBoard.IsValidDocument Then
                    Return
                End If
                ' Dashboard group and panel are paired by position with the source groups that
                ' have panels and with their panels.
                Dim iIndex As Integer = 0
                ' Example: report groups A (no panels), B (2 panels), C (none) and D (1 panel)
                ' give dashboard groups for B and D. For the first, the loop skips A and stops at
                ' index 1 (B). After that, iIndex is 2, so for the second the loop skips C and
                ' stops at 3 (D).
                For Each pCrtGroup As QueryDashBoardGroup In myDashBoard.QueryDashBoardGroups
                    Do While iIndex < MyItem.QueryStaticReportGroups.Count AndAlso _
                        (MyItem.QueryStaticReportGroups.Item(iIndex).QueryStaticReportPanels Is Nothing OrElse _
                        MyItem.QueryStaticReportGroups.Item(iIndex).QueryStaticReportPanels.Count <= 0)
                        iIndex = iIndex + 1
                    Loop
                    If Not pCrtGroup.QueryDashBoardPanels Is Nothing Then
                        If pCrtGroup.QueryDashBoardPanels.Count > 0 Then
                            Dim iSubIndex As Integer = 0
                            For Each pCrtPanel As QueryDashBoardPanel In pCrtGroup.QueryDashBoardPanels
                                ' Group lag is copied only when it is greater than 0 and at most
                                ' 100; otherwise the new group keeps its own value. It is assigned
                                ' once per panel, always with the same value.
                                If Not MyItem.QueryStaticReportGroups.Item(iIndex) Is Nothing Then
                                    If Not MyItem.QueryStaticReportGroups.Item(iIndex).Lag <= 0 AndAlso _
                                        Not MyItem.QueryStaticReportGroups.Item(iIndex).Lag > 100 Then
                                        pCrtGroup.Lag = MyItem.QueryStaticReportGroups.Item(iIndex).Lag
                                    End If
                                    ' iSubIndex walks the report group's panels in the same order
                                    ' the dashboard panels were created from them, so the counts
                                    ' match.
                                    If Not MyItem.QueryStaticReportGroups(iIndex).QueryStaticReportPanels(iSubIndex) Is Nothing Then
                                        If Not MyItem.QueryStaticReportGroups(iIndex).QueryStaticReportPanels(iSubIndex).Lag <= 0 AndAlso _
                                            Not MyItem.QueryStaticReportGroups(iIndex).QueryStaticReportPanels(iSubIndex).Lag > 100 Then
                                            pCrtPanel.Lag = MyItem.QueryStaticReportGroups(iIndex).QueryStaticReportPanels(iSubIndex).Lag
                                        End If
                                        ' Paste copies the report panel into the dashboard panel
                                        ' after the panel's lag has been set.
                                        pCrtPanel.Paste(MyItem.QueryStaticReportGroups(iIndex).QueryStaticReportPanels(iSubIndex), Nothing)
                                    End If
                                End If
                                iSubIndex = iSubIndex + 1
                            Next pCrtPanel
                        End If
                    End If
                    iIndex = iIndex + 1
                Next pCrtGroup

                ' The name and type are set again after pasting.
                myDashBoard.ItemName = MyName
                myDashBoard.Type = _
                    GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                myDashBoard.FriendlyName = MyName

                ' Copying the comments has its own handler, so a failure there does not stop the
                ' dashboard from being added.
                Try
                    If Not MyItem.ItemComments = "" Then
                        myDashBoard.ItemComments = MyItem.ItemComments
                    End If
                Catch excpt As Exception
                End Try

                ' Any exception in the outer block is swallowed, so a failure before this line
                ' leaves no dashboard and no message.
                FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)
                If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                    FormMain.MainForm.DCProjectExplorer.IsHidden = False
                    FormMain.MainForm.DCProjectExplorer.BringToFront()
                    FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5
                    ' With MyIncludeInTree, the node is added and the dashboard opened at once.
                    ' Otherwise only a document window is opened, with no node.
                    If MyIncludeInTree Then
                        AddQueryDashBoard(myDashBoard, True)
                    Else
                        ExecuteItem(myDashBoard, Nothing)
                    End If
                End If
            Catch excpt As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Imports a dashboard file from disk as a DashBoardFile copy, which can be opened but not
    ''' renamed or given new groups or panels from the tree. MyCheckIsHidden and the product edition
    ''' decide how the project explorer is shown. MyIncludeInTree, MyOpenItem and MyShowInTree
    ''' decide whether a node is added and the window opened.
    ''' </summary>
    Friend Sub AddExistingDashBoard(ByVal MyFileInfo As System.IO.FileInfo, _
        Optional ByVal MyIncludeInTree As Boolean = True, _
        Optional ByVal MyCheckIsHidden As Boolean = False, _
        Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyShowInTree As Boolean = True)

        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""
        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub

        ' A missing file ends the call silently. The name is the file name with slashes and the
        ' extension removed, as in GetDashboardFromRFR.
        If MyFileInfo.Exists Then
            MyReportName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyReportName = Replace(MyReportName, "\", "")
            MyReportName = Replace(MyReportName, "/", "")
            MyReportName = Replace(MyReportName, MyFileInfo.Extension, "")
        Else
            Exit Sub
        End If

        MyReportFullFileName = MyFileInfo.FullName
        If MyReportName = "" Then Exit Sub
        MyWorkReportFullFileName = _
            GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, MyFileInfo.Extension)
        If MyWorkReportFullFileName = "" Then Exit Sub
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "DashBoard by this name already exists."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

        Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
        If myDashBoard.IsValidDocument Then

            myDashBoard.ItemOriginalName = myDashBoard.ItemName
            myDashBoard.ItemOriginalLocation = MyFileInfo.DirectoryName
            myDashBoard.ItemOriginalFile = MyFileInfo.DirectoryName & "\" & MyFileInfo.Name

            myDashBoard.ItemName = MyReportName
            myDashBoard.Type = _
                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
            myDashBoard.FriendlyName = MyReportName
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

            If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                ' Below the ANALYTICS_EDITION level, the explorer is revealed: with
                ' MyCheckIsHidden only when it is not already hidden, otherwise always, together
                ' with a switch to page 5 of TabMain. At that level it is not revealed, and if
                ' page 5 is selected, the selection moves to page 2.
                If Not FormMain.MainForm.ProductEdition = License.ProductLevelEnum.ANALYTICS_EDITION Then
                    If MyCheckIsHidden Then
                        If Not FormMain.MainForm.DCProjectExplorer.IsHidden Then
                            FormMain.MainForm.DCProjectExplorer.IsHidden = False
                            FormMain.MainForm.DCProjectExplorer.BringToFront()
                        End If
                    Else
                        FormMain.MainForm.DCProjectExplorer.IsHidden = False
                        FormMain.MainForm.DCProjectExplorer.BringToFront()
                        FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5
                    End If
                Else
                    If FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 5 Then
                        FormMain.MainForm.DCProjectExplorer.TabMain.SelectedPageIndex = 2
                    End If
                End If

                ' Without MyIncludeInTree, the dashboard is opened directly and gets no node.
                ' Either way, the CPExistingFile tag is attached only after that step.
                If MyIncludeInTree Then
                    AddQueryDashBoard(myDashBoard, MyOpenItem, -1, MyShowInTree)
                Else
                    ExecuteItem(myDashBoard, Nothing)
                End If
                Dim MyTag As New CPExistingFile(MyFileInfo)
                If MyTag.IsValid Then
                    myDashBoard.Tag = MyTag
                End If
            End If
        Else
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "Dashboard is not valid."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a .dashboard-cfg file and imports it as a DashBoardFile copy, adding a node and, by
    ''' default, opening it.
    ''' </summary>
    Friend Sub AddExistingDashBoard(Optional ByVal MyOpenItem As Boolean = True, _
        Optional ByVal MyShowInTree As Boolean = True)
        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
        Dim myOpenFile As New System.Windows.Forms.OpenFileDialog
        myOpenFile.Filter = "DashBoard ( .dashboard-cfg )|*.dashboard-cfg"
        myOpenFile.Multiselect = False
        ' A configured folder is used when it exists. When a folder is configured but missing, no
        ' start folder is set, because the solution client's folder is tried only when nothing is
        ' configured.
        If Not FormMain.MainForm.CPConfiguration.DashBoardDirectory.Equals(String.Empty) Then
            If System.IO.Directory.Exists(FormMain.MainForm.CPConfiguration.DashBoardDirectory) Then
                myOpenFile.InitialDirectory = FormMain.MainForm.CPConfiguration.DashBoardDirectory
            End If
        ElseIf System.IO.Directory.Exists(FormMain.MainForm.SolutionClient.DashBoardDirectory) Then
            ' Else the folder dashboards are saved in by default (SaveDashBoard).
            myOpenFile.InitialDirectory = FormMain.MainForm.SolutionClient.DashBoardDirectory
        End If
        ' Cancelling the dialog ends the call.
        If Not myOpenFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Exit Sub
        MyReportFullFileName = myOpenFile.FileName
        Dim myFile As New System.IO.FileInfo(MyReportFullFileName)

        ' The name is derived as in the other imports; for example, Budget.dashboard-cfg gives
        ' Budget.
        If myFile.Exists Then
            MyReportName = Replace(myFile.Name, myFile.DirectoryName, "")
            MyReportName = Replace(MyReportName, "\", "")
            MyReportName = Replace(MyReportName, "/", "")
            MyReportName = Replace(MyReportName, myFile.Extension, "")
        Else
            Exit Sub
        End If
        If MyReportName = "" Then Exit Sub
        MyWorkReportFullFileName = GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, myFile.Extension)
        If MyWorkReportFullFileName = "" Then Exit Sub
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MyMessage = "Could not add the dashboard." & vbCrLf
            MyMessage &= "DashBoard by this name already exists."
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

        Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
        If myDashBoard.IsValidDocument Then

            myDashBoard.ItemOriginalName = myDashBoard.ItemName
            myDashBoard.ItemOriginalLocation = myFile.DirectoryName
            myDashBoard.ItemOriginalFile = myFile.DirectoryName & "\" & myFile.Name

            myDashBoard.ItemName = MyReportName
            myDashBoard.Type = _
                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
            myDashBoard.FriendlyName = MyReportName
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

            ' The explorer is always revealed here, but its tab page is left as it is.
            If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                FormMain.MainForm.DCProjectExplorer.IsHidden = False
                FormMain.MainForm.DCProjectExplorer.BringToFront()
                AddQueryDashBoard(myDashBoard, MyOpenItem, -1, MyShowInTree)
                Dim MyTag As New CPExistingFile(myFile)
                If MyTag.IsValid Then
                    myDashBoard.Tag = MyTag
                End If
            End If
        Else
            ' An invalid file gets the localized static-report message rather than the plain text
            ' used by the other imports.
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00131_ERR_STATIC_NOT_VALID, "CubePlayer", _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the root list from the registered dashboards, with one node per dashboard and image
    ''' 114 for all of them, each holding its groups and panels.
    ''' </summary>
    Friend Sub AddQueryDashBoards()
        ' Disposed or design-time controls are left alone, since the body reads FormMain.MainForm.
        If Me.IsDisposed Then Exit Sub
        If Me.DesignMode Then Exit Sub
        If Me.TreeViewControl.IsDisposed Then Exit Sub
        ' The selection is cleared before the registry is checked, so even an early return leaves
        ' nothing selected.
        TreeViewControl.SelectedNode = Nothing
        ' A missing or empty registry returns before Nodes.Clear, so the existing nodes, including
        ' those of temporary dashboards, stay in the tree.
        If FormMain.MainForm.SolutionClient.QueryDashBoards Is Nothing Then Exit Sub
        If FormMain.MainForm.SolutionClient.QueryDashBoards.Count <= 0 Then Exit Sub

        TreeViewControl.BeginUpdate()
        ' Clear also removes the nodes of temporary dashboards, and they are not put back, since
        ' only QueryDashBoards is walked.
        TreeViewControl.Nodes.Clear()

        Dim myNode As TreeNode
        For Each pCrtDash As QueryDashBoard In FormMain.MainForm.SolutionClient.QueryDashBoards
            ' Labels use ItemName here, while AddQueryDashBoard prefers FriendlyName.
            myNode = New TreeNode(pCrtDash.ItemName, 114, 114)
            myNode.Tag = pCrtDash
            TreeViewControl.Nodes.Add(myNode)
            ' Each dashboard node gets its Groups and Panels subtree at once, inside the same
            ' BeginUpdate block.
            AddQueryDashBoardsGroups(myNode)
        Next pCrtDash

        TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Adds one dashboard node with its groups and panels, chooses its icon by type, and selects it;
    ''' it can also open the dashboard. MyNodeIndex must be -1 to append, or between 0 and
    ''' Nodes.Count to insert.
    ''' </summary>
    Friend Sub AddQueryDashBoard(ByRef MyQueryDashBoard As QueryDashBoard, _
        Optional ByVal MyOpenItem As Boolean = False, Optional ByVal MyNodeIndex As Integer = -1, Optional ByVal MyShowInTree As Boolean = True)
        ' The same guards as in AddQueryDashBoards.
        If Me.IsDisposed Then Exit Sub
        If Me.DesignMode Then Exit Sub
        If Me.TreeViewControl.IsDisposed Then Exit Sub
        ' With MyShowInTree False, the whole tree part is skipped and only the open step below can
        ' run.
        If MyShowInTree Then
            If Not TreeViewControl.SelectedNode Is Nothing Then
                ' The old selection's colours go back to the tree's defaults before the selection
                ' is cleared.
                TreeViewControl.SelectedNode.BackColor = TreeViewControl.BackColor
                TreeViewControl.SelectedNode.ForeColor = TreeViewControl.ForeColor
            End If
            TreeViewControl.SelectedNode = Nothing
            ' Returning here also skips the open step, so with no registry collection the
            ' dashboard is neither shown nor opened.
            If FormMain.MainForm.SolutionClient.QueryDashBoards Is Nothing Then Return

            TreeViewControl.BeginUpdate()
            Dim myNode As TreeNode
            ' An empty FriendlyName falls back to ItemName.
            If MyQueryDashBoard.FriendlyName = "" Then
                myNode = New TreeNode(MyQueryDashBoard.ItemName, 114, 114)
            Else
                myNode = New TreeNode(MyQueryDashBoard.FriendlyName, 114, 114)
            End If

            ' DashBoardFile nodes get image 147 and DashBoardStatic nodes get 138. Local
            ' repository and master catalog dashboards keep 114 from the constructor.
            Select Case MyQueryDashBoard.Type

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                    myNode.ImageIndex = 147
                    myNode.SelectedImageIndex = 147
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                    , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                    myNode.ImageIndex = 138
                    myNode.SelectedImageIndex = 138
            End Select

            myNode.Tag = MyQueryDashBoard
            ' An index of 0 or more inserts the node at that position; any negative value appends
            ' it.
            If Not MyNodeIndex < 0 Then
                TreeViewControl.Nodes.Insert(MyNodeIndex, myNode)
            Else
                TreeViewControl.Nodes.Add(myNode)
            End If
            ' The subtree is built after the node is in the tree.
            AddQueryDashBoardsGroups(myNode)

            ' Selects the first root node with the same text, ignoring case. That is the new node
            ' unless an earlier node carries the same label, for example sales listed before
            ' Sales.
            For Each pCrtNode As TreeNode In TreeViewControl.Nodes
                If pCrtNode.Text.ToUpper = myNode.Text.ToUpper Then
                    TreeViewControl.SelectedNode = pCrtNode
                    Exit For
                End If
            Next pCrtNode

            TreeViewControl.EndUpdate()
        End If
        ' Opening happens after EndUpdate. The node passed is whatever the last search left in
        ' FindNode, and ExecuteItem does not read that argument.
        If MyOpenItem Then
            FormMain.MainForm.Cursor = Cursors.WaitCursor
            ExecuteItem(MyQueryDashBoard, FindNode)
            FormMain.MainForm.BringToFront()
            FormMain.MainForm.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the children of a dashboard node. There is one Groups header (image 0) tagged with
    ''' the group collection and one node per group (image 107) tagged with the group, each with its
    ''' own Panels subtree.
    ''' </summary>
    Friend Sub AddQueryDashBoardsGroups(ByVal MyRootNode As TreeNode)
        If MyRootNode Is Nothing Then Exit Sub
        If MyRootNode.Tag Is Nothing Then Return
        ' Only an exact QueryDashBoard tag is accepted; other nodes are left untouched.
        If Not MyRootNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
        ' Clearing first lets the method be called again on the same node without duplicating
        ' children.
        MyRootNode.Nodes.Clear()
        ' The header is added even when the dashboard has no group collection; in that case it
        ' stays untagged and mouse-down ignores it.
        Dim rootNode As TreeNode = MyRootNode.Nodes.Add("Groups")
        rootNode.ImageIndex = 0
        rootNode.SelectedImageIndex = 0
        Dim pCrtDashBoard As QueryDashBoard = CType(MyRootNode.Tag, QueryDashBoard)
        If pCrtDashBoard.QueryDashBoardGroups Is Nothing Then Return
        ' The collection tag is what lets mouse-down and New Group recognise this header node.
        ' It is set even when there are no groups.
        rootNode.Tag = pCrtDashBoard.QueryDashBoardGroups
        ' An empty collection leaves just the tagged header.
        If pCrtDashBoard.QueryDashBoardGroups.Count <= 0 Then Return

        Dim myNode As TreeNode
        For Each pCrtGroup As QueryDashBoardGroup In pCrtDashBoard.QueryDashBoardGroups
            myNode = rootNode.Nodes.Add(pCrtGroup.ItemName)
            myNode.ImageIndex = 107
            myNode.SelectedImageIndex = 107
            myNode.Tag = pCrtGroup
            AddQueryDashBoardsPanels(myNode)
        Next pCrtGroup
        ' ExpandAll opens the header, its groups and their Panels headers.
        rootNode.ExpandAll()
    End Sub

    ''' <summary>
    ''' Builds the same shape one level down: a Panels header (image 0) tagged with the panel
    ''' collection, then one node per panel (image 108) tagged with the panel. Nothing is expanded
    ''' here; AddQueryDashBoardsGroups expands the whole Groups subtree after calling this.
    ''' </summary>
    Friend Sub AddQueryDashBoardsPanels(ByVal MyRootNode As TreeNode)
        If MyRootNode Is Nothing Then Exit Sub
        If MyRootNode.Tag Is Nothing Then Return
        If Not MyRootNode.Tag.GetType Is GetType(QueryDashBoardGroup) Then Return
        MyRootNode.Nodes.Clear()
        Dim rootNode As TreeNode = MyRootNode.Nodes.Add("Panels")
        rootNode.ImageIndex = 0
        rootNode.SelectedImageIndex = 0
        Dim myGroup As QueryDashBoardGroup = CType(MyRootNode.Tag, QueryDashBoardGroup)
        If myGroup.QueryDashBoardPanels Is Nothing Then Return
        ' The "Panels" header is tagged even when there are no panels.
        rootNode.Tag = myGroup.QueryDashBoardPanels
        If myGroup.QueryDashBoardPanels.Count <= 0 Then Return

        Dim myNode As TreeNode
        For Each myPanel As QueryDashBoardPanel In myGroup.QueryDashBoardPanels
            myNode = rootNode.Nodes.Add(myPanel.ItemName)
            myNode.ImageIndex = 108
            myNode.SelectedImageIndex = 108
            myNode.Tag = myPanel
        Next myPanel

    End Sub

    ''' <summary>
    ''' One node per parameter of the panel under its Parameters node, as the workspace explorer
    ''' lists an editor's parameters.
    ''' </summary>
    Friend Sub AddQueryParameters(ByVal MyPanel As QueryDashBoardPanel, ByVal MyParametersNode As TreeNode)
        ' A missing panel or node, or an empty parameter list, adds nothing.
        If MyPanel Is Nothing OrElse MyParametersNode Is Nothing Then Exit Sub
        If MyPanel.QueryParameters Is Nothing OrElse MyPanel.QueryParameters.Count <= 0 Then Exit Sub
        TreeViewControl.BeginUpdate()
        For Each MyParameter As QueryParameter In MyPanel.QueryParameters
            ' Parameter nodes carry image 103 and a QueryParameter tag, a type that no case in
            ' mouse-down handles, so selecting one enables no context-menu item.
            Dim MyNode As New TreeNode(MyParameter.MdxParameterName, 103, 103)
            MyNode.Tag = MyParameter
            MyParametersNode.Nodes.Add(MyNode)
        Next
        TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Opens the dashboard in a document window, or brings its open window forward, as the static
    ''' report generator does for its reports; a new window runs its panels' queries.
    ''' </summary>
    Friend Sub ExecuteItem(ByVal MyItem As QueryDashBoard, ByVal MyNode As TreeNode)
        If MyItem Is Nothing Then Exit Sub
        ' An open window with the same ObjectID is reused instead of a second one being created.
        Dim MyForm As FormQueryDashboardSource = CheckObjectExists(MyItem)
        ' IsTabChecking stays True while the window is being shown and is reset in both branches.
        FormMain.MainForm.IsTabChecking = True
        If MyForm Is Nothing Then
            MyForm = New FormQueryDashboardSource(MyItem)
            Dim MyName As String = MyItem.ItemName
            If MyItem.FriendlyName <> "" Then MyName = MyItem.FriendlyName
            ' Titles longer than 35 characters are cut to 35 and followed by three dots, so a
            ' 40-character name gives a 38-character title.
            If MyName.Length > 35 Then
                MyForm.Text = MyName.Substring(0, 35) & "..."
            Else
                MyForm.Text = MyName
            End If
            MyForm.TabText = MyForm.Text
            ' The window docks in the document area only. With HideOnClose False, closing closes
            ' the window instead of hiding it, so a later ExecuteItem creates a new one and runs
            ' its queries again.
            MyForm.DockAreas = GarroTix.DockingManager.DockAreas.Document
            MyForm.DockPadding.All = 0
            MyForm.CloseButton = True
            MyForm.HideOnClose = False
            MyForm.DockPanel = FormMain.MainForm.DockingManager
            MyForm.Tag = MyItem
            MyForm.Show()
            ' Other docking contents are hidden, the form is repainted, and pending messages are
            ' processed, so the new window is drawn before ExecuteQuery starts under a wait
            ' cursor.
            FormMain.MainForm.HideAllDockingContents()
            FormMain.MainForm.IsTabChecking = False
            FormMain.MainForm.Refresh()
            Application.DoEvents()
            FormMain.MainForm.Cursor = Cursors.WaitCursor
            MyForm.ExecuteQuery()
            FormMain.MainForm.Cursor = Cursors.Default
        Else
            ' An already open window is shown on the docking manager and brought forward, without
            ' its queries running again.
            MyForm.Show(FormMain.MainForm.DockingManager)
            MyForm.BringToFront()
            FormMain.MainForm.HideAllDockingContents()
            FormMain.MainForm.IsTabChecking = False
        End If
        ' The ribbon follows the dashboard shown (its window was shown while IsTabChecking kept the
        ' active-document change from refreshing it, so its Dashboard tab stayed greyed).
        FormMain.MainForm.InitialiseMenuState()
        FormMain.MainForm.InitialiseGeneralToolbar()
        FormMain.MainForm.InitialiseApplicationToolbar()
    End Sub

    ''' <summary>
    ''' Unregisters the dashboard through its client. Its node, found by ItemFile, is removed only
    ''' when unregistering succeeds, and a dashboard with no node is still unregistered.
    ''' </summary>
    Friend Sub DeleteItem(ByVal MyItem As QueryDashBoard)
        FindNode = Nothing
        FindTreeNode(MyItem)
        Dim myInfo As VirtualErrorInfoBase = Nothing
        If MyItem.Client.UnRegisterDashBoard(MyItem, myInfo) Then
            If Not FindNode Is Nothing Then
                FindNode.Remove()
            End If
        End If
    End Sub

    ''' <summary>
    ''' With MyUnRegister the dashboard is unregistered as above; with MyRemoveNode its node leaves
    ''' this tree whether or not it was unregistered, as when its window is closed.
    ''' </summary>
    Friend Sub DeleteItem(ByVal MyItem As QueryDashBoard, ByVal MyUnRegister As Boolean, ByVal MyRemoveNode As Boolean)
        If MyItem Is Nothing Then Exit Sub
        If MyUnRegister Then DeleteItem(MyItem)
        If Not MyRemoveNode Then Exit Sub
        ' A fresh search is needed because DeleteItem may already have removed the node; in that
        ' case none is found and nothing more happens.
        FindNode = Nothing
        FindTreeNode(MyItem)
        If Not FindNode Is Nothing Then FindNode.Remove()
    End Sub

    ''' <summary>
    ''' Browsable False keeps these properties out of the designer's property grid. This one only
    ''' passes through the main form's client.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property SolutionClient() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client
        Get
            Return FormMain.MainForm.SolutionClient
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property FindNode() As System.Windows.Forms.TreeNode
        Get
            Return mvarFindNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            mvarFindNode = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the folder on first use when no path is cached. CreateSubdirectory keeps an existing
    ''' folder and its files, unlike CreateDashBoardDirectory. The workspace explorer must have a
    ''' solution directory by then. Example: a solution directory ending in Sol gives a path ending
    ''' in Sol\Workspace.Dashboards.
    ''' </summary>
    Public ReadOnly Property WorkspaceDashBoardDirectory() As String
        Get
            If mvarWorkspaceDashBoardDirectory = "" Then
                Dim workDirectory As System.IO.DirectoryInfo = _
                    FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(WORKSPACE_DASHBOARD_FOLDER)
                mvarWorkspaceDashBoardDirectory = workDirectory.FullName
            End If
            Return mvarWorkspaceDashBoardDirectory
        End Get
    End Property

    ''' <summary>
    ''' Depth-first search of MyNodes (the root list by default) for a dashboard whose ItemName
    ''' equals MyItem, ignoring case. The match is stored in mvarFindNode, and with MySelectNode it
    ''' also becomes the selected, painted node.
    ''' </summary>
    Private Sub FindTreeNodeByName(ByVal MyItem As String, _
        Optional ByVal MyNodes As Windows.Forms.TreeNodeCollection = Nothing, _
        Optional ByVal MySelectNode As Boolean = False)
        ' This guard is what ends the search: each recursive call returns at once after a match
        ' has been stored.
        If Not mvarFindNode Is Nothing Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        Dim myNode As Windows.Forms.TreeNode = Nothing
        Dim myCube As QueryDashBoard
        For Each myNode In MyNodes
            If Not myNode.Tag Is Nothing Then
                If myNode.Tag.GetType Is GetType(QueryDashBoard) Then
                    myCube = CType(myNode.Tag, QueryDashBoard)
                    If MyItem.ToUpper.Equals(myCube.ItemName.ToUpper) Then
                        If MySelectNode Then
                            If Not mvarSelectedNode Is Nothing Then
                                mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                mvarSelectedNode = Nothing
                            End If
                            mvarSelectedNode = myNode
                            TreeViewControl.SelectedNode = mvarSelectedNode
                            PaintSelectedNode()
                        End If
                        mvarFindNode = myNode
                        Exit Sub
                    End If
                End If
            End If
            ' Children are searched after the node itself, so a root node is checked before its
            ' subtree.
            If myNode.Nodes.Count > 0 Then
                FindTreeNodeByName(MyItem, myNode.Nodes, MySelectNode)
            End If
        Next myNode
    End Sub

    ''' <summary>
    ''' Runs the same search, matching dashboards by ItemFile and ignoring case, so two dashboard
    ''' objects for one file path count as the same; for example, paths that differ only in letter
    ''' case match.
    ''' </summary>
    Friend Sub FindTreeNode(ByRef MyItem As QueryDashBoard, _
        Optional ByVal MyNodes As Windows.Forms.TreeNodeCollection = Nothing, _
        Optional ByVal MySelectNode As Boolean = False)
        If Not mvarFindNode Is Nothing Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        Dim myNode As Windows.Forms.TreeNode = Nothing
        Dim myCube As QueryDashBoard
        For Each myNode In MyNodes
            If Not myNode.Tag Is Nothing Then
                If myNode.Tag.GetType Is GetType(QueryDashBoard) Then
                    myCube = CType(myNode.Tag, QueryDashBoard)
                    If MyItem.ItemFile.ToLower = myCube.ItemFile.ToLower Then
                        If MySelectNode Then
                            If Not mvarSelectedNode Is Nothing Then
                                mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                mvarSelectedNode = Nothing
                            End If
                            mvarSelectedNode = myNode
                            TreeViewControl.SelectedNode = mvarSelectedNode
                            PaintSelectedNode()
                        End If
                        mvarFindNode = myNode
                        Exit Sub
                    End If
                End If
            End If
            If myNode.Nodes.Count > 0 Then
                FindTreeNode(MyItem, myNode.Nodes, MySelectNode)
            End If
        Next myNode
    End Sub

    ''' <summary>
    ''' Groups match only when both ObjectID and ItemName are equal, compared case-sensitively.
    ''' </summary>
    Friend Sub FindTreeNode(ByRef MyItem As QueryDashBoardGroup, _
        Optional ByVal MyNodes As Windows.Forms.TreeNodeCollection = Nothing, _
        Optional ByVal MySelectNode As Boolean = False)
        If Not mvarFindNode Is Nothing Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        Dim myNode As Windows.Forms.TreeNode = Nothing
        Dim myCube As QueryDashBoardGroup
        For Each myNode In MyNodes
            If Not myNode.Tag Is Nothing Then
                If myNode.Tag.GetType Is GetType(QueryDashBoardGroup) Then
                    myCube = CType(myNode.Tag, QueryDashBoardGroup)
                    If MyItem.ObjectID.Equals(myCube.ObjectID) AndAlso _
                        MyItem.ItemName.Equals(myCube.ItemName) Then
                        If MySelectNode Then
                            If Not mvarSelectedNode Is Nothing Then
                                mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                mvarSelectedNode = Nothing
                            End If
                            mvarSelectedNode = myNode
                            TreeViewControl.SelectedNode = mvarSelectedNode
                            PaintSelectedNode()
                        End If
                        mvarFindNode = myNode
                        Exit Sub
                    End If
                End If
            End If
            If myNode.Nodes.Count > 0 Then
                FindTreeNode(MyItem, myNode.Nodes, MySelectNode)
            End If
        Next myNode
    End Sub

    ''' <summary>
    ''' Panels match the same way as groups, on ObjectID and ItemName together.
    ''' </summary>
    Friend Sub FindTreeNode(ByRef MyItem As QueryDashBoardPanel, _
        Optional ByVal MyNodes As Windows.Forms.TreeNodeCollection = Nothing, _
        Optional ByVal MySelectNode As Boolean = False)
        If Not mvarFindNode Is Nothing Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        Dim myNode As Windows.Forms.TreeNode = Nothing
        Dim myCube As QueryDashBoardPanel
        For Each myNode In MyNodes
            If Not myNode.Tag Is Nothing Then
                If myNode.Tag.GetType Is GetType(QueryDashBoardPanel) Then
                    myCube = CType(myNode.Tag, QueryDashBoardPanel)
                    If MyItem.ObjectID.Equals(myCube.ObjectID) AndAlso _
                        MyItem.ItemName.Equals(myCube.ItemName) Then
                        If MySelectNode Then
                            If Not mvarSelectedNode Is Nothing Then
                                mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                mvarSelectedNode = Nothing
                            End If
                            mvarSelectedNode = myNode
                            TreeViewControl.SelectedNode = mvarSelectedNode
                            PaintSelectedNode()
                        End If
                        mvarFindNode = myNode
                        Exit Sub
                    End If
                End If
            End If
            If myNode.Nodes.Count > 0 Then
                FindTreeNode(MyItem, myNode.Nodes, MySelectNode)
            End If
        Next myNode
    End Sub

    ''' <summary>
    ''' Matches any tag whose type derives from BaseObject, by ObjectID alone; IsSubclassOf excludes
    ''' BaseObject itself. Unlike the other searches, selecting here sets mvarSelectedNode and
    ''' paints it but does not set TreeViewControl.SelectedNode.
    ''' </summary>
    Private Sub FindTreeNode(ByVal MyObjectId As String, _
        Optional ByVal MyNodes As Windows.Forms.TreeNodeCollection = Nothing, _
        Optional ByVal MySelectNode As Boolean = False)
        If Not mvarFindNode Is Nothing Then Exit Sub
        If MyNodes Is Nothing Then MyNodes = TreeViewControl.Nodes
        Dim myNode As Windows.Forms.TreeNode = Nothing
        Dim myType As Type
        For Each myNode In MyNodes
            If Not myNode.Tag Is Nothing Then
                myType = myNode.Tag.GetType()
                If myType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) Then
                    If CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ObjectID.Equals(MyObjectId) Then
                        If MySelectNode Then
                            If Not mvarSelectedNode Is Nothing Then
                                mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                mvarSelectedNode = Nothing
                            End If
                            mvarSelectedNode = myNode
                            PaintSelectedNode()
                        End If
                        mvarFindNode = myNode
                        Exit Sub
                    End If
                End If
            End If
            If myNode.Nodes.Count > 0 Then
                FindTreeNode(MyObjectId, myNode.Nodes, MySelectNode)
            End If
        Next myNode
    End Sub

    ''' <summary>
    ''' Returns the first open FormQueryDashboardSource whose dashboard has the item's ObjectID, or
    ''' Nothing when no document is open or none matches.
    ''' </summary>
    Private Function CheckObjectExists(ByRef MyItem As QueryDashBoard) As FormQueryDashboardSource
        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then Return Nothing
        Dim myForm As DockContent
        For Each myForm In FormMain.MainForm.DockingManager.Documents
            Dim myId As String = ""
            If TypeOf myForm Is FormQueryDashboardSource Then
                myId = CType(myForm, FormQueryDashboardSource).QueryDashBoard.ObjectID
            End If
            If MyItem.ObjectID.Equals(myId) Then
                Return CType(myForm, FormQueryDashboardSource)
            End If
        Next myForm
        Return Nothing
    End Function

    ''' <summary>
    ''' Rejects names that contain any of the nine characters Windows forbids in file names, showing
    ''' a message and returning False; for example, Q1/Q2 is refused. The trimmed copy is used only
    ''' for the check.
    ''' </summary>
    Private Function CheckItemName(ByVal MyCheckName As String) As Boolean
        Dim tempName As String = MyCheckName.Trim

        If Not tempName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            MessageBox.Show("Invalid item name." & vbCr & "Since item naming is strictly followed." _
            & "Item cannot contain any of the following character." & vbCr & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", _
            "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the path of the first DashBoardN.dashboard-cfg not yet on disk in the solution
    ''' client's dashboard folder, counting from MyStartPoint, and writes DashBoardN into MyName.
    ''' Example: with DashBoard1 and DashBoard2 present, it returns the folder path plus
    ''' DashBoard3.dashboard-cfg and sets MyName to DashBoard3. An empty string comes back when
    ''' there is no client or folder.
    ''' </summary>
    Friend Function GetDashBoardFileName(ByRef MyName As String, _
         Optional ByVal MyStartPoint As Integer = 1, Optional ByVal MyEndPoint As Integer = 100000) As String
        If FormMain.MainForm.SolutionClient Is Nothing Then Return ""
        If FormMain.MainForm.SolutionClient.DashBoardDirectory = "" Then Return ""
        Dim i As Integer
        Dim MyItem As String
        For i = MyStartPoint To MyEndPoint
            MyName = "DashBoard" & i.ToString
            MyItem = FormMain.MainForm.SolutionClient.DashBoardDirectory & "\" & MyName & ".dashboard-cfg"
            If Not System.IO.File.Exists(MyItem) Then
                Return MyItem
            End If
            If i = MyEndPoint Then GetDashBoardFileName(MyName, MyEndPoint, i * 2)
        Next i
        ' If the loop finds no free number, the result is DashBoard_ followed by a GUID string,
        ' with no folder or extension.
        Return "DashBoard_" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
    End Function

    ''' <summary>
    ''' Finds a working file path in MyLocation, trying the plain name first, then Name_1, Name_2
    ''' and so on. A candidate is taken only if no such file exists and neither TempQueryDashBoards
    ''' nor QueryDashBoards reports the name through CheckingExistingItem. Example: with
    ''' Sales.dashboard-cfg on disk and Sales_1 registered, the result ends in
    ''' Sales_2.dashboard-cfg.
    ''' </summary>
    Private Function GetWorkingFileName(ByVal MyLocation As String, ByRef MyStartName As String, _
        ByVal MyExtension As String, Optional ByVal myLimit As Integer = 100000) As String
        Dim MyItemName As String = ""
        Dim MyItemFileName As String = ""
        Dim MyItem As String = ""
        Dim MyFlag As Boolean = False
        Dim MyCount As Integer

        MyItemFileName = MyLocation & "\" & MyStartName & MyExtension
        MyFlag = False
        For MyCount = 0 To myLimit
            Select Case MyCount = 0
                Case True
                    MyItemFileName = MyLocation & "\" & MyStartName & MyExtension
                Case False
                    MyItemFileName = MyLocation & "\" & MyStartName & "_" & MyCount.ToString & MyExtension
            End Select
            If Not System.IO.File.Exists(MyItemFileName) Then
                MyFlag = False
                ' The lists are asked only when they are non-empty; a match in either one rejects
                ' the candidate even though no file exists.
                If FormMain.MainForm.SolutionClient.TempQueryDashBoards.Count > 0 Then
                    If MyCount = 0 Then
                        If FormMain.MainForm.SolutionClient.TempQueryDashBoards.CheckingExistingItem(MyStartName) Then
                            MyFlag = True
                        End If
                    Else
                        If FormMain.MainForm.SolutionClient.TempQueryDashBoards.CheckingExistingItem(MyStartName & "_" & MyCount.ToString) Then
                            MyFlag = True
                        End If
                    End If
                End If
                If FormMain.MainForm.SolutionClient.QueryDashBoards.Count > 0 Then
                    If MyCount = 0 Then
                        If FormMain.MainForm.SolutionClient.QueryDashBoards.CheckingExistingItem(MyStartName) Then
                            MyFlag = True
                        End If
                    Else
                        If FormMain.MainForm.SolutionClient.QueryDashBoards.CheckingExistingItem(MyStartName & "_" & MyCount.ToString) Then
                            MyFlag = True
                        End If
                    End If
                End If
                If Not MyFlag Then
                    If MyCount > 0 Then
                        ' The caller's name is updated only when a suffix was needed, for example
                        ' Sales becoming Sales_2.
                        MyStartName = MyStartName & "_" & MyCount.ToString
                    End If

                    Return MyItemFileName
                End If
            End If
            If MyCount = myLimit Then GetWorkingFileName(MyLocation, MyStartName, MyExtension, myLimit * 2)
        Next MyCount
        ' When the loop runs out, the name, an underscore and a GUID string come back without a
        ' folder or extension.
        Return MyStartName & "_" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
    End Function

    ''' <summary>
    ''' Applies a finished label edit. The text must be non-empty, free of file-name characters and
    ''' not blank, and the rename goes through the owning client or dashboard. Any rejection cancels
    ''' the edit and reopens it for another try.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        ' Label is Nothing when the edit ends without new text; label editing is then switched off
        ' again until OnMenuRename turns it on.
        If e.Label Is Nothing Then
            TreeViewControl.LabelEdit = False
            Return
        End If
        ' An empty label is refused with a message, and editing restarts on the same node.
        If e.Label.Length <= 0 Then
            e.CancelEdit = True
            MessageBox.Show("Invalid name." & vbCr & "The name cannot be blank", _
                "Node Label Edit")
            e.Node.BeginEdit()
            Return
        End If
        If CheckItemName(e.Label) Then

            If e.Label.Length > 0 Then
                ' A label of only spaces passes CheckItemName, which trims before checking, and is
                ' refused here without a message.
                If e.Label.Trim.Equals(String.Empty) Then
                    e.CancelEdit = True
                    e.Node.BeginEdit()
                    Return
                End If
            End If

            Select Case True
                Case (e.Node.Tag.GetType Is GetType(QueryDashBoard))
                    Dim myDashBoard As QueryDashBoard = _
                        CType(e.Node.Tag, QueryDashBoard)
                    If myDashBoard Is Nothing Then Return
                    Dim myInfo As VirtualErrorInfoBase = Nothing
                    ' On a successful rename, the start page is saved and the edit accepted; then
                    ' the title of an open window showing this dashboard follows the new name.
                    If myDashBoard.Client.RenameDashBoard(myDashBoard, e.Label, myInfo) Then

                        FormMain.MainForm.DCStartPage.StartPage.SaveReport(True)
                        e.Node.EndEdit(False)

                        ' With no active document, the window titles are not touched.
                        If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then Return
                        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then Return
                        For Each myForm As DockContent In FormMain.MainForm.DockingManager.Documents
                            If Not myForm.Tag Is Nothing Then
                                If myForm.GetType Is GetType(FormQueryDashboardSource) _
                                    AndAlso myForm.Tag.GetType Is GetType(QueryDashBoard) Then
                                    If CType(myForm.Tag, QueryDashBoard).ObjectID.Equals( _
                                        myDashBoard.ObjectID) Then
                                        ' Titles here are cut at 15 characters plus three dots;
                                        ' for example, a 20-character name shows its first 15
                                        ' characters and the dots. ExecuteItem uses 35 for new
                                        ' windows.
                                        If myDashBoard.ItemName.Length > 15 Then
                                            myForm.Text = _
                                                myDashBoard.ItemName.Substring( _
                                                0, System.Math.Min(15, myDashBoard.ItemName.Length)) & "..."
                                        Else
                                            myForm.Text = _
                                                myDashBoard.ItemName
                                        End If
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next myForm
                    Else
                        ' A rename the client refuses keeps the node in edit mode.
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                    End If

                Case (e.Node.Tag.GetType Is GetType(QueryDashBoardGroup))
                    Dim myGroup As QueryDashBoardGroup = _
                        CType(e.Node.Tag, QueryDashBoardGroup)
                    If myGroup Is Nothing Then Return
                    Dim myInfo As VirtualErrorInfoBase = _
                        Nothing
                    ' Groups are renamed through their dashboard; a failure restarts editing.
                    If myGroup.QueryDashBoard.RenameQueryDocumentGroup(myGroup, e.Label, myInfo) Then
                        e.Node.EndEdit(False)
                    Else
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                    End If

                Case (e.Node.Tag.GetType Is GetType(QueryDashBoardPanel))
                    Dim myPanel As QueryDashBoardPanel = _
                        CType(e.Node.Tag, QueryDashBoardPanel)
                    If myPanel Is Nothing Then Return
                    Dim myInfo As VirtualErrorInfoBase = _
                        Nothing
                    ' Panels are renamed the same way, with False passed as the last argument.
                    If myPanel.QueryDashBoard.RenameQueryDocumentPanel(myPanel, e.Label, myInfo, False) Then
                        e.Node.EndEdit(False)
                    Else
                        e.CancelEdit = True
                        e.Node.BeginEdit()
                    End If

            End Select
        Else
            e.CancelEdit = True
            e.Node.BeginEdit()
        End If
    End Sub

    ''' <summary>
    ''' Decides whether editing may start. Dashboards may be edited only when they are of local
    ''' repository or master catalog type, groups and panels under any dashboard type, and nothing
    ''' else. An untagged node turns label editing off altogether.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        If e.Node Is Nothing Then
            TreeViewControl.LabelEdit = False
            Return
        End If
        If e.Node.Tag Is Nothing Then
            TreeViewControl.LabelEdit = False
            Return
        End If

        Select Case True
            Case (e.Node.Tag.GetType Is GetType(QueryDashBoard))
                ' File and static dashboards cannot be renamed from the tree; the empty case lets
                ' the other two types through.
                Select Case CType(e.Node.Tag, QueryDashBoard).Type
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                        e.CancelEdit = True

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                        , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog


                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                        e.CancelEdit = True
                End Select
            ' Groups and panels are not checked by dashboard type here; the mouse-down menu state
            ' is what keeps Rename off for them under file and static dashboards.
            Case (e.Node.Tag.GetType Is GetType(QueryDashBoardGroup))

            Case (e.Node.Tag.GetType Is GetType(QueryDashBoardPanel))

            ' Header nodes tagged with group or panel collections, and parameter nodes, cannot be
            ' edited.
            Case Else
                e.CancelEdit = True
        End Select

    End Sub

    ''' <summary>
    ''' Double-click opens the selected dashboard's file through the local repository explorer
    ''' rather than through ExecuteItem.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If mvarSelectedNode Is Nothing Then Return
        If mvarSelectedNode.Tag Is Nothing Then Return
        If Not mvarSelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return

        Dim myDashBoard As QueryDashBoard = CType(mvarSelectedNode.Tag, QueryDashBoard)
        ' A dashboard with no file does nothing.
        If myDashBoard.ItemFile Is Nothing Then Return
        If myDashBoard.ItemFile.Equals(String.Empty) Then Return
        ' The current location is recorded as the original one before the file is handed over.
        myDashBoard.ItemOriginalLocation = myDashBoard.ItemLocation
        ' The file passed is read from the tag of the base class's SelectedNode.
        FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.OnROExecute(CType(Me.SelectedNode.Tag, QueryDashBoard).ItemFile)
    End Sub

    ''' <summary>
    ''' Each press resets the selection, the save label and ten menu items, then enables what fits
    ''' the node under the cursor; Open With and Browse are never switched here. Because this runs
    ''' for every button, a right click first selects the node that the context menu will then act
    ''' on.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not mvarTooltip Is Nothing Then
            mvarTooltip.ToolTipText = ""
        End If
        FormMain.MainForm.DCProjectExplorer.LabelSaveDashBoard.Enabled = False
        If Not mvarSelectedNode Is Nothing Then
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If
        Me.MenuExecuteItem.Enabled = False
        Me.MenuNewDashboardGroup.Enabled = False
        Me.MenuNewDashboardPanel.Enabled = False
        Me.MenuDelete.Enabled = False
        Me.MenuRename.Enabled = False
        Me.MenuProperties.Enabled = False
        Me.MenuExport.Enabled = False
        Me.MenuExportToMaster.Enabled = False
        Me.MenuMoveToLR.Enabled = False
        Me.MenuEdit.Enabled = False

        ' NodeHitTest comes from the base class and gives the node at the mouse position, or
        ' Nothing.
        Dim myNode As TreeNode = NodeHitTest(e.X, e.Y)

        If myNode Is Nothing Then
            PaintSelectedNode()
        Else
            ' Untagged nodes are not selected and enable no menu items.
            If myNode.Tag Is Nothing Then
                PaintSelectedNode()
            Else
                ' A tagged node becomes both the tree's selection and the base class's selection,
                ' and it enables the save label.
                TreeViewControl.SelectedNode = myNode
                mvarSelectedNode = myNode
                PaintSelectedNode()
                FormMain.MainForm.DCProjectExplorer.LabelSaveDashBoard.Enabled = True

                Select Case True
                    ' Dashboard nodes turn every item on, the master export only with a master
                    ' licence, and then turn rename off again for file and static dashboards.
                    Case (myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard))
                        Me.MenuExecuteItem.Enabled = True
                        Me.MenuNewDashboardGroup.Enabled = True
                        Me.MenuDelete.Enabled = True
                        Me.MenuRename.Enabled = True
                        Me.MenuProperties.Enabled = True
                        Me.MenuExport.Enabled = True
                        Me.MenuExportToMaster.Enabled = FormMain.MainForm.IsMasterLicence
                        Me.MenuMoveToLR.Enabled = True
                        Me.MenuEdit.Enabled = True
                        Select Case CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).Type
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                                Me.MenuRename.Enabled = False

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                        , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog
                                Me.MenuRename.Enabled = True

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                                Me.MenuRename.Enabled = False

                        End Select

                    ' A Groups header enables New Group, which goes off again under file and
                    ' static dashboards.
                    Case (myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroups))
                        Me.MenuNewDashboardGroup.Enabled = True
                        Select Case CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroups).QueryDashBoard.Type
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                                Me.MenuNewDashboardGroup.Enabled = False

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                      , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog
                                Me.MenuNewDashboardGroup.Enabled = True

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                                Me.MenuNewDashboardGroup.Enabled = False

                        End Select

                    ' Group nodes enable new panel, delete, rename and properties; under file and
                    ' static dashboards, all but properties go off again.
                    Case (myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup))
                        Me.MenuNewDashboardPanel.Enabled = True
                        Me.MenuDelete.Enabled = True
                        Me.MenuRename.Enabled = True
                        Me.MenuProperties.Enabled = True
                        Select Case CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup).QueryDashBoard.Type
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                                Me.MenuNewDashboardPanel.Enabled = False
                                Me.MenuDelete.Enabled = False
                                Me.MenuRename.Enabled = False

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                      , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog
                                Me.MenuNewDashboardPanel.Enabled = True

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                                Me.MenuNewDashboardPanel.Enabled = False
                                Me.MenuDelete.Enabled = False
                                Me.MenuRename.Enabled = False

                        End Select

                    ' A Panels header enables New Panel, which goes off under file and static
                    ' dashboards.
                    Case (myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanels))
                        Me.MenuNewDashboardPanel.Enabled = True
                        Select Case CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanels).QueryDashBoard.Type
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                                Me.MenuNewDashboardPanel.Enabled = False

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                      , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog
                                Me.MenuNewDashboardPanel.Enabled = True

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                                Me.MenuNewDashboardPanel.Enabled = False

                        End Select

                    ' Panel nodes enable delete, rename and properties; under file and static
                    ' dashboards only properties stays on. The properties handler itself acts on
                    ' dashboard nodes only.
                    Case (myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel))
                        Me.MenuDelete.Enabled = True
                        Me.MenuRename.Enabled = True
                        Me.MenuProperties.Enabled = True
                        Select Case CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel).QueryDashBoard.Type
                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                                Me.MenuDelete.Enabled = False
                                Me.MenuRename.Enabled = False

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                      , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog

                            Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                                Me.MenuDelete.Enabled = False
                                Me.MenuRename.Enabled = False

                        End Select

                End Select

            End If
        End If
    End Sub

    ''' <summary>
    ''' Releasing the right button shows the menu at the cursor, with its items already enabled by
    ''' the mouse-down before it.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.PopupMenu.Items.Count <= 0 Then Return
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim pt As Point = New Point(e.X, e.Y)
            Me.PopupMenu.Show(TreeViewControl.PointToScreen(pt))
        End If
    End Sub

    ''' <summary>
    ''' Only left-button drags of dashboard nodes start a drag. The dashboard object is stored under
    ''' its own type as the data format and offered as a copy.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        If Not e.Button = Windows.Forms.MouseButtons.Left Then Return
        If Not TypeOf e.Item Is TreeNode Then Return
        Dim myNode As TreeNode = CType(e.Item, TreeNode)
        Dim myReference As Object = myNode.Tag
        If myReference Is Nothing Then Exit Sub
        Dim ObjectType As Type = myReference.GetType

        If Not ObjectType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) Then Return

        Dim myData As New DataObject
        Dim myEffect As DragDropEffects = DragDropEffects.Copy
        myData.SetData(ObjectType, myReference)
        TreeViewControl.DoDragDrop(myData, myEffect)

    End Sub

    ''' <summary>
    ''' Shows the hovered dashboard's LongTooltip; other nodes, empty space and a switched-off
    ''' setting clear the text. The text is assigned only when it changes, so moving within one node
    ''' leaves the tooltip as it is.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not FormMain.MainForm.ShowToolTip Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim Boss As String = ""

        Dim myNode As TreeNode = NodeHitTest(e.X, e.Y)
        If myNode Is Nothing Then
            mvarTooltip.ToolTipText = ""
        Else
            If myNode.Tag Is Nothing Then
                mvarTooltip.ToolTipText = ""
            Else
                If myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) Then
                    Boss = CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard).LongTooltip
                End If

                If Not Boss = mvarTooltip.ToolTipText Then
                    mvarTooltip.ToolTipText = Boss
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected dashboard, group or panel after a yes/no question. Groups and panels
    ''' are refused when they are the last of their kind.
    ''' </summary>
    Public Sub OnMenuDelete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        Dim MyMessage As String = ""
        Dim MyDashBoard As QueryDashBoard
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return

        Select Case True

            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard))
                MyDashBoard = _
                    CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
                If MessageBox.Show("'" & MyDashBoard.ItemName & "' " & _
                        My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                        "CubePlayer", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return
                ' The dashboard's node is removed first, before any unregistering or file
                ' deletion, so it leaves the tree even if those steps fail.
                FindNode = Nothing
                FindTreeNode(MyDashBoard)
                If Not FindNode Is Nothing Then
                    FindNode.Remove()
                End If
                ' Local repository dashboards are removed from the start page and unregistered,
                ' and their file is kept.
                If MyDashBoard.Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository Then
                    FormMain.MainForm.DCStartPage.RemoveNode(MyDashBoard)

                    Dim myInfo As VirtualErrorInfoBase = Nothing
                    If MyDashBoard.Client.UnRegisterDashBoard(MyDashBoard, myInfo) Then
                    End If

                    Exit Sub
                End If
                ' Every other type deletes the file at ItemFile, which for imported dashboards is
                ' the working copy in the workspace folder, then drops the temporary entry. Errors
                ' here are ignored.
                Try
                    If System.IO.File.Exists(MyDashBoard.ItemFile) Then
                        System.IO.File.Delete(MyDashBoard.ItemFile)
                    End If


                    Dim IsDone As Boolean
                    Dim iIndex As Integer
                    ' The temporary list is searched by name, ignoring case; Remove is called only
                    ' on a match, with the dashboard object itself.
                    For iIndex = 0 To FormMain.MainForm.SolutionClient.TempQueryDashBoards.Count - 1
                        If FormMain.MainForm.SolutionClient.TempQueryDashBoards.Item(iIndex).ItemName.ToUpper.Equals( _
                            MyDashBoard.ItemName.ToUpper) Then
                            IsDone = True
                            Exit For
                        End If
                    Next iIndex

                    If IsDone Then
                        FormMain.MainForm.SolutionClient.TempQueryDashBoards.Remove(MyDashBoard)
                    End If

                Catch excpt As Exception
                End Try

            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardGroup))
                Dim MyGroup As QueryDashBoardGroup = _
                    CType(TreeViewControl.SelectedNode.Tag, QueryDashBoardGroup)
                ' A group without a dashboard or a group list is left alone.
                If MyGroup.QueryDashBoard Is Nothing Then Return
                Dim MyCrtQueryDashBoard As QueryDashBoard = MyGroup.QueryDashBoard
                If MyGroup.QueryDashBoard.QueryDashBoardGroups Is Nothing Then Return
                If MyGroup.QueryDashBoard.QueryDashBoardGroups.Count <= 0 Then Return
                ' With one group left, the deletion is refused. For example, a dashboard with
                ' groups A and B can lose A, but B then cannot be deleted until a new group is
                ' added.
                If MyGroup.QueryDashBoard.QueryDashBoardGroups.Count = 1 Then
                    MyMessage = "Dashboard should have atleast one group." & vbCrLf
                    MyMessage &= "To delete this group,add one new group and then delete this group." & vbCrLf
                    MessageBox.Show(MyMessage, "Cannot delete the selected group.")
                    Exit Sub
                End If

                If MessageBox.Show("'" & MyGroup.ItemName & "' " & _
                        My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                        "CubePlayer", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return

                ' The main form deletes the group first; the node is then found and removed only
                ' if the dashboard unregisters the group.
                FormMain.MainForm.DeleteItem(MyGroup)
                FindNode = Nothing
                FindTreeNode(MyGroup)
                Dim myInfo As VirtualErrorInfoBase = _
                    Nothing
                If MyCrtQueryDashBoard.UnRegisterQueryDocumentGroup(MyGroup, myInfo) Then
                    If Not FindNode Is Nothing Then
                        FindNode.Remove()
                    End If

                End If

            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardPanel))
                Dim MyPanel As QueryDashBoardPanel = _
                    CType(TreeViewControl.SelectedNode.Tag, QueryDashBoardPanel)
                If MyPanel.QueryDashBoard Is Nothing Then Return
                If MyPanel.QueryDashBoardGroup Is Nothing Then Return
                If MyPanel.QueryDashBoardGroup.QueryDashBoardPanels Is Nothing Then Return
                If MyPanel.QueryDashBoardGroup.QueryDashBoardPanels.Count <= 0 Then Return
                ' The same rule applies to panels within their group.
                If MyPanel.QueryDashBoardGroup.QueryDashBoardPanels.Count = 1 Then
                    MyMessage = "Group should have atleast one panel." & vbCrLf
                    MyMessage &= "To delete this panel,add one new panel and then delete this panel." & vbCrLf
                    MessageBox.Show(MyMessage, "CubePlayer")
                    Exit Sub
                End If

                If MessageBox.Show("'" & MyPanel.ItemName & "' " & _
                        My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                        "CubePlayer", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

                FormMain.MainForm.DeleteItem(MyPanel)
                FindNode = Nothing
                FindTreeNode(MyPanel)
                Dim myInfo As VirtualErrorInfoBase = Nothing
                ' The panel is unregistered from its group with True as the last argument, and its
                ' node is removed only on success.
                If MyPanel.QueryDashBoardGroup.UnRegisterQueryLayoutPanel(MyPanel, myInfo, True) Then
                    If Not FindNode Is Nothing Then
                        FindNode.Remove()
                    End If
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' A QueryDashBoard passed as sender is edited directly, so code can call this without a tree
    ''' selection; otherwise the selected dashboard node is used. The editing itself is done by the
    ''' local repository explorer.
    ''' </summary>
    Public Sub OnMenuEdit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEdit.Click
        Dim myItem As QueryDashBoard
        If TypeOf sender Is QueryDashBoard Then
            myItem = CType(sender, QueryDashBoard)
        Else
            If TreeViewControl.SelectedNode Is Nothing Then Return
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
            If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
            myItem = CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
        End If
        FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.EditDashboard(myItem)
    End Sub

    ''' <summary>
    ''' Starts in-place editing of a dashboard, group or panel label; the outcome is decided in the
    ''' before- and after-label-edit handlers. Any other selection turns label editing off.
    ''' </summary>
    Public Sub OnMenuRename(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return

        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard))
                TreeViewControl.LabelEdit = True
                If Not TreeViewControl.SelectedNode.IsEditing Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If

            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardGroup))
                TreeViewControl.LabelEdit = True
                If Not TreeViewControl.SelectedNode.IsEditing Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If

            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardPanel))
                TreeViewControl.LabelEdit = True
                If Not TreeViewControl.SelectedNode.IsEditing Then
                    TreeViewControl.SelectedNode.BeginEdit()
                End If

            Case Else
                TreeViewControl.LabelEdit = False
        End Select
    End Sub

    ''' <summary>
    ''' Shows the property sheet for dashboard nodes only; group and panel nodes, though they enable
    ''' this item, do nothing here.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuProperties.Click
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
        If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
        Dim myItem As QueryDashBoard = _
            CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
        ShowProperties.ShowProperty(myItem)
    End Sub

    ''' <summary>
    ''' Mails the selected dashboard's file through the main form; nothing happens without a
    ''' dashboard node or with an empty file path.
    ''' </summary>
    Public Sub OnMenuMail(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
        If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
        Dim myRepositoryFile As QueryDashBoard = _
        CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)

        If myRepositoryFile.ItemFile Is Nothing Then Exit Sub
        If myRepositoryFile.ItemFile.Equals(String.Empty) Then Exit Sub
        FormMain.MainForm.MailFromAnyWhere(Me, New System.EventArgs, CType(Me.SelectedNode.Tag, QueryDashBoard).ItemFile)

    End Sub

    ''' <summary>
    ''' Runs the selected dashboard by handing its file to the local repository explorer, as
    ''' double-click does, but without changing ItemOriginalLocation.
    ''' </summary>
    Public Sub OnMenuExecuteItem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExecuteItem.Click
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
        If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
        Dim myRepositoryFile As QueryDashBoard = _
        CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)

        If myRepositoryFile.ItemFile Is Nothing Then Exit Sub
        If myRepositoryFile.ItemFile.Equals(String.Empty) Then Exit Sub
        FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.OnROExecute(CType(Me.SelectedNode.Tag, QueryDashBoard).ItemFile)
    End Sub


    ''' <summary>
    ''' Adds a new group to a dashboard. The selected node may be the dashboard, whose Groups header
    ''' child is then used, or the header itself; either way, the header's group collection is the
    ''' target.
    ''' </summary>
    Friend Sub OnMenuNewDashboardGroup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNewDashboardGroup.Click
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
        Dim myNode As TreeNode = Nothing
        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard))
                If TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                    For Each myTreeNode As TreeNode In TreeViewControl.SelectedNode.Nodes
                        If myTreeNode.Tag IsNot Nothing AndAlso myTreeNode.Tag.GetType Is GetType(QueryDashBoardGroups) Then
                            myNode = myTreeNode
                            Exit For
                        End If
                    Next myTreeNode
                End If
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardGroups))
                myNode = TreeViewControl.SelectedNode
            Case Else
                Return
        End Select
        If myNode Is Nothing Then Return
        If myNode.Tag Is Nothing Then Return
        If Not myNode.Tag.GetType Is GetType(QueryDashBoardGroups) Then Return

        Dim myGroups As QueryDashBoardGroups = _
            CType(myNode.Tag, QueryDashBoardGroups)
        If myGroups.QueryDashBoard Is Nothing Then Return
        Dim myDashBoard As QueryDashBoard = myGroups.QueryDashBoard
        Dim myNewGroup As QueryDashBoardGroup = _
            New QueryDashBoardGroup(myDashBoard)
        ' The dashboard proposes the new group's name.
        myNewGroup.ItemName = myDashBoard.GetQueryDocumentGroupName()
        Dim myCreateInfo As VirtualErrorInfoBase = Nothing
        ' Only a registered group is added to the collection and gets a node (image 107) with its
        ' own Panels subtree.
        If myNewGroup.QueryDashBoard.RegisterQueryDocumentGroup(myNewGroup, myCreateInfo) Then
            myGroups.Add(myNewGroup)
            Dim myTreegroup As TreeNode = myNode.Nodes.Add(myNewGroup.ItemName)
            myTreegroup.ImageIndex = 107
            myTreegroup.SelectedImageIndex = 107
            myTreegroup.Tag = myNewGroup
            AddQueryDashBoardsPanels(myTreegroup)
            ' If the new group already holds panels, the open window of the same dashboard, if
            ' there is one, is brought forward and the group is added to its layout. With no
            ' active document or no matching window, nothing more happens.
            If Not myNewGroup Is Nothing Then
                If Not myNewGroup.QueryDashBoardPanels Is Nothing Then
                    If myNewGroup.QueryDashBoardPanels.Count > 0 Then
                        If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then Return
                        If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then Return
                        For Each myForm As DockContent In FormMain.MainForm.DockingManager.Documents
                            If Not myForm.Tag Is Nothing Then
                                If myForm.GetType Is GetType(FormQueryDashboardSource) _
                                    AndAlso myForm.Tag.GetType Is GetType(QueryDashBoard) Then
                                    If CType(myForm.Tag, QueryDashBoard).ObjectID.Equals( _
                                        myNewGroup.QueryDashBoard.ObjectID) Then
                                        myForm.Show()
                                        myForm.BringToFront()
                                        CType(myForm, FormQueryDashboardSource).AddQueryLayoutGroup(myNewGroup)
                                        Return
                                    End If
                                End If
                            End If
                        Next myForm
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the dashboard file in the application set in CPConfiguration.Designer.SX4, passing the
    ''' full path in quotes so that a path with spaces arrives as one argument. An empty setting
    ''' shows a message, and any start failure is shown with its message.
    ''' </summary>
    Public Sub OnMenuOpenWith(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpenWith.Click
        Try

            If TreeViewControl.SelectedNode Is Nothing Then Return
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
            Dim AppName As String = ""
            AppName = FormMain.MainForm.CPConfiguration.Designer.SX4.Trim()

            Dim mySelectedItem As QueryDashBoard = Nothing
            If TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then
                mySelectedItem = CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
            Else
                Return
            End If
            If mySelectedItem Is Nothing Then Return
            Dim myFile As New System.IO.FileInfo(mySelectedItem.ItemFile)

            If String.IsNullOrEmpty(AppName) Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z00128_APP_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            System.Diagnostics.Process.Start(AppName, """" + myFile.FullName + """")

        Catch excpt As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP_ERR & "." & vbCrLf & vbCrLf & excpt.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the shell on the folder holding the dashboard file, quoted for spaces, which opens
    ''' that folder; errors are shown with their message.
    ''' </summary>
    Public Sub OnMenuBrowse(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuBrowse.Click
        Try

            If TreeViewControl.SelectedNode Is Nothing Then Return
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
            Dim mySelectedItem As QueryDashBoard = Nothing
            If TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then
                mySelectedItem = CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
            Else
                Return
            End If

            If mySelectedItem Is Nothing Then Return
            Dim myFile As New System.IO.FileInfo(mySelectedItem.ItemFile)

            System.Diagnostics.Process.Start("""" + myFile.Directory.FullName + """")
        Catch excpt As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP_ERR & "." & vbCrLf & vbCrLf & excpt.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a new panel to a group, starting from either the group node (through its Panels header)
    ''' or the header itself, mirroring OnMenuNewDashboardGroup.
    ''' </summary>
    Friend Sub OnMenuNewDashboardPanel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNewDashboardPanel.Click
        If TreeViewControl.SelectedNode Is Nothing Then Return
        If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
        Dim myNode As TreeNode = Nothing
        Dim myPanels As QueryDashBoardPanels
        Select Case True
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardGroup))
                If TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                    For Each myTreeNode As TreeNode In TreeViewControl.SelectedNode.Nodes
                        If myTreeNode.Tag IsNot Nothing AndAlso myTreeNode.Tag.GetType Is GetType(QueryDashBoardPanels) Then
                            myNode = myTreeNode
                            Exit For
                        End If
                    Next myTreeNode
                End If
            Case (TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoardPanels))
                myNode = TreeViewControl.SelectedNode
            Case Else
                Return
        End Select
        If myNode Is Nothing Then Return
        If myNode.Tag Is Nothing Then Return
        If Not myNode.Tag.GetType Is GetType(QueryDashBoardPanels) Then Return

        myPanels = _
            CType(myNode.Tag, QueryDashBoardPanels)
        If myPanels.QueryDashBoardGroup Is Nothing Then Return
        Dim myGroup As QueryDashBoardGroup = myPanels.QueryDashBoardGroup
        Dim myNewPanel As QueryDashBoardPanel = _
            New QueryDashBoardPanel(myGroup)
        ' The group proposes the panel's name; only a registered panel is added to the collection
        ' and given a node with image 108.
        myNewPanel.ItemName = myGroup.GetQueryDocumentPanelName()
        Dim myCreateInfo As VirtualErrorInfoBase = _
            Nothing
        If myNewPanel.QueryDashBoardGroup.RegisterQueryDocumentPanel(myNewPanel, myCreateInfo) Then
            myPanels.Add(myNewPanel)
            Dim myTreeNode As TreeNode = myNode.Nodes.Add(myNewPanel.ItemName)
            myTreeNode.ImageIndex = 108
            myTreeNode.SelectedImageIndex = 108
            myTreeNode.Tag = myNewPanel

            ' The open window of the panel's dashboard, if there is one and some document is
            ' active, is brought forward and receives the panel.
            If Not myNewPanel Is Nothing Then
                If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then Return
                If FormMain.MainForm.DockingManager.DocumentsCount <= 0 Then Return
                For Each myForm As DockContent In FormMain.MainForm.DockingManager.Documents
                    If Not myForm.Tag Is Nothing Then
                        If myForm.GetType Is GetType(FormQueryDashboardSource) _
                            AndAlso myForm.Tag.GetType Is GetType(QueryDashBoard) Then
                            If CType(myForm.Tag, QueryDashBoard).ObjectID.Equals( _
                                myNewPanel.QueryDashBoard.ObjectID) Then
                                myForm.Show()
                                myForm.BringToFront()
                                CType(myForm, FormQueryDashboardSource).AddQueryLayoutPanel(myNewPanel)
                                Return
                            End If
                        End If
                    End If
                Next myForm
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected dashboard's source file into the local repository through the main form.
    ''' It then removes the dashboard from this workspace and lists the moved file in the local
    ''' repository explorer.
    ''' </summary>
    Private Sub OnMenuMoveToLR(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveToLR.Click

        Try
            If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.RootFolder Is Nothing Then Exit Sub
            ' Without a local repository, the user may create one; declining, or a creation that
            ' leaves the root folder empty, ends the command.
            If FormMain.MainForm.CPConfiguration.RootFolder.Equals(String.Empty) Then
                If Not MessageBox.Show("Local Repository is not created. Do you want to create ?", _
                    "CubePlayer", MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub

                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.CreateLocalRepository()

                If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
                If FormMain.MainForm.CPConfiguration.RootFolder Is Nothing Then Exit Sub
                If FormMain.MainForm.CPConfiguration.RootFolder.Equals(String.Empty) Then Exit Sub
            End If
            ' The configured dashboard folder must be set and must exist.
            If FormMain.MainForm.CPConfiguration.DashBoardDirectory Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.DashBoardDirectory.Equals(String.Empty) Then Exit Sub
            Dim MyLRFolder As System.IO.DirectoryInfo = _
                    New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.DashBoardDirectory)
            If Not MyLRFolder.Exists Then Exit Sub

            If TreeViewControl.SelectedNode Is Nothing Then Return
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
            If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
            Dim MyDashBoard As QueryDashBoard = Nothing
            MyDashBoard = CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
            If MyDashBoard Is Nothing Then Return
            Dim MyMoveSuccesfull As Boolean = False
            Dim MyOriginalFile As System.IO.FileInfo = Nothing
            ' Which file moves depends on the type. File and static dashboards use the source
            ' recorded in their CPExistingFile tag, while local repository and master catalog
            ' dashboards use ItemFile. Any other type leaves it Nothing, which ends the command.
            Select Case MyDashBoard.Type

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardFile
                    If MyDashBoard.Tag Is Nothing Then Exit Sub
                    If Not MyDashBoard.Tag.GetType Is GetType(CPExistingFile) Then Exit Sub
                    Dim MyRepositoryFile As CPExistingFile = _
                        CType(MyDashBoard.Tag, CPExistingFile)
                    If Not MyRepositoryFile.IsValid Then Exit Sub
                    MyOriginalFile = MyRepositoryFile.FileInfo

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository _
                                , GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardMaster_Catalog
                    If MyDashBoard.ItemFile Is Nothing Then Return
                    If MyDashBoard.ItemFile.Equals(String.Empty) Then Exit Sub
                    MyOriginalFile = New System.IO.FileInfo(MyDashBoard.ItemFile)

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
                    If MyDashBoard.Tag Is Nothing Then Return
                    If Not MyDashBoard.Tag.GetType Is GetType(CPExistingFile) Then Return
                    Dim MyRepositoryFile As CPExistingFile = _
                        CType(MyDashBoard.Tag, CPExistingFile)
                    If Not MyRepositoryFile.IsValid Then Exit Sub
                    MyOriginalFile = MyRepositoryFile.FileInfo

            End Select

            If MyOriginalFile Is Nothing Then Return
            Dim NewFullName As String = ""
            ' A missing source file counts as a failed move.
            If MyOriginalFile.Exists Then
                MyMoveSuccesfull = _
                    FormMain.MainForm.MoveDashboardToLocalRepository(MyOriginalFile, NewFullName)
            End If
            If Not MyMoveSuccesfull Then Return
            Dim myItemFile As String = ""
            ' The workspace explorer's dashboard generator control unregisters the dashboard
            ' without touching its own nodes; the node in this tree is removed right after.
            FormMain.MainForm.DCWorkspaceExplorer.DashBoardGeneratorControl.DeleteItem(MyDashBoard, True, False)
            FindNode = Nothing
            FindTreeNode(MyDashBoard)
            If Not FindNode Is Nothing Then
                FindNode.Remove()
            End If
            Dim myWork As New System.IO.FileInfo(NewFullName)

            ' Local repository dashboards are removed from the start page and unregistered, and
            ' the moved file's name attribute is set to its new base name, for example Sales_2 for
            ' Sales_2.dashboard-cfg.
            If MyDashBoard.Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardLocal_Repository Then
                FormMain.MainForm.DCStartPage.RemoveNode(MyDashBoard)
                Dim myInfo As VirtualErrorInfoBase = Nothing
                If MyDashBoard.Client.UnRegisterDashBoard(MyDashBoard, myInfo) Then
                End If

                GarroTix.Utility.Ostalo.RenameXmlDocument(NewFullName, "//QueryDashBoard", "name", _
                    myWork.Name.Substring(0, myWork.Name.Length - myWork.Extension.Length))
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(NewFullName)
                Exit Sub
            End If

            ' For other types, the working copy is deleted and the temporary entry with the same
            ' name (ignoring case) is dropped; then the moved file is renamed and listed as above.
            If System.IO.File.Exists(MyDashBoard.ItemFile) Then
                System.IO.File.Delete(MyDashBoard.ItemFile)
            End If
            Dim myDoCatalogUpdate As Boolean
            Dim iIndex As Integer
            For iIndex = 0 To FormMain.MainForm.SolutionClient.TempQueryDashBoards.Count - 1
                If FormMain.MainForm.SolutionClient.TempQueryDashBoards.Item(iIndex).ItemName.ToUpper.Equals( _
                    MyDashBoard.ItemName.ToUpper) Then
                    myDoCatalogUpdate = True
                    Exit For
                End If
            Next iIndex

            If myDoCatalogUpdate Then
                FormMain.MainForm.SolutionClient.TempQueryDashBoards.Remove(MyDashBoard)
            End If
            GarroTix.Utility.Ostalo.RenameXmlDocument(NewFullName, "//QueryDashBoard", "name", _
                myWork.Name.Substring(0, myWork.Name.Length - myWork.Extension.Length))
            FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.AddFile(NewFullName)
            Exit Sub

        Catch excpt As Exception
            ' Any failure is shown as an error with its message.
            MessageBox.Show(excpt.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the selected dashboard's file to the catalog through the main form, offering to
    ''' configure the catalog when it is not set up. All failures are ignored without a message.
    ''' </summary>
    Private Sub OnMenuExport(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExport.Click

        Try
            If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                If Not MessageBox.Show("Catalog is not configured. Do you want to Configure ?", _
                    "CubePlayer", MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
                FormMain.MainForm.OnMenuConfigCatalogFolder(Nothing, System.EventArgs.Empty)
                If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
                If FormMain.MainForm.CPConfiguration.CatalogFolder Is Nothing Then Exit Sub
                If FormMain.MainForm.CPConfiguration.CatalogFolder.Equals(String.Empty) Then
                    Exit Sub
                End If
            End If
            ' The catalog's dashboard folder must be set and must exist before any node is looked
            ' at.
            If FormMain.MainForm.CPConfiguration.CataLogDashboard Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.CataLogDashboard.Equals(String.Empty) Then Exit Sub
            Dim MyLRFolder As System.IO.DirectoryInfo = _
                    New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.CataLogDashboard)
            If Not MyLRFolder.Exists Then Exit Sub

            If TreeViewControl.SelectedNode Is Nothing Then Return
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
            If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
            Dim mySelectedItem As QueryDashBoard = Nothing
            mySelectedItem = CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
            If mySelectedItem Is Nothing Then Return

            Dim myFile As New System.IO.FileInfo(mySelectedItem.ItemFile)

            ' A dashboard whose file no longer exists is not exported.
            If myFile.Exists Then
                FormMain.MainForm.ExportDashboardToCatalog(myFile)
            End If

        Catch excpt As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Works like OnMenuExport, but for the master catalog and with a localized question.
    ''' </summary>
    Private Sub OnMenuExporttoMaster(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExportToMaster.Click
        Try
            If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                If Not MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_MC_NOT_CONFIGURED, _
                    "CubePlayer", MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then Exit Sub
                FormMain.MainForm.OnMenuConfigMasterCatalogFolder(Nothing, System.EventArgs.Empty)
                If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
                If FormMain.MainForm.CPConfiguration.MasterCatalogFolder Is Nothing Then Exit Sub
                If FormMain.MainForm.CPConfiguration.MasterCatalogFolder.Equals(String.Empty) Then
                    Exit Sub
                End If
            End If
            If FormMain.MainForm.CPConfiguration.MasterCataLogDashboard Is Nothing Then Exit Sub
            If FormMain.MainForm.CPConfiguration.MasterCataLogDashboard.Equals(String.Empty) Then Exit Sub

            Dim MyLRFolder As System.IO.DirectoryInfo = _
                    New System.IO.DirectoryInfo(FormMain.MainForm.CPConfiguration.MasterCataLogDashboard)
            If Not MyLRFolder.Exists Then Exit Sub

            If TreeViewControl.SelectedNode Is Nothing Then Return
            If TreeViewControl.SelectedNode.Tag Is Nothing Then Return
            If Not TreeViewControl.SelectedNode.Tag.GetType Is GetType(QueryDashBoard) Then Return
            Dim mySelectedItem As QueryDashBoard = Nothing
            mySelectedItem = CType(TreeViewControl.SelectedNode.Tag, QueryDashBoard)
            If mySelectedItem Is Nothing Then Return

            Dim myFile As New System.IO.FileInfo(mySelectedItem.ItemFile)

            If myFile.Exists Then
                FormMain.MainForm.ExportDashboardToMasterCatalog(myFile)
            End If

        Catch excpt As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Imports a catalog file like GetDashboardfromLRF, as a static copy in the workspace folder,
    ''' using localized messages for a name clash and for an invalid file.
    ''' </summary>
    Friend Function GetDashboardfromCatalogFile(ByVal MyRepositoryFile As CPCatalogFile, _
        ByVal MyShowInTree As Boolean) As QueryDashBoard

        Dim MyReportName As String = ""
        Dim MyReportFullFileName As String = ""
        Dim MyWorkReportFullFileName As String = ""
        Dim MyMessage As String = ""

        If FormMain.MainForm.SolutionClient Is Nothing Then Return Nothing
        MyReportName = MyRepositoryFile.DisplayName
        If MyReportName = "" Then Return Nothing
        MyReportFullFileName = MyRepositoryFile.DisplayFile
        MyWorkReportFullFileName = GetWorkingFileName(WorkspaceDashBoardDirectory, MyReportName, MyRepositoryFile.Extension)
        If MyWorkReportFullFileName = "" Then Return Nothing
        If (System.IO.File.Exists(MyWorkReportFullFileName)) Then
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00061_OBJECT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        CopyDashboardFile(MyReportFullFileName, MyWorkReportFullFileName)

        Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, MyWorkReportFullFileName)
        If myDashBoard.IsValidDocument Then
            myDashBoard.ItemOriginalName = myDashBoard.ItemName
            myDashBoard.ItemOriginalLocation = MyRepositoryFile.DisplayLocation
            myDashBoard.ItemOriginalFile = MyRepositoryFile.DisplayFile

            myDashBoard.ItemName = MyReportName
            myDashBoard.Type = _
                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.DashBoardStatic
            myDashBoard.FriendlyName = MyReportName
            FormMain.MainForm.SolutionClient.TempQueryDashBoards.Add(myDashBoard)

            If Not FormMain.MainForm.DCProjectExplorer Is Nothing Then
                If MyShowInTree Then
                    AddQueryDashBoard(myDashBoard)
                End If
                Dim MyTag As New CPExistingFile(MyRepositoryFile.DisplayFile)
                If MyTag.IsValid Then
                    myDashBoard.Tag = MyTag
                End If
                Return myDashBoard
            End If
        Else
            MyMessage = My.Resources.CubePlayerLocalization.Z00061_IS_NOT_VALID
            MessageBox.Show(MyMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the source to the working path and sets the copy's QueryDashBoard name attribute to
    ''' the destination's base name, for example Sales_1 for Sales_1.dashboard-cfg. File.Copy
    ''' without overwrite throws if the destination exists, so callers check for it first.
    ''' </summary>
    Private Sub CopyDashboardFile(ByVal srcFile As String, ByVal dstFile As String)
        Dim myFile As New System.IO.FileInfo(dstFile)
        System.IO.File.Copy(srcFile, dstFile)
        GarroTix.Utility.Ostalo.RenameXmlDocument(dstFile, "//QueryDashBoard", "name", _
                myFile.Name.Substring(0, myFile.Name.Length - myFile.Extension.Length))
    End Sub

    ''' <summary>
    ''' True when the workspace holds no dashboard.
    ''' </summary>
    Friend ReadOnly Property Prazan() As Boolean
        Get
            ' Counts root nodes only, so it is True after ClearDashBoard.
            Return Me.TreeViewControl.Nodes.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' Empties the workspace's dashboard list.
    ''' </summary>
    Friend Sub ClearDashBoard()
        ' Only the tree is emptied; the dashboard collections and files are left untouched.
        If Me.IsDisposed OrElse Me.TreeViewControl.IsDisposed Then Exit Sub
        Me.TreeViewControl.SelectedNode = Nothing
        Me.TreeViewControl.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' The name and file of each dashboard in the workspace, by name.
    ''' </summary>
    Friend Function GetDashboardNamesAndPaths() As Dictionary(Of String, String)
        ' Walks root nodes only, and the first dashboard with a given ItemName wins. Keys compare
        ' case-sensitively, so Sales and sales give two entries.
        Dim MyResult As New Dictionary(Of String, String)
        For Each MyNode As TreeNode In Me.TreeViewControl.Nodes
            Dim MyDashBoard As QueryDashBoard = TryCast(MyNode.Tag, QueryDashBoard)
            If MyDashBoard IsNot Nothing AndAlso Not MyResult.ContainsKey(MyDashBoard.ItemName) Then MyResult.Add(MyDashBoard.ItemName, MyDashBoard.ItemFile)
        Next
        Return MyResult
    End Function

End Class
End Namespace
