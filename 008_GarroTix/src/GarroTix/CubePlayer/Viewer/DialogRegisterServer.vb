' Edits or registers a report server entry, held as a name plus a location URL, in a popup built
' on the shared no-tab dialog base. The two constructors pick the mode. The parameterless one
' prefills this machine and a local ReportServer address for registration. The two-argument one
' loads an existing entry and gives the form the edit caption. Both text boxes drive the Accept
' enable state. Accept validates emptiness, forbidden characters and, only outside edit mode, name
' uniqueness, then sets the base dialog flag and hides the form. Callers read ItemName and
' ItemLocation after the dialog returns.
Imports GarroTix.Forms
Imports GarroTix.Forms.FormBase
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogRegisterServer
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

	Public Sub New(ByVal name As String, ByVal location As String)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		Dim OldName As String = name
		' The marker text is stripped wherever it appears, so a passed name of
		' "SRV1FOREDITINGONLY" is shown as "SRV1".
		name = Replace(name, "FOREDITINGONLY", "")

		txtItemName.Text = name
		txtItemLocation.Text = location

		Try

			Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
			Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
			Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

			Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
			Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
			Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
			Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
			' OnButtonOkClick compares Me.Text against this edit caption to skip the
			' duplicate-name check, so both places must use the same resource.
			Me.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_EDIT
			Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_EDIT
			Me.Icon = FormMain.MainForm.Icon

		Catch ex As Exception

		End Try

	End Sub
	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Both boxes start non-empty, so the TextChanged handlers leave Accept enabled from the
		' start.
		txtItemName.Text = Environment.MachineName
		txtItemLocation.Text = "http://localhost/ReportServer"

		Try

			Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
			Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
			Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

			Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
			Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
			Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
			Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
			Me.Text = My.Resources.CubePlayerLocalization.MENU_REGISTER
			Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.MENU_REGISTER_NEW_SERVER
			Me.Icon = FormMain.MainForm.Icon

		Catch ex As Exception

		End Try

	End Sub

	Public ReadOnly Property ItemName() As String
		Get
			Return txtItemName.Text
		End Get
	End Property

	Public ReadOnly Property ItemLocation() As String
		Get
			Return txtItemLocation.Text
		End Get
	End Property

	Private Sub UpdateButtonStatus()
		Dim bOk As Boolean
		' Both fields must hold non-blank text; AndAlso skips the location test once the name is
		' blank.
		bOk = (Me.txtItemName.Text.Trim.Length > 0) AndAlso _
		(Me.txtItemLocation.Text.Trim.Length > 0)
		Me.ButtonOk.Enabled = bOk
	End Sub

	Private Function CheckItemName() As Boolean
		Dim txt As String = txtItemName.Text.Trim()
		If txt.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
			Return True
		Else
			MessageBox.Show("Invalid item name." & Chr(13) & "Since item naming is strictly followed.Item cannot contain any of the following character." &
			Chr(13) & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Return False
		End If
	End Function

	Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		mvarDialogOk = False
		Me.Hide()
	End Sub

	Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		Try
			' Opens the help topic for adding a server in the language selected on the main form;
			' any exception is caught and ignored.
			HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.ADD_NEW_SERVER, FormMain.MainForm.SelectedLanguage)
		Catch ex As Exception

		End Try
	End Sub

	Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

		Dim sWarning As String = ""

		If ItemName = "" Then

			Exit Sub
		End If

		' These raw-text tests only catch a truly empty string; whitespace-only values are already
		' blocked because the button is disabled.
		If ItemLocation = "" Then
			Exit Sub
		End If

		If Not CheckItemName() Then Exit Sub


		' In edit mode the entry being edited already exists under its own name, so the lookup
		' would reject an unchanged name; the uniqueness check therefore runs only when
		' registering.
		If Me.Text <> My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_EDIT Then
			If (FormMain.MainForm.ReportClient.Servers).Count > 0 Then
				If (FormMain.MainForm.ReportClient.Servers(ItemName) IsNot Nothing) Then
					sWarning = "Server by this name " & ControlChars.NewLine
					sWarning += "already exists in the category. " & ControlChars.NewLine

					MessageBox.Show(sWarning, "CubePlayer.ReportingServices.Admin", MessageBoxButtons.OK, MessageBoxIcon.Warning)

					Exit Sub
				End If
			End If
		End If

		mvarDialogOk = True
		Me.Hide()

	End Sub

	Private Sub txtItemName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged
		UpdateButtonStatus()
	End Sub

	Private Sub txtItemLocation_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtItemLocation.TextChanged
		UpdateButtonStatus()
	End Sub


End Class
End Namespace
