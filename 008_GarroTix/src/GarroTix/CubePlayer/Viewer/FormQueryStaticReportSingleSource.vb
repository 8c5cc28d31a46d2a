Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's window for a static report of one panel: the report form of the result forms,
''' laid out for the panel it is opened on.
''' </summary>
Public Class FormQueryStaticReportSingleSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportSingleSource
    Implements GarroTix.Utility.Documents.ISavableDocument

    Public Sub New(ByRef MyItem As QueryStaticReportPanel)
        MyBase.New()
        ' The table panel and its source (with the main window's pictures) come before the
        ' panel's layout, which sizes them, and before the query, which fills them.
        ImageList16 = FormMain.MainForm.ImageList16
        ImageList16Olap = FormMain.MainForm.ImageList16Olap
        ImageList16KPI = FormMain.MainForm.ImageList16KPI
        ImageList32KPI = FormMain.MainForm.ImageList32KPI
        InitialiseControls()
        InitialiseControls(MyItem)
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

    ''' <summary>The report panel this window shows (its Tag).</summary>
    Private ReadOnly Property ReportPanel() As QueryStaticReportPanel
        Get
            Return TryCast(Me.Tag, QueryStaticReportPanel)
        End Get
    End Property

    Public Property MultidimensionalExpression() As String Implements GarroTix.Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            If ReportPanel Is Nothing Then Return ""
            Return ReportPanel.MdxCommand
        End Get
        Set(ByVal value As String)
            ' The query is the report panel's, as in the MDX editor's document.
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            If ReportPanel Is Nothing Then Return ""
            Return ReportPanel.ServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            If ReportPanel Is Nothing Then Return ""
            Return ReportPanel.DatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            If ReportPanel Is Nothing Then Return ""
            Return ReportPanel.CubeName
        End Get
    End Property

    Public Overrides Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements GarroTix.Utility.Documents.ISavableDocument.OnSave
        MyBase.OnSave(MySender, MyEvent)
    End Sub

    ''' <summary>
    ''' The main form's save commands: the Excel buttons (MiniGraph) export the table. Other types
    ''' are not offered for static reports and return False.
    ''' </summary>
    Public Function Save(ByVal type As GarroTix.Utility.Management.DocumentType) As Boolean Implements GarroTix.Utility.Documents.ISavableDocument.Save
        Select Case type
            Case GarroTix.Utility.Management.DocumentType.MiniGraph, GarroTix.Utility.Management.DocumentType.ExportExcel, GarroTix.Utility.Management.DocumentType.XLSX
                OnMenuExportToExcel(Nothing, EventArgs.Empty)
            Case Else
                Return False
        End Select
        Return True
    End Function

    Public Overrides Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As EventArgs)
        If ReportPanel Is Nothing OrElse Not IsTableDisplayEnabled Then Exit Sub
        StaticReportSourceCommon.ExportToExcel(Me, ReportPanel.ItemName, {ReportPanel.ItemName}, {CubePlayerResultsTableSource.GridQueryControl})
    End Sub

    Public Overridable Sub OnNotes(ByVal sender As Object, ByVal e As EventArgs)
        If CubePlayerResultsTableSource Is Nothing Then Exit Sub
        CubePlayerResultsTableSource.OnShowNotes(sender, e)
    End Sub

    ''' <summary>The report holding the panel, as a file to mail; "" when there is none.</summary>
    Friend Function GetMailFile(ByRef MyItemName As String) As String
        If ReportPanel Is Nothing Then Return ""
        Return StaticReportSourceCommon.GetMailReportFile(ReportPanel.QueryStaticReport, MyItemName)
    End Function

    ''' <summary>The panel's table as shown, as an Excel file to mail; "" when there is none.</summary>
    Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
        If ReportPanel Is Nothing OrElse CubePlayerResultsTableSource Is Nothing Then Return ""
        MyItemName = ReportPanel.ItemName
        Return MailAttachments.ExcelFile(CubePlayerResultsTableSource.GridQueryControl, MyItemName)
    End Function

    ''' <summary>The panel's query is opened live from the cube in a window of its own.</summary>
    Public Overrides Sub OnMenuTableConnect(ByVal sender As Object, ByVal e As EventArgs)
        StaticReportSourceCommon.LoadPanelInWorkspace(ReportPanel, True)
    End Sub

    Public Sub OnMenuAddToDynamicDocumentGenerator(ByVal sender As Object, ByVal e As EventArgs)
        StaticReportSourceCommon.AddPanelToDocumentGenerator(ReportPanel, True)
    End Sub

    Public Sub OnMenuAddToStaticReportGenerator(ByVal sender As Object, ByVal e As EventArgs)
        If ReportPanel Is Nothing Then Exit Sub
        StaticReportSourceCommon.AddReportToStaticReportGenerator(ReportPanel.QueryStaticReport)
    End Sub

    ''' <summary>The table's Show As switched: the ribbon's Show As shows the view drawn; a selection's figures (CellInfo) go to the status bar; both as a designer's window does.</summary>
    Protected Overrides Sub OnQueryResultsTableSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum, ByRef MyData As Object)
        If MyProperty = GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum.StaticResultsModeTable Then FormMain.MainForm.SetCheckedStateForTable()
        If MyProperty = GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource.PropertyEnum.CellInfo Then FormMain.MainForm.StatusbarSetCellValues(MyData, "", "")
    End Sub

    ''' <summary>
    ''' The graph panel shown or removed: the graph commands (its Selected Measure among them) follow
    ''' it, as in the results window.
    ''' </summary>
    Public Overrides Sub OnShowGraph2D(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        MyBase.OnShowGraph2D(MySender, MyEvent)
        If FormMain.MainForm.IsTabChecking = False Then
            FormMain.MainForm.InitialiseMenuState()
            FormMain.MainForm.InitialiseGeneralToolbar()
            FormMain.MainForm.InitialiseApplicationToolbar()
        End If
    End Sub

End Class

End Namespace
