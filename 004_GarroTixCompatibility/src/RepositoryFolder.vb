' Models one repository directory and loads its contents on construction: its files come from the
' Manager4FileList.xml list kept in that directory, and its subfolders come from disk.
' InitializeFolder parses the list into RemoteFiles and turns each listed entry that exists into a
' RepositoryFile typed by its extension and this folder's FolderType. It then builds a
' RepositoryFolder for every subdirectory, which repeats the process recursively. All three
' collections are replaced at the start of InitializeFolder, so calling it again rebuilds the
' folder from disk.
Option Explicit On
Imports System
Imports System.IO
Imports System.Xml
Public Class RepositoryFolder
    ''' <summary>
    ''' Looked for directly inside each folder; a folder without it keeps empty RemoteFiles and
    ''' RepositoryFiles but still loads its subfolders.
    ''' </summary>
    Private Const CONFIGURATION_FILE As String = "Manager4FileList.xml"
    Private mvarOlapCube As Manager4OlapCube
    Private mvarFolder As DirectoryInfo
    Private mvarFolderType As FolderType
    Private mvarRemoteFiles As RemoteFiles
    Private mvarSubFolders As RepositoryFolders
    Private mvarRepositoryFiles As RepositoryFiles
    Public Sub New(ByVal Cube As Manager4OlapCube, ByVal Folder As DirectoryInfo, ByVal FolderType As FolderType)
        mvarOlapCube = Cube
        mvarFolder = Folder
        mvarFolderType = FolderType
        Call InitializeFolder()
    End Sub

    Public ReadOnly Property OlapServer() As Manager4OlapServer
        Get
            ' A folder built without a cube answers Nothing here and in OlapDatabase instead of
            ' navigating through the cube.
            If mvarOlapCube Is Nothing Then
                Return Nothing
            Else
                Return mvarOlapCube.OlapDatabase.OlapServer
            End If
        End Get
    End Property

    Public ReadOnly Property OlapDatabase() As Manager4OlapDatabase
        Get
            If mvarOlapCube Is Nothing Then
                Return Nothing
            Else
                Return mvarOlapCube.OlapDatabase
            End If
        End Get
    End Property

    Public ReadOnly Property OlapCube() As Manager4OlapCube
        Get
            Return mvarOlapCube
        End Get
    End Property

    Public ReadOnly Property SubFolders() As RepositoryFolders
        Get
            Return mvarSubFolders
        End Get
    End Property

    Public ReadOnly Property RemoteFiles() As RemoteFiles
        Get
            Return mvarRemoteFiles
        End Get
    End Property

    Public ReadOnly Property RepositoryFiles() As RepositoryFiles
        Get
            Return mvarRepositoryFiles
        End Get
    End Property

    Public ReadOnly Property Folder() As DirectoryInfo
        Get
            Return (mvarFolder)
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mvarFolder.Name
        End Get
    End Property

    Public ReadOnly Property FolderType() As FolderType
        Get
            Return (mvarFolderType)
        End Get
    End Property

    Public Sub InitializeFolder()
        Dim XmlFile As String = mvarFolder.FullName & "\" & CONFIGURATION_FILE
        Dim XmlHandler As New XmlHandler
        Dim XmlText As String = ""
        Dim Extension As String
        Dim RemoteFile1 As RemoteFile
        Dim Filename1 As String
        Dim Folder1 As DirectoryInfo
        Dim RemoteFiles1 As System.Collections.IEnumerator
        Dim FileInfo1 As System.IO.FileInfo
        Dim RepositoryFile1 As RepositoryFile
        Dim RepositoryFolder1 As RepositoryFolder
        Dim FileContents As String = ""
        Dim FileType1 As FileType
        Dim Folders() As DirectoryInfo
        Dim Index As Integer

        ' New collections are created before any reading, so a failure partway through leaves them
        ' empty or partly filled rather than holding earlier results.
        mvarRemoteFiles = New RemoteFiles
        mvarSubFolders = New RepositoryFolders
        mvarRepositoryFiles = New RepositoryFiles

        Try
            FileInfo1 = New System.IO.FileInfo(XmlFile)

            'CONFIGURATION FILE
            If FileInfo1.Exists Then
                ' A failed read throws, and the caller receives the error.
                FileContents = GarroTix.Orion.Core.EncodingUtility.ReadFile(XmlFile)
                ' The parsed list, not a scan of the directory, decides which files are offered.
                mvarRemoteFiles = XmlHandler.CreateRemoteFilesFromXml(FileContents, XmlText)

                'READ EACH FILE IN THE CONFIGURATION FILE
                RemoteFiles1 = mvarRemoteFiles.GetEnumerator
                While RemoteFiles1.MoveNext
                    RemoteFile1 = CType(RemoteFiles1.Current, RemoteFile)
                    Filename1 = mvarFolder.FullName & "\" & RemoteFile1.Filename
                    FileInfo1 = New System.IO.FileInfo(Filename1)

                    'FILE EXISTS, CREATE EACH REPOSITORY FILE
                    If FileInfo1.Exists Then
                        ' Mid from position 2 drops the extension's leading dot, and ToUpper on
                        ' both sides makes the match case-insensitive: report.PDF gives .PDF, then
                        ' PDF, then FilePdf.
                        Extension = Mid(FileInfo1.Extension, 2)
                        ' Nothing for an enum is 0, which is FileHtml, so any extension not
                        ' matched below, including xml or dll in other folder types, stays
                        ' FileHtml.
                        FileType1 = Nothing
                        Select Case Extension.ToUpper
                            Case "dyndoc-cfg".ToUpper : FileType1 = FileType.FileCydalioDocument
                            Case "dashboard-cfg".ToUpper : FileType1 = FileType.FileCydalioDashboard
                            Case "sreport-cfg".ToUpper : FileType1 = FileType.FileCydalioStaticReport
                            Case "editor-cfg".ToUpper : FileType1 = FileType.FileCydalioOlapQuery
                            Case "htm".ToUpper, "html".ToUpper : FileType1 = FileType.FileHtml
                            Case "pdf".ToUpper : FileType1 = FileType.FilePdf
                            Case "rpt".ToUpper : FileType1 = FileType.FileCrystalReport
                            Case "mdx".ToUpper : FileType1 = FileType.FileOlapQuery
                            ' The same extension maps differently by folder: xml counts only in
                            ' FolderComponentOneReports, and dll becomes a custom or HTML report
                            ' depending on the folder type.
                            Case "xml".ToUpper
                                If Me.FolderType = FolderType.FolderComponentOneReports Then FileType1 = FileType.FileComponentOneReport
                            Case "dll".ToUpper
                                Select Case Me.FolderType
                                    Case FolderType.FolderCustomReports : FileType1 = FileType.FileCustomReport
                                    Case FolderType.FolderHtmlReports : FileType1 = FileType.FileHtmlReport
                                End Select
                            Case "abcdef".ToUpper : FileType1 = FileType.FileAbcAnalysis
                            Case "tfdef".ToUpper : FileType1 = FileType.FileTrendForecastAnalysis
                            Case "tbdef".ToUpper : FileType1 = FileType.FileTopBottomAnalysis
                            Case "msdef".ToUpper : FileType1 = FileType.FileMeasureStabilityAnalysis
                            Case "rsdef".ToUpper : FileType1 = FileType.FileRankAnalysis
                            Case "mabc".ToUpper : FileType1 = FileType.FileAbcAnalysisResults
                            Case "mtcf".ToUpper : FileType1 = FileType.FileTrendForecastAnalysisResults
                            Case "mtba".ToUpper : FileType1 = FileType.FileTopBottomAnalysisResults
                            Case "mmsa".ToUpper : FileType1 = FileType.FileMeasureStabilityAnalysisResults
                            Case "mrsa".ToUpper : FileType1 = FileType.FileRankAnalysisResults
                        End Select
                        RepositoryFile1 = New RepositoryFile(Me, FileInfo1, FileType1, RemoteFile1)
                        mvarRepositoryFiles.Add(RepositoryFile1)
                    End If
                End While
            End If

            'CREATE REPOSITORY FOLDERS
            Try
                Folders = mvarFolder.GetDirectories
                For Index = 0 To Folders.Length - 1
                    Folder1 = Folders(Index)
                    ' Each child gets this folder's cube and FolderType, and its constructor runs
                    ' InitializeFolder, so the whole subtree loads before the loop continues.
                    RepositoryFolder1 = New RepositoryFolder(OlapCube, Folder1, Me.FolderType)
                    mvarSubFolders.Add(RepositoryFolder1)
                Next
            Catch Excep As Exception
                ' A new Exception is thrown carrying the caught message and its inner exception,
                ' not the caught exception itself.
                Throw New Exception(Excep.Message, Excep.InnerException)
            End Try
        Catch Excep As Exception
            Throw New Exception(Excep.Message, Excep.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when EncodingUtility.ReadFile throws, because the exception is swallowed.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String) As String
        Dim ReadFile1 As String = Nothing
        Try
            ReadFile1 = GarroTix.Orion.Core.EncodingUtility.ReadFile(Filename)
        Catch Excep As Exception
        End Try
        Return ReadFile1
    End Function

    ''' <summary>
    ''' File.Create creates or overwrites Filename. The result becomes True once creation succeeds,
    ''' even if CanWrite is False. It stays False for any swallowed exception.
    ''' </summary>
    Private Function WriteFile(ByVal Filename As String, ByVal FileData As String) As Boolean
        Dim StreamWriter1 As StreamWriter = Nothing
        Dim FileStream1 As FileStream = Nothing
        Dim Success As Boolean = False
        Try
            FileStream1 = System.IO.File.Create(Filename)
            If FileStream1.CanWrite Then
                StreamWriter1 = New StreamWriter(FileStream1)
                StreamWriter1.Write(FileData)
            End If

            Success = True
        Catch Excep As Exception
        Finally
            If StreamWriter1 IsNot Nothing Then StreamWriter1.Close()
            If FileStream1 IsNot Nothing Then FileStream1.Close()
        End Try
        Return Success
    End Function

End Class
