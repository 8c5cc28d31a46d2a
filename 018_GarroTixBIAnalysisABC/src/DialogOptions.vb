''' <summary>
''' Options of an ABC analysis control: its two background colours, gradient and node size. OK
''' applies them to the control, which then repaints; the caller saves them with the parameter.
''' </summary>
Public Class DialogOptions
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Friend TextBoxBackColor1 As New TextBox With {.ReadOnly = True}
    Friend TextBoxBackColor2 As New TextBox With {.ReadOnly = True}
    Friend cboGradient As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend cboNodeSize As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private mvarABCAnalysisControl As ABCAnalysisControl

    Public Sub New(ByRef MyABCAnalysisControl As ABCAnalysisControl)
        MyBase.New()
        mvarABCAnalysisControl = MyABCAnalysisControl
        Me.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_OPTIONS
        PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_OPTIONS
        ButtonOk.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_ACCEPT
        ButtonCancel.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_CANCEL
        ButtonHelp.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_HELP
        ButtonOk.Enabled = True

        ' Rows start 10 px below PanelTop and are 30 px apart: the two colour rows at myTop and
        ' myTop + 30, then the gradient list at +60 and the node-size list at +90.
        Dim myTop As Integer = PanelTop.Bottom + 10
        For Each myTextBox As TextBox In New TextBox() {TextBoxBackColor1, TextBoxBackColor2}
            myTextBox.SetBounds(10, myTop, 200, 22)
            ' The Tag ties each Select button to its own text box, so one handler serves both
            ' colour rows.
            Dim myButton As New Button With {.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_SELECT, .Tag = myTextBox}
            myButton.SetBounds(220, myTop, 80, 22)
            AddHandler myButton.Click, AddressOf OnButtonSelectColor
            Controls.Add(myTextBox)
            Controls.Add(myButton)
            myTop += 30
        Next
        cboGradient.SetBounds(10, myTop, 200, 22)
        ' The lists hold enum names, so the current value can be selected by its ToString and
        ' parsed back by name in OnButtonOkClick.
        cboGradient.Items.AddRange([Enum].GetNames(GetType(LinearGradientMode)))
        cboNodeSize.SetBounds(10, myTop + 30, 200, 22)
        cboNodeSize.Items.AddRange([Enum].GetNames(GetType(NodeSizeEnum)))
        Controls.Add(cboGradient)
        Controls.Add(cboNodeSize)

        ' The boxes keep the chosen colours only as their BackColor; nothing reaches the control
        ' before OK.
        TextBoxBackColor1.BackColor = MyABCAnalysisControl.BackColor1
        TextBoxBackColor2.BackColor = MyABCAnalysisControl.BackColor2
        cboGradient.SelectedItem = MyABCAnalysisControl.GradientMode.ToString
        cboNodeSize.SelectedItem = MyABCAnalysisControl.ABCNodeSize.ToString
    End Sub

    Private Sub OnButtonSelectColor(ByVal sender As Object, ByVal e As EventArgs)
        Dim myTextBox As TextBox = CType(CType(sender, Button).Tag, TextBox)
        Using myDialog As New ColorDialog With {.Color = myTextBox.BackColor}
            ' Cancelling the colour dialog leaves the box's previous colour.
            If myDialog.ShowDialog(Me) = DialogResult.OK Then myTextBox.BackColor = myDialog.Color
        End Using
    End Sub

    ''' <summary>
    ''' The colours are always written back, but a list with nothing selected leaves that setting of
    ''' the control as it was; mvarDialogOk tells the caller OK was chosen.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarABCAnalysisControl.BackColor1 = TextBoxBackColor1.BackColor
        mvarABCAnalysisControl.BackColor2 = TextBoxBackColor2.BackColor
        If Not cboGradient.SelectedItem Is Nothing Then mvarABCAnalysisControl.GradientMode = CType([Enum].Parse(GetType(LinearGradientMode), cboGradient.SelectedItem.ToString), LinearGradientMode)
        If Not cboNodeSize.SelectedItem Is Nothing Then mvarABCAnalysisControl.ABCNodeSize = CType([Enum].Parse(GetType(NodeSizeEnum), cboNodeSize.SelectedItem.ToString), NodeSizeEnum)
        mvarDialogOk = True
        ' Hide rather than Close keeps the form alive for the caller.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Colours picked before Cancel stay in the boxes only; the control keeps its settings.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

End Class
