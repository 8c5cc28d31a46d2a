Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' One entry of an imported object structure: a folder or a page, with its caption path (the
''' parts joined by "-[splitpoint]-").
''' </summary>
Public Class StructureEntry

    Public Property Type As String = ""
    Public Property Caption As String = ""

End Class

End Namespace
