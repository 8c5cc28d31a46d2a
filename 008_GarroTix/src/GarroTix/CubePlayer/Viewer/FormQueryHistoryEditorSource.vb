' A docked window that shows the MDX text of one CPHistory entry with headers hidden.
' InitialiseControlState must be called after construction to bind the entry, which QueryHistory
' then returns. OnClose has an event-handler signature and just closes the form.
Namespace GarroTix.CubePlayer.Viewer
Public Class FormQueryHistoryEditorSource
    Inherits GarroTix.DockingManager.DockContent

    Private mvarQueryHistory As CPHistory

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Sub InitialiseControlState(ByVal MyItem As CPHistory)
        mvarQueryHistory = MyItem
        QueryHistorySourceControl.ShowHeaders = False
        QueryHistorySourceControl.MdxCommand = MyItem.MdxCommand
    End Sub

    Public ReadOnly Property QueryHistory() As CPHistory
        Get
            Return mvarQueryHistory
        End Get
    End Property

    Public Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        Me.Close()
    End Sub

End Class
End Namespace
