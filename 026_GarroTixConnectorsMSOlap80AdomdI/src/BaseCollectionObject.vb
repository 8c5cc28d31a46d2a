' Base for the strongly typed collections: it inherits CollectionBase for list storage and gives
' each instance an identifier from GuidHelper when it is created. Its type, tooltip, assembly and
' module properties are overridable so subclasses can report their own values, and Tag lets
' callers attach any object.
Option Explicit On
Option Strict On


Public Class BaseCollectionObject : Inherits CollectionBase

    ''' <summary>
    ''' Assigned once per instance by the initializer, and no member here changes it afterwards.
    ''' </summary>
    Protected mvarObjectID As String = GarroTix.Strings.GuidHelper.GetGUID(False, True)
    Protected mvarShortTooltip As String = String.Empty

    Protected mvarTag As Object = Nothing


    Public Sub New()

    End Sub

    Public Overridable ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.BaseCollection
        End Get
    End Property

    Public Overridable ReadOnly Property ObjectID() As String
        Get
            Return mvarObjectID
        End Get
    End Property

    Public Overridable ReadOnly Property ShortTooltip() As String
        Get
            Return mvarShortTooltip
        End Get
    End Property

    Public Overridable ReadOnly Property AssemblyName() As String
        Get
            Return "FenviRia"
        End Get
    End Property

    Public Overridable ReadOnly Property ModuleName() As String
        Get
            ' This is the namespace-qualified name, unlike BaseObject.ModuleName, which returns
            ' only the short type name.
            Return Me.GetType.FullName
        End Get
    End Property

    Public Overridable Property Tag() As Object
        Get
            Return mvarTag
        End Get

        Set(ByVal value As Object)
            mvarTag = value
        End Set
    End Property


    ''' <summary>
    ''' Returns -1 when the value is not in the list, as IList.IndexOf does.
    ''' </summary>
    Protected Overridable Function IndexOf(ByVal MyValue As System.Object) As Integer

        Return List.IndexOf(MyValue)

    End Function

End Class
