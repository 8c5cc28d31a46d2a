' Tests the report explorer and publishing against the report server fixture and the OLAP fixture:
' listing and viewing a created report, publishing a designer's query as a report, keeping the
' registered servers' file consistent, and ending the XMLA session that a data-set run opens. The
' constructor registers a server under a random name and creates a temporary project folder;
' Dispose deletes the folder and unregisters that name. Explorer and SelectNode reach the
' explorer's non-public members by reflection, and each menu handler is called after SelectNode
' has put the wanted node into the selected-node field. Query runs are awaited by pumping messages
' in bounded polling loops.
Imports System.IO
Imports System.Text
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit
Imports RS = GarroTix.ReportingServices.ObjectModel

''' <summary>
''' The Reporting Services explorer and publishing against the report server stand-in, registered
''' at its own address: Connect lists its folder and report, View Report shows the report's
''' definition, and a designer's query published with Export to Report Server is listed after.
''' </summary>
<Collection("Program")>
Public Class ReportServerTests
    Implements IClassFixture(Of OlapServerFixture), IClassFixture(Of ReportServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarReports As ReportServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The random eight-character name keeps instances that share the program's report client
    ''' apart, and Dispose finds its own registration by it.
    ''' </summary>
    Private ReadOnly mvarName As String = "RS" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture, ByVal reports As ReportServerFixture)
        mvarProgram = program
        mvarServer = server
        mvarReports = reports
        ' The Designers folder under the Main solution is where the publishing test writes its
        ' designer file.
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
        ' Registered as the user registers a server: a name and the service address.
        Dim MyServer As RS.Server = Nothing
        Assert.True(program.MainWindow.ReportClient.RegisterCategory(MyServer, mvarName, reports.Url, Nothing))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes the folder together with the project and designer files
        ' written during the test.
        Directory.Delete(mvarRoot, True)
        Dim MyServer As RS.Server = mvarProgram.MainWindow.ReportClient.Servers.Cast(Of RS.Server)().First(Function(s) s.Name = mvarName)
        mvarProgram.MainWindow.ReportClient.UnRegisterCategory(MyServer, Nothing)
    End Sub

    ''' <summary>
    ''' GetProperty returns Nothing for a missing property name, and GetValue on that Nothing then
    ''' throws, failing the test at this step.
    ''' </summary>
    Private Function Explorer() As Object
        Dim panels As Object = mvarProgram.MainWindow.GetType().GetProperty("DCProjectExplorer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow)
        Return panels.GetType().GetProperty("RSExplorer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(panels)
    End Function

    ''' <summary>The explorer's node of that caption under the node given, selected as a click selects it.</summary>
    Private Shared Function SelectNode(ByVal explorer As Object, ByVal parent As TreeNodeCollection, ByVal caption As String) As TreeNode
        ' First throws when no child carries the caption, so the test fails at the step whose node
        ' is missing.
        Dim node As TreeNode = parent.Cast(Of TreeNode)().First(Function(n) n.Text = caption)
        ' The field is declared on the explorer's base type, hence BaseType. The menu handlers
        ' called afterwards act on this node.
        explorer.GetType().BaseType.GetField("mvarSelectedNode", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(explorer, node)
        Return node
    End Function

    ''' <summary>
    ''' Concatenates the Text of the control and of all its descendants, depth first, so the
    ''' assertions can find text anywhere in a window.
    ''' </summary>
    Private Shared Function AllText(ByVal parent As Control) As String
        Return parent.Text & String.Concat(parent.Controls.Cast(Of Control)().Select(Function(c) AllText(c)))
    End Function

    <Fact>
    Public Sub Explorer_ConnectsTheRegisteredAddress_ListsFolderAndReport_AndViewsTheReport()
        ' A separate administrator connection creates the content, independent of the explorer
        ' being tested.
        Dim MyAdmin As New RS.Server("Admin", mvarReports.Url)
        MyAdmin.Connect(Nothing, Nothing)
        MyAdmin.CreateFolder("Sales", "/", Nothing)
        ' The definition has no data sources or data sets, only a body.
        MyAdmin.CreateReport("Monthly", "/Sales", False, Encoding.UTF8.GetBytes("<Report><Body><ReportItems/><Height>1cm</Height></Body></Report>"), Nothing)

        Dim MyExplorer As Object = Explorer()
        PrintTests.Run(MyExplorer, "InitialiseControlState")
        Dim MyTree As TreeView = CType(MyExplorer.GetType().GetProperty("TreeViewControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(MyExplorer), TreeView)
        Dim MyServerNode As TreeNode = SelectNode(MyExplorer, MyTree.Nodes(0).Nodes, mvarName)
        ' Connect on the selected server node loads its catalog into the tree; the Sales folder
        ' lookup below depends on it.
        PrintTests.Run(MyExplorer, "OnMenuConnect", Nothing, EventArgs.Empty)

        Dim MyFolderNode As TreeNode = SelectNode(MyExplorer, MyServerNode.Nodes, "Sales")
        MyFolderNode.Expand()
        ' A report of no data sets expands to nothing, and the explorer goes on.
        SelectNode(MyExplorer, MyFolderNode.Nodes, "Monthly").Expand()
        ' View Report acts on the report node selected just before it.
        PrintTests.Run(MyExplorer, "OnMenuViewReport", Nothing, EventArgs.Empty)
        ' View Report docks a report viewer as the active document; IsType asserts that and
        ' returns the viewer typed.
        Dim MyViewer = Assert.IsType(Of GarroTix.CubePlayer.Viewer.FormReportViewer)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
        Try
            ' Both the report's path and its definition text must appear somewhere among the
            ' viewer's controls.
            Assert.Contains("/Sales/Monthly", AllText(MyViewer))
            Assert.Contains("<Height>1cm</Height>", AllText(MyViewer))
        Finally
            MyViewer.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Designer_ExportToReportServer_PublishesTheQueryAsAReport()
        ' The project, the Main solution and a connection on the OLAP fixture are built in the
        ' temp folder, in the same way RangeAnalysisTests.NewEditor builds them.
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError))
        Dim MySolution As New Solution(MyProject) With {.ItemName = "Main", .ServerName = mvarServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(MySolution, MyError))
        ' The connection is registered without first looking for an existing one of the same
        ' display name.
        MyClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Amounts.designer-cfg")
        ' The designer file sets the server, database and cube but has an empty query command; the
        ' query is built later by dropping a measure and a level.
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Amounts"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As New QueryDesigner(MySolution, MyFile)
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError))
        ' Loading the cube may prompt for a password, which WithPasswordAnswered handles. The
        ' measure and level dropped below come from this cube.
        Dim MyCube = OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube)

        ' The designer opened as the workspace opens it, its query laid out and run.
        mvarProgram.MainWindow.Show()
        ' ViewItem is called through PrintTests.Run. The CType below throws unless the active
        ' document it leaves is a designer window.
        PrintTests.Run(mvarProgram.MainWindow, "ViewItem", MyDesigner)
        Dim MyWindow = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource)
        Try
            ' Each drop runs the query again, once the run before it has answered.
            MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
            ' waited is shared by both loops: up to 200 polls for the first run, then up to 400 in
            ' all, at 50 ms each.
            Dim waited As Integer = 0
            While Not MyWindow.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
            ' IsTableDisplayEnabled may still be true from the measure-only run, so the loop also
            ' waits for a cell set with two axes, which comes only once the rows level is in the
            ' query.
            While Not (MyWindow.IsTableDisplayEnabled AndAlso MyWindow.QueryTableResult.CellSet.Axes.Count = 2) AndAlso waited < 400
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While

            ' The publish dialog answered as the user fills it: the report's name, the registered server.
            Dim answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms
                                            If TypeOf f Is GarroTix.CubePlayer.Viewer.DialogExportToReportServer AndAlso f.Visible Then
                                                ' The timer is stopped first so that a later tick
                                                ' cannot fill the dialog a second time.
                                                answer.Stop()
                                                Dim dialog = CType(f, GarroTix.CubePlayer.Viewer.DialogExportToReportServer)
                                                dialog.ItemName = "Amounts by category"
                                                ' The first combo box of the dialog is set to this
                                                ' instance's registered server name.
                                                AllControls(f).OfType(Of ComboBox)().First().SelectedItem = mvarName
                                                AllControls(f).OfType(Of Button)().First(Function(b) b.Name = "ButtonOk").PerformClick()
                                                Return
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            ' Saving as RDL goes through the export dialog, and True is required from it.
            Assert.True(MyWindow.Save(GarroTix.Utility.Management.DocumentType.RDL))
            ' The timer is stopped again in case the dialog never appeared and the timer is still
            ' ticking.
            answer.Stop()
        Finally
            MyWindow.Close()
        End Try

        ' A fresh connection reads the catalog after publishing, so the check does not depend on
        ' the program's own connection.
        Dim MyCheck As New RS.Server("Check", mvarReports.Url)
        MyCheck.Connect(Nothing, Nothing)
        ' IsType fails unless the item found by name is a report.
        Dim MyReport = Assert.IsType(Of RS.Report)(MyCheck.GetCatalogItemByName("Amounts by category"))
        Dim MyRdl As String = Encoding.UTF8.GetString(MyCheck.GetReportDefinition(MyReport.CatalogItem.Path))
        Assert.Contains("[Measures].[Amount]", MyRdl)
    End Sub

    ''' <summary>
    ''' The registered servers' file as the next start reads it: a name it holds, registered again
    ''' before the list was read, is not written twice; a damaged file is made anew and takes a
    ''' server.
    ''' </summary>
    <Fact>
    Public Sub RegisterServer_AtANewStart_WritesEachNameOnce_AndMendsADamagedFile()
        ' The per-user file in which the report client keeps the registered servers, under the
        ' Personal folder.
        Dim MyFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer", "MyReportingServices", "CPReportingServices.spm-cfg")
        Dim MyServer As RS.Server = Nothing
        ' A new ReportClient reads the file as the next start would. Registering the name the
        ' constructor already registered must succeed and leave exactly one DisplayName with that
        ' name.
        Assert.True(New GarroTix.CubePlayer.Viewer.ReportClient().RegisterCategory(MyServer, mvarName, mvarReports.Url, Nothing))
        Dim MyDocument As New System.Xml.XmlDocument()
        MyDocument.Load(MyFile)
        Assert.Equal(1, MyDocument.SelectNodes("/Root/Servers/Server/DisplayName").Cast(Of System.Xml.XmlNode)().Count(Function(n) n.InnerText = mvarName))

        ' The file's bytes are kept so that Finally can restore them after the damaged contents
        ' written next.
        Dim MySaved As Byte() = File.ReadAllBytes(MyFile)
        Try
            ' The root element is left unclosed, so the contents are not well-formed XML; a new
            ' client must still register a server.
            File.WriteAllText(MyFile, "<Root><Servers>")
            Assert.True(New GarroTix.CubePlayer.Viewer.ReportClient().RegisterCategory(MyServer, mvarName, mvarReports.Url, Nothing))
        Finally
            File.WriteAllBytes(MyFile, MySaved)
        End Try
    End Sub

    ''' <summary>
    ''' Run on a report's data set ends the session it opened on the OLAP server once its results
    ''' window is open: the data source names a relay to the stand-in that keeps the requests.
    ''' </summary>
    <Fact>
    Public Sub DataSetRun_EndsItsServerSession()
        ' The relay sits between the program and the OLAP fixture and records each XMLA request
        ' body before forwarding it, so the test can see which sessions were used and ended.
        Dim MyRelay As New Net.HttpListener()
        ' Binding to port 0 lets the system pick a free port, which is released again and then
        ' used for the relay's prefix.
        Dim MyProbe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        MyProbe.Start()
        Dim MyPort As Integer = CType(MyProbe.LocalEndpoint, Net.IPEndPoint).Port
        MyProbe.Stop()
        MyRelay.Prefixes.Add("http://127.0.0.1:" & MyPort & "/")
        MyRelay.Start()
        Dim MyBodies As New Concurrent.ConcurrentQueue(Of String)
        Dim MyForward As New Threading.Thread(Sub()
                                                  Do
                                                      Dim c As Net.HttpListenerContext
                                                      Try
                                                          ' GetContext throws once the relay is stopped in the
                                                          ' outer Finally, and the thread returns.
                                                          c = MyRelay.GetContext()
                                                      Catch ex As Exception
                                                          Return
                                                      End Try
                                                      Dim MyBody As String = New StreamReader(c.Request.InputStream).ReadToEnd()
                                                      ' A concurrent queue holds the bodies because the
                                                      ' test thread reads them while this thread adds to
                                                      ' them.
                                                      MyBodies.Enqueue(MyBody)
                                                      Using MyClient As New Net.WebClient()
                                                          MyClient.Headers("Content-Type") = c.Request.ContentType
                                                          MyClient.Headers("SOAPAction") = c.Request.Headers("SOAPAction")
                                                          ' The relay sends its own fixed Authorization header
                                                          ' to the fixture instead of passing the caller's on.
                                                          MyClient.Headers("Authorization") = "Basic dTpw"
                                                          ' The body is posted unchanged to the fixture's XMLA
                                                          ' endpoint, and the answer goes back to the program
                                                          ' with the fixture's content type.
                                                          Dim MyAnswer As Byte() = MyClient.UploadData("http://127.0.0.1:" & mvarServer.Port & "/xmla", Encoding.UTF8.GetBytes(MyBody))
                                                          c.Response.ContentType = MyClient.ResponseHeaders("Content-Type")
                                                          c.Response.OutputStream.Write(MyAnswer, 0, MyAnswer.Length)
                                                      End Using
                                                      c.Response.Close()
                                                  Loop
                                              End Sub) With {.IsBackground = True}
        ' Because the thread is a background thread, it does not keep the test process alive if
        ' its loop never exits.
        MyForward.Start()
        ' The data source names the relay's port rather than the fixture's, so the data set's
        ' query passes through the relay.
        Dim MyRdl As String = "<Report xmlns=""http://schemas.microsoft.com/sqlserver/reporting/2008/01/reportdefinition""><DataSources><DataSource Name=""DS1""><ConnectionProperties><DataProvider>OLEDB</DataProvider>" &
            "<ConnectString>Provider=MSOLAP;Data Source=http://127.0.0.1:" & MyPort & "/xmla;Initial Catalog=Sales;User ID=u;Password=p</ConnectString></ConnectionProperties></DataSource></DataSources>" &
            "<DataSets><DataSet Name=""Set1""><Query><CommandText>SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]</CommandText><DataSourceName>DS1</DataSourceName></Query></DataSet></DataSets>" &
            "<Body><ReportItems/><Height>1cm</Height></Body></Report>"
        Dim MyAdmin As New RS.Server("Admin", mvarReports.Url)
        MyAdmin.Connect(Nothing, Nothing)
        ' The report is created in the root folder, so its node sits directly under the server
        ' node.
        MyAdmin.CreateReport("Sessions", "/", False, Encoding.UTF8.GetBytes(MyRdl), Nothing)

        Dim MyExplorer As Object = Explorer()
        PrintTests.Run(MyExplorer, "InitialiseControlState")
        Dim MyTree As TreeView = CType(MyExplorer.GetType().GetProperty("TreeViewControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(MyExplorer), TreeView)
        Dim MyServerNode As TreeNode = SelectNode(MyExplorer, MyTree.Nodes(0).Nodes, mvarName)
        PrintTests.Run(MyExplorer, "OnMenuConnect", Nothing, EventArgs.Empty)
        Dim MyReportNode As TreeNode = SelectNode(MyExplorer, MyServerNode.Nodes, "Sessions")
        MyReportNode.Expand()
        ' The registered connection also names the relay address.
        mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient, "Relay " & MyPort, "", "http://127.0.0.1:" & MyPort & "/xmla", "", "Sales", "Sales", Date.Now, "u"), Nothing)
        mvarProgram.MainWindow.Show()
        SelectNode(MyExplorer, MyReportNode.Nodes, "Set1")
        Try
            OlapServerFixture.WithPasswordAnswered(Function() PrintTests.Run(MyExplorer, "OnMenuExecute", Nothing, EventArgs.Empty))
            Dim results = Assert.IsType(Of GarroTix.CubePlayer.Viewer.FormQueryResultsSource)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
            Try
                ' WaitUntil from ResultsWindowTests waits until the results table is shown.
                ResultsWindowTests.WaitUntil(Function() results.IsTableDisplayEnabled)
                ' 221655 is the first region's amount, the value the data-set test also reads, so
                ' the relayed query was answered.
                Assert.Equal(221655.0, CDbl(results.CubePlayerResultsTableSource.GridQueryControl(1, 1)))
                ' The session that ran the data set's query, ended.
                Dim MySession As String = Text.RegularExpressions.Regex.Match(MyBodies.First(Function(b) b.Contains("ON ROWS FROM [Sales]</Statement>")), "SessionId=""([^""]+)""").Groups(1).Value
                ' Some recorded request must be an EndSession carrying that same session id.
                Assert.Contains(MyBodies, Function(b) b.Contains("<EndSession") AndAlso b.Contains("SessionId=""" & MySession & """"))
            Finally
                results.Close()
            End Try
        Finally
            ' Stopping the relay makes the pending GetContext throw, which ends the forwarding
            ' thread.
            MyRelay.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Each child is followed by its own descendants, so controls nested inside the dialog's
    ''' containers are found too.
    ''' </summary>
    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function
End Class
