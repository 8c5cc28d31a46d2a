Imports System.IO
Imports CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The range analysis of Quantity by region (All 2,318, North 576, South 589, East 577, West 576)
''' with the user's own ranges: added, narrowed and deleted in the view's range list, each run
''' counting every row in the range that holds its value, and the largest and smallest values too.
''' </summary>
<Collection("Program")>
Public Class RangeEditTests
    Implements IClassFixture(Of OlapServerFixture)

    Private Const QuantityByRegion As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
    End Sub

    <Fact>
    Public Sub Run_CountsEachValueInTheRangeThatHoldsIt_WithRangesAddedNarrowedAndDeleted()
        Dim MyRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(MyRoot, "Main", "Editors"))
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(MyRoot, mvarServer, QuantityByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim table As New CubePlayerResultsTableSource With {.Dock = DockStyle.Fill}
        table.ImageList16 = mvarProgram.MainWindow.ImageList16 : table.ImageList16Olap = mvarProgram.MainWindow.ImageList16Olap
        table.ImageList16KPI = mvarProgram.MainWindow.ImageList16 : table.ImageList32KPI = mvarProgram.MainWindow.ImageList16
        Dim window As New Form
        window.Controls.Add(table)
        table.ExecuteQuery(editor, editor.Cube.ExecuteCellSet(QuantityByRegion, MyError))

        Dim view As New FormRangeAnalysisView(table)
        view.Show(mvarProgram.MainWindow)
        Try
            GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(view, {EventArgs.Empty})
            Application.DoEvents()
            Dim button As Func(Of String, ToolStripItem) = Function(id) RangeAnalysisTests.AllToolStripItems(view).First(Function(t) TypeOf t.Tag Is C1.Win.C1Ribbon.RibbonItem AndAlso CType(t.Tag, C1.Win.C1Ribbon.RibbonItem).ID = id)
            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(view.Controls.Find("GridRange", True)(0), C1.Win.C1FlexGrid.C1FlexGrid)
            ' A range chosen in the list, its bounds typed and applied, as the settings panel does.
            Dim setRange As Action(Of Integer, Double, Double) = Sub(row, low, high)
                                                                     grid.Select(row, 1)
                                                                     CType(view.Controls.Find("C1MinimumValue", True)(0), C1.Win.C1Input.C1NumericEdit).Value = low
                                                                     CType(view.Controls.Find("C1MaximumValue", True)(0), C1.Win.C1Input.C1NumericEdit).Value = high
                                                                     CType(view.Controls.Find("ButtonApplyRange", True)(0), Button).PerformClick()
                                                                 End Sub
            Dim counts As Func(Of Integer()) = Function()
                                                   button("RBRun").PerformClick()
                                                   Return view.RangeMeasure.Ranges.Select(Function(r) r.RangeRows.Count).ToArray()
                                               End Function

            ' The default ranges, around the mean 927.2: 576-752, 752-927.2, 927.2-1,622.6, 1,622.6-2,318.
            Assert.Equal({4, 0, 0, 1}, counts())
            ' A fifth range 580-600, and the first narrowed to 576-580: South in the fifth, All in the fourth.
            button("RBAddRange").PerformClick()
            setRange(5, 580, 600)
            setRange(1, 576, 580)
            Assert.Equal({3, 0, 0, 1, 1}, counts())
            ' The fourth deleted: no range holds All.
            grid.Select(4, 1)
            button("RBDeleteRange").PerformClick()
            Assert.Equal({3, 0, 0, 1}, counts())
            ' The first deleted: no range holds North, East and West (the smallest values among them).
            grid.Select(1, 1)
            button("RBDeleteRange").PerformClick()
            Assert.Equal({0, 0, 1}, counts())
        Finally
            view.Close()
            window.Dispose()
            Directory.Delete(MyRoot, True)
        End Try
    End Sub
End Class
