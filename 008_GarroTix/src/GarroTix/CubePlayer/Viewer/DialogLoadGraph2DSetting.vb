' Lists the solution client's graph settings by ItemName when InitialiseControlState is called.
' The constructor leaves the list empty, so that call must come before the dialog is shown. The
' accepted setting is not stored when it is picked. It is looked up by its name in the client's
' collection each time CPGraph2DSetting is read.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Lists the registered graph settings of the solution client; the accepted one is returned in
''' CPGraph2DSetting.
''' </summary>
Public Class DialogLoadGraph2DSetting
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private WithEvents ListSettings As New ListBox

    Public Sub New()
        MyBase.New()
        Me.Text = "Graph settings"
        AddField(CreateFieldTable(Me), "Settings:", ListSettings)
    End Sub

    Public Sub InitialiseControlState()
        ListSettings.Items.Clear()
        Dim settings As CPGraph2DSettings = FormMain.MainForm.SolutionClient.CPGraph2DSettings
        ' Without a collection the list stays empty, so there is no selection and no setting can
        ' be returned.
        If settings Is Nothing Then Exit Sub
        For Each setting As CPGraph2DSetting In settings
            ListSettings.Items.Add(setting.ItemName)
        Next
    End Sub

    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting
        Get
            If ListSettings.SelectedItem Is Nothing Then Return Nothing
            Return FormMain.MainForm.SolutionClient.CPGraph2DSettings.Item(CStr(ListSettings.SelectedItem))
        End Get
    End Property

    Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListSettings.SelectedIndexChanged
        ButtonOk.Enabled = ListSettings.SelectedItem IsNot Nothing
    End Sub

    Private Sub OnDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListSettings.DoubleClick
        ' A double-click accepts only when a setting is selected, following the same rule that
        ' enables the OK button.
        If ButtonOk.Enabled Then OnButtonOkClick(Nothing, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
