' Keeps the local-repository and master-catalog parts of the explorer tree in step with the disk
' and the configuration. AddFile takes the path of a newly created file and maps it to the
' configured repository whose location contains it, then to that repository's folder of the same
' file type. It then finds the matching tree nodes, rebuilds that folder node's children and calls
' FindTreeNode to select and highlight the new file's node. FindTreeNode shares the class fields
' mvarFindNode and mvarSelectedNode: AddFile clears mvarFindNode first so a search can run, and
' the first match sets it so later calls stop. InitialiseMasterCatalog can first remove the
' catalog nodes already shown, then calls PrepareMasterCatalog for each configured master catalog
' location not marked unavailable. PrepareMasterCatalog builds one root node per valid catalog,
' with typed folders, placeholder children and localized captions.
#Region "Imports"

Imports System.IO
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Licensing
Imports GarroTix.CubePlayer.Core
Imports GarroTix.CubePlayer.Core.MasterCatalog
Imports GarroTix.CubePlayer.Core.CommonDefinitions
Imports GarroTix.Utility.Functions
Imports GarroTix.Utility.CommandLineHelperFunctions
Imports GarroTix.Utility.MDX
Imports GarroTix.Utility.ADOMD
Imports GarroTix.Common.License
Imports GarroTix.Strings
Imports GarroTix.Controls.MSOlap80
#End Region

Namespace GarroTix.CubePlayer.Viewer

#Region "Class definition"
    Partial Public Class LocalFilesRepostioryExplorer
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView
#End Region

#Region "Constants"
#End Region

