Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports NPOI.SS.UserModel
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The results window's Excel export: its table's result and grid written to a workbook as the
''' export command writes them, and the file read back.
''' </summary>
<Collection("Program")>
Public Class ExcelExportTests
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

    <Fact>
    Public Sub SaveSheet_WritesTheResultTablesHeadersAndValues()
        Dim editor As QueryEditor = RangeAnalysisTests.NewEditor(mvarRoot, mvarServer, QuantityByMonth)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() editor.Cube))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim cellSet As Adomd.CellSet = editor.Cube.ExecuteCellSet(QuantityByMonth, MyError)
        Dim table As New CubePlayerResultsTableSource With {.Dock = DockStyle.Fill}
        table.ImageList16 = mvarProgram.MainWindow.ImageList16 : table.ImageList16Olap = mvarProgram.MainWindow.ImageList16Olap
        table.ImageList16KPI = mvarProgram.MainWindow.ImageList16 : table.ImageList32KPI = mvarProgram.MainWindow.ImageList16
        Dim window As New Form
        window.Controls.Add(table)
        Dim file As String = Path.Combine(mvarRoot, "Query.xlsx")
        Try
            table.ExecuteQuery(editor, cellSet)
            ' As the results window's export command writes it, with the dialog's default options.
            Dim book As New QueryContextExcelBook With {.CompatibilityMode = C1.C1Excel.CompatibilityMode.Excel2007}
            book.SaveSheet(table.QueryTableResult, table.GridQueryControl, "Query", False, Nothing)
            book.Save(file)
        Finally
            window.Dispose()
        End Try

        Dim sheet As ISheet
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            sheet = WorkbookFactory.Create(stream).GetSheet("Query")
        End Using
        ' The header row names the row hierarchy and the measure; each month's row, its caption and quantity.
        Assert.Equal({"Date.Date", "Quantity"}, {sheet.GetRow(0).GetCell(0).StringCellValue, sheet.GetRow(0).GetCell(1).StringCellValue})
        Assert.Equal(24, sheet.LastRowNum)
        For m As Integer = 0 To 23
            Assert.EndsWith(New Date(2023, 1, 1).AddMonths(m).ToString("MMM yyyy", Globalization.CultureInfo.InvariantCulture), sheet.GetRow(m + 1).GetCell(0).StringCellValue)
            Assert.Equal(RangeAnalysisTests.QuantityOfMonth(m), Double.Parse(sheet.GetRow(m + 1).GetCell(1).ToString(), Globalization.CultureInfo.InvariantCulture))
        Next
    End Sub
End Class
