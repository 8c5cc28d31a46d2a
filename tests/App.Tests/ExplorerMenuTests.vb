' Drives the main window's explorer, workspace and dashboard menu commands against the OLAP server
' fixture and checks what they do to documents, solutions, registered items and files. xUnit
' builds the class anew for each test, so each test shows the shared main window and gets its own
' temporary root, into which NewEditor creates queries. Dispose closes the results, designer and
' dashboard documents left open and deletes that root. AnsweringMessageBoxes and the
' StaticReportTests.Answering calls answer modal boxes and dialogs while the command that raised
' them is still blocked. Several tests undo what they add to shared state in Finally blocks, so
' later tests of the Program collection find it as before.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' Menu commands of the explorers and documents, clicked as a user clicks them: Registered
''' Objects > Documents > Run, the Workspace tree's Add > Existing Item... and a query's Save As...
''' (registered), and a dashboard's tab menu > Rename....
''' </summary>
<Collection("Program")>
Public Class ExplorerMenuTests
    Implements IClassFixture(Of OlapServerFixture), IDisposable

    ''' <summary>
    ''' The MDX that every NewEditor query is created with: one measure on columns and all members
    ''' of the Region level on rows, from the Sales cube.
    ''' </summary>
    Private Const AmountByRegion As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarMain As FormMain
    ''' <summary>
    ''' A new folder per test instance, named by a GUID in "N" form (32 hex digits, no dashes) so
    ''' parallel or repeated runs never share it; Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarMain = program.MainWindow
        mvarServer = server
        ' Shown before any test runs, since the tests click its menus and read its docking
        ' manager's active document.
        mvarMain.Show()
        ' CreateDirectory also makes the root itself, so the folder root\Main\Editors exists
        ' before MainWindowTests.NewEditor is given mvarRoot.
        Directory.CreateDirectory(Path.Combine(mvarRoot, "Main", "Editors"))
    End Sub

    ''' <summary>
    ''' Closed as File > Close closes them, each first made the active document as its tab's click
    ''' makes it (Form.Activate does not: on Mono it only asks a window manager), the closing
    ''' questions answered No.
    ''' </summary>
    Friend Shared Sub CloseDocuments(ByVal MyMain As FormMain, ByVal MyDocuments As IEnumerable(Of Form))
        ' A box without a No button is closed by the same timer instead, so a close never stays
        ' blocked on a question.
        AnsweringMessageBoxes("No", Sub()
                                        ' ToList takes a snapshot first, because the sequence
                                        ' Dispose passes is a lazy filter over
                                        ' DockingManager.Documents, and each close changes that
                                        ' collection.
                                        For Each document In MyDocuments.ToList()
                                            CType(document, GarroTix.DockingManager.IDockContent).DockHandler.Activate()
                                            WorkspaceTests.Run(MyMain, "OnMenuFileClose", Nothing, EventArgs.Empty)
                                        Next
                                    End Sub)
    End Sub

    ''' <summary>Runs work while each message box shown is answered with the button of that text (closed when it has none).</summary>
    Friend Shared Sub AnsweringMessageBoxes(ByVal MyAnswer As String, ByVal work As Action)
        ' A Windows Forms timer ticks from the message loop, and a modal message box runs its own
        ' loop, so this handler still runs while work is blocked in the box it must answer.
        Dim MyTimer As New Timer With {.Interval = 200}
        AddHandler MyTimer.Tick, Sub()
                                     ' Only visible forms whose type name contains "MessageBox"
                                     ' are answered; ToList copies OpenForms, because clicking or
                                     ' closing a box changes that collection during the loop.
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox")).ToList()
                                         ' The ampersands are removed because mnemonic markers
                                         ' such as "&No" would otherwise fail the comparison with
                                         ' the plain answer text.
                                         Dim MyButton As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = MyAnswer)
                                         If MyButton IsNot Nothing Then MyButton.PerformClick() Else f.Close()
                                     Next
                                 End Sub
        MyTimer.Start()
        Try
            work()
        Finally
            ' Stopped in Finally, so that when work throws, the timer does not go on answering the
            ' boxes of later code.
            MyTimer.Stop()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only results, designer and dashboard documents are closed; the explorers and other
        ' docked panels stay for the next test in the collection.
        CloseDocuments(mvarMain, mvarMain.DockingManager.Documents.OfType(Of Form)().Where(Function(d) TypeOf d Is FormQueryResultsSource OrElse TypeOf d Is FormQueryDesignerSource OrElse TypeOf d Is FormQueryDashboardSource))
        ' The recursive delete also removes the query files and the copied dashboard files that
        ' the tests wrote under the root.
        Directory.Delete(mvarRoot, True)
    End Sub

    ''' <summary>A query of a solution on the stand-in, whose connection the user registered (the workspace connects through it).</summary>
    Private Function NewEditor() As QueryEditor
        ' MainWindowTests.NewEditor creates the query file under this test's root, against the
        ' fixture's server, with the AmountByRegion MDX.
        Dim MyEditor As QueryEditor = MainWindowTests.NewEditor(mvarRoot, mvarServer, AmountByRegion)
        ' Reading Cube inside WithPasswordAnswered must give a cube, so a failed connection stops
        ' the test here rather than in a later menu command.
        Assert.NotNull(OlapServerFixture.WithPasswordAnswered(Function() MyEditor.Cube))
        ' Receives any error from RegisterConnection. It is not inspected, so a registration that
        ' fails shows only through the later asserts.
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        ' The connection is named "Sales " plus the fixture's port, which gives one name per
        ' server port, and it points at the editor's own server name.
        mvarMain.SolutionClient.InteropAdomdServerClient.RegisterConnection(New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection(mvarMain.SolutionClient.InteropAdomdServerClient, "Sales " & mvarServer.Port, "", MyEditor.ServerName, "", "Sales", "Sales", Date.Now, "u"), MyError)
        Return MyEditor
    End Function

    Private Function Results(ByVal MyEditorName As String) As List(Of FormQueryResultsSource)
        ' Results windows are matched by the item name of the QueryEditor in their Tag, not by
        ' reference, so a run that builds its own editor object with the same name is still
        ' counted.
        Return mvarMain.DockingManager.Documents.OfType(Of FormQueryResultsSource)().Where(Function(r) TypeOf r.Tag Is QueryEditor AndAlso CType(r.Tag, QueryEditor).ItemName = MyEditorName).ToList()
    End Function

    <Fact>
    Public Sub DocumentsRun_RunsTheSelectedQuery()
        Dim MyEditor As QueryEditor = NewEditor()
        ' The Registered Objects > Documents explorer sits inside the project explorer panel; its
        ' tree and its Run menu item are fetched by member name.
        Dim MyExplorer As Object = WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), "DynamicDocumentExplorerControl")
        Dim MyTree As TreeView = CType(WorkspaceTests.Member(MyExplorer, "TreeViewControl"), TreeView)
        ' A node made by hand and tagged with the editor, instead of a registered document, is
        ' what the Run command is given to act on once it is selected.
        Dim MyNode As New TreeNode(MyEditor.ItemName) With {.Tag = MyEditor}
        MyTree.Nodes.Add(MyNode)
        Try
            MyTree.SelectedNode = MyNode
            ' Counted before the run, so that results windows left by earlier tests under the same
            ' name do not matter; exactly one more must appear.
            Dim MyCount As Integer = Results(MyEditor.ItemName).Count
            OlapServerFixture.WithPasswordAnswered(Function()
                                                       ' Clicked inside WithPasswordAnswered because
                                                       ' running the query connects to the server and may
                                                       ' ask for the password.
                                                       CType(WorkspaceTests.Member(MyExplorer, "MenuExecuteItem"), ToolStripMenuItem).PerformClick()
                                                       Return True
                                                   End Function)
            Assert.Equal(MyCount + 1, Results(MyEditor.ItemName).Count)
        Finally
            ' Removed in Finally, so that the hand-made node does not stay in the shared explorer
            ' tree for later tests.
            MyNode.Remove()
        End Try
    End Sub

    <Fact>
    Public Sub DocumentsRun_ShowsTheHiddenWorkspacePanel()
        Dim MyEditor As QueryEditor = NewEditor()
        Dim MyExplorer As Object = WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), "DynamicDocumentExplorerControl")
        Dim MyTree As TreeView = CType(WorkspaceTests.Member(MyExplorer, "TreeViewControl"), TreeView)
        Dim MyNode As New TreeNode(MyEditor.ItemName) With {.Tag = MyEditor}
        MyTree.Nodes.Add(MyNode)
        Try
            MyTree.SelectedNode = MyNode
            Dim MyWorkspace As DockContentWorkspaceExplorer = CType(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer)
            ' Hidden first, so that the assert after the click can only pass if Run showed the
            ' panel again.
            MyWorkspace.IsHidden = True
            OlapServerFixture.WithPasswordAnswered(Function()
                                                       CType(WorkspaceTests.Member(MyExplorer, "MenuExecuteItem"), ToolStripMenuItem).PerformClick()
                                                       Return True
                                                   End Function)
            Assert.False(MyWorkspace.IsHidden)
        Finally
            ' Unhidden whatever the outcome, because the main window and its panels are shared by
            ' the whole Program collection.
            CType(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer).IsHidden = False
            MyNode.Remove()
        End Try
    End Sub

    ''' <summary>The Workspace panel's Clear on a document generator that lists a query, answered Yes.</summary>
    <Fact>
    Public Sub GeneratorClear_PutsOneNewSolutionInPlaceOfTheListedOne()
        Dim MyWorkspace As Object = WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer")
        Dim MyGenerator As DocumentGenerator = CType(WorkspaceTests.Member(MyWorkspace, "DocumentGeneratorControl"), DocumentGenerator)
        Dim MySolutions = CType(WorkspaceTests.Member(WorkspaceTests.Member(MyWorkspace, "WorkspaceExplorerControl"), "Project"), Project).Solutions
        ' Clear Workspace (run by an earlier test) unregisters the generator's solution with the others; the next start makes it anew, as here.
        If Not MySolutions.Contains(MyGenerator.Solution) Then WorkspaceTests.Run(MyGenerator, "CreateTempSolution")
        ' AddDocument is given the new editor and False, so that the generator lists exactly one
        ' query before Clear runs.
        WorkspaceTests.Run(MyGenerator, "AddDocument", NewEditor(), False)
        ' Kept so the test can prove that Clear put a different Solution object in place of this
        ' one.
        Dim MyOld As Solution = MyGenerator.Solution
        ' Counted after the add: Clear must leave the project's count as it is, one solution taken
        ' out and one put in.
        Dim MyCount As Integer = MySolutions.Count
        ' Yes answers Clear's confirmation; any other box that shows without a Yes button is
        ' closed.
        AnsweringMessageBoxes("Yes", Sub() WorkspaceTests.Run(MyWorkspace, "OnLabelClearDynamicDocument", Nothing, EventArgs.Empty))
        Assert.Equal(0, CType(WorkspaceTests.Member(MyGenerator, "DataItems"), ListView.ListViewItemCollection).Count)
        Assert.NotSame(MyOld, MyGenerator.Solution)
        Assert.Equal(MyCount, MySolutions.Count)
    End Sub

    <Fact>
    Public Sub AddExistingItem_AddsTheChosenQueryToTheWorkspace()
        Dim MyEditor As QueryEditor = NewEditor()
        Dim MyWorkspace As Object = WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), "WorkspaceExplorerControl")
        ' The project's solutions are counted before the command, so that exactly one more is
        ' expected after it.
        Dim MyCount As Integer = CType(WorkspaceTests.Member(MyWorkspace, "Project"), Project).Solutions.Count
        ' The file chosen in Mono's Open dialog.
        Dim MyTimer As New Timer With {.Interval = 200}
        AddHandler MyTimer.Tick, Sub()
                                     ' Every visible form other than the main window is looked at;
                                     ' the first that has an Open button somewhere in its control
                                     ' tree is taken as the file dialog.
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot mvarMain).ToList()
                                         Dim MyOpen As Button = MainWindowTests.AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
                                         If MyOpen Is Nothing Then Continue For
                                         ' Combo boxes of DropDown style are the editable ones;
                                         ' each one in the dialog gets the query's file path, and
                                         ' the others are left alone.
                                         For Each c As ComboBox In MainWindowTests.AllControls(f).OfType(Of ComboBox)().Where(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                                             c.Text = MyEditor.ItemFile
                                         Next
                                         ' Stopped before the click, so that a later tick cannot
                                         ' fill in and click the same dialog again while it
                                         ' closes.
                                         MyTimer.Stop()
                                         MyOpen.PerformClick()
                                         Return
                                     Next
                                 End Sub
        MyTimer.Start()
        Try
            OlapServerFixture.WithPasswordAnswered(Function()
                                                       ' The click blocks in the modal Open dialog until
                                                       ' the timer answers it; the fixture answers the
                                                       ' password prompt of the connection made for the
                                                       ' added query.
                                                       CType(WorkspaceTests.Member(MyWorkspace, "MenuNewExistingItem"), ToolStripMenuItem).PerformClick()
                                                       Return True
                                                   End Function)
        Finally
            ' Also stopped here for the case where no Open dialog ever showed and the tick never
            ' reached its own Stop.
            MyTimer.Stop()
        End Try
        Dim MySolutions = CType(WorkspaceTests.Member(MyWorkspace, "Project"), Project).Solutions
        Assert.Equal(MyCount + 1, MySolutions.Count)
        ' The last solution in the project is taken as the one just added; its first query must
        ' carry the same MDX as the chosen file.
        Assert.Equal(MyEditor.MdxCommand, MySolutions(MySolutions.Count - 1).QueryEditors(0).MdxCommand)
    End Sub

    <Fact>
    Public Sub QuerySaveAs_RegistersADynamicDocumentThatKeepsTheQuery()
        Dim MyEditor As QueryEditor = NewEditor()
        ' Six hex digits of a GUID keep the registered name apart from those of other runs, for
        ' example "Doc3fa91c".
        Dim MyName As String = "Doc" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The Workspace tree's Save As... on a query (WorkspaceExplorer.OnMenuSaveAs), Register ticked.
        Dim MyExplorer As Object = WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), "DynamicDocumentExplorerControl")
        ' The dialog's controls are found by name anywhere in its tree (Find with True searches
        ' child controls). The name is typed, Register is checked and OK is clicked while
        ' CreateDynamicDocument waits on the dialog.
        StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                              CType(d.Controls.Find("txtItemName", True).Single(), TextBox).Text = MyName
                                                              CType(d.Controls.Find("ChkRegister", True).Single(), CheckBox).CheckState = CheckState.Checked
                                                              CType(d.Controls.Find("ButtonOk", True).Single(), Button).PerformClick()
                                                          End Sub, Sub() WorkspaceTests.Run(MyExplorer, "CreateDynamicDocument", MyEditor))
        ' Looked up by the typed name in the client's registered documents, which shows that it
        ' was registered under that name.
        Dim MyDocument As QueryDynamicDocument = mvarMain.SolutionClient.QueryDynamicDocuments(MyName)
        Try
            Assert.Equal(MyEditor.MdxCommand, MyDocument.Solution.QueryEditors(0).MdxCommand)
        Finally
            ' Unregistered in Finally, so that the name does not stay registered in the shared
            ' client for later tests.
            mvarMain.SolutionClient.UnRegisterQueryDynamicDocument(MyDocument, Nothing)
        End Try
    End Sub

    ''' <summary>File > New > Dashboard, laid out vertically: its window.</summary>
    Private Function NewDashboard() As FormQueryDashboardSource
        ' The button named btnVertikalno is clicked in the direction dialog while
        ' OnMenuFileNewDashBoard waits on it.
        StaticReportTests.Answering(Of DialogDocumentDirection)(Sub(d) CType(WorkspaceTests.Member(d, "btnVertikalno"), Button).PerformClick(),
                                                                 Sub() WorkspaceTests.Run(mvarMain, "OnMenuFileNewDashBoard", Nothing, EventArgs.Empty))
        ' The new dashboard is read as the active document once the command returns; the cast
        ' throws if some other kind of document is active.
        Return CType(mvarMain.DockingManager.ActiveDocument, FormQueryDashboardSource)
    End Function

    ''' <summary>The dashboard tab menu's Rename..., the new name typed in its dialog.</summary>
    Private Shared Sub Rename(ByVal MyWindow As FormQueryDashboardSource, ByVal MyOld As String, ByVal MyName As String)
        StaticReportTests.Answering(Of DialogRenameItem)(Sub(d)
                                                              ' The name box is the one text box holding the old
                                                              ' name; Single throws if none or more than one does,
                                                              ' so a dialog showing another name fails here.
                                                              MainWindowTests.AllControls(d).OfType(Of TextBox)().Single(Function(t) t.Text = MyOld).Text = MyName
                                                              ' OK is invoked through its handler rather than by a
                                                              ' button click.
                                                              WorkspaceTests.Run(d, "OnButtonOkClick", Nothing, EventArgs.Empty)
                                                          End Sub, Sub() CType(WorkspaceTests.Member(MyWindow, "MenuRename"), ToolStripMenuItem).PerformClick())
    End Sub

    <Fact>
    Public Sub DashboardRename_RenamesTheNewDashboardShown()
        Dim MyWindow As FormQueryDashboardSource = NewDashboard()
        ' The ribbon's Dashboard commands follow it at once.
        Assert.True(CType(WorkspaceTests.Member(mvarMain, "ToolButtonDashBoardChange"), C1.Win.C1Ribbon.RibbonItem).Enabled)
        ' A random suffix gives a name that no earlier dashboard in the run can already have.
        Dim MyName As String = "Board" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim MyOld As String = MyWindow.QueryDashBoard.ItemName
        Rename(MyWindow, MyOld, MyName)
        Assert.Equal(MyName, MyWindow.QueryDashBoard.ItemName)
        Assert.Equal(MyName, MyWindow.TabText)
        ' The saved file must hold name="<new name>", so the rename is written to disk and not
        ' only to the item and the tab.
        Assert.Contains("name=""" & MyName & """", File.ReadAllText(MyWindow.QueryDashBoard.ItemFile))
    End Sub

    <Fact>
    Public Sub DashboardRename_OfAnOpenedFile_MovesTheFileItsNodeOpens()
        Dim MyNew As FormQueryDashboardSource = NewDashboard()
        Dim MyOld As String = "Opened" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' The copy is named after MyOld, so opening it gives a dashboard whose name the rename
        ' dialog shows as MyOld; Rename relies on that name to find the text box.
        Dim MySaved As String = Path.Combine(mvarRoot, MyOld & ".dashboard-cfg")
        File.Copy(MyNew.QueryDashBoard.ItemFile, MySaved)
        ' File > Open > Dashboard, the file chosen.
        WorkspaceTests.Run(WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), "DashBoardExplorerControl"), "AddExistingDashBoard", New FileInfo(MySaved))
        ' Opening the file makes its window the active document, which is how the test gets it.
        Dim MyWindow As FormQueryDashboardSource = CType(mvarMain.DockingManager.ActiveDocument, FormQueryDashboardSource)
        Dim MyName As String = "Board" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Rename(MyWindow, MyOld, MyName)
        ' Its node's item is the window's: a double-click opens the file it names.
        Assert.Equal(MyName & ".dashboard-cfg", Path.GetFileName(MyWindow.QueryDashBoard.ItemFile.Replace("\", "/")))
        ' The renamed file must exist on disk, not only in the item's path.
        Assert.True(File.Exists(MyWindow.QueryDashBoard.ItemFile))
    End Sub

    <Fact>
    Public Sub DashboardRename_OfARegisteredDashboard_KeepsItOnTheControlPanel()
        Dim MyWindow As FormQueryDashboardSource = NewDashboard()
        Dim MyOld As String = MyWindow.QueryDashBoard.ItemName
        Dim MyName As String = "Board" & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' Saved and registered under the name it shows.
        StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                              CType(d.Controls.Find("ChkRegister", True).Single(), CheckBox).CheckState = CheckState.Checked
                                                              CType(d.Controls.Find("ButtonOk", True).Single(), Button).PerformClick()
                                                          End Sub, Sub() Assert.True(MyWindow.Save(GarroTix.Utility.Management.DocumentType.MDox)))
        ' Looked up under the old name, the one it was registered with when saved.
        Dim MyRegistered As QueryDashBoard = mvarMain.SolutionClient.QueryDashBoards.Item(MyOld)
        ' On the control panel, which keeps it by name.
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        Dim MyGroup As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = CType(WorkspaceTests.Member(MyPanel, "SNDefaultReport1"), Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)
        ' A tile for the registered dashboard is added by hand under the panel's SNDefaultReport1
        ' group, captioned with the old name.
        WorkspaceTests.Run(MyPanel.StartPage, "AddItemNode", MyGroup, MyOld, "", MyRegistered)
        ' The tile just added is taken as the last node of the group's level.
        Dim MyNode As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = MyGroup.SuperLevel.SuperNodes(MyGroup.SuperLevel.SuperNodes.Count - 1)
        Try
            ' The history object from before the rename is kept so that the test can show
            ' afterwards it was replaced.
            Dim MySaved As Object = WorkspaceTests.Member(MyPanel.StartPage, "mvarCurrentHistory")
            Rename(MyWindow, MyOld, MyName)
            Assert.Equal(MyName, MyWindow.TabText)
            Assert.Equal(MyName, MyWindow.QueryDashBoard.ItemName)
            ' The same object is now found under the new name, so the dashboard was renamed in
            ' place and not registered as a new one.
            Assert.Same(MyRegistered, mvarMain.SolutionClient.QueryDashBoards.Item(MyName))
            Assert.Contains("name=""" & MyName & """", File.ReadAllText(MyRegistered.ItemFile))
            ' The panel is saved with its tile's new name, a change of the panel recorded.
            Assert.NotSame(MySaved, WorkspaceTests.Member(MyPanel.StartPage, "mvarCurrentHistory"))
        Finally
            ' The tile is removed and the panel saved again, so that the shared control panel is
            ' left without the test's tile.
            MyGroup.SuperLevel.SuperNodes.Remove(MyNode)
            WorkspaceTests.Run(MyPanel.StartPage, "SaveReport", False)
        End Try
    End Sub

    ''' <summary>The control panel's Rename on a registered dashboard's tile: the dashboard itself is renamed, so the panel keeps the new name.</summary>
    <Fact>
    Public Sub DashboardTileRename_RenamesTheRegisteredDashboard()
        Dim MyWindow As FormQueryDashboardSource = NewDashboard()
        Dim MyOld As String = MyWindow.QueryDashBoard.ItemName
        Dim MyName As String = "Tile" & Guid.NewGuid().ToString("N").Substring(0, 6)
        StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                              CType(d.Controls.Find("ChkRegister", True).Single(), CheckBox).CheckState = CheckState.Checked
                                                              CType(d.Controls.Find("ButtonOk", True).Single(), Button).PerformClick()
                                                          End Sub, Sub() Assert.True(MyWindow.Save(GarroTix.Utility.Management.DocumentType.MDox)))
        Dim MyRegistered As QueryDashBoard = mvarMain.SolutionClient.QueryDashBoards.Item(MyOld)
        ' The tile holds what Registered Objects > Dashboards drags onto the panel: its node's dashboard.
        Dim MyExplorer As DashBoardExplorer = CType(WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), "DashBoardExplorerControl"), DashBoardExplorer)
        ' Cleared so that, after the search, FindNode holds only what FindTreeNode found for the
        ' registered dashboard.
        MyExplorer.FindNode = Nothing
        WorkspaceTests.Run(MyExplorer, "FindTreeNode", MyRegistered, Nothing, False)
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        Dim MyGroup As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = CType(WorkspaceTests.Member(MyPanel, "SNDefaultReport1"), Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)
        ' The tile is tagged with the explorer node's Tag, the object a drag from the explorer
        ' would give it.
        WorkspaceTests.Run(MyPanel.StartPage, "AddItemNode", MyGroup, MyOld, "", MyExplorer.FindNode.Tag)
        Dim MyNode As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = MyGroup.SuperLevel.SuperNodes(MyGroup.SuperLevel.SuperNodes.Count - 1)
        Try
            ' The tile is made the panel's selection by setting the private field
            ' mvarSelectedNode, so that the panel's Rename acts on it.
            GetType(FormStartPage).GetField("mvarSelectedNode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(MyPanel, MyNode)
            StaticReportTests.Answering(Of DialogRenameItem)(Sub(d)
                                                                  MainWindowTests.AllControls(d).OfType(Of TextBox)().Single(Function(t) t.Text = MyOld).Text = MyName
                                                                  WorkspaceTests.Run(d, "OnButtonOkClick", Nothing, EventArgs.Empty)
                                                              End Sub, Sub() CType(WorkspaceTests.Member(MyPanel, "MenuRename"), ToolStripMenuItem).PerformClick())
            ' The panel's save sets the caption to the name it writes, the tile's dashboard's: the
            ' registered one, which its reader finds by that name at the next start.
            Assert.Equal(MyName, MyNode.Caption)
            ' The tile must still hold the very registered object, not a copy made under the new
            ' name.
            Assert.Same(MyRegistered, MyNode.Tag)
            Assert.Same(MyRegistered, mvarMain.SolutionClient.QueryDashBoards.Item(MyName))
        Finally
            ' Cleaned up as in the test above, so that the next start does not load this test's
            ' tile.
            MyGroup.SuperLevel.SuperNodes.Remove(MyNode)
            WorkspaceTests.Run(MyPanel.StartPage, "SaveReport", False)
        End Try
    End Sub
End Class
