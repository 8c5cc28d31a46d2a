' Drives the designer's KPIs tab through the shared main window and checks the results window it
' opens. It uses the shared helpers in MainWindowTests to build a designer, call non-public
' handlers and read non-public members. The first test works out the expected value and goal from
' the same per-row rule the server's fact rows follow. Each test closes the documents it opened,
' because the main window is shared across the whole test collection.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The designer's KPIs tab lists the cube's KPIs; its View KPIs command opens the KPI results
''' window, which shows each KPI's value, goal, status and trend over the whole cube.
''' </summary>
<Collection("Program")>
Public Class KpiResultsTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    ''' <summary>
    ''' A unique folder under the temp path for each test instance; Dispose deletes it with
    ''' everything the helpers wrote there.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' xUnit injects both fixtures; the program fixture must come from the "Program" collection,
    ''' since the class declares only the server as a class fixture.
    ''' </summary>
    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    <Fact>
    Public Sub KpisTab_ListsSalesTarget_AndViewKpisShowsItsResults()
        ' This is the collection's single window, so documents left open here would be seen by
        ' later tests.
        Dim window As FormMain = mvarProgram.MainWindow
        Dim designer As QueryDesigner = MainWindowTests.NewDesigner(mvarRoot, mvarServer)
        ' Invoke chooses the ViewItem overload by argument types; it leaves the designer as the
        ' active document, which the next line relies on.
        MainWindowTests.Invoke(window, "ViewItem", designer)
        Dim document As FormQueryDesignerSource = CType(window.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Dim tree As TreeView = document.KPIDimensionSource.TreeViewControl
        ' Single fails if the first root node has no child tagged with a KPIs object, or more than
        ' one.
        Dim kpis As TreeNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) TypeOf n.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIs)
        Assert.Equal({"Sales Target"}, kpis.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))

        ' The user clicks the KPIs node and chooses View KPIs from its menu.
        tree.SelectedNode = kpis
        ' A right-button press at a point inside the KPIs node's bounds, sent through the tree's
        ' handler before the menu item is clicked.
        MainWindowTests.Invoke(document.KPIDimensionSource, "OnTreeViewMouseDown", tree, New MouseEventArgs(MouseButtons.Right, 1, kpis.Bounds.X + 2, kpis.Bounds.Y + 2, 0))
        CType(MainWindowTests.Member(document.KPIDimensionSource, "menuViewKPIs"), ToolStripMenuItem).PerformClick()

        ' Single requires exactly one results window, so earlier tests must have closed theirs.
        Dim results As FormQueryKPIResultsSource = window.DockingManager.Documents.OfType(Of FormQueryKPIResultsSource)().Single()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = results.KPITableSource.GridQueryControl
        ' The stand-in's rule: Amount = Quantity x list price; the goal is 150 per unit sold.
        Dim prices As Double() = {1000, 1200, 300, 50, 20, 35, 5}
        ' For example, p = 0, m = 0, r = 1 passes the filter and adds 1 + 7 Mod 9 = 8 to quantity
        ' and 8 × 1000 to amount.
        Dim amount As Double = 0, quantity As Double = 0
        For p As Integer = 0 To 6
            For m As Integer = 0 To 23
                For r As Integer = 0 To 3
                    ' Product 2 never sells, and any product, month and region whose index sum is
                    ' a multiple of 5 has no row.
                    If p = 2 OrElse (p + m + r) Mod 5 = 0 Then Continue For
                    quantity += 1 + (3 * p + 5 * m + 7 * r) Mod 9
                    amount += (1 + (3 * p + 5 * m + 7 * r) Mod 9) * prices(p)
                Next
            Next
        Next
        Assert.Equal({"Display Structure", "Value", "Goal", "Status", "Trend"}, Enumerable.Range(0, 5).Select(Function(c) CStr(grid(0, c))))
        Assert.Equal("Sales Target", CStr(grid(1, 0)).Trim())
        ' The value cell holds text, so it is parsed with the invariant culture and any number
        ' style to accept the display's formatting.
        Assert.Equal(amount, Double.Parse(CStr(grid(1, 1)), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture))
        Assert.Equal(quantity * 150, Convert.ToDouble(grid(1, 2)))
        ' Status (the amount reaches its goal) and trend (no earlier period) are shown as their pictures.
        Assert.NotNull(grid.GetCellImage(1, 3))
        Assert.NotNull(grid.GetCellImage(1, 4))
        ' Both documents are closed so that the shared window is left as it was found.
        results.OnClose(Nothing, EventArgs.Empty)
        document.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>View KPIs twice, then Close All But This on the second results tab: the first closes.</summary>
    <Fact>
    Public Sub KpiResults_CloseAllButThis_ClosesTheOtherKpiResults()
        Dim window As FormMain = mvarProgram.MainWindow
        MainWindowTests.Invoke(window, "ViewItem", MainWindowTests.NewDesigner(mvarRoot, mvarServer))
        Dim document As FormQueryDesignerSource = CType(window.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Dim tree As TreeView = document.KPIDimensionSource.TreeViewControl
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) TypeOf n.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIs)
        ' This is a snapshot of results windows already open, so Except keeps only the two opened
        ' below.
        Dim before As FormQueryKPIResultsSource() = window.DockingManager.Documents.OfType(Of FormQueryKPIResultsSource)().ToArray()
        For i As Integer = 1 To 2
            MainWindowTests.Invoke(document.KPIDimensionSource, "OnTreeViewMouseDown", tree, New MouseEventArgs(MouseButtons.Right, 1, tree.SelectedNode.Bounds.X + 2, tree.SelectedNode.Bounds.Y + 2, 0))
            CType(MainWindowTests.Member(document.KPIDimensionSource, "menuViewKPIs"), ToolStripMenuItem).PerformClick()
        Next
        Dim results As FormQueryKPIResultsSource() = window.DockingManager.Documents.OfType(Of FormQueryKPIResultsSource)().Except(before).ToArray()
        Assert.Equal(2, results.Length)
        ' Any message box the command raises is answered "No"; the first results tab must still
        ' close.
        ExplorerMenuTests.AnsweringMessageBoxes("No", Sub() MainWindowTests.Invoke(results(1), "MenuCloseAllExceptMe_Click", Nothing, EventArgs.Empty))
        Assert.DoesNotContain(results(0), window.DockingManager.Documents.OfType(Of FormQueryKPIResultsSource)())
        results(1).OnClose(Nothing, EventArgs.Empty)
        document.OnClose(Nothing, EventArgs.Empty)
    End Sub
End Class
