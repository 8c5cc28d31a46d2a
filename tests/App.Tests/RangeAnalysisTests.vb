Imports System.IO
Imports CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The range analysis of a query's result, opened as a results window opens it over its table:
''' the view splits the measure's values into ranges around their mean, and a run counts the rows
''' of the result in each range; ranges are added, deleted and made again by Auto. The values are
''' worked out here from the stand-in's fact rule.
''' </summary>
<Collection("Program")>
Public Class RangeAnalysisTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const QuantityByMonth As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Date].[Date].[Month].Members} ON ROWS FROM [Sales]"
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

    ''' <summary>The stand-in's rule: Quantity = 1 + (3p + 5m + 7r) mod 9 where (p + m + r) mod 5 is not 0; product 2 never sold.</summary>
    Friend Shared Function QuantityOfMonth(ByVal m As Integer) As Double
        Dim sum As Double = 0
        For p As Integer = 0 To 6
            For r As Integer = 0 To 3
                If p <> 2 AndAlso (p + m + r) Mod 5 <> 0 Then sum += 1 + (3 * p + 5 * m + 7 * r) Mod 9
            Next
        Next
        Return sum
    End Function

    ''' <summary>A query editor of a solution on the stand-in's connection, as the repository explorer makes one.</summary>
    Private Function NewEditor(ByVal mdx As String) As QueryEditor
        Return NewEditor(mvarRoot, mvarServer, mdx)
    End Function

    Friend Shared Function NewEditor(ByVal mvarRoot As String, ByVal mvarServer As OlapServerFixture, ByVal mdx As String) As QueryEditor
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        Dim MySolution As New Solution(MyProject) With {.ItemName = "Main", .ServerName = mvarServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(MySolution, MyError), "solution")
        Dim MyConnection As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u")
        ' The client reads the connections registered under HOME: another test of the class may have registered it.
        If Not MyClient.InteropAdomdServerClient.Connections.Cast(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)().Any(Function(c) c.DisplayName = MyConnection.DisplayName) Then
            Assert.True(MyClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError), "connection")
        End If
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Query.mdx")
        File.WriteAllText(MyMdxFile, mdx, Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = MySolution.ServerName
        MyTemp.DatabaseName = MySolution.DatabaseName
        MyTemp.CubeName = MySolution.CubeName
        Return MySolution.AddManager4Query(MyTemp)
    End Function

    <Fact>
    Public Sub Run_CountsTheRowsOfTheResultInEachRange()
        Dim editor As QueryEditor = NewEditor(QuantityByMonth)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim cellSet As Adomd.CellSet = editor.Cube.ExecuteCellSet(QuantityByMonth, MyError)
        ' The results window's table, with the main window's icons.
        Dim table As New CubePlayerResultsTableSource With {.Dock = DockStyle.Fill}
        table.ImageList16 = mvarProgram.MainWindow.ImageList16 : table.ImageList16Olap = mvarProgram.MainWindow.ImageList16Olap
        table.ImageList16KPI = mvarProgram.MainWindow.ImageList16 : table.ImageList32KPI = mvarProgram.MainWindow.ImageList16
        Dim window As New Form
        window.Controls.Add(table)
        table.ExecuteQuery(editor, cellSet)
        ' The range analysis reads the measure's values from the table's default (partial) display.

        Dim view As New FormRangeAnalysisView(table)
        view.Show(mvarProgram.MainWindow)
        Try
            ' The window system activates the shown window (Xvfb has no window manager to do it).
            GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            Dim run As ToolStripItem = AllToolStripItems(view).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = "RBRun")
            run.PerformClick()

            Dim values As Double() = Enumerable.Range(0, 24).Select(Function(m) QuantityOfMonth(m)).ToArray()
            Dim ranges As Range() = view.RangeMeasure.Ranges.Cast(Of Range)().ToArray()
            Assert.Equal(10, ranges.Length)
            Assert.Equal(values.Min(), ranges.First().LowValue)
            Assert.Equal(values.Max(), ranges.Last().HighValue, 6)
            ' Each value falls in the first range with Low <= X < High; the largest, in the last range.
            Dim expected As Integer() = ranges.Select(Function(r, i) values.Count(Function(v) (v >= r.LowValue AndAlso v < r.HighValue AndAlso Not ranges.Take(i).Any(Function(e) v >= e.LowValue AndAlso v < e.HighValue)) OrElse (v = values.Max() AndAlso i = ranges.Length - 1))).ToArray()
            Assert.Equal(24, expected.Sum())
            Assert.Equal(expected, ranges.Select(Function(r) r.RangeRows.Count).ToArray())

            ' Add puts a range from the last one's end to the largest value and selects it; Delete
            ' takes the selected range away; Auto makes the ten ranges again, which run as before.
            Dim button As Func(Of String, ToolStripItem) = Function(id) AllToolStripItems(view).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = id)
            button("RBAddRange").PerformClick()
            Assert.Equal(11, view.RangeMeasure.Ranges.Count)
            Assert.Equal(values.Max(), CType(view.RangeMeasure.Ranges(10), Range).LowValue, 6)
            button("RBDeleteRange").PerformClick()
            Assert.Equal(ranges, view.RangeMeasure.Ranges.Cast(Of Range)().ToArray())
            button("RBAutoRange").PerformClick()
            run.PerformClick()
            Assert.Equal(ranges.Select(Function(r) r.HighValue).ToArray(), view.RangeMeasure.Ranges.Cast(Of Range)().Select(Function(r) r.HighValue).ToArray())
            Assert.Equal(expected, view.RangeMeasure.Ranges.Cast(Of Range)().Select(Function(r) r.RangeRows.Count).ToArray())
        Finally
            view.Close()
            window.Dispose()
        End Try
    End Sub

    Friend Shared Function AllToolStripItems(ByVal parent As Control) As IEnumerable(Of ToolStripItem)
        Dim found As New List(Of ToolStripItem)
        If TypeOf parent Is ToolStrip Then
            For Each item As ToolStripItem In CType(parent, ToolStrip).Items
                found.Add(item)
                If TypeOf item Is ToolStripDropDownItem Then found.AddRange(CType(item, ToolStripDropDownItem).DropDownItems.Cast(Of ToolStripItem)())
            Next
        End If
        For Each child As Control In parent.Controls
            found.AddRange(AllToolStripItems(child))
        Next
        Return found
    End Function
End Class
