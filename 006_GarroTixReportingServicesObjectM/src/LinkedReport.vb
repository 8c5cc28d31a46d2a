''' <summary>
''' Catalog entry for server items typed as linked reports; it adds no members to CatalogItem.
''' </summary>
Public Class LinkedReport
    Inherits CatalogItem

End Class
