' The designer's analysis commands, as the results window (FormQueryResultsSource) has them.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource

    Public Overrides Sub OnTableShowAsABC()
        If QueryTableSource Is Nothing Then Exit Sub
        Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.ABCAnalysis.FormABCAnalysisView(QueryTableSource)
        MyView.Show(FormMain.MainForm)
    End Sub

    Public Overrides Sub OnTableShowAsDistribution()
        If QueryTableSource Is Nothing Then Exit Sub
        Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.FormDistributionAnalysisView(QueryTableSource)
        MyView.Show(FormMain.MainForm)
    End Sub

    Public Overrides Sub OnTableShowAsRangeAnalysis()
        If QueryTableSource Is Nothing Then Exit Sub
        Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.RangeAnalysis.FormRangeAnalysisView(QueryTableSource)
        MyView.Show(FormMain.MainForm)
    End Sub

End Class
End Namespace
