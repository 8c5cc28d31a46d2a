Namespace GarroTix.CubePlayer.Viewer
Partial Class DockContentGraph2DStyle
    Inherits DockingManager.DockContent

End Class
End Namespace
