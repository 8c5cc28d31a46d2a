''' <summary>
''' Catalog entry for server items typed as data sources; it adds no members to CatalogItem.
''' </summary>
Public Class DataSource
    Inherits CatalogItem


End Class
