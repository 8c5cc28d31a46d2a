' Shows one check box that asks whether the current start page becomes the default. The caller
' reads the answer from IsDefault after the dialog closes.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Asks whether the current start page becomes the default one.
''' </summary>
Public Class DialogStartPageOption
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private ReadOnly CheckBoxDefault As New CheckBox With {.Text = "Use this start page as the default", .AutoSize = True}

    Public Sub New()
        MyBase.New()
        Me.Text = "Start page"
        AddField(CreateFieldTable(Me), "", CheckBoxDefault)
        ' OK can be used without touching the box, and IsDefault then returns False.
        ButtonOk.Enabled = True
    End Sub

    Public ReadOnly Property IsDefault() As Boolean
        Get
            ' The box state is returned whichever button closed the dialog.
            Return CheckBoxDefault.Checked
        End Get
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
