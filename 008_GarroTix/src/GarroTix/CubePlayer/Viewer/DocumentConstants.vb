' Lists the full type names, namespace included, of the viewer's document forms as string
' constants in the dotted Namespace.TypeName form.
Namespace GarroTix.CubePlayer.Viewer
Friend Class DocumentConstants
    ''' <summary>
    ''' These are plain text, so renaming or moving a form class is not caught at compile time and
    ''' the matching string must be changed by hand.
    ''' </summary>
    Friend Const DOCUMENT_START_PAGE As String = "GarroTix.CubePlayer.Viewer.FormStartPage"
    Friend Const DOCUMENT_DAHBOARD_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
    Friend Const DOCUMENT_DESIGNER_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
    Friend Const DOCUMENT_PRINT_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
    Friend Const DOCUMENT_RESULTS_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
    Friend Const DOCUMENT_STATIC_REPORT_SINGLE_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
    Friend Const DOCUMENT_STATIC_REPORT_MULTI_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
    Friend Const DOCUMENT_HISTORY_EDITOR_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryHistoryEditorSource"
    ''' <summary>
    ''' This name does not follow the FormQuery...Source pattern of the other viewer forms, and
    ''' neither do the start page, MDX query, subtotals, report viewer or drill-through entries.
    ''' </summary>
    Friend Const DOCUMENT_ABC_DESIGNER_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"
    Friend Const DOCUMENT_KPI_RESULT_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormQueryKPIResultsSource"
    Friend Const DOCUMENT_MDX_QUERY_SOURCE As String = "GarroTix.CubePlayer.Viewer.FormMDXQuerySource"
    ''' <summary>
    ''' The trailing 1 is part of the type name and must stay in the text.
    ''' </summary>
    Friend Const DOCUMENT_RESULTS_SUBTOTALS As String = "GarroTix.CubePlayer.Viewer.FormQueryTableSubtotals1"
    ''' <summary>
    ''' Unlike the rest, this name lies in GarroTix.Controls.MSOlap80.InteropAdomd rather than the
    ''' viewer namespace.
    ''' </summary>
    Friend Const DOCUMENT_PRINT_SOURCE1 As String = "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource"
    Friend Const DOCUMENT_REPORT_VIEWER As String = "GarroTix.CubePlayer.Viewer.FormReportViewer"
    Friend Const DOCUMENT_QUERY_DRILLTHROUGH As String = "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
End Class
End Namespace
