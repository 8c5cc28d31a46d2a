' Describes one remote file: its filename, display name, an optional custom processor, and three
' keyed collections of dependencies, group permissions and user permissions. Each Add method files
' its item under the item's filename, group name or username. A second item with the same key is
' refused, and the refusal is reported through the return value rather than thrown. The Reset
' methods swap in fresh empty collections, and the read-only properties hand out the live
' collection objects.
Imports System.Runtime.InteropServices

<ProgId("RemoteFile_NET.RemoteFile")> _
Public Class RemoteFile
    ''' <summary>
    ''' These are the only permission types the Add methods accept. They are compared with the
    ''' lowercased PermissionType, so "Deny" or "DENY" also pass.
    ''' </summary>
    Private Const PERMISSION_ALLOW As String = "allow"
    Private Const PERMISSION_DENY As String = "deny"

    Private mvarFilename As String
    Private mvarDisplayName As String
    Private mvarCustomProcessor As CustomProcessor
    Private mvarDependencies As Collection
    Private mvarGroupPermissions As Collection
    Private mvarUserPermissions As Collection

    ''' <summary>
    ''' Creating the three collections here means the Add methods and collection properties work
    ''' before any Reset call.
    ''' </summary>
    Public Sub New()
        mvarDependencies = New Collection
        mvarGroupPermissions = New Collection
        mvarUserPermissions = New Collection
    End Sub

    ''' <summary>
    ''' Any previous processor is cleared first, so the new object replaces it. The result is True
    ''' when no error was raised during the swap.
    ''' </summary>
    Public Function AddCustomProcessor(ByVal CustomProcessorObject As CustomProcessor) As Boolean
        On Error Resume Next
        ResetCustomProcessor()
        mvarCustomProcessor = CustomProcessorObject
        AddCustomProcessor = (Err.Number = 0)
        On Error GoTo 0

    End Function

    Public Function AddDependency(ByVal DependencyObject As Dependency) As Dependency
        Try
            ' Filename is the key, so adding a second dependency with the same Filename raises an
            ' error. The Catch turns that error into a Nothing return instead of the object.
            mvarDependencies.Add(DependencyObject, DependencyObject.Filename)
            AddDependency = DependencyObject
        Catch ex As Exception
            AddDependency = Nothing
        End Try
    End Function

    Public Function AddGroupPermission(ByVal GroupPermissionObject As GroupPermission) As Boolean
        On Error Resume Next

        ' A type other than allow or deny leaves the function before its result is set. It then
        ' returns False and the collection is unchanged; for example, type "Read" gives False.
        If LCase(GroupPermissionObject.PermissionType) <> PERMISSION_ALLOW And _
            LCase(GroupPermissionObject.PermissionType) <> PERMISSION_DENY Then Exit Function

        ' The collection is keyed by GroupName, so a duplicate group raises an error that On Error
        ' Resume Next swallows. Err.Number is then nonzero and the function returns False.
        mvarGroupPermissions.Add(GroupPermissionObject, GroupPermissionObject.GroupName)
        AddGroupPermission = (Err.Number = 0)
        On Error GoTo 0

    End Function

    Public Function AddUserPermission(ByVal UserPermissionObject As UserPermission) As Boolean
        On Error Resume Next

        If LCase(UserPermissionObject.PermissionType) <> PERMISSION_ALLOW And _
            LCase(UserPermissionObject.PermissionType) <> PERMISSION_DENY Then Exit Function

        ' The same rules apply as for group permissions, but the key is Username.
        mvarUserPermissions.Add(UserPermissionObject, UserPermissionObject.Username)
        AddUserPermission = (Err.Number = 0)

        On Error GoTo 0
    End Function

    Public ReadOnly Property CustomProcessor() As CustomProcessor
        Get
            CustomProcessor = mvarCustomProcessor
        End Get
    End Property
    Public ReadOnly Property Dependencies() As Collection
        Get
            ' This returns the live collection, so callers can change it directly without the key
            ' checks in AddDependency.
            Dependencies = mvarDependencies
        End Get
    End Property

    Public Property DisplayName() As String
        Get
            DisplayName = mvarDisplayName
        End Get
        Set(ByVal value As String)
            mvarDisplayName = value
        End Set
    End Property

    Public Property Filename() As String
        Get
            Filename = mvarFilename
        End Get
        Set(ByVal value As String)
            mvarFilename = value
        End Set
    End Property
    Public ReadOnly Property GroupPermissions() As Collection
        Get
            GroupPermissions = mvarGroupPermissions
        End Get
    End Property
    Public ReadOnly Property UserPermissions() As Collection
        Get
            UserPermissions = mvarUserPermissions
        End Get
    End Property

    Public Sub ResetCustomProcessor()
        mvarCustomProcessor = Nothing
    End Sub

    Public Sub ResetDependecies()
        On Error Resume Next
        ' The collection is replaced, not cleared. A reference taken earlier from Dependencies
        ' still holds the old items, while later reads see the new empty collection.
        mvarDependencies = Nothing
        mvarDependencies = New Collection
        On Error GoTo 0
    End Sub
    Public Sub ResetGroupPermissions()
        On Error Resume Next
        mvarGroupPermissions = Nothing
        mvarGroupPermissions = New Collection
        On Error GoTo 0
    End Sub
    Public Sub ResetUserPermissions()
        On Error Resume Next
        mvarUserPermissions = Nothing
        mvarUserPermissions = New Collection
        On Error GoTo 0
    End Sub

End Class