#Region "Fields"
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Add a new created file into the treeview on the proper location
        ''' </summary>
        Friend Sub AddFile(ByVal MyFile As String)
            ' Every failed check in this method returns quietly with no message. Any exception is
            ' swallowed by the outer Catch, and the cursor is set back to default at the end.
            Dim mvarMyFile As FileInfo
            Dim mvarIsLocalRepositoryLocation As Boolean
            Dim mvarLocalRepositoryFile As LocalRepositoryFile
            Dim mvarLocalRepositoryFolder As LocalRepositoryFolder
            Dim mvarRootNode As System.Windows.Forms.TreeNode
            Dim mvarLocalRepository As LocalRepository
            Dim mvarFolderNode, mvarChildFolderNode As System.Windows.Forms.TreeNode
            Dim mvarDirectoryInfo As DirectoryInfo
            Dim mvarDirectoryPath As CPStrings
            Dim mvarFileNodes As System.Windows.Forms.TreeNode
            Dim mvarValue As String
            Try

                ' The field must be cleared before any search, because FindTreeNode does nothing
                ' while mvarFindNode holds a node from an earlier search.
                mvarFindNode = Nothing
                '1.   This is a Local Repository Location
                If (MyFile Is Nothing) Then
                    Return
                End If

                ' An empty path is rejected before it reaches the FileInfo constructor. A path
                ' naming a file that no longer exists is rejected just below.
                If (MyFile = "") Then
                    Return
                End If

                mvarMyFile = New FileInfo(MyFile)
                mvarIsLocalRepositoryLocation = False
                If (Not (mvarMyFile.Exists)) Then
                    Return
                End If 'End If (Not (mvarMyFile.Exists)) Then

                '2.   Get the proper Local Repository Item
                mvarLocalRepository = Nothing
                ' With no repositories configured, or an empty list, the file cannot belong
                ' anywhere and the method ends.
                If (Not ((FormMain.MainForm.CPConfiguration.LocalRepositories Is Nothing) _
                    OrElse (FormMain.MainForm.CPConfiguration.LocalRepositories.Count <= 0))) Then
                    For Each mvarLocalRepository In FormMain.MainForm.CPConfiguration.LocalRepositories
                        ' The match is a case-insensitive substring test on the file's directory,
                        ' so a file in any subfolder of a repository location matches. The first
                        ' repository in configuration order that matches wins. Locations are
                        ' compared as full paths (on Mono a location's backslashes are slashes).
                        If (mvarMyFile.DirectoryName.ToUpper.Contains(New DirectoryInfo(mvarLocalRepository.DisplayLocation).FullName.ToUpper)) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        End If
                    Next
                Else
                    Return
                End If

                ' A For Each that finishes without Exit For leaves its loop variable holding the
                ' last repository. So this flag, not the variable itself, tells whether a match
                ' was found.
                If Not (mvarIsLocalRepositoryLocation) Then
                    Return
                End If 'If Not (mvarIsLocalRepositoryLocation) Then

                If (mvarLocalRepository Is Nothing) Then
                    Return
                End If 'If (mvarLocalRepository Is Nothing) Then

                ' A matched repository with no folders has nowhere for the file to appear, so the
                ' tree is left as it is.
                If (mvarLocalRepository.LocalRepositoryFolders Is Nothing) Then
                    Return
                End If 'If (mvarLocalRepository.LocalRepositoryFolders Is Nothing) Then

                If (mvarLocalRepository.LocalRepositoryFolders.Count <= 0) Then
                    Return
                End If 'If (mvarLocalRepository.LocalRepositoryFolders.Count <= 0) Then

                '3.   Get the proper tree element in order to expand the tree in case of Local Repository Item not being expanded 
                If (TreeViewControl.Nodes.Count <= 0) Then
                    Return
                End If

                mvarIsLocalRepositoryLocation = False
                mvarRootNode = Nothing
                ' Root nodes are matched by exact, case-sensitive equality of DisplayLocation,
                ' unlike the upper-case containment test used above. The tag's runtime type must
                ' be exactly LocalRepository.
                For Each mvarRootNode In Me.TreeViewControl.Nodes
                    If (Not (mvarRootNode.Tag Is Nothing)) Then
                        If (mvarRootNode.Tag.GetType Is GetType(LocalRepository)) Then
                            If (CType(mvarRootNode.Tag, LocalRepository).DisplayLocation.Equals(mvarLocalRepository.DisplayLocation)) Then
                                mvarIsLocalRepositoryLocation = True
                                Exit For
                            End If
                        End If
                    End If

                Next
                ' As with the repository loop, the loop variable keeps the last root node when
                ' nothing matched, so the flag decides.
                If Not (mvarIsLocalRepositoryLocation) Then
                    Return
                End If 'If Not (mvarIsLocalRepositoryLocation) Then

                If (mvarRootNode Is Nothing) Then
                    Return
                End If 'If (mvarRootNode Is Nothing) Then

                ' The repository's root node is expanded before its child folder nodes are rebuilt
                ' below.
                mvarRootNode.Expand()

                '4.   Refresh tree view nodes
                mvarLocalRepositoryFile = New LocalRepositoryFile(mvarMyFile)
                ' A file that LocalRepositoryFile does not accept as valid is not added to the
                ' tree.
                If Not (mvarLocalRepositoryFile.IsValid) Then
                    Return
                End If 'If Not (mvarLocalRepositoryFile.IsValid) Then

                mvarIsLocalRepositoryLocation = False
                mvarLocalRepositoryFolder = Nothing
                Dim mvarBoolFolderType As Boolean

                ' The first valid folder whose FolderType equals the file's FileType is chosen,
                ' and only for the six listed types. For example, a DashBoard file skips a
                ' Designers folder and stops at the first valid DashBoard folder. A file of any
                ' other type leaves the flag False and the method returns.
                For Each mvarLocalRepositoryFolder In mvarLocalRepository.LocalRepositoryFolders
                    If (mvarLocalRepositoryFolder.IsValid) Then
                        mvarBoolFolderType = True
                        If (mvarLocalRepositoryFile.FileType = LocalRepositoryFileEnum.Designers) AndAlso (mvarLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.Designers) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        ElseIf (mvarLocalRepositoryFile.FileType = LocalRepositoryFileEnum.DashBoard) AndAlso (mvarLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.DashBoard) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        ElseIf (mvarLocalRepositoryFile.FileType = LocalRepositoryFileEnum.DynamicDocument) AndAlso (mvarLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.DynamicDocument) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        ElseIf (mvarLocalRepositoryFile.FileType = LocalRepositoryFileEnum.StaticReport) AndAlso (mvarLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.StaticReport) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        ElseIf (mvarLocalRepositoryFile.FileType = LocalRepositoryFileEnum.ABCAnalysis) AndAlso (mvarLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.ABCAnalysis) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        ElseIf (mvarLocalRepositoryFile.FileType = LocalRepositoryFileEnum.ControlPanel) AndAlso (mvarLocalRepositoryFolder.FolderType = LocalRepositoryFileEnum.ControlPanel) Then
                            mvarIsLocalRepositoryLocation = True
                            Exit For
                        End If
                    End If
                Next

                ' The loop variable keeps the last folder when no type matched, so the flag is
                ' checked first.
                If Not (mvarIsLocalRepositoryLocation) Then
                    Return
                End If 'If Not (mvarIsLocalRepositoryLocation) Then

                If (mvarLocalRepositoryFolder Is Nothing) Then
                    Return
                End If 'If (mvarLocalRepositoryFolder Is Nothing) Then
                ' The folder's location as a full path (on Mono a location's backslashes are slashes).
                Dim mvarFolderPath As String = New DirectoryInfo(mvarLocalRepositoryFolder.DisplayLocation).FullName.ToUpper

                mvarIsLocalRepositoryLocation = False
                ' This decides between the two refresh paths. A file lying directly in the type
                ' folder is handled by matching the folder node's location. A file in a subfolder
                ' is handled by walking up its directories. For example, with a folder location of
                ' C:\Repo\Designers, a file in C:\Repo\Designers takes the first path and a file
                ' in C:\Repo\Designers\Sub takes the second.
                If (mvarMyFile.DirectoryName.ToUpper.Equals(mvarFolderPath)) Then
                    mvarIsLocalRepositoryLocation = True
                End If 'If (mvarMyFile.DirectoryName.ToUpper.Equals(mvarFolderPath)) Then

                If mvarIsLocalRepositoryLocation Then
                    ' With no child nodes under the root there is no folder node to refresh.
                    If (mvarRootNode.Nodes.Count <= 0) Then
                        Return
                    End If

                    mvarIsLocalRepositoryLocation = False
                    ' Here the folder node is found by exact DisplayLocation equality. Both its
                    ' child nodes and the folder's file list are emptied before AddFolders and
                    ' AddFiles run, so the rebuild starts from empty and includes the new file.
                    For Each mvarChildFolderNode In mvarRootNode.Nodes
                        If (Not (mvarChildFolderNode.Tag Is Nothing)) Then
                            If (mvarChildFolderNode.Tag.GetType Is GetType(LocalRepositoryFolder)) Then
                                If (CType(mvarChildFolderNode.Tag, LocalRepositoryFolder).DisplayLocation.Equals(mvarLocalRepositoryFolder.DisplayLocation)) Then

                                    mvarChildFolderNode.Nodes.Clear()
                                    mvarLocalRepositoryFolder.LocalRepositoryFiles.Clear()
                                    AddFolders(mvarChildFolderNode)
                                    AddFiles(mvarChildFolderNode)
                                    mvarChildFolderNode.Expand()
                                    mvarChildFolderNode.EnsureVisible()

                                    ' The search runs over the freshly rebuilt children. It can
                                    ' succeed because mvarFindNode was cleared at the start of
                                    ' AddFile.
                                    FindTreeNode(mvarLocalRepositoryFile, mvarChildFolderNode.Nodes)
                                    Me.Cursor = Cursors.Default
                                    ' Only the first matching folder node is refreshed. If none
                                    ' matches, control falls through to the cursor reset at the
                                    ' end.
                                    Return
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Check for Root Files
                    If Not (mvarMyFile.Directory Is Nothing) Then
                        ' Any exception while walking directories or rebuilding nodes is swallowed
                        ' here, and the method still resets the cursor.
                        Try
                            mvarDirectoryInfo = mvarMyFile.Directory

                            mvarDirectoryPath = New CPStrings()
                            mvarIsLocalRepositoryLocation = False
                            ' The walk climbs from the file's directory towards the drive root and
                            ' stops at the type folder. For example, with folder C:\Repo\Designers
                            ' and a file in C:\Repo\Designers\A\B, it records ...\A\B and then
                            ' ...\A, and stops at Designers.
                            Do While mvarDirectoryInfo IsNot Nothing
                                If (mvarDirectoryInfo.FullName.ToUpper.Equals(mvarFolderPath)) Then
                                    mvarIsLocalRepositoryLocation = True
                                    Exit Do
                                End If

                                ' Only directories below the type folder are recorded, deepest
                                ' first, and in their original case.
                                mvarDirectoryPath.Add(mvarDirectoryInfo.FullName)

                                If (mvarDirectoryInfo.Parent IsNot Nothing) Then
                                    mvarDirectoryInfo = mvarDirectoryInfo.Parent
                                Else
                                    Exit Do
                                End If 'If (mvarDirectoryInfo.Parent IsNot Nothing) Then
                            Loop

                            ' The walk reached a directory with no parent without meeting the type
                            ' folder, so the file lies outside it.
                            If Not (mvarIsLocalRepositoryLocation) Then
                                Return
                            End If 'If Not (mvarIsLocalRepositoryLocation) Then

                            If (mvarDirectoryPath.Count <= 0) Then
                                Return
                            End If 'If (mvarDirectoryPath.Count <= 0) Then

                            ' The last recorded entry is the subfolder directly under the type
                            ' folder, such as ...\Designers\A in the example above. An empty value
                            ' ends the method.
                            mvarValue = mvarDirectoryPath(mvarDirectoryPath.Count - 1)
                            If (mvarValue = "") Then
                                Return
                            End If 'If (mvarValue = "") Then

                            ' Unlike the direct path, this path matches folder nodes by FolderType
                            ' rather than by location, and it does not return after a match. Every
                            ' matching child is rebuilt. After the first successful FindTreeNode
                            ' call, later calls return at once because mvarFindNode is set.
                            For Each mvarChildFolderNode In mvarRootNode.Nodes
                                If (Not (mvarChildFolderNode.Tag Is Nothing)) Then
                                    If (mvarChildFolderNode.Tag.GetType Is GetType(LocalRepositoryFolder)) Then
                                        If (CType(mvarChildFolderNode.Tag, LocalRepositoryFolder).FolderType = mvarLocalRepositoryFile.FileType) Then

                                            mvarChildFolderNode.Nodes.Clear()
                                            mvarLocalRepositoryFolder.LocalRepositoryFiles.Clear()
                                            AddFolders(mvarChildFolderNode)
                                            AddFiles(mvarChildFolderNode)
                                            mvarChildFolderNode.Expand()
                                            mvarChildFolderNode.EnsureVisible()

                                            FindTreeNode(mvarLocalRepositoryFile, mvarChildFolderNode.Nodes)
                                        End If
                                    End If
                                End If
                            Next

                        Catch ex As Exception

                        End Try

                    End If 'If Not (mvarMyFile.Directory Is Nothing) Then

                End If 'If (mvarMyFile.DirectoryName.ToUpper.Equals(mvarLocalRepositoryFolder.DisplayLocation.ToUpper)) Then
            Catch ex As Exception

            End Try

            ' The cursor is reset on every path that reaches the end, including after swallowed
            ' exceptions.
            Me.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Searches the given nodes depth-first for the node of a file with the same type and a
        ''' case-insensitively equal DisplayFile. Folder nodes of that type are rebuilt on the way.
        ''' On a match it stores the node in mvarFindNode, selects it and repaints it as the
        ''' selected node. It is called recursively for nested folders.
        ''' </summary>
        Private Sub FindTreeNode(ByRef MyLocalRepositoryFile As LocalRepositoryFile, ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)
            Dim mvarNode As System.Windows.Forms.TreeNode
            Dim mvarLocalRepositoryFolder As LocalRepositoryFolder
            Dim mvarLocalRepositoryFile As LocalRepositoryFile
            Dim mBoolMyTag As Boolean
            Dim ColorNode As System.Drawing.Color

            ' Once mvarFindNode is set, every call, including the recursive ones, does nothing. So
            ' the first match wins until AddFile clears the field.
            If Not (mvarFindNode Is Nothing) Then
            Else
                For Each mvarNode In MyNodes
                    If Not (mvarNode.Tag Is Nothing) Then
                        mBoolMyTag = True
                        ' Comparing True with the type test makes each branch true exactly when
                        ' the tag's runtime type is that class. Subclasses do not match, because
                        ' the types are compared with Is.
                        If (mBoolMyTag = (CType(mvarNode.Tag.GetType, System.Type) Is GetType(LocalRepositoryFolder))) Then
                            mvarLocalRepositoryFolder = CType(mvarNode.Tag, LocalRepositoryFolder)
                            If (MyLocalRepositoryFile.FileType = mvarLocalRepositoryFolder.FolderType) Then
                                ' Each folder node of the file's type is cleared and repopulated
                                ' before it is searched. This is what lets a file that was just
                                ' created appear among its children.
                                mvarNode.Nodes.Clear()
                                mvarLocalRepositoryFolder.LocalRepositoryFiles.Clear()
                                AddFolders(mvarNode)
                                AddFiles(mvarNode)
                                mvarNode.Expand()
                                mvarNode.EnsureVisible()
                            End If
                        ElseIf (mBoolMyTag = (CType(mvarNode.Tag.GetType, System.Type) Is GetType(LocalRepositoryFile))) Then
                            mvarLocalRepositoryFile = CType(mvarNode.Tag, LocalRepositoryFile)
                            If (MyLocalRepositoryFile.FileType = mvarLocalRepositoryFile.FileType) Then
                                ' Both file types and display names must agree. The name
                                ' comparison ignores case, so a file named report.xml matches a
                                ' node for REPORT.XML.
                                If (MyLocalRepositoryFile.DisplayFile.ToUpper.Equals(mvarLocalRepositoryFile.DisplayFile.ToUpper)) Then
                                    mvarFindNode = mvarNode
                                    mvarFindNode.EnsureVisible()
                                    ' The previously highlighted node gets the tree's own colours
                                    ' back before the highlight moves, so only one node stays
                                    ' painted as selected.
                                    If Not (mvarSelectedNode Is Nothing) Then
                                        mvarSelectedNode.BackColor = TreeViewControl.BackColor
                                        mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
                                        mvarSelectedNode = Nothing
                                    End If
                                    mvarSelectedNode = mvarFindNode
                                    TreeViewControl.SelectedNode = mvarSelectedNode
                                    Call PaintSelectedNode() ' Paint Newly SelectedNode(mvarSelectedNode)
                                    ' Return leaves only the current recursion level. The callers'
                                    ' loops go on over their remaining siblings, where folder
                                    ' nodes of the same type are still rebuilt, but the guard
                                    ' below stops any further recursion.
                                    Return
                                End If
                            End If
                        End If

                        ' The search descends only into folders of the file's type that have
                        ' children, and only while nothing has been found yet.
                        If (mvarNode.Tag.GetType Is GetType(LocalRepositoryFolder) AndAlso DirectCast(mvarNode.Tag, LocalRepositoryFolder).FolderType = MyLocalRepositoryFile.FileType) AndAlso (mvarNode.Nodes.Count > 0) AndAlso (mvarFindNode Is Nothing) Then
                            FindTreeNode(MyLocalRepositoryFile, mvarNode.Nodes)
                        End If

                    End If
                Next
            End If
        End Sub


#End Region

#Region "Sub InitialiseMasterCatalog()"
        ''' <summary>
        ''' With MyCheck True, the catalog nodes already at the top level of the tree are removed
        ''' first. Without it, each call adds catalog nodes next to any that exist, because
        ''' PrepareMasterCatalog appends a new root node every time.
        ''' </summary>
        Friend Sub InitialiseMasterCatalog(Optional ByVal MyCheck As Boolean = False)
            Dim mBoolNotAvailableMasterCatalogLocation As Boolean
            Dim mintCount As Integer
            Dim mvarCPMasterCatalogLocation As String
            Dim mintIndex As Integer
            Dim mvarCount As Integer
            Dim mvarReturn As System.Windows.Forms.TreeNode
            Dim mArrayList As ArrayList

            If (MyCheck) Then
                ' The matching nodes are gathered into a list first and removed afterwards. This
                ' keeps the removal out of the enumeration of the same Nodes collection.
                mArrayList = New ArrayList
                mvarReturn = Nothing
                If (TreeViewControl.Nodes.Count > 0) Then
                    For Each mvarReturn In TreeViewControl.Nodes
                        If (Not (mvarReturn.Tag Is Nothing)) Then
                            If (mvarReturn.Tag.GetType Is GetType(CPCatalog)) Then
                                mArrayList.Add(mvarReturn)
                            End If
                        End If
                    Next
                End If

                If mArrayList.Count > 0 Then
                    For mint As Integer = 0 To mArrayList.Count - 1
                        mvarReturn = CType(mArrayList.Item(mint), System.Windows.Forms.TreeNode)
                        If Not (mvarReturn Is Nothing) Then
                            If (Not ((mvarReturn.Tag Is Nothing) OrElse (mvarReturn.Tag.GetType IsNot GetType(CPCatalog)))) Then
                                TreeViewControl.Nodes.Remove(mvarReturn)
                            End If
                        End If
                    Next
                End If

            End If

            ' The count of unavailable locations is read once, before the loop over catalog
            ' locations.
            mvarCount = FormMain.MainForm.CPConfiguration.NotAvailableMAsterCatalogs.Count

            mBoolNotAvailableMasterCatalogLocation = False
            ' No master catalog is shown when none is configured or when the product edition is
            ' PlayerControlPanel.
            If ((FormMain.MainForm.CPConfiguration.MasterCatalogs.Count > 0) _
                AndAlso (FormMain.MainForm.ProductEdition <> GarroTix.Common.Licensing.License.ProductLevelEnum.PlayerControlPanel)) Then
                For Each mvarCPMasterCatalogLocation In FormMain.MainForm.CPConfiguration.MasterCatalogs
                    ' When no location is marked unavailable, the flag stays False from its
                    ' initial value and every location is prepared. Otherwise it is recomputed for
                    ' each location.
                    If (mvarCount > 0) Then
                        mBoolNotAvailableMasterCatalogLocation = False
                        For mint As Integer = 0 To mvarCount - 1
                            ' The location strings are compared for exact, case-sensitive
                            ' equality. A location listed as unavailable in a different letter
                            ' case is still prepared.
                            If (mvarCPMasterCatalogLocation = FormMain.MainForm.CPConfiguration.NotAvailableMAsterCatalogs(mint)) Then
                                mBoolNotAvailableMasterCatalogLocation = True
                                Exit For
                            Else
                                mBoolNotAvailableMasterCatalogLocation = False
                            End If
                        Next
                    End If

                    If (mBoolNotAvailableMasterCatalogLocation) Then
                        Continue For
                    Else
                        Call PrepareMasterCatalog(mvarCPMasterCatalogLocation)
                    End If
                Next
            End If

        End Sub 'Friend Sub InitialiseMasterCatalog()

        ''' <summary>
        ''' Builds the tree node for one master catalog and adds it as a root node of the tree. The
        ''' catalog is opened at MyLocation, or through the location-less constructor when the
        ''' argument is empty. An invalid catalog adds nothing.
        ''' </summary>
        Private Sub PrepareMasterCatalog(Optional ByVal MyLocation As String = "")
            Dim mvarCPCatalog As CPCatalog = Nothing
            Dim mvarCatalogNode As System.Windows.Forms.TreeNode = Nothing
            Dim mvarCatalogFolderNode As System.Windows.Forms.TreeNode
            Dim mvarCatalogSubFolderNode As System.Windows.Forms.TreeNode
            Dim mvarCatalogSubFolderNodeNode As System.Windows.Forms.TreeNode

            ' Only an empty string selects the location-less CPCatalog constructor. Any other
            ' value, even whitespace, is passed on as a location.
            If Not (MyLocation.Equals(String.Empty)) Then
                mvarCPCatalog = New CPCatalog(MyLocation, CPCatalogTypeEnum.Master)
            Else
                mvarCPCatalog = New CPCatalog(CPCatalogTypeEnum.Master)
            End If

            ' For an invalid catalog, mvarCatalogNode stays Nothing, so nothing is added and the
            ' caption pass at the end is skipped.
            If (mvarCPCatalog.IsValid) Then
                mvarCatalogNode = New System.Windows.Forms.TreeNode(mvarCPCatalog.DisplayName, 203, 203)
                mvarCatalogNode.Tag = mvarCPCatalog

                If (Not ((mvarCPCatalog.CPCatalogFolders Is Nothing) OrElse (mvarCPCatalog.CPCatalogFolders.Count <= 0))) Then

                    For Each mvarCatalogFolder As CPCatalogFolder In mvarCPCatalog.CPCatalogFolders
                        If (mvarCatalogFolder.IsValid) Then
                            mvarCatalogFolderNode = Nothing
                            ' Only folders of the Calculate, CubePlayer and CPStyles types get a
                            ' node. Folders of any other type leave mvarCatalogFolderNode as
                            ' Nothing and are left out of the tree.
                            Select Case mvarCatalogFolder.FolderType
                                Case CPCatalogObjectTypeEnum.Calculate
                                    mvarCatalogFolderNode = New System.Windows.Forms.TreeNode(mvarCatalogFolder.DisplayName, 0, 0)
                                    If Not ((mvarCatalogFolder.CPCatalogFolders Is Nothing) OrElse (mvarCatalogFolder.CPCatalogFolders.Count <= 0)) Then

                                        For Each mvarCatalogSubFolder As CPCatalogFolder In mvarCatalogFolder.CPCatalogFolders
                                            If (mvarCatalogSubFolder.IsValid) Then
                                                mvarCatalogSubFolderNode = Nothing
                                                Select Case mvarCatalogSubFolder.FolderType
                                                    ' Within a Calculate folder, only subfolders of
                                                    ' these four types are shown. Subfolders of other
                                                    ' types or that are not valid are dropped.
                                                    Case CPCatalogObjectTypeEnum.LocalSets,
                                                        CPCatalogObjectTypeEnum.Measures,
                                                        CPCatalogObjectTypeEnum.Members,
                                                        CPCatalogObjectTypeEnum.NamedSets
                                                        mvarCatalogSubFolderNode = New System.Windows.Forms.TreeNode(mvarCatalogSubFolder.DisplayName, 0, 0)

                                                End Select

                                                If Not (mvarCatalogSubFolderNode Is Nothing) Then
                                                    mvarCatalogSubFolderNode.Tag = mvarCatalogSubFolder
                                                    ' Each subfolder node gets a single placeholder
                                                    ' child and is collapsed. This gives it an expand
                                                    ' sign even though its contents are not added here.
                                                    mvarCatalogSubFolderNode.Nodes.Add(New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION))
                                                    mvarCatalogSubFolderNode.Collapse()
                                                    mvarCatalogFolderNode.Nodes.Add(mvarCatalogSubFolderNode)
                                                End If
                                            End If
                                        Next

                                    End If

                                    ' Captions are localized by matching each subfolder's display
                                    ' text in upper case against the default names. For example, a
                                    ' node shown as "measures" becomes the localized Measures
                                    ' caption. Subfolder types play no part in this.
                                    For Each mvarNode As System.Windows.Forms.TreeNode In mvarCatalogFolderNode.Nodes
                                        Select Case (mvarNode.Text.ToUpper)
                                            Case "LocalSets".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00012_TREE_VIEW_LOCAL_SETS_NODE
                                            Case "Measures".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00014_TREE_VIEW_MEASURES_NODE
                                            Case "Members".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00015_TREE_VIEW_MEMBERS_NODE
                                            Case "NamedSets".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00013_TREE_VIEW_NAMED_SETS_NODE
                                            ' These four names are written back unchanged, so they
                                            ' show the same in every language.
                                            Case "MG".ToUpper
                                                mvarNode.Text = "MG"
                                            Case "MMG".ToUpper
                                                mvarNode.Text = "MMG"
                                            Case "IQ".ToUpper
                                                mvarNode.Text = "IQ"
                                            Case "DTF".ToUpper
                                                mvarNode.Text = "DTF"
                                            Case Else
                                                ' An unrecognised name keeps its text. The parent
                                                ' folder's caption, not the subfolder's, is printed
                                                ' to the debug output.
                                                Debug.Print(mvarCatalogFolderNode.Text)
                                        End Select

                                    Next

                                Case CPCatalogObjectTypeEnum.CubePlayer
                                    mvarCatalogFolderNode = New System.Windows.Forms.TreeNode(mvarCatalogFolder.DisplayName, 0, 0)
                                    If Not ((mvarCatalogFolder.CPCatalogFolders Is Nothing) OrElse (mvarCatalogFolder.CPCatalogFolders.Count <= 0)) Then

                                        For Each mvarCatalogSubFolder As CPCatalogFolder In mvarCatalogFolder.CPCatalogFolders
                                            If (mvarCatalogSubFolder.IsValid) Then
                                                mvarCatalogSubFolderNode = Nothing
                                                Select Case mvarCatalogSubFolder.FolderType
                                                    ' Within a CubePlayer folder, only subfolders of
                                                    ' these six types are shown.
                                                    Case CPCatalogObjectTypeEnum.Dashboard,
                                                         CPCatalogObjectTypeEnum.DynamicDocuments,
                                                         CPCatalogObjectTypeEnum.StaticDocuments,
                                                         CPCatalogObjectTypeEnum.Designers,
                                                         CPCatalogObjectTypeEnum.ABCAnalysis,
                                                         CPCatalogObjectTypeEnum.ControlPanel
                                                        mvarCatalogSubFolderNode = New System.Windows.Forms.TreeNode(mvarCatalogSubFolder.DisplayName, 0, 0)

                                                End Select

                                                If Not (mvarCatalogSubFolderNode Is Nothing) Then
                                                    mvarCatalogSubFolderNode.Tag = mvarCatalogSubFolder
                                                    mvarCatalogSubFolderNode.Nodes.Add(New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION))
                                                    mvarCatalogSubFolderNode.Collapse()
                                                    mvarCatalogFolderNode.Nodes.Add(mvarCatalogSubFolderNode)
                                                End If
                                            End If
                                        Next

                                    End If

                                    For Each mvarNode As System.Windows.Forms.TreeNode In mvarCatalogFolderNode.Nodes
                                        Select Case (mvarNode.Text.ToUpper)
                                            ' The names matched here are display names such as
                                            ' "Dashboards", "StaticReports", "ABC" and "Control
                                            ' Panel", which differ from the enum member names. A
                                            ' subfolder whose display text differs keeps its text
                                            ' unlocalized.
                                            Case "Dashboards".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00006_TREE_VIEW_DASHBOARD_NODE
                                            Case "DynamicDocuments".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00005_TREE_VIEW_QUERY_NODE
                                            Case "StaticReports".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00011_TREE_VIEW_STATIC_REPORT_NODE
                                            Case "Designers".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00004_TREE_VIEW_DESIGNER_NODE
                                            Case "ABC".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00009_TREE_VIEW_ABC
                                            Case "Control Panel".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00010_TREE_VIEW_CONTROL_PANEL_NODE
                                            Case Else
                                                Debug.Print(mvarCatalogFolderNode.Text)
                                        End Select

                                    Next

                                Case CPCatalogObjectTypeEnum.CPStyles
                                    mvarCatalogFolderNode = New System.Windows.Forms.TreeNode(mvarCatalogFolder.DisplayName, 0, 0)
                                    If Not ((mvarCatalogFolder.CPCatalogFolders Is Nothing) OrElse (mvarCatalogFolder.CPCatalogFolders.Count <= 0)) Then

                                        For Each mvarCatalogSubFolder As CPCatalogFolder In mvarCatalogFolder.CPCatalogFolders
                                            If (mvarCatalogSubFolder.IsValid) Then
                                                mvarCatalogSubFolderNode = Nothing
                                                Select Case mvarCatalogSubFolder.FolderType
                                                    ' The style subfolders are filtered by these three
                                                    ' types, but their captions are localized by the
                                                    ' names "Graph Settings", "Graph Styles" and "Table
                                                    ' Styles".
                                                    Case CPCatalogObjectTypeEnum.PreferredSoftware,
                                                         CPCatalogObjectTypeEnum.SoftwareStack,
                                                         CPCatalogObjectTypeEnum.ServerStack
                                                        mvarCatalogSubFolderNode = New System.Windows.Forms.TreeNode(mvarCatalogSubFolder.DisplayName, 0, 0)

                                                End Select

                                                If Not (mvarCatalogSubFolderNode Is Nothing) Then
                                                    mvarCatalogSubFolderNode.Tag = mvarCatalogSubFolder
                                                    mvarCatalogSubFolderNode.Nodes.Add(New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION))
                                                    mvarCatalogSubFolderNode.Collapse()
                                                    mvarCatalogFolderNode.Nodes.Add(mvarCatalogSubFolderNode)
                                                End If
                                            End If
                                        Next

                                    End If

                                    For Each mvarNode As System.Windows.Forms.TreeNode In mvarCatalogFolderNode.Nodes
                                        Select Case (mvarNode.Text.ToUpper)
                                            Case "Graph Settings".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00016_TREE_VIEW_GRAPH_SETTINGS_NODE
                                            Case "Graph Styles".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00017_TREE_VIEW_GRAPH_STYLES_NODE
                                            Case "Table Styles".ToUpper
                                                mvarNode.Text = My.Resources.CubePlayerLocalization.Z00018_TREE_VIEW_TABLE_STYLES_NODE
                                            Case Else
                                                Debug.Print(mvarCatalogFolderNode.Text)
                                        End Select

                                    Next

                            End Select
                            ' The catalog folder is stored in the tag only for nodes that were
                            ' created, so every top-level folder node under a catalog carries its
                            ' CPCatalogFolder.
                            If Not (mvarCatalogFolderNode Is Nothing) Then
                                mvarCatalogFolderNode.Tag = mvarCatalogFolder
                                mvarCatalogNode.Nodes.Add(mvarCatalogFolderNode)
                            End If
                        End If
                    Next
                End If
                ' The catalog node is added to the tree before its top-level captions are
                ' localized. Renaming afterwards still updates the text shown.
                TreeViewControl.Nodes.Add(mvarCatalogNode)
            End If
            ' The top-level folder nodes are localized by their default display names in the same
            ' way as the subfolders. An unrecognised name prints the catalog's caption to the
            ' debug output.
            If Not (mvarCatalogNode Is Nothing) Then
                For Each mvarNode As System.Windows.Forms.TreeNode In mvarCatalogNode.Nodes
                    Select Case (mvarNode.Text.ToUpper)
                        Case "Calculated Objects".ToUpper
                            mvarNode.Text = My.Resources.CubePlayerLocalization.Z00030_TREE_VIEW_MASTER_CATALOG_CALCULATED_OBJECTS
                        Case "CubePlayer Objects".ToUpper
                            mvarNode.Text = My.Resources.CubePlayerLocalization.Z00030_TREE_VIEW_MASTER_CATALOG_CP_OBJECTS
                        Case "CubePlayer Styles".ToUpper
                            mvarNode.Text = My.Resources.CubePlayerLocalization.Z00030_TREE_VIEW_MASTER_CATALOG_CP_STYLES
                        Case Else
                            Debug.Print(mvarCatalogNode.Text)
                    End Select
                Next

            End If

        End Sub 'Private Sub PrepareMasterCatalog(Optional ByVal MyLocation As String = "")

#End Region

#Region "Obsolete functionality"

        ''' <summary>
        ''' The body is empty, so calling this changes neither the tree nor the configuration.
        ''' </summary>
        Friend Sub InitialiseMasterCatalogOld(Optional ByVal MyCheck As Boolean = False)
        End Sub

#End Region


    End Class 'Partial Public Class LocalFilesRepostioryExplorer

End Namespace 'Namespace GarroTix.CubePlayer.Viewer
