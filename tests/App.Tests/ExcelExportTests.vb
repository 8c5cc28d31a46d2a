' Tests the results table's Excel export against the OLAP server fixture. The first test runs a
' quantity-by-month query, writes the cell set to a workbook the way the export command does, then
' reads the file back with NPOI and checks the headers and values. The second test runs the editor
' in the main window, puts its static report on a dashboard and exports to a folder that does not
' exist. It checks that a message box reports the failure. Both tests work under a temporary root
' made by the constructor and deleted by Dispose.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports NPOI.SS.UserModel
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The results window's Excel export: its table's result and grid written to a workbook as the
''' export command writes them, and the file read back.
''' </summary>
<Collection("Program")>
Public Class ExcelExportTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    ''' <summary>
    ''' One measure on columns and every month on rows; the tests expect 24 months, January 2023
    ''' through December 2024.
    ''' </summary>
    Private Const QuantityByMonth As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Date].[Date].[Month].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own root folder.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    <Fact>
    Public Sub SaveSheet_WritesTheResultTablesHeadersAndValues()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, QuantityByMonth)
        ' The password prompt is answered while the cube loads; if the cube is null, the test
        ' fails here rather than inside the query.
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim cellSet As Adomd.CellSet = editor.Cube.ExecuteCellSet(QuantityByMonth, MyError)
        ' The table borrows the main window's image lists, and both KPI lists get the 16-pixel
        ' list; the form gives the table a parent window.
        Dim table As New CubePlayerResultsTableSource With {.Dock = DockStyle.Fill}
        table.ImageList16 = mvarProgram.MainWindow.ImageList16 : table.ImageList16Olap = mvarProgram.MainWindow.ImageList16Olap
        table.ImageList16KPI = mvarProgram.MainWindow.ImageList16 : table.ImageList32KPI = mvarProgram.MainWindow.ImageList16
        Dim window As New Form
        window.Controls.Add(table)
        Dim file As String = Path.Combine(mvarRoot, "Query.xlsx")
        Try
            table.ExecuteQuery(editor, cellSet)
            ' As the results window's export command writes it, with the dialog's default options.
            Dim book As New QueryContextExcelBook With {.CompatibilityMode = C1.C1Excel.CompatibilityMode.Excel2007}
            book.SaveSheet(table.QueryTableResult, table.GridQueryControl, "Query", False, Nothing)
            book.Save(file)
        Finally
            ' The form is disposed even if the export throws, which also disposes the table; the
            ' file is read only after this.
            window.Dispose()
        End Try

        Dim sheet As ISheet
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            sheet = WorkbookFactory.Create(stream).GetSheet("Query")
        End Using
        ' The header row names the row hierarchy and the measure; each month's row, its caption and quantity.
        Assert.Equal({"Date.Date", "Quantity"}, {sheet.GetRow(0).GetCell(0).StringCellValue, sheet.GetRow(0).GetCell(1).StringCellValue})
        ' LastRowNum is zero-based, so 24 means 25 rows: the header row plus one row per month.
        Assert.Equal(24, sheet.LastRowNum)
        For m As Integer = 0 To 23
            ' Month m counts from January 2023; for example, m = 13 gives "Feb 2024". The caption
            ' is checked only by its ending.
            Assert.EndsWith(New Date(2023, 1, 1).AddMonths(m).ToString("MMM yyyy", Globalization.CultureInfo.InvariantCulture), sheet.GetRow(m + 1).GetCell(0).StringCellValue)
            ' The cell is read as text and parsed with the invariant culture, so a numeric cell
            ' and a text cell compare the same way.
            Assert.Equal(RangeAnalysisTests.QuantityOfMonth(m), Double.Parse(sheet.GetRow(m + 1).GetCell(1).ToString(), Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub
    ''' <summary>
    ''' A dashboard panel's own Export to Excel whose workbook cannot be written (its folder is gone)
    ''' says so in a message instead of ending as if the file were written.
    ''' </summary>
    <Fact>
    Public Sub DashboardPanelExport_ThatCannotWrite_ShowsTheError()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, QuantityByMonth)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim MyClient = mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient
        ' Registers the editor's server under "Sales <port>" on the main window's own client, so
        ' the main window can open the editor's cube.
        MyClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient, "Sales " & mvarServer.Port, "", editor.ServerName, "", "Sales", "Sales", Date.Now, "u"), Nothing)
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim dashboard As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource = Nothing
        Dim MyShown As New List(Of String)
        ' Every 200 ms on the UI thread, this finds visible message boxes, records all their
        ' private string fields joined by "|", and closes them, so a modal box cannot stall the
        ' export.
        Dim MyBoxes As New Timer With {.Interval = 200}
        AddHandler MyBoxes.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                         MyShown.Add(String.Join("|", f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))))
                                         f.Close()
                                     Next
                                 End Sub
        Try
            ' The report is taken only after the results table has finished showing its result.
            ResultsWindowTests.WaitUntil(Function() results.IsTableDisplayEnabled)
            ' A random eight-character report name keeps repeated runs from clashing.
            Dim report = CType(PrintTests.Run(results, "GetStaticReport", "DB" & Guid.NewGuid().ToString("N").Substring(0, 8), ""), QueryStaticReport)
            OlapServerFixture.WithPasswordAnswered(Function() PrintTests.Run(WorkspaceTests.Member(WorkspaceTests.Member(mvarProgram.MainWindow, "DCProjectExplorer"), "DashBoardExplorerControl"), "AddExistingDashBoard", report, False))
            dashboard = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryDashboardSource)().Last()
            ResultsWindowTests.WaitUntil(Function() dashboard.IsTableDisplayEnabled)
            ' The timer starts just before the export, so only boxes raised by the export are
            ' recorded.
            MyBoxes.Start()
            StaticReportTests.Answering(Of GarroTix.CubePlayer.Viewer.DialogFileLocation)(Sub(d)
                                                                                              CType(WorkspaceTests.Member(d, "txtItemName"), TextBox).Text = "Months"
                                                                                              ' The "Gone" folder is never created, so writing the
                                                                                              ' workbook must fail; leaving Open unchecked keeps
                                                                                              ' the file from being opened afterwards.
                                                                                              CType(WorkspaceTests.Member(d, "txtItemLocation"), TextBox).Text = Path.Combine(mvarRoot, "Gone")
                                                                                              CType(WorkspaceTests.Member(d, "CheckBoxOpen"), CheckBox).CheckState = CheckState.Unchecked
                                                                                              CType(WorkspaceTests.Member(d, "ButtonOk"), Button).PerformClick()
                                                                                          End Sub, Sub() dashboard.OnMenuExportToExcel(Nothing, EventArgs.Empty))
        Finally
            ' Stopping the timer and closing both documents leaves the shared main window clear
            ' for the other tests in the collection.
            MyBoxes.Stop()
            If dashboard IsNot Nothing Then dashboard.Close()
            results.Close()
        End Try
        Assert.Contains(MyShown, Function(t) t.Contains("Error during export"))
    End Sub
End Class
