Imports System.Reflection
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

Partial Public Class DesignerWindowTests

    ''' <summary>
    ''' Drill down member > (+) Preserve parent > (+) - Bikes in a designer's table: the rows keep
    ''' Bikes with its total beside its products (the designer's drill removed the parent).
    ''' </summary>
    <Fact>
    Public Sub PreserveParent_InADesigner_KeepsTheParentRow()
        Dim MyWindow As FormQueryDesignerSource = RunLayout()
        Dim MyTable As CubePlayerTableSource = CType(MyWindow.CubePlayerResultsTableSource, CubePlayerTableSource)
        Dim MyItem As New ToolStripMenuItem("(+) - Bikes") With {.Tag = MyTable.QueryTableResult.CellSet.Axes(1).Positions(0).Members(0)}
        GetType(CubePlayerTableSource).GetMethod("DrillDownMemberMenuClicked", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(Object), GetType(EventArgs)}, Nothing).Invoke(MyTable, {MyItem, EventArgs.Empty})
        GetType(FormMain).GetMethod("ExecuteCurrentObject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mvarProgram.MainWindow, Nothing)
        ' Mountain Bike's amount in the North: 96 units at 1,000 (the stand-in's fact rule).
        Dim MyNumbers As List(Of Double) = NumbersUntil(MyWindow, Function(n) n.Contains(96000))
        Assert.Contains(96000, MyNumbers)
        Assert.Contains(Amount("Bikes", 0), MyNumbers)
    End Sub
End Class
