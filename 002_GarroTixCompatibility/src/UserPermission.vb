' Pairs one username with a permission type that is held only as the lowercase value allow or
' deny.
Imports System.Runtime.InteropServices

<ProgId("UserPermission_NET.UserPermission")> _
Public Class UserPermission
    Private Const PERMISSION_ALLOW As String = "allow"
    Private Const PERMISSION_DENY As String = "deny"

    Private mvarUserName As String
    Private mvarPermissionType As String 'allow/deny

    Public Property Username() As String
        Get
            Username = mvarUserName
        End Get
        Set(ByVal value As String)
            mvarUserName = value
        End Set
    End Property
    Public Property PermissionType() As String
        Get
            PermissionType = mvarPermissionType
        End Get
        Set(ByVal value As String)
            ' Any other value is ignored and the previous type is kept. For example, "Allow" is
            ' stored as "allow", while "read" leaves the type unchanged, which is Nothing on a new
            ' object.
            If LCase(value) <> PERMISSION_ALLOW And LCase(value) <> PERMISSION_DENY Then Exit Property

            mvarPermissionType = LCase(value)
        End Set
    End Property
End Class
