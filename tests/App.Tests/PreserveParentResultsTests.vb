Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class ResultsWindowTests

    ''' <summary>
    ''' In a query's results window, drill down member > (+) Preserve parent > (+) - Bikes keeps
    ''' Bikes with its total above its products (both branches built the remove-parent query).
    ''' </summary>
    <Fact>
    Public Sub PreserveParent_InAResultsWindow_KeepsTheParentRow()
        Dim results As FormQueryResultsSource = RunEditor(CategoriesByMeasures, 4)
        Dim table As CubePlayerResultsTableSource = TableOf(results)
        Try
            Dim MyItem As New ToolStripMenuItem("(+) - Bikes") With {.Tag = table.QueryTableResult.CellSet.Axes(1).Positions(0).Members(0)}
            table.ExecuteInternalQuery(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownMember, MyItem, EventArgs.Empty)
            WaitUntil(Function() Shown(table).Contains("Mountain Bike|392,000.00|392"))
            Assert.Equal({"Bikes|863,600.00|785", "Mountain Bike|392,000.00|392"}, Shown(table).Skip(1).Take(2))
        Finally
            results.Close()
        End Try
    End Sub
End Class
