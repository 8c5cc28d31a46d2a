Imports GarroTix.ReportingServices.ReportingServices2005

Partial Public Class Report
    Inherits CatalogItem

End Class
