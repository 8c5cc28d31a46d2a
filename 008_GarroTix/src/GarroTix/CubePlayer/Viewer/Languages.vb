Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Culture names of the user interface languages.
''' </summary>
Friend NotInheritable Class Languages

    Public Const English As String = "en-US"

End Class

End Namespace
