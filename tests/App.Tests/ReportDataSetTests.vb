' Checks that a report published on the report server fixture shows its data set under the
' report's node in the explorer, and that running that data set opens a results window holding the
' cube's amounts per region. The constructor registers a report server under a random name in the
' main window's report client, and Dispose unregisters the server found by that same name. The
' test reaches the explorer through its non-public members by reflection. Before each menu handler
' is called, the node it should act on is written into the explorer's selected-node field.
Imports System.IO
Imports System.Text
Imports Xunit
Imports RS = GarroTix.ReportingServices.ObjectModel

''' <summary>
''' A report's data sets in the Reporting Services explorer: the report node lists them, and Run on
''' one runs its query on the cube of its data source in a results window.
''' </summary>
<Collection("Program")>
Public Class ReportDataSetTests
    Implements IClassFixture(Of OlapServerFixture), IClassFixture(Of ReportServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarReports As ReportServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    ''' <summary>
    ''' Eight hex characters of a fresh GUID give each test instance its own server name, so Dispose
    ''' removes only the entry this instance added.
    ''' </summary>
    Private ReadOnly mvarName As String = "RS" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture, ByVal reports As ReportServerFixture)
        mvarProgram = program
        mvarServer = server
        mvarReports = reports
        Dim MyServer As RS.Server = Nothing
        ' RegisterCategory fills MyServer by reference, but only its True result is checked here;
        ' if registration fails, the test stops before any explorer work.
        Assert.True(program.MainWindow.ReportClient.RegisterCategory(MyServer, mvarName, reports.Url, Nothing))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' First throws when no registered server carries the name, so a lost registration shows up
        ' as a Dispose failure.
        Dim MyServer As RS.Server = mvarProgram.MainWindow.ReportClient.Servers.Cast(Of RS.Server)().First(Function(s) s.Name = mvarName)
        mvarProgram.MainWindow.ReportClient.UnRegisterCategory(MyServer, Nothing)
    End Sub

    <Fact>
    Public Sub ReportNode_ListsItsDataSet_AndRunShowsItsResult()
        ' A report as the designer publishes it: data source DS1 on the cube, data set Set1.
        Dim MyRdl As String = "<Report xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2008/01/reportdefinition""><DataSources><DataSource Name=""DS1""><ConnectionProperties><DataProvider>OLEDB</DataProvider>" &
            "<ConnectString>Provider=MSOLAP;Data Source=http://127.0.0.1:" & mvarServer.Port & "/xmla;Initial Catalog=Sales;User ID=u;Password=p</ConnectString></ConnectionProperties></DataSource></DataSources>" &
            "<DataSets><DataSet Name=""Set1""><Query><CommandText>SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]</CommandText><DataSourceName>DS1</DataSourceName></Query></DataSet></DataSets>" &
            "<Body><ReportItems/><Height>1cm</Height></Body></Report>"
        ' A separate administrator connection creates the folder and report directly on the
        ' fixture, so the explorer has content to list. The report's data source names the OLAP
        ' fixture's XMLA endpoint with its credentials in the connect string.
        Dim MyAdmin As New RS.Server("Admin", mvarReports.Url)
        MyAdmin.Connect(Nothing, Nothing)
        MyAdmin.CreateFolder("Regions", "/", Nothing)
        MyAdmin.CreateReport("ByRegion", "/Regions", False, Encoding.UTF8.GetBytes(MyRdl), Nothing)

        ' DCProjectExplorer and RSExplorer are non-public properties. GetProperty returns Nothing
        ' for a missing name, and GetValue then throws.
        Dim panels As Object = mvarProgram.MainWindow.GetType().GetProperty("DCProjectExplorer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow)
        Dim MyExplorer As Object = panels.GetType().GetProperty("RSExplorer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(panels)
        ' First throws if no child has the caption. The chosen node is written into
        ' mvarSelectedNode, which is declared on the explorer's base type, so the next menu
        ' handler acts on that node.
        Dim SelectNode = Function(parent As TreeNodeCollection, caption As String) As TreeNode
                             Dim node As TreeNode = parent.Cast(Of TreeNode)().First(Function(n) n.Text = caption)
                             MyExplorer.GetType().BaseType.GetField("mvarSelectedNode", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(MyExplorer, node)
                             Return node
                         End Function
        ' InitialiseControlState fills the tree, and the registered servers are looked up under
        ' its first root node.
        PrintTests.Run(MyExplorer, "InitialiseControlState")
        Dim MyTree As TreeView = CType(MyExplorer.GetType().GetProperty("TreeViewControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(MyExplorer), TreeView)
        Dim MyServerNode As TreeNode = SelectNode(MyTree.Nodes(0).Nodes, mvarName)
        ' Connect on the selected server node loads that server's catalog into the tree, which the
        ' Regions lookup below depends on.
        PrintTests.Run(MyExplorer, "OnMenuConnect", Nothing, EventArgs.Empty)
        Dim MyFolderNode As TreeNode = SelectNode(MyServerNode.Nodes, "Regions")
        MyFolderNode.Expand()
        Dim MyReportNode As TreeNode = SelectNode(MyFolderNode.Nodes, "ByRegion")
        ' Expanding the report node lists its data sets as child nodes, here Set1.
        MyReportNode.Expand()

        ' Run on the data set: its query in a results window, a row a region, on the cube of the
        ' connection the user registered.
        mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", "http://127.0.0.1:" & mvarServer.Port & "/xmla", "", "Sales", "Sales", Date.Now, "u"), Nothing)
        mvarProgram.MainWindow.Show()
        SelectNode(MyReportNode.Nodes, "Set1")
        ' WithPasswordAnswered wraps the run so that a password prompt raised while connecting is
        ' handled.
        OlapServerFixture.WithPasswordAnswered(Function() PrintTests.Run(MyExplorer, "OnMenuExecute", Nothing, EventArgs.Empty))
        ' IsType fails the test unless the active document is a results window, and it returns
        ' that window typed.
        Dim results = Assert.IsType(Of GarroTix.CubePlayer.Viewer.FormQueryResultsSource)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
        Try
            Dim waited As Integer = 0
            ' The loop polls at most 200 times at 50 ms, about ten seconds, pumping messages so
            ' the run can finish. On timeout it simply ends, and the grid assertion reports the
            ' failure.
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Dim grid = results.CubePlayerResultsTableSource.GridQueryControl
            ' Rows 1 to 4 of column 1 are read in row order, one region each. Row 0 and column 0
            ' are not read.
            Assert.Equal({221655.0, 227470.0, 227145.0, 229225.0}, Enumerable.Range(1, 4).Select(Function(r) CDbl(grid(r, 1))))
        Finally
            ' Closing the window in Finally keeps a failed assertion from leaving it active for
            ' the next test of the collection.
            results.Close()
        End Try
    End Sub
End Class
