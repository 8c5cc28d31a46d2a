' Tests the small graphs drawn inside grid cells. A configuration is serialised and read back, and
' a configured renderer is bound to a grid cell through the engine and drawn into a bitmap.
' GridWithGraph prepares a three-row grid with one fixed row and a Sales column, links the
' configuration to row 1 of that column and registers the renderer at cell 1,1. Results are read
' from the configuration's stored values or from the renderer's buffered image after Render.
Imports Xunit
Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports GarroTix.MiniGraph
Imports GarroTix.Orion

Public Class MiniGraphTests
    <Fact>
    Public Sub SavedConfigurationKeepsItsValuesButNotItsData()
        Dim cfg As IMiniGraphConfiguration = New C1GraphConfiguration(MiniGraphType.GRAPH_BAR.ToString())
        cfg.MiniGraphType = MiniGraphType.GRAPH_BAR
        cfg.MergeColumns = True
        cfg.SetValue("cp_graph_type", "bar_stacked")
        cfg.ValuesY = New Double(,) {{1, 2}}
        ' Documents store SaveToString's text and read it back this way (QueryBase).
        Dim back = Poly.ObjectFromBase64(Of IMiniGraphConfiguration)(cfg.SaveToString())
        Assert.Equal("GRAPH_BAR", back.Key)
        Assert.Equal(MiniGraphType.GRAPH_BAR, back.MiniGraphType)
        Assert.True(back.MergeColumns)
        Assert.Equal("bar_stacked", back.GetValue(Of String)("cp_graph_type"))
        ' ValuesY was set before saving, but it is not part of the saved text, so the copy starts
        ' with no data.
        Assert.Null(back.ValuesY)
    End Sub

    Private Shared Function GridWithGraph(engine As MiniGraphEngine, grid As C1FlexGrid, cfg As IMiniGraphConfiguration) As IGraphRenderer
        ' Three rows with the first one fixed leave data rows 1 and 2; row 1 gets the renderer and
        ' row 2 is left to inherit it.
        grid.Rows.Count = 3 : grid.Cols.Count = 2 : grid.Rows.Fixed = 1
        grid.Cols(1).Name = "Sales"
        grid.DrawMode = DrawModeEnum.OwnerDraw
        cfg.Coordinates.Add(New GarroTix.MiniGraph.RowCol(1, "Sales"))
        Dim r = engine.CreateRenderer(cfg)
        ' The indexed assignment registers the renderer for row 1, column 1 of the grid.
        engine(1, 1) = r
        Return r
    End Function

    <Fact>
    Public Sub MergedNumbersShowFirstSumAndLastInTheirCell()
        Dim grid As New C1FlexGrid()
        Dim engine As New MiniGraphEngine(grid)
        Dim cfg As IMiniGraphConfiguration = New C1GraphConfiguration("NA")
        cfg.MiniGraphType = MiniGraphType.NA
        cfg.MergeColumns = True
        ' With values 1, 2 and 4, format 0 and all three flags on, the merged text is the first
        ' value 1, the sum 1 + 2 + 4 = 7 and the last value 4.
        cfg.ValuesY = New Double(,) {{1, 2, 4}}
        cfg.SetValue("Query_Measure_Format_To_Use", "0")
        cfg.SetValue("show_first", True) : cfg.SetValue("show_sum", True) : cfg.SetValue("show_last", True)
        Dim r = GridWithGraph(engine, grid, cfg)
        Assert.IsType(Of NumericRenderer)(r)
        Assert.True(engine.Active)
        ' The row below has no renderer of its own and takes the one above; the fixed row none.
        Assert.Same(r, engine.GetRenderer(2, 1))
        Using bmp As New Bitmap(40, 20), g = Graphics.FromImage(bmp)
            r.Render(g, New Rectangle(0, 0, 40, 20))
        End Using
        ' Render leaves its text in the configuration under the key formated_value, spelled as the
        ' key is.
        Assert.Equal("1 | 7 | 4", cfg.GetValue(Of String)("formated_value"))
        ' After Clear the engine must report itself inactive again.
        engine.Clear()
        Assert.False(engine.Active)
    End Sub

    <Fact>
    Public Sub DataBarAboveTheLimitTakesTheMaximumColour()
        Dim grid As New C1FlexGrid()
        Dim engine As New MiniGraphEngine(grid)
        Dim chart As New C1.Win.C1Chart.C1Chart()
        chart.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
        chart.ChartArea.Inverted = True
        chart.ChartGroups(0).Bar.ClusterWidth = 90
        chart.ChartArea.AxisX.Visible = False : chart.ChartArea.AxisY.Visible = False
        Dim cfg As IMiniGraphConfiguration = New C1GraphConfiguration("GRAPH_DATABAR")
        cfg.MiniGraphType = MiniGraphType.GRAPH_DATABAR
        ' The chart's look (inverted bars, 90 cluster width and hidden axes) reaches the
        ' configuration only as saved chart text.
        cfg.SavedGraph = chart.SaveChartToString()
        cfg.ValuesY = New Double(,) {{90}}
        cfg.SetValue("Query_Measure_Format_To_Use", "0")
        ' The value 90 lies inside the 0 to 100 range but above the exception maximum of 50, so
        ' the bar must take the maximum colour, red, rather than the minimum colour, blue.
        For Each kv In New Dictionary(Of String, Object) From {{"min_max_y", True}, {"min_value", 0.0}, {"max_value", 100.0},
                {"exception_defined", True}, {"exception_use", True}, {"exception_max_value", 50.0}, {"exception_max_color", Color.Red},
                {"exception_min_value", 10.0}, {"exception_min_color", Color.Blue}}
            cfg.SetValue(kv.Key, kv.Value)
        Next
        Dim r = GridWithGraph(engine, grid, cfg)
        Assert.IsType(Of DataBarGraphRenderer)(r)
        Using bmp As New Bitmap(200, 60), g = Graphics.FromImage(bmp)
            r.Render(g, New Rectangle(0, 0, 200, 60))
        End Using
        Dim img = DirectCast(r.BufferedImage, Bitmap)
        ' Only pixels that are exactly red are counted over the whole buffered image; more than 20
        ' is taken as a red bar, and the assert message reports the count.
        Dim reds = 0
        For x = 0 To img.Width - 1
            For y = 0 To img.Height - 1
                If img.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then reds += 1
            Next
        Next
        Assert.True(reds > 20, "red pixels: " & reds)
    End Sub
End Class
