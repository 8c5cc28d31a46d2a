' The table and 2D graph sources of the dashboard are those of its current panel, as in the
' static report's multi-panel form; the main form's table and graph commands read them.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource

    Public Overrides ReadOnly Property CubePlayerResultsTableSource() As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
        Get
            If CurrentPanelSource Is Nothing Then Return Nothing
            Return CurrentPanelSource.CubePlayerResultsTableSource
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsGraph2DSource() As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource
        Get
            If CurrentPanelSource Is Nothing Then Return Nothing
            Return CurrentPanelSource.CubePlayerResultsGraph2DSource
        End Get
    End Property

    ''' <summary>
    ''' Shows a panel just added to the dashboard in the tree (DashBoardExplorer): a smart panel is
    ''' added to the viewer of its group, as AddPanels does for each panel of a group.
    ''' </summary>
    Friend Sub AddQueryLayoutPanel(ByVal MyPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
        If MyPanel Is Nothing OrElse MainPanelGroup Is Nothing OrElse MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
        For Each MyPanelViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer In MainPanelGroup.SmartPanelGroups
            If MyPanelViewer.Tag Is MyPanel.QueryDashBoardGroup Then
                Dim MySmartPanel As New GarroTix.Controls.SmartPanel.SmartPanel
                MySmartPanel.SmartPanelViewer = MyPanelViewer
                MySmartPanel.Name = MyPanel.ItemName
                MySmartPanel.Tag = MyPanel
                If MyPanel.Lag > 0 AndAlso MyPanel.Lag <= 100 Then MySmartPanel.Lag = MyPanel.Lag
                AddHandler MySmartPanel.DragDrop, AddressOf OnSmartDragDrop
                AddHandler MySmartPanel.DragOver, AddressOf OnSmartDragOver
                MySmartPanel.AllowDrop = True
                MyPanelViewer.SmartPanels.Add(MySmartPanel)
                AddPanelSource(MySmartPanel)
                MyPanelViewer.ArrangePanels()
                Exit Sub
            End If
        Next
    End Sub

End Class
End Namespace
