Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' F5 and File > Run in the MDX editor run its query on the editor's connection, with the user that
''' connection was made with, and show each answer in a new result tab as the stand-in computes it.
''' </summary>
<Collection("Program")>
Public Class MdxEditorRunTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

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

    ''' <summary>The cells of the result tab last added, once the loader's thread has brought them.</summary>
    Private Shared Function Cells(ByVal source As FormMDXQuerySource, ByVal rows As Integer, ByVal columns As Integer) As IEnumerable(Of String)
        Dim tab As TabPage = CType(MainWindowTests.Member(source, "tabResults"), TabControl).SelectedTab
        Dim waited As Integer = 0
        While TypeOf tab.Tag Is Guid AndAlso waited < 200
            Application.DoEvents() : Threading.Thread.Sleep(50) : waited += 1
        End While
        Dim grid = Assert.IsType(Of C1.Win.C1FlexGrid.C1FlexGrid)(tab.Controls(0))
        Return Enumerable.Range(1, rows).Select(Function(r) String.Join("|", Enumerable.Range(0, columns).Select(Function(c) grid(r, c)))).ToList()
    End Function

    <Fact>
    Public Sub F5AndRun_ShowTheQueriesCellsInResultTabs()
        Dim window As FormMain = mvarProgram.MainWindow
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, "SELECT {[Measures].[Amount],[Measures].[Quantity]} ON COLUMNS, [Product].[Category].Members ON ROWS FROM [Sales]")
        Dim source As New FormMDXQuerySource(editor)
        window.Show()
        source.Show(window.DockingManager)
        Dim area As ICSharpCode.TextEditor.TextArea = CType(MainWindowTests.Member(source, "MdxQueryEditor"), ICSharpCode.TextEditor.TextEditorControl).ActiveTextAreaControl.TextArea
        area.Focus()
        Dim key As Message = Message.Create(area.Handle, &H100, New IntPtr(Keys.F5), IntPtr.Zero)
        GetType(Control).GetMethod("ProcessKeyMessage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(area, {key})
        ' The user goes on typing: the new result tab, and then its cells, leave the keyboard in the text area.
        Assert.True(area.Focused)

        ' Quantity = 1 + (3p + 5m + 7r) mod 9 and Amount = Quantity x list price over the stand-in's fact rows.
        Assert.Equal({"Bikes|863,600.00|785", "Clothing|26,450.00|760", "Accessories|15,445.00|773"}, Cells(source, 3, 3))
        Assert.True(area.Focused)

        ' A second query typed over it: its unpaired bracket on the way is listed with the keyboard
        ' left in the text area; File > Run shows the query in a tab of its own.
        area.Focus()
        area.Select(0, area.TextLength)
        area.SelectedText = "SELECT {"
        Assert.True(area.Focused)
        area.SelectedText = "[Measures].[Quantity]} ON COLUMNS, [Region].[Region].Members ON ROWS FROM [Sales] WHERE ([Product].[Category].[Bikes])"
        MainWindowTests.Invoke(window, "OnMenuFileRun", Nothing, EventArgs.Empty)
        Assert.Equal({"All|785", "North|192", "South|198", "East|197", "West|198"}, Cells(source, 5, 2))
        Assert.True(area.Focused)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub
End Class
