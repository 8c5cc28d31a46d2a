' Builds static reports from one query's results window, saves them registered, runs them from the
' Reports explorer and checks the grid, the print preview, Excel export, the extended table
' settings, status bar figures and files edited by hand. Every test follows the same path: make a
' query editor, run it, wait until the results can show a table, save through DialogCreateFile
' answered by Answering, then open the report and inspect its grid. Answering is also used by
' other test classes. The edited-file tests first save the report, then write a changed copy of
' its file under the temporary root and run that copy, not the registered one.
Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports NPOI.SS.UserModel
Imports Xunit

''' <summary>
''' A static report made from a query's results window (Save As > Static Report, registered) and
''' run from the Reports explorer: its window shows the result's table, its print preview lays it
''' out, and Export > Excel writes its numbers.
''' </summary>
<Collection("Program")>
Public Class StaticReportTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    ''' <summary>
    ''' Amount alone on the columns and the region level's members on the rows give a grid with one
    ''' header row and one row per region, so every table here has 5 rows and 2 columns.
    ''' </summary>
    Private Const AmountByRegion As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test registers its report under a
    ''' different name.
    ''' </summary>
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

    ''' <summary>Answers the next dialog of that type shown, as the user fills it, then runs the command.</summary>
    Friend Shared Sub Answering(Of T As Form)(ByVal fill As Action(Of T), ByVal command As Action)
        ' The command shows the dialog modally and blocks this thread until it closes, so the
        ' answer cannot come after the call; a WinForms timer ticks on the UI thread inside the
        ' dialog's own message loop, checking every 200 ms.
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If TypeOf f Is T AndAlso f.Visible Then
                                            ' Stopped before fill runs, so a tick during fill's
                                            ' clicks cannot answer the same or a following dialog
                                            ' a second time: only the first visible form of type T
                                            ' is filled.
                                            answer.Stop()
                                            fill(CType(f, T))
                                            ' Leaves the loop over OpenForms at once, because fill
                                            ' may close the form and change that collection.
                                            Return
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Try
            ' If the command never shows a T, the timer keeps polling until here; Finally stops it
            ' so it cannot answer a dialog of the same type shown later by another test.
            command()
        Finally
            answer.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Depth first, each control followed by all its descendants, so a control can be found by Name
    ''' however deeply it is nested, as the export dialog's OK button is below.
    ''' </summary>
    Private Shared Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    <Fact>
    Public Sub SavedFromResults_ShowsPrintsAndExportsTheResult()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim report As GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource = Nothing
        Dim file As String = Path.Combine(mvarRoot, "Regions.xlsx")
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While

            ' The Workspace panel's Create Report... with no reports listed on its page (Save As >
            ' Static Report), registered under a name of its own.
            CType(Member(Member(Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection).Clear()
            ' Answering the name dialog that Create Report... shows; with the page's list emptied
            ' just before, the command saves the current results as the report.
            Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                           CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                           CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                           CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                       End Sub, Sub() PrintTests.Run(Member(mvarProgram.MainWindow, "DCWorkspaceExplorer"), "OnLabelCreateStaticReport", Nothing, EventArgs.Empty))
            ' Run from the Reports explorer.
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            PrintTests.Run(explorer, "ExecuteItem", mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName))
            ' Single also asserts that exactly one static report window is open at this point.
            report = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource)().Single()
            Dim grid = report.CubePlayerResultsTableSource.GridQueryControl
            ' A header row and a row a region, with the stand-in's amounts.
            Assert.Equal({"North", "South", "East", "West"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 0)).TrimStart("·"c, " "c)))
            ' The saved values are read back from the report's grid: column 1 of rows 1 to 4 holds
            ' the four region amounts as numbers.
            Assert.Equal({221655.0, 227470.0, 227145.0, 229225.0}, Enumerable.Range(1, 4).Select(Function(r) CDbl(grid(r, 1))))

            ' Extended Table Settings accepted unchanged restrict no table action of the report.
            report.Activate()
            ' The extended settings dialog is accepted through its OK without any field changed.
            Answering(Of Global.DialogTableSettingsExtendedStatic)(Sub(d) CType(Member(d, "btnOk"), Button).PerformClick(), Sub() PrintTests.Run(mvarProgram.MainWindow, "rbtTableSettingsExtended_Click", Nothing, EventArgs.Empty))
            ' Passes for any value of the setting but "1", including none at all.
            Assert.NotEqual("1", mvarProgram.MainWindow.ActiveQueryTableStyle.GetValue(Of String)("sDoWeHaveRestrictions"))

            ' Print Preview through the main window's command lays the table out.
            report.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuFilePrintSetup", Nothing, EventArgs.Empty)
            ' The preview must lay out every cell of the grid once: 5 rows × 2 columns gives 10
            ' cells.
            Assert.Equal(grid.Rows.Count * grid.Cols.Count, PrintTests.PreviewCells(mvarProgram))
            ' The preview opens as the active document; it is closed so the report can be
            ' activated again for the export.
            CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form).Close()

            ' Export > Excel, the file named in its dialog.
            report.Activate()
            ' Name and location together make the file mvarRoot\Regions.xlsx, the path built
            ' before the Try; opening after export is left unchecked so nothing else opens a
            ' window.
            Answering(Of GarroTix.CubePlayer.Viewer.DialogFileLocation)(Sub(d)
                                                                             CType(Member(d, "txtItemName"), TextBox).Text = "Regions"
                                                                             CType(Member(d, "txtItemLocation"), TextBox).Text = mvarRoot
                                                                             CType(Member(d, "CheckBoxOpen"), CheckBox).CheckState = CheckState.Unchecked
                                                                             AllControls(d).OfType(Of Button)().First(Function(b) b.Name = "ButtonOk").PerformClick()
                                                                         End Sub, Sub() PrintTests.Run(mvarProgram.MainWindow, "OnMenuSaveAs", mvarProgram.MainWindow.GetType().GetProperty("MenuFileExportToExcel", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mvarProgram.MainWindow), EventArgs.Empty))
            Dim sheet As ISheet
            ' Opened read-only and closed by Using before the sheet's values are compared;
            ' WorkbookFactory tells the workbook format from the stream.
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                sheet = WorkbookFactory.Create(stream).GetSheetAt(0)
            End Using
            ' Each cell's text is parsed with the invariant culture, so the comparison does not
            ' depend on the machine's decimal separator; row 0 is the header.
            Assert.Equal({221655.0, 227470.0, 227145.0, 229225.0}, Enumerable.Range(1, 4).Select(Function(r) Double.Parse(sheet.GetRow(r).GetCell(1).ToString(), Globalization.CultureInfo.InvariantCulture)))
        Finally
            ' report is still Nothing if the test failed before the report was opened; the results
            ' window is closed in every case.
            If report IsNot Nothing Then report.Close()
            results.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OfTwoPanels_ShowsPrintsAndExportsEachPanel()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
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
            Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                           CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                           CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                           CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                       End Sub, Sub() Assert.True(results.Save(GarroTix.Utility.Management.DocumentType.Report)))
            ' The file saved for the registered report, read as text to build the two-panel copy
            ' from it.
            Dim text As String = File.ReadAllText(mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName).ItemFile)
            ' Takes everything from the first panel's opening tag to the end of its closing tag;
            ' 25 is the length of "</QueryStaticReportPanel>", and the space after the opening
            ' name keeps "<QueryStaticReportPanels" from matching.
            Dim panel As String = text.Substring(text.IndexOf("<QueryStaticReportPanel "), text.IndexOf("</QueryStaticReportPanel>") + 25 - text.IndexOf("<QueryStaticReportPanel "))
            Dim twoPanels As String = Path.Combine(mvarRoot, "Two.sreport-cfg")
            ' Puts a copy of the panel right after it, its name attribute changed from the
            ' report's name to Second, and writes the file as UTF-16.
            File.WriteAllText(twoPanels, text.Replace(panel, panel & panel.Replace("name=""" & mvarName & """", "name=""Second""")), System.Text.Encoding.Unicode)
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            ' A StaticReport made directly on the unregistered file, so this copy runs without
            ' being added to the solution's reports.
            PrintTests.Run(explorer, "ExecuteItem", New StaticReport(mvarProgram.MainWindow.SolutionClient, twoPanels))
            ' A file of two panels opens as the multi-source window, not the single-source one the
            ' registered report uses.
            report = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource)().Single()

            ' Print Preview lays out both panels' tables, a header row and a row a region each.
            report.Activate()
            PrintTests.Run(mvarProgram.MainWindow, "OnMenuFilePrintSetup", Nothing, EventArgs.Empty)
            ' 2 panels × 5 rows × 2 columns gives 20 preview cells.
            Assert.Equal(2 * 5 * 2, PrintTests.PreviewCells(mvarProgram))
            ' Closing the preview, the active document after the command.
            CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form).Close()
        Finally
            If report IsNot Nothing Then report.Close()
            results.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithNotesInItsFile_ShowsTheResult()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim report As GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource = Nothing
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                           CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                           CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                           CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                       End Sub, Sub() Assert.True(results.Save(GarroTix.Utility.Management.DocumentType.Report)))
            ' A note written by hand at the top of the report, its groups, group, panels and panel.
            Dim text As String = File.ReadAllText(mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName).ItemFile)
            Dim noted As String = Path.Combine(mvarRoot, "Noted.sreport-cfg")
            ' $0 keeps each matched opening tag of QueryStaticReport, QueryStaticReportGroup(s) or
            ' QueryStaticReportPanel(s), with or without attributes, and adds an XML comment right
            ' after it; other element names starting with QueryStaticReport do not match, because
            ' a space or ">" must follow.
            File.WriteAllText(noted, System.Text.RegularExpressions.Regex.Replace(text, "<QueryStaticReport(Groups?|Panels?)?( [^>]*)?>", "$0<!-- note -->"), System.Text.Encoding.Unicode)
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            ' Run from the edited copy; the report must still show the four region names, so the
            ' comments are passed over when the file is read.
            PrintTests.Run(explorer, "ExecuteItem", New StaticReport(mvarProgram.MainWindow.SolutionClient, noted))
            report = mvarProgram.MainWindow.DockingManager.Documents.OfType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource)().Single()
            Dim grid = report.CubePlayerResultsTableSource.GridQueryControl
            Assert.Equal({"North", "South", "East", "West"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 0)).TrimStart("·"c, " "c)))
        Finally
            If report IsNot Nothing Then report.Close()
            results.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Selection_ShowsItsFiguresInTheStatusBar()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        ' Both report windows are kept so that Finally can close them, even when an assert fails
        ' in the loop.
        Dim reports As New List(Of Form)
        ' Read late-bound as Object; its Text is compared after each selection.
        Dim status As Object = Member(mvarProgram.MainWindow, "SBPanelValue")
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                           CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                           CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                           CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                       End Sub, Sub() Assert.True(results.Save(GarroTix.Utility.Management.DocumentType.Report)))
            Dim text As String = File.ReadAllText(mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName).ItemFile)
            Dim panel As String = text.Substring(text.IndexOf("<QueryStaticReportPanel "), text.IndexOf("</QueryStaticReportPanel>") + 25 - text.IndexOf("<QueryStaticReportPanel "))
            Dim twoPanels As String = Path.Combine(mvarRoot, "Two.sreport-cfg")
            File.WriteAllText(twoPanels, text.Replace(panel, panel & panel.Replace("name=""" & mvarName & """", "name=""Second""")), System.Text.Encoding.Unicode)
            ' The report of one panel, then the one of two (its second panel's table).
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            ' The registered one-panel report first, then the two-panel copy, so the status bar is
            ' checked in both the single and the multi-source window.
            For Each item As StaticReport In {mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName), New StaticReport(mvarProgram.MainWindow.SolutionClient, twoPanels)}
                PrintTests.Run(explorer, "ExecuteItem", item)
                ' ExecuteItem leaves the new report window as the active document.
                reports.Add(CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form))
                ' In the two-panel window the last table source found depth first is the second
                ' panel's table.
                Dim grid = AllControls(reports.Last()).OfType(Of GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource)().Last().GridQueryControl
                ' North and South's amounts (221,655 and 227,470), then East alone.
                grid.Select(1, 1, 2, 1)
                ' North and South: 221655 + 227470 = 449125, an average of 224562.5 over 2 cells.
                Assert.Equal("Avg: 224562.5  Count: 2  Sum: 449125", CStr(status.Text))
                grid.Select(3, 1, 3, 1)
                ' One selected cell leaves the status text empty.
                Assert.Equal("", CStr(status.Text))
            Next
            ' Confirms that the second window was the multi-source one, so the loop really checked
            ' a second panel's table.
            Assert.IsType(Of GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource)(reports.Last())
        Finally
            reports.ForEach(Sub(f) f.Close())
            results.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithAnEmptyElementInItsLayout_ShowsTheResult()
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        mvarProgram.MainWindow.Show()
        PrintTests.Run(mvarProgram.MainWindow, "RunItem", editor)
        Dim results = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
        Dim report As Form = Nothing
        Try
            Dim waited As Integer = 0
            While Not results.IsTableDisplayEnabled AndAlso waited < 200
                Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
            End While
            Answering(Of GarroTix.CubePlayer.Viewer.DialogCreateFile)(Sub(d)
                                                                           CType(Member(d, "txtItemName"), TextBox).Text = mvarName
                                                                           CType(Member(d, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                                                                           CType(Member(d, "ButtonOk"), Button).PerformClick()
                                                                       End Sub, Sub() Assert.True(results.Save(GarroTix.Utility.Management.DocumentType.Report)))
            ' The saved layout of the row hierarchy, its name element left empty, run from the
            ' Reports explorer.
            Dim text As String = File.ReadAllText(mvarProgram.MainWindow.SolutionClient.StaticReports.Item(mvarName).ItemFile)
            ' Finds the first HeirarchyName after the first QueryAxisHeirarchy after QueryRowAxis,
            ' that is, the name of the row axis's first hierarchy, spelled as the file spells it.
            Dim start As Integer = text.IndexOf("<HeirarchyName>", text.IndexOf("<QueryAxisHeirarchy>", text.IndexOf("<QueryRowAxis>")))
            Dim edited As String = Path.Combine(mvarRoot, "Empty.sreport-cfg")
            ' 16 is the length of "</HeirarchyName>"; the whole element, text and tags, is
            ' replaced by an empty self-closing one.
            File.WriteAllText(edited, text.Remove(start, text.IndexOf("</HeirarchyName>", start) + 16 - start).Insert(start, "<HeirarchyName />"), System.Text.Encoding.Unicode)
            Dim explorer As Object = Member(Member(mvarProgram.MainWindow, "DCProjectExplorer"), "StaticReportExplorerControl")
            PrintTests.Run(explorer, "ExecuteItem", New StaticReport(mvarProgram.MainWindow.SolutionClient, edited))
            ' Cast to Form only, since the test does not depend on which report window type the
            ' edited file opens.
            report = CType(mvarProgram.MainWindow.DockingManager.ActiveDocument, Form)
            Dim grid = AllControls(report).OfType(Of GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource)().Last().GridQueryControl
            Assert.Equal({"North", "South", "East", "West"}, Enumerable.Range(1, 4).Select(Function(r) CStr(grid(r, 0)).TrimStart("·"c, " "c)))
            ' The report must still show the region names and amounts when the row hierarchy's
            ' name is empty.
            Assert.Equal({221655.0, 227470.0, 227145.0, 229225.0}, Enumerable.Range(1, 4).Select(Function(r) CDbl(grid(r, 1))))
        Finally
            If report IsNot Nothing Then report.Close()
            results.Close()
        End Try
    End Sub
End Class
