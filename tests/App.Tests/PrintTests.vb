Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports Xunit

''' <summary>
''' Print Preview of the program's windows through the main window's command: the preview
''' document opened beside the window holds the window's table, cell by cell.
''' </summary>
<Collection("Program")>
Public Class PrintTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const QuantityByMonth As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Date].[Date].[Month].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>Runs one of the main window's own (private) members, as its menus and commands do.</summary>
    Friend Shared Function Run(ByVal window As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim method As MethodInfo = window.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length AndAlso m.GetParameters().Select(Function(p, i) args(i) Is Nothing OrElse p.ParameterType.IsInstanceOfType(args(i)) OrElse p.ParameterType.GetElementType() IsNot Nothing AndAlso p.ParameterType.GetElementType().IsInstanceOfType(args(i))).All(Function(b) b))
        Return method.Invoke(window, args)
    End Function

    ''' <summary>
    ''' The print preview document now active: the number of table cells laid out on its pages
    ''' (the document lets its grid go once it is laid out, so its pages are what remains).
    ''' </summary>
    Friend Shared Function PreviewCells(ByVal program As ProgramFixture) As Integer
        Dim preview = Assert.IsAssignableFrom(Of QueryContextPrintSource)(program.MainWindow.DockingManager.ActiveDocument)
        Assert.NotEmpty(preview.PrintDocument.Pages)
        Return preview.PrintDocument.Pages.SelectMany(Function(p) p.Fragments).OfType(Of C1.C1Preview.RenderC1PrintableFragment)().SelectMany(Function(f) f.Children).Sum(Function(t) t.Children.Count)
    End Function

    <Fact>
    Public Sub ResultsWindow_PrintPreviewShowsTheResultsTable()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, QuantityByMonth)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        ' The query answers on another thread and hands its result to the window's handle.
        mvarProgram.MainWindow.Show()
        Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim window = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Try
            Dim waited As Integer = 0
            While Not window.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Run(mvarProgram.MainWindow, "OnMenuFilePrintSetup", Nothing, EventArgs.Empty)

            ' A header row and a row a month, each with its caption and quantity.
            Assert.Equal(window.CubePlayerResultsTableSource.GridQueryControl.Rows.Count * window.CubePlayerResultsTableSource.GridQueryControl.Cols.Count, PreviewCells(mvarProgram))
            Assert.Equal(50, PreviewCells(mvarProgram))
            CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form).Close()
        Finally
            window.Close()
        End Try
    End Sub
End Class
