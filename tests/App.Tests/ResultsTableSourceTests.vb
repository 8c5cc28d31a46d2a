Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' A query's results window: its table re-run with a command of its own, and a header column's
''' width reset in the table's filter view and the widths applied again.
''' </summary>
<Collection("Program")>
Public Class ResultsTableSourceTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const QuantityByMonth As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Date].[Date].[Month].Members} ON ROWS FROM [Sales]"
    Private Const QuantityByCategory As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]"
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

    ''' <summary>The MDX editor's Run of the query: its results window, the result shown.</summary>
    Private Function RunQuery(ByVal editor As QueryEditor) As FormQueryResultsSource
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim window = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        ResultsWindowTests.WaitUntil(Function() window.IsTableDisplayEnabled)
        Return window
    End Function

    ''' <summary>A re-run given only its command (no history entry) runs it: the categories replace the months.</summary>
    <Fact>
    Public Sub ReExecute_WithoutAHistoryEntry_RunsTheCommand()
        Dim window As FormQueryResultsSource = RunQuery(MainWindowTests.NewEditor(mvarRoot, mvarServer, QuantityByMonth))
        Try
            Dim table = window.CubePlayerResultsTableSource
            table.OnReExecuteMeasures2(QuantityByCategory)
            ResultsWindowTests.WaitUntil(Function() table.GridQueryResults.Rows.Count = 4)
            Assert.Equal(4, table.GridQueryResults.Rows.Count)
        Finally
            window.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In the filter view, a header column (the category level of its hierarchy) whose width is
    ''' reset keeps its default width when the widths are applied again, and is not hidden.
    ''' </summary>
    <Fact>
    Public Sub FilterView_AResetHeaderWidth_IsAppliedAsTheDefaultWidth()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, QuantityByCategory)
        Dim window As FormQueryResultsSource = RunQuery(editor)
        Try
            Dim table = window.CubePlayerResultsTableSource
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryControl
            Dim level = editor.Cube.LevelFromUniqueName("[Product].[Product].[Category]")
            grid.SetUserData(0, 0, level.Heirarchy)
            grid.SetUserData(1, 0, New QueryTableParserLevel(level))
            table.DisplayMode = DisplayModeEnum.FilterView
            GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).GetMethod("SetTableExtendedTableProperties_SetColumnWidth", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(table, {"FIX", "", 0, 0, True})
            table.SetTableExtendedTableProperties_SetFixColumnWidth()
            Assert.Equal(grid.Cols.DefaultSize, grid.Cols(0).Width)
        Finally
            window.Close()
        End Try
    End Sub
End Class
