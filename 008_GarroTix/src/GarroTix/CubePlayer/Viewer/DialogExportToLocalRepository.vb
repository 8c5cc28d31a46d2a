' Copies a source file into a local repository folder chosen by the user, under a typed item name,
' a base location and an optional subfolder. The caller sets ExportType or ItemExtension, ItemName
' and ItemLocation. Each setter writes its field and refreshes the location combo box or the "will
' be exported as" label. The text boxes write back into the same fields through their TextChanged
' handlers, so fields and controls stay in step. On OK the name is validated, the subfolder is
' created and any existing file is handled by the AllowReplacing rule. The source bytes are then
' copied to ItemFile and the dialog hides with its ok flag set.
Imports System.IO
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants.HTMLHelp
Imports GarroTix.CubePlayer.Viewer

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogExportToLocalRepository
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' Each value selects one file extension in the ExportType setter, and the OK handler sets it
    ''' again just before the copy.
    ''' </summary>
    Friend Enum ExportTypeEnum
        Dashboard
        DynDoc
        StaticReport
        ABC
        Designer
    End Enum

    ''' <summary>
    ''' Drives both the extension used in ItemFile and the source-file check in OnButtonOk.
    ''' </summary>
    Private mvarExportType As ExportTypeEnum
    Private mvarItemName As String = ""
    ''' <summary>
    ''' Holds the location typed in or assigned; ItemLocation returns it only when no combo item is
    ''' selected.
    ''' </summary>
    Private mvarItemLocation As String = ""
    Private mvarItemDescription As String = ""
    Private mvarItemExtension As String = ""
    ''' <summary>
    ''' May start with a backslash; ItemFile and OnButtonOk drop that one leading character before
    ''' joining paths.
    ''' </summary>
    Private mvarItemSubFolder As String = ""
    ''' <summary>
    ''' Set only by the string constructor; stays empty with the parameterless one, and then OK
    ''' stops with "Could not find the source object".
    ''' </summary>
    Private mvarSourceFile As String = ""
    ''' <summary>
    ''' On input, true means an existing file may be overwritten after a Yes. OnButtonOk resets it
    ''' to false when the target does not exist.
    ''' </summary>
    Private mvarAllowReplacing As Boolean = False
    ''' <summary>
    ''' Gathers locations from the ItemLocation setter and from matching repository folders in the
    ''' ExportType setter.
    ''' </summary>
    Private mvarItemLocations As New GarroTix.Strings.CPStrings
    ''' <summary>
    ''' True while the combo box is being refilled, so OnCboLocationChanged does not copy the
    ''' caption of a transient selection into txtItemLocation.
    ''' </summary>
    Private mvarFirtsPass As Boolean
    ''' <summary>
    ''' Combo data source. FillCombobox_New loads repository folders into it only while it is empty,
    ''' so the folder set follows the extension current at the first fill.
    ''' </summary>
    Private locations As New LocationList

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtItemName.Select()
        ' KeyPreview lets the form's KeyDown handler see Enter, Escape and F1 before the focused
        ' control does.
        Me.KeyPreview = True
        ' Captions and icons come from the resources and the main form. Any exception is
        ' swallowed, and the controls keep their designer values.
        Try
            Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            LabelLocation.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCATION
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonSelect.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the controls exist before the source path
    ''' is stored.
    ''' </summary>
    Public Sub New(ByRef MySourceFile As String)
        Me.New()
        mvarSourceFile = MySourceFile
    End Sub

    ''' <summary>
    ''' The preview label reads ItemLocation, so a selected combo mapping's ItemPath wins over the
    ''' typed location. OK is enabled only when both the name and location boxes hold non-blank text
    ''' after trimming.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        If mvarItemSubFolder <> "" Then
            LabelItemFile.Text = "Item will be exported as " & vbCrLf & ItemLocation & "\" & mvarItemSubFolder & "\" & ItemName & mvarItemExtension
        Else
            LabelItemFile.Text = "Item will be exported as " & vbCrLf & ItemLocation & "\" & ItemName & mvarItemExtension
        End If

        ButtonOk.Enabled = ((txtItemName.Text.Trim.Length > 0) AndAlso (txtItemLocation.Text.Trim.Length > 0))
    End Sub

    ''' <summary>
    ''' Trims the name and looks for any of nine characters that are not allowed in file names.
    ''' IndexOfAny returns -1 when none occurs, and then the name passes. Otherwise a warning is
    ''' shown and False stops OnButtonOk.
    ''' </summary>
    Private Function CheckItemName() As Boolean
        Dim workingItemname As String = txtItemName.Text.Trim
        Dim invalidCharacters() As Char = {"\", "/", ":", "*", "?", Chr(34), "<", ">", "|"}
        Dim invPos As Integer = workingItemname.IndexOfAny(invalidCharacters)
        If invPos = -1 Then
            Return True
        Else
            MessageBox.Show("Invalid item name." & (Chr(13)) & "Since item naming is strictly followed.Item cannot contain any of the following character." & (Chr(13)) & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
    End Function

    Public ReadOnly Property SourceFile() As String
        Get
            Return mvarSourceFile
        End Get
    End Property

    ''' <summary>
    ''' The setter refills the combo box and the label with the new extension. It does not reload
    ''' folders once the location list has entries.
    ''' </summary>
    Public Property ItemExtension() As String
        Get
            Return mvarItemExtension
        End Get
        Set(ByVal Value As String)
            mvarItemExtension = Value
            Me.FillCombobox()
            UpdateButtonStatus()
        End Set
    End Property

    Public Property ItemName() As String
        Get
            Return mvarItemName
        End Get
        Set(ByVal Value As String)
            mvarItemName = Value
            ' Writing the text box raises OntxtItemName, which stores the same text again and
            ' refreshes the button state.
            txtItemName.Text = mvarItemName
            UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Prefers the ItemPath of the selected LocationMapping and falls back to mvarItemLocation when
    ''' nothing is selected.
    ''' </summary>
    Public Property ItemLocation() As String
        Get
            If cboLocation.SelectedItem IsNot Nothing Then
                Return CType(cboLocation.SelectedItem, LocationMapping).ItemPath
            Else
                Return mvarItemLocation
            End If

        End Get
        Set(ByVal Value As String)
            mvarItemLocation = Value
            txtItemLocation.Text = mvarItemLocation
            ' Every assignment is appended to mvarItemLocations, so setting the same path twice
            ' adds it twice.
            mvarItemLocations.Add(mvarItemLocation)
            UpdateButtonStatus()
        End Set
    End Property

    Public Property ItemSubfolder() As String
        Get
            Return mvarItemSubFolder
        End Get
        Set(ByVal Value As String)
            mvarItemSubFolder = Value
            txtItemSubfolder.Text = Value
            UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Joins location, subfolder (minus one leading backslash), name and extension. For example,
    ''' "C:\Repo" with "\Sales", "Q1" and ".x" gives "C:\Repo\Sales\Q1.x". With an empty subfolder
    ''' the same inputs give "C:\Repo\Q1.x".
    ''' </summary>
    Public ReadOnly Property ItemFile() As String
        Get
            Dim myItemSubFolder As String = mvarItemSubFolder
            If mvarItemSubFolder <> "" Then
                If mvarItemSubFolder.StartsWith("\") Then
                    myItemSubFolder = mvarItemSubFolder.Substring(1, mvarItemSubFolder.Length - 1)
                End If
                Return ItemLocation & "\" & myItemSubFolder & "\" & ItemName & mvarItemExtension
            Else
                Return ItemLocation & "\" & ItemName & mvarItemExtension
            End If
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

    Friend Property ExportType() As ExportTypeEnum
        Get
            Return mvarExportType
        End Get
        Set(ByVal Value As ExportTypeEnum)
            mvarExportType = Value
            ' Sets the extension field directly rather than through ItemExtension, so the combo
            ' box is refilled only once, at the end of this setter.
            Try
                Select Case mvarExportType
                    Case ExportTypeEnum.ABC
                        Me.mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_ABC_ANALYSIS
                    Case ExportTypeEnum.Dashboard
                        Me.mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DASHBOARD
                    Case ExportTypeEnum.Designer
                        Me.mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DESIGNER_PAGE
                    Case ExportTypeEnum.DynDoc
                        Me.mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DYNAMICDOCUMENT
                    Case ExportTypeEnum.StaticReport
                        Me.mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_STATICDOCUMENT
                End Select
            Catch ex As Exception

            End Try
            Try
                ' The combo box is emptied before the repository folders are scanned.
                cboLocation.Items.Clear()
                If (FormMain.MainForm.CPConfiguration.LocalRepositories IsNot Nothing) AndAlso (FormMain.MainForm.CPConfiguration.LocalRepositories.Count > 0) Then
                    For Each rep As LocalRepository In FormMain.MainForm.CPConfiguration.LocalRepositories
                        If (rep.LocalRepositoryFolders IsNot Nothing) AndAlso (rep.LocalRepositoryFolders.Count > 0) Then
                            For Each lrf As LocalRepositoryFolder In rep.LocalRepositoryFolders
                                If lrf.IsValid Then
                                    Dim mustBeProcessed As Boolean = True
                                    ' Select Case True runs the first Case whose expression is
                                    ' True. Only a valid folder whose type matches the current
                                    ' extension adds its DisplayLocation; other folders fall
                                    ' through without action.
                                    Select Case mustBeProcessed
                                        Case mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DESIGNER_PAGE AndAlso lrf.FolderType = LocalRepositoryFileEnum.Designers
                                            mvarItemLocations.Add(lrf.DisplayLocation)
                                        Case mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DASHBOARD AndAlso lrf.FolderType = LocalRepositoryFileEnum.DashBoard
                                            mvarItemLocations.Add(lrf.DisplayLocation)
                                        Case mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DYNAMICDOCUMENT AndAlso lrf.FolderType = LocalRepositoryFileEnum.DynamicDocument
                                            mvarItemLocations.Add(lrf.DisplayLocation)
                                        Case mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_STATICDOCUMENT AndAlso lrf.FolderType = LocalRepositoryFileEnum.StaticReport
                                            mvarItemLocations.Add(lrf.DisplayLocation)
                                        Case mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_ABC_ANALYSIS AndAlso lrf.FolderType = LocalRepositoryFileEnum.ABCAnalysis
                                            mvarItemLocations.Add(lrf.DisplayLocation)

                                    End Select
                                End If
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
            ' The refill and the label refresh run even when reading the configuration threw,
            ' because that exception is swallowed above.
            Me.FillCombobox()
            UpdateButtonStatus()
        End Set
    End Property

    Private Sub OntxtItemName(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged
        mvarItemName = txtItemName.Text
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Fires when the combo box writes a caption here, which keeps mvarItemLocation in step with
    ''' the selection.
    ''' </summary>
    Private Sub OntxtItemLocation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemLocation.TextChanged
        mvarItemLocation = txtItemLocation.Text
        UpdateButtonStatus()
    End Sub

    Private Sub OntxtItemSubfolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemSubfolder.TextChanged
        mvarItemSubFolder = txtItemSubfolder.Text
        UpdateButtonStatus()
    End Sub

    Private Sub OnButtonCancel(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' The dialog hides instead of closing, so the caller can still read its ok flag and
        ' properties afterwards.
        MyBase.mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub OnButtonHelp(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            HTMLHelp.ShowHelpContents(Me.Handle, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ButtonSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelect.Click

        Dim SelectedFolder As IO.DirectoryInfo = Nothing
        Dim MySelectedFolder As String
        Dim newPoint As Point

        Dim mySelectFolderDialog As New PopupCatalogExplorer
        ' Places the folder popup just under the subfolder box in screen coordinates, and widens
        ' it to at least that box's width.
        newPoint = Me.PointToScreen(New Point(txtItemSubfolder.Left, txtItemSubfolder.Bottom))
        mySelectFolderDialog.StartPosition = FormStartPosition.Manual
        mySelectFolderDialog.Location = newPoint
        If txtItemSubfolder.Width > mySelectFolderDialog.Width Then mySelectFolderDialog.Width = txtItemSubfolder.Width

        ' The popup is rooted at the current location, so a chosen folder normally lies beneath
        ' it.
        mySelectFolderDialog.InitialiseControlState(ItemLocation)
        mySelectFolderDialog.ShowDialog(Me)

        If (mySelectFolderDialog.DialogOk AndAlso (Not (mySelectFolderDialog.SelectedDirectory Is Nothing))) Then
            SelectedFolder = mySelectFolderDialog.SelectedDirectory
        End If

        ' The popup is closed, detached from this owner and disposed before its result is used;
        ' only the DirectoryInfo taken above survives.
        mySelectFolderDialog.Close()
        Me.RemoveOwnedForm(mySelectFolderDialog)
        mySelectFolderDialog.Dispose()
        mySelectFolderDialog = Nothing
        If SelectedFolder Is Nothing Then
        Else
            MySelectedFolder = SelectedFolder.FullName
            ' A folder equal to the location, ignoring case, is not a subfolder, so the subfolder
            ' box keeps its value.
            If MySelectedFolder <> "" AndAlso Not MySelectedFolder.ToUpper.Equals(ItemLocation.ToUpper) Then
                ' Strips the location text from the full path; Replace is case-sensitive here. For
                ' example, "C:\Repo\Sales\East" under "C:\Repo" leaves "\Sales\East", and ItemFile
                ' later drops its leading backslash.
                MySelectedFolder = Replace(MySelectedFolder, ItemLocation, "")
                txtItemSubfolder.Text = MySelectedFolder

            End If
        End If

    End Sub

    Private Sub OnButtonOk(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim message As String = ""
        ' An empty name or path ends the click silently, before any message or file access.
        If ItemName = "" Then Exit Sub
        If ItemFile = "" Then Exit Sub
        If Not CheckItemName() Then Exit Sub

        Try
            ' The subfolder is created, nested levels included, before the existence check, so the
            ' target's directory is present when the file is written.
            If Not mvarItemSubFolder = "" Then
                Dim DestinationPath As String = mvarItemSubFolder
                If mvarItemSubFolder.StartsWith("\") Then
                    DestinationPath = mvarItemSubFolder.Substring(1, mvarItemSubFolder.Length - 1)
                End If
                Dim dir As New DirectoryInfo(ItemLocation & "\" & DestinationPath)
                If Not dir.Exists Then
                    dir.Create()
                End If
            End If
            If (File.Exists(ItemFile)) Then
                ' With replacing allowed the user must confirm with Yes; No leaves the existing
                ' file untouched and the dialog open.
                If mvarAllowReplacing Then
                    message = "Item by this name " & vbCrLf
                    message &= "'" & ItemFile & "'" & vbCrLf
                    message &= "already exists in the specified location. " & vbCrLf
                    message &= "Do you want to replace the object?."
                    If MessageBox.Show(message, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes Then
                        mvarAllowReplacing = True
                    Else
                        'Asked to replace and it is not the answer
                        Exit Sub
                    End If
                Else
                    ' With replacing not allowed an existing file always blocks the export, and
                    ' the user must pick another name.
                    message = "Item by this name " & vbCrLf
                    message &= "'" & ItemFile & "'" & vbCrLf
                    message &= "already exists in the specified location. " & vbCrLf
                    message &= "Please change the item name where you want to create this item."
                    MessageBox.Show(message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Else
                'File does not exists we can safely write to the file.
                mvarAllowReplacing = False
            End If
            ' The extension is set again from ExportType, so the written path uses the type's
            ' extension even if ItemExtension was changed. Every type also requires a non-empty
            ' source path.
            Select Case mvarExportType
                Case ExportTypeEnum.ABC
                    mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_ABC_ANALYSIS
                    If SourceFile = "" Then
                        MessageBox.Show("Could not find the source object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                Case ExportTypeEnum.Dashboard
                    mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DASHBOARD
                    If SourceFile = "" Then
                        MessageBox.Show("Could not find the source object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If


                Case ExportTypeEnum.Designer
                    mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DESIGNER_PAGE
                    If SourceFile = "" Then
                        MessageBox.Show("Could not find the source object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                Case ExportTypeEnum.DynDoc
                    mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_DYNAMICDOCUMENT
                    If SourceFile = "" Then
                        MessageBox.Show("Could not find the source object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If


                Case ExportTypeEnum.StaticReport
                    mvarItemExtension = CubesPlayerConstants.CFG_FILE_EXTENSION_STATICDOCUMENT
                    If SourceFile = "" Then
                        MessageBox.Show("Could not find the source object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
            End Select
            ' The source is read whole before a confirmed existing item is written over, so that
            ' item stays when the source cannot be read, and also when it is the source itself.
            File.WriteAllBytes(ItemFile, File.ReadAllBytes(SourceFile))
            ' Reached only after a successful copy; the caller checks this flag once the dialog
            ' hides.
            mvarDialogOk = True
            Me.Hide()
        Catch ioex As IOException
            MessageBox.Show(ioex.Message, ioex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enter acts only while OK is enabled, which follows the same non-blank name and location rule
    ''' as the mouse path.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Not ButtonOk.Enabled Then Exit Sub
                OnButtonOkClick(Nothing, System.EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, System.EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, System.EventArgs.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' Maps an extension string to a repository folder type for FillCombobox_New. The comparison is
    ''' exact and case-sensitive, and any unmatched value gives Unknown.
    ''' </summary>
    Public Function ExtensionToType(ByVal ext As String) As LocalRepositoryFileEnum
        Select Case ext
            Case CubesPlayerConstants.CFG_FILE_EXTENSION_DESIGNER_PAGE
                Return LocalRepositoryFileEnum.Designers
            Case CubesPlayerConstants.CFG_FILE_EXTENSION_DASHBOARD
                Return LocalRepositoryFileEnum.DashBoard
            Case CubesPlayerConstants.CFG_FILE_EXTENSION_DYNAMICDOCUMENT
                Return LocalRepositoryFileEnum.DynamicDocument
            Case CubesPlayerConstants.CFG_FILE_EXTENSION_STATICDOCUMENT
                Return LocalRepositoryFileEnum.StaticReport
            Case CubesPlayerConstants.CFG_FILE_EXTENSION_ABC_ANALYSIS
                Return LocalRepositoryFileEnum.ABCAnalysis
            Case ".controlPanel-cfg"
                Return LocalRepositoryFileEnum.ControlPanel
            Case Else
                Return LocalRepositoryFileEnum.Unknown
        End Select
    End Function

    Private Sub FillCombobox_New()
        mvarFirtsPass = True
        Dim mappingToSelect As LocationMapping
        Try
        Catch ex As Exception

        End Try
        'Load Local repositories
        If locations.Count < 1 Then locations.AddFolders(FormMain.MainForm.CPConfiguration.LocalRepositories.GetFoldersByType(ExtensionToType(Me.mvarItemExtension)))
        ' Clearing DataSource before assigning it again makes the combo box rebind and show
        ' entries added to the same list object.
        cboLocation.DataSource = Nothing
        cboLocation.DataSource = locations
        ' A location not found among the repository folders, and not empty, is added as its own
        ' mapping built from the location text, so the current value can still be selected.
        mappingToSelect = locations.FindByPath(Me.mvarItemLocation)
        If mappingToSelect Is Nothing Then
            If mvarItemLocation.Length > 0 Then
                mappingToSelect = New LocationMapping(mvarItemLocation, mvarItemLocation, "")
                locations.Add(mappingToSelect)
                Try
                    cboLocation.DataSource = Nothing
                    cboLocation.DataSource = locations
                Catch ex As Exception

                End Try
            End If
        End If
        ' With an empty location and no match this selects Nothing, and ItemLocation then falls
        ' back to mvarItemLocation.
        cboLocation.SelectedItem = mappingToSelect
        mvarFirtsPass = False

    End Sub

    Private Sub FillCombobox()
        Dim i As Integer, SelItem As Integer, item As Integer
        Dim useNewLocationPopulation As Boolean = True

        ' The list-based population in FillCombobox_New handles every refill.
        If useNewLocationPopulation Then
            Me.FillCombobox_New()
            Exit Sub
        End If

        mvarFirtsPass = True
        If mvarItemLocations.Count > 0 Then
            cboLocation.Items.Clear()
            SelItem = -1
            For i = 0 To mvarItemLocations.Count - 1
                cboLocation.Items.Add(mvarItemLocations(i))
                If (ItemLocation.ToUpper.Equals(mvarItemLocations(i).ToUpper)) Then SelItem = cboLocation.Items.Count - 1

            Next
            If cboLocation.Items.Count > 0 Then
                If SelItem >= 0 Then
                    cboLocation.SelectedIndex = SelItem
                Else
                    cboLocation.SelectedIndex = 0
                End If
            End If
        End If

        mvarFirtsPass = False
    End Sub

    Private Sub OnCboLocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLocation.SelectedIndexChanged
        If mvarFirtsPass Then Exit Sub
        ' Copies the selected mapping's Caption into the location box, whose TextChanged handler
        ' then updates mvarItemLocation and the OK button.
        If cboLocation.SelectedIndex >= 0 Then txtItemLocation.Text = CType(cboLocation.Items(cboLocation.SelectedIndex), LocationMapping).Caption
    End Sub

End Class
End Namespace
