Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryResultsSource

    ''' <summary>
    ''' The results window's query as a report definition to mail, written by the designer's shared
    ''' writer for the window's own query type: an editor's, or a designer's run in the workspace.
    ''' </summary>
    Friend Function GetMailReportFile(ByRef MyItemName As String) As String
        Return FormQueryDesignerSource.GetMailReportFile(Me, If(TypeOf Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner), GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)), MyItemName)
    End Function

End Class
End Namespace
