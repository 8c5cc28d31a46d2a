Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports GarroTix.Windows
Imports GarroTix.CP3.Expressions
Imports GarroTix.DockingManager
Imports C1.Win.C1Chart3D
Imports GarroTix.Utility
Imports C1.Win.C1Ribbon
Imports CubesPlayer.RibbonStyle
Imports CubesPlayer.Viewer.My

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class DockContentGraph2DStyle
        Inherits GarroTix.DockingManager.DockContent

    End Class

End Namespace
