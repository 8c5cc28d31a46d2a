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

    ''' <summary>The kind of chart a mini graph draws in its cell.</summary>
    Private Shared Function Chart(ByVal MyGraph As GarroTix.MiniGraph.IGraphRenderer) As C1.Win.C1Chart.Chart2DTypeEnum
        Return CType(MyGraph.GetGraphControl(New Rectangle(0, 0, 80, 20)), C1.Win.C1Chart.C1Chart).ChartGroups(0).ChartType
    End Function

End Class
