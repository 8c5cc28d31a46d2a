Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' One entry of the query history as the history list, its viewer and the workspace use it: a
''' copy of the history's name, server, database, cube and MDX command, so the entry stays as it
''' was run.
''' </summary>
Public Class CPHistory

    Private ReadOnly mvarObjectID As String
    Private ReadOnly mvarItemName As String
    Private ReadOnly mvarServerName As String = ""
    Private ReadOnly mvarDatabaseName As String = ""
    Private ReadOnly mvarCubeName As String = ""
    Private ReadOnly mvarMdxCommand As String
    Private ReadOnly mvarShortTooltip As String

    Public Sub New(ByVal MyHistory As QueryHistory)
        mvarObjectID = MyHistory.ObjectID
        mvarItemName = MyHistory.ItemName
        ' The server, database and cube are those of the query the history was run from.
        If MyHistory.Parent IsNot Nothing Then
            mvarServerName = MyHistory.Parent.ServerName
            mvarDatabaseName = MyHistory.Parent.DatabaseName
            mvarCubeName = MyHistory.Parent.CubeName
        End If
        mvarMdxCommand = MyHistory.MdxCommand
        mvarShortTooltip = MyHistory.ShortTooltip
    End Sub

    Public ReadOnly Property ObjectID() As String
        Get
            Return mvarObjectID
        End Get
    End Property

    Public ReadOnly Property ItemName() As String
        Get
            Return mvarItemName
        End Get
    End Property

    ''' <summary>
    ''' The name shown in the history list: the entry's name and its cube.
    ''' </summary>
    Public ReadOnly Property FriendlyName() As String
        Get
            Return mvarItemName & " (" & mvarCubeName & ")"
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return mvarServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String
        Get
            Return mvarDatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String
        Get
            Return mvarCubeName
        End Get
    End Property

    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    Public ReadOnly Property ShortTooltip() As String
        Get
            Return mvarShortTooltip
        End Get
    End Property

End Class

End Namespace
