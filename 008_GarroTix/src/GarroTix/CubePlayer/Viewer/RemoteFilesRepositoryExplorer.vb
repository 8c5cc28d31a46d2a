' Shows registered remote Manager4 repositories as a tree of OLAP servers, databases, cubes,
' repository folders, subfolders and files, and opens a chosen file by copying it into local
' working folders. The repository list is kept per user name and account in an XML settings file.
' ReadConfiguration loads or creates that file, the Manager4Repositories getter turns its entries
' into objects, and SaveRepository writes the top-level tree nodes back. A repository connects
' only when its node is first expanded, which a placeholder child makes possible. Mouse handlers
' record the clicked node and fill the context menu according to its Tag type. PrepareTempProject
' creates the Project that query, solution and document opening rely on.
#Region " Imports "

Imports Microsoft.AnalysisServices
Imports GarroTix.Compatibility
Imports System.Xml

Imports SP = GarroTix.Connectors.MSOlap80
Imports SPA = GarroTix.Connectors.MSOlap.Analysis
Imports SPAServices = GarroTix.Connectors.MSOlap.Analysis.Services

Imports GarroTix.Connectors.MSOlap80.VisualComponents
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.CommonMenu2000
Imports GarroTix.Common.Files.Filenames
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.AlphaButton


Imports SPVC = GarroTix.Connectors.MSOlap80.VisualComponents
Imports SPVS = GarroTix.Connectors.MSOlap80.VisualComponents.Solutions

Imports GarroTix.Utility
Imports GarroTix.Controls.MenuButton
Imports GarroTix.Controls.TabListView
Imports GarroTix.Controls.CustomListBox
Imports GarroTix.Controls.ColoredCheckBoxes
Imports GarroTix.Controls.CommonDialog
Imports GarroTix.Controls.StylableTree
Imports GarroTix.Controls.ToolTipWindow
Imports GarroTix.Controls.ToolBar2000
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdDimensionTree
Imports GarroTix.Controls.MSOlap80.AdomdSmartButton
Imports GarroTix.Controls.MSOlap80.AdomdCriteriaButton
Imports GarroTix.Controls.MSOlap80.KPIDesigner
Imports GarroTix.Controls.MSOlap80.MdxEditor
Imports GarroTix.Controls.MSOlap80.CommonInterface
Imports GarroTix.Controls.MSOlap80.QueryDesigner
Imports GarroTix.Controls.MSOlap80.PropertyExplorer
Imports GarroTix.Controls.MSOlap80.QueryDesigner2CPP

Imports C1.Common.C1Brush


Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Drawing
Imports System.Windows.Forms

#End Region




Namespace GarroTix.CubePlayer.Viewer
Public Partial Class RemoteFilesRepositoryExplorer

#Region " Constants "

    ''' <summary>
    ''' Names of the working folders made directly under the workspace explorer's solution
    ''' directory. PrepareTempProject deletes and recreates all three, and the dashboard and static
    ''' report directory properties create theirs on demand.
    ''' </summary>
    Private Const REPOSITORY_WORKSPACE_FOLDER As String = "Repository.Workspace"
    Private Const REPOSITORY_DASHBOARD_FOLDER As String = "Repository.Dashboards"
    Private Const REPOSITORY_STATIC_REPORTS_FOLDER As String = "Repository.StaticReports"

    ''' <summary>
    ''' Element names in the per-user settings XML. A Manager4Repositories element under each User
    ''' element holds one Manager4Repository element per registered repository, and each of those
    ''' holds the three CDATA-valued children named below.
    ''' </summary>
    Private Const ELEMENT_MANAGER4_REPOSITORIES As String = "Manager4Repositories"
    Private Const ELEMENT_MANAGER4_REPOSITORY As String = "Manager4Repository"

    Private Const ELEMENT_DISPLAY_NAME As String = "DisplayName"
    Private Const ELEMENT_DISPLAY_LOCATION As String = "DisplayLocation"
    Private Const ELEMENT_DESCRIPTION As String = "Description"

    ''' <summary>
    ''' Caption of the placeholder child put under a repository node so the tree draws an expander
    ''' before anything is loaded. The expand and refresh handlers recognise an unloaded node by
    ''' this caption being its only child, so no real item may use this text.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"

#End Region

