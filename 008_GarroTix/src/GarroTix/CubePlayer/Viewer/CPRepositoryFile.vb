Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' A document file of the remote files repository: read like any existing file, shown as
''' coming from the repository.
''' </summary>
Public Class CPRepositoryFile
    Inherits CPExistingFile

    Public Sub New(ByVal MyFileName As String)
        MyBase.New(MyFileName)
    End Sub

    Public Sub New(ByVal MyFileInfo As IO.FileInfo)
        MyBase.New(MyFileInfo)
    End Sub

    Protected Overrides ReadOnly Property SourceName() As String
        Get
            Return "Repository"
        End Get
    End Property

End Class

End Namespace
