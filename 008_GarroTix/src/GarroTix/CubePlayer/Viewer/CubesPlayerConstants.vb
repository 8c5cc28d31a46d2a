Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' File extensions of the program's configuration files, as the catalogs and repositories
''' store them.
''' </summary>
Friend NotInheritable Class CubesPlayerConstants

    Public Const CFG_FILE_EXTENSION_ABC_ANALYSIS As String = ".abcAnalysis-cfg"
    Public Const CFG_FILE_EXTENSION_DASHBOARD As String = ".dashboard-cfg"
    Public Const CFG_FILE_EXTENSION_DESIGNER_PAGE As String = ".designer-cfg"
    Public Const CFG_FILE_EXTENSION_DYNAMICDOCUMENT As String = ".dyndoc-cfg"
    Public Const CFG_FILE_EXTENSION_STATICDOCUMENT As String = ".sreport-cfg"

End Class

End Namespace
