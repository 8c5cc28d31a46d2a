Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's window for a static report of one panel: the report form of the result forms,
''' laid out for the panel it is opened on.
''' </summary>
Public Class FormQueryStaticReportSingleSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryStaticReportSingleSource

    Public Sub New(ByRef MyItem As QueryStaticReportPanel)
        MyBase.New()
        InitialiseControls(MyItem)
    End Sub

    Private mvarLastTab As String = ""

    ''' <summary>The tab of the main form's ribbon that was shown with this window.</summary>
    Public Property LastTab() As String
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

End Class

End Namespace
