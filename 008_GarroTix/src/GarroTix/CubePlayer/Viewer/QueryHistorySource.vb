' Declares an empty class with no members or behaviour.
Namespace GarroTix.CubePlayer.Viewer
Public Class QueryHistorySource

End Class
End Namespace
