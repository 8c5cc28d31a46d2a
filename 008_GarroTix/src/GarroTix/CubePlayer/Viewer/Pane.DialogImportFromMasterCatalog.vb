' Provides a dialog where the user picks one of the configured master catalogs, and it yields the
' folder where items of a given kind live inside that catalog. The constructor maps the item kind
' to a fixed subfolder and fills the list from the main form's configuration. It also puts the
' master catalog folder into the location label as the default choice. Selecting a list entry
' replaces the label text. Pressing OK joins the label text and the subfolder into ItemFolder,
' which the caller reads after the dialog hides.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.FormBase

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogImportFromMasterCatalog


    Public Sub New(ByVal catalogItemType As CatalogItemTypeEnum)
        MyBase.New()

        Me.catalogItemType = catalogItemType

        ' Any kind not listed leaves itemSubFolder empty, so ItemFolder is then just the catalog
        ' path. For example, Measures with a label of C:\Cat gives C:\Cat\Calculated
        ' Objects\Measures\.
        Select Case Me.catalogItemType
            Case CatalogItemTypeEnum.Members
                itemSubFolder = "\Calculated Objects\Members\"
            Case CatalogItemTypeEnum.LocalSets
                itemSubFolder = "\Calculated Objects\LocalSets\"
            Case CatalogItemTypeEnum.Measures
                itemSubFolder = "\Calculated Objects\Measures\"
            Case CatalogItemTypeEnum.NamedSets
                itemSubFolder = "\Calculated Objects\NamedSets\"
            Case CatalogItemTypeEnum.DashboardItem
                itemSubFolder = "\CubePlayer Objects\Dashboards\"
            Case CatalogItemTypeEnum.DesignerItem
                itemSubFolder = "\CubePlayer Objects\Designers\"
            Case CatalogItemTypeEnum.SegmentationItem
                itemSubFolder = "\CubePlayer Objects\ABC\"
            Case CatalogItemTypeEnum.StaticReport
                itemSubFolder = "\CubePlayer Objects\StaticReports\"
            Case CatalogItemTypeEnum.DynamicDocument
                itemSubFolder = "\CubePlayer Objects\DynamicDocuments\"
            Case CatalogItemTypeEnum.TableStyle
                itemSubFolder = "\CubePlayer Styles\Table Styles\"
            Case CatalogItemTypeEnum.GraphStyle
                itemSubFolder = "\CubePlayer Styles\Graph Settings\"
            Case CatalogItemTypeEnum.DGraphStyle
                itemSubFolder = "\CubePlayer Styles\DGraph Styles\"
        End Select


        InitializeComponent()

        CHName = New ColumnHeader
        ' The only column is made five pixels narrower than the list, so catalog paths nearly span
        ' the whole width.
        CHName.Width = Me.ListViewMasterCatalogs.ListView.Width - 5

        Me.ListViewMasterCatalogs.ListView.Columns.AddRange(New ColumnHeader() {CHName})

        Me.ListViewMasterCatalogs.ListView.Font = New System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
        Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Me.ButtonHelp.Enabled = False
        Me.ButtonHelp.Visible = False

        Dim catalogPath As String
        Me.ListViewMasterCatalogs.ListView.SmallImageList = FormMain.MainForm.ImageList16
        For Each catalogPath In FormMain.MainForm.CPConfiguration.MasterCatalogs
            Dim LI As ListViewItem
            LI = Me.ListViewMasterCatalogs.ListView.Items.Add(catalogPath)

            LI.ImageIndex = IMG_CATALOG
            ' Tag keeps the same path as the text, but OnSelect reads the item's Text.
            LI.Tag = catalogPath
        Next

        Dim masterCatalogFolder As String
        masterCatalogFolder = FormMain.MainForm.CPConfiguration.MasterCatalogFolder
        Me.LabelCatalogLocation.Text = masterCatalogFolder
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(IMG_OK)
        Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(IMG_CANCEL)
        UpdateStatus()
        ' Set here as well, so ItemFolder already points into the default master catalog folder if
        ' the dialog is cancelled or closed without OK.
        mvarItemFolder = Me.LabelCatalogLocation.Text + itemSubFolder
    End Sub

    Private mvarItemFolder As String = ""

    ReadOnly Property ItemFolder() As String
        Get
            Return mvarItemFolder
        End Get
    End Property

    Private Sub OnSelect(ByVal index As Integer) Handles ListViewMasterCatalogs.LVSelectionChanged
        ' Takes the first selected item, so it relies on a selection existing whenever the event
        ' fires.
        Me.LabelCatalogLocation.Text = Me.ListViewMasterCatalogs.ListView.SelectedItems(0).Text
        Me.UpdateStatus()
    End Sub

    Private Sub UpdateStatus()
    End Sub


    Private catalogItemType As CatalogItemTypeEnum

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        ' The dialog is hidden rather than closed, so the caller can still query it after
        ' ShowDialog returns.
        Me.Hide()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Recomputed from the label, so the last catalog selected before OK decides the folder.
        mvarItemFolder = Me.LabelCatalogLocation.Text + itemSubFolder
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private itemSubFolder As String = ""

    ''' <summary>
    ''' These are indexes into the main form's ImageList16.
    ''' </summary>
    Private Const IMG_CANCEL As Integer = &HA9
    Private Const IMG_OK As Integer = &HA8
    Private Const IMG_CATALOG As Integer = 203
    Private CHName As ColumnHeader
End Class
End Namespace
