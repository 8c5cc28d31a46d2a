Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The bottom panel that shows the ABC analysis' pareto graph of the active analysis.
''' </summary>
Public Class DockContentABCGraph2DPareto
    Inherits GarroTix.DockingManager.DockContent

    Public Sub New()
        MyBase.New()
        Me.HideOnClose = True
        Me.DockAreas = GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight Or _
                       GarroTix.DockingManager.DockAreas.DockTop Or GarroTix.DockingManager.DockAreas.DockBottom
    End Sub

    ''' <summary>
    ''' Shows only the given graph, filling the panel; Nothing leaves the panel empty. The previous
    ''' graph is removed, not disposed: its analysis still owns it.
    ''' </summary>
    Friend Sub ViewItem(ByVal MySource As Control)
        Me.Controls.Clear()
        If MySource Is Nothing Then Return
        MySource.Dock = DockStyle.Fill
        Me.Controls.Add(MySource)
    End Sub

End Class

End Namespace
