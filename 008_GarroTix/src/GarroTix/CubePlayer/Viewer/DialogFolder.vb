' Collects a name and optional description for a new folder in a popup built on the shared no-tab
' dialog base. The constructor fills in default values and localized captions. Each keystroke
' re-checks whether Accept is enabled. Accept runs the empty-name, forbidden-character and
' existing-server checks in that order, then sets the base class's dialog flag and hides the form.
' The caller reads ItemName and ItemLocation afterwards.
Namespace GarroTix.CubePlayer.Viewer
Public Class DialogFolder
	Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

	Public Sub New()
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Setting the text raises TextChanged, so Accept starts enabled with the default name.
		txtItemName.Text = "New Folder"
		txtItemLocation.Text = ""

		' Every lookup in this block goes through FormMain.MainForm; an exception is caught and
		' ignored, so construction still finishes with whatever captions were set before it.
		Try

			Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
			Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
			Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

			Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
			Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
			Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
			Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
			Me.LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION & " (optional) "
			Me.Text = My.Resources.CubePlayerLocalization.MENU_NEW_FOLDER
			Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.MENU_NEW_FOLDER
			Me.Icon = FormMain.MainForm.Icon

		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Returns the raw, untrimmed text; trimming happens only inside the enable check and the
	''' character check.
	''' </summary>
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
		' A name made only of spaces, e.g. "   ", trims to length 0 and disables Accept.
		bOk = (Me.txtItemName.Text.Trim.Length > 0)
		Me.ButtonOk.Enabled = bOk
	End Sub

	Private Function CheckItemName() As Boolean
		Dim txt As String = txtItemName.Text.Trim()
		' IndexOfAny returns -1 when none of the nine listed characters occurs, e.g. "Sales"
		' passes while "Q1/Q2" fails on the slash.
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
		Catch ex As Exception

		End Try
	End Sub

	Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

		Dim sWarning As String = ""

		If ItemName = "" Then

			Exit Sub
		End If

		If Not CheckItemName() Then Exit Sub

		' The Count guard skips the name lookup on an empty collection; a non-Nothing entry under
		' the typed name blocks acceptance and leaves the dialog open.
		If (FormMain.MainForm.ReportClient.Servers).Count > 0 Then
			If (FormMain.MainForm.ReportClient.Servers(ItemName) IsNot Nothing) Then
				sWarning = "Server by this name " & ControlChars.NewLine
				sWarning += "already exists in the category. " & ControlChars.NewLine

				MessageBox.Show(sWarning, "CubePlayer.ReportingServices.Admin", MessageBoxButtons.OK, MessageBoxIcon.Warning)

				Exit Sub
			End If
		End If

		' Hide instead of Close keeps the text boxes alive, so ItemName and ItemLocation stay
		' readable after the dialog returns.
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
