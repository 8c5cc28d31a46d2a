' Publishes a designer's Amount-by-category query to a report server registered for this test,
' then runs the report's data set from the explorer and checks the cells it returns. The
' constructor registers the server under a random name and Dispose removes it and the temp folder.
' The test builds the designer's query and saves it as RDL, with a timer answering the publish
' dialog. It then drives the explorer's private handlers in order: connect, select the report,
' select its data set, execute. A connection to the designer's server is registered beforehand.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Xunit
Imports RS = GarroTix.ReportingServices.ObjectModel

''' <summary>
''' A designer's query published with Save As > Reporting Services Report, then its data set run
''' from the Reporting Services explorer: the results window shows the designer's cells, on the
''' server the report's data source names.
''' </summary>
<Collection("Program")>
Public Class PublishedReportDataSetTests
    Implements IClassFixture(Of OlapServerFixture), IClassFixture(Of ReportServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' A fresh random name per instance, so a category left registered by an earlier run never
    ''' collides with this one.
    ''' </summary>
    Private ReadOnly mvarName As String = "RS" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture, ByVal reports As ReportServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim MyServer As RS.Server = Nothing
        ' Registers the report server fixture's URL under mvarName; Dispose finds the server by
        ' that same name, and First there throws if registration did not happen.
        Assert.True(program.MainWindow.ReportClient.RegisterCategory(MyServer, mvarName, reports.Url, Nothing))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
        mvarProgram.MainWindow.ReportClient.UnRegisterCategory(mvarProgram.MainWindow.ReportClient.Servers.Cast(Of RS.Server)().First(Function(s) s.Name = mvarName), Nothing)
    End Sub

    <Fact>
    Public Sub PublishedDesigner_ItsDataSetRuns_WithTheDesignersCells()
        Dim MyDesigner As QueryDesigner = MainWindowTests.NewDesigner(mvarRoot, mvarServer)
        mvarProgram.MainWindow.Show()
        ' Run picks the ViewItem overload whose parameter, or its element type, accepts the
        ' designer.
        PrintTests.Run(mvarProgram.MainWindow, "ViewItem", MyDesigner)
        Dim MyWindow = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource)
        Try
            MyWindow.MeasureDataSource.DropItemOnListView(MyDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
            ResultsWindowTests.WaitUntil(Function() MyWindow.IsTableDisplayEnabled)
            MyWindow.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            ' Two axes mean the category drop has reached the result, so the query is complete
            ' before it is published.
            ResultsWindowTests.WaitUntil(Function() MyWindow.IsTableDisplayEnabled AndAlso MyWindow.QueryTableResult.CellSet.Axes.Count = 2)
            ' The publish dialog filled in as the user does: the report's name, the registered server.
            Dim answer As New Timer With {.Interval = 200}
            ' Save shows the publish dialog modally and blocks, so this tick, running inside the
            ' dialog's message loop, fills it in; stopping the timer first keeps it from answering
            ' twice.
            AddHandler answer.Tick, Sub()
                                        Dim dialog = Application.OpenForms.OfType(Of GarroTix.CubePlayer.Viewer.DialogExportToReportServer)().FirstOrDefault(Function(f) f.Visible)
                                        If dialog Is Nothing Then Return
                                        answer.Stop()
                                        dialog.ItemName = "Amounts"
                                        ' The first combo box is taken as the server choice and
                                        ' set to the category registered in the constructor.
                                        MainWindowTests.AllControls(dialog).OfType(Of ComboBox)().First().SelectedItem = mvarName
                                        MainWindowTests.AllControls(dialog).OfType(Of Button)().First(Function(b) b.Name = "ButtonOk").PerformClick()
                                    End Sub
            answer.Start()
            Assert.True(MyWindow.Save(GarroTix.Utility.Management.DocumentType.RDL))
        Finally
            ' The window is closed either way; MyDesigner stays in use below for its server name.
            MyWindow.Close()
        End Try

        ' The explorer lists the report and its data set; Run opens the data set's result.
        Dim panels As Object = MainWindowTests.Member(mvarProgram.MainWindow, "DCProjectExplorer")
        Dim MyExplorer As Object = MainWindowTests.Member(panels, "RSExplorer")
        ' Each selection is stored in the private mvarSelectedNode field declared on the
        ' explorer's base type, which is where the next menu handler is expected to find it.
        Dim SelectNode = Function(parent As TreeNodeCollection, caption As String) As TreeNode
                             Dim node As TreeNode = parent.Cast(Of TreeNode)().First(Function(n) n.Text = caption)
                             MyExplorer.GetType().BaseType.GetField("mvarSelectedNode", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(MyExplorer, node)
                             Return node
                         End Function
        PrintTests.Run(MyExplorer, "InitialiseControlState")
        ' Registered servers are listed under the tree's first root node.
        Dim MyServerNode As TreeNode = SelectNode(CType(MyExplorer.GetType().GetProperty("TreeViewControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(MyExplorer), TreeView).Nodes(0).Nodes, mvarName)
        ' Connecting fills the server node's children, so the report node can be found only after
        ' this call.
        PrintTests.Run(MyExplorer, "OnMenuConnect", Nothing, EventArgs.Empty)
        Dim MyReportNode As TreeNode = SelectNode(MyServerNode.Nodes, "Amounts")
        MyReportNode.Expand()
        SelectNode(MyReportNode.Nodes, "Set1")
        ' The user's registered connection to the server the report's data source names.
        Dim MyClient = mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient
        ' The connection names the designer's server with database and cube Sales, so the data
        ' set's data source can be matched to it.
        MyClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient, "Sales " & mvarServer.Port, "", MyDesigner.ServerName, "", "Sales", "Sales", Date.Now, "u"), Nothing)
        ' Execute may prompt for a password, so it runs inside the fixture's answering wrapper.
        OlapServerFixture.WithPasswordAnswered(Function() PrintTests.Run(MyExplorer, "OnMenuExecute", Nothing, EventArgs.Empty))
        Dim results = Assert.IsType(Of GarroTix.CubePlayer.Viewer.FormQueryResultsSource)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
        Try
            ResultsWindowTests.WaitUntil(Function() results.IsTableDisplayEnabled)
            Dim grid = results.CubePlayerResultsTableSource.GridQueryControl
            ' Row 0 holds headers, so rows 1 to 3 of column 1 are the three categories' Amounts,
            ' matching the designer's cells.
            Assert.Equal({863600.0, 26450.0, 15445.0}, Enumerable.Range(1, 3).Select(Function(r) CDbl(grid(r, 1))))
        Finally
            results.Close()
        End Try
    End Sub
End Class
