Imports System.IO
Imports System.Xml.Linq
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Xunit

''' <summary>
''' A query's result sent as a report definition (File > Send > Report File, the writer the report
''' server export publishes through): the report's query keeps the result's rows axis, and its
''' matrix groups the rows by the rows' level, once.
''' </summary>
<Collection("Program")>
Public Class ReportDefinitionTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const AmountByCategory As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]"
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

    ''' <summary>The query item run in a results window (Run in workspace), its result sent as a report file: the draft's .rdl.</summary>
    Private Function SentReportFile(ByVal item As QueryBase) As XDocument
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", item)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim started As Date = Date.Now.AddSeconds(-1)
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuFileSendMailReportServer", Nothing, EventArgs.Empty)
        Finally
            results.Close()
        End Try

        ' The mail's attachment, as the mail stand-in keeps it among the drafts.
        Dim drafts As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Outlook Drafts")
        Dim rdl As String = Directory.GetFiles(drafts, "*.rdl").Where(Function(f) File.GetLastWriteTime(f) >= started).OrderByDescending(Function(f) File.GetLastWriteTime(f)).First()
        Return XDocument.Load(rdl)
    End Function

    <Fact>
    Public Sub SentReportFile_KeepsTheRowsAxisAndItsLevel()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, AmountByCategory)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim report As XDocument = SentReportFile(editor)
        Dim ns As XNamespace = report.Root.Name.Namespace
        Dim query As String = report.Descendants(ns + "CommandText").Single().Value
        Assert.Contains("[Measures].[Amount]", query)
        Assert.Contains("[Product].[Product].[Category].Members", query)
        Assert.Equal({"[Product].[Product].[Category].[MEMBER_CAPTION]", "[Measures].[Amount]"}, report.Descendants(ns + "Field").Select(Function(f) f.Element(ns + "DataField").Value))
        Assert.Single(report.Descendants(ns + "RowGrouping").Descendants(ns + "GroupExpression"))
    End Sub

    ''' <summary>A designer run in the workspace: its results window sends its own query.</summary>
    <Fact>
    Public Sub SentReportFile_OfADesignersResults_HoldsItsQuery()
        Dim designer As QueryDesigner = MainWindowTests.NewDesigner(mvarRoot, mvarServer)
        designer.MdxCommand = AmountByCategory
        Dim report As XDocument = SentReportFile(designer)
        Assert.Contains("[Product].[Product].[Category].Members", report.Descendants(report.Root.Name.Namespace + "CommandText").Single().Value)
    End Sub
End Class
