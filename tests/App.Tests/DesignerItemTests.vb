Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' A designer laid out in its window (categories on rows, regions on columns): Document Generator >
''' Dynamic > Document lists its query, and its file keeps its query and Auto Run (Save Workspace
''' copies the file); the result table's commands change its query with its lists.
''' </summary>
<Collection("Program")>
Public Class DesignerItemTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each document In mvarProgram.MainWindow.DockingManager.Documents.OfType(Of FormQueryDesignerSource)().ToList()
            ' The query that the test's last step started writes the table's settings to the designer's file as it
            ' ends, and a save that fails raises: it ends before the window closes and the folder goes.
            Dim MyQuery = CType(WorkspaceTests.Member(document.CubePlayerResultsTableSource, "mvarCPAsynQuery"), Server.CPAsynQuery)
            Dim MyWait As Stopwatch = Stopwatch.StartNew()
            Do While MyQuery IsNot Nothing AndAlso MyQuery.BackgroundWorker.IsBusy AndAlso MyWait.Elapsed.TotalSeconds < 20
                Application.DoEvents() : Threading.Thread.Sleep(50)
            Loop
            document.Close()
        Next
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>A designer of a solution on the stand-in, opened and laid out by the main window, its result back.</summary>
    Private Function LaidOutDesigner() As FormQueryDesignerSource
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError))
        Dim MySolution As New Solution(MyProject) With {.ItemName = "Main", .ServerName = mvarServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(MySolution, MyError))
        MyClient.InteropAdomdServerClient.RegisterConnection(New Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As New QueryDesigner(MySolution, MyFile)
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError))
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        WorkspaceTests.Run(mvarProgram.MainWindow, "ViewItem", MyDesigner)
        Dim MyWindow As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Assert.NotEqual(IntPtr.Zero, MyWindow.CubePlayerResultsTableSource.Handle)
        MyWindow.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.ColumnDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do While Not MyWindow.IsTableDisplayEnabled AndAlso MyWait.Elapsed.TotalSeconds < 20
            Application.DoEvents() : Threading.Thread.Sleep(50)
        Loop
        Assert.Contains("[Region].[Region].[Region]", MyDesigner.MdxCommand)
        Return MyWindow
    End Function

    <Fact>
    Public Sub DynamicDocument_ListsTheDesignersQueryOnTheDocumentsPage()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        Dim MyGenerator As Object = WorkspaceTests.Member(WorkspaceTests.Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "DocumentGeneratorControl")
        Dim MyItems = CType(WorkspaceTests.Member(MyGenerator, "DataItems"), ListView.ListViewItemCollection)
        Dim MyCount As Integer = MyItems.Count
        WorkspaceTests.Run(mvarProgram.MainWindow, "OnMenuAddtoDocumentGenerator", Nothing, EventArgs.Empty)
        Assert.Equal(MyCount + 1, MyItems.Count)
        ' A query of the generator's solution (which Create Document... writes) holding the designer's query.
        Dim MyEditor As QueryEditor = Assert.IsType(Of QueryEditor)(MyItems(MyCount).Tag)
        Assert.Same(WorkspaceTests.Member(MyGenerator, "Solution"), MyEditor.Solution)
        Assert.Equal(MyWindow.QueryDesigner.MdxCommand, MyEditor.MdxCommand)
        Assert.Equal("Layout", MyEditor.ItemName)
    End Sub

    <Fact>
    Public Sub DesignerFile_KeepsTheQueryAndAutoRunOfItsWindow()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        ' Auto Run off, as the ribbon's toggle sets it.
        MyWindow.IsAutoExecution = False
        Dim MyRead As New QueryDesigner(MyWindow.QueryDesigner.Solution, MyWindow.QueryDesigner.ItemFile)
        Assert.Equal(MyWindow.QueryDesigner.MdxCommand, MyRead.MdxCommand)
        Assert.False(MyRead.IsAutoExecution)
    End Sub

    ''' <summary>
    ''' The result table's commands to the designer (a column header's dimension Remove, a measure
    ''' header's Isolate, the Remove Filter menu) change the designer's query with its lists (they
    ''' emptied the lists and left the query as it was).
    ''' </summary>
    <Fact>
    Public Sub TableCommands_ChangeTheDesignersQueryWithItsLists()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        Dim MyCube As Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Quantity]"))
        MyWindow.FilterDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Date].[Date].[Year].&[2023]"))
        Assert.Contains("[Date].[Date].[Year].&[2023]", MyWindow.QueryDesigner.MdxCommand)
        mvarProgram.MainWindow.DesignerCommandDispatcher(Nothing, EventArgs.Empty, "HierarchyRemove", MyMembersAsString:="[Region].[Region]", MySource:="Col")
        Assert.DoesNotContain("[Region]", MyWindow.QueryDesigner.MdxCommand)
        mvarProgram.MainWindow.DesignerCommandDispatcher(Nothing, EventArgs.Empty, "IsolateOneMeasure", MyMembersAsString:="[Measures].[Quantity]")
        Assert.DoesNotContain("[Measures].[Amount]", MyWindow.QueryDesigner.MdxCommand)
        Assert.Contains("[Measures].[Quantity]", MyWindow.QueryDesigner.MdxCommand)
        mvarProgram.MainWindow.DesignerCommandDispatcher(Nothing, EventArgs.Empty, "RemoveFilter", MyMembersAsString:="[Date].[Date]")
        Assert.DoesNotContain("[Date]", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' The same commands, and the table's Move dimension to rows, take out every item of the list
    ''' they name, not every other one (Mono's list items were removed while they were walked, so the
    ''' item after each removed one stayed).
    ''' </summary>
    <Fact>
    Public Sub TableCommands_TakeOutEachItemTheyName()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        Dim MyCube As Server.Cube = MyWindow.QueryDesigner.Cube
        For Each MyName As String In {"Amount", "Quantity", "Average Price"}
            MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[" & MyName & "]"))
        Next
        mvarProgram.MainWindow.DesignerCommandDispatcher(Nothing, EventArgs.Empty, "IsolateOneMeasure", MyMembersAsString:="[Measures].[Average Price]")
        Assert.DoesNotContain("[Measures].[Quantity]", MyWindow.QueryDesigner.MdxCommand)
        Dim MyYears As New GarroTix.Strings.CPStrings
        MyYears.Add("[Date].[Date].[Year].&[2023]")
        For Each MyCommand As String In {"RemoveFilter", "ReplaceFilter"}
            MyWindow.FilterDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Date].[Date].[Year].&[2023]"))
            MyWindow.FilterDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Date].[Date].[Year].&[2024]"))
            mvarProgram.MainWindow.DesignerCommandDispatcher(MyYears, EventArgs.Empty, MyCommand, MyMembersAsString:="[Date].[Date]", FunctionType:="201")
            Assert.DoesNotContain("[2024]", MyWindow.QueryDesigner.MdxCommand)
        Next
        Assert.Contains("[2023]", MyWindow.QueryDesigner.MdxCommand)
        ' A hierarchy of three items moved by the table's Move dimension to rows.
        For Each MyName As String In {"North", "South"}
            MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Region].[Region].&[" & MyName & "]"))
        Next
        Assert.Equal(3, MyWindow.ColumnDataSource.ListViewControl.Items.Count)
        mvarProgram.MainWindow.DesignerCommandDispatcher(Nothing, EventArgs.Empty, "MoveH", MyMembersAsString:="[Region].[Region]", MySource:="Col")
        Assert.Equal(0, MyWindow.ColumnDataSource.ListViewControl.Items.Count)
        Assert.Equal(4, MyWindow.RowDataSource.ListViewControl.Items.Count)
    End Sub

    ''' <summary>The result table's Add Filter hands the picked members to the designer's filter list and query.</summary>
    <Fact>
    Public Sub TableAddFilter_PutsTheMembersInTheDesignersQuery()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        Dim MyMembers As New GarroTix.Strings.CPStrings
        MyMembers.Add("[Date].[Date].[Year].&[2023]")
        mvarProgram.MainWindow.DesignerCommandDispatcher(MyMembers, EventArgs.Empty, "AddFilter", MyMembersAsString:="[Date].[Date]", FunctionType:="199")
        Assert.Contains("[Date].[Date].[Year].&[2023]", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' The rows item's Functions > Product.Product > Remove, Clothing picked and accepted: the designer's query
    ''' leaves Clothing out at once (the list's PropertyDimensionFunctionsChanged was handled by nobody).
    ''' </summary>
    <Fact>
    Public Sub ItemFunctionRemove_ChangesTheQueryAtOnce()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        Dim MyClothing As Server.Member = MyWindow.QueryDesigner.Cube.MemberFromUniqueName("[Product].[Product].[Category].&[Clothing]")
        GetType(QueryDesignerDataSource).GetMethod("PrepareDimFunctions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyWindow.RowDataSource, Nothing)
        Dim MyMenu = CType(GetType(QueryDesignerDataSource).GetField("MenuItemDimFunctions", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MyWindow.RowDataSource), ToolStripMenuItem)
        StaticReportTests.Answering(Of FormOlapInnerFunctionSelector)(Sub(f) AcceptWithMember(f, MyClothing),
            Sub() CType(MyMenu.DropDownItems(0), ToolStripMenuItem).DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text.StartsWith("Remove")).PerformClick())
        Assert.Contains("NOT", MyWindow.QueryDesigner.MdxCommand)
        Assert.Contains("IS [Product].[Product].[Category].&[Clothing]", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' The Set Function tab's rows list: Add Set Function > Filter on Amount, condition NOT, Bikes picked, then
    ''' Remove with Accessories (its NOT), each accepted: the designer's query leaves out each member with
    ''' NOT ( ... IS ... ) (the NOT condition passed the bare member list through).
    ''' </summary>
    <Fact>
    Public Sub SetFunctionFilterAndRemoveWithNot_LeaveTheMemberOutOfTheQuery()
        Dim MyWindow As FormQueryDesignerSource = LaidOutDesigner()
        Dim MyCube As Server.Cube = MyWindow.QueryDesigner.Cube
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        Dim MyAdd = CType(WorkspaceTests.Member(MyWindow.QueryRowFunctionSelector, "MenuAdd"), ToolStripMenuItem)
        For Each MyChoice In {Tuple.Create(9, "Bikes"), Tuple.Create(12, "Accessories")}
            Dim MyMember As Server.Member = MyCube.MemberFromUniqueName("[Product].[Product].[Category].&[" & MyChoice.Item2 & "]")
            StaticReportTests.Answering(Of FormOlapFunctionSelector)(
                Sub(f)
                    ' Function, measure and condition NOT (index 6) as picked in their boxes.
                    CType(f.Controls.Find("ComboBoxFunction", True)(0), ComboBox).SelectedIndex = MyChoice.Item1
                    f.Controls.Find("TextBoxMeasure", True)(0).Text = "Amount"
                    CType(f.Controls.Find("cmbCondition", True)(0), ComboBox).SelectedIndex = 6
                    AcceptWithMember(f, MyMember)
                End Sub, Sub() MyAdd.PerformClick())
            Assert.Contains("Currentmember IS " & MyMember.UniqueName, MyWindow.QueryDesigner.MdxCommand)
        Next
    End Sub

    ''' <summary>A function dialog's member grid given the member as the picker's Accept adds it, then its OK.</summary>
    Private Shared Sub AcceptWithMember(ByVal MyDialog As Form, ByVal MyMember As Server.Member)
        Dim MyGrid = CType(MyDialog.Controls.Find("GridMembers", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
        MyGrid.Rows.Count += 1
        MyGrid(1, 1) = MyMember.Caption
        MyGrid.Rows(1).UserData = MyMember
        CType(MyDialog.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
    End Sub
End Class
