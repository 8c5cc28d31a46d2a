Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The result table's mini graphs, Show Me and exception rules, over products by region and
''' measure, as the main window's Minigraph and Table tabs start them.
''' </summary>
Partial Public Class ResultTableTests

    Private Const ProductsByRegion As String = "SELECT CrossJoin({[Region].[Region].[Region].Members}, {[Measures].[Amount], [Measures].[Quantity]}) ON COLUMNS, {[Product].[Product].[Product].Members} ON ROWS FROM [Sales]"

    ''' <summary>Runs a call that opens a dialog, a timer answering each form it shows.</summary>
    Private Shared Sub Answering(ByVal answer As Action(Of Form), ByVal work As Action)
        Dim MyTimer As New Timer With {.Interval = 200}
        AddHandler MyTimer.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                         If f.Visible AndAlso f.Modal Then answer(f)
                                     Next
                                 End Sub
        MyTimer.Start()
        Try
            work()
        Finally
            MyTimer.Stop()
        End Try
    End Sub

    Private Shared Sub WaitForQuery(ByVal table As CubePlayerResultsTableSource)
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While table.CPAsynQuery IsNot Nothing AndAlso table.CPAsynQuery.IsBusy AndAlso MyWait.Elapsed.TotalSeconds < 20
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A bar mini graph for Amount and a line for Quantity, each merged over its region columns:
    ''' every product row gets one graph per measure, drawn from that row's four values.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_DrawEachRowsValuesInTheirMeasuresColumn()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim MyConfigs As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
        For Each MyKind As GarroTix.MiniGraph.MiniGraphType In {GarroTix.MiniGraph.MiniGraphType.Bar, GarroTix.MiniGraph.MiniGraphType.Line}
            Dim MyConfig As New GarroTix.MiniGraph.C1GraphConfiguration(MyKind.ToString) With {.MiniGraphType = MyKind, .MergeColumns = True}
            MyConfig.SetValue("measure", If(MyKind = GarroTix.MiniGraph.MiniGraphType.Bar, "[Measures].[Amount]", "[Measures].[Quantity]"))
            MyConfigs.Add(MyConfig)
        Next
        ' The main window shows the plain result first, then hands the table every measure's graph.
        MyTable.OnMenuTableResultsDisplayQueryResults(Nothing, EventArgs.Empty)
        MyTable.SetMiniGraph(MyConfigs)
        Application.DoEvents()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyRows As Adomd.PositionCollection = MyCellSet.Axes(1).Positions
        For r As Integer = 0 To MyRows.Count - 1
            Dim MyRow As Integer = grid.Rows.Fixed + r
            Dim MyGraphs As List(Of GarroTix.MiniGraph.IGraphRenderer) = Enumerable.Range(0, grid.Cols.Count).Select(Function(c) MyTable.MiniGraph.GetRenderer(MyRow, c)).Where(Function(g) g IsNot Nothing).Distinct().ToList()
            Assert.Equal(2, MyGraphs.Count)
            For m As Integer = 0 To 1
                Dim MyGraph As GarroTix.MiniGraph.IGraphRenderer = MyGraphs.First(Function(g) g.Configuration.GetValue(Of String)("measure") = MyConfigs(m).GetValue(Of String)("measure"))
                ' Columns alternate Amount, Quantity per region: this measure's four cells of the row.
                Dim MyValues As Double() = Enumerable.Range(0, 4).Select(Function(c) CDbl(If(MyCellSet.Cells(2 * c + m, r).Value, 0))).ToArray()
                Dim MyDrawn As Double(,) = MyGraph.Configuration.ValuesY
                Assert.Equal(MyValues, Enumerable.Range(0, MyDrawn.GetLength(1)).Select(Function(c) MyDrawn(0, c)).ToArray())
                Dim MyChart As C1.Win.C1Chart.C1Chart = CType(MyGraph.GetGraphControl(New Rectangle(0, 0, 80, 20)), C1.Win.C1Chart.C1Chart)
                Assert.Equal(If(m = 0, C1.Win.C1Chart.Chart2DTypeEnum.Bar, C1.Win.C1Chart.Chart2DTypeEnum.XYPlot), MyChart.ChartGroups(0).ChartType)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Show Me on the region columns with two regions left unticked: the table runs the analysis
    ''' query and shows only the regions it selects, with their values.
    ''' </summary>
    <Fact>
    Public Sub ShowMe_ShowsTheMembersItSelects()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim MyRegion As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = MyTable.QueryTableResult.CPColumnQueryHierarchies.Cast(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)().First(Function(h) Not h.IsMeasureHierarchy)
        Dim MyShown As New List(Of String)
        Answering(Sub(f)
                      MyShown.Add(f.GetType().Name)
                      If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogAnalysisIsolateMembers Then f.Close() : Return
                      ' The dialog fills itself when first activated, as a window manager activates it.
                      GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                      For Each MyItem As ListViewItem In CType(f.Controls.Find("ListViewControl", True)(0), ListView).Items
                          MyItem.Checked = MyItem.Text = "North" OrElse MyItem.Text = "East"
                      Next
                      CType(f.Controls.Find("ButtonNext", True)(0), Button).PerformClick()
                      CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                  End Sub, Sub() MyTable.OnMenuAnalysisIsolateMembers(MyRegion))
        Assert.Equal({"DialogAnalysisIsolateMembers"}, MyShown.Distinct())
        WaitForQuery(MyTable)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyColumns As IEnumerable(Of String) = Enumerable.Range(grid.Cols.Fixed, grid.Cols.Count - grid.Cols.Fixed).Select(Function(c) Text(grid, 0, c))
        Assert.Equal({"North", "North", "East", "East"}, MyColumns)
        ' Mountain Bike's North amount, as in the full result.
        Assert.Equal(MyCellSet.Cells(0, 0).FormattedValue, Text(grid, grid.Rows.Fixed, grid.Cols.Fixed))
    End Sub

    ''' <summary>
    ''' An Amount rule of minimum 1,000 and maximum 100,000 set in the exceptions dialog, which
    ''' opens without an error box: the cells below take the minimum colour, those above the
    ''' maximum colour, the others none, and every cell keeps its value.
    ''' </summary>
    <Fact>
    Public Sub ExceptionRule_ColoursTheCellsBelowAndAboveItsLimits()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim MyShown As New List(Of String)
        Answering(Sub(f)
                      MyShown.Add(f.GetType().Name)
                      If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefineExceptions Then f.Close() : Return
                      Dim MyList As C1.Win.C1FlexGrid.C1FlexGrid = CType(f.Controls.Find("C1FlexSubstitutionList", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
                      MyList.Row = 1
                      MyList(1, 5) = True
                      f.GetType().GetMethod("CheckValues", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
                      f.Controls.Find("C1MinimumValue", True)(0).Text = "1000"
                      f.Controls.Find("C1MaximumValue", True)(0).Text = "100000"
                      CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                  End Sub, Sub() MyTable.ExecuteExceptions())
        Assert.Equal({"DialogDefineExceptions"}, MyShown.Distinct())
        WaitForQuery(MyTable)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim MyRows As Adomd.PositionCollection = MyCellSet.Axes(1).Positions
        Dim MyBelow As New List(Of String), MyAbove As New List(Of String), MyPlain As New List(Of String)
        For r As Integer = 0 To MyRows.Count - 1
            For c As Integer = 0 To MyCellSet.Axes(0).Positions.Count - 1
                Dim MyCell As Adomd.Cell = MyCellSet.Cells(c, r)
                Assert.Equal(If(MyCell.FormattedValue, ""), Text(grid, grid.Rows.Fixed + r, grid.Cols.Fixed + c))
                Dim MyStyle As C1.Win.C1FlexGrid.CellStyle = grid.GetCellStyle(grid.Rows.Fixed + r, grid.Cols.Fixed + c)
                Dim MyName As String = If(MyStyle Is Nothing, "", MyStyle.Name)
                Dim MyValue As Double = CDbl(If(MyCell.Value, 0))
                Dim MyAmount As Boolean = c Mod 2 = 0 AndAlso MyCell.Value IsNot Nothing
                Assert.Equal(If(MyAmount AndAlso MyValue < 1000, "Amount_MINIMUM", If(MyAmount AndAlso MyValue > 100000, "Amount_MAXIMUM", "-")), If(MyName.EndsWith("_MINIMUM") OrElse MyName.EndsWith("_MAXIMUM"), MyName, "-"))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Emptying the exceptions dialog's Maximum box raises no error and keeps the last maximum:
    ''' empty text is no number, and a null value only where EmptyAsNull is set, which no form sets
    ''' (the box's handler read the null value as a number and threw).
    ''' </summary>
    <Fact>
    Public Sub ExceptionRule_EmptiedMaximumKeepsTheLastMaximum()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim MyError As Exception = Nothing
        Dim MyMaximum As C1.Win.C1Input.C1NumericEdit = Nothing
        Answering(Sub(f)
                      If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefineExceptions Then f.Close() : Return
                      MyMaximum = CType(f.Controls.Find("C1MaximumValue", True)(0), C1.Win.C1Input.C1NumericEdit)
                      Try
                          MyMaximum.Text = "100000"
                          MyMaximum.Text = ""
                      Catch ex As InvalidCastException
                          MyError = ex
                      End Try
                      CType(f.Controls.Find("ButtonCancel", True)(0), Button).PerformClick()
                  End Sub, Sub() MyTable.ExecuteExceptions())
        Assert.Null(MyError)
        Assert.Equal(100000.0, CDbl(MyMaximum.Value))
    End Sub

    ''' <summary>
    ''' An Amount rule stays when the exceptions dialog is opened again, its OK refused (a message
    ''' box) for a maximum below the minimum and the dialog then cancelled (the refused OK had
    ''' already switched every rule off).
    ''' </summary>
    <Fact>
    Public Sub ExceptionRule_RefusedOkThenCancelKeepsTheRule()
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim MyAmount As QueryMeasure = MyTable.QueryTableResult.QueryMeasures.Cast(Of QueryMeasure)().First()
        MyAmount.IsExceptionDefined = True
        MyAmount.MinimumValue = 1000
        MyAmount.MaximumValue = 100000
        Dim MyBoxes As Integer = 0
        Dim MyAnswered As Boolean = False
        Dim MyBoxAnswer As New Timer With {.Interval = 100}
        Dim CloseBoxes As Action = Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToArray()
                                           MyBoxes += 1
                                           f.Close()
                                       Next
                                   End Sub
        AddHandler MyBoxAnswer.Tick, Sub() CloseBoxes()
        MyBoxAnswer.Start()
        Try
            Answering(Sub(f)
                          If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefineExceptions Then CloseBoxes() : Return
                          If MyAnswered Then Return
                          MyAnswered = True
                          CType(f.Controls.Find("C1FlexSubstitutionList", True)(0), C1.Win.C1FlexGrid.C1FlexGrid).Row = 1
                          f.GetType().GetMethod("CheckValues", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, Nothing)
                          f.Controls.Find("C1MaximumValue", True)(0).Text = "10"
                          CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                          CType(f.Controls.Find("ButtonCancel", True)(0), Button).PerformClick()
                      End Sub, Sub() MyTable.ExecuteExceptions())
        Finally
            MyBoxAnswer.Stop()
        End Try
        Assert.Equal(1, MyBoxes)
        Assert.True(MyAmount.IsExceptionDefined)
    End Sub

    ''' <summary>
    ''' The main window's side of a designer's results table: it marks the table as a designer's
    ''' (DesignerCommandCheck) and takes the commands the table forwards (DesignerCommandDispatcher).
    ''' </summary>
    Private Class DesignerWindow
        Inherits Form
        Public Table As CubePlayerResultsTableSource
        Public ReadOnly Commands As New List(Of String)
        Public Function DesignerCommandCheck() As Boolean
            Table.IsItDesigner = True
            Return True
        End Function
        Public Sub DesignerCommandDispatcher(sender As Object, e As Object, MyCommand As String, MyHierarchy As Object, MyLevel As Object, MyMember As Object, MyMemberA As Object,
                                             MyMembersAsString As String, MyDDLevel As Object, MySource As String, FunctionType As String, Measure1 As Object, Measure2 As Object)
            Commands.Add(MyCommand & " " & MyMembersAsString)
        End Sub
    End Class

    ''' <summary>
    ''' A measure's Sum / Average of all in a designer's results table forwards both totals to the
    ''' designer, the bottom one and the right one (the right one was built and dropped).
    ''' </summary>
    <Theory>
    <InlineData("OnMeasureSumAll", "Sum")>
    <InlineData("OnMeasureAverageAll", "Avg")>
    Public Sub AllTotalsInADesigner_ForwardTheBottomAndTheRightTotal(ByVal handler As String, ByVal total As String)
        Dim MyCellSet As Adomd.CellSet = Nothing
        Dim MyTable As CubePlayerResultsTableSource = ShowResult(NewEditor(ProductsByRegion), MyCellSet)
        Dim MyDesigner As New DesignerWindow With {.Table = MyTable}
        Dim MyWindow As Form = MyTable.FindForm()
        MyWindow.TopLevel = False
        MyDesigner.Controls.Add(MyWindow)
        Dim MyAmount As Adomd.Member = MyCellSet.Axes(0).Positions(0).Members(1)
        Dim MyItem As New ToolStripMenuItem(MyAmount.Caption) With {.Tag = MyAmount}
        GetType(CubePlayerResultsTableSource).GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(MyTable, {MyItem, EventArgs.Empty})
        Dim MyPayload As String = "[Measures].[Amount]||||Amount||||[Measures]||||"
        Assert.Equal({total & "Bottom", total & "Right"}, MyDesigner.Commands.Select(Function(c) c.Split(" "c)(0)))
        Assert.All(MyDesigner.Commands, Sub(c) Assert.StartsWith(MyPayload, c.Split(" "c)(1)))
    End Sub

End Class
