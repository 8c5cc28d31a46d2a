Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class WorkspaceExplorer

    ''' <summary>
    ''' The first query editor of the workspace's solutions on the connection's server, database and
    ''' cube (a connection dropped on a dashboard panel runs it), or Nothing when there is none.
    ''' </summary>
    Friend Function GetEditorFromConnection(ByVal MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection) As QueryEditor
        If MyConnection Is Nothing OrElse Project Is Nothing OrElse Project.Solutions Is Nothing Then Return Nothing
        For Each MySolution As Solution In Project.Solutions
            If String.Equals(MySolution.ServerName, MyConnection.ServerName, StringComparison.OrdinalIgnoreCase) AndAlso _
               String.Equals(MySolution.DatabaseName, MyConnection.DatabaseName, StringComparison.OrdinalIgnoreCase) AndAlso _
               String.Equals(MySolution.CubeName, MyConnection.CubeName, StringComparison.OrdinalIgnoreCase) AndAlso _
               MySolution.QueryEditors IsNot Nothing AndAlso MySolution.QueryEditors.Count > 0 Then
                Return MySolution.QueryEditors(0)
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
