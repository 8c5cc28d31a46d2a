Option Explicit On
Imports System.IO
''' <summary>
''' A remote repository: a folder shared by the team, holding one folder per OLAP server, in each
''' one folder per database, in each one folder per cube, whose folders hold the published files.
''' </summary>
Public Class Manager4Repository
    Private mvarRepositoryLocation As String = ""
    Private mvarOlapServers As New List(Of Manager4OlapServer)

    Public Property DisplayName As String = ""
    Public Property DisplayLocation As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal RepositoryLocation As String)
        Me.RepositoryLocation = RepositoryLocation
    End Sub

    ''' <summary>
    ''' Setting the location loads the repository's servers from it.
    ''' </summary>
    Public Property RepositoryLocation As String
        Get
            Return mvarRepositoryLocation
        End Get
        Set(ByVal value As String)
            mvarRepositoryLocation = value
            mvarOlapServers.Clear()
            InitializeRepository()
        End Set
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            Return mvarRepositoryLocation <> "" AndAlso Directory.Exists(mvarRepositoryLocation)
        End Get
    End Property

    Public ReadOnly Property OlapServers As List(Of Manager4OlapServer)
        Get
            Return mvarOlapServers
        End Get
    End Property

    Public Sub InitializeRepository()
        If Not IsValid Then Exit Sub
        For Each ServerFolder As DirectoryInfo In New DirectoryInfo(mvarRepositoryLocation).GetDirectories
            mvarOlapServers.Add(New Manager4OlapServer(Me, ServerFolder))
        Next
    End Sub
End Class

''' <summary>
''' An OLAP server's folder of a remote repository; its subfolders are the databases.
''' </summary>
Public Class Manager4OlapServer
    Private mvarFolder As DirectoryInfo
    Private mvarOlapDatabases As New List(Of Manager4OlapDatabase)

    Public Sub New(ByVal Repository As Manager4Repository, ByVal Folder As DirectoryInfo)
        Me.Repository = Repository
        mvarFolder = Folder
        InitializeServer()
    End Sub

    Public ReadOnly Property Repository As Manager4Repository

    Public ReadOnly Property Name As String
        Get
            Return mvarFolder.Name
        End Get
    End Property

    Public ReadOnly Property OlapDatabases As List(Of Manager4OlapDatabase)
        Get
            Return mvarOlapDatabases
        End Get
    End Property

    Public Sub InitializeServer()
        For Each DatabaseFolder As DirectoryInfo In mvarFolder.GetDirectories
            mvarOlapDatabases.Add(New Manager4OlapDatabase(Me, DatabaseFolder))
        Next
    End Sub
End Class

''' <summary>
''' A database's folder of a remote repository; its subfolders are the cubes.
''' </summary>
Public Class Manager4OlapDatabase
    Private mvarFolder As DirectoryInfo
    Private mvarOlapCubes As New List(Of Manager4OlapCube)

    Public Sub New(ByVal Server As Manager4OlapServer, ByVal Folder As DirectoryInfo)
        OlapServer = Server
        mvarFolder = Folder
        InitializeDatabase()
    End Sub

    Public ReadOnly Property OlapServer As Manager4OlapServer

    Public ReadOnly Property Name As String
        Get
            Return mvarFolder.Name
        End Get
    End Property

    Public ReadOnly Property OlapCubes As List(Of Manager4OlapCube)
        Get
            Return mvarOlapCubes
        End Get
    End Property

    Public Sub InitializeDatabase()
        For Each CubeFolder As DirectoryInfo In mvarFolder.GetDirectories
            mvarOlapCubes.Add(New Manager4OlapCube(Me, CubeFolder))
        Next
    End Sub
End Class

''' <summary>
''' A cube's folder of a remote repository. Each subfolder is a repository folder whose type is
''' the FolderType its name spells (with or without the "Folder" prefix), else FolderRegular.
''' </summary>
Public Class Manager4OlapCube
    Private mvarFolder As DirectoryInfo
    Private mvarRepositoryFolders As New RepositoryFolders

    Public Sub New(ByVal Database As Manager4OlapDatabase, ByVal Folder As DirectoryInfo)
        OlapDatabase = Database
        mvarFolder = Folder
        InitializeCube()
    End Sub

    Public ReadOnly Property OlapDatabase As Manager4OlapDatabase

    Public ReadOnly Property Name As String
        Get
            Return mvarFolder.Name
        End Get
    End Property

    Public ReadOnly Property RepositoryFolders As RepositoryFolders
        Get
            Return mvarRepositoryFolders
        End Get
    End Property

    Public Sub InitializeCube()
        For Each Folder As DirectoryInfo In mvarFolder.GetDirectories
            Dim Type As FolderType
            If Not [Enum].TryParse(Folder.Name, True, Type) AndAlso Not [Enum].TryParse("Folder" & Folder.Name, True, Type) Then Type = FolderType.FolderRegular
            mvarRepositoryFolders.Add(New RepositoryFolder(Me, Folder, Type))
        Next
    End Sub
End Class
