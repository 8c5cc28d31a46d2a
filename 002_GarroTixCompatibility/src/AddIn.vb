''' <summary>
''' Three COM-visible data holders, each registered under its own ProgId, store settings in private
''' fields behind read/write properties. GroupPermission pairs a group name with a permission type
''' that only accepts "allow" or "deny". Dependency and CustomProcessor hold names and file paths.
''' CustomProcessor also carries a COM program ID, a report ID and database connection values.
''' Nothing here opens a connection or loads a file.
''' </summary>
<System.Runtime.InteropServices.ProgId("GroupPermission_NET.GroupPermission")> _
Public Class GroupPermission

    ''' <summary>
    ''' These two lowercase strings are the only values PermissionType will ever store.
    ''' </summary>
    Private Const PERMISSION_ALLOW As String = "allow"
    Private Const PERMISSION_DENY As String = "deny"

    Private mvarGroupName As String
    Public Property GroupName() As String
        Set(ByVal Value As String)
            mvarGroupName = Value
        End Set
        Get
            GroupName = mvarGroupName
        End Get
    End Property

    Private mvarPermissionType As String
    Public Property PermissionType() As String
        Set(ByVal Value As String)
            ' Input is lowercased before comparing, so letter case doesn't matter. Any other value
            ' leaves the stored type unchanged and raises no error: "DENY" is accepted, while
            ' "block" keeps the previous value, which stays Nothing until a valid value is first
            ' set.
            If LCase(Value) <> PERMISSION_ALLOW And LCase(Value) <> PERMISSION_DENY Then Exit Property
            ' Storing the lowercased form means the getter returns exactly "allow", "deny", or the
            ' unset default.
            mvarPermissionType = LCase(Value)
        End Set
        Get
            PermissionType = mvarPermissionType
        End Get
    End Property

End Class


<System.Runtime.InteropServices.ProgId("Dependency_NET.Dependency")> _
Public Class Dependency

    Private mvarFilename As String
    Private mvarDisplayName As String

    Public Property DisplayName() As String
        Set(ByVal Value As String)
            mvarDisplayName = Value
        End Set
        Get
            DisplayName = mvarDisplayName
        End Get
    End Property
    Public Property Filename() As String
        Set(ByVal Value As String)
            mvarFilename = Value
        End Set
        Get
            Filename = mvarFilename
        End Get
    End Property
End Class

''' <summary>
''' The server, database and logon fields are only stored values; this class never uses them to
''' connect.
''' </summary>
<System.Runtime.InteropServices.ProgId("CustomProcessor_NET.CustomProcessor")> _
Public Class CustomProcessor

    Private mvarFilename As String
    Private mvarDisplayName As String
    Private mvarCOMProgramID As String
    Private mvarReportID As String

    Private mvarServerName As String
    Private mvarDatabaseName As String
    Private mvarIntegratedLogon As Boolean

    Public Property COMProgramID() As String
        Set(ByVal Value As String)
            mvarCOMProgramID = Value
        End Set
        Get
            COMProgramID = mvarCOMProgramID
        End Get
    End Property

    Public Property DatabaseName() As String
        Set(ByVal Value As String)
            On Error Resume Next
            mvarDatabaseName = Value
        End Set
        Get
            On Error Resume Next
            DatabaseName = mvarDatabaseName
        End Get
    End Property
    ''' <summary>
    ''' Unless set, this is False, the Boolean default, so integrated logon is off.
    ''' </summary>
    Public Property IntegratedLogon() As Boolean
        Set(ByVal Value As Boolean)
            On Error Resume Next
            mvarIntegratedLogon = Value
        End Set
        Get
            On Error Resume Next
            IntegratedLogon = mvarIntegratedLogon
        End Get
    End Property
    Public Property ServerName() As String
        Set(ByVal Value As String)
            On Error Resume Next
            mvarServerName = Value
        End Set
        Get
            On Error Resume Next
            ServerName = mvarServerName
        End Get
    End Property


    Public Property DisplayName() As String
        Set(ByVal Value As String)
            mvarDisplayName = Value
        End Set
        Get
            DisplayName = mvarDisplayName
        End Get
    End Property
    Public Property Filename() As String
        Set(ByVal Value As String)
            mvarFilename = Value
        End Set
        Get
            Filename = mvarFilename
        End Get
    End Property


    Public Property ReportID() As String
        Set(ByVal Value As String)
            On Error Resume Next
            mvarReportID = Value
        End Set
        Get
            On Error Resume Next
            ReportID = mvarReportID
        End Get
    End Property

End Class
