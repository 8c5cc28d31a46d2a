' The dashboard as a savable document of the main window (FormMain.ActiveDocument): its query
' and connection are those of the current panel, and the save commands run the dashboard's own
' exports.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource

    Private mvarDocumentLastTab As String = "RTTable"

    Public Property LastTab() As String Implements GarroTix.Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarDocumentLastTab
        End Get
        Set(ByVal value As String)
            mvarDocumentLastTab = value
        End Set
    End Property

    Private ReadOnly Property CurrentPanelResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult
        Get
            If CurrentPanelSource Is Nothing Then Return Nothing
            Return CurrentPanelSource.QueryTableResult
        End Get
    End Property

    Public Property MultidimensionalExpression() As String Implements GarroTix.Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            If CurrentPanelResult Is Nothing Then Return ""
            Return CurrentPanelResult.SourceMdx
        End Get
        Set(ByVal value As String)
            ' The panels' queries come from their items, as in the MDX editor's document.
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            If CurrentPanelResult Is Nothing OrElse CurrentPanelResult.SelectedCube Is Nothing Then Return ""
            Return CurrentPanelResult.SelectedCube.Server.NetworkName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            If CurrentPanelResult Is Nothing OrElse CurrentPanelResult.SelectedCube Is Nothing Then Return ""
            Return CurrentPanelResult.SelectedCube.Database.Name
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            If CurrentPanelResult Is Nothing OrElse CurrentPanelResult.SelectedCube Is Nothing Then Return ""
            Return CurrentPanelResult.SelectedCube.Name
        End Get
    End Property

    ''' <summary>
    ''' The main form's save commands: Excel buttons (MiniGraph) export the panels to Excel, report
    ''' server buttons (RDL) publish to Reporting Services, Report saves a static report and MDox
    ''' saves the dashboard. Other types are not offered for dashboards and return False.
    ''' </summary>
    Public Function Save(ByVal type As GarroTix.Utility.Management.DocumentType) As Boolean Implements GarroTix.Utility.Documents.ISavableDocument.Save
        Select Case type
            Case GarroTix.Utility.Management.DocumentType.MiniGraph, GarroTix.Utility.Management.DocumentType.ExportExcel, GarroTix.Utility.Management.DocumentType.XLSX
                ExportToExcel()
            Case GarroTix.Utility.Management.DocumentType.RDL
                OnExportToReportingServices()
            Case GarroTix.Utility.Management.DocumentType.Report
                OnSaveAsStaticReport()
            Case GarroTix.Utility.Management.DocumentType.MDox
                OnSave(Nothing, EventArgs.Empty)
            Case Else
                Return False
        End Select
        Return True
    End Function

End Class
End Namespace
