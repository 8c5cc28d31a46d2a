' Builds a temporary repository tree on disk and checks what Manager4Repository reads from it. The
' tree has server, database and cube folders, then a report folder holding a file list, some files
' and an empty Archive subfolder. The test walks the single server, database and cube down to that
' folder and checks its files and subfolder. Finally it deletes the root, so a repository opened
' on the same path afterwards must report itself invalid.
Imports System.IO
Imports Xunit
Imports GarroTix.Compatibility

Public Class RepositoryTests
    Private Const Permissions As String = "<permissions><groups/><users/></permissions>"

    <Fact>
    Public Sub RepositoryTreeListsTheFilesOfEachFolderFromItsFileList()
        Dim root = Path.Combine(Path.GetTempPath(), "repo" & Guid.NewGuid.ToString("N"))
        ' The levels below the root are read as server, database, cube and report folder, as the
        ' asserts on FolderType and on the database name show.
        Dim reports = Path.Combine(root, "Srv", "Sales", "Cube", "CydalioDashboard")
        Directory.CreateDirectory(Path.Combine(reports, "Archive"))
        ' Four entries are listed, but Gone.mdx is never written and Unlisted.mdx is written
        ' without being listed, so exactly three files qualify.
        File.WriteAllText(Path.Combine(reports, "Manager4FileList.xml"),
            "<root><files>" &
            "<file filename=""Year.dashboard-cfg"" displayName=""Year board"">" & Permissions & "</file>" &
            "<file filename=""Notes.PDF"" displayName=""Notes"">" & Permissions & "</file>" &
            "<file filename=""Gone.mdx"" displayName=""Gone"">" & Permissions & "</file>" &
            "<file filename=""Run.mabc"" displayName=""Run"">" & Permissions & "</file>" &
            "</files></root>")
        File.WriteAllText(Path.Combine(reports, "Year.dashboard-cfg"), "<x/>")
        File.WriteAllText(Path.Combine(reports, "Notes.PDF"), "%PDF")
        File.WriteAllText(Path.Combine(reports, "Run.mabc"), "<x/>")
        File.WriteAllText(Path.Combine(reports, "Unlisted.mdx"), "SELECT")
        Try
            Dim repository As New Manager4Repository(root)
            Assert.True(repository.IsValid)
            Dim cube = repository.OlapServers.Single().OlapDatabases.Single().OlapCubes.Single()
            Dim folder = cube.RepositoryFolders.Item(0)
            Assert.Equal(FolderType.FolderCydalioDashboard, folder.FolderType)
            Assert.Equal("Sales", folder.OlapDatabase.Name)
            ' Only listed files that exist are loaded, typed by their extension in any case.
            Assert.Equal(3, folder.RepositoryFiles.Count)
            Assert.Equal(FileType.FileCydalioDashboard, folder.RepositoryFiles("Year.dashboard-cfg").FileType)
            Assert.Equal(FileType.FilePdf, folder.RepositoryFiles("Notes.PDF").FileType)
            Assert.Equal(FileType.FileAbcAnalysisResults, folder.RepositoryFiles("Run.mabc").FileType)
            Assert.Equal("Year board", folder.RepositoryFiles("Year.dashboard-cfg").RemoteFile.DisplayName)
            ' A subfolder takes its parent's type; without a file list it lists no files.
            Assert.Equal(FolderType.FolderCydalioDashboard, folder.SubFolders("Archive").FolderType)
            Assert.Equal(0, folder.SubFolders("Archive").RepositoryFiles.Count)
        Finally
            ' The recursive delete removes the whole tree, Archive included.
            Directory.Delete(root, True)
        End Try
        ' This runs after the delete, so the root path no longer exists on disk.
        Assert.False(New Manager4Repository(root).IsValid)
    End Sub
End Class
