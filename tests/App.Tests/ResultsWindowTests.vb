Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The results and designer windows in the main window, opened and run as the program opens and
''' runs them (the MDX editor's Run: FormMain.RunItem; a designer: FormMain.ViewItem and the cube
''' browser's items), over one solution on the stand-in's connection.
''' </summary>
<Collection("Program")>
Public Class ResultsWindowTests
    Implements IClassFixture(Of OlapServerFixture)

    Friend Const CategoriesByMeasures As String = "SELECT {[Measures].[Amount], [Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]"
    Private Shared ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private Shared mvarSolution As Solution
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
    End Sub

    ''' <summary>The solution (made once, its connection registered once) and a query editor of it.</summary>
    Private Function NewEditor(ByVal mdx As String) As QueryEditor
        If mvarSolution Is Nothing Then
            Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
            Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
            Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, mdx)
            mvarSolution = editor.Solution
            Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
            Return editor
        End If
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Query" & Guid.NewGuid().ToString("N") & ".mdx")
        File.WriteAllText(MyMdxFile, mdx, Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = mvarSolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = mvarSolution.ServerName
        MyTemp.DatabaseName = mvarSolution.DatabaseName
        MyTemp.CubeName = mvarSolution.CubeName
        Dim MyEditor As QueryEditor = mvarSolution.AddManager4Query(MyTemp)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyEditor.Cube))
        Return MyEditor
    End Function

    ''' <summary>An empty designer of the solution, as the workspace explorer writes and registers one.</summary>
    Private Function NewDesigner() As QueryDesigner
        If mvarSolution Is Nothing Then NewEditor(CategoriesByMeasures)
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout" & Guid.NewGuid().ToString("N") & ".designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", mvarSolution.ServerName))
        Dim MyDesigner As New QueryDesigner(mvarSolution, MyFile)
        Assert.True(mvarSolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    ''' <summary>The main window's own (Friend) command, called as its menus call it.</summary>
    Private Sub Run(ByVal name As String, ParamArray args As Object())
        Dim MyMethod As MethodInfo = GetType(FormMain).GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length AndAlso (args.Length = 0 OrElse m.GetParameters()(0).ParameterType.GetElementType() Is args(0).GetType() OrElse m.GetParameters()(0).ParameterType Is args(0).GetType()))
        MyMethod.Invoke(mvarProgram.MainWindow, args)
    End Sub

    ''' <summary>A ribbon command of the main window.</summary>
    Private Function Ribbon(ByVal name As String) As C1.Win.C1Ribbon.RibbonItem
        Return CType(GetType(FormMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow, Nothing), C1.Win.C1Ribbon.RibbonItem)
    End Function

    ''' <summary>A member of the program's own (Friend) surface, read as its code reads it.</summary>
    Private Shared Function Member(ByVal owner As Object, ByVal name As String) As Object
        Dim MyType As Type = owner.GetType()
        Do
            Dim MyProperty As PropertyInfo = MyType.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If MyProperty IsNot Nothing Then Return MyProperty.GetValue(owner, Nothing)
            Dim MyField As FieldInfo = MyType.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If MyField IsNot Nothing Then Return MyField.GetValue(owner)
            MyType = MyType.BaseType
        Loop
    End Function

    ''' <summary>The main window's ribbon command clicked, as its button in the ribbon is.</summary>
    Private Sub Click(ByVal name As String)
        Click(Ribbon(name), name)
    End Sub

    Friend Shared Sub Click(ByVal MyItem As C1.Win.C1Ribbon.RibbonItem, ByVal name As String)
        Dim MyClick As [Delegate] = CType(GetType(C1.Win.C1Ribbon.RibbonButton).GetField("Click", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(MyItem), [Delegate])
        Assert.True(MyItem.Enabled AndAlso MyClick IsNot Nothing, name)
        MyClick.DynamicInvoke(MyItem, EventArgs.Empty)
    End Sub

    Private Shared Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>The grid's shown text, row by row, cells joined with "|", the "· " of member captions left out.</summary>
    Private Shared Function Shown(ByVal table As CubePlayerTableSource) As String()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
        Return Enumerable.Range(0, grid.Rows.Count).Where(Function(r) grid.Rows(r).Visible).Select(Function(r) String.Join("|", Enumerable.Range(0, grid.Cols.Count).Where(Function(c) grid.Cols(c).Visible).Select(Function(c) Convert.ToString(grid(r, c)).TrimStart("·"c, " "c)))).ToArray()
    End Function

    ''' <summary>A results window of the MDX editor's Run over the query, its result shown.</summary>
    Private Function RunEditor(ByVal mdx As String, ByVal rows As Integer) As FormQueryResultsSource
        mvarProgram.MainWindow.Show()
        Run("RunItem", NewEditor(mdx))
        Dim results As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        WaitForResult(TableOf(results), rows)
        Return results
    End Function

    ''' <summary>The table of a results or designer window.</summary>
    Private Shared Function TableOf(ByVal window As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As CubePlayerResultsTableSource
        Return window.CubePlayerResultsTableSource
    End Function

    ''' <summary>The right button pressed and released over a cell of the table: its popup menu built, then closed.</summary>
    Friend Shared Function RightClickCell(ByVal table As CubePlayerResultsTableSource, ByVal row As Integer, ByVal col As Integer) As ContextMenuStrip
        Dim MyCell As Rectangle = table.GridQueryResults.GetCellRect(row, col)
        Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
        GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table.GridQueryResults, {MyArgs})
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table.GridQueryResults, {MyArgs})
        Dim MyMenu = CType(Member(table, "PopupMenu"), ContextMenuStrip)
        MyMenu.Close()
        Return MyMenu
    End Function

    ''' <summary>
    ''' A header cell's Isolate > its member (the table's own popup menu), until the table shows the
    ''' rows expected below its title row; a box (a fault) is answered so that the test does not wait on it.
    ''' </summary>
    Private Shared Sub IsolateHeader(ByVal table As CubePlayerResultsTableSource, ByVal row As Integer, ByVal col As Integer, ByVal ParamArray shownRows As String())
        RightClickCell(table, row, col)
        ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub()
                                                          CType(Member(table, "menuIsolate"), ToolStripMenuItem).DropDownItems(0).PerformClick()
                                                          WaitUntil(Function() Shown(table).Skip(1).SequenceEqual(shownRows))
                                                      End Sub)
        Assert.Equal(shownRows, Shown(table).Skip(1))
    End Sub

    ''' <summary>Table > More > Define Exceptions: the measure of the dialog's list row enabled, with its minimum and maximum.</summary>
    Private Sub DefineExceptions(ByVal row As Integer, ByVal minimum As String, ByVal maximum As String)
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefineExceptions)(
            Sub(f)
                Dim MyList As C1.Win.C1FlexGrid.C1FlexGrid = CType(f.Controls.Find("C1FlexSubstitutionList", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                MyList.Row = row
                MyList(row, 5) = True
                f.GetType().GetMethod("CheckValues", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, Nothing)
                f.Controls.Find("C1MinimumValue", True)(0).Text = minimum
                f.Controls.Find("C1MaximumValue", True)(0).Text = maximum
                CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
            End Sub, Sub() Click("RBAnalysisExceptions"))
    End Sub

    ''' <summary>The window's message loop, until its table's query (run on a worker thread) shows its rows.</summary>
    Private Shared Sub WaitForResult(ByVal table As CubePlayerTableSource, ByVal rows As Integer)
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While (table.CPAsynQuery Is Nothing OrElse table.CPAsynQuery.IsBusy OrElse table.GridQueryResults.Rows.Count <> rows) AndAlso MyWait.Elapsed.TotalSeconds < 20
        Application.DoEvents()
        Assert.Equal(rows, table.GridQueryResults.Rows.Count)
    End Sub

    ''' <summary>
    ''' After a query has run, from the MDX editor's Run and from a designer, the commands that need a
    ''' result are enabled for the window showing it: the menus are refreshed when its table is shown.
    ''' </summary>
    <Fact>
    Public Sub QueryRun_EnablesTheCommandsThatNeedAResult()
        Dim MyCommands As String() = {"MenuFilePrint", "MenuGraph2DDisplay", "MenuTableDisplayFull", "MenuTableResultsDisplayAverage", "MenuEditCopyGridToClipboard", "MenuAddtoDocumentGenerator"}
        Dim editor As QueryEditor = NewEditor(CategoriesByMeasures)
        ' The main window shown, as Sub Main shows it: its documents' tables take their results on its message loop.
        mvarProgram.MainWindow.Show()
        Run("RunItem", editor)
        Dim results As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Try
            WaitForResult(TableOf(results), 4)
            Assert.All(MyCommands, Sub(c) Assert.True(Ribbon(c).Enabled, c))
        Finally
            results.Close()
        End Try

        Dim MyDesigner As QueryDesigner = NewDesigner()
        Run("ViewItem", MyDesigner)
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Try
            Assert.All(MyCommands, Sub(c) Assert.False(Ribbon(c).Enabled, c))
            ' As the cube browser hands its items on: measures, then a level on rows; the designer runs its query.
            designer.MeasureDataSource.DropItemOnListView(MyDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
            WaitForResult(TableOf(designer), 2)
            designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            WaitForResult(TableOf(designer), 4)
            Assert.All(MyCommands, Sub(c) Assert.True(Ribbon(c).Enabled, c))
        Finally
            designer.Close()
        End Try
    End Sub
    ''' <summary>The window's message loop until the condition holds (at most 20 s).</summary>
    Friend Shared Sub WaitUntil(ByVal condition As Func(Of Boolean))
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do Until condition() OrElse MyWait.Elapsed.TotalSeconds > 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A designer window (FormMain.ViewItem) given Amount, then the categories on rows, as the cube
    ''' browser hands them on; its query shown each time.
    ''' </summary>
    Private Function ShowDesigner() As FormQueryDesignerSource
        mvarProgram.MainWindow.Show()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Run("ViewItem", MyDesigner)
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        designer.MeasureDataSource.DropItemOnListView(MyDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        WaitForResult(TableOf(designer), 2)
        designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
        WaitForResult(TableOf(designer), 4)
        Return designer
    End Function

    ''' <summary>
    ''' The Table > Display commands change the shown result's display (simple: captions without the
    ''' level mark; full: hierarchy, level and member captions; partial, the default, again), the values staying under their headers; Show As >
    ''' Average adds the row of each measure's average and is shown pressed; SubTotals adds the sum row.
    ''' </summary>
    <Fact>
    Public Sub TableCommands_ChangeTheDisplayWithTheRightValues()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Dim MyValues As String() = {"Product.Product|Amount|Quantity", "Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}
        Try
            Assert.Equal(MyValues, Shown(table))
            Click("MenuTableDisplaySimple")
            Assert.Equal("Bikes", table.GridQueryResults(1, 0))
            Assert.Equal(MyValues, Shown(table))
            Click("MenuTableDisplayPartial")
            Assert.StartsWith("·", CStr(table.GridQueryResults(1, 0)))
            Assert.Equal(MyValues, Shown(table))
            ' Full: each hierarchy's caption above its level and members.
            Click("MenuTableDisplayFull")
            Assert.Equal({"Product|Measures|Measures", "Category|Amount|Quantity", "Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Shown(table))
            Click("MenuTableDisplayPartial")
            Assert.Equal(MyValues, Shown(table))

            Click("MenuTableResultsDisplayAverage")
            Dim MyAverage As String() = Shown(table).Last().Split("|"c)
            Assert.Equal((863600 + 26450 + 15445) / 3.0, Double.Parse(MyAverage(1), Globalization.CultureInfo.InvariantCulture), 3)
            Assert.Equal((785 + 760 + 773) / 3.0, Double.Parse(MyAverage(2), Globalization.CultureInfo.InvariantCulture), 3)
            Assert.True(CBool(CObj(Ribbon("MenuTableResultsDisplayAverage")).Pressed))
            ' Subtotals, on an editor's result too, add the sum row; Normal shows the result again.
            Click("MenuTableResultsDisplayNormalSubTotal")
            Assert.EndsWith("|905495|2318", Shown(table).Last())
            Assert.False(CBool(CObj(Ribbon("MenuTableResultsDisplayAverage")).Pressed))
            Click("MenuTableResultsDisplayQueryResults")
            Assert.Equal(MyValues, Shown(table))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Show As over Quantity by categories and regions: sums on the right, the percent of the set
    ''' with its totals, and sums on both sides, drawn again when the table is shown simple.
    ''' </summary>
    <Fact>
    Public Sub ShowAs_SumsAndPercentsHaveTheRightValues()
        Dim results As FormQueryResultsSource = RunEditor("SELECT {[Region].[Region].[Region].Members} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales] WHERE [Measures].[Quantity]", 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
        Try
            ' Quantity per category (rows) and region (columns), as the cube's facts give it.
            Dim MyCells As Double(,) = {{192, 198, 197, 198}, {183, 193, 189, 195}, {201, 198, 191, 183}}
            Click("MenuTableResultsDisplaySumsRight")
            For r As Integer = 0 To 2
                Assert.Equal(Enumerable.Range(0, 4).Sum(Function(c) MyCells(r, c)), CDbl(grid(1 + r, 5)), 2)
            Next
            Click("MenuTableResultsDisplayPercentSet")
            For r As Integer = 0 To 2
                For c As Integer = 0 To 3
                    Assert.Equal(MyCells(r, c) / 2318, CDbl(grid(1 + r, 1 + c)), 6)
                Next
            Next
            Assert.Equal(1.0, CDbl(grid(4, 5)), 6)
            Click("MenuTableResultsDisplaySumsBoth")
            Assert.Equal(2318.0, CDbl(grid(4, 5)), 2)
            Click("MenuTableDisplaySimple")
            Assert.Equal(New Integer() {5, 6}, New Integer() {grid.Rows.Count, grid.Cols.Count})
            Assert.Equal(2318.0, CDbl(grid(4, 5)), 2)
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Show As > Sums > Right in the partial display, the measures on columns beside the regions: one
    ''' sum column per measure, each category's total over the regions, as the full display adds them.
    ''' </summary>
    <Fact>
    Public Sub ShowAs_SumsRight_InThePartialDisplay_AddEachMeasuresTotal()
        Dim results As FormQueryResultsSource = RunEditor("SELECT {[Region].[Region].[Region].Members} * {[Measures].[Quantity], [Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]", 5)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TableOf(results).GridQueryResults
        Try
            Click("MenuTableResultsDisplaySumsRight")
            Assert.Equal(11, grid.Cols.Count)
            Assert.Equal({785.0, 863600.0}, {CDbl(grid(2, 9)), CDbl(grid(2, 10))})
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>Show As > SubTotals in the full display adds the total row, as in the partial one.</summary>
    <Fact>
    Public Sub FullDisplay_SubTotals_AddTheTotalRow()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Click("MenuTableDisplayFull")
            Click("MenuTableResultsDisplayNormalSubTotal")
            Assert.EndsWith("|905495|2318", Shown(table).Last())
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A right click on a row member of the shown result opens the table's menu; its drill down on
    ''' the member (removing it, keeping the others) runs the query again with the member's
    ''' children in its place, and a drill up on one of the children brings their parent back.
    ''' </summary>
    <Fact>
    Public Sub RightClickOnAMember_DrillsDownAndUp()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            ' The pointer over the caption of a row, the right button released there.
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
            Dim RightClick As Action(Of Integer) = Sub(row)
                                                       Dim MyCell As Rectangle = grid.GetCellRect(row, 0)
                                                       Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
                                                       GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
                                                       GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
                                                       CType(Member(table, "PopupMenu"), ContextMenuStrip).Close()
                                                   End Sub
            RightClick(1)
            ' Drill down member, removing the parent: "(-) - Bikes".
            Dim MyItems As New List(Of ToolStripItem)
            Dim MyAdd As Action(Of ToolStripItemCollection) = Nothing
            MyAdd = Sub(items)
                        For Each item As ToolStripItem In items
                            MyItems.Add(item)
                            If TypeOf item Is ToolStripDropDownItem Then MyAdd(CType(item, ToolStripDropDownItem).DropDownItems)
                        Next
                    End Sub
            MyAdd(CType(Member(table, "menuInternalDrillDownMember"), ToolStripMenuItem).DropDownItems)
            MyItems.First(Function(i) i.Text = "(-) - Bikes").PerformClick()
            WaitUntil(Function() Shown(table).Contains("Mountain Bike|392,000.00|392"))
            Assert.Equal({"Mountain Bike|392,000.00|392", "Road Bike|471,600.00|393", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Shown(table).Skip(1).Where(Function(r) Not r.StartsWith("Kids Bike")))
            ' Drill up on Mountain Bike: Bikes in place of its products.
            RightClick(1)
            CType(Member(table, "menuInternalDrillUpMember"), ToolStripMenuItem).PerformClick()
            WaitUntil(Function() Shown(table).Contains("Bikes|863,600.00|785"))
            Assert.Equal({"Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Shown(table).Skip(1))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In the full display a right click on a cell offers Drill Through; it opens the fact rows
    ''' under the cell, whose amounts add up to the cell's value, each row with its region.
    ''' </summary>
    <Fact>
    Public Sub FullDisplay_RightClickOnACell_DrillsThrough()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Dim MyDrill As FormQueryDrillThrough = Nothing
        Try
            Click("MenuTableDisplayFull")
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
            Dim MyRow As Integer = Enumerable.Range(0, grid.Rows.Count).First(Function(r) Convert.ToString(grid(r, 1)) = "Bikes")
            Dim MyCell As Rectangle = grid.GetCellRect(MyRow, 2)
            Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
            GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
            GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
            Dim MyMenu As ContextMenuStrip = CType(Member(table, "PopupMenu"), ContextMenuStrip)
            MyMenu.Close()
            MyMenu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Name = "Drill Through...").PerformClick()
            WaitUntil(Function() TypeOf mvarProgram.MainWindow.DockingManager.ActiveDocument Is FormQueryDrillThrough)
            MyDrill = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDrillThrough)
            Dim MyFacts As C1.Win.C1FlexGrid.C1FlexGrid = CType(Member(MyDrill.ControlDrillThrough, "GridQueryResults"), C1.Win.C1FlexGrid.C1FlexGrid)
            Dim MyColumn As Func(Of String, Integer) = Function(name) Enumerable.Range(0, MyFacts.Cols.Count).First(Function(c) Convert.ToString(MyFacts(0, c)) = name)
            Dim MyRows As IEnumerable(Of Integer) = Enumerable.Range(1, MyFacts.Rows.Count - 1).Where(Function(r) MyFacts(r, MyColumn("[Sales].[Amount]")) IsNot Nothing)
            Assert.Equal(863600.0, MyRows.Sum(Function(r) CDbl(MyFacts(r, MyColumn("[Sales].[Amount]")))), 2)
            Assert.All(MyRows, Sub(r) Assert.Contains(Convert.ToString(MyFacts(r, MyColumn("[$Region].[Region]"))), {"North", "South", "East", "West"}))
        Finally
            If MyDrill IsNot Nothing Then MyDrill.Close()
            results.Close()
        End Try
    End Sub

    ''' <summary>Each run of a query is listed in the History panel; running an entry opens its result again.</summary>
    <Fact>
    Public Sub History_ListsEachRunAndReopensOne()
        Dim history As HistoryExplorer = CType(Member(Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "HistoryExplorerControl"), HistoryExplorer)
        Dim list As ListView = CType(Member(history, "ListViewControl"), ListView)
        Dim MyCount As Integer = list.Items.Count
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim again As FormQueryResultsSource = Nothing
        Try
            WaitUntil(Function() list.Items.Count = MyCount + 1)
            ' The window's query run again (its Refresh).
            results.OnRefresh(Nothing, EventArgs.Empty)
            WaitUntil(Function() list.Items.Count = MyCount + 2)
            Assert.Equal(MyCount + 2, list.Items.Count)

            ' The entry run, as its Run menu and a double click run it.
            Dim MyWindows As Object() = mvarProgram.MainWindow.DockingManager.Documents
            ' The stand-in's connection registered in the program, as Add Connection registers it;
            ' the cube opened for the entry asks for its password.
            Dim MyWorkspace As Project = CType(Member(Member(Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "WorkspaceExplorerControl"), "Project"), Project)
            Dim MyError As VirtualErrorInfoBase = Nothing
            MyWorkspace.Client.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyWorkspace.Client.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", mvarSolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
            OlapServerFixture.WithPasswordAnswered(Function() GetType(HistoryExplorer).GetMethod("RunItem", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(history, {list.Items(MyCount).Tag}))
            WaitUntil(Function() mvarProgram.MainWindow.DockingManager.Documents.Except(MyWindows).OfType(Of FormQueryResultsSource).Any())
            again = mvarProgram.MainWindow.DockingManager.Documents.Except(MyWindows).OfType(Of FormQueryResultsSource).First()
            WaitForResult(TableOf(again), 4)
            Assert.Equal({"Product.Product|Amount|Quantity", "Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Shown(TableOf(again)))
        Finally
            If again IsNot Nothing Then again.Close()
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The window of a query's history step (the Workspace's Run in workspace: FormMain.RunItem): its
    ''' row header's Isolate > Clothing is a step of the window's history (Undo comes on), and Undo brings
    ''' the four rows back.
    ''' </summary>
    <Fact>
    Public Sub HistoryStepsWindow_Isolate_IsAStepOfItsHistoryAndIsUndone()
        Dim query As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim editor As QueryEditor = query.CurrentEditor
        Dim stepWindow As FormQueryResultsSource = Nothing
        Try
            WaitUntil(Function() editor.QueryHistories.Count > 0)
            Run("RunItem", editor.QueryHistories(editor.QueryHistories.Count - 1))
            stepWindow = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
            Dim table As CubePlayerResultsTableSource = TableOf(stepWindow)
            WaitForResult(table, 4)
            Dim MyAll As String() = Shown(table)
            IsolateHeader(table, 2, 0, "Clothing|26,450.00|760")
            Click("MenuEditUndo")
            WaitUntil(Function() Shown(table).Length = 4)
            Assert.Equal(MyAll, Shown(table))
        Finally
            If stepWindow IsNot Nothing Then stepWindow.Close()
            query.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A query with a parameter: a row header's Isolate in the parameter's window (its Run) and in
    ''' the query's own window (its Run, where the table hands the command to the window) shows the
    ''' member alone; in the parameter's window it is a step of that window's history.
    ''' </summary>
    <Fact>
    Public Sub QueryWithAParameter_IsolateInItsWindows_ShowsTheMemberAlone()
        Dim editor As QueryEditor = NewEditor(CategoriesByMeasures)
        Dim parameter As New QueryParameter(editor) With {.ItemName = "Category", .MdxCommand = CategoriesByMeasures}
        editor.QueryParameters.Add(parameter)
        mvarProgram.MainWindow.Show()
        For Each MyItem As Object In {parameter, editor}
            Run("RunItem", MyItem)
            Dim window As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
            Try
                Dim table As CubePlayerResultsTableSource = TableOf(window)
                WaitForResult(table, 4)
                IsolateHeader(table, 2, 0, "Clothing|26,450.00|760")
                ' In the parameter's window the Isolate is a step of the window's list, after its run.
                If MyItem Is parameter Then Assert.Equal(2, window.CPInternalQueries.Count)
            Finally
                window.Close()
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Choosing another designer's tab moves the ribbon and the cube explorer to it: the result
    ''' commands follow the designer that shows a result, the explorer shows the active one's cube.
    ''' </summary>
    <Fact>
    Public Sub SwitchingDesigners_MovesTheRibbonAndPanelsToTheActiveOne()
        Dim first As FormQueryDesignerSource = ShowDesigner()
        Run("ViewItem", NewDesigner())
        Dim second As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Try
            first.Activate()
            Application.DoEvents()
            Assert.True(Ribbon("MenuFilePrint").Enabled)
            Assert.NotNull(first.TabDimensionBrowser.Parent)
            Assert.Null(second.TabDimensionBrowser.Parent)
            second.Activate()
            Application.DoEvents()
            Assert.False(Ribbon("MenuFilePrint").Enabled)
            Assert.NotNull(second.TabDimensionBrowser.Parent)
            Assert.Null(first.TabDimensionBrowser.Parent)
            ' A panel another document hid (as a drill-through does) shows again for a designer.
            Dim MyExplorer As GarroTix.DockingManager.DockContent = CType(Member(mvarProgram.MainWindow, "DCCubeExplorer"), GarroTix.DockingManager.DockContent)
            MyExplorer.Hide()
            first.Activate()
            Application.DoEvents()
            Assert.False(MyExplorer.IsHidden)
        Finally
            second.Close()
            first.Close()
        End Try
    End Sub

    ''' <summary>Change Axes on a designer's result: the designer's rows and columns swapped, the values under their headers.</summary>
    <Fact>
    Public Sub ChangeAxes_OnADesignersResult_SwapsRowsAndColumns()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Click("MenuTableChangeAxis")
            WaitForResult(TableOf(designer), 2)
            Assert.Equal({"Measures|Bikes|Clothing|Accessories", "Amount|863,600.00|26,450.00|15,445.00"}, Shown(TableOf(designer)))
        Finally
            designer.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Display 2D Graph on a designer's result: the graph shows one series per category with its
    ''' amount, and the graph commands (its settings among them) follow the graph panel.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_ShowsTheResultAndEnablesItsSettings()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Assert.False(Ribbon("MenuGraph2DSettings").Enabled)
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Dim MySeries As C1.Win.C1Chart.ChartDataSeriesCollection = designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList
            Assert.Equal({"Bikes", "Clothing", "Accessories"}, MySeries.Cast(Of C1.Win.C1Chart.ChartDataSeries).Select(Function(s) s.Label))
            Assert.Equal({863600.0, 26450.0, 15445.0}, MySeries.Cast(Of C1.Win.C1Chart.ChartDataSeries).Select(Function(s) CDbl(s.Y(0))))
            Assert.True(Ribbon("MenuGraph2DSettings").Enabled)
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Display 2D Graph pressed twice more (hidden, then shown again): the new graph keeps its series,
    ''' amounts, chart type and colours.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_HiddenAndShownAgain_KeepsItsSeriesAndStyle()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Dim Drawn As Func(Of IEnumerable(Of String)) = Function() designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().Select(Function(s) String.Join("|", s.Label, CDbl(s.Y(0)), s.LineStyle.Color.ToArgb(), s.FillStyle.Color1.ToArgb(), designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType)).ToList()
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Dim First As IEnumerable(Of String) = Drawn()
            Dim FirstSource As Object = designer.CubePlayerResultsGraph2DSource
            Click("MenuGraph2DDisplay")
            Click("MenuGraph2DDisplay")
            Assert.NotSame(FirstSource, designer.CubePlayerResultsGraph2DSource)
            Assert.Equal(First, Drawn())
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>The static reports open in the main window.</summary>
    Private Function StaticReports() As FormQueryStaticReportSingleSource()
        Return mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormQueryStaticReportSingleSource)().ToArray()
    End Function

    ''' <summary>
    ''' The active designer saved as a static report (Save As > Static Report, then Create Report... on the
    ''' Workspace panel's Reports page), closed, and opened again from the Reports explorer.
    ''' </summary>
    Private Function ReopenedAsStaticReport() As FormQueryStaticReportSingleSource
        Dim MyName As String = "SR" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim MyWorkspace As Object = Member(mvarProgram.MainWindow, "DCWorkspaceExplorer")
        CType(Member(Member(MyWorkspace, "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection).Clear()
        Click("MenuFileSaveAsStaticReport")
        StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                             CType(Member(d, "txtItemName"), TextBox).Text = MyName
                                                             CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                             CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                         End Sub, Sub() PrintTests.Run(MyWorkspace, "OnLabelCreateStaticReport", Nothing, EventArgs.Empty))
        Dim MyClosed As FormQueryStaticReportSingleSource() = StaticReports()
        For Each MyReport As FormQueryStaticReportSingleSource In MyClosed
            MyReport.Close()
        Next
        PrintTests.Run(Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl"), "ExecuteItem", mvarProgram.MainWindow.SolutionClient.StaticReports.Item(MyName))
        Return StaticReports().Except(MyClosed).Single()
    End Function

    ''' <summary>The texts under the points of a graph.</summary>
    Private Shared Function Labels(ByVal MyChart As C1.Win.C1Chart.C1Chart) As String()
        Return MyChart.ChartArea.AxisX.ValueLabels.Cast(Of C1.Win.C1Chart.ValueLabel)().Select(Function(l) l.Text).ToArray()
    End Function

    ''' <summary>
    ''' A designer's graph as stacked bars, saved as a static report and opened again: the report's
    ''' graph draws bars too (a graph type is kept as a number that both graphs read).
    ''' </summary>
    <Fact>
    Public Sub Graph2D_StackedBar_IsABarGraphInItsStaticReport()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Click("ToolButtonGraphStackedBar")
            Assert.Equal(C1.Win.C1Chart.Chart2DTypeEnum.Bar, ReopenedAsStaticReport().CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType)
        Finally
            For Each MyReport As FormQueryStaticReportSingleSource In StaticReports()
                MyReport.Close()
            Next
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A static report's graph names its points as its designer's graph does (North ... West under
    ''' the bars, each report cell handed the members of its row and column), also drawn as lines.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_StaticReport_ShowsTheDesignersCategoryLabels()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitForResult(TableOf(designer), 5)
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso Labels(designer.CubePlayerResultsGraph2DSource.Chart2DControl).Length = 4)
            Click("ToolButtonGraphBar")
            Dim MyLabels As String() = Labels(designer.CubePlayerResultsGraph2DSource.Chart2DControl)
            Assert.Equal({"North", "South", "East", "West"}, MyLabels)
            Dim MyReport As FormQueryStaticReportSingleSource = ReopenedAsStaticReport()
            Assert.Equal(MyLabels, Labels(MyReport.CubePlayerResultsGraph2DSource.Chart2DControl))
            Click("ToolButtonGraphLine")
            Assert.Equal(MyLabels, Labels(MyReport.CubePlayerResultsGraph2DSource.Chart2DControl))
        Finally
            For Each MyReport As FormQueryStaticReportSingleSource In StaticReports()
                MyReport.Close()
            Next
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A static report of a designer with no measure in its data (the cube's default measure, kept on
    ''' the report's measure axis) draws its graph with the designer's values.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_StaticReportOfTheDefaultMeasure_DrawsItsValues()
        mvarProgram.MainWindow.Show()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Run("ViewItem", MyDesigner)
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Dim Values As Func(Of C1.Win.C1Chart.C1Chart, Double()) = Function(c) c.ChartGroups(0).ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().SelectMany(Function(s) Enumerable.Range(0, s.Length).Select(Function(i) CDbl(s.Y(i)))).ToArray()
        Try
            designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            WaitForResult(TableOf(designer), 4)
            designer.ColumnDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitUntil(Function() TableOf(designer).GridQueryResults.Cols.Count = 5)
            WaitForResult(TableOf(designer), 4)
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Click("ToolButtonGraphBar")
            Dim MyValues As Double() = Values(designer.CubePlayerResultsGraph2DSource.Chart2DControl)
            Assert.Contains(211200.0, MyValues)
            Assert.Equal(MyValues, Values(ReopenedAsStaticReport().CubePlayerResultsGraph2DSource.Chart2DControl))
        Finally
            For Each MyReport As FormQueryStaticReportSingleSource In StaticReports()
                MyReport.Close()
            Next
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A static report of a designer's graph of two measures lists them in the ribbon's Selected
    ''' Measure as it opens (each, All and the pair), and Quantity there draws the Quantity values.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_StaticReport_ListsItsMeasuresInTheRibbon()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            designer.MeasureDataSource.DropItemOnListView(designer.QueryDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Quantity]"))
            WaitUntil(Function() TableOf(designer).GridQueryResults.Cols.Count = 3)
            WaitForResult(TableOf(designer), 4)
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitUntil(Function() TableOf(designer).GridQueryResults.Cols.Count = 9)
            WaitForResult(TableOf(designer), 5)
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Dim MyReport As FormQueryStaticReportSingleSource = ReopenedAsStaticReport()
            Dim MyMeasures As C1.Win.C1Ribbon.RibbonItem() = CType(Ribbon("MenuGraph2DSelectedMeasure"), C1.Win.C1Ribbon.RibbonMenu).Items.Cast(Of C1.Win.C1Ribbon.RibbonItem)().ToArray()
            Assert.Equal({"Amount", "Quantity", "All", "P - Amount,Quantity"}, MyMeasures.Select(Function(m) m.Text))
            Click(MyMeasures(1), "Quantity")
            Assert.Equal({192.0, 183.0, 201.0}, MyReport.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().Select(Function(c) CDbl(c.Y(0))))
        Finally
            For Each MyReport As FormQueryStaticReportSingleSource In StaticReports()
                MyReport.Close()
            Next
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A right click on a bar of a designer's graph opens the graph's menu (Graph Type, Exclude,
    ''' Graph Style, Selected Measure); its Exclude > one series leaves the clicked bar's series out.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_RightClickOnABar_OpensTheGraphMenu()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Click("ToolButtonGraphBar")
            Dim graph As CubePlayerResultsGraph2DSource = designer.CubePlayerResultsGraph2DSource
            Dim chart As C1.Win.C1Chart.C1Chart = graph.Chart2DControl
            chart.Refresh()
            Dim MyPlace As Point = PlaceOnSeries(chart, 1)
            GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(chart, {New MouseEventArgs(MouseButtons.Right, 1, MyPlace.X, MyPlace.Y, 0)})
            Dim MyMenu As ContextMenuStrip = CType(Member(graph, "PopupMenu"), ContextMenuStrip)
            Assert.True(MyMenu.Visible)
            MyMenu.Close()
            Assert.Contains(CType(Member(graph, "menuGraphType"), ToolStripItem), MyMenu.Items.Cast(Of ToolStripItem)())
            Assert.Contains(CType(Member(graph, "menuSelectedMeasure"), ToolStripItem), MyMenu.Items.Cast(Of ToolStripItem)())
            CType(Member(graph, "menuGraphExcludeSerie_OneSerie"), ToolStripMenuItem).PerformClick()
            Assert.Equal(C1.Win.C1Chart.SeriesDisplayEnum.Exclude, chart.ChartGroups(0).ChartData.SeriesList(1).Display)
            Assert.Equal(C1.Win.C1Chart.SeriesDisplayEnum.Show, chart.ChartGroups(0).ChartData.SeriesList(0).Display)
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A designer's legend, shown from the ribbon's Show Legends after a bar's Isolate and the Undo
    ''' that reloads the query, stays with the toggle pressed through the ribbon's Line and Bar, the
    ''' bar menu's Graph Type > Line and the legend's Remove.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_ShownLegend_StaysThroughGraphTypesAndRemove()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            designer.MeasureDataSource.DropItemOnListView(designer.QueryDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Quantity]"))
            WaitUntil(Function() TableOf(designer).GridQueryResults.Cols.Count = 3)
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitUntil(Function() TableOf(designer).GridQueryResults.Cols.Count = 9)
            WaitForResult(TableOf(designer), 5)
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Click("ToolButtonGraphBar")
            BarMenu(designer.CubePlayerResultsGraph2DSource, 1, 0, "menuIsolate").Single(Function(i) i.Text = "Clothing").PerformClick()
            WaitForResult(TableOf(designer), 3)
            Click("MenuEditUndo")
            WaitForResult(TableOf(designer), 5)
            Dim graph As CubePlayerResultsGraph2DSource = designer.CubePlayerResultsGraph2DSource
            Dim chart As C1.Win.C1Chart.C1Chart = graph.Chart2DControl
            Dim shown = Sub(MyStep As String)
                            Assert.True(chart.Legend.Visible, MyStep)
                            Assert.True(CType(Ribbon("MenuGraph2DShowLegends"), C1.Win.C1Ribbon.RibbonToggleButton).Pressed, MyStep)
                        End Sub
            Click("MenuGraph2DShowLegends")
            shown("Show Legends")
            Click("ToolButtonGraphLine")
            shown("Line")
            Click("ToolButtonGraphBar")
            shown("Bar")
            BarMenu(graph, 1, 0, "menuGraphType")
            CType(Member(graph, "menuGraphTypeLine"), ToolStripMenuItem).PerformClick()
            shown("Graph Type > Line")
            chart.Refresh()
            Dim MyGroup As Integer, MySeries As Integer
            Dim MyPlace As Point = Enumerable.Range(0, chart.Width * chart.Height \ 16).Select(Function(i) New Point((i Mod (chart.Width \ 4)) * 4, (i \ (chart.Width \ 4)) * 4)).First(Function(p) chart.Legend.SeriesFromCoord(p.X, p.Y, MyGroup, MySeries) AndAlso MySeries = 1)
            GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(chart, {New MouseEventArgs(MouseButtons.Right, 1, MyPlace.X, MyPlace.Y, 0)})
            CType(Member(graph, "PopupMenu"), ContextMenuStrip).Close()
            CType(Member(graph, "menuFilter"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Clothing").PerformClick()
            WaitForResult(TableOf(designer), 4)
            shown("Remove > Clothing")
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Moving the mouse over a bar of a designer's graph builds its tooltip from the grid cell behind
    ''' the bar (the default, partial, grid): the tooltip names the bar's value.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_HoverOnABar_ShowsItsValueInTheTooltip()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Click("ToolButtonGraphBar")
            Dim graph As CubePlayerResultsGraph2DSource = designer.CubePlayerResultsGraph2DSource
            Dim chart As C1.Win.C1Chart.C1Chart = graph.Chart2DControl
            chart.Refresh()
            Dim MyPlace As Point = PlaceOnSeries(chart, 1)
            GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(chart, {New MouseEventArgs(MouseButtons.None, 0, MyPlace.X, MyPlace.Y, 0)})
            Dim MyTip As String = CType(Member(graph, "mvarTooltip"), GarroTix.Common.Tooltips).ToolTipText
            Assert.Contains("26,450.00", MyTip)
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>A place on the series' bar (on its given point's bar, if one is given), found as the chart's own hit test finds it.</summary>
    Private Shared Function PlaceOnSeries(ByVal chart As C1.Win.C1Chart.C1Chart, ByVal series As Integer, Optional ByVal point As Integer = -1) As Point
        Return Enumerable.Range(0, chart.Width * chart.Height \ 16).Select(Function(i) New Point((i Mod (chart.Width \ 4)) * 4, (i \ (chart.Width \ 4)) * 4)).First(Function(p) OnSeries(chart, p, series, point))
    End Function

    Private Shared Function OnSeries(ByVal chart As C1.Win.C1Chart.C1Chart, ByVal place As Point, ByVal series As Integer, ByVal point As Integer) As Boolean
        Dim MySeries As Integer = -1, MyPoint As Integer = -1, MyDistance As Integer = -1
        Return chart.ChartGroups(0).CoordToDataIndex(place.X, place.Y, C1.Win.C1Chart.CoordinateFocusEnum.XandYCoord, MySeries, MyPoint, MyDistance) AndAlso MyDistance = 0 AndAlso MySeries = series AndAlso (point < 0 OrElse MyPoint = point)
    End Function

    ''' <summary>
    ''' The items of a drop-down (Isolate, Push to filter...) of the graph's menu, opened by a right click
    ''' on the series' bar over the point.
    ''' </summary>
    Private Shared Function BarMenu(ByVal graph As CubePlayerResultsGraph2DSource, ByVal series As Integer, ByVal point As Integer, ByVal name As String) As ToolStripItem()
        graph.Chart2DControl.Refresh()
        Dim MyPlace As Point = PlaceOnSeries(graph.Chart2DControl, series, point)
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(graph.Chart2DControl, {New MouseEventArgs(MouseButtons.Right, 1, MyPlace.X, MyPlace.Y, 0)})
        CType(Member(graph, "PopupMenu"), ContextMenuStrip).Close()
        Return CType(Member(graph, name), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().ToArray()
    End Function

    ''' <summary>
    ''' A designer's row header menu, Organize Dimensions > Move dimension to columns: the categories
    ''' leave the designer's rows for its columns, and its query runs with them there.
    ''' </summary>
    <Fact>
    Public Sub Designer_RowHeaderMoveDimensionToColumns_MovesTheCategoriesToTheColumns()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Dim table As CubePlayerResultsTableSource = TableOf(designer)
            Dim MyItem As New ToolStripMenuItem With {.Tag = table.GridQueryResults.GetUserData(1, 0)}
            GetType(CubePlayerTableSource).GetMethod("OnMenuMoveToAnotherAxis", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table, {MyItem, EventArgs.Empty})
            WaitUntil(Function() designer.RowDataSource.ListViewControl.Items.Count = 0 AndAlso table.GridQueryResults.Cols.Count = 3)
            Assert.Equal({"Category"}, designer.ColumnDataSource.ListViewControl.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).Name))
            Assert.Equal({"Bikes|Clothing|Accessories", "Amount|Amount|Amount", "863,600.00|26,450.00|15,445.00"}, Shown(table))
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A right click on the Clothing / East bar of a designer's graph (categories on rows, regions on
    ''' columns) offers that bar's members: Isolate > Clothing leaves the Clothing row in the table and
    ''' the graph, then Push to filter > South on its South bar leaves its South amount.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_BarMenu_IsolatesAndPushesToFilterTheBarsMembers()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitForResult(TableOf(designer), 5)
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso Labels(designer.CubePlayerResultsGraph2DSource.Chart2DControl).Length = 4)
            Click("ToolButtonGraphBar")
            Dim MyItems As ToolStripItem() = BarMenu(designer.CubePlayerResultsGraph2DSource, 1, 2, "menuIsolate")
            Assert.Equal({"East", "Clothing"}, MyItems.Take(2).Select(Function(i) i.Text))
            MyItems(1).PerformClick()
            WaitForResult(TableOf(designer), 3)
            Assert.Equal("Clothing|6,390.00|6,740.00|6,540.00|6,780.00", Shown(TableOf(designer)).Last())
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 1)
            Assert.Equal(6740.0, CDbl(designer.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).Y(1)))
            MyItems = BarMenu(designer.CubePlayerResultsGraph2DSource, 0, 1, "menuPushToFilter")
            Assert.Equal({"South", "Clothing"}, MyItems.Select(Function(i) i.Text))
            MyItems(0).PerformClick()
            WaitForResult(TableOf(designer), 2)
            Assert.Equal("Clothing|6,740.00", Shown(TableOf(designer)).Last())
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In a query's results window (no designer: the isolate is the table's own query, its sets
    ''' without braces) the graph's Isolate > Clothing on the Clothing / East bar leaves the Clothing row.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_BarMenuIsolate_InAQuerysResults_LeavesTheRow()
        Dim results As FormQueryResultsSource = RunEditor("SELECT [Region].[Region].[Region].Members ON COLUMNS, [Product].[Product].[Category].Members ON ROWS FROM [Sales]", 4)
        Try
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() results.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso results.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count = 3)
            Click("ToolButtonGraphBar")
            Dim MyItems As ToolStripItem() = BarMenu(results.CubePlayerResultsGraph2DSource, 1, 2, "menuIsolate")
            Assert.Equal({"East", "Clothing"}, MyItems.Take(2).Select(Function(i) i.Text))
            ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub()
                                                              MyItems(1).PerformClick()
                                                              WaitForResult(TableOf(results), 2)
                                                          End Sub)
            Assert.Equal("Clothing|6,390.00|6,740.00|6,540.00|6,780.00", Shown(TableOf(results)).Last())
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In a query's results window whose axis sets have no braces, the row header's Isolate > Clothing
    ''' and the column header's Isolate > North each keep their member, the other axis whole.
    ''' </summary>
    <Theory>
    <InlineData(2, 0, "Clothing|6,390.00|6,740.00|6,540.00|6,780.00")>
    <InlineData(0, 1, "Bikes|211,200.00", "Clothing|6,390.00", "Accessories|4,065.00")>
    Public Sub HeaderIsolate_InAQuerysResults_OfSetsWithoutBraces_KeepsTheMember(ByVal row As Integer, ByVal col As Integer, ByVal ParamArray shownRows As String())
        Dim results As FormQueryResultsSource = RunEditor("SELECT [Region].[Region].[Region].Members ON COLUMNS, [Product].[Product].[Category].Members ON ROWS FROM [Sales] WHERE ([Measures].[Amount])", 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            IsolateHeader(table, row, col, shownRows)
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In a query's results window with only a column axis, a cell's Isolate > Amount >= its value
    ''' keeps each column whose own Amount reaches it: Bikes and Clothing, not Accessories.
    ''' </summary>
    <Fact>
    Public Sub CellIsolateAtLeast_OnAColumnsOnlyQuery_KeepsTheColumnsReachingTheValue()
        Dim results As FormQueryResultsSource = RunEditor("SELECT CrossJoin([Product].[Category].Members, {[Measures].[Amount]}) ON COLUMNS FROM [Sales]", 3)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            RightClickCell(table, 2, 1)
            CType(Member(table, "menuIsolate"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Amount >= 26,450.00").PerformClick()
            WaitUntil(Function() Shown(table).LastOrDefault() = "863,600.00|26,450.00")
            Assert.Equal("863,600.00|26,450.00", Shown(table).LastOrDefault())
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A designer's data cell, after Define Exceptions gave Amount a minimum of 5,000 and a maximum
    ''' of 150,000: Exceptions > Amount > High opens an editor of the cells above the maximum (the
    ''' Bikes row), the title header's popup shows Export to Excel and Filters, and Clothing / South's
    ''' Run action > Sales Details opens its 38 fact rows (6,740).
    ''' </summary>
    <Fact>
    Public Sub Designer_CellsExceptionHighAndRunAction_OpenTheirWindows()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Dim table As CubePlayerResultsTableSource = TableOf(designer)
        Dim MyOpened As New List(Of Form)
        Try
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitForResult(table, 5)
            DefineExceptions(1, "5000", "150000")
            WaitForResult(table, 5)
            Dim RightClick As Action = Sub() RightClickCell(table, Enumerable.Range(0, table.GridQueryResults.Rows.Count).First(Function(r) Convert.ToString(table.GridQueryResults(r, 0)).EndsWith("Clothing")), 2)
            RightClick()
            ' Amount's items: All, a separator, High, Middle, Low.
            CType(CType(Member(table, "MenuExceptions"), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem).DropDownItems(2).PerformClick()
            WaitUntil(Function() TypeOf mvarProgram.MainWindow.DockingManager.ActiveDocument Is FormQueryResultsSource)
            Dim MyEditor As FormQueryResultsSource = Assert.IsType(Of FormQueryResultsSource)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
            MyOpened.Add(MyEditor)
            WaitForResult(TableOf(MyEditor), 5)
            Assert.Equal({"211,200.00", "216,800.00", "216,800.00", "218,800.00"}, Shown(TableOf(MyEditor)).Skip(1).Select(Function(r) r.Split("|"c).Last()))
            designer.Activate()
            ' The title header: a left click fills its popup, a right click shows Export to Excel and Filters.
            Dim MyTitle As GarroTix.Controls.ControlBase.SuperHeader = table.SuperHeaders(0)
            For Each MyButton As MouseButtons In {MouseButtons.Left, MouseButtons.Right}
                GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table, {New MouseEventArgs(MyButton, 1, MyTitle.DrawBounds.X + 5, MyTitle.DrawBounds.Y + 5, 0)})
            Next
            Application.DoEvents()
            Assert.Equal(2, MyTitle.PopupMenu.Items.Cast(Of ToolStripItem)().Count(Function(i) i.Visible))
            MyTitle.PopupMenu.Close()
            RightClick()
            CType(Member(table, "menuRunAction"), ToolStripMenuItem).DropDownItems(0).PerformClick()
            WaitUntil(Function() TypeOf mvarProgram.MainWindow.DockingManager.ActiveDocument Is FormQueryDrillThrough)
            Dim MyDrill As FormQueryDrillThrough = Assert.IsType(Of FormQueryDrillThrough)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
            MyOpened.Add(MyDrill)
            Dim MyFacts As C1.Win.C1FlexGrid.C1FlexGrid = CType(Member(MyDrill.ControlDrillThrough, "GridQueryResults"), C1.Win.C1FlexGrid.C1FlexGrid)
            Dim MyAmount As Integer = Enumerable.Range(0, MyFacts.Cols.Count).First(Function(c) Convert.ToString(MyFacts(0, c)) = "[Sales].[Amount]")
            Dim MyRows As Integer() = Enumerable.Range(1, MyFacts.Rows.Count - 1).Where(Function(r) MyFacts(r, MyAmount) IsNot Nothing).ToArray()
            Assert.Equal(38, MyRows.Length)
            Assert.Equal(6740.0, MyRows.Sum(Function(r) CDbl(MyFacts(r, MyAmount))), 2)
        Finally
            MyOpened.ForEach(Sub(f) f.Close())
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A designer of the categories by regions whose Define Exceptions gave Amount a minimum of 5,000
    ''' and a maximum of 150,000, closed and opened again from the file it wrote: its table reads the
    ''' exceptions back, each category's cells in the colours they had (Bikes' the maximum's,
    ''' Accessories' the minimum's, Clothing's neither).
    ''' </summary>
    <Fact>
    Public Sub Designer_Exceptions_StayAfterReopening()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Dim MyFile As String = designer.QueryDesigner.ItemFile
        ' The back colours of the four regions' cells of Bikes, Clothing and Accessories (rows 2 to 4).
        Dim Colours As Func(Of Integer()()) = Function() Enumerable.Range(2, 3).Select(Function(r) Enumerable.Range(1, 4).Select(Function(c) TableOf(designer).GridQueryResults.GetCellStyleDisplay(r, c).BackColor.ToArgb()).ToArray()).ToArray()
        Try
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitForResult(TableOf(designer), 5)
            DefineExceptions(1, "5000", "150000")
            WaitForResult(TableOf(designer), 5)
            Dim MyColours As Integer()() = Colours()
            Assert.All({MyColours(0), MyColours(2)}, Sub(c) Assert.NotEqual(MyColours(1), c))
            designer.Close()
            Run("ViewItem", New QueryDesigner(mvarSolution, MyFile))
            designer = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
            WaitForResult(TableOf(designer), 5)
            Assert.Equal(MyColours, Colours())
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A query's results with a hierarchy on rows only, after Define Exceptions gave Quantity a
    ''' minimum of 765 and a maximum of 780: a Quantity cell's Exceptions > Quantity > Low opens
    ''' Clothing's 760 and Middle Accessories' 773 (both opened the High rows, Bikes' 785).
    ''' </summary>
    <Fact>
    Public Sub CellsExceptionLowAndMiddle_OnARowsOnlyQuery_OpenTheirBands()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Dim MyOpened As New List(Of Form)
        Try
            DefineExceptions(2, "765", "780")
            WaitForResult(table, 4)
            ' Quantity's items: All, a separator, High, Middle, Low.
            For Each MyBand As KeyValuePair(Of Integer, String) In {New KeyValuePair(Of Integer, String)(4, "Clothing|760"), New KeyValuePair(Of Integer, String)(3, "Accessories|773")}
                results.Activate()
                RightClickCell(table, 3, 2)
                CType(CType(Member(table, "MenuExceptions"), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem).DropDownItems(MyBand.Key).PerformClick()
                WaitUntil(Function() mvarProgram.MainWindow.DockingManager.ActiveDocument IsNot results AndAlso TypeOf mvarProgram.MainWindow.DockingManager.ActiveDocument Is FormQueryResultsSource)
                Dim MyEditor As FormQueryResultsSource = Assert.IsType(Of FormQueryResultsSource)(mvarProgram.MainWindow.DockingManager.ActiveDocument)
                MyOpened.Add(MyEditor)
                WaitForResult(TableOf(MyEditor), 2)
                Assert.Equal(MyBand.Value, Shown(TableOf(MyEditor))(1))
            Next
        Finally
            MyOpened.ForEach(Sub(f) f.Close())
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A data cell's Filters > Add Filter > Date lists the Date hierarchy (of the origin the server
    ''' reports); chosen, its dialog with 2023 ticked and accepted filters the table to 2023.
    ''' </summary>
    <Fact>
    Public Sub CellAddFilter_OfADimensionsHierarchy_FiltersTheTable()
        Dim results As FormQueryResultsSource = RunEditor("SELECT {[Region].[Region].[Region].Members} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales] WHERE ([Measures].[Amount])", 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            RightClickCell(table, 1, 1)
            Dim MyDate As ToolStripMenuItem = CType(Member(table, "menuAddFilter"), ToolStripMenuItem).DropDownItems.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "Date")
            Dim MyItem As ToolStripItem = Assert.Single(MyDate.DropDownItems.Cast(Of ToolStripItem)())
            Assert.Equal("Date", MyItem.Text)
            StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimension)(
                Sub(f)
                    Dim MyTree As TreeView = CType(Member(f, "TreeViewControl"), TreeView)
                    MyTree.Nodes(0).Expand()
                    Dim MyAll As TreeNode = MyTree.Nodes(0).Nodes(0)
                    MyAll.Expand()
                    Dim MyYear As TreeNode = MyAll.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "2023")
                    MyYear.Checked = True
                    GetType(TreeView).GetMethod("OnAfterCheck", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyTree, {New TreeViewEventArgs(MyYear, TreeViewAction.ByMouse)})
                    CType(Member(f, "ButtonOk"), Button).PerformClick()
                End Sub, Sub() MyItem.PerformClick())
            WaitUntil(Function() Shown(table).Contains("Bikes|102,600.00|108,600.00|117,200.00|116,200.00"))
            Assert.Equal({"Bikes|102,600.00|108,600.00|117,200.00|116,200.00", "Clothing|2,990.00|3,330.00|3,380.00|3,790.00", "Accessories|1,930.00|1,865.00|1,780.00|1,715.00"}, Shown(table).Skip(1))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' On a query with a CELL PROPERTIES clause, a data cell's Filters > Add Filter > Date cancelled
    ''' runs nothing: the table keeps its rows (the clause alone was run, and the grid was emptied).
    ''' </summary>
    <Fact>
    Public Sub CellAddFilter_CancelledOnAQueryWithCellProperties_KeepsTheTable()
        Dim results As FormQueryResultsSource = RunEditor("SELECT {[Region].[Region].[Region].Members} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales] WHERE ([Measures].[Amount]) CELL PROPERTIES VALUE, FORMATTED_VALUE", 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Dim MyRows As String() = Shown(table)
            RightClickCell(table, 1, 1)
            Dim MyDate As ToolStripMenuItem = CType(Member(table, "menuAddFilter"), ToolStripMenuItem).DropDownItems.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text = "Date")
            Dim MyItem As ToolStripItem = Assert.Single(MyDate.DropDownItems.Cast(Of ToolStripItem)())
            ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimension)(
                Sub(f) CType(Member(f, "ButtonCancel"), Button).PerformClick(), Sub() MyItem.PerformClick()))
            WaitUntil(Function() Not table.CPAsynQuery.IsBusy)
            Assert.Equal(MyRows, Shown(table))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' On a slicer of several members (North and South), a data cell's Filters > Replace filter >
    ''' North with South and East ticked, then Remove Filter > South, write the slicer's measure once
    ''' (it was written once per slicer tuple, and the server refused the statement).
    ''' </summary>
    <Fact>
    Public Sub CellReplaceAndRemoveFilter_OnASlicerOfSeveralMembers_FilterTheTable()
        Dim results As FormQueryResultsSource = RunEditor("SELECT [Date].[Date].[Year].Members ON COLUMNS, [Product].[Product].[Category].Members ON ROWS FROM [Sales] WHERE ([Measures].[Amount], {[Region].[Region].&[North], [Region].[Region].&[South]})", 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Dim FilterItem = Function(menu As String, caption As String) As ToolStripItem
                             Dim MyCell As Rectangle = table.GridQueryResults.GetCellRect(1, 1)
                             Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
                             GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table.GridQueryResults, {MyArgs})
                             GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table.GridQueryResults, {MyArgs})
                             CType(Member(table, "PopupMenu"), ContextMenuStrip).Close()
                             Return CType(Member(table, menu), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = caption)
                         End Function
        Try
            ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub()
                                                              Dim MyNorth As ToolStripItem = FilterItem("menuReplaceFilter", "North")
                                                              StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimension)(
                                                                  Sub(f)
                                                                      Dim MyTree As TreeView = CType(Member(f, "TreeViewControl"), TreeView)
                                                                      MyTree.Nodes(0).Expand()
                                                                      MyTree.Nodes(0).Nodes(0).Expand()
                                                                      For Each MyNode As TreeNode In MyTree.Nodes(0).Nodes(0).Nodes
                                                                          MyNode.Checked = MyNode.Text = "South" OrElse MyNode.Text = "East"
                                                                          GetType(TreeView).GetMethod("OnAfterCheck", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyTree, {New TreeViewEventArgs(MyNode, TreeViewAction.ByMouse)})
                                                                      Next
                                                                      CType(Member(f, "ButtonOk"), Button).PerformClick()
                                                                  End Sub, Sub() MyNorth.PerformClick())
                                                              WaitUntil(Function() Shown(table).Contains("Bikes|225,800.00|207,800.00"))
                                                              Assert.Equal({"Bikes|225,800.00|207,800.00", "Clothing|6,710.00|6,570.00", "Accessories|3,645.00|4,090.00"}, Shown(table).Skip(1))
                                                              FilterItem("menuRemoveFilter", "South").PerformClick()
                                                              WaitUntil(Function() Shown(table).Contains("Bikes|444,600.00|419,000.00"))
                                                              Assert.Equal("Bikes|444,600.00|419,000.00", Shown(table).Skip(1).FirstOrDefault())
                                                          End Sub)
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A data cell's Filters > Replace filter > North with South, on a query whose calculated measure
    ''' is written AS'...', shows what the query written with South shows (the measure's definition
    ''' lost its opening quote, and the server refused the statement).
    ''' </summary>
    <Fact>
    Public Sub CellReplaceFilter_OfAQueryWithACalculatedMeasure_FiltersTheTable()
        Const MyQuery As String = "WITH MEMBER [Measures].[Twice] AS'[Measures].[Amount] * 2' SELECT [Date].[Date].[Year].Members ON COLUMNS, [Product].[Product].[Category].Members ON ROWS FROM [Sales] WHERE ([Measures].[Twice], [Region].[Region].&[{0}])"
        Dim south As FormQueryResultsSource = RunEditor(String.Format(MyQuery, "South"), 4)
        Dim MyRows As String() = Shown(TableOf(south))
        south.Close()
        Dim results As FormQueryResultsSource = RunEditor(String.Format(MyQuery, "North"), 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Assert.NotEqual(MyRows.Skip(1), Shown(table).Skip(1))
            RightClickCell(table, 1, 1)
            Dim MyNorth As ToolStripItem = CType(Member(table, "menuReplaceFilter"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = "North")
            ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimension)(
                Sub(f)
                    Dim MyTree As TreeView = CType(Member(f, "TreeViewControl"), TreeView)
                    MyTree.Nodes(0).Expand()
                    MyTree.Nodes(0).Nodes(0).Expand()
                    For Each MyNode As TreeNode In MyTree.Nodes(0).Nodes(0).Nodes
                        MyNode.Checked = MyNode.Text = "South"
                        GetType(TreeView).GetMethod("OnAfterCheck", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyTree, {New TreeViewEventArgs(MyNode, TreeViewAction.ByMouse)})
                    Next
                    CType(Member(f, "ButtonOk"), Button).PerformClick()
                End Sub, Sub() MyNorth.PerformClick()))
            WaitUntil(Function() Shown(table).Skip(1).SequenceEqual(MyRows.Skip(1)))
            Assert.Equal(MyRows.Skip(1), Shown(table).Skip(1))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>A result sliced on one member offers that filter once in the status bar's filter menu (it was added twice).</summary>
    <Fact>
    Public Sub SlicedResult_TheFilterMenuOffersItsFilterOnce()
        Dim results As FormQueryResultsSource = RunEditor("SELECT [Date].[Date].[Year].Members ON COLUMNS, [Product].[Product].[Category].Members ON ROWS FROM [Sales] WHERE ([Region].[Region].&[North])", 4)
        Try
            Dim MyMenu As C1.Win.C1Ribbon.RibbonMenu = CType(Member(mvarProgram.MainWindow, "SBPanelFilter"), C1.Win.C1Ribbon.RibbonMenu)
            WaitUntil(Function() MyMenu.Items.Count > 0)
            Assert.Equal({"North"}, MyMenu.Items.Cast(Of C1.Win.C1Ribbon.RibbonItem)().Select(Function(i) i.Text))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The designer's Cell Properties command opens its dialog; the properties chosen there are
    ''' asked for in the designer's query (its CELL PROPERTIES clause), and the command shows pressed.
    ''' </summary>
    <Fact>
    Public Sub CellProperties_AreAskedForInTheDesignersQuery()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCellProperties AndAlso f.Visible Then
                                            answer.Stop()
                                            CType(Member(f, "CheckBoxActive"), CheckBox).Checked = True
                                            CType(Member(f, "ButtonOk"), Button).PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Try
            answer.Start()
            Click("RBCellProperties")
            answer.Stop()
            Assert.True(CType(Ribbon("RBCellProperties"), C1.Win.C1Ribbon.RibbonToggleButton).Pressed)
            Assert.Contains("CELL PROPERTIES", designer.QueryDesigner.MdxCommand)
            Assert.Contains("FORMATTED_VALUE", designer.QueryDesigner.MdxCommand)
            WaitForResult(TableOf(designer), 4)
        Finally
            answer.Dispose()
            designer.Close()
        End Try
    End Sub
    ''' <summary>
    ''' The table's Cell properties on a query's results that ask for one cell property: its dialog
    ''' opens with the clause on and that property ticked.
    ''' </summary>
    <Fact>
    Public Sub CellProperties_OfAQueryAskingForOne_OpenWithItTicked()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures & " CELL PROPERTIES VALUE", 4)
        Dim MyShown As Boolean() = Nothing
        Try
            RightClickCell(TableOf(results), 1, 0)
            StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCellProperties)(
                Sub(f)
                    MyShown = {f.CellPropertiesActive, f.cell_VALUE}
                    CType(Member(f, "ButtonCancel"), Button).PerformClick()
                End Sub, Sub() CType(Member(TableOf(results), "MenuCellProperties"), ToolStripItem).PerformClick())
            Assert.Equal({True, True}, MyShown)
        Finally
            results.Close()
        End Try
    End Sub
    ''' <summary>
    ''' A right click on a row header of the designer's result offers Cell properties; it runs the
    ''' ribbon's Designer > Cell Properties: its dialog, whose OK puts the chosen properties in the
    ''' designer's query at once, the values staying right. The Settings menu's Cell Properties toggle
    ''' puts the clause in and takes it out at once.
    ''' </summary>
    <Fact>
    Public Sub RowHeaderCellProperties_RunsTheDesignersCellPropertiesDialog()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Dim table As CubePlayerResultsTableSource = TableOf(designer)
        Try
            Click("rbtCELL_PROPERTIES")
            Assert.Contains("FORMATTED_VALUE", designer.QueryDesigner.MdxCommand)
            WaitForResult(table, 4)
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
            Dim MyCell As Rectangle = grid.GetCellRect(1, 0)
            Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
            GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
            GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
            Dim MyMenu As ContextMenuStrip = CType(Member(table, "PopupMenu"), ContextMenuStrip)
            MyMenu.Close()
            Dim MyItem As ToolStripItem = CType(Member(table, "MenuCellProperties"), ToolStripItem)
            Assert.Contains(MyItem, MyMenu.Items.Cast(Of ToolStripItem)())
            StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCellProperties)(
                Sub(f)
                    f.Controls.OfType(Of CheckBox)().First(Function(c) c.Text = "FORMATTED_VALUE").Checked = False
                    CType(Member(f, "ButtonOk"), Button).PerformClick()
                End Sub, Sub() MyItem.PerformClick())
            Assert.True(designer.IsUseCell_Properties)
            Assert.Contains("CELL PROPERTIES", designer.QueryDesigner.MdxCommand)
            Assert.DoesNotContain("FORMATTED_VALUE", designer.QueryDesigner.MdxCommand)
            WaitForResult(table, 4)
            Assert.Equal({"Product.Product|Amount", "Bikes|863600", "Clothing|26450", "Accessories|15445"}, Shown(table))
            Click("rbtCELL_PROPERTIES")
            Assert.DoesNotContain("CELL PROPERTIES", designer.QueryDesigner.MdxCommand)
        Finally
            designer.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Table Settings on a designer's result: the measures' style group chosen in the panel's tree,
    ''' given a back colour in its editor and applied, colours the table's data cells; saved as a
    ''' named style, the style holds it.
    ''' </summary>
    <Fact>
    Public Sub TableSettings_ApplyAStyleToTheTable()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            Click("MenuViewTableSettings")
            Dim panel As Object = Member(Member(mvarProgram.MainWindow, "DCQuerySettingsTableExplorer"), "QuerySettingsTable")
            Dim tree As TreeView = CType(Member(panel, "TreeViewControl"), TreeView)
            ' The measures' group: the data style and each measure's own style.
            tree.SelectedNode = tree.Nodes.Cast(Of TreeNode)().First(Function(n) CType(n.Tag, C1.Win.C1FlexGrid.CellStyle).Name = "DataStyle")
            Assert.Contains("Amount", tree.SelectedNode.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            CType(Member(panel, "LabelPreviewHeader"), Label).BackColor = Color.Yellow
            CType(Member(panel, "LabelApplyHeader"), ToolStripButton).PerformClick()
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TableOf(designer).GridQueryResults
            Assert.Equal(Color.Yellow.ToArgb(), grid.GetCellStyleDisplay(1, 1).BackColor.ToArgb())
            ' Options > Save style As, named in its dialog: the registered style holds the applied data style.
            Dim MyName As String = "Style" & Guid.NewGuid().ToString("N")
            Dim answer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms
                                            If TypeOf f Is DialogCreateTableStyle AndAlso f.Visible Then
                                                answer.Stop()
                                                CType(Member(f, "txtItemName"), TextBox).Text = MyName
                                                f.GetType().GetMethod("OnButtonOkClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {f, EventArgs.Empty})
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            CType(Member(panel, "LabelSave"), ToolStripMenuItem).PerformClick()
            answer.Dispose()
            Dim MySaved As QueryTableSetting = CType(Member(mvarProgram.MainWindow, "SolutionClient"), Client).TableStyles(MyName)
            Assert.Equal(TableOf(designer).IQueryTableStyle.QueryTableDataStyle, MySaved.QueryTableDataStyle)
            Assert.Contains("BackColor:Yellow", MySaved.QueryTableDataStyle)
        Finally
            designer.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Extended Table Settings on an editor's result: its own format (override, non-formatted
    ''' values) chosen and accepted redraws the table with the cells' raw values (numbers, which the
    ''' measure's format string shows), under the same headers.
    ''' </summary>
    <Fact>
    Public Sub ExtendedTableSettings_ApplyTheirFormatToTheTable()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If TypeOf f Is DialogTableSettingsExtended AndAlso f.Visible Then
                                            answer.Stop()
                                            CType(Member(f, "ChkOverrideCpSettings"), CheckBox).Checked = True
                                            CType(Member(f, "ChkUseNonFormatedValues"), CheckBox).Checked = True
                                            CType(Member(f, "btnOk"), Button).PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Try
            answer.Start()
            Click("rbtTableSettingsExtended")
            answer.Stop()
            Assert.Equal({"Product.Product|Amount|Quantity", "Bikes|863600|785", "Clothing|26450|760", "Accessories|15445|773"}, Shown(TableOf(results)))
            Assert.IsNotType(Of String)(TableOf(results).GridQueryResults(1, 1))
        Finally
            answer.Dispose()
            results.Close()
        End Try
    End Sub
    ''' <summary>The Extended Table Settings dialog opened from the Table tab, set by the given step and accepted.</summary>
    Private Sub AcceptExtendedSettings(ByVal settings As Action(Of Form))
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If TypeOf f Is DialogTableSettingsExtended AndAlso f.Visible Then
                                            answer.Stop()
                                            settings(f)
                                            CType(Member(f, "btnOk"), Button).PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Click("rbtTableSettingsExtended")
        answer.Dispose()
    End Sub

    ''' <summary>
    ''' Extended Table Settings on a query parameter's results window (the parameter's Run) opens
    ''' on the style of the parameter's query, which its table runs with: the short hierarchy name
    ''' chosen shows in that window's header and is kept by the query.
    ''' </summary>
    <Fact>
    Public Sub ExtendedTableSettings_OnAParametersResults_UseItsQuerysStyle()
        Dim editor As QueryEditor = NewEditor(CategoriesByMeasures)
        mvarProgram.MainWindow.Show()
        Run("RunItem", New QueryParameter(editor) With {.ItemName = "Category", .MdxCommand = CategoriesByMeasures})
        Dim results As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Try
            WaitForResult(TableOf(results), 4)
            AcceptExtendedSettings(Sub(f)
                                       CType(Member(f, "ChkOverrideCPHierarchyName"), CheckBox).Checked = True
                                       CType(Member(f, "CheckBoxUseHierarchyCaption"), CheckBox).Checked = True
                                   End Sub)
            Assert.Equal("Product|Amount|Quantity", Shown(TableOf(results))(0))
            Assert.True(editor.GetValue(Of Boolean)("bIsShortHierarchyName"))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A history item's results window (the item's Run in the workspace) reads the measure styles of
    ''' the document the item is kept in, its query's: no error box. It draws its table in the mode its
    ''' query had, and Extended Table Settings there change that table (the settings are its query's).
    ''' </summary>
    <Fact>
    Public Sub HistoryItemsResults_ReadItsQuerysDocument()
        Dim first As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim editor As QueryEditor = CType(first.Tag, QueryEditor)
        first.Close()
        Dim MyMessages As New List(Of String)
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                        MyMessages.Add(String.Join(" ", Descendants(f).Select(Function(c) c.Text)))
                                        f.Close()
                                    Next
                                End Sub
        answer.Start()
        Run("RunItem", editor.QueryHistories(0))
        Dim results As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Try
            Dim MyWait As Stopwatch = Stopwatch.StartNew()
            WaitUntil(Function() TableOf(results).CPAsynQuery IsNot Nothing AndAlso Not TableOf(results).CPAsynQuery.IsBusy AndAlso MyWait.Elapsed.TotalSeconds >= 2)
            Assert.IsType(Of QueryHistory)(results.Tag)
            Assert.Empty(MyMessages)
            Assert.Equal({"Product.Product|Amount|Quantity", "Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Shown(TableOf(results)))
            AcceptExtendedSettings(Sub(f)
                                       CType(Member(f, "ChkOverrideCPHierarchyName"), CheckBox).Checked = True
                                       CType(Member(f, "CheckBoxUseHierarchyCaption"), CheckBox).Checked = True
                                   End Sub)
            Assert.Equal("Product|Amount|Quantity", Shown(TableOf(results))(0))
        Finally
            answer.Dispose()
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A history item's results window, opened again, shows the display chosen there (Table >
    ''' Display Simple, then Full): the item keeps it under the name its reader reads.
    ''' </summary>
    <Fact>
    Public Sub HistoryItemsResults_ReopenInTheDisplayChosenThere()
        Dim first As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim item As QueryHistory = CType(first.Tag, QueryEditor).QueryHistories(0)
        first.Close()
        Dim Reopen As Func(Of FormQueryResultsSource) = Function()
                                                            Run("RunItem", item)
                                                            Dim MyWindow As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
                                                            WaitUntil(Function() TableOf(MyWindow).CPAsynQuery IsNot Nothing AndAlso Not TableOf(MyWindow).CPAsynQuery.IsBusy AndAlso TableOf(MyWindow).GridQueryResults.Rows.Count >= 4)
                                                            Return MyWindow
                                                        End Function
        Dim results As FormQueryResultsSource = Reopen()
        Try
            Click("MenuTableDisplaySimple")
            results.Close()
            results = Reopen()
            Assert.Equal("Bikes", TableOf(results).GridQueryResults(1, 0))
            Click("MenuTableDisplayFull")
            results.Close()
            results = Reopen()
            Assert.Equal({"Product|Measures|Measures", "Category|Amount|Quantity", "Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Shown(TableOf(results)))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A designer set to Table > Display Full, then Simple, shows that display after Run and once
    ''' saved, closed and opened again: its file keeps it under the names its reader reads
    ''' (Transpose, Static), which no display was joined to.
    ''' </summary>
    <Fact>
    Public Sub DesignerDisplay_StaysAfterRunAndReopening()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Dim MyFile As String = designer.QueryDesigner.ItemFile
        Dim Cells As Func(Of String()) = Function()
                                             Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TableOf(designer).GridQueryResults
                                             Return Enumerable.Range(0, grid.Rows.Count).Select(Function(r) String.Join("|", Enumerable.Range(0, grid.Cols.Count).Select(Function(c) Convert.ToString(grid(r, c))))).ToArray()
                                         End Function
        Try
            For Each MyDisplay As String() In {New String() {"Full", "Transpose"}, New String() {"Simple", "Static"}}
                Click("MenuTableDisplay" & MyDisplay(0))
                Dim MyCells As String() = Cells()
                Click("MenuFileRun")
                WaitForResult(TableOf(designer), MyCells.Length)
                Assert.Equal(MyCells, Cells())
                designer.OnSave(Nothing, EventArgs.Empty)
                designer.Close()
                Assert.Contains("<TableDisplayMode value=""" & MyDisplay(1) & """ />", File.ReadAllText(MyFile))
                Run("ViewItem", New QueryDesigner(mvarSolution, MyFile))
                designer = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
                WaitForResult(TableOf(designer), MyCells.Length)
                Assert.Equal(MyCells, Cells())
            Next
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Extended Table Settings accepted with no option changed restrict no table action: in the full
    ''' display a right click on a cell still offers drill down and drill through.
    ''' </summary>
    <Fact>
    Public Sub ExtendedTableSettings_AcceptedUnchanged_KeepTheCellsDrillMenu()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Click("MenuTableDisplayFull")
            AcceptExtendedSettings(Sub(f) Exit Sub)
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = table.GridQueryResults
            Dim MyRow As Integer = Enumerable.Range(0, grid.Rows.Count).First(Function(r) Convert.ToString(grid(r, 1)) = "Bikes")
            Dim MyCell As Rectangle = grid.GetCellRect(MyRow, 2)
            Dim MyArgs As New MouseEventArgs(MouseButtons.Right, 1, MyCell.X + 5, MyCell.Y + MyCell.Height \ 2, 0)
            GetType(Control).GetMethod("OnMouseMove", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
            GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {MyArgs})
            Dim MyMenu As ContextMenuStrip = CType(Member(table, "PopupMenu"), ContextMenuStrip)
            MyMenu.Close()
            Assert.True(MyMenu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Name = "Drill Through...").Enabled)
            Assert.True(CType(Member(table, "menuDrillDownMember"), ToolStripMenuItem).Enabled)
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Extended Table Settings accepted over a Show As view redraw that view with the new settings:
    ''' the hierarchy's own caption heads the rows and the average row stays.
    ''' </summary>
    <Fact>
    Public Sub ExtendedTableSettings_RedrawAShowAsView()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Try
            Click("MenuTableResultsDisplayAverage")
            AcceptExtendedSettings(Sub(f)
                                       CType(Member(f, "ChkOverrideCPHierarchyName"), CheckBox).Checked = True
                                       CType(Member(f, "CheckBoxUseHierarchyCaption"), CheckBox).Checked = True
                                   End Sub)
            Assert.StartsWith("Product|", Shown(TableOf(results))(0))
            Assert.StartsWith("Menu table results display average|301831.66", Shown(TableOf(results)).Last())
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Use short format (with non-formatted values) in the default display draws each measure in
    ''' its scale: Amount, up to 863,600, in thousands.
    ''' </summary>
    <Fact>
    Public Sub ExtendedTableSettings_ShortFormatInThePartialDisplay()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Try
            AcceptExtendedSettings(Sub(f)
                                       CType(Member(f, "ChkOverrideCpSettings"), CheckBox).Checked = True
                                       CType(Member(f, "ChkUseNonFormatedValues"), CheckBox).Checked = True
                                       CType(Member(f, "ChkUseShortFormat"), CheckBox).Checked = True
                                   End Sub)
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = TableOf(results).GridQueryResults
            Assert.Equal("863.60 K", grid.GetDataDisplay(1, 1).Replace(",", "."))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' In the full display a right click on a bar of a designer's graph, given twice, offers the
    ''' bar's members once each under Push to filter.
    ''' </summary>
    <Fact>
    Public Sub Graph2D_FullDisplay_BarMenuTwice_OffersEachMemberOnceToPushToFilter()
        Dim designer As FormQueryDesignerSource = ShowDesigner()
        Try
            designer.ColumnDataSource.DropItemOnListView(designer.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
            WaitForResult(TableOf(designer), 5)
            Click("MenuTableDisplayFull")
            Click("MenuGraph2DDisplay")
            WaitUntil(Function() designer.CubePlayerResultsGraph2DSource IsNot Nothing AndAlso Labels(designer.CubePlayerResultsGraph2DSource.Chart2DControl).Length = 4)
            Click("ToolButtonGraphBar")
            BarMenu(designer.CubePlayerResultsGraph2DSource, 1, 2, "menuPushToFilter")
            Assert.Equal({"Clothing", "East"}, BarMenu(designer.CubePlayerResultsGraph2DSource, 1, 2, "menuPushToFilter").Select(Function(i) i.Text))
        Finally
            designer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Show As > Percent in Series in the full display, the measures on columns: a bottom total row
    ''' of 100% under each measure.
    ''' </summary>
    <Fact>
    Public Sub ShowAs_PercentInSeries_InTheFullDisplay_TotalsEachMeasureTo100Percent()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Click("MenuTableDisplayFull")
            Click("MenuTableResultsDisplayPercentSeries")
            Dim MyShown As String() = Shown(table)
            Assert.Equal(6, MyShown.Length)
            ' The bottom row: 1 (100%) under Amount and Quantity, the corner under the right totals empty.
            Assert.EndsWith("|1|1||", MyShown.Last())
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Load Table Style: a style clicked and deleted there is no longer the selection, so OK then
    ''' gives back no style and the buttons that act on a selection are off.
    ''' </summary>
    <Fact>
    Public Sub LoadTableStyle_DeletedStyle_IsNotGivenBackByOk()
        Dim MyClient As Client = CType(Member(mvarProgram.MainWindow, "SolutionClient"), Client)
        Dim MyName As String = "Style" & Guid.NewGuid().ToString("N")
        Assert.NotNull(MyClient.RegisterTableStyle(MyName))
        Dim MyDialog As New DialogLoadTableStyle()
        WorkspaceTests.Run(MyDialog, "InitialiseControlState")
        MyDialog.Show(mvarProgram.MainWindow)
        Try
            Dim MyList As ListView = CType(Member(MyDialog, "ListViewControl"), ListView)
            Dim MyItem As ListViewItem = MyList.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = MyName)
            MyItem.EnsureVisible()
            WorkspaceTests.Run(MyDialog, "OnListViewControlMouseDown", MyList, New MouseEventArgs(MouseButtons.Left, 1, MyItem.Bounds.X + 2, MyItem.Bounds.Y + MyItem.Bounds.Height \ 2, 0))
            Assert.True(CType(Member(MyDialog, "ButtonDelete"), Button).Enabled)
            ExplorerMenuTests.AnsweringMessageBoxes("Yes", Sub() WorkspaceTests.Run(MyDialog, "ButtonDelete_Click", Nothing, EventArgs.Empty))
            Assert.False(MyClient.TableStyles.CheckingExistingItem(MyName))
            Assert.False(CType(Member(MyDialog, "ButtonOk"), Button).Enabled)
            WorkspaceTests.Run(MyDialog, "OnButtonOkClick", Nothing, EventArgs.Empty)
            Assert.False(MyDialog.DialogOk)
            Assert.Null(MyDialog.TableStyle)
        Finally
            MyDialog.Close()
            MyDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A row member's caption changed (its change caption action, a menu item tagged with the member)
    ''' is kept under the member: the caption set for its hierarchy in the header's Format > Rename
    ''' stays in the header.
    ''' </summary>
    <Fact>
    Public Sub MemberChangeCaption_KeepsItsHierarchysCaption()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Dim RenameTo = Sub(name As String, command As Action) StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmRename)(
                           Sub(f)
                               f.Controls.Find("TextBoxNewName", True)(0).Text = name
                               CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                           End Sub, command)
        Try
            Dim MyFormat As ToolStripMenuItem = RightClickCell(table, 0, 0).Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Format")
            RenameTo("Products", Sub() MyFormat.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Rename").DropDownItems(0).PerformClick())
            Assert.Equal("Products|Amount|Quantity", Shown(table)(0))
            Dim MyItem As New ToolStripMenuItem With {.Tag = table.GridQueryResults.GetUserData(1, 0)}
            RenameTo("Cycles", Sub() GetType(CubePlayerTableSource).GetMethod("OnMemberChangeCaption", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table, {MyItem, EventArgs.Empty}))
            Assert.Equal("Products|Amount|Quantity", Shown(table)(0))
            Assert.Equal("Cycles", table.QueryTableResult.HierarchyChangedCaptions("[Product].[Product].[Category].&[Bikes]"))
        Finally
            results.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Measures added as the member properties' measures are (AddMemberProperties) to a result whose
    ''' measures are on its rows beside the categories: each comes as a row of its own, under the
    ''' categories' default member, before the rows there were.
    ''' </summary>
    <Fact>
    Public Sub AddMemberProperties_WithMeasuresOnRows_AddsTheirRows()
        Dim results As FormQueryResultsSource = RunEditor("SELECT {[Region].[Region].[Region].Members} ON COLUMNS, CrossJoin({[Product].[Product].[Category].Members}, {[Measures].[Amount]}) ON ROWS FROM [Sales]", 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Dim MyMeasures As New ArrayList From {CType(Member(table, "mvarCurrentCube"), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube).Measures.ItemByUniqueName("[Measures].[Quantity]")}
            ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() GetType(CubePlayerTableSource).GetMethod("AddMemberProperties", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(table, {MyMeasures}))
            WaitForResult(table, 5)
            Assert.Equal({"All|Quantity|576|589|577|576", "Bikes|Amount|211,200.00|216,800.00|216,800.00|218,800.00"}, Shown(table).Skip(1).Take(2))
        Finally
            results.Close()
        End Try
    End Sub
End Class
