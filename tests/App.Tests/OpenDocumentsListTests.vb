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
    ''' The key lists the open documents, in a list the main window owns (on Mono only a dialog's
    ''' owner takes the keys back when it closes; without one no later key reached the window).
    ''' </summary>
    <Fact>
    Public Sub AltW_ListsTheOpenDocuments_InAListTheMainWindowOwns()
        mvarMain.Show()
        CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), Form).Activate()
        Dim MyOwner As Form = Nothing
        Dim MyDocuments As New List(Of String)
        StaticReportTests.Answering(Of DialogOpenedDocuments)(Sub(d)
                                                                   MyOwner = d.Owner
                                                                   MyDocuments.AddRange(CType(WorkspaceTests.Member(d, "ListViewControl"), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
                                                                   WorkspaceTests.Run(d, "OnButtonCancelClick", Nothing, EventArgs.Empty)
                                                               End Sub, Sub() WorkspaceTests.Run(mvarMain, "FormMain_KeyDown", mvarMain, New KeyEventArgs(Keys.Alt Or Keys.W)))
        Assert.Same(mvarMain, MyOwner)
        Assert.Contains(CType(WorkspaceTests.Member(mvarMain, "DCStartPage"), Form).Text, MyDocuments)
    End Sub
End Class
