''' <summary>
''' A CatalogItem with no members of its own, created for server items of type Resource.
''' </summary>
Public Class Resource
    Inherits CatalogItem
End Class
