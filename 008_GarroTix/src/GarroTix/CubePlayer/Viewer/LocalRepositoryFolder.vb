' Wraps one directory of a local repository for the viewer. It exposes the directory's name and
' validity, the repository files of one kind inside it and its subfolders, plus copy, create,
' rename and detach operations. The constructor checks the disk once and fixes DisplayName and
' IsValid. The file and folder lists are filled lazily from disk on first read and then kept as
' caches. FolderType must be set before LocalRepositoryFiles is first read, because it picks the
' extension filter; subfolders created here copy their parent's FolderType. When a copy would hit
' an existing name, the naming helpers pick a free "Copy of" or "CopyN of" name.
Imports Cydalio.SuperLibrary.Controls.DimensionTree

Namespace GarroTix.CubePlayer.Viewer

    Public Class LocalRepositoryFolder
        Implements ILocation

        ''' <summary>
        ''' Last segment of the directory path. It is set only when the directory exists at
        ''' construction or by RenameItem, and stays empty otherwise.
        ''' </summary>
        Private mvarDisplayName As String
        Private mvarDisplayLocation As String
        ''' <summary>
        ''' True only if the directory existed when InitialiseRepository ran; it is not rechecked
        ''' later.
        ''' </summary>
        Private mvarIsValid As Boolean
        Private mvarLocalRepository As LocalRepository
        ''' <summary>
        ''' Lazy cache of subfolders, filled by LocalRepositoryFolders when it is read while empty.
        ''' </summary>
        Private mvarLocalRepositoryFolders As LocalRepositoryFolders
        ''' <summary>
        ''' Lazy cache of matching files, filled under the same rule as the folder cache.
        ''' </summary>
        Private mvarLocalRepositoryFiles As LocalRepositoryFiles
        ''' <summary>
        ''' Chooses the extension filter in LocalRepositoryFiles and holds the enum's default value
        ''' until a caller sets it.
        ''' </summary>
        Private mvarFolderType As LocalRepositoryFileEnum
        ''' <summary>
        ''' Starts True for every new instance; CreateFolder overrides it from the licence flag.
        ''' </summary>
        Private mvarIsDeleteable As Boolean

        ''' <summary>
        ''' Validity and display name are settled here from the disk, so a path that does not exist
        ''' yet yields an invalid folder with an empty name.
        ''' </summary>
        Public Sub New(ByRef MyLocalRepository As LocalRepository, ByVal MyDirectory As String)
            mvarLocalRepository = MyLocalRepository
            mvarDisplayLocation = MyDirectory
            mvarDisplayName = ""
            mvarIsDeleteable = True
            InitialiseRepository()
        End Sub

        Private Sub InitialiseRepository()
            ' Set first, so a Nothing or empty path, a missing directory or any exception leaves
            ' the folder invalid.
            mvarIsValid = False
            Dim myDirectoryInfo As System.IO.DirectoryInfo
            Try
                If mvarDisplayLocation Is Nothing Then Return
                If mvarDisplayLocation.Equals(String.Empty) Then Return
                myDirectoryInfo = New System.IO.DirectoryInfo(mvarDisplayLocation)
                If myDirectoryInfo.Exists Then
                    ' DirectoryInfo.Name gives the last segment; for example, "C:\Repo\Sales"
                    ' gives "Sales".
                    mvarDisplayName = myDirectoryInfo.Name
                    mvarIsValid = True
                End If
            Catch ex As Exception
                mvarIsValid = False
            End Try
        End Sub

        Public ReadOnly Property LocalRepository() As LocalRepository
            Get
                Return mvarLocalRepository
            End Get
        End Property

        Public Property IsDeleteable() As Boolean
            Get
                Return mvarIsDeleteable
            End Get
            Set(ByVal value As Boolean)
                mvarIsDeleteable = value
            End Set
        End Property

        Public Property FolderType() As LocalRepositoryFileEnum
            Get
                Return mvarFolderType
            End Get
            Set(ByVal value As LocalRepositoryFileEnum)
                mvarFolderType = value
            End Set
        End Property

        Public ReadOnly Property LocalRepositoryFiles() As LocalRepositoryFiles
            Get
                Dim i As Integer
                Dim myFiles As System.IO.FileInfo()
                Dim myFile As LocalRepositoryFile
                Dim myDirectoryInfo As System.IO.DirectoryInfo

                ' The list is rescanned only while it is empty. An empty directory is therefore
                ' scanned on every read, while a filled list never sees files added or removed on
                ' disk later.
                If mvarLocalRepositoryFiles Is Nothing Then mvarLocalRepositoryFiles = New LocalRepositoryFiles
                If mvarLocalRepositoryFiles.Count = 0 Then
                    Try
                        If mvarDisplayLocation Is Nothing Then Return mvarLocalRepositoryFiles
                        If mvarDisplayLocation.Equals(String.Empty) Then Return mvarLocalRepositoryFiles
                        myDirectoryInfo = New System.IO.DirectoryInfo(mvarDisplayLocation)
                        myFiles = Nothing
                        If myDirectoryInfo.Exists Then
                            ' Each listed FolderType maps to one extension pattern; any other
                            ' value leaves myFiles Nothing and the list empty. GetFiles with a
                            ' pattern looks only at this directory, not its subdirectories.
                            Select Case FolderType
                                Case LocalRepositoryFileEnum.Dashboard
                                    myFiles = myDirectoryInfo.GetFiles("*.dashboard-cfg")
                                Case LocalRepositoryFileEnum.Designer
                                    myFiles = myDirectoryInfo.GetFiles("*.designer-cfg")
                                Case LocalRepositoryFileEnum.DynamicDocument
                                    myFiles = myDirectoryInfo.GetFiles("*.dyndoc-cfg")
                                Case LocalRepositoryFileEnum.SReport
                                    myFiles = myDirectoryInfo.GetFiles("*.sreport-cfg")
                                Case LocalRepositoryFileEnum.Project
                                    myFiles = myDirectoryInfo.GetFiles("*.project-cfg")
                                Case LocalRepositoryFileEnum.AbcAnalysis
                                    myFiles = myDirectoryInfo.GetFiles("*.abcAnalysis-cfg")
                                Case LocalRepositoryFileEnum.ControlPanel
                                    myFiles = myDirectoryInfo.GetFiles("*.controlPanel-cfg")
                            End Select
                            If Not myFiles Is Nothing Then
                                If myFiles.Length > 0 Then
                                    For i = myFiles.GetLowerBound(0) To myFiles.GetUpperBound(0)
                                        myFile = New LocalRepositoryFile(myFiles(i))
                                        ' Files that LocalRepositoryFile reports as invalid are
                                        ' skipped, and Add is asked to check for duplicates.
                                        If myFile.IsValid Then mvarLocalRepositoryFiles.Add(myFile, True)
                                    Next
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If
                Return mvarLocalRepositoryFiles
            End Get
        End Property

        Public ReadOnly Property LocalRepositoryFolders() As LocalRepositoryFolders
            Get
                Dim i As Integer
                Dim myDirectories As System.IO.DirectoryInfo()
                Dim myFolder As LocalRepositoryFolder
                Dim myDirectoryInfo As System.IO.DirectoryInfo

                ' Same fill rule as the file list: the disk is scanned only while the cache is
                ' empty.
                If mvarLocalRepositoryFolders Is Nothing Then mvarLocalRepositoryFolders = New LocalRepositoryFolders
                If mvarLocalRepositoryFolders.Count = 0 Then
                    Try
                        If mvarDisplayLocation Is Nothing Then Return mvarLocalRepositoryFolders
                        If mvarDisplayLocation.Equals(String.Empty) Then Return mvarLocalRepositoryFolders
                        myDirectoryInfo = New System.IO.DirectoryInfo(mvarDisplayLocation)
                        If myDirectoryInfo.Exists Then
                            myDirectories = myDirectoryInfo.GetDirectories()
                            If Not myDirectories Is Nothing Then
                                If myDirectories.Length > 0 Then
                                    For i = myDirectories.GetLowerBound(0) To myDirectories.GetUpperBound(0)
                                        ' Each subfolder shares this folder's LocalRepository.
                                        ' Invalid ones are dropped.
                                        myFolder = New LocalRepositoryFolder(Me.LocalRepository, myDirectories(i).FullName)
                                        If myFolder.IsValid Then
                                            ' Inherited here, so the whole subtree filters the
                                            ' same kind of file.
                                            myFolder.FolderType = FolderType
                                            ' With the check on, a second folder with exactly the
                                            ' same path is not added again.
                                            mvarLocalRepositoryFolders.Add(myFolder, True)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' The list already exists at this point, so after a failure the caller
                        ' gets whatever was collected before the exception.
                        If mvarLocalRepositoryFolders Is Nothing Then mvarLocalRepositoryFolders = New LocalRepositoryFolders
                    End Try
                End If
                Return mvarLocalRepositoryFolders
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return mvarDisplayName
            End Get
        End Property

        Public ReadOnly Property DisplayLocation() As String
            Get
                Return mvarDisplayLocation
            End Get
        End Property

        Public ReadOnly Property IsValid() As Boolean
            Get
                Return mvarIsValid
            End Get
        End Property

        ''' <summary>
        ''' Copies a repository file into this directory under its own display name, or under a
        ''' "Copy of" name when that file already exists; File.Copy does not overwrite. newName is
        ''' written back only when the caller passed a non-Nothing string, and the cached file list
        ''' is not updated. Any exception returns False.
        ''' </summary>
        Public Function AddItem(ByRef MyItem As LocalRepositoryFile, Optional ByRef newName As String = Nothing) As Boolean
            Dim myNewLocation As String = DisplayLocation & "\" & MyItem.DisplayName & MyItem.Extension
            Dim myStartName As String = MyItem.DisplayName
            Dim myNewFile As LocalRepositoryFile
            Dim myNewDisplayName As String
            Try
                If myNewLocation = "" Then Return False
                ' Example: copying "Report.dashboard-cfg" into a folder that already holds it and
                ' "Copy of Report.dashboard-cfg" gives "Copy1 of Report.dashboard-cfg".
                If System.IO.File.Exists(myNewLocation) Then myNewLocation = GetCopyFileName(DisplayLocation, myStartName, MyItem.Extension, 100000)
                System.IO.File.Copy(MyItem.DisplayFile, myNewLocation)
                myNewFile = New LocalRepositoryFile(New System.IO.FileInfo(myNewLocation))
                ' Read from the new file, so it reflects the name actually chosen.
                myNewDisplayName = myNewFile.DisplayName
                If Not newName Is Nothing Then newName = myNewDisplayName
                If myNewFile.IsValid Then Return True
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Copies a whole folder tree into this directory and switches to a "Copy of" name on a
        ''' clash. CopyDirectory with AllDialogs shows the system progress and error dialogs.
        ''' Cancelling there throws, which lands in the Catch and returns False.
        ''' </summary>
        Public Function AddItem(ByRef MyItem As LocalRepositoryFolder, Optional ByRef newName As String = Nothing) As Boolean
            Dim myNewLocation As String = DisplayLocation & "\" & MyItem.DisplayName
            Dim myStartName As String = MyItem.DisplayName
            Dim myNewFolder As LocalRepositoryFolder
            Dim myNewDisplayName As String
            Try
                ' This early refusal needs both conditions: this folder holds at least one
                ' matching file, and the source path is exactly one of its direct subfolders.
                ' Reading both properties also triggers their lazy scans.
                If Me.LocalRepositoryFiles.Count > 0 AndAlso Me.LocalRepositoryFolders(MyItem.DisplayLocation) IsNot Nothing Then Return False
                If myNewLocation = "" Then Return False
                If System.IO.Directory.Exists(myNewLocation) Then myNewLocation = GetCopyDirectoryName(DisplayLocation, myStartName, 100000)
                FileIO.FileSystem.CopyDirectory(MyItem.DisplayLocation, myNewLocation, FileIO.UIOption.AllDialogs)
                myNewFolder = New LocalRepositoryFolder(Me.LocalRepository, myNewLocation)
                myNewDisplayName = myNewFolder.DisplayName
                If Not newName Is Nothing Then newName = myNewDisplayName
                If myNewFolder.IsValid Then Return True
            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Same steps as the LocalRepositoryFolder overload, but with a catalog folder as the
        ''' source, taken ByVal so the caller's reference cannot be replaced.
        ''' </summary>
        Public Function AddItem(ByVal MyItem As CPCatalogFolder, Optional ByRef newName As String = Nothing) As Boolean
            Dim myNewLocation As String = DisplayLocation & "\" & MyItem.DisplayName
            Dim myStartName As String = MyItem.DisplayName
            Dim myNewFolder As LocalRepositoryFolder
            Dim myNewDisplayName As String
            Try
                If Me.LocalRepositoryFiles.Count > 0 AndAlso Me.LocalRepositoryFolders(MyItem.DisplayLocation) IsNot Nothing Then Return False
                If myNewLocation = "" Then Return False
                If System.IO.Directory.Exists(myNewLocation) Then myNewLocation = GetCopyDirectoryName(DisplayLocation, myStartName, 100000)
                FileIO.FileSystem.CopyDirectory(MyItem.DisplayLocation, myNewLocation, FileIO.UIOption.AllDialogs)
                myNewFolder = New LocalRepositoryFolder(Me.LocalRepository, myNewLocation)
                myNewDisplayName = myNewFolder.DisplayName
                If Not newName Is Nothing Then newName = myNewDisplayName
                If myNewFolder.IsValid Then Return True
            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Returns a full path with a free copy name and rewrites MyStartName to the matching
        ''' display name, so callers learn the chosen name through the ByRef argument. It tries
        ''' "Copy of Name" first, then "Copy1 of Name", "Copy2 of Name" and so on up to myLimit.
        ''' </summary>
        Public Shared Function GetCopyFileName(ByVal MyLocation As String, ByRef MyStartName As String, ByVal MyExtension As String, Optional ByVal myLimit As Integer = 100000) As String
            Dim i As Integer
            Dim myFileName As String = MyLocation & "\Copy of " & MyStartName & MyExtension

            If Not System.IO.File.Exists(myFileName) Then
                MyStartName = "Copy of " & MyStartName
                Return myFileName
            Else
                For i = 1 To myLimit
                    ' Numbering builds on the original name, not on the previous attempt. With
                    ' "Copy of A" and "Copy1 of A" taken, the next name tried is "Copy2 of A".
                    myFileName = MyLocation & "\Copy" & i.ToString() & " of " & MyStartName & MyExtension
                    If Not System.IO.File.Exists(myFileName) Then
                        MyStartName = "Copy" & i.ToString() & " of " & MyStartName
                        Return myFileName
                    End If
                Next
                If i = myLimit Then GetCopyFileName(MyLocation, MyStartName, MyExtension, myLimit * 2)
                Return MyStartName & "_" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            End If
        End Function

        ''' <summary>
        ''' Directory counterpart of GetCopyFileName with the same naming order, tested with
        ''' Directory.Exists instead of File.Exists.
        ''' </summary>
        Private Function GetCopyDirectoryName(ByVal MyLocation As String, ByRef MyStartName As String, Optional ByVal myLimit As Integer = 100000) As String
            Dim i As Integer
            Dim myDirectoryName As String = MyLocation & "\Copy of " & MyStartName

            If Not System.IO.Directory.Exists(myDirectoryName) Then
                MyStartName = "Copy of " & MyStartName
                Return myDirectoryName
            Else
                For i = 1 To myLimit
                    myDirectoryName = MyLocation & "\Copy" & i.ToString() & " of " & MyStartName
                    If Not System.IO.Directory.Exists(myDirectoryName) Then
                        MyStartName = "Copy" & i.ToString() & " of " & MyStartName
                        Return myDirectoryName
                    End If
                Next
                If i = myLimit Then GetCopyDirectoryName(MyLocation, MyStartName, myLimit * 2)
                Return MyStartName & "_" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            End If
        End Function

        ''' <summary>
        ''' Asks the user for a new folder through a modal DialogCreateFolder that starts in this
        ''' directory. It returns Nothing when the dialog is not confirmed, and otherwise the new
        ''' wrapper even if it is invalid. Only a valid wrapper inherits FolderType, takes
        ''' IsDeleteable from the licence flag and goes into the subfolder cache.
        ''' </summary>
        Public Function CreateFolder() As LocalRepositoryFolder
            Dim myDialog As DialogCreateFolder
            Dim myNewFolder As LocalRepositoryFolder = Nothing

            myDialog = New DialogCreateFolder
            myDialog.DefaultDirectory = DisplayLocation
            myDialog.ShowDialog()
            If myDialog.DialogOk Then
                myNewFolder = New LocalRepositoryFolder(Me.LocalRepository, myDialog.ItemLocation)
            End If
            ' ItemLocation is read before this, because the dialog is closed and disposed on both
            ' outcomes.
            myDialog.Close()
            myDialog.Dispose()
            myDialog = Nothing

            If Not myNewFolder Is Nothing Then
                If myNewFolder.IsValid Then
                    myNewFolder.FolderType = FolderType
                    myNewFolder.IsDeleteable = FormMain.MainForm.IsMasterLicence
                    ' Reading LocalRepositoryFolders may scan the disk first. If that scan already
                    ' found the new directory, Add skips this instance as a duplicate path, and
                    ' the cached entry is the scanned one, with IsDeleteable True.
                    Me.LocalRepositoryFolders.Add(myNewFolder, True)
                End If
            End If
            Return myNewFolder
        End Function

        ''' <summary>
        ''' Only detaches the folder from the cached subfolder list; nothing on disk is touched.
        ''' CollectionBase throws when asked to remove an item it does not hold, so an unknown
        ''' folder makes this return False. An empty cache returns True without removing anything.
        ''' </summary>
        Public Function DeleteFolder(ByRef MyLocalRepositoryFolder As LocalRepositoryFolder) As Boolean
            Try
                If Me.LocalRepositoryFolders IsNot Nothing Then
                    If mvarLocalRepositoryFolders.Count > 0 Then mvarLocalRepositoryFolders.Remove(MyLocalRepositoryFolder)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Renames this directory in place inside its parent, then repoints start-page catalog
        ''' nodes that refer to files of this folder. It returns False for a Nothing, empty or
        ''' unchanged name, a missing directory, a directory without a parent, a target name already
        ''' taken, or any exception from the rename itself.
        ''' </summary>
        Public Function RenameItem(ByVal MyNewName As String) As Boolean
            Dim myNewLocation As String = ""
            Dim myDirectoryInfo As System.IO.DirectoryInfo
            Dim myFile As LocalRepositoryFile
            Dim myFileInfo As System.IO.FileInfo

            Try
                If MyNewName Is Nothing Then Return False
                If MyNewName = "" Then Return False
                If DisplayName.Equals(MyNewName) Then Return False
                If mvarDisplayLocation Is Nothing Then Return False
                If mvarDisplayLocation.Equals(String.Empty) Then Return False

                myDirectoryInfo = New System.IO.DirectoryInfo(mvarDisplayLocation)
                If Not myDirectoryInfo.Exists Then Return False
                If myDirectoryInfo.Parent Is Nothing Then Return False

                ' Example: "C:\Repo\Sales" renamed to "Retail" targets "C:\Repo\Retail";
                ' RenameDirectory takes only the new name, not a path.
                myNewLocation = myDirectoryInfo.Parent.FullName & "\" & MyNewName
                If myNewLocation = "" Then Return False

                myDirectoryInfo = New System.IO.DirectoryInfo(myNewLocation)
                If myDirectoryInfo.Exists Then Return False

                FileIO.FileSystem.RenameDirectory(mvarDisplayLocation, MyNewName)

                Try
                    ' Node updates run before the fields change because the match uses the old
                    ' DisplayLocation. Errors here are swallowed, so a finished disk rename still
                    ' reports success.
                    For Each myLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        If myLevel.LevelType = SuperLevelTypeEnum.Catalog AndAlso myLevel.SuperNodes.Count > 0 Then
                            For Each myNode As SuperNode In myLevel.SuperNodes
                                If myNode.Tag IsNot Nothing Then
                                    ' Exact type test, so tags of types derived from
                                    ' LocalRepositoryFile are left alone. The path comparison
                                    ' below ignores case.
                                    If myNode.Tag.GetType() Is GetType(LocalRepositoryFile) Then
                                        myFile = DirectCast(myNode.Tag, LocalRepositoryFile)
                                        If myFile.DisplayLocation.ToUpper().Equals(DisplayLocation.ToUpper()) Then
                                            myFileInfo = New System.IO.FileInfo(myNewLocation & "\" & myFile.DisplayName & myFile.Extension)
                                            ' The tag is replaced by a clone built on the new path
                                            ' rather than changed in place.
                                            myNode.Tag = myFile.Clone(myFileInfo)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Catch ex As Exception
                End Try

                ' Only the path and name change here; the cached file and subfolder lists keep
                ' their old paths.
                mvarDisplayLocation = myNewLocation
                mvarDisplayName = MyNewName
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' ILocation access to the path. The setter only replaces the path: DisplayName, IsValid
        ''' and the cached lists keep their earlier values.
        ''' </summary>
        Public Property Location() As String Implements ILocation.Location
            Get
                Return mvarDisplayLocation
            End Get
            Set(ByVal value As String)
                mvarDisplayLocation = value
            End Set
        End Property

    End Class

End Namespace
