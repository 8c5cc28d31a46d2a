' Shows a modal dialog that collects a name, description and target folder for a new item file
' with a given extension, and returns them through SelectFile as a CreateFileParams, or Nothing on
' cancel. SelectFile sets ItemName, then ItemExtension, which clears and reloads the folder list
' for that extension's repository type, then optionally ItemLocation, which selects or adds that
' folder, and only then shows the dialog. The location combo box is bound to a LocationList of
' LocationMapping entries matched by lower-cased path; choosing an entry copies its path into the
' location text box, and each text change rebuilds the preview label and the OK button state. OK
' validates the name and the target's existence, then either asks about replacing, warns and stays
' open, or hides the dialog with DialogOk set. Hiding rather than closing keeps the properties
' readable until SelectFile disposes the form.
Imports GarroTix.Common
Imports GarroTix.CubePlayer.CommonDefinitions
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Utility

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogCreateFile

    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Private Const ITEM_LOCATION As String = "Item will be created at" & vbCrLf

    Private mvarItemName As String = ""
    Private mvarItemLocation As String = ""
    Private mvarItemDescription As String = ""
    Private mvarItemExtension As String = ""
    Private mvarRegisteredLocation As String = ""
    Private mvarRegister As Boolean = False
    Private mvarAllowReplacing As Boolean = False
    Private mvarDialogOk As Boolean
    Private locations As New LocationList
    Public Source As String = ""
    Private initialItemName As String = ""
    Private defaultLocation As String
    Private mvarFirtsPass As Boolean

    Public Sub New()

        ' Selecting the name box right after InitializeComponent gives it the initial focus.
        Me.InitializeComponent()
        Me.txtItemName.Select()

        ' KeyPreview lets the form's KeyDown handler see Enter and Escape before the focused
        ' control does.
        Me.KeyPreview = True

        ' The blue banner is loaded first as a default; if the resource is missing,
        ' GetManifestResourceStream returns Nothing, the Bitmap constructor throws, and the empty
        ' Catch leaves the panel without an image.
        Try
            Dim banner_stream As System.IO.Stream
            Dim banner_bitmap As Bitmap
            Dim banner_assembly As System.Reflection.Assembly


            banner_assembly = System.Reflection.Assembly.GetExecutingAssembly()
            banner_stream = banner_assembly.GetManifestResourceStream("Banner_Blue.bmp")
            banner_bitmap = New Bitmap(banner_stream)
            If banner_bitmap IsNot Nothing Then
                Me.PanelTop.PanelBackgroundImage = banner_bitmap
            End If

        Catch ex As Exception

        End Try

        Try

            Const SOMETHING_BUSSY As Boolean = True

            ' The constant is True, so each test reduces to whether the current tool-strip
            ' renderer is exactly the given type (a subclass does not match); the first match
            ' picks the banner resource and the ribbon visual style, and any other renderer falls
            ' back to blue.
            If SOMETHING_BUSSY = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then

                Dim stream As System.IO.Stream
                Dim black_bitmap As System.Drawing.Bitmap
                Dim bitmap_assembly As System.Reflection.Assembly
                bitmap_assembly = System.Reflection.Assembly.GetExecutingAssembly()

                stream = bitmap_assembly.GetManifestResourceStream("Banner_Black.bmp")
                black_bitmap = New Bitmap(stream)
                If black_bitmap IsNot Nothing Then
                    Me.PanelTop.PanelBackgroundImage = black_bitmap
                End If

                ' The black theme uses the Custom visual style rather than one of the built-in
                ' Office styles.
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Custom

            ElseIf SOMETHING_BUSSY = (System.Windows.Forms.ToolStripManager.Renderer.GetType() _
              Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then

                Dim banner_stream As System.IO.Stream
                Dim banner_bitmap As Bitmap
                Dim banner_assembly As System.Reflection.Assembly


                banner_assembly = System.Reflection.Assembly.GetExecutingAssembly()
                banner_stream = banner_assembly.GetManifestResourceStream("Banner_Blue.bmp")

                banner_bitmap = New Bitmap(banner_stream)
                If banner_bitmap IsNot Nothing Then
                    Me.PanelTop.PanelBackgroundImage = banner_bitmap
                End If

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

            ElseIf SOMETHING_BUSSY = (System.Windows.Forms.ToolStripManager.Renderer.GetType() _
              Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then

                Dim banner_stream As System.IO.Stream
                Dim banner_bitmap As Bitmap
                Dim banner_assembly As System.Reflection.Assembly


                banner_assembly = System.Reflection.Assembly.GetExecutingAssembly()
                banner_stream = banner_assembly.GetManifestResourceStream("Banner_Silver.bmp")
                banner_bitmap = New Bitmap(banner_stream)
                If banner_bitmap IsNot Nothing Then
                    Me.PanelTop.PanelBackgroundImage = banner_bitmap
                End If

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver


            Else

                Dim banner_stream As System.IO.Stream
                Dim banner_bitmap As Bitmap
                Dim banner_assembly As System.Reflection.Assembly


                banner_assembly = System.Reflection.Assembly.GetExecutingAssembly()
                banner_stream = banner_assembly.GetManifestResourceStream("Banner_Blue.bmp")
                banner_bitmap = New Bitmap(banner_stream)
                If banner_bitmap IsNot Nothing Then
                    Me.PanelTop.PanelBackgroundImage = banner_bitmap
                End If

                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue

            End If

        Catch ex As Exception

        End Try

        ' Captions come from localized resources and button images and icon from the main form, so
        ' FormMain.MainForm must already exist; an exception here is swallowed and leaves the
        ' remaining controls in this block unset.
        Try
            Me.BackColor = Color.White
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_CREATE_FILE_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_CREATE_FILE_TITLE


            Me.ButtonBrowse.Text = My.Resources.CubePlayerLocalization.ELEMENT_BROWSE
            Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
            Me.LabelLocation.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCATION


            Me.ChkRegister.Text = My.Resources.CubePlayerLocalization.ELEMENT_REGISTER_OBJECT
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT


            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexCancel)

            Me.Icon = FormMain.MainForm.Icon

            ' Runs last so the edition check has the final say on the register check box.
            SetEditionRestrictions()
        Catch ex As Exception

        End Try

    End Sub

    Public Property MSource() As String
        Get
            Return Source
        End Get
        Set(ByVal Value As String)
            Source = Value
        End Set
    End Property

    ''' <summary>
    ''' For BASIC and PROFESSIONAL editions the register check box is both disabled and hidden;
    ''' other editions leave it untouched. UpdateButtonStatus calls this again, so it overrides the
    ''' visibility that the ItemExtension setter assigns.
    ''' </summary>
    Private Sub SetEditionRestrictions()

        If FormMain.MainForm.ProductEdition = License.ProductLevelEnum.BASIC Then
            ChkRegister.Enabled = False
            ChkRegister.Visible = False
        ElseIf FormMain.MainForm.ProductEdition = License.ProductLevelEnum.PROFESSIONAL Then
            ChkRegister.Enabled = False
            ChkRegister.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Gets the value indicating if dialog was closed by "OK" button
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            DialogOk = mvarDialogOk
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the item name
    ''' </summary>
    Public Property ItemName() As String
        Get
            ItemName = mvarItemName
        End Get
        Set(ByVal Value As String)
            ' The first non-empty value is kept as initialItemName for the control-panel
            ' replacement rule in OnButtonOkClick; writing the text box then raises TextChanged,
            ' which stores the trimmed text back into mvarItemName.
            mvarItemName = Value
            If initialItemName = "" Then

                initialItemName = Value

            End If
            Me.txtItemName.Text = mvarItemName
            Me.UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the item location
    ''' </summary>
    Public Property ItemLocation() As String
        Get
            ' When nothing is selected in the combo box, CType yields Nothing and reading ItemPath
            ' throws a NullReferenceException, which is why OnButtonOkClick checks SelectedItem
            ' before it reads ItemFile.
            If Me.ChkRegister.Checked Then
                Return mvarRegisteredLocation
            Else
                Return CType(cboLocation.SelectedItem, LocationMapping).ItemPath

            End If

        End Get
        Set(ByVal Value As String)
            ' The setter does not select anything itself: it records the path, and FillCombobox
            ' selects the matching entry or adds one for an unlisted path.
            Me.mvarItemLocation = Value
            Me.FillCombobox()
            Me.UpdateButtonStatus()
        End Set
    End Property

    Public Property DefaultItemLocation() As String
        Get
            Return Me.defaultLocation
        End Get
        Set(ByVal value As String)
            Me.defaultLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the item description
    ''' </summary>
    Public Property ItemDescription() As String
        Get
            ItemDescription = mvarItemDescription
        End Get
        Set(ByVal Value As String)
            Me.mvarItemDescription = Value
            ' Enable or disable OK button
            Me.UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the item extension (.designer-cfg, .controlPanel-cfg, ...)
    ''' </summary>
    Public Property ItemExtension() As String
        Get
            ItemExtension = mvarItemExtension
        End Get
        Set(ByVal Value As String)
            mvarItemExtension = Value
            ' The register box is hidden for designer, ABC analysis and control-panel extensions;
            ' for other types it is shown here but may be hidden again by the edition check in
            ' UpdateButtonStatus.
            Me.ChkRegister.Visible = Not (mvarItemExtension = ".designer-cfg" Or mvarItemExtension = ".abcAnalysis-cfg" Or mvarItemExtension = ".controlPanel-cfg")

            ' The list is filled again for this type, also when a location was set before it.
            Me.locations.Clear()
            ' When called from SelectFile, mvarItemLocation is still empty here, so FillCombobox
            ' assigns Nothing as the selection until the ItemLocation setter runs.
            Me.FillCombobox()
            Me.UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Matching is exact and case-sensitive under the default binary comparison, so
    ''' ".Dashboard-cfg" or an empty string gives Unknown, which FillCombobox passes on to
    ''' GetFoldersByType.
    ''' </summary>
    Public Function ExtensionToType(ByVal ext As String) As LocalRepositoryFileEnum
        Select Case ext
            Case ".designer-cfg"
                Return LocalRepositoryFileEnum.Designers
            Case ".dashboard-cfg"
                Return LocalRepositoryFileEnum.DashBoard
            Case ".dyndoc-cfg"
                Return LocalRepositoryFileEnum.DynamicDocument
            Case ".sreport-cfg"
                Return LocalRepositoryFileEnum.StaticReport
            Case ".abcAnalysis-cfg"
                Return LocalRepositoryFileEnum.ABCAnalysis
            Case ".controlPanel-cfg"
                Return LocalRepositoryFileEnum.ControlPanel
            Case Else
                Return LocalRepositoryFileEnum.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Gets the complete item file (file with extension)
    ''' </summary>
    Public ReadOnly Property ItemFile() As String
        Get
            ' Example: location C:\Data, name Sales and extension .dashboard-cfg give
            ' C:\Data\Sales.dashboard-cfg; it throws whenever ItemLocation throws.
            ItemFile = Me.ItemLocation & "\" & mvarItemName & mvarItemExtension
        End Get
    End Property

    ''' <summary>
    ''' Gets the value indicating whether the item has to be registered
    ''' </summary>
    Public ReadOnly Property Register() As Boolean
        Get
            ' Set only by the register check box handler; it stays False when the box is never
            ' changed.
            Register = mvarRegister
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value indicating whether to allow or not the file replacing
    ''' </summary>
    Public Property AllowReplacing() As Boolean
        Get
            AllowReplacing = mvarAllowReplacing
        End Get
        Set(ByVal Value As Boolean)
            ' OnButtonOkClick resets this to False when the target file does not exist, so
            ' SelectFile reports the permission as it stood when the dialog closed.
            mvarAllowReplacing = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the register box is checked, because checking copies it into the location
    ''' text box and ItemLocation then returns it.
    ''' </summary>
    Public Property RegisteredLocation() As String
        Get
            Return mvarRegisteredLocation
        End Get
        Set(ByVal value As String)
            mvarRegisteredLocation = value
        End Set
    End Property


    ''' <summary>
    ''' The preview uses the location text box, not the combo selection, and trims only the name:
    ''' location C:\Data, name " Sales " and extension .sreport-cfg show C:\Data\Sales.sreport-cfg
    ''' under the localized caption. OK is enabled whenever the trimmed name is non-empty; all other
    ''' checks wait until OK is clicked.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim OKEnabled As Boolean

        Me.LabelItemFile.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_CREATED _
            & vbCrLf & txtItemLocation.Text & "\" & Me.txtItemName.Text.Trim() & Me.mvarItemExtension
        OKEnabled = (Me.txtItemName.Text.Trim.Length > 0)
        Me.ButtonOk.Enabled = OKEnabled

        SetEditionRestrictions()
    End Sub

    ''' <summary>
    ''' Rejects the trimmed name if it contains any of the nine characters in TmpChar (backslash,
    ''' slash, colon, asterisk, question mark, double quote, angle brackets, pipe) and shows a
    ''' warning; the caller stays in the dialog on False.
    ''' </summary>
    Private Function CheckItemName() As Boolean
        Dim RetVal As Boolean
        Dim TmpString As String
        Dim TmpChar() As Char = {"\"c, "/"c, ":"c, "*"c, "?"c, Chr(34), "<"c, ">"c, "|"c}

        TmpString = Me.txtItemName.Text.Trim
        If TmpString.IndexOfAny(TmpChar) = -1 Then
            RetVal = True
        Else
            Dim msg As String = "Invalid item name." & Chr(13) & "Since item naming is strictly followed item cannot contain any of the following character." & Chr(13) & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'"
            MessageBox.Show(msg, "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            RetVal = False
        End If

        Return RetVal

    End Function
    ''' <summary>
    ''' One handler serves three text boxes; the location box only refreshes the preview, while name
    ''' and description are trimmed into their backing fields. The exact-type test makes a sender
    ''' whose type is a TextBox subclass leave without any update.
    ''' </summary>
    Private Sub OnTextBoxChanged(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged, txtItemLocation.TextChanged, txtItemDescription.TextChanged
        If Not (MySender.GetType Is GetType(TextBox)) Then
            Exit Sub
        End If
        Dim TmpControl As TextBox
        TmpControl = CType(MySender, TextBox)

        Select Case True
            Case TmpControl Is txtItemName
                ' Get item name
                Me.mvarItemName = txtItemName.Text.Trim

            Case TmpControl Is txtItemDescription
                ' Get item description
                Me.mvarItemDescription = txtItemDescription.Text.Trim

        End Select
        ' Enable or disable OK button
        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Hiding the form ends the modal ShowDialog call in SelectFile, which then sees DialogOk False
    ''' and returns Nothing.
    ''' </summary>
    Private Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The guards run in order: empty name, no selected folder while not registering, then invalid
    ''' characters; each leaves the dialog open without a message except the character check.
    ''' </summary>
    Private Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim msgstr As String = ""
        Dim result As Boolean
        If Me.ItemName = "" Then
            Exit Sub
        End If

        ' This must come before any read of ItemFile, since ItemLocation throws when the combo box
        ' has no selection and registering is off.
        If Not Me.ChkRegister.Checked AndAlso Me.cboLocation.SelectedItem Is Nothing Then
            ' No location selected; leave now
            Exit Sub
        End If

        If Me.ItemFile = "" Then
            ' No valid file specified; leave now
            Exit Sub
        End If

        If CheckItemName() = False Then
            ' no valid name
            Exit Sub
        End If


        ' For an existing file, allowed replacement asks for confirmation (and No keeps the dialog
        ' open), while forbidden replacement shows a warning and keeps the dialog open.
        If IO.File.Exists(Me.ItemFile) Then
            ' The file allready exists


            If mvarAllowReplacing Then
                ' replace is allowed; ask for confirmation
                result = True
                ' The suffix test is case-sensitive and has no leading dot. Example: initial name
                ' "Studio1", user keeps "studio1", file exists, so result is False, no question is
                ' asked and the dialog closes with DialogOk True; entering an existing "Studio2"
                ' instead brings up the confirmation.
                If Me.ItemFile.EndsWith("controlPanel-cfg") Then
                    ' per Studi è permessa la sovrascrittura se e solo se il nome lowcase dello studio corrente è lo stesso di quello nuovo selezionato e diverso dal nome iniziale
                    If Me.ItemName.ToLower = initialItemName.ToLower Then
                        result = False
                    End If
                End If
                If result Then
                    msgstr = My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS & vbCrLf
                    msgstr = msgstr & vbCrLf
                    msgstr = msgstr & """" & Me.ItemName & """" & vbCrLf
                    msgstr = msgstr & vbCrLf
                    msgstr = msgstr & My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS1 & vbCrLf
                    msgstr = msgstr & vbCrLf & My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT

                    If System.Windows.Forms.MessageBox.Show(msgstr, "CubePlayer", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Question) = DialogResult.Yes Then
                        mvarAllowReplacing = True
                    Else
                        Exit Sub

                    End If
                End If
            Else
                ' replace is not allowed; just show a warning
                msgstr = My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS & vbCrLf
                msgstr = msgstr & vbCrLf
                msgstr = msgstr & """" & Me.ItemName & """" & vbCrLf
                msgstr = msgstr & vbCrLf
                msgstr = msgstr & My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS1 & vbCrLf
                msgstr = msgstr & vbCrLf & My.Resources.CubePlayerLocalization.Z00032_CHANGE_NAME_OR_LOCATION


                System.Windows.Forms.MessageBox.Show(msgstr, "CubePlayer", MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation)
                Exit Sub

            End If
        Else
            ' The file does not exists (not allready used)
            ' Reset permission
            mvarAllowReplacing = False

        End If


        ' Dialog ok -> can hide it
        mvarDialogOk = True
        ' Reached only after all guards pass; SelectFile reads the properties after this Hide
        ' returns from ShowDialog.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The browser starts at the typed location only when that folder exists. A folder that belongs
    ''' to a local repository becomes a repository entry with its generated caption; any other
    ''' folder becomes an entry whose caption is its full path.
    ''' </summary>
    Private Sub ButtonBrowse_Click(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Try

            Dim res As Windows.Forms.DialogResult = Nothing

            If Not Me.txtItemLocation.Text.Equals(String.Empty) Then
                If System.IO.Directory.Exists(Me.txtItemLocation.Text) Then
                    Me.BrowserSolution.SelectedPath = Me.txtItemLocation.Text
                End If
            End If
            Dim loc As LocationMapping
            res = Me.BrowserSolution.ShowDialog()

            If res = Windows.Forms.DialogResult.OK Then
                Dim path As String
                path = Me.BrowserSolution.SelectedPath

                Dim folder As LocalRepositoryFolder = FormMain.MainForm.CPConfiguration.LocalRepositories.FindRepositoryFolderByPath(path)
                If folder IsNot Nothing Then
                    loc = New LocationMapping(folder)
                Else
                    Dim caption As String
                    If path.Length > 50 Then
                        caption = path
                    Else
                        caption = path
                    End If
                    ' The non-empty source argument makes LocationMapping keep the whole path as
                    ' RepositoryPath instead of cutting off the last segment.
                    loc = New LocationMapping(Me.BrowserSolution.SelectedPath, caption, "Brows")

                End If

                ' A folder that is already listed is not added twice (its entry is replaced), and
                ' FillCombobox then selects it by path.
                Me.locations.Add(loc)
                ' Setting mvarItemLocation before FillCombobox makes it select the new entry; the
                ' list is not empty, so it is not reloaded and Browse entries survive.
                Me.mvarItemLocation = loc.ItemPath
                Me.FillCombobox()
            End If

        Catch ex As Exception
            Call Ostalo.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both location controls are disabled first and re-enabled only for Unchecked, so the
    ''' Indeterminate state leaves them disabled and mvarRegister unchanged. Checking shows the
    ''' registered location in the text box while the combo selection stays as it was.
    ''' </summary>
    Private Sub ChkRegister_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkRegister.CheckStateChanged
        Me.ButtonBrowse.Enabled = False
        Me.cboLocation.Enabled = False
        Select Case ChkRegister.CheckState
            Case CheckState.Checked
                mvarRegister = True
                txtItemLocation.Text = Me.mvarRegisteredLocation

            Case CheckState.Unchecked
                Me.ButtonBrowse.Enabled = True
                Me.cboLocation.Enabled = True
                mvarRegister = False
                ' For four extensions a non-empty configured directory becomes the location; other
                ' extensions, and empty settings, keep the current selection.
                Select Case mvarItemExtension
                    Case ".designer-cfg"
                        If Not FormMain.MainForm.CPConfiguration.DesignersDirectory.Equals(String.Empty) Then
                            Me.ItemLocation = FormMain.MainForm.CPConfiguration.DesignersDirectory
                        End If

                    Case ".dashboard-cfg"
                        If Not FormMain.MainForm.CPConfiguration.DashBoardDirectory.Equals(String.Empty) Then
                            Me.ItemLocation = FormMain.MainForm.CPConfiguration.DashBoardDirectory
                        End If
                    Case ".dyndoc-cfg"
                        If Not FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory.Equals(String.Empty) Then
                            Me.ItemLocation = FormMain.MainForm.CPConfiguration.DynamicDocumentDirectory
                        End If
                    Case ".sreport-cfg"
                        If Not FormMain.MainForm.CPConfiguration.StaticReportDirectory.Equals(String.Empty) Then
                            Me.ItemLocation = FormMain.MainForm.CPConfiguration.StaticReportDirectory
                        End If

                    Case Else
                End Select
                ' Called directly so the text box gets the selected path back even when the combo
                ' index did not change and no SelectedIndexChanged is raised.
                Me.OnCboLocationChanged(Me, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Enter goes through OnButtonOkClick only while OK is enabled, so keyboard and button follow
    ''' the same guards; Escape behaves like Cancel.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Not Me.ButtonOk.Enabled Then Return
                Me.OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#Region "New Combobox"


    ''' <summary>
    ''' The list is loaded only when empty, so entries from Browse or earlier calls survive; the
    ''' ItemExtension setter clears it to force a reload for the new type.
    ''' </summary>
    Private Sub FillCombobox()
        mvarFirtsPass = True
        If locations.Count < 1 Then
            locations.AddFolders(FormMain.MainForm.CPConfiguration.LocalRepositories.GetFoldersByType(ExtensionToType(Me.ItemExtension)))
        End If

        ' Resetting DataSource to Nothing first makes the combo rebind to the same list instance
        ' and show entries added since the last binding.
        Me.cboLocation.DataSource = Nothing
        Me.cboLocation.DataSource = locations
        ' FindByPath compares lower-cased paths, so "C:\DATA" matches an entry for "c:\data", but
        ' "C:\Data\" with a trailing backslash is a different key.
        Dim lm As LocationMapping = locations.FindByPath(Me.mvarItemLocation)
        If lm Is Nothing Then
            ' location is not visible
            If Me.mvarItemLocation.Length > 0 Then
                ' An unlisted path is added with itself as caption; for "C:\Data\Reports" the new
                ' entry's RepositoryPath is "C:\Data" and ItemPath the full path.
                Dim newMapping As New LocationMapping(Me.mvarItemLocation, Me.mvarItemLocation)
                Me.locations.Add(newMapping)
                Try
                    cboLocation.DataSource = Nothing
                    Me.cboLocation.DataSource = locations
                Catch ex As Exception
                End Try
                lm = newMapping
            End If

        End If
        Me.cboLocation.SelectedItem = lm
        mvarFirtsPass = False
    End Sub
    ''' <summary>
    ''' Copies the selected entry's path into the location text box, or an empty string when nothing
    ''' is selected; the text change then refreshes the preview.
    ''' </summary>
    Private Sub OnCboLocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLocation.SelectedIndexChanged
        Dim aPath As String = ""
        If Not Me.cboLocation.SelectedItem Is Nothing Then
            aPath = CType(Me.cboLocation.SelectedItem, LocationMapping).ItemPath
        End If
        Me.txtItemLocation.Text() = aPath
    End Sub

    ''' <summary>
    ''' Add replaces an entry with the same key in place, keeping its position, so each lower-cased
    ''' path appears at most once when entries are added through this type. Source1 is shared by all
    ''' instances.
    ''' </summary>
    Public Class LocationList
        Inherits Generic.List(Of LocationMapping)
        Public Shared Source1 As String = ""
        Public Overloads Sub Add(ByVal location As LocationMapping)
            ' An entry whose key (the lower-cased path) is already listed is not added again; the
            ' new entry takes the existing one's place.
            For i As Integer = 0 To Count - 1
                If Me(i).Key = location.Key Then
                    Me(i) = location
                    Return
                End If
            Next
            MyBase.Add(location)
        End Sub

        ''' <summary>
        ''' Clears the list, then adds in order Desktop and My Documents (only when the path is
        ''' longer than two characters and contains a backslash), master-catalog entries for master
        ''' licences, and each repository folder. A later entry with an existing key replaces the
        ''' earlier one in its original position.
        ''' </summary>
        Public Function AddFolders(ByVal folders As LocalRepositoryFolders) As LocationList

            Dim desktopPath As String = "", myDocumentPath As String = "",
                    desktopText As String = "Desktop", myDocumentText As String = "My Documents"

            desktopPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            myDocumentPath = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

            Try
                Me.Clear()

                If Not String.IsNullOrEmpty(desktopPath) AndAlso desktopPath.Length > 2 Then
                    If desktopPath.Contains("\") Then Me.Add(New LocationMapping(desktopPath, desktopText))

                End If
                If Not String.IsNullOrEmpty(myDocumentPath) AndAlso myDocumentPath.Length > 2 Then
                    If myDocumentPath.Contains("\") Then Me.Add(New LocationMapping(myDocumentPath, myDocumentText))

                End If

            Catch ex As Exception
                'docear nothing as this is unimportant
            End Try

            If FormMain.MainForm.IsMasterLicence Then
                If Not FormMain.MainForm.CPConfiguration Is Nothing AndAlso Not FormMain.MainForm.CPConfiguration.MasterCatalogs Is Nothing Then
                    Dim strFolder As String = ""
                    ' Each known code picks one subfolder appended to every catalog path; an
                    ' unknown or empty Source1 leaves strFolder empty, so entries point at the
                    ' catalog roots. Example: Source1 "DB" and catalog "X:\Cat" give an entry
                    ' captioned "MC - X:\Cat" whose path is X:\Cat followed by the dashboards
                    ' subfolder.
                    Select Case Source1
                        Case "QE"
                            strFolder = "\CubePlayer Objects\DynamicDocuments"

                        Case "D"
                            strFolder = "\CubePlayer Objects\Designers"
                        Case "DB"
                            strFolder = "\CubePlayer Objects\Dashboards"
                        Case "SR"
                            strFolder = "\CubePlayer Objects\StaticReports"
                        Case "CP"
                            strFolder = "\CubePlayer Objects\Control Panel"
                        Case Else
                            'catch unwanted masters returned
                    End Select

                    For Each mctlg As String In FormMain.MainForm.CPConfiguration.MasterCatalogs
                        Me.Add(New LocationMapping(mctlg & strFolder, "MC - " & mctlg))
                    Next
                End If
            End If

            For Each folder As LocalRepositoryFolder In folders
                Me.Add(New LocationMapping(folder))
            Next
            Return Me
        End Function
        ''' <summary>
        ''' Returns the first entry whose key equals the lower-cased path, or Nothing; a Nothing
        ''' path throws from ToLower.
        ''' </summary>
        Public Overloads Function FindByPath(ByVal path As String) As LocationMapping
            Dim key As String = path.ToLower
            For Each loc As LocationMapping In Me
                If loc.Key = key Then Return loc
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Example: entries for "c:\repo" and "c:\repo\sub", both with repository folders, and path
        ''' "C:\Repo\Sub\x" match both, and the one later in the list decides the result.
        ''' </summary>
        Public Overloads Function FindRepositoryByPath(ByVal path As String) As LocalRepository
            Dim key As String = path.ToLower
            Dim found As LocalRepository = Nothing
            For Each loc As LocationMapping In Me
                ' This matches when the lower-cased path equals the key or lies below it, and the
                ' loop does not stop on a match. The last matching entry that has a repository
                ' folder wins, and the result is Nothing when none matches.
                If ((key = loc.Key OrElse key.StartsWith(loc.Key & "\")) And (Not loc.RepositoryFolder Is Nothing)) Then found = loc.RepositoryFolder.LocalRepository
            Next
            Return found
        End Function

        ''' <summary>
        ''' Reads and writes the shared Source1, so setting it on any list changes it for all lists;
        ''' it must be set before AddFolders to affect the catalog entries.
        ''' </summary>
        Public Property MSource1() As String
            Get
                Return Source1
            End Get
            Set(ByVal Value As String)


                Source1 = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Key is the lower-cased ItemPath used by every lookup in LocationList, and ToString returns
    ''' Caption, which is what the combo box displays.
    ''' </summary>
    Public Class LocationMapping
        Public RepositoryFolder As LocalRepositoryFolder
        Public RepositoryPath As String
        Public Caption As String
        Public ItemPath As String

        ''' <summary>
        ''' Without a source string, RepositoryPath is the text before the last backslash, e.g.
        ''' "C:\Data\Reports" gives "C:\Data"; an empty path leaves it Nothing. A path without a
        ''' backslash makes Substring throw, and the catch sets all three fields to fixed Documents
        ''' and Settings values, ignoring the caption.
        ''' </summary>
        Public Sub New(ByVal RepositoryPath As String, ByVal caption As String, Optional ByVal source_string As String = "")

            Try
                If source_string = "" Then

                    If (RepositoryPath.Length > 0) Then _
                       Me.RepositoryPath = RepositoryPath.Substring(0, RepositoryPath.LastIndexOf("\"c))

                Else

                    Me.RepositoryPath = RepositoryPath

                End If

            Catch ex As Exception
                Me.RepositoryPath = "C:\Documents and Settings"
                Me.Caption = "Documents and Settings"
                Me.ItemPath = "C:\Documents and Settings"
                Return
            End Try


            Me.Caption = caption
            Me.ItemPath = RepositoryPath

        End Sub

        ''' <summary>
        ''' Example: repository "C:\Repo" named Main and folder "C:\Repo\A\B\C" give the tail
        ''' "A\B\C", cut after its first backslash to "B\C", so the caption is "Main ... B\C". A
        ''' folder exactly one segment below the repository gets "LR - " plus the repository name; a
        ''' folder equal to the repository path gets "Main ... " with an empty tail.
        ''' </summary>
        Public Sub New(ByVal rep As LocalRepositoryFolder)
            Me.RepositoryFolder = rep
            Me.ItemPath = rep.DisplayLocation
            Me.RepositoryPath = Me.RepositoryFolder.LocalRepository.DisplayLocation
            Dim splitted As Integer = ItemPath.Split("\"c).Length
            If splitted = RepositoryPath.Split("\"c).Length + 1 Then
                Me.Caption = Me.RepositoryFolder.LocalRepository.DisplayName
                Dim _source As String = "LR - "
                Caption = _source + Caption

            Else

                Dim ct As String = ItemPath.Substring(System.Math.Min(Me.RepositoryPath.Length + 1, ItemPath.Length)) 'the tail of the path
                ct = ct.Substring(ct.IndexOf("\"c) + 1)
                Me.Caption = String.Format("{0} ... {1}", Me.RepositoryFolder.LocalRepository.DisplayName, ct)
            End If
        End Sub


        Public ReadOnly Property Key() As String
            Get
                Return Me.ItemPath.ToLower
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.Caption
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Plain holder that SelectFile fills from the dialog's properties after OK.
    ''' </summary>
    Public Class CreateFileParams
        Public ItemName As String
        Public ItemFile As String
        Public Register As Boolean
        Public ItemLocation As String
        Public Description As String
        Public AllowReplace As Boolean

        Public Sub New()

        End Sub

        Public Sub New(ByVal ItemName As String, _
                        ByVal ItemFile As String, _
                        ByVal Register As Boolean, _
                        ByVal ItemLocation As String, _
                        ByVal Description As String, _
                        ByVal AllowReplace As Boolean)
            Me.ItemName = ItemName
            Me.ItemFile = ItemFile
            Me.Register = Register
            Me.ItemLocation = ItemLocation
            Me.Description = Description
            Me.AllowReplace = AllowReplace
        End Sub

    End Class

    ''' <summary>
    ''' The extension must be set before the location, because setting it clears and reloads the
    ''' folder list; an empty itemLocation leaves the selection as FillCombobox left it. Returns
    ''' Nothing when the dialog was cancelled or closed without OK.
    ''' </summary>
    Public Shared Function SelectFile(ByVal itemName As String, ByVal itemLocation As String, ByVal itemExtension As String, ByVal allowReplace As Boolean) As CreateFileParams

        Dim RetVal As CreateFileParams = Nothing
        Dim Dialog As New DialogCreateFile
        Dialog.ItemName = itemName
        Dialog.ItemExtension = itemExtension
        If itemLocation <> "" Then
            Dialog.ItemLocation = itemLocation
        End If
        Dialog.AllowReplacing = allowReplace
        Dialog.ShowDialog()
        If Dialog.DialogOk Then
            ' ItemLocation is read here again, so it returns the registered location when the
            ' register box is checked and the selected combo path otherwise.
            RetVal = New CreateFileParams(Dialog.ItemName, Dialog.ItemFile, Dialog.Register, Dialog.ItemLocation, Dialog.ItemDescription, Dialog.AllowReplacing)
        Else
            ' canceled
        End If

        ' Disposing happens only after all properties are copied, because reading them afterwards
        ' would touch disposed controls.
        Dialog.Dispose()
        Dialog = Nothing
        Return RetVal

    End Function

End Class
End Namespace
