Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain

    ''' <summary>
    ''' A drill-through asked for from a query editor's results runs as RunDrillThrough.
    ''' </summary>
    Friend Sub RunActionAsDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action, ByVal QEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, Optional ByVal IsItFromOutside As Boolean = False)
        RunDrillThrough(MyAction, QEditor, IsItFromOutside)
    End Sub

    ''' <summary>
    ''' A drill-through with no query document behind it (a table outside a form).
    ''' </summary>
    Friend Sub RunActionAsDrillThrough(ByRef MyAction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)
        RunActionAsDrillThrough(MyAction, CType(Nothing, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner), False)
    End Sub

End Class
End Namespace
