Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' The designer lists' Find and Parameter, which reach the main window by reflection
''' (DesignerFindDispatcher, DesignerIntelliSenseFormDispatcher).
''' </summary>
Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Find on the Rows list's level while the Cube Explorer shows the measures: the explorer goes
    ''' to the standard dimensions and its finder lists that level; a double-click on it there
    ''' selects its node, painted as selected.
    ''' </summary>
    <Fact>
    Public Sub ListMenus_FindShowsTheItemInTheCubeExplorer()
        mvarProgram.MainWindow.Show()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        MyWindow.RowDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
        MyWindow.TabDimensionBrowser.SelectedTabPage = CType(MyWindow.MeasureDimensionSource.Parent, GarroTix.Controls.ControlBase.SuperTabPage)
        Dim MyRows As QueryDesignerDataSource = MyWindow.RowDataSource
        Press(MyRows)

        GetType(QueryDesignerDataSource).GetMethod("OnMenuFindOnTreeView_External", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyRows, {Menu(MyRows, "MenuFind"), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})

        Dim MySource As QueryDesignerDimensionSource = MyWindow.StandardDimensionSource
        Assert.Same(MySource.Parent, MyWindow.TabDimensionBrowser.SelectedTabPage)
        Assert.True(MySource.finder IsNot Nothing AndAlso MySource.finder.Visible)
        Dim MyResults As ListView = CType(GetType(FrmFind).GetProperty("lstResult", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MySource.finder), ListView)
        Assert.Equal({"[Product].[Product].[Category]"}, MyResults.Items.Cast(Of ListViewItem).Select(Function(i) CType(CType(i.Tag, TreeNode).Tag, Server.Level).UniqueName))

        ' A double-click on the result: its node is the tree's selection, drawn in the colours
        ' that Mono shows (the focused tree's; it draws no BackColor on an unfocused selection).
        MyResults.Items(0).Selected = True
        GetType(FrmFind).GetMethod("lstResult_ItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MySource.finder, {MyResults, EventArgs.Empty})
        Dim MyNode As TreeNode = CType(MyResults.Items(0).Tag, TreeNode)
        Assert.Same(MyNode, MySource.TreeViewControl.SelectedNode)
        Assert.Same(MyNode, MySource.SelectedNode)
        Assert.Equal(MySource.ActiveNodeBackColor, MyNode.BackColor)
        MySource.finder.Close()
    End Sub

    ''' <summary>
    ''' Parameter on the Data list's Amount offers the cube's measures; choosing Quantity puts it
    ''' in Amount's place, and the designer's query asks for Quantity.
    ''' </summary>
    <Fact>
    Public Sub ListMenus_ParameterSwitchesTheMeasure()
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        Layout(MyWindow, "[Measures].[Amount]")
        Dim MyMeasures As QueryDesignerDataSource = MyWindow.MeasureDataSource
        Press(MyMeasures)

        GetType(QueryDesignerDataSource).GetMethod("OnMenuParameter_External", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyMeasures, {Menu(MyMeasures, "MenuDesignerParameter"), New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
        Dim MyChoices As ContextMenuStrip = CType(GetType(FormMain).GetField("mvarDesignerParameterMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mvarProgram.MainWindow), ContextMenuStrip)
        Assert.Contains("Quantity", MyChoices.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        MyChoices.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Quantity").PerformClick()
        MyChoices.Close()

        Assert.Equal({"[Measures].[Quantity]"}, MyMeasures.ListViewControl.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, Server.Measure).UniqueName))
        Assert.Contains("[Measures].[Quantity]", MyWindow.QueryDesigner.MdxCommand)
        Assert.DoesNotContain("[Measures].[Amount]", MyWindow.QueryDesigner.MdxCommand)
    End Sub

    ''' <summary>A right press on the list's first item, as a user's: it selects the item and prepares the list's menu.</summary>
    Private Shared Sub Press(ByVal MyList As QueryDesignerDataSource)
        Dim MyBounds As Rectangle = MyList.ListViewControl.Items(0).Bounds
        MyList.ListViewControl.Items(0).Selected = True
        GetType(QueryDesignerDataSource).GetMethod("OnListViewMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyList, {MyList.ListViewControl, New MouseEventArgs(MouseButtons.Right, 1, MyBounds.Left + 20, MyBounds.Top + 2, 0)})
    End Sub
End Class
