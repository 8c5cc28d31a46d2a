Imports System.IO
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The workspace side panel: one tab page per explorer, in the order of the TAB_PAGE_* numbers of
''' ApplicationConstants (static reports, documents, history, workspace, dashboards), each with its
''' action labels below it. The workspace is a temporary project in its own folder under
''' Documents, created anew at each start.
''' </summary>
Public Class DockContentWorkspaceExplorer
    Inherits GarroTix.DockingManager.DockContent

    Private Const WORKSPACE_FOLDER As String = "\GarroTix.CubePlayer.Client\CubePlayer.Workspace\Workspace"
    Private Const MAIL_FOLDER As String = "Mail"

    Friend WithEvents TabMain As SuperTabStandard
    Friend WithEvents StaticReportGeneratorControl As StaticReportGenerator
    Friend WithEvents DocumentGeneratorControl As DocumentGenerator
    Friend WithEvents HistoryExplorerControl As HistoryExplorer
    Friend WithEvents WorkspaceExplorerControl As WorkspaceExplorer
    Friend WithEvents DashBoardGeneratorControl As DashBoardExplorer

    Friend WithEvents LabelCreateStaticReport As Label
    Friend WithEvents LabelClearStaticReport As Label
    Friend WithEvents LabelCreateDynamicDocument As Label
    Friend WithEvents LabelClearDynamicDocument As Label
    Friend WithEvents LabelClearHistory As Label
    Friend WithEvents LabelSaveWorkspace As Label
    Friend WithEvents LabelClearWorkspace As Label
    Friend WithEvents LabelCreateDashBoard As Label

    Private mvarProject As Project
    Private mvarSolutionDirectory As DirectoryInfo

    Public Sub New()
        MyBase.New()
        TabMain = New SuperTabStandard()
        TabMain.Dock = DockStyle.Fill
        StaticReportGeneratorControl = New StaticReportGenerator()
        DocumentGeneratorControl = New DocumentGenerator()
        HistoryExplorerControl = New HistoryExplorer()
        WorkspaceExplorerControl = New WorkspaceExplorer()
        DashBoardGeneratorControl = New DashBoardExplorer()

        LabelCreateStaticReport = NewLabel("Create Report...")
        LabelClearStaticReport = NewLabel("Clear")
        LabelCreateDynamicDocument = NewLabel("Create Document...")
        LabelClearDynamicDocument = NewLabel("Clear")
        LabelClearHistory = NewLabel("Clear History")
        LabelSaveWorkspace = NewLabel("Save Workspace...")
        LabelClearWorkspace = NewLabel("Clear Workspace")
        LabelCreateDashBoard = NewLabel("Create Dashboard...")

        AddPage("Reports", StaticReportGeneratorControl, LabelCreateStaticReport, LabelClearStaticReport)
        AddPage("Documents", DocumentGeneratorControl, LabelCreateDynamicDocument, LabelClearDynamicDocument)
        AddPage("History", HistoryExplorerControl, LabelClearHistory)
        AddPage("Workspace", WorkspaceExplorerControl, LabelSaveWorkspace, LabelClearWorkspace)
        AddPage("Dashboards", DashBoardGeneratorControl, LabelCreateDashBoard)

        Me.Controls.Add(TabMain)
        Me.DockAreas = GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight Or _
                       GarroTix.DockingManager.DockAreas.DockTop Or GarroTix.DockingManager.DockAreas.DockBottom
        Me.HideOnClose = True
        Me.ShowHint = GarroTix.DockingManager.DockState.DockRight
        Me.TabText = "Workspace"
        Me.Text = "Workspace"
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_WORKSPACE
    End Sub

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
        Dim strip As New SuperPanelView()
        strip.Dock = DockStyle.Bottom
        strip.Height = 30
        Dim x As Integer = 8
        For Each label As Label In labels
            label.Location = New Point(x, 8)
            strip.Controls.Add(label)
            x += label.PreferredWidth + 12
        Next
        explorer.Dock = DockStyle.Fill
        page.Controls.Add(explorer)
        page.Controls.Add(strip)
        TabMain.SuperTabPages.Add(page)
    End Sub

    ''' <summary>
    ''' Creates the workspace folder with an empty project file, loads it as a temporary project and
    ''' sets up each explorer. Returns True when the workspace project is ready.
    ''' </summary>
    Friend Function InitialiseControlState() As Boolean
        If FormMain.MainForm.ImageList16 IsNot Nothing AndAlso FormMain.MainForm.ImageList16.Images.Count > 0 Then
            TabMain.ImageList = FormMain.MainForm.ImageList16
        End If
        StaticReportGeneratorControl.InitialiseControlState()
        DocumentGeneratorControl.InitialiseControlState()
        HistoryExplorerControl.InitialiseControlState()
        DashBoardGeneratorControl.InitialiseControlState()

        Dim folder As New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & WORKSPACE_FOLDER)
        If Not folder.Exists Then folder.Create()
        Dim projectFile As String = folder.FullName & "\" & folder.Name & ".project-cfg"
        If Not File.Exists(projectFile) Then
            Dim doc As New GarroTix.Orion.Core.CubePlayerXmlDocument
            Dim root As System.Xml.XmlElement = doc.CreateElement("Project")
            root.SetAttribute("name", folder.Name)
            root.SetAttribute("location", folder.FullName)
            root.SetAttribute("description", "")
            doc.AppendChild(root)
            doc.InsertBefore(doc.CreateXmlDeclaration("1.0", "UTF-16", ""), root)
            root.AppendChild(doc.CreateElement("Solutions"))
            doc.Save(projectFile)
        End If
        mvarProject = New Project(FormMain.MainForm.SolutionClient, projectFile)
        If Not mvarProject.IsValidDocument Then
            mvarProject = Nothing
            Return False
        End If
        mvarProject.IsTempProject = True
        mvarSolutionDirectory = folder
        WorkspaceExplorerControl.InitailiseControlState(mvarProject)
        Return True
    End Function

    Public ReadOnly Property Project() As Project
        Get
            Return mvarProject
        End Get
    End Property

    ''' <summary>
    ''' The workspace folder: each solution of the workspace has its subfolder here.
    ''' </summary>
    Public ReadOnly Property SolutionDirectory() As DirectoryInfo
        Get
            Return mvarSolutionDirectory
        End Get
    End Property

    ''' <summary>
    ''' Where mail attachments are written before sending; inside the workspace folder.
    ''' </summary>
    Public ReadOnly Property MailDirectory() As DirectoryInfo
        Get
            Return mvarSolutionDirectory.CreateSubdirectory(MAIL_FOLDER)
        End Get
    End Property

    Public ReadOnly Property SolutionCount() As Integer
        Get
            If mvarProject Is Nothing OrElse mvarProject.Solutions Is Nothing Then Return 0
            Return mvarProject.Solutions.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds a new solution on the connection's server, database and cube to the workspace (its
    ''' folder with Designers, Editors and Documents, as WorkspaceExplorer makes them) and shows it
    ''' with a designer and/or an editor item.
    ''' </summary>
    Friend Function ConnectToWorkspace(ByVal MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection, ByVal connectDesigner As Boolean, ByVal connectEditor As Boolean) As Boolean
        If mvarProject Is Nothing OrElse MyConnection Is Nothing Then Return False
        Dim solutionName As String = WorkspaceExplorerControl.GetSolutionName(1, 100000)
        Dim folder As New DirectoryInfo(mvarProject.ItemLocation & "\" & solutionName)
        If folder.Exists Then Return False
        folder.Create()
        folder.CreateSubdirectory("Designers")
        folder.CreateSubdirectory("Editors")
        folder.CreateSubdirectory("Documents")

        Dim MySolution As New Solution(mvarProject)
        MySolution.ItemName = solutionName
        MySolution.ItemDescription = ""
        MySolution.DisplayName = MyConnection.DisplayName
        MySolution.ServerName = MyConnection.ServerName
        MySolution.DatabaseName = MyConnection.DatabaseName
        MySolution.CubeName = MyConnection.CubeName
        Dim MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        If Not mvarProject.RegisterSolution(MySolution, MyErrorInfo) Then Return False
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_WORKSPACE
        WorkspaceExplorerControl.AddSolution(MySolution, connectDesigner)
        If connectEditor Then WorkspaceExplorerControl.CreateQueryEditorItem(True)
        Return True
    End Function

    Friend Sub ClearWorkspace()
        WorkspaceExplorerControl.ClearWorkspace()
    End Sub

    ''' <summary>
    ''' With a dashboard window active (FormMain.IsSavedEnabled enables the label then) saves its
    ''' dashboard as a registered dashboard, as the Registered Objects panel's Create... does;
    ''' else (File > New > Dashboard) makes a new, empty workspace dashboard in its window.
    ''' </summary>
    Friend Sub OnLabelCreateDashBoard(ByVal sender As Object, ByVal e As EventArgs) Handles LabelCreateDashBoard.Click
        If TypeOf FormMain.MainForm.DockingManager.ActiveDocument Is FormQueryDashboardSource Then
            Dim MyDashBoard As QueryDashBoard = DashBoardExplorer.GetDashBoardToCreate()
            If MyDashBoard IsNot Nothing Then FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.CreateQueryDashBoard(MyDashBoard)
            Return
        End If
        TabMain.SelectedPageIndex = ApplicationConstants.TAB_PAGE_DASH_BOARD_GENERATOR
        DashBoardGeneratorControl.CreateNewDashBoard()
    End Sub

    ''' <summary>
    ''' Saves the reports the Reports page lists (Document Generator > Static adds them) as one
    ''' static report, which the registered objects panel's Reports page then runs; with none
    ''' listed, saves the active document as a static report, as File > Save As > Static Report does.
    ''' </summary>
    Private Sub OnLabelCreateStaticReport(ByVal sender As Object, ByVal e As EventArgs) Handles LabelCreateStaticReport.Click
        If StaticReportGeneratorControl.DataItems.Count > 0 Then
            FormMain.MainForm.DCProjectExplorer.StaticReportExplorerControl.CreateStaticReport(StaticReportGeneratorControl.DataItems.Cast(Of ListViewItem)().Select(Function(i) CType(i.Tag, QueryStaticReport)).ToList())
            Return
        End If
        FormMain.MainForm.Save(FormMain.MainForm.ActiveDocument, GarroTix.Utility.Management.DocumentType.Report)
    End Sub

    Private Sub OnLabelClearStaticReport(ByVal sender As Object, ByVal e As EventArgs) Handles LabelClearStaticReport.Click
        StaticReportGeneratorControl.ClearStaticReports()
    End Sub

    ''' <summary>
    ''' Enabled while the document generator lists queries or dashboards: saves them as one dynamic
    ''' document, as the Registered Objects panel's documents explorer builds it from the generator.
    ''' </summary>
    Private Sub OnLabelCreateDynamicDocument(ByVal sender As Object, ByVal e As EventArgs) Handles LabelCreateDynamicDocument.Click
        FormMain.MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocument(DocumentGeneratorControl.Solution)
    End Sub

    Private Sub OnLabelClearDynamicDocument(ByVal sender As Object, ByVal e As EventArgs) Handles LabelClearDynamicDocument.Click
        DocumentGeneratorControl.ClearDocuments()
    End Sub

    Private Sub OnLabelClearHistory(ByVal sender As Object, ByVal e As EventArgs) Handles LabelClearHistory.Click
        HistoryExplorerControl.ClearHistory()
    End Sub

    ''' <summary>
    ''' Saves the workspace as a new registered workspace (project), as Clear Workspace's Yes does.
    ''' </summary>
    Private Sub OnLabelSaveWorkspace(ByVal sender As Object, ByVal e As EventArgs) Handles LabelSaveWorkspace.Click
        FormMain.MainForm.DCProjectExplorer.ProjectExplorerControl.CreateProject()
    End Sub

    Private Sub OnLabelClearWorkspace(ByVal sender As Object, ByVal e As EventArgs) Handles LabelClearWorkspace.Click
        ClearWorkspace()
    End Sub

End Class

End Namespace
