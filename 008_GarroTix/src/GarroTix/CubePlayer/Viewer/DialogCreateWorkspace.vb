' Dialog that creates a new workspace on disk, or, once a project exists, renames it or updates
' its description. The constructor seeds the location from the client's workspace directory. Each
' text box change refreshes the cached values, the path preview label and whether OK is enabled.
' On OK in create mode, the name is checked against the client's projects and for forbidden
' characters. A folder named after the workspace is then created, and a project file is written
' into it and read back as a Project. The dialog hides rather than closes, so the caller reads the
' outcome and the Project and Item properties afterwards.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogCreateWorkspace
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

	''----------------------------------------------------------------------------------------------------
	''	Name: New
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Public Sub New(ByRef MySolutionClient As Connectors.MSOlap80.AdomdInterop.Solutions.Client)
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		mvarSolutionClient = MySolutionClient
		' Leaving the project Nothing puts the dialog in create mode; OnButtonOkClick and
		' UpdateButtonStatus both branch on it.
		mvarProject = Nothing
		mvarItemName = ""

		'Set default project Location
		mvarItemLocation = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
		' The client's workspace directory replaces the My Documents default only when it is set
		' and not empty.
		If (Not (MySolutionClient.WorkspaceDirectory Is Nothing)) Then
			If (MySolutionClient.WorkspaceDirectory <> "") Then
				mvarItemLocation = MySolutionClient.WorkspaceDirectory
			End If
		End If

		mvarItemDescription = ""
		' Prefix text for the path preview label. It must be set before InitailiseControlState,
		' because filling the location box raises TextChanged, whose handler rebuilds the label
		' from this prefix.
		mvarProjectLocation = My.Resources.CubePlayerLocalization.ELEMENT_WORKSPACE_CREATED + vbCrLf


		' Setting the location text here fires OnTextBoxChanged, which copies it into
		' mvarItemLocation and runs UpdateButtonStatus. With the name still empty, OK starts
		' disabled and the preview ends in a bare backslash, e.g. prefix + "D:\Data\".
		InitailiseControlState()

		mvarFirstPass = True

		''Set default control
		txtItemName.Select()
		' KeyPreview lets the form's KeyDown handler see Enter and Escape before the focused text
		' box does.
		Me.KeyPreview = True

		' A failure in any caption or image assignment silently skips the rest of this block;
		' those controls keep their designer defaults.
		Try
			Me.Text = My.Resources.CubePlayerLocalization.DIALOG_PROJECT_CAPTION
			Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_PROJECT_TITLE

			Me.LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
			Me.LabelLocation.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCATION
			Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME

			Me.ButtonBrowse.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT

			Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
			Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
			Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

			Me.ButtonHelp.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
			Me.ButtonOk.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
			Me.ButtonCancel.Image = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

			Me.Icon = GarroTix.CubePlayer.Viewer.FormMain.MainForm.Icon

		Catch ex As Exception

		End Try

		InitColors()
	End Sub

    ''' <summary>
    ''' Picks the ribbon visual style by the exact type of the current tool strip renderer; a
    ''' renderer of any other type, including a subclass of these, gets Office2007Blue. The back
    ''' color ends up white on every path, also when reading the renderer throws.
    ''' </summary>
    Public Sub InitColors()
        Try
            If ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: OnButtonBrowseLocation
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Private Sub OnButtonBrowseLocation(ByVal MySender As Object, ByVal e As System.EventArgs) Handles _
																									ButtonBrowse.Click
		Dim MyResult As System.Windows.Forms.DialogResult

		MyResult = BrowserSolution.ShowDialog
		If MyResult = Windows.Forms.DialogResult.OK Then
			' Setting the text box fires OnTextBoxChanged, so the cached location and preview
			' label follow the chosen folder; a cancelled browse leaves both untouched.
			txtItemLocation.Text = BrowserSolution.SelectedPath
		End If
	End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: ButtonCancel_Click
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		mvarDialogOk = False
		' Hide keeps the form and its text boxes alive so the caller can read the result and
		' properties after the dialog is dismissed.
		Me.Hide()
	End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: ButtonHelp_Click
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

	End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: ButtonOk_Click
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
		Dim MyErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase

		' Each check in create mode returns early and leaves the dialog open, so the user can
		' change the name or location and press OK again.
		If mvarProject Is Nothing Then
			' Check item name for duplicates
			If mvarSolutionClient.Projects.CheckingExistingItem(mvarItemName) = True Then
				MsgBox("Workspace by this name already exists.")
				Return
			End If
			' Check for item name validity

			If CheckItemName() = False Then Return
			' CreateProjectFolder refuses a folder that already exists. It also yields False when
			' creating the folder throws, since the function then ends without a Return and gives
			' the Boolean default.
			If CreateProjectFolder() = False Then Return
			MyErrorInfo = Nothing
			' On success the project read back from the new file stays in mvarProject for the
			' caller's Project property, and a later OK takes the edit branch.
			If CreateProjectFile(MyErrorInfo) = True Then
				mvarDialogOk = True

                Me.Hide()
			Else
				If MyErrorInfo Is Nothing = False Then
					MsgBox(MyErrorInfo.Description)
				End If
				' An invalid project read back must not turn the next OK into an edit.
				mvarProject = Nothing
				Return
			End If

		Else
			' Edit mode compares the raw, untrimmed text with the stored name and passes that same
			' text to RenameProject. A failed rename keeps the dialog open and leaves the
			' description unchanged.
			If txtItemName.Text.Equals(mvarProject.ItemName) = False Then

				MyErrorInfo = Nothing
				If mvarSolutionClient.RenameProject(mvarProject, txtItemName.Text, MyErrorInfo) = False Then
					' Error display code
					If MyErrorInfo Is Nothing = False Then
						MsgBox(MyErrorInfo.Description)
					End If

					Exit Sub
				End If

			End If

			If txtItemDescription.Text.Equals(mvarProject.ItemDescription) = False Then
				' The description is written straight onto the project object; no separate save
				' happens here.
				mvarProject.ItemDescription = txtItemDescription.Text
			End If
        End If
        mvarDialogOk = True
        Me.Hide()
	End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: OnTextBoxChanged
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Private Sub OnTextBoxChanged(ByVal MySender As Object, ByVal e As System.EventArgs) Handles _
				txtItemName.TextChanged, txtItemDescription.TextChanged, txtItemLocation.TextChanged
		Dim MyTextBox As System.Windows.Forms.TextBox

		' Only an exact TextBox passes, because the check is on the full type name; a derived text
		' box class would be skipped.
		If MySender.GetType.FullName <> "System.Windows.Forms.TextBox" Then
			' Skip procesing call
		Else
			MyTextBox = CType(MySender, System.Windows.Forms.TextBox)

            ' Select Case True picks the branch whose control is the sender by reference. Name and
            ' description are cached trimmed, the location as typed; ItemLocation trims it later
            ' when building paths.
            Select Case True
                Case MyTextBox Is txtItemName
                    mvarItemName = txtItemName.Text.Trim
                Case MyTextBox Is txtItemDescription
                    mvarItemDescription = txtItemDescription.Text.Trim
                Case MyTextBox Is txtItemLocation
                    mvarItemLocation = txtItemLocation.Text
                Case Else
                    Return
            End Select
			UpdateButtonStatus()
		End If
	End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: InitailiseControlState
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Private Sub InitailiseControlState()
		txtItemLocation.Text = mvarItemLocation
		lblProjectLocation.Text = mvarProjectLocation & mvarItemLocation & "\"
	End Sub

	''----------------------------------------------------------------------------------------------------
	''	Name: UpdateButtonStatus
	''	Description:
	''
	''----------------------------------------------------------------------------------------------------
	Private Sub UpdateButtonStatus()
		Dim MyEnableOk As Boolean

        ' OK only needs a non-blank name; characters and duplicates are checked when OK is
        ' pressed.
        MyEnableOk = txtItemName.Text.Trim.Length > 0
        ' The preview is rebuilt only in create mode; once a project exists it keeps its last
        ' text. E.g. location "D:\Data" and name " Sales " show prefix + "D:\Data\Sales".
        If mvarProject Is Nothing Then
            lblProjectLocation.Text = mvarProjectLocation & txtItemLocation.Text & "\" & txtItemName.Text.Trim
        End If
        ButtonOk.Enabled = MyEnableOk
    End Sub


	''----------------------------------------------------------------------------------------------------
	''	Name: CheckItemName
	''	Description: Checks the base item name and file name for validity
	''	Return: 
	''----------------------------------------------------------------------------------------------------
	Private Function CheckItemName() As Boolean

		Dim MyName As String

		MyName = txtItemName.Text.Trim

		' Rejects the characters Windows forbids in file names, because the name becomes both a
		' folder name and a file name (see ItemLocation and ItemFile). An empty name passes here,
		' but OK is only enabled for a non-blank one.
		If MyName.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) <> -1 Then
			MessageBox.Show("Invalid item name." + vbCr + "Since item naming is strictly followed." + _
					  "Item cannot contain any of the following character." + vbCr + _
					  "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", _
			"Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Return False
		End If
		Return True
	End Function

	''----------------------------------------------------------------------------------------------------
	''	Name: CreateProjectFolder
	''	Description: Creates the workspace folder if it does not exist yet
	''	Return: 
	''----------------------------------------------------------------------------------------------------
	Private Function CreateProjectFolder() As Boolean
		Dim MyLocation As String
		Dim MyMessage As String
		Dim MyInfo As System.IO.DirectoryInfo

		Try
			' ItemLocation is the chosen folder plus the workspace name, so an existing folder of
			' that name blocks creation rather than being reused.
			MyLocation = ItemLocation
			MyInfo = New System.IO.DirectoryInfo(MyLocation)
			If MyInfo.Exists = True Then

				MyMessage = "Folder by this name " & vbCrLf
				MyMessage = MyMessage & "'" & MyLocation & "'" & vbCrLf
				MyMessage = MyMessage & "already exists. " & vbCrLf
				MyMessage = MyMessage & "Please change the location where you want to create this Workspace."
				MsgBox(MyMessage)
                Return False
            Else
                ' DirectoryInfo.Create also creates any missing parent folders of the chosen
                ' location.
                MyInfo.Create()
			End If

			Return True
		Catch ex As Exception

		End Try
	End Function

	''-------------------------------------------------------------------------------------------------------------------------
	''
	''	Name: CreateprojectFile()
	''
	'' 	Description:
	''
	''	Arguments: 
	''	Return:
	''-------------------------------------------------------------------------------------------------------------------------
	Private Function CreateProjectFile(ByRef MyErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
		Dim MyXmlDocument As Orion.Core.CubePlayerXmlDocument
		' Create Document instance
		Dim MyXmlDeclaration As XmlDeclaration
		Dim MyElementProject As XmlElement
		Dim MyElementSolutions As XmlElement
		Dim MyStreamWriter As StreamWriter

		Try
			' Builds <Project name location description><Solutions/></Project>, with the
			' declaration inserted ahead of the root once the root is in the document.
			MyXmlDocument = New Orion.Core.CubePlayerXmlDocument()

			MyXmlDeclaration = CType(MyXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", ""), XmlDeclaration)

			' Create master node
			MyElementProject = CType(MyXmlDocument.CreateElement("Project"), XmlElement)
			MyElementProject.SetAttribute("name", Me.ItemName)
			' The location attribute stores the workspace folder itself, which already ends with
			' the name, not the parent folder typed in the text box.
			MyElementProject.SetAttribute("location", Me.ItemLocation)
			MyElementProject.SetAttribute("description", Me.ItemDescription)

			' Add master node into documnet
			MyXmlDocument.AppendChild(MyElementProject)
			MyXmlDocument.InsertBefore(MyXmlDeclaration, MyElementProject)

			' Create Data node
			MyElementSolutions = CType(MyXmlDocument.CreateElement("Solutions"), XmlElement)
			' Add data source node into master node
			MyElementProject.AppendChild(MyElementSolutions)

			' Save Content to the file
			MyStreamWriter = New StreamWriter(Me.ItemFile, False, Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
			' The writer overwrites any existing file (append is False) and uses the encoding from
			' EncodingUtility.
			MyXmlDocument.Save(MyStreamWriter)
			If Not MyStreamWriter Is Nothing Then
				MyStreamWriter.Close()
			End If
			' The file is read back through the Project constructor; success depends on the result
			' reading as a valid document, not just on the write.
			mvarProject = New Connectors.MSOlap80.AdomdInterop.Solutions.Project(mvarSolutionClient, Me.ItemFile)
			If mvarProject.IsValidDocument = True Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			' Any exception in building, writing or reading back becomes an ApplicationError
			' carrying the exception, which OnButtonOkClick shows with MsgBox.
			MyErrorInfo = New Connectors.MSOlap80.ErrorInfo.ApplicationError(Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.ExceptionCaught, _
				Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Exception, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project")
			Return False
		End Try
	End Function

	''' <summary>
	''' Creates the next free numbered solution folder under the workspace and registers a Solution
	''' named after it in mvarProject. It needs mvarProject to be set, so it can only run after
	''' CreateProjectFile has succeeded.
	''' </summary>
	Private Sub CreateSolution()
		Dim MySolutionFolder As String
		Dim MySolution As Connectors.MSOlap80.AdomdInterop.Solutions.Solution
		Dim MyErrorInfo As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase

		' Create solution and add to project
		' Create Solution folder
		MySolutionFolder = CreateSolutionFolder()
		If MySolutionFolder = "" Then Return

		' Create solution
		MySolution = New Connectors.MSOlap80.AdomdInterop.Solutions.Solution(mvarProject)
		MySolution.ItemName = MySolutionFolder
		MySolution.ItemDescription = ""
		' Register solution in project
		MyErrorInfo = Nothing
		If mvarProject.RegisterSolution(MySolution, MyErrorInfo) = True Then
		End If
	End Sub


	''----------------------------------------------------------------------------------------------------
	''	Name: CreateSolutionFolder
	''	Description:
	''
	''	Return:value
	''----------------------------------------------------------------------------------------------------
	Private Function CreateSolutionFolder() As String
		Dim MyDirectoryName As String = ""
		Dim MyFolderName As String
		Dim MyDirectory As System.IO.DirectoryInfo
		Dim MyFileCount As Integer = 1
		' Tries CPSolution1, CPSolution2 and so on under ItemLocation and takes the first that
		' does not exist, giving it Designers, Editors and Documents subfolders. With CPSolution1
		' and CPSolution2 present, it creates and returns CPSolution3.
		For MyFileCount = 1 To 100000
			' Set Sub Folder Name 
			MyDirectoryName = "CPSolution" & MyFileCount.ToString
			' Set the complete name of the folder
			MyFolderName = ItemLocation & "\" & MyDirectoryName
			'Create Directory instance
			MyDirectory = New System.IO.DirectoryInfo(MyFolderName)
			If MyDirectory.Exists = False Then
				' Creat sub directory
				MyDirectory.Create()

				' Create Designers Directory 
				MyDirectory.CreateSubdirectory("Designers")

				' Create Editors Directory 
				MyDirectory.CreateSubdirectory("Editors")

				' Create Documents Directory 
				MyDirectory.CreateSubdirectory("Documents")

				' Exit function
				Return MyDirectoryName
			End If
		Next
		' Reached only when all 100000 names exist; the last name tried is returned without a
		' folder being created.
		Return MyDirectoryName
	End Function


	Private Sub OnDialogSelectCubeActivated(ByVal sender As Object, _
						  ByVal e As System.EventArgs) Handles MyBase.Activated
		' Refreshes only on the first activation; later activations do nothing.
		If mvarFirstPass = True Then
			mvarFirstPass = False
			Me.Refresh()
		End If
	End Sub

	Public ReadOnly Property Project() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project
		Get
			Return mvarProject
		End Get
	End Property

	''' <summary>
	''' These properties read the text boxes directly, not the cached fields, and trim each value.
	''' </summary>
	Public ReadOnly Property ItemName() As String
		Get
			Return txtItemName.Text.Trim
		End Get
	End Property

	Public ReadOnly Property ItemLocation() As String
		Get
			' E.g. location "D:\Data" and name "Sales" give "D:\Data\Sales"; ItemFile then adds
			' "\Sales.project-cfg".
			Return txtItemLocation.Text.Trim & "\" & txtItemName.Text.Trim
		End Get
	End Property

	Public ReadOnly Property ItemFile() As String
		Get
			Return Me.ItemLocation & "\" & txtItemName.Text.Trim & ".project-cfg"
		End Get
	End Property

	Public ReadOnly Property ItemDescription() As String
		Get
			Return txtItemDescription.Text.Trim
		End Get
	End Property

    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter honours the OK button's enabled state, so a blank name cannot be submitted
                ' from the keyboard; Escape always cancels.
                If ButtonOk.Enabled = False Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                ' Cancel Editing
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Else
        End Select
    End Sub

	''' <summary>
	''' The client supplies the duplicate check and rename. mvarProject is Nothing in create mode
	''' and holds the created project otherwise.
	''' </summary>
	Private mvarSolutionClient As Connectors.MSOlap80.AdomdInterop.Solutions.Client
	Private mvarProject As Connectors.MSOlap80.AdomdInterop.Solutions.Project

	''' <summary>
	''' Trimmed name and description kept up to date by OnTextBoxChanged; mvarItemName feeds the
	''' duplicate check.
	''' </summary>
	Private mvarItemName As String
	Private mvarItemLocation As String
	Private mvarItemDescription As String

	''' <summary>
	''' Set in the constructor and cleared on the first Activated event.
	''' </summary>
	Private mvarFirstPass As Boolean

    ''' <summary>
    ''' Localized prefix shown before the path in the preview label.
    ''' </summary>
    Private mvarProjectLocation As String
End Class
End Namespace
