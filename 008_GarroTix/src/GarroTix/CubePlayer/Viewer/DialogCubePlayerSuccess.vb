' Shows a thank-you and credits dialog. The constructor takes the main form's icon and fills the
' OK button and six labels from localized resources. The OK override records acceptance in
' mvarDialogOk and hides the form.
Namespace GarroTix.CubePlayer.Viewer
Public Class DialogCubePlayerSuccess

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Try

            Me.Icon = FormMain.MainForm.Icon

            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ' The two resource strings are joined with a line break, so they show on separate
            ' lines of the same label.
            Label1.Text = My.Resources.CubePlayerLocalization.Z00040_DESIGNEDBY & vbCrLf & My.Resources.CubePlayerLocalization.Z00040_WE_WOULD_LIKE
            Label3.Text = My.Resources.CubePlayerLocalization.Z00040_WEI
            Label6.Text = My.Resources.CubePlayerLocalization.Z00040_CODEPROJECT
            Label5.Text = My.Resources.CubePlayerLocalization.Z00040_CUSTOMERS
            Label2.Text = My.Resources.CubePlayerLocalization.Z00040_COLLEGUES
            Label4.Text = My.Resources.CubePlayerLocalization.Z00040_THANKYOU


        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' The flag is set before hiding, so the caller sees acceptance once the form is gone.
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub
End Class
End Namespace
