Imports System.IO

Namespace GarroTix.Utility.Recovery

''' <summary>
''' Finds the workspaces left in a folder by a session that did not end cleanly (one project file
''' per workspace, e.g. Workspace.project-cfg) and puts their unsaved dashboards back into them.
''' </summary>
Public Class RecoveryEngine

    Private ReadOnly mvarWorkspaces As New List(Of RecoveryWorkspace)

    ''' <summary>
    ''' Reads every "*.extension" project file directly in folder. A missing folder gives no
    ''' workspaces.
    ''' </summary>
    Public Sub New(ByVal folder As String, ByVal extension As String)
        If Not Directory.Exists(folder) Then Return
        For Each projectFile As String In Directory.GetFiles(folder, "*." & extension)
            mvarWorkspaces.Add(New RecoveryWorkspace(projectFile))
        Next
    End Sub

    Public ReadOnly Property Workspaces() As List(Of RecoveryWorkspace)
        Get
            Return mvarWorkspaces
        End Get
    End Property

    ''' <summary>
    ''' Adds each workspace's dashboards waiting in its Workspace.Dashboards folder to the solution
    ''' of that name and writes the project file back.
    ''' </summary>
    Public Sub RecoverDashboards(ByVal solutionName As String)
        For Each ws As RecoveryWorkspace In mvarWorkspaces
            If ws.DashboardsToRecover Is Nothing OrElse ws.DashboardsToRecover.Count = 0 Then Continue For
            For Each dashboard As RecoveryDashboard In ws.DashboardsToRecover
                ws.AddRecoveredDashboardNode(solutionName, dashboard.Name)
            Next
            ws.WriteProject()
        Next
    End Sub

End Class

End Namespace
