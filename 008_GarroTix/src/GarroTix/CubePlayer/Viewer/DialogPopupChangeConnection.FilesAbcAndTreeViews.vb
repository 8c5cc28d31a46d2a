' Builds the dialog's two source trees from objects held by FormMain.MainForm: one of local
' repository folders and files, and one of ABC analysis groups and parameters. Every node's Tag
' holds the object it shows (repository, folder, file, group, parameter or the ABC client), so
' later code can act on a selected node without a lookup. Folder nodes get one placeholder child,
' captioned DUMMY_NODE_CAPTION, so the expand glyph shows before the disk is read. On first
' expansion the BeforeExpand handler swaps the placeholder for real subfolders (AddFolders) and
' then files (AddFiles), and the AfterExpand handler collapses any node still left with only the
' placeholder. ABC parameters are shown only when they match the non-empty FindServer,
' FindDatabase and FindCube values, and all six find/replace text boxes refresh the buttons
' through UpdateButtonStatus.
Imports GarroTix.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.Orion
Imports GarroTix.BIAnalysis

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class DialogPopupChangeConnection
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        ''' <summary>
        ''' Adds one child under MyRootNode for each recognised configuration file found directly in
        ''' MyLocation, with no recursion into subfolders. Ten passes run in a fixed order, so
        ''' children appear grouped as dashboards, designers, dynamic documents, static reports, ABC
        ''' analyses, control panels, measures, members, named sets and then local sets. Within a
        ''' group, the order is whatever GetFiles returns. If the directory does not exist, nothing
        ''' is added.
        ''' </summary>
        Private Sub AddSelectedFiles(ByVal MyLocation As String, ByVal MyRootNode As TreeNode)

            ' The outer Try covers the DirectoryInfo constructor and Exists. For example, an empty
            ' path or invalid path characters make the constructor throw, which ends the method
            ' with no nodes added.
            Try
                Dim i As Integer = 0
                Dim myDirectoryInfo As New System.IO.DirectoryInfo(MyLocation)
                ' Reused by every pass; each pass sets its own extension pattern before calling
                ' GetFiles.
                Dim sFilter As String = ""

                If myDirectoryInfo.Exists Then
                    Dim myFiles() As System.IO.FileInfo
                    Dim myLocalRepositoryFile As LocalRepositoryFile

                    Dim MyNode As TreeNode

                    ' Try Dashboard Files
                    Try
                        ' Each pass has its own Try. If GetFiles or a LocalRepositoryFile
                        ' constructor throws, the rest of that pass is skipped, but nodes it
                        ' already added stay in place and the later passes still run.
                        sFilter = "*.dashboard-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        ' GetFiles returns an empty array rather than Nothing when nothing
                        ' matches, so the Length test is the one that skips a pass.
                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                ' The bounds of a one-dimensional .NET array run from 0 to Length
                                ' - 1. For example, three matches give i = 0, 1, 2.
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    ' A matching extension alone is not enough. The wrapper must
                                    ' report itself valid and classify itself as the type this
                                    ' pass expects, otherwise the file is silently left out.
                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.FileType = LocalRepositoryFileEnum.DashBoard Then
                                            ' The same index is passed for the normal and the
                                            ' selected image, so the icon does not change on
                                            ' selection. AddFiles uses the same index for this
                                            ' file type.
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 114, 114)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                ' Drops this pass's array before the next pass reassigns myFiles.
                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Designer Files
                    Try
                        ' Designer pass: same shape as the dashboard pass, accepting only files
                        ' whose FileType is Designers.
                        sFilter = "*.designer-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.FileType = LocalRepositoryFileEnum.Designers Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 6, 6)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Dynamic Documents
                    Try
                        ' Dynamic document pass: keeps only files classified as DynamicDocument.
                        sFilter = "*.dyndoc-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.FileType = LocalRepositoryFileEnum.DynamicDocument Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 102, 102)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Static Reports
                    Try
                        ' Static report pass: keeps only files classified as StaticReport.
                        sFilter = "*.sreport-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.FileType = LocalRepositoryFileEnum.StaticReport Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 112, 112)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try ABC Analysis
                    Try
                        ' ABC analysis pass: keeps only files classified as ABCAnalysis. It uses
                        ' the same image index as the ABC parameter nodes in TreeViewABC.
                        sFilter = "*.abcAnalysis-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.FileType = LocalRepositoryFileEnum.ABCAnalysis Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 163, 163)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Control Panel
                    Try
                        ' Control panel pass: keeps only files classified as ControlPanel.
                        sFilter = "*.controlPanel-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.FileType = LocalRepositoryFileEnum.ControlPanel Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 120, 120)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Measures Groups
                    Try
                        ' From this pass on, the check compares the wrapper's Extension against
                        ' the literal pattern extension instead of testing FileType.
                        sFilter = "*.measure-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        ' The match is on the exact Extension string, so a file
                                        ' GetFiles returned under a differently cased extension
                                        ' depends on how that comparison behaves.
                                        If myLocalRepositoryFile.Extension = ".measure-cfg" Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 143, 143)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Dimension Members
                    Try
                        ' Member pass: the same Extension-based check as the measure pass, for
                        ' member configuration files.
                        sFilter = "*.member-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.Extension = ".member-cfg" Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 146, 146)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Named Sets
                    Try
                        ' Named set pass: the same Extension-based check as the measure pass, for
                        ' named set configuration files.
                        sFilter = "*.namedset-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.Extension = ".namedset-cfg" Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 201, 201)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Try Local Sets
                    Try
                        ' Local set pass: the last one, so these nodes end up after every other
                        ' group under MyRootNode.
                        sFilter = "*.localset-cfg"
                        myFiles = myDirectoryInfo.GetFiles(sFilter)

                        If Not (myFiles Is Nothing) Then
                            If myFiles.Length <> 0 Then
                                For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                    myLocalRepositoryFile = New LocalRepositoryFile(myFiles(i))

                                    If myLocalRepositoryFile.IsValid Then
                                        If myLocalRepositoryFile.Extension = ".localset-cfg" Then
                                            MyNode = New TreeNode(myLocalRepositoryFile.DisplayName, 124, 124)
                                            MyNode.Tag = myLocalRepositoryFile
                                            MyRootNode.Nodes.Add(MyNode)
                                        End If
                                    End If
                                Next

                                myFiles = Nothing
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds TreeViewABC from FormMain.MainForm.ABCAnalysisClient. It clears the tree and
        ''' attaches the shared 16-pixel image list before the early returns. That way, unticking
        ''' CheckBoxABCAnalysis or having no client leaves an empty tree instead of stale nodes.
        ''' </summary>
        Private Sub FillABCAnalysis()
            Me.TreeViewABC.Nodes.Clear()
            Me.TreeViewABC.ImageList = FormMain.MainForm.ImageList16

            If Me.CheckBoxABCAnalysis.Checked = False Then
                Return
            End If

            If FormMain.MainForm.ABCAnalysisClient Is Nothing Then
                Return
            End If

            ' BeginUpdate and EndUpdate batch the redraw while the whole group and parameter
            ' hierarchy is added.
            Me.TreeViewABC.BeginUpdate()
            Me.TreeViewABC.Nodes.Clear()

            ' A single root carries the client itself in its Tag. Top-level groups and parameters
            ' hang beneath it, and groups are added before parameters, so at every level subgroups
            ' are listed ahead of parameters.
            Dim MyRootNode As New TreeNode("ABC Analysis Root", 0, 0)
            MyRootNode.Tag = FormMain.MainForm.ABCAnalysisClient

            If Not (FormMain.MainForm.ABCAnalysisClient Is Nothing) Then
                AddABCAnalysisGroups(MyRootNode)
                AddABCAnalysisParameters(MyRootNode)
            End If

            ' The root is attached only after it is fully populated, so the tree control receives
            ' one finished subtree.
            Me.TreeViewABC.Nodes.Add(MyRootNode)
            MyRootNode.Expand()
            Me.TreeViewABC.EndUpdate()

            ' GetNodeCount(False) counts only top-level nodes. After the root is added it is 1, so
            ' the tree is fully expanded and scrolled back to its first node.
            If Me.TreeViewABC.GetNodeCount(False) > 0 Then
                Me.TreeViewABC.ExpandAll()
                Me.TreeViewABC.Nodes.Item(0).EnsureVisible()
            End If
        End Sub

        ''' <summary>
        ''' Adds the client's top-level groups under MyNode. For each group it calls the
        ''' two-argument overloads, which walk that group's subgroups and parameters depth first.
        ''' The recursion goes as deep as the groups are nested.
        ''' </summary>
        Private Sub AddABCAnalysisGroups(ByVal MyNode As TreeNode)
            If (FormMain.MainForm.ABCAnalysisClient Is Nothing) Then
                Return
            End If

            If (FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups Is Nothing) Then
                Return
            End If

            ' A collection with Count zero returns early, the same as a missing one.
            If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups.Count <= 0 Then
                Return
            End If

            Dim MyABCAnaysisGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup
            Dim MyNewNode As TreeNode

            For Each MyABCAnaysisGroup In FormMain.MainForm.ABCAnalysisClient.ABCAnalysisGroups
                ' Image index 0 is used for the normal and the selected state of group nodes.
                MyNewNode = New TreeNode(MyABCAnaysisGroup.Name, 0, 0)
                MyNewNode.Tag = MyABCAnaysisGroup

                MyNode.Nodes.Add(MyNewNode)
                ' Subgroups are added before the group's own parameters, which keeps the
                ' groups-then-parameters order at every depth.
                AddABCAnalysisGroups(MyNewNode, MyABCAnaysisGroup)
                AddABCAnalysisParameters(MyNewNode, MyABCAnaysisGroup)
            Next
        End Sub

        ''' <summary>
        ''' Adds the client's top-level parameters under MyNode, skipping any that fail the find
        ''' filter. Groups are never filtered, so a group node can remain with no parameter
        ''' children.
        ''' </summary>
        Private Sub AddABCAnalysisParameters(ByVal MyNode As TreeNode)
            If (FormMain.MainForm.ABCAnalysisClient Is Nothing) Then
                Return
            End If

            If (FormMain.MainForm.ABCAnalysisClient.ABCAnalysisParameters Is Nothing) Then
                Return
            End If

            If FormMain.MainForm.ABCAnalysisClient.ABCAnalysisParameters.Count <= 0 Then
                Return
            End If

            Dim MyABCAnaysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
            Dim MyNewNode As TreeNode
            Dim bApply As Boolean

            For Each MyABCAnaysisParameter In FormMain.MainForm.ABCAnalysisClient.ABCAnalysisParameters
                ' Each of FindServer, FindDatabase and FindCube adds a condition only when it is
                ' non-empty. A blank value places no restriction on that field.
                bApply = True

                If FindServer <> "" Then
                    ' The comparison ignores case by upper-casing both sides. For example, with
                    ' FindServer "srv1", FindDatabase "" and FindCube "Sales", a parameter with
                    ' ServerName "SRV1" and CubeName "sales" passes whatever its DatabaseName.
                    ' AndAlso skips the later comparisons once one has failed.
                    bApply = bApply AndAlso (MyABCAnaysisParameter.ServerName.ToUpper = FindServer.ToUpper)
                End If

                If FindDatabase <> "" Then
                    bApply = bApply AndAlso (MyABCAnaysisParameter.DatabaseName.ToUpper = FindDatabase.ToUpper)
                End If

                If FindCube <> "" Then
                    bApply = bApply AndAlso (MyABCAnaysisParameter.CubeName.ToUpper = FindCube.ToUpper)
                End If

                If bApply Then
                    MyNewNode = New TreeNode(MyABCAnaysisParameter.Name, 163, 163)
                    MyNewNode.Tag = MyABCAnaysisParameter

                    MyNode.Nodes.Add(MyNewNode)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recursive step for nested groups: adds each direct subgroup of MyGroup under MyNode,
        ''' then descends into it. MyGroup is passed ByRef but never reassigned here.
        ''' </summary>
        Private Sub AddABCAnalysisGroups(ByVal MyNode As TreeNode, ByRef MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
            If MyGroup Is Nothing Then
                Return
            End If

            If MyGroup.ABCAnalysisGroups Is Nothing Then
                Return
            End If

            If MyGroup.ABCAnalysisGroups.Count <= 0 Then
                Return
            End If

            Dim MyABCAnaysisGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup
            Dim MyNewNode As TreeNode

            For Each MyABCAnaysisGroup In MyGroup.ABCAnalysisGroups
                MyNewNode = New TreeNode(MyABCAnaysisGroup.Name, 0, 0)
                MyNewNode.Tag = MyABCAnaysisGroup

                MyNode.Nodes.Add(MyNewNode)
                AddABCAnalysisGroups(MyNewNode, MyABCAnaysisGroup)
                AddABCAnalysisParameters(MyNewNode, MyABCAnaysisGroup)
            Next
        End Sub

        ''' <summary>
        ''' Adds MyGroup's own parameters under MyNode. It uses the same case-insensitive find
        ''' filter as the client-level overload, so a parameter is shown or hidden by the same rules
        ''' at every depth.
        ''' </summary>
        Private Sub AddABCAnalysisParameters(ByVal MyNode As TreeNode, ByRef MyGroup As GarroTix.BIAnalysis.ABC.ABCAnalysisGroup)
            If MyGroup Is Nothing Then
                Return
            End If

            If MyGroup.ABCAnalysisParameters Is Nothing Then
                Return
            End If

            If MyGroup.ABCAnalysisParameters.Count <= 0 Then
                Return
            End If

            Dim MyABCAnaysisParameter As GarroTix.BIAnalysis.ABC.ABCAnalysisParameter
            Dim MyNewNode As TreeNode
            Dim bApply As Boolean

            For Each MyABCAnaysisParameter In MyGroup.ABCAnalysisParameters
                bApply = True

                If FindServer <> "" Then
                    bApply = bApply AndAlso (MyABCAnaysisParameter.ServerName.ToUpper = FindServer.ToUpper)
                End If

                If FindDatabase <> "" Then
                    bApply = bApply AndAlso (MyABCAnaysisParameter.DatabaseName.ToUpper = FindDatabase.ToUpper)
                End If

                If FindCube <> "" Then
                    bApply = bApply AndAlso (MyABCAnaysisParameter.CubeName.ToUpper = FindCube.ToUpper)
                End If

                If bApply Then
                    MyNewNode = New TreeNode(MyABCAnaysisParameter.Name, 163, 163)
                    MyNewNode.Tag = MyABCAnaysisParameter

                    MyNode.Nodes.Add(MyNewNode)
                End If
            Next
        End Sub

        Friend Sub InitailseControlState()
        End Sub

        ''' <summary>
        ''' Rebuilds TreeViewLocal with one top-level node per configured local repository, labelled
        ''' by DisplayLocation. Clearing and attaching the image list come before the early returns,
        ''' so an unticked CheckBoxLocalFiles, a missing configuration or an empty repository list
        ''' all leave the tree empty.
        ''' </summary>
        Private Sub AddLocalRepositories()
            Me.TreeViewLocal.Nodes.Clear()
            Me.TreeViewLocal.ImageList = FormMain.MainForm.ImageList16

            If Me.CheckBoxLocalFiles.Checked = False Then
                Return
            End If

            If FormMain.MainForm.CPConfiguration Is Nothing Then
                Return
            End If

            If FormMain.MainForm.CPConfiguration.LocalRepositories Is Nothing Then
                Return
            End If

            If FormMain.MainForm.CPConfiguration.LocalRepositories.Count <= 0 Then
                Return
            End If

            Dim MyLocalRepository As LocalRepository
            Dim MyNode As TreeNode

            For Each MyLocalRepository In FormMain.MainForm.CPConfiguration.LocalRepositories
                MyNode = New TreeNode(MyLocalRepository.DisplayLocation, 164, 164)
                MyNode.Tag = MyLocalRepository
                ' The repository's first level of folders is filled in now, each with a
                ' placeholder child. Deeper levels wait until a folder is expanded.
                AddLocalRepositoryFolders(MyLocalRepository, MyNode)

                Me.TreeViewLocal.Nodes.Add(MyNode)
            Next

            If Me.TreeViewLocal.GetNodeCount(False) > 0 Then
                ' ExpandAll also expands the folder nodes, which raises BeforeExpand on them.
                ' Their placeholders are therefore replaced by real contents as part of this call.
                Me.TreeViewLocal.ExpandAll()
                Me.TreeViewLocal.Nodes.Item(0).EnsureVisible()
            End If
        End Sub

        ''' <summary>
        ''' Adds the repository's valid folders under MyRootNode. Invalid folders are skipped
        ''' without any node. MyRepository is passed ByRef but only read.
        ''' </summary>
        Private Sub AddLocalRepositoryFolders(ByRef MyRepository As LocalRepository, ByVal MyRootNode As TreeNode)
            If MyRepository.LocalRepositoryFolders Is Nothing Then
                Return
            End If

            If MyRepository.LocalRepositoryFolders.Count <= 0 Then
                Return
            End If

            Dim myFolder As LocalRepositoryFolder
            Dim MyNode As TreeNode
            Dim MyDummyNode As TreeNode

            For Each myFolder In MyRepository.LocalRepositoryFolders
                If myFolder.IsValid Then
                    ' Folder nodes use image 0 normally and image 1 when selected.
                    MyNode = New TreeNode(myFolder.DisplayName, 0, 1)
                    MyNode.Tag = myFolder

                    ' The single placeholder child makes the expand glyph appear without listing
                    ' the folder on disk. OnTreeViewBeforeExpand recognises it by its caption and
                    ' replaces it.
                    MyDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                    MyNode.Nodes.Add(MyDummyNode)

                    MyRootNode.Nodes.Add(MyNode)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the valid subfolders of the folder in MyParentNode.Tag, each with its own
        ''' placeholder so it loads lazily too. It returns without changes for an untagged node. The
        ''' type test is an exact match, so a repository node, or a Tag of any other or derived
        ''' type, is ignored.
        ''' </summary>
        Private Sub AddFolders(ByVal MyParentNode As TreeNode)
            If MyParentNode.Tag Is Nothing Then
                Return
            End If

            If MyParentNode.Tag.GetType IsNot GetType(LocalRepositoryFolder) Then
                Return
            End If

            Dim MyParentFolder As LocalRepositoryFolder
            MyParentFolder = CType(MyParentNode.Tag, LocalRepositoryFolder)

            Dim myFolders As LocalRepositoryFolders
            myFolders = MyParentFolder.LocalRepositoryFolders

            If myFolders Is Nothing Then
                Return
            End If

            If myFolders.Count <= 0 Then
                Return
            End If

            Dim MyLocalRepositoryFolder As LocalRepositoryFolder
            Dim MyNode As TreeNode
            Dim MyDummyNode As TreeNode

            For Each MyLocalRepositoryFolder In myFolders
                If MyLocalRepositoryFolder.IsValid Then
                    MyNode = New TreeNode(MyLocalRepositoryFolder.DisplayName, 0, 1)
                    MyNode.Tag = MyLocalRepositoryFolder

                    MyDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                    MyNode.Nodes.Add(MyDummyNode)

                    MyParentNode.Nodes.Add(MyNode)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds one node per valid file of the folder in MyParentNode.Tag, choosing the image by
        ''' FileType. It runs after AddFolders, so files follow subfolders. It uses the same
        ''' exact-type guard on the Tag as AddFolders.
        ''' </summary>
        Private Sub AddFiles(ByVal MyParentNode As TreeNode)
            If MyParentNode.Tag Is Nothing Then
                Return
            End If

            If MyParentNode.Tag.GetType IsNot GetType(LocalRepositoryFolder) Then
                Return
            End If

            Dim MyParentFolder As LocalRepositoryFolder
            MyParentFolder = CType(MyParentNode.Tag, LocalRepositoryFolder)

            Dim myFiles As LocalRepositoryFiles
            myFiles = MyParentFolder.LocalRepositoryFiles

            If myFiles Is Nothing Then
                Return
            End If

            If myFiles.Count <= 0 Then
                Return
            End If

            Dim MyLocalRepositoryFile As LocalRepositoryFile
            Dim MyNode As TreeNode

            For Each MyLocalRepositoryFile In myFiles
                If MyLocalRepositoryFile.IsValid Then
                    Select Case MyLocalRepositoryFile.FileType
                        ' Unknown files get no node. Any FileType not listed below, such as a type
                        ' that AddSelectedFiles matches only by extension, is also skipped because
                        ' the Select has no Case Else.
                        Case LocalRepositoryFileEnum.Unknown

                        Case LocalRepositoryFileEnum.DashBoard
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 114, 114)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)

                        Case LocalRepositoryFileEnum.DynamicDocument
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 102, 102)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)

                        Case LocalRepositoryFileEnum.SubReport
                            ' SubReport appears only here; AddSelectedFiles has no pass for it.
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 2, 2)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)

                        Case LocalRepositoryFileEnum.StaticReport
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 112, 112)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)

                        Case LocalRepositoryFileEnum.Designers
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 6, 6)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)

                        Case LocalRepositoryFileEnum.ABCAnalysis
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 163, 163)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)

                        Case LocalRepositoryFileEnum.ControlPanel
                            MyNode = New TreeNode(MyLocalRepositoryFile.DisplayName, 120, 120)
                            MyNode.Tag = MyLocalRepositoryFile
                            MyParentNode.Nodes.Add(MyNode)
                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills a folder's real contents on its first expansion only. The test passes just when
        ''' the node's sole child is the placeholder. Later expansions find loaded children, or
        ''' none, and return, so the disk is not read again.
        ''' </summary>
        Private Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewLocal.BeforeExpand
            Dim MyNode As TreeNode

            MyNode = e.Node
            If MyNode Is Nothing Then
                Return
            End If

            If MyNode.GetNodeCount(False) <> 1 OrElse MyNode.Nodes.Item(0).Text <> DUMMY_NODE_CAPTION Then
                Return
            End If

            ' The placeholder is removed before loading. For an empty folder the node ends with no
            ' children at all, which the AfterExpand handler then copes with.
            MyNode.Nodes.Clear()
            AddFolders(MyNode)
            AddFiles(MyNode)
        End Sub

        Private Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewLocal.AfterExpand
            Dim MyNode As TreeNode

            MyNode = e.Node
            MyNode = e.Node

            If MyNode Is Nothing Then
                Return
            End If

            ' If the placeholder is still the only child, nothing replaced it. The node is
            ' collapsed again so the placeholder caption is never shown as an entry. An empty folder
            ' has no child left, and Mono raises AfterExpand for it too (ExpandAll after a scan).
            If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes.Item(0).Text = DUMMY_NODE_CAPTION Then
                MyNode.Collapse()
            End If
        End Sub

        ''' <summary>
        ''' Each of the six find/replace text boxes recomputes the button state through
        ''' UpdateButtonStatus on every text change, including each keystroke.
        ''' </summary>
        Private Sub TextBoxFindServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFindServer.TextChanged
            Me.UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Replace-server counterpart of the find-server handler; it refreshes the buttons the same
        ''' way.
        ''' </summary>
        Private Sub TextBoxReplaceServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxReplaceServer.TextChanged
            Me.UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Find-database handler; it refreshes the buttons the same way.
        ''' </summary>
        Private Sub TextBoxFindDatabase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFindDatabase.TextChanged
            Me.UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Replace-database handler; it refreshes the buttons the same way.
        ''' </summary>
        Private Sub TextBoxReplaceDatabase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxReplaceDatabase.TextChanged
            Me.UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Find-cube handler; it refreshes the buttons the same way.
        ''' </summary>
        Private Sub TextBoxFindCube_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFindCube.TextChanged
            Me.UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Replace-cube handler; it refreshes the buttons the same way.
        ''' </summary>
        Private Sub TextBoxReplaceCube_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxReplaceCube.TextChanged
            Me.UpdateButtonStatus()
        End Sub
    End Class
End Namespace
