' Describes one query function: the group that owns it, whether it is a Server or User function,
' and its syntax, comment and example text. The function keeps no client reference of its own.
' QueryClient is read through the owning group, so a function built with a Nothing group throws
' when that property is read. ShortTooltip builds a multi-line summary from the display name, the
' group's display name, the syntax and, when present, the description.
Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction

Public Enum FuntionTypeEnum
    Server
    User
End Enum

Public Class QueryFunction : Inherits BaseObject

    Private mvarQueryFunctionGroup As QueryFunctionGroup
    Private mvarFunctionType As FuntionTypeEnum
    Private mvarSyntax As String = ""
    Private mvarComment As String = ""
    Private mvarExample As String = ""

    ''' <summary>
    ''' MyGroup is passed ByRef but is only stored. The function type defaults to Server when it is
    ''' left out.
    ''' </summary>
    Public Sub New(ByRef MyGroup As QueryFunctionGroup, Optional ByVal MyFunctionType As FuntionTypeEnum = FuntionTypeEnum.Server)
        Me.mvarObjectType = ObjectTypeEnum.QueryFunction
        Me.mvarModuleName = ""

        Me.mvarQueryFunctionGroup = MyGroup
        Me.mvarFunctionType = MyFunctionType
    End Sub

    Public ReadOnly Property QueryFunctionGroup() As QueryFunctionGroup
        Get
            Return Me.mvarQueryFunctionGroup
        End Get
    End Property

    Public ReadOnly Property QueryClient() As QueryClient
        Get
            Return Me.mvarQueryFunctionGroup.QueryClient
        End Get
    End Property

    Public Property Syntax() As String
        Get
            ' Syntax can be set to Nothing, and the getter turns that back into an empty string.
            ' Callers such as ShortTooltip therefore always get a non-Nothing string.
            If Me.mvarSyntax Is Nothing Then
                Me.mvarSyntax = ""
            End If
            Return Me.mvarSyntax
        End Get

        Set(ByVal Value As String)
            Me.mvarSyntax = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return Me.mvarComment
        End Get

        Set(ByVal Value As String)
            Me.mvarComment = Value
        End Set
    End Property

    Public Property Example() As String
        Get
            Return Me.mvarExample
        End Get

        Set(ByVal Value As String)
            Me.mvarExample = Value
        End Set
    End Property

    Public ReadOnly Property FunctionType() As FuntionTypeEnum
        Get
            Return Me.mvarFunctionType
        End Get
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Dim MyTooltip As String = ""

            MyTooltip = "Name : " & Me.DisplayName & vbNewLine
            MyTooltip &= "Group : " & Me.QueryFunctionGroup.DisplayName & vbNewLine
            MyTooltip &= "Syntax : " & Me.Syntax
            ' This tests the field directly, and VB treats Nothing as equal to "" here. An empty
            ' or Nothing description adds no line, which leaves three lines: Name, Group and
            ' Syntax.
            If Me.mvarDescription <> "" Then
                MyTooltip &= vbNewLine
                MyTooltip &= "Description : " & Me.Description
            End If

            Return MyTooltip
        End Get
    End Property

    ''' <summary>
    ''' No text is built here, so the long tooltip is always an empty string.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            Dim MyTooltip As String = ""

            Return MyTooltip
        End Get
    End Property

End Class

End Namespace
