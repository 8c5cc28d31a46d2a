Imports System.IO
Imports System.Reflection
Imports GarroTix.CubePlayer.Viewer
Imports ICSharpCode.TextEditor
Imports Xunit

''' <summary>
''' The MDX editor's suggestion list after "[Measures]": the measures are listed, the one chosen
''' with Down and Enter is put in once, and the text area keeps the keyboard, also for an Enter on
''' the cube's dimensions, listed under their "_fn" row.
''' </summary>
<Collection("Program")>
Public Class IntelliSenseKeyboardTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarServer = server
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mvarRoot, True)
    End Sub

    Private Shared Sub Press(ByVal area As TextArea, ByVal keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(area, {New KeyEventArgs(keys)})
    End Sub

    <Fact>
    Public Sub MeasureChosenWithEnter_IsPutInOnce_AndTheTextAreaKeepsTheKeyboard()
        Dim source As New FormMDXQuerySource(MainWindowTests.NewEditor(mvarRoot, mvarServer, "SELECT {} ON 0 FROM [Sales]" & vbLf))
        source.Show()
        Dim area As TextArea = CType(MainWindowTests.Member(source, "MdxQueryEditor"), TextEditorControl).ActiveTextAreaControl.TextArea
        Dim list As ListView = CType(MainWindowTests.Member(source.IntelliSenseForm, "ListViewControl"), ListView)
        area.Focus()
        area.Select(area.TextLength, 0)
        area.SelectedText = "[Measures]"
        Assert.True(source.IntelliSenseForm.Visible)
        Assert.Equal({"Amount", "Average Price", "Quantity"}, list.Items.Cast(Of ListViewItem)().Take(3).Select(Function(i) i.Text))

        Press(area, Keys.Down)
        Press(area, Keys.Enter)
        Assert.EndsWith(vbLf & "[Measures].[Average Price]", area.Text)
        Assert.True(area.Focused)

        ' On a new line "D" offers the cube's dimensions; Enter lists them under their "_fn" row,
        ' which the next Enter does not take.
        area.Select(area.TextLength, 0)
        area.SelectedText = vbLf & "D"
        Press(area, Keys.Enter)
        Assert.Equal({"_fn", "Measures", "Product"}, list.Items.Cast(Of ListViewItem)().Take(3).Select(Function(i) i.Text))
        Press(area, Keys.Enter)
        Assert.EndsWith("[Measures].[Average Price]" & vbLf, area.Text)
        Assert.True(area.Focused)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A dot typed after "[Measures]" lists the measures; after an element, its hierarchies, levels
    ''' or members, chosen with Down and Enter one dot after another.
    ''' </summary>
    <Fact>
    Public Sub AfterADot_TheListGoesOnFromWhatStandsBeforeIt()
        Dim source As New FormMDXQuerySource(MainWindowTests.NewEditor(mvarRoot, mvarServer, "SELECT {} ON 0 FROM [Sales]" & vbLf))
        source.Show()
        Dim area As TextArea = CType(MainWindowTests.Member(source, "MdxQueryEditor"), TextEditorControl).ActiveTextAreaControl.TextArea
        Dim list As ListView = CType(MainWindowTests.Member(source.IntelliSenseForm, "ListViewControl"), ListView)
        Dim Listed = Function() list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
        area.Focus()
        area.Select(area.TextLength, 0)
        area.SelectedText = "[Measures]"
        area.SelectedText = "."
        Assert.Equal({"Amount", "Average Price", "Quantity"}, Listed().Take(3))
        Press(area, Keys.Down)
        Press(area, Keys.Down)
        Press(area, Keys.Enter)
        Assert.EndsWith(vbLf & "[Measures].[Quantity]", area.Text)

        area.SelectedText = vbLf & "[Product]"
        area.SelectedText = "."
        Assert.Equal({"_fn", "Product"}, Listed())
        Press(area, Keys.Down)
        Press(area, Keys.Enter)
        area.SelectedText = "."
        Assert.Equal({"_fn", "(All)", "Category", "Product"}, Listed())
        Press(area, Keys.Down)
        Press(area, Keys.Down)
        Press(area, Keys.Enter)
        area.SelectedText = "."
        Assert.Equal({"_fn", "Bikes", "Clothing", "Accessories"}, Listed())
        Press(area, Keys.Down)
        Press(area, Keys.Enter)
        Assert.EndsWith(vbLf & "[Product].[Product].[Category].[Bikes]", area.Text)
        Assert.True(area.Focused)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' "M" typed lists the MDX functions; Escape, then Ctrl+Space with nothing typed and Enter on
    ''' "M - MEASURES from cube": the list goes to the measures and the text stays as it was.
    ''' </summary>
    <Fact>
    Public Sub MeasuresFromCube_WithNothingTyped_KeepsTheText()
        Dim source As New FormMDXQuerySource(MainWindowTests.NewEditor(mvarRoot, mvarServer, "SELECT {} ON 0 FROM [Sales]" & vbLf))
        source.Show()
        Dim area As TextArea = CType(MainWindowTests.Member(source, "MdxQueryEditor"), TextEditorControl).ActiveTextAreaControl.TextArea
        Dim list As ListView = CType(MainWindowTests.Member(source.IntelliSenseForm, "ListViewControl"), ListView)
        area.Focus()
        area.Select(area.TextLength, 0)
        area.SelectedText = "M"
        Press(area, Keys.Escape)
        Press(area, Keys.Control Or Keys.Space)
        Assert.Equal("M - MEASURES from cube", list.SelectedItems(0).Text)
        Press(area, Keys.Enter)
        Assert.Equal({"Amount", "Average Price", "Quantity"}, list.Items.Cast(Of ListViewItem)().Take(3).Select(Function(i) i.Text))
        Assert.EndsWith("[Sales]" & vbLf & "M", area.Text)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub
End Class
