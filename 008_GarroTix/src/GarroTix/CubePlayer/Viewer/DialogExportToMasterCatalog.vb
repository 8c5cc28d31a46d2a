Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Exports a file or an object to the checked master catalogs. The dialog itself is
''' DialogExportToMasterCatalog1 (its designer already names it DialogExportToMasterCatalog);
''' this class gives it the name its callers use and the constructor that takes the file, its
''' FileInfo and the item type.
''' </summary>
Public Class DialogExportToMasterCatalog
    Inherits DialogExportToMasterCatalog1

    Public Sub New(ByVal MySourceFile As String)
        MyBase.New(MySourceFile)
    End Sub

    Public Sub New(ByVal MySourceFile As String, ByVal MyFileInfo As IO.FileInfo, ByVal MyExportType As CatalogItemTypeEnum)
        MyBase.New(MySourceFile)
        Me.ExportType = MyExportType
    End Sub

    Public Sub New(ByVal MyItem As Measure)
        MyBase.New(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As LocalCalculatedMember)
        MyBase.New(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As LocalCalculatedSet)
        MyBase.New(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As NamedSet)
        MyBase.New(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As QueryGraphColorSchema)
        MyBase.New(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As QueryTableSetting)
        MyBase.New(MyItem)
    End Sub

    Public Sub New(ByVal MyItem As CPGraph2DSetting)
        MyBase.New(MyItem)
    End Sub

End Class

End Namespace
