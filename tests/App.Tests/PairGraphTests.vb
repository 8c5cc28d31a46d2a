Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' Graph > Pair on a designer's result (Amount and Quantity by category), the pair chosen in the
''' ribbon's measure menu as a user chooses it: Amount is drawn on the first axis and Quantity on
''' the second, each summed over the rows for each member of the columns.
''' </summary>
<Collection("Program")>
Public Class PairGraphTests
    Implements IClassFixture(Of OlapServerFixture)

    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
    End Sub

    ''' <summary>A ribbon button clicked, as the ribbon's view of it raises its Click.</summary>
    Private Shared Sub Click(ByVal item As C1.Win.C1Ribbon.RibbonItem)
        CType(GetType(C1.Win.C1Ribbon.RibbonButton).GetField("Click", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(item), [Delegate]).DynamicInvoke(item, EventArgs.Empty)
    End Sub

    Private Function Ribbon(ByVal name As String) As C1.Win.C1Ribbon.RibbonItem
        Return CType(GetType(FormMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow, Nothing), C1.Win.C1Ribbon.RibbonItem)
    End Function

    ''' <summary>The two series of the shown chart: its first group's Y values, then its second's.</summary>
    Private Shared Function Plotted(ByVal designer As FormQueryDesignerSource) As Double()()
        Dim MyGroups As C1.Win.C1Chart.ChartGroups = designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups
        Return {0, 1}.Select(Function(g) MyGroups(g).ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().SelectMany(Function(s) Enumerable.Range(0, s.Length).Select(Function(p) CDbl(s.Y(p)))).ToArray()).ToArray()
    End Function

    <Fact>
    Public Sub Pair_PlotsAmountAgainstQuantityForEachMember()
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim MySolution As Solution = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, ResultsWindowTests.CategoriesByMeasures).Solution
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Pair.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Pair"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As New QueryDesigner(MySolution, MyFile)
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))

        mvarProgram.MainWindow.Show()
        GetType(FormMain).GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(m) m.Name = "ViewItem" AndAlso m.GetParameters().Length = 1 AndAlso m.GetParameters()(0).ParameterType.GetElementType() Is GetType(QueryDesigner)).Invoke(mvarProgram.MainWindow, {MyDesigner})
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Dim MyBoxes As New List(Of String)
        ' A message box the graph shows (on the click, modal) is noted and closed.
        Dim MyAnswer As New Timer With {.Interval = 100}
        AddHandler MyAnswer.Tick, Sub()
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray()
                                          MyBoxes.Add(f.Text)
                                          f.Close()
                                      Next
                                  End Sub
        MyAnswer.Start()
        Try
            Dim table As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource = designer.CubePlayerResultsTableSource
            For Each MyMeasure As String In {"[Measures].[Amount]", "[Measures].[Quantity]"}
                designer.MeasureDataSource.DropItemOnListView(MyDesigner.Cube.Measures.ItemByUniqueName(MyMeasure))
                ResultsWindowTests.WaitUntil(Function() table.CPAsynQuery IsNot Nothing AndAlso Not table.CPAsynQuery.IsBusy)
            Next
            designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            ResultsWindowTests.WaitUntil(Function() table.CPAsynQuery IsNot Nothing AndAlso Not table.CPAsynQuery.IsBusy AndAlso table.GridQueryResults.Rows.Count = 4)
            Click(Ribbon("MenuGraph2DDisplay"))
            ResultsWindowTests.WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            ' As bars (a new designer's graph starts as pies, whose ring the pair would keep).
            Click(Ribbon("ToolButtonGraphBar"))

            Dim choosePair As Action = Sub()
                                           Click(Ribbon("MenuGraph2DPairMeasures"))
                                           Click(CType(Ribbon("MenuGraph2DSelectedMeasure"), C1.Win.C1Ribbon.RibbonMenu).Items.Cast(Of C1.Win.C1Ribbon.RibbonItem)().Single(Function(b) b.Text = "P - Amount,Quantity"))
                                           Application.DoEvents()
                                       End Sub
            ' Categories on rows: one point, the rows' totals (Amount 905,495 and Quantity 2,318).
            choosePair()
            Assert.Empty(MyBoxes)
            Assert.Equal({New Double() {905495.0}, New Double() {2318.0}}, Plotted(designer))
            ' The mouse over the Amount bar: the tooltip gives Quantity's sum as the second value.
            Dim MyBars As C1.Win.C1Chart.C1Chart = designer.CubePlayerResultsGraph2DSource.Chart2DControl
            MyBars.Refresh()
            Dim MySeries, MyPoint, MyDistance As Integer
            Dim MyPlace As Point = Enumerable.Range(0, MyBars.Width * MyBars.Height \ 16).Select(Function(i) New Point((i Mod (MyBars.Width \ 4)) * 4, (i \ (MyBars.Width \ 4)) * 4)).First(Function(p) MyBars.ChartGroups(0).CoordToDataIndex(p.X, p.Y, C1.Win.C1Chart.CoordinateFocusEnum.XandYCoord, MySeries, MyPoint, MyDistance) AndAlso MyDistance = 0)
            GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyBars, {New MouseEventArgs(MouseButtons.None, 0, MyPlace.X, MyPlace.Y, 0)})
            Assert.Contains("2,318", CType(MainWindowTests.Member(designer.CubePlayerResultsGraph2DSource, "mvarTooltip"), GarroTix.Common.Tooltips).ToolTipText)
            ' Its measure titles, turned, each read as one line: the second (Quantity) down the chart's right
            ' side beside its axis, the first (Amount) at the bottom.
            Dim chart As C1.Win.C1Chart.C1Chart = designer.CubePlayerResultsGraph2DSource.Chart2DControl
            chart.Refresh()
            Assert.Equal({"Amount", "Quantity"}, {chart.Header.Text, chart.Footer.Text})
            Assert.Contains(C1.Win.C1Chart.ChartRegionEnum.Footer, Enumerable.Range(0, chart.Width).Select(Function(x) chart.ChartRegionFromCoord(x, chart.Height \ 2)))
            Assert.True(Enumerable.Range(0, chart.Height).Count(Function(y) chart.ChartRegionFromCoord(chart.Width \ 2, y) = C1.Win.C1Chart.ChartRegionEnum.Header) > 2 * chart.Font.Height)
            ' Pareto and StDev are refused on a pair with the program's message; the graph's toggles come back.
            For Each MyToggle As String In {"RibbonToggleButtonPareto", "RibbonToggleButtonStDev"}
                Click(Ribbon(MyToggle))
                Assert.True(CType(Ribbon("MenuGraph2DShowAxisX"), C1.Win.C1Ribbon.RibbonToggleButton).Pressed, MyToggle)
            Next
            Assert.Equal(2, MyBoxes.Count)
            MyBoxes.Clear()

            ' Categories on columns: a point for each of them.
            Click(Ribbon("MenuTableChangeAxis"))
            ResultsWindowTests.WaitUntil(Function() Not table.CPAsynQuery.IsBusy AndAlso table.GridQueryResults.Rows.Count = 3)
            choosePair()
            Assert.Empty(MyBoxes)
            Assert.Equal({New Double() {863600.0, 26450.0, 15445.0}, New Double() {785.0, 760.0, 773.0}}, Plotted(designer))
            ' A measure chosen in the graph's own menu is the designer's last, the one its graph opens with next time.
            designer.CubePlayerResultsGraph2DSource.SelectedMeasure.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Quantity").PerformClick()
            Assert.Equal("Quantity", MyDesigner.LastMeasure)
        Finally
            MyAnswer.Stop()
            designer.Close()
            Directory.Delete(mvarRoot, True)
        End Try
    End Sub

    ''' <summary>
    ''' A static report saved from a result with its graph (regions by Amount and Quantity on the
    ''' columns): the graph's All draws both measures for each region, and the pair Amount against
    ''' Quantity, each summed over the categories.
    ''' </summary>
    <Fact>
    Public Sub StaticReport_AllAndPairDrawBothMeasuresForEachRegion()
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, "SELECT [Region].[Region].[Region].Members * {[Measures].[Amount], [Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Dim report As FormQueryStaticReportSingleSource = Nothing
        Dim name As String = "RAQ" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            ResultsWindowTests.WaitUntil(Function() results.IsTableDisplayEnabled)
            Click(Ribbon("MenuGraph2DDisplay"))
            ResultsWindowTests.WaitUntil(Function() results.CubePlayerResultsGraph2DSource IsNot Nothing)
            StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                                 CType(MainWindowTests.Member(d, "txtItemName"), TextBox).Text = name
                                                                 CType(MainWindowTests.Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                 CType(MainWindowTests.Member(d, "ButtonOk"), Button).PerformClick()
                                                             End Sub, Sub() Assert.True(results.Save(GarroTix.Utility.Management.DocumentType.Report)))
            Dim explorer As Object = MainWindowTests.Member(MainWindowTests.Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            PrintTests.Run(explorer, "ExecuteItem", mvarProgram.MainWindow.SolutionClient.StaticReports.Item(name))
            ' The report just opened is the active document (a report closed by an earlier test may still be listed).
            report = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
            Dim graph = report.CubePlayerResultsGraph2DSource
            Dim drawn = Function(caption As String)
                            graph.SelectedMeasure.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = caption).PerformClick()
                            Return {0, 1}.Select(Function(g) graph.Chart2DControl.ChartGroups(g).ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().Select(Function(s) Enumerable.Range(0, s.Length).Select(Function(p) CDbl(s.Y(p))).ToArray()).ToArray()).ToArray()
                        End Function
            ' All: the Amount and Quantity series, a point a region; the pair: Amount, then Quantity on the second group.
            Assert.Equal({New Double() {221655.0, 227470.0, 227145.0, 229225.0}, New Double() {576.0, 589.0, 577.0, 576.0}}, drawn("All")(0))
            Assert.Equal({New Double() {221655.0, 227470.0, 227145.0, 229225.0}, New Double() {576.0, 589.0, 577.0, 576.0}}, drawn("P - Amount,Quantity").SelectMany(Function(g) g))
            ' The pair, the last measure chosen in the graph's menu, comes back when the report opens again, across the whole graph panel.
            ' Closed as its tab's close does (Form.Close on a docked window is not always carried out on Mono).
            report.DockHandler.Close()
            PrintTests.Run(explorer, "ExecuteItem", mvarProgram.MainWindow.SolutionClient.StaticReports.Item(name))
            Assert.NotSame(report, mvarProgram.MainWindow.DockingManager.ActiveDocument)
            report = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
            Dim chart As C1.Win.C1Chart.C1Chart = report.CubePlayerResultsGraph2DSource.Chart2DControl
            Assert.Equal("Amount - Quantity", report.CubePlayerResultsGraph2DSource.Caption)
            Assert.Equal(chart.Parent.ClientSize.Width, chart.Width)
        Finally
            ' Closed reports stay among the open forms, hidden, and take the keyboard from later windows: they go.
            For Each MyReport As FormQueryStaticReportSingleSource In Application.OpenForms.OfType(Of FormQueryStaticReportSingleSource)().ToArray()
                MyReport.Close()
                MyReport.Dispose()
            Next
            results.Close()
            Directory.Delete(mvarRoot, True)
        End Try
    End Sub

    ''' <summary>Graph > Trend cancelled on a result's graph leaves the graph's toggles as they were.</summary>
    <Fact>
    Public Sub Trend_CancelledOnAResultsGraph_LeavesItsTogglesShown()
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, ResultsWindowTests.CategoriesByMeasures)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Try
            ResultsWindowTests.WaitUntil(Function() results.IsTableDisplayEnabled)
            Click(Ribbon("MenuGraph2DDisplay"))
            ResultsWindowTests.WaitUntil(Function() results.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso results.CubePlayerResultsGraph2DSource.SelectedMeasure IsNot Nothing)
            Dim toggles = {"MenuGraph2DShowLegends", "MenuGraph2DShowAxisX", "MenuGraph2DShowAxisY", "MenuGraph2DShowGridLinesY"}
            Dim shown = Function() toggles.Select(Function(t) CType(Ribbon(t), C1.Win.C1Ribbon.RibbonToggleButton).Pressed).ToArray()
            Dim before As Boolean() = shown()
            Assert.Contains(True, before)
            StaticReportTests.Answering(Of GarroTix.Controls.MSOlap80.InteropAdomd.DialogTrendNew)(Sub(d) d.Close(), Sub() Click(Ribbon("MenuGraph2DTrend")))
            Assert.Equal(before, shown())
        Finally
            results.Close()
            Directory.Delete(mvarRoot, True)
        End Try
    End Sub
End Class
