Imports System.IO
Imports System.Reflection
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The control panel's commands on a new user's files: the ribbon's list of control panels and a
''' tile's Options > More....
''' </summary>
<Collection("Program")>
Public Class ControlPanelCommandTests

    Private ReadOnly mvarMain As FormMain

    Public Sub New(ByVal program As ProgramFixture)
        mvarMain = program.MainWindow
        mvarMain.Show()
    End Sub

    ''' <summary>
    ''' The default repository made at the first start is the root folder, whose control panels,
    ''' the user's own one first made there, the list offers.
    ''' </summary>
    <Fact>
    Public Sub ControlPanelList_OffersTheUsersOwnPanel()
        Assert.False(String.IsNullOrEmpty(CType(WorkspaceTests.Member(mvarMain, "CPConfiguration"), CPConfiguration).RootFolder))
        WorkspaceTests.Run(mvarMain, "PrepareControlPanelMenus")
        Dim MyList As C1.Win.C1Ribbon.RibbonSplitButton = CType(WorkspaceTests.Member(mvarMain, "ToolButtonStartPage"), C1.Win.C1Ribbon.RibbonSplitButton)
        Dim MyOwn As C1.Win.C1Ribbon.RibbonButton = MyList.Items.OfType(Of C1.Win.C1Ribbon.RibbonButton)().Single(Function(b) b.Text = Environment.UserName)
        Assert.True(File.Exists(CType(MyOwn.Tag, LocalRepositoryFile).DisplayFile))
    End Sub

    ''' <summary>
    ''' Two panels made with New Control Panel... are listed at once (on Mono the repository's
    ''' location has backslashes and the new file's folder slashes, so the file was not taken in).
    ''' </summary>
    <Fact>
    Public Sub NewControlPanels_AreListedAtOnce()
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        Dim MyList As C1.Win.C1Ribbon.RibbonSplitButton = CType(WorkspaceTests.Member(mvarMain, "ToolButtonStartPage"), C1.Win.C1Ribbon.RibbonSplitButton)
        Dim MyNames As String() = {"P" & Guid.NewGuid().ToString("N").Substring(0, 6), "Q" & Guid.NewGuid().ToString("N").Substring(0, 6)}
        For Each MyName As String In MyNames
            StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                                  CType(WorkspaceTests.Member(d, "txtItemName"), TextBox).Text = MyName
                                                                  CType(WorkspaceTests.Member(d, "ButtonOk"), Button).PerformClick()
                                                              End Sub, Sub() CType(WorkspaceTests.Member(MyPanel, "MenuAddNewControlP"), ToolStripMenuItem).PerformClick())
        Next
        Dim MyListed As List(Of String) = MyList.Items.OfType(Of C1.Win.C1Ribbon.RibbonButton)().Select(Function(b) b.Text).ToList()
        Assert.Contains(MyNames(0), MyListed)
        Assert.Contains(MyNames(1), MyListed)
        WorkspaceTests.Run(mvarMain, "OnControlPanelChanged", MyList.Items.OfType(Of C1.Win.C1Ribbon.RibbonButton)().Single(Function(b) b.Text = Environment.UserName), EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Yes to the question a switch asks about a changed panel keeps what the panel holds now: a new
    ''' panel (saved as a copy of the user's own, then cleared) stays empty, and a group added on the
    ''' user's own panel stays in its file (both were written back as the panel was loaded).
    ''' </summary>
    <Fact>
    Public Sub SwitchingPanelsWithYes_KeepsWhatEachPanelHoldsNow()
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        Dim MyList As C1.Win.C1Ribbon.RibbonSplitButton = CType(WorkspaceTests.Member(mvarMain, "ToolButtonStartPage"), C1.Win.C1Ribbon.RibbonSplitButton)
        Dim MyName As String = "Y" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim Groups As Func(Of String, Integer) = Function(f) File.ReadAllText(f).Split({"<ReportGroup>"}, StringSplitOptions.None).Length - 1
        Dim SwitchWithYes As Action(Of String) = Sub(MyTo) ExplorerMenuTests.AnsweringMessageBoxes("Yes", Sub() WorkspaceTests.Run(mvarMain, "OnControlPanelChanged", MyList.Items.OfType(Of C1.Win.C1Ribbon.RibbonButton)().Single(Function(b) b.Text = MyTo), EventArgs.Empty))
        Dim MyNewGroup As ToolStripMenuItem = CType(WorkspaceTests.Member(MyPanel, "MenuNewGroup"), ToolStripMenuItem)
        Dim MyOwn As String = CStr(WorkspaceTests.Member(MyPanel.StartPage, "mvarFileName"))
        MyNewGroup.PerformClick()
        StaticReportTests.Answering(Of DialogCreateFile)(Sub(d)
                                                              CType(WorkspaceTests.Member(d, "txtItemName"), TextBox).Text = MyName
                                                              CType(WorkspaceTests.Member(d, "ButtonOk"), Button).PerformClick()
                                                          End Sub, Sub() CType(WorkspaceTests.Member(MyPanel, "MenuAddNewControlP"), ToolStripMenuItem).PerformClick())
        Dim MyNew As String = CStr(WorkspaceTests.Member(MyPanel.StartPage, "mvarFileName"))
        Dim MyEmpty As Integer = Groups(MyNew)
        Assert.True(MyEmpty < Groups(MyOwn))

        SwitchWithYes(Environment.UserName)
        Assert.Equal(MyEmpty, Groups(MyNew))
        MyNewGroup.PerformClick()
        ' Undo and Redo show the panel they put back in the file.
        Dim MyLevels As Integer = CType(WorkspaceTests.Member(MyPanel, "MainPanel"), SuperTree).SuperLevels.Count
        WorkspaceTests.Run(MyPanel.StartPage, "MovePrevious")
        WorkspaceTests.Run(MyPanel.StartPage, "MoveNext")
        Assert.Equal(MyLevels, CType(WorkspaceTests.Member(MyPanel, "MainPanel"), SuperTree).SuperLevels.Count)
        Dim MyGroups As Integer = Groups(MyOwn)
        SwitchWithYes(MyName)
        Assert.Equal(MyGroups, Groups(MyOwn))
        SwitchWithYes(Environment.UserName)
    End Sub

    ''' <summary>A default tile's options accepted unchanged leave its style (unset colours, no gradient) as it was.</summary>
    <Fact>
    Public Sub TileOptionsAcceptedUnchanged_LeaveTheTileAsItWas()
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        Dim MyTile As SuperNode = CType(WorkspaceTests.Member(MyPanel, "SNDefaultReport2"), SuperNode)
        GetType(FormStartPage).GetField("mvarSelectedNode", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(MyPanel, MyTile)
        Dim MyStyle As String = MyTile.BuildString()
        StaticReportTests.Answering(Of DialogSuperNodeOption)(Sub(d) WorkspaceTests.Run(d, "OnButtonOkClick", Nothing, EventArgs.Empty),
                                                               Sub() CType(WorkspaceTests.Member(MyPanel, "MenuOptionsMore"), ToolStripMenuItem).PerformClick())
        Assert.Equal(MyStyle, MyTile.BuildString())
    End Sub

    ''' <summary>
    ''' A control panel whose user list starts with an entry of a name only (no account) is still
    ''' read-only to a user the list does not name.
    ''' </summary>
    <Fact>
    Public Sub PanelOfOtherUsers_StartingWithANameOnly_IsReadOnly()
        Dim MyPanel As FormStartPage = CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), FormStartPage)
        Dim MyConfiguration As CPConfiguration = CType(WorkspaceTests.Member(mvarMain, "CPConfiguration"), CPConfiguration)
        Dim MyFile As String = Path.Combine(Path.GetTempPath(), "R" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".controlPanel-cfg")
        File.WriteAllText(MyFile, "<Root><Users><User name=""nobody"" /><User name=""nobody"" account=""nowhere"" /></Users></Root>")
        Dim MyOwn As String = MyConfiguration.ControlPanel
        Dim MyAnswer As String = MyPanel.StartPage.IsReadOnlyPanel_str
        Try
            MyConfiguration.ControlPanel = MyFile
            MyPanel.StartPage.IsReadOnlyPanel_str = ""
            Assert.True(CBool(WorkspaceTests.Run(MyPanel, "IsControlPanelReadOnly", MyFile, Nothing, "False")))
        Finally
            MyConfiguration.ControlPanel = MyOwn
            MyPanel.StartPage.IsReadOnlyPanel_str = MyAnswer
            File.Delete(MyFile)
        End Try
    End Sub
End Class
