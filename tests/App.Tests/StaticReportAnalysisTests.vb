Imports System.IO
Imports System.Reflection
Imports CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Imports CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' A static report of Quantity and Amount by region (Save As > Static Report, registered, run from
''' the Reports explorer), in its default display: the Minigraph tab, the range analysis and its
''' header menu's Colors.
''' </summary>
<Collection("Program")>
Public Class StaticReportAnalysisTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const QuantityAndAmountByRegion As String = "SELECT {[Measures].[Quantity], [Measures].[Amount]} ON COLUMNS, {[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private mvarReport As FormQueryStaticReportSingleSource
    Private mvarName As String
    ' The documents open before the test: the ones it opens are closed after it.
    Private ReadOnly mvarOpen As List(Of Form)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        mvarOpen = program.MainWindow.DockingManager.Documents.OfType(Of Form)().ToList()
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ExplorerMenuTests.CloseDocuments(mvarProgram.MainWindow, mvarProgram.MainWindow.DockingManager.Documents.OfType(Of Form)().Except(mvarOpen))
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>The query's results saved as a static report and opened from the Reports explorer.</summary>
    Private Function OpenReport(Optional ByVal mdx As String = QuantityAndAmountByRegion) As FormQueryStaticReportSingleSource
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, mdx)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Dim name As String = "SR" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            ResultsWindowTests.WaitUntil(Function() results.IsTableDisplayEnabled)
            CType(WorkspaceTests.Member(WorkspaceTests.Member(WorkspaceTests.Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection).Clear()
            StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                                 CType(WorkspaceTests.Member(d, "txtItemName"), TextBox).Text = name
                                                                 CType(WorkspaceTests.Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                 CType(WorkspaceTests.Member(d, "ButtonOk"), Button).PerformClick()
                                                             End Sub, Sub() PrintTests.Run(WorkspaceTests.Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "OnLabelCreateStaticReport", Nothing, EventArgs.Empty))
        Finally
            results.Close()
        End Try
        mvarName = name
        Return Execute()
    End Function

    ''' <summary>The report run from the Reports explorer.</summary>
    Private Function Execute() As FormQueryStaticReportSingleSource
        PrintTests.Run(WorkspaceTests.Member(WorkspaceTests.Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl"), "ExecuteItem", mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName))
        mvarReport = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of Form)().Except(mvarOpen).OfType(Of FormQueryStaticReportSingleSource)().Last()
        mvarReport.Activate()
        Application.DoEvents()
        Return mvarReport
    End Function

    ''' <summary>
    ''' The Minigraph tab is offered on the report, and its galleries draw Amount as bars and
    ''' Quantity as a line merged over each row, from the report's saved values.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_OnAStaticReport_AreOfferedAndDrawnFromItsValues()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu_Static()
        Assert.True(CType(WorkspaceTests.Member(MyMain, "RTMeasures"), C1.Win.C1Ribbon.RibbonTab).Visible, "Minigraph tab")
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Amount]").Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 1
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Quantity]").Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 4
        Application.DoEvents()

        Dim table = report.CubePlayerResultsTableSource
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryControl
        Dim graphs As List(Of GarroTix.MiniGraph.IGraphRenderer) = (From r In Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed)
                                                                   From c In Enumerable.Range(0, grid.Cols.Count)
                                                                   Select table.MiniGraph.GetRenderer(r, c)).Where(Function(g) g IsNot Nothing).Distinct().ToList()
        Dim bars = graphs.Where(Function(g) g.Configuration.GetValue(Of String)("measure") = "[Measures].[Amount]").ToList()
        Dim lines = graphs.Where(Function(g) g.Configuration.GetValue(Of String)("measure") = "[Measures].[Quantity]").ToList()
        ' All and the four regions, one bar and one line each, of the row's own values.
        Assert.Equal(5, bars.Count)
        Assert.Equal(5, lines.Count)
        Assert.All(bars, Sub(g) Assert.Equal(C1.Win.C1Chart.Chart2DTypeEnum.Bar, Chart(g)))
        Assert.All(lines, Sub(g) Assert.Equal(C1.Win.C1Chart.Chart2DTypeEnum.XYPlot, Chart(g)))
        Assert.Equal({2318.0, 576, 589, 577, 576}, lines.Select(Function(g) g.Configuration.ValuesY(0, 0)).OrderByDescending(Function(v) v = 2318.0).ToArray())
    End Sub

    ''' <summary>
    ''' Range Analysis... of the report counts its rows in the default ranges (North, South, East
    ''' and West in the first, All in the fourth), and in a range the user adds.
    ''' </summary>
    <Fact>
    Public Sub RangeAnalysis_OfAStaticReport_CountsItsRowsInEachRange()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        Dim view As New FormRangeAnalysisViewStatic(report.CubePlayerResultsTableSource)
        view.Show(mvarProgram.MainWindow)
        Try
            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            Dim button As Func(Of String, ToolStripItem) = Function(id) RangeAnalysisTests.AllToolStripItems(view).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = id)
            Dim counts As Func(Of Integer()) = Function()
                                                   button("RBRun").PerformClick()
                                                   Return view.RangeMeasureStatic.RangesStatic.Cast(Of RangeStatic)().Select(Function(r) r.RangeRowsStatic.Count).ToArray()
                                               End Function
            Assert.Equal({4, 0, 0, 1}, counts())
            ' A fifth range from the last one's end to the largest value takes no row: All stays in the fourth.
            button("RBAddRange").PerformClick()
            Assert.Equal({4, 0, 0, 1, 0}, counts())
        Finally
            view.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A run of the report's range analysis with no measure chosen fails while styling the results
    ''' grid: the error is shown and the grid is drawn again (it stayed undrawn, the error dropped).
    ''' </summary>
    <Fact>
    Public Sub RangeAnalysis_RunThatFailsWhileStyling_ShowsTheErrorAndKeepsTheGridDrawn()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        Dim view As New FormRangeAnalysisViewStatic(report.CubePlayerResultsTableSource)
        view.Show(mvarProgram.MainWindow)
        Try
            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            CType(WorkspaceTests.Member(view, "RMSelectedMeasure"), C1.Win.C1Ribbon.RibbonMenu).Tag = Nothing
            Dim shown As Integer = 0
            Dim answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                            shown += 1
                                            f.Close()
                                        Next
                                    End Sub
            answer.Start()
            Try
                RangeAnalysisTests.AllToolStripItems(view).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = "RBRun").PerformClick()
            Finally
                answer.Stop()
            End Try
            Assert.Equal(1, shown)
            Assert.True(CType(WorkspaceTests.Member(view, "GridQueryResults"), C1.Win.C1FlexGrid.C1FlexGrid).Redraw)
        Finally
            view.Close()
        End Try
    End Sub

    ''' <summary>
    ''' ABC+ Analysis... of the report names each of its cells by its row's member (All and the
    ''' four regions), not by the member's level.
    ''' </summary>
    <Fact>
    Public Sub AbcAnalysis_OfAStaticReport_NamesEachCellByItsMember()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        Dim view As New StaticFormABCAnalysisView(report.CubePlayerResultsTableSource)
        view.Show(mvarProgram.MainWindow)
        Try
            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            Assert.Equal({"All", "East", "North", "South", "West"}, view.StaticABCAnalysisMeasure.StaticABCAnalysisCells.Select(Function(c) c.Caption).OrderBy(Function(c) c).ToArray())
        Finally
            view.Close()
        End Try
    End Sub

    ''' <summary>
    ''' ABC+ Analysis... of the report: a four-segment simulation applied to Quantity is shown again
    ''' in the simulation panel when Quantity is chosen again after Amount (it showed the three
    ''' default segments instead).
    ''' </summary>
    <Fact>
    Public Sub AbcAnalysis_AppliedSimulation_IsShownAgainWhenItsMeasureIsChosenAgain()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        Dim view As New StaticFormABCAnalysisView(report.CubePlayerResultsTableSource)
        view.Show(mvarProgram.MainWindow)
        Try
            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            Dim panel As Func(Of String, Object) = Function(name) WorkspaceTests.Member(WorkspaceTests.Member(view, "StaticSimulationSource"), name)
            Dim choose As Action(Of String) = Sub(caption) RangeAnalysisTests.AllToolStripItems(view).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonButton AndAlso TypeOf CType(t.Tag, C1.Win.C1Ribbon.RibbonButton).Tag Is StaticABCAnalysisMeasure AndAlso t.Text = caption).PerformClick()
            CType(panel("cboSimulation"), ComboBox).SelectedIndex = 1
            For Each field As String In {"A", "B", "C", "D"}
                CType(panel("NUDMembers" & field), NumericUpDown).Value = 25
                CType(panel("NUDSum" & field), NumericUpDown).Value = 25
            Next
            Dim apply As Button = CType(panel("ButtonApply"), Button)
            Assert.True(apply.Enabled)
            GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(apply, {EventArgs.Empty})
            choose("Amount")
            choose("Quantity")
            Assert.Equal(1, CType(panel("cboSimulation"), ComboBox).SelectedIndex)
            Assert.Equal({25D, 25D, 25D, 25D}, {"A", "B", "C", "D"}.Select(Function(f) CType(panel("NUDMembers" & f), NumericUpDown).Value).ToArray())
            Assert.True(CType(panel("ButtonApply"), Button).Enabled)
        Finally
            view.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Distribution Analysis... of the report names each cell of its ranges by its region (the
    ''' member's caption, as the range grid and the chart labels show it), not by the level.
    ''' </summary>
    <Fact>
    Public Sub DistributionAnalysis_OfAStaticReport_NamesEachCellByItsMember()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        Dim view As New CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticFormDistributionAnalysisView(report.CubePlayerResultsTableSource)
        view.Show(mvarProgram.MainWindow)
        Try
            GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            Dim names As String() = view.StaticDistributionMeasure.StaticRanges.Cast(Of CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticDistributionRange)().SelectMany(Function(r) r.StaticCells).Select(Function(c) c.Caption).ToArray()
            Assert.Equal(5, names.Distinct().Count())
            Assert.Contains("North", names)
        Finally
            view.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Format > Colors on a row header of the report (its own header menu), condition 1 and a
    ''' yellow back colour: the row's cells are painted yellow, the others not, and the grid is
    ''' drawn again after the dialog's Accept.
    ''' </summary>
    <Fact>
    Public Sub FormatColors_OnARowHeader_PaintsTheRowAndKeepsTheGridDrawn()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = ColorNorth(OpenReport()).CubePlayerResultsTableSource.GridQueryControl
        Assert.True(grid.Redraw, "grid drawn")
        Assert.Equal({True, False}, {"North", "South"}.Select(Function(m) RowPainted(grid, m)))
    End Sub

    ''' <summary>
    ''' The colour is painted again when the report is closed at once and opened from the Reports
    ''' explorer (the report's SetValue kept the rule in memory only, and the reopened report read its
    ''' file), after Display > Simple, and when it is closed and opened again (its displays passed the
    ''' report's plain mode, which the results mode switch had no case for, so nothing finalized the grid).
    ''' </summary>
    <Fact>
    Public Sub FormatColors_OnARowHeader_ArePaintedAgainAfterADisplaySwitchAndReopening()
        Dim report As FormQueryStaticReportSingleSource = ColorNorth(OpenReport())
        Dim grid As Func(Of C1.Win.C1FlexGrid.C1FlexGrid) = Function() report.CubePlayerResultsTableSource.GridQueryControl
        report.Close()
        report = Execute()
        Assert.True(RowPainted(grid(), "North") AndAlso Not RowPainted(grid(), "South"), "closed at once and reopened")
        PrintTests.Run(mvarProgram.MainWindow, "OnMenuTableDisplaySimple", Nothing, EventArgs.Empty)
        Assert.True(RowPainted(grid(), "North") AndAlso Not RowPainted(grid(), "South"), "Simple")
        report.Close()
        report = Execute()
        Assert.True(RowPainted(grid(), "North") AndAlso Not RowPainted(grid(), "South"), "reopened")
    End Sub

    ''' <summary>
    ''' With North's row coloured, the header menu of the last region's row, opened by a right click,
    ''' offers Format > Colors > Clear > Clear row colors, as a row header's menu does.
    ''' </summary>
    <Fact>
    Public Sub FormatColors_OnTheLastRowHeader_OfferToClearTheRowColors()
        Dim table = ColorNorth(OpenReport()).CubePlayerResultsTableSource
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
        Dim MyLast As Integer = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).Last(Function(r) TypeOf grid.GetUserData(r, 0) Is QueryStaticReportMember)
        Dim MyCell As Rectangle = grid.GetCellRect(MyLast, 0)
        Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
        GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
        Dim MyMenu = CType(WorkspaceTests.Member(table, "PopupMenu"), ContextMenuStrip)
        MyMenu.Close()
        Dim Format = MyMenu.Items.OfType(Of ToolStripMenuItem)().First(Function(t) t.Text = "Format")
        Dim Clear = Format.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(t) t.Text = "Colors").DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(t) t.Text.StartsWith("Clear"))
        Assert.Contains("... Clear row colors", Clear.DropDownItems.OfType(Of ToolStripMenuItem)().Select(Function(t) t.Text))
    End Sub

    ''' <summary>
    ''' Show As > Normal, clicked in the ribbon, draws the report's values formatted as when it was
    ''' opened (221,655.00, not the bare cellset's 221655), also chosen again, after Percent In
    ''' Series (which the report draws as Normal) and after Display > Simple; Normal alone is checked,
    ''' also when the report opens.
    ''' </summary>
    <Fact>
    Public Sub ShowAsNormal_DrawsTheFormattedValues_AndIsCheckedAlone()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        CType(WorkspaceTests.Member(mvarProgram.MainWindow, "RTTable"), C1.Win.C1Ribbon.RibbonTab).Selected = True
        Dim views As List(Of ToolStripItem) = RangeAnalysisTests.AllToolStripItems(mvarProgram.MainWindow).Where(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem).ToList()
        Dim ShowAs As C1.Win.C1Ribbon.RibbonMenu = CType(WorkspaceTests.Member(mvarProgram.MainWindow, "ToolButtonTableShowAs"), C1.Win.C1Ribbon.RibbonMenu)
        For Each MyCommand As String In {"", "MenuTableResultsDisplayQueryResults", "MenuTableResultsDisplayQueryResults", "MenuTableResultsDisplayPercentSeries", "MenuTableDisplaySimple"}
            If MyCommand <> "" Then views.First(Function(t) CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = MyCommand).PerformClick()
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = report.CubePlayerResultsTableSource.GridQueryControl
            Assert.Equal("221,655.00", grid.GetDataDisplay(RowOf(grid, "North"), grid.Cols.Count - 1))
            Assert.Equal({"MenuTableResultsDisplayQueryResults"}, ShowAs.Items.OfType(Of C1.Win.C1Ribbon.RibbonToggleButton)().Where(Function(b) b.Pressed).Select(Function(b) b.ID))
        Next
    End Sub

    ''' <summary>
    ''' Show As > SubTotals, clicked in the ribbon, draws the values formatted (the Normal view the
    ''' report draws it as, not the 221655.00 it drew over the grid without redrawing the cellset),
    ''' in the simple and partial displays, and again after Normal.
    ''' </summary>
    <Fact>
    Public Sub ShowAsSubTotals_DrawsTheFormattedValues()
        Dim report As FormQueryStaticReportSingleSource = OpenReport()
        CType(WorkspaceTests.Member(mvarProgram.MainWindow, "RTTable"), C1.Win.C1Ribbon.RibbonTab).Selected = True
        Dim views As List(Of ToolStripItem) = RangeAnalysisTests.AllToolStripItems(mvarProgram.MainWindow).Where(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem).ToList()
        For Each MyCommand As String In {"MenuTableDisplaySimple", "MenuTableResultsDisplayNormalSubTotal", "MenuTableDisplayPartial", "MenuTableResultsDisplayNormalSubTotal", "MenuTableResultsDisplayQueryResults", "MenuTableResultsDisplayNormalSubTotal"}
            views.First(Function(t) CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = MyCommand).PerformClick()
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = report.CubePlayerResultsTableSource.GridQueryControl
            Assert.Equal("221,655.00", grid.GetDataDisplay(RowOf(grid, "North"), grid.Cols.Count - 1))
        Next
    End Sub

    ''' <summary>The report's North row given a yellow back by its header menu's Format > Colors, condition 1.</summary>
    Private Function ColorNorth(ByVal report As FormQueryStaticReportSingleSource) As FormQueryStaticReportSingleSource
        Dim table = report.CubePlayerResultsTableSource
        Dim north As Object = table.GridQueryControl.GetUserData(RowOf(table.GridQueryControl, "North"), 0)
        Dim colors = CType(PrintTests.Run(table, "menuColorsMenuItem", north, True, True, True), ToolStripMenuItem)
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectColor)(Sub(d)
                                                                                                 d.CellBackColor = Color.Yellow
                                                                                                 CType(WorkspaceTests.Member(d, "TextBoxCondition"), ComboBox).SelectedIndex = 0
                                                                                                 CType(WorkspaceTests.Member(d, "ButtonOk"), Button).PerformClick()
                                                                                             End Sub, Sub() colors.DropDownItems(0).PerformClick())
        Return report
    End Function

    Private Shared Function RowOf(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal caption As String) As Integer
        Return Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).First(Function(r) TypeOf grid.GetUserData(r, 0) Is QueryStaticReportMember AndAlso CType(grid.GetUserData(r, 0), QueryStaticReportMember).MemberCaption = caption)
    End Function

    Private Shared Function RowPainted(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal caption As String) As Boolean
        Return grid.GetCellStyle(RowOf(grid, caption), grid.Cols.Count - 1).BackColor.ToArgb() = Color.Yellow.ToArgb()
    End Function

    ''' <summary>The kind of chart a mini graph draws in its cell.</summary>
    Private Shared Function Chart(ByVal MyGraph As GarroTix.MiniGraph.IGraphRenderer) As C1.Win.C1Chart.Chart2DTypeEnum
        Return CType(MyGraph.GetGraphControl(New Rectangle(0, 0, 80, 20)), C1.Win.C1Chart.C1Chart).ChartGroups(0).ChartType
    End Function

    ''' <summary>
    ''' A report of Quantity by region on the columns: Hide on North's header menu, then on East's,
    ''' then Unhide on South's with South and East selected: East is shown again and stays shown
    ''' when Display > Simple draws the report anew, while North stays hidden.
    ''' </summary>
    <Fact>
    Public Sub HideColumns_UnhideOfTheSecond_LeavesTheFirstHiddenAfterARedraw()
        Dim table = CType(OpenReport("SELECT {[Region].[Region].Members} * {[Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]").CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource)
        Dim grid As Func(Of C1.Win.C1FlexGrid.C1FlexGrid) = Function() table.GridQueryControl
        ' All, North, South, East and West.
        Dim north As Integer = grid().Cols.Fixed + 1
        Dim south As Integer = north + 1
        Dim east As Integer = north + 2
        Dim shown As Func(Of Boolean()) = Function() {grid().Cols(north).Visible, grid().Cols(south).Visible, grid().Cols(east).Visible}
        ' The column the header menu was opened on, as the grid's right click notes it, and the selection.
        Dim onColumn = Sub(col As Integer, last As Integer)
                           GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource).GetField("mvarMouseCol", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(table, col)
                           grid().Select(grid().Rows.Fixed, col, grid().Rows.Fixed, last)
                       End Sub
        onColumn(north, north)
        table.OnHideColumn(Nothing, EventArgs.Empty)
        onColumn(east, east)
        table.OnHideColumn(Nothing, EventArgs.Empty)
        Assert.Equal({False, True, False}, shown())
        onColumn(south, east)
        table.OnUnHideColumn(Nothing, EventArgs.Empty)
        Assert.Equal({False, True, True}, shown())

        CType(WorkspaceTests.Member(mvarProgram.MainWindow, "RTTable"), C1.Win.C1Ribbon.RibbonTab).Selected = True
        RangeAnalysisTests.AllToolStripItems(mvarProgram.MainWindow).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = "MenuTableDisplaySimple").PerformClick()
        Assert.Equal({False, True, True}, shown())
    End Sub

End Class
