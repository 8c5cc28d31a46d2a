Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>Alt+W, the main window's key for the list of open documents.</summary>
<Collection("Program")>
Public Class OpenDocumentsListTests

    Private ReadOnly mvarMain As FormMain

    Public Sub New(ByVal program As ProgramFixture)
        mvarMain = program.MainWindow
    End Sub


    ''' <summary>
    ''' The key lists the open documents in a list the main window owns; W again with Alt held
    ''' moves the choice, and releasing Alt makes the chosen document the active one, and the main
    ''' window has the keys again (the list is never activated, so no window took them back).
    ''' </summary>
    <Fact>
    Public Sub AltW_CyclesTheOpenDocuments_AndReleasingAltSwitchesToTheChosenOne()
        mvarMain.Show()
        StaticReportTests.Answering(Of DialogDocumentDirection)(Sub(d) CType(WorkspaceTests.Member(d, "btnVertikalno"), Button).PerformClick(),
                                                                 Sub() WorkspaceTests.Run(mvarMain, "OnMenuFileNewDashBoard", Nothing, EventArgs.Empty))
        ' Its direction dialog hides itself; the program, idle, gives the main window back.
        Application.RaiseIdle(EventArgs.Empty)
        Dim MyFirst As Form = CType(mvarMain.DockingManager.ActiveDocument, Form)
        Dim MyOwner As Form = Nothing
        Dim MyChosen As Object = Nothing
        StaticReportTests.Answering(Of DialogOpenedDocuments)(Sub(d)
                                                                   MyOwner = d.Owner
                                                                   WorkspaceTests.Run(d, "DialogPopupCreateFile_KeyDown", d, New KeyEventArgs(Keys.Alt Or Keys.W))
                                                                   MyChosen = CType(WorkspaceTests.Member(d, "ListViewControl"), ListView).SelectedItems(0).Tag
                                                                   WorkspaceTests.Run(d, "DialogOpenedDocuments_KeyUp", d, New KeyEventArgs(Keys.Menu))
                                                               End Sub, Sub() WorkspaceTests.Run(mvarMain, "FormMain_KeyDown", mvarMain, New KeyEventArgs(Keys.Alt Or Keys.W)))
        Dim MyActive As Object = mvarMain.DockingManager.ActiveDocument
        Dim MyKeys As Boolean = mvarMain.ContainsFocus
        MyFirst.Close()
        Assert.Same(mvarMain, MyOwner)
        Assert.NotSame(MyFirst, MyChosen)
        Assert.Same(MyChosen, MyActive)
        Assert.True(MyKeys)
    End Sub
End Class
