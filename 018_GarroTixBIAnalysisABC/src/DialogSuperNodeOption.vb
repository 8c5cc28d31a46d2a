''' <summary>
''' Style of one kind of ABC node: its font, two back colours, fore and border colour and
''' gradient. The chosen values stay in the text boxes (the font, and the colours as BackColor) and
''' in Gradient, for the caller to read after OK; nothing is written to the node here.
''' </summary>
Public Class DialogSuperNodeOption
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Friend TextBoxFont As New TextBox With {.ReadOnly = True}
    Friend TextBoxBackColor1 As New TextBox With {.ReadOnly = True}
    Friend TextBoxBackColor2 As New TextBox With {.ReadOnly = True}
    Friend TextBoxForeColor As New TextBox With {.ReadOnly = True}
    Friend TextBoxBorderColor As New TextBox With {.ReadOnly = True}
    Friend cboGradient As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}

    Public Sub New(ByRef MyABCAnalysisControl As ABCAnalysisControl, ByRef MyNode As ABCAnalysisNode)
        MyBase.New()
        Me.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_OPTIONS
        ButtonOk.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_ACCEPT
        ButtonCancel.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_CANCEL
        ButtonHelp.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_HELP
        ButtonOk.Enabled = True

        Dim myTextBoxes() As TextBox = {TextBoxFont, TextBoxBackColor1, TextBoxBackColor2, TextBoxForeColor, TextBoxBorderColor}
        For myIndex As Integer = 0 To myTextBoxes.Length - 1
            Dim myTop As Integer = PanelTop.Bottom + 10 + myIndex * 30
            myTextBoxes(myIndex).SetBounds(10, myTop, 200, 22)
            Dim myButton As New Button With {.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT, .Tag = myTextBoxes(myIndex)}
            myButton.SetBounds(220, myTop, 80, 22)
            AddHandler myButton.Click, AddressOf OnButtonSelect
            Controls.Add(myTextBoxes(myIndex))
            Controls.Add(myButton)
        Next
        cboGradient.SetBounds(10, PanelTop.Bottom + 10 + myTextBoxes.Length * 30, 200, 22)
        cboGradient.Items.AddRange([Enum].GetNames(GetType(LinearGradientMode)))
        Controls.Add(cboGradient)

        PanelTop.PanelText = MyNode.Caption
        TextBoxFont.Font = MyNode.Font
        TextBoxFont.Text = MyNode.Font.FontFamily.Name
        TextBoxBackColor1.BackColor = MyNode.BackColor1
        TextBoxBackColor2.BackColor = MyNode.BackColor2
        TextBoxForeColor.BackColor = MyNode.ForeColor
        TextBoxBorderColor.BackColor = MyNode.BorderColor
        cboGradient.SelectedItem = MyNode.GradientMode.ToString
    End Sub

    ''' <summary>
    ''' The chosen gradient; None when nothing is chosen.
    ''' </summary>
    Public ReadOnly Property Gradient() As LinearGradientMode
        Get
            If cboGradient.SelectedItem Is Nothing Then Return LinearGradientMode.None
            Return CType([Enum].Parse(GetType(LinearGradientMode), cboGradient.SelectedItem.ToString), LinearGradientMode)
        End Get
    End Property

    Private Sub OnButtonSelect(ByVal sender As Object, ByVal e As EventArgs)
        Dim myTextBox As TextBox = CType(CType(sender, Button).Tag, TextBox)
        If myTextBox Is TextBoxFont Then
            Using myDialog As New FontDialog With {.Font = TextBoxFont.Font}
                If myDialog.ShowDialog(Me) = DialogResult.OK Then
                    TextBoxFont.Font = myDialog.Font
                    TextBoxFont.Text = myDialog.Font.FontFamily.Name
                End If
            End Using
        Else
            Using myDialog As New ColorDialog With {.Color = myTextBox.BackColor}
                If myDialog.ShowDialog(Me) = DialogResult.OK Then myTextBox.BackColor = myDialog.Color
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Hide keeps the form alive, so the caller can still read the chosen values.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

End Class
