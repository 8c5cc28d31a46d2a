Namespace GarroTix.CubePlayer.Viewer
Partial Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

End Class
End Namespace
