Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Lets the user pick which queries of a solution are opened: each query editor's Include flag
''' is set from its check box on accept.
''' </summary>
Public Class DialogMultipleQueries
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private WithEvents ListQueries As New CheckedListBox With {.CheckOnClick = True}
    Private ReadOnly mvarSolution As Solution

    Public Sub New(ByVal MySolution As Solution)
        MyBase.New()
        mvarSolution = MySolution
        Me.Text = "Queries"
        AddField(CreateFieldTable(Me), "Open:", ListQueries)
        For i As Integer = 0 To MySolution.QueryEditors.Count - 1
            ListQueries.Items.Add(MySolution.QueryEditors(i).ItemName, MySolution.QueryEditors(i).Include)
        Next
        ButtonOk.Enabled = ListQueries.CheckedItems.Count > 0
    End Sub

    Private Sub OnItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles ListQueries.ItemCheck
        ' The event comes before the new state is stored.
        ButtonOk.Enabled = ListQueries.CheckedItems.Count + If(e.NewValue = CheckState.Checked, 1, -1) > 0
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        For i As Integer = 0 To mvarSolution.QueryEditors.Count - 1
            mvarSolution.QueryEditors(i).Include = ListQueries.GetItemChecked(i)
        Next
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
