Imports System.IO
Imports System.Reflection
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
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

    ''' <summary>New comes first: on a fresh start no group is registered yet.</summary>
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
