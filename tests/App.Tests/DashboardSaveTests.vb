Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' A dashboard made as a user makes one: File > New > Dashboard, two workspace queries dropped on
''' its panels, saved (registered), closed and opened again with File > Open > Dashboard's import.
''' </summary>
<Collection("Program")>
Public Class DashboardSaveTests
    Implements IClassFixture(Of OlapServerFixture)

    Private ReadOnly mvarMain As FormMain
    Private ReadOnly mvarServer As OlapServerFixture

    Public Sub New(ByVal program As ProgramFixture, ByVal server As OlapServerFixture)
        mvarMain = program.MainWindow
        mvarServer = server
    End Sub

    Private Shared Function Find(ByVal MyForm As Control, ByVal MyName As String) As Object
        Return MyForm.Controls.Find(MyName, True).Single()
    End Function

    ''' <summary>Runs work while a timer gives each visible window but the main one to answer; the password dialog gets "p".</summary>
    Private Sub Answering(ByVal answer As System.Action(Of Form), ByVal work As System.Action)
        Dim MyTimer As New Timer With {.Interval = 200}
        AddHandler MyTimer.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot mvarMain).ToList()
                                         If TypeOf f Is DialogPassword Then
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

    ''' <summary>A workspace query on the stand-in with this MDX, in a solution of its own.</summary>
    Private Function NewQuery(ByVal MyWorkspace As DockContentWorkspaceExplorer, ByVal MyMdx As String) As QueryEditor
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyConnection As New Connection(mvarMain.SolutionClient.InteropAdomdServerClient, "Sales " & Guid.NewGuid().ToString("N").Substring(0, 8), "", mvarServer.SalesConnection.ServerName, "", "Sales", "Sales", Date.Now, "u")
        Assert.True(mvarMain.SolutionClient.InteropAdomdServerClient.RegisterConnection(MyConnection, MyError))
        Answering(Sub(f) Return, Sub() Assert.True(CBool(WorkspaceTests.Run(MyWorkspace, "ConnectToWorkspace", MyConnection, False, True))))
        Dim MyEditor As QueryEditor = MyWorkspace.Project.Solutions.Cast(Of Solution)().Last().QueryEditors(0)
        MyEditor.MdxCommand = MyMdx
        Return MyEditor
    End Function

    ''' <summary>Each panel's table, once every panel shows rows.</summary>
    Private Function PanelGrids(ByVal MyForm As FormQueryDashboardSource) As C1.Win.C1FlexGrid.C1FlexGrid()
        Dim MyWait As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Dim MyGrids As C1.Win.C1FlexGrid.C1FlexGrid() = Sources(MyForm).Select(Function(d) d.CubePlayerResultsTableSource.GridQueryResults).ToArray()
            If MyGrids.All(Function(g) g.Rows.Count > 1) Then Return MyGrids
            Threading.Thread.Sleep(20)
        Loop While MyWait.Elapsed.TotalSeconds < 20
        Return Nothing
    End Function

    Private Shared Function Panels(ByVal MyForm As FormQueryDashboardSource) As GarroTix.Controls.SmartPanel.SmartPanel()
        Dim MyGroups As GarroTix.Controls.SmartPanel.SmartPanelGrouper = CType(WorkspaceTests.Member(MyForm, "MainPanelGroup"), GarroTix.Controls.SmartPanel.SmartPanelGrouper)
        Return MyGroups.SmartPanelGroups.Cast(Of GarroTix.Controls.SmartPanel.SmartPanelViewer)().SelectMany(Function(v) v.SmartPanels.Cast(Of GarroTix.Controls.SmartPanel.SmartPanel)()).ToArray()
    End Function

    ''' <summary>Each panel's data source.</summary>
    Private Shared Function Sources(ByVal MyForm As FormQueryDashboardSource) As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource()
        Return Panels(MyForm).Select(Function(p) CType(p.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)).ToArray()
    End Function

    ''' <summary>The cells of the query on the stand-in, as the tables show them.</summary>
    Private Function Cells(ByVal MyMdx As String) As String()
        Return mvarServer.SalesCube.ExecuteCellSet(MyMdx).Cells.Cast(Of Microsoft.AnalysisServices.AdomdClient.Cell)().Select(Function(c) c.FormattedValue).ToArray()
    End Function

    ''' <summary>A table's first column of values, under its header row.</summary>
    Private Shared Function FirstColumn(ByVal MyGrid As C1.Win.C1FlexGrid.C1FlexGrid) As String()
        Return Enumerable.Range(1, MyGrid.Rows.Count - 1).Select(Function(r) MyGrid(r, 1)?.ToString()).ToArray()
    End Function

    ''' <summary>Where the second panel stands from the first: (1, 0) beside it, (0, 1) below it.</summary>
    Private Shared Function Placement(ByVal MyFirst As Control, ByVal MySecond As Control) As Drawing.Point
        ' From the windows' own bounds: the panels' handles may not be made yet.
        Dim MyAt = Function(c As Control)
                       Dim MyPoint As Drawing.Point = Drawing.Point.Empty
                       Do While c IsNot Nothing
                           MyPoint.Offset(c.Location)
                           c = c.Parent
                       Loop
                       Return MyPoint
                   End Function
        Return New Drawing.Point(Math.Sign(MyAt(MySecond).X - MyAt(MyFirst).X), Math.Sign(MyAt(MySecond).Y - MyAt(MyFirst).Y))
    End Function

    ''' <summary>File > New > Dashboard, with a workspace query of each MDX dropped on its panel.</summary>
    Private Function NewDashboard(ByVal MyMdx As String()) As FormQueryDashboardSource
        Dim MyWorkspace As DockContentWorkspaceExplorer = CType(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer)
        Dim MyQueries As QueryEditor() = MyMdx.Select(Function(m) NewQuery(MyWorkspace, m)).ToArray()

        ' File > New > Dashboard: the direction dialog, then a dashboard of two empty panels.
        Answering(Sub(f)
                      If TypeOf f Is DialogDocumentDirection Then CType(Find(f, "btnVertikalno"), Button).PerformClick()
                  End Sub, Sub() WorkspaceTests.Run(mvarMain, "OnMenuFileNewDashBoard", Nothing, EventArgs.Empty))
        Dim MyForm As FormQueryDashboardSource = mvarMain.DockingManager.Documents.OfType(Of FormQueryDashboardSource)().Last()
        Assert.Equal(2, Panels(MyForm).Length)

        For i As Integer = 0 To 1
            Drop(MyForm, Panels(MyForm)(i), MyQueries(i))
        Next
        Return MyForm
    End Function

    ''' <summary>The query dropped on the panel, as the workspace tree drags it.</summary>
    Private Sub Drop(ByVal MyForm As FormQueryDashboardSource, ByVal MyPanel As GarroTix.Controls.SmartPanel.SmartPanel, ByVal MyQuery As QueryEditor)
        Dim MyData As New DataObject()
        MyData.SetData(GetType(QueryEditor), MyQuery)
        Dim MyDrag As New DragEventArgs(MyData, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        Answering(Sub(f) Return, Sub()
                                     WorkspaceTests.Run(MyForm, "OnSmartDragOver", MyPanel, MyDrag)
                                     WorkspaceTests.Run(MyForm, "OnSmartDragDrop", MyPanel, MyDrag)
                                 End Sub)
    End Sub

    ''' <summary>Saved as a registered dashboard, closed with File > Close, and opened again from its file.</summary>
    Private Function SavedClosedAndOpened(ByVal MyForm As FormQueryDashboardSource) As FormQueryDashboardSource
        Dim MyName As String = "Board" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Answering(Sub(f)
                      If Not TypeOf f Is DialogCreateFile Then Return
                      CType(Find(f, "txtItemName"), TextBox).Text = MyName
                      ' As a click sets it (Mono's Checked raises no CheckStateChanged).
                      CType(Find(f, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                      CType(Find(f, "ButtonOk"), Button).PerformClick()
                  End Sub, Sub() Assert.True(MyForm.Save(GarroTix.Utility.Management.DocumentType.MDox)))
        Dim MyFile As New FileInfo(Path.Combine(mvarMain.SolutionClient.DashBoardDirectory, MyName & ".dashboard-cfg"))
        Assert.True(MyFile.Exists)
        ' Element vertical, under the direction's first name (Mono's ToString may give another).
        Assert.Contains("Direction=""Horizontal""", File.ReadAllText(MyFile.FullName))
        Assert.True(mvarMain.SolutionClient.QueryDashBoards.Item(MyName) IsNot Nothing, "registered")
        ' File > Close on its window.
        MyForm.Activate()
        WorkspaceTests.Run(mvarMain, "OnMenuFileClose", Nothing, EventArgs.Empty)
        Assert.DoesNotContain(MyForm, mvarMain.DockingManager.Documents.OfType(Of FormQueryDashboardSource)())

        Dim MyRegistered As DockContentRegisteredObjects = CType(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), DockContentRegisteredObjects)
        Answering(Sub(f) Return, Sub() WorkspaceTests.Run(WorkspaceTests.Member(MyRegistered, "DashBoardExplorerControl"), "AddExistingDashBoard", MyFile))
        Dim MyOpened As FormQueryDashboardSource = mvarMain.DockingManager.Documents.OfType(Of FormQueryDashboardSource)().Last()
        Assert.NotSame(MyForm, MyOpened)
        Return MyOpened
    End Function

    <Fact>
    Public Sub NewDashboard_WithTwoQueries_IsSavedClosedAndOpenedAgain()
        Dim MyMdx As String() = {"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                 "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].&[Bikes]} ON ROWS FROM [Sales]"}
        Dim MyForm As FormQueryDashboardSource = NewDashboard(MyMdx)
        Dim MyExpected As String()() = MyMdx.Select(Function(m) Cells(m)).ToArray()
        Dim MyGrids As C1.Win.C1FlexGrid.C1FlexGrid() = PanelGrids(MyForm)
        Assert.True(MyGrids IsNot Nothing, "the dropped queries' tables")
        For i As Integer = 0 To 1
            Assert.Equal(MyExpected(i), FirstColumn(MyGrids(i)))
        Next

        Dim MyOpened As FormQueryDashboardSource = SavedClosedAndOpened(MyForm)
        MyGrids = PanelGrids(MyOpened)
        Assert.True(MyGrids IsNot Nothing, "the opened dashboard's tables")
        For i As Integer = 0 To 1
            Assert.Equal(MyExpected(i), FirstColumn(MyGrids(i)))
        Next
        MyOpened.Close()
    End Sub

    ''' <summary>A saved dashboard's file with its extension in other letters, given as on the command line, opens in the program (it went to the shell).</summary>
    <Fact>
    Public Sub DashboardFile_WithTheExtensionInOtherLetters_OpensInTheProgram()
        Dim MyMdx As String() = {"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                 "SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].&[Bikes]} ON ROWS FROM [Sales]"}
        SavedClosedAndOpened(NewDashboard(MyMdx)).Close()
        Dim MySaved As FileInfo = New DirectoryInfo(mvarMain.SolutionClient.DashBoardDirectory).GetFiles("*.dashboard-cfg").OrderBy(Function(f) f.LastWriteTimeUtc).Last()
        Dim MyFile As String = Path.Combine(Path.GetTempPath(), "Board " & Guid.NewGuid().ToString("N").Substring(0, 6) & ".Dashboard-cfg")
        MySaved.CopyTo(MyFile)
        Dim MyBefore As Form() = mvarMain.DockingManager.Documents.OfType(Of FormQueryDashboardSource)().ToArray()
        Answering(Sub(f)
                      If f.GetType().Name.Contains("MessageBox") Then f.Close()
                  End Sub, Sub() WorkspaceTests.Run(mvarMain, "ExternalCall", CObj(New String() {MyFile})))
        Dim MyOpened As FormQueryDashboardSource = Assert.Single(mvarMain.DockingManager.Documents.OfType(Of FormQueryDashboardSource)().Except(MyBefore))
        Dim MyGrids As C1.Win.C1FlexGrid.C1FlexGrid() = PanelGrids(MyOpened)
        Assert.True(MyGrids IsNot Nothing, "the opened dashboard's tables")
        Assert.Equal(Cells(MyMdx(0)), FirstColumn(MyGrids(0)))
        MyOpened.Close()
        File.Delete(MyFile)
    End Sub

    <Fact>
    Public Sub StaticAllPanels_GivesEachReportItsOwnPanelsQuery()
        Dim MyMdx As String() = {"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                 "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"}
        Dim MyForm As FormQueryDashboardSource = NewDashboard(MyMdx)
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the dropped queries' tables")
        Dim MyItems As ListView.ListViewItemCollection = CType(WorkspaceTests.Member(WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection)
        MyItems.Clear()
        ' Document Generator > Static > All Panels: a report a panel, each with its panel's query and rows.
        MyForm.Activate()
        WorkspaceTests.Run(mvarMain, "OnMenuAddPanelstoStaticGenerator", Nothing, EventArgs.Empty)
        Dim MyPanels As QueryStaticReportPanel() = MyItems.Cast(Of ListViewItem)().Select(Function(i) CType(i.Tag, QueryStaticReport).QueryStaticReportGroups(0).QueryStaticReportPanels(0)).ToArray()
        Assert.Equal(MyMdx, MyPanels.Select(Function(p) p.MdxCommand))
        Assert.Equal({3, 4}, MyPanels.Select(Function(p) p.RowCount))
        MyForm.Close()
    End Sub

    <Fact>
    Public Sub GraphPanels_TakeTheRibbonsGraphType_GiveTheirReportsTheirGraph_AndReopenDrawn()
        Dim MyMdx As String() = {"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                 "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"}
        Dim MyForm As FormQueryDashboardSource = NewDashboard(MyMdx)
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the dropped queries' tables")
        Dim Charts As Func(Of FormQueryDashboardSource, C1.Win.C1Chart.ChartGroup()) = Function(f) Sources(f).Select(Function(d) d.CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0)).ToArray()

        ' Display 2D Graph > Apply to all panels, the first panel current: the ribbon's graph types are
        ' on, and Area changes that panel's graph only.
        MyForm.AllPanels_Graph(True)
        WorkspaceTests.Run(MyForm, "OnQueryDocumentDataSource", Sources(MyForm)(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Header, 0, Nothing)
        MyForm.Activate()
        WorkspaceTests.Run(mvarMain, "InitialiseMenuState")
        Assert.True(CType(WorkspaceTests.Member(mvarMain, "ToolButtonGraphBar"), C1.Win.C1Ribbon.RibbonButton).Enabled)
        ' The generators' captions name the active panel once.
        Assert.Equal("Main menu document add to document generator(Active panel)", CType(WorkspaceTests.Member(mvarMain, "MenuAddtoDocumentGenerator"), C1.Win.C1Ribbon.RibbonButton).Text)
        WorkspaceTests.Run(mvarMain, "OnMenuGraphTypeArea", Nothing, EventArgs.Empty)
        Assert.Equal({"Area", "Bar"}, Charts(MyForm).Select(Function(g) g.ChartType.ToString()).ToArray())

        ' Document Generator > Static > All Panels: each report shows its panel's graph.
        Dim MyItems As ListView.ListViewItemCollection = CType(WorkspaceTests.Member(WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), "StaticReportGeneratorControl"), "DataItems"), ListView.ListViewItemCollection)
        MyItems.Clear()
        WorkspaceTests.Run(mvarMain, "OnMenuAddPanelstoStaticGenerator", Nothing, EventArgs.Empty)
        Assert.Equal({True, True}, MyItems.Cast(Of ListViewItem)().Select(Function(i) CType(i.Tag, QueryStaticReport).QueryStaticReportGroups(0).QueryStaticReportPanels(0).Show2DGraph))

        ' Saved, closed and opened again: each panel draws its graph in its type, with its numbers.
        Dim MyOpened As FormQueryDashboardSource = SavedClosedAndOpened(MyForm)
        ResultsWindowTests.WaitUntil(Function() Charts(MyOpened).All(Function(g) g.ChartData.SeriesList.Count > 0))
        Assert.Equal({"Area", "Bar"}, Charts(MyOpened).Select(Function(g) g.ChartType.ToString()).ToArray())
        Assert.Equal({"863600|26450|15445", "221655|227470|227145|229225"}, Charts(MyOpened).Select(Function(g) String.Join("|", g.ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().Select(Function(c) CDbl(c.Y(0))))))
        MyOpened.Close()
    End Sub

    ''' <summary>
    ''' A click on a panel makes it current and the ribbon follows its view at once: the graph types
    ''' are on for the graph panel (Area changes it only) and greyed for the table panel.
    ''' </summary>
    <Fact>
    Public Sub PanelClicked_TheRibbonsGraphTypesFollowItsView()
        Dim MyForm As FormQueryDashboardSource = NewDashboard({"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                                               "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"})
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the dropped queries' tables")
        Dim MySources As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource() = Sources(MyForm)
        Dim Bar As C1.Win.C1Ribbon.RibbonButton = CType(WorkspaceTests.Member(mvarMain, "ToolButtonGraphBar"), C1.Win.C1Ribbon.RibbonButton)
        MyForm.Activate()
        ' The second panel clicked and shown as its graph, then each panel clicked in turn.
        MySources(1).OnPanelChanged(True)
        MyForm.OnMenuGraph(Nothing, EventArgs.Empty)
        MySources(0).OnPanelChanged(True)
        Assert.False(Bar.Enabled, "Bar on the table panel")
        MySources(1).OnPanelChanged(True)
        Assert.True(Bar.Enabled, "Bar on the graph panel")
        WorkspaceTests.Run(mvarMain, "OnMenuGraphTypeArea", Nothing, EventArgs.Empty)
        Assert.Equal("Area", MySources(1).CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0).ChartType.ToString())
        Assert.NotEqual(QueryPanelTypeEnum.Graph2D, MySources(0).QueryDashBoardPanel.QueryDashBoardPanelType)
        MyForm.Close()
    End Sub

    ''' <summary>
    ''' Dashboard > Add Panel, a panel current: a panel in its group, where a dropped query shows its
    ''' numbers; Add Group: a group of one panel. Remove Panel and Remove Group, answered Yes, take
    ''' them away; a group's last panel and the last group are kept (the program's messages). Saved
    ''' with two groups and opened again: every panel with its numbers.
    ''' </summary>
    <Fact>
    Public Sub AddAndRemovePanelsAndGroups_SavedWithTwoGroupsAndOpened()
        Dim MyMdx As String() = {"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                 "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]",
                                 "SELECT {[Measures].[Quantity]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"}
        ' The third query first: its window opens as the active document.
        Dim MyThird As QueryEditor = NewQuery(CType(WorkspaceTests.Member(mvarMain, "DCWorkspaceExplorer"), DockContentWorkspaceExplorer), MyMdx(2))
        Dim MyForm As FormQueryDashboardSource = NewDashboard(MyMdx.Take(2).ToArray())
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the dropped queries' tables")
        Dim Current As Action(Of Integer) = Sub(i) Sources(MyForm)(i).OnPanelChanged(True)
        Dim Click As Action(Of String, String) = Sub(MyAnswer, MyMenu) ExplorerMenuTests.AnsweringMessageBoxes(MyAnswer, Sub() WorkspaceTests.Run(mvarMain, MyMenu, Nothing, EventArgs.Empty))
        MyForm.Activate()
        Current(1)
        WorkspaceTests.Run(mvarMain, "InitialiseMenuState")
        Assert.True(CType(WorkspaceTests.Member(mvarMain, "MenuWindowsRemovePanel"), C1.Win.C1Ribbon.RibbonButton).Enabled, "Remove Panel")
        Assert.True(CType(WorkspaceTests.Member(mvarMain, "MenuWindowsRemoveGroup"), C1.Win.C1Ribbon.RibbonButton).Enabled, "Remove Group")

        Click("", "OnMenuWindowsAddPanel")
        Assert.Equal(3, Panels(MyForm).Length)
        Assert.Same(Panels(MyForm)(0).SmartPanelViewer, Panels(MyForm)(2).SmartPanelViewer)
        Drop(MyForm, Panels(MyForm)(2), MyThird)
        Dim MyGrid As C1.Win.C1FlexGrid.C1FlexGrid = PanelGrids(MyForm)(2)
        Assert.Equal(Cells(MyMdx(2)), FirstColumn(MyGrid))

        ' Add Group: its panel is current; Remove Panel keeps a group's last panel, Remove Group takes it.
        Click("", "OnMenuWindowsAddGroup")
        Assert.Equal(4, Panels(MyForm).Length)
        Assert.NotSame(Panels(MyForm)(0).SmartPanelViewer, Panels(MyForm)(3).SmartPanelViewer)
        Click("OK", "OnMenuWindowsRemovePanel")
        Assert.Equal(4, Panels(MyForm).Length)
        Click("Yes", "OnMenuWindowsRemoveGroup")
        Assert.Equal(3, Panels(MyForm).Length)
        Current(2)
        Click("Yes", "OnMenuWindowsRemovePanel")
        Assert.Equal(2, Panels(MyForm).Length)
        Click("OK", "OnMenuWindowsRemoveGroup")
        Assert.Equal(2, Panels(MyForm).Length)

        Click("", "OnMenuWindowsAddGroup")
        Drop(MyForm, Panels(MyForm)(2), MyThird)
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the new group's table")
        Dim MyOpened As FormQueryDashboardSource = SavedClosedAndOpened(MyForm)
        Assert.Equal(3, Panels(MyOpened).Length)
        Assert.NotSame(Panels(MyOpened)(0).SmartPanelViewer, Panels(MyOpened)(2).SmartPanelViewer)
        Assert.True(PanelGrids(MyOpened) IsNot Nothing, "the opened dashboard's tables")
        MyOpened.Close()
    End Sub

    ''' <summary>
    ''' File > Save As > Static Report (registered) of a dashboard whose second panel shows its graph:
    ''' opened from Registered Objects, one window of both panels, the graph drawn at once; a click on
    ''' a panel's title makes it current and the ribbon's graph types follow it.
    ''' </summary>
    <Fact>
    Public Sub SaveAsStaticReport_OpensOneWindowOfBothPanels_GraphDrawn_TitleClickMakesCurrent()
        Dim MyForm As FormQueryDashboardSource = NewDashboard({"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                                               "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"})
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the dropped queries' tables")
        Assert.Equal(New Drawing.Point(1, 0), Placement(Panels(MyForm)(0), Panels(MyForm)(1)))
        MyForm.Activate()
        Sources(MyForm)(1).OnPanelChanged(True)
        MyForm.OnMenuGraph(Nothing, EventArgs.Empty)
        Dim MyName As String = "MR" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Answering(Sub(f)
                      If Not TypeOf f Is DialogCreateFile Then Return
                      CType(Find(f, "txtItemName"), TextBox).Text = MyName
                      CType(Find(f, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                      CType(Find(f, "ButtonOk"), Button).PerformClick()
                  End Sub, Sub() MyForm.Save(GarroTix.Utility.Management.DocumentType.Report))
        MyForm.Close()
        Dim MyRegistered As StaticReport = mvarMain.SolutionClient.StaticReports.Item(MyName)
        Assert.True(MyRegistered IsNot Nothing, "registered")
        ' Each panel's type under its own name, as the report reads it back.
        Assert.Equal({"Unknown", "Graph2D"}, Text.RegularExpressions.Regex.Matches(File.ReadAllText(MyRegistered.ItemFile), "<PanelType value=""(\w+)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value))

        WorkspaceTests.Run(WorkspaceTests.Member(WorkspaceTests.Member(mvarMain, "DCProjectExplorer"), "StaticReportExplorerControl"), "ExecuteItem", MyRegistered)
        Dim MyReport As FormQueryStaticReportMultiSource = CType(mvarMain.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
        Dim MySources As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource() = MainWindowTests.AllControls(MyReport).OfType(Of GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource)().ToArray()
        Assert.Equal(2, MySources.Length)
        ' Side by side, as in the dashboard (Element vertical).
        Assert.Equal(New Drawing.Point(1, 0), Placement(MySources(0), MySources(1)))
        Dim MyChart As C1.Win.C1Chart.ChartGroup = MySources(1).CubePlayerResultsGraph2DSource.Chart2DControl.ChartGroups(0)
        Assert.Equal("221655|227470|227145|229225", String.Join("|", MyChart.ChartData.SeriesList.Cast(Of C1.Win.C1Chart.ChartDataSeries)().Select(Function(c) CDbl(c.Y(0)))))
        Dim Bar As C1.Win.C1Ribbon.RibbonButton = CType(WorkspaceTests.Member(mvarMain, "ToolButtonGraphBar"), C1.Win.C1Ribbon.RibbonButton)
        MySources(1).OnPanelChanged(True)
        Assert.Same(MySources(1), MyReport.CurrentPanelSource)
        Assert.True(Bar.Enabled, "Bar on the graph panel")
        MySources(0).OnPanelChanged(True)
        Assert.Same(MySources(0), MyReport.CurrentPanelSource)
        Assert.False(Bar.Enabled, "Bar on the table panel")
        ' Display 2D Graph: the current (table) panel shows its graph, the ribbon's graph types with it.
        WorkspaceTests.Run(mvarMain, "OnMenuGraph2DDisplay", Nothing, EventArgs.Empty)
        Assert.True(MyReport.IsGraphPanelPresent(), "the table panel's graph")
        Assert.True(Bar.Enabled, "Bar on its graph")
        MyReport.Close()
    End Sub

    ''' <summary>A registered static report whose file was deleted since, dropped on a panel: no panel to pick, the panel keeps its query.</summary>
    <Fact>
    Public Sub DropOfARegisteredReportWhoseFileIsGone_LeavesThePanelAsItWas()
        Dim MyForm As FormQueryDashboardSource = NewDashboard({"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                                               "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"})
        Assert.True(PanelGrids(MyForm) IsNot Nothing, "the dropped queries' tables")
        Dim MyPanel As QueryDashBoardPanel = Sources(MyForm)(0).QueryDashBoardPanel
        Dim MyName As String = MyPanel.ItemName
        Dim MyMdx As String = MyPanel.MdxCommand
        Dim MyFile As String = Path.Combine(mvarMain.SolutionClient.StaticReportDirectory, "Gone" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".sreport-cfg")
        File.WriteAllText(MyFile, "<StaticReport name=""" & Path.GetFileNameWithoutExtension(MyFile) & """ description=""""><QueryStaticReports /></StaticReport>")
        Dim MyReport As New StaticReport(mvarMain.SolutionClient, MyFile)
        Dim MyError As VirtualErrorInfoBase = Nothing
        Assert.True(mvarMain.SolutionClient.RegisterStaticReport(MyReport, MyError), "registered")
        File.Delete(MyFile)

        Dim MyData As New DataObject()
        MyData.SetData(GetType(StaticReport), MyReport)
        Dim MyDrag As New DragEventArgs(MyData, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        WorkspaceTests.Run(MyForm, "OnSmartDragOver", Panels(MyForm)(0), MyDrag)
        WorkspaceTests.Run(MyForm, "OnSmartDragDrop", Panels(MyForm)(0), MyDrag)
        Assert.Same(MyPanel, Sources(MyForm)(0).QueryDashBoardPanel)
        Assert.Equal(MyName, MyPanel.ItemName)
        Assert.Equal(MyMdx, MyPanel.MdxCommand)
        mvarMain.SolutionClient.UnRegisterStaticReport(MyReport, MyError)
        MyForm.Close()
    End Sub

    ''' <summary>
    ''' Saved with Register ticked under the name of a dashboard file that is not registered, while
    ''' another dashboard is: the replace question answered Yes, the file is replaced and registered.
    ''' </summary>
    <Fact>
    Public Sub SavedRegisteredOverAFileNotRegistered_ReplacesItAndRegisters()
        Dim MyOpened As FormQueryDashboardSource = SavedClosedAndOpened(NewDashboard({"SELECT {[Measures].[Amount]} ON COLUMNS, {[Product].[Product].[Category].Members} ON ROWS FROM [Sales]",
                                                                                    "SELECT {[Measures].[Amount]} ON COLUMNS, {[Region].[Region].[Region].Members} ON ROWS FROM [Sales]"}))
        Dim MyName As String = "Board" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim MyFile As String = Path.Combine(mvarMain.SolutionClient.DashBoardDirectory, MyName & ".dashboard-cfg")
        File.WriteAllText(MyFile, "<QueryDashBoard name=""" & MyName & """ />")
        Dim MyAsked As Boolean = False
        Answering(Sub(f)
                      If TypeOf f Is DialogCreateFile AndAlso Not MyAsked Then
                          MyAsked = True
                          CType(Find(f, "txtItemName"), TextBox).Text = MyName
                          CType(Find(f, "ChkRegister"), CheckBox).CheckState = CheckState.Unchecked
                          CType(Find(f, "ChkRegister"), CheckBox).CheckState = CheckState.Checked
                          ' After this tick, so the replace question is answered by the next one.
                          f.BeginInvoke(New MethodInvoker(Sub() CType(Find(f, "ButtonOk"), Button).PerformClick()))
                      ElseIf f.GetType().Name.Contains("MessageBox") Then
                          Dim MyYes As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                          If MyYes IsNot Nothing Then MyYes.PerformClick() Else f.Close()
                      End If
                  End Sub, Sub() MyOpened.Save(GarroTix.Utility.Management.DocumentType.MDox))
        Assert.True(mvarMain.SolutionClient.QueryDashBoards.Item(MyName) IsNot Nothing, "registered")
        Assert.Contains("QueryDashBoardPanel", File.ReadAllText(MyFile))
        MyOpened.Close()
    End Sub
End Class
