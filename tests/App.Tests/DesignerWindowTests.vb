Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' The designer as the main window opens it (its lists docked in the main window's designer data
''' panel): the lists' menus, Run, and a designer saved and opened again.
''' </summary>
<Collection("Program")>
Public Class DesignerWindowTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private mvarSolution As Solution

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each document As GarroTix.DockingManager.IDockContent In mvarProgram.MainWindow.DockingManager.Documents.ToArray()
            If TypeOf document Is FormQueryDesignerSource Then document.DockHandler.Close()
        Next
        Try
            Directory.Delete(mvarRoot, True)
        Catch
        End Try
    End Sub

    ''' <summary>An empty designer of a solution on the stand-in's connection, as the workspace explorer makes one.</summary>
    Private Function NewDesigner() As QueryDesigner
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        mvarSolution = New Solution(MyProject) With {.ItemName = "Main", .ServerName = mvarServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(mvarSolution, MyError), "solution")
        MyClient.InteropAdomdServerClient.RegisterConnection(New Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", mvarSolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", mvarSolution.ServerName))
        Dim MyDesigner As New QueryDesigner(mvarSolution, MyFile)
        Assert.True(mvarSolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    ''' <summary>The designer opened by the main window as a document, its lists in the designer data panel.</summary>
    Private Function Open(ByVal MyDesigner As QueryDesigner) As FormQueryDesignerSource
        GetType(FormMain).GetMethod("ViewItem", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(QueryDesigner).MakeByRefType()}, Nothing).Invoke(mvarProgram.MainWindow, {MyDesigner})
        Dim MyWindow As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        ' The results table hands its worker's result to its window, which the message loop would have made.
        Assert.NotEqual(IntPtr.Zero, MyWindow.CubePlayerResultsTableSource.Handle)
        Return MyWindow
    End Function

    ''' <summary>Categories on rows, regions on columns and the given measures, as the Cube Explorer hands them on.</summary>
    Private Shared Sub Layout(ByVal MyWindow As FormQueryDesignerSource, ByVal ParamArray measures As String())
        Dim MyCube As Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Region].[Region].[Region]"))
        For Each measure As String In measures
            MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName(measure))
        Next
    End Sub

    ''' <summary>The results table's numbers once the query it runs on a worker thread has come back.</summary>
    Private Shared Function Numbers(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As List(Of Double)
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do While (MyTable.CPAsynQuery Is Nothing OrElse MyTable.CPAsynQuery.IsBusy OrElse MyTable.GridQueryResults.Rows.Count = 0) AndAlso MyWait.Elapsed.TotalSeconds < 20
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Dim found As New List(Of Double)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Dim value As Double
        For r As Integer = 0 To grid.Rows.Count - 1
            For c As Integer = 0 To grid.Cols.Count - 1
                If Double.TryParse(grid.GetDataDisplay(r, c), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, value) Then found.Add(value)
            Next
        Next
        Return found
    End Function

    ''' <summary>Amount of a category in a region (in one year: 0 for 2023, 1 for 2024), from the stand-in's fact rule.</summary>
    Private Shared Function Amount(ByVal category As String, ByVal region As Integer, Optional ByVal year As Integer = -1) As Double
        Dim products As String()() = {New String() {"Bikes", "1000"}, New String() {"Bikes", "1200"}, New String() {"Bikes", "300"}, New String() {"Clothing", "50"}, New String() {"Clothing", "20"}, New String() {"Accessories", "35"}, New String() {"Accessories", "5"}}
        Dim sum As Double = 0
        For p As Integer = 0 To products.Length - 1
            If p = 2 OrElse products(p)(0) <> category Then Continue For
            For m As Integer = 0 To 23
                If (p + m + region) Mod 5 <> 0 AndAlso (year < 0 OrElse m \ 12 = year) Then sum += (1 + (3 * p + 5 * m + 7 * region) Mod 9) * CDbl(products(p)(1))
            Next
        Next
        Return sum
    End Function

    ''' <summary>
    ''' A press on an item of the measure list (its menu is prepared there, and the list looks up
    ''' the main window through its parents), then the menu's Move Up and Delete: the query follows.
    ''' </summary>
    <Fact>
    Public Sub ListMenus_MoveAndDeleteAnItem()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]", "[Measures].[Quantity]")
        Dim MyList As QueryDesignerDataSource = MyWindow.MeasureDataSource
        ' A left click on one of the list's menu items, as its MouseUp handler receives it.
        Dim MyClick As Action(Of String) = Sub(name) GetType(QueryDesignerDataSource).GetMethod("On" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyList, {GetType(QueryDesignerDataSource).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MyList), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})

        Dim MyItem As ListViewItem = MyList.ListViewControl.Items(1)
        MyItem.Selected = True
        Dim MyPoint As Point = MyItem.Bounds.Location + New Size(4, 4)
        GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyList, {MyList.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, MyPoint.X, MyPoint.Y, 0)})
        MyClick("MenuMoveUp")
        Dim MyMdx As String = MyWindow.QueryDesigner.MdxCommand
        Assert.True(MyMdx.IndexOf("[Measures].[Quantity]") < MyMdx.IndexOf("[Measures].[Amount]"), MyMdx)

        MyList.ListViewControl.Items(0).Selected = True
        MyClick("MenuDelete")
        Assert.Equal({"Amount"}, MyList.ListViewControl.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Assert.DoesNotContain("[Measures].[Quantity]", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' Run on an empty designer runs no query and shows no error; on a layout it shows the
    ''' stand-in's numbers.
    ''' </summary>
    <Fact>
    Public Sub Run_RefusesAnEmptyDesigner_AndShowsTheNumbersOfALayout()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyRun As MethodInfo = GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance)
        MyRun.Invoke(mvarProgram.MainWindow, Nothing)
        Assert.True(String.IsNullOrEmpty(MyWindow.QueryDesigner.MdxCommand))
        Assert.Null(CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource).CPAsynQuery)

        Layout(MyWindow, "[Measures].[Amount]")
        MyRun.Invoke(mvarProgram.MainWindow, Nothing)
        Dim MyNumbers As List(Of Double) = Numbers(MyWindow)
        For Each category As String In {"Bikes", "Clothing", "Accessories"}
            For r As Integer = 0 To 3
                Assert.Contains(Amount(category, r), MyNumbers)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Run on categories crossjoined with a quarter on rows keeps the quarter's header column, as
    ''' a list change draws it (Run drew a pivot table with no pivot levels, which hides it).
    ''' </summary>
    <Fact>
    Public Sub Run_ShowsEachRowHierarchysHeaderColumn()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]")
        MyWindow.RowDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.MemberFromUniqueName("[Date].[Date].[Quarter].&[20241]"))
        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        Numbers(MyWindow)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource).GridQueryResults
        Assert.Contains(Enumerable.Range(0, grid.Cols.Count).Where(Function(c) grid.Cols(c).Visible), Function(c) Convert.ToString(grid(grid.Rows.Fixed, c)).EndsWith("Q1 2024"))
    End Sub

    ''' <summary>
    ''' A designer saved, closed and opened again shows the same rows, columns and measures (one
    ''' list of each in its file) and runs the same query.
    ''' </summary>
    <Fact>
    Public Sub SavedDesigner_OpensAgainWithItsLayout_AndRuns()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyWindow As FormQueryDesignerSource = Open(MyDesigner)
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]", "[Measures].[Quantity]")
        MyWindow.OnSave(Nothing, EventArgs.Empty)
        MyWindow.OnSave(Nothing, EventArgs.Empty)
        Dim MyMdx As String = MyDesigner.MdxCommand
        MyWindow.DockHandler.Close()
        Dim MyXml As String = File.ReadAllText(MyDesigner.ItemFile)
        For Each axis As String In {"QueryRowAxis", "QueryColumnAxis"}
            Dim MyAxis As String = MyXml.Substring(MyXml.IndexOf("<" & axis & ">"))
            MyAxis = MyAxis.Substring(0, MyAxis.IndexOf("</" & axis & ">"))
            Assert.Equal(1, MyAxis.Split(New String() {"<QueryAxisMembers"}, StringSplitOptions.None).Length - 1)
        Next

        MyWindow = Open(New QueryDesigner(mvarSolution, MyDesigner.ItemFile))
        Assert.Equal({"Category"}, MyWindow.RowDataSource.ListViewControl.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, Server.Level).Name))
        Assert.Equal({"Region"}, MyWindow.ColumnDataSource.ListViewControl.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, Server.Level).Name))
        Assert.Equal(2, MyWindow.MeasureDataSource.DataItems.Count)
        Assert.Equal(MyMdx, MyWindow.QueryDesigner.MdxCommand)
        Assert.Contains(Amount("Bikes", 0), Numbers(MyWindow))
    End Sub

    ''' <summary>
    ''' A designer opened in the main window: the rows' and columns' start captions leave room for
    ''' their Non Empty button in the list's toolbar as wide as a 1600 x 1000 main window makes it
    ''' (211 pixels); a longer caption put the button in the toolbar's overflow until a change.
    ''' </summary>
    <Fact>
    Public Sub OpenedDesigner_ShowsNonEmptyBesideTheListCaptions()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        For Each MyList As QueryDesignerDataSource In {MyWindow.RowDataSource, MyWindow.ColumnDataSource}
            Dim MyButton As ToolStripButton = CType(GetType(QueryDesignerDataSource).GetProperty("ToolButtonNonEmpty", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MyList, Nothing), ToolStripButton)
            Dim MyNeeded As Integer = MyButton.Owner.OverflowButton.GetPreferredSize(Size.Empty).Width + MyButton.Owner.Padding.Horizontal
            For Each MyItem As ToolStripItem In MyButton.Owner.Items.Cast(Of ToolStripItem)().TakeWhile(Function(i) i IsNot MyButton).Concat({MyButton})
                MyNeeded += MyItem.GetPreferredSize(Size.Empty).Width + MyItem.Margin.Horizontal
            Next
            Assert.True(MyNeeded <= 211, MyList.Caption & " " & MyNeeded)
        Next
    End Sub

    ''' <summary>
    ''' Settings > Measures In Rows on a designer with rows, columns and two measures: the query
    ''' it builds is valid, with each category's two measures on the rows and the stand-in's numbers.
    ''' </summary>
    <Fact>
    Public Sub MeasuresInRows_PutsTheMeasuresOnTheRowAxis()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]", "[Measures].[Quantity]")
        mvarProgram.MainWindow.OnMenuTGSMeasureInRow(Nothing, EventArgs.Empty)

        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = MyWindow.QueryDesigner.Cube.ExecuteCellSet(MyWindow.QueryDesigner.MdxCommand, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyWindow.QueryDesigner.MdxCommand)
        Assert.Equal(4, MyCellSet.Axes(0).Positions.Count)
        Dim MyRows = MyCellSet.Axes(1).Positions.Cast(Of Microsoft.AnalysisServices.AdomdClient.Position).Select(Function(p) p.Members(0).Caption & "/" & p.Members(1).Caption)
        Assert.Equal({"Bikes/Amount", "Bikes/Quantity", "Clothing/Amount", "Clothing/Quantity", "Accessories/Amount", "Accessories/Quantity"}, MyRows)
        Assert.Equal(Amount("Clothing", 1), Convert.ToDouble(MyCellSet.Cells(1, 2).Value))
    End Sub

    ''' <summary>
    ''' A level's Add To Rows > Inner Functions > Top Count, count 2, accepted: the function's item
    ''' stands in the rows list and the designer's query holds the TopCount at once.
    ''' </summary>
    <Fact>
    Public Sub InnerFunction_Accepted_ChangesTheQueryAtOnce()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Dim MyCube As Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Region].[Region].[Region]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        Dim MyMenu As New ToolStripMenuItem("Add To Rows")
        GetType(QueryDesignerDataSource).GetMethod("PrepareExtendedLevelMenuExternal", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(Server.Level).MakeByRefType(), GetType(ToolStripMenuItem).MakeByRefType()}, Nothing).Invoke(MyWindow.RowDataSource, {MyCube.LevelFromUniqueName("[Product].[Product].[Category]"), MyMenu})
        StaticReportTests.Answering(Of FormOlapInnerFunctionSelector)(
            Sub(f)
                CType(f.Controls.Find("txtValue", True)(0), C1.Win.C1Input.C1NumericEdit).Value = 2
                CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
            End Sub, Sub() CType(MyMenu.DropDownItems(2), ToolStripMenuItem).DropDownItems(0).PerformClick())
        Assert.Equal(1, MyWindow.RowDataSource.ListViewControl.Items.Count)
        Assert.Contains("TopCount", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' The rows list's Use Generate Function in Set on categories and years: ticked, the
    ''' designer's query takes the Generate at once; unticked, it drops it at once.
    ''' </summary>
    <Fact>
    Public Sub UseGenerateFunction_TickedAndUnticked_ChangesTheQueryAtOnce()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]")
        MyWindow.RowDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Date].[Date].[Year]"))
        Dim MyMenu As ToolStripMenuItem = CType(GetType(QueryDesignerDataSource).GetProperty("MenuUseGenerate", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MyWindow.RowDataSource), ToolStripMenuItem)
        MyMenu.PerformClick()
        Assert.Contains("Generate", MyWindow.QueryDesigner.MdxCommand)
        MyMenu.PerformClick()
        Assert.DoesNotContain("Generate", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' The rows list's Use Generate Function in Set ticked, then the main window's Undo and Redo:
    ''' the redone step is the tick, its Generate query and its ticked menu.
    ''' </summary>
    <Fact>
    Public Sub UseGenerateFunction_Ticked_UndoThenRedo_BringsTheTickBack()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]")
        MyWindow.RowDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Date].[Date].[Year]"))
        Dim MyMenu As ToolStripMenuItem = CType(GetType(QueryDesignerDataSource).GetProperty("MenuUseGenerate", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MyWindow.RowDataSource), ToolStripMenuItem)
        MyMenu.PerformClick()
        ' The ribbon's command, as its button hands the click on.
        Dim MyClick = Sub(name As String) ResultsWindowTests.Click(CType(GetType(FormMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow, Nothing), C1.Win.C1Ribbon.RibbonItem), name)
        MyClick("MenuEditUndo")
        Assert.DoesNotContain("Generate", MyWindow.QueryDesigner.MdxCommand)
        Assert.False(MyMenu.Checked)
        MyClick("MenuEditRedo")
        Assert.Contains("Generate", MyWindow.QueryDesigner.MdxCommand)
        Assert.True(MyMenu.Checked)
    End Sub

    ''' <summary>
    ''' Manage Cube Views on the ribbon: a view added, made the default and then renamed keeps its
    ''' default mark in the dialog's list.
    ''' </summary>
    <Fact>
    Public Sub ManageCubeViews_RenamingTheDefaultView_KeepsItsDefaultMark()
        Open(NewDesigner())
        ResultsWindowTests.Click(CType(GetType(FormMain).GetProperty("MenuTGSManageCubeViews", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow, Nothing), C1.Win.C1Ribbon.RibbonItem), "MenuTGSManageCubeViews")
        Dim MyViews As Views = Application.OpenForms.OfType(Of Views)().Last()
        Dim MyName As String = "V" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The view's window the button opened, named and accepted with OK.
        Dim Accept As Action(Of String) = Sub(name)
                                              Dim MyView As GarroTix.CubePlayer.Viewer.View = Application.OpenForms.OfType(Of GarroTix.CubePlayer.Viewer.View)().Last()
                                              CType(WorkspaceTests.Member(MyView, "NameCtl"), TextBox).Text = name
                                              CType(WorkspaceTests.Member(MyView, "ButtonOk"), Button).PerformClick()
                                          End Sub
        Dim MyButton As Func(Of String, Button) = Function(name) CType(WorkspaceTests.Member(MyViews, name), Button)
        Dim MyList As ListView = CType(WorkspaceTests.Member(MyViews, "ViewsCtl"), ListView)
        MyButton("AddCtl").PerformClick()
        Accept(MyName)
        Dim MyItem As ListViewItem = MyList.Items.Cast(Of ListViewItem)().Single(Function(i) CType(i.Tag, Server.CubeView).Name = MyName)
        Try
            MyItem.Selected = True
            MyButton("DefaultCtl").PerformClick()
            Dim MyMark As String = MyItem.SubItems(1).Text.Substring(MyName.Length)
            Assert.NotEqual("", MyMark)
            MyButton("EditCtl").PerformClick()
            Accept(MyName & "b")
            Assert.Equal(MyName & "b" & MyMark, MyItem.SubItems(1).Text)
        Finally
            MyItem.Selected = True
            ExplorerMenuTests.AnsweringMessageBoxes("Yes", Sub() MyButton("RemoveCtl").PerformClick())
            MyViews.Close()
        End Try
    End Sub
End Class
