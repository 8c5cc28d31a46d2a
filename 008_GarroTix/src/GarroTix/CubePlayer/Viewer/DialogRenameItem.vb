Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Asks for a new name of an item. Accept is enabled only for a non-empty name that none of the
''' other items carries (case-insensitive); the unchanged name is also accepted.
''' </summary>
Public Class DialogRenameItem
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private WithEvents TextBoxName As New TextBox
    Private ReadOnly mvarOldName As String
    Private ReadOnly mvarNames As New List(Of String)

    Public Sub New(ByVal MyOldName As String, ByVal MyNames As IEnumerable)
        MyBase.New()
        mvarOldName = If(MyOldName, "")
        If MyNames IsNot Nothing Then
            For Each name As Object In MyNames
                If name IsNot Nothing Then mvarNames.Add(name.ToString.ToUpper)
            Next
        End If
        Me.Text = "Rename"
        AddField(CreateFieldTable(Me), "Name:", TextBoxName)
        TextBoxName.Text = mvarOldName
    End Sub

    Public ReadOnly Property NewName() As String
        Get
            Return TextBoxName.Text.Trim
        End Get
    End Property

    Private Sub OnNameChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxName.TextChanged
        Dim name As String = NewName.ToUpper
        ButtonOk.Enabled = name.Length > 0 AndAlso (name = mvarOldName.ToUpper OrElse Not mvarNames.Contains(name))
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
