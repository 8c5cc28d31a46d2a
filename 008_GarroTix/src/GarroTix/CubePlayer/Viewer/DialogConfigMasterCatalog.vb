' Lets the user pick, create, register and remove master catalog folders, all held in
' FormMain.MainForm.CPConfiguration.MasterCatalogs and shown in the MasterCatlogExplorer list
' view. Two text boxes carry the path: txtItemLocation is what OK validates and
' MasterCatalogFolder returns, while textManualInput is what Create and Add read; Browse and list
' selection write both. Create builds a fixed folder tree under the input path and Add only
' requires the path to exist; both then run the same registration sequence on CPConfiguration and
' rebuild the list. OK only validates the location and sets mvarDialogOk before hiding, so a
' caller reads the outcome from the still-alive form.
Imports GarroTix.Common.Enums
Imports GarroTix.Forms.FormBase.AdminDialogs
Imports System.IO
Imports GarroTix.Common.Enums.VectorLinks

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogConfigMasterCatalog
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' The location and the list view are filled from the first stored catalog, and the list is
    ''' filled only when that first entry is non-empty.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        txtItemLocation.Text = ""
        Me.KeyPreview = True
        ' AndAlso stops evaluation when CPConfiguration is Nothing, so MasterCatalogs is never
        ' read on a missing configuration.
        If (FormMain.MainForm.CPConfiguration IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCatalogs.StringsCount > 0) Then
            If (Not String.IsNullOrEmpty(FormMain.MainForm.CPConfiguration.MasterCatalogs.Item(0))) Then
                txtItemLocation.Text = FormMain.MainForm.CPConfiguration.MasterCatalogs.Item(0)
                InitailiseMasterCatalogs()
            End If
        End If
        ResetLocalization()
    End Sub

    ''' <summary>
    ''' Applies localized texts and images, then the Create button state. Any exception inside the
    ''' Try is swallowed, so one failing resource or image leaves the later assignments in that
    ''' block undone; the lines after the Try still run. It is called from the constructor and again
    ''' from ButtonRemove_Click when more than one catalog remained.
    ''' </summary>
    Private Sub ResetLocalization()

        Try

            Me.Text = My.Resources.CubePlayerLocalization.Z00043_LOCATION
            Me.ButtonBrowse.Text = My.Resources.CubePlayerLocalization.ELEMENT_BROWSE
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            LabelName.Text = My.Resources.CubePlayerLocalization.Z00043_LOCATION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z00043_MASTER_CATALOG
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            ButtonRemove.Image = FormMain.MainForm.ImageList16.Images(28)
            ButtonRemove.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_DELETE
            SuperHeader1.Text = ""
            Me.Icon = FormMain.MainForm.Icon

        Catch ex As Exception

        End Try

        ' Create starts enabled only with a master licence; UpdateButtonStatus later also requires
        ' one of the text boxes to be non-blank.
        ButtonCreate.Enabled = FormMain.MainForm.IsMasterLicence
        ButtonCreate.Text = My.Resources.CubePlayerLocalization.Z00041_CREATE
        ButtonCreate.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexMasterCatalog)
        ' With no selected item stored, CPCatalog returns Nothing until mvarSelectedListItem is
        ' set again.
        mvarSelectedListItem = Nothing



    End Sub

#Region "Dialogue handlers"

    ''' <summary>
    ''' Hide keeps the form and its controls alive, so MasterCatalogFolder can still be read after
    ''' the dialog closes.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)
        ' Exceptions from the help call are swallowed, so a failing help lookup leaves the dialog
        ' usable.
        Try
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_MASTER_CATALOG_HELP_BUTTON)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Validates txtItemLocation, not textManualInput. A missing folder and a path that makes
    ''' DirectoryInfo throw both produce the quoted path followed by the localized error. For
    ''' example, "C:\Cat" gives "'C:\Cat'" plus that text, and the dialog stays open with
    ''' mvarDialogOk unchanged.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As System.Object, ByVal e As System.EventArgs)

        Dim mvarMessage As String = String.Empty
        Try

            ' An empty or malformed path makes DirectoryInfo throw. The dialog then stays open
            ' with the same location message.
            Dim DirInfo As New System.IO.DirectoryInfo(Me.txtItemLocation.Text)
            If Not DirInfo.Exists Then
                mvarMessage = "'" & Me.txtItemLocation.Text & "'"
                mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_ERROR_LOCATION
                System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Catch ex As Exception
            mvarMessage = "'" & Me.txtItemLocation.Text & "'"
            mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_ERROR_LOCATION
            System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        ' Reached only when the existence check passed.
        Me.mvarDialogOk = True
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Description is reset on each open. On OK both boxes are written, which fires both
    ''' TextChanged handlers, so UpdateButtonStatus runs twice. Cancelling the browser leaves both
    ''' boxes unchanged.
    ''' </summary>
    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        Me.BrowserSolution.Description = My.Resources.CubePlayerLocalization.Z00043_LOCATION
        If (Me.BrowserSolution.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Me.txtItemLocation.Text = Me.BrowserSolution.SelectedPath
            Me.textManualInput.Text = Me.BrowserSolution.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is wired to TextChanged, so button states follow every edit
    ''' of the manual input.
    ''' </summary>
    Private Sub textManualInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textManualInput.TextChanged
        UpdateButtonStatus()
    End Sub


    ''' <summary>
    ''' Creates the master catalog tree under textManualInput, then registers that folder. It builds
    ''' three top-level folders (Calculated Objects, CubePlayer Objects, CubePlayer Styles), which
    ''' are not counted, and fifteen counted subfolders. Any exception shows the localized error
    ''' with ex.Message and returns before the summary and registration, so folders made before the
    ''' failure stay on disk.
    ''' </summary>
    Private Sub ButtonCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreate.Click

        Dim mvarMessage As String = ""
        Dim mvarCounter As Integer = 0
        Dim mvarInputFolder As String = ""
        Dim DirInfo As DirectoryInfo

        Try

            ' Whitespace-only input exits silently. Otherwise the untrimmed text is used, so
            ' leading or trailing spaces become part of the path.
            If String.IsNullOrEmpty(Me.textManualInput.Text.Trim) Then Exit Sub
            mvarInputFolder = Me.textManualInput.Text
            Dim DirCatalogue As DirectoryInfo = New DirectoryInfo(mvarInputFolder)
            ' If the input folder does not exist, it is created first.
            If Not DirCatalogue.Exists Then
                DirCatalogue.Create()
                ' DirectoryInfo caches its Exists state; Refresh re-reads it, so the check below
                ' sees the folder just created and does not skip the whole tree.
                DirCatalogue.Refresh()
            End If
            If DirCatalogue.Exists Then

                Dim mvarMasterFiles As DirectoryInfo
                Dim strDir As String = ""

                ' ------------------------------------------
                ' -------------- CALCULATED OBJECTS ---------
                ' ------------------------------------------
                Dim DirInfoCalculatedObjects As DirectoryInfo = New DirectoryInfo(mvarInputFolder & "\Calculated Objects")
                If Not DirInfoCalculatedObjects.Exists Then
                    DirInfoCalculatedObjects.Create()
                End If

                ' FullName is the absolute path, so relative input is resolved against the
                ' process's current directory before the subfolder paths are joined with "\".
                strDir = DirInfoCalculatedObjects.FullName
                ' MEASURES DIRECTORY
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Measures")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    ' Each subfolder adds to mvarCounter only when it was newly created here.
                    ' Folders that already existed leave it unchanged, which is what lets the
                    ' summary below tell a fresh tree from an updated one.
                    mvarCounter += 1
                End If
                ' MEMBERS DIRECTORY
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Members")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' LOCALSET DIRECTORY
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "LocalSets")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' NAMEDSET DIRECTORY
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "NamedSets")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' MG DIRECTORY
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "MG")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' MMG DIRECTORY
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "MMG")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If


                ' ------------------------------------------
                ' -------------- CUBEPLAYER OBJECTS ---------
                ' ------------------------------------------
                DirInfo = New DirectoryInfo(mvarInputFolder & "\CubePlayer Objects")
                If Not DirInfo.Exists Then
                    DirInfo.Create()
                End If

                ' strDir is switched to the CubePlayer Objects root, so the next six subfolders
                ' land there rather than under Calculated Objects.
                strDir = DirInfo.FullName
                ' DASHBOARDS directory
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Dashboards")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' DYNAMIC DOCUMENTS directory
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "DynamicDocuments")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' STATIC DOCUMENTS directory
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "StaticReports")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' ABCs directory
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "ABC")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' DESIGNERS directory
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Designers")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' CONTROL PANEL directory

                'test su exist
                If Not Directory.Exists(DirInfo.FullName & "\Control Panel") Then
                    mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Control Panel")
                    If Not mvarMasterFiles.Exists Then
                        mvarMasterFiles.Create()
                        mvarCounter += 1
                    End If
                End If

                ' ------------------------------------------
                ' -------------- CUBEPLAYER STYLES ---------
                ' ------------------------------------------
                DirInfo = New DirectoryInfo(mvarInputFolder & "\CubePlayer Styles")
                If Not DirInfo.Exists Then
                    DirInfo.Create()
                End If

                ' strDir now points at the CubePlayer Styles root for the last three subfolders,
                ' which brings the counted total to fifteen.
                strDir = DirInfo.FullName
                ' TABLE STYLES
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Table Styles")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' GRAPH STYLES
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Graph Styles")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If
                ' GRAPH SETTINGS
                mvarMasterFiles = New DirectoryInfo(strDir & "\" & "Graph Settings")
                If Not mvarMasterFiles.Exists Then
                    mvarMasterFiles.Create()
                    mvarCounter += 1
                End If

                End If

        Catch ex As Exception
            mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_ERROR & ControlChars.CrLf
            mvarMessage &= ex.Message & ControlChars.CrLf
            System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try


        ' mvarCounter counts only newly created subfolders. The three top-level folders are never
        ' counted. Example: if 5 subfolders are new, the partial branch shows "(10) --> (15)",
        ' since noUpdate = 15 - 5.
        Dim expectedFolderCount As Integer = 15 ' noDirectories to be created

        ' There are three outcomes: all fifteen subfolders new, none new, or a partial update
        ' showing pre-existing versus expected counts. The counter cannot exceed fifteen, since
        ' each subfolder adds at most one.
        If (mvarCounter >= expectedFolderCount) Then
            ' all the directories doesn't exist
            mvarMessage = ""
            mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_CREATED
            System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ElseIf (mvarCounter = 0) Then
            ' all the directories already exists
            mvarMessage = ""
            mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_OK
            System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            ' noUpdate is the number of subfolders that already existed before this click.
            Dim noUpdate As Integer = expectedFolderCount - mvarCounter
            mvarMessage = ""
            mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_UPDATED & ControlChars.CrLf
            mvarMessage &= "          (" & noUpdate.ToString & ") --> (" & expectedFolderCount.ToString & ")"
            mvarMessage &= ControlChars.CrLf
            System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        ' Registration reuses the untrimmed input path. The same sequence appears in
        ' ButtonAdd_Click, so a change here usually belongs there too.
        Dim mvarNewFolder As String = String.Empty
        Dim mvarCurrentFolder As String = ""
        mvarNewFolder = mvarInputFolder

        If (mvarNewFolder.Equals(String.Empty)) Then
            If (FormMain.MainForm.CPConfiguration.IsMasterCatalogValid()) Then
                FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)
            End If

        ElseIf (mvarNewFolder.Equals(FormMain.MainForm.CPConfiguration.MasterCatalogFolder)) Then
            '  no master catalog change
            FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
            FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)

        Else

            ' The previous folder is captured before MasterCatalogFolder is overwritten, because
            ' InitailiseMasterCatalogDirectories receives it as its second argument after the new
            ' value is set.
            mvarCurrentFolder = FormMain.MainForm.CPConfiguration.MasterCatalogFolder
            FormMain.MainForm.CPConfiguration.MasterCatalogFolder = mvarNewFolder


            FormMain.MainForm.CPConfiguration.InitailiseMasterCatalogDirectories(True, mvarCurrentFolder)

            If (FormMain.MainForm.CPConfiguration.IsMasterCatalogValid()) Then
                ' The folder is added to MasterCatalogs only when IsMasterCatalogValid passes, and
                ' the Contains check keeps it from being listed twice.
                If Not FormMain.MainForm.CPConfiguration.MasterCatalogs.Contains(FormMain.MainForm.CPConfiguration.MasterCatalogFolder) Then FormMain.MainForm.CPConfiguration.MasterCatalogs.Add(FormMain.MainForm.CPConfiguration.MasterCatalogFolder)
                FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)
            End If

            If (FormMain.MainForm.CPConfiguration IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCatalogs.StringsCount > 0) Then
                If (Not String.IsNullOrEmpty(FormMain.MainForm.CPConfiguration.MasterCatalogs.Item(0))) Then
                    txtItemLocation.Text = FormMain.MainForm.CPConfiguration.MasterCatalogs.Item(0)
                    ' ListView.Clear removes both items and columns, so InitailiseMasterCatalogs
                    ' can add its single fresh column without piling up headers.
                    MasterCatlogExplorer.ListView.Clear()
                    InitailiseMasterCatalogs()
                End If
            End If
            ' Once a new catalog has been registered, the Cancel button is disabled, because the
            ' configuration has already changed.
            ButtonCancel.Enabled = False

        End If

    End Sub


    ''' <summary>
    ''' Registers an existing folder as a master catalog without creating any subfolders. A missing
    ''' folder shows a fixed English message instead of a localized one. A path that makes
    ''' DirectoryInfo throw shows the localized error plus ex.Message. In both cases the method
    ''' returns before any configuration change.
    ''' </summary>
    Private Sub ButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click

        Dim mvarMessage As String = ""
        Dim mvarCounter As Integer = 0
        Dim mvarInputFolder As String = ""

        Try

            If String.IsNullOrEmpty(Me.textManualInput.Text.Trim) Then Exit Sub
            mvarInputFolder = Me.textManualInput.Text
            Dim DirCatalogue As DirectoryInfo = New DirectoryInfo(mvarInputFolder)
            If Not DirCatalogue.Exists Then
                System.Windows.Forms.MessageBox.Show("Location does not exist.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

        Catch ex As Exception
            mvarMessage &= My.Resources.CubePlayerLocalization.Z00043_MC_ERROR & ControlChars.CrLf
            mvarMessage &= ex.Message & ControlChars.CrLf
            System.Windows.Forms.MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        '   mvarNewFolder contains the new master catalog
        Dim mvarNewFolder As String = String.Empty
        Dim mvarCurrentFolder As String = ""
        ' The input is non-blank here, because whitespace-only text returned earlier. The branches
        ' below then mirror the registration in ButtonCreate_Click step for step.
        mvarNewFolder = mvarInputFolder


        If (mvarNewFolder.Equals(String.Empty)) Then
            If (FormMain.MainForm.CPConfiguration.IsMasterCatalogValid()) Then
                FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)
            End If

        ElseIf (mvarNewFolder.Equals(FormMain.MainForm.CPConfiguration.MasterCatalogFolder)) Then
            '  no master catalog change
            FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
            FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)

        Else


            mvarCurrentFolder = FormMain.MainForm.CPConfiguration.MasterCatalogFolder
            FormMain.MainForm.CPConfiguration.MasterCatalogFolder = mvarNewFolder

            FormMain.MainForm.CPConfiguration.InitailiseMasterCatalogDirectories(True, mvarCurrentFolder)
            If (FormMain.MainForm.CPConfiguration.IsMasterCatalogValid()) Then
                If Not FormMain.MainForm.CPConfiguration.MasterCatalogs.Contains(FormMain.MainForm.CPConfiguration.MasterCatalogFolder) Then FormMain.MainForm.CPConfiguration.MasterCatalogs.Add(FormMain.MainForm.CPConfiguration.MasterCatalogFolder)
                FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
                FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)
            End If

            If (FormMain.MainForm.CPConfiguration IsNot Nothing AndAlso FormMain.MainForm.CPConfiguration.MasterCatalogs.StringsCount > 0) Then
                If (Not String.IsNullOrEmpty(FormMain.MainForm.CPConfiguration.MasterCatalogs.Item(0))) Then
                    txtItemLocation.Text = FormMain.MainForm.CPConfiguration.MasterCatalogs.Item(0)
                    MasterCatlogExplorer.ListView.Clear()
                    InitailiseMasterCatalogs()
                End If
            End If
            ButtonCancel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Recomputes button states from both boxes and the list selection. Remove needs exactly one
    ''' selected item, both boxes equal after trim and lowercasing, and the selected item's text
    ''' equal to the location when lowercased but not trimmed. For example, selecting "D:\Cat" with
    ''' both boxes holding "d:\cat " enables Remove only if the location has no trailing space.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim isEnabled As Boolean = Me.txtItemLocation.Text.Trim.Length > 0 Or Me.textManualInput.Text.Trim.Length > 0
        ButtonOk.Enabled = isEnabled
        If (MasterCatlogExplorer.ListView.SelectedItems.Count = 1) AndAlso (txtItemLocation.Text.Trim.ToLower = Me.textManualInput.Text.Trim.ToLower) AndAlso (MasterCatlogExplorer.ListView.SelectedItems(0).Text.ToLower = txtItemLocation.Text.ToLower) Then
            ButtonRemove.Enabled = True
        Else
            ButtonRemove.Enabled = False
        End If
        ' Create requires both a master licence and a non-blank box; Add needs only the non-blank
        ' box.
        ButtonCreate.Enabled = FormMain.MainForm.IsMasterLicence AndAlso isEnabled
        ButtonAdd.Enabled = Me.txtItemLocation.Text.Trim.Length > 0 Or Me.textManualInput.Text.Trim.Length > 0
    End Sub


    ''' <summary>
    ''' Returns the raw text of txtItemLocation, untrimmed and unvalidated unless OK passed.
    ''' </summary>
    Public ReadOnly Property MasterCatalogFolder() As String
        Get
            Return txtItemLocation.Text
        End Get
    End Property

    Private mvarSelectedListItem As ListViewItem
    ''' <summary>
    ''' Yields the selected item's Tag only when its exact runtime type is String; a missing item, a
    ''' missing tag or any other type gives Nothing.
    ''' </summary>
    Private ReadOnly Property CPCatalog() As String
        Get
            If mvarSelectedListItem Is Nothing Then
                Return Nothing
            End If

            If mvarSelectedListItem.Tag Is Nothing Then
                Return Nothing
            End If

            If mvarSelectedListItem.Tag.GetType IsNot GetType(String) Then
                Return Nothing
            End If

            Return CStr(mvarSelectedListItem.Tag)
        End Get
    End Property

    Private Sub txtItemLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemLocation.TextChanged
        UpdateButtonStatus()
    End Sub


    ''' <summary>
    ''' Writes the clicked folder into both boxes and straight into
    ''' CPConfiguration.MasterCatalogFolder, so the configuration changes on selection even before
    ''' OK. Any exception, such as an index out of range, is swallowed and leaves the earlier
    ''' assignments in place.
    ''' </summary>
    Private Sub MasterCatalogExplorer_SelectionChanged(ByVal index As Integer) Handles MasterCatlogExplorer.LVSelectionChanged
        Try
            Dim mvarLVItem As Object = MasterCatlogExplorer.ListView.Items.Item(index)
            Dim mvarFolder As String = CType(mvarLVItem, ListViewItem).Text
            txtItemLocation.Text = mvarFolder
            textManualInput.Text = mvarFolder
            FormMain.MainForm.CPConfiguration.MasterCatalogFolder = mvarFolder

            Dim retVal As Integer = 0
        Catch ex As Exception
            Dim retVal As Integer = 0
        End Try

    End Sub

    ''' <summary>
    ''' KeyPreview is set in the constructor, so the form sees these keys before the focused
    ''' control. Enter is honoured only while OK is enabled, and each key calls the matching handler
    ''' directly with a Nothing sender.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If (Not ButtonOk.Enabled) Then Exit Select
                OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)

            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)

        End Select
    End Sub

#End Region

#Region " MasterCatalog Browser Events"


    ''' <summary>
    ''' Adds a new column sized 5 pixels narrower than the list, then one item per stored catalog,
    ''' with Tag holding the same folder string. Each call adds a column, so callers clear the list
    ''' view first.
    ''' </summary>
    Private Sub InitailiseMasterCatalogs()

        CHName = New System.Windows.Forms.ColumnHeader
        CHName.Width = MasterCatlogExplorer.ListView.Width - 5
        MasterCatlogExplorer.ListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})

        MasterCatlogExplorer.ListView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        MasterCatlogExplorer.ListView.SmallImageList = FormMain.MainForm.ImageList16

        For Each mvarMasterCatalogFolder As String In FormMain.MainForm.CPConfiguration.MasterCatalogs
            Dim mvarLVItem As ListViewItem = MasterCatlogExplorer.ListView.Items.Add(mvarMasterCatalogFolder)
            mvarLVItem.ImageIndex = ImageIndexes.ImageIndexMasterCatalog
            mvarLVItem.Tag = mvarMasterCatalogFolder
        Next


    End Sub

    ''' <summary>
    ''' After a Yes answer to the confirmation, the location is removed from the configuration, the
    ''' matching list item is dropped, and the list is rebuilt from MasterCatalogs. The
    ''' empty-location check runs only after the confirmation prompt.
    ''' </summary>
    Private Sub ButtonRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemove.Click
        Dim mvarCurrentFolder As String
        mvarCurrentFolder = txtItemLocation.Text
        Dim mvarMessage As String = ""


        mvarMessage = My.Resources.CubePlayerLocalization.Z00043_MASTER_CATALOG
        mvarMessage &= ControlChars.CrLf
        mvarMessage &= txtItemLocation.Text
        mvarMessage &= ControlChars.CrLf
        mvarMessage &= My.Resources.CubePlayerLocalization.MESSAGE_WILL_BE_REMOVED
        mvarMessage &= ControlChars.CrLf
        mvarMessage &= ControlChars.CrLf
        mvarMessage &= My.Resources.CubePlayerLocalization.Z00050_CONTINUE_YES_NO

        If MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub


        If (String.IsNullOrEmpty(mvarCurrentFolder)) Then Exit Sub


        ' removing the item from the list
        Try
            ' With exactly one stored catalog, the list is cleared and the folder is blanked
            ' whatever that single entry holds; with more, only the matching string is removed.
            ' Exceptions here are swallowed, so the list-view steps below still run.
            If FormMain.MainForm.CPConfiguration.MasterCatalogs.Count = 1 Then
                FormMain.MainForm.CPConfiguration.MasterCatalogs.Clear()
                FormMain.MainForm.CPConfiguration.MasterCatalogFolder = ""
            ElseIf FormMain.MainForm.CPConfiguration.MasterCatalogs.Count > 1 Then
                FormMain.MainForm.CPConfiguration.MasterCatalogs.Remove(mvarCurrentFolder)
                ' ResetLocalization also clears mvarSelectedListItem and re-applies the Create
                ' button state.
                ResetLocalization()
            End If
            FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()

        Catch ex As Exception

        End Try


        Dim foundedItems As ListViewItem
        For Each foundedItems In MasterCatlogExplorer.ListView.Items
            If foundedItems.Text = mvarCurrentFolder Then
                ' Exit For right after Remove is required, because continuing a For Each over a
                ' collection just modified would throw.
                MasterCatlogExplorer.ListView.Items.Remove(foundedItems)

                ' also reload master catalog
                If FormMain.MainForm.CPConfiguration.MasterCatalogs.Count = 0 Then
                    txtItemLocation.Text = ""
                Else
                    ' The location falls back to the configuration's current MasterCatalogFolder
                    ' while catalogs remain.
                    txtItemLocation.Text = FormMain.MainForm.CPConfiguration.MasterCatalogFolder
                End If
                Exit For
            End If
        Next

        ' Rebuilding from MasterCatalogs makes the list view mirror the configuration even when
        ' the loop above found no matching item.
        MasterCatlogExplorer.ListView.Clear()
        InitailiseMasterCatalogs()
        FormMain.MainForm.CPConfiguration.ResetMasterCatalogs()
        FormMain.MainForm.DCProjectExplorer.LFRepostioryExplorer.InitialiseMasterCatalog(True)


    End Sub

#End Region

    ''' <summary>
    ''' Replaced by a new header on every InitailiseMasterCatalogs call.
    ''' </summary>
    Private CHName As System.Windows.Forms.ColumnHeader
End Class
End Namespace
