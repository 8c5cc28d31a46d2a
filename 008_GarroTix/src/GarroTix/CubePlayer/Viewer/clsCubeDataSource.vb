Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The data source of a saved file, as GlobalVariables.CubeDataSource names it. Nothing assigns
''' or reads one, so the class carries no members.
''' </summary>
Public Class clsCubeDataSource
End Class

End Namespace
