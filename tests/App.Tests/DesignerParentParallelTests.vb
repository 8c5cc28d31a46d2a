Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' A member's Add To Rows item (the list's handler, as the Cube Explorer's menu calls it) with
    ''' regions on the columns, Run, then the designer saved, closed and opened again from its file
    ''' and Run: both times the table shows the expected numbers.
    ''' </summary>
    Private Sub RunSavedAndReopened(ByVal expected As IEnumerable(Of Double), ByVal handler As String, ByVal member As String, Optional ByVal level As String = "")
        Dim MyWindow As FormQueryDesignerSource = Open(NewDesigner())
        MyWindow.IsAutoExecution = False
        MyWindow.ColumnDataSource.DropItemOnListView(MyWindow.QueryDesigner.Cube.LevelFromUniqueName("[Region].[Region].[Region]"))
        Dim MyItem As New ToolStripMenuItem With {.Tag = MyWindow.QueryDesigner.Cube.MemberFromUniqueName(member)}
        ' Parallel Member asks for its level in a dialog: the level is picked there and OK pressed.
        StaticReportTests.Answering(Of GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectDimensionLevel)(Sub(d)
                d.TreeViewDimensions.SelectedNode = LevelNodes(d.TreeViewDimensions.Nodes).First(Function(n) CType(n.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).UniqueName = level)
                CType(d.GetType().GetProperty("ButtonOk", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d), Button).PerformClick()
            End Sub, Sub() GetType(QueryDesignerDataSource).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyWindow.RowDataSource, {MyItem, EventArgs.Empty}))
        Dim MyExecute As MethodInfo = GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance)
        MyExecute.Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(expected, Numbers(MyWindow))

        MyWindow.OnSave(Nothing, EventArgs.Empty)
        MyWindow.DockHandler.Close()
        MyWindow = Open(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner(mvarSolution, MyWindow.QueryDesigner.ItemFile))
        MyExecute.Invoke(mvarProgram.MainWindow, Nothing)
        Assert.Equal(expected, Numbers(MyWindow))
    End Sub

    Private Shared Function LevelNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode)().SelectMany(Function(n) If(TypeOf n.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, {n}, {}).Concat(LevelNodes(n.Nodes)))
    End Function

    ''' <summary>
    ''' Accessories > Add To Rows > Parent (Ascendants): the rows are All and Accessories, each with
    ''' its regions' amounts, also after saving and reopening (the member's name had no Ascendants
    ''' expression, so the row was Accessories alone, and the reopened designer dropped the entry).
    ''' </summary>
    <Fact>
    Public Sub Parent_GivesTheAscendants_AlsoReopened()
        Dim MyAll As IEnumerable(Of Double) = Enumerable.Range(0, 4).Select(Function(r) Amount("Bikes", r) + Amount("Clothing", r) + Amount("Accessories", r))
        RunSavedAndReopened(MyAll.Concat(Enumerable.Range(0, 4).Select(Function(r) Amount("Accessories", r))), "AscendansMenuClicked", "[Product].[Product].[Category].&[Accessories]")
    End Sub

    ''' <summary>
    ''' Q1 2024 > Add To Rows > Parallel Member at level Year: the row is Q1 2023 (the stand-in's fact
    ''' rule gives 30,560 / 36,975 / 33,115 / 32,550 by region, 133,200 in all), also after saving and
    ''' reopening (the member's name was Q1 2024's, 27,810 / 27,790 / 19,120 / 30,560).
    ''' </summary>
    <Fact>
    Public Sub ParallelMember_GivesTheSameQuarterOfTheYearBefore_AlsoReopened()
        RunSavedAndReopened({30560.0, 36975.0, 33115.0, 32550.0}, "ParallelMenuClicked", "[Date].[Date].[Quarter].&[20241]", "[Date].[Date].[Year]")
    End Sub
End Class
