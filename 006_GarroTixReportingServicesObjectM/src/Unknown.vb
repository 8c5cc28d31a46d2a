''' <summary>
''' A CatalogItem with no members of its own, created for any server item type not otherwise
''' matched.
''' </summary>
Public Class Unknown
    Inherits CatalogItem
End Class
