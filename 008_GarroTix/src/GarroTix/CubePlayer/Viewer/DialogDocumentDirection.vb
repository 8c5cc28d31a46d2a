' Lets the user choose a vertical or horizontal layout for a query document. The constructor
' localizes texts and button images and turns on KeyPreview, so the form's KeyDown handler sees
' Enter and Escape before the focused control does. OK, Enter and the two shortcut buttons set
' mvarDialogOk to True and hide the form; Cancel and Escape set it to False. The caller then reads
' Direction, which maps the checked radio button to a QueryDocumentDirection.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogDocumentDirection
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.KeyPreview = True

        ' An exception anywhere in this block is swallowed, so every text or image after the
        ' failing line keeps its designer value.
        Try

            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_DOCUMENT_DIRECTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_DOCUMENT_DIRECTION
            Me.GroupBoxSelect.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT_DIRECTION
            Me.lblHorizontal.Text = My.Resources.CubePlayerLocalization.ELEMENT_HORIZONTAL
            Me.lblVertical.Text = My.Resources.CubePlayerLocalization.ELEMENT_VERTICAL


            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)


            Me.Icon = FormMain.MainForm.Icon

        Catch ex As Exception
        End Try

    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Opens the help topic mapped to this dialog in the main form's selected language,
            ' owned by this window; help failures are ignored.
            HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HTLM_70025, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' One click both selects Vertical and accepts the dialog, so Direction then returns Vertical.
    ''' </summary>
    Private Sub btnVertikalno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVertikalno.Click
        RBVertical.Checked = True
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub btnHorizontalno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHorizontalno.Click
        RbHorizontal.Checked = True
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Public ReadOnly Property Direction() As QueryDocumentDirection
        Get
            ' Select Case True takes the first Case that is True: Vertical wins if both radio
            ' buttons are checked, and Vertical is also returned when neither is.
            Select Case True
                Case RBVertical.Checked
                    Return QueryDocumentDirection.Vertical
                Case RbHorizontal.Checked
                    Return QueryDocumentDirection.Horizontal
                Case Else
                    Return QueryDocumentDirection.Vertical
            End Select
        End Get
    End Property

    Private Sub OnMeKeydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter does nothing while OK is disabled, so the keyboard cannot accept what the
                ' button would not.
                If Not Me.ButtonOk.Enabled Then Return
                ' Passes Nothing as the sender; the overrides never read it.
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

End Class
End Namespace
