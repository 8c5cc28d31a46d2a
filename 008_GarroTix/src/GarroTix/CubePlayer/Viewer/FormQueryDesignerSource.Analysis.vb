' The designer's analysis commands, as the results window (FormQueryResultsSource) has them, and its local cube edit.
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

    ''' <summary>
    ''' Edit Local Cube hands on the CREATE GLOBAL CUBE statement of the cube made last: it opens in
    ''' the MDX editor, whose run makes the cube file (FormMain's LOCAL_CUBE_CREATE_1), as the
    ''' designer's own MDX opens there.
    ''' </summary>
    Protected Overrides Sub OnGeneralPropertyChanged(ByVal MyProperty As GeneralPropertyEnum, Optional ByVal LocalCubeMDX As String = "", Optional ByVal FormImageList16 As ImageList = Nothing, Optional ByVal FormImageListOLAP16 As ImageList = Nothing)
        If MyProperty = GeneralPropertyEnum.EditLocalCube Then
            FormMain.MainForm.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(QueryDesigner, LocalCubeMDX)
        Else
            MyBase.OnGeneralPropertyChanged(MyProperty, LocalCubeMDX, FormImageList16, FormImageListOLAP16)
        End If
    End Sub

End Class
End Namespace
