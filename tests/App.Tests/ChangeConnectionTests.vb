Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' Tools > Change Connection over a designer of the workspace: the find and replace servers
''' entered, Scan lists the designer (and the local repository tree, whose folders expand), and
''' Accept moves the designer and its solution to the replacing server, in the designer's file.
''' </summary>
<Collection("Program")>
Public Class ChangeConnectionTests
    Implements IDisposable

    Private Shared ReadOnly ProjectsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer.Client", "RegisteredProjects.spm-cfg")
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarSaved As Byte()
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private mvarProject As Project

    Public Sub New(ByVal program As ProgramFixture)
        mvarProgram = program
        If File.Exists(ProjectsFile) Then mvarSaved = File.ReadAllBytes(ProjectsFile)
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarProject IsNot Nothing Then mvarProgram.MainWindow.SolutionClient.Projects.Remove(mvarProject)
        If mvarSaved IsNot Nothing Then File.WriteAllBytes(ProjectsFile, mvarSaved)
        Directory.Delete(mvarRoot, True)
    End Sub

    Private Shared Function Friendly(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target, Nothing)
    End Function

    Private Shared Sub Click(ByVal dialog As DialogPopupChangeConnection, ByVal handler As String)
        GetType(DialogPopupChangeConnection).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dialog, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Accept_MovesAWorkspaceDesignerToTheReplacingServer()
        Const FromServer As String = "http://127.0.0.1:1/xmla"
        Const ToServer As String = "http://localhost:1/xmla"
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyClient As Client = mvarProgram.MainWindow.SolutionClient
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Moved.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Moved"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Assert.True(MyClient.RegisterProject(New Project(MyClient, MyProjectFile), MyError), "project")
        ' The workspace's own instance (a first registration loads the registered projects).
        mvarProject = MyClient.Projects.Cast(Of Project)().Single(Function(p) p.ItemName = "Moved")
        Dim MySolution As New Solution(mvarProject) With {.ItemName = "Main", .ServerName = FromServer, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(mvarProject.RegisterSolution(MySolution, MyError), "solution")
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Moved.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Moved"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", FromServer))
        Assert.True(MySolution.RegisterDesignerQuery(New QueryDesigner(MySolution, MyFile), MyError), "designer")
        Dim MyDesigner As QueryDesigner = Nothing

        Using MyDialog As New DialogPopupChangeConnection()
            CType(Friendly(MyDialog, "TextBoxFindServer"), TextBox).Text = FromServer
            CType(Friendly(MyDialog, "TextBoxReplaceServer"), TextBox).Text = ToServer
            For Each MyBox As String In {"TextBoxFindDatabase", "TextBoxReplaceDatabase", "TextBoxFindCube", "TextBoxReplaceCube"}
                CType(Friendly(MyDialog, MyBox), TextBox).Text = "Sales"
            Next
            ' The registered connections are left as they are (that change asks for a restart).
            CType(Friendly(MyDialog, "CheckBoxUserdefined"), CheckBox).Checked = False
            Click(MyDialog, "ButtonScan_Click")
            ' The workspace's own instance of the designer, as the project reads it.
            Dim MyItem As ListViewItem = CType(Friendly(MyDialog, "ListViewWorkspaces"), ListView).Items.Cast(Of ListViewItem)().Single(Function(i) TypeOf i.Tag Is QueryDesigner AndAlso CType(i.Tag, QueryDesigner).ItemName = "Moved")
            MyDesigner = CType(MyItem.Tag, QueryDesigner)
            MyItem.Checked = True
            Click(MyDialog, "ButtonOk_Click")
        End Using

        Assert.Equal(ToServer, MyDesigner.ServerName)
        Assert.Equal(ToServer, MyDesigner.Solution.ServerName)
        Dim MyDocument As New XmlDocument()
        MyDocument.Load(MyFile)
        Assert.Equal(ToServer, MyDocument.SelectSingleNode("/QueryDesigner/Server/@name").Value)
    End Sub

    ''' <summary>
    ''' A designer of the local repository, ticked in the dialog's local repository tree, moves to
    ''' the replacing server in its file.
    ''' </summary>
    <Fact>
    Public Sub Accept_MovesALocalRepositoryDesignerToTheReplacingServer()
        Const FromServer As String = "http://127.0.0.1:2/xmla"
        Const ToServer As String = "http://localhost:2/xmla"
        Dim MyRepository As LocalRepository = mvarProgram.MainWindow.CPConfiguration.LocalRepositories.Cast(Of LocalRepository)().First()
        Dim MyName As String = "Local" & Guid.NewGuid().ToString("N")
        Dim MyFile As String = Path.Combine(MyRepository.DisplayLocation, "Designers", MyName & ".designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Local"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", FromServer))
        Try
            Using MyDialog As New DialogPopupChangeConnection()
                CType(Friendly(MyDialog, "TextBoxFindServer"), TextBox).Text = FromServer
                CType(Friendly(MyDialog, "TextBoxReplaceServer"), TextBox).Text = ToServer
                For Each MyBox As String In {"TextBoxFindDatabase", "TextBoxReplaceDatabase", "TextBoxFindCube", "TextBoxReplaceCube"}
                    CType(Friendly(MyDialog, MyBox), TextBox).Text = "Sales"
                Next
                CType(Friendly(MyDialog, "CheckBoxUserdefined"), CheckBox).Checked = False
                Click(MyDialog, "ButtonScan_Click")
                Dim MyNode As TreeNode = AllNodes(CType(Friendly(MyDialog, "TreeViewLocal"), TreeView).Nodes).Single(Function(n) TypeOf n.Tag Is LocalRepositoryFile AndAlso CType(n.Tag, LocalRepositoryFile).DisplayName = MyName)
                MyNode.Checked = True
                Click(MyDialog, "ButtonOk_Click")
            End Using
            Dim MyDocument As New XmlDocument()
            MyDocument.Load(MyFile)
            Assert.Equal(ToServer, MyDocument.SelectSingleNode("/QueryDesigner/Server/@name").Value)
        Finally
            File.Delete(MyFile)
        End Try
    End Sub

    ''' <summary>
    ''' The local repository tree's folder of a designer ticked from the keyboard (Space, which
    ''' raises AfterCheck by keyboard) ticks the designer, so Accept moves it too.
    ''' </summary>
    <Fact>
    Public Sub Accept_MovesTheDesignerOfAFolderTickedFromTheKeyboard()
        Const FromServer As String = "http://127.0.0.1:3/xmla"
        Const ToServer As String = "http://localhost:3/xmla"
        Dim MyRepository As LocalRepository = mvarProgram.MainWindow.CPConfiguration.LocalRepositories.Cast(Of LocalRepository)().First()
        Dim MyName As String = "Keyed" & Guid.NewGuid().ToString("N")
        Dim MyFile As String = Path.Combine(MyRepository.DisplayLocation, "Designers", MyName & ".designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Keyed"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", FromServer))
        ' Listed in its folder as the program lists a file it saves there.
        WorkspaceTests.Run(WorkspaceTests.Member(WorkspaceTests.Member(mvarProgram.MainWindow, "DCProjectExplorer"), "LFRepostioryExplorer"), "AddFile", MyFile)
        Try
            Using MyDialog As New DialogPopupChangeConnection()
                CType(Friendly(MyDialog, "TextBoxFindServer"), TextBox).Text = FromServer
                CType(Friendly(MyDialog, "TextBoxReplaceServer"), TextBox).Text = ToServer
                For Each MyBox As String In {"TextBoxFindDatabase", "TextBoxReplaceDatabase", "TextBoxFindCube", "TextBoxReplaceCube"}
                    CType(Friendly(MyDialog, MyBox), TextBox).Text = "Sales"
                Next
                CType(Friendly(MyDialog, "CheckBoxUserdefined"), CheckBox).Checked = False
                Click(MyDialog, "ButtonScan_Click")
                Dim MyTree As TreeView = CType(Friendly(MyDialog, "TreeViewLocal"), TreeView)
                Dim MyFolder As TreeNode = AllNodes(MyTree.Nodes).Single(Function(n) TypeOf n.Tag Is LocalRepositoryFile AndAlso CType(n.Tag, LocalRepositoryFile).DisplayName = MyName).Parent
                MyFolder.Checked = True
                GetType(TreeView).GetMethod("OnAfterCheck", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyTree, {New TreeViewEventArgs(MyFolder, TreeViewAction.ByKeyboard)})
                Click(MyDialog, "ButtonOk_Click")
            End Using
            Dim MyDocument As New XmlDocument()
            MyDocument.Load(MyFile)
            Assert.Equal(ToServer, MyDocument.SelectSingleNode("/QueryDesigner/Server/@name").Value)
        Finally
            File.Delete(MyFile)
        End Try
    End Sub

    Private Shared Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function
End Class
