' Declares a collection type with an empty constructor and no members of its own.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server

Public Class MemberCaches
    Inherits BaseCollectionObject

    Public Sub New()

    End Sub
End Class
