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

    ''' <summary>
    ''' Registering a project in these tests may rewrite this file, so the constructor keeps its
    ''' bytes and Dispose writes them back. If the file did not exist at the start, mvarSaved stays
    ''' Nothing and Dispose leaves whatever file is there by then.
    ''' </summary>
    Private Shared ReadOnly ProjectsFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer.Client", "RegisteredProjects.spm-cfg")
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarSaved As Byte()
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own root folder, deleted
    ''' recursively in Dispose.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Set only by the tests that register a project, so that Dispose can take it out of the
    ''' workspace client's Projects again.
    ''' </summary>
    Private mvarProject As Project

    Public Sub New(ByVal program As ProgramFixture)
        mvarProgram = program
        If File.Exists(ProjectsFile) Then mvarSaved = File.ReadAllBytes(ProjectsFile)
        ' Creates the root, Main and Main\Designers in one call; that is where the first test's
        ' solution "Main" looks for its designer file.
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarProject IsNot Nothing Then mvarProgram.MainWindow.SolutionClient.Projects.Remove(mvarProject)
        If mvarSaved IsNot Nothing Then File.WriteAllBytes(ProjectsFile, mvarSaved)
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>
    ''' Controls of the dialog are reached as non-public instance properties; the lookup asks for
    ''' exactly those binding flags.
    ''' </summary>
    Private Shared Function Friendly(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target, Nothing)
    End Function

    ''' <summary>
    ''' Calls the named event handler as the button would, with a Nothing sender and
    ''' EventArgs.Empty, so no window needs to be shown.
    ''' </summary>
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
        ' The project's location attribute is the root, so its solution Main resolves to
        ' root\Main, the folder made in the constructor.
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Moved"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        ' The message names the step whose registration returned False, so a failure points at
        ' project, solution or designer.
        Assert.True(MyClient.RegisterProject(New Project(MyClient, MyProjectFile), MyError), "project")
        ' The workspace's own instance (a first registration loads the registered projects).
        mvarProject = MyClient.Projects.Cast(Of Project)().Single(Function(p) p.ItemName = "Moved")
        ' The solution is on FromServer with database and cube Sales, the same values the dialog
        ' is told to find, so it matches the scan as well.
        Dim MySolution As New Solution(mvarProject) With {.ItemName = "Main", .ServerName = FromServer, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(mvarProject.RegisterSolution(MySolution, MyError), "solution")
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Moved.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Moved"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", FromServer))
        Assert.True(MySolution.RegisterDesignerQuery(New QueryDesigner(MySolution, MyFile), MyError), "designer")
        Dim MyDesigner As QueryDesigner = Nothing

        ' Using disposes the dialog after Accept; the assertions afterwards only read the designer
        ' and its file.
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
            ' Kept from the item's Tag so the assertions check the very instance the dialog
            ' changed.
            MyDesigner = CType(MyItem.Tag, QueryDesigner)
            MyItem.Checked = True
            Click(MyDialog, "ButtonOk_Click")
        End Using

        ' Accept must update the designer, its solution and the XML file's
        ' /QueryDesigner/Server/@name all three, as each assertion checks one of them.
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
        ' The file goes into the first configured local repository, whose Designers folder must
        ' already exist, since File.WriteAllText creates no folders.
        Dim MyRepository As LocalRepository = mvarProgram.MainWindow.CPConfiguration.LocalRepositories.Cast(Of LocalRepository)().First()
        ' A GUID in the name makes the file unique in the shared repository, so Single matches
        ' only this test's node.
        Dim MyName As String = "Local" & Guid.NewGuid().ToString("N")
        ' The tree node is found by DisplayName equal to this name without the extension.
        Dim MyFile As String = Path.Combine(MyRepository.DisplayLocation, "Designers", MyName & ".designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Local"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", FromServer))
        ' Finally removes the file even when an assertion fails, because Dispose only cleans the
        ' temporary root and not the repository.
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
                ' Parent is the folder node holding the designer's file node.
                Dim MyFolder As TreeNode = AllNodes(MyTree.Nodes).Single(Function(n) TypeOf n.Tag Is LocalRepositoryFile AndAlso CType(n.Tag, LocalRepositoryFile).DisplayName = MyName).Parent
                MyFolder.Checked = True
                ' Setting Checked from code reports any AfterCheck it raises as
                ' TreeViewAction.Unknown, so the event is raised again as ByKeyboard to take the
                ' dialog down its keyboard path.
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

    ''' <summary>
    ''' A solution with a dashboard but no query editors: Scan lists the dashboard's panel that is on
    ''' the server searched.
    ''' </summary>
    <Fact>
    Public Sub Scan_ListsTheDashboardPanelOfASolutionWithoutEditors()
        Const FromServer As String = "http://127.0.0.1:4/xmla"
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyClient As Client = mvarProgram.MainWindow.SolutionClient
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Boards.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Boards"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Assert.True(MyClient.RegisterProject(New Project(MyClient, MyProjectFile), MyError), "project")
        mvarProject = MyClient.Projects.Cast(Of Project)().Single(Function(p) p.ItemName = "Boards")
        Dim MySolution As New Solution(mvarProject) With {.ItemName = "Main", .ServerName = FromServer, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(mvarProject.RegisterSolution(MySolution, MyError), "solution")
        ' The constructor made only Designers, so the Dashboards folder is created here before the
        ' board is written.
        Dim MyBoardFile As String = Path.Combine(mvarRoot, "Main", "Dashboards", "Board.dashboard-cfg")
        Directory.CreateDirectory(Path.GetDirectoryName(MyBoardFile))
        ' One group with one panel, Revenue, on FromServer, and a plain SELECT in CDATA; the
        ' solution has no query editors at all.
        File.WriteAllText(MyBoardFile, String.Format("<QueryDashBoard name=""Board"" location=""{0}"" Direction=""Horizontal""><QueryDashBoardGroups><QueryDashBoardGroup name=""G""><QueryDashBoardPanels><QueryDashBoardPanel name=""Revenue""><Server name=""{1}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><MdxCommand><![CDATA[SELECT FROM [Sales]]]></MdxCommand></QueryDashBoardPanel></QueryDashBoardPanels></QueryDashBoardGroup></QueryDashBoardGroups></QueryDashBoard>", mvarRoot, FromServer))
        ' The dashboard is built on the client and registered on the solution, and the step must
        ' return True.
        Assert.True(MySolution.RegisterQueryDashboard(New QueryDashBoard(MyClient, MyBoardFile)), "dashboard")

        Using MyDialog As New DialogPopupChangeConnection()
            Fill(MyDialog, FromServer, "http://localhost:4/xmla")
            Click(MyDialog, "ButtonScan_Click")
            ' Only items tagged as dashboard panels are checked; the panel shows as "Revenue
            ' (Board )".
            Assert.Contains("Revenue (Board )", CType(Friendly(MyDialog, "ListViewWorkspaces"), ListView).Items.Cast(Of ListViewItem)().Where(Function(i) TypeOf i.Tag Is QueryDashBoardPanel).Select(Function(i) i.Text))
        End Using
    End Sub

    ''' <summary>
    ''' A local dashboard whose panel is on another server but whose query parameter is on the
    ''' server searched: Accept moves the parameter and saves the file.
    ''' </summary>
    <Fact>
    Public Sub LocalDashboard_SavesTheParametersThatAloneMatch()
        Assert.Equal("http://localhost:5/xmla", ChangeLocalFile("QueryDashBoards", ".dashboard-cfg", "<QueryDashBoard name=""Board"" location="""" Direction=""Horizontal""><QueryDashBoardGroups><QueryDashBoardGroup name=""G""><QueryDashBoardPanels><QueryDashBoardPanel name=""P""><Server name=""http://127.0.0.1:9/xmla"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryParameters>{0}</QueryParameters></QueryDashBoardPanel></QueryDashBoardPanels></QueryDashBoardGroup></QueryDashBoardGroups></QueryDashBoard>", 5))
    End Sub

    ''' <summary>
    ''' The same for a local dynamic document whose editor is on another server.
    ''' </summary>
    <Fact>
    Public Sub LocalDynamicDocument_SavesTheParametersThatAloneMatch()
        ' Same as the dashboard case with port 6, where the only matching part is the editor's
        ' query parameter.
        Assert.Equal("http://localhost:6/xmla", ChangeLocalFile("QueryDynamicDocuments", ".dyndoc-cfg", "<QueryDynamicDocument name=""Doc""><Editors><QueryEditor name=""E""><Server name=""http://127.0.0.1:9/xmla"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryParameters>{0}</QueryParameters></QueryEditor></Editors></QueryDynamicDocument>", 6))
    End Sub

    ''' <summary>
    ''' Writes a file in a folder of the local repository with one query parameter (the format's
    ''' {0}) on 127.0.0.1:port, moves it to localhost:port with Tools > Change Connection, and
    ''' returns the parameter's server as saved.
    ''' </summary>
    Private Function ChangeLocalFile(ByVal folder As String, ByVal extension As String, ByVal format As String, ByVal port As Integer) As String
        Dim FromServer As String = String.Format("http://127.0.0.1:{0}/xmla", port)
        Dim MyRepository As LocalRepository = mvarProgram.MainWindow.CPConfiguration.LocalRepositories.Cast(Of LocalRepository)().First()
        Dim MyName As String = "Param" & Guid.NewGuid().ToString("N")
        ' The folder, such as QueryDashBoards, must already exist inside the first local
        ' repository.
        Dim MyFile As String = Path.Combine(MyRepository.DisplayLocation, folder, MyName & extension)
        ' The inner Format builds the parameter's XML with the find server, and the outer one puts
        ' it at the caller's {0}.
        File.WriteAllText(MyFile, String.Format(format, String.Format("<QueryParameter><QueryParameterSubstitutionMdxCommand><Properties><Property name=""Server"" value=""{0}"" /><Property name=""Database"" value=""Sales"" /><Property name=""Cube"" value=""Sales"" /></Properties></QueryParameterSubstitutionMdxCommand></QueryParameter>", FromServer)))
        Try
            Using MyDialog As New DialogPopupChangeConnection()
                Fill(MyDialog, FromServer, String.Format("http://localhost:{0}/xmla", port))
                Click(MyDialog, "ButtonScan_Click")
                ' Ticks the file node itself, with no keyboard event, which is enough for a file
                ' node.
                AllNodes(CType(Friendly(MyDialog, "TreeViewLocal"), TreeView).Nodes).Single(Function(n) TypeOf n.Tag Is LocalRepositoryFile AndAlso CType(n.Tag, LocalRepositoryFile).DisplayName = MyName).Checked = True
                Click(MyDialog, "ButtonOk_Click")
            End Using
            Dim MyDocument As New XmlDocument()
            MyDocument.Load(MyFile)
            ' //Property picks the first Property named Server in document order; the panel and
            ' editor name their servers in Server elements, so this is the parameter's value.
            Return MyDocument.SelectSingleNode("//Property[@name='Server']/@value").Value
        Finally
            File.Delete(MyFile)
        End Try
    End Function

    ''' <summary>The servers given, database and cube Sales, the registered connections left as they are.</summary>
    Private Shared Sub Fill(ByVal dialog As DialogPopupChangeConnection, ByVal fromServer As String, ByVal toServer As String)
        CType(Friendly(dialog, "TextBoxFindServer"), TextBox).Text = fromServer
        CType(Friendly(dialog, "TextBoxReplaceServer"), TextBox).Text = toServer
        For Each MyBox As String In {"TextBoxFindDatabase", "TextBoxReplaceDatabase", "TextBoxFindCube", "TextBoxReplaceCube"}
            CType(Friendly(dialog, MyBox), TextBox).Text = "Sales"
        Next
        CType(Friendly(dialog, "CheckBoxUserdefined"), CheckBox).Checked = False
    End Sub

    ''' <summary>
    ''' Walks the tree depth first, each node before its children: a root R with children A (holding
    ''' A1) and B gives R, A, A1, B.
    ''' </summary>
    Private Shared Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function
End Class
