' Collects a name, description and target folder for saving an item, and uses the item's file
' extension to choose the banner colours, the folders offered and the help topic. The caller sets
' the properties, and each setter writes into its text box and refreshes the preview label and the
' OK button. Edits in the text boxes flow back into the backing fields. Picking a combo entry
' rewrites the location text box, which updates the location field. OK or Cancel sets DialogOk and
' hides the form rather than closing it, so the caller can then read DialogOk, ItemFile and
' AllowReplacing.
Option Explicit On
Option Strict On
Imports C1.Win.C1Ribbon
Imports GarroTix.Strings
Imports GarroTix.Interops.Repository

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogSaveSelectedObject
    Inherits C1RibbonForm

    Private Const ITEM_LOCATION As String = "Item will be created at" & ControlChars.NewLine

    Private mvarItemName As String = ""
    Private mvarItemLocation As String = ""
    Private mvarItemDescription As String = ""
    Private mvarItemExtension As String = ""
    Private mvarRegisteredLocation As String = ""
    Private mvarRegister As Boolean = False
    Private mvarAllowReplacing As Boolean = False
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Candidate folders shown in cboLocation; the ItemLocation setter, the ItemExtension setter
    ''' and the Browse button add entries here, and FillCombobox rebuilds the combo from this list.
    ''' </summary>
    Private mvarItemLocations As New CPStrings
    ''' <summary>
    ''' Stays True only while FillCombobox runs, so the combo's SelectedIndexChanged handler ignores
    ''' the selections made during a refill.
    ''' </summary>
    Private mvarFirtsPass As Boolean

    Public Sub New()

        ' Cette méthode est requise par le Concepteur Windows Form.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        txtItemName.Select()
        ' KeyPreview lets the form's KeyDown handler see Enter, Escape and F1 before the focused
        ' child control does.
        Me.KeyPreview = True

        Try
            ' The theme is picked by the exact runtime type of the current ToolStrip renderer; an
            ' unknown renderer falls through to the blue banner and style.
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Dim oAssembly As System.Reflection.Assembly
                    Dim oBitmap As Bitmap
                    Dim oStream As System.IO.Stream
                    oAssembly = System.Reflection.Assembly.GetExecutingAssembly
                    oStream = oAssembly.GetManifestResourceStream("Banner_Black.bmp")
                    ' A missing resource stream makes this constructor throw, and the empty Catch
                    ' then leaves the form with its designer defaults for banner and style.
                    oBitmap = New Bitmap(oStream)
                    If Not oBitmap Is Nothing Then
                        PanelTop.PanelBackgroundImage = oBitmap
                    End If
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Dim oAssembly As System.Reflection.Assembly
                    Dim oBitmap As Bitmap
                    Dim oStream As System.IO.Stream
                    oAssembly = System.Reflection.Assembly.GetExecutingAssembly
                    oStream = oAssembly.GetManifestResourceStream("Banner_Blue.bmp")
                    oBitmap = New Bitmap(oStream)
                    If Not oBitmap Is Nothing Then
                        PanelTop.PanelBackgroundImage = oBitmap
                    End If
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Drawing.Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Dim oAssembly As System.Reflection.Assembly
                    Dim oBitmap As Bitmap
                    Dim oStream As System.IO.Stream
                    oAssembly = System.Reflection.Assembly.GetExecutingAssembly
                    oStream = oAssembly.GetManifestResourceStream("Banner_Silver.bmp")
                    oBitmap = New Bitmap(oStream)
                    If Not oBitmap Is Nothing Then
                        PanelTop.PanelBackgroundImage = oBitmap
                    End If
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Dim oAssembly As System.Reflection.Assembly
                    Dim oBitmap As Bitmap
                    Dim oStream As System.IO.Stream
                    oAssembly = System.Reflection.Assembly.GetExecutingAssembly
                    oStream = oAssembly.GetManifestResourceStream("Banner_Blue.bmp")
                    oBitmap = New Bitmap(oStream)
                    If Not oBitmap Is Nothing Then
                        PanelTop.PanelBackgroundImage = oBitmap
                    End If
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select
            Me.BackColor = Drawing.Color.White
        Catch ex As Exception
        End Try

        ' Captions, button images and the icon come from the main form and localized resources;
        ' any failure is swallowed, so the designer text remains.
        Try
            Me.BackColor = Drawing.Color.White
            Me.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_SAVE_QUERY
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_SAVE_QUERY
            Me.ButtonBrowse.Text = My.Resources.CubePlayerLocalization.ELEMENT_BROWSE
            Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.LabelDescription.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
            Me.LabelLocation.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCATION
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

    Public ReadOnly Property DialogOk() As Boolean
        Get
            ' True only after OK has passed every check in OnButtonOkClick; Cancel, Escape or an
            ' unfinished OK leave it False.
            DialogOk = mvarDialogOk
        End Get
    End Property
    Public Property ItemName() As String
        Get
            ItemName = mvarItemName
        End Get
        Set(ByVal Value As String)
            ' The value is stored as given, but setting the text box raises TextChanged, which
            ' stores the trimmed text back into mvarItemName.
            mvarItemName = Value
            Me.txtItemName.Text = mvarItemName
            UpdateButtonStatus()
        End Set
    End Property

    Public Property ItemLocation() As String
        Get
            ItemLocation = mvarItemLocation
        End Get
        Set(ByVal Value As String)
            mvarItemLocation = Value
            Me.txtItemLocation.Text = mvarItemLocation
            ' The given location also joins the candidate list, so FillCombobox finds and selects
            ' it by case-insensitive comparison.
            mvarItemLocations.Add(mvarItemLocation)
            FillCombobox()
            UpdateButtonStatus()
        End Set
    End Property

    Public Property ItemDescription() As String
        Get
            ItemDescription = mvarItemDescription
        End Get
        Set(ByVal Value As String)
            mvarItemDescription = Value
            Me.txtItemDescription.Text = mvarItemDescription
            UpdateButtonStatus()
        End Set
    End Property

    Public Property ItemExtension() As String
        Get
            ItemExtension = mvarItemExtension
        End Get
        Set(ByVal Value As String)
            mvarItemExtension = Value
            ' Only these four extensions recolour the banner; ".dashboard-cfg", ".abcAnalysis-cfg"
            ' and any other value keep the current panel colours.
            Select Case mvarItemExtension
                Case ".designer-cfg"
                    Me.PanelTop.BackColor1 = System.Drawing.Color.LightCoral
                    Me.PanelTop.BackColor2 = System.Drawing.Color.Firebrick
                    Me.PanelTop.ForeColor = System.Drawing.Color.White
                Case ".dyndoc-cfg"
                    Me.PanelTop.BackColor1 = System.Drawing.Color.Goldenrod
                    Me.PanelTop.BackColor2 = System.Drawing.Color.DarkGoldenrod
                    Me.PanelTop.ForeColor = System.Drawing.Color.White
                Case ".sreport-cfg"
                    Me.PanelTop.BackColor1 = System.Drawing.Color.DarkSeaGreen
                    Me.PanelTop.BackColor2 = System.Drawing.Color.SeaGreen
                    Me.PanelTop.ForeColor = System.Drawing.Color.White

                Case ".controlPanel-cfg"
                    Me.PanelTop.BackColor1 = FormMain.MainForm.DCStartPage.PanelTop.BackColor1
                    Me.PanelTop.BackColor2 = FormMain.MainForm.DCStartPage.PanelTop.BackColor2
                    Me.PanelTop.ForeColor = FormMain.MainForm.MainControlPanelTop.PanelForeColor

            End Select

            Try
                ' Only the combo items are cleared here; mvarItemLocations keeps earlier entries,
                ' such as a location set before the extension, and FillCombobox re-adds them.
                Me.cboLocation.Items.Clear()

                If Not FormMain.MainForm.CPConfiguration.LocalRepositories Is Nothing AndAlso _
                  FormMain.MainForm.CPConfiguration.LocalRepositories.Count > 0 Then
                    For Each oLocalRepository As LocalRepository In FormMain.MainForm.CPConfiguration.LocalRepositories
                        If Not oLocalRepository.LocalRepositoryFolders Is Nothing AndAlso _
                         oLocalRepository.LocalRepositoryFolders.Count > 0 Then
                            For Each oFolder As LocalRepositoryFolder In oLocalRepository.LocalRepositoryFolders
                                ' Only valid folders whose FolderType matches the extension are
                                ' offered; an extension outside these six cases adds no folders.
                                If oFolder.IsValid Then
                                    Select Case True
                                        Case mvarItemExtension = ".designer-cfg" AndAlso oFolder.FolderType = LocalRepositoryFileEnum.Designers
                                            mvarItemLocations.Add(oFolder.DisplayLocation)
                                        Case mvarItemExtension = ".dashboard-cfg" AndAlso oFolder.FolderType = LocalRepositoryFileEnum.DashBoard
                                            mvarItemLocations.Add(oFolder.DisplayLocation)
                                        Case mvarItemExtension = ".dyndoc-cfg" AndAlso oFolder.FolderType = LocalRepositoryFileEnum.DynamicDocument
                                            mvarItemLocations.Add(oFolder.DisplayLocation)
                                        Case mvarItemExtension = ".sreport-cfg" AndAlso oFolder.FolderType = LocalRepositoryFileEnum.StaticReport
                                            mvarItemLocations.Add(oFolder.DisplayLocation)
                                        Case mvarItemExtension = ".abcAnalysis-cfg" AndAlso oFolder.FolderType = LocalRepositoryFileEnum.ABCAnalysis
                                            mvarItemLocations.Add(oFolder.DisplayLocation)
                                        Case mvarItemExtension = ".controlPanel-cfg" AndAlso oFolder.FolderType = LocalRepositoryFileEnum.ControlPanel
                                            mvarItemLocations.Add(oFolder.DisplayLocation)
                                    End Select
                                End If
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

            ' Refilling after the folders are added reselects ItemLocation if it is in the list,
            ' whichever of ItemLocation and ItemExtension was set first.
            FillCombobox()
            UpdateButtonStatus()
        End Set
    End Property

    Public ReadOnly Property ItemFile() As String
        Get
            ' Built from the location, a backslash, the name and the extension, e.g. "C:\Rep",
            ' "Sales" and ".sreport-cfg" give "C:\Rep\Sales.sreport-cfg". The name is used as
            ' stored, and no separator check is made on the location.
            ItemFile = Me.ItemLocation & "\" & Me.ItemName & mvarItemExtension
        End Get
    End Property

    Public Property AllowReplacing() As Boolean
        Get
            AllowReplacing = mvarAllowReplacing
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowReplacing = Value
        End Set
    End Property

    ''' <summary>
    ''' Refreshes the preview label from the current text boxes and enables OK only when the trimmed
    ''' name is non-empty; the Enter key relies on this same Enabled state.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim myOk As Boolean

        Me.LabelItemFile.Text = My.Resources.CubePlayerLocalization.ELEMENT_ITEM_CREATED & ControlChars.NewLine & Me.txtItemLocation.Text & "\" & Me.txtItemName.Text.Trim & mvarItemExtension
        myOk = Me.txtItemName.Text.Trim.Length > 0
        Me.ButtonOk.Enabled = myOk
    End Sub

    Private Function CheckItemName() As Boolean
        ' Trimming means leading and trailing spaces are never tested or rejected.
        Dim sItem As String = Me.txtItemName.Text.Trim

        ' Rejects the characters not allowed in Windows file names; IndexOfAny returns -1 only
        ' when none of them is present.
        If sItem.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            CheckItemName = True
        Else
            MessageBox.Show("Invalid item name." & ControlChars.Cr _
                          & "Since item naming is strictly followed.Item cannot contain any of the following character." & ControlChars.Cr _
                          & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", _
                          "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            CheckItemName = False
        End If

    End Function

    ''' <summary>
    ''' One handler serves all three text boxes and copies the edited text into the matching backing
    ''' field; name and description are trimmed, but the location is kept as typed.
    ''' </summary>
    Private Sub OnTextBoxChanged(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged, txtItemDescription.TextChanged, txtItemLocation.TextChanged
        Dim MyControl As TextBox
        Dim MyIndex As Boolean
        ' Only senders whose exact runtime type is TextBox are handled; a derived control type
        ' exits here.
        If Not MySender.GetType Is GetType(TextBox) Then Exit Sub
        MyControl = CType(MySender, TextBox)
        MyIndex = True
        ' Select Case on True runs the first Case whose expression is True, i.e. the branch for
        ' the text box that raised the event.
        Select Case MyIndex
            Case (MyControl Is Me.txtItemName)
                mvarItemName = Me.txtItemName.Text.Trim
            Case (MyControl Is Me.txtItemDescription)
                mvarItemDescription = Me.txtItemDescription.Text.Trim
            Case (MyControl Is Me.txtItemLocation)
                mvarItemLocation = Me.txtItemLocation.Text
            Case Else
                Exit Sub
        End Select
        UpdateButtonStatus()
    End Sub

    Private Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Hide keeps the form instance alive, so the caller can still read its properties after
        ' ShowDialog returns.
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            ' Designer and static-report items have their own help topics; dashboard and
            ' dynamic-document items share one; ".abcAnalysis-cfg" and other extensions show no
            ' help. Any error from the help call is swallowed.
            Select Case mvarItemExtension
                Case ".designer-cfg"
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_CubePlayer_Viewer_DialogSaveDesignerLayout, FormMain.MainForm.SelectedLanguage)
                Case ".dashboard-cfg"
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_CubePlayer_Viewer_DialogSaveSelectedObject, FormMain.MainForm.SelectedLanguage)
                Case ".dyndoc-cfg"
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_CubePlayer_Viewer_DialogSaveSelectedObject, FormMain.MainForm.SelectedLanguage)
                Case ".sreport-cfg"
                    GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_CubePlayer_Viewer_DialogSaveStaticReportLayout, FormMain.MainForm.SelectedLanguage)
                Case ".abcAnalysis-cfg"
            End Select
        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim sMsg As String = ""

        ' An empty name does nothing; the button is normally disabled in that case by
        ' UpdateButtonStatus.
        If Me.ItemName = "" Then
        Else
            If Me.ItemFile = "" Then
                Exit Sub
            ElseIf Not Me.CheckItemName() Then
                Exit Sub
            ElseIf System.IO.File.Exists(Me.ItemFile) Then
                ' When replacing is allowed the user is asked to confirm; answering No keeps the
                ' dialog open so the name or location can be changed.
                If mvarAllowReplacing Then
                    sMsg = "Item by this name " & ControlChars.NewLine
                    sMsg &= " " & ControlChars.NewLine
                    sMsg &= """" & Me.ItemName & """" & ControlChars.NewLine
                    sMsg &= " " & ControlChars.NewLine
                    sMsg &= "already exists in the specified location. " & ControlChars.NewLine
                    sMsg &= " " & ControlChars.NewLine
                    sMsg &= "Do you want to replace the object?."
                    If MessageBox.Show(sMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        mvarAllowReplacing = True
                    Else
                        Exit Sub
                    End If
                Else
                    ' When replacing is not allowed, an existing file always blocks OK and the
                    ' user must pick another name or folder.
                    sMsg = "Item by this name " & ControlChars.NewLine
                    sMsg &= " " & ControlChars.NewLine
                    sMsg &= """" & Me.ItemName & """" & ControlChars.NewLine
                    sMsg &= " " & ControlChars.NewLine
                    sMsg &= "already exists in the specified location. " & ControlChars.NewLine
                    sMsg &= " " & ControlChars.NewLine
                    sMsg &= "Please change the item name where you want to create this item."
                    MessageBox.Show(sMsg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Else
                ' After a successful OK, AllowReplacing is True only when an existing file is to
                ' be overwritten with the user's consent, so the caller can read it as that
                ' answer.
                mvarAllowReplacing = False
            End If
            mvarDialogOk = True
            Me.Hide()
        End If

    End Sub

    Private Sub ButtonBrowse_Click(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Dim myResult As Windows.Forms.DialogResult

        ' The folder browser starts at the typed location only if that directory exists; otherwise
        ' it opens at its own current path.
        If Not Me.txtItemLocation.Text.Equals(String.Empty) Then
            If System.IO.Directory.Exists(Me.txtItemLocation.Text) Then
                BrowserSolution.SelectedPath = Me.txtItemLocation.Text
            End If
        End If

        myResult = BrowserSolution.ShowDialog

        If myResult = Windows.Forms.DialogResult.OK Then
            mvarItemLocations.Add(BrowserSolution.SelectedPath)
            ' Setting the text box raises TextChanged, which updates mvarItemLocation before
            ' FillCombobox looks for it, so the new path becomes the selected combo entry.
            Me.txtItemLocation.Text = BrowserSolution.SelectedPath
            FillCombobox()
        End If
    End Sub

    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter behaves like the OK button only while it is enabled, i.e. while the
                ' trimmed name is non-empty.
                If Not Me.ButtonOk.Enabled Then Exit Sub
                ' The handlers are called directly with a Nothing sender, which they do not use.
                OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)

            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

    Private Sub FillCombobox()
        Dim myLoop As Int32
        Dim myOldIndex As Int32

        mvarFirtsPass = True
        ' With an empty candidate list the combo is left as it was.
        If mvarItemLocations.Count > 0 Then
            Me.cboLocation.Items.Clear()
            myOldIndex = -1
            For myLoop = 0 To mvarItemLocations.Count - 1
                Me.cboLocation.Items.Add(mvarItemLocations(myLoop))
                ' Matching is case-insensitive, and if several entries match, the last one wins.
                ' E.g. for the list {"C:\A", "c:\b"} and ItemLocation "C:\B", index 1 is selected;
                ' with no match, index 0 is selected.
                If Me.ItemLocation.ToUpper.Equals(mvarItemLocations(myLoop).ToUpper) Then
                    myOldIndex = cboLocation.Items.Count - 1
                End If
            Next
            If Me.cboLocation.Items.Count > 0 Then
                If myOldIndex >= 0 Then
                    ' These selections raise SelectedIndexChanged, but the guard flag keeps them
                    ' from overwriting the location text box. With no match, the combo shows entry
                    ' 0 while ItemLocation stays unchanged.
                    Me.cboLocation.SelectedIndex = myOldIndex
                Else
                    Me.cboLocation.SelectedIndex = 0
                End If
            End If
        End If
        mvarFirtsPass = False
    End Sub

    Private Sub OnCboLocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLocation.SelectedIndexChanged
        ' Only selections made by the user, outside a refill, copy the chosen entry into the
        ' location text box; that text box's TextChanged handler then updates mvarItemLocation and
        ' the preview label.
        If mvarFirtsPass Then Exit Sub

        If Me.cboLocation.SelectedIndex >= 0 Then
            Me.txtItemLocation.Text = CType(cboLocation.Items(Me.cboLocation.SelectedIndex), String)
        End If
    End Sub


End Class
End Namespace
