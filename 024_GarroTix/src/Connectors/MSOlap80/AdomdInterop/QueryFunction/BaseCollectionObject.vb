Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction
''' <summary>
''' Base of the catalogue's typed collections: CollectionBase (Count, Clear, the inner List) with
''' the kind tag of the collection.
''' </summary>
Public Class BaseCollectionObject : Inherits CollectionBase

    Protected mvarObjectType As ObjectTypeEnum = ObjectTypeEnum.BaseCollection
    Protected mvarModuleName As String = ""

    Public Sub New()
    End Sub

    Public ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return mvarObjectType
        End Get
    End Property

    Public ReadOnly Property ModuleName() As String
        Get
            Return mvarModuleName
        End Get
    End Property

    ''' <summary>
    ''' The position of MyValue, or -1 when it is not in the collection.
    ''' </summary>
    Public Function IndexOf(ByVal MyValue As Object) As Integer
        Return List.IndexOf(MyValue)
    End Function

End Class
End Namespace
