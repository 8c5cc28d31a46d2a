' Open With and Browse of the selected file, as the start page's items of those names do.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class LocalFilesRepostioryExplorer

    ''' <summary>
    ''' The file and the folder shown for the selected local or catalog file; False for any other
    ''' node.
    ''' </summary>
    Private Function GetSelectedFile(ByRef MyFile As String, ByRef MyFolder As String) As Boolean
        If TreeViewControl.SelectedNode Is Nothing OrElse TreeViewControl.SelectedNode.Tag Is Nothing Then Return False
        Select Case True
            Case TypeOf TreeViewControl.SelectedNode.Tag Is LocalRepositoryFile
                Dim oLocalFile As LocalRepositoryFile = CType(TreeViewControl.SelectedNode.Tag, LocalRepositoryFile)
                MyFile = oLocalFile.DisplayFile
                MyFolder = oLocalFile.DisplayLocation
            Case TypeOf TreeViewControl.SelectedNode.Tag Is CPCatalogFile
                Dim oCatalogFile As CPCatalogFile = CType(TreeViewControl.SelectedNode.Tag, CPCatalogFile)
                MyFile = oCatalogFile.DisplayFile
                MyFolder = oCatalogFile.DisplayLocation
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Opens the file with the external designer from the configuration.
    ''' </summary>
    Private Sub OnMenuOpenWith(ByVal sender As Object, ByVal e As EventArgs) Handles MenuOpenWith.Click
        Dim strFile As String = "", strFolder As String = ""
        If Not GetSelectedFile(strFile, strFolder) Then Exit Sub
        Try
            Dim strApplication As String = FormMain.MainForm.CPConfiguration.Designer.SX4.Trim()
            If String.IsNullOrEmpty(strApplication) Then
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP & "." & vbCrLf & My.Resources.CubePlayerLocalization.Z00128_APP_1 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Process.Start(strApplication, """" & strFile.Replace("\"c, IO.Path.DirectorySeparatorChar) & """")
        Catch ex As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP_ERR & "." & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file's folder in the default file browser.
    ''' </summary>
    Private Sub OnMenuBrowse(ByVal sender As Object, ByVal e As EventArgs) Handles MenuBrowse.Click
        Dim strFile As String = "", strFolder As String = ""
        If Not GetSelectedFile(strFile, strFolder) Then Exit Sub
        Try
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' Mono's shell open of a folder fails even where the desktop's opener is there, so
                ' the folder goes to that opener, in this system's separators.
                Process.Start("xdg-open", """" & strFolder.Replace("\"c, IO.Path.DirectorySeparatorChar) & """")
            Else
                Process.Start("""" & strFolder & """")
            End If
        Catch ex As Exception
            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00128_APP_ERR & "." & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

End Class
End Namespace
