' Dialog that reads a line number and passes it to the owning FormMDXQuerySource through GotoLine.
' Key filtering in the text box admits only digits and Backspace, OK is enabled only for non-blank
' text, and Enter or Escape on the form run the button handlers.
Namespace GarroTix.CubePlayer.Viewer
Public Class FormGotoLine

    Private mvarFormMDXQuerySource As FormMDXQuerySource

    Public Sub New(ByRef MyFormMDXQuerySource As FormMDXQuerySource)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarFormMDXQuerySource = MyFormMDXQuerySource

        ' Lets OnMeKeyDown see Enter and Escape before the text box handles them.
        Me.KeyPreview = True

    End Sub

    Public ReadOnly Property FormMDXQuerySource() As FormMDXQuerySource
        Get
            Return mvarFormMDXQuerySource
        End Get
    End Property

    Private Sub txtLine_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLine.KeyDown
        Dim accept As Boolean = True
        ' Key codes 48 to 57 are the top-row digit keys D0 to D9; numeric keypad digits fall
        ' through and are suppressed.
        If (((e.KeyCode >= 48) AndAlso (e.KeyCode <= 57)) = accept) Then Exit Sub
        If (accept = (e.KeyCode = Keys.Back)) Then Exit Sub
        e.SuppressKeyPress = True
    End Sub

    Private Sub txtLine_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLine.TextChanged
        cmdOk.Enabled = txtLine.Text.Trim.Length > 0
    End Sub

    Private Sub OnButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try
            ' A conversion failure, such as an overflowing value, lands in the Catch and is shown
            ' as an error box.
            Dim LineNumber As Integer = Convert.ToInt32(txtLine.Text.Trim())
            Me.FormMDXQuerySource.GotoLine(LineNumber)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnButtonCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If cmdOk.Enabled = False Then Exit Sub
                ' Enter runs OK and then hides the dialog, even after an error message.
                OnButtonOkClick(Nothing, EventArgs.Empty)
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
        End Select
    End Sub

End Class
End Namespace
