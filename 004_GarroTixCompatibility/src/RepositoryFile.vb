' Wraps one file of a repository folder with the type and remote-file entry it was built with. All
' four values are fixed in the constructor and cannot change later. The server, database and cube
' come from the folder, and ShortToolTip joins them into a path under the remote file's display
' name.
Option Explicit On
Imports System.IO
''' <summary>
''' One file of a repository folder: the file on disk, its type (from its extension) and its entry
''' in the folder's Manager4FileList.xml.
''' </summary>
Public Class RepositoryFile
    Private mvarFolder As RepositoryFolder
    Private mvarFileInfo As FileInfo
    Private mvarFileType As FileType
    Private mvarRemoteFile As RemoteFile

    ''' <summary>
    ''' The arguments are stored unchecked. A Nothing Folder makes every hierarchy property throw
    ''' NullReferenceException, and a Nothing RemoteFile makes ShortToolTip throw.
    ''' </summary>
    Public Sub New(ByVal Folder As RepositoryFolder, ByVal FileInfo As FileInfo, ByVal FileType As FileType, ByVal RemoteFile As RemoteFile)
        mvarFolder = Folder
        mvarFileInfo = FileInfo
        mvarFileType = FileType
        mvarRemoteFile = RemoteFile
    End Sub

    Public ReadOnly Property Folder() As RepositoryFolder
        Get
            Return mvarFolder
        End Get
    End Property

    Public ReadOnly Property FileInfo() As FileInfo
        Get
            Return mvarFileInfo
        End Get
    End Property

    Public ReadOnly Property FileType() As FileType
        Get
            Return mvarFileType
        End Get
    End Property

    Public ReadOnly Property RemoteFile() As RemoteFile
        Get
            Return mvarRemoteFile
        End Get
    End Property

    ''' <summary>
    ''' The file's name on disk; RepositoryFiles.Item(Name) looks files up by it.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return mvarFileInfo.Name
        End Get
    End Property

    Public ReadOnly Property OlapCube() As Manager4OlapCube
        Get
            Return mvarFolder.OlapCube
        End Get
    End Property

    Public ReadOnly Property OlapDatabase() As Manager4OlapDatabase
        Get
            Return mvarFolder.OlapDatabase
        End Get
    End Property

    Public ReadOnly Property OlapServer() As Manager4OlapServer
        Get
            Return mvarFolder.OlapServer
        End Get
    End Property

    Public ReadOnly Property CubeName() As String
        Get
            ' An absent cube gives an empty name rather than an error, so the tooltip can still be
            ' built for a file outside a full hierarchy.
            Return If(OlapCube Is Nothing, "", OlapCube.Name)
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String
        Get
            Return If(OlapDatabase Is Nothing, "", OlapDatabase.Name)
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return If(OlapServer Is Nothing, "", OlapServer.Name)
        End Get
    End Property

    Public ReadOnly Property ShortToolTip() As String
        Get
            ' vbNewLine puts the display name and the path on separate lines. For example, with
            ' server "S1" and no database or cube, the second line reads "S1 /  / ".
            Return mvarRemoteFile.DisplayName & vbNewLine & ServerName & " / " & DatabaseName & " / " & CubeName
        End Get
    End Property
End Class
