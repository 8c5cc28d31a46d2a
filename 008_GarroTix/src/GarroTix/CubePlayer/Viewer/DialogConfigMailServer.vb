' A dialog for entering a mail server name, prefilled from the main form's configured
' ExchangeServer value when that value is present and non-empty. The caller reads the entered text
' through RootFolder and the outcome through the inherited mvarDialogOk flag, which the OK and
' Cancel handlers set before hiding the form. Typing re-evaluates whether OK is enabled, and the
' Enter, Escape and F1 keys route to the same handlers as the buttons.
Imports GarroTix.CubePlayer.Viewer.FormMain
Imports System.Windows.Forms

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogConfigMailServer
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregar cualquier inicialización después de la llamada a InitializeComponent().
        Me.txtItemLocation.Text = ""
        ' KeyPreview lets the form's KeyDown handler see Enter, Escape and F1 before the text box
        ' consumes them.
        Me.KeyPreview = True
        If MainForm.CPConfiguration IsNot Nothing Then
            If MainForm.CPConfiguration.ExchangeServer IsNot Nothing Then
                If Not MainForm.CPConfiguration.ExchangeServer.Equals(String.Empty) Then
                    txtItemLocation.Text = MainForm.CPConfiguration.ExchangeServer
                End If
            End If
        End If

        ' Cargo los Textos
        Try
            MyBase.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            MyBase.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            MyBase.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' Cargo los Iconos
            MyBase.ButtonHelp.Image = MainForm.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            MyBase.ButtonOk.Image = MainForm.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            MyBase.ButtonCancel.Image = MainForm.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            Me.Icon = CType(MainForm, Form).Icon
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Hiding rather than closing keeps the text box alive, so RootFolder can still be read
        ' after the dialog returns.
        MyBase.mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try

        Catch e1 As Exception

        End Try
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        MyBase.mvarDialogOk = True
        Me.Hide()
    End Sub

#End Region

#Region "Private Methods"

    Private Sub UpdateButtonStatus()
        Dim MyButtonOkEnabled As Boolean
        ' Whitespace counts as empty: "   " trims to length 0 and disables OK.
        MyButtonOkEnabled = txtItemLocation.Text.Trim.Length > 0
        Me.ButtonOk.Enabled = MyButtonOkEnabled
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property RootFolder() As String
        Get
            Return Me.txtItemLocation.Text

        End Get
    End Property

#End Region

#Region "Events"

    Private Sub txtItemLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemLocation.TextChanged
        UpdateButtonStatus()
    End Sub

    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter is ignored while OK is disabled, so the keyboard cannot accept an empty
                ' entry.
                If ButtonOk.Enabled = False Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)

            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#End Region

End Class
End Namespace
