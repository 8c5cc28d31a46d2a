''' <summary>
''' Base of the ABC analysis objects (client, group, parameter, member, measure...): the object
''' type, name and unique name each sets, and the tooltip that derived classes build.
''' </summary>
Public MustInherit Class ABCAnalysisBaseObject

    Protected mvarObjectType As ObjectTypeEnum = ObjectTypeEnum.ABCAnalysis_BaseObject
    Protected mvarName As String = String.Empty
    Protected mvarUniqueName As String = String.Empty
    Protected mvarShortTooltip As String = String.Empty
    Protected mvarObjectID As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)

    Public ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return mvarObjectType
        End Get
    End Property

    ''' <summary>
    ''' A GUID made when the object is built, so two objects of the same name stay apart.
    ''' </summary>
    Public Overridable ReadOnly Property ObjectID() As String
        Get
            Return mvarObjectID
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property

    Public Overridable ReadOnly Property ShortTooltip() As String
        Get
            Return mvarShortTooltip
        End Get
    End Property

    Public MustOverride ReadOnly Property ModuleName() As String

End Class

''' <summary>
''' Base of the ABC analysis collections. CollectionBase supplies Count and the inner List.
''' </summary>
Public MustInherit Class ABCAnalysisBaseCollectionObject
    Inherits CollectionBase

    Protected mvarObjectType As ObjectTypeEnum = ObjectTypeEnum.ABCAnalysis_BaseCollectionSObject

    Public ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return mvarObjectType
        End Get
    End Property

    Public MustOverride ReadOnly Property ModuleName() As String

    ''' <summary>
    ''' -1 when the object is not in the list.
    ''' </summary>
    Public Function IndexOf(ByVal MyValue As Object) As Integer
        Return List.IndexOf(MyValue)
    End Function

End Class
