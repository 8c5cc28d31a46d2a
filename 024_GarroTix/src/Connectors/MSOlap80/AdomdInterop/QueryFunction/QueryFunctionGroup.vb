' A named group of query functions tied to a query client. Each group creates and owns its own
' QueryFunctions collection and passes itself in, so that the collection can reach the client back
' through the group. Groups default to the Server type. The longer constructor first runs the
' short one, which builds the collection, and then fills in the name, display name, description
' and type.
Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction

''' <summary>
''' Function is an alias with the same value as User, so comparing a group type against either one
''' gives the same result.
''' </summary>
Public Enum GroupTypeEnum
    Server
    User
    ' The function group dialog names a group the user makes this way.
    [Function] = User
End Enum

Public Class QueryFunctionGroup : Inherits BaseObject
    Private mvarQueryClient As QueryClient
    Private mvarQueryFunctions As QueryFunctions
    Private mvarGroupType As GroupTypeEnum

    Public Sub New(ByRef MyQueryClient As QueryClient)
        Me.mvarObjectType = ObjectTypeEnum.QueryFunctionGroup
        Me.mvarModuleName = ""

        Me.mvarQueryClient = MyQueryClient
        Me.mvarGroupType = GroupTypeEnum.Server

        ' The collection is created here, so every group starts with an empty function list that
        ' is never Nothing.
        Me.mvarQueryFunctions = New QueryFunctions(Me)
    End Sub

    Public Sub New(ByRef MyQueryClient As QueryClient, ByVal MyName As String, ByVal MyDisplayName As String, ByVal MyDescription As String, Optional ByVal MyGroupType As GroupTypeEnum = GroupTypeEnum.Server)
        ' This chains to the first constructor so the function collection is created exactly once.
        ' The assignments below only repeat or override the defaults it set.
        MyClass.New(MyQueryClient)

        Me.mvarObjectType = ObjectTypeEnum.QueryFunctionGroup
        Me.mvarModuleName = ""

        Me.mvarQueryClient = MyQueryClient
        Me.mvarName = MyName
        Me.mvarDisplayName = MyDisplayName
        Me.mvarDescription = MyDescription
        Me.mvarGroupType = MyGroupType
    End Sub

    Public ReadOnly Property QueryFunctions() As QueryFunctions
        Get
            Return Me.mvarQueryFunctions
        End Get
    End Property

    Public ReadOnly Property QueryClient() As QueryClient
        Get
            Return Me.mvarQueryClient
        End Get
    End Property

    Public ReadOnly Property GroupType() As GroupTypeEnum
        Get
            Return Me.mvarGroupType
        End Get
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Dim MyTooltip As String = ""

            MyTooltip = "Name : " & Me.DisplayName & vbNewLine
            ' Count comes from the owned collection, so a newly built group shows "Functions : 0".
            MyTooltip &= "Functions : " & Me.mvarQueryFunctions.Count.ToString

            Return MyTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            Dim MyTooltip As String = ""

            Return MyTooltip
        End Get
    End Property

End Class

End Namespace
