' Exercises the OLAP dialogs and controls against the Sales cube of a shared OlapServerFixture,
' which xUnit builds once for the class and passes to each test's constructor. Each test shows a
' dialog or control, finds its named child controls with Controls.Find, fills or clicks them
' (through reflection where the handler is protected), and then checks the public results. Any MDX
' a dialog returns is run through Cells, so a passing test also proves the text is accepted by the
' cube. Modal dialogs that would block the test thread are answered by WinForms timers that poll
' the open forms.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports Xunit

''' <summary>
''' The dialogs and controls over the stand-in server's cube Sales: the
''' members picked in the member dialog come back as an MDX set, a calculated measure defined in
''' its editor runs in a query, and the KPI table shows the cube's KPI with its computed goal.
''' </summary>
Public Class DialogsTests
    Implements IClassFixture(Of OlapServerFixture)

    ''' <summary>
    ''' Tests change this server's cube, for example by adding measure groups, so those tests stamp
    ''' new names to keep them unique.
    ''' </summary>
    Private ReadOnly mvarServer As OlapServerFixture

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
    End Sub

    ''' <summary>
    ''' Fails the test as soon as ExecuteCellSet fills its ByRef errorInfo, so callers can use the
    ''' returned cell set without checking for errors.
    ''' </summary>
    Private Function Cells(ByVal mdx As String) As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim errorInfo As VirtualErrorInfoBase = Nothing
        Dim cs = mvarServer.SalesCube.ExecuteCellSet(mdx, errorInfo)
        Assert.Null(errorInfo)
        Return cs
    End Function

    <Fact>
    Public Sub MemberDialog_HandsBackCheckedMembersAsMdxSet()
        ' If no dimension is named Product, product stays Nothing; if several are, the last
        ' match's first hierarchy wins.
        Dim product As Heirarchy = Nothing
        For i As Integer = 0 To mvarServer.SalesCube.Dimensions.Count - 1
            If mvarServer.SalesCube.Dimensions(i).Name = "Product" Then product = mvarServer.SalesCube.Dimensions(i).Heirarchies(0)
        Next
        Using dialog As New DialogPopupSelectHeirarchyMembers(product)
            ' The tree is only filled by this call, which has to run before Show and before the
            ' tree's nodes are read.
            dialog.InitailiseControlState()
            Dim tree = CType(dialog.Controls.Find("TreeViewControl", True)(0), Windows.Forms.TreeView)
            dialog.Show()
            Dim root As Windows.Forms.TreeNode = tree.Nodes(0)
            root.Expand()
            ' At least two children are required because the test checks exactly the first two.
            Assert.True(root.Nodes.Count >= 2)
            root.Nodes(0).Checked = True
            root.Nodes(1).Checked = True
            CType(dialog.Controls.Find("ButtonOk", True)(0), Windows.Forms.Button).PerformClick()

            ' The expected names come from each node's Tag, so the test does not depend on how the
            ' tree captions the members.
            Dim first As String = CType(root.Nodes(0).Tag, Member).UniqueName
            Dim second As String = CType(root.Nodes(1).Tag, Member).UniqueName
            Assert.True(dialog.DialogOk)
            ' Members [P].[X] and [P].[Y] would give "{" CRLF "[P].[X]," CRLF "[P].[Y]" CRLF "}",
            ' which is one member per line, separated by commas.
            Assert.Equal("{" & vbCrLf & first & "," & vbCrLf & second & vbCrLf & "}", dialog.MdxCommand)
            ' Two members on rows against one measure on columns gives 2 × 1 = 2 cells, which
            ' confirms that the set runs and holds both members.
            Assert.Equal(2, Cells("SELECT [Measures].[Amount] ON 0, " & dialog.MdxCommand & " ON 1 FROM [Sales]").Cells.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CalculatedMeasureEditor_DefinesMeasureThatRunsInQuery()
        Dim group As CPMeasureGroup = New CPMeasureGroup(mvarServer.SalesCube.MeasureLevel, MeasureGroupEnum.UserDefinedGroup)
        Using editor As New DialogCalculatedMeasureEditor(group, "Double Amount", "[Measures].[Amount] * 2")
            editor.InitialiseControlState()
            ' The save handler is called directly with a Nothing sender instead of clicking a
            ' toolbar button.
            editor.OnTSButtonSave(Nothing, EventArgs.Empty)
            Assert.True(editor.DialogOk)
            ' The pipes in the stored expression are turned into spaces so that it can be placed
            ' inline after WITH.
            Dim withClause As String = Replace(editor.Measure.WithMemberExpression, "|", " ")
            Dim cs = Cells("WITH " & withClause & " SELECT {[Measures].[Amount], [Measures].[Double Amount]} ON 0 FROM [Sales]")
            ' The values are compared to 6 decimal places, so an Amount of 10.5 must give 21 for
            ' Double Amount.
            Assert.Equal(2 * CDbl(cs.Cells(0).Value), CDbl(cs.Cells(1).Value), 6)
        End Using
    End Sub

    ''' <summary>
    ''' Written only by OnCubePicked; xUnit creates a new instance for each test, so it starts as
    ''' Nothing.
    ''' </summary>
    Private mvarPicked As Object

    Private Sub OnCubePicked(ByRef MySender As GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property, ByRef MyData As Object)
        ' Other properties raised through PropertyEvent are ignored, so only a cube selection is
        ' recorded.
        If MyProperty = GarroTix.Controls.MSOlap80.AdomdControlBase.CubeSource.Property.CubeSelected Then mvarPicked = MyData
    End Sub

    <Fact>
    Public Sub CubePicker_ReportsTheClickedCube()
        Using host As New Windows.Forms.Form With {.Width = 400, .Height = 500}
            Dim picker As New GarroTix.Controls.MSOlap80.InteropAdomd.OlapCubeSource() With {.Dock = Windows.Forms.DockStyle.Fill}
            AddHandler picker.PropertyEvent, AddressOf OnCubePicked
            host.Controls.Add(picker)
            host.Show()
            ' The server is assigned after Show, and the tree is searched only after that
            ' assignment.
            picker.Server = mvarServer.SalesCube.Server
            Dim tree = CType(picker.Controls.Find("TreeViewControl", True)(0), Windows.Forms.TreeView)
            Dim cubeNode As Windows.Forms.TreeNode = Nothing
            ' Depth-first search with an explicit stack that stops at the first node whose Tag is
            ' a Cube.
            Dim pending As New Stack(Of Windows.Forms.TreeNode)(tree.Nodes.Cast(Of Windows.Forms.TreeNode)())
            While pending.Count > 0 AndAlso cubeNode Is Nothing
                Dim node = pending.Pop()
                If TypeOf node.Tag Is Cube Then cubeNode = node
                For Each child As Windows.Forms.TreeNode In node.Nodes
                    pending.Push(child)
                Next
            End While
            Assert.NotNull(cubeNode)
            ' The node's parents are expanded so that Bounds gives a real position in the tree
            ' that a click can hit.
            cubeNode.EnsureVisible()
            Dim bounds = cubeNode.Bounds
            Dim onMouseDown = GetType(Windows.Forms.Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' OnMouseDown is protected, so it is invoked through reflection at a point just inside
            ' the node's left edge and halfway down; for bounds at Y 40 with height 16, the click
            ' lands at Y 48.
            onMouseDown.Invoke(tree, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, bounds.X + 2, bounds.Y + bounds.Height \ 2, 0)})
            ' Assert.Same checks that the event hands back the node's own Tag object, not a copy
            ' or a lookup by name.
            Assert.Same(cubeNode.Tag, mvarPicked)
            Assert.Equal("Sales", CType(mvarPicked, Cube).Name)
        End Using
    End Sub

    <Fact>
    Public Sub KpiTable_ShowsCubeKpiWithItsGoal()
        Using table As New GarroTix.Controls.MSOlap80.InteropAdomd.ControlKPITableSource()
            ' The hosting window hands in its filled image lists (icons by index).
            For Each list In {table.ImageList16Olap, table.ImageList16KPI}
                ' Sixty-four blank 16×16 icons per list mean that any image index from 0 to 63 the
                ' table asks for exists.
                For i As Integer = 1 To 64
                    list.Images.Add(New Bitmap(16, 16))
                Next
            Next
            table.DisplayKPIs(mvarServer.SalesCube)
            Dim grid = CType(table.Controls.Find("GridQueryResults", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
            Dim row As Integer = -1
            For r As Integer = 1 To grid.Rows.Count - 1
                ' Names are trimmed before comparing because grid cells may carry padding; if
                ' several rows match, the last one is kept.
                If CStr(grid(r, 0)).Trim = "Sales Target" Then row = r
            Next
            Assert.True(row > 0)
            Dim quantity As Double = CDbl(Cells("SELECT [Measures].[Quantity] ON 0 FROM [Sales]").Cells(0).Value)
            ' Column 2 must hold the KPI goal, which is Quantity × 150; a Quantity of 4 must show
            ' 600.
            Assert.Equal(quantity * 150, CDbl(grid(row, 2)), 6)
            Assert.False(String.IsNullOrEmpty(CStr(grid(row, 1))))
        End Using
    End Sub

    ''' <summary>Closes each message box a call shows (counting them) while the call runs.</summary>
    Private Shared Function MessageBoxesShownBy(ByVal work As System.Action) As Integer
        Dim shown As Integer = 0
        ' A Windows.Forms.Timer ticks through the message loop, and a modal message box keeps
        ' pumping that loop, so the tick runs while work is blocked inside MessageBox.
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick,
            Sub()
                ' The forms are copied to an array first because closing a form changes OpenForms
                ' during the loop.
                For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToArray()
                    If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" Then
                        shown += 1
                        f.Close()
                    End If
                Next
            End Sub
        answer.Start()
        Try
            work()
        Finally
            ' Stopping the timer in Finally, even when work throws, keeps it from closing message
            ' boxes in later tests.
            answer.Stop()
        End Try
        Return shown
    End Function

    <Fact>
    Public Sub CreateLocalCube_RefusesACubeNameOfSpaces()
        Using dialog As New DialogCreateLocalCube()
            dialog.ItemLocation = IO.Path.GetTempPath()
            ' The item name is valid, so the whitespace cube name is the only input that can be
            ' rejected.
            dialog.Controls.Find("txtItemName", True)(0).Text = "Bikes"
            dialog.Controls.Find("TxtBoxCubeName", True)(0).Text = "   "
            dialog.Show()
            Dim ok = CType(dialog.Controls.Find("ButtonOk", True)(0), Windows.Forms.Button)
            ' Exactly one message box must appear, and OK must not set DialogOk afterwards.
            Assert.Equal(1, MessageBoxesShownBy(Sub() ok.PerformClick()))
            Assert.False(dialog.DialogOk)
        End Using
    End Sub

    <Fact>
    Public Sub SelectMeasureGroup_NewGroupIsTheSelection()
        Dim level As Level = mvarServer.SalesCube.MeasureLevel
        ' Six hex characters of a new GUID make the group names unique on the shared fixture's
        ' cube.
        Dim stamp As String = Guid.NewGuid().ToString("N").Substring(0, 6)
        ' A group made beforehand makes sure the dialog selects the newly created group, not
        ' simply the only one.
        Assert.NotNull(level.CreateMeasureGroup("First " & stamp))
        Using dialog As New DialogSelectMeasureGroup(level, "MG")
            dialog.InitailiseControlState()
            dialog.Show()
            ' The new group's dialog is answered with its name.
            Dim answer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler answer.Tick,
                Sub()
                    For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToArray()
                        If f.Visible AndAlso TypeOf f Is DialogMeasureGroup Then
                            ' The name box is taken to be the first TextBox inside the dialog's
                            ' first TableLayoutPanel.
                            f.Controls.OfType(Of Windows.Forms.TableLayoutPanel)().First().Controls.OfType(Of Windows.Forms.TextBox)().First().Text = "Second " & stamp
                            CType(f.Controls.Find("ButtonOk", True)(0), Windows.Forms.Button).PerformClick()
                        End If
                    Next
                End Sub
            answer.Start()
            ' PerformClick does not return while the new-group dialog is open; the timer answers
            ' and closes it.
            CType(dialog.Controls.Find("ButtonNewGroup", True)(0), Windows.Forms.Button).PerformClick()
            answer.Stop()
            Assert.Equal("Second " & stamp, dialog.MeasureGroup.Name)
        End Using
    End Sub

    <Fact>
    Public Sub CalculatedDimensionSource_OffersDeleteOnlyOnItemsItCanDelete()
        Using host As New Windows.Forms.Form With {.Width = 400, .Height = 500}
            Dim source As New GarroTix.Controls.MSOlap80.InteropAdomd.CalculatedDimensionSource() With {.Dock = Windows.Forms.DockStyle.Fill}
            host.Controls.Add(source)
            host.Show()
            ' The popup menu is built before any click, so menuDelete exists when it is read.
            source.PreparePopupMenu()
            Dim tree = CType(source.Controls.Find("TreeViewControl", True)(0), Windows.Forms.TreeView)
            ' A query node and a dimension node are added by hand, and Delete must be enabled for
            ' the query only.
            Dim query As New Windows.Forms.TreeNode("Query") With {.Tag = New CPInnerQuery(New CPInnerQueryGroup(mvarServer.SalesCube))}
            Dim dimension As New Windows.Forms.TreeNode("Dimension") With {.Tag = mvarServer.SalesCube.Dimensions(0)}
            tree.Nodes.AddRange({query, dimension})
            Dim onMouseDown = GetType(Windows.Forms.Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' menuDelete is a non-public property, so it is read through reflection.
            Dim menuDelete = source.GetType().GetProperty("menuDelete", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each node In {query, dimension}
                onMouseDown.Invoke(tree, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, node.Bounds.X + 2, node.Bounds.Y + node.Bounds.Height \ 2, 0)})
                ' Expects Enabled to be True after clicking the query node and False after
                ' clicking the dimension node.
                Assert.Equal(node Is query, CType(menuDelete.GetValue(source), Windows.Forms.ToolStripMenuItem).Enabled)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SelectMembersWarning_SelectAllOverAHierarchy_ReturnsItsMembers()
        Using dialog As New DialogSelectMembersWarning(mvarServer.SalesCube.HeirarchyFromUniqueName("[Product].[Product]"), "Designer")
            dialog.Show()
            ' Select All is chosen so that OK returns the hierarchy's members instead of a search.
            CType(dialog.Controls.Find("rbSelectAll", True)(0), Windows.Forms.RadioButton).Checked = True
            CType(dialog.Controls.Find("ButtonOk", True)(0), Windows.Forms.Button).PerformClick()
            Assert.True(dialog.DialogOk)
            Assert.Contains("Road Bike", dialog.Members.Cast(Of Member)().Select(Function(m) m.MemberCaption))
        End Using
    End Sub

    <Fact>
    Public Sub SelectMembers_OkWithTheDefaultCapOf50_SearchesFor50()
        ' Levels(1) is the level below the hierarchy's top level.
        Using dialog As New DialogSelectMembers(mvarServer.SalesCube.HeirarchyFromUniqueName("[Product].[Product]").Levels(1))
            dialog.Show()
            Dim list = CType(dialog.Controls.Find("ListViewMemberProperties", True)(0), Windows.Forms.ListView)
            Dim item = list.Items.Cast(Of Windows.Forms.ListViewItem)().First(Function(i) i.Text = "MEMBER_NAME")
            ' The MEMBER_NAME row is clicked so that it becomes the member property to search on.
            GetType(Windows.Forms.Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, item.Bounds.X + 2, item.Bounds.Y + item.Bounds.Height \ 2, 0)})
            dialog.Controls.Find("MemberSearchValue", True)(0).Text = "B"
            dialog.Controls.Find("MemberPropertySearchValue", True)(0).Text = "B"
            CType(dialog.Controls.Find("ButtonOk", True)(0), Windows.Forms.Button).PerformClick()
            Assert.True(dialog.DialogOk)
            ' The cap of 50 appears as the last argument of the search command, on its own line
            ' before the closing parenthesis.
            Assert.Contains("," & vbCrLf & "50" & vbCrLf & ")", dialog.MDXSearchCommand)
            ' With "B" in both search boxes, Bikes must be the one and only member returned.
            Assert.Equal({"Bikes"}, dialog.Members.Cast(Of Member)().Select(Function(m) m.MemberCaption).ToArray())
        End Using
    End Sub
End Class
