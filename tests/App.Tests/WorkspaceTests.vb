Imports System.IO
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The workspace and registered objects panels of the main window, driven through their menus,
''' labels and tree events as a user drives them; a timer answers the modal windows they open.
''' The panels' members are the program's own (Friend), reached by reflection.
''' </summary>
<Collection("Program")>
Public Class WorkspaceTests
    Implements IClassFixture(Of OlapServerFixture)

    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly mvarMain As FormMain
    Private ReadOnly mvarServer As OlapServerFixture
    Private ReadOnly mvarMessages As New List(Of String)

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarMain = program.MainWindow
        mvarServer = server
    End Sub

    ''' <summary>A field or property (WithEvents fields are properties) of the object or of one of its base classes.</summary>
    Friend Shared Function Member(ByVal MyObject As Object, ByVal MyName As String) As Object
        Dim MyType As Type = MyObject.GetType()
        While MyType IsNot Nothing
            Dim MyField As FieldInfo = MyType.GetField(MyName, AnyMember Or BindingFlags.DeclaredOnly)
            If MyField IsNot Nothing Then Return MyField.GetValue(MyObject)
            Dim MyProperty As PropertyInfo = MyType.GetProperty(MyName, AnyMember Or BindingFlags.DeclaredOnly)
            If MyProperty IsNot Nothing AndAlso MyProperty.GetIndexParameters().Length = 0 Then Return MyProperty.GetValue(MyObject)
            MyType = MyType.BaseType
        End While
        Throw New MissingMemberException(MyName)
    End Function

    ''' <summary>Calls the method of that name whose parameters take the arguments.</summary>
    Friend Shared Function Run(ByVal MyObject As Object, ByVal MyName As String, ParamArray MyArguments() As Object) As Object
        For Each MyMethod As MethodInfo In MyObject.GetType().GetMethods(AnyMember).Where(Function(m) m.Name = MyName)
            Dim MyParameters As ParameterInfo() = MyMethod.GetParameters()
            If MyParameters.Length < MyArguments.Length OrElse MyParameters.Skip(MyArguments.Length).Any(Function(p) Not p.IsOptional) Then Continue For
            If Enumerable.Range(0, MyArguments.Length).All(Function(i) MyArguments(i) Is Nothing OrElse (If(MyParameters(i).ParameterType.IsByRef, MyParameters(i).ParameterType.GetElementType(), MyParameters(i).ParameterType)).IsInstanceOfType(MyArguments(i))) Then
                Return MyMethod.Invoke(MyObject, MyArguments.Concat(MyParameters.Skip(MyArguments.Length).Select(Function(p) p.DefaultValue)).ToArray())
            End If
        Next
        Throw New MissingMethodException(MyName)
    End Function

    Private Shared Function Find(ByVal MyForm As Control, ByVal MyName As String) As Object
        Return MyForm.Controls.Find(MyName, True).Single()
    End Function

    ''' <summary>
    ''' Runs work while a timer offers each visible window to answer; message boxes are noted
    ''' and answered with their first button (Yes, OK), or the one of that text.
    ''' </summary>
    Private Sub Answering(ByVal answer As System.Action(Of Form), ByVal work As System.Action, Optional ByVal MyMessageButton As String = "")
        Dim MyTimer As New Timer With {.Interval = 200}
        AddHandler MyTimer.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot mvarMain).ToList()
                                         If f.GetType().Name.Contains("MessageBox") Then
                                             mvarMessages.Add(f.Text)
                                             Dim MyButton As Button = f.Controls.OfType(Of Button)().OrderBy(Function(b) b.Left).FirstOrDefault(Function(b) MyMessageButton = "" OrElse b.Text.Replace("&", "") = MyMessageButton)
                                             If MyButton IsNot Nothing Then MyButton.PerformClick() Else f.Close()
                                         ElseIf TypeOf f Is DialogPassword Then
                                             CType(Find(f, "TextBoxPassword"), TextBox).Text = "p"
                                             CType(Find(f, "ButtonAccept"), Button).PerformClick()
                                         Else
                                             answer(f)
                                         End If
                                     Next
                                 End Sub
        MyTimer.Start()
        Try
            work()
        Finally
            MyTimer.Stop()
        End Try
    End Sub

    Private ReadOnly Property Workspace As DockContentWorkspaceExplorer
        Get
            Return CType(Member(mvarMain, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer)
        End Get
    End Property

    Private ReadOnly Property WorkspaceTree As WorkspaceExplorer
        Get
            Return CType(Member(Workspace, "WorkspaceExplorerControl"), WorkspaceExplorer)
        End Get
    End Property

    ''' <summary>The stand-in's connection, registered in the program's own client under a new name.</summary>
    Private Function NewConnection() As Connection
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyConnection As New Connection(mvarMain.SolutionClient.InteropAdomdServerClient, "Sales " & Guid.NewGuid().ToString("N").Substring(0, 8), "", mvarServer.SalesConnection.ServerName, "", "Sales", "Sales", Date.Now, "u")
        Assert.True(mvarMain.SolutionClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError))
        Return MyConnection
    End Function

    ''' <summary>The tree node that shows MyItem (the explorer's own search), selected as a click selects it.</summary>
    Private Function SelectNode(ByVal MyTree As ObjectExplorer, ByVal MyItem As Object) As TreeNode
        MyTree.FindNode = Nothing
        Run(MyTree, "FindTreeNode", MyItem, Nothing, True)
        Return MyTree.FindNode
    End Function

    ''' <summary>The newest document whose tag is MyItem, once its table has its rows.</summary>
    Private Function ResultGrid(ByVal MyItem As Object) As C1.Win.C1FlexGrid.C1FlexGrid
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Dim MyForm As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource = mvarMain.DockingManager.Documents.OfType(Of GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource)().LastOrDefault(Function(d) d.Tag Is MyItem)
            If MyForm IsNot Nothing AndAlso MyForm.CubePlayerResultsTableSource.GridQueryResults.Rows.Count > 1 Then Return MyForm.CubePlayerResultsTableSource.GridQueryResults
            Threading.Thread.Sleep(20)
        Loop While MyWait.Elapsed.TotalSeconds < 20
        Return Nothing
    End Function

    ''' <summary>A press of that mouse button on the node, as the tree's MouseDown hands it to the explorer.</summary>
    Friend Shared Sub Press(ByVal MyExplorer As Object, ByVal MyNode As TreeNode, Optional ByVal MyButton As MouseButtons = MouseButtons.Right)
        Dim MyTree As TreeView = CType(Member(MyExplorer, "TreeViewControl"), TreeView)
        MyNode.EnsureVisible()
        Dim MyBounds As Rectangle = MyNode.Bounds
        Run(MyExplorer, "OnTreeViewMouseDown", MyTree, New MouseEventArgs(MyButton, 1, MyBounds.X + MyBounds.Width \ 2, MyBounds.Y + MyBounds.Height \ 2, 0))
    End Sub

    ''' <summary>The menu item of the explorer's popup menu (as the last press built it), clicked.</summary>
    Private Shared Sub Choose(ByVal MyExplorer As Object, ByVal MyItemName As String)
        Dim MyItem As ToolStripMenuItem = CType(Member(MyExplorer, MyItemName), ToolStripMenuItem)
        Dim MyMenu As ContextMenuStrip = CType(Member(MyExplorer, "PopupMenu"), ContextMenuStrip)
        Assert.True(MyMenu.Items.Contains(MyItem) OrElse MyMenu.Items.OfType(Of ToolStripMenuItem)().Any(Function(m) m.DropDownItems.Contains(MyItem)), MyItemName & " is on the menu")
        MyItem.PerformClick()
    End Sub

    Private Shared Function AllControls(ByVal MyParent As Control) As IEnumerable(Of Control)
        Return MyParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Save Workspace... with a new name: the project the workspace was saved as, as the Projects page lists it.</summary>
    Private Function SaveWorkspace() As Project
        Dim MyName As String = "Plan" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Answering(Sub(f)
                      If Not TypeOf f Is DialogCreateWorkspace Then Return
                      CType(Find(f, "txtItemName"), TextBox).Text = MyName
                      Run(f, "OnButtonOkClick", Nothing, EventArgs.Empty)
                  End Sub, Sub() Run(Workspace, "OnLabelSaveWorkspace", Nothing, EventArgs.Empty))
        Dim MyProjects As TreeView = CType(Member(Member(Member(mvarMain, "DCProjectExplorer"), "ProjectExplorerControl"), "TreeViewControl"), TreeView)
        Return MyProjects.Nodes.Cast(Of TreeNode)().Select(Function(n) TryCast(n.Tag, Project)).Single(Function(p) p IsNot Nothing AndAlso p.ItemName = MyName)
    End Function

    ''' <summary>The Dashboards page emptied, then File > New > Dashboard: the new dashboard's window.</summary>
    Private Function NewWorkspaceDashboard() As FormQueryDashboardSource
        Run(Member(Workspace, "DashBoardGeneratorControl"), "ClearDashBoard")
        Answering(Sub(f)
                      If TypeOf f Is DialogDocumentDirection Then CType(Find(f, "btnVertikalno"), Button).PerformClick()
                  End Sub, Sub() Run(mvarMain, "OnMenuFileNewDashBoard", Nothing, EventArgs.Empty))
        Return mvarMain.DockingManager.Documents.OfType(Of FormQueryDashboardSource)().Last()
    End Function

    ''' <summary>
    ''' The Workspace tree's menu: New Solution on a registered connection, two designers and a
    ''' query added, a designer renamed and one deleted, one saved to the local repository.
    ''' </summary>
    <Fact>
    Public Sub WorkspaceTreeMenu_MakesASolution_AddsRenamesDeletesAndSavesItsItems()
        Dim MyConnection As Connection = NewConnection()
        Press(WorkspaceTree, SelectNode(WorkspaceTree, Workspace.Project))
        Answering(Sub(f)
                      If Not TypeOf f Is DialogPopupSelectConnection Then Return
                      Dim MyList As ListView = CType(Find(f, "ListViewControl"), ListView)
                      Dim MyBounds As Rectangle = MyList.Items.Cast(Of ListViewItem)().Single(Function(i) i.Tag Is MyConnection).Bounds
                      Run(f, "OnListViewControlMouseDown", MyList, New MouseEventArgs(MouseButtons.Left, 1, MyBounds.X + 5, MyBounds.Y + MyBounds.Height \ 2, 0))
                      CType(Find(f, "ButtonOk"), Button).PerformClick()
                  End Sub, Sub() Choose(WorkspaceTree, "MenuNewSolution"))
        Dim MySolution As Solution = Workspace.Project.Solutions.Cast(Of Solution)().Last()
        Assert.Equal(MyConnection.DisplayName, MySolution.DisplayName)

        For Each MyItem As String In {"MenuNewDesignerItem", "MenuNewDesignerItem", "MenuNewEditorItem"}
            Press(WorkspaceTree, SelectNode(WorkspaceTree, MySolution))
            Answering(Sub(f) Return, Sub() Choose(WorkspaceTree, MyItem))
        Next
        Assert.Equal(2, MySolution.QueryDesigners.Count)
        Assert.Equal(1, MySolution.QueryEditors.Count)

        Dim MyDesigner As QueryDesigner = MySolution.QueryDesigners(0)
        Dim MyNode As TreeNode = SelectNode(WorkspaceTree, MyDesigner)
        Press(WorkspaceTree, MyNode)
        Choose(WorkspaceTree, "MenuRename")
        Run(WorkspaceTree, "OnTreeViewAfterLabelEdit", Member(WorkspaceTree, "TreeViewControl"), New NodeLabelEditEventArgs(MyNode, "Monthly"))
        Assert.Equal("Monthly", MyDesigner.ItemName)
        Assert.True(File.Exists(MyDesigner.ItemFile) AndAlso MyDesigner.ItemFile.EndsWith("Monthly.designer-cfg"), MyDesigner.ItemFile)

        Dim MyOther As QueryDesigner = MySolution.QueryDesigners(1)
        Press(WorkspaceTree, SelectNode(WorkspaceTree, MyOther))
        Answering(Sub(f) Return, Sub() Choose(WorkspaceTree, "MenuDelete"), "Yes")
        Assert.Equal(1, MySolution.QueryDesigners.Count)
        Assert.Same(MyDesigner, MySolution.QueryDesigners(0))

        Dim MySaved As String = ""
        Press(WorkspaceTree, SelectNode(WorkspaceTree, MyDesigner))
        Answering(Sub(f)
                      If Not TypeOf f Is DialogExportToLocalRepository Then Return
                      CType(Find(f, "txtItemName"), TextBox).Text = "Monthly" & Guid.NewGuid().ToString("N").Substring(0, 6)
                      ' The first of the local repository's designer folders the dialog lists.
                      Dim MyLocations As ComboBox = CType(Find(f, "cboLocation"), ComboBox)
                      Assert.True(MyLocations.Items.Count > 0, "a local repository folder is listed")
                      MyLocations.SelectedIndex = 0
                      MySaved = CType(f, DialogExportToLocalRepository).ItemFile
                      CType(Find(f, "ButtonOk"), Button).PerformClick()
                  End Sub, Sub() Choose(WorkspaceTree, "MenuSaveAs"))
        Assert.True(File.Exists(MySaved), MySaved)
        Assert.Contains("Designers", MySaved)
        File.Delete(MySaved)
    End Sub

    ''' <summary>
    ''' View Editor on a saved query of the workspace tree, its tab closed, opens it in the MDX
    ''' editor with its text; again, with another tab in front, it brings that same tab forward.
    ''' </summary>
    <Fact>
    Public Sub ViewEditor_OpensTheSavedQuery_AndBringsItsOpenTabToTheFront()
        Const Mdx As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Date].[Year].Members} ON ROWS FROM [Sales]"
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyEditor As QueryEditor = Workspace.Project.Solutions.Cast(Of Solution)().Last().QueryEditors(0)
        MyEditor.MdxCommand = Mdx
        Dim MyTabs As Func(Of FormMDXQuerySource()) = Function() mvarMain.DockingManager.Documents.OfType(Of FormMDXQuerySource)().Where(Function(d) d.Tag Is MyEditor).ToArray()
        MyTabs().Single().CloseContent()
        Assert.Empty(MyTabs())
        For i As Integer = 1 To 2
            CType(Member(mvarMain, "DCStartPage"), FormStartPage).Activate()
            Press(WorkspaceTree, SelectNode(WorkspaceTree, MyEditor))
            Answering(Sub(f) Return, Sub() Choose(WorkspaceTree, "MenuViewItem"))
            Assert.Same(MyTabs().Single(), mvarMain.DockingManager.ActiveDocument)
            Assert.Equal(Mdx, CType(Member(MyTabs().Single(), "MdxQueryEditor"), Control).Text)
        Next
        MyTabs().Single().CloseContent()
    End Sub

    ''' <summary>
    ''' Save Workspace registers the workspace as a project a new client (the next start) lists;
    ''' Clear Workspace, answered No to saving, empties it; File > Open > Workspace registers the
    ''' project file it opens.
    ''' </summary>
    <Fact>
    Public Sub SaveClearAndOpenWorkspace_TheWorkspaceIsListedAtTheNextStart()
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyName As String = "Plan" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Answering(Sub(f)
                      If Not TypeOf f Is DialogCreateWorkspace Then Return
                      CType(Find(f, "txtItemName"), TextBox).Text = MyName
                      Run(f, "OnButtonOkClick", Nothing, EventArgs.Empty)
                  End Sub, Sub() Run(Workspace, "OnLabelSaveWorkspace", Nothing, EventArgs.Empty))
        Dim MyProject As Project = mvarMain.SolutionClient.Projects(MyName)
        Assert.NotNull(MyProject)
        Assert.True(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(mvarMain.ProductEdition).Projects.CheckingExistingItem(MyName))

        Answering(Sub(f) Return, Sub() Run(Workspace, "OnLabelClearWorkspace", Nothing, EventArgs.Empty), "No")
        Assert.Equal(0, Workspace.SolutionCount)

        ' Unregistered, then opened again from its file with File > Open > Workspace.
        Dim MyFile As String = MyProject.ItemFile
        Dim MyError As VirtualErrorInfoBase = Nothing
        Assert.True(mvarMain.SolutionClient.UnRegisterProject(MyProject, MyError))
        Assert.False(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(mvarMain.ProductEdition).Projects.CheckingExistingItem(MyName))
        Answering(Sub(f)
                      Dim MyOpen As Button = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
                      If MyOpen Is Nothing Then Return
                      For Each c As ComboBox In AllControls(f).OfType(Of ComboBox)().Where(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                          c.Text = MyFile
                      Next
                      MyOpen.PerformClick()
                  End Sub, Sub() Run(mvarMain, "OnMenuFileOpenWorkspace", Nothing, EventArgs.Empty))
        Assert.True(New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(mvarMain.ProductEdition).Projects.CheckingExistingItem(MyName))
    End Sub

    ''' <summary>A right press and release on the control panel's node, as its tree hands them on.</summary>
    Private Shared Sub PressPanelNode(ByVal MyExplorer As Object, ByVal MyNode As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)
        CType(MyExplorer, Control).Refresh()
        Application.DoEvents()
        Dim MyBounds As Rectangle = MyNode.DrawBounds
        Dim MyPress As New MouseEventArgs(MouseButtons.Right, 1, MyBounds.X + MyBounds.Width \ 2, MyBounds.Y + MyBounds.Height \ 2, 0)
        Run(MyExplorer, "OnSuperTreeContainerMouseDown", Nothing, MyPress)
        Run(MyExplorer, "OnSuperTreeContainerMouseUp", Nothing, MyPress)
    End Sub

    ''' <summary>
    ''' The control panel's node menu: a connection's node (as New Connection adds it) opens its
    ''' menu on a right click, is renamed with the connection, runs (a workspace solution on it) and
    ''' is deleted; the Green style's "FontSize:8,25" is an 8 point font.
    ''' </summary>
    <Fact>
    Public Sub ControlPanelNodeMenu_RenamesRunsAndDeletesAConnectionNode()
        Dim MyPanel As FormStartPage = CType(Member(mvarMain, "DCStartPage"), FormStartPage)
        ' The control panel in front, as a user sees it to click its nodes.
        MyPanel.Activate()
        Dim MyExplorer As Object = Member(MyPanel, "MainPanel")
        Dim MyConnection As Connection = NewConnection()
        Dim MyGroup As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = CType(Member(MyPanel, "SNDefaultConnection"), Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)
        Run(MyPanel, "InvokeNodePropertyChanged", MyGroup, Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.PropertyEnum.UNDEFINED, MyConnection)
        Dim MyNode As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = MyGroup.SuperLevel.SuperNodes.Cast(Of Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)().Single(Function(n) n.Tag Is MyConnection)
        ' Kept in the panel's file at once (the closing question keeps or undoes it).
        Assert.Contains(MyConnection.DisplayName, File.ReadAllText(CStr(Member(Member(MyPanel, "StartPage"), "mvarFileName"))))

        PressPanelNode(MyExplorer, MyNode)
        Assert.Same(MyNode, Member(MyPanel, "mvarSelectedNode"))
        Dim MyMenu As ContextMenuStrip = CType(Member(MyPanel, "PopupMenu"), ContextMenuStrip)
        Assert.Contains(CType(Member(MyPanel, "MenuConnectToWorkspace"), ToolStripItem), MyMenu.Items.Cast(Of ToolStripItem)())
        MyMenu.Close()

        Dim MyName As String = "EastSide" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Answering(Sub(f)
                      If Not TypeOf f Is DialogRenameItem Then Return
                      AllControls(f).OfType(Of TextBox)().Single(Function(t) t.Text = MyConnection.DisplayName).Text = MyName
                      Run(f, "OnButtonOkClick", Nothing, EventArgs.Empty)
                  End Sub, Sub() CType(Member(MyPanel, "MenuRename"), ToolStripMenuItem).PerformClick())
        Assert.Equal(MyName, MyNode.Caption)
        Assert.Equal(MyName, MyConnection.DisplayName)

        Dim MySolutions As Integer = Workspace.SolutionCount
        PressPanelNode(MyExplorer, MyNode)
        Answering(Sub(f) Return, Sub() CType(Member(MyPanel, "MenuExecuteItem"), ToolStripMenuItem).PerformClick())
        Assert.Equal(MySolutions + 1, Workspace.SolutionCount)
        Assert.Equal(MyName, Workspace.Project.Solutions.Cast(Of Solution)().Last().DisplayName)
        ' Its designer's window closed unsaved, as the program's closing would ask.
        Answering(Sub(f) Return, Sub() Run(mvarMain, "OnMenuWindowsCloseAll", Nothing, EventArgs.Empty), "No")

        PressPanelNode(MyExplorer, MyNode)
        Answering(Sub(f) Return, Sub() CType(Member(MyPanel, "MenuDelete"), ToolStripMenuItem).PerformClick(), "Yes")
        Assert.DoesNotContain(MyNode, MyGroup.SuperLevel.SuperNodes.Cast(Of Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)())
        CType(Member(MyPanel, "PopupMenu"), ContextMenuStrip).Close()
        ' The panel's changes undone, as No to the closing question does.
        Answering(Sub(f) Return, Sub() Run(Member(MyPanel, "StartPage"), "SaveStartPage"), "No")

        Dim MyStyled As New Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode()
        MyStyled.ParseString("FontFamily:Tahoma;FontSize:8,25;")
        Assert.Equal(8.0F, MyStyled.Font.Size)
    End Sub

    ''' <summary>
    ''' Save Workspace while the Dashboards page lists a dashboard: no error, and the saved
    ''' workspace's solution holds a copy of the dashboard's file.
    ''' </summary>
    <Fact>
    Public Sub SaveWorkspace_WithADashboard_CopiesTheDashboardIntoTheWorkspace()
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyForm As FormQueryDashboardSource = NewWorkspaceDashboard()
        Try
            mvarMessages.Clear()
            Dim MyProject As Project = SaveWorkspace()
            Assert.Empty(mvarMessages)
            Dim MyDashBoard As QueryDashBoard = MyProject.Solutions.Cast(Of Solution)().Last().QueryDashboards.Cast(Of QueryDashBoard)().Single()
            Assert.True(File.Exists(MyDashBoard.ItemFile), MyDashBoard.ItemFile)
            Assert.StartsWith(MyProject.ItemLocation.Replace("\"c, "/"c), MyDashBoard.ItemFile.Replace("\"c, "/"c))
        Finally
            Answering(Sub(f) Return, Sub() MyForm.Close(), "No")
        End Try
    End Sub

    ''' <summary>
    ''' Two solutions of one connection (the first's folder takes the display name, the second's
    ''' its item name) and a dashboard listed: Save Workspace copies the dashboard into the second
    ''' solution's folder, where the next start's client reads it.
    ''' </summary>
    <Fact>
    Public Sub SaveWorkspace_TwoSolutionsOfOneConnection_TheNextStartListsTheDashboard()
        Dim MyConnection As Connection = NewConnection()
        For i As Integer = 1 To 2
            Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Next
        Dim MyForm As FormQueryDashboardSource = NewWorkspaceDashboard()
        Try
            Dim MyName As String = SaveWorkspace().ItemName
            Dim MySaved As Solution = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(mvarMain.ProductEdition).Projects(MyName).Solutions.Cast(Of Solution)().Last()
            Assert.NotEqual(MyConnection.DisplayName, MySaved.ItemName)
            Assert.True(File.Exists(MySaved.QueryDashboards.Cast(Of QueryDashBoard)().Single().ItemFile))
        Finally
            Answering(Sub(f) Return, Sub() MyForm.Close(), "No")
        End Try
    End Sub

    ''' <summary>
    ''' A saved workspace holding an empty solution (New Solution, nothing in it) before a solution
    ''' with a query: Load in workspace skips the empty one and loads the others.
    ''' </summary>
    <Fact>
    Public Sub LoadInWorkspace_AProjectWithAnEmptySolution_LoadsItsOtherSolutions()
        Dim MyConnection As Connection = NewConnection()
        Press(WorkspaceTree, SelectNode(WorkspaceTree, Workspace.Project))
        Answering(Sub(f)
                      If Not TypeOf f Is DialogPopupSelectConnection Then Return
                      Dim MyList As ListView = CType(Find(f, "ListViewControl"), ListView)
                      Dim MyBounds As Rectangle = MyList.Items.Cast(Of ListViewItem)().Single(Function(i) i.Tag Is MyConnection).Bounds
                      Run(f, "OnListViewControlMouseDown", MyList, New MouseEventArgs(MouseButtons.Left, 1, MyBounds.X + 5, MyBounds.Y + MyBounds.Height \ 2, 0))
                      CType(Find(f, "ButtonOk"), Button).PerformClick()
                  End Sub, Sub() Choose(WorkspaceTree, "MenuNewSolution"))
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        ' A dashboard listed makes Save Workspace keep the empty solution too.
        Dim MyForm As FormQueryDashboardSource = NewWorkspaceDashboard()
        Dim MyProject As Project = SaveWorkspace()
        Answering(Sub(f) Return, Sub() MyForm.Close(), "No")
        Dim MyFilled As List(Of Solution) = MyProject.Solutions.Cast(Of Solution)().Where(Function(s) s.QueryDesigners.Count + s.QueryEditors.Count + s.QueryDashboards.Count > 0).ToList()
        Assert.True(MyFilled.Count < MyProject.Solutions.Count, "an empty solution is saved")
        Answering(Sub(f) Return, Sub() Run(Workspace, "OnLabelClearWorkspace", Nothing, EventArgs.Empty), "No")

        Dim MyProjects As ObjectExplorer = CType(Member(Member(mvarMain, "DCProjectExplorer"), "ProjectExplorerControl"), ObjectExplorer)
        Press(MyProjects, SelectNode(MyProjects, MyProject))
        Answering(Sub(f) Return, Sub() Choose(MyProjects, "MenuLoadItem"))
        Assert.Equal(MyFilled.Select(Function(s) s.ItemName), Workspace.Project.Solutions.Cast(Of Solution)().Where(Function(s) Not s.IsDynamicDocumentSolution).Select(Function(s) s.DisplayName))
    End Sub

    ''' <summary>
    ''' The last session's workspace (a solution with two designers and a query, no Save
    ''' Workspace): the next start's client registers it from the workspace folder, as the start
    ''' does, as a new project CPRec... that holds the solution with its items.
    ''' </summary>
    <Fact>
    Public Sub LastWorkspace_RegisteredAtTheNextStart_HoldsItsSolution()
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MySolution As Solution = Workspace.Project.Solutions.Cast(Of Solution)().Last()
        For i As Integer = 1 To 2
            Press(WorkspaceTree, SelectNode(WorkspaceTree, MySolution))
            Answering(Sub(f) Return, Sub() Choose(WorkspaceTree, "MenuNewDesignerItem"))
        Next

        Dim MyNextStart As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(mvarMain.ProductEdition)
        mvarMessages.Clear()
        Answering(Sub(f) Return, Sub() Assert.True(MyNextStart.RegisterLastWorkspace(Workspace.Project.ItemLocation)))
        Assert.Empty(mvarMessages)
        Dim MyName As String = MyNextStart.Projects.Cast(Of Project)().Last().ItemName
        Assert.StartsWith("CPRec", MyName)
        Dim MyRecovered As Solution = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client(mvarMain.ProductEdition).Projects(MyName).Solutions.Cast(Of Solution)().Single(Function(s) s.ItemName = MySolution.ItemName)
        Assert.Equal(2, MyRecovered.QueryDesigners.Count)
        Assert.Equal(1, MyRecovered.QueryEditors.Count)
    End Sub

    ''' <summary>
    ''' A query parameter: New Parameter on a query of the workspace tree opens the parameter dialog,
    ''' which refuses an empty name; the parameter defined on the query's category member gets its
    ''' node, and run from it with two values the query shows each value's numbers.
    ''' </summary>
    <Fact>
    Public Sub QueryParameter_CreatedFromTheTree_RunsTheQueryWithEachValue()
        Const Mdx As String = "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].&[Bikes]} ON ROWS FROM [Sales]"
        Const Fragment As String = "[Product].[Product].[Category].&[Bikes]"
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyEditor As QueryEditor = Workspace.Project.Solutions.Cast(Of Solution)().Last().QueryEditors(0)
        ' As the MDX editor leaves it.
        MyEditor.MdxCommand = Mdx
        SelectNode(WorkspaceTree, MyEditor)

        Dim MyEmptyNameRefused As Boolean = False
        Answering(Sub(f)
                      If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCreateQueryParameter Then Return
                      Dim MyOk As Button = CType(Find(f, "ButtonOk"), Button)
                      If CType(Find(f, "txtParameterName"), TextBox).Text = "" Then
                          Find(f, "tabMain").SelectedTabPage = Find(f, "tpMdxCommand")
                          Find(f, "txtMdxCommand").Select(Mdx.IndexOf(Fragment), Fragment.Length)
                          CType(Find(f, "cmdSelect"), Button).PerformClick()
                          MyEmptyNameRefused = Not MyOk.Enabled
                          CType(Find(f, "txtParameterName"), TextBox).Text = "Category"
                      End If
                      MyOk.PerformClick()
                  End Sub, Sub() CType(Member(WorkspaceTree, "MenuNewQueryParameter"), ToolStripMenuItem).PerformClick())

        Assert.True(MyEmptyNameRefused)
        Dim MyParameter As QueryParameter = MyEditor.QueryParameters.Cast(Of QueryParameter)().Single()
        Assert.Equal("Category", MyParameter.MdxParameterName)
        Dim MyNode As TreeNode = SelectNode(WorkspaceTree, MyParameter)
        Assert.Same(MyParameter, MyNode.Tag)

        ' Each run: the select dialog takes a child of Bikes as its Change (the members picker)
        ' leaves it, substitutes it in the query, and the query runs with it.
        For Each MyChoice As String In {"Mountain Bike", "Road Bike"}
            Answering(Sub(f)
                          If Not TypeOf f Is GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectQueryParameter Then Return
                          MyParameter.MdxParameterCurrentValue = "[Product].[Product].[Product].&[" & MyChoice & "]"
                          Run(f, "InitialiseCurrentMdx")
                          CType(Find(f, "ButtonOk"), Button).PerformClick()
                      End Sub, Sub() CType(Member(WorkspaceTree, "MenuExecuteItem"), ToolStripMenuItem).PerformClick())
            Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = ResultGrid(MyParameter)
            Assert.NotNull(MyGrid)
            Dim MyExpected As Microsoft.AnalysisServices.AdomdClient.CellSet = mvarServer.SalesCube.ExecuteCellSet(Mdx.Replace(Fragment, "[Product].[Product].[Product].&[" & MyChoice & "]"))
            Assert.EndsWith(MyChoice, MyGrid(1, 0)?.ToString())
            Assert.Equal(MyExpected.Cells(0, 0).FormattedValue, MyGrid(1, 1)?.ToString())
        Next
    End Sub

    ''' <summary>
    ''' A remote repository on a folder (server / database / cube / its list of files) added as Add
    ''' Repository... adds the folder picked; its query's Run loads it into the workspace and shows
    ''' the stand-in's numbers.
    ''' </summary>
    <Fact>
    Public Sub RemoteRepository_OnAFolder_RunsItsQuery()
        Const Mdx As String = "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]"
        Dim MyRoot As String = Path.Combine(Path.GetTempPath(), "Remote" & Guid.NewGuid().ToString("N").Substring(0, 6))
        Dim MyFolder As String = Directory.CreateDirectory(Path.Combine(MyRoot, "StandIn", "Sales", "Sales", "CydalioOlapQueries")).FullName
        ' Its result window draws on the shown main window.
        mvarMain.Show()
        ' A workspace query on the stand-in, its file put in the repository's queries folder.
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyQuery As QueryEditor = Workspace.Project.Solutions.Cast(Of Solution)().Last().QueryEditors(0)
        MyQuery.MdxCommand = Mdx
        File.Copy(MyQuery.ItemFile, Path.Combine(MyFolder, "Monthly.editor-cfg"))
        File.WriteAllText(Path.Combine(MyFolder, "Manager4FileList.xml"), "<?xml version=""1.0"" encoding=""utf-8""?><root><files><file filename=""Monthly.editor-cfg"" displayName=""Monthly""><permissions><groups /><users /></permissions></file></files></root>")
        Dim MyExplorer As Object = Member(Member(mvarMain, "DCProjectExplorer"), "tvRFRepository")
        Try
            Answering(Sub(f) Return, Sub() Run(MyExplorer, "AddRepository", MyRoot))
            Dim MyTree As TreeView = CType(Member(MyExplorer, "TreeViewControl"), TreeView)
            Dim MyRepository As TreeNode = MyTree.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = MyRoot)
            ' Each level opened as the tree hands a click on its expander to the explorer.
            Dim MyFiles As Func(Of TreeNode, IEnumerable(Of TreeNode)) = Nothing
            MyFiles = Function(n)
                          If n.Nodes.Count > 0 Then Run(MyExplorer, "OnTreeViewBeforeExpand", MyTree, New TreeViewCancelEventArgs(n, False, TreeViewAction.Expand))
                          Return {n}.Concat(n.Nodes.Cast(Of TreeNode)().ToList().SelectMany(Function(c) MyFiles(c)))
                      End Function
            ' A press on the queries folder lists its files.
            Dim MyFolderNode As TreeNode = MyFiles(MyRepository).ToList().Single(Function(n) TypeOf n.Tag Is GarroTix.Compatibility.RepositoryFolder)
            Press(MyExplorer, MyFolderNode, MouseButtons.Left)
            Dim MyFileNode As TreeNode = MyFolderNode.Nodes.Cast(Of TreeNode)().Single(Function(n) TypeOf n.Tag Is GarroTix.Compatibility.RepositoryFile)
            MyTree.SelectedNode = MyFileNode
            Press(MyExplorer, MyFileNode)
            Answering(Sub(f) Return, Sub() Choose(MyExplorer, "MenuExecuteItem"))
            Dim MyEditor As QueryEditor = Workspace.Project.Solutions.Cast(Of Solution)().Last().QueryEditors(0)
            Assert.Equal(Mdx, MyEditor.MdxCommand)
            Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = ResultGrid(MyEditor)
            Assert.True(MyGrid IsNot Nothing, "the query's table")
            Dim MyExpected As Microsoft.AnalysisServices.AdomdClient.CellSet = mvarServer.SalesCube.ExecuteCellSet(Mdx)
            Assert.Equal(MyExpected.Cells.Cast(Of Microsoft.AnalysisServices.AdomdClient.Cell)().Select(Function(c) c.FormattedValue), Enumerable.Range(1, MyGrid.Rows.Count - 1).Select(Function(r) MyGrid(r, 1)?.ToString()))
        Finally
            Directory.Delete(MyRoot, True)
        End Try
    End Sub

    ''' <summary>
    ''' The local repository's menu on a file (as Save As adds it): Browse hands the file's folder to
    ''' the desktop's opener (Open With is hidden in this edition, as the first commit's rules hide it).
    ''' </summary>
    <Fact>
    Public Sub LocalRepository_FileMenu_BrowsesItsFolder()
        Dim MyExplorer As Object = Member(Member(mvarMain, "DCProjectExplorer"), "LFRepostioryExplorer")
        Dim MyTree As TreeView = CType(Member(MyExplorer, "TreeViewControl"), TreeView)
        Dim MyRepository As LocalRepository = MyTree.Nodes.Cast(Of TreeNode)().Select(Function(n) TryCast(n.Tag, LocalRepository)).First(Function(r) r IsNot Nothing)
        Dim MyFolder As String = MyRepository.LocalRepositoryFolders.Cast(Of LocalRepositoryFolder)().Single(Function(f) f.FolderType = LocalRepositoryFileEnum.Designers).DisplayLocation.Replace("\"c, "/"c)
        Dim MyFile As String = Path.Combine(MyFolder, "Browse" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".designer-cfg")
        File.WriteAllText(MyFile, "<QueryDesigner />")
        ' The desktop's opener: a script that notes what it was handed.
        Dim MyBin As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "Opener" & Guid.NewGuid().ToString("N").Substring(0, 6))).FullName
        Dim MyOpened As String = Path.Combine(MyBin, "opened.txt")
        File.WriteAllText(Path.Combine(MyBin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & MyOpened & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(MyBin, "xdg-open")).WaitForExit()
        Dim MyPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", MyBin & ":" & MyPath)
        Try
            ' The designers' folder opened as the tree hands a click on its expander to the explorer.
            Dim MyFolderNode As TreeNode = MyTree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Tag Is MyRepository.LocalRepositoryFolders.Cast(Of LocalRepositoryFolder)().Single(Function(f) f.FolderType = LocalRepositoryFileEnum.Designers))
            Run(MyExplorer, "OnTreeViewBeforeExpand", MyTree, New TreeViewCancelEventArgs(MyFolderNode, False, TreeViewAction.Expand))
            Dim MyNode As TreeNode = MyFolderNode.Nodes.Cast(Of TreeNode)().Single(Function(n) TypeOf n.Tag Is LocalRepositoryFile AndAlso CType(n.Tag, LocalRepositoryFile).DisplayFile.Replace("\"c, "/"c) = MyFile.Replace("\"c, "/"c))
            Press(MyExplorer, MyNode)
            Answering(Sub(f) Return, Sub() Choose(MyExplorer, "MenuBrowse"))
            Dim MyWait As Stopwatch = Stopwatch.StartNew()
            While Not File.Exists(MyOpened) AndAlso MyWait.Elapsed.TotalSeconds < 10
                Threading.Thread.Sleep(50)
            End While
            Threading.Thread.Sleep(100)
            Assert.Empty(mvarMessages)
            Assert.Equal(MyFolder.TrimEnd("/"c), File.ReadAllText(MyOpened).Trim().TrimEnd("/"c))
        Finally
            Environment.SetEnvironmentVariable("PATH", MyPath)
            Directory.Delete(MyBin, True)
            File.Delete(MyFile)
        End Try
    End Sub
    ''' <summary>
    ''' Clear Workspace closes the workspace's designer, and the Cube Explorer and Member Data panes
    ''' its menu state no longer enables are hidden, not left showing empty.
    ''' </summary>
    <Fact>
    Public Sub ClearWorkspace_HidesTheClosedDesignersPanes()
        Dim MyConnection As Connection = NewConnection()
        Answering(Sub(f) Return, Sub() Assert.True(CBool(Run(Workspace, "ConnectToWorkspace", MyConnection, True, False))))
        Dim MyCubeExplorer As GarroTix.DockingManager.DockContent = CType(Member(mvarMain, "DCCubeExplorer"), GarroTix.DockingManager.DockContent)
        Dim MyMemberData As GarroTix.DockingManager.DockContent = CType(Member(mvarMain, "DCDesignerDataSource"), GarroTix.DockingManager.DockContent)
        Assert.False(MyCubeExplorer.IsHidden)
        Answering(Sub(f) Return, Sub() Run(Workspace, "OnLabelClearWorkspace", Nothing, EventArgs.Empty), "No")
        Assert.Equal(0, Workspace.SolutionCount)
        Assert.True(MyCubeExplorer.IsHidden)
        Assert.True(MyMemberData.IsHidden)
    End Sub
    ''' <summary>
    ''' Import... on the designers' folder of the local repository, choosing a file that already
    ''' lies in that folder and answering Yes to replacing it: the file is still there, unchanged.
    ''' </summary>
    <Fact>
    Public Sub LocalRepository_ImportOfAFileFromItsOwnFolder_KeepsTheFile()
        Dim MyExplorer As Object = Member(Member(mvarMain, "DCProjectExplorer"), "LFRepostioryExplorer")
        Dim MyTree As TreeView = CType(Member(MyExplorer, "TreeViewControl"), TreeView)
        Dim MyRepository As LocalRepository = MyTree.Nodes.Cast(Of TreeNode)().Select(Function(n) TryCast(n.Tag, LocalRepository)).First(Function(r) r IsNot Nothing)
        Dim MyDesigners As LocalRepositoryFolder = MyRepository.LocalRepositoryFolders.Cast(Of LocalRepositoryFolder)().Single(Function(f) f.FolderType = LocalRepositoryFileEnum.Designers)
        Dim MyFile As String = Path.Combine(MyDesigners.DisplayLocation.Replace("\"c, "/"c), "Import" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".designer-cfg")
        File.WriteAllText(MyFile, "<QueryDesigner />")
        Try
            Press(MyExplorer, MyTree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Tag Is MyDesigners))
            ' The file dialog answered as a user answers it: the file's path typed, then Open.
            Answering(Sub(f)
                          Dim MyDialog As Object = Member(f, "owner")
                          CType(Member(MyDialog, "fileNameComboBox"), ComboBox).Text = MyFile
                          CType(Member(MyDialog, "openSaveButton"), Button).PerformClick()
                      End Sub, Sub() Choose(MyExplorer, "MenuImport"))
            Assert.True(File.Exists(MyFile))
            Assert.Equal("<QueryDesigner />", File.ReadAllText(MyFile))
        Finally
            File.Delete(MyFile)
        End Try
    End Sub

    ''' <summary>
    ''' Of two nodes of one connection (Copy, Paste), Delete on the second removes that node and
    ''' keeps the first.
    ''' </summary>
    <Fact>
    Public Sub ControlPanelDelete_RemovesThePressedCopyOfAConnectionNode()
        Dim MyPanel As FormStartPage = CType(Member(mvarMain, "DCStartPage"), FormStartPage)
        MyPanel.Activate()
        Dim MyExplorer As Object = Member(MyPanel, "MainPanel")
        Dim MyConnection As Connection = NewConnection()
        Dim MyGroup As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = CType(Member(MyPanel, "SNDefaultConnection"), Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)
        Run(MyPanel, "InvokeNodePropertyChanged", MyGroup, Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.PropertyEnum.UNDEFINED, MyConnection)
        Dim MyNodes As Func(Of List(Of Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)) = Function() MyGroup.SuperLevel.SuperNodes.Cast(Of Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode)().Where(Function(n) n.Tag Is MyConnection).ToList()
        Dim MyFirst As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = MyNodes().Single()
        PressPanelNode(MyExplorer, MyFirst)
        CType(Member(MyPanel, "MenuCopy"), ToolStripMenuItem).PerformClick()
        CType(Member(MyPanel, "MenuPaste"), ToolStripMenuItem).PerformClick()
        CType(Member(MyPanel, "PopupMenu"), ContextMenuStrip).Close()
        Dim MySecond As Cydalio.SuperLibrary.Controls.DimensionTree.SuperNode = MyNodes().Single(Function(n) n IsNot MyFirst)

        PressPanelNode(MyExplorer, MySecond)
        Answering(Sub(f) Return, Sub() CType(Member(MyPanel, "MenuDelete"), ToolStripMenuItem).PerformClick(), "Yes")
        CType(Member(MyPanel, "PopupMenu"), ContextMenuStrip).Close()
        Assert.Same(MyFirst, MyNodes().Single())
    End Sub

    ''' <summary>
    ''' Move to Local Repository of a dashboard file that already stands in the repository's
    ''' dashboard folder: the replace of that same item confirmed, the file keeps its content.
    ''' </summary>
    <Fact>
    Public Sub MoveToLocalRepository_OfTheRepositorysOwnDashboard_KeepsItsFile()
        Dim MyFile As New FileInfo(Path.Combine(mvarMain.CPConfiguration.DashBoardDirectory.Replace("\", "/"), "Own" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".dashboard-cfg"))
        File.WriteAllText(MyFile.FullName, "<QueryDashBoard name=""Own"" />")
        Dim MyTarget As String = ""
        Try
            Answering(Sub(f)
                          If Not TypeOf f Is DialogExportToLocalRepository OrElse MyTarget <> "" Then Return
                          MyTarget = CType(f, DialogExportToLocalRepository).ItemFile
                          ' Pressed after this tick, so the timer answers the box that OK opens.
                          f.BeginInvoke(Sub() CType(Find(f, "ButtonOk"), Button).PerformClick())
                      End Sub, Sub() Run(mvarMain, "MoveDashboardToLocalRepository", MyFile, ""), "Yes")
            Assert.Equal(MyFile.FullName, Path.GetFullPath(MyTarget.Replace("\", "/")))
            Assert.Equal("<QueryDashBoard name=""Own"" />", File.ReadAllText(MyFile.FullName))
        Finally
            MyFile.Delete()
        End Try
    End Sub
End Class
