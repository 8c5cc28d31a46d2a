' Builds a dashboard from a query's static report and checks the dashboard's panel through the
' main window, driving non-public members by reflection. NewDashboard does the shared setup for
' every test. It runs the query, waits for its results table, turns the results into a static
' report and adds that report to the dashboard explorer. It then waits until the dashboard's panel
' has filled its grid. The three tests read that grid and check, in turn, printing and export, the
' drill-through menus, and Isolate with Undo and Redo. Every test closes its dashboard and results
' documents in Finally, so the next test starts without them.
Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports NPOI.SS.UserModel
Imports Xunit

''' <summary>
''' A dashboard made from a query's report (as a static report is connected to the cube as a
''' dashboard): its panel runs the query and shows its table, its print preview lays it out, and
''' Export > Excel writes its numbers.
''' </summary>
<Collection("Program")>
Public Class DashboardTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const AmountByRegion As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    ''' <summary>
    ''' Each test gets its own temporary folder, named with a GUID, because xUnit builds a new
    ''' instance of the class for every test; Dispose removes the folder and everything in it.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' xUnit supplies both fixtures; the folder is created here, so it exists before any test
    ''' passes mvarRoot on.
    ''' </summary>
    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>
    ''' Reads an instance property, public or non-public, by name; GetProperty returns Nothing for
    ''' an unknown name, so a misspelt name fails with a NullReferenceException at GetValue.
    ''' </summary>
    Private Shared Function Member(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(owner)
    End Function

    ''' <summary>
    ''' A query's results (AmountByRegion) and the dashboard made from their report, once its
    ''' panel's table (its query answers on another thread) shows a header row and a row a region.
    ''' </summary>
    Private Function NewDashboard(ByRef results As GarroTix.CubePlayer.Viewer.FormQueryResultsSource) As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource
        ' NewDashboard's steps must run in this order, because each step reads the document that
        ' the step before it made active.
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        ' The connection the user registered, which the dashboard's panels connect through.
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        ' The connection's name carries the server's port, for example "Sales 50123". The error
        ' that the call returns in MyError is not read.
        mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", editor.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        mvarProgram.MainWindow.Show()
        ' Runs the editor's query through the main window's RunItem; the next line expects the
        ' results document to be the active one.
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim waited As Integer = 0
        ' Polls up to 200 times at 50 ms, about 10 seconds, while DoEvents pumps the UI so the
        ' answer arriving from the other thread can be displayed; when the limit passes the loop
        ' just ends and the later steps meet the unfinished table.
        While Not results.IsTableDisplayEnabled AndAlso waited < 200
            Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
        End While
        ' The report name is "DB" plus the first 8 hex digits of a new GUID, so each run adds a
        ' report under a fresh name.
        Dim report = CType(PrintTests.Run(results, "GetStaticReport", "DB" & Guid.NewGuid().ToString("N").Substring(0, 8), ""), QueryStaticReport)
        Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "DashBoardExplorerControl")
        OlapServerFixture.WithPasswordAnswered(Function() PrintTests.Run(explorer, "AddExistingDashBoard", report, False))
        ' Last() picks the dashboard document added most recently, which is the one just created.
        Dim dashboard = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryDashboardSource)().Last()
        Dim grid = dashboard.CubePlayerResultsTableSource.GridQueryControl
        waited = 0
        ' Five rows means the header row plus one row for each of the four regions.
        While grid.Rows.Count < 5 AndAlso waited < 200
            Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
        End While
        Return dashboard
    End Function

    <Fact>
    Public Sub MadeFromAQuery_ShowsPrintsAndExportsItsPanel()
        Dim results As GarroTix.CubePlayer.Viewer.FormQueryResultsSource = Nothing
        Dim dashboard As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource = Nothing
        Dim file As String = Path.Combine(mvarRoot, "Regions.xlsx")
        Try
            dashboard = NewDashboard(results)
            ' The panel's table, with the stand-in's amounts.
            Dim grid = dashboard.CubePlayerResultsTableSource.GridQueryControl
            ' Row 0 is the header, so rows 1 to 4 hold the regions; TrimStart removes the leading
            ' dots and spaces before each region name.
            Assert.Equal({"North", "South", "East", "West"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 0)).TrimStart("·"c, " "c)))
            Assert.Equal({"221,655.00", "227,470.00", "227,145.00", "229,225.00"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 1))))

            ' Print Preview through the main window's command lays the panel's table out.
            dashboard.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuFilePrintSetup", Nothing, EventArgs.Empty)
            ' The preview must lay out every cell of the grid, so its count equals rows times
            ' columns; with 5 rows and 2 columns, for example, that is 10.
            Assert.Equal(grid.Rows.Count * grid.Cols.Count, PrintTests.PreviewCells(mvarProgram))
            ' The preview is the active document at this point, so closing it returns to the
            ' dashboard.
            CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form).Close()

            ' Export > Excel, the file named in its dialog.
            dashboard.Activate()
            ' The dialog's answer names the file "Regions" in mvarRoot, so it matches the path
            ' built earlier; the action passed after it is the export command that brings the
            ' dialog up.
            StaticReportTests.Answering(Of GarroTix.CubePlayer.Viewer.DialogFileLocation)(Sub(d)
                                                                                              CType(Member(d, "txtItemName"), TextBox).Text = "Regions"
                                                                                              CType(Member(d, "txtItemLocation"), TextBox).Text = mvarRoot
                                                                                              CType(Member(d, "CheckBoxOpen"), CheckBox).CheckState = CheckState.Unchecked
                                                                                              CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                                          End Sub, Sub() PrintTests.Run(mvarProgram.MainWindow, "OnMenuSaveAs", Member(mvarProgram.MainWindow, "MenuFileExportToExcel"), EventArgs.Empty))
            Dim sheet As ISheet
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                sheet = WorkbookFactory.Create(stream).GetSheetAt(0)
            End Using
            ' Flattens the first sheet into cells joined by ";" and rows joined by "|", so the
            ' amounts can be searched for wherever they sit.
            Dim text As String = String.Join("|", Enumerable.Range(0, sheet.LastRowNum + 1).Select(Function(r) String.Join(";", sheet.GetRow(r).Cells.Select(Function(c) c.ToString()))))
            ' Commas are removed before matching, so a cell written as "221,655.00" and a cell
            ' written as 221655 both contain "221655".
            For Each amount As String In {"221655", "227470", "227145", "229225"}
                Assert.Contains(amount, text.Replace(",", ""))
            Next

            ' Document Generator > Static > Active Panel lists the panel on the Workspace panel's Reports page.
            Dim items = CType(Member(Member(Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection)
            ' Clearing the list first makes the count of exactly 1 come from this command alone.
            items.Clear()
            dashboard.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuAddDocumenttoStaticReportGenerator", Nothing, EventArgs.Empty)
            Assert.Equal(1, items.Count)
        Finally
            If dashboard IsNot Nothing Then dashboard.Close()
            If results IsNot Nothing Then results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A right click on a panel's cell (South's amount): its Drill through > Sales Details, then its
    ''' Run action > Sales Details, each open a drill-through document of the cell's fact rows, all
    ''' of South and adding up to the cell's 227,470.
    ''' </summary>
    <Fact>
    Public Sub PanelCell_DrillThroughAndRunAction_OpenTheCellsRows()
        Dim results As GarroTix.CubePlayer.Viewer.FormQueryResultsSource = Nothing
        Dim dashboard As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource = Nothing
        Dim drills As New List(Of GarroTix.CubePlayer.Viewer.FormQueryDrillThrough)
        Try
            dashboard = NewDashboard(results)
            Dim table = dashboard.CubePlayerResultsTableSource
            Dim grid = table.GridQueryControl
            ' Command 0 clicks the Drill through item and command 1 the Run action item; each pass
            ' opens a menu afresh on cell (2, 1), which is South's amount.
            For Each MyCommand As Integer In {0, 1}
                Dim MyMenu = ResultsWindowTests.RightClickCell(table, 2, 1)
                ' Drill through's item and Run action's, both named after the stand-in's action.
                Dim MyItems = MyMenu.Items.OfType(Of ToolStripMenuItem)().SelectMany(Function(i) i.DropDownItems.OfType(Of ToolStripMenuItem)()).Where(Function(i) i.Text = "Sales Details").ToArray()
                Assert.Equal(2, MyItems.Length)
                MyItems(MyCommand).PerformClick()
                ' The wait ends once there are more drill-through documents than the ones already
                ' collected, so each pass picks up only its own new document.
                ResultsWindowTests.WaitUntil(Function() mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryDrillThrough)().Count() > drills.Count)
                drills.Add(mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryDrillThrough)().Last())
                Dim MyFacts = CType(Member(drills.Last().ControlDrillThrough, "GridQueryResults"), C1.Win.C1FlexGrid.C1FlexGrid)
                ' Finds a column whose header contains the name; First throws if no header
                ' matches.
                Dim MyColumn As Func(Of String, Integer) = Function(name) Enumerable.Range(0, MyFacts.Cols.Count).First(Function(c) Convert.ToString(MyFacts(0, c)).Contains(name))
                ' Skips header row 0 and any row whose amount cell is empty, so only fact rows are
                ' summed.
                Dim MyRows = Enumerable.Range(1, MyFacts.Rows.Count - 1).Where(Function(r) MyFacts(r, MyColumn("[Amount]")) IsNot Nothing).ToArray()
                ' The amounts must add up to the cell's 227,470 within 2 decimal places.
                Assert.Equal(227470.0, MyRows.Sum(Function(r) CDbl(MyFacts(r, MyColumn("[Amount]")))), 2)
                Assert.All(MyRows, Sub(r) Assert.Equal("South", Convert.ToString(MyFacts(r, MyColumn("Region")))))
            Next
        Finally
            drills.ForEach(Sub(d) d.Close())
            If dashboard IsNot Nothing Then dashboard.Close()
            If results IsNot Nothing Then results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A panel's row header Isolate > North is a step of the panel's history: the ribbon's Undo
    ''' comes on and brings the four regions back, then Redo brings North alone back.
    ''' </summary>
    <Fact>
    Public Sub PanelIsolate_IsUndoneAndRedone()
        Dim results As GarroTix.CubePlayer.Viewer.FormQueryResultsSource = Nothing
        Dim dashboard As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource = Nothing
        Try
            dashboard = NewDashboard(results)
            Dim table = dashboard.CubePlayerResultsTableSource
            Dim grid = table.GridQueryControl
            ' Joins the row headers below the header row, giving for example
            ' "North|South|East|West".
            Dim Rows As Func(Of String) = Function() String.Join("|", Enumerable.Range(0, grid.Rows.Count).Skip(1).Select(Function(r) CStr(grid(r, 0)).TrimStart("·"c, " "c)))
            Dim Ribbon As Func(Of String, C1.Win.C1Ribbon.RibbonItem) = Function(name) CType(Member(mvarProgram.MainWindow, name), C1.Win.C1Ribbon.RibbonItem)
            ' Cell (1, 0) is North's row header, and the right click prepares its Isolate menu.
            ResultsWindowTests.RightClickCell(table, 1, 0)
            CType(Member(table, "menuIsolate"), ToolStripMenuItem).DropDownItems(0).PerformClick()
            ' Waits for both the isolated grid and the enabled Undo, because the query behind the
            ' grid answers on another thread.
            ResultsWindowTests.WaitUntil(Function() Rows() = "North" AndAlso Ribbon("MenuEditUndo").Enabled)
            ResultsWindowTests.Click(Ribbon("MenuEditUndo"), "Undo")
            ResultsWindowTests.WaitUntil(Function() Rows() = "North|South|East|West")
            Assert.Equal("North|South|East|West", Rows())
            ' Undo turning off after a single undo shows that Isolate was the panel's only step of
            ' history.
            Assert.False(Ribbon("MenuEditUndo").Enabled)
            ResultsWindowTests.Click(Ribbon("MenuEditRedo"), "Redo")
            ResultsWindowTests.WaitUntil(Function() Rows() = "North")
            Assert.Equal("North", Rows())
            Assert.False(Ribbon("MenuEditRedo").Enabled)
        Finally
            If dashboard IsNot Nothing Then dashboard.Close()
            If results IsNot Nothing Then results.Close()
        End Try
    End Sub
End Class
