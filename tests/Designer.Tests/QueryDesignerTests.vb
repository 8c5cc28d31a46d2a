Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The query designer over a designer item of a solution whose connection is the
''' stand-in server: items put on the row, column, measure and filter lists become the
''' designer's MDX, which the stand-in answers.
''' </summary>
Public Class QueryDesignerTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    ''' <summary>
    ''' The designer window as the viewer's documents make theirs: the main window's image lists
    ''' (210 general and 70 cube-object pictures, blank here), controls built on creation.
    ''' </summary>
    Private Class DesignerWindow
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
        Public Sub New(ByVal MyDesigner As QueryDesigner)
            MyBase.New(MyDesigner)
            For i As Integer = 1 To 210
                ImageList16.Images.Add(New Bitmap(16, 16))
                If i <= 70 Then ImageList16Olap.Images.Add(New Bitmap(16, 16))
            Next
            InitialiseControls()
        End Sub
        ''' <summary>What the column list raises when it has changed (an inner function added).</summary>
        Public Sub ColumnsChanged()
            OnQueryDesignerDataSource(ColumnDataSource, 0)
        End Sub
    End Class

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "Designer.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(mvarRoot, True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' An empty designer item registered in a solution on the stand-in's connection, as the
    ''' workspace explorer writes and registers one, its cube opened.
    ''' </summary>
    Private Function NewDesigner() As QueryDesigner
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        Dim MySolution As New Solution(MyProject)
        MySolution.ItemName = "Main"
        MySolution.ServerName = mvarServer.SalesConnection.ServerName
        MySolution.DatabaseName = "Sales"
        MySolution.CubeName = "Sales"
        Assert.True(MyProject.RegisterSolution(MySolution, MyError), "solution")
        Dim MyConnection As New Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u")
        ' The server client is shared by the tests: a later test's registration of the same name is refused.
        MyClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError)
        ' The file as the program's new-designer writer leaves it (HelperClass).
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As QueryDesigner = New QueryDesigner(MySolution, MyFile)
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    ''' <summary>Amount and Quantity of a category in one region, from the stand-in's fact rule.</summary>
    Private Shared Function Expected(ByVal category As String, ByVal region As Integer) As Double()
        Dim products As String()() = {New String() {"Bikes", "1000"}, New String() {"Bikes", "1200"}, New String() {"Bikes", "300"}, New String() {"Clothing", "50"}, New String() {"Clothing", "20"}, New String() {"Accessories", "35"}, New String() {"Accessories", "5"}}
        Dim amount As Double = 0, quantity As Double = 0
        For p As Integer = 0 To products.Length - 1
            If p = 2 OrElse products(p)(0) <> category Then Continue For
            For m As Integer = 0 To 23
                If (p + m + region) Mod 5 = 0 Then Continue For
                Dim q As Integer = 1 + (3 * p + 5 * m + 7 * region) Mod 9
                quantity += q
                amount += q * CDbl(products(p)(1))
            Next
        Next
        Return {amount, quantity}
    End Function

    <Fact>
    Public Sub Designer_LayoutBecomesMdxAnsweredFromTheCube()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        ' The results table runs the designer's query on its own thread (ExecuteQueryInNewThread)
        ' and its grid stays empty here; the MDX is run below.
        MyWindow.IsAutoExecution = False

        ' As the dimension browser hands its items on: measures, a level's members on rows, a
        ' member as the slicer.
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Quantity]"))
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.FilterDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Region].[Region].&[North]"))

        Dim MyMdx As String = MyDesigner.MdxCommand
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyCube.ExecuteCellSet(MyMdx, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyMdx & " " & If(MyError Is Nothing, "", MyError.Description))
        Assert.Equal({"Amount", "Quantity"}, MyCellSet.Axes(0).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
        Dim MyRows As String() = MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption).ToArray()
        Assert.Equal({"Bikes", "Clothing", "Accessories"}, MyRows)
        For r As Integer = 0 To MyRows.Length - 1
            Dim MyExpected As Double() = Expected(MyRows(r), 0)
            Assert.Equal(MyExpected(0), Convert.ToDouble(MyCellSet.Cells(0, r).Value))
            Assert.Equal(MyExpected(1), Convert.ToDouble(MyCellSet.Cells(1, r).Value))
        Next
    End Sub

    ''' <summary>
    ''' Rows without measures or columns: an empty column axis and the row members on axis 1
    ''' (OnPrepareNonEmptyNoColumns).
    ''' </summary>
    <Fact>
    Public Sub Designer_RowsWithoutColumnsListTheMembers()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))

        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyCube.ExecuteCellSet(MyDesigner.MdxCommand, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyDesigner.MdxCommand)
        Assert.Equal(0, MyCellSet.Axes(0).Positions.Count)
        Assert.Equal({"Bikes", "Clothing", "Accessories"}, MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
    End Sub

    ''' <summary>The main window's Clear all: an empty layout leaves no query behind.</summary>
    <Fact>
    Public Sub Designer_ClearAllLeavesNoQuery()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        Assert.NotEqual("", MyDesigner.MdxCommand)

        MyWindow.ClearDataArea()
        Assert.True(String.IsNullOrEmpty(MyDesigner.MdxCommand), MyDesigner.MdxCommand)
        Assert.True(String.IsNullOrEmpty(MyWindow.QueryEditorSource.MdxCommand), MyWindow.QueryEditorSource.MdxCommand)
    End Sub

    ''' <summary>
    ''' Isolate South (as the column header's Isolate adds it) on a column list that holds North and
    ''' South as two member items: the two reach Filter as one set and South comes back (they were
    ''' passed to Filter as two arguments, and the stand-in took North for the set).
    ''' </summary>
    <Fact>
    Public Sub Designer_IsolateOfTwoMemberItemsFiltersTheirSet()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Region].[Region].[Region].&[North]"))
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.MemberFromUniqueName("[Region].[Region].[Region].&[South]"))
        Dim MyIsolate As New Server.CPInnerFunction With {.FunctionName = "Isolate"}
        MyIsolate.FunctionParameters.Add(New Server.CPInnerFunctionParameter With {.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.OperatorNot,
            .ParameterMembersExpression = "([Region].[Region].CurrentMember IS [Region].[Region].[Region].&[South])"})
        MyWindow.ColumnDataSource.CPHeirarchies.Item("[Region].[Region]").CPInnerFunctions.Add(MyIsolate, True)
        MyWindow.ColumnsChanged()

        Dim MyMdx As String = MyDesigner.MdxCommand
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyCube.ExecuteCellSet(MyMdx, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyMdx)
        Assert.Equal({"South"}, MyCellSet.Axes(0).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
    End Sub

    ''' <summary>
    ''' A column hierarchy's function without parameters (Hierarchize) is saved with the layout
    ''' and read back by a designer opened on the file (it was left out of the file).
    ''' </summary>
    <Fact>
    Public Sub Designer_ColumnFunctionWithoutParametersIsSaved()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.ColumnDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Region].[Region].[Region]"))
        MyWindow.ColumnDataSource.CPHeirarchies.Item("[Region].[Region]").CPInnerFunctions.Add(New Server.CPInnerFunction With {.FunctionName = "Hierarchize"}, True)
        MyWindow.ColumnsChanged()

        Dim MyReopened As New QueryDesigner(MyDesigner.Solution, MyDesigner.ItemFile)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyReopened.Cube))
        Dim MyHierarchy As Server.CPHeirarchy = MyReopened.GetColumnCPHeirarchies().Item("[Region].[Region]")
        Assert.NotNull(MyHierarchy)
        Assert.Equal({"Hierarchize"}, MyHierarchy.CPInnerFunctions.Cast(Of Server.CPInnerFunction).Select(Function(f) f.FunctionName))
    End Sub

    ''' <summary>
    ''' The member picker that a function dialog's Add opens (as the Isolate dialog makes it): its
    ''' first tab lists the standard dimensions with their hierarchies and members, its second the
    ''' time dimension (the first tab's mode had no case in the tree builder: the cube node stood alone).
    ''' </summary>
    <Fact>
    Public Sub MemberPicker_ListsTheStandardDimensionsDownToTheirMembers()
        Dim MyPicker As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectCubeMember(NewDesigner().Cube, "Isolate")
        For i As Integer = 1 To 210
            MyPicker.ImageList16.Images.Add(New Bitmap(16, 16))
            If i <= 70 Then MyPicker.ImageList16Olap.Images.Add(New Bitmap(16, 16))
        Next
        MyPicker.InitialiseControls()

        Dim MyCubeNodes As New List(Of TreeNode)
        Dim MyControls As New Stack(Of Control)({MyPicker})
        While MyControls.Count > 0
            Dim MyControl As Control = MyControls.Pop()
            If TypeOf MyControl Is GarroTix.Controls.MSOlap80.InteropAdomd.CalculatedDimensionSource Then MyCubeNodes.Add(CType(MyControl, GarroTix.Controls.MSOlap80.InteropAdomd.CalculatedDimensionSource).TreeViewControl.Nodes(0))
            For Each MyChild As Control In MyControl.Controls : MyControls.Push(MyChild) : Next
        End While
        Dim MyDimensions As String()() = MyCubeNodes.Select(Function(n) n.Nodes.Cast(Of TreeNode).Select(Function(d) d.Text).ToArray()).ToArray()
        Assert.Contains({"Date"}, MyDimensions)
        Dim MyStandard As TreeNode = MyCubeNodes.Single(Function(n) n.Nodes.Count = 2)
        Assert.Equal({"Product", "Region"}, MyStandard.Nodes.Cast(Of TreeNode).Select(Function(d) d.Text))
        Dim MyCategory As TreeNode = MyStandard.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(l) l.Text = "Category")
        MyCategory.Expand()
        Assert.Equal({"Bikes", "Clothing", "Accessories"}, MyCategory.Nodes.Cast(Of TreeNode).Select(Function(m) m.Text))
    End Sub

    ''' <summary>
    ''' Settings > NonEmptyCrossJoin with two hierarchies on rows: the statement ends the sets with
    ''' their count (NonEmptyCrossjoin({a},{b},2)), which the server takes as such.
    ''' </summary>
    <Fact>
    Public Sub Designer_NonEmptyCrossJoinOfTwoRowHierarchiesIsAnswered()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.RowDataSource.DropItemOnListView(MyCube.LevelFromUniqueName("[Region].[Region].[Region]"))
        MyWindow.IsNonEmptyCrossJoin = True

        Dim MyMdx As String = MyDesigner.MdxCommand
        Assert.Contains("NonEmptyCrossjoin", MyMdx)
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyCube.ExecuteCellSet(MyMdx, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyMdx & " " & If(MyError Is Nothing, "", MyError.Description))
        Assert.Equal(12, MyCellSet.Axes(1).Positions.Count)
    End Sub

    ''' <summary>
    ''' A graph setting the designer saves (here the 3D elevation) is what the designer shows when
    ''' it is opened again: the rebuild on opening wrote its default over the stored value.
    ''' </summary>
    <Fact>
    Public Sub Designer_GraphSettingKeepsItsValueWhenOpenedAgain()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        MyDesigner.Show3DElevation = 35
        Dim MyReopened As New QueryDesigner(MyDesigner.Solution, MyDesigner.ItemFile)
        Assert.Equal(35, MyReopened.Show3DElevation)
    End Sub

    ''' <summary>
    ''' The function dialog opened on a saved set function (here Hierarchize), as the designer's
    ''' Edit opens it, shows that function: the value and options step put TopCount over it.
    ''' </summary>
    <Fact>
    Public Sub FunctionDialog_OpenedOnASavedHierarchizeShowsIt()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyFunction As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
        MyFunction.FunctionItemName = "Hierarchize - Sales"
        Using MyDialog As New GarroTix.Controls.MSOlap80.InteropAdomd.FormOlapFunctionSelector(MyDesigner.Cube, MyFunction, Nothing)
            Dim MyCombo As ComboBox = CType(MyDialog.Controls.Find("ComboBoxFunction", True)(0), ComboBox)
            Assert.StartsWith("Hierarchize", CStr(MyCombo.SelectedItem))
        End Using
    End Sub

    ''' <summary>
    ''' A rows list member's Prev Member (Clothing's): the row the designer's query brings is the
    ''' member before it, Bikes (the entry took the hierarchy-loop option and Clothing came back).
    ''' </summary>
    <Fact>
    Public Sub Designer_PrevMemberOfAMemberBringsTheMemberBefore()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyCube As Server.Cube = MyDesigner.Cube
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        MyWindow.MeasureDataSource.DropItemOnListView(MyCube.Measures.ItemByUniqueName("[Measures].[Amount]"))
        Dim MyItem As New ToolStripMenuItem("Prev Member") With {.Tag = MyCube.MemberFromUniqueName("[Product].[Product].[Category].&[Clothing]")}
        GetType(GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource).GetMethod("PrevMemberMenuClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MyWindow.RowDataSource, {MyItem, EventArgs.Empty})
        ' The designer's query rebuilt from its lists.
        MyWindow.ColumnsChanged()

        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyCube.ExecuteCellSet(MyDesigner.MdxCommand, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyDesigner.MdxCommand)
        Assert.Equal({"Bikes"}, MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
    End Sub

    ''' <summary>
    ''' A hierarchy's Select entry in its extended menu, OK on all members: the hierarchy stands in
    ''' the rows list (the entry took only a level and did nothing).
    ''' </summary>
    <Fact>
    Public Sub Designer_HierarchySelectEntryAddsTheHierarchy()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyWindow As New DesignerWindow(MyDesigner)
        MyWindow.IsAutoExecution = False
        Dim MyMenu As New ToolStripMenuItem("Add To Rows")
        GetType(GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource).GetMethod("PrepareExtendedLevelMenuExternal", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(Server.Heirarchy).MakeByRefType(), GetType(ToolStripMenuItem).MakeByRefType()}, Nothing).Invoke(MyWindow.RowDataSource, {MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]").Heirarchy, MyMenu})
        Dim MyAnswer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler MyAnswer.Tick, Sub()
                                      For Each f As Form In Application.OpenForms
                                          If TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning AndAlso f.Visible Then
                                              MyAnswer.Stop()
                                              CType(f.Controls.Find("rbSelectAll", True)(0), RadioButton).Checked = True
                                              CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                                              Return
                                          End If
                                      Next
                                  End Sub
        MyAnswer.Start()
        MyMenu.DropDownItems(4).PerformClick()
        MyAnswer.Stop()
        Assert.Equal(1, MyWindow.RowDataSource.ListViewControl.Items.Count)
        Assert.Contains("[Product].[Product]", MyDesigner.MdxCommand)
    End Sub

    ''' <summary>
    ''' The organize dialog's Move Down pressed twice on the first of two row hierarchies: the first
    ''' press moves it below the other, the second finds no item below and leaves the order (it put
    ''' the item back at the top).
    ''' </summary>
    <Fact>
    Public Sub OrganizeDialog_MoveDownOfTheLastItemLeavesTheOrder()
        Dim MyCube As Server.Cube = NewDesigner().Cube
        Using MyForm As New GarroTix.Controls.MSOlap80.InteropAdomd.FormOrganizeDimensions(MyCube, "R")
            Dim MyNames As New GarroTix.Strings.CPStrings()
            MyNames.Add("[Product].[Product]")
            MyNames.Add("[Region].[Region]")
            MyForm.InitailiseControlState(MyNames)
            MyForm.Show()
            Dim MyList As ListView = CType(MyForm.Controls.Find("ListViewControl", True)(0), ListView)
            Dim MyMoveDown As Button = CType(MyForm.Controls.Find("ButtonMoveDown", True)(0), Button)
            MyMoveDown.PerformClick()
            MyMoveDown.PerformClick()
            Assert.Equal({"[Region].[Region]", "[Product].[Product]"}, MyList.Items.Cast(Of ListViewItem)().Select(Function(i) CType(i.Tag, Server.Heirarchy).UniqueName).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' A member property filter loaded from a sheet whose value column has an empty cell: every
    ''' row comes in, the empty one as an empty value, and the grid draws again (the copy stopped
    ''' at the empty cell with the grid's redraw off).
    ''' </summary>
    <Fact>
    Public Sub MemberPropertyFilter_SheetWithAnEmptyCellLoadsEveryRow()
        Using MyForm As New GarroTix.Controls.MSOlap80.InteropAdomd.FormSelectMemberPropertyFilter(New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(New Server.LevelProperty(NewDesigner().Cube.LevelFromUniqueName("[Product].[Product].[Category]"))))
            Dim MyAnswer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler MyAnswer.Tick, Sub()
                                          For Each f As Form In Application.OpenForms
                                              If TypeOf f Is CubesPlayer.FrmLoadFromFileExcel AndAlso f.Visible Then
                                                  MyAnswer.Stop()
                                                  Dim MySheet As C1.Win.C1FlexGrid.C1FlexGrid = CType(f, CubesPlayer.FrmLoadFromFileExcel).Grid
                                                  MySheet.Rows.Count = 4
                                                  MySheet.Cols.Count = 2
                                                  MySheet(1, 1) = "Red"
                                                  MySheet(3, 1) = "Blue"
                                                  f.DialogResult = DialogResult.OK
                                                  Return
                                              End If
                                          Next
                                      End Sub
            MyAnswer.Start()
            MyForm.LoadFile(Nothing, EventArgs.Empty)
            MyAnswer.Stop()
            Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = CType(MyForm.Controls.Find("C1FlexMemberFilter", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
            Assert.Equal({"Red", "", "Blue"}, Enumerable.Range(1, MyGrid.Rows.Count - 1).Select(Function(r) CStr(MyGrid(r, 3)) & "").ToArray())
            Assert.True(MyGrid.Redraw)
        End Using
    End Sub

    ''' <summary>
    ''' Values loaded from a sheet and accepted without an edit: the expression the designer's list
    ''' gets keeps each value in quotes (the loaded values' text had none).
    ''' </summary>
    <Fact>
    Public Sub MemberPropertyFilter_SheetValuesKeepTheirQuotesInTheExpression()
        Dim MyProperty As New Server.LevelProperty(NewDesigner().Cube.LevelFromUniqueName("[Product].[Product].[Category]")) With {.Name = "Colour", .UniqueName = "[Product].[Product].[Category].[Colour]"}
        Using MyForm As New GarroTix.Controls.MSOlap80.InteropAdomd.FormSelectMemberPropertyFilter(New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(MyProperty))
            Dim MyAnswer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler MyAnswer.Tick, Sub()
                                          For Each f As Form In Application.OpenForms
                                              If TypeOf f Is CubesPlayer.FrmLoadFromFileExcel AndAlso f.Visible Then
                                                  MyAnswer.Stop()
                                                  Dim MySheet As C1.Win.C1FlexGrid.C1FlexGrid = CType(f, CubesPlayer.FrmLoadFromFileExcel).Grid
                                                  MySheet.Rows.Count = 3
                                                  MySheet.Cols.Count = 2
                                                  MySheet(1, 1) = "Red"
                                                  MySheet(2, 1) = "Blue"
                                                  f.DialogResult = DialogResult.OK
                                                  Return
                                              End If
                                          Next
                                      End Sub
            MyAnswer.Start()
            MyForm.LoadFile(Nothing, EventArgs.Empty)
            MyAnswer.Stop()
            Assert.Equal("[Product].[Product].[Category].[Colour] = ""Red""   OR  [Product].[Product].[Category].[Colour] = ""Blue""", MyForm.FilterExpression)
        End Using
    End Sub

    ''' <summary>
    ''' The repository finder's result activated: the tree's own node is selected (a detached copy of
    ''' it was, and the tree's selection stayed as it was).
    ''' </summary>
    <Fact>
    Public Sub FindRepository_ActivatedResultSelectsTheTreeNode()
        Dim MyTabs As New GarroTix.Controls.ControlBase.SuperTabStandard()
        Dim MyPage As New GarroTix.Controls.ControlBase.SuperTabPage("Cube")
        MyTabs.SuperTabPages.Add(MyPage)
        Dim MyPanel As New Panel()
        MyPage.Controls.Add(MyPanel)
        Dim MyTree As New TreeView()
        MyPanel.Controls.Add(MyTree)
        Dim MyNode As TreeNode = MyTree.Nodes.Add("Product").Nodes.Add("Category")
        MyNode.Tag = NewDesigner().Cube.LevelFromUniqueName("[Product].[Product].[Category]")
        Using MyFind As New GarroTix.Controls.MSOlap80.InteropAdomd.FrmFindRepository(New List(Of TreeView)({MyTree}))
            MyFind.Show()
            MyFind.Find()
            Dim MyList As ListView = CType(MyFind.Controls.Find("lstResult", True)(0), ListView)
            MyList.Items(0).Selected = True
            GetType(GarroTix.Controls.MSOlap80.InteropAdomd.FrmFindRepository).GetMethod("lstResult_ItemActivate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MyFind, {MyList, EventArgs.Empty})
        End Using
        Assert.Same(MyNode, MyTree.SelectedNode)
    End Sub
End Class
