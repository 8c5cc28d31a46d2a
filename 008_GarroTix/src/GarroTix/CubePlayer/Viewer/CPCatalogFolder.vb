' Models one catalog directory on disk and builds the folder tree and file list beneath it on
' demand. Each instance is created from a path. The constructor checks it either by plain
' existence or, for three container types, by requiring a fixed set of named subdirectories. On
' first access, CPCatalogFolders and CPCatalogFiles scan the disk according to FolderType and
' cache what they find in two fields, which RenameItem later clears. AddItem copies files or
' directories into this folder under a free "Copy of" name. RenameItem renames the directory on
' disk and repoints matching repository nodes in the main form's start page.
Imports System.IO
Imports Cydalio.SuperLibrary.Controls.DimensionTree

Namespace GarroTix.CubePlayer.Viewer
Public Class CPCatalogFolder
    Implements ILocation

    ''' <summary>
    ''' Catalog this folder belongs to; every child folder built by this class is handed the same
    ''' reference, so the whole tree shares one catalog.
    ''' </summary>
    Private mvarCPCatalog As CPCatalog

    ''' <summary>
    ''' Last segment of the path, filled only once the directory has been found on disk; it stays
    ''' empty for a folder that failed validation.
    ''' </summary>
    Private mvarDisplayName As String
    ''' <summary>
    ''' Full directory path; every *Dir property, scan and copy target is built from it by appending
    ''' a backslash and a name.
    ''' </summary>
    Private mvarDisplayLocation As String
    ''' <summary>
    ''' Set only by InitialiseRepository or CheckSubFolders; callers test it before adding a folder
    ''' to any collection.
    ''' </summary>
    Private mvarIsValid As Boolean
    Private mvarIsDeleteable As Boolean
    ''' <summary>
    ''' Decides which subfolders CheckSubFolders requires, which children CPCatalogFolders creates
    ''' and which file pattern CPCatalogFiles uses.
    ''' </summary>
    Private mvarCPCatalogObjectType As CPCatalogObjectTypeEnum

    ''' <summary>
    ''' Lazy child-folder cache; Nothing until first read, and an empty collection is rescanned on
    ''' every read because only a non-zero Count is treated as cached.
    ''' </summary>
    Private mvarCPCatalogFolders As CPCatalogFolders
    ''' <summary>
    ''' Lazy file cache with the same rule: only a non-empty collection is reused, so a folder with
    ''' no matching files is rescanned each time.
    ''' </summary>
    Private mvarCPCatalogFiles As CPCatalogFiles


    ''' <summary>
    ''' Fields are assigned before InitialiseRepository runs because validation reads both the path
    ''' and, when MyCheckSubFolder is True, the object type; passing the type later through
    ''' FolderType would not revalidate. IsDeleteable starts True, and callers that build fixed
    ''' subfolders turn it off afterwards.
    ''' </summary>
    Public Sub New(ByRef MyCPCatalog As CPCatalog, ByVal MyDirectory As String, Optional ByVal MyCheckSubFolder As Boolean = False, Optional ByVal MyCPCatalogObjectType As CPCatalogObjectTypeEnum = CPCatalogObjectTypeEnum.Unknown)
        mvarCPCatalog = MyCPCatalog

        mvarDisplayLocation = MyDirectory
        mvarDisplayName = ""

        mvarIsDeleteable = True
        mvarCPCatalogObjectType = MyCPCatalogObjectType

        Call Me.InitialiseRepository(MyCheckSubFolder)
    End Sub


    ''' <summary>
    ''' Chooses the validation rule: with MyCheckSubFolder the structural check in CheckSubFolders
    ''' decides IsValid on its own; otherwise a folder is valid exactly when its path is non-empty
    ''' and exists. Any exception from DirectoryInfo, such as a malformed path, leaves the folder
    ''' invalid rather than propagating.
    ''' </summary>
    Private Sub InitialiseRepository(Optional ByVal MyCheckSubFolder As Boolean = False)
        If MyCheckSubFolder = True Then
            Call CheckSubFolders()
            Exit Sub
        End If

        ' Reset first so every early exit below leaves the folder marked invalid.
        mvarIsValid = False

        Try
            If mvarDisplayLocation Is Nothing Then
                Exit Sub
            End If

            If mvarDisplayLocation.Equals(String.Empty) = True Then
                Exit Sub
            End If

            Dim DirInfo As New DirectoryInfo(mvarDisplayLocation)
            If DirInfo.Exists = True Then
                mvarDisplayName = DirInfo.Name

                mvarIsValid = True
            End If
        Catch ex As Exception
            mvarIsValid = False
        End Try
    End Sub


    ''' <summary>
    ''' Marks the folder valid only if the directory exists and, for its FolderType, every required
    ''' subfolder exists; the first missing one exits with IsValid False. For example, a
    ''' CubePlayerStyles folder at C:\Cat\Styles needs C:\Cat\Styles\Table Styles, Graph Styles and
    ''' Graph Settings. For any FolderType outside the three cases, IsValid stays False even though
    ''' DisplayName has been filled.
    ''' </summary>
    Friend Sub CheckSubFolders()
        mvarIsValid = False

        Try
            If mvarDisplayLocation Is Nothing Then
                Exit Sub
            End If

            If mvarDisplayLocation.Equals(String.Empty) = True Then
                Exit Sub
            End If

            Dim DirInfo As New DirectoryInfo(mvarDisplayLocation)
            If DirInfo.Exists = False Then
                Exit Sub
            End If

            ' Name is recorded before the subfolder checks, so an invalid container can still
            ' report a DisplayName.
            mvarDisplayName = DirInfo.Name

            ' Required sets differ from what CPCatalogFolders later lists: here the
            ' calculated-objects check needs only Measures, Members, LocalSets and NamedSets,
            ' while MG, MMG and IQ are picked up later only if present.
            Select Case Me.FolderType
                Case CPCatalogObjectTypeEnum.CalculatedObjects
                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Measures")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Members")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "LocalSets")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "NamedSets")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    mvarIsValid = True

                ' Control Panel is not required here; CPCatalogFolders looks for it under the
                ' catalog's CubePlayerObjectDir instead of under this folder.
                Case CPCatalogObjectTypeEnum.CubePlayerObjects
                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Dashboards")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "DynamicDocuments")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "StaticReports")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "ABC")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Designers")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    mvarIsValid = True

                Case CPCatalogObjectTypeEnum.CubePlayerStyles
                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Table Styles")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Graph Styles")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    DirInfo = New DirectoryInfo(mvarDisplayLocation & "\" & "Graph Settings")
                    If DirInfo.Exists = False Then
                        Exit Sub
                    End If

                    mvarIsValid = True
            End Select
        Catch ex As Exception
            mvarIsValid = False
        End Try
    End Sub


    Public ReadOnly Property CPCatalog() As CPCatalog
        Get
            Return mvarCPCatalog
        End Get
    End Property


    ''' <summary>
    ''' Read by the UI layer; this class sets it to False for fixed subfolders and to the
    ''' master-licence flag for user subfolders.
    ''' </summary>
    Public Property IsDeleteable() As Boolean
        Get
            Return mvarIsDeleteable
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDeleteable = Value
        End Set
    End Property


    ''' <summary>
    ''' Changing it after construction does not revalidate or clear the caches; CPCatalogFolders and
    ''' CPCatalogFiles read the new value only when they next rebuild.
    ''' </summary>
    Public Property FolderType() As CPCatalogObjectTypeEnum
        Get
            Return mvarCPCatalogObjectType
        End Get
        Set(ByVal Value As CPCatalogObjectTypeEnum)
            mvarCPCatalogObjectType = Value
        End Set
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
    ''' Path helpers only concatenate and never check existence; for a location of C:\Cat\Calc,
    ''' MeasuresDir returns C:\Cat\Calc\Measures.
    ''' </summary>
    Public ReadOnly Property MeasuresDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Measures"
        End Get
    End Property

    Public ReadOnly Property MembersDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Members"
        End Get
    End Property

    Public ReadOnly Property LocalSetsDir() As String
        Get
            Return mvarDisplayLocation & "\" & "LocalSets"
        End Get
    End Property

    Public ReadOnly Property NamedSetsDir() As String
        Get
            Return mvarDisplayLocation & "\" & "NamedSets"
        End Get
    End Property


    ''' <summary>
    ''' MGDir, MMGDir and IQDir are tried as optional children of a CalculatedObjects folder; each
    ''' one is listed only when the directory exists.
    ''' </summary>
    Public ReadOnly Property MGDir() As String
        Get
            Return mvarDisplayLocation & "\" & "MG"
        End Get
    End Property
    Public ReadOnly Property MMGDir() As String
        Get
            Return mvarDisplayLocation & "\" & "MMG"
        End Get
    End Property
    Public ReadOnly Property IQDir() As String
        Get
            Return mvarDisplayLocation & "\" & "IQ"
        End Get
    End Property
    Public ReadOnly Property DTFDir() As String
        Get
            Return mvarDisplayLocation & "\" & "DTF"
        End Get
    End Property

    Public ReadOnly Property DashboardsDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Dashboards"
        End Get
    End Property
    Public ReadOnly Property DynamicDocumentsDir() As String
        Get
            Return mvarDisplayLocation & "\" & "DynamicDocuments"
        End Get
    End Property
    Public ReadOnly Property StaticReportsDir() As String
        Get
            Return mvarDisplayLocation & "\" & "StaticReports"
        End Get
    End Property
    Public ReadOnly Property ABCDir() As String
        Get
            Return mvarDisplayLocation & "\" & "ABC"
        End Get
    End Property
    Public ReadOnly Property DesignersDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Designers"
        End Get
    End Property

    Public ReadOnly Property TableStylesDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Table Styles"
        End Get
    End Property
    Public ReadOnly Property GraphStylesDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Graph Styles"
        End Get
    End Property
    Public ReadOnly Property GraphSettingsDir() As String
        Get
            Return mvarDisplayLocation & "\" & "Graph Settings"
        End Get
    End Property


    ''' <summary>
    ''' Builds the child list once and then serves the cached collection. Container types yield
    ''' fixed, non-deletable subfolders with preset types. The listed leaf types, and every other
    ''' type, yield each immediate subdirectory, which inherits this folder's type. Any exception
    ''' ends the scan silently and returns whatever was added so far.
    ''' </summary>
    Public ReadOnly Property CPCatalogFolders() As CPCatalogFolders
        Get
            If mvarCPCatalogFolders Is Nothing Then
                mvarCPCatalogFolders = New CPCatalogFolders
            End If

            ' A populated list is never refreshed from disk here, so folders created outside
            ' CreateFolder stay hidden until RenameItem clears the cache.
            If mvarCPCatalogFolders.Count > 0 Then
                Return mvarCPCatalogFolders
            End If

            Try
                If mvarDisplayLocation Is Nothing Then
                    Return mvarCPCatalogFolders
                End If

                If mvarDisplayLocation.Equals(String.Empty) = True Then
                    Return mvarCPCatalogFolders
                End If

                Dim DirInfo As New DirectoryInfo(mvarDisplayLocation)
                If DirInfo.Exists = False Then
                    ' Exit Try skips the scan and falls through to return the still-empty
                    ' collection.
                    Exit Try
                End If

                Dim MyCPCatalogFolder As CPCatalogFolder
                Select Case Me.FolderType
                    Case CPCatalogObjectTypeEnum.CalculatedObjects
                        ' Children are built with the default Unknown type and no subfolder check,
                        ' so they are valid when the directory exists; the real type is assigned
                        ' only after that test.
                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, LocalSetsDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.LocalSet
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, MeasuresDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.Measure
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, MembersDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.Member
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, NamedSetsDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.NamedSet
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, MGDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.MG
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, MMGDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.MMG
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                        MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, IQDir)
                        If MyCPCatalogFolder.IsValid = True Then
                            MyCPCatalogFolder.FolderType = CPCatalogObjectTypeEnum.IQ
                            MyCPCatalogFolder.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                        End If

                    Case CPCatalogObjectTypeEnum.CubePlayerObjects
                        Dim MyCPCatalogFolder1 As New CPCatalogFolder(Me.CPCatalog, ABCDir)
                        If MyCPCatalogFolder1.IsValid = True Then
                            MyCPCatalogFolder1.FolderType = CPCatalogObjectTypeEnum.ABC
                            MyCPCatalogFolder1.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder1, True)
                        End If

                        MyCPCatalogFolder1 = New CPCatalogFolder(Me.CPCatalog, DashboardsDir)
                        If MyCPCatalogFolder1.IsValid = True Then
                            MyCPCatalogFolder1.FolderType = CPCatalogObjectTypeEnum.Dashboard
                            MyCPCatalogFolder1.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder1, True)
                        End If

                        MyCPCatalogFolder1 = New CPCatalogFolder(Me.CPCatalog, DesignersDir)
                        If MyCPCatalogFolder1.IsValid = True Then
                            MyCPCatalogFolder1.FolderType = CPCatalogObjectTypeEnum.Designer
                            MyCPCatalogFolder1.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder1, True)
                        End If

                        MyCPCatalogFolder1 = New CPCatalogFolder(Me.CPCatalog, DynamicDocumentsDir)
                        If MyCPCatalogFolder1.IsValid = True Then
                            MyCPCatalogFolder1.FolderType = CPCatalogObjectTypeEnum.DynamicDocument
                            MyCPCatalogFolder1.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder1, True)
                        End If

                        MyCPCatalogFolder1 = New CPCatalogFolder(Me.CPCatalog, StaticReportsDir)
                        If MyCPCatalogFolder1.IsValid = True Then
                            MyCPCatalogFolder1.FolderType = CPCatalogObjectTypeEnum.StaticReport
                            MyCPCatalogFolder1.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder1, True)
                        End If

                        ' Unlike its siblings, this path comes from the catalog's
                        ' CubePlayerObjectDir, not from this folder's location.
                        MyCPCatalogFolder1 = New CPCatalogFolder(Me.CPCatalog, Me.CPCatalog.CubePlayerObjectDir & "\Control Panel")
                        If MyCPCatalogFolder1.IsValid = True Then
                            MyCPCatalogFolder1.FolderType = CPCatalogObjectTypeEnum.ControlPanel
                            MyCPCatalogFolder1.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder1, True)
                        End If

                    Case CPCatalogObjectTypeEnum.CubePlayerStyles
                        Dim MyCPCatalogFolder2 As New CPCatalogFolder(Me.CPCatalog, TableStylesDir)
                        If MyCPCatalogFolder2.IsValid = True Then
                            MyCPCatalogFolder2.FolderType = CPCatalogObjectTypeEnum.TableStyle
                            MyCPCatalogFolder2.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder2, True)
                        End If

                        MyCPCatalogFolder2 = New CPCatalogFolder(Me.CPCatalog, GraphStylesDir)
                        If MyCPCatalogFolder2.IsValid = True Then
                            MyCPCatalogFolder2.FolderType = CPCatalogObjectTypeEnum.GraphStyle
                            MyCPCatalogFolder2.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder2, True)
                        End If

                        MyCPCatalogFolder2 = New CPCatalogFolder(Me.CPCatalog, GraphSettingsDir)
                        If MyCPCatalogFolder2.IsValid = True Then
                            MyCPCatalogFolder2.FolderType = CPCatalogObjectTypeEnum.GraphSetting
                            MyCPCatalogFolder2.IsDeleteable = False
                            mvarCPCatalogFolders.Add(MyCPCatalogFolder2, True)
                        End If

                    ' User-level folders: every immediate subdirectory becomes a child of the same
                    ' type, so nesting can go to any depth while keeping one object type.
                    Case CPCatalogObjectTypeEnum.LocalSet, _
                         CPCatalogObjectTypeEnum.Measure, _
                         CPCatalogObjectTypeEnum.Member, _
                         CPCatalogObjectTypeEnum.NamedSet, _
                         CPCatalogObjectTypeEnum.ABC, _
                         CPCatalogObjectTypeEnum.Dashboard, _
                         CPCatalogObjectTypeEnum.Designer, _
                         CPCatalogObjectTypeEnum.DynamicDocument, _
                         CPCatalogObjectTypeEnum.StaticReport, _
                         CPCatalogObjectTypeEnum.GraphStyle, _
                         CPCatalogObjectTypeEnum.TableStyle, _
                         CPCatalogObjectTypeEnum.GraphSetting

                        ' GetDirectories lists only immediate children; deeper levels are found
                        ' when each child's own CPCatalogFolders is read.
                        Dim DirInfos() As DirectoryInfo = DirInfo.GetDirectories
                        If DirInfos Is Nothing = True OrElse DirInfos.Length <= 0 Then
                            Exit Try
                        End If

                        For Each DirInfo1 As DirectoryInfo In DirInfos
                            MyCPCatalogFolder = New CPCatalogFolder(Me.CPCatalog, DirInfo1.FullName)
                            If MyCPCatalogFolder.IsValid = True Then
                                MyCPCatalogFolder.FolderType = Me.FolderType
                                ' User folders can be deleted only under a master licence, while
                                ' the fixed folders above are always marked non-deletable.
                                MyCPCatalogFolder.IsDeleteable = FormMain.MainForm.IsMasterLicence
                                mvarCPCatalogFolders.Add(MyCPCatalogFolder, True)
                            End If
                        Next

                    ' Any type not named above, Unknown included, is scanned the same way as the
                    ' leaf types.
                    Case Else
                        Dim DirInfos() As DirectoryInfo = DirInfo.GetDirectories
                        If DirInfos Is Nothing = True OrElse DirInfos.Length <= 0 Then
                            Exit Try
                        End If

                        For Each DirInfo1 As DirectoryInfo In DirInfos
                            Dim MyCPCatalogFolder3 As New CPCatalogFolder(Me.CPCatalog, DirInfo1.FullName)
                            If MyCPCatalogFolder3.IsValid = True Then
                                MyCPCatalogFolder3.FolderType = Me.FolderType
                                MyCPCatalogFolder3.IsDeleteable = FormMain.MainForm.IsMasterLicence
                                mvarCPCatalogFolders.Add(MyCPCatalogFolder3, True)
                            End If
                        Next
                End Select

            Catch ex As Exception

            End Try

            Return mvarCPCatalogFolders
        End Get
    End Property


    ''' <summary>
    ''' Lists the files in this folder whose extension matches its FolderType. One pattern applies
    ''' per type, for example *.dashboard-cfg for Dashboard. Container and Unknown types have no
    ''' pattern, so FileInfos stays Nothing and the result is empty. Errors are shown in a message
    ''' box rather than thrown, and the partial list is returned.
    ''' </summary>
    Public ReadOnly Property CPCatalogFiles() As CPCatalogFiles
        Get
            If mvarCPCatalogFiles Is Nothing Then
                mvarCPCatalogFiles = New CPCatalogFiles
            End If

            If mvarCPCatalogFiles.Count > 0 Then
                Return mvarCPCatalogFiles
            End If

            Try
                If mvarDisplayLocation Is Nothing Then
                    Return mvarCPCatalogFiles
                End If

                If mvarDisplayLocation.Equals(String.Empty) = True Then
                    Return mvarCPCatalogFiles
                End If

                Dim DirInfo As New DirectoryInfo(mvarDisplayLocation)
                If DirInfo.Exists = False Then
                    Exit Try
                End If

                ' Wait cursor is set only after the path checks pass; the reset after the Try runs
                ' on both the normal path and the caught-error path.
                FormMain.MainForm.Cursor = Cursors.WaitCursor

                Dim FileInfos() As FileInfo = Nothing
                Select Case Me.FolderType
                    Case CPCatalogObjectTypeEnum.ABC
                        FileInfos = DirInfo.GetFiles("*.abcAnalysis-cfg")
                    Case CPCatalogObjectTypeEnum.Dashboard
                        FileInfos = DirInfo.GetFiles("*.dashboard-cfg")
                    Case CPCatalogObjectTypeEnum.Designer
                        FileInfos = DirInfo.GetFiles("*.designer-cfg")
                    Case CPCatalogObjectTypeEnum.DynamicDocument
                        FileInfos = DirInfo.GetFiles("*.dyndoc-cfg")
                    Case CPCatalogObjectTypeEnum.GraphStyle
                        FileInfos = DirInfo.GetFiles("*.graphstyle-cfg")
                    Case CPCatalogObjectTypeEnum.GraphSetting
                        FileInfos = DirInfo.GetFiles("*.graphsetting-cfg")
                    Case CPCatalogObjectTypeEnum.LocalSet
                        FileInfos = DirInfo.GetFiles("*.localset-cfg")
                    Case CPCatalogObjectTypeEnum.Measure
                        FileInfos = DirInfo.GetFiles("*.measure-cfg")
                    Case CPCatalogObjectTypeEnum.Member
                        FileInfos = DirInfo.GetFiles("*.member-cfg")
                    Case CPCatalogObjectTypeEnum.NamedSet
                        FileInfos = DirInfo.GetFiles("*.namedset-cfg")
                    Case CPCatalogObjectTypeEnum.StaticReport
                        FileInfos = DirInfo.GetFiles("*.sreport-cfg")
                    Case CPCatalogObjectTypeEnum.TableStyle
                        FileInfos = DirInfo.GetFiles("*.tablestyle-cfg")

                    Case CPCatalogObjectTypeEnum.ControlPanel
                        FileInfos = DirInfo.GetFiles("*.controlPanel-cfg")
                End Select

                Dim MyCPCatalogFile As CPCatalogFile
                ' Exit Try here still reaches the cursor reset below.
                If FileInfos Is Nothing = True OrElse FileInfos.Length <= 0 Then
                    Exit Try
                End If

                For Each FileInfo1 As FileInfo In FileInfos
                    MyCPCatalogFile = New CPCatalogFile(FileInfo1)
                    ' Files are kept only when CPCatalogFile reports them valid, so a file with a
                    ' matching extension can still be left out.
                    If MyCPCatalogFile.IsValid = True Then
                        mvarCPCatalogFiles.Add(MyCPCatalogFile, True)
                    End If
                Next

            Catch ex As Exception
                Dim MyError As String = ""
                MyError = ex.Message

                MessageBox.Show(MyError, "CubePlayer _ CP", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            FormMain.MainForm.Cursor = Cursors.Default

            Return mvarCPCatalogFiles
        End Get
    End Property


    ''' <summary>
    ''' Allows new subfolders only under a master licence and only in folders that are not one of
    ''' the three container types or Unknown. This matches CPCatalogFolders, where only those types
    ''' list arbitrary subdirectories.
    ''' </summary>
    Public ReadOnly Property IsCreateFolderEnabled() As Boolean
        Get
            If FormMain.MainForm.IsMasterLicence = False Then
                Return False
            End If

            If Me.FolderType = CPCatalogObjectTypeEnum.CalculatedObjects Then
                Return False
            End If

            If Me.FolderType = CPCatalogObjectTypeEnum.CubePlayerObjects Then
                Return False
            End If

            If Me.FolderType = CPCatalogObjectTypeEnum.CubePlayerStyles Then
                Return False
            End If

            If Me.FolderType = CPCatalogObjectTypeEnum.Unknown Then
                Return False
            End If

            Return True
        End Get
    End Property


    ''' <summary>
    ''' Copies a catalog file into this folder and reports whether the copy is a valid
    ''' CPCatalogFile. If a file of the same name exists, a free "Copy of" name is chosen. Errors
    ''' are shown in a message box and give False. newName receives the copy's DisplayName only when
    ''' the caller passes a non-Nothing string, because the default Nothing skips the write-back.
    ''' </summary>
    Public Function AddItem(ByRef MyItem As CPCatalogFile, Optional ByRef newName As String = Nothing) As Boolean
        Dim MyFileName As String = Me.DisplayLocation & "\" & MyItem.DisplayName & MyItem.Extension
        Dim startName As String = MyItem.DisplayName

        Try
            ' Reading CPCatalogFiles may trigger a disk scan first; the source path is then looked
            ' up in it, and an existing entry refuses the copy.
            If Me.CPCatalogFiles.Count > 0 AndAlso Me.CPCatalogFiles(MyItem.DisplayFile) IsNot Nothing Then
                Return False
            End If

            If MyFileName = "" Then
                Return False
            End If

            ' Example: copying Sales.dashboard-cfg into a folder that already has it targets Copy
            ' of Sales.dashboard-cfg, or Copy1 of Sales.dashboard-cfg if that is taken too.
            If File.Exists(MyFileName) = True Then
                MyFileName = GetCopyFileName(DisplayLocation, startName, MyItem.Extension)
            End If

            ' File.Copy does not overwrite, so a target that appears between the existence check
            ' and the copy raises an exception, which is reported through the Catch.
            File.Copy(MyItem.DisplayFile, MyFileName)
            ' The copy is not added to the cached CPCatalogFiles list, so a list that is already
            ' populated will not show it until the cache is rebuilt.
            Dim newItem As New CPCatalogFile(New FileInfo(MyFileName))

            Dim MyNewName As String = newItem.DisplayName
            If Not newName Is Nothing Then
                newName = MyNewName
            End If

            If newItem.IsValid = True Then
                Return True
            End If
        Catch ex As Exception
            Dim MyError As String = ""
            MyError = ex.Message

            MessageBox.Show(MyError, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Same flow as the CPCatalogFile overload, taking the path, name and extension from a
    ''' LocalRepositoryFile; the result is still checked as a CPCatalogFile.
    ''' </summary>
    Public Function AddItem(ByRef MyItem As LocalRepositoryFile, Optional ByRef newName As String = Nothing) As Boolean
        Dim MyFileName As String = Me.DisplayLocation & "\" & MyItem.DisplayName & MyItem.Extension
        Dim startName As String = MyItem.DisplayName

        Try
            If Me.CPCatalogFiles.Count > 0 AndAlso Me.CPCatalogFiles(MyItem.DisplayFile) IsNot Nothing Then
                Return False
            End If

            If MyFileName = "" Then
                Return False
            End If

            If File.Exists(MyFileName) = True Then
                MyFileName = GetCopyFileName(DisplayLocation, startName, MyItem.Extension)
            End If

            File.Copy(MyItem.DisplayFile, MyFileName)
            Dim newItem As New CPCatalogFile(New FileInfo(MyFileName))

            Dim MyNewName As String = newItem.DisplayName
            If Not newName Is Nothing Then
                newName = MyNewName
            End If

            If newItem.IsValid = True Then
                Return True
            End If
        Catch ex As Exception
            Dim MyError As String = ""
            MyError = ex.Message

            MessageBox.Show(MyError, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Copies a whole catalog folder into this one, renaming to a free "Copy of" directory name on
    ''' collision. The copy is rebuilt with this folder's FolderType, not the source's, and
    ''' validated by existence. CopyDirectory with AllDialogs shows the standard shell progress and
    ''' error dialogs, so the user can cancel; cancelling raises an exception that is reported and
    ''' returns False.
    ''' </summary>
    Public Function AddItem(ByRef MyItem As CPCatalogFolder, Optional ByRef newName As String = Nothing) As Boolean
        Dim MyDirName As String = Me.DisplayLocation & "\" & MyItem.DisplayName
        Dim startName As String = MyItem.DisplayName

        Try
            ' Duplicate test uses the cached child collection keyed by the source directory's full
            ' path.
            If Me.CPCatalogFolders.Count > 0 AndAlso Me.CPCatalogFolders(MyItem.DisplayLocation) IsNot Nothing Then
                Return False
            End If

            If MyDirName = "" Then
                Return False
            End If

            If Directory.Exists(MyDirName) = True Then
                MyDirName = GetCopyDirectoryName(DisplayLocation, startName)
            End If

            FileIO.FileSystem.CopyDirectory(MyItem.DisplayLocation, MyDirName, FileIO.UIOption.AllDialogs)
            ' The empty second optional argument keeps the plain existence check, so even a
            ' container type is not checked for required subfolders here.
            Dim newItem As New CPCatalogFolder(Me.CPCatalog, MyDirName, , FolderType)
            Dim MyNewName As String = newItem.DisplayName
            If Not newName Is Nothing Then
                newName = MyNewName
            End If

            If newItem.IsValid = True Then
                Return True
            End If
        Catch ex As Exception
            Dim MyError As String = ""
            MyError = ex.Message

            MessageBox.Show(MyError, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Same flow as the CPCatalogFolder overload, for a LocalRepositoryFolder source.
    ''' </summary>
    Public Function AddItem(ByRef MyItem As LocalRepositoryFolder, Optional ByRef newName As String = Nothing) As Boolean
        Dim MyDirName As String = Me.DisplayLocation & "\" & MyItem.DisplayName
        Dim startName As String = MyItem.DisplayName

        Try
            If Me.CPCatalogFolders.Count > 0 AndAlso Me.CPCatalogFolders(MyItem.DisplayLocation) IsNot Nothing Then
                Return False
            End If

            If MyDirName = "" Then
                Return False
            End If

            If Directory.Exists(MyDirName) = True Then
                MyDirName = GetCopyDirectoryName(DisplayLocation, startName)
            End If

            FileIO.FileSystem.CopyDirectory(MyItem.DisplayLocation, MyDirName, FileIO.UIOption.AllDialogs)
            Dim newItem As New CPCatalogFolder(Me.CPCatalog, MyDirName, , FolderType)
            Dim MyNewName As String = newItem.DisplayName
            If Not newName Is Nothing Then
                newName = MyNewName
            End If

            If newItem.IsValid = True Then
                Return True
            End If
        Catch ex As Exception
            Dim MyError As String = ""
            MyError = ex.Message

            MessageBox.Show(MyError, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Finds the first free file name of the form "Copy of X" and then "Copy1 of X", "Copy2 of X"
    ''' and so on up to myLimit. MyStartName is ByRef and is rewritten to the chosen display name.
    ''' For X = Sales with Copy of Sales and Copy1 of Sales present, it returns Location\Copy2 of
    ''' Sales plus the extension. If the loop finds nothing, the return value is built from the
    ''' start name and a GUID string from GuidHelper.
    ''' </summary>
    Private Function GetCopyFileName(ByVal MyLocation As String, ByRef MyStartName As String, ByVal MyExtension As String, Optional ByVal myLimit As Integer = 100000) As String
        Dim MyFileName As String = MyLocation & "\Copy of " & MyStartName & MyExtension

        If File.Exists(MyFileName) = False Then
            MyStartName = "Copy of " & MyStartName
            Return MyFileName
        End If

        Dim Found As Boolean
        Dim I As Integer
        For I = 1 To myLimit
            MyFileName = MyLocation & "\" & "Copy" & I.ToString & " of " & MyStartName & MyExtension
            If File.Exists(MyFileName) = False Then
                Found = False

                If Found = False Then
                    MyStartName = "Copy" & I.ToString & " of " & MyStartName
                    Return MyFileName
                End If
            End If
        Next

        If I = myLimit Then
            GetCopyFileName(MyLocation, MyStartName, MyExtension, myLimit * 2)
        End If

        Return MyStartName & "_" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
    End Function


    ''' <summary>
    ''' Directory counterpart of GetCopyFileName with the same "Copy of" then "CopyN of" sequence,
    ''' tested with Directory.Exists and without an extension.
    ''' </summary>
    Private Function GetCopyDirectoryName(ByVal MyLocation As String, ByRef MyStartName As String, Optional ByVal myLimit As Integer = 100000) As String
        Dim MyDirName As String = MyLocation & "\Copy of " & MyStartName

        If Directory.Exists(MyDirName) = False Then
            MyStartName = "Copy of " & MyStartName
            Return MyDirName
        End If

        Dim Found As Boolean
        Dim I As Integer
        For I = 1 To myLimit
            MyDirName = MyLocation & "\" & "Copy" & I.ToString & " of " & MyStartName
            If Directory.Exists(MyDirName) = False Then
                Found = False

                If Found = False Then
                    MyStartName = "Copy" & I.ToString & " of " & MyStartName
                    Return MyDirName
                End If
            End If
        Next

        If I = myLimit Then
            GetCopyDirectoryName(MyLocation, MyStartName, myLimit * 2)
        End If

        Return MyStartName & "_" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
    End Function


    ''' <summary>
    ''' Asks the user for a new folder through DialogCreateFolder, starting in this folder's
    ''' location. The returned folder is added to the children only if its directory exists. The
    ''' added folder takes this folder's type and is deletable only under a master licence. Returns
    ''' Nothing on cancel, and a non-Nothing but invalid folder if the chosen path is missing.
    ''' </summary>
    Public Function CreateFolder() As CPCatalogFolder
        Dim result As CPCatalogFolder = Nothing

        Dim Dlg As New DialogCreateFolder
        Dlg.DefaultDirectory = DisplayLocation
        Dlg.ShowDialog()
        If Dlg.DialogOk = True Then
            result = New CPCatalogFolder(Me.CPCatalog, Dlg.ItemLocation)
        End If
        ' The dialog is closed and disposed on both the OK and cancel paths, after ItemLocation
        ' has been read.
        Dlg.Close()
        Dlg.Dispose()
        Dlg = Nothing

        If result Is Nothing = False AndAlso result.IsValid = True Then
            result.FolderType = Me.FolderType
            result.IsDeleteable = FormMain.MainForm.IsMasterLicence
            ' Reading CPCatalogFolders rescans the disk when the cache is empty before this Add
            ' runs.
            Me.CPCatalogFolders.Add(result, True)
        End If

        Return result
    End Function


    ''' <summary>
    ''' Removes the folder only from the in-memory child list; no directory is touched here. Reading
    ''' CPCatalogFolders first may populate the cache from disk. Returns True whenever Remove does
    ''' not throw, whether or not the folder was present.
    ''' </summary>
    Public Function DeleteFolder(ByRef MyLocalRepositoryFolder As CPCatalogFolder) As Boolean
        Try
            If Me.CPCatalogFolders Is Nothing = False Then
                If mvarCPCatalogFolders.Count > 0 Then
                    mvarCPCatalogFolders.Remove(MyLocalRepositoryFolder)
                End If
            End If

            Return True
        Catch ex As System.Exception

        End Try

        Return False
    End Function


    ''' <summary>
    ''' Renames this directory within its parent and keeps open repository nodes pointing at the
    ''' right files. It returns False on a Nothing or empty name, an unchanged name (compared
    ''' case-sensitively), a missing or root directory, or an existing target. For example,
    ''' C:\Cat\Dashboards\Sales renamed to Q1 becomes C:\Cat\Dashboards\Q1. Any exception, including
    ''' from RenameDirectory, returns False and leaves the stored path unchanged.
    ''' </summary>
    Public Function RenameItem(ByVal MyNewName As String) As Boolean
        Dim MyNewPath As String = ""

        Try
            If MyNewName Is Nothing Then
                Return False
            End If

            If MyNewName = "" Then
                Return False
            End If

            If DisplayName.Equals(MyNewName) = True Then
                Return False
            End If

            If mvarDisplayLocation Is Nothing Then
                Return False
            End If

            If mvarDisplayLocation.Equals(String.Empty) = True Then
                Return False
            End If

            Dim DirInfo As New DirectoryInfo(mvarDisplayLocation)
            If DirInfo.Exists = False Then
                Return False
            End If

            ' A drive root has no parent, so there is nowhere to compute the sibling path from.
            If DirInfo.Parent Is Nothing Then
                Return False
            End If

            MyNewPath = DirInfo.Parent.FullName & "\" & MyNewName
            If MyNewPath = "" Then
                Return False
            End If

            DirInfo = New DirectoryInfo(MyNewPath)
            If DirInfo.Exists = True Then
                Return False
            End If

            ' RenameDirectory takes only the new leaf name, not a full path, and keeps the
            ' directory in the same parent.
            FileIO.FileSystem.RenameDirectory(mvarDisplayLocation, MyNewName)

            'START CHANGE THE SUPERPANE DEFINITIONS
            Try
                ' This runs before the stored path changes, because the match below compares each
                ' node's file location with the old DisplayLocation. Only nodes on Repository
                ' levels whose Tag is exactly a CPCatalogFile are considered, and each matching
                ' Tag is replaced with a clone pointing at the same file name in the renamed
                ' directory. Failures here are swallowed so the rename on disk still counts as a
                ' success.
                For Each MySuperLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If MySuperLevel.LevelType = SuperLevelTypeEnum.Repository AndAlso MySuperLevel.SuperNodes.Count > 0 Then
                        For Each MySuperNode As SuperNode In MySuperLevel.SuperNodes
                            If MySuperNode.Tag Is Nothing = False AndAlso MySuperNode.Tag.GetType Is GetType(CPCatalogFile) Then
                                Dim MyCPCatalogFile As CPCatalogFile = CType(MySuperNode.Tag, CPCatalogFile)
                                ' Case-insensitive comparison of directory paths, so differing
                                ' letter case in stored paths still matches.
                                If MyCPCatalogFile.DisplayLocation.ToUpper.Equals(DisplayLocation.ToUpper) = True Then
                                    Dim NewFileInfo As New FileInfo(MyNewPath & "\" & MyCPCatalogFile.DisplayName & MyCPCatalogFile.Extension)
                                    MySuperNode.Tag = MyCPCatalogFile.Clone(NewFileInfo)
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception

            End Try
            'END CHANGE THE SUPERPANE DEFINITIONS

            mvarDisplayLocation = MyNewPath
            ' DisplayLocation and DisplayName are updated only after the disk rename has
            ' succeeded. The cached child and file lists are dropped so they are rebuilt from the
            ' new path.
            mvarDisplayName = MyNewName
            ' Clearing to Nothing rather than emptying makes both getters create fresh collections
            ' from the new path.
            mvarCPCatalogFolders = Nothing
            mvarCPCatalogFiles = Nothing

            Return True
        Catch ex As Exception

        End Try

        Return False
    End Function

#Region " ILocation Implementation "

    ''' <summary>
    ''' Setting Location replaces only the stored path; DisplayName, IsValid and both cached
    ''' collections keep describing the previous directory.
    ''' </summary>
    Public Property Location() As String Implements ILocation.Location
        Get
            Return mvarDisplayLocation
        End Get
        Set(ByVal Value As String)
            mvarDisplayLocation = Value
        End Set
    End Property

#End Region

End Class
End Namespace