#Region " Member variables "

    ''' <summary>
    ''' Temporary project built by CreateProjectFile. It stays Nothing until PrepareTempProject has
    ''' run with a solution directory set, and every query, solution and dynamic document load
    ''' reaches it through the Project property.
    ''' </summary>
    Private mvarProject As Project
    Private mvarWorkingDirectory As DirectoryInfo
    ''' <summary>
    ''' Running counter behind the S1, S2, ... solution folder names. GetSolutionName increments it
    ''' on every probe and only the constructor sets it, so numbering carries on across calls
    ''' instead of restarting at 1.
    ''' </summary>
    Private mvarSolutionCount As Integer
    ''' <summary>
    ''' Full paths of the dashboard and static report working folders. An empty string means the
    ''' path is not yet known, which makes the matching property create the folder and record the
    ''' path on first use.
    ''' </summary>
    Private mvarDashBoardDirectory As String
    Private mvarStaticReportDirectory As String

    ''' <summary>
    ''' Repositories shown at the top of the tree. This field must be non-Nothing before the
    ''' Manager4Repositories property is read, because the getter reads its Count first.
    ''' </summary>
    Private mvarManager4Repositories As Manager4Repositories

    ''' <summary>
    ''' Context menu items, created in InitialiseControlState and added to PopupMenu in
    ''' OnTreeViewMouseDown according to the clicked node. Their Tag carries the object the click
    ''' applies to.
    ''' </summary>
    Private WithEvents MenuExecuteItem As ToolStripMenuItem
    Private WithEvents MenuDelete As ToolStripMenuItem
    Private WithEvents MenuRefresh As ToolStripMenuItem

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        mvarSolutionCount = 0

        ' Empty paths make DashBoardDirectory and StaticReportDirectory create their folders
        ' lazily when PrepareTempProject has not set them.
        mvarDashBoardDirectory = ""
        mvarStaticReportDirectory = ""
        ' The tooltip is bound to the tree control's window handle. OnTreeViewMouseMove afterwards
        ' only changes its text.
        mvarTooltip = New GarroTix.Common.Tooltips(TreeViewControl.Handle.ToInt32, "", True, 1000, True, _
                                   Color.Ivory, Color.Black)

    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Replaces the menu captions with the localized resource strings. It dereferences the three
    ''' menu items, so InitialiseControlState must have run first or a NullReferenceException
    ''' follows.
    ''' </summary>
    Friend Sub ResetLocalization()

        MenuExecuteItem.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
        MenuDelete.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
        MenuRefresh.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REFRESH

    End Sub

    ''' <summary>
    ''' Builds the context menu items, loads the settings file, and adds one top-level node per
    ''' stored repository. Each node gets a placeholder child, so nothing connects until the user
    ''' expands it.
    ''' </summary>
    Friend Sub InitialiseControlState()

        'PopupMenu menu items
        MenuExecuteItem = New ToolStripMenuItem("Run")
        MenuDelete = New ToolStripMenuItem("Delete")
        MenuRefresh = New ToolStripMenuItem("Refresh")

        ' The numbers index the main form's ImageList16, which the tree is given next, so every
        ' image index used for nodes below refers to that same list.
        MenuExecuteItem.Image = FormMain.MainForm.ImageList16.Images(106)
        MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        MenuRefresh.Image = FormMain.MainForm.ImageList16.Images(29)

        TreeViewControl.ImageList = FormMain.MainForm.ImageList16


        ' Must run before the property read below, because it sets mvarUserNode, from which the
        ' Manager4Repositories getter reads the stored entries. If the settings cannot be read,
        ' mvarUserNode stays Nothing and the list comes back empty.
        ReadConfiguration()

        ' An empty collection here is what makes the getter below rebuild the list from XML, since
        ' it only parses when Count is 0. The getter also replaces this field with the collection
        ' it fills.
        mvarManager4Repositories = New Manager4Repositories

        'Now add the Manager4Repositories to the parent node
        Dim myDummyNode As TreeNode
        ' Reading the property fills mvarManager4Repositories as a side effect; the loop below
        ' iterates the field, not this local.
        Dim myManager4Repositories As Manager4Repositories = Me.Manager4Repositories
        Dim myManager4Repository As Manager4Repository
        Dim myNode As TreeNode

        ' With no stored repositories the tree stays empty; repositories added later arrive
        ' through AddRepository(String).
        If mvarManager4Repositories.Count <= 0 Then
            Exit Sub
        End If

        For Each myManager4Repository In mvarManager4Repositories
            'For each defined Manager4Repository, create a new parent node
            myNode = New TreeNode(myManager4Repository.DisplayName, 137, 137)
            myNode.Tag = myManager4Repository
            'This is so the expander icon is visible at parent level
            myDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
            myNode.Nodes.Add(myDummyNode)

            TreeViewControl.Nodes.Add(myNode)
        Next

    End Sub

    ''' <summary>
    ''' Builds the whole subtree under MyRootNode from the repository's in-memory servers,
    ''' databases, cubes and folders. With MyRefresh False it only mirrors what the objects already
    ''' hold. With True, each level is emptied and re-initialised from the repository before its
    ''' nodes are made, so one refresh reloads every level below. Nodes are only appended, so the
    ''' callers shown pass a new node or clear its children first.
    ''' </summary>
    Private Sub AddRepository(ByVal MyRootNode As TreeNode, ByRef MyRepository As Manager4Repository, _
                              Optional ByVal MyRefresh As Boolean = False)

        ' Returns before touching the tree, so an unconnected repository keeps whatever children
        ' the caller left under the node.
        If MyRepository.IsValid = False Then Exit Sub

        If MyRefresh = True Then
            ' Each level is emptied and then re-initialised; the same pair of steps repeats for
            ' databases, cubes and folders below.
            If MyRepository.OlapServers.Count > 0 Then MyRepository.OlapServers.Clear()
            MyRepository.InitializeRepository()
        End If

        For Each myOlapServer As Manager4OlapServer In MyRepository.OlapServers
            ' Image indices 139, 140 and 141 are used for server, database and cube nodes
            ' respectively, and each node's Tag drives the context menu and refresh handlers.
            Dim myServerNode As TreeNode = New TreeNode(myOlapServer.Name, 139, 139)
            myServerNode.Tag = myOlapServer
            MyRootNode.Nodes.Add(myServerNode)

            'Load the OlapDatabases for this server
            If MyRefresh = True Then
                If myOlapServer.OlapDatabases.Count > 0 Then myOlapServer.OlapDatabases.Clear()
                myOlapServer.InitializeServer()
            End If

            For Each myOlapDatabase As Manager4OlapDatabase In myOlapServer.OlapDatabases
                Dim myDatabaseNode As TreeNode = New TreeNode(myOlapDatabase.Name, 140, 140)
                myDatabaseNode.Tag = myOlapDatabase
                myServerNode.Nodes.Add(myDatabaseNode)

                'Load the Manager4OlapCube for this database
                If MyRefresh = True Then
                    If myOlapDatabase.OlapCubes.Count > 0 Then myOlapDatabase.OlapCubes.Clear()
                    myOlapDatabase.InitializeDatabase()
                End If

                For Each MyOlapCube As Manager4OlapCube In myOlapDatabase.OlapCubes
                    Dim myCubeNode As TreeNode = New TreeNode(MyOlapCube.Name, 141, 141)
                    myCubeNode.Tag = MyOlapCube
                    myDatabaseNode.Nodes.Add(myCubeNode)

                    'Add the remote folders            
                    If MyRefresh = True Then
                        If MyOlapCube.RepositoryFolders.Count > 0 Then MyOlapCube.RepositoryFolders.Clear()
                        MyOlapCube.InitializeCube()
                    End If

                    For Each myRepositoryFolder As RepositoryFolder In MyOlapCube.RepositoryFolders
                        Dim myAddIt As Boolean = False

                        ' Only the five folder types listed here get a node; any other type is
                        ' skipped together with its subfolders and files. The same list appears in
                        ' AddOlapDatabases, AddOlapCubes, AddRemoteFolders, OnTreeViewMouseDown
                        ' and OnMenuRefresh, so a new type has to be added in all six places.
                        Select Case myRepositoryFolder.FolderType
                            Case FolderType.FolderCydalioDashboard
                                myAddIt = True
                            Case FolderType.FolderCydalioDocuments
                                myAddIt = True
                            Case FolderType.CubePlayerDocumentDashBoard
                                myAddIt = True
                            Case FolderType.FolderCydalioStaticReports
                                myAddIt = True
                            Case FolderType.FolderCydalioOlapQueries
                                myAddIt = True
                            Case Else
                                myAddIt = False
                        End Select

                        If myAddIt = True Then
                            If MyRefresh = True Then
                                ' Files are reloaded here only when the folder already holds at
                                ' least one file. A folder whose file list is Nothing or empty is
                                ' left alone at this point, although EnumerateSubfolders below
                                ' re-initialises it anyway when MyRefresh is True.
                                If myRepositoryFolder.RepositoryFiles IsNot Nothing Then
                                    'clear the nodes
                                    If myRepositoryFolder.RepositoryFiles.Count > 0 Then
                                        myRepositoryFolder.RepositoryFiles.Clear()
                                        myRepositoryFolder.InitializeFolder()
                                    End If
                                End If
                            End If

                            ' Folder nodes use image 0 normally and image 1 when selected, unlike
                            ' the other levels, which use one index for both states.
                            Dim myFolderNode As TreeNode = New TreeNode(myRepositoryFolder.Name, 0, 1)
                            myFolderNode.Tag = myRepositoryFolder
                            myCubeNode.Nodes.Add(myFolderNode)

                            'Add subfolders
                            EnumerateSubfolders(myFolderNode, MyRefresh)
                        End If

                    Next

                Next

            Next

        Next

        ' Expanding the root after filling it shows the servers at once, both for a newly added
        ' repository and after a refresh.
        MyRootNode.Expand()

    End Sub

    ''' <summary>
    ''' Lazy-load path used by OnTreeViewBeforeExpand after the placeholder child has been removed,
    ''' and only for a node tagged exactly with Manager4Repository. A repository that is not yet
    ''' valid, has no RepositoryLocation and has a DisplayLocation gets its location set while the
    ''' main form shows a busy cursor and a connecting status. If it is still invalid afterwards, a
    ''' new placeholder keeps the node expandable so a later expand can try again.
    ''' </summary>
    Private Sub AddRepository(ByVal ParentNode As TreeNode)

        Dim myManager4Repository As Manager4Repository

        If ParentNode Is Nothing Then Exit Sub
        If ParentNode.Tag Is Nothing Then Exit Sub
        ' The GetType comparison is exact, so a subclass of Manager4Repository is not handled
        ' here.
        If ParentNode.Tag.GetType IsNot GetType(Manager4Repository) Then Exit Sub

        myManager4Repository = ParentNode.Tag

        If myManager4Repository.IsValid = False Then
            If myManager4Repository.RepositoryLocation = "" Then
                If myManager4Repository.DisplayLocation <> "" Then
                    FormMain.MainForm.Cursor = Cursors.AppStarting
                    FormMain.MainForm.SetPanelStatus("Connecting to the repository '" + myManager4Repository.DisplayLocation + "'")
                    ' Repositories built from the settings file carry only DisplayName and
                    ' DisplayLocation, as the Manager4Repositories getter shows. This assignment
                    ' is the one step taken between the two IsValid checks.
                    myManager4Repository.RepositoryLocation = myManager4Repository.DisplayLocation

                End If
            End If
        End If

        ' Status text and cursor are reset on every path, including when no connection attempt was
        ' made.
        FormMain.MainForm.SetPanelStatus("")
        FormMain.MainForm.Cursor = Cursors.Default

        ' Re-adding the placeholder keeps the expander. OnTreeViewAfterExpand then collapses the
        ' node, and the next expand repeats the connection attempt.
        If myManager4Repository.IsValid = False Then
            'Create at least the servers node
            Dim myDummyNode As TreeNode = New TreeNode(DUMMY_NODE_CAPTION)
            ParentNode.Nodes.Add(myDummyNode)
        End If

        ' For a repository that is still invalid, this call returns at once, leaving only the
        ' placeholder under the node.
        AddRepository(ParentNode, myManager4Repository)

    End Sub

    ''' <summary>
    ''' Registers a repository typed in by location. It rejects a location already in the collection
    ''' and one whose new instance reports invalid, telling the user by message box in both cases.
    ''' Otherwise it shows the repository as a top-level node with the location as both display name
    ''' and location, fills its subtree at once without refresh, adds it to the collection and saves
    ''' the list. A save failure is reported in a message box rather than thrown.
    ''' </summary>
    Friend Sub AddRepository(ByVal MyRepositoryLocation As String)

        ' The collection is indexed by the location string, and any non-Nothing result is treated
        ' as a duplicate.
        Dim myManager4Repository As Manager4Repository = mvarManager4Repositories(MyRepositoryLocation)
        If myManager4Repository Is Nothing = False Then
            MessageBox.Show("Remote Manager4 repository with name:" & vbCrLf & _
                            vbCrLf & _
                            MyRepositoryLocation & vbCrLf & _
                            vbCrLf & _
                            "already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        myManager4Repository = New Manager4Repository(MyRepositoryLocation)

        If myManager4Repository.IsValid = False Then
            MessageBox.Show("Remote Manager4 repository with name:" & vbCrLf & _
                            vbCrLf & _
                            MyRepositoryLocation & vbCrLf & _
                            vbCrLf & _
                            "is not valid.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        myManager4Repository.DisplayName = MyRepositoryLocation
        myManager4Repository.DisplayLocation = MyRepositoryLocation

        'Create this Manager4Repository
        'For each defined Manager4Repository, create a new parent node
        Dim myNode As TreeNode = New TreeNode(MyRepositoryLocation, 137, 137)
        myNode.Tag = myManager4Repository
        ' The node has to be in the tree before SaveRepository runs, because saving writes out the
        ' top-level tree nodes, not the collection.
        TreeViewControl.Nodes.Add(myNode)

        AddRepository(myNode, myManager4Repository)

        mvarManager4Repositories.Add(myManager4Repository, True)

        'Save new repository
        Try
            SaveRepository()
        Catch ex As System.Exception
            'Failure in writing the file
            MessageBox.Show("Add M4 reporsitory, save it" & vbCrLf & vbCrLf & _
                                   ex.Message.ToString() & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString()), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the local working area under the workspace explorer's solution directory. It deletes
    ''' the workspace, dashboard and static report folders with all their contents, recreates them,
    ''' writes a fresh temporary project into the workspace folder and records the other two paths.
    ''' Anything copied there by earlier opens is lost. Nothing happens when no solution directory
    ''' is set, and any exception ends the method silently at whatever point it had reached.
    ''' </summary>
    Friend Sub PrepareTempProject()

        Dim myDirectory As DirectoryInfo
        Dim myErrorInfo As VirtualErrorInfoBase

        Try
            If FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory IsNot Nothing Then
                myDirectory = New DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName + "\" + REPOSITORY_WORKSPACE_FOLDER)
                If myDirectory.Exists = True Then
                    ' The recursive delete removes files copied in earlier runs, so later copies
                    ' can take their plain base names again.
                    myDirectory.Delete(True)
                End If

                myDirectory = New DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName + "\" + REPOSITORY_DASHBOARD_FOLDER)
                If myDirectory.Exists = True Then
                    myDirectory.Delete(True)
                End If

                myDirectory = New DirectoryInfo(FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.FullName + "\" + REPOSITORY_STATIC_REPORTS_FOLDER)
                If myDirectory.Exists = True Then
                    myDirectory.Delete(True)
                End If

                myDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(REPOSITORY_WORKSPACE_FOLDER)
                myErrorInfo = Nothing
                CreateProjectFile(myDirectory, myErrorInfo)

                myDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(REPOSITORY_DASHBOARD_FOLDER)
                ' Recording the path here stops DashBoardDirectory from creating the folder a
                ' second time.
                mvarDashBoardDirectory = myDirectory.FullName

                myDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(REPOSITORY_STATIC_REPORTS_FOLDER)
                mvarStaticReportDirectory = myDirectory.FullName
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the subtree under a server node the same way the server part of AddRepository does:
    ''' databases, their cubes, and the listed folder types with their subfolders. Any exception
    ''' stops the build silently, leaving whatever nodes were already added, and the node is
    ''' expanded either way. OnMenuRefresh clears the node's children before calling this with
    ''' MyRefresh True.
    ''' </summary>
    Private Sub AddOlapDatabases(ByVal MyServerNode As TreeNode, ByRef MyServer As Manager4OlapServer, _
                                 Optional ByVal MyRefresh As Boolean = False)

        Try
            'Load the OlapDatabases for this server
            If MyRefresh = True Then
                If MyServer.OlapDatabases.Count > 0 Then MyServer.OlapDatabases.Clear()
                MyServer.InitializeServer()
            End If

            For Each myOlapDatabase As Manager4OlapDatabase In MyServer.OlapDatabases
                Dim myDatabaseNode As TreeNode = New TreeNode(myOlapDatabase.Name, 140, 140)
                myDatabaseNode.Tag = myOlapDatabase
                MyServerNode.Nodes.Add(myDatabaseNode)

                'Load the Manager4OlapCube for this database
                If MyRefresh = True Then
                    If myOlapDatabase.OlapCubes.Count > 0 Then myOlapDatabase.OlapCubes.Clear()
                    myOlapDatabase.InitializeDatabase()
                End If

                For Each MyOlapCube As Manager4OlapCube In myOlapDatabase.OlapCubes
                    Dim myCubeNode As TreeNode = New TreeNode(MyOlapCube.Name, 141, 141)
                    myCubeNode.Tag = MyOlapCube
                    myDatabaseNode.Nodes.Add(myCubeNode)

                    'Add the remote folders            
                    If MyRefresh = True Then
                        If MyOlapCube.RepositoryFolders.Count > 0 Then MyOlapCube.RepositoryFolders.Clear()
                        MyOlapCube.InitializeCube()
                    End If

                    For Each myRepositoryFolder As RepositoryFolder In MyOlapCube.RepositoryFolders
                        Dim myAddIt As Boolean = False

                        Select Case myRepositoryFolder.FolderType
                            Case FolderType.FolderCydalioDashboard
                                myAddIt = True
                            Case FolderType.FolderCydalioDocuments
                                myAddIt = True
                            Case FolderType.CubePlayerDocumentDashBoard
                                myAddIt = True
                            Case FolderType.FolderCydalioStaticReports
                                myAddIt = True
                            Case FolderType.FolderCydalioOlapQueries
                                myAddIt = True
                            Case Else
                                myAddIt = False
                        End Select

                        If myAddIt = True Then
                            If MyRefresh = True Then
                                If myRepositoryFolder.RepositoryFiles IsNot Nothing Then
                                    'clear the nodes
                                    If myRepositoryFolder.RepositoryFiles.Count > 0 Then
                                        myRepositoryFolder.RepositoryFiles.Clear()
                                        myRepositoryFolder.InitializeFolder()
                                    End If
                                End If
                            End If

                            Dim myFolderNode As TreeNode = New TreeNode(myRepositoryFolder.Name, 0, 1)
                            myFolderNode.Tag = myRepositoryFolder
                            myCubeNode.Nodes.Add(myFolderNode)

                            'Add subfolders
                            EnumerateSubfolders(myFolderNode, MyRefresh)
                        End If

                    Next

                Next

            Next
        Catch ex As System.Exception

        End Try

        MyServerNode.Expand()

    End Sub

    ''' <summary>
    ''' Database-level counterpart of AddOlapDatabases. It adds cubes and their listed folder types
    ''' under MyDatabaseNode, swallows errors the same way, and expands the node even after a
    ''' failure.
    ''' </summary>
    Private Sub AddOlapCubes(ByVal MyDatabaseNode As TreeNode, ByRef MyDatabase As Manager4OlapDatabase, _
                             Optional ByVal MyRefresh As Boolean = False)

        Try
            'Load the Manager4OlapCube for this database
            If MyRefresh = True Then
                If MyDatabase.OlapCubes.Count > 0 Then MyDatabase.OlapCubes.Clear()
                MyDatabase.InitializeDatabase()
            End If

            For Each MyOlapCube As Manager4OlapCube In MyDatabase.OlapCubes
                Dim myCubeNode As TreeNode = New TreeNode(MyOlapCube.Name, 141, 141)
                myCubeNode.Tag = MyOlapCube
                MyDatabaseNode.Nodes.Add(myCubeNode)

                'Add the remote folders            
                If MyRefresh = True Then
                    If MyOlapCube.RepositoryFolders.Count > 0 Then MyOlapCube.RepositoryFolders.Clear()
                    MyOlapCube.InitializeCube()
                End If

                For Each myRepositoryFolder As RepositoryFolder In MyOlapCube.RepositoryFolders
                    Dim myAddIt As Boolean = False

                    Select Case myRepositoryFolder.FolderType
                        Case FolderType.FolderCydalioDashboard
                            myAddIt = True
                        Case FolderType.FolderCydalioDocuments
                            myAddIt = True
                        Case FolderType.CubePlayerDocumentDashBoard
                            myAddIt = True
                        Case FolderType.FolderCydalioStaticReports
                            myAddIt = True
                        Case FolderType.FolderCydalioOlapQueries
                            myAddIt = True
                        Case Else
                            myAddIt = False
                    End Select

                    If myAddIt = True Then
                        If MyRefresh = True Then
                            If myRepositoryFolder.RepositoryFiles IsNot Nothing Then
                                'clear the nodes
                                If myRepositoryFolder.RepositoryFiles.Count > 0 Then
                                    myRepositoryFolder.RepositoryFiles.Clear()
                                    myRepositoryFolder.InitializeFolder()
                                End If
                            End If
                        End If

                        Dim myFolderNode As TreeNode = New TreeNode(myRepositoryFolder.Name, 0, 1)
                        myFolderNode.Tag = myRepositoryFolder
                        myCubeNode.Nodes.Add(myFolderNode)

                        'Add subfolders
                        EnumerateSubfolders(myFolderNode, MyRefresh)
                    End If

                Next

            Next
        Catch ex As System.Exception

        End Try

        MyDatabaseNode.Expand()

    End Sub

    ''' <summary>
    ''' Cube-level counterpart of AddOlapDatabases. Only repository folders of the five listed
    ''' types, with their subfolders, go under MyCubeNode; errors end the build silently and the
    ''' node is still expanded.
    ''' </summary>
    Private Sub AddRemoteFolders(ByVal MyCubeNode As TreeNode, ByRef MyCube As Manager4OlapCube, _
                                 Optional ByVal MyRefresh As Boolean = False)

        Try
            'Load the remote folders for this cube
            If MyRefresh = True Then
                If MyCube.RepositoryFolders.Count > 0 Then MyCube.RepositoryFolders.Clear()
                MyCube.InitializeCube()
            End If

            For Each myRepositoryFolder As RepositoryFolder In MyCube.RepositoryFolders
                Dim myAddIt As Boolean = False

                Select Case myRepositoryFolder.FolderType
                    Case FolderType.FolderCydalioDashboard
                        myAddIt = True
                    Case FolderType.FolderCydalioDocuments
                        myAddIt = True
                    Case FolderType.CubePlayerDocumentDashBoard
                        myAddIt = True
                    Case FolderType.FolderCydalioStaticReports
                        myAddIt = True
                    Case FolderType.FolderCydalioOlapQueries
                        myAddIt = True
                    Case Else
                        myAddIt = False
                End Select

                If myAddIt = True Then
                    If MyRefresh = True Then
                        If myRepositoryFolder.RepositoryFiles IsNot Nothing Then
                            'clear the nodes
                            If myRepositoryFolder.RepositoryFiles.Count > 0 Then
                                myRepositoryFolder.RepositoryFiles.Clear()
                                myRepositoryFolder.InitializeFolder()
                            End If
                        End If
                    End If

                    Dim myFolderNode As TreeNode = New TreeNode(myRepositoryFolder.Name, 0, 1)
                    myFolderNode.Tag = myRepositoryFolder
                    MyCubeNode.Nodes.Add(myFolderNode)

                    'Add subfolders
                    EnumerateSubfolders(myFolderNode, MyRefresh)
                End If

            Next
        Catch ex As System.Exception

        End Try

        MyCubeNode.Expand()

    End Sub

    ''' <summary>
    ''' Writes a minimal project file inside the given directory, named after that directory, then
    ''' loads it as the temporary Project. For the folder C:\Sol\Repository.Workspace the file is
    ''' C:\Sol\Repository.Workspace\Repository.Workspace.project-cfg. It holds a Project element
    ''' with name, location and an empty description attribute, plus an empty Solutions child.
    ''' Returns True only when the loaded project is a valid document; an exception fills
    ''' MyErrorInfo and returns False.
    ''' </summary>
    Private Function CreateProjectFile(ByRef MyDirectoryInfo As DirectoryInfo, _
                                       ByRef MyErrorInfo As SP.ErrorInfo.VirtualErrorInfoBase) As Boolean

        Try
            Dim mystrFileName As String = MyDirectoryInfo.FullName + "\" + MyDirectoryInfo.Name + ".project-cfg"
            Dim myXMLDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim myXMLDeclaration As XmlDeclaration = myXMLDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim myXMLElementProject, myXMLElement As XmlElement

            myXMLElementProject = myXMLDoc.CreateElement("Project")
            myXMLElementProject.SetAttribute("name", MyDirectoryInfo.Name)
            myXMLElementProject.SetAttribute("location", MyDirectoryInfo.FullName)
            myXMLElementProject.SetAttribute("description", "")

            myXMLDoc.AppendChild(myXMLElementProject)
            ' InsertBefore places the declaration ahead of the root element that was appended
            ' first, so the saved file starts with the declaration.
            myXMLDoc.InsertBefore(myXMLDeclaration, myXMLElementProject)

            myXMLElement = myXMLDoc.CreateElement("Solutions")
            myXMLElementProject.AppendChild(myXMLElement)

            myXMLDoc.Save(mystrFileName)

            ' mvarProject is replaced even when the document proves invalid; in that case only
            ' IsTempProject is left unset.
            mvarProject = New Project(FormMain.MainForm.SolutionClient, mystrFileName)

            If mvarProject.IsValidDocument = True Then
                mvarProject.IsTempProject = True
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.VBErrors, ErrorSeverityEnum.Error, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds a node for each subfolder of the folder tagged on ParentNode, recursing depth first, so
    ''' each subfolder's own children are built before the subfolder is attached. With MyRefresh
    ''' True, only this folder's subfolder and file lists are cleared and re-initialised.
    ''' ParentNode.Tag must hold a RepositoryFolder.
    ''' </summary>
    Private Sub EnumerateSubfolders(ByVal ParentNode As TreeNode, Optional ByVal MyRefresh As Boolean = False)

        Dim mySubfolderNode As TreeNode
        Dim myRepositoryFolder As RepositoryFolder = ParentNode.Tag
        Dim mySubfolder As RepositoryFolder
        Dim mySubfolders As RepositoryFolders

        If MyRefresh = True Then
            If myRepositoryFolder.SubFolders Is Nothing = False Then
                If myRepositoryFolder.SubFolders.Count > 0 Then
                    myRepositoryFolder.SubFolders.Clear()
                End If
            End If

            If myRepositoryFolder.RepositoryFiles Is Nothing = False Then
                If myRepositoryFolder.RepositoryFiles.Count > 0 Then
                    myRepositoryFolder.RepositoryFiles.Clear()
                End If
            End If

            myRepositoryFolder.InitializeFolder()
        End If

        'Look for subfolders 
        mySubfolders = myRepositoryFolder.SubFolders

        For Each mySubfolder In mySubfolders
            mySubfolderNode = New TreeNode(mySubfolder.Name, 0, 1)
            mySubfolderNode.Tag = mySubfolder
            ' No refresh flag is passed on, so deeper folders show whatever their objects already
            ' hold and only the folder at the top of a refresh is reloaded.
            EnumerateSubfolders(mySubfolderNode)

            ParentNode.Nodes.Add(mySubfolderNode)
        Next

    End Sub

    ''' <summary>
    ''' Shows the files of the folder tagged on ParentNode as child nodes with image 138. Each node
    ''' is named without its extension and tagged with its RepositoryFile for running, tooltips and
    ''' dragging. When the folder holds any file, every existing child of ParentNode is cleared
    ''' first, subfolder nodes included; when it holds none, the existing children stay. It runs on
    ''' each press on a listed folder and after a folder refresh, so the list is rebuilt each time
    ''' rather than appended to.
    ''' </summary>
    Private Sub ListFiles(ByVal ParentNode As TreeNode)

        Me.Cursor = Cursors.WaitCursor

        'List the subfolders for the node
        Dim myRepositoryFolder As RepositoryFolder = ParentNode.Tag
        Dim myRepositoryFile As RepositoryFile
        Dim myChildNode As TreeNode
        Dim myAdditionalInfo As String

        If myRepositoryFolder.RepositoryFiles Is Nothing = False Then
            If myRepositoryFolder.RepositoryFiles.Count > 0 Then
                ParentNode.Nodes.Clear()
            End If
        End If

        For Each myRepositoryFile In myRepositoryFolder.RepositoryFiles

            Select Case myRepositoryFile.FileType
                Case FileType.FileCydalioDashboard
                    myAdditionalInfo = "CubePlayer dashboard"
                Case FileType.FileCydalioDocument
                    myAdditionalInfo = "CubePlayer document"
                Case FileType.FileCydalioStaticReport
                    myAdditionalInfo = "CubePlayer static report"
                Case FileType.Manager4Analysis
                    myAdditionalInfo = "Olap query"
                Case Else
                    myAdditionalInfo = "Unknown document"
            End Select

            myChildNode = New TreeNode(GetFileNameWithoutExtension(myRepositoryFile))
            myChildNode.ImageIndex = 138
            myChildNode.SelectedImageIndex = 138
            myChildNode.Tag = myRepositoryFile
            ParentNode.Nodes.Add(myChildNode)
        Next

        ' The node is expanded only when something is under it, so an empty folder does not open
        ' onto nothing.
        If ParentNode.GetNodeCount(False) > 0 Then ParentNode.Expand()

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Strips the extension with Replace, which removes every occurrence of the extension text, not
    ''' just the trailing one. For report.xml.bak.xml with extension .xml the result is report.bak.
    ''' The same Replace pattern builds the base names in the Get methods below.
    ''' </summary>
    Friend Function GetFileNameWithoutExtension(ByVal MyRepositoryFile As RepositoryFile) As String

        Dim myFileName As String = ""

        myFileName = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")

        Return myFileName

    End Function

    ''' <summary>
    ''' Copies a repository dashboard into the dashboard working folder under a free name and opens
    ''' it as a temporary QueryDashBoard. GetRemoteFileName picks a name that no existing file, and
    ''' no loaded dashboard, already uses, so the copy does not overwrite anything. Returns Nothing
    ''' for an empty name, an invalid document or any exception.
    ''' </summary>
    Private Function GetDashBoard(ByVal MyRepositoryFile As RepositoryFile) As QueryDashBoard

        Try
            Dim myStartName As String = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")
            Dim myFullFileName As String = GetRemoteFileName(DashBoardDirectory, myStartName, MyRepositoryFile.FileInfo.Extension)

            If myFullFileName = "" Then Return Nothing

            If System.IO.File.Exists(myFullFileName) = False Then System.IO.File.Copy(MyRepositoryFile.FileInfo.FullName, myFullFileName)

            Dim myDashBoard As New QueryDashBoard(FormMain.MainForm.SolutionClient, myFullFileName)
            If myDashBoard.IsValidDocument = True Then
                myDashBoard.IsTempDashBoard = True
                Return myDashBoard
            Else
                Return Nothing
            End If
        Catch ex As System.Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same copy-then-open steps for dynamic documents, except the copy goes into the temporary
    ''' project's folder and the document is created against that Project. PrepareTempProject must
    ''' therefore have run; without a Project, the property access throws and the method returns
    ''' Nothing.
    ''' </summary>
    Private Function GetDynamicDocument(ByVal MyRepositoryFile As RepositoryFile) As QueryDynamicDocument

        Try
            Dim myStartName As String = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")
            Dim myFullFileName As String = GetRemoteFileName(Project.ItemLocation, myStartName, MyRepositoryFile.FileInfo.Extension)

            If myFullFileName = "" Then Return Nothing

            If System.IO.File.Exists(myFullFileName) = False Then
                System.IO.File.Copy(MyRepositoryFile.FileInfo.FullName, myFullFileName)
            End If

            Dim myDocument As New QueryDynamicDocument(FormMain.MainForm.SolutionClient, Project, myFullFileName)

            If myDocument.IsValidDocument = True Then
                myDocument.IsTempDocument = True
                Return myDocument
            Else
                Return Nothing
            End If
        Catch ex As System.Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Static report version of the same copy-then-open steps, copying into the static report
    ''' working folder, which StaticReportDirectory creates if needed.
    ''' </summary>
    Private Function GetStaticReport(ByVal MyRepositoryFile As RepositoryFile) As StaticReport

        Try
            Dim myStartName As String = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")
            Dim myFullFileName As String = GetRemoteFileName(StaticReportDirectory, myStartName, MyRepositoryFile.FileInfo.Extension)

            If myFullFileName = "" Then Return Nothing

            If System.IO.File.Exists(myFullFileName) = False Then
                System.IO.File.Copy(MyRepositoryFile.FileInfo.FullName, myFullFileName)
            End If

            Dim myStaticReport As New StaticReport(FormMain.MainForm.SolutionClient, myFullFileName)
            If myStaticReport.IsValidDocument = True Then
                myStaticReport.IsTempStaticReport = True
                Return myStaticReport
            Else
                Return Nothing
            End If
        Catch ex As System.Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Wraps one query file in a new solution. It takes a fresh S&lt;n&gt; name and creates that
    ''' folder under the project with Designers, Editors and Documents subfolders. It then sets
    ''' server, database and cube from the file, registers the solution, copies the file into
    ''' Editors under a free name, and opens it as a QueryEditor registered with the solution.
    ''' Returns Nothing if the folder already exists, registration fails, the editor is invalid or
    ''' anything throws. The three overloads differ only in where the server, database and cube
    ''' names come from.
    ''' </summary>
    Friend Function GetQueryEditor(ByVal MyRepositoryFile As CPExistingFile) As QueryEditor

        Try
            Dim mySolutionName As String = GetSolutionName()
            Dim mySolution As New Solution(Me.Project)
            Dim myDirectory As New DirectoryInfo(Me.Project.ItemLocation + "\" + mySolutionName)
            Dim myErrorInfo As VirtualErrorInfoBase
            Dim myRemoteQueryEditor As QueryEditor = Nothing

            ' GetSolutionName returns a name whose folder it found missing, so this branch is the
            ' normal path; if the folder does exist, the method returns Nothing.
            If myDirectory.Exists = False Then
                myDirectory.Create()

                'Add the default folders
                myDirectory.CreateSubdirectory("Designers")
                myDirectory.CreateSubdirectory("Editors")
                myDirectory.CreateSubdirectory("Documents")

                mySolution.ItemName = mySolutionName
                mySolution.ItemDescription = ""
                mySolution.DisplayName = mySolutionName

                'Set the server, database and cube
                mySolution.ServerName = MyRepositoryFile.ServerName
                mySolution.DatabaseName = MyRepositoryFile.DatabaseName
                mySolution.CubeName = MyRepositoryFile.CubeName

                myErrorInfo = Nothing
                ' When registration fails, the folders just created stay on disk and the method
                ' returns Nothing.
                If Project.RegisterSolution(mySolution, myErrorInfo) = True Then
                    Dim myQueryName As String = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")
                    ' The target is <project>\S<n>\Editors\<base><ext>, with a number appended to
                    ' the base when that file exists: Sales.xml, then Sales1.xml.
                    Dim myFullFileName As String = GetRemoteFileName(mySolution.Project.ItemLocation + "\" + mySolution.ItemName + "\Editors", myQueryName, MyRepositoryFile.FileInfo.Extension)

                    If System.IO.File.Exists(myFullFileName) = False Then
                        System.IO.File.Copy(MyRepositoryFile.FileInfo.FullName, myFullFileName)
                    End If

                    myRemoteQueryEditor = New QueryEditor(mySolution, myFullFileName)
                    If myRemoteQueryEditor.IsValidDocument = True Then
                        mySolution.RegisterEditorQuery(myRemoteQueryEditor, myErrorInfo)
                    Else
                        Return Nothing
                    End If

                    'Return the Query 
                    Return myRemoteQueryEditor
                End If
            End If
        Catch ex As System.Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same as the CPExistingFile overload; server, database and cube names come from the
    ''' CPRepositoryFile's own properties.
    ''' </summary>
    Friend Function GetQueryEditor(ByVal MyRepositoryFile As CPRepositoryFile) As QueryEditor

        Try
            Dim mySolutionName As String = GetSolutionName()
            Dim mySolution As New Solution(Me.Project)
            Dim myDirectory As New DirectoryInfo(Me.Project.ItemLocation + "\" + mySolutionName)
            Dim myErrorInfo As VirtualErrorInfoBase
            Dim myRemoteQueryEditor As QueryEditor = Nothing

            If myDirectory.Exists = False Then
                myDirectory.Create()

                'Add the default folders
                myDirectory.CreateSubdirectory("Designers")
                myDirectory.CreateSubdirectory("Editors")
                myDirectory.CreateSubdirectory("Documents")

                mySolution.ItemName = mySolutionName
                mySolution.ItemDescription = ""
                mySolution.DisplayName = mySolutionName

                'Set the server, database and cube
                mySolution.ServerName = MyRepositoryFile.ServerName
                mySolution.DatabaseName = MyRepositoryFile.DatabaseName
                mySolution.CubeName = MyRepositoryFile.CubeName

                myErrorInfo = Nothing
                If Project.RegisterSolution(mySolution, myErrorInfo) = True Then
                    Dim myQueryName As String = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")
                    Dim myFullFileName As String = GetRemoteFileName(mySolution.Project.ItemLocation + "\" + mySolution.ItemName + "\Editors", myQueryName, MyRepositoryFile.FileInfo.Extension)

                    If System.IO.File.Exists(myFullFileName) = False Then
                        System.IO.File.Copy(MyRepositoryFile.FileInfo.FullName, myFullFileName)
                    End If

                    myRemoteQueryEditor = New QueryEditor(mySolution, myFullFileName)
                    If myRemoteQueryEditor.IsValidDocument = True Then
                        mySolution.RegisterEditorQuery(myRemoteQueryEditor, myErrorInfo)
                    Else
                        Return Nothing
                    End If

                    'Return the Query 
                    Return myRemoteQueryEditor
                End If
            End If
        Catch ex As System.Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same again for a tree RepositoryFile, taking the names from the OlapServer, OlapDatabase and
    ''' OlapCube objects it refers to. RunRepositoryFile calls this overload for OLAP query files.
    ''' </summary>
    Friend Function GetQueryEditor(ByVal MyRepositoryFile As RepositoryFile) As QueryEditor

        Try
            Dim mySolutionName As String = GetSolutionName()
            Dim mySolution As New Solution(Me.Project)
            Dim myDirectory As New DirectoryInfo(Me.Project.ItemLocation + "\" + mySolutionName)
            Dim myErrorInfo As VirtualErrorInfoBase
            Dim myRemoteQueryEditor As QueryEditor = Nothing

            If myDirectory.Exists = False Then
                myDirectory.Create()

                'Add the default folders
                myDirectory.CreateSubdirectory("Designers")
                myDirectory.CreateSubdirectory("Editors")
                myDirectory.CreateSubdirectory("Documents")

                mySolution.ItemName = mySolutionName
                mySolution.ItemDescription = ""
                mySolution.DisplayName = mySolutionName

                'Set the server, database and cube
                mySolution.ServerName = MyRepositoryFile.OlapServer.Name
                mySolution.DatabaseName = MyRepositoryFile.OlapDatabase.Name
                mySolution.CubeName = MyRepositoryFile.OlapCube.Name

                myErrorInfo = Nothing
                If Project.RegisterSolution(mySolution, myErrorInfo) = True Then
                    Dim myQueryName As String = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.Extension, "")
                    Dim myFullFileName As String = GetRemoteFileName(mySolution.Project.ItemLocation + "\" + mySolution.ItemName + "\Editors", myQueryName, MyRepositoryFile.FileInfo.Extension)

                    If System.IO.File.Exists(myFullFileName) = False Then
                        System.IO.File.Copy(MyRepositoryFile.FileInfo.FullName, myFullFileName)
                    End If

                    myRemoteQueryEditor = New QueryEditor(mySolution, myFullFileName)
                    If myRemoteQueryEditor.IsValidDocument = True Then
                        mySolution.RegisterEditorQuery(myRemoteQueryEditor, myErrorInfo)
                    Else
                        Return Nothing
                    End If

                    'Return the Query 
                    Return myRemoteQueryEditor
                End If
            End If
        Catch ex As System.Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Builds a new solution from a Manager4 analysis file that may hold several queries. It
    ''' creates and registers an S&lt;n&gt; solution as GetQueryEditor does, then parses the file
    ''' into temporary editors. For each editor of exactly type QueryTempEditor, it fixes the name,
    ''' copies the solution's server, database and cube onto it, adds it through AddManager4Query,
    ''' and registers a QueryEditor reloaded from the resulting file. Returns the solution even if
    ''' no editor ended up registered. Returns Nothing when parsing yields no editors, the folder
    ''' exists or registration fails. Exceptions are not caught here.
    ''' </summary>
    Friend Function GetSolution(ByVal MyRepositoryFile As CPExistingFile) As Solution

        Dim mySolutionName As String = GetSolutionName()
        Dim mySolution As New Solution(Me.Project)
        Dim myDirectory As New DirectoryInfo(Me.Project.ItemLocation + "\" + mySolutionName)
        Dim myErrorInfo As VirtualErrorInfoBase

        If myDirectory.Exists = False Then
            myDirectory.Create()

            'Add the default folders
            myDirectory.CreateSubdirectory("Designers")
            myDirectory.CreateSubdirectory("Editors")
            myDirectory.CreateSubdirectory("Documents")

            mySolution.ItemName = mySolutionName
            mySolution.ItemDescription = ""
            mySolution.DisplayName = mySolutionName

            'Set the server, database and cube
            mySolution.ServerName = MyRepositoryFile.ServerName
            mySolution.DatabaseName = MyRepositoryFile.DatabaseName
            mySolution.CubeName = MyRepositoryFile.CubeName

            myErrorInfo = Nothing
            If Project.RegisterSolution(mySolution, myErrorInfo) = True Then
                Dim myQueryTempEditors As QueryTempEditors = mySolution.ParseManager4Query(MyRepositoryFile.FileInfo.FullName)
                If myQueryTempEditors Is Nothing Then Return Nothing
                If myQueryTempEditors.Count <= 0 Then Return Nothing

                Dim myTempEditor As QueryTempEditor
                Dim myShortFileName As String
                Dim myGeneratedFileName As String
                Dim myQueryEditor As QueryEditor

                For Each myTempEditor In myQueryTempEditors
                    If myTempEditor.GetType Is GetType(QueryTempEditor) Then
                        ' A missing or empty query name becomes Query, and a named query keeps its
                        ' own name.
                        If myTempEditor.ItemName Is Nothing Then
                            myShortFileName = "Query"
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        ElseIf myTempEditor.ItemName = "" Then
                            myShortFileName = "Query"
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        Else
                            myShortFileName = myTempEditor.ItemName
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        End If

                        ' A name containing any of \ / : * ? " < > | is replaced by Query, so
                        ' Sales/Region becomes Query. These are the characters Windows forbids in
                        ' file names.
                        If myTempEditor.ItemName.Trim.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) <> -1 Then
                            myTempEditor.ItemName = "Query"
                        End If

                        myTempEditor.ServerName = mySolution.ServerName
                        myTempEditor.DatabaseName = mySolution.DatabaseName
                        myTempEditor.CubeName = mySolution.CubeName

                        ' AddManager4Query returns an editor whose ItemFile is reopened as a fresh
                        ' QueryEditor. Only a valid reopened editor is registered, and a Nothing
                        ' result simply skips this query.
                        myQueryEditor = mySolution.AddManager4Query(myTempEditor)

                        If myQueryEditor Is Nothing = False Then
                            myQueryEditor = New QueryEditor(mySolution, myQueryEditor.ItemFile)
                            If myQueryEditor.IsValidDocument = True Then
                                mySolution.RegisterEditorQuery(myQueryEditor, myErrorInfo)
                            End If
                        End If
                    End If
                Next

                If mySolution Is Nothing = False Then
                    Return mySolution
                End If
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Same as the CPExistingFile overload, with server, database and cube names taken from the
    ''' CPRepositoryFile.
    ''' </summary>
    Friend Function GetSolution(ByVal MyRepositoryFile As CPRepositoryFile) As Solution

        Dim mySolutionName As String = GetSolutionName()
        Dim mySolution As New Solution(Me.Project)
        Dim myDirectory As New DirectoryInfo(Me.Project.ItemLocation + "\" + mySolutionName)
        Dim myErrorInfo As VirtualErrorInfoBase

        If myDirectory.Exists = False Then
            myDirectory.Create()

            'Add the default folders
            myDirectory.CreateSubdirectory("Designers")
            myDirectory.CreateSubdirectory("Editors")
            myDirectory.CreateSubdirectory("Documents")

            mySolution.ItemName = mySolutionName
            mySolution.ItemDescription = ""
            mySolution.DisplayName = mySolutionName

            'Set the server, database and cube
            mySolution.ServerName = MyRepositoryFile.ServerName
            mySolution.DatabaseName = MyRepositoryFile.DatabaseName
            mySolution.CubeName = MyRepositoryFile.CubeName

            myErrorInfo = Nothing
            If Project.RegisterSolution(mySolution, myErrorInfo) = True Then
                Dim myQueryTempEditors As QueryTempEditors = mySolution.ParseManager4Query(MyRepositoryFile.FileInfo.FullName)
                If myQueryTempEditors Is Nothing Then Return Nothing
                If myQueryTempEditors.Count <= 0 Then Return Nothing

                Dim myTempEditor As QueryTempEditor
                Dim myShortFileName As String
                Dim myGeneratedFileName As String
                Dim myQueryEditor As QueryEditor

                For Each myTempEditor In myQueryTempEditors
                    If myTempEditor.GetType Is GetType(QueryTempEditor) Then
                        If myTempEditor.ItemName Is Nothing Then
                            myShortFileName = "Query"
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        ElseIf myTempEditor.ItemName = "" Then
                            myShortFileName = "Query"
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        Else
                            myShortFileName = myTempEditor.ItemName
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        End If

                        If myTempEditor.ItemName.Trim.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) <> -1 Then
                            myTempEditor.ItemName = "Query"
                        End If

                        myTempEditor.ServerName = mySolution.ServerName
                        myTempEditor.DatabaseName = mySolution.DatabaseName
                        myTempEditor.CubeName = mySolution.CubeName

                        myQueryEditor = mySolution.AddManager4Query(myTempEditor)

                        If myQueryEditor Is Nothing = False Then
                            myQueryEditor = New QueryEditor(mySolution, myQueryEditor.ItemFile)
                            If myQueryEditor.IsValidDocument = True Then
                                mySolution.RegisterEditorQuery(myQueryEditor, myErrorInfo)
                            End If
                        End If
                    End If
                Next

                If mySolution Is Nothing = False Then
                    Return mySolution
                End If
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Version that RunRepositoryFile uses for Manager4 analysis files. Names come from the file's
    ''' OlapServer, OlapDatabase and OlapCube. A query name with forbidden characters falls back to
    ''' the repository file's own base name instead of Query.
    ''' </summary>
    Friend Function GetSolution(ByVal MyRepositoryFile As RepositoryFile) As Solution

        Dim mySolutionName As String = GetSolutionName()
        Dim mySolution As New Solution(Me.Project)
        Dim myDirectory As New DirectoryInfo(Me.Project.ItemLocation + "\" + mySolutionName)
        Dim myErrorInfo As VirtualErrorInfoBase

        If myDirectory.Exists = False Then
            myDirectory.Create()

            'Add the default folders
            myDirectory.CreateSubdirectory("Designers")
            myDirectory.CreateSubdirectory("Editors")
            myDirectory.CreateSubdirectory("Documents")

            mySolution.ItemName = mySolutionName
            mySolution.ItemDescription = ""
            mySolution.DisplayName = mySolutionName

            'Set the server, database and cube
            mySolution.ServerName = MyRepositoryFile.OlapServer.Name
            mySolution.DatabaseName = MyRepositoryFile.OlapDatabase.Name
            mySolution.CubeName = MyRepositoryFile.OlapCube.Name

            myErrorInfo = Nothing
            If Project.RegisterSolution(mySolution, myErrorInfo) = True Then
                Dim myQueryTempEditors As QueryTempEditors = mySolution.ParseManager4Query(MyRepositoryFile.FileInfo.FullName)
                If myQueryTempEditors Is Nothing Then Return Nothing
                If myQueryTempEditors.Count <= 0 Then Return Nothing

                Dim myTempEditor As QueryTempEditor
                Dim myShortFileName As String
                Dim myGeneratedFileName As String
                Dim myQueryEditor As QueryEditor

                For Each myTempEditor In myQueryTempEditors
                    If myTempEditor.GetType Is GetType(QueryTempEditor) Then
                        If myTempEditor.ItemName Is Nothing Then
                            myShortFileName = "Query"
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        ElseIf myTempEditor.ItemName = "" Then
                            myShortFileName = "Query"
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        Else
                            myShortFileName = myTempEditor.ItemName
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        End If

                        ' The fallback strips the directory text, any slashes and every occurrence
                        ' of the extension from the file name, so Sales Q1.xml with extension .xml
                        ' gives Sales Q1. With no FileInfo, the name is Query.
                        If myTempEditor.ItemName.Trim.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) <> -1 Then
                            If MyRepositoryFile.FileInfo IsNot Nothing Then
                                myShortFileName = Replace(MyRepositoryFile.FileInfo.Name, MyRepositoryFile.FileInfo.DirectoryName, "")
                                myShortFileName = Replace(myShortFileName, "\", "")
                                myShortFileName = Replace(myShortFileName, "/", "")
                                myShortFileName = Replace(myShortFileName, MyRepositoryFile.FileInfo.Extension, "")
                            Else
                                myShortFileName = "Query"
                            End If
                            myGeneratedFileName = mySolution.Project.ItemLocation
                            myGeneratedFileName += "\" + mySolution.ItemName
                            myGeneratedFileName += "\Editors"
                            myGeneratedFileName = HelperClass.GetFileName(myGeneratedFileName, myShortFileName, ".editor-cfg", 100000)

                            myTempEditor.ItemName = myShortFileName
                        End If

                        myTempEditor.ServerName = mySolution.ServerName
                        myTempEditor.DatabaseName = mySolution.DatabaseName
                        myTempEditor.CubeName = mySolution.CubeName

                        myQueryEditor = mySolution.AddManager4Query(myTempEditor)

                        If myQueryEditor Is Nothing = False Then
                            myQueryEditor = New QueryEditor(mySolution, myQueryEditor.ItemFile)
                            If myQueryEditor.IsValidDocument = True Then
                                mySolution.RegisterEditorQuery(myQueryEditor, myErrorInfo)
                            End If
                        End If
                    End If
                Next

                If mySolution Is Nothing = False Then
                    Return mySolution
                End If
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns a full path MyLocation\MyStartName&lt;n&gt;MyExtension that no file occupies, trying
    ''' the bare name first and then counters 1, 2 and onward up to myLimit. For .dashboard-cfg a
    ''' numbered candidate must also not match a dashboard loaded in the solution client. When a
    ''' counter is used, MyStartName is updated through ByRef to include it. With
    ''' Sales.dashboard-cfg present and Sales1 free and unused, the result is
    ''' MyLocation\Sales1.dashboard-cfg and MyStartName becomes Sales1. If no name is found, it
    ''' returns MyStartName, an underscore and a GUID string, without location or extension.
    ''' </summary>
    Private Function GetRemoteFileName(ByVal MyLocation As String, _
                                       ByRef MyStartName As String, _
                                       ByVal MyExtension As String, _
                                       Optional ByVal myLimit As Integer = 100000) As String

        Dim myCounter As Integer
        Dim myFullFileName As String

        myFullFileName = MyLocation + "\" + MyStartName + MyExtension
        ' A free base name is returned at once, without the loaded-dashboard check, and
        ' MyStartName stays unchanged.
        If System.IO.File.Exists(myFullFileName) = False Then
            'Return the name because it is free
            Return myFullFileName
        Else
            For myCounter = 0 To myLimit
                ' Counter 0 repeats the base name that was just found taken, so the first
                ' candidate that can normally succeed is counter 1.
                If myCounter = 0 Then
                    myFullFileName = MyLocation + "\" + MyStartName + MyExtension
                Else
                    myFullFileName = MyLocation + "\" + MyStartName + myCounter.ToString + MyExtension
                End If

                If System.IO.File.Exists(myFullFileName) = False Then
                    Dim myFound As Boolean = False

                    Select Case MyExtension
                        Case ".dashboard-cfg"
                            ' The dashboard name check only runs when at least one dashboard is
                            ' loaded.
                            If FormMain.MainForm.SolutionClient.QueryDashBoards.Count > 0 Then
                                If myCounter = 0 Then
                                    If FormMain.MainForm.SolutionClient.QueryDashBoards.CheckingExistingItem(MyStartName) = True Then
                                        'Something wrong in IsNameFree
                                        myFound = True
                                    End If
                                Else
                                    If FormMain.MainForm.SolutionClient.QueryDashBoards.CheckingExistingItem(MyStartName + myCounter.ToString) = True Then
                                        'Something wrong in IsNameFree
                                        myFound = True
                                    End If
                                End If
                            End If
                    End Select

                    If myFound = False Then
                        'we have a free name now
                        MyStartName = MyStartName + myCounter.ToString
                        Return myFullFileName
                    End If
                End If

                If myCounter = myLimit Then
                    'recur 
                    GetRemoteFileName(MyLocation, MyStartName, MyExtension, myLimit * 2)
                End If
            Next

            'We could not find a unique name
            Return MyStartName + "_" + GarroTix.Strings.GuidHelper.GetGUID(False, True)
        End If

    End Function

    ''' <summary>
    ''' Produces S&lt;n&gt; names for new solution folders under the temporary project. It advances
    ''' the shared counter on every probe until it finds a name whose folder does not exist. With
    ''' the counter at 0, S1 present and S2 absent, the first probe tries S1, the second returns S2,
    ''' and the next call starts at S3. If the loop runs out, it falls back to S_ plus a GUID
    ''' string. Project must be set.
    ''' </summary>
    Private Function GetSolutionName(Optional ByVal MyStartPoint As Integer = 1, _
                                     Optional ByVal MyEndPoint As Integer = 100000) As String

        Dim myCounter As Integer
        Dim myShortName As String
        Dim myDirectory As DirectoryInfo

        For myCounter = MyStartPoint To MyEndPoint
            mvarSolutionCount += 1
            myShortName = "S" + mvarSolutionCount.ToString
            myDirectory = New DirectoryInfo(Project.ItemLocation + "\" + myShortName)

            If myDirectory.Exists = False Then
                'We have a free name now
                Return myShortName
            End If

            If myCounter = MyEndPoint Then
                'recur 
                GetSolutionName(MyEndPoint, myCounter * 2)
            End If
        Next

        'We could not find a unique name, build one ourselves
        Return "S_" + GarroTix.Strings.GuidHelper.GetGUID(False, True)


    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' Lazily turns the current user's settings entries into Manager4Repository objects. It parses
    ''' only while the held collection is empty; otherwise it returns the existing collection
    ''' unchanged. The user node's first child is taken as the repositories element and remembered
    ''' in mvarRemoteFilesNode, which SaveRepository reuses. Each object gets only DisplayName and
    ''' DisplayLocation; RepositoryLocation is filled later by AddRepository(TreeNode) on expand.
    ''' </summary>
    Public ReadOnly Property Manager4Repositories() As Manager4Repositories
        Get

            If mvarManager4Repositories.Count = 0 Then
                mvarManager4Repositories = New Manager4Repositories

                If mvarUserNode Is Nothing Then
                    Return mvarManager4Repositories
                End If

                If mvarUserNode.ChildNodes Is Nothing Then
                    Return mvarManager4Repositories
                End If

                If mvarUserNode.ChildNodes.Count <= 0 Then
                    Return mvarManager4Repositories
                End If

                ' Only the first child is used, whatever its name. CreateConfigurationFile and
                ' ReadConfigurationXML create the Manager4Repositories element as a new user
                ' node's only child.
                mvarRemoteFilesNode = mvarUserNode.ChildNodes.Item(0)
                If mvarRemoteFilesNode.ChildNodes Is Nothing Then
                    Return mvarManager4Repositories
                End If

                If mvarRemoteFilesNode.ChildNodes.Count <= 0 Then
                    Return mvarManager4Repositories
                End If

                Dim myManager4RepositoryNode As XmlNode
                ' Children with other names are ignored, as are Manager4Repository elements
                ' without children.
                For Each myManager4RepositoryNode In mvarRemoteFilesNode
                    If myManager4RepositoryNode.Name = ELEMENT_MANAGER4_REPOSITORY Then
                        If myManager4RepositoryNode.ChildNodes.Count > 0 Then
                            Dim myDisplayName As String = ""
                            Dim myDisplayLocation As String = ""
                            Dim myDescription As String = ""
                            Dim myXmlElement As XmlElement
                            Dim myCDataSection As XmlCDataSection

                            For Each myXmlElement In myManager4RepositoryNode.ChildNodes
                                Select Case myXmlElement.Name
                                    Case ELEMENT_DISPLAY_NAME
                                        If myXmlElement.ChildNodes Is Nothing = False Then
                                            If myXmlElement.ChildNodes.Count > 0 Then
                                                ' A value counts only when the element's first child
                                                ' is a CDATA section, which is how SaveRepository
                                                ' writes it. Plain text content is ignored and
                                                ' leaves the value empty.
                                                If myXmlElement.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                                                    myCDataSection = myXmlElement.ChildNodes(0)
                                                    myDisplayName = myCDataSection.Value
                                                End If
                                            End If
                                        End If
                                    Case ELEMENT_DISPLAY_LOCATION
                                        If myXmlElement.ChildNodes Is Nothing = False Then
                                            If myXmlElement.ChildNodes.Count > 0 Then
                                                If myXmlElement.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                                                    myCDataSection = myXmlElement.ChildNodes(0)
                                                    myDisplayLocation = myCDataSection.Value
                                                End If
                                            End If
                                        End If
                                    Case ELEMENT_DESCRIPTION
                                        If myXmlElement.ChildNodes Is Nothing = False Then
                                            If myXmlElement.ChildNodes.Count > 0 Then
                                                If myXmlElement.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                                                    myCDataSection = myXmlElement.ChildNodes(0)
                                                    myDescription = myCDataSection.Value
                                                End If
                                            End If
                                        End If
                                End Select
                            Next

                            'Add the repository to the list
                            If myDisplayName <> "" AndAlso myDisplayLocation <> "" Then
                                ' Entries missing either the display name or the display location
                                ' are dropped silently, so they never appear in the tree.
                                Dim myManager4Repository As New Manager4Repository
                                myManager4Repository.DisplayName = myDisplayName
                                myManager4Repository.DisplayLocation = myDisplayLocation
                                mvarManager4Repositories.Add(myManager4Repository, True)
                            End If
                        End If
                    End If
                Next

            End If

            Return mvarManager4Repositories
        End Get
    End Property

    Public ReadOnly Property Project() As Project
        Get
            Return mvarProject
        End Get
    End Property

    ''' <summary>
    ''' Returns the dashboard working folder, creating it under the solution directory on first use
    ''' when PrepareTempProject has not recorded it. CreateSubdirectory also succeeds when the
    ''' folder already exists. The workspace explorer's SolutionDirectory must be set.
    ''' </summary>
    Public ReadOnly Property DashBoardDirectory() As String
        Get
            If mvarDashBoardDirectory = "" Then
                Dim myDirectory As DirectoryInfo
                myDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(REPOSITORY_DASHBOARD_FOLDER)
                mvarDashBoardDirectory = myDirectory.FullName
            End If
            Return mvarDashBoardDirectory
        End Get
    End Property

    ''' <summary>
    ''' Static report counterpart of DashBoardDirectory, with the same lazy creation and the same
    ''' SolutionDirectory requirement.
    ''' </summary>
    Public ReadOnly Property StaticReportDirectory() As String
        Get
            If mvarStaticReportDirectory = "" Then
                Dim myDirectory As DirectoryInfo
                myDirectory = FormMain.MainForm.DCWorkspaceExplorer.SolutionDirectory.CreateSubdirectory(REPOSITORY_STATIC_REPORTS_FOLDER)
                mvarStaticReportDirectory = myDirectory.FullName
            End If
            Return mvarStaticReportDirectory
        End Get
    End Property

#End Region

#Region "Private code "

#Region " XML based settings "

    ''' <summary>
    ''' Full path of the settings file, set by ReadConfiguration to
    ''' RootFolder\RegisteredRemoteFiles.spm-cfg; every later save writes to this path.
    ''' </summary>
    Private mvarFileName As String

    ''' <summary>
    ''' Settings document kept in memory from ReadConfigurationXML onward; SaveRepository edits and
    ''' saves this same instance.
    ''' </summary>
    Private mvarDocument As Garrotix.Orion.Core.CubePlayerXmlDocument

    Private mvarRootNode As XmlNode
    Private mvarUsersNode As XmlNode
    ''' <summary>
    ''' The User element matching the solution client's UserName and AccountName, created by
    ''' ReadConfigurationXML when absent.
    ''' </summary>
    Private mvarUserNode As XmlNode
    ''' <summary>
    ''' The repositories element under the user node, found by the Manager4Repositories getter or
    ''' created by SaveRepository.
    ''' </summary>
    Private mvarRemoteFilesNode As XmlNode

    Private Const REGISTERED_REMOTEFILES_CONFIGURATION_FILENAME As String = "RegisteredRemoteFiles.spm-cfg"

    ''' <summary>
    ''' Writes a new settings file with Root, Users, one User element for the current user and
    ''' account, and an empty Manager4Repositories element. It then reads the file back through
    ''' ReadConfigurationXML, so mvarDocument and mvarUserNode come from the saved file. Errors are
    ''' swallowed; if writing fails, mvarUserNode stays unset and the repository list stays empty.
    ''' </summary>
    Private Sub CreateConfigurationFile()

        Try
            Dim myErrorInfo As SP.ErrorInfo.VirtualErrorInfoBase = Nothing

            Dim myXMLDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim myXMLDeclaration As XmlDeclaration = myXMLDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim myXMLRootElement, myXMLUsersElement, myXMLUserElement, myXMLManager4RepositoryElement As XmlElement

            myXMLRootElement = myXMLDoc.CreateElement("Root")
            myXMLDoc.AppendChild(myXMLRootElement)
            myXMLDoc.InsertBefore(myXMLDeclaration, myXMLRootElement)

            myXMLUsersElement = myXMLDoc.CreateElement("Users")
            myXMLRootElement.AppendChild(myXMLUsersElement)

            myXMLUserElement = myXMLDoc.CreateElement("User")
            myXMLUserElement.SetAttribute("name", FormMain.MainForm.SolutionClient.UserName)
            myXMLUserElement.SetAttribute("account", FormMain.MainForm.SolutionClient.AccountName)

            myXMLUsersElement.AppendChild(myXMLUserElement)

            myXMLManager4RepositoryElement = myXMLDoc.CreateElement(ELEMENT_MANAGER4_REPOSITORIES)
            myXMLUserElement.AppendChild(myXMLManager4RepositoryElement)

            'Save the file
            Dim myStreamWriter As New System.IO.StreamWriter(mvarFileName, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
            ' The file is written through a StreamWriter using the CubePlayer default encoding,
            ' the same encoding ReadFile uses to read it back.
            myXMLDoc.Save(myStreamWriter)
            If myStreamWriter Is Nothing = False Then
                myStreamWriter.Close()
            End If

            Dim myXMLData As String
            myXMLData = ReadFile(mvarFileName, myErrorInfo)

            'Read in the config file again
            ReadConfigurationXML(myXMLData)
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Locates and loads the per-user settings. The file lives in the solution client's RootFolder.
    ''' If it is missing there, a copy shipped beside the executing assembly is copied in; if that
    ''' is missing too, a fresh file is created. All exceptions are swallowed.
    ''' </summary>
    Private Sub ReadConfiguration()

        Try
            Dim myFileName As String
            Dim myFileExists As Boolean

            myFileName = FormMain.MainForm.SolutionClient.RootFolder
            myFileName += "\"
            myFileName += REGISTERED_REMOTEFILES_CONFIGURATION_FILENAME

            mvarFileName = myFileName

            myFileExists = System.IO.File.Exists(mvarFileName)

            If myFileExists = True Then
                Dim myXMLData As String
                Dim myErrorInfo As SP.ErrorInfo.VirtualErrorInfoBase = Nothing

                myXMLData = ReadFile(mvarFileName, myErrorInfo)

                ' An unreadable or empty file is left alone, so mvarDocument and mvarUserNode stay
                ' unset and the tree starts empty.
                If myErrorInfo Is Nothing = False OrElse myXMLData = "" Then
                    'The file still exists but we could not read it
                Else
                    ReadConfigurationXML(myXMLData)
                End If
            Else
                'first look for the configuration file in the assembly path
                myFileName = System.Reflection.Assembly.GetExecutingAssembly.CodeBase

                Dim myLastIndex As Integer = myFileName.LastIndexOf("///")
                If myLastIndex > 0 Then
                    myFileName = myFileName.Substring(myLastIndex + 3)
                Else
                    myLastIndex = myFileName.LastIndexOf("//")

                    If myLastIndex > 0 Then
                        myFileName = myFileName.Substring(myLastIndex + 2)
                    End If
                End If

                myFileName = GarroTix.Common.Files.Filenames.FolderName(myFileName)
                myFileName = myFileName + "\" + REGISTERED_REMOTEFILES_CONFIGURATION_FILENAME

                myFileExists = System.IO.File.Exists(myFileName)

                If myFileExists = True Then
                    ' Copying rather than reading in place means later saves go to the RootFolder
                    ' copy, and the shipped file is never changed.
                    System.IO.File.Copy(myFileName, mvarFileName)
                    Dim myXMLData As String
                    Dim myErrorInfo As SP.ErrorInfo.VirtualErrorInfoBase = Nothing

                    myXMLData = ReadFile(mvarFileName, myErrorInfo)

                    If myErrorInfo Is Nothing = False OrElse myXMLData = "" Then
                        'The file still exists but we could not read it
                    Else
                        ReadConfigurationXML(myXMLData)
                    End If
                Else
                    ' A new file is written only when neither location has one.
                    CreateConfigurationFile()
                End If
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Parses the settings text into mvarDocument and looks under Root's first child, taken as
    ''' Users, for a User element. A match needs its first two attributes to be name and account,
    ''' equal to the solution client's UserName and AccountName with case-sensitive comparison. If
    ''' none matches, it adds one with an empty Manager4Repositories child, then rewrites the file.
    ''' A malformed document, or missing Root or Users children, ends the method without setting
    ''' mvarUserNode.
    ''' </summary>
    Private Sub ReadConfigurationXML(ByVal XMLData As String)

        Try
            'Initialise the default values for subsequent code
            mvarDocument = New Garrotix.Orion.Core.CubePlayerXmlDocument
            ' With no resolver, LoadXml does not fetch any external entities or DTDs the text
            ' refers to.
            mvarDocument.XmlResolver = Nothing
            mvarDocument.LoadXml(XMLData)

            Dim mvarXMLNodeList As XmlNodeList = mvarDocument.GetElementsByTagName("Root")
            If mvarXMLNodeList.Count <= 0 Then
                Exit Sub
            End If

            Dim myRootNode As XmlNode = mvarXMLNodeList.Item(0)
            If myRootNode.Name <> "Root" Then
                Exit Sub
            End If

            If myRootNode.ChildNodes Is Nothing Then
                Exit Sub
            End If

            If myRootNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            'this is the Users node
            Dim myUsersNode As XmlNode = myRootNode.ChildNodes(0)

            If myUsersNode.ChildNodes Is Nothing Then
                Exit Sub
            End If

            If myUsersNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            'ok we have some User entries, so see if this user has previously opened a file
            Dim myChildNode As XmlNode
            For Each myChildNode In myUsersNode.ChildNodes
                If myChildNode.Name = "User" Then
                    If myChildNode.Attributes.Count > 0 Then
                        ' Attribute order matters: name must come first and account second, which
                        ' is the order every writer in this class uses.
                        If myChildNode.Attributes(0).Name = "name" AndAlso myChildNode.Attributes(1).Name = "account" Then
                            If myChildNode.Attributes(0).Value.Equals(FormMain.MainForm.SolutionClient.UserName) = True AndAlso myChildNode.Attributes(1).Value.Equals(FormMain.MainForm.SolutionClient.AccountName) = True Then
                                'We found the user node
                                mvarUserNode = myChildNode
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            If mvarUserNode Is Nothing Then
                Dim mvarXMLElement As XmlElement

                'Therefore add a User node
                mvarXMLElement = mvarDocument.CreateElement("User")
                mvarXMLElement.SetAttribute("name", FormMain.MainForm.SolutionClient.UserName)
                mvarXMLElement.SetAttribute("account", FormMain.MainForm.SolutionClient.AccountName)
                myUsersNode.AppendChild(mvarXMLElement)

                Dim myMyFiles As XmlElement
                myMyFiles = mvarDocument.CreateElement(ELEMENT_MANAGER4_REPOSITORIES)
                mvarXMLElement.AppendChild(myMyFiles)

                mvarUserNode = mvarXMLElement
            End If

            ' The file is rewritten on every successful parse, even when the user node already
            ' existed.
            Dim myStreamWriter As New System.IO.StreamWriter(mvarFileName, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())
            mvarDocument.Save(myStreamWriter)
            If myStreamWriter Is Nothing = False Then
                myStreamWriter.Close()
            End If
        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads a whole file as text using the CubePlayer default encoding. On failure ErrorInfo is
    ''' set and an empty string is returned; callers treat a non-Nothing ErrorInfo or empty text as
    ''' unreadable. Reader and stream are closed in Finally on both paths.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, _
                              ByRef ErrorInfo As SP.ErrorInfo.VirtualErrorInfoBase) As String

        ErrorInfo = Nothing

        Dim myStreamReader As StreamReader = Nothing
        Dim myFileStream As FileStream = Nothing
        Dim myFileData As String = ""

        Try
            Dim fi As New FileInfo(Filename)

            myFileStream = fi.OpenRead
            If myFileStream.CanRead = True Then
                ' Construct a stream reader for parsing the XML file.
                myStreamReader = New StreamReader(myFileStream, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding())

                ' Read the stream.
                myFileData = myStreamReader.ReadToEnd()
            End If

        Catch ex As Exception

            ErrorInfo = New ApplicationError(ErrorTypeEnum.VBErrors, ErrorSeverityEnum.Error, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution")

        Finally
            If myStreamReader Is Nothing = False Then
                myStreamReader.Close()
            End If

            If myFileStream Is Nothing = False Then
                myFileStream.Close()
            End If
        End Try

        Return myFileData

    End Function

    ''' <summary>
    ''' Persists the repository list by rebuilding the user's Manager4Repositories element from the
    ''' top-level tree nodes tagged exactly Manager4Repository, in tree order. Each entry gets
    ''' DisplayName and DisplayLocation as CDATA and an empty Description, and mvarDocument is then
    ''' saved to mvarFileName. Because the tree, not the collection, is the source, callers update
    ''' the tree first. Failures show message boxes instead of throwing, and an error while walking
    ''' the tree still saves whatever was written so far.
    ''' </summary>
    Private Sub SaveRepository()

        Try
            If mvarRemoteFilesNode Is Nothing = True Then
                'no repositories node yet, so create it
                mvarRemoteFilesNode = mvarDocument.CreateElement(ELEMENT_MANAGER4_REPOSITORIES)
                mvarUserNode.AppendChild(mvarRemoteFilesNode)
            End If

            ' All previous entries are removed, so the saved list matches the current tree
            ' exactly, with no duplicates left from earlier saves.
            If mvarRemoteFilesNode.ChildNodes.Count > 0 Then
                'ok if we already have some repositories saved, then we want to overwrite what we already have
                'so remove what we have
                mvarRemoteFilesNode.RemoveAll()
            End If

            'write the treenode info back to the xml document
            Try
                If TreeViewControl.GetNodeCount(False) > 0 Then
                    Dim myDocElement As XmlElement
                    Dim myCDataSection As XmlCDataSection
                    Dim myNode As TreeNode
                    Dim myManager4Repository As Manager4Repository
                    Dim myXMLElement As XmlElement

                    For Each myNode In TreeViewControl.Nodes
                        If myNode.Tag Is Nothing = False Then
                            If myNode.Tag.GetType Is GetType(Manager4Repository) Then
                                myManager4Repository = myNode.Tag

                                'This is the general node
                                myXMLElement = mvarDocument.CreateElement(ELEMENT_MANAGER4_REPOSITORY)

                                'Display name
                                myDocElement = mvarDocument.CreateElement(ELEMENT_DISPLAY_NAME)
                                myXMLElement.AppendChild(myDocElement)

                                myCDataSection = mvarDocument.CreateCDataSection(myManager4Repository.DisplayName)
                                myDocElement.AppendChild(myCDataSection)

                                'Display location
                                myDocElement = mvarDocument.CreateElement(ELEMENT_DISPLAY_LOCATION)
                                myXMLElement.AppendChild(myDocElement)

                                myCDataSection = mvarDocument.CreateCDataSection(myManager4Repository.DisplayLocation)
                                myDocElement.AppendChild(myCDataSection)

                                'Description
                                myDocElement = mvarDocument.CreateElement(ELEMENT_DESCRIPTION)
                                myXMLElement.AppendChild(myDocElement)

                                myCDataSection = mvarDocument.CreateCDataSection("")
                                myDocElement.AppendChild(myCDataSection)

                                mvarRemoteFilesNode.AppendChild(myXMLElement)
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                MessageBox.Show("Error in tree view during save" & vbCrLf & vbCrLf & _
                                ex.Message.ToString() & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString()), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            Try
                mvarDocument.Save(mvarFileName)
            Catch ex As System.Exception
                'Failure in writing the file
                MessageBox.Show("Error saving file:" & vbCrLf & vbCrLf & _
                                ex.Message.ToString() & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString()), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Catch ex As System.Exception
            MessageBox.Show("Error saving remote Manager4 config file:" & vbCrLf & vbCrLf & _
                        ex.Message.ToString() & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString()), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Opens a repository file according to its FileType. Dashboards, dynamic documents and static
    ''' reports are handed to the matching project explorer control. An OLAP query becomes one
    ''' editor loaded into the workspace explorer, and a Manager4 analysis becomes a solution. When
    ''' that solution holds more than one query, the user picks in DialogMultipleQueries first, and
    ''' cancelling opens nothing. Other file types are ignored.
    ''' </summary>
    Private Sub RunRepositoryFile(ByVal MyRepositoryFile As RepositoryFile)

        If MyRepositoryFile Is Nothing = True Then Exit Sub

        Select Case MyRepositoryFile.FileType
            Case FileType.FileCydalioDashboard
                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddRepositoryDashBoard(MyRepositoryFile, True, False)
            Case FileType.FileCydalioDocument
                FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.AddRepositoryDynamicDocument(MyRepositoryFile, True, False)
            Case FileType.FileCydalioStaticReport
                FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.AddRepositoryStaticReport(MyRepositoryFile)
            Case FileType.FileCydalioOlapQuery
                Dim myRemoteQueryEditor As QueryEditor = GetQueryEditor(MyRepositoryFile)

                If myRemoteQueryEditor Is Nothing Then
                    Exit Sub
                End If

                'Load this file into the designer window
                If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing = False Then
                    FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
                    FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
                    ' Both query branches switch TabMain to page index 3 before loading.
                    FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3

                    FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(myRemoteQueryEditor, True, False, False)
                End If
            Case FileType.Manager4Analysis
                Dim myRemoteSolution As Solution = GetSolution(MyRepositoryFile)

                If myRemoteSolution Is Nothing = False Then
                    If myRemoteSolution.QueryEditors Is Nothing = False Then
                        If myRemoteSolution.QueryEditors.Count > 0 Then
                            'load this file into the designer window
                            If FormMain.MainForm.DCWorkspaceExplorer Is Nothing = False Then
                                FormMain.MainForm.DCWorkspaceExplorer.IsHidden = False
                                FormMain.MainForm.DCWorkspaceExplorer.BringToFront()
                                FormMain.MainForm.DCWorkspaceExplorer.TabMain.SelectedPageIndex = 3

                                If FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl Is Nothing = False Then
                                    ' The last LoadItemInWorkspace argument is True only on the
                                    ' path where the multiple-query dialog was accepted.
                                    If myRemoteSolution.QueryEditors.Count > 1 Then
                                        'Ask the user which query they wish to open
                                        Dim myDialogMultipleQueries As New DialogMultipleQueries(myRemoteSolution)
                                        Dim myDialogOK As Boolean

                                        myDialogMultipleQueries.ShowDialog(Me)

                                        If myDialogMultipleQueries.DialogOk = True Then
                                            myDialogOK = True
                                        End If

                                        ' The dialog's answer is read into myDialogOK before the
                                        ' dialog is closed and disposed; Refresh then repaints
                                        ' this control.
                                        myDialogMultipleQueries.Close()
                                        myDialogMultipleQueries.Dispose()
                                        myDialogMultipleQueries = Nothing
                                        Me.Refresh()

                                        If myDialogOK = False Then
                                            Exit Sub
                                        End If

                                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(myRemoteSolution, False, True, True, True)
                                    Else
                                        FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.LoadItemInWorkspace(myRemoteSolution, False, True, True, False)
                                    End If
                                End If
                            End If
                        Else
                            Exit Sub
                        End If
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Runs the file under the node recorded by OnTreeViewMouseDown, which fires before the double
    ''' click arrives. Nodes whose Tag is not exactly RepositoryFile are ignored.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.mvarSelectedNode Is Nothing Then Exit Sub
        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If Me.mvarSelectedNode.Tag.GetType IsNot GetType(RepositoryFile) Then Exit Sub

        Dim myRepositoryFile As RepositoryFile = CType(Me.mvarSelectedNode.Tag, RepositoryFile)

        RunRepositoryFile(myRepositoryFile)

    End Sub

    ''' <summary>
    ''' Handles every press with any button. It clears the previous highlight, empties the context
    ''' menu, selects and repaints the node under the pointer, and fills the menu from that node's
    ''' Tag type. Repository nodes get Delete and Refresh; server, database, cube and folder nodes
    ''' get Refresh; file nodes get Run. Pressing on a listed folder type also lists its files at
    ''' once. Pressing empty space or a node without a Tag leaves the menu empty, so
    ''' OnTreeViewMouseUp shows nothing.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If Me.mvarSelectedNode Is Nothing = False Then
            'Deselect the currently selected node
            Me.mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            Me.mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor

            Me.mvarSelectedNode = Nothing
        End If

        'initialise a popup menu
        PopupMenu.Items.Clear()

        Dim myCurrentNode As TreeNode = Me.NodeHitTest(e.X, e.Y)


        If myCurrentNode Is Nothing Then
            Me.PaintSelectedNode()
            Exit Sub
        End If

        If myCurrentNode.Tag Is Nothing Then
            Me.PaintSelectedNode()
            Exit Sub
        End If

        Me.TreeViewControl.SelectedNode = myCurrentNode
        Me.mvarSelectedNode = myCurrentNode


        'Now redraw the node we will be currently working with
        Me.PaintSelectedNode()

        'See if we have clicked on one of the items in the tree

        Dim myDoIt As Boolean

        ' myDoIt is True, so each test below reads as: if the Tag's exact type is X.
        myDoIt = True

        'This is the general node
        If myDoIt = (myCurrentNode.Tag.GetType() Is GetType(Manager4Repository)) Then
            ' Tags are cleared and then set, so the items refer to the node just clicked. Delete
            ' and Refresh still act on the selected node, while Run uses its Tag.
            MenuDelete.Tag = Nothing
            MenuRefresh.Tag = Nothing
            'set the menu item caption and object
            PopupMenu.Items.Add(MenuDelete)
            PopupMenu.Items.Add(MenuRefresh)
            Dim myManager4Repository As Manager4Repository = CType(myCurrentNode.Tag, Manager4Repository)
            MenuDelete.Tag = myManager4Repository
            MenuRefresh.Tag = myManager4Repository
        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(Manager4OlapServer)) Then
            MenuRefresh.Tag = Nothing
            'set the menu item caption and object
            PopupMenu.Items.Add(MenuRefresh)
            Dim myServer As Manager4OlapServer = CType(myCurrentNode.Tag, Manager4OlapServer)
            MenuRefresh.Tag = myServer
        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(Manager4OlapDatabase)) Then
            MenuRefresh.Tag = Nothing
            'set the menu item caption and object
            PopupMenu.Items.Add(MenuRefresh)
            Dim myDatabase As Manager4OlapDatabase = CType(myCurrentNode.Tag, Manager4OlapDatabase)
            MenuRefresh.Tag = myDatabase
        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(Manager4OlapCube)) Then
            MenuRefresh.Tag = Nothing
            'set the menu item caption and object
            PopupMenu.Items.Add(MenuRefresh)
            Dim myCube As Manager4OlapCube = CType(myCurrentNode.Tag, Manager4OlapCube)
            MenuRefresh.Tag = myCube
        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(RepositoryFolder)) Then
            MenuRefresh.Tag = Nothing
            'set the menu item caption and object
            PopupMenu.Items.Add(MenuRefresh)

            Dim myRepositoryFolder As RepositoryFolder = myCurrentNode.Tag
            MenuRefresh.Tag = myRepositoryFolder

            Select Case myRepositoryFolder.FolderType
                Case FolderType.FolderCydalioOlapQueries, FolderType.FolderCydalioDashboard, FolderType.FolderCydalioDocuments, FolderType.CubePlayerDocumentDashBoard, FolderType.FolderCydalioStaticReports
                    ' Listing rebuilds the folder's children on every press, right-clicks
                    ' included.
                    ListFiles(Me.mvarSelectedNode)
                Case Else
                    Exit Sub
            End Select

        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(RepositoryFile)) Then
            MenuExecuteItem.Tag = Nothing
            PopupMenu.Items.Add(MenuExecuteItem)

            Dim myRepositoryFile As RepositoryFile = CType(myCurrentNode.Tag, RepositoryFile)
            MenuExecuteItem.Tag = myRepositoryFile
        End If



    End Sub

    ''' <summary>
    ''' Keeps the tooltip text in step with the node under the pointer: a file node shows its
    ''' ShortToolTip. Any other node, empty space, or tooltips turned off in the main form clear the
    ''' text. The text is assigned only when it changes, so moving within one node does not reassign
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If FormMain.MainForm.ShowToolTip = False Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim myMasterTitle As String = ""
        Dim myDetailTitle As String = ""

        Dim myCurrentNode As TreeNode = Me.NodeHitTest(e.X, e.Y)

        If myCurrentNode Is Nothing Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        If myCurrentNode.Tag Is Nothing Then
            Me.mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Dim myDoIt As Boolean = True

        'This is the general node
        If myDoIt = (myCurrentNode.Tag.GetType() Is GetType(Manager4Repository)) Then

        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(RepositoryFolder)) Then

        ElseIf myDoIt = (myCurrentNode.Tag.GetType() Is GetType(RepositoryFile)) Then
            Dim myRepositoryFile As RepositoryFile = CType(myCurrentNode.Tag, RepositoryFile)
            myDetailTitle = myRepositoryFile.Name
            myMasterTitle = myRepositoryFile.ShortToolTip
        End If

        If myMasterTitle <> mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = myMasterTitle

    End Sub

    ''' <summary>
    ''' Shows the menu built on mouse down, at the pointer position converted to screen coordinates,
    ''' but only for the right button and only when the menu has items.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim myPoint As Point

        If Me.PopupMenu.Items.Count <= 0 Then Exit Sub

        If e.Button = MouseButtons.Right Then
            'Display the popup menu

            myPoint = New Point(e.X, e.Y)

            PopupMenu.Show(TreeViewControl.PointToScreen(myPoint))
        End If

    End Sub

    ''' <summary>
    ''' Acts only on a node whose single child is the placeholder: it removes that child and loads
    ''' the repository through AddRepository(TreeNode). Nodes that are already loaded expand
    ''' normally.
    ''' </summary>
    Protected Overrides Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs)

        Dim myNode As TreeNode = e.Node()

        If myNode Is Nothing Then Exit Sub

        If myNode.GetNodeCount(False) <> 1 Or myNode.Nodes(0).Text <> DUMMY_NODE_CAPTION Then
            Exit Sub
        End If

        'Remove the dummy node
        myNode.Nodes.Clear()

        AddRepository(myNode)

    End Sub

    ''' <summary>
    ''' If loading left only the placeholder, the node is collapsed again so it looks unexpanded and
    ''' the next expand retries the connection.
    ''' </summary>
    Protected Overrides Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)

        Dim myNode As TreeNode = e.Node()

        myNode = e.Node()

        If myNode Is Nothing Then Exit Sub

        If myNode.GetNodeCount(False) = 1 AndAlso myNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
            'hide the "+" sign
            myNode.Collapse()
        End If

    End Sub

    ''' <summary>
    ''' Starts a copy drag for file nodes only, and only with the left button. The DataObject stores
    ''' the RepositoryFile under its own Type, which DataObject keys by the type's full name. The
    ''' string comparison is exact, so subclasses of RepositoryFile cannot be dragged.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim dropData As Object
        Dim d As DataObject
        Dim dropEffect As DragDropEffects
        Dim myTreeNode As TreeNode
        Dim myType As Type
        Dim myTypeName As String

        If e.Button <> MouseButtons.Left Then Return

        If e.Item.GetType Is GetType(TreeNode) Then
            myTreeNode = CType(e.Item, TreeNode)

            dropData = myTreeNode.Tag

            'if there is no underlying data there is nothing to drop
            If dropData Is Nothing Then Exit Sub

            myType = dropData.GetType
            myTypeName = myType.FullName

            Select Case myTypeName
                Case "GarroTix.Compatibility.RepositoryFile"

                Case Else
                    Exit Sub
            End Select

            d = New DataObject()

            dropEffect = DragDropEffects.Copy

            d.SetData(myType, dropData)
            TreeViewControl.DoDragDrop(d, dropEffect)

        End If

    End Sub

    ''' <summary>
    ''' Removes the selected repository after a Yes/No confirmation: first from the collection, then
    ''' from the tree, then saves. Removing the tree node before saving is what drops the repository
    ''' from the file, since SaveRepository writes from the tree. Errors are swallowed.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click

        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag.GetType IsNot GetType(GarroTix.Compatibility.Manager4Repository) Then Exit Sub
        Dim myManager4Repository As GarroTix.Compatibility.Manager4Repository = CType(Me.TreeViewControl.SelectedNode.Tag, GarroTix.Compatibility.Manager4Repository)

        'Ask the user whether this is really what they wnat to do
        Dim myResult As DialogResult

        myResult = MessageBox.Show("'" + myManager4Repository.DisplayName + "' " & _
                                   My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_DELETED, _
                                   "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If myResult = Windows.Forms.DialogResult.No Then Exit Sub

        Try

            mvarManager4Repositories.Remove(myManager4Repository)
            Me.TreeViewControl.SelectedNode.Remove()

            SaveRepository()

        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs the file that OnTreeViewMouseDown stored on the menu item's Tag.
    ''' </summary>
    Private Sub OnMenuExecuteItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExecuteItem.Click

        If Me.MenuExecuteItem.Tag Is Nothing Then Exit Sub
        If Me.MenuExecuteItem.Tag.GetType IsNot GetType(RepositoryFile) Then Exit Sub
        Dim myRepositoryFile As RepositoryFile = CType(Me.MenuExecuteItem.Tag, RepositoryFile)

        RunRepositoryFile(myRepositoryFile)

    End Sub

    ''' <summary>
    ''' Reloads the subtree of the node selected on mouse down, choosing the loader by the Tag's
    ''' exact type. Each branch clears the node's children first and passes MyRefresh True, so every
    ''' level below is re-read. Exceptions are swallowed per branch.
    ''' </summary>
    Private Sub OnMenuRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRefresh.Click

        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        If mvarSelectedNode.Tag.GetType Is GetType(Manager4Repository) Then
            'here we have selected a Manager4Repository
            Dim myManager4Repository As Manager4Repository = CType(mvarSelectedNode.Tag, Manager4Repository)

            Try

                ''Add the valid Manager4Repository to the node list        
                ''Try to add the context menu folders
                If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                    Exit Sub
                End If

                Me.mvarSelectedNode.Nodes.Clear()
                AddRepository(Me.mvarSelectedNode, myManager4Repository, True)

            Catch ex As System.Exception

            End Try
        ElseIf mvarSelectedNode.Tag.GetType Is GetType(Manager4OlapServer) Then
            'here we have selected a Olap server
            Dim myManager4OlapServer As Manager4OlapServer = CType(mvarSelectedNode.Tag, Manager4OlapServer)

            Try

                ''Try to add the context menu folders
                Me.mvarSelectedNode.Nodes.Clear()
                AddOlapDatabases(Me.mvarSelectedNode, myManager4OlapServer, True)

            Catch ex As System.Exception

            End Try
        ElseIf mvarSelectedNode.Tag.GetType Is GetType(Manager4OlapDatabase) Then
            'here we have selected a Olap database
            Dim myManager4OlapDatabase As Manager4OlapDatabase = CType(mvarSelectedNode.Tag, Manager4OlapDatabase)

            Try

                ''Try to add the context menu folders
                Me.mvarSelectedNode.Nodes.Clear()
                AddOlapCubes(Me.mvarSelectedNode, myManager4OlapDatabase, True)

            Catch ex As System.Exception

            End Try
        ElseIf mvarSelectedNode.Tag.GetType Is GetType(Manager4OlapCube) Then
            'here we have selected a Olap cube
            Dim myManager4OlapCube As Manager4OlapCube = CType(mvarSelectedNode.Tag, Manager4OlapCube)

            Try
                Me.mvarSelectedNode.Nodes.Clear()
                AddRemoteFolders(Me.mvarSelectedNode, myManager4OlapCube, True)
            Catch ex As System.Exception

            End Try
        ElseIf mvarSelectedNode.Tag.GetType Is GetType(RepositoryFolder) Then
            Dim myRepositoryFolder As RepositoryFolder = CType(mvarSelectedNode.Tag, RepositoryFolder)

            Try
                'here we have selected a active folder
                'but we have not obtained all the directories yet

                'Try to add the context menu folders
                Me.mvarSelectedNode.Nodes.Clear()
                ' EnumerateSubfolders adds subfolder nodes, and ListFiles then clears all children
                ' again when the folder holds files, leaving only file nodes in that case.
                EnumerateSubfolders(Me.mvarSelectedNode, True)
                Select Case myRepositoryFolder.FolderType
                    Case FolderType.FolderCydalioOlapQueries, FolderType.FolderCydalioDashboard, FolderType.FolderCydalioDocuments, FolderType.CubePlayerDocumentDashBoard, FolderType.FolderCydalioStaticReports
                        ListFiles(Me.mvarSelectedNode)
                    Case Else
                        Exit Sub
                End Select
            Catch ex As System.Exception

            End Try
        End If

    End Sub

#End Region


End Class
End Namespace
