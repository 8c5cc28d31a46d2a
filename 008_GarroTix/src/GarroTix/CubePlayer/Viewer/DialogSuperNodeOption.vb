' Lets the user edit one super node's display style: the header shows the node's caption, and the
' controls hold its font, two background colors, fore color, border color and gradient mode. The
' constructor copies the node's current values into the controls. Each Select button opens a
' shared font or color dialog seeded with the current value and writes back only on OK. OK and
' Cancel set mvarDialogOk and hide the form instead of closing it, so the caller can still read
' the chosen values from the controls and the Gradient property; the node itself is not changed
' here.
Imports Cydalio.SuperLibrary.Controls

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogSuperNodeOption
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Windows Form Designer generated code "

    Public Sub New(ByRef MySuperNode As DimensionTree.SuperNode)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Try

            ' Any exception here is swallowed, so a missing icon does not stop the setup that
            ' follows.
            Me.Icon = FormMain.MainForm.Icon

        Catch ex As Exception
        End Try

        ' An exception anywhere below silently ends setup partway, leaving later controls at their
        ' designer defaults; for example, a node whose Font is Nothing throws at the FontFamily
        ' read, so the colors and gradient are never loaded.
        Try

            PanelTop.PanelText = MySuperNode.Caption

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonSelectFont.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonSelectBackColor1.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonSelectBackColor2.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonSelectBorderColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonSelectForeColor.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT

            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            ' The order of these items is the mapping both Select Case blocks rely on: index 0 is
            ' Horizontal through index 4 Vertical, so adding or reordering items means changing
            ' all three places together.
            cboGradient.Items.Clear()

            cboGradient.Items.Add(DimensionTree.SuperLinearGradientMode.Horizontal.ToString)
            cboGradient.Items.Add(DimensionTree.SuperLinearGradientMode.ForwardDiagonal.ToString)
            cboGradient.Items.Add(DimensionTree.SuperLinearGradientMode.BackwardDiagonal.ToString)
            cboGradient.Items.Add(DimensionTree.SuperLinearGradientMode.ToCenter.ToString)
            cboGradient.Items.Add(DimensionTree.SuperLinearGradientMode.Vertical.ToString)

            TextBoxFont.Font = MySuperNode.Font
            TextBoxFont.Text = MySuperNode.Font.FontFamily.Name

            TextBoxBackColor1.BackColor = MySuperNode.BackColor1
            TextBoxBackColor2.BackColor = MySuperNode.BackColor2
            TextBoxForeColor.BackColor = MySuperNode.ForeColor
            TextBoxBorderColor.BackColor = MySuperNode.BorderColor

            ' A GradientMode outside these five cases matches nothing, so no item is selected and
            ' SelectedIndex stays -1.
            Select Case MySuperNode.GradientMode

                Case DimensionTree.SuperLinearGradientMode.Horizontal
                    cboGradient.SelectedIndex = 0

                Case DimensionTree.SuperLinearGradientMode.ForwardDiagonal
                    cboGradient.SelectedIndex = 1

                Case DimensionTree.SuperLinearGradientMode.BackwardDiagonal
                    cboGradient.SelectedIndex = 2

                Case DimensionTree.SuperLinearGradientMode.ToCenter
                    cboGradient.SelectedIndex = 3

                Case DimensionTree.SuperLinearGradientMode.Vertical
                    cboGradient.SelectedIndex = 4

            End Select

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Read Only Property"

    ''' <summary>
    ''' Maps the selected index back to the mode, e.g. index 3 gives ToCenter; with no selection
    ''' (-1) no case returns, so the getter yields the enum's default value.
    ''' </summary>
    Public ReadOnly Property Gradient() As DimensionTree.SuperLinearGradientMode
        Get

            Select Case cboGradient.SelectedIndex
                Case 0
                    Return DimensionTree.SuperLinearGradientMode.Horizontal
                Case 1
                    Return DimensionTree.SuperLinearGradientMode.ForwardDiagonal
                Case 2
                    Return DimensionTree.SuperLinearGradientMode.BackwardDiagonal
                Case 3
                    Return DimensionTree.SuperLinearGradientMode.ToCenter
                Case 4
                    Return DimensionTree.SuperLinearGradientMode.Vertical
            End Select

        End Get

    End Property

#End Region

#Region "Events"

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)

        ' Hiding rather than closing keeps the dialog and its controls alive for the caller, who
        ' checks the flag to decide whether to apply them.
        mvarDialogOk = False
        Me.Hide()

    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)

        Try

            ' Failures showing help are swallowed so the dialog stays usable.
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpContents(MyBase.Handle, FormMain.MainForm.SelectedLanguage)

        Catch ex As Exception
        End Try

    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)

        mvarDialogOk = True
        Me.Hide()

    End Sub

    Private Sub OnButtonSelectFont(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectFont.Click

        ' Seeding with the current font opens the picker on the existing choice; if it is
        ' cancelled, both the text and the font stay as they were.
        DialogSelectFont.Font = TextBoxFont.Font

        If (DialogSelectFont.ShowDialog = DialogResult.OK) Then

            TextBoxFont.Text = DialogSelectFont.Font.FontFamily.Name
            TextBoxFont.Font = DialogSelectFont.Font

        End If

    End Sub

    Private Sub OnButtonSelectBackColor1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor1.Click

        DialogSelectColor.ShowHelp = True
        ' The color dialog is shared by all four color buttons, so its Color is reset from this
        ' button's text box each time instead of carrying over the last pick; the box's BackColor
        ' is where the chosen color is kept.
        DialogSelectColor.Color = TextBoxBackColor1.BackColor

        If (DialogSelectColor.ShowDialog = DialogResult.OK) Then

            TextBoxBackColor1.BackColor = DialogSelectColor.Color

        End If

    End Sub

    Private Sub OnButtonSelectBackColor2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBackColor2.Click

        DialogSelectColor.ShowHelp = True
        ' Same pattern as the first background color, kept in TextBoxBackColor2.
        DialogSelectColor.Color = TextBoxBackColor2.BackColor

        If (DialogSelectColor.ShowDialog = DialogResult.OK) Then

            TextBoxBackColor2.BackColor = DialogSelectColor.Color

        End If

    End Sub

    Private Sub OnButtonSelectForeColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectForeColor.Click

        DialogSelectColor.ShowHelp = True
        ' The fore color is stored as a BackColor too, so the swatch shows the color itself.
        DialogSelectColor.Color = TextBoxForeColor.BackColor

        If (DialogSelectColor.ShowDialog = DialogResult.OK) Then

            TextBoxForeColor.BackColor = DialogSelectColor.Color

        End If

    End Sub

    Private Sub OnButtonSelectBorderColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectBorderColor.Click

        DialogSelectColor.ShowHelp = True
        ' Same pattern, kept in TextBoxBorderColor.
        DialogSelectColor.Color = TextBoxBorderColor.BackColor

        If (DialogSelectColor.ShowDialog = DialogResult.OK) Then

            TextBoxBorderColor.BackColor = DialogSelectColor.Color

        End If

    End Sub

#End Region

End Class
End Namespace
