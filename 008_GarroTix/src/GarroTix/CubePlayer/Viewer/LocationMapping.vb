' Keeps a list of folder locations keyed by their lower-cased path, each with a display caption,
' and answers which entry or local repository a given path belongs to. AddFolders fills the list
' from repository folders, and each LocationMapping derives its item path, repository path and
' caption from its folder. Add overwrites an entry with the same key instead of appending, so
' lookups compare a lower-cased path against unique keys. Source1, exposed by MSource1, is a
' single shared value for every list.
Imports GarroTix.CubePlayer.Repository
Imports GarroTix.Orion.Repository

Namespace GarroTix.CubePlayer.Viewer
Public Class LocationList
    Inherits List(Of LocationMapping)
    ''' <summary>
    ''' Keeps each key once: an entry with the same case-insensitive path is replaced in place and
    ''' keeps its position. Calls made through a List(Of LocationMapping) reference reach the base
    ''' Add and skip this check.
    ''' </summary>
    Public Overloads Sub Add(ByVal location As LocationMapping)
        For i As Integer = 0 To Count - 1
            If Me(i).Key = location.Key Then
                Me(i) = location
                Exit Sub
            End If
        Next
        MyBase.Add(location)
    End Sub
    Public Shared Source1 As String = ""

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the given folders and returns the same instance. Errors are
    ''' swallowed, so a failure partway leaves only the entries added before it.
    ''' </summary>
    Public Function AddFolders(ByVal folders As LocalRepositoryFolders) As LocationList
        Dim _source1 As String = ""
        Dim _source As String = ""
        Dim desktopCaption As String = "Desktop"
        Dim documentsCaption As String = "My Documents"
        _source = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        _source1 = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Try
            Clear()
        Catch ex As Exception

        End Try
        Try
            Dim folder As LocalRepositoryFolder
            For Each folder In folders
                Add(New LocationMapping(folder))
            Next
        Catch ex As Exception

        End Try
        Return Me
    End Function
    ''' <summary>
    ''' Lower-cases the argument so the comparison with Key ignores case, and returns Nothing when
    ''' no entry matches.
    ''' </summary>
    Public Function FindByPath(ByVal path As String) As LocationMapping
        Dim p_path As String = path.ToLower
        For Each loc As LocationMapping In Me
            If loc.Key = p_path Then
                Return loc
            End If
        Next
        Return Nothing
    End Function

    Public Function FindRepositoryByPath(ByVal path As String) As LocalRepository
        Dim p_path As String = path.ToLower
        Dim rep As LocalRepository = Nothing
        For Each loc As LocationMapping In Me
            ' Matches when the lower-cased path equals the key or lies below it. The loop does not
            ' stop, so the last matching entry wins. Entries built from plain paths have no folder
            ' and are skipped.
            If (p_path = loc.Key OrElse p_path.StartsWith(loc.Key & "\")) And loc.RepositoryFolder IsNot Nothing Then
                rep = loc.RepositoryFolder.LocalRepository
            End If
        Next
        Return rep
    End Function

    Property MSource1() As String

        Get
            MSource1 = Source1
        End Get

        Set(ByVal value As String)
            Source1 = value
        End Set
    End Property
End Class
Public Class LocationMapping
    Public RepositoryFolder As LocalRepositoryFolder
    Public RepositoryPath As String
    Public Caption As String
    Public ItemPath As String

    ''' <summary>
    ''' With an empty source_string, the repository path is the text before the last backslash, e.g.
    ''' "C:\a\b.txt" gives "C:\a", while ItemPath keeps the full argument. A path with no backslash,
    ''' or a Nothing path, throws and falls back to fixed Documents and Settings values.
    ''' </summary>
    Public Sub New(ByVal RepositoryPath As String, ByVal caption As String, Optional ByVal source_string As String = "")

        Try

            If source_string = ("") Then

                If RepositoryPath.Length > 0 Then
                    Me.RepositoryPath = RepositoryPath.Substring(0, RepositoryPath.LastIndexOf("\"c))
                End If
            Else
                Me.RepositoryPath = RepositoryPath
            End If
        Catch ex As Exception
            Me.RepositoryPath = "C:\Documents and Settings"
            Me.Caption = "Documents and Settings"
            Me.ItemPath = "C:\Documents and Settings"
            Exit Sub
        End Try
        Me.Caption = caption
        Me.ItemPath = RepositoryPath
    End Sub

    Public Sub New(ByVal rep As LocalRepositoryFolder)
        Dim a As String
        Dim b As String
        RepositoryFolder = rep
        ItemPath = rep.DisplayLocation
        RepositoryPath = RepositoryFolder.LocalRepository.DisplayLocation
        ' An item path with one more segment than the repository path is a direct child and is
        ' captioned "LR - " plus the repository name. Otherwise, for repository "C:\R" and item
        ' "C:\R\a\b", the repository prefix and the next segment are dropped, giving "name ... b".
        If ItemPath.Split("\"c).Length = RepositoryPath.Split("\"c).Length + 1 Then
            Caption = RepositoryFolder.LocalRepository.DisplayName
            a = "LR - "
            Caption = a + Caption
        Else
            b = ItemPath.Substring(System.Math.Min(RepositoryPath.Length + 1, ItemPath.Length))
            b = b.Substring(b.IndexOf("\"c) + 1)
            Caption = String.Format("{0} ... {1}", RepositoryFolder.LocalRepository.DisplayName, b)

        End If
    End Sub


    Public ReadOnly Property Key() As String
        Get
            Return ItemPath.ToLower
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Caption
    End Function
End Class
End Namespace
