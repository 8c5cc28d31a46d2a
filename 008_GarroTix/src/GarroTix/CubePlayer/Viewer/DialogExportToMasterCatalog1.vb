' Exports one report item into one or more master catalog folders, either by copying a source file
' byte for byte or by writing an in-memory OLAP or styling object as XML. The caller picks a typed
' constructor to store the object to export and sets ExportType, which fixes the file extension;
' ItemName, ItemLocation, ItemSubfolder and ItemDescription seed the text boxes. The TextChanged
' handlers keep the backing fields in step with the boxes and refresh the preview label and the OK
' button through UpdateButtonStatus. OK walks the checked list items, asks before overwriting, and
' calls ExportIt once per folder. ExportIt dispatches on ExportType to a file copy, inline XML
' building, or one of the three Save helpers. The outcome reaches the caller through mvarDialogOk
' and by hiding the form rather than closing it.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Constants.CommonNames
Imports GarroTix.Connectors.MSOlap80.Constants.CatalogExplorerItemNames
Imports GarroTix.Controls.ControlBase.GeneralControlSetup
Imports System.IO
Imports System.Xml

Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum


Namespace GarroTix.CubePlayer.Viewer
''' <exclude/>
Public Class DialogExportToMasterCatalog1

    ''' <summary>
    ''' Chosen kind of item to export. It is only written through the ExportType setter, which also
    ''' sets mvarItemExtension, so for every type that setter handles the two fields stay matched.
    ''' </summary>
    Private mvarExportType As CatalogItemTypeEnum

    ''' <summary>
    ''' Backing fields for the text boxes. They start as empty strings rather than Nothing, so the
    ''' concatenations and = comparisons in UpdateButtonStatus, ItemFile and the export guards work
    ''' before anything is typed.
    ''' </summary>
    Private mvarItemName As String = ""
    Private mvarItemLocation As String = ""
    Private mvarItemDescription As String = ""
    ''' <summary>
    ''' File extension, including its leading dot, appended to ItemName in every target path.
    ''' ExportType sets it. Until ExportType is assigned it stays empty, and the preview and target
    ''' paths end in the bare item name.
    ''' </summary>
    Private mvarItemExtension As String = ""
    Private mvarItemSubFolder As String = ""
    ''' <summary>
    ''' Path of the file copied for the file-based types (ABC analysis, dashboard, designer, dynamic
    ''' document and smart report). Only the String constructor sets it, so every other constructor
    ''' leaves it empty and those types then report a missing source.
    ''' </summary>
    Private mvarSourceFile As String = ""
    ''' <summary>
    ''' Source objects for the XML-based types. Each typed constructor sets exactly one of them.
    ''' When ExportIt finds Nothing in the field its type needs, it shows the missing-source warning
    ''' and returns False.
    ''' </summary>
    Private mvarMeasure As Measure
    Private mvarLocalCalculatedMember As LocalCalculatedMember
    Private mvarLocalCalculatedSet As LocalCalculatedSet
    Private mvarNamedSet As NamedSet
    Private mvarSchema As QueryGraphColorSchema
    Private mvarTableStyle As QueryTableSetting
    Private mvarCPGraph2DSetting As CPGraph2DSetting
    ''' <summary>
    ''' The list view's only column. It is sized a little narrower than the list so that full
    ''' catalog paths fit on one row.
    ''' </summary>
    Private CHName As ColumnHeader

    ''' <summary>
    ''' The default form constructor
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Focus starts in the name box. KeyPreview lets the form's KeyDown handler see Enter,
        ' Escape and F1 before the focused control does.
        Me.txtItemName.Select()
        Me.KeyPreview = True

        Dim i As Integer = 0
        ' Fills the hidden combo box from the last configured catalog to the first, skipping
        ' folders that do not exist right now. The list view below is filled in the opposite
        ' order, and the location handler relies on this when it maps combo entry i to list item
        ' Count-1-i. Example: existing catalogs A, B and C give combo C, B, A and list A, B, C, so
        ' combo index 0 and list index 2 both name C.
        For i = CType(FormMain.MainForm.CPConfiguration.MasterCatalogs.Count - 1, Integer) To 0 Step -1
            If System.IO.Directory.Exists(FormMain.MainForm.CPConfiguration.MasterCatalogs(i)) Then
                Me.ComboBoxMasterCatalogs.Items.Add(FormMain.MainForm.CPConfiguration.MasterCatalogs(i))
            End If
        Next
        ' The combo box is never shown and is driven only from code, through the location handler.
        ' The location, comments and preview labels are also hidden.
        Me.ComboBoxMasterCatalogs.Visible = False
        Me.LabelLocation.Visible = False
        Me.LabelComments.Visible = False
        Me.LabelItemFile.Visible = False
        Me.CHName = New ColumnHeader
        ' The width is taken from the inner list view at construction time, so the column does not
        ' follow later resizes of the control.
        Me.CHName.Width = Me.ListViewMasterCatalogs.ListView.Width - 5
        Me.ListViewMasterCatalogs.ListView.Columns.AddRange(New ColumnHeader() {Me.CHName})
        Me.ListViewMasterCatalogs.ListView.Font = New Drawing.Font("Tahoma", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(238, Byte))
        Me.ListViewMasterCatalogs.ListView.SmallImageList = FormMain.MainForm.ImageList16
        Me.ListViewMasterCatalogs.ListView.View = System.Windows.Forms.View.SmallIcon
        Me.ListViewMasterCatalogs.ListView.CheckBoxes = True
        ' Each existing catalog becomes an unchecked list item. Its Text is the folder ExportIt
        ' writes into, and its Tag keeps the configured path even after the location and folder
        ' handlers rewrite Text. A catalog whose folder is missing gets a warning box while the
        ' dialog is being built and no list item.
        For Each item As String In FormMain.MainForm.CPConfiguration.MasterCatalogs
            If System.IO.Directory.Exists(item) Then
                Dim LVI As ListViewItem = Me.ListViewMasterCatalogs.ListView.Items.Add(item)
                LVI.Checked = False
                LVI.ImageIndex = ImageIndexes.ImageIndexMasterCatalog
                LVI.Tag = item
            Else
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00043_MASTER_CATALOG + " " + vbCrLf + vbCrLf + "            " + item.ToString + vbCrLf + vbCrLf + "is not available at this moment.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Next
        ' The first listed catalog is checked by default, so an untouched dialog exports to one
        ' folder. With no catalog available nothing is checked, and OK stops at the
        ' select-at-least-one message.
        If ListViewMasterCatalogs.ListView.Items.Count >= 1 Then ListViewMasterCatalogs.ListView.Items.Item(0).Checked = True

        ' Clears the source-object fields before any typed constructor stores its argument.
        ' Because each typed overload calls this constructor first and assigns its own field
        ' afterwards, the value it passes survives this reset.
        Try
            mvarMeasure = Nothing
            mvarLocalCalculatedMember = Nothing
            mvarLocalCalculatedSet = Nothing
            mvarNamedSet = Nothing
            mvarSchema = Nothing
            mvarCPGraph2DSetting = Nothing

            ' Captions and button images come from localized resources and the main form's image
            ' list. An exception here is caught and ignored, so the dialog still opens; only the
            ' assignments after the failing one are skipped.
            Me.Text = ""
            Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.LabelComments.Text = My.Resources.CubePlayerLocalization.ELEMENT_DESCRIPTION
            Me.LabelLocation.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOCATION
            Me.LabelSubfolder.Text = My.Resources.CubePlayerLocalization.Z00054_SUBFOLDER

            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            Me.ButtonSelect.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon
            Me.ListViewMasterCatalogs.SuperHeaders(0).Text = My.Resources.CubePlayerLocalization.Z00116_CONFIGURED_MASTER_CATALOGS
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Create a new file format accepting parameters for definition of source file
    ''' </summary>
    ''' <param name="MySourceFile">Source file name</param>
    Public Sub New(ByRef MySourceFile As String)
        ' Each overload calls Me.New() first so that the controls exist and the field reset has
        ' already run. If the argument were stored first, that reset would clear it for the
        ' object-typed fields.
        Me.New()
        mvarSourceFile = MySourceFile
    End Sub

    ''' <summary>
    ''' Create a new file format accepting parameters for definition of source file
    ''' </summary>
    Public Sub New(ByRef MyItem As Measure)
        ' Source for the Measure type. ExportIt writes its server, database, cube and
        ' MemberExpression.
        Me.New()
        mvarMeasure = MyItem

    End Sub
    ''' <summary>
    ''' Create a new file format accepting parameters for definition of source file
    ''' </summary>
    Public Sub New(ByRef MyItem As LocalCalculatedMember)
        Me.New()
        ' Source for the Member type. ExportIt also reads its ParentMember and the parent's level.
        mvarLocalCalculatedMember = MyItem
    End Sub
    ''' <summary>
    ''' Create a new file format accepting parameters for definition of source file
    ''' </summary>
    Public Sub New(ByRef MyItem As LocalCalculatedSet)
        Me.New()
        ' Source for the LocalCalculatedSet type, written with its dimension, hierarchy and
        ' expression.
        mvarLocalCalculatedSet = MyItem
    End Sub
    ''' <summary>
    ''' Create a new file format accepting parameters for definition of source file
    ''' </summary>
    Public Sub New(ByRef MyItem As NamedSet)
        Me.New()
        ' Source for the NamedSet type, written with SetDimensions and SetExpression.
        mvarNamedSet = MyItem
    End Sub
    ''' <summary>
    ''' Create a new file format accepting parameters for definition of source file
    ''' </summary>
    Public Sub New(ByRef MyItem As QueryGraphColorSchema)
        Me.New()
        ' Source for the GraphStyle type. SaveGraphColorSchema reads it.
        mvarSchema = MyItem
    End Sub
    Public Sub New(ByRef MyItem As QueryTableSetting)
        Me.New()
        ' Source for the TableStyle type. SaveTableStyle reads it.
        mvarTableStyle = MyItem
    End Sub
    Public Sub New(ByRef MyItem As CPGraph2DSetting)
        Me.New()
        ' Source for the GraphSetting type. SaveGraphSetting reads it.
        mvarCPGraph2DSetting = MyItem
    End Sub
    ''' <summary>
    ''' Refreshes the preview label and the OK state after any field change. The preview joins the
    ''' location field, the optional subfolder, ItemName and the extension with backslashes.
    ''' Example: location D:\MC, subfolder Sales, name Q1 and type Measure show
    ''' D:\MC\Sales\Q1.measure-cfg, and with no subfolder D:\MC\Q1.measure-cfg. The preview reads
    ''' the fields, while the enable check below reads the text boxes.
    ''' </summary>
    Private Sub UpdateButtonStatus()

        If Not mvarItemSubFolder = "" Then
            Me.LabelItemFile.Text = My.Resources.CubePlayerLocalization.Z00054_EXPORTED_AS + " " + vbCrLf + Me.ItemLocation + "\" + mvarItemSubFolder + "\" + Me.ItemName + mvarItemExtension
        Else
            Me.LabelItemFile.Text = My.Resources.CubePlayerLocalization.Z00054_EXPORTED_AS + " " + vbCrLf + Me.ItemLocation + "\" + Me.ItemName + mvarItemExtension
        End If
        ' Whitespace-only entries count as empty here, so OK stays disabled for them. The export
        ' paths still use the untrimmed fields. The description and subfolder are not required.
        Dim i As Boolean = Me.txtItemName.Text.Trim.Length > 0
        Me.ButtonOk.Enabled = i AndAlso Me.txtItemLocation.Text.Trim.Length > 0
    End Sub
    ''' <summary>
    ''' Rejects names containing any of the nine characters Windows reserves in file names. It
    ''' checks the trimmed text box rather than mvarItemName. On a hit it shows a warning and
    ''' returns False; for example Q1/Sales fails at the slash. OnButtonOk calls it before any
    ''' folder is created or file is written, and ExportIt calls it again for direct callers.
    ''' </summary>
    Private Function CheckItemName() As Boolean
        Dim str2 As String = Me.txtItemName.Text.Trim
        ' IndexOfAny returns -1 only when none of the listed characters occurs anywhere in the
        ' name.
        If (str2.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, ControlChars.Quote, "<"c, ">"c, "|"c}) <> -1) Then
            MessageBox.Show("Invalid item name." & vbCr & "Since item naming is strictly followed.Item cannot contain any of the following character." & vbCr & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Return source file name
    ''' </summary>
    Public ReadOnly Property SourceFile() As String
        Get
            ' Returns the path given to the String constructor, or an empty string when any other
            ' constructor was used.
            SourceFile = mvarSourceFile
        End Get
    End Property

    ''' <summary>
    ''' Hold a new name of the item
    ''' </summary>
    Public Property ItemName() As String
        Get
            ItemName = mvarItemName
        End Get
        Set(ByVal Value As String)
            ' Writing the text box raises its TextChanged handler, which stores the same text
            ' again and refreshes the preview, so UpdateButtonStatus runs twice for each
            ' assignment.
            mvarItemName = Value
            Me.txtItemName.Text = mvarItemName
            UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Hold a location where item will be stored
    ''' </summary>
    Public Property ItemLocation() As String
        Get
            ItemLocation = mvarItemLocation
        End Get
        Set(ByVal Value As String)
            ' Writing the text box also runs the location handler. That handler can select a
            ' matching catalog in the combo box and rewrite the combo entries and list item texts
            ' with the part of the path below that catalog. Setting a location inside a catalog
            ' therefore retargets the list items as well.
            mvarItemLocation = Value
            Me.txtItemLocation.Text = mvarItemLocation
            UpdateButtonStatus()
        End Set
    End Property

    ''' <summary>
    ''' Hold a description of the item going to be scored
    ''' </summary>
    Public Property ItemDescription() As String
        Get
            ItemDescription = mvarItemDescription
        End Get
        Set(ByVal Value As String)
            ' The description never becomes part of a path. The XML writers read the comments text
            ' box directly and store it as the Comments element.
            mvarItemDescription = Value
            Me.txtItemComments.Text = Value
            UpdateButtonStatus()
        End Set
    End Property
    ''' <summary>
    ''' Hold a subfolder in to be used as storage of the report item
    ''' </summary>
    Public Property ItemSubfolder() As String
        Get
            ItemSubfolder = mvarItemSubFolder
        End Get
        Set(ByVal Value As String)
            ' The subfolder only affects the preview and ItemFile. The folders actually written to
            ' come from the list item texts.
            mvarItemSubFolder = Value
            Me.txtItemSubfolder.Text = Value
            UpdateButtonStatus()
        End Set
    End Property
    ''' <summary>
    ''' Returns defined location of the file
    ''' </summary>
    Public ReadOnly Property ItemFile() As String
        Get
            ' Builds the same path the preview label shows. OnButtonOk tests it for emptiness, and
            ' the overwrite prompts quote it. The files themselves are written under each list
            ' item's Text, which can name a different folder.
            If Not mvarItemSubFolder = "" Then
                ItemFile = Me.ItemLocation + "\" + mvarItemSubFolder + "\" + Me.ItemName + mvarItemExtension
            Else
                ItemFile = Me.ItemLocation + "\" + Me.ItemName + mvarItemExtension
            End If
        End Get
    End Property

    ''' <summary>
    ''' Defines export type
    ''' </summary>
    Friend Property ExportType() As CatalogItemTypeEnum
        Get
            ExportType = mvarExportType
        End Get
        Set(ByVal Value As CatalogItemTypeEnum)
            ' Maps each handled type to its extension; a type not listed keeps the previous
            ' extension. Example: TableStyle gives .tablestyle-cfg, so name Grid becomes
            ' Grid.tablestyle-cfg. The setter does not refresh the preview; that happens on the
            ' next text or location change.
            mvarExportType = Value
            Try
                Select Case mvarExportType
                    Case CatalogItemTypeEnum.ABCAnalysisConfiguration
                        mvarItemExtension = ".abcAnalysis-cfg"
                    Case CatalogItemTypeEnum.Dashboard
                        mvarItemExtension = ".dashboard-cfg"
                    Case CatalogItemTypeEnum.Designer
                        mvarItemExtension = ".designer-cfg"
                    Case CatalogItemTypeEnum.DynamicDocument
                        mvarItemExtension = ".dyndoc-cfg"
                    Case CatalogItemTypeEnum.GraphStyle
                        mvarItemExtension = ".graphstyle-cfg"
                    Case CatalogItemTypeEnum.LocalCalculatedSet
                        mvarItemExtension = ".localset-cfg"
                    Case CatalogItemTypeEnum.Measure
                        mvarItemExtension = ".measure-cfg"
                    Case CatalogItemTypeEnum.Member
                        mvarItemExtension = ".member-cfg"
                    Case CatalogItemTypeEnum.NamedSet
                        mvarItemExtension = ".namedset-cfg"
                    Case CatalogItemTypeEnum.SmartReport
                        mvarItemExtension = ".sreport-cfg"
                    Case CatalogItemTypeEnum.TableStyle
                        mvarItemExtension = ".tablestyle-cfg"
                    Case CatalogItemTypeEnum.GraphSetting
                        mvarItemExtension = ".graphsetting-cfg"
                End Select
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Keeps mvarItemName equal to the raw text without trimming, so leading or trailing spaces
    ''' reach the file name while the OK check ignores them.
    ''' </summary>
    Private Sub OntxtItemName(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemName.TextChanged
        mvarItemName = txtItemName.Text
        UpdateButtonStatus()

    End Sub
    ''' <summary>
    ''' Matches the typed location against each combo entry by case-sensitive substring containment
    ''' and stops at the first hit. The matching entry is selected. The location minus that catalog
    ''' path becomes a suffix, which is appended to every combo entry and copied into the list item
    ''' at the mirrored index. Example: entry D:\MC and location D:\MC\Sales give suffix \Sales, so
    ''' the entry and its list item become D:\MC\Sales. When nothing matches, the lists are left as
    ''' they are.
    ''' </summary>
    Private Sub OntxtItemLocation(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemLocation.TextChanged
        mvarItemLocation = txtItemLocation.Text
        Dim indx As Integer = 0
        For Each tt As Object In Me.ComboBoxMasterCatalogs.Items
            Dim catalogPath As String = tt.ToString
            If mvarItemLocation.Contains(catalogPath) Then
                ' Changing the selection raises SelectedIndexChanged, which points
                ' mvarItemLocation at the bare catalog path. The assignment at the end of this
                ' handler puts the typed text back.
                Me.ComboBoxMasterCatalogs.SelectedItem = tt
                Dim locationSuffix As String = ""
                locationSuffix = Me.txtItemLocation.Text
                ' VB Replace removes every occurrence of the catalog path, not only the leading
                ' one, and compares case-sensitively by default.
                locationSuffix = Replace(locationSuffix, catalogPath, "")
                For indx = 0 To Me.ComboBoxMasterCatalogs.Items.Count - 1
                    ' The suffix is appended to each entry's current text.
                    Me.ComboBoxMasterCatalogs.Items(indx) = Me.ComboBoxMasterCatalogs.Items(indx).ToString + locationSuffix
                    Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                    ' Combo index indx and list index Count-1-indx name the same catalog because
                    ' the two controls were filled in opposite orders. This mapping assumes both
                    ' hold the same number of entries. BeginUpdate and EndUpdate wrap each text
                    ' change to limit list redraws.
                    Me.ListViewMasterCatalogs.ListView.Items(Me.ComboBoxMasterCatalogs.Items.Count - 1 - indx).Text = Me.ComboBoxMasterCatalogs.Items(indx).ToString
                    Me.ListViewMasterCatalogs.ListView.EndUpdate()
                Next
                Exit For
            End If
        Next
        ' The preview is built from whatever mvarItemLocation holds at this moment. The assignment
        ' that follows makes the typed text the stored location again, after any selection change.
        UpdateButtonStatus()
        mvarItemLocation = txtItemLocation.Text
    End Sub
    Private Sub OntxtItemSubfolder(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemSubfolder.TextChanged
        ' Only the preview and ItemFile use the subfolder field. ButtonSelect writes the chosen
        ' folder into the list items itself.
        mvarItemSubFolder = txtItemSubfolder.Text
        UpdateButtonStatus()
    End Sub
    Private Sub OntxtItemComments(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemComments.TextChanged
        ' Kept for the ItemDescription property. The XML writers read the text box itself when
        ' they build Comments.
        mvarItemDescription = txtItemComments.Text
        UpdateButtonStatus()
    End Sub

#Region " Form's Buttons "

    ''' <summary>
    ''' Records that nothing was accepted and hides the form instead of closing it. This ends a
    ''' modal ShowDialog while the instance and its properties stay readable. Files written by an
    ''' earlier export stay on disk.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Opens the help topic for this dialog in the language selected in the main form. Any failure
    ''' to show help is swallowed, so the dialog stays usable.
    ''' </summary>
    Private Sub OnButtonHelp(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonHelp.Click
        Try
            GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HMAP_PLAYERSPECS_EXPORT_CONTENT_TO_MASTERCATALOGS, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick a folder in a catalog explorer popup. It then stores the chosen folder
    ''' relative to ItemLocation as the subfolder and retargets the matching list items to the full
    ''' chosen path.
    ''' </summary>
    Private Sub ButtonSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelect.Click

        Dim DestinationFolder As System.IO.DirectoryInfo = Nothing

        Dim objFolderExplorer As New PopupCatalogExplorer
        With objFolderExplorer
            'after setup the dialog can be used
            Dim PopupPosition As Point = New Point(Me.txtItemSubfolder.Left, Me.txtItemSubfolder.Bottom)
            Dim NewPosition As Point = Me.PointToScreen(PopupPosition)
            .StartPosition = FormStartPosition.Manual
            .Location = NewPosition

            ' The popup is widened to at least the width of the subfolder box, never narrowed.
            If Me.txtItemSubfolder.Width > .Width Then
                .Width = Me.txtItemSubfolder.Width
            End If

            'setup initial configuration
            .InitialiseControlState(Me.ItemLocation)
            'show dialog, so that user can select

            objFolderExplorer.ShowDialog(Me)
            ' The selection is read before the popup is closed and disposed. A cancelled popup, or
            ' one with no folder chosen, leaves DestinationFolder as Nothing.
            If objFolderExplorer.DialogOk = True AndAlso objFolderExplorer.SelectedDirectory IsNot Nothing Then
                DestinationFolder = objFolderExplorer.SelectedDirectory
            End If

            ' The popup is closed, detached from this owner and disposed on every path, whether or
            ' not a folder was chosen.
            .Close()
            Me.RemoveOwnedForm(objFolderExplorer)
            objFolderExplorer.Dispose()
            objFolderExplorer = Nothing

        End With

        ' Without a chosen folder the subfolder box and the list items stay unchanged.
        If DestinationFolder Is Nothing Then
            Return
        End If


        Dim SelectedDirectoryName As String = DestinationFolder.FullName
        If Not SelectedDirectoryName = "" Then
            Dim mvarOldMainFolder As String = Me.ItemLocation
            ' Strips the location and a trailing backslash to leave a relative subfolder. Example:
            ' location D:\MC and choice D:\MC\Sales\East give Sales\East. A choice outside the
            ' location keeps its full path. Setting the text box runs the subfolder handler, so
            ' the field and the preview follow.
            SelectedDirectoryName = Replace(SelectedDirectoryName, Me.ItemLocation & "\", "")
            Me.txtItemSubfolder.Text = SelectedDirectoryName
            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
            For Each item As ListViewItem In Me.ListViewMasterCatalogs.ListView.Items
                ' A list item is retargeted when its text and the location are prefixes of one
                ' another in either direction. Example: item D:\MC and location D:\MC\Sales match.
                ' Such an item is checked, and its Text becomes the full chosen path, which is the
                ' folder ExportIt writes into. Other catalogs keep their text.
                If Me.ItemLocation.StartsWith(item.Text) Or item.Text.StartsWith(Me.ItemLocation) Then
                    item.Checked = True
                    item.Text = DestinationFolder.FullName
                End If
            Next
            Me.ListViewMasterCatalogs.ListView.EndUpdate()
        End If

    End Sub

    ''' <summary>
    ''' Validates the name, then exports to the checked catalogs in list order and reports how many
    ''' folders were written. Each processed item is unchecked whatever its outcome: written,
    ''' declined or failed.
    ''' </summary>
    Private Sub OnButtonOk(ByVal MySender As Object, ByVal e As EventArgs) Handles ButtonOk.Click

        Dim ObjectsWasExported As Integer = 0
        Dim mvarMessage As String = ""
        Dim ItemsToReplace As Boolean = True
        Dim UserWantsNotToReplaceobject As Boolean = False
        ' The first three branches end the handler without exporting. Only CheckItemName shows a
        ' message, and the dialog stays open.
        If Me.ItemName = "" Then
        ElseIf Me.ItemFile = "" Then
            'this cases should newer take place

        ElseIf Not (Me.CheckItemName) Then

        Else
            Try
                ' Stops early with a message when no catalog is checked, before any folder is
                ' created.
                Dim atLeastOne As Boolean = False
                For Each FLVI As ListViewItem In Me.ListViewMasterCatalogs.ListView.Items
                    If FLVI.Checked Then
                        atLeastOne = True
                        Exit For
                    End If
                Next
                If Not atLeastOne Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00057_SELECT_AT_LEAST_ONE_MC, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
                For Each LVI As ListViewItem In Me.ListViewMasterCatalogs.ListView.Items
                    ' Both flags are reset for each catalog, so a refusal or failure on one folder
                    ' does not carry over to the next.
                    UserWantsNotToReplaceobject = False
                    ItemsToReplace = True
                    If LVI.Checked Then
                        If Not LVI.Text = "" Then
                            ' The target folder is created if it is missing. DirectoryInfo.Create
                            ' also creates any missing parent folders, such as a subfolder path
                            ' set through ButtonSelect.
                            Dim DirCheck As New DirectoryInfo(LVI.Text)
                            If Not DirCheck.Exists Then
                                DirCheck.Create()
                            End If
                        End If
                        ' The existence test uses the list item's folder. The prompt names
                        ' ItemFile. Answering No skips ExportIt for this folder only.
                        If System.IO.File.Exists(LVI.Text + "\" + Me.ItemName + mvarItemExtension) Then
                            mvarMessage = My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS + vbCrLf
                            mvarMessage += vbCrLf
                            mvarMessage += "            '" + Me.ItemFile + "'" + vbCrLf
                            mvarMessage += vbCrLf
                            mvarMessage += My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS1 + vbCrLf
                            mvarMessage += My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT + vbCrLf
                            If MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                                UserWantsNotToReplaceobject = True
                            End If
                        End If
                        ' ExportIt runs only when the file is new or the user agreed to replace
                        ' it.
                        If UserWantsNotToReplaceobject = False Then
                            ItemsToReplace = ExportIt(LVI)
                        End If
                        ' There are three outcomes: written, which is counted; declined by the
                        ' user, which is neither counted nor reported; or ExportIt returned False,
                        ' which shows an error box naming the folder. Non-short-circuit And gives
                        ' the same result as AndAlso here because both operands are plain
                        ' variables.
                        If ItemsToReplace And (UserWantsNotToReplaceobject = False) Then
                            ObjectsWasExported = ObjectsWasExported + 1
                            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                            LVI.Checked = False
                            Me.ListViewMasterCatalogs.ListView.EndUpdate()
                        ElseIf ItemsToReplace And UserWantsNotToReplaceobject Then
                            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                            LVI.Checked = False
                            Me.ListViewMasterCatalogs.ListView.EndUpdate()
                        ElseIf Not ItemsToReplace Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00054_EXPORT_ERROR + " " + LVI.Text, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                            LVI.Checked = False
                            Me.ListViewMasterCatalogs.ListView.EndUpdate()
                        End If
                    ElseIf Me.ListViewMasterCatalogs.ListView.Items.Count = 1 Then
                        If Not LVI.Text = "" Then
                            Dim DirCheck As New DirectoryInfo(LVI.Text)
                            If Not DirCheck.Exists Then
                                DirCheck.Create()
                            End If
                        End If
                        If System.IO.File.Exists(LVI.Text + "\" + Me.ItemName + mvarItemExtension) Then
                            mvarMessage = My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS + vbCrLf
                            mvarMessage += "'" + Me.ItemFile + "'" + vbCrLf
                            mvarMessage += My.Resources.CubePlayerLocalization.Z00032_ITEM_ALREADY_EXISTS1 + vbCrLf
                            mvarMessage += My.Resources.CubePlayerLocalization.Z00032_WANT_TO_REPLACE_OBJECT + vbCrLf
                            If MessageBox.Show(mvarMessage, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                                UserWantsNotToReplaceobject = True
                            End If
                        End If
                        If UserWantsNotToReplaceobject = False Then
                            ItemsToReplace = ExportIt(LVI)
                        End If
                        If ItemsToReplace And (UserWantsNotToReplaceobject = False) Then
                            ObjectsWasExported = ObjectsWasExported + 1
                            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                            LVI.Checked = False
                            Me.ListViewMasterCatalogs.ListView.EndUpdate()
                        ElseIf ItemsToReplace And UserWantsNotToReplaceobject Then
                            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                            LVI.Checked = False
                            Me.ListViewMasterCatalogs.ListView.EndUpdate()
                        ElseIf Not ItemsToReplace Then
                            MessageBox.Show(My.Resources.CubePlayerLocalization.Z00054_EXPORT_ERROR + " " + LVI.Text, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.ListViewMasterCatalogs.ListView.BeginUpdate()
                            LVI.Checked = False
                            Me.ListViewMasterCatalogs.ListView.EndUpdate()
                        End If
                    End If
                Next
                ' The count covers only folders actually written. mvarDialogOk is set whenever the
                ' loop finishes, even if every export was declined or failed.
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00054_OBJECTS_EXPORTED + vbCrLf + "            " + ObjectsWasExported.ToString, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                mvarDialogOk = True
                Me.Hide()
            Catch ioEx As IOException
                System.Windows.Forms.MessageBox.Show(ioEx.Message, ioEx.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If


    End Sub
    ''' <summary>
    ''' Writes the item into the folder held by one list item's Text. It returns True on success or
    ''' when the item is unchecked, and False after a message or a failed save. File-based types
    ''' copy mvarSourceFile. Measure, Member, NamedSet and LocalCalculatedSet are built as XML here.
    ''' GraphStyle, TableStyle and GraphSetting go to the Save helpers. Any exception is shown in a
    ''' message box and becomes False. It relies on ExportType, ItemName and the right source field
    ''' being set beforehand.
    ''' </summary>
    Public Function ExportIt(ByVal LVitem As ListViewItem) As Boolean

        Dim mvarOldFileName As String = ""
        ' Despite its name, ErrorsFound holds the success flag: it starts True, and every failure
        ' path sets it to False before returning.
        Dim ErrorsFound As Boolean = True
        Dim LVIT As ListViewItem = LVitem
        ' Repeats the OnButtonOk guards so that direct callers get the same checks. CheckItemName
        ' shows its own warning when it fails.
        If mvarItemName = "" Then
            Return False
        ElseIf Me.ItemFile = "" Then
            Return False
        ElseIf Not (Me.CheckItemName) Then
            Return False
        Else

            Try

                ' An unchecked item skips the whole Select but still falls through to the hide and
                ' the True result below.
                If LVIT.Checked Then
                    Dim FileName As String = ""
                    ' FileName uses the extension already set by ExportType, and the per-case
                    ' assignments below repeat that same value. Example: folder D:\MC\Sales, name
                    ' Q1 and type Dashboard give D:\MC\Sales\Q1.dashboard-cfg.
                    FileName = LVIT.Text + "\" + Me.ItemName + mvarItemExtension
                    Select Case mvarExportType
                        Case CatalogItemTypeEnum.ABCAnalysisConfiguration
                            mvarItemExtension = ".abcAnalysis-cfg"
                            ' An empty source path means the dialog was built with another
                            ' constructor. ErrorMessage(1) shows the missing-source warning, and
                            ' OnButtonOk then shows its export error for this folder as well.
                            If mvarSourceFile = "" Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                ' The source is read whole before an accepted replacement is
                                ' written over, so that item stays when the source cannot be read.
                                ' The exception is reported by the handler below, and the method
                                ' returns False.
                                IO.File.WriteAllBytes(FileName, IO.File.ReadAllBytes(mvarSourceFile))
                            End If
                        Case CatalogItemTypeEnum.Dashboard
                            mvarItemExtension = ".dashboard-cfg"
                            If mvarSourceFile = "" Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                ' Same whole-file copy as the first case. WriteAllBytes replaces
                                ' any existing target file.
                                IO.File.WriteAllBytes(FileName, IO.File.ReadAllBytes(mvarSourceFile))
                            End If
                        Case CatalogItemTypeEnum.Designer
                            mvarItemExtension = ".designer-cfg"
                            If mvarSourceFile = "" Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                IO.File.WriteAllBytes(FileName, IO.File.ReadAllBytes(mvarSourceFile))
                            End If
                        Case CatalogItemTypeEnum.DynamicDocument
                            mvarItemExtension = ".dyndoc-cfg"
                            If mvarSourceFile = "" Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                IO.File.WriteAllBytes(FileName, IO.File.ReadAllBytes(mvarSourceFile))
                            End If
                        Case CatalogItemTypeEnum.GraphStyle
                            mvarItemExtension = ".graphstyle-cfg"
                            If mvarSchema Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                ' The helper returns False on any exception without a message of
                                ' its own, so the only feedback is the export error box shown by
                                ' OnButtonOk.
                                If Not SaveGraphColorSchema(mvarSchema, FileName) Then
                                    ErrorsFound = False
                                    Return ErrorsFound
                                End If
                            End If
                        Case CatalogItemTypeEnum.LocalCalculatedSet
                            mvarItemExtension = ".localset-cfg"
                            If mvarLocalCalculatedSet Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                'SAVING LocalCalculatedSet
                                Try
                                    ' Builds a Set document: an XML declaration before the root,
                                    ' then one CDATA child per property in the order DisplayName,
                                    ' Server, Database, Cube, Dimension, Hierarchy, MdxCommand and
                                    ' Comments. CDATA keeps MDX text containing brackets,
                                    ' ampersands or angle brackets without entity escaping.
                                    Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
                                    Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
                                    Dim Node As System.Xml.XmlElement = MyDoc.CreateElement("Set")
                                    MyDoc.AppendChild(Node)
                                    ' The root is appended first and the declaration is then
                                    ' inserted ahead of it, because a declaration has to be the
                                    ' first node of the document.
                                    MyDoc.InsertBefore(dec, Node)

                                    Dim el As System.Xml.XmlElement = MyDoc.CreateElement("DisplayName")
                                    ' DisplayName holds the name typed in the dialog, not a name
                                    ' taken from the source object.
                                    Dim el1 As System.Xml.XmlCDataSection = MyDoc.CreateCDataSection(Me.ItemName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Server")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedSet.Server.NetworkName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Database")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedSet.Database.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Cube")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedSet.Cube.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Dimension")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedSet.Dimension.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Hierarchy")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedSet.Heirarchy.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("MdxCommand")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedSet.Expression)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Comments")
                                    el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    ' The False argument truncates an existing file instead of
                                    ' appending to it. The encoding comes from EncodingUtility.
                                    Dim objWriter As New IO.StreamWriter(FileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                                    MyDoc.Save(objWriter)

                                    If Not objWriter Is Nothing Then
                                        objWriter.Close()
                                    End If
                                Catch ex As Exception
                                    ' Rethrowing hands the error to the outer handler, which shows
                                    ' it and returns False.
                                    Throw
                                End Try
                            End If
                        Case CatalogItemTypeEnum.Measure
                            mvarItemExtension = ".measure-cfg"
                            If mvarMeasure Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                'SAving Measure file
                                Try
                                    ' A measure document has no Dimension or Hierarchy element,
                                    ' and its MdxCommand comes from MemberExpression.
                                    Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
                                    Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
                                    Dim Node As System.Xml.XmlElement = MyDoc.CreateElement("Measure")
                                    MyDoc.AppendChild(Node)
                                    MyDoc.InsertBefore(dec, Node)

                                    Dim el As System.Xml.XmlElement = MyDoc.CreateElement("DisplayName")
                                    Dim el1 As System.Xml.XmlCDataSection = MyDoc.CreateCDataSection(Me.ItemName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Server")
                                    el1 = MyDoc.CreateCDataSection(mvarMeasure.Server.NetworkName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Database")
                                    el1 = MyDoc.CreateCDataSection(mvarMeasure.Database.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Cube")
                                    el1 = MyDoc.CreateCDataSection(mvarMeasure.Cube.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("MdxCommand")
                                    el1 = MyDoc.CreateCDataSection(mvarMeasure.MemberExpression)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Comments")
                                    el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    Dim objWriter As New IO.StreamWriter(FileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                                    MyDoc.Save(objWriter)

                                    If Not objWriter Is Nothing Then
                                        objWriter.Close()
                                    End If
                                Catch ex As Exception
                                    Throw
                                End Try
                            End If
                        Case CatalogItemTypeEnum.Member
                            mvarItemExtension = ".member-cfg"
                            If mvarLocalCalculatedMember Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                Try
                                    ' A member document adds LevelUniqueName and ParentMember,
                                    ' both read through ParentMember. If ParentMember is Nothing,
                                    ' the exception reaches the outer handler and the export
                                    ' returns False after a message.
                                    Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
                                    Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
                                    Dim Node As System.Xml.XmlElement = MyDoc.CreateElement("Member")
                                    MyDoc.AppendChild(Node)
                                    MyDoc.InsertBefore(dec, Node)

                                    Dim el As System.Xml.XmlElement = MyDoc.CreateElement("DisplayName")
                                    Dim el1 As System.Xml.XmlCDataSection = MyDoc.CreateCDataSection(Me.ItemName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Server")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.Server.NetworkName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Database")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.Database.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Cube")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.Cube.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Dimension")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.Dimension.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Hierarchy")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.Heirarchy.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("LevelUniqueName")
                                    ' The level is read from the parent member, not from the
                                    ' calculated member itself.
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.ParentMember.Level.UniqueName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("ParentMember")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.ParentMember.UniqueName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("MdxCommand")
                                    el1 = MyDoc.CreateCDataSection(mvarLocalCalculatedMember.Expression)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Comments")
                                    el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    Dim objWriter As New IO.StreamWriter(FileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                                    MyDoc.Save(objWriter)

                                    If Not objWriter Is Nothing Then
                                        objWriter.Close()
                                    End If
                                Catch ex As Exception
                                    Throw
                                End Try
                            End If
                        Case CatalogItemTypeEnum.NamedSet
                            mvarItemExtension = ".namedset-cfg"
                            If mvarNamedSet Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                Try
                                    ' A named set document stores Dimensions from SetDimensions
                                    ' and its MDX from SetExpression, and has no Hierarchy
                                    ' element.
                                    Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
                                    Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
                                    Dim Node As System.Xml.XmlElement = MyDoc.CreateElement("NamedSet")
                                    MyDoc.AppendChild(Node)
                                    MyDoc.InsertBefore(dec, Node)

                                    Dim el As System.Xml.XmlElement = MyDoc.CreateElement("DisplayName")
                                    Dim el1 As System.Xml.XmlCDataSection = MyDoc.CreateCDataSection(Me.ItemName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Server")
                                    el1 = MyDoc.CreateCDataSection(mvarNamedSet.Server.NetworkName)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Database")
                                    el1 = MyDoc.CreateCDataSection(mvarNamedSet.Database.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Cube")
                                    el1 = MyDoc.CreateCDataSection(mvarNamedSet.Cube.Name)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Dimensions")
                                    el1 = MyDoc.CreateCDataSection(mvarNamedSet.SetDimensions)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("MdxCommand")
                                    el1 = MyDoc.CreateCDataSection(mvarNamedSet.SetExpression)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    el = MyDoc.CreateElement("Comments")
                                    el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
                                    el.AppendChild(el1)
                                    Node.AppendChild(el)
                                    Dim objWriter As New IO.StreamWriter(FileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                                    MyDoc.Save(objWriter)

                                    If Not objWriter Is Nothing Then
                                        objWriter.Close()
                                    End If
                                Catch ex As Exception
                                    Throw
                                End Try
                            End If
                        Case CatalogItemTypeEnum.SmartReport
                            mvarItemExtension = ".sreport-cfg"
                            If mvarSourceFile = "" Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                ' Same whole-file copy as the other file-based types, replacing
                                ' any existing target.
                                IO.File.WriteAllBytes(FileName, IO.File.ReadAllBytes(mvarSourceFile))
                            End If
                        Case CatalogItemTypeEnum.TableStyle
                            mvarItemExtension = ".tablestyle-cfg"
                            If mvarTableStyle Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                ' A False result from the helper, including one caused by an empty
                                ' name or an exception inside it, turns into False here with no
                                ' extra message.
                                If Not SaveTableStyle(mvarTableStyle, FileName) Then
                                    ErrorsFound = False
                                    Return ErrorsFound
                                End If
                            End If
                        Case CatalogItemTypeEnum.GraphSetting
                            mvarItemExtension = ".graphsetting-cfg"
                            If mvarCPGraph2DSetting Is Nothing Then
                                ErrorMessage(1)
                                ErrorsFound = False
                                Return ErrorsFound
                            Else
                                ' Same pattern as the table style case: any failure in
                                ' SaveGraphSetting surfaces only through the caller's export
                                ' error.
                                If Not SaveGraphSetting(mvarCPGraph2DSetting, FileName) Then
                                    ErrorsFound = False
                                    Return ErrorsFound
                                End If
                            End If
                    End Select
                End If


                ' Each call that reaches this point sets mvarDialogOk and hides the form. With
                ' several checked catalogs the form is therefore hidden after the first folder,
                ' while OnButtonOk keeps looping and showing its messages.
                mvarDialogOk = True
                Me.Hide()
            Catch ioEx As IOException
                ' Exceptions are reported here with their message and source and turned into
                ' False, so OnButtonOk also shows its export error for this folder.
                System.Windows.Forms.MessageBox.Show(ioEx.Message, ioEx.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorsFound = False
                Return ErrorsFound
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorsFound = False
                Return ErrorsFound
            End Try
        End If
        Return ErrorsFound
    End Function
    ''' <summary>
    ''' Code 1, the missing-source case, shows a warning. Any other code shows nothing.
    ''' </summary>
    Public Sub ErrorMessage(ByVal I As Integer, Optional ByVal Emessage As String = "")
        Select Case I
            Case 1
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00054_NO_SOURCE_OBJECT, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Case Else
        End Select
    End Sub

#End Region
    ''' <summary>
    ''' Enter exports only while OK is enabled, the same condition as clicking the button. Escape
    ''' cancels and F1 opens help. The handlers are called directly with a Nothing sender, and none
    ''' of them reads it.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Not Me.ButtonOk.Enabled Then
                    Exit Sub
                End If
                Me.OnButtonOk(Nothing, EventArgs.Empty)
            Case Keys.Escape
                Me.OnButtonCancel(Nothing, EventArgs.Empty)
            Case Keys.F1
                Me.OnButtonHelp(Nothing, EventArgs.Empty)
        End Select

    End Sub

    ''' <summary>
    ''' Writes a document whose root element is named after the CPGraph2DSetting type and carries
    ''' the item name in a name attribute. The root holds the setting's own markup followed by a
    ''' Comments element. It returns False on an empty name or on any exception, without showing a
    ''' message.
    ''' </summary>
    Private Function SaveGraphSetting(ByVal MyStyle As CPGraph2DSetting, Optional ByVal FileName As String = "") As Boolean
        Try
            If Me.ItemName = "" Then
                Return False
            End If

            Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
            Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            ' GetType(...).Name yields the bare class name, so renaming the class changes the root
            ' element written to disk.
            Dim Node As System.Xml.XmlElement = MyDoc.CreateElement(GetType(CPGraph2DSetting).Name)
            Node.SetAttribute("name", Me.ItemName)
            MyDoc.AppendChild(Node)
            MyDoc.InsertBefore(dec, Node)
            ' Assigning InnerXml replaces every child of the root with the setting's markup but
            ' leaves the name attribute alone. Comments therefore has to be appended afterwards,
            ' or it would be lost.
            Node.InnerXml = MyStyle.GetInnerXML
            Dim el As System.Xml.XmlElement = MyDoc.CreateElement("Comments")
            Dim el1 As System.Xml.XmlCDataSection = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
            el.AppendChild(el1)
            Node.AppendChild(el)
            ' With the default empty FileName the StreamWriter constructor throws, and the catch
            ' turns that into False.
            Dim objWriter As New IO.StreamWriter(FileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDoc.Save(objWriter)
            If Not objWriter Is Nothing Then
                objWriter.Close()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes a QueryTableStyle document with a name attribute. If the setting has an ItemRoot
    ''' node, that node's inner XML is copied unchanged. Otherwise each display mode goes into a
    ''' value attribute and each style string into its own CDATA element. Comments is appended last
    ''' in both paths. It returns False on an empty name or on any exception.
    ''' </summary>
    Private Function SaveTableStyle(ByVal MyStyle As QueryTableSetting, Optional ByVal FileName As String = "") As Boolean
        Try
            If Me.ItemName = "" Then
                Return False
            End If

            Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
            Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim Node As System.Xml.XmlElement = MyDoc.CreateElement("QueryTableStyle")
            Node.SetAttribute("name", Me.ItemName)
            MyDoc.AppendChild(Node)
            MyDoc.InsertBefore(dec, Node)
            If Not (MyStyle.ItemRoot Is Nothing) Then
                ' Only the children of ItemRoot are copied; attributes on ItemRoot itself are not
                ' carried over.
                Node.InnerXml = MyStyle.ItemRoot.InnerXml
                Dim el As System.Xml.XmlElement = MyDoc.CreateElement("Comments")
                Dim el1 As System.Xml.XmlCDataSection
                el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
                el.AppendChild(el1)
                Node.AppendChild(el)
            Else
                Dim el As System.Xml.XmlElement
                el = MyDoc.CreateElement("TableDisplayMode")
                ' Both modes are stored as their ToString text in a value attribute rather than as
                ' CDATA content.
                el.SetAttribute("value", MyStyle.QueryDisplayMode.ToString)
                Node.AppendChild(el)
                el = MyDoc.CreateElement("TableResultsDisplay")
                el.SetAttribute("value", MyStyle.QueryTableResultsMode.ToString)
                Node.AppendChild(el)
                ' One CDATA section is reused for each element below. Each element is attached to
                ' the root before its text is added, which gives the same tree as adding the text
                ' first. The element names are the format written to disk, irregular ones such as
                ' DataStyle and EmptyArea included, so renaming one changes the saved files.
                Dim el1 As System.Xml.XmlCDataSection
                'Row header
                el = MyDoc.CreateElement("TableRowHeaderStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryTableRowHeaderStyle)
                el.AppendChild(el1)
                'Column header
                el = MyDoc.CreateElement("TableColumnHeaderStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryTableColumnHeaderStyle)
                el.AppendChild(el1)
                'ExtraRowHeader
                el = MyDoc.CreateElement("TableExtraRowHeaderStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryTableExtraRowHeaderStyle)
                el.AppendChild(el1)
                'ExtraColumnHeader
                el = MyDoc.CreateElement("TableExtraColumnHeaderStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryTableExtraColumnHeaderStyle)
                el.AppendChild(el1)
                'Data
                el = MyDoc.CreateElement("DataStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryTableDataStyle)
                el.AppendChild(el1)
                'EmptyArea
                el = MyDoc.CreateElement("EmptyArea")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryTableEmptyAreaStyle)
                el.AppendChild(el1)
                'QuerySumsRight
                el = MyDoc.CreateElement("QuerySumsRightStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QuerySumsRightStyle)
                el.AppendChild(el1)
                'QuerySumsBottom
                el = MyDoc.CreateElement("QuerySumsBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QuerySumsBottomStyle)
                el.AppendChild(el1)
                'QuerySumsRightBottom
                el = MyDoc.CreateElement("QuerySumsRightBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QuerySumsRightBottomStyle)
                el.AppendChild(el1)
                'QueryPercentInSetRightStyle
                el = MyDoc.CreateElement("QueryPercentInSetRightStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryPercentInSetRightStyle)
                el.AppendChild(el1)
                'QueryPercentInSetBottomStyle
                el = MyDoc.CreateElement("QueryPercentInSetBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryPercentInSetBottomStyle)
                el.AppendChild(el1)
                'QueryPercentInSetRightBottomStyle
                el = MyDoc.CreateElement("QueryPercentInSetRightBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryPercentInSetRightBottomStyle)
                el.AppendChild(el1)
                'QueryPercentInSeriesRightStyle
                el = MyDoc.CreateElement("QueryPercentInSeriesRightStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryPercentInSeriesRightStyle)
                el.AppendChild(el1)
                'QueryPercentInSeriesBottomStyle
                el = MyDoc.CreateElement("QueryPercentInSeriesBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryPercentInSeriesBottomStyle)
                el.AppendChild(el1)
                'QueryPercentInSeriesRightBottomStyle
                el = MyDoc.CreateElement("QueryPercentInSeriesRightBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryPercentInSeriesRightBottomStyle)
                el.AppendChild(el1)
                'QueryMaxStyle
                el = MyDoc.CreateElement("QueryMaxStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryMaxStyle)
                el.AppendChild(el1)
                'QueryMinStyle
                el = MyDoc.CreateElement("QueryMinStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryMinStyle)
                el.AppendChild(el1)
                'QueryAverageRightStyle
                el = MyDoc.CreateElement("QueryAverageRightStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryAverageRightStyle)
                el.AppendChild(el1)
                'QueryAverageBottomStyle
                el = MyDoc.CreateElement("QueryAverageBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryAverageBottomStyle)
                el.AppendChild(el1)
                'QueryAverageRightBottomStyle
                el = MyDoc.CreateElement("QueryAverageRightBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryAverageRightBottomStyle)
                el.AppendChild(el1)
                'QueryRankRightStyle
                el = MyDoc.CreateElement("QueryRankRightStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryRankRightStyle)
                el.AppendChild(el1)
                'QueryRankBottomStyle
                el = MyDoc.CreateElement("QueryRankBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryRankBottomStyle)
                el.AppendChild(el1)
                'QueryRankRightBottomStyle
                el = MyDoc.CreateElement("QueryRankRightBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryRankRightBottomStyle)
                el.AppendChild(el1)
                'QueryDifferenceRightStyle
                el = MyDoc.CreateElement("QueryDifferenceRightStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryDifferenceRightStyle)
                el.AppendChild(el1)
                'QueryDifferenceBottomStyle
                el = MyDoc.CreateElement("QueryDifferenceBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryDifferenceBottomStyle)
                el.AppendChild(el1)
                'QueryDifferenceRightBottomStyle
                el = MyDoc.CreateElement("QueryDifferenceRightBottomStyle")
                Node.AppendChild(el)
                el1 = MyDoc.CreateCDataSection(MyStyle.QueryDifferenceRightBottomStyle)
                el.AppendChild(el1)
                'Comments
                el = MyDoc.CreateElement("Comments")
                el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
                el.AppendChild(el1)
                Node.AppendChild(el)
            End If
            ' Saving happens only after the whole tree is built, so a failure while reading a
            ' style property leaves no new file behind.
            Dim objWriter As New IO.StreamWriter(FileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDoc.Save(objWriter)
            If Not objWriter Is Nothing Then
                objWriter.Close()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a GraphSchema document with the item name, the background and plot area colours,
    ''' fifty numbered data point colours, and Comments. Unlike the other two helpers, it stores the
    ''' name in an ItemName CDATA element rather than a name attribute. It returns False on an empty
    ''' name or on any exception, without a message.
    ''' </summary>
    Private Function SaveGraphColorSchema(ByVal MySchema As QueryGraphColorSchema, Optional ByVal filename As String = "") As Boolean
        Try
            If Me.ItemName = "" Then
                Return False
            End If

            Dim MyDoc As New Orion.Core.CubePlayerXmlDocument
            Dim dec As Xml.XmlDeclaration = MyDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim Node As XmlElement = MyDoc.CreateElement("GraphSchema")
            MyDoc.AppendChild(Node)
            MyDoc.InsertBefore(dec, Node)

            Dim el As XmlElement
            Dim Value As String
            'item Name
            el = MyDoc.CreateElement("ItemName")
            Node.AppendChild(el)
            ' Each child is attached to the root first and then filled. Each colour element below
            ' holds a single CDATA number.
            Dim el1 As XmlCDataSection = MyDoc.CreateCDataSection(Me.ItemName)
            el.AppendChild(el1)
            'BackgroundColor
            el = MyDoc.CreateElement("BackgroundColor")
            Node.AppendChild(el)
            ' Each colour becomes an OLE colour integer, with red in the low byte, then green,
            ' then blue, and alpha dropped. XmlConvert writes it as culture-invariant text.
            ' Example: pure red gives 255 and pure blue gives 16711680. Known system colours give
            ' an OLE system colour code instead of an RGB value.
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.BackgroundColor))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'PlotAreaColor
            el = MyDoc.CreateElement("PlotAreaColor")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.PlotAreaColor))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint1Color
            el = MyDoc.CreateElement("DataPoint1Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint1Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint2Color
            el = MyDoc.CreateElement("DataPoint2Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint2Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint3Color
            el = MyDoc.CreateElement("DataPoint3Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint3Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint4Color
            el = MyDoc.CreateElement("DataPoint4Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint4Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint5Color
            el = MyDoc.CreateElement("DataPoint5Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint5Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint6Color
            el = MyDoc.CreateElement("DataPoint6Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint6Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint7Color
            el = MyDoc.CreateElement("DataPoint7Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint7Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint8Color
            el = MyDoc.CreateElement("DataPoint8Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint8Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint9Color
            el = MyDoc.CreateElement("DataPoint9Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint9Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint10Color
            el = MyDoc.CreateElement("DataPoint10Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint10Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint11Color
            el = MyDoc.CreateElement("DataPoint11Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint11Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint12Color
            el = MyDoc.CreateElement("DataPoint12Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint12Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint13Color
            el = MyDoc.CreateElement("DataPoint13Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint13Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint14Color
            el = MyDoc.CreateElement("DataPoint14Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint14Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint15Color
            el = MyDoc.CreateElement("DataPoint15Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint15Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint16Color
            el = MyDoc.CreateElement("DataPoint16Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint16Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint17Color
            el = MyDoc.CreateElement("DataPoint17Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint17Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint18Color
            el = MyDoc.CreateElement("DataPoint18Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint18Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint19Color
            el = MyDoc.CreateElement("DataPoint19Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint19Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint20Color
            el = MyDoc.CreateElement("DataPoint20Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint20Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint21Color
            el = MyDoc.CreateElement("DataPoint21Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint21Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint22Color
            el = MyDoc.CreateElement("DataPoint22Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint22Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint23Color
            el = MyDoc.CreateElement("DataPoint23Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint23Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint24Color
            el = MyDoc.CreateElement("DataPoint24Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint24Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint25Color
            el = MyDoc.CreateElement("DataPoint25Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint25Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint26Color
            el = MyDoc.CreateElement("DataPoint26Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint26Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint27Color
            el = MyDoc.CreateElement("DataPoint27Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint27Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint28Color
            el = MyDoc.CreateElement("DataPoint28Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint28Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint29Color
            el = MyDoc.CreateElement("DataPoint29Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint29Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint30Color
            el = MyDoc.CreateElement("DataPoint30Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint30Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint31Color
            el = MyDoc.CreateElement("DataPoint31Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint31Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint32Color
            el = MyDoc.CreateElement("DataPoint32Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint32Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint33Color
            el = MyDoc.CreateElement("DataPoint33Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint33Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint34Color
            el = MyDoc.CreateElement("DataPoint34Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint34Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint35Color
            el = MyDoc.CreateElement("DataPoint35Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint35Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint36Color
            el = MyDoc.CreateElement("DataPoint36Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint36Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint37Color
            el = MyDoc.CreateElement("DataPoint37Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint37Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint38Color
            el = MyDoc.CreateElement("DataPoint38Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint38Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint39Color
            el = MyDoc.CreateElement("DataPoint39Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint39Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint40Color
            el = MyDoc.CreateElement("DataPoint40Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint40Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint41Color
            el = MyDoc.CreateElement("DataPoint41Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint41Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint42Color
            el = MyDoc.CreateElement("DataPoint42Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint42Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint43Color
            el = MyDoc.CreateElement("DataPoint43Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint43Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint44Color
            el = MyDoc.CreateElement("DataPoint44Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint44Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint45Color
            el = MyDoc.CreateElement("DataPoint45Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint45Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint46Color
            el = MyDoc.CreateElement("DataPoint46Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint46Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint47Color
            el = MyDoc.CreateElement("DataPoint47Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint47Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint48Color
            el = MyDoc.CreateElement("DataPoint48Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint48Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint49Color
            el = MyDoc.CreateElement("DataPoint49Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint49Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)
            'DataPoint50Color
            el = MyDoc.CreateElement("DataPoint50Color")
            Node.AppendChild(el)
            Value = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint50Color))
            el1 = MyDoc.CreateCDataSection(Value)
            el.AppendChild(el1)

            'Comments
            el = MyDoc.CreateElement("Comments")
            ' The comments text box is read at save time, so it reflects whatever is typed when OK
            ' is pressed.
            el1 = MyDoc.CreateCDataSection(Me.txtItemComments.Text)
            el.AppendChild(el1)
            Node.AppendChild(el)
            ' As in the other helpers, an empty file name makes the writer constructor throw, and
            ' that becomes False.
            Dim objWriter As New IO.StreamWriter(filename, False, EncodingUtility.GetDefaultCubePlayerEncoding)
            MyDoc.Save(objWriter)

            If Not objWriter Is Nothing Then
                objWriter.Close()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs when the hidden combo box selection changes, which in this file happens when the
    ''' location handler selects a matching catalog. It points mvarItemLocation at the bare catalog
    ''' path without touching the location box, so the preview briefly shows the catalog root until
    ''' the location handler restores the typed text.
    ''' </summary>
    Private Sub ComboBoxMasterCatalogs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxMasterCatalogs.SelectedIndexChanged
        Dim ITItem As String = Me.ComboBoxMasterCatalogs.SelectedItem.ToString
        mvarItemLocation = ITItem
        UpdateButtonStatus()
    End Sub


End Class
End Namespace
