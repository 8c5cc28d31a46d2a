Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The Minigraph tab on a designer's results: each measure's group picks its own graph type.
''' </summary>
Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Mg type bar for Amount, then line for Quantity, then Quantity's Merge columns, as the
    ''' ribbon's galleries and toggles raise them: Amount keeps one bar per cell, and each
    ''' category row gets one line over its four regions' quantities.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_InADesigner_KeepEachMeasuresType()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu()
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Amount]").Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 1
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Quantity]").Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 4
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Quantity]").Items(4), C1.Win.C1Ribbon.RibbonToggleButton).Pressed = True
        Application.DoEvents()

        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        For r As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            Dim MyGraphs As List(Of GarroTix.MiniGraph.IGraphRenderer) = Enumerable.Range(0, grid.Cols.Count).Select(Function(c) MyTable.MiniGraph.GetRenderer(r, c)).Where(Function(g) g IsNot Nothing).Distinct().ToList()
            Dim MyBars As List(Of GarroTix.MiniGraph.IGraphRenderer) = MyGraphs.Where(Function(g) g.Configuration.GetValue(Of String)("measure") = "[Measures].[Amount]").ToList()
            Dim MyLines As List(Of GarroTix.MiniGraph.IGraphRenderer) = MyGraphs.Where(Function(g) g.Configuration.GetValue(Of String)("measure") = "[Measures].[Quantity]").ToList()
            Assert.Equal(4, MyBars.Count)
            Assert.All(MyBars, Sub(g) Assert.Equal(C1.Win.C1Chart.Chart2DTypeEnum.Bar, Chart(g)))
            Assert.Single(MyLines)
            Assert.Equal(C1.Win.C1Chart.Chart2DTypeEnum.XYPlot, Chart(MyLines(0)))
            ' The row's quantities, region by region, as the cell set holds them (columns alternate Amount, Quantity).
            Dim MyRow As Integer = r - grid.Rows.Fixed
            Dim MyValues As Double() = Enumerable.Range(0, 4).Select(Function(c) CDbl(If(MyTable.QueryTableResult.CellSet.Cells(2 * c + 1, MyRow).Value, 0))).ToArray()
            Dim MyDrawn As Double(,) = MyLines(0).Configuration.ValuesY
            Assert.Equal(MyValues, Enumerable.Range(0, MyDrawn.GetLength(1)).Select(Function(c) MyDrawn(0, c)).ToArray())
        Next
    End Sub

    ''' <summary>
    ''' Mg type data bar percent for Amount: each cell draws its share of the total and, beside it
    ''' in the 20 px row, a bar on the column's scale, far longer for Bikes than for Clothing.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_DataBars_DrawTheirBarBesideTheLabel()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu()
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Amount]").Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 7
        Application.DoEvents()
        ' Bikes and Clothing in North, the first rows and column below the headers.
        Dim MyBikes As Integer = CellBar(MyTable, MyTable.GridQueryResults.Rows.Fixed)
        Dim MyClothing As Integer = CellBar(MyTable, MyTable.GridQueryResults.Rows.Fixed + 1)
        Assert.True(MyBikes > 50 AndAlso MyBikes > 5 * MyClothing, String.Format("bar pixels: Bikes {0}, Clothing {1}", MyBikes, MyClothing))
    End Sub

    ''' <summary>
    ''' Mg type bar after a data bar: the configuration takes the kind picked (Stack is offered
    ''' again) and each cell draws its bar.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_ABarPickedAfterADataBar_DrawsItsBars()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu()
        Dim MyGroup As C1.Win.C1Ribbon.RibbonGroup = MyMain.MiniGraph_FindGroup("[Measures].[Amount]")
        CType(MyGroup.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 6
        Application.DoEvents()
        CType(MyGroup.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 1
        Application.DoEvents()
        Dim MyRow As Integer = MyTable.GridQueryResults.Rows.Fixed
        Assert.Equal("bar", MyTable.MiniGraph.GetRenderer(MyRow, 1).Configuration.GetValue(Of String)("cp_graph_type"))
        Assert.True(MyGroup.Items(5).Enabled, "Stack")
        Assert.True(CellBar(MyTable, MyRow) > 200, "bar pixels: " & CellBar(MyTable, MyRow))
    End Sub

    ''' <summary>Mg type data bar for Amount, then its Settings: the dialog's Preview draws the bar.</summary>
    <Fact>
    Public Sub MiniGraphs_TheSettingsPreviewOfADataBar_ShowsTheBar()
        RunLayout()
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu()
        Dim MyGroup As C1.Win.C1Ribbon.RibbonGroup = MyMain.MiniGraph_FindGroup("[Measures].[Amount]")
        CType(MyGroup.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 6
        Application.DoEvents()
        Dim MyPreview As Bitmap = Nothing
        StaticReportTests.Answering(Of FrmMiniGraphConfiguration)(
            Sub(f)
                CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()
                MyPreview = New Bitmap(CType(f.Controls.Find("picPreview", True)(0), PictureBox).Image)
                CType(f.Controls.Find("btnCancel", True)(0), Button).PerformClick()
            End Sub,
            Sub() GetType(FormMain).GetMethod("MiniGraph_ButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyMain, {MyGroup.Items(8), EventArgs.Empty}))
        Assert.True(Bar(MyPreview) > MyPreview.Width * MyPreview.Height \ 10, "bar pixels: " & Bar(MyPreview))
    End Sub

    ''' <summary>
    ''' Mg type bar for Amount (its default height is 30, set by hand), then its Settings: the
    ''' height box shows 30, and OK keeps the height 30.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_TheSettingsOfABar_ShowAndKeepItsHeight()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu()
        Dim MyGroup As C1.Win.C1Ribbon.RibbonGroup = MyMain.MiniGraph_FindGroup("[Measures].[Amount]")
        CType(MyGroup.Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 1
        Application.DoEvents()
        Dim MyShown As Decimal = -1
        StaticReportTests.Answering(Of FrmMiniGraphConfiguration)(
            Sub(f)
                MyShown = CType(f.Controls.Find("NumenumHight", True)(0), NumericUpDown).Value
                CType(f.Controls.Find("btnOk", True)(0), Button).PerformClick()
            End Sub,
            Sub() GetType(FormMain).GetMethod("MiniGraph_ButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyMain, {MyGroup.Items(8), EventArgs.Empty}))
        Application.DoEvents()
        Assert.Equal(30D, MyShown)
        Assert.Equal(30D, MyTable.MiniGraph.GetRenderer(MyTable.GridQueryResults.Rows.Fixed, 1).Configuration.GetValue(Of Decimal)("hight"))
    End Sub

    ''' <summary>
    ''' Mg type bar for Amount, its Bikes and Clothing cells in North given settings of their own:
    ''' Bikes' cell menu's clear selected (Accessories' third cell selected), answered Yes, drops
    ''' Bikes' setting and keeps Clothing's.
    ''' </summary>
    <Fact>
    Public Sub MiniGraphs_ClearSelected_KeepsTheOtherCellsSettings()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyMain As FormMain = mvarProgram.MainWindow
        MyMain.MiniGraph_InitializeMenu()
        CType(MyMain.MiniGraph_FindGroup("[Measures].[Amount]").Items(0), C1.Win.C1Ribbon.RibbonGallery).SelectedIndex = 1
        Application.DoEvents()
        Dim MyRow As Integer = MyTable.GridQueryResults.Rows.Fixed
        Dim MyKeys As String() = {MyRow, MyRow + 1}.Select(Function(r) CStr(GetType(CubePlayerTableSource).GetMethod("GetRendererCoordinatesAsString", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyTable, {MyTable.MiniGraph.GetRenderer(r, 1)}))).ToArray()
        For Each MyKey As String In MyKeys
            MyTable.RenderAdditionalCfg(MyKey) = "note=a;"
        Next
        ' The cell clicked (another one selected), then its Minigraph menu as the cell menu's Format adds it (in editions past 2.6).
        ResultsWindowTests.RightClickCell(MyWindow.CubePlayerResultsTableSource, MyRow, 1)
        MyTable.GridQueryResults.Select(MyRow + 2, 3)
        Dim MyMenu As ToolStripMenuItem = CType(GetType(CubePlayerTableSource).GetMethods(BindingFlags.NonPublic Or BindingFlags.Instance).First(Function(m) m.Name = "menuMiniGraphMenuItem" AndAlso m.GetParameters()(0).ParameterType.Name = "Member").Invoke(MyTable, {Nothing, True, True, True}), ToolStripMenuItem)
        Dim MyClear As ToolStripItem = MenuItems(MyMenu.DropDownItems).First(Function(i) i.Text = "Menu single mg config clear selected")
        ExplorerMenuTests.AnsweringMessageBoxes("Yes", Sub() MyClear.PerformClick())
        Assert.Equal({MyKeys(1)}, MyTable.RenderAdditionalCfg.Keys)
    End Sub

    ''' <summary>The items of a menu and of all its submenus.</summary>
    Private Shared Function MenuItems(ByVal MyItems As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        Return MyItems.Cast(Of ToolStripItem)().SelectMany(Function(i) {i}.Concat(If(TypeOf i Is ToolStripMenuItem, MenuItems(CType(i, ToolStripMenuItem).DropDownItems), Enumerable.Empty(Of ToolStripItem)())))
    End Function

    ''' <summary>The bar pixels of Amount's North cell in a row, drawn at the cell's size as the grid draws it.</summary>
    Private Shared Function CellBar(ByVal MyTable As CubePlayerTableSource, ByVal MyRow As Integer) As Integer
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = MyTable.GridQueryResults
        Using MyCell As New Bitmap(grid.Cols(1).WidthDisplay, grid.Rows(MyRow).HeightDisplay), g As Graphics = Graphics.FromImage(MyCell)
            g.Clear(Color.White)
            MyTable.MiniGraph.GetRenderer(MyRow, 1).Render(g, New Rectangle(0, 0, MyCell.Width, MyCell.Height))
            Return Bar(MyCell)
        End Using
    End Function

    ''' <summary>Pixels of a picture in the chart's bar colour (blue, where the label is grey to black).</summary>
    Private Shared Function Bar(ByVal MyPicture As Bitmap) As Integer
        Dim MyCount As Integer = 0
        For x As Integer = 0 To MyPicture.Width - 1
            For y As Integer = 0 To MyPicture.Height - 1
                Dim MyColor As Color = MyPicture.GetPixel(x, y)
                If MyColor.B > MyColor.R + 60 Then MyCount += 1
            Next
        Next
        Return MyCount
    End Function

    ''' <summary>The kind of chart a mini graph draws in its cell.</summary>
    Private Shared Function Chart(ByVal MyGraph As GarroTix.MiniGraph.IGraphRenderer) As C1.Win.C1Chart.Chart2DTypeEnum
        Return CType(MyGraph.GetGraphControl(New Rectangle(0, 0, 80, 20)), C1.Win.C1Chart.C1Chart).ChartGroups(0).ChartType
    End Function

End Class
