Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The results and designer windows in the main window, opened and run as the program opens and
''' runs them (the MDX editor's Run: FormMain.RunItem; a designer: FormMain.ViewItem and the cube
''' browser's items), over one solution on the stand-in's connection.
''' </summary>
<Collection("Program")>
Public Class ResultsWindowTests
    Implements IClassFixture(Of OlapServerFixture)

    Friend Const CategoriesByMeasures As String = "SELECT {[Measures].[Amount], [Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]"
    Private Shared ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private Shared mvarSolution As Solution
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
    End Sub

    ''' <summary>The solution (made once, its connection registered once) and a query editor of it.</summary>
    Private Function NewEditor(ByVal mdx As String) As QueryEditor
        If mvarSolution Is Nothing Then
            Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
            Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Designers"))
            Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, mdx)
            mvarSolution = editor.Solution
            Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
            Return editor
        End If
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Query" & Guid.NewGuid().ToString("N") & ".mdx")
        File.WriteAllText(MyMdxFile, mdx, Text.Encoding.Unicode)
        Dim MyTemp As QueryTempEditor = mvarSolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = mvarSolution.ServerName
        MyTemp.DatabaseName = mvarSolution.DatabaseName
        MyTemp.CubeName = mvarSolution.CubeName
        Dim MyEditor As QueryEditor = mvarSolution.AddManager4Query(MyTemp)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyEditor.Cube))
        Return MyEditor
    End Function

    ''' <summary>An empty designer of the solution, as the workspace explorer writes and registers one.</summary>
    Private Function NewDesigner() As QueryDesigner
        If mvarSolution Is Nothing Then NewEditor(CategoriesByMeasures)
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyFile As String = Path.Combine(mvarRoot, "Main", "Designers", "Layout" & Guid.NewGuid().ToString("N") & ".designer-cfg")
        File.WriteAllText(MyFile, String.Format("<QueryDesigner name=""Layout"" description=""""><Server name=""{0}"" /><Database name=""Sales"" /><Cube name=""Sales"" /><QueryCommand /><QueryParameters /></QueryDesigner>", mvarSolution.ServerName))
        Dim MyDesigner As New QueryDesigner(mvarSolution, MyFile)
        Assert.True(mvarSolution.RegisterDesignerQuery(MyDesigner, MyError), "designer")
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyDesigner.Cube))
        Return MyDesigner
    End Function

    ''' <summary>The main window's own (Friend) command, called as its menus call it.</summary>
    Private Sub Run(ByVal name As String, ParamArray args As Object())
        Dim MyMethod As MethodInfo = GetType(FormMain).GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length AndAlso (args.Length = 0 OrElse m.GetParameters()(0).ParameterType.GetElementType() Is args(0).GetType() OrElse m.GetParameters()(0).ParameterType Is args(0).GetType()))
        MyMethod.Invoke(mvarProgram.MainWindow, args)
    End Sub

    ''' <summary>A ribbon command of the main window.</summary>
    Private Function Ribbon(ByVal name As String) As C1.Win.C1Ribbon.RibbonItem
        Return CType(GetType(FormMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow, Nothing), C1.Win.C1Ribbon.RibbonItem)
    End Function

    ''' <summary>The table of a results or designer window.</summary>
    Private Shared Function TableOf(ByVal window As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As CubePlayerResultsTableSource
        Return window.CubePlayerResultsTableSource
    End Function

    ''' <summary>The window's message loop, until its table's query (run on a worker thread) shows its rows.</summary>
    Private Shared Sub WaitForResult(ByVal table As CubePlayerTableSource, ByVal rows As Integer)
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop While (table.CPAsynQuery Is Nothing OrElse table.CPAsynQuery.IsBusy OrElse table.GridQueryResults.Rows.Count <> rows) AndAlso MyWait.Elapsed.TotalSeconds < 20
        Application.DoEvents()
        Assert.Equal(rows, table.GridQueryResults.Rows.Count)
    End Sub

    ''' <summary>
    ''' After a query has run, from the MDX editor's Run and from a designer, the commands that need a
    ''' result are enabled for the window showing it: the menus are refreshed when its table is shown.
    ''' </summary>
    <Fact>
    Public Sub QueryRun_EnablesTheCommandsThatNeedAResult()
        Dim MyCommands As String() = {"MenuFilePrint", "MenuGraph2DDisplay", "MenuTableDisplayFull", "MenuTableResultsDisplayAverage", "MenuEditCopyGridToClipboard", "MenuAddtoDocumentGenerator"}
        Dim editor As QueryEditor = NewEditor(CategoriesByMeasures)
        ' The main window shown, as Sub Main shows it: its documents' tables take their results on its message loop.
        mvarProgram.MainWindow.Show()
        Run("RunItem", editor)
        Dim results As FormQueryResultsSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryResultsSource)
        Try
            WaitForResult(TableOf(results), 4)
            Assert.All(MyCommands, Sub(c) Assert.True(Ribbon(c).Enabled, c))
        Finally
            results.Close()
        End Try
        Run("InitialiseMenuState")
        Assert.All(MyCommands, Sub(c) Assert.False(Ribbon(c).Enabled, c))

        Dim MyDesigner As QueryDesigner = NewDesigner()
        Run("ViewItem", MyDesigner)
        Dim designer As FormQueryDesignerSource = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, FormQueryDesignerSource)
        Try
            ' As the cube browser hands its items on: measures, then a level on rows; the designer runs its query.
            designer.MeasureDataSource.DropItemOnListView(MyDesigner.Cube.Measures.ItemByUniqueName("[Measures].[Amount]"))
            WaitForResult(TableOf(designer), 2)
            designer.RowDataSource.DropItemOnListView(MyDesigner.Cube.LevelFromUniqueName("[Product].[Product].[Category]"))
            WaitForResult(TableOf(designer), 4)
            Assert.All(MyCommands, Sub(c) Assert.True(Ribbon(c).Enabled, c))
        Finally
            designer.Close()
        End Try
    End Sub
End Class
