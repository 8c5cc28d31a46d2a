' Builds the Registered Objects side panel: one tab page per explorer control, with its clickable
' action labels in a strip under it, and sends each label's Click to the matching explorer. The
' constructor only lays out the controls; InitialiseControlState must be called afterwards to load
' the explorers and take the main form's image list. Most handlers switch TabMain to the
' explorer's page before calling it, but the file and folder actions return on cancel before
' switching. AddExistingProject goes through the main form's SolutionClient: it checks the
' document, looks up the name, registers the project and only then lists it in
' ProjectExplorerControl.
Imports System.IO
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The registered objects side panel: one tab page per explorer, in the order of the TAB_PAGE_*
''' numbers of ApplicationConstants (remote files, Reporting Services, local repository, reports,
''' documents, dashboards, projects, connections), each with its action labels below it.
''' </summary>
Public Class DockContentRegisteredObjects
    Inherits GarroTix.DockingManager.DockContent

    ''' <summary>
    ''' Handlers select pages by the ApplicationConstants TAB_PAGE_* numbers, so the order of the
    ''' AddPage calls in New must stay the order of those numbers.
    ''' </summary>
    Friend WithEvents TabMain As SuperTabStandard
    Friend WithEvents tvRFRepository As RemoteFilesRepositoryExplorer
    Friend WithEvents RSExplorer As ReportingServicesExplorer
    Friend WithEvents LFRepostioryExplorer As LocalFilesRepostioryExplorer
    Friend WithEvents StaticReportExplorerControl As StaticReportExplorer
    Friend WithEvents DynamicDocumentExplorerControl As DocumentExplorer
    Friend WithEvents DashBoardExplorerControl As DashBoardExplorer
    Friend WithEvents ProjectExplorerControl As ProjectExplorer
    Friend WithEvents ConnectionsExplorerControl As ConnectionsExplorer

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach each label's Click handler.
    ''' </summary>
    Friend WithEvents LabelAddExistingRepository As Label
    Friend WithEvents LabelAddLocalRepository As Label
    Friend WithEvents LabelAddExistingStaticReport As Label
    Friend WithEvents LabelAddExistingDynamicDocument As Label
    Friend WithEvents LabelSaveDynamicDocument As Label
    Friend WithEvents LabelAddExistingDashBoard As Label
    Friend WithEvents LabelCreateDashBoard As Label
    Friend WithEvents LabelSaveDashBoard As Label
    Friend WithEvents LabelAddExistingProject As Label
    Friend WithEvents LabelAddConnection As Label
    Friend WithEvents LabelConnectConnection As Label

    Public Sub New()
        MyBase.New()
        TabMain = New SuperTabStandard()
        TabMain.Dock = DockStyle.Fill
        tvRFRepository = New RemoteFilesRepositoryExplorer()
        RSExplorer = New ReportingServicesExplorer()
        LFRepostioryExplorer = New LocalFilesRepostioryExplorer()
        StaticReportExplorerControl = New StaticReportExplorer()
        DynamicDocumentExplorerControl = New DocumentExplorer()
        DashBoardExplorerControl = New DashBoardExplorer()
        ProjectExplorerControl = New ProjectExplorer()
        ConnectionsExplorerControl = New ConnectionsExplorer()

        ' The remote and local repository labels share the text "Add Repository..." and are told
        ' apart only by the page they sit on.
        LabelAddExistingRepository = NewLabel("Add Repository...")
        LabelAddLocalRepository = NewLabel("Add Repository...")
        LabelAddExistingStaticReport = NewLabel("Add Report...")
        LabelAddExistingDynamicDocument = NewLabel("Add Document...")
        LabelSaveDynamicDocument = NewLabel("Save")
        LabelAddExistingDashBoard = NewLabel("Add Dashboard...")
        LabelCreateDashBoard = NewLabel("Create...")
        LabelSaveDashBoard = NewLabel("Save")
        LabelAddExistingProject = NewLabel("Add Project...")
        LabelAddConnection = NewLabel("Add Connection...")
        LabelConnectConnection = NewLabel("Connect")

        ' Reporting Services gets no labels, so AddPage adds no strip for it and its explorer
        ' fills the whole page.
        AddPage("Remote Files", tvRFRepository, LabelAddExistingRepository)
        AddPage("Reporting Services", RSExplorer)
        AddPage("Local Repository", LFRepostioryExplorer, LabelAddLocalRepository)
        AddPage("Reports", StaticReportExplorerControl, LabelAddExistingStaticReport)
        AddPage("Documents", DynamicDocumentExplorerControl, LabelAddExistingDynamicDocument, LabelSaveDynamicDocument)
        AddPage("Dashboards", DashBoardExplorerControl, LabelAddExistingDashBoard, LabelCreateDashBoard, LabelSaveDashBoard)
        AddPage("Projects", ProjectExplorerControl, LabelAddExistingProject)
        AddPage("Connections", ConnectionsExplorerControl, LabelAddConnection, LabelConnectConnection)

        Me.Controls.Add(TabMain)
        Me.DockAreas = GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight Or _
                       GarroTix.DockingManager.DockAreas.DockTop Or GarroTix.DockingManager.DockAreas.DockBottom
        Me.HideOnClose = True
        Me.ShowHint = GarroTix.DockingManager.DockState.DockRight
        Me.TabText = "Registered Objects"
        Me.Text = "Registered Objects"
        ' The panel opens on the Connections page.
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_CONNECTION
    End Sub

    ''' <summary>
    ''' The hand cursor and bold Tahoma make the labels act as links. AutoSize keeps PreferredWidth
    ''' in line with the text, and AddPage uses that width to place the next label.
    ''' </summary>
    Private Shared Function NewLabel(ByVal text As String) As Label
        Dim label As New Label()
        label.AutoSize = True
        label.BackColor = Color.Transparent
        label.Cursor = Cursors.Hand
        label.Font = New Font("Tahoma", 8.25!, FontStyle.Bold)
        label.Text = text
        Return label
    End Function

    ''' <summary>
    ''' A page holding the explorer above a strip with its action labels side by side.
    ''' </summary>
    Private Sub AddPage(ByVal title As String, ByVal explorer As Control, ByVal ParamArray labels() As Label)
        Dim page As New SuperTabPage()
        page.Title = title
        page.ToolTip = title
        explorer.Dock = DockStyle.Fill
        page.Controls.Add(explorer)
        ' A strip is built only when labels were passed; otherwise the page holds just the
        ' explorer.
        If labels.Length > 0 Then
            Dim strip As New SuperPanelView()
            strip.Dock = DockStyle.Bottom
            strip.Height = 30
            ' Labels are placed left to right with a 12-pixel gap. For example, a first label 90
            ' wide sits at x 8, and the next one at 8 + 90 + 12 = 110, all at y 8.
            Dim x As Integer = 8
            For Each label As Label In labels
                label.Location = New Point(x, 8)
                strip.Controls.Add(label)
                x += label.PreferredWidth + 12
            Next
            page.Controls.Add(strip)
        End If
        TabMain.SuperTabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Sets up each explorer with the registered objects of the configuration and solution client.
    ''' </summary>
    Friend Sub InitialiseControlState()
        ' The image list is taken only when it exists and has images; otherwise TabMain keeps
        ' whatever list it had.
        If FormMain.MainForm.ImageList16 IsNot Nothing AndAlso FormMain.MainForm.ImageList16.Images.Count > 0 Then
            TabMain.ImageList = FormMain.MainForm.ImageList16
        End If
        ' The explorers are set up in page order. The connections explorer gets a second call,
        ' InitailiseConnectionsState, after its control state.
        tvRFRepository.InitialiseControlState()
        RSExplorer.InitialiseControlState()
        LFRepostioryExplorer.InitialiseControlState()
        StaticReportExplorerControl.InitialiseControlState()
        DynamicDocumentExplorerControl.InitialiseControlState()
        DashBoardExplorerControl.InitialiseControlState()
        ProjectExplorerControl.InitailiseControlState()
        ConnectionsExplorerControl.InitialiseControlState()
        ConnectionsExplorerControl.InitailiseConnectionsState()
    End Sub

    ''' <summary>
    ''' Asks for a file of the given filter; Nothing when the dialog is cancelled.
    ''' </summary>
    Private Function AskForFile(ByVal filter As String) As FileInfo
        ' Using disposes the dialog on both the cancel return and the normal return.
        Using dialog As New OpenFileDialog()
            dialog.Filter = filter
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            ' The FileInfo is built from the chosen name; nothing here checks the file's content.
            Return New FileInfo(dialog.FileName)
        End Using
    End Function

    Friend Sub OnLabelAddConnection(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddConnection.Click
        ' The page is switched unconditionally, before GetNewConnection runs.
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_CONNECTION
        ConnectionsExplorerControl.GetNewConnection()
    End Sub

    Private Sub OnLabelConnectConnection(ByVal sender As Object, ByVal e As EventArgs) Handles LabelConnectConnection.Click
        ' Unlike most add actions, this one leaves the selected page as it is.
        ConnectionsExplorerControl.ConnectToWorkspace(True, False)
    End Sub

    Friend Sub OnLabelAddExistingProject(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddExistingProject.Click
        AddExistingProject()
    End Sub

    ''' <summary>
    ''' Asks for a workspace file and registers its project, as a workspace saved from the
    ''' workspace panel is, so it is listed at the next start and Delete can unregister it. Returns
    ''' the registered project (the one already registered under its name is not listed twice), or
    ''' Nothing.
    ''' </summary>
    Friend Function AddExistingProject() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project
        ' Cancelling returns Nothing before the page changes.
        Dim fi As FileInfo = AskForFile("Project (*.project-cfg)|*.project-cfg")
        If fi Is Nothing Then Return Nothing
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_PROJECT
        Dim MyProject As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project(FormMain.MainForm.SolutionClient, fi.FullName)
        ' MyErrorInfo is only handed to RegisterProject and never read here, so a failed
        ' registration just gives Nothing.
        Dim MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        ' An invalid document gives Nothing, but by then the Projects page is already selected.
        If Not MyProject.IsValidDocument Then Return Nothing
        ' If a project with the same ItemName is already registered, that project is returned. The
        ' new instance is dropped and not added to the explorer again, so no duplicate entry
        ' appears.
        If FormMain.MainForm.SolutionClient.Projects.CheckingExistingItem(MyProject.ItemName) Then Return FormMain.MainForm.SolutionClient.Projects(MyProject.ItemName)
        If Not FormMain.MainForm.SolutionClient.RegisterProject(MyProject, MyErrorInfo) Then Return Nothing
        ' The project is listed only after registration succeeds, so the explorer shows only
        ' registered projects.
        ProjectExplorerControl.AddProject(MyProject)
        Return MyProject
    End Function

    ''' <summary>
    ''' A remote (Manager4) repository on a folder the user picks, as File > Open > Repository
    ''' (which looks for the remote files explorer) asks for it.
    ''' </summary>
    Friend Sub OnLabelAddExistingRepository(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddExistingRepository.Click
        ' The folder dialog is disposed by Using. Cancelling returns before the page switch or any
        ' repository is added.
        Using dialog As New FolderBrowserDialog()
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_REMOTE_FILES
            tvRFRepository.AddRepository(dialog.SelectedPath)
        End Using
    End Sub

    Private Sub OnLabelAddLocalRepository(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddLocalRepository.Click
        ' No dialog is shown here: the page switches first, and CreateLocalRepository does the
        ' rest.
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_LOCAL_REPOSITORY_FILES
        LFRepostioryExplorer.CreateLocalRepository()
    End Sub

    Friend Sub OnLabelAddExistingStaticReport(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddExistingStaticReport.Click
        ' The filter limits the dialog to *.sreport-cfg files; the documents and projects actions
        ' use the same pattern with their own extensions.
        Dim fi As FileInfo = AskForFile("Report (*.sreport-cfg)|*.sreport-cfg")
        If fi Is Nothing Then Return
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_REPORTS
        StaticReportExplorerControl.AddExistingStaticReport(fi, True, True)
    End Sub

    Friend Sub OnLabelAddExistingDynamicDocument(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddExistingDynamicDocument.Click
        Dim fi As FileInfo = AskForFile("Document (*.dyndoc-cfg)|*.dyndoc-cfg")
        If fi Is Nothing Then Return
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_DOCUMENTS
        DynamicDocumentExplorerControl.AddExistingDynamicDocument(fi, True, True, False)
    End Sub

    Friend Sub OnLabelAddExistingDashBoard(ByVal sender As Object, ByVal e As EventArgs) Handles LabelAddExistingDashBoard.Click
        ' No file is asked for here: the page switches first, then AddExistingDashBoard is called.
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_DASH_BOARD
        DashBoardExplorerControl.AddExistingDashBoard()
    End Sub

    ''' <summary>
    ''' Saves and registers the dashboard of the active dashboard window, or the one selected in
    ''' the Workspace panel's dashboards.
    ''' </summary>
    Private Sub OnLabelCreateDashBoard(ByVal sender As Object, ByVal e As EventArgs) Handles LabelCreateDashBoard.Click
        ' GetDashBoardToCreate is called on the DashBoardExplorer type, not on this panel's
        ' explorer instance. When it returns Nothing, the handler leaves without changing page.
        Dim MyDashBoard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = DashBoardExplorer.GetDashBoardToCreate()
        If MyDashBoard Is Nothing Then Return
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_DASH_BOARD
        DashBoardExplorerControl.CreateQueryDashBoard(MyDashBoard)
    End Sub

    Private Sub OnLabelSaveDashBoard(ByVal sender As Object, ByVal e As EventArgs) Handles LabelSaveDashBoard.Click
        ' Saves through the dashboards explorer without switching pages.
        DashBoardExplorerControl.SaveDashBoard()
    End Sub

End Class

End Namespace
