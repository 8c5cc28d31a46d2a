Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

' The designer windows of these tests and of the layout tests share the message loop and the
' password and editor dialogs: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The designer's Cube Explorer as a user works it: clicks on the nodes of its tabs, the Add To
''' menus and double-click that put items on the layout, and a calculated member and a named set
''' made through their dialogs; the designer's query is checked against the stand-in's numbers.
''' </summary>
Public Class CubeExplorerTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    ''' <summary>The designer window with its Cube Explorer tabs in it, shown, not running by itself.</summary>
    Private Class Window
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
        Public Sub New(ByVal MyDesigner As QueryDesigner)
            MyBase.New(MyDesigner)
            For i As Integer = 1 To 210
                ImageList16.Images.Add(New Bitmap(16, 16))
                If i <= 70 Then ImageList16Olap.Images.Add(New Bitmap(16, 16))
            Next
            InitialiseControls()
            IsAutoExecution = False
            TabDimensionBrowser.Dock = DockStyle.Fill
            Controls.Add(TabDimensionBrowser)
            Size = New Size(500, 700)
            Show()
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

    ''' <summary>An empty designer of a solution on the stand-in's connection, as the workspace explorer makes one.</summary>
    Private Function NewDesigner() As QueryDesigner
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        Dim MySolution As New Solution(MyProject) With {.ItemName = "Main", .ServerName = mvarServer.SalesConnection.ServerName, .DatabaseName = "Sales", .CubeName = "Sales"}
        Assert.True(MyProject.RegisterSolution(MySolution, MyError), "solution")
        MyClient.InteropAdomdServerClient.RegisterConnection(New Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout.designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", MySolution.ServerName))
        Dim MyDesigner As New QueryDesigner(MySolution, MyFile)
        Assert.True(MySolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    ''' <summary>The first node whose Tag is of the type and, where one is given, has the unique name.</summary>
    Private Shared Function Find(ByVal nodes As TreeNodeCollection, ByVal type As Type, ByVal uniqueName As String) As TreeNode
        For Each node As TreeNode In nodes
            If node.Tag IsNot Nothing AndAlso node.Tag.GetType() Is type AndAlso (uniqueName Is Nothing OrElse CStr(CallByName(node.Tag, "UniqueName", CallType.Get)) = uniqueName) Then Return node
            Dim found As TreeNode = Find(node.Nodes, type, uniqueName)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>A press of the mouse on the node, as the tree receives it; the node is brought into view first.</summary>
    Private Shared Sub Press(ByVal tree As QueryDesignerDimensionSource, ByVal node As TreeNode, Optional ByVal button As MouseButtons = MouseButtons.Left)
        node.EnsureVisible()
        tree.TreeViewControl.SelectedNode = node
        Application.DoEvents()
        Dim MyEvent As New MouseEventArgs(button, 1, node.Bounds.X + 4, node.Bounds.Y + node.Bounds.Height \ 2, 0)
        GetType(QueryDesignerDimensionSource).GetMethod("OnTreeViewMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {tree.TreeViewControl, MyEvent})
    End Sub

    ''' <summary>One of the tree's menu items (Friend fields of the designer), by its field's name.</summary>
    Private Shared Function Item(ByVal tree As QueryDesignerDimensionSource, ByVal name As String) As ToolStripMenuItem
        Return CType(GetType(QueryDesignerDimensionSource).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tree), ToolStripMenuItem)
    End Function

    ''' <summary>
    ''' A drag of the node onto the list: pressed first, then the tree's own drag data (the Tag's
    ''' type holding a copy of it, as OnTreeViewItemDrag makes it) passed over and dropped below
    ''' the list's items. Returns the effect the list offered while the node was over it.
    ''' </summary>
    Private Shared Function Drag(ByVal tree As QueryDesignerDimensionSource, ByVal node As TreeNode, ByVal list As QueryDesignerDataSource) As DragDropEffects
        Press(tree, node)
        Dim MyData As New DataObject()
        MyData.SetData(node.Tag.GetType(), CallByName(node.Tag, "Clone", CallType.Method, node.Tag))
        Dim MyPoint As Point = list.ListViewControl.PointToScreen(New Point(4, 1000))
        Dim MyEvent As New DragEventArgs(MyData, 1, MyPoint.X, MyPoint.Y, DragDropEffects.Copy, DragDropEffects.None)
        GetType(QueryDesignerDataSource).GetMethod("OnListViewDragOver", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {list.ListViewControl, MyEvent})
        Dim MyEffect As DragDropEffects = MyEvent.Effect
        GetType(QueryDesignerDataSource).GetMethod("OnListViewDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {list.ListViewControl, MyEvent})
        Return MyEffect
    End Function

    ''' <summary>Runs the action while a timer fills the editor dialog it opens (its text boxes in order) and accepts it.</summary>
    Private Shared Sub WithDialogAnswered(ByVal texts As String(), ByVal action As Action)
        Dim answer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If Not (TypeOf f Is GarroTix.Forms.FormBase.DialogPopupBaseNoTab) OrElse Not f.Visible Then Continue For
                                        answer.Stop()
                                        Dim boxes As TextBox() = TextBoxes(f).Where(Function(t) t.Visible AndAlso Not t.ReadOnly).ToArray()
                                        For i As Integer = 0 To Math.Min(texts.Length, boxes.Length) - 1
                                            If texts(i) IsNot Nothing Then boxes(i).Text = texts(i)
                                        Next
                                        CType(f.Controls.Find("ButtonOk", True)(0), Button).PerformClick()
                                        Return
                                    Next
                                End Sub
        answer.Start()
        Try
            action()
        Finally
            answer.Stop()
        End Try
    End Sub

    Private Shared Function TextBoxes(ByVal parent As Control) As IEnumerable(Of TextBox)
        Dim found As New List(Of TextBox)
        For Each child As Control In parent.Controls
            If TypeOf child Is TextBox Then found.Add(CType(child, TextBox))
            found.AddRange(TextBoxes(child))
        Next
        Return found
    End Function

    ''' <summary>The designer's query as the stand-in answers it: the row and column captions and the cells.</summary>
    Private Shared Function Answer(ByVal MyDesigner As QueryDesigner) As Adomd.CellSet
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyDesigner.Cube.ExecuteCellSet(MyDesigner.MdxCommand, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyDesigner.MdxCommand & " " & If(MyError Is Nothing, "", MyError.Description))
        Return MyCellSet
    End Function

    ''' <summary>Amount of a category in a region over the first n months, from the stand-in's fact rule.</summary>
    Private Shared Function Amount(ByVal category As String, ByVal region As Integer, Optional ByVal months As Integer = 24) As Double
        Dim products As String()() = {New String() {"Bikes", "1000"}, New String() {"Bikes", "1200"}, New String() {"Bikes", "300"}, New String() {"Clothing", "50"}, New String() {"Clothing", "20"}, New String() {"Accessories", "35"}, New String() {"Accessories", "5"}}
        Dim sum As Double = 0
        For p As Integer = 0 To products.Length - 1
            If p = 2 OrElse products(p)(0) <> category Then Continue For
            For m As Integer = 0 To months - 1
                If (p + m + region) Mod 5 <> 0 Then sum += (1 + (3 * p + 5 * m + 7 * region) Mod 9) * CDbl(products(p)(1))
            Next
        Next
        Return sum
    End Function

    ''' <summary>
    ''' Clicks on a hierarchy and a level of the Standard tab and on the hierarchy of the Time tab
    ''' select them without an error, and the designer then offers the level for rows.
    ''' </summary>
    <Fact>
    Public Sub Clicks_OnStandardAndTimeNodes_SelectThemWithTheirMenus()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyWindow As New Window(MyDesigner)
        Try
            Dim MyStandard As QueryDesignerDimensionSource = MyWindow.StandardDimensionSource
            Press(MyStandard, Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Heirarchy), "[Product].[Product]"))
            Press(MyStandard, Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Level), "[Product].[Product].[Category]"))
            Assert.True(Item(MyStandard, "menuOlapAddToRows").Enabled)
            Assert.True(Item(MyStandard, "menuOlapAddToColumns").Enabled)
            Dim MyTime As QueryDesignerDimensionSource = MyWindow.TimeDimensionSource
            Press(MyTime, Find(MyTime.TreeViewControl.Nodes, GetType(Server.Heirarchy), "[Date].[Date]"))
            Assert.True(MyTime.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(Server.Heirarchy))
        Finally
            MyWindow.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Right-click Add To puts a level on rows and one on columns, a measure on data and a year on
    ''' the filter; a double-click in the Measures tab adds a second measure. The query gives the
    ''' stand-in's numbers for that year.
    ''' </summary>
    <Fact>
    Public Sub AddTo_AndDoubleClick_PutItemsOnTheLayout()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyWindow As New Window(MyDesigner)
        Try
            Dim MyStandard As QueryDesignerDimensionSource = MyWindow.StandardDimensionSource
            Press(MyStandard, Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Level), "[Product].[Product].[Category]"), MouseButtons.Right)
            Item(MyStandard, "menuOlapAddToRows").DropDownItems(0).PerformClick()
            Press(MyStandard, Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Level), "[Region].[Region].[Region]"), MouseButtons.Right)
            Item(MyStandard, "menuOlapAddToColumns").DropDownItems(0).PerformClick()
            Dim MyMeasures As QueryDesignerDimensionSource = MyWindow.MeasureDimensionSource
            Press(MyMeasures, Find(MyMeasures.TreeViewControl.Nodes, GetType(Server.Measure), "[Measures].[Amount]"), MouseButtons.Right)
            Item(MyMeasures, "menuOlapAddToMeasures").PerformClick()
            Press(MyMeasures, Find(MyMeasures.TreeViewControl.Nodes, GetType(Server.Measure), "[Measures].[Quantity]"))
            GetType(QueryDesignerDimensionSource).GetMethod("OnTreeViewControlDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyMeasures, {MyMeasures.TreeViewControl, EventArgs.Empty})
            Dim MyTime As QueryDesignerDimensionSource = MyWindow.TimeDimensionSource
            Dim MyYears As TreeNode = Find(MyTime.TreeViewControl.Nodes, GetType(Server.Level), "[Date].[Date].[Year]")
            MyYears.Expand()
            Press(MyTime, Find(MyYears.Nodes, GetType(Server.Member), "[Date].[Date].[Year].&[2023]"), MouseButtons.Right)
            Item(MyTime, "menuOlapAddToFilter").PerformClick()

            Assert.Equal({1, 1, 2, 1}, {MyWindow.RowDataSource.DataItems.Count, MyWindow.ColumnDataSource.DataItems.Count, MyWindow.MeasureDataSource.DataItems.Count, MyWindow.FilterDataSource.DataItems.Count})
            Dim MyCellSet As Adomd.CellSet = Answer(MyDesigner)
            Dim MyColumns As Adomd.PositionCollection = MyCellSet.Axes(0).Positions
            Assert.Equal(8, MyColumns.Count)
            Assert.Equal({"North", "Amount"}, MyColumns(0).Members.Cast(Of Adomd.Member).Select(Function(m) m.Caption))
            Assert.Equal("Quantity", MyColumns(1).Members(1).Caption)
            Assert.Equal({"Bikes", "Clothing", "Accessories"}, MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
            Assert.Equal(Amount("Bikes", 0, 12), Convert.ToDouble(MyCellSet.Cells(0, 0).Value))
            Assert.Equal(Amount("Accessories", 3, 12), Convert.ToDouble(MyCellSet.Cells(6, 2).Value))
        Finally
            MyWindow.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Drags of a Product level onto the rows and of two Region members onto the columns: each
    ''' list takes the copy the tree hands on, and the query gives the stand-in's numbers.
    ''' </summary>
    <Fact>
    Public Sub Drag_OfProductAndRegionItems_PutsThemOnRowsAndColumns()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyWindow As New Window(MyDesigner)
        Try
            Dim MyStandard As QueryDesignerDimensionSource = MyWindow.StandardDimensionSource
            Assert.Equal(DragDropEffects.Copy, Drag(MyStandard, Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Level), "[Product].[Product].[Category]"), MyWindow.RowDataSource))
            Dim MyRegions As TreeNode = Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Level), "[Region].[Region].[Region]")
            MyRegions.Expand()
            For Each region As String In {"North", "South"}
                Drag(MyStandard, Find(MyRegions.Nodes, GetType(Server.Member), "[Region].[Region].[Region].&[" & region & "]"), MyWindow.ColumnDataSource)
            Next

            Dim MyCellSet As Adomd.CellSet = Answer(MyDesigner)
            Assert.Equal({"North", "South"}, MyCellSet.Axes(0).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
            Assert.Equal({"Bikes", "Clothing", "Accessories"}, MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
            Assert.Equal(Amount("Clothing", 1), Convert.ToDouble(MyCellSet.Cells(1, 1).Value))
        Finally
            MyWindow.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A calculated member made in the Standard tab's member definitions and a named set made in a
    ''' new group of the Named Sets tab, through their dialogs, go to rows and columns; the query
    ''' declares both and the stand-in sums them; so does the designer saved and opened again.
    ''' </summary>
    <Fact>
    Public Sub CalculatedMemberAndNamedSet_MadeInTheirDialogs_AreUsedInTheQuery()
        Dim MyDesigner As QueryDesigner = NewDesigner()
        Dim MyWindow As New Window(MyDesigner)
        Try
            Dim MyStandard As QueryDesignerDimensionSource = MyWindow.StandardDimensionSource
            Press(MyStandard, Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Level), "[Product].[Product].[Category]"), MouseButtons.Right)
            Item(MyStandard, "menuOlapAddToRows").DropDownItems(0).PerformClick()
            Dim MyFolder As TreeNode = Find(MyStandard.TreeViewControl.Nodes, GetType(Server.Heirarchy), "[Product].[Product]").Nodes.Cast(Of TreeNode)().First(Function(n) TypeOf n.Tag Is Server.LocalCalculatedMembers)
            Press(MyStandard, MyFolder, MouseButtons.Right)
            WithDialogAnswered({"BikesAndClothing" & Guid.NewGuid().ToString("N").Substring(0, 6), Nothing, "[Product].[Product].[Category].&[Bikes] + [Product].[Product].[Category].&[Clothing]"}, Sub() Item(MyStandard, "menuCreateCalculatedMember").PerformClick())
            Dim MyMember As TreeNode = MyFolder.Nodes(MyFolder.Nodes.Count - 1)
            Press(MyStandard, MyMember, MouseButtons.Right)
            Item(MyStandard, "menuOlapAddToRows").DropDownItems(0).PerformClick()

            Dim MySets As QueryDesignerDimensionSource = MyWindow.NamedSetDimensionSource
            Dim MyGroups As TreeNode = Find(MySets.TreeViewControl.Nodes, GetType(Server.NamedSetGroups), Nothing)
            Dim MyGroupName As String = "Regions" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Press(MySets, MyGroups, MouseButtons.Right)
            WithDialogAnswered({MyGroupName}, Sub() Item(MySets, "menuCreateNamedSetGroup").PerformClick())
            Press(MySets, MyGroups.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = MyGroupName), MouseButtons.Right)
            WithDialogAnswered({"NorthSouth" & Guid.NewGuid().ToString("N").Substring(0, 6), "[Region].[Region]", "{[Region].[Region].[Region].&[North], [Region].[Region].[Region].&[South]}"}, Sub() Item(MySets, "menuCreateNamedSet").PerformClick())
            Press(MySets, MySets.TreeViewControl.SelectedNode, MouseButtons.Right)
            Item(MySets, "menuOlapAddToColumns").PerformClick()

            Dim MyCellSet As Adomd.CellSet = Answer(MyDesigner)
            Assert.Equal({"North", "South"}, MyCellSet.Axes(0).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption))
            Dim MyRows As String() = MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position).Select(Function(p) p.Members(0).Caption).ToArray()
            Assert.Equal(4, MyRows.Length)
            Assert.StartsWith("BikesAndClothing", MyRows(3))
            For r As Integer = 0 To 1
                Assert.Equal(Amount("Bikes", r) + Amount("Clothing", r), Convert.ToDouble(MyCellSet.Cells(r, 3).Value))
            Next
            ' Saved and opened again in a window, which builds the query from its lists, the designer declares its member and its set again.
            MyDesigner.Save(MyDesigner.ItemFile, True, True)
            Dim MyReopened As New QueryDesigner(MyDesigner.Solution, MyDesigner.ItemFile)
            Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyReopened.Cube))
            Dim MyWindowAgain As New Window(MyReopened)
            Assert.Equal(Amount("Bikes", 1) + Amount("Clothing", 1), Convert.ToDouble(Answer(MyReopened).Cells(1, 3).Value))
            MyWindowAgain.Close()
        Finally
            MyWindow.Close()
        End Try
    End Sub
End Class
