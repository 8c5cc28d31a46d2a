Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The result table over a query editor of a solution whose connection is the stand-in
''' server: the table source parses the editor's query and fills its grid from the cell set.
''' </summary>
Partial Public Class ResultTableTests
    Implements IClassFixture(Of OlapServerFixture)

    Private Const CategoriesByMeasures As String = "SELECT {[Measures].[Amount], [Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    ' One solution on the stand-in's connection for the test run: its connection is registered
    ' and its cube opened (the password asked) once.
    Private Shared ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "Results.Tests." & Guid.NewGuid().ToString("N"))
    Private Shared mvarSolution As Solution

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    ''' <summary>
    ''' A query editor as the repository explorer makes one: a solution on the stand-in's
    ''' connection, the MDX imported from a file.
    ''' </summary>
    Friend Function NewEditor(ByVal mdx As String) As QueryEditor
        If mvarSolution Is Nothing Then
            Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
            Dim MyError As VirtualErrorInfoBase = Nothing
            Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
            File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
            Dim MyClient As New Client(mvarRoot)
            Dim MyProject As New Project(MyClient, MyProjectFile)
            Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
            mvarSolution = New Solution(MyProject)
            mvarSolution.ItemName = "Main"
            mvarSolution.ServerName = mvarServer.SalesConnection.ServerName
            mvarSolution.DatabaseName = "Sales"
            mvarSolution.CubeName = "Sales"
            Assert.True(MyProject.RegisterSolution(mvarSolution, MyError), "solution")
            ' The connection the explorer registers for the solution's server, database and cube.
            Dim MyConnection As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", mvarSolution.ServerName, "", "Sales", "Sales", Date.Now, "u")
            Assert.True(MyClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError), "connection")
        End If
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Query" & Guid.NewGuid().ToString("N") & ".mdx")
        File.WriteAllText(MyMdxFile, mdx, System.Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = mvarSolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = mvarSolution.ServerName
        MyTemp.DatabaseName = mvarSolution.DatabaseName
        MyTemp.CubeName = mvarSolution.CubeName
        Dim MyEditor As QueryEditor = mvarSolution.AddManager4Query(MyTemp)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyEditor.Cube))
        Return MyEditor
    End Function

    ''' <summary>
    ''' The results window's table (FormQueryResultsSource.InitialiseControls): on a form, with the
    ''' main window's image lists, handed the editor and the cell set the editor's cube returned
    ''' (without WithCellSet, handed the editor alone to run its query itself).
    ''' </summary>
    Private Function ShowResult(ByVal MyEditor As QueryEditor, ByRef MyCellSet As Adomd.CellSet, Optional ByVal WithCellSet As Boolean = True) As CubePlayerResultsTableSource
        Dim MyError As VirtualErrorInfoBase = Nothing
        MyCellSet = MyEditor.Cube.ExecuteCellSet(MyEditor.MdxCommand, MyError)
        Dim MyTable As New CubePlayerResultsTableSource With {.Dock = DockStyle.Fill, .ShowHeaders = True}
        Dim MyIcons As New ImageList
        For i As Integer = 1 To 256
            MyIcons.Images.Add(New Bitmap(16, 16))
        Next
        MyTable.ImageList16 = MyIcons : MyTable.ImageList16Olap = MyIcons : MyTable.ImageList16KPI = MyIcons : MyTable.ImageList32KPI = MyIcons
        Dim MyWindow As New Form
        MyWindow.Controls.Add(MyTable)
        MyWindow.Show()
        Dim MyErrors As New List(Of String)
        AddHandler MyTable.PropertyChanged, Sub(ByRef sender As CubePlayerBaseSource, p As CubePlayerBaseSource.PropertyEnum, ByRef data As Object)
                                                If p = CubePlayerBaseSource.PropertyEnum.ErrorInformation Then MyErrors.Add(CType(data, VirtualErrorInfoBase).Description)
                                            End Sub
        If WithCellSet Then MyTable.ExecuteQuery(MyEditor, MyCellSet) Else MyTable.ExecuteQuery(MyEditor)
        Assert.Empty(MyErrors)
        Return MyTable
    End Function

    Private Shared Function Text(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal r As Integer, ByVal c As Integer) As String
        Return Convert.ToString(grid(r, c)).TrimStart("·"c, " "c)
    End Function

    <Fact>
    Public Sub ResultTable_ShowsTheCellSetUnderItsHeaders()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet).GridQueryResults
        Dim MyColumns As Adomd.PositionCollection = MyCellSet.Axes(0).Positions
        Dim MyRows As Adomd.PositionCollection = MyCellSet.Axes(1).Positions
        Assert.Equal(3, MyRows.Count)
        Assert.Equal(New Integer() {1 + MyRows.Count, 1 + MyColumns.Count}, New Integer() {grid.Rows.Count, grid.Cols.Count})
        Assert.Equal(New Integer() {1, 1}, New Integer() {grid.Rows.Fixed, grid.Cols.Fixed})
        For c As Integer = 0 To MyColumns.Count - 1
            Assert.Equal(MyColumns(c).Members(0).Caption, Text(grid, 0, 1 + c))
        Next
        Assert.Equal(New String() {"Amount", "Quantity"}, {Text(grid, 0, 1), Text(grid, 0, 2)})
        For r As Integer = 0 To MyRows.Count - 1
            Assert.Equal(MyRows(r).Members(0).Caption, Text(grid, 1 + r, 0))
            For c As Integer = 0 To MyColumns.Count - 1
                Assert.Equal(MyCellSet.Cells(c, r).FormattedValue, Text(grid, 1 + r, 1 + c))
            Next
        Next
        Assert.Contains("Bikes", Enumerable.Range(1, MyRows.Count).Select(Function(r) Text(grid, r, 0)))
    End Sub

    ''' <summary>
    ''' An exception rule saved on the query (the exceptions dialog's AddExceptionMember) colours
    ''' the measure's cells that lie past its limits with the rule's maximum colour.
    ''' </summary>
    <Fact>
    Public Sub ExceptionRule_ColoursTheCellsPastTheMaximum()
        Dim MyEditor As QueryEditor = NewEditor(CategoriesByMeasures)
        Dim MyRule As New QueryMeasure With {.MeasureName = "[Measures].[Amount]", .MeasureCaption = "Amount", .IsExceptionDefined = True,
            .MinimumValue = 0, .MaximumValue = 100000, .MaximumBackColor = Color.Red, .MaximumForeColor = Color.White, .MinimumBackColor = Color.Blue, .MinimumForeColor = Color.White}
        ' The exceptions dialog saves the rule with the grid styles of its two colours.
        Dim MyStyles As C1.Win.C1FlexGrid.CellStyleCollection = New C1.Win.C1FlexGrid.C1FlexGrid().Styles
        Dim MyMax As C1.Win.C1FlexGrid.CellStyle = MyStyles.Add("Max")
        MyMax.BackColor = Color.Red : MyMax.ForeColor = Color.White
        Dim MyMin As C1.Win.C1FlexGrid.CellStyle = MyStyles.Add("Min")
        MyMin.BackColor = Color.Blue : MyMin.ForeColor = Color.White
        MyEditor.AddExceptionMember(MyRule, MyMax.BuildString(), MyMin.BuildString(), True, True)
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = ShowResult(MyEditor, MyCellSet).GridQueryResults
        For r As Integer = 0 To MyCellSet.Axes(1).Positions.Count - 1
            Dim MyAmount As Double = CDbl(MyCellSet.Cells(0, r).Value)
            Dim MyStyle As C1.Win.C1FlexGrid.CellStyle = grid.GetCellStyle(1 + r, 1)
            Assert.Equal(MyAmount > 100000, MyStyle IsNot Nothing AndAlso MyStyle.BackColor.ToArgb() = Color.Red.ToArgb())
            ' Quantity has no rule.
            Dim MyOther As C1.Win.C1FlexGrid.CellStyle = grid.GetCellStyle(1 + r, 2)
            Assert.False(MyOther IsNot Nothing AndAlso MyOther.BackColor.ToArgb() = Color.Red.ToArgb())
        Next
    End Sub

    ''' <summary>
    ''' Table Settings' Apply on the data style (ApplayStyleHotFix) writes each exception's grid
    ''' styles back to the rule: the maximum's style stays the maximum's, the minimum's the minimum's.
    ''' </summary>
    <Fact>
    Public Sub TableSettings_ApplyDataStyle_KeepsTheExceptionsMaximumStyle()
        Dim MyEditor As QueryEditor = NewEditor(CategoriesByMeasures)
        Dim MyRule As New QueryMeasure With {.MeasureName = "[Measures].[Amount]", .MeasureCaption = "Amount", .IsExceptionDefined = True,
            .MinimumValue = 0, .MaximumValue = 100000, .MaximumBackColor = Color.Red, .MaximumForeColor = Color.White, .MinimumBackColor = Color.Blue, .MinimumForeColor = Color.White}
        Dim MyStyles As C1.Win.C1FlexGrid.CellStyleCollection = New C1.Win.C1FlexGrid.C1FlexGrid().Styles
        Dim MyMax As C1.Win.C1FlexGrid.CellStyle = MyStyles.Add("Max")
        MyMax.BackColor = Color.Red : MyMax.ForeColor = Color.White
        Dim MyMin As C1.Win.C1FlexGrid.CellStyle = MyStyles.Add("Min")
        MyMin.BackColor = Color.Blue : MyMin.ForeColor = Color.White
        MyEditor.AddExceptionMember(MyRule, MyMax.BuildString(), MyMin.BuildString(), True, True)
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(MyEditor, Nothing)
        Dim MyProperties As New QueryContextTableProperty
        MyProperties.InitialiseControlState(MyTable)
        GetType(QueryContextTableProperty).GetMethod("ApplayStyleHotFix", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MyProperties, {MyTable.GridQueryResults.Styles("DataStyle")})
        Dim MyException As QueryException = MyEditor.QueryExceptions("Amount")
        MyStyles.Add("ReadMax").ParseString(MyException.MaxStyle)
        MyStyles.Add("ReadMin").ParseString(MyException.MinStyle)
        Assert.Equal(Color.Red.ToArgb(), MyStyles("ReadMax").BackColor.ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), MyStyles("ReadMin").BackColor.ToArgb())
    End Sub

    ''' <summary>
    ''' The table menu's Sort Ascending on a measure column (SortGridByColumnMenu): a row whose
    ''' cell holds no user data counts as empty, and the other rows still come in value order.
    ''' </summary>
    <Fact>
    Public Sub SortByMenu_RowWithoutACell_SortsTheOthersByValue()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        grid.SetUserData(grid.Rows.Fixed + 2, 1, Nothing)
        GetType(QueryTableResult).GetMethod("SortGridByColumnMenu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MyTable.QueryTableResult, {grid, 1, SortModeEnum.Ascending})
        Dim MyValues As Double() = Enumerable.Range(grid.Rows.Fixed, MyCellSet.Axes(1).Positions.Count).Select(Function(r) If(grid.GetUserData(r, 1) Is Nothing, 0, CDbl(If(CType(grid.GetUserData(r, 1), Adomd.Cell).Value, 0)))).ToArray()
        Assert.Equal(MyValues.OrderBy(Function(v) v), MyValues)
    End Sub

    ''' <summary>
    ''' The explorer's Delete of a query's history (UnRegisterHistories) removes every entry, from
    ''' the query and from its file: the first entry stayed.
    ''' </summary>
    <Fact>
    Public Sub DeleteHistories_RemovesEveryEntry()
        Dim MyEditor As QueryEditor = NewEditor(CategoriesByMeasures)
        For Each MyMdx As String In {CategoriesByMeasures, CategoriesByMeasures.Replace("[Quantity]", "[Amount]")}
            Assert.True(New QueryHistory(MyEditor, InternalDrillTypeEnum.Base).CreateXMLNode(MyMdx), MyMdx)
        Next
        Assert.Equal(2, MyEditor.QueryHistories.Count)
        Assert.True(MyEditor.UnRegisterHistories(Nothing))
        Assert.Equal(0, MyEditor.QueryHistories.Count)
        Assert.Equal(0, New QueryEditor(MyEditor.Solution, MyEditor.ItemFile).QueryHistories.Count)
    End Sub

    ''' <summary>
    ''' The results window's Undo to a step it has not revisited yet hands the step's query to the
    ''' table without a history entry (OnReExecuteMeasures1): the table runs it.
    ''' </summary>
    <Fact>
    Public Sub ReExecuteWithoutAHistoryEntry_RunsTheStepsQuery()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        MyTable.OnReExecuteMeasures1(CategoriesByMeasures.Replace(", [Measures].[Quantity]", ""))
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do While (MyTable.CPAsynQuery Is Nothing OrElse MyTable.CPAsynQuery.IsBusy OrElse MyTable.GridQueryResults.Cols.Count <> 2) AndAlso MyWait.Elapsed.TotalSeconds < 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Assert.Equal(New Integer() {4, 2}, New Integer() {grid.Rows.Count, grid.Cols.Count})
        Assert.Equal("Amount", Text(grid, 0, 1))
    End Sub

    ''' <summary>The table's Change Axes command runs the query again with rows and columns exchanged.</summary>
    <Fact>
    Public Sub ChangeAxes_ExchangesRowsAndColumns()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        MyTable.OnMenuTableChangeAxis(Nothing, EventArgs.Empty)
        ' The table runs the swapped query on a worker thread; the window's message loop takes its result.
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do While (MyTable.CPAsynQuery Is Nothing OrElse MyTable.CPAsynQuery.IsBusy OrElse MyTable.GridQueryResults.Rows.Count = 0) AndAlso MyWait.Elapsed.TotalSeconds < 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyRows As Adomd.PositionCollection = MyCellSet.Axes(1).Positions
        Assert.Equal(New Integer() {3, 1 + MyRows.Count}, New Integer() {grid.Rows.Count, grid.Cols.Count})
        Assert.Equal(New String() {"Amount", "Quantity"}, {Text(grid, 1, 0), Text(grid, 2, 0)})
        For r As Integer = 0 To MyRows.Count - 1
            Assert.Equal(MyRows(r).Members(0).Caption, Text(grid, 0, 1 + r))
            Assert.Equal(MyCellSet.Cells(0, r).FormattedValue, Text(grid, 1, 1 + r))
            Assert.Equal(MyCellSet.Cells(1, r).FormattedValue, Text(grid, 2, 1 + r))
        Next
    End Sub

    ''' <summary>
    ''' Categories drilled to their products: the table shows each category's row, the subtotal, above
    ''' its products' rows, and the subtotal equals their sum.
    ''' </summary>
    <Fact>
    Public Sub DrilledTable_SubtotalRowIsTheSumOfItsMembers()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = ShowResult(NewEditor("SELECT {[Measures].[Amount], [Measures].[Quantity]} ON COLUMNS, {DESCENDANTS([Product].[Product].[Category].Members, [Product].[Product].[Product], SELF_AND_BEFORE)} ON ROWS FROM [Sales]"), MyCellSet).GridQueryResults
        Dim MyValue As Func(Of Integer, Integer, Double) = Function(r, c) If(Text(grid, r, c) = "", 0, Double.Parse(Text(grid, r, c), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture))
        Dim MySubtotals As Integer = 0
        Dim r0 As Integer = 1
        While r0 < grid.Rows.Count
            Dim MyParent As Adomd.Member = MyCellSet.Axes(1).Positions(r0 - 1).Members(0)
            Dim r1 As Integer = r0 + 1
            While r1 < grid.Rows.Count AndAlso MyCellSet.Axes(1).Positions(r1 - 1).Members(0).LevelDepth > MyParent.LevelDepth
                r1 += 1
            End While
            Assert.True(r1 - r0 > 1, MyParent.Caption & " has members")
            For c As Integer = 1 To 2
                Assert.Equal(MyValue(r0, c), Enumerable.Range(r0 + 1, r1 - r0 - 1).Sum(Function(r) MyValue(r, c)), 2)
            Next
            MySubtotals += 1
            r0 = r1
        End While
        Assert.Equal(3, MySubtotals)
    End Sub


    ''' <summary>
    ''' The table's subtotals command adds a subtotal row below the categories; each of its values
    ''' is the sum of the categories' values.
    ''' </summary>
    <Fact>
    Public Sub SubtotalsCommand_SubtotalRowIsTheSumOfItsMembers()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        MyTable.OnMenuTableResultsDisplayNormalSubTotal(Nothing, EventArgs.Empty)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyRows As List(Of Integer) = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).ToList()
        Dim MySubtotal As Integer = MyRows.Single(Function(r) grid.Rows(r).IsNode)
        MyRows.Remove(MySubtotal)
        Assert.Equal(MyCellSet.Axes(1).Positions.Count, MyRows.Count)
        For c As Integer = 0 To MyCellSet.Axes(0).Positions.Count - 1
            Dim MyColumn As Integer = grid.Cols.Count - MyCellSet.Axes(0).Positions.Count + c
            Assert.Equal(Enumerable.Range(0, MyRows.Count).Sum(Function(r) CDbl(MyCellSet.Cells(c, r).Value)), CDbl(grid(MySubtotal, MyColumn)), 2)
            Assert.Equal(MyRows.Sum(Function(r) Double.Parse(Text(grid, r, MyColumn), Globalization.CultureInfo.InvariantCulture)), CDbl(grid(MySubtotal, MyColumn)), 2)
        Next
    End Sub

    ''' <summary>
    ''' The table's sums-at-the-bottom command, the measures on columns, adds one sum row below the
    ''' categories (as the full display does), holding under each measure the sum of its values.
    ''' </summary>
    <Fact>
    Public Sub SumsBottomCommand_SumRowIsTheSumOfTheRowsAbove()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        MyTable.OnMenuTableResultsDisplaySumsBottom(Nothing, EventArgs.Empty)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyRows As List(Of Integer) = Enumerable.Range(grid.Rows.Fixed, MyCellSet.Axes(1).Positions.Count).ToList()
        Dim MySum As Integer = grid.Rows.Fixed + MyRows.Count
        Assert.Equal(MySum + 1, grid.Rows.Count)
        For c As Integer = 0 To MyCellSet.Axes(0).Positions.Count - 1
            Dim MyColumn As Integer = grid.Cols.Count - MyCellSet.Axes(0).Positions.Count + c
            Assert.Equal(Enumerable.Range(0, MyRows.Count).Sum(Function(r) CDbl(MyCellSet.Cells(c, r).Value)), CDbl(grid(MySum, MyColumn)), 2)
            Assert.Equal(MyRows.Sum(Function(r) Double.Parse(Text(grid, r, MyColumn), Globalization.CultureInfo.InvariantCulture)), CDbl(grid(MySum, MyColumn)), 2)
        Next
    End Sub

    ''' <summary>
    ''' The editor's query run as the results window runs it, ExecuteQuery(editor): on a worker
    ''' thread, its cell set shown when the window's message loop takes the completion.
    ''' </summary>
    <Fact>
    Public Sub EditorQuery_RunInTheBackground_FillsTheGrid()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyEditor As QueryEditor = NewEditor("SELECT {[Measures].[Amount]} ON 0, [Product].[Product].[Category].MEMBERS ON 1 FROM [Sales]")
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(MyEditor, MyCellSet, False)
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do While (MyTable.CPAsynQuery Is Nothing OrElse MyTable.CPAsynQuery.IsBusy OrElse MyTable.GridQueryResults.Rows.Count = 0) AndAlso MyWait.Elapsed.TotalSeconds < 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Assert.Equal(New Integer() {4, 2}, New Integer() {grid.Rows.Count, grid.Cols.Count})
        For r As Integer = 0 To 2
            Assert.Equal(MyCellSet.Axes(1).Positions(r).Members(0).Caption, Text(grid, 1 + r, 0))
            Assert.Equal(MyCellSet.Cells(0, r).FormattedValue, Text(grid, 1 + r, 1))
        Next
    End Sub

    ''' <summary>
    ''' A colour range on Amount (DisplayRanges, as the table settings' ranges run it): the Amount
    ''' cells whose value lies in the range take its colour; Amount's other cells and Quantity's keep theirs.
    ''' </summary>
    <Fact>
    Public Sub Ranges_ColourOnlyTheCellsInTheirRange()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        With MyTable.QueryTableResult
            .DoIHaveRanges = True : .RangeMeasure = "[Measures].[Amount]" : .RangeNumber = 1 : .RangeDirection = False
            .RangeMinimum = New List(Of Double) From {0} : .RangeMaximum = New List(Of Double) From {100000}
            .RangeBackColor = New List(Of Color) From {Color.Yellow} : .RangeForeColor = New List(Of Color) From {Color.Black}
            .DisplayRanges(grid)
        End With
        Dim MyYellow As Func(Of Integer, Integer, Boolean) = Function(r, c) grid.GetCellStyleDisplay(r, c).BackColor.ToArgb() = Color.Yellow.ToArgb()
        Dim MyRows As Integer = MyCellSet.Axes(1).Positions.Count
        Assert.Contains(True, Enumerable.Range(0, MyRows).Select(Function(r) CDbl(MyCellSet.Cells(0, r).Value) >= 100000))
        For r As Integer = 0 To MyRows - 1
            Assert.Equal(CDbl(MyCellSet.Cells(0, r).Value) < 100000, MyYellow(1 + r, 1))
            Assert.False(MyYellow(1 + r, 2), "Quantity")
        Next
    End Sub

    ''' <summary>
    ''' Row colours (SetTableExtendedTableProperties_SetRowColors), two rules as the extended table
    ''' settings save them: the first for a hierarchy the table does not show, the second for Bikes.
    ''' The first is passed over and Bikes' row is still painted; the other rows stay plain.
    ''' </summary>
    <Fact>
    Public Sub RowColors_RuleOfAHierarchyNotShown_LeavesTheNextRule()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyBikes As Adomd.Member = MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position)().Select(Function(p) p.Members(0)).First(Function(m) m.Caption = "Bikes")
        Dim MyHierarchy As String = MyBikes.LevelName.Substring(0, MyBikes.LevelName.LastIndexOf(".["))
        Dim MyRule As String = "{0}||{1}||{2}||" & Color.Black.ToArgb() & "||" & Color.Yellow.ToArgb() & "||" & grid.Font.Name & "||1 - none ...||||||"
        MyTable.QueryTableResult.RowColorsMembersSet = String.Format(MyRule, "[Region].[Region]", "[Region].[Region].&[North]", "North") & String.Format(MyRule, MyHierarchy, MyBikes.UniqueName, "Bikes")
        MyTable.QueryTableResult.SetTableExtendedTableProperties_SetRowColors(grid)
        For r As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            Dim MyStyle As C1.Win.C1FlexGrid.CellStyle = grid.GetCellStyle(r, grid.Cols.Count - 1)
            Assert.Equal(Text(grid, r, 0) = "Bikes", MyStyle IsNot Nothing AndAlso MyStyle.BackColor.ToArgb() = Color.Yellow.ToArgb())
        Next
    End Sub

    ''' <summary>
    ''' The full display of products with their Color property on the rows: each product's name stays
    ''' in the level column, and its colour goes into the property column beside it.
    ''' </summary>
    <Fact>
    Public Sub FullDisplay_RowMemberProperty_GoesBesideTheLevelColumn()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor("SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Product].Members} DIMENSION PROPERTIES [Product].[Product].[Product].[Color] ON ROWS FROM [Sales]"), MyCellSet)
        MyTable.OnMenuTableDisplayFull(Nothing, EventArgs.Empty)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyRows As Adomd.PositionCollection = MyCellSet.Axes(1).Positions
        Dim MyFirst As Integer = grid.Rows.Count - MyRows.Count
        Dim MyLevel As Integer = Enumerable.Range(0, grid.Cols.Count).First(Function(c) Text(grid, MyFirst, c) = MyRows(0).Members(0).Caption)
        For r As Integer = 0 To MyRows.Count - 1
            Assert.Equal(MyRows(r).Members(0).Caption, Text(grid, MyFirst + r, MyLevel))
            Assert.Equal(Convert.ToString(MyRows(r).Members(0).MemberProperties(0).Value), Text(grid, MyFirst + r, MyLevel + 1))
        Next
    End Sub

    ''' <summary>
    ''' Subtotals of the full display moved above their rows (the table's above/below command), over
    ''' categories by regions by years: each region's total row in a category is labelled with its region.
    ''' </summary>
    <Fact>
    Public Sub FullDisplay_SubtotalsAbove_LabelEachRegionTotal()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor("SELECT {[Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} * {[Region].[Region].[Region].Members} * {[Date].[Date].[Year].Members} ON ROWS FROM [Sales]"), MyCellSet)
        MyTable.OnMenuTableDisplayFull(Nothing, EventArgs.Empty)
        MyTable.OnMenuTableResultsDisplayNormalSubTotal(Nothing, EventArgs.Empty)
        GetType(CubePlayerTableSource).GetMethod("OnMenuSetSubtotalAboveBelow", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MyTable, {New ToolStripMenuItem With {.Tag = "TOP"}, EventArgs.Empty})
        Assert.True(MyTable.QueryTableResult.bIsSubtotalAtTableTop)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyTotals As List(Of Integer) = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).Where(Function(r) grid.Rows(r).IsNode AndAlso grid.Rows(r).Node.Level = 1).ToList()
        Assert.Equal(12, MyTotals.Count)
        For Each r As Integer In MyTotals
            Dim MyData As Integer = Enumerable.Range(r, grid.Rows.Count - r).First(Function(d) Not grid.Rows(d).IsNode)
            Assert.Equal("Total " & Text(grid, MyData, 1), Text(grid, r, 1))
        Next
    End Sub

    ''' <summary>
    ''' A saved column definition that names only the category (as the table's insert-columns dialog
    ''' hands it on), over categories by measures on the columns: both of the category's columns
    ''' are hidden, the next category's stay shown.
    ''' </summary>
    <Fact>
    Public Sub SavedColumnOfACategory_HidesEachOfItsColumns()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor("SELECT {[Product].[Product].[Category].Members} * {[Measures].[Amount], [Measures].[Quantity]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"), MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyCategory As String = "[Product].[Product]||" & MyCellSet.Axes(0).Positions(0).Members(0).UniqueName
        MyTable.QueryTableResult.SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(grid, MyCategory, MyCategory, False)
        Dim MyFirst As Integer = grid.Cols.Count - MyCellSet.Axes(0).Positions.Count
        Assert.Equal(New Boolean() {False, False, True}, {grid.Cols(MyFirst).Visible, grid.Cols(MyFirst + 1).Visible, grid.Cols(MyFirst + 2).Visible})
    End Sub

    ''' <summary>
    ''' A pivot table's column set (GeneatePivotTableMDX_Pivot) over measures by regions, with the
    ''' regions' All member active: the set runs and gives the All member and each region.
    ''' </summary>
    <Fact>
    Public Sub PivotColumns_MeasuresFirst_GiveTheAllMemberAndEachRegion()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyEditor As QueryEditor = NewEditor("SELECT {[Measures].[Quantity]} * {[Region].[Region].[Region].Members} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]")
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(MyEditor, MyCellSet)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim MyPivot As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
        For Each h As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyTable.QueryTableResult.CPColumnQueryHierarchies
            If Not h.IsMeasureHierarchy Then MyPivot.Add(h.UniqueName.ToUpper(), New Dictionary(Of String, Dictionary(Of String, String)) From {{h.Levels(0).UniqueName.ToUpper(), New Dictionary(Of String, String) From {{h.AllMember.ToUpper(), "active"}}}})
        Next
        MyTable.IQueryTableStyle.SetValue("PivotHcolumns", MyPivot)
        Dim MyAxis As String = CStr(GetType(CubePlayerTableSource).GetMethod("GeneatePivotTableMDX_Pivot", Flags).Invoke(MyTable, {Nothing, 0}))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyPivotSet As Adomd.CellSet = MyEditor.Cube.ExecuteCellSet("SELECT " & MyAxis & " ON COLUMNS FROM [Sales]", MyError)
        Assert.True(MyError Is Nothing, MyAxis)
        Assert.Equal(1 + MyCellSet.Axes(0).Positions.Count, MyPivotSet.Axes(0).Positions.Count)
    End Sub

    ''' <summary>
    ''' The printed table's information block (as the subtotals window prints it): its captions
    ''' are bold, and the document's own style, which its values and the rest of the document
    ''' take, stays as it was.
    ''' </summary>
    <Fact>
    Public Sub PrintedTableInfo_LeavesTheDocumentStyleAsItWas()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(CategoriesByMeasures), MyCellSet)
        Using MyDocument As New QueryContextPrintDocument()
            MyDocument.InsertQueryTableResultInfo(MyTable.QueryTableResult)
            Assert.False(MyDocument.Style.Font.Bold)
        End Using
    End Sub

    ''' <summary>
    ''' Organize Members of three regions: a lower row ticked and Check All leave Move Up on, the
    ''' top row is then selected from the keyboard and Move Up pressed: every row stays in the list.
    ''' </summary>
    <Fact>
    Public Sub OrganizeMembers_MoveUpOnTheTopRow_KeepsEveryRow()
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = NewEditor(CategoriesByMeasures).Cube
        Dim MyMembers As IList = {"North", "South", "East"}.Select(Function(n) MyCube.MemberFromUniqueName("[Region].[Region].&[" & n & "]")).ToList()
        Dim MyDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogOrganizeSearchMembers(CType(MyMembers(0), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).Heirarchy, MyMembers)
        MyDialog.Show()
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MyDialog, {EventArgs.Empty})
        Dim MyList As ListView = CType(MyDialog.Controls.Find("ListViewControl", True)(0), ListView)
        Dim MyTools As ToolStrip = CType(MyDialog.Controls.Find("ToolStripGeneral", True)(0), ToolStrip)
        Dim MyRows As String() = MyList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
        MyList.Items(1).Checked = True
        MyTools.Items("TSCheckAll").PerformClick()
        Assert.True(MyTools.Items("TSMoveUp").Enabled)
        MyList.SelectedItems.Clear()
        MyList.Items(0).Selected = True
        MyTools.Items("TSMoveUp").PerformClick()
        Assert.Equal(MyRows, MyList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        MyDialog.Close()
    End Sub

    ''' <summary>
    ''' A cell format, a hidden row and a row hierarchy added through a static result's clone stay
    ''' out of the result it was cloned from.
    ''' </summary>
    <Fact>
    Public Sub StaticResultClone_KeepsItsOwnCollections()
        Dim MyResult As New QueryStaticResult(Nothing)
        Dim MyClone As QueryStaticResult = MyResult.clone()
        MyClone.CellsFormat.Add("1,1", "#,0")
        MyClone.HidenRowsList.Add("[Product].[Bikes]", "1")
        MyClone.RowHeirarchies.Add(New QueryStaticReportHierarchy("Product", "[Product].[Product]", "Product", "[Product]"))
        Assert.Equal({0, 0, 0}, {MyResult.CellsFormat.Count, MyResult.HidenRowsList.Count, MyResult.RowHeirarchies.Count})
        Assert.Equal({1, 1, 1}, {MyClone.CellsFormat.Count, MyClone.HidenRowsList.Count, MyClone.RowHeirarchies.Count})
    End Sub

    ''' <summary>
    ''' Measures on rows of a server of 2008 or later, the middle row's measure not among the
    ''' result's measures: the fill steps over that row and still writes the last row (it stayed
    ''' on the middle row to the end).
    ''' </summary>
    <Fact>
    Public Sub MeasuresOnRows_RowWithoutItsMeasure_LeavesTheNextRowsFilled()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyEditor As QueryEditor = NewEditor("SELECT {[Region].[Region].[Region].Members} ON COLUMNS, {[Measures].[Amount], [Measures].[Average Price], [Measures].[Quantity]} ON ROWS FROM [Sales]")
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(MyEditor, MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyLast As Integer = grid.Rows.Count - 1
        Dim MyShown As String = Text(grid, MyLast, grid.Cols.Count - 1)
        MyTable.QueryTableResult.QueryMeasures.RemoveAt(1)
        grid(MyLast, grid.Cols.Count - 1) = Nothing
        Dim MyServerType As MethodInfo = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server).GetMethod("SetServerType", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim MyOldType As Object = MyEditor.Cube.ServerType
        MyServerType.Invoke(MyEditor.Cube.Server, {GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.OlapServerType_SQL_2008})
        Try
            GetType(QueryTableResult).GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(m) m.Name = "ShowQueryResultsDataFast" AndAlso m.GetParameters().Length = 5).Invoke(MyTable.QueryTableResult, {grid, True, Nothing, Nothing, True})
        Finally
            MyServerType.Invoke(MyEditor.Cube.Server, {MyOldType})
        End Try
        Assert.Equal(MyCellSet.Cells(grid.Cols.Count - 2, 2).FormattedValue, MyShown)
        Assert.Equal(MyShown, Text(grid, MyLast, grid.Cols.Count - 1))
    End Sub

    ''' <summary>
    ''' The full display's row-wise fill of an OEBU cube, measures on columns, with a server back
    ''' colour on a measure's cells: those cells take a combined style of their own and the other
    ''' measure's cells stay plain (the style was added only when it existed, so the colour went
    ''' into the measure style that both columns share).
    ''' </summary>
    <Fact>
    Public Sub FullDisplay_ServerBackColor_ColoursOnlyItsOwnCells()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyEditor As QueryEditor = NewEditor("WITH MEMBER [Measures].[Red] AS [Measures].[Amount], BACK_COLOR = 255 SELECT {[Measures].[Amount], [Measures].[Red]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales] CELL PROPERTIES VALUE, FORMATTED_VALUE, BACK_COLOR")
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(MyEditor, MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim MyServerType As MethodInfo = GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Server).GetMethod("SetServerType", Flags)
        Dim MyOldType As Object = MyEditor.Cube.ServerType
        MyServerType.Invoke(MyEditor.Cube.Server, {GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.OEBUCube})
        Try
            GetType(QueryTableResult).GetMethods(Flags).First(Function(m) m.Name = "PrepareGridDataArrayFull" AndAlso m.GetParameters().Length = 1).Invoke(MyTable.QueryTableResult, {grid})
            GetType(QueryTableResult).GetMethod("ShowQueryResultsData", Flags).Invoke(MyTable.QueryTableResult, {grid, True, Nothing, Nothing, True})
        Finally
            MyServerType.Invoke(MyEditor.Cube.Server, {MyOldType})
        End Try
        ' Amount's own cells stay plain (the shared measure style took the red of the other column's).
        For r As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            Assert.Equal({Color.White.ToArgb(), Color.Red.ToArgb()}, {grid.GetCellStyle(r, 1).BackColor.ToArgb(), grid.GetCellStyle(r, 2).BackColor.ToArgb()})
        Next
    End Sub

    ''' <summary>
    ''' A server back colour on one cell of a measure, cell properties on: in the default display and
    ''' in the full one the measure's other cells stay plain (the colour was written onto the
    ''' measure's style that the other cells' combined styles are made from).
    ''' </summary>
    <Fact>
    Public Sub ServerBackColor_OnOneCell_LeavesTheMeasuresOtherCellsPlain()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyEditor As QueryEditor = NewEditor("WITH MEMBER [Measures].[Big] AS [Measures].[Amount], BACK_COLOR = IIF([Measures].[Amount] > 100000, 255, NULL) SELECT {[Measures].[Big]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales] CELL PROPERTIES VALUE, FORMATTED_VALUE, BACK_COLOR")
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(MyEditor, MyCellSet)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' Only Bikes passes 100000; Clothing and Accessories get no back colour from the server.
        Assert.Equal({"255", "", ""}, Enumerable.Range(0, 3).Select(Function(r) Convert.ToString(MyCellSet.Cells(0, r).CellProperties("BACK_COLOR").Value)))
        For Each MyFull As Boolean In {False, True}
            If MyFull Then
                GetType(QueryTableResult).GetMethods(Flags).First(Function(m) m.Name = "PrepareGridDataArrayFull" AndAlso m.GetParameters().Length = 1).Invoke(MyTable.QueryTableResult, {grid})
                GetType(QueryTableResult).GetMethod("ShowQueryResultsData", Flags).Invoke(MyTable.QueryTableResult, {grid, True, Nothing, Nothing, True})
            End If
            Assert.Equal({Color.Red.ToArgb(), Color.White.ToArgb(), Color.White.ToArgb()}, Enumerable.Range(grid.Rows.Fixed, 3).Select(Function(r) grid.GetCellStyle(r, grid.Cols.Fixed).BackColor.ToArgb()))
        Next
    End Sub

End Class
