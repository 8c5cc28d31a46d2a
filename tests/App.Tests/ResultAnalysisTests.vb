Imports System.IO
Imports CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Imports CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The ABC and distribution analyses of a query's result, opened over its table as the results
''' window's Table > More commands open them: the ABC view classes the measure's cells into segments
''' by their share of the total, the distribution view gives the values' statistics. The values are
''' worked out here from the stand-in's fact rule.
''' </summary>
<Collection("Program")>
Public Class ResultAnalysisTests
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

    ''' <summary>The results window's table over the query's cell set, in its default (partial) display.</summary>
    Private Function NewTable(ByVal window As Form, Optional ByVal mdx As String = QuantityByMonth) As CubePlayerResultsTableSource
        Dim editor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, mdx)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim cellSet As Adomd.CellSet = editor.Cube.ExecuteCellSet(mdx, MyError)
        Dim table As New CubePlayerResultsTableSource With {.Dock = DockStyle.Fill}
        table.ImageList16 = mvarProgram.MainWindow.ImageList16 : table.ImageList16Olap = mvarProgram.MainWindow.ImageList16Olap
        table.ImageList16KPI = mvarProgram.MainWindow.ImageList16 : table.ImageList32KPI = mvarProgram.MainWindow.ImageList16
        window.Controls.Add(table)
        table.ExecuteQuery(editor, cellSet)
        Return table
    End Function

    ''' <summary>Shows a view and activates it, as the window system does (Xvfb has no window manager to do it).</summary>
    Private Sub ShowActivated(ByVal view As Form)
        view.Show(mvarProgram.MainWindow)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub AbcAndDistribution_ClassAndDescribeTheResultsValues()
        Dim window As New Form
        Dim table As CubePlayerResultsTableSource = NewTable(window)
        Dim values As Double() = Enumerable.Range(0, 24).Select(Function(m) RangeAnalysisTests.QuantityOfMonth(m)).ToArray()

        Dim abc As New FormABCAnalysisView(table)
        Dim distribution As New FormDistributionAnalysisView(table)
        Try
            ShowActivated(abc)
            ' Largest first, each segment ends at the cell whose running share reaches its mark (A 30 %, A and B 80 %).
            Dim sorted As Double() = values.OrderByDescending(Function(v) v).ToArray()
            Dim total As Double = values.Sum()
            Dim ends As Integer() = {0.3, 0.8}.Select(Function(mark) Enumerable.Range(1, 24).First(Function(n) sorted.Take(n).Sum() >= mark * total)).ToArray()
            Dim summary = abc.ABCAnalysisMeasure.ABCAnalysisSummary
            Assert.Equal({ends(0), ends(1) - ends(0), 24 - ends(1)}, {summary.SegmentNumber_A, summary.SegmentNumber_B, summary.SegmentNumber_C})
            Assert.Equal(sorted.Take(ends(0)).Sum(), summary.SegmentValue_A, 6)
            Assert.Equal(sorted.Skip(ends(1)).Sum(), summary.SegmentValue_C, 6)

            ShowActivated(distribution)
            Dim statistics = distribution.DistributionMeasure.DescriptiveStatistics
            Assert.Equal(values.Min(), statistics.Min)
            Assert.Equal(values.Max(), statistics.Max)
            Assert.Equal(values.Average(), statistics.MeanAverage, 6)
            Assert.Equal(Math.Sqrt(values.Sum(Function(v) (v - values.Average()) ^ 2) / 23), statistics.StdDev, 6)
            Assert.Equal(24, distribution.DistributionMeasure.Ranges.Cast(Of CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.DistributionRange)().Sum(Function(r) r.Cells.Count))
            ' The 3D chart holds each month's value: its set is indexed (column, row), the measure's array (month, measure).
            Dim chart3D = CType(CType(WorkspaceTests.Member(distribution, "ChartControl3D"), C1.Win.C1Chart3D.C1Chart3D).ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid)
            Assert.Equal(values, Enumerable.Range(0, chart3D.ColumnCount).Select(Function(m) CDbl(chart3D(m, 0))).ToArray())
        Finally
            abc.Close()
            distribution.Close()
            window.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' All alone passes 80 % of the total (All and one month), so A and B end on its cell: B holds
    ''' no cell and C the month.
    ''' </summary>
    <Fact>
    Public Sub Abc_FirstCellPastEightyPercent_LeavesTheRestToC()
        Dim window As New Form
        Dim abc As New FormABCAnalysisView(NewTable(window, "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Date].[Date].[All], [Date].[Date].[Month].&[202301]} ON ROWS FROM [Sales]"))
        Try
            ShowActivated(abc)
            Dim summary = abc.ABCAnalysisMeasure.ABCAnalysisSummary
            Assert.Equal({1, 0, 1}, {summary.SegmentNumber_A, summary.SegmentNumber_B, summary.SegmentNumber_C})
            Assert.Equal(RangeAnalysisTests.QuantityOfMonth(0), summary.SegmentValue_C, 6)
        Finally
            abc.Close()
            window.Dispose()
        End Try
    End Sub
End Class
