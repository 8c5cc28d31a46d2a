Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports ICSharpCode.TextEditor
Imports Xunit

''' <summary>
''' The MDX editor as the user types in it: its syntax check lists an unpaired bracket where it
''' stands, and its suggestion list follows the typed word and takes the keys.
''' </summary>
<Collection("Program")>
Public Class MdxEditorTests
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

    ''' <summary>The editor window of a query, docked in the main window as the program opens it, and its text area.</summary>
    Private Function OpenEditor(ByVal mdx As String, ByRef area As TextArea) As FormMDXQuerySource
        Dim editor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, mdx)
        Dim source As New FormMDXQuerySource(editor)
        mvarProgram.MainWindow.Show()
        source.Show(mvarProgram.MainWindow.DockingManager)
        area = CType(MainWindowTests.Member(source, "MdxQueryEditor"), TextEditorControl).ActiveTextAreaControl.TextArea
        Return source
    End Function

    ''' <summary>
    ''' A user answers a dialog once the program waits for input, not while it still handles the
    ''' messages that show it (a timer due by then would answer first, under load).
    ''' </summary>
    Private Shared Sub WhenIdle(ByVal answer As Action)
        Dim handler As EventHandler = Nothing
        handler = Sub()
                      RemoveHandler Application.Idle, handler
                      answer()
                  End Sub
        AddHandler Application.Idle, handler
    End Sub

    Private Shared Sub Press(ByVal area As TextArea, ByVal keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(area, {New KeyEventArgs(keys)})
    End Sub

    <Fact>
    Public Sub SyntaxError_IsListedWithLineAndColumn_AndDoubleClickGoesThere()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {[Measures].[Amount]} ON 0" & vbLf & "FROM [Sales]", area)
        ' The user types an unclosed "(" at the start of the second line; the check runs as the text changes.
        area.Select(area.Text.IndexOf("FROM"), 0)
        area.SelectedText = "("
        Dim errors As ListView = CType(MainWindowTests.Member(source, "lvErrors"), ListView)
        Assert.Equal({"( ) 1 / 0", "2", "1", "Not OK"}, errors.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))

        area.Select(0, 0)
        errors.Items(0).Selected = True
        MainWindowTests.Invoke(errors, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
        Assert.Equal({1, 0}, {area.Caret.Line, area.Caret.Column})
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub IntelliSense_FollowsTheTypedWord_MovesWithDown_InsertsWithEnter_OpensWithCtrlSpace()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {} ON 0 FROM [Sales]" & vbLf, area)
        Dim list As ListView = CType(MainWindowTests.Member(source.IntelliSenseForm, "ListViewControl"), ListView)
        area.Select(area.TextLength, 0)
        area.SelectedText = "Cro"
        Assert.True(source.IntelliSenseForm.Visible)
        Assert.Equal("CrossJoin", list.SelectedItems(0).Text)

        Press(area, Keys.Down)
        Dim below As String = list.SelectedItems(0).Text
        Assert.NotEqual("CrossJoin", below)
        Press(area, Keys.Up)
        Press(area, Keys.Enter)
        Assert.EndsWith(vbLf & "CrossJoin", area.Text)
        Assert.False(source.IntelliSenseForm.Visible)

        Press(area, Keys.Control Or Keys.Space)
        Assert.True(source.IntelliSenseForm.Visible)
        Press(area, Keys.Escape)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Insert > WITH MEMBER... with its hierarchy picker cancelled (a dialog that closes with Me.Hide())
    ''' leaves the keyboard in the text area, so the user types on.
    ''' </summary>
    <Fact>
    Public Sub InsertWithMember_Cancelled_LeavesTheKeyboardInTheText()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {[Measures].[Amount]} ON 0 FROM [Sales]", area)
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() source.QueryEditor.Cube))
        area.Focus()
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogPopupCubeDimensions AndAlso f.Visible Then
                                            answer.Stop()
                                            Dim picker As Form = f
                                            WhenIdle(Sub() CType(MainWindowTests.Member(picker, "ButtonCancel"), Button).PerformClick())
                                            Exit For
                                        End If
                                    Next
                                End Sub
        answer.Start()
        MainWindowTests.Invoke(source, "MenuInsertWithMember_Click", Nothing, EventArgs.Empty)
        answer.Dispose()
        Assert.True(area.Focused)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Insert > Format... (F2) cancelled, a dialog that closes with Me.Hide(), leaves the keyboard in
    ''' the text area: the forms it disabled, and the keyboard, are given back as soon as it hides.
    ''' </summary>
    <Fact>
    Public Sub InsertFormat_Cancelled_LeavesTheKeyboardInTheText()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {[Measures].[Amount]} ON 0 FROM [Sales]", area)
        area.Focus()
        StaticReportTests.Answering(Of DialogMDXReplaceNewLine)(Sub(d) WhenIdle(Sub() CType(MainWindowTests.Member(d, "cmdCancel"), Button).PerformClick()),
                                                                Sub() MainWindowTests.Invoke(source, "MenuInsertFormat_Click", Nothing, EventArgs.Empty))
        Assert.True(area.Focused)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>The reference page named for a function: Error, Except, Exists and Extract are not given DrillupMember's.</summary>
    <Fact>
    Public Sub FunctionWebPage_OfErrorExceptExistsExtract_IsNotDrillupMembers()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {} ON 0 FROM [Sales]", area)
        Dim drillup As Object = MainWindowTests.Invoke(source, "MDXfunctionWebPage", "DRILLUPMEMBER")
        For Each word As String In {"ERROR", "EXCEPT", "EXISTS", "EXTRACT"}
            Assert.NotEqual(drillup, MainWindowTests.Invoke(source, "MDXfunctionWebPage", word))
        Next
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>The reference page named for Wtd is its own, not Ytd's.</summary>
    <Fact>
    Public Sub FunctionWebPage_OfWtd_IsNotYtds()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {} ON 0 FROM [Sales]", area)
        Assert.NotEqual(MainWindowTests.Invoke(source, "MDXfunctionWebPage", "YTD"), MainWindowTests.Invoke(source, "MDXfunctionWebPage", "WTD"))
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Edit > Find with a word selected that is not the one sought: Replace changes the first match,
    ''' not the selection, and Replace All changes each match once, though the new text holds it.
    ''' </summary>
    <Fact>
    Public Sub Replace_TakesMatchesOnly_AndReplaceAllEachMatchOnce()
        Dim area As TextArea = Nothing
        Dim source As FormMDXQuerySource = OpenEditor("SELECT {[Measures].[Amount], [Measures].[Amount]} ON 0 FROM [Sales]", area)
        area.Select(0, 6)
        MainWindowTests.Invoke(source, "OnMenuFind", Nothing, EventArgs.Empty)
        Dim finder As FindReplaceMDXEditor = source.FindReplaceMDXEditor
        CType(MainWindowTests.Member(finder, "txtFind"), TextBox).Text = "Amount"
        CType(MainWindowTests.Member(finder, "txtReplace"), TextBox).Text = "Qty"
        ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() MainWindowTests.Invoke(finder, "ButtonReplace_Click", Nothing, EventArgs.Empty))
        Assert.Equal("SELECT {[Measures].[Qty], [Measures].[Amount]} ON 0 FROM [Sales]", area.Text)

        CType(MainWindowTests.Member(finder, "txtFind"), TextBox).Text = "Measures"
        CType(MainWindowTests.Member(finder, "txtReplace"), TextBox).Text = "Measures2"
        ExplorerMenuTests.AnsweringMessageBoxes("OK", Sub() MainWindowTests.Invoke(finder, "ButtonReplaceAll_Click", Nothing, EventArgs.Empty))
        Assert.Equal("SELECT {[Measures2].[Qty], [Measures2].[Amount]} ON 0 FROM [Sales]", area.Text)
        source.OnClose(Nothing, EventArgs.Empty)
    End Sub
End Class
