' Runs a modal-style dialog that collects a file name, a cube name and a target folder for a local
' cube, then hides itself and leaves the outcome in DialogOk. The caller sets ItemName,
' ItemLocation, CubeName and ItemExtension before showing it, and reads ItemFile and CubeName
' afterwards. The Accept button is enabled only while all three text boxes hold text, unless Edit
' is set. The text-change, browse and key handlers all feed back through SetButtonOKstatus. Accept
' and Cancel both copy the text boxes back into ItemName and CubeName first, so only DialogOk
' tells the two apart.
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Dialogs.MSOlap80.InteropAdomd
	Public Class DialogCreateLocalCube

	#Region "Private Data Members"

		''' <summary>
		''' Prefix text ending in a line break, kept as a constant for location messages.
		''' </summary>
		Private Const ITEM_LOCATION As String = "Item will be created at" & ControlChars.CrLf

		''' <summary>
		''' ItemLocation's getter reads the text box, but ItemFile and the Accept check read
		''' mvarItemLocation. Only the ItemLocation setter and the Browse handler keep the two in
		''' step.
		''' </summary>
		Private mvarItemName As String = ""
		Private mvarItemLocation As String = ""
		Private mvarItemDescription As String = ""
		Private mvarItemExtension As String = ""
		Private mvarRegisteredLocation As String = ""
		Private mvarRegister As Boolean = False
		Private mvarAllowReplacing As Boolean = False
		Private mvarDialogOk As Boolean

		Public Edit As Boolean = False

		Public CubeName As String = ""
		Private initialItemName As String = ""

		Private defaultLocation As String

	#End Region

	#Region "Constructor"

		Public Sub New()
			MyBase.New()

			InitializeComponent()

			' KeyPreview lets the form's KeyDown handler see Enter and Escape before the focused
			' control, so the keys act as Accept and Cancel.
			Me.txtItemName.Select()
			Me.KeyPreview = True

			' The banner is optional. If the embedded resource is absent the stream is Nothing and
			' the panel keeps its designer image, and any load error is swallowed.
			Try
				Dim bitmap As Bitmap = Nothing
				Dim execAss As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
				Dim manifestStream As IO.Stream = execAss.GetManifestResourceStream("Banner_Blue.bmp")
				If Not manifestStream Is Nothing Then
					bitmap = New Bitmap(manifestStream)
				End If

				If bitmap IsNot Nothing Then Me.PanelTop.PanelBackgroundImage = bitmap
			Catch ex As Exception
			End Try

			Try

			Catch ex As Exception
			End Try

			'Initialize localized strings.
			Try
				ButtonBrowse.Text = My.Resources.CubePlayerLocalization.Z00010_BROWSE
				Labelname.Text = My.Resources.CubePlayerLocalization.Z00010_FILENAME
				LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
				LabelLocation.Text = My.Resources.CubePlayerLocalization.Z00010_LOCATION

				LabelCubeName.Text = My.Resources.CubePlayerLocalization.Z00010_CubeName

				ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
				ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
				ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

				'Set Button Images
				ButtonHelp.Image = ImageList16.Images(167)
				ButtonOk.Image = ImageList16.Images(168)
				ButtonCancel.Image = ImageList16.Images(169)

				' The title depends on ChkCreateLocalCube's state at construction, so later
				' changes to the checkbox do not retitle the form.
				SetFormTitleText()
			Catch ex As Exception
			End Try
			InitColors()
		End Sub

		Private Sub InitColors()
		
			Try
				' Comparing True with each "Is" test simply picks the branch whose renderer type
				' matches the current ToolStripManager renderer exactly. Subclasses fall through
				' to the Blue default.
				Dim rendererMatch As Boolean = True
				
				If rendererMatch = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
				ElseIf rendererMatch = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
					Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
					Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
					Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
					Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
				ElseIf rendererMatch = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
					Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
					Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
					Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
					Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
					Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
				ElseIf rendererMatch = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
					Me.BackColor = Color.White
				ElseIf rendererMatch = (System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
				Else
					Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
				End If

				' Every branch, and the error path below, ends with a white form background. This
				' overrides the color set for the plain Office2007Renderer.
				Me.BackColor = Color.White

			Catch ex As Exception
				Me.BackColor = Color.White
			End Try

		End Sub

	#End Region

	#Region "Public Properties"

		Public Property SetEdit() As Boolean
			Get
				Return Edit
			End Get
			Set(ByVal Value As Boolean)
				Edit = Value
			End Set
		End Property

		Public ReadOnly Property DialogOk() As Boolean
			Get
				Return mvarDialogOk
			End Get
		End Property

		Public Property ItemName() As String

			Get

				Return mvarItemName

			End Get

			Set(ByVal Value As String)

				' The first non-empty value is remembered in initialItemName. An empty assignment
				' leaves it open, so the next non-empty one is recorded instead.
				mvarItemName = Value
				If initialItemName = "" Then
					initialItemName = Value
				End If

				Me.txtItemName.Text = mvarItemName

			End Set

		End Property

		Public Property ItemLocation() As String

			Get
				Return txtItemLocation.Text
			End Get

			Set(ByVal Value As String)

				mvarItemLocation = Value
				txtItemLocation.Text = Value
				' Re-evaluates Accept, because a location change can complete or empty the
				' required fields.
				SetButtonOKstatus()
			End Set

		End Property

		Public Property DefaultItemLocation() As String

			Get

				Return defaultLocation

			End Get

			Set(ByVal Value As String)

				defaultLocation = Value

			End Set

		End Property


		Public Property ItemDescription() As String

			Get

				Return mvarItemDescription

			End Get

			Set(ByVal Value As String)

				mvarItemDescription = Value

			End Set

		End Property


		Public Property ItemExtension() As String

			Get

				Return mvarItemExtension

			End Get

			Set(ByVal Value As String)

				mvarItemExtension = Value
				' Copies CubeName into its text box, so the caller must set CubeName before
				' ItemExtension for the box to be prefilled.
				TxtBoxCubeName.Text = CubeName

			End Set

		End Property


		Public ReadOnly Property ItemFile() As String

			Get

				' Joins folder, name and extension with exactly one backslash. For example,
				' "C:\Cubes" with "Sales" and ".cub" gives "C:\Cubes\Sales.cub", and "C:\Cubes\"
				' gives the same result.
				If mvarItemLocation.EndsWith("\") = True Then

					Return mvarItemLocation & ItemName & mvarItemExtension

				End If

				Return mvarItemLocation & "\" & ItemName & mvarItemExtension

			End Get

		End Property

		Public Property AllowReplacing() As Boolean

			Get

				Return mvarAllowReplacing

			End Get

			Set(ByVal Value As Boolean)

				mvarAllowReplacing = Value

			End Set

		End Property

	#End Region

	#Region "Private Methods"

		''' <summary>
		''' Returns True when the trimmed name contains any of the nine listed path characters, so
		''' True means the name is rejected. For example, "a:b" returns True and "Sales" returns
		''' False.
		''' </summary>
		Private Function CheckItemName(ByVal Iname As String) As Boolean

			Dim s As String = Iname.Trim()
			Dim invalidChars As Char() = New Char(8) {}

			invalidChars(0) = "\"c
			invalidChars(1) = "/"c
			invalidChars(2) = ":"c
			invalidChars(3) = "*"c
			invalidChars(4) = "?"c
			invalidChars(5) = """"c
			invalidChars(6) = "<"c
			invalidChars(7) = ">"c
			invalidChars(8) = "|"c

			If s.IndexOfAny(invalidChars) = -1 Then

				Return False

			Else

				Return True

			End If

		End Function

		Private Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
			' The text is copied back even on Cancel, so callers must check DialogOk rather than
			' ItemName to know whether the user accepted.
			SetNames()
			mvarDialogOk = False
			Me.Hide()
		End Sub

		Private Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
			Try
				Dim ci As Globalization.CultureInfo = My.Resources.CubePlayerLocalization.Culture
				If Not ci Is Nothing Then
					Dim cultureName As String = ci.Name.ToString
					' Only the exact "hr-HR" culture gets Croatian help. The invariant culture,
					' whose name is empty, and every other culture fall through to English.
					If cultureName = "hr-HR" Then
						HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.HELP_BUTTON_LOCAL_CUBE, LanguageEnum.Croatian)
						Exit Sub
					ElseIf cultureName = "" Then
						HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.HELP_BUTTON_LOCAL_CUBE, LanguageEnum.English)
						Exit Sub
					End If
				End If
				HTMLHelp.ShowHelpTopic(Me.Handle, Mappings.HELP_BUTTON_LOCAL_CUBE, LanguageEnum.English)
			Catch ex As Exception
				'do nothing
			End Try
		End Sub

		Private Sub SetNames()
			ItemName = Me.txtItemName.Text
			CubeName = TxtBoxCubeName.Text
		End Sub

		Private Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
			
			Dim invCharsDesc As String = ": '\','/', ':', '*','?','""','<','>',|'"
			SetNames()
			' Edit mode skips every validation and always accepts.
			If Edit Then
			Else
				Dim infoMsg As String = ""
				' An empty file name returns silently with no message. Whitespace-only names pass
				' here and are reported by the IsNullOrWhiteSpace check below.
				If ItemName = "" Then
					Return
				ElseIf ItemFile = "" Then
					Return
				End If

				' The checks run in a fixed order: cube name blank, cube name characters, file
				' name blank, file name characters, location empty. The first failure shows its
				' message and leaves the dialog open with DialogOk unchanged.
				If String.IsNullOrWhiteSpace(CubeName) Then
					System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00009_CUBENAME_EMPTY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return
				End If

				If CheckItemName(CubeName) Then
					infoMsg = My.Resources.CubePlayerLocalization.Z00010_FIELD & _
							ControlChars.CrLf & "                    " & My.Resources.CubePlayerLocalization.Z00010_CubeName & _
							ControlChars.CrLf & My.Resources.CubePlayerLocalization.Z00010_FIELD_1 & ControlChars.CrLf & My.Resources.CubePlayerLocalization.Z00010_INVALID & invCharsDesc
					System.Windows.Forms.MessageBox.Show(infoMsg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return
				End If

				If String.IsNullOrWhiteSpace(ItemName) Then
					System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00009_FILENAME_EMPTY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return
				End If

				If CheckItemName(ItemName) Then
					infoMsg = My.Resources.CubePlayerLocalization.Z00010_FIELD & _
							ControlChars.CrLf & "                    " & My.Resources.CubePlayerLocalization.Z00010_FILENAME & _
							ControlChars.CrLf & My.Resources.CubePlayerLocalization.Z00010_FIELD_1 & ControlChars.CrLf & My.Resources.CubePlayerLocalization.Z00010_INVALID & invCharsDesc
					System.Windows.Forms.MessageBox.Show(infoMsg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return
				End If

				If String.IsNullOrEmpty(mvarItemLocation) Then
					System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00009_LOCATION_EMPTY & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return
				End If
			End If
			

			' Reached only in edit mode or after every check passes. The dialog is hidden rather
			' than closed, so the caller can still read its properties.
			mvarDialogOk = True

			Me.Hide()

		End Sub

		Private Sub ButtonBrowse_Click(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonBrowse.Click

			Try
				' Preselects the current folder in the browser only when the text names an
				' existing directory. Otherwise the browser keeps its own default.
				If txtItemLocation.Text.Equals(String.Empty) = False Then
					If System.IO.Directory.Exists(txtItemLocation.Text) = True Then
						BrowserSolution.SelectedPath = txtItemLocation.Text
					End If
				End If
				Dim dlgResult As DialogResult = BrowserSolution.ShowDialog
				If dlgResult = DialogResult.OK Then
					Dim str As String = ""
					Dim directory As String = ""
					directory = BrowserSolution.SelectedPath
					' A chosen folder is written to both the field and the text box, keeping
					' ItemFile consistent with what is shown.
					mvarItemLocation = directory
					txtItemLocation.Text = mvarItemLocation
				End If
				' Runs whether or not a folder was chosen, which is harmless because the fields
				' only change on OK.
				SetButtonOKstatus()
			Catch ex As Exception
			
			End Try

		End Sub

		Private Sub OnFileNameChanged(ByVal MySender As Object, ByVal e As EventArgs) Handles txtItemName.TextChanged

			SetButtonOKstatus()

		End Sub

		Private Sub OnCubeNameChanged(ByVal MySender As Object, ByVal e As EventArgs) Handles TxtBoxCubeName.TextChanged

			SetButtonOKstatus()

		End Sub

		'Set the title of the form.
		Private Sub SetFormTitleText()

			' The checked state selects between the create and edit titles.
			If ChkCreateLocalCube.Checked = True Then
				Me.Text = My.Resources.CubePlayerLocalization.Z00010_CREATE_LOCAL_CUBE
			Else
				Me.Text = My.Resources.CubePlayerLocalization.Z00010_EDIT_LOCAL_MDX
			End If

		End Sub

		''' <summary>
		''' Outside edit mode, all three fields must be non-empty. Whitespace-only text counts as
		''' filled, and the Accept check rejects it later.
		''' </summary>
		Private Sub SetButtonOKstatus()
			If Edit Then
				Me.ButtonOk.Enabled = True
			Else
				If String.IsNullOrEmpty(TxtBoxCubeName.Text) OrElse String.IsNullOrEmpty(Me.txtItemLocation.Text) OrElse String.IsNullOrEmpty(Me.txtItemName.Text) Then
					Me.ButtonOk.Enabled = False
				Else
					Me.ButtonOk.Enabled = True
				End If
			End If

		End Sub

		Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

			Select Case e.KeyCode
				Case Keys.Enter
					' Enter mirrors the button state, so it cannot accept while Accept is
					' disabled. Calling the handler directly also runs the full validation.
					If Me.ButtonOk.Enabled = False Then Return
					Me.OnButtonOkClick(Nothing, EventArgs.Empty)

				Case Keys.Escape
					' Escape behaves exactly like the Cancel button, including copying the names
					' back.
					Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
			End Select

		End Sub

	#End Region

	End Class
End Namespace
