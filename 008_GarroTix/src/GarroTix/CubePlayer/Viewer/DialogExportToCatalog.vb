Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Exports a file or an object to the user's own catalog. It is the master catalog export
''' dialog with one target only: the folder set in ItemLocation (the catalog folder of the item's
''' type), so the master catalog list is hidden.
''' </summary>
Public Class DialogExportToCatalog
    Inherits DialogExportToMasterCatalog1

    ''' <summary>The item types; each shares its value with CatalogItemTypeEnum.</summary>
    Public Enum ExportTypeEnum
        Measure = 0
        Member = 1
        LocalSet = 2
        NamedSet = 3
        Dashboard = 4
        DynDoc = 5
        StaticReport = 6
        ABC = 7
        Designer = 8
        TableStyle = 9
        GraphStyle = 10
        GraphSetting = 11
        ControlPanel = 12
    End Enum

    Private mvarExportTypeEnum As ExportTypeEnum
    Private mvarControlPanelCopied As Boolean

    Public Sub New(ByVal MySourceFile As String)
        MyBase.New(MySourceFile)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As Measure)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As LocalCalculatedMember)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As LocalCalculatedSet)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As NamedSet)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As QueryGraphColorSchema)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As QueryTableSetting)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Public Sub New(ByVal MyItem As CPGraph2DSetting)
        MyBase.New(MyItem)
        ListViewMasterCatalogs.Visible = False
    End Sub

    Friend Shadows Property ExportType() As ExportTypeEnum
        Get
            Return mvarExportTypeEnum
        End Get
        Set(ByVal value As ExportTypeEnum)
            mvarExportTypeEnum = value
            MyBase.ExportType = CType(CInt(value), CatalogItemTypeEnum)
        End Set
    End Property

    ''' <summary>
    ''' Control panels have no catalog item type of their own, so the export above writes nothing
    ''' for them: their file is copied here once the dialog is accepted and hidden.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Me.Visible OrElse Not Me.DialogOk OrElse mvarExportTypeEnum <> ExportTypeEnum.ControlPanel OrElse SourceFile = "" OrElse mvarControlPanelCopied Then Exit Sub
        Dim target As String = Me.ItemLocation & "\" & Me.ItemName & ".controlPanel-cfg"
        Try
            If IO.File.Exists(target) AndAlso MessageBox.Show("'" & target & "' already exists." & vbCrLf & "Do you want to replace it?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
            IO.Directory.CreateDirectory(Me.ItemLocation)
            IO.File.Copy(SourceFile, target, True)
            mvarControlPanelCopied = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>The catalog folder written to; it is the only (checked) export target.</summary>
    Public Shadows Property ItemLocation() As String
        Get
            Return MyBase.ItemLocation
        End Get
        Set(ByVal value As String)
            MyBase.ItemLocation = value
            ListViewMasterCatalogs.ListView.Items.Clear()
            Dim target As ListViewItem = ListViewMasterCatalogs.ListView.Items.Add(value)
            target.Tag = value
            target.Checked = True
        End Set
    End Property

End Class

End Namespace
