' A modal options dialog that lets the user choose whether the workspace and registered-objects
' docking panes are shown, and how the two panes are arranged. The constructor fills in localized
' captions, button images and the current settings from the main form's shared CPConfiguration. OK
' writes the checkbox and radio button states back into that configuration. OK and Cancel record
' the outcome in mvarDialogOk and hide the dialog rather than closing it. A key handler maps
' Enter, Escape and F1 onto the same three button handlers.
Imports System.Windows.Forms
Imports GarroTix.Forms.FormBase

Namespace GarroTix.CubePlayer.Viewer

Public Class DialogOptionDockingWindows
    Inherits DialogPopupBaseNoTab
    Public Sub New()
        MyBase.New
        InitializeComponent
        ' KeyPreview routes keystrokes to the form's KeyDown handler first, so Enter, Escape and
        ' F1 work whichever control has focus.
        Me.KeyPreview = True

        ' Any failure while loading captions, images or the icon is swallowed, so the dialog still
        ' opens with its designer defaults.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONFIGURE
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_DOCKING_WINDOWS
            GBCubePlayerInfo.Text = My.Resources.CubePlayerLocalization.MESSAGE_CUBE_PLAYER_STARTS
            ChkWorkspace.Text = My.Resources.CubePlayerLocalization.DOCKING_CONTENT_WORKSPACE_EXPLORER & " (WS) "
            ChkRegistered.Text = My.Resources.CubePlayerLocalization.DOCKING_CONTENT_REGISTERED_OBJECTS_EXPLORER & " (RS) "
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexCancel)
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexAccept)

            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception
        End Try

        Try
            ChkWorkspace.Checked = FormMain.MainForm.CPConfiguration.ShowWorkspaceExplorer
            ChkRegistered.Checked = FormMain.MainForm.CPConfiguration.ShowRegisteredObjectsExplorer
            ' WSAboveRS is preselected before the Select runs, so an unrecognised DWOptions value,
            ' which falls into Case Else, still leaves exactly one arrangement chosen.
            RBRSAboveWS.Checked = False
            RBRSBeforeWS.Checked = False
            RBWSAboveRS.Checked = True
            RBWSBeforeRS.Checked = False
            Select Case FormMain.MainForm.CPConfiguration.DWOptions
                Case CPConfiguration.DWOptionsEnum.RSAboveWS
                    RBRSAboveWS.Checked = True
                Case CPConfiguration.DWOptionsEnum.RSBeforeWS
                    RBRSBeforeWS.Checked = True
                Case CPConfiguration.DWOptionsEnum.WSAboveRS
                    RBWSAboveRS.Checked = True
                Case CPConfiguration.DWOptionsEnum.WSBeforeRS
                    RBWSBeforeRS.Checked = True
                Case Else
            End Select

            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception

        End Try
    End Sub
    'This event procedure override those on base form
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        ' Hiding instead of closing keeps the instance alive, so its state stays readable after it
        ' is dismissed.
        mvarDialogOk = False
        Me.Hide()
    End Sub
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
        Try
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.CubePlayerG2DockingPaneHelp, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception
        End Try
    End Sub
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        Try
            ' Without a configuration the handler exits here, leaving mvarDialogOk unchanged and
            ' the dialog still visible.
            If FormMain.MainForm.CPConfiguration Is Nothing Then Exit Sub
            FormMain.MainForm.CPConfiguration.ShowWorkspaceExplorer = ChkWorkspace.Checked
            FormMain.MainForm.CPConfiguration.ShowRegisteredObjectsExplorer = ChkRegistered.Checked

            ' Select Case True takes the first checked radio button in the listed order. If none
            ' is checked, DWOptions keeps its previous value.
            Select Case True
                Case RBRSAboveWS.Checked
                    FormMain.MainForm.CPConfiguration.DWOptions = CPConfiguration.DWOptionsEnum.RSAboveWS
                Case RBRSBeforeWS.Checked
                    FormMain.MainForm.CPConfiguration.DWOptions = CPConfiguration.DWOptionsEnum.RSBeforeWS
                Case RBWSAboveRS.Checked
                    FormMain.MainForm.CPConfiguration.DWOptions = CPConfiguration.DWOptionsEnum.WSAboveRS
                Case RBWSBeforeRS.Checked
                    FormMain.MainForm.CPConfiguration.DWOptions = CPConfiguration.DWOptionsEnum.WSBeforeRS
                Case Else
            End Select

          Catch ex As Exception

        End Try
        ' This line is reached even when writing the settings threw, because the exception is
        ' caught and ignored above.
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter is ignored while the OK button is disabled, so the keyboard cannot get
                ' round the button's own state.
                If Not ButtonOk.Enabled Then Exit Sub
                ' The handlers are called directly with a Nothing sender, because none of them
                ' reads it.
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

End Class

End Namespace
