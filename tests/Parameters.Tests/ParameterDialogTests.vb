' Drives the query parameter dialogs from start to end against an OLAP server supplied by the
' class fixture. Each test instance gets its own temporary root with Main\Editors. NewEditor fills
' that root with a project file, a registered project, solution and connection, and a UTF-16 query
' file, then parses the file into a query editor bound to the Sales cube. Answering's timer closes
' any message box and records its title, and passes every other visible form to a per-test answer.
' Dispose removes the root after each test.
Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports Xunit
Imports Adomd = Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The parameter dialogs over a query editor of a solution whose connection is the
''' stand-in server, driven as a user drives them; a timer answers the modal windows they open.
''' </summary>
Public Class ParameterDialogTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    ''' <summary>
    ''' The rows are the Bikes category member, so the members popup lists that member's children.
    ''' </summary>
    Private Const BikesByAmount As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].&[Bikes]} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    ''' <summary>
    ''' A new GUID for each test instance keeps repeated or parallel runs out of each other's files.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "Parameters.Tests." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Holds the titles of the message boxes closed by Answering; they are joined into an assert
    ''' message to explain a refused OK.
    ''' </summary>
    Private ReadOnly mvarMessages As New List(Of String)

    Public Sub New(ByVal server As OlapServerFixture)
        mvarServer = server
        ' Main is the item name NewEditor gives the solution, and Editors is created beneath it
        ' before any editor is made.
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' A failed delete is ignored, so cleanup never turns a passing test into a failure.
            Directory.Delete(mvarRoot, True)
        Catch
        End Try
    End Sub

    ''' <summary>A query editor as the repository explorer makes one (as in Results.Tests).</summary>
    Private Function NewEditor(ByVal mdx As String) As QueryEditor
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyProjectFile As String = Path.Combine(mvarRoot, "Sales.project-cfg")
        ' The project's location is the root created for this test instance.
        File.WriteAllText(MyProjectFile, String.Format("<Project name=""Sales"" location=""{0}"" description=""""><Solutions /></Project>", mvarRoot))
        Dim MyClient As New Client(mvarRoot)
        Dim MyProject As New Project(MyClient, MyProjectFile)
        ' Each registration reports through its Boolean result and MyError; the label names the
        ' failing step in the assert.
        Assert.True(MyClient.RegisterProject(MyProject, MyError), "project")
        Dim MySolution As New Solution(MyProject)
        MySolution.ItemName = "Main"
        MySolution.ServerName = mvarServer.SalesConnection.ServerName
        MySolution.DatabaseName = "Sales"
        MySolution.CubeName = "Sales"
        Assert.True(MyProject.RegisterSolution(MySolution, MyError), "solution")
        ' The connection name includes the root's folder name, so each test registers a distinct
        ' name.
        Dim MyConnection As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(MyClient.InteropAdomdServerClient, "Sales " & Path.GetFileName(mvarRoot), "", MySolution.ServerName, "", "Sales", "Sales", Date.Now, "u")
        Assert.True(MyClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError), "connection")
        Dim MyMdxFile As String = Path.Combine(mvarRoot, "Query.mdx")
        File.WriteAllText(MyMdxFile, mdx, System.Text.Encoding.Unicode)
        ' Only the first parsed query is used; its server, database and cube are copied from the
        ' solution before the editor is added.
        Dim MyTemp As QueryTempEditor = MySolution.ParseManager4Query(MyMdxFile)(0)
        MyTemp.ServerName = MySolution.ServerName
        MyTemp.DatabaseName = MySolution.DatabaseName
        MyTemp.CubeName = MySolution.CubeName
        Dim MyEditor As QueryEditor = MySolution.AddManager4Query(MyTemp)
        ' Cube is read inside the fixture's WithPasswordAnswered and must not be Nothing, so the
        ' editor is already connected when the test uses it.
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyEditor.Cube))
        Return MyEditor
    End Function

    Private Shared Function Find(ByVal MyForm As Control, ByVal MyName As String) As Object
        ' Searches every nested control; Single throws when the name is absent or found twice,
        ' which fails the test at the lookup. Returning Object lets callers set members such as
        ' SelectedTabPage late-bound.
        Return MyForm.Controls.Find(MyName, True).Single()
    End Function

    ''' <summary>
    ''' Runs work while a timer offers each visible window to answer; message boxes are noted
    ''' and closed.
    ''' </summary>
    Private Sub Answering(ByVal answer As Action(Of Form), ByVal work As Action)
        ' A Tick handler means this is a Windows Forms timer, so ticks run on the UI thread
        ' whenever work pumps messages, as a modal dialog's loop does.
        Dim MyTimer As New Timer With {.Interval = 150}
        AddHandler MyTimer.Tick, Sub()
                                     ' ToList takes a snapshot first, because closing a form
                                     ' inside the loop changes Application.OpenForms.
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                         ' Message boxes are recognised by their type name alone.
                                         If f.GetType().Name.Contains("MessageBox") Then
                                             mvarMessages.Add(f.Text)
                                             f.Close()
                                         Else
                                             answer(f)
                                         End If
                                     Next
                                 End Sub
        MyTimer.Start()
        Try
            work()
        Finally
            ' Stopping in Finally keeps the timer from answering windows in later steps when work
            ' throws.
            MyTimer.Stop()
        End Try
    End Sub

    ''' <summary>Mono's open-file window: the file name typed into its name box, then Open.</summary>
    Private Shared Sub AnswerFileDialog(ByVal MyForm As Form, ByVal MyFile As String)
        ' A breadth-first walk collects every nested control, because the name box and the button
        ' sit inside containers.
        Dim MyAll As New List(Of Control)
        Dim MyQueue As New Queue(Of Control)({MyForm})
        While MyQueue.Count > 0
            Dim c As Control = MyQueue.Dequeue()
            MyAll.Add(c)
            For Each k As Control In c.Controls
                MyQueue.Enqueue(k)
            Next
        End While
        ' The & mnemonic is removed before comparing, so a button labelled &Open also matches.
        Dim MyOpen As Button = MyAll.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
        ' The first combo box with an editable text part is taken as the file name box.
        Dim MyName As ComboBox = MyAll.OfType(Of ComboBox)().FirstOrDefault(Function(b) b.DropDownStyle = ComboBoxStyle.DropDown)
        ' A window without both controls is left alone, and a later tick offers it again.
        If MyOpen Is Nothing OrElse MyName Is Nothing Then Exit Sub
        MyName.Text = MyFile
        MyOpen.PerformClick()
    End Sub

    <Fact>
    Public Sub QueryParameter_OverProductHierarchy_SubstitutesTheChosenMember()
        Dim MyEditor As QueryEditor = NewEditor(BikesByAmount)
        Const Fragment As String = "[Product].[Product].[Category].&[Bikes]"

        ' Define: name it, select the member in the query text and take it as the default value.
        Dim MyCreate As New DialogCreateQueryParameter(MyEditor, DialogCreateQueryParameter.EditModeEnum.EditModeAdd)
        MyCreate.Show()
        CType(Find(MyCreate, "txtParameterName"), TextBox).Text = "Bike"
        Find(MyCreate, "tabMain").SelectedTabPage = Find(MyCreate, "tpMdxCommand")
        ' The selected fragment of the query text is what the assert on MdxParameterDefaultValue
        ' later expects as the default.
        Find(MyCreate, "txtMdxCommand").Select(BikesByAmount.IndexOf(Fragment), Fragment.Length)
        ' The answer ignores every window, but message boxes opened by the select are still
        ' recorded and closed.
        Answering(Sub(f) Return, Sub() CType(Find(MyCreate, "cmdSelect"), Button).PerformClick())
        CType(Find(MyCreate, "ButtonOk"), Button).PerformClick()
        Assert.True(MyCreate.DialogOk, String.Join("|", mvarMessages))
        Dim MyParameter As QueryParameter = MyCreate.QueryParameter
        MyCreate.Close()
        Assert.Equal(Fragment, MyParameter.MdxParameterDefaultValue)
        ' The parameter is added to the editor so that its value can be substituted into the
        ' editor's MDX later.
        MyEditor.QueryParameters.Add(MyParameter)

        ' Choose: the members popup lists the children of Bikes from the stand-in (its warning
        ' dialog answered with "all"); a click picks Road Bike.
        Dim MyPick As New DialogPopupParamHeirarchyMembers(MyParameter)
        ' InitialiseControlState is the work here, so the warning raised while members load is
        ' answered with select all and then OK.
        Answering(Sub(f)
                      If f.GetType().Name = "DialogSelectMembersWarning" Then
                          CType(Find(f, "rbSelectAll"), RadioButton).Checked = True
                          CType(Find(f, "ButtonOk"), Button).PerformClick()
                      End If
                  End Sub, AddressOf MyPick.InitialiseControlState)
        MyPick.Show()
        ' DoEvents lets the shown popup finish filling its list before its items are read.
        Application.DoEvents()
        Dim MyList As ListView = CType(Find(MyPick, "ListViewControl"), ListView)
        ' The texts are sorted before comparing, so the order the server returns does not matter.
        Assert.Equal({"Kids Bike", "Mountain Bike", "Road Bike"}, MyList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(s) s).ToArray())
        Dim MyItem As ListViewItem = MyList.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Road Bike")
        ' A point just inside the item's left edge, at half its height, lies on the item; the
        ' press is fed through reflection as in the tree tests.
        Dim MyPoint As New Point(MyItem.Bounds.Left + 2, MyItem.Bounds.Top + MyItem.Bounds.Height \ 2)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MyList, {New MouseEventArgs(MouseButtons.Left, 1, MyPoint.X, MyPoint.Y, 0)})
        CType(Find(MyPick, "ButtonOk"), Button).PerformClick()
        Assert.True(MyPick.DialogOk)
        MyPick.Close()

        ' Substitute as the select-parameters dialogs do, and run the query.
        MyParameter.MdxParameterCurrentValue = MyPick.MdxCommand
        ' Secure parameters are set up first, then the current MDX is built with the picked member
        ' in place of the default.
        MyEditor.InitialiseCurrentMdx_SecureParameters()
        Dim MyMdx As String = MyEditor.InitialiseCurrentMdx()
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCellSet As Adomd.CellSet = MyEditor.Cube.ExecuteCellSet(MyMdx, MyError)
        Assert.True(MyCellSet IsNot Nothing, MyMdx)
        ' Axis 1 holds the rows, and only Road Bike must remain on it after substitution.
        Assert.Equal({"Road Bike"}, MyCellSet.Axes(1).Positions.Cast(Of Adomd.Position)().Select(Function(p) p.Members(0).Caption).ToArray())
    End Sub

    ''' <summary>The define dialog in list substitution mode, on the list page that holds Import.</summary>
    Private Function NewListDialog() As DialogCreateQueryParameter
        ' Each call makes a new editor, and so registers another project, solution and connection
        ' in the same root.
        Dim MyCreate As New DialogCreateQueryParameter(NewEditor(BikesByAmount), DialogCreateQueryParameter.EditModeEnum.EditModeAdd)
        MyCreate.Show()
        ' Index 2 of the mode list is the list substitution mode, whose page holds the Import
        ' button.
        CType(Find(MyCreate, "cmbSubstitutionMode"), ComboBox).SelectedIndex = 2
        Find(MyCreate, "tabMain").SelectedTabPage = Find(MyCreate, "tpSubstitutionList")
        Return MyCreate
    End Function

    <Fact>
    Public Sub ImportList_FillsTheSubstitutionListFromASheet()
        Dim MySheetFile As String = Path.Combine(mvarRoot, "list.xlsx")
        Using MyBook As New NPOI.XSSF.UserModel.XSSFWorkbook()
            Dim MySheet = MyBook.CreateSheet("Regions")
            For Each MyRow In {({"North", "[Region].[Region].[Region].&[North]"}), ({"South", "[Region].[Region].[Region].&[South]"})}
                ' PhysicalNumberOfRows grows with each row created, so rows are appended at
                ' indexes 0 and 1, with the display name in column 0 and the MDX key in column 1.
                Dim r = MySheet.CreateRow(MySheet.PhysicalNumberOfRows)
                r.CreateCell(0).SetCellValue(MyRow(0))
                r.CreateCell(1).SetCellValue(MyRow(1))
            Next
            Using MyStream As New FileStream(MySheetFile, FileMode.Create)
                MyBook.Write(MyStream)
            End Using
        End Using

        Dim MyCreate As DialogCreateQueryParameter = NewListDialog()
        Dim MySelectClicked As Boolean = False
        ' The import window is handled in stages across ticks: OK once its first data cell holds a
        ' value; otherwise Import once a sheet is selected; otherwise, only once, Select, which
        ' opens the file window answered below.
        Answering(Sub(f)
                      If TypeOf f Is FrmImportIntoList Then
                          Dim MyImport As FrmImportIntoList = CType(f, FrmImportIntoList)
                          If MyImport.Grid(MyImport.Grid.Rows.Fixed, MyImport.Grid.Cols.Fixed) IsNot Nothing Then
                              CType(Find(f, "btnOK"), Button).PerformClick()
                          ElseIf CType(Find(f, "cmbSheet"), ComboBox).SelectedIndex >= 0 Then
                              CType(Find(f, "btnImport"), Button).PerformClick()
                          ElseIf Not MySelectClicked Then
                              MySelectClicked = True
                              ' BeginInvoke queues the click so this tick returns first; a direct
                              ' click would block the tick inside the modal file window that
                              ' Select opens.
                              f.BeginInvoke(New Action(AddressOf CType(Find(f, "btnSelect"), Button).PerformClick))
                          End If
                      Else
                          ' Any other visible form is taken to be the file window.
                          AnswerFileDialog(f, MySheetFile)
                      End If
                  End Sub, Sub() CType(Find(MyCreate, "btnImportList"), Button).PerformClick())

        ' The list is read before Close, while the dialog still holds its parameter.
        Dim MyList As QueryParameterSubstitutionItems = MyCreate.QueryParameter.MdxParameterSubstitutionList
        MyCreate.Close()
        ' Each item pairs column 0 of a sheet row as its display name with column 1 as its key.
        Assert.Equal({"North=[Region].[Region].[Region].&[North]", "South=[Region].[Region].[Region].&[South]"},
                     MyList.Cast(Of QueryParameterSubstitutionItem)().Select(Function(i) i.MdxSubstitutionDisplayName & "=" & i.MdxSubstitutionKeyName).ToArray())
    End Sub

    ''' <summary>OK in the import window with no sheet loaded leaves the list empty.</summary>
    <Fact>
    Public Sub ImportList_WithNothingImported_AddsNoRows()
        Dim MyCreate As DialogCreateQueryParameter = NewListDialog()
        ' OK is pressed on the first tick that sees the import window, before any sheet has been
        ' chosen.
        Answering(Sub(f) If TypeOf f Is FrmImportIntoList Then CType(Find(f, "btnOK"), Button).PerformClick(),
                  Sub() CType(Find(MyCreate, "btnImportList"), Button).PerformClick())
        Assert.Equal(0, MyCreate.QueryParameter.MdxParameterSubstitutionList.Count)
        MyCreate.Close()
    End Sub

    ''' <summary>
    ''' The members finder of the select-parameters dialogs: All picked in its function menu while a
    ''' limit is set searches all, and the dialogs' ResetSearchSettings searches all again.
    ''' </summary>
    <Fact>
    Public Sub ElementFinder_AllPickedWithALimitAndReset_SearchAll()
        Dim MyFinder As New GarroTix.WinForms.ElementFinder()
        MyFinder.SearchFunction = "First"
        MyFinder.Limit = "50"
        ' The All item is found by its Tag among the drop-down items of every tool strip in the
        ' finder.
        Dim MyAll As ToolStripItem = MyFinder.Controls.OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.OfType(Of ToolStripDropDownItem)()) _
            .SelectMany(Function(d) d.DropDownItems.Cast(Of ToolStripItem)()).First(Function(i) "All".Equals(i.Tag))
        MyAll.PerformClick()
        Assert.Equal(GarroTix.WinForms.ElementFinderFunction.All, MyFinder.FinderFunction)
        ' Picking All while First and a limit of 50 are set must lift the element limit to
        ' Integer.MaxValue.
        Assert.Equal(Integer.MaxValue, MyFinder.MaxElements)
        MyFinder.SearchFunction = "Contains"
        MyFinder.ResetSearchSettings()
        Assert.Equal(GarroTix.WinForms.ElementFinderFunction.All, MyFinder.FinderFunction)
    End Sub

    ''' <summary>
    ''' The values popup of a parameter substituted from an MDX query whose column tuples pair a
    ''' measure with a category shows each tuple's cell, once per member of the tuple.
    ''' </summary>
    <Fact>
    Public Sub SubstitutionMDX_CellValuesOfACrossjoin_FillTheValuesPopup()
        ' CROSSJOIN of one measure with every category gives one column tuple per category, and
        ' each tuple holds two members.
        Const Mdx As String = "SELECT CROSSJOIN({[Measures].[Amount]}, [Product].[Product].[Category].Members) ON COLUMNS FROM [Sales]"
        Dim MyEditor As QueryEditor = NewEditor(BikesByAmount)
        Dim MyParameter As New QueryParameter(MyEditor, "Amount", "", "", "", "", "", 0)
        ' Both the display rule and the key rule take the cell value.
        MyParameter.QueryParameterSubstitutionMDX = New QueryParameterSubstitutionMDX(Mdx, "", MyEditor.ServerName, "Sales", "Sales",
            New QueryParameterMdxSubstitutionItem(QueryParameterSubstitutionMDXRuleEnumeration.CellValue, QueryParameterSubstitutionMDXRuleEnumeration.CellValue))
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyCells As Adomd.CellSet = MyEditor.Cube.ExecuteCellSet(Mdx, MyError)
        ' Each cell value is expected twice in a row, following the cell order of the server's own
        ' result for the same query.
        Dim MyExpected As String() = MyCells.Cells.Cast(Of Adomd.Cell)().SelectMany(Function(c) {CStr(c.Value), CStr(c.Value)}).ToArray()

        Dim MyPopup As New DialogPopupParamPredefinedList(MyParameter)
        MyPopup.InitialiseSubstitutionMDX()
        Dim MyGrid As Object = Find(MyPopup, "C1FlexSubstitutionList")
        ' Rows are counted from 1 to skip the grid's header row, and column 1 holds the values;
        ' the grid is reached late-bound through Object.
        Assert.Equal(MyExpected, Enumerable.Range(1, MyGrid.Rows.Count - 1).Select(Function(r) CStr(MyGrid(r, 1))).ToArray())
        MyPopup.Close()
    End Sub

    ''' <summary>The MDX parts routine hands the WITH, SELECT, FROM, WHERE and CELL PROPERTIES parts back to its caller.</summary>
    <Fact>
    Public Sub MdxParts_OfACommand_ComeBackToTheCaller()
        ' The routines type is looked up by name in the dialogs' assembly, and its method is
        ' called through reflection.
        Dim MyRoutines As Type = GetType(DialogPopupParamPredefinedList).Assembly.GetType("GarroTix.Dialogs.MSOlap80.InteropAdomd.ParameterCommonRoutines")
        ' Element 0 is the command, and the five empty strings are ByRef slots that the method
        ' fills; Invoke copies the filled values back into this array.
        Dim MyParts As Object() = {"WITH MEMBER [Measures].[Twice] AS '[Measures].[Amount] * 2' " & BikesByAmount.Replace("[Measures].[Amount]", "[Measures].[Twice]") & " WHERE ([Region].[Region].[Region].&[North]) CELL PROPERTIES VALUE", "", "", "", "", ""}
        MyRoutines.GetMethod("GetWithStringFromMDXCommand").Invoke(Nothing, MyParts)
        ' The expected parts are the WITH body with a trailing line break, each SELECT axis on its
        ' own line without its ON clause, the cube, the slicer in parentheses, and the cell
        ' property.
        Assert.Equal({"MEMBER [Measures].[Twice] AS '[Measures].[Amount] * 2'" & vbCrLf, "{[Measures].[Twice]}," & vbCrLf & "{[Product].[Product].[Category].&[Bikes]}", "[Sales]", "([Region].[Region].[Region].&[North])", "VALUE"}, MyParts.Skip(1).Cast(Of String)().ToArray())
    End Sub

    ''' <summary>A stored criteria with nothing after the time separator opens in the define dialog.</summary>
    <Fact>
    Public Sub EditParameter_CriteriaWithAnEmptyTimePart_Opens()
        Dim MyParameter As New QueryParameter(NewEditor(BikesByAmount), "Month", "", "", "", "", "", 0)
        ' @TIME@ separates the format from the time part, which is empty here.
        MyParameter.Criteria = "yyyyMM@TIME@"
        Dim MyEdit As New DialogCreateQueryParameter(MyParameter, DialogCreateQueryParameter.EditModeEnum.EditModeEdit)
        ' The text before the separator goes into the criteria box, and the separator's presence
        ' ticks the time function box.
        Assert.Equal("yyyyMM", CType(Find(MyEdit, "TextBoxCriteria"), TextBox).Text)
        Assert.True(CType(Find(MyEdit, "CheckBoxTimeFunction"), CheckBox).Checked)
        MyEdit.Close()
    End Sub
End Class
