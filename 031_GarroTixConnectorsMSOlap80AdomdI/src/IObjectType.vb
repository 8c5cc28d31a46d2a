''' <summary>
''' The type and id of a solution object or collection.
''' </summary>
Public Interface IObjectType
    ReadOnly Property ObjectType() As ObjectTypeEnum
    ReadOnly Property ObjectID() As String
End Interface
