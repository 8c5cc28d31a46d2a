' Holds the common kind tag and text fields of a catalogue object. ShortTooltip and ToString both
' return the display name by default and LongTooltip returns the description, so overriding a
' tooltip in a subclass leaves ToString unchanged.
Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction
''' <summary>
''' Base of the query-function catalogue's objects: the kind tag, the name, the name shown to the
''' user and the description, and the two tooltips the function explorer shows.
''' </summary>
Public Class BaseObject

    ''' <summary>
    ''' This default kind tag has no setter, so only a subclass can replace it.
    ''' </summary>
    Protected mvarObjectType As ObjectTypeEnum = ObjectTypeEnum.BaseObject
    Protected mvarModuleName As String = ""
    ''' <summary>
    ''' Every string field starts as "" rather than Nothing, so a getter returns Nothing only after
    ''' a setter has assigned it.
    ''' </summary>
    Protected mvarName As String = ""
    Protected mvarDisplayName As String = ""
    Protected mvarDescription As String = ""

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

    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return mvarDisplayName
        End Get
        Set(ByVal Value As String)
            mvarDisplayName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' By default this returns the same text as ToString.
    ''' </summary>
    Public Overridable ReadOnly Property ShortTooltip() As String
        Get
            Return mvarDisplayName
        End Get
    End Property

    Public Overridable ReadOnly Property LongTooltip() As String
        Get
            Return mvarDescription
        End Get
    End Property

    ''' <summary>
    ''' This returns the display name, not Name, so an object whose DisplayName was never set shows
    ''' as an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mvarDisplayName
    End Function

End Class
End Namespace
