''' <summary>
''' Abstract base for each wrapped report-server catalog entry. It pairs a Server with the
''' ReportingServices2005.CatalogItem record it describes, and Name reads and writes straight
''' through to that record. ServerUrl reads from the Server field, so Server must be assigned before
''' ServerUrl is used. A new instance starts with an empty record.
''' </summary>
Public MustInherit Class CatalogItem

    Dim mvarServer As Server


    Dim mvarCatalogItem As New ReportingServices2005.CatalogItem

    Public Property Server() As Server
        Get
            Server = mvarServer
        End Get
        Set(ByVal value As Server)
            mvarServer = value
        End Set
    End Property

    Public Property CatalogItem() As ReportingServices2005.CatalogItem
        Get
            Return mvarCatalogItem
        End Get
        Set(ByVal value As ReportingServices2005.CatalogItem)
            mvarCatalogItem = value
        End Set
    End Property

    Public ReadOnly Property ServerUrl() As String
        Get
            Return mvarServer.Url
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mvarCatalogItem.Name
        End Get
        Set(ByVal value As String)
            mvarCatalogItem.Name = value
        End Set
    End Property

End Class
