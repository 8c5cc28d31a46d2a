Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryResultsSource

    ''' <summary>The results window's query as a report definition to mail, written by the designer's shared writer.</summary>
    Friend Function GetMailReportFile(ByRef MyItemName As String) As String
        Return FormQueryDesignerSource.GetMailReportFile(Me, GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor), MyItemName)
    End Function

End Class
End Namespace
