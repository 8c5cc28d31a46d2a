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
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    Private Shared Function Member(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(owner)
    End Function

    <Fact>
    Public Sub MadeFromAQuery_ShowsPrintsAndExportsItsPanel()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        ' The connection the user registered, which the dashboard's panels connect through.
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(mvarProgram.MainWindow.SolutionClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", editor.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim dashboard As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource = Nothing
        Dim file As String = Path.Combine(mvarRoot, "Regions.xlsx")
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Dim report = CType(PrintTests.Run(results, "GetStaticReport", "DB" & Guid.NewGuid().ToString("N").Substring(0, 8), ""), QueryStaticReport)
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "DashBoardExplorerControl")
            OlapServerFixture.WithPasswordAnswered(Function() PrintTests.Run(explorer, "AddExistingDashBoard", report, False))
            dashboard = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryDashboardSource)().Last()

            ' The panel's table (its query answers on another thread): a header row and a row a
            ' region, with the stand-in's amounts.
            Dim grid = dashboard.CubePlayerResultsTableSource.GridQueryControl
            waited = 0
            While grid.Rows.Count < 5 AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Assert.Equal({"North", "South", "East", "West"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 0)).TrimStart("·"c, " "c)))
            Assert.Equal({"221,655.00", "227,470.00", "227,145.00", "229,225.00"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 1))))

            ' Print Preview through the main window's command lays the panel's table out.
            dashboard.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuFilePrintSetup", Nothing, EventArgs.Empty)
            Assert.Equal(grid.Rows.Count * grid.Cols.Count, PrintTests.PreviewCells(mvarProgram))
            CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form).Close()

            ' Export > Excel, the file named in its dialog.
            dashboard.Activate()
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
            Dim text As String = String.Join("|", Enumerable.Range(0, sheet.LastRowNum + 1).Select(Function(r) String.Join(";", sheet.GetRow(r).Cells.Select(Function(c) c.ToString()))))
            For Each amount As String In {"221655", "227470", "227145", "229225"}
                Assert.Contains(amount, text.Replace(",", ""))
            Next

            ' Document Generator > Static > Active Panel lists the panel on the Workspace panel's Reports page.
            Dim items = CType(Member(Member(Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection)
            items.Clear()
            dashboard.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuAddDocumenttoStaticReportGenerator", Nothing, EventArgs.Empty)
            Assert.Equal(1, items.Count)
        Finally
            If dashboard IsNot Nothing Then dashboard.Close()
            results.Close()
        End Try
    End Sub
End Class
