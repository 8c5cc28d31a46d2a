Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DocumentExplorer

    ''' <summary>
    ''' Creates the tree's context menu, which InitialiseControlState fills.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        PopupMenu = New Windows.Forms.ContextMenuStrip()
    End Sub

    ''' <summary>
    ''' The document could not be stored or registered: the caller stops after this message.
    ''' </summary>
    Private Sub ErrorMessage_CouldNotAdd()
        MessageBox.Show("Could not add the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' The old document could not be unregistered or its file deleted: nothing is written.
    ''' </summary>
    Private Sub ErrorMessage_CouldNotReplace()
        MessageBox.Show("Could not add the dynamic document." & vbCrLf & "Could not replace the dynamic document.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Private Sub ErrorMessage_CouldNotAddDocumentNotValid()
        MessageBox.Show("Could not add the dynamic document." & vbCrLf & "Dynamic document is not valid.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Runs a document of the remote files repository: listed in the tree (and run when
    ''' MyOpenItem) as GetSolutionFromRFR lists it, or only run, as a local repository document is.
    ''' </summary>
    Friend Sub AddRepositoryDynamicDocument(ByVal MyRepositoryFile As GarroTix.Compatibility.RepositoryFile, Optional ByVal MyOpenItem As Boolean = True, Optional ByVal MyShowInTree As Boolean = True)
        If MyRepositoryFile Is Nothing OrElse MyRepositoryFile.FileInfo Is Nothing Then Exit Sub
        If MyShowInTree Then
            Dim MySolution As Solution = GetSolutionFromRFR(MyRepositoryFile)
            If MySolution IsNot Nothing AndAlso MyOpenItem Then ExecuteItem(MySolution)
        Else
            AddLocalRepositoryDynamicDocument(New LocalRepositoryFile(MyRepositoryFile.FileInfo), False)
        End If
    End Sub

End Class
End Namespace
