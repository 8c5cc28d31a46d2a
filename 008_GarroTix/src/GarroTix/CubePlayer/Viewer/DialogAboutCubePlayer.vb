Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Shows the program's name, version and licence state. No licence is read here, so the copy is
''' always shown as unregistered (or free when the caller says so); nothing can be registered
''' from this dialog.
''' </summary>
Public Class DialogAboutCubePlayer
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Public Sub New(ByVal MyIsItFree As Boolean)
        MyBase.New()
        Me.Text = "About CubePlayer"
        Dim table As TableLayoutPanel = CreateFieldTable(Me)
        AddField(table, "Product:", New Label With {.Text = Application.ProductName, .AutoSize = True})
        AddField(table, "Version:", New Label With {.Text = Application.ProductVersion, .AutoSize = True})
        AddField(table, "Licence:", New Label With {.Text = If(MyIsItFree, "Free copy", "Unregistered copy"), .AutoSize = True})
        ButtonOk.Enabled = True
        ButtonCancel.Visible = False
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Nothing was registered, so DialogOk stays False and the caption is left as it is.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class

End Namespace
