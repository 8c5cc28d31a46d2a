' Checks that two additions of one query's result to the Workspace panel's Reports page become one
' registered static report through Create Report..., that running it opens a window per entry
' holding the region amounts, and that Print Preview is enabled afterwards. Each instance gets its
' own temporary root, with Main\Editors made in the constructor and the whole tree removed in
' Dispose, and a report name of its own. The program and OLAP server come from shared fixtures,
' and the Program collection keeps xUnit from running these tests alongside others that use the
' same main window. Member reaches non-public properties of the window and its dialogs by
' reflection.
Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Xunit

''' <summary>
''' The Workspace panel's Reports page: Document Generator > Static > Document adds a query's
''' result to it, Create Report... saves what it lists as one registered static report, which
''' runs with the menus (Print Preview) following its windows.
''' </summary>
<Collection("Program")>
Public Class StaticReportGeneratorTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const AmountByRegion As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Eight hex digits of a fresh GUID after "SG" make a name unlikely to match a report already
    ''' registered with the solution.
    ''' </summary>
    Private ReadOnly mvarName As String = "SG" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>
    ''' Looks up an instance property of any visibility on the runtime type; GetProperty returns
    ''' Nothing for an unknown name, so a wrong name ends in a NullReferenceException here.
    ''' </summary>
    Private Shared Function Member(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(owner)
    End Function

    <Fact>
    Public Sub ResultsAddedToTheReportsPage_CreateOneReportThatRuns()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        Dim workspace As Object = Member(mvarProgram.MainWindow, "DCWorkspaceExplorer")
        Dim items = CType(Member(Member(workspace, "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection)
        ' The page belongs to the shared main window, so it is emptied first and the count checked
        ' below covers only this test's entries.
        items.Clear()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim waited As Integer = 0
        ' Polls at most 200 times, 50 ms apart (about ten seconds), pumping messages so the
        ' results window can finish; past the limit the loop just ends and the later asserts fail
        ' instead.
        While Not results.IsTableDisplayEnabled AndAlso waited < 200
            Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
        End While
        ' Static > Document twice: the result listed twice, under names of their own.
        PrintTests.Run(mvarProgram.MainWindow, "OnMenuAddtoStaticReportGenerator", Nothing, EventArgs.Empty)
        PrintTests.Run(mvarProgram.MainWindow, "OnMenuAddtoStaticReportGenerator", Nothing, EventArgs.Empty)
        Assert.Equal(2, items.Count)
        results.Close()
        ' Closes any static report windows already open, so the list taken after Create Report...
        ' holds only the windows that command opened.
        For Each MyDocument In mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource)().ToList()
            MyDocument.Close()
        Next

        ' Create Report..., named and registered in its dialog, runs a window a listed report.
        StaticReportTests.Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                                         CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                                         CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                                         CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                                     End Sub, Sub() PrintTests.Run(workspace, "OnLabelCreateStaticReport", Nothing, EventArgs.Empty))
        Dim reports = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource)().ToList()
        Try
            ' Running the registered report lists nothing again on the Reports page.
            Assert.Equal(2, items.Count)
            ' A new StaticReport reads the registered file again, so this counts the entries
            ' actually saved, not the ones still in memory.
            Assert.Equal(2, New StaticReport(mvarProgram.MainWindow.SolutionClient, mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName).ItemFile).QueryStaticReports.Count)
            Assert.Equal(2, reports.Count)
            For Each report In reports
                Dim grid = report.CubePlayerResultsTableSource.GridQueryControl
                ' Rows 1 to 4 under the header row hold the regions and column 1 their amounts, in
                ' the order the query returned them.
                Assert.Equal({221655.0, 227470.0, 227145.0, 229225.0}, Enumerable.Range(1, 4).Select(Function(r) CDbl(grid(r, 1))))
            Next
            ' The menus follow the report shown: Print Preview is enabled without choosing a tab.
            Assert.True(CBool(Member(Member(mvarProgram.MainWindow, "MenuFilePrintSetup"), "Enabled")))
        Finally
            ' Closed in Finally so that no report window stays on the shared main window for the
            ' next test.
            reports.ForEach(Sub(r) r.Close())
        End Try
    End Sub
End Class
