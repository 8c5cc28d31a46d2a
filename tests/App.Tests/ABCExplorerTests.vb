Imports System.IO
Imports System.Reflection
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports Solutions = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' ABC analyses started from the main window: File > New > ABC+ Analysis with no group registered
''' adds one on the connection the user picks and opens its designer; an analysis imported from a
''' catalog file, written as the ABC client saves one, opens with its member and measure.
''' </summary>
<Collection("Program")>
Public Class ABCExplorerTests
    Implements IClassFixture(Of OlapServerFixture)

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarConnection As Server.Connection

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyClient As Server.Client = program.MainWindow.SolutionClient.InteropAdomdServerClient
        mvarConnection = MyClient.Connections.Cast(Of Server.Connection)().FirstOrDefault(Function(c) c.DisplayName = "ABC " & server.Port)
        If mvarConnection Is Nothing Then
            mvarConnection = New Server.Connection(MyClient, "ABC " & server.Port, "", server.SalesConnection.ServerName, "", "Sales", "Sales", Date.Now, "u")
            MyClient.RegisterConnection(mvarConnection, MyError)
        End If
    End Sub

    Private Shared Function CallFriend(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    ''' <summary>Runs a call whose connection picker is answered with the test's connection and whose password prompt with the password.</summary>
    Private Sub WithConnectionPicked(ByVal work As Action)
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If Not f.Visible Then Continue For
                    If TypeOf f Is DialogSelectConnection Then
                        Dim MyList As ListView = CType(f.Controls.Find("ListViewControl", True)(0), ListView)
                        Dim MyItem As ListViewItem = MyList.Items.Cast(Of ListViewItem)().First(Function(i) i.Tag Is mvarConnection)
                        GetType(DialogSelectConnection).GetField("mvarSelectedListItem", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, MyItem)
                        CallFriend(f, "OnButtonOk", Nothing, EventArgs.Empty)
                    ElseIf TypeOf f Is Server.DialogPassword Then
                        f.Controls.Find("TextBoxPassword", True)(0).Text = "p"
                        CType(f.Controls.Find("ButtonAccept", True)(0), Button).PerformClick()
                    End If
                Next
            End Sub
        answer.Start()
        Try
            work()
        Finally
            answer.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Connect > ABC as a dashboard on a drilled analysis: each segment's query is written to the
    ''' new solution's Editors folder under its own name, where the solution reads it back, and not
    ''' all four to one shared file, left behind holding the last. The analysis is on a client of its
    ''' own, so no group is registered before New runs.
    ''' </summary>
    <Fact>
    Public Sub ConnectAsDashboard_WritesEachSegmentEditorToItsOwnFile()
        Dim MySaved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".spm-cfg")
        Dim MyAnalysis As ABCAnalysisParameter = (New ABCAnalysisClient(mvarServer.AdomdClient, MySaved))(mvarServer.SalesConnection, Nothing)
        Dim MyRegion As Server.Heirarchy = MyAnalysis.Cube.Dimensions.Cast(Of Server.Dimension)().First(Function(d) d.Name = "Region").Heirarchies(0)
        Dim MyMembers As New ParserObjects(True, True)
        MyMembers.Add(New ParserObject(MyRegion.Levels(0).Members.Cast(Of Server.Member)().First()))
        Dim MyMeasures As New ParserObjects(True, True)
        MyMeasures.Add(New ParserObject(MyAnalysis.Cube.Measures.ItemByUniqueName("[Measures].[Amount]")))
        CallFriend(MyAnalysis, "AddMemberMembers", MyMembers)
        CallFriend(MyAnalysis, "AddMeasureMembers", MyMeasures)
        Dim MyOpen As Form() = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of Form)().ToArray()
        WithConnectionPicked(Sub() WorkspaceTests.Run(mvarProgram.MainWindow, "ExecuteItem", MyAnalysis))
        Dim MyDesigner As FormABCAnalysisDesigner = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormABCAnalysisDesigner)().Single(Function(d) d.Tag Is MyAnalysis)
        Dim MyTree As ABCAnalysisControl = MyDesigner.ABCAnalysisTree
        Try
            ' The root clicked, the tree drills into the regions, and the segment tables shown: Connect is offered.
            MyTree.ExecuteSelectedNode(MyTree.RootLevel.ABCAnalysisNodes(0))
            CType(WorkspaceTests.Member(MyTree, "ToolButtonSegements"), ToolStripMenuItem).PerformClick()
            Assert.True(CType(WorkspaceTests.Member(MyTree, "ToolButtonConnect"), ToolStripItem).Enabled)
            Dim MyProject As Solutions.Project = CType(WorkspaceTests.Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer).Project
            Dim MyBefore As Integer = MyProject.Solutions.Count
            ' Connect > ABC as a dashboard, laid out vertically; its panels' queries ask for the password.
            WithConnectionPicked(Sub() StaticReportTests.Answering(Of DialogDocumentDirection)(Sub(d) CType(WorkspaceTests.Member(d, "btnVertikalno"), Button).PerformClick(),
                                                                     Sub() CType(WorkspaceTests.Member(MyTree, "ToolButtonABCAsDashboard"), ToolStripMenuItem).PerformClick()))

            Assert.Equal(MyBefore + 1, MyProject.Solutions.Count)
            Dim MySolution As Solutions.Solution = MyProject.Solutions.Cast(Of Solutions.Solution)().Last()
            Dim MyDashboard As Solutions.QueryDashBoard = mvarProgram.MainWindow.SolutionClient.TempQueryDashBoards.Cast(Of Solutions.QueryDashBoard)().Last()
            Dim MyPanels As Solutions.QueryDashBoardPanel() = MyDashboard.QueryDashBoardGroups(0).QueryDashBoardPanels.Cast(Of Solutions.QueryDashBoardPanel)().ToArray()
            ' The four regions fill every segment: a panel each, with its own query.
            Assert.Equal({"A", "B", "C", "ABC.Aggregate"}, MyPanels.Select(Function(p) p.ItemName))
            Assert.Equal(4, MyPanels.Select(Function(p) p.MdxCommand).Distinct().Count())
            ' Each panel's editor reads back from its file as that panel's query, and the Editors folder
            ' holds a file for each, named after it, as the solution reads them back, and no other.
            For Each MyPanel As Solutions.QueryDashBoardPanel In MyPanels
                Dim MyEditor As Solutions.QueryEditor = MySolution.QueryEditors.Cast(Of Solutions.QueryEditor)().Single(Function(q) q.ItemName = MyPanel.ItemName)
                Assert.Equal(MyPanel.MdxCommand, New Solutions.QueryEditor(MySolution, MyEditor.ItemFile).MdxCommand)
            Next
            Dim MyFiles As String() = Directory.GetFiles(Path.Combine(MySolution.Project.ItemLocation, MySolution.ItemName, "Editors")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
            Assert.Equal({"A.editor-cfg", "ABC.Aggregate.editor-cfg", "B.editor-cfg", "C.editor-cfg"}, MyFiles)
        Finally
            ExplorerMenuTests.CloseDocuments(mvarProgram.MainWindow, mvarProgram.MainWindow.DockingManager.Documents.OfType(Of Form)().Except(MyOpen))
            File.Delete(MySaved)
        End Try
    End Sub

    ''' <summary>On a fresh start no group is registered yet: the dashboard test before this one registers none.</summary>
    <Fact>
    Public Sub NewWithNoGroupAndImported_OpenOnTheirConnectionAndMember()
        Dim MyClient As ABCAnalysisClient = mvarProgram.MainWindow.ABCAnalysisClient
        Dim MyCount As Integer = MyClient.ABCAnalysisParameters.Count
        WithConnectionPicked(Sub() CallFriend(mvarProgram.MainWindow, "OnMenuFileNewABCAnalysis", Nothing, EventArgs.Empty))

        Assert.Equal(MyCount + 1, MyClient.ABCAnalysisParameters.Count)
        Dim MyNew As ABCAnalysisParameter = MyClient.ABCAnalysisParameters(MyClient.ABCAnalysisParameters.Count - 1)
        Assert.Equal(mvarConnection.ServerName, MyNew.ServerName)
        Dim MyDesigner As FormABCAnalysisDesigner = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormABCAnalysisDesigner)().FirstOrDefault(Function(d) d.ABCAnalysisParameter.ObjectID = MyNew.ObjectID)
        Assert.NotNull(MyDesigner)
        ' File > Close closes it, as it closes the other documents.
        ExplorerMenuTests.CloseDocuments(mvarProgram.MainWindow, {MyDesigner})
        Assert.DoesNotContain(MyDesigner, mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormABCAnalysisDesigner)())

        ' A Region by Quantity analysis as the ABC client writes it, copied into a catalog file.
        Dim MySaved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".spm-cfg")
        Dim MyWriter As New ABCAnalysisClient(mvarServer.AdomdClient, MySaved)
        Dim MyAnalysis As ABCAnalysisParameter = MyWriter(mvarServer.SalesConnection, Nothing)
        Dim MyCube As Server.Cube = MyAnalysis.Cube
        Dim MyRegion As Server.Heirarchy = MyCube.Dimensions.Cast(Of Server.Dimension)().First(Function(d) d.Name = "Region").Heirarchies(0)
        Dim MyMembers As New ParserObjects(True, True)
        MyMembers.Add(New ParserObject(MyRegion.Levels(0).Members.Cast(Of Server.Member)().First()))
        Dim MyMeasures As New ParserObjects(True, True)
        MyMeasures.Add(New ParserObject(MyCube.Measures.ItemByUniqueName("[Measures].[Quantity]")))
        CallFriend(MyAnalysis, "AddMemberMembers", MyMembers)
        CallFriend(MyAnalysis, "AddMeasureMembers", MyMeasures)
        Dim MyDocument As New Xml.XmlDocument()
        MyDocument.Load(MySaved)
        Dim MyFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".abcAnalysis-cfg")
        File.WriteAllText(MyFile, "<Root><ABCParameters>" & MyDocument.GetElementsByTagName("ABCParameter")(0).OuterXml & "</ABCParameters></Root>")

        Dim MyBefore As Integer = MyClient.ABCAnalysisGroups.Count
        WithConnectionPicked(Sub() CallFriend(mvarProgram.MainWindow, "ExecuteABCAnalyis", MyFile))
        File.Delete(MyFile)
        File.Delete(MySaved)

        ' The designer the import opened, on the analysis registered in a new group.
        Assert.Equal(MyBefore + 1, MyClient.ABCAnalysisGroups.Count)
        MyDesigner = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormABCAnalysisDesigner)().Last()
        Dim MyImported As ABCAnalysisParameter = MyDesigner.ABCAnalysisParameter
        Assert.Equal("[Region].[Region].[All]", CType(CallFriend(MyImported, "GetMemberMembers"), ParserObjects).Cast(Of ParserObject)().Single().UniqueName)
        Assert.Equal("[Measures].[Quantity]", CType(CallFriend(MyImported, "GetMeasureMembers"), ParserObjects).Cast(Of ParserObject)().Single().UniqueName)
        ' The Business Analysis tree lists it, under its new group.
        Dim MyTree As TreeView = CType(WorkspaceTests.Member(WorkspaceTests.Member(WorkspaceTests.Member(mvarProgram.MainWindow, "DCFormAnalysisExplorer"), "ABCAnalysisExplorer"), "TreeViewControl"), TreeView)
        Dim MyGroupNode As TreeNode = MyTree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Tag Is MyImported.ABCAnalysisGroup)
        Assert.Same(MyImported.ABCAnalysisGroup.ABCAnalysisParameters(0), MyGroupNode.Nodes.Cast(Of TreeNode)().Single().Tag)
        MyDesigner.Close()
    End Sub
End Class
