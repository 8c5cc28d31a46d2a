' The designer's View KPIs command (the KPIs tab's menu), as the main window keeps its documents.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource

    ''' <summary>
    ''' The cube's KPIs open in a KPI results document; its Tag is the KPIs, which its print
    ''' commands read.
    ''' </summary>
    Protected Overrides Sub OnShowKPIS(ByRef MyData As Object)
        Dim MyKPIs As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIs = TryCast(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIs)
        If MyKPIs Is Nothing OrElse MyKPIs.Cube Is Nothing Then Exit Sub
        Dim MyResults As New FormQueryKPIResultsSource
        MyResults.Text = MyKPIs.Cube.Name & " KPIs"
        MyResults.TabText = MyResults.Text
        MyResults.DockAreas = GarroTix.DockingManager.DockAreas.Document
        MyResults.Tag = MyKPIs
        MyResults.DockPanel = FormMain.MainForm.DockingManager
        MyResults.Show()
        MyResults.ExecuteQuery(MyKPIs)
    End Sub

End Class
End Namespace
