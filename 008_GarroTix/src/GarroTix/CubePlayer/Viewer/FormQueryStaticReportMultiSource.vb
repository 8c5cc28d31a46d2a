Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's window for a static report of several panels.
''' </summary>
Public Class FormQueryStaticReportMultiSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportMultiSource
    Implements GarroTix.Utility.Documents.ISavableDocument

    Public Sub New(ByRef MyQueryStaticReport As QueryStaticReport)
        MyBase.New(MyQueryStaticReport)
        ' The report's groups and panels (with the main window's pictures) are laid out before its
        ' queries run, as the dashboard lays out its own.
        ImageList16 = FormMain.MainForm.ImageList16
        ImageList16Olap = FormMain.MainForm.ImageList16Olap
        ImageList16KPI = FormMain.MainForm.ImageList16KPI
        ImageList32KPI = FormMain.MainForm.ImageList32KPI
        ' The panels' title colours, the current panel's in white, as in the dashboard.
        TitleStartColor1 = Color.FromArgb(59, 128, 237)
        TitleStartColor2 = Color.FromArgb(49, 106, 197)
        TitleForeColor = Color.Black
        ActiveTitleStartColor1 = Color.FromArgb(59, 128, 237)
        ActiveTitleStartColor2 = Color.FromArgb(49, 106, 197)
        ActiveTitleForeColor = Color.White
        InitailiseControlState()
    End Sub

    Private mvarLastTab As String = ""

    ''' <summary>The tab of the main form's ribbon that was shown with this window.</summary>
    Public Property LastTab() As String Implements GarroTix.Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property

    ''' <summary>The panel shown (the current one), whose query and connection the document gives.</summary>
    Private ReadOnly Property CurrentPanel() As QueryStaticReportPanel
        Get
            If CurrentPanelSource Is Nothing Then Return Nothing
            Return CurrentPanelSource.QueryStaticReportPanel
        End Get
    End Property

    Public Property MultidimensionalExpression() As String Implements GarroTix.Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            If CurrentPanel Is Nothing Then Return ""
            Return CurrentPanel.MdxCommand
        End Get
        Set(ByVal value As String)
            ' The queries are the report panels', as in the MDX editor's document.
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            If CurrentPanel Is Nothing Then Return ""
            Return CurrentPanel.ServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            If CurrentPanel Is Nothing Then Return ""
            Return CurrentPanel.DatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            If CurrentPanel Is Nothing Then Return ""
            Return CurrentPanel.CubeName
        End Get
    End Property

    Public Overrides Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements GarroTix.Utility.Documents.ISavableDocument.OnSave
        MyBase.OnSave(MySender, MyEvent)
    End Sub

    ''' <summary>
    ''' The main form's save commands: the Excel buttons (MiniGraph) export the report's tables.
    ''' Other types are not offered for static reports and return False.
    ''' </summary>
    Public Function Save(ByVal type As GarroTix.Utility.Management.DocumentType) As Boolean Implements GarroTix.Utility.Documents.ISavableDocument.Save
        Select Case type
            Case GarroTix.Utility.Management.DocumentType.MiniGraph, GarroTix.Utility.Management.DocumentType.ExportExcel, GarroTix.Utility.Management.DocumentType.XLSX
                ExportToExcel()
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Every panel's table, a sheet each.</summary>
    Public Overrides Sub ExportToExcel()
        If QueryStaticReport Is Nothing OrElse Not IsPrintPreviewEnabled Then Exit Sub
        Dim MySources As List(Of GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource) = PanelSources()
        StaticReportSourceCommon.ExportToExcel(Me, QueryStaticReport.ItemName, MySources.Select(Function(s) s.QueryStaticReportPanel.ItemName), MySources.Select(Function(s) s.CubePlayerResultsTableSource.GridQueryControl))
    End Sub

    Public Overridable Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        If CurrentPanelSource Is Nothing OrElse CurrentPanelSource.CubePlayerResultsTableSource Is Nothing Then Exit Sub
        CurrentPanelSource.CubePlayerResultsTableSource.OnShowNotes(sender, e)
    End Sub

    ''' <summary>The panel sources of the report, in the order of its groups and panels.</summary>
    Private Function PanelSources() As List(Of GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource)
        PanelSources = New List(Of GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource)
        If MainPanelGroup Is Nothing OrElse MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Function
        For Each MyViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups
            For Each MyPanel As GarroTix.Controls.SmartPanel.SmartPanel In MyViewer.SmartPanels
                If MyPanel.Controls.Count > 0 AndAlso TypeOf MyPanel.Controls(0) Is GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource Then
                    PanelSources.Add(CType(MyPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource))
                End If
            Next
        Next
    End Function

    ''' <summary>The report as a file to mail; "" when there is none.</summary>
    Friend Function GetMailFile(ByRef MyItemName As String) As String
        Return StaticReportSourceCommon.GetMailReportFile(QueryStaticReport, MyItemName)
    End Function

    ''' <summary>The current panel's table as shown, as an Excel file to mail; "" when there is none.</summary>
    Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
        If QueryStaticReport Is Nothing OrElse CubePlayerResultsTableSource Is Nothing Then Return ""
        MyItemName = QueryStaticReport.ItemName
        Return MailAttachments.ExcelFile(CubePlayerResultsTableSource.GridQueryControl, MyItemName)
    End Function

    ''' <summary>The current panel's query is opened live from the cube in a window of its own.</summary>
    Public Overrides Sub OnMenuTableConnect(ByVal sender As Object, ByVal e As EventArgs)
        If CurrentPanelSource Is Nothing Then Exit Sub
        StaticReportSourceCommon.LoadPanelInWorkspace(CurrentPanelSource.QueryStaticReportPanel, True)
    End Sub

    ''' <summary>The whole report is connected to the cube as a new dashboard, with its groups and panels.</summary>
    Public Sub OnTableConnectAsDashBoard()
        If QueryStaticReport Is Nothing OrElse FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
        FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(QueryStaticReport)
    End Sub

    Public Sub OnMenuAddToDynamicDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs)
        If CurrentPanelSource Is Nothing Then Exit Sub
        StaticReportSourceCommon.AddPanelToDocumentGenerator(CurrentPanelSource.QueryStaticReportPanel, True)
    End Sub

    Public Sub AddAllPanelstoDocumentGenerator()
        For Each MySource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource In PanelSources()
            StaticReportSourceCommon.AddPanelToDocumentGenerator(MySource.QueryStaticReportPanel, False)
        Next
    End Sub

    ''' <summary>The report, which holds all its panels, goes to the static report generator.</summary>
    Public Sub AddAllPanelstoStaticGenerator()
        AddtoStaticReportGenerator()
    End Sub

    Public Sub OnMenuAddToStaticReportGenerator(ByVal sender As Object, ByVal e As EventArgs)
        AddtoStaticReportGenerator()
    End Sub

    ''' <summary>A panel table's selection figures (CellInfo) go to the status bar, as a designer's window does.</summary>
    Protected Overrides Sub OnQueryResultsTableSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object)
        If MyProperty = GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum.CellInfo Then FormMain.MainForm.StatusbarSetCellValues(MyData, "", "")
    End Sub

    Public Sub AddtoStaticReportGenerator()
        StaticReportSourceCommon.AddReportToStaticReportGenerator(QueryStaticReport)
    End Sub

    ''' <summary>A panel clicked becomes the current one: the menus and toolbars follow its view, as in the dashboard.</summary>
    Protected Overrides Sub OnQueryLayoutDataSource(ByRef MySender As Object, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource.PropertyEnum, ByVal MyChildProperty As Integer, ByRef MyData As Object)
        MyBase.OnQueryLayoutDataSource(MySender, MyProperty, MyChildProperty, MyData)
        If MyProperty = GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource.PropertyEnum.QUERY_SELECTED Then MenusFollowCurrentPanel()
    End Sub

    ''' <summary>The current panel shown as its graph or its table (Display 2D Graph): the menus and toolbars follow, as in the dashboard.</summary>
    Public Overrides Sub OnMenuGraph(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnMenuGraph(sender, e)
        MenusFollowCurrentPanel()
    End Sub

    Public Overrides Sub OnMenuGrid(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnMenuGrid(sender, e)
        MenusFollowCurrentPanel()
    End Sub

    Private Sub MenusFollowCurrentPanel()
        If FormMain.MainForm.IsTabChecking Then Exit Sub
        FormMain.MainForm.InitialiseMenuState()
        FormMain.MainForm.InitialiseGeneralToolbar()
        FormMain.MainForm.InitialiseApplicationToolbar()
    End Sub

End Class

End Namespace
