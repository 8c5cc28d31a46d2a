''' <summary>
''' Catalog entry for server items typed as models; it adds no members to CatalogItem.
''' </summary>
Public Class Model
    Inherits CatalogItem

End Class
