Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Xunit

''' <summary>
''' A static report of two panels, run from the Reports explorer: its window shows both panels
''' and its print preview lays out both tables.
''' </summary>
<Collection("Program")>
Public Class StaticReportPanelsTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private Const AmountByRegion As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly mvarName As String = "SR" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarProgram = program
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    Private Shared Function Member(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(owner)
    End Function

    <Fact>
    Public Sub OfTwoPanels_ShowsAndPreviewsEachPanel()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim report As GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource = Nothing
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            ' Saved as a static report, its panel written twice (each of no chosen type) and the
            ' file run from the Reports explorer.
            StaticReportTests.Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                                             CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                                             CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                                             CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                                         End Sub, Sub() Assert.True(results.Save(GarroTix.Utility.Management.DocumentType.Report)))
            Dim text As String = File.ReadAllText(mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName).ItemFile)
            Dim panel As String = text.Substring(text.IndexOf("<QueryStaticReportPanel "), text.IndexOf("</QueryStaticReportPanel>") + 25 - text.IndexOf("<QueryStaticReportPanel "))
            Dim twoPanels As String = Path.Combine(mvarRoot, "Two.sreport-cfg")
            File.WriteAllText(twoPanels, text.Replace(panel, panel & panel.Replace("name=""" & mvarName & """", "name=""Second""")), System.Text.Encoding.Unicode)
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            PrintTests.Run(explorer, "ExecuteItem", New StaticReport(mvarProgram.MainWindow.SolutionClient, twoPanels))
            report = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource)().Single()

            ' Print Preview lays out both panels' tables, a header row and a row a region each.
            report.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuFilePrintSetup", Nothing, EventArgs.Empty)
            Assert.Equal(2 * 5 * 2, PrintTests.PreviewCells(mvarProgram))
            CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form).Close()
        Finally
            If report IsNot Nothing Then report.Close()
            results.Close()
        End Try
    End Sub
End Class
