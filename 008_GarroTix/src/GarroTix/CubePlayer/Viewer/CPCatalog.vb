' Holds one catalog root path and derives its three container folder paths by appending fixed
' names. The root comes from the caller or, through the one-argument constructor, from the
' configuration, and a missing root is stored as an empty string. IsValid gates any disk work: the
' folder collection is built only for an existing root. That collection is built on first read of
' CPCatalogFolders and then cached.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' A catalog folder (the master catalog, or the local one): its three container folders
''' "Calculated Objects", "CubePlayer Objects" and "CubePlayer Styles", as the configuration lays
''' them out. Without a location the configured folder of the catalog type is used.
''' </summary>
Public Class CPCatalog

    Private ReadOnly mvarLocation As String
    Private ReadOnly mvarCatalogType As CPCatalogTypeEnum
    Private mvarCPCatalogFolders As CPCatalogFolders

    Public Sub New(ByVal MyCatalogType As CPCatalogTypeEnum)
        ' If the configuration cannot be read, ConfiguredLocation returns "", so the catalog is
        ' still created but reports IsValid False.
        Me.New(ConfiguredLocation(MyCatalogType), MyCatalogType)
    End Sub

    Public Sub New(ByVal MyLocation As String, ByVal MyCatalogType As CPCatalogTypeEnum)
        ' Nothing becomes "", so the string comparisons below never meet a null.
        mvarLocation = If(MyLocation, "")
        mvarCatalogType = MyCatalogType
    End Sub

    Private Shared Function ConfiguredLocation(ByVal MyCatalogType As CPCatalogTypeEnum) As String
        Try
            If MyCatalogType = CPCatalogTypeEnum.Master Then Return FormMain.MainForm.CPConfiguration.MasterCatalogFolder
            Return FormMain.MainForm.CPConfiguration.CatalogFolder
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public ReadOnly Property IsValid() As Boolean
        Get
            ' An empty location fails here without touching the disk.
            Return mvarLocation <> "" AndAlso IO.Directory.Exists(mvarLocation)
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            If mvarLocation = "" Then Return ""
            ' Name is the last path segment: "D:\Cat\Master" gives "Master".
            Return New IO.DirectoryInfo(mvarLocation).Name
        End Get
    End Property

    Public ReadOnly Property DisplayLocation() As String
        Get
            Return mvarLocation
        End Get
    End Property

    Public ReadOnly Property CalculatedObjectDir() As String
        Get
            ' Location "D:\Cat" gives "D:\Cat\Calculated Objects"; an empty location gives
            ' "\Calculated Objects", which is why CPCatalogFolders checks IsValid first.
            Return mvarLocation & "\Calculated Objects"
        End Get
    End Property

    Public ReadOnly Property CubePlayerObjectDir() As String
        Get
            Return mvarLocation & "\CubePlayer Objects"
        End Get
    End Property

    Public ReadOnly Property CubePlayerStyleDir() As String
        Get
            Return mvarLocation & "\CubePlayer Styles"
        End Get
    End Property

    ''' <summary>The container folders that have their full layout on disk, read once.</summary>
    Public ReadOnly Property CPCatalogFolders() As CPCatalogFolders
        Get
            ' Built once and cached, so folders created on disk later do not appear in this
            ' instance.
            If mvarCPCatalogFolders Is Nothing Then
                mvarCPCatalogFolders = New CPCatalogFolders
                ' An invalid catalog still returns an empty collection, never Nothing.
                If IsValid Then
                    AddFolder(CalculatedObjectDir, CPCatalogObjectTypeEnum.CalculatedObjects)
                    AddFolder(CubePlayerObjectDir, CPCatalogObjectTypeEnum.CubePlayerObjects)
                    AddFolder(CubePlayerStyleDir, CPCatalogObjectTypeEnum.CubePlayerStyles)
                End If
            End If
            Return mvarCPCatalogFolders
        End Get
    End Property

    Private Sub AddFolder(ByVal MyDirectory As String, ByVal MyType As CPCatalogObjectTypeEnum)
        Dim folder As New CPCatalogFolder(Me, MyDirectory, True, MyType)
        ' Folders that fail their own IsValid check are skipped, so the collection can hold fewer
        ' than three.
        If folder.IsValid Then mvarCPCatalogFolders.Add(folder, True)
    End Sub

    Public ReadOnly Property ShortToolTip() As String
        Get
            Dim source As String = If(mvarCatalogType = CPCatalogTypeEnum.Master, "Master Catalog", "Catalog")
            ' The labels are padded to one width so the values line up.
            Return "Name       : " & DisplayName & vbNewLine & "Source     : " & source & vbNewLine & "Location   : " & mvarLocation
        End Get
    End Property

End Class

End Namespace
