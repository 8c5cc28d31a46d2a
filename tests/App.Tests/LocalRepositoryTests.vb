' Checks LocalRepository and its folders and files against a real folder tree on disk, without a
' server. Building a repository on an empty folder makes its fixed folders. Each folder lists only
' the files with its own kind's extension, plus its subfolders. Copy and rename work on the disk
' files and choose or check names against those already present.
Imports System.IO
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' A local repository on disk as the explorers list it: its fixed folders, the files of each
''' folder's kind, its subfolders, and copies made into a folder.
''' </summary>
<Collection("Program")>
Public Class LocalRepositoryTests
    Implements IDisposable

    ''' <summary>
    ''' The last segment is "LocalRepository" because DisplayName is taken from it; the unique
    ''' parent keeps runs apart.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"), "LocalRepository")

    ''' <summary>
    ''' Taking the program fixture places the class in the "Program" collection, whose tests xUnit
    ''' runs one at a time.
    ''' </summary>
    Public Sub New(ByVal program As ProgramFixture)
        Directory.CreateDirectory(mvarRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The parent is deleted, so the unique folder goes as well as the repository.
        Directory.Delete(Path.GetDirectoryName(mvarRoot), True)
    End Sub

    <Fact>
    Public Sub Repository_CreatesItsFolders_AndListsTheFilesOfEachFoldersKind()
        ' On an empty folder the constructor creates the six fixed folders checked below.
        Dim repository As New LocalRepository(mvarRoot)

        Assert.True(repository.IsValid)
        Assert.Equal("LocalRepository", repository.DisplayName)
        Dim kinds As LocalRepositoryFileEnum() = repository.LocalRepositoryFolders.Cast(Of LocalRepositoryFolder)().Select(Function(f) f.FolderType).ToArray()
        ' The order matters: later code reaches dashboards at index 0 and static reports at index
        ' 2.
        Assert.Equal(New LocalRepositoryFileEnum() {LocalRepositoryFileEnum.DashBoard, LocalRepositoryFileEnum.DynamicDocument, LocalRepositoryFileEnum.StaticReport,
                                                  LocalRepositoryFileEnum.Designers, LocalRepositoryFileEnum.ABCAnalysis, LocalRepositoryFileEnum.ControlPanel}, kinds)
        For Each name As String In {"QueryDashBoards", "QueryDynamicDocuments", "QueryStaticReports", "Designers", "ABCAnalysis", "ControlPanel"}
            Assert.True(Directory.Exists(Path.Combine(mvarRoot, name)), name)
        Next

        ' A dashboard, a document that belongs elsewhere and a subfolder in the dashboards' folder.
        Dim dashboards As String = Path.Combine(mvarRoot, "QueryDashBoards")
        ' Only the .dashboard-cfg file should be listed; the .dyndoc-cfg file is skipped, and Q1
        ' appears as a subfolder.
        File.WriteAllText(Path.Combine(dashboards, "Sales.dashboard-cfg"), "<Dashboard />")
        File.WriteAllText(Path.Combine(dashboards, "Notes.dyndoc-cfg"), "<Document />")
        Directory.CreateDirectory(Path.Combine(dashboards, "Q1"))

        Dim folder As LocalRepositoryFolder = repository.LocalRepositoryFolders(0)
        ' Fixed folders cannot be deleted, but the subfolder can.
        Assert.False(folder.IsDeleteable)
        Dim files As LocalRepositoryFile() = folder.LocalRepositoryFiles.Cast(Of LocalRepositoryFile)().ToArray()
        Assert.Equal(1, files.Length)
        Assert.Equal("Sales", files(0).DisplayName)
        Assert.Equal(".dashboard-cfg", files(0).Extension)
        Assert.Equal(LocalRepositoryFileEnum.DashBoard, files(0).FileType)

        Dim subfolder As LocalRepositoryFolder = folder.LocalRepositoryFolders(0)
        Assert.Equal("Q1", subfolder.DisplayName)
        Assert.Equal(LocalRepositoryFileEnum.DashBoard, subfolder.FolderType)
        Assert.True(subfolder.IsDeleteable)
        ' The lookup uses the upper-cased path, so matching ignores case, and it returns the same
        ' subfolder instance.
        Assert.Same(subfolder, New LocalRepositories From {repository}.FindRepositoryFolderByPath(subfolder.DisplayLocation.ToUpper()))

        ' Copying the dashboard into its own folder twice gives two free names beside it.
        Dim copied As String = ""
        ' The first copy takes "Copy of Sales"; the second finds that name taken and becomes
        ' "Copy1 of Sales".
        Assert.True(folder.AddItem(files(0), copied))
        Assert.Equal("Copy of Sales", copied)
        Assert.True(folder.AddItem(files(0), copied))
        Assert.Equal("Copy1 of Sales", copied)
        Assert.True(File.Exists(Path.Combine(dashboards, "Copy1 of Sales.dashboard-cfg")))
    End Sub

    <Fact>
    Public Sub RenamingAFile_KeepsItsKind_AndRefusesANameInUse()
        Dim repository As New LocalRepository(mvarRoot)
        Dim reports As String = Path.Combine(mvarRoot, "QueryStaticReports")
        File.WriteAllText(Path.Combine(reports, "March.sreport-cfg"), "<Report />")
        File.WriteAllText(Path.Combine(reports, "April.sreport-cfg"), "<Report />")
        Dim report As LocalRepositoryFile = repository.LocalRepositoryFolders(2).LocalRepositoryFiles.Cast(Of LocalRepositoryFile)().Single(Function(f) f.DisplayName = "March")

        ' "April" already exists, so the rename fails and March keeps its name and file.
        Assert.False(report.RenameItem("April"))
        ' A successful rename moves the file on disk and keeps its extension and kind.
        Assert.True(report.RenameItem("May"))

        Assert.Equal("May", report.DisplayName)
        Assert.True(report.IsValid)
        Assert.Equal(LocalRepositoryFileEnum.StaticReport, report.FileType)
        Assert.False(File.Exists(Path.Combine(reports, "March.sreport-cfg")))
        Assert.True(File.Exists(Path.Combine(reports, "May.sreport-cfg")))
    End Sub
End Class
