' Builds a dialog in code each time Show runs: a form that sizes itself around a top-down flow
' panel holding a text label and one button. Set ButtonText before calling Show.
Namespace Common.UI

    ''' <summary>
    ''' The icon a ModalMessageBox shows.
    ''' </summary>
    Public Enum MessageBoxIcons
        ''' <summary>
        ''' Show adds the system error icon only for this value.
        ''' </summary>
        StopError
    End Enum

    ''' <summary>
    ''' A message box shown modally over its owner, whose button captions are set beforehand
    ''' through ButtonText (the first entry is the button shown). Written from its callers in
    ''' CubePlayerTableSource.Commands.
    ''' </summary>
    Public Class ModalMessageBox

        ''' <summary>
        ''' Show reads only the first entry. A null array, an empty array or a null first entry
        ''' falls back to "&amp;Ok", where the ampersand makes O the button's access key.
        ''' </summary>
        Public Property ButtonText As String()

        ''' <summary>
        ''' Returns what ShowDialog returns: OK when the button is clicked, Cancel when the form is
        ''' closed from its title bar.
        ''' </summary>
        Public Function Show(ByVal MyOwner As IWin32Window, ByVal MyCaption As String, ByVal MyText As String, ByVal MyIcon As MessageBoxIcons) As DialogResult
            ' A form shown with ShowDialog is not disposed when it closes, so Using disposes it
            ' and its child controls after the call returns.
            Using MyForm As New Form
                MyForm.Text = MyCaption
                MyForm.FormBorderStyle = FormBorderStyle.FixedDialog
                MyForm.StartPosition = FormStartPosition.CenterParent
                MyForm.MinimizeBox = False
                MyForm.MaximizeBox = False
                MyForm.ShowInTaskbar = False
                ' AutoSize with GrowAndShrink fits the form to the panel, so no explicit size is
                ' ever set.
                MyForm.AutoSize = True
                MyForm.AutoSizeMode = AutoSizeMode.GrowAndShrink
                Dim MyPanel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Padding = New Padding(12)}
                ' A width of 400 with a height of 0 wraps long text at 400 pixels and lets the
                ' label grow downwards without limit.
                Dim MyLabel As New Label With {.Text = MyText, .AutoSize = True, .MaximumSize = New Size(400, 0)}
                ' The single-line If applies all three assignments only for StopError. The
                ' 40-pixel left padding keeps the text clear of the icon drawn at the left.
                If MyIcon = MessageBoxIcons.StopError Then MyLabel.Image = SystemIcons.Error.ToBitmap : MyLabel.ImageAlign = ContentAlignment.MiddleLeft : MyLabel.Padding = New Padding(40, 8, 0, 8)
                ' Setting DialogResult closes the modal form with OK when the button is clicked,
                ' so no Click handler is needed.
                Dim MyButton As New Button With {.DialogResult = DialogResult.OK, .AutoSize = True}
                MyButton.Text = If(ButtonText IsNot Nothing AndAlso ButtonText.Length > 0 AndAlso ButtonText(0) IsNot Nothing, ButtonText(0), "&Ok")
                MyPanel.Controls.Add(MyLabel)
                MyPanel.Controls.Add(MyButton)
                MyForm.Controls.Add(MyPanel)
                ' Lets Enter press the button.
                MyForm.AcceptButton = MyButton
                Return MyForm.ShowDialog(MyOwner)
            End Using
        End Function

    End Class

End Namespace
