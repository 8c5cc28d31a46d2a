' Wraps one registered OLAP server around an ADOMD.NET AdomdConnection. The constructor stores the
' server's identity and creates an unopened connection, an empty Databases collection and a
' session data service; Connect then opens the connection and reports each stage through
' ConnectionEvent. The server kind is inferred from a prefix or provider text in the network name,
' and reading IsOracle also records ORACLE as ServerType, so several connection members hand off
' to an _Oracle twin. IsConnected, the Databases getter and RefreshConnection all share the
' mvarConnection field and may replace it with a pooled or rebuilt connection, so a reference
' taken earlier from ActiveConnection can go stale. The tooltip is built lazily from these
' properties, in the language read from the main form.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports System.ComponentModel
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.Constants
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms

Public Class Server
    Inherits BaseOlapElement
    Implements ILocalization


    '**********************************************************************
    '   DESCRIPTION OF CLASS EVENTS
    '**********************************************************************
    Public Delegate Sub ConnectionHandler(ByVal MySender As Server, ByVal MyConnectionEnum As ConnectionEnum, ByRef MyData As Object)

    ''' <summary>
    ''' Raised synchronously through OnConnectionStatus. MyData is the AdomdConnection on Connected,
    ''' the ApplicationError on ConnectionFailed and DisconnectionFailed, and Nothing for
    ''' Connecting, Disconnected and ObjectDisposed.
    ''' </summary>
    Public Event ConnectionEvent As ConnectionHandler

    '**********************************************************************
    '   DESCRIPTION OF CLASS VARIABLES
    '**********************************************************************
    Private mvarDisplayName As String
    Private mvarDomainName As String
    Private mvarNetworkName As String
    Private mvarInstanceName As String
    ''' <summary>
    ''' Holds the last dsn passed to Connect. It is kept even when Open fails, and the rebuilds in
    ''' the Databases getter, the pool lookup and GetLargeLevelTreshold all read it.
    ''' </summary>
    Private mvarConnectionString As String
    Private mvarSessionID As String
    ''' <summary>
    ''' Zero means the threshold has not been read yet; GetLargeLevelTreshold fills this field on
    ''' first use and caches it.
    ''' </summary>
    Private mvarTreshold As Int32
    Private mvarRegistrationDate As DateTime
    Private mvarServerOrigin As OlapOriginTypeEnum
    ''' <summary>
    ''' When it is non-empty, ActiveConnectionString appends it to the connection text; the
    ''' constructor starts it as empty.
    ''' </summary>
    Private mvarPassWordstring As String
    Private mvarUserID As String
    ''' <summary>
    ''' Only OnConnectionDisposed sets this flag, and nothing in this class sets it back to False,
    ''' so a disposed connection leaves the object permanently in the disposed state.
    ''' </summary>
    Private mvarIsDisposed As Boolean
    Private mvarIsAvaliable As Boolean
    Private mvarClient As Client
    Private mvarDatabases As Databases
    ''' <summary>
    ''' Starts as MSOLAPServer_2000 and changes only through SetServerType or as a side effect of
    ''' reading IsOracle.
    ''' </summary>
    Private mvarServerType As OlapServerType
    Private mvarDataService As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Service
    Private mvarLastError As VirtualErrorInfoBase
    ''' <summary>
    ''' Because the field is declared WithEvents, each reassignment moves the Disposed handler to
    ''' the new connection object, so the disposed flag always tracks whichever connection the field
    ''' currently holds.
    ''' </summary>
    Private WithEvents mvarConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
    Private mvarDataSourceInfo As String = ""
    Private mvarDataBaseToConnect As String = ""
    Private mvarCubeToConnect As String = ""
    Private mvarDataSourceOracle As String = ""
    Private mvarPSWD As String = ""

    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    Private mvarCulture As CultureInfo

    ''' <summary>
    ''' Reads the collection already held in the field rather than going through the Databases
    ''' getter, so the check never triggers a reconnect or a reload.
    ''' </summary>
    Public Function IsCubeCashed(ByVal MyDatabaseName As String, ByVal MyCubeName As String) As Cube
        Return mvarDatabases.IsCubeCahed(MyDatabaseName, MyCubeName)
    End Function

    '**********************************************************************
    '   CONSTRUCTOR AND DESTRUCTOR
    '**********************************************************************
    Public Sub New(ByRef MyClient As Client, _
                   ByVal MyDisplayName As String, _
                   ByVal MyDomainName As String, _
                   ByVal MyNetworkName As String, _
                   ByVal MyInstanceName As String, _
                   ByVal MyRegistrationDate As System.DateTime, _
                   ByVal MySessionID As String, _
                   Optional ByVal MyServerOrigin As OlapOriginTypeEnum = OlapOriginTypeEnum.None, _
                   Optional ByVal UserID As String = "", _
                   Optional ByVal DBname As String = "", _
                   Optional ByVal Cname As String = "", _
                   Optional ByVal MydataSourceInfo As String = "")
        ' Databases and the data service receive Me, so all the identity fields must be set before
        ' they are created.
        mvarClient = MyClient
        mvarDisplayName = MyDisplayName
        mvarDomainName = MyDomainName
        mvarNetworkName = MyNetworkName
        ' The "(default)" instance is stored as empty, which keeps the instance suffix out of the
        ' error text that Connect builds.
        If MyInstanceName = "(default)" Then
            mvarInstanceName = ""
        Else
            mvarInstanceName = MyInstanceName
        End If
        mvarRegistrationDate = MyRegistrationDate
        mvarSessionID = MySessionID
        mvarPassWordstring = ""
        mvarServerOrigin = MyServerOrigin
        ' This is the default kind; IsOracle and SetServerType can overwrite it later.
        mvarServerType = OlapServerType.MSOLAPServer_2000
        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
        mvarDatabases = New Databases(Me)

        ' The service is tied to this session ID, and DataService and the pool lookup in
        ' RefreshConnection reach it later, but only while the object reports itself connected.
        mvarDataService = Session.Service.CreateInstance(mvarSessionID, Nothing, 60, Nothing)
        mvarUserID = UserID
        mvarDataBaseToConnect = DBname
        mvarCubeToConnect = Cname

        mvarDataSourceInfo = MydataSourceInfo

    End Sub

    '**********************************************************************
    '   DESCRIPTION OF SOFTWARE PROPERTIES
    '**********************************************************************
    Public Sub Connect(ByVal dsn As String, ByVal cubeName As String, ByRef errInfo As VirtualErrorInfoBase)
        ' errInfo is cleared first; LastError takes this call's result at the end, so an error
        ' from an earlier call never survives a successful one. A connection string the library
        ' refuses (ConnectTo=8.0 is no longer supported) throws before that, and LastError keeps
        ' the earlier attempt's error for the caller's message.
        errInfo = Nothing

        ' This check comes first because every other step would touch a connection that has
        ' already been disposed.
        If mvarIsDisposed Then
            'Ne mogu na disposed
            Me.OnConnectionStatus(ConnectionEnum.ObjectDisposed, Nothing)
            Exit Sub
        End If

        ' When a live connection already exists, the handlers get that connection again and the
        ' dsn passed to this call is ignored.
        If IsConnected Then
            'vec je konektovan
            Me.OnConnectionStatus(ConnectionEnum.Connected, mvarConnection)
            Exit Sub
        End If
        ' The string is stored before Open runs, so ConnectionString reports the attempted dsn
        ' even when the attempt fails.
        mvarConnectionString = dsn
        ' A Broken connection, or one in any other state that is not Closed, is closed first,
        ' because ConnectionString can only be changed on a closed connection.
        If mvarConnection.State <> ConnectionState.Closed Then
            mvarConnection.Close()
        End If

        ' set up the Connection object
        mvarConnection.ConnectionString = dsn
        Try

            ' Handlers always see Connecting before the Open attempt, followed by exactly one of
            ' Connected or ConnectionFailed.
            Me.OnConnectionStatus(ConnectionEnum.Connecting, Nothing)
            mvarConnection.Open()
            mvarConnectionString = dsn
            ' Open can return without throwing and still leave the connection unopened; that case
            ' gets its own error, code 1000.
            If mvarConnection.State = ConnectionState.Open Then
                mvarIsAvaliable = True
                Me.OnConnectionStatus(ConnectionEnum.Connected, mvarConnection)
                ' The property is read only for its side effects: the getter refreshes the state
                ' and, while the collection is empty, hands the newly opened connection to it
                ' through PostaviKonekciju.
                Dim mydbs As Databases = Me.Databases

            Else
                ' With display name SRV and instance OLAP, the message reads "Could not connect to
                ' the server 'SRV\OLAP'."; with the default instance, which is stored as empty, it
                ' reads 'SRV'.
                errInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, 1000, String.Format("Could not connect to the server '{0}{1}'.", mvarDisplayName, IIf(mvarInstanceName = "", "", String.Format("\{0}", mvarInstanceName))), Me.ModuleName, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                Me.OnConnectionStatus(ConnectionEnum.ConnectionFailed, errInfo)
            End If
        Catch comEx As System.Runtime.InteropServices.COMException
            errInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, comEx, Me.ModuleName)
            Me.OnConnectionStatus(ConnectionEnum.ConnectionFailed, errInfo)
        Catch connEx As Microsoft.AnalysisServices.AdomdClient.AdomdConnectionException
            errInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, connEx, Me.ModuleName)
            Me.OnConnectionStatus(ConnectionEnum.ConnectionFailed, errInfo)
        Catch adomdEx As Microsoft.AnalysisServices.AdomdClient.AdomdException
            errInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, adomdEx, Me.ModuleName)
            Me.OnConnectionStatus(ConnectionEnum.ConnectionFailed, errInfo)
        Catch ex As Exception
            errInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, ex, Me.ModuleName)
            Me.OnConnectionStatus(ConnectionEnum.ConnectionFailed, errInfo)
        End Try

        ' This line runs only after the Try block, so the disposed exit and the already-connected
        ' exit leave LastError unchanged.
        mvarLastError = errInfo
    End Sub




    Public Property DataSourceInfo() As String
        Get
            Return mvarDataSourceInfo
        End Get
        Set(ByVal Value As String)

            mvarDataSourceInfo = Value

        End Set
    End Property
    ''' <summary>
    ''' Any failure is reported only through the event; unlike Connect, this method never writes
    ''' LastError.
    ''' </summary>
    Public Sub Disconnect()
        Dim errinfo As VirtualErrorInfoBase
        Try
            If mvarIsDisposed Then
                Me.OnConnectionStatus(ConnectionEnum.ObjectDisposed, Nothing)
                Exit Sub
            End If

            ' Skipping Close on a connection that is already closed makes repeated calls harmless;
            ' Disconnected is raised each time.
            If mvarConnection.State <> ConnectionState.Closed Then
                mvarConnection.Close()
            End If

            Me.OnConnectionStatus(ConnectionEnum.Disconnected, Nothing)
        Catch ex As Exception
            errinfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, ex, Me.ModuleName)
            Me.OnConnectionStatus(ConnectionEnum.DisconnectionFailed, errinfo)
        End Try
    End Sub

    ''' <summary>
    ''' The connection fires this handler when it is disposed, and it is the only way the flag ever
    ''' becomes True.
    ''' </summary>
    Private Sub OnConnectionDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarConnection.Disposed
        mvarIsDisposed = True
    End Sub

    '**********************************************************************
    '   DESCRIPTION OF PROPERTIES
    '**********************************************************************
    Friend Property DataBaseToConnect() As String
        Get
            Return mvarDataBaseToConnect
        End Get
        Set(ByVal Value As String)

            mvarDataBaseToConnect = Value

        End Set
    End Property

    Friend Property CubeToConnect() As String
        Get
            Return mvarCubeToConnect
        End Get
        Set(ByVal Value As String)

            mvarCubeToConnect = Value

        End Set
    End Property

    Friend Property UserID() As String
        Get
            Return mvarUserID
        End Get
        Set(ByVal Value As String)

            mvarUserID = Value

        End Set
    End Property

    Friend Property PassWordstring() As String
        Get
            Return mvarPassWordstring
        End Get
        Set(ByVal Value As String)

            mvarPassWordstring = Value

        End Set
    End Property

    ''' <summary>
    ''' With UserID "u1" the result is "User ID=u1"; Sname appends this after a ";".
    ''' </summary>
    Friend ReadOnly Property UserIDstring() As String
        Get
            Return "User ID=" + mvarUserID
        End Get

    End Property


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Server
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property LastError() As VirtualErrorInfoBase
        Get
            Return mvarLastError
        End Get
    End Property

    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return mvarServerType
        End Get
    End Property

    ''' <summary>
    ''' This property reads the live connection state and is true only for Open, so it goes false as
    ''' soon as the connection closes or breaks.
    ''' </summary>
    Public ReadOnly Property IsAvaliable() As Boolean
        Get
            Dim retVal As Boolean = False
            If Not (mvarConnection Is Nothing) Then
                If mvarConnection.State = ConnectionState.Open Then
                    retVal = True
                End If
            End If
            Return retVal

        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarClient
        End Get
    End Property

    ''' <summary>
    ''' The prefix test ignores case: "host" becomes "ORACLE:host", while "oracle:host" is returned
    ''' unchanged. The three getters that follow apply the same rule with their own prefixes.
    ''' </summary>
    Public ReadOnly Property OracleNetworkName() As String
        Get
            If mvarNetworkName.ToUpper.StartsWith("ORACLE:") Then
                Return mvarNetworkName
            Else
                Return "ORACLE:" + mvarNetworkName
            End If

        End Get

    End Property

    Public ReadOnly Property MondrianNetworkName() As String
        Get
            If mvarNetworkName.ToUpper.StartsWith("MONDRIAN:") Then
                Return mvarNetworkName
            Else
                Return "MONDRIAN:" + mvarNetworkName
            End If

        End Get

    End Property


    Public ReadOnly Property EssbaseNetworkName() As String
        Get
            If mvarNetworkName.ToUpper.StartsWith("ESSBASE:") Then
                Return mvarNetworkName
            Else
                Return "ESSBASE:" + mvarNetworkName
            End If

        End Get

    End Property

    Public ReadOnly Property TM1CognosNetworkName() As String
        Get
            If mvarNetworkName.ToUpper.StartsWith("TM1COGNOS:") Then
                Return mvarNetworkName
            Else
                Return "TM1COGNOS:" + mvarNetworkName
            End If

        End Get

    End Property



    Public Property DataSourceOracle() As String
        Get
            Return mvarDataSourceOracle
        End Get
        Set(ByVal Value As String)

            mvarDataSourceOracle = Value

        End Set
    End Property
    Public Property Pswd() As String
        Get
            Return mvarPSWD
        End Get
        Set(ByVal Value As String)

            mvarPSWD = Value

        End Set
    End Property

    ''' <summary>
    ''' When the object is not Oracle, this getter first refreshes the connection, then returns the
    ''' cached collection. It loads or reconnects only when the collection is empty, or when Name is
    ''' empty.
    ''' </summary>
    Public ReadOnly Property Databases() As Databases
        Get
            ' Oracle servers are sent to the twin getter, which rebuilds the connection from the
            ' live connection's own string.
            If Me.IsOracle Then
                Return Databases_Oracle
            End If

            Dim DatabaseName As String = ""

            ' The collection is never returned as Nothing, even before any connection has been
            ' made.
            If mvarDatabases Is Nothing Then mvarDatabases = New Databases(Me)
            Me.RefreshConnection()
            ' While the server is disconnected, the caller gets whatever the collection already
            ' holds, which may be empty.
            If Not Me.IsConnected Then Return mvarDatabases

            ' A Name starting with "*" marks a root entry. On every read, a new "*" database with
            ' a single "*" cube is built and passed to Add, without reading any metadata from the
            ' server.
            If Me.Name.StartsWith("*") Then
                'root
                Dim db As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database(Me, "*")
                Dim cb As New Cube(db, "*")

                db.Cubes.Add(cb)
                mvarDatabases.Add(db)
                Return mvarDatabases
            End If

            ' An empty collection is the trigger for loading; once it has entries and Name is not
            ' empty, later reads return it without touching the connection.
            If mvarDatabases.Count = 0 Then
                mvarDatabases.PostaviKonekciju(mvarConnection)

                Try
                    ' A connection with no current Database is rebuilt from the string it was
                    ' connected with (an opened connection's own string has lost its password)
                    ' and reopened, and the new object is handed to PostaviKonekciju again. The
                    ' Catch block does the same rebuild, so an exception from its Open escapes
                    ' this getter.
                    If mvarConnection.Database Is Nothing Then
                        Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        Myconn.ConnectionString = mvarConnectionString
                        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        mvarConnection.ConnectionString = Myconn.ConnectionString

                        mvarConnection.Open()
                        mvarDatabases.PostaviKonekciju(mvarConnection)
                    End If


                Catch ex As Exception
                    Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    Myconn.ConnectionString = mvarConnectionString
                    mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    mvarConnection.ConnectionString = Myconn.ConnectionString

                    mvarConnection.Open()
                    mvarDatabases.PostaviKonekciju(mvarConnection)
                End Try

            ElseIf Name = "" Then

                ' With an empty Name, the connection is handed over again and checked for a
                ' missing Database on every read, even when the collection is already filled.
                mvarDatabases.PostaviKonekciju(mvarConnection)

                Try
                    If mvarConnection.Database Is Nothing Then
                        Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        Myconn.ConnectionString = mvarConnectionString
                        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        mvarConnection.ConnectionString = Myconn.ConnectionString

                        mvarConnection.Open()
                        mvarDatabases.PostaviKonekciju(mvarConnection)
                    End If


                Catch ex As Exception
                    Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    Myconn.ConnectionString = mvarConnectionString
                    mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    mvarConnection.ConnectionString = Myconn.ConnectionString

                    mvarConnection.Open()
                    mvarDatabases.PostaviKonekciju(mvarConnection)
                End Try


            End If


            Return mvarDatabases
        End Get
    End Property

    ''' <summary>
    ''' This mirrors the Databases getter step for step. The one difference is that the rebuilds
    ''' here copy the live connection's ConnectionString rather than the string stored by Connect.
    ''' </summary>
    Public ReadOnly Property Databases_Oracle() As Databases
        Get

            Dim DatabaseName As String = ""

            If mvarDatabases Is Nothing Then mvarDatabases = New Databases(Me)
            Me.RefreshConnection()
            If Not Me.IsConnected Then Return mvarDatabases

            If Me.Name.StartsWith("*") Then
                'root
                Dim db As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Database(Me, "*")
                Dim cb As New Cube(db, "*")

                db.Cubes.Add(cb)
                mvarDatabases.Add(db)
                Return mvarDatabases
            End If

            If mvarDatabases.Count = 0 Then
                mvarDatabases.PostaviKonekciju(mvarConnection)

                Try
                    If mvarConnection.Database Is Nothing Then
                        Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        ' Because an opened connection's own string has lost its password, this
                        ' rebuild keeps only what the live connection still reports.
                        Myconn.ConnectionString = mvarConnection.ConnectionString
                        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        mvarConnection.ConnectionString = Myconn.ConnectionString

                        mvarConnection.Open()
                        mvarDatabases.PostaviKonekciju(mvarConnection)
                    End If


                Catch ex As Exception
                    Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    Myconn.ConnectionString = mvarConnection.ConnectionString
                    mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    mvarConnection.ConnectionString = Myconn.ConnectionString

                    mvarConnection.Open()
                    mvarDatabases.PostaviKonekciju(mvarConnection)
                End Try

            ElseIf Name = "" Then

                mvarDatabases.PostaviKonekciju(mvarConnection)

                Try
                    If mvarConnection.Database Is Nothing Then
                        Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        Myconn.ConnectionString = mvarConnection.ConnectionString
                        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                        mvarConnection.ConnectionString = Myconn.ConnectionString

                        mvarConnection.Open()
                        mvarDatabases.PostaviKonekciju(mvarConnection)
                    End If


                Catch ex As Exception
                    Dim Myconn As New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    Myconn.ConnectionString = mvarConnection.ConnectionString
                    mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    mvarConnection.ConnectionString = Myconn.ConnectionString

                    mvarConnection.Open()
                    mvarDatabases.PostaviKonekciju(mvarConnection)
                End Try


            End If
            Return mvarDatabases
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the object is disposed or not connected. Reading IsConnected may first
    ''' swap mvarConnection for a pooled connection, so callers should read this property again
    ''' instead of keeping the result.
    ''' </summary>
    Public ReadOnly Property ActiveConnection() As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
        Get
            If Me.IsOracle = True Then
                Return ActiveConnection_Oracle
            End If
            If mvarIsDisposed Then Return Nothing

            If Not mvarConnection Is Nothing AndAlso Me.IsConnected Then
                Return mvarConnection
            Else
                Return Nothing
            End If
        End Get

    End Property

    Private ReadOnly Property ActiveConnection_Oracle() As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
        Get
            If mvarIsDisposed Then Return Nothing

            If Not mvarConnection Is Nothing AndAlso Me.IsConnected Then
                Return mvarConnection
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Falls back to the string stored by Connect when the live connection has none.
    ''' mvarPassWordstring is appended after a ";", and only if the text is not already
    ''' contained. When not connected, the result is the literal "(not connected)", never an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property ActiveConnectionString() As String
        Get
            Dim MyConnstr As String
            If Me.IsOracle = True Then
                Return ActiveConnectionString_Oracle
            End If
            If Me.IsConnected Then
                MyConnstr = mvarConnection.ConnectionString
                If MyConnstr Is Nothing Then MyConnstr = mvarConnectionString
                If mvarPassWordstring <> "" AndAlso Not MyConnstr.Contains(mvarPassWordstring) Then
                    MyConnstr = MyConnstr.TrimEnd(";"c) + ";" + mvarPassWordstring
                    Return MyConnstr
                Else
                    Return MyConnstr
                End If
            Else
                Return "(not connected)"
            End If


        End Get
    End Property
    ''' <summary>
    ''' Same logic as ActiveConnectionString without the Oracle check. For example, a live string
    ''' "Data Source=s;" with password string "Password=p" gives "Data Source=s;Password=p".
    ''' </summary>
    Public ReadOnly Property ActiveConnectionString_Oracle() As String
        Get
            Dim MyConnstr As String
            If Me.IsConnected Then
                MyConnstr = mvarConnection.ConnectionString
                If MyConnstr Is Nothing Then MyConnstr = mvarConnectionString
                If mvarPassWordstring <> "" AndAlso Not MyConnstr.Contains(mvarPassWordstring) Then
                    MyConnstr = MyConnstr.TrimEnd(";"c) + ";" + mvarPassWordstring
                    Return MyConnstr
                Else
                    Return MyConnstr
                End If

            Else
                Return "(not connected)"
            End If


        End Get
    End Property

    ''' <summary>
    ''' A connection counts as connected when it exists and is neither Broken nor Closed, so
    ''' Connecting, Executing and Fetching all count as connected.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If Me.IsOracle = True Then
                Return IsConnected_Oracle
            End If
            If Not mvarIsDisposed Then
                Dim result As Boolean = Me.IsServerConnected(mvarConnection)
                If result Then Return True
                If Me.IsAvaliable Then
                    RefreshConnection()
                    result = Me.IsServerConnected(mvarConnection)
                    If result Then Return True
                End If
            End If
            ' A root entry named "*" reports connected whatever its connection state, even after
            ' the object has been disposed; this is what lets the Databases getter reach its root
            ' branch.
            If Me.Name = "*" Then Return True
            Return False
        End Get
    End Property


    Public ReadOnly Property IsConnected_Oracle() As Boolean
        Get

            If Not mvarIsDisposed Then
                Dim result As Boolean = Me.IsServerConnected(mvarConnection)
                If result Then Return True
                If Me.IsAvaliable Then
                    RefreshConnection()
                    result = Me.IsServerConnected(mvarConnection)
                    If result Then Return True
                End If
            End If
            If Me.Name = "*" Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' This is the raw dsn last passed to Connect, without the password string that
    ''' ActiveConnectionString may append.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Return mvarConnectionString
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return mvarDisplayName
        End Get
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            Return mvarDomainName
        End Get
    End Property

    Public ReadOnly Property InstanceName() As String
        Get
            Return mvarInstanceName
        End Get
    End Property

    ''' <summary>
    ''' Returns 100 while disconnected. Once connected, the value is read from the connection string
    ''' a single time and then cached.
    ''' </summary>
    Public ReadOnly Property LargeLevelTreshold() As Int32
        Get
            If Me.IsConnected Then
                Return Me.GetLargeLevelTreshold
            Else
                Return 100
            End If
        End Get
    End Property

    ''' <summary>
    ''' The test is case-insensitive: "Essbase:srv" matches on the prefix, and
    ''' "...;Provider=Essbase;..." matches on the provider text anywhere in the name.
    ''' </summary>
    Public ReadOnly Property IsEssbase() As Boolean
        Get

            If mvarNetworkName.ToLower.StartsWith("essbase:") Then
                Return True
            ElseIf mvarNetworkName.ToLower.Contains("provider=essbase") Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Matches the "tm1cognos:" prefix or the provider text "provider=tm1olap", in either case.
    ''' </summary>
    Public ReadOnly Property IsTM1Cognos() As Boolean
        Get

            If mvarNetworkName.ToLower.StartsWith("tm1cognos:") Then
                Return True
            ElseIf mvarNetworkName.ToLower.Contains("provider=tm1olap") Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property


    Public ReadOnly Property IsMondrian() As Boolean
        Get

            If mvarNetworkName.ToLower.StartsWith("mondrian:") Then
                Return True
            ElseIf mvarNetworkName.ToLower.Contains("provider=mondrian") Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' This getter has a side effect: a true result also sets ServerType to ORACLE, so ServerType
    ''' can read as the default until something has checked IsOracle.
    ''' </summary>
    Public ReadOnly Property IsOracle() As Boolean
        Get
            If mvarNetworkName.ToUpper.StartsWith("ORACLE:") Then
                mvarServerType = OlapServerType.ORACLE
                Return True
            ElseIf mvarNetworkName.ToUpper.Contains("M4OXmlaWebService".ToUpper) Then
                mvarServerType = OlapServerType.ORACLE
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Depends only on ServerType. IsMondrian does not set that value, so IsXMLA is true only after
    ''' SetServerType has been called with MONDRIAN.
    ''' </summary>
    Public ReadOnly Property IsXMLA() As Boolean
        Get
            If Me.ServerType = OlapServerType.MONDRIAN Then
                Return True

            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Strips the kind prefix by its length: 7 characters for "ORACLE:", 8 for "ESSBASE:", 10 for
    ''' "TM1COGNOS:" and 9 for "MONDRIAN:". For example, "ESSBASE:srv1" becomes "srv1".
    ''' </summary>
    Public ReadOnly Property NetworkName() As String
        Get
            If Me.IsOracle Then

                ' The kinds are tested in order, Oracle first. A name that was recognised only
                ' through provider text has no prefix, so it falls through and is returned whole.
                If mvarNetworkName.ToUpper.StartsWith("ORACLE:") Then
                    If mvarPassWordstring <> "" Then
                        Return mvarNetworkName.Substring(7)

                    Else
                        Return mvarNetworkName.Substring(7)
                    End If
                End If

            ElseIf Me.IsEssbase Then
                If mvarNetworkName.ToUpper.StartsWith("ESSBASE:") Then
                    If mvarPassWordstring <> "" Then
                        Return mvarNetworkName.Substring(8)

                    Else
                        Return mvarNetworkName.Substring(8)
                    End If
                End If
            ElseIf Me.IsTM1Cognos Then
                If mvarNetworkName.ToUpper.StartsWith("TM1COGNOS:") Then
                    If mvarPassWordstring <> "" Then
                        Return mvarNetworkName.Substring(10)

                    Else
                        Return mvarNetworkName.Substring(10)
                    End If
                End If
            ElseIf Me.IsMondrian Then
                If mvarNetworkName.ToUpper.StartsWith("MONDRIAN:") Then
                    If mvarPassWordstring <> "" Then
                        Return mvarNetworkName.Substring(9)

                    Else
                        Return mvarNetworkName.Substring(9)
                    End If
                End If

            End If
            ' Names without a recognised prefix are returned exactly as they were registered.
            Return mvarNetworkName

        End Get
    End Property

    ''' <summary>
    ''' Like NetworkName, but appends the user part: "MONDRIAN:srv1" with UserID "u1" gives
    ''' "srv1;User ID=u1".
    ''' </summary>
    Public ReadOnly Property Sname() As String
        Get

            If Me.IsOracle Then

                If mvarNetworkName.ToUpper.StartsWith("ORACLE:") Then
                    Return mvarNetworkName.Substring(7) + ";" + Me.UserIDstring
                End If

            ElseIf Me.IsEssbase Then
                If mvarNetworkName.ToUpper.StartsWith("ESSBASE:") Then
                    Return mvarNetworkName.Substring(8) + ";" + Me.UserIDstring
                End If
            ElseIf Me.IsTM1Cognos Then
                If mvarNetworkName.ToUpper.StartsWith("TM1COGNOS:") Then
                    Return mvarNetworkName.Substring(10) + ";" + Me.UserIDstring
                End If
            ElseIf Me.IsMondrian Then
                If mvarNetworkName.ToUpper.StartsWith("MONDRIAN:") Then
                    Return mvarNetworkName.Substring(9) + ";" + Me.UserIDstring
                End If
            End If
            ' An unprefixed name is returned without any user part.
            Return mvarNetworkName

        End Get
    End Property

    Public ReadOnly Property RegistrationDate() As System.DateTime
        Get
            Return mvarRegistrationDate
        End Get
    End Property

    Public ReadOnly Property SessionID() As String
        Get
            Return mvarSessionID
        End Get
    End Property

    ''' <summary>
    ''' This is the ADOMD client version reported by the connection; the tooltip shows it under its
    ''' server-version label.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get
            If Me.IsConnected Then
                Return mvarConnection.ClientVersion
            Else
                Return "(not connected)"
            End If
        End Get
    End Property

    Public ReadOnly Property ServerOrigin() As OlapOriginTypeEnum
        Get
            Return mvarServerOrigin
        End Get
    End Property

    ''' <summary>
    ''' The service exists from construction onward, but it is exposed only while IsConnected is
    ''' true; RefreshConnection depends on this gate.
    ''' </summary>
    Public ReadOnly Property DataService() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Service
        Get
            If Me.IsOracle Then
                Return DataService_Oracle
            End If

            If Me.IsConnected Then
                Return mvarDataService
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private ReadOnly Property DataService_Oracle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Service
        Get

            If Me.IsConnected Then
                Return mvarDataService
            Else
                Return Nothing
            End If
        End Get
    End Property


    '**********************************************************************
    '   DESCRIPTION OF SOFTWARE PRIVATE METHODS
    '**********************************************************************
    Private Function GetLargeLevelTreshold() As Int32
        ' A value of 0 means the threshold has not been read yet. If the connection string itself
        ' sets the threshold to 0, the string is parsed again on every call.
        If Not mvarTreshold = 0 Then
            Return mvarTreshold
        End If

        Dim hs As Hashtable
        Dim myConnProp As Hashtable
        Dim de As DictionaryEntry
        Dim s As String

        ' Parses the stored dsn from Connect, not the live connection's string. The default
        ' applies whenever the key is missing.
        myConnProp = Session.ConnectStringBuilder.ParseConnectionString(Me.ConnectionString)
        mvarTreshold = Globals.DEFAULT_LARGE_LEVEL_TRESHOLD
        hs = New Hashtable(5)

        For Each de In myConnProp
            s = de.Key.ToString
            s = UCase(s)
            Dim ls As String = UCase(Globals.LARGE_LEVEL_TRESHOLD)
            ' The key is compared without regard to case, so a key written in any case in the
            ' connection string still matches.
            If s = ls Then
                ' The value is converted with CType, so a non-numeric value throws an
                ' InvalidCastException here, and the exception propagates to LargeLevelTreshold.
                mvarTreshold = CType(de.Value, Int32)
                Exit For
            End If

        Next
        Return mvarTreshold
    End Function

    ''' <summary>
    ''' Every status change in Connect and Disconnect goes through this method, so handlers run on
    ''' the calling thread before that method continues.
    ''' </summary>
    Private Sub OnConnectionStatus(ByVal MyConnectionEnum As ConnectionEnum, ByRef MyData As Object)
        RaiseEvent ConnectionEvent(Me, MyConnectionEnum, MyData)
    End Sub

    ''' <summary>
    ''' Tries to replace a closed, broken or missing connection with one from the session pool.
    ''' Every exception is swallowed, so callers must check IsConnected afterwards.
    ''' </summary>
    Private Sub RefreshConnection()
        Try

            If Me.IsOracle = True Then
                RefreshConnection_Oracle()
                Exit Sub

            End If
            'proveri da li je konektovan
            If Not Me.IsServerConnected(mvarConnection) Then


                Dim MyService As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection
                Dim errInfo As VirtualErrorInfoBase
                ' DataService is itself gated on IsConnected, so this exits early whenever
                ' IsConnected reports false for the current connection.
                If Me.DataService Is Nothing Then
                    Exit Sub
                End If

                errInfo = Nothing

                MyService = Nothing
                ' The pool is asked for a connection matching the stored session ID and dsn, with
                ' a lifetime of 300 minutes.
                If Not Me.DataService.ConnectionPool Is Nothing Then
                    MyService = GetOlapConnection(300, errInfo)
                End If
                If Not MyService Is Nothing Then
                    ' The pooled connection replaces the field, which also moves the Disposed
                    ' handler to it; a closed pooled connection is reopened.
                    mvarConnection = MyService.OlapConnection
                    If Not mvarConnection Is Nothing Then
                        If mvarConnection.State = ConnectionState.Closed Then
                            mvarConnection.Open()
                        End If
                    Else
                        ' A pool entry that carries no connection leaves a fresh, unopened
                        ' AdomdConnection behind, so later checks see a Closed connection instead
                        ' of Nothing.
                        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    End If

                End If

            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' A step-for-step copy of RefreshConnection without the Oracle check, used once IsOracle is
    ''' already known to be true.
    ''' </summary>
    Private Sub RefreshConnection_Oracle()

        Try

            'proveri da li je konektovan
            If Not Me.IsServerConnected(mvarConnection) Then


                Dim MyService As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection
                Dim errInfo As VirtualErrorInfoBase
                If Me.DataService Is Nothing Then
                    Exit Sub
                End If

                errInfo = Nothing

                MyService = Nothing
                If Not Me.DataService.ConnectionPool Is Nothing Then
                    MyService = GetOlapConnection(300, errInfo)
                End If
                If Not MyService Is Nothing Then
                    mvarConnection = MyService.OlapConnection
                    If Not mvarConnection Is Nothing Then
                        If mvarConnection.State = ConnectionState.Closed Then
                            mvarConnection.Open()
                        End If
                    Else
                        mvarConnection = New Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                    End If

                End If

            End If

        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' This test treats a connection as live unless it is Nothing, Broken or Closed; IsConnected
    ''' and RefreshConnection both rely on it.
    ''' </summary>
    Public Overloads Function IsServerConnected(ByRef MyConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection) As Boolean
        If Me.IsOracle Then
            Return IsServerConnected_Oracle(MyConnection)
        End If
        Return Not MyConnection Is Nothing AndAlso _
            MyConnection.State <> ConnectionState.Broken AndAlso _
            MyConnection.State <> ConnectionState.Closed
    End Function

    Private Overloads Function IsServerConnected_Oracle(ByRef MyConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection) As Boolean
        Return Not MyConnection Is Nothing AndAlso _
            MyConnection.State <> ConnectionState.Broken AndAlso _
            MyConnection.State <> ConnectionState.Closed
    End Function

    Friend Overloads Sub SetServerType(ByVal MyServerType As OlapServerType)
        mvarServerType = MyServerType
    End Sub

    ''' <summary>
    ''' Returns Nothing on failure. A pool exception is turned into a code 1000 error in
    ''' MyErrorInfo; if DataService is Nothing, the resulting exception is caught and reported the
    ''' same way.
    ''' </summary>
    Friend Overloads Function GetOlapConnection(ByVal MySessionID As String, ByVal MyConnectionString As String, ByVal LifetimeInMinutes As Integer, ByRef MyErrorInfo As VirtualErrorInfoBase) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection
        If Me.IsOracle Then
            Return GetOlapConnection_Oracle(MySessionID, MyConnectionString, LifetimeInMinutes, MyErrorInfo)
        End If

        Dim MyService As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection = Nothing
        Try
            ' The False argument is passed to the pool for every lookup in this class.
            MyService = Me.DataService.ConnectionPool.GetConnection(MySessionID, MyConnectionString, False, LifetimeInMinutes, MyErrorInfo)
        Catch ex As Exception
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
        End Try

        Return MyService
    End Function

    Friend Overloads Function GetOlapConnection_Oracle(ByVal MySessionID As String, ByVal MyConnectionString As String, ByVal LifetimeInMinutes As Integer, ByRef MyErrorInfo As VirtualErrorInfoBase) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection

        Dim MyService As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection = Nothing
        Try
            MyService = Me.DataService.ConnectionPool.GetConnection(MySessionID, MyConnectionString, False, LifetimeInMinutes, MyErrorInfo)
        Catch ex As Exception
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
        End Try

        Return MyService
    End Function



    ''' <summary>
    ''' Uses the stored session ID and dsn, so it only makes sense after Connect has stored a
    ''' string.
    ''' </summary>
    Private Overloads Function GetOlapConnection(ByVal LifetimeInMinutes As Integer, ByRef MyErrorInfo As VirtualErrorInfoBase) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection
        Dim MyService As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection = Nothing
        Try
            MyService = Me.DataService.ConnectionPool.GetConnection(mvarSessionID, mvarConnectionString, False, LifetimeInMinutes, MyErrorInfo)
        Catch ex As Exception
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
        End Try

        Return MyService
    End Function


    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization

    End Sub

    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)

            ' The culture is rebuilt only when the language actually changes, so setting the
            ' current value again does nothing.
            If Not mvarSelectedLanguage = Value Then
                mvarSelectedLanguage = Value
                ' On the first change, mvarCulture is given a value so that a language outside the
                ' five cases below never leaves it as Nothing.
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                ' A language outside these cases keeps the previous culture.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")

                    Case LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")

                    Case LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")

                    Case LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")

                    Case LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")

                End Select

            End If


        End Set
    End Property


    ''' <summary>
    ''' The text is cached in mvarShortTooltip, and this getter clears it only when the main form's
    ''' language differs from SelectedLanguage; connection changes alone do not rebuild it.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                ' The form is found by the name "FormMain" and its SelectedLanguage is read by
                ' reflection. A missing form or property, or a value that cannot be cast, lands in
                ' the empty Catch, and the cached text is kept.
                Dim mainform As Form = Application.OpenForms.Item("FormMain")
                Dim pi As PropertyInfo = mainform.GetType().GetProperty("SelectedLanguage")
                Dim MyLanguageObj As Object = pi.GetValue(mainform, Nothing)
                Dim MyLanguage As LanguageEnum = CType(MyLanguageObj, LanguageEnum)
                ' The resource Culture is switched before the cache is cleared, so the rebuild
                ' below picks up the labels in the new language.
                If Not MyLanguage = Me.SelectedLanguage Then
                    Me.SelectedLanguage = MyLanguage
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception

            End Try

            ' An empty cache means either the first read or a language switch; otherwise the
            ' stored text is returned unchanged.
            If mvarShortTooltip.Equals(String.Empty) Then
                ' The NetworkName getter has already stripped the kind prefix, and ClearServerName
                ' removes any remaining "ORACLE:" or "DATA SOURCE=" text.
                Dim servername As String = ClearServerName(Me.NetworkName)
                If IsOracle Then
                    mvarShortTooltip = "Oracle" & vbCrLf
                Else
                    mvarShortTooltip = "Microsoft" & vbCrLf
                End If

                mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME + ": " + servername + vbCrLf

                If Me.IsConnected Then
                    ' Reading Databases here can refresh the connection and load databases as a
                    ' side effect. The value shown is the collection's count, under the database
                    ' label.
                    mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00001_DATABASE_NAME + ": " + Me.Databases.Count.ToString + vbCrLf
                    mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00001_SERVER_VERSION + ": " + Me.Version + vbCrLf
                    mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00001_PROVIDER_VERSION + ": " & mvarConnection.ProviderVersion
                    mvarShortTooltip += vbCrLf
                    mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00001_CONECTED + vbCrLf
                Else
                    mvarShortTooltip += vbCrLf
                    mvarShortTooltip += My.Resources.CubePlayerLocalization.Z00001_NOT_CONNECTED + vbCrLf
                End If
            End If

            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Replace removes every occurrence without regard to case: "Data Source=srv1;Catalog=c"
    ''' becomes "srv1;Catalog=c".
    ''' </summary>
    Private Function ClearServerName(ByVal myservername As String) As String
        If myservername.ToUpper.StartsWith("ORACLE:") Then
            myservername = Replace(myservername, "ORACLE:", "", , , CompareMethod.Text)
        End If
        If myservername.ToUpper.Contains("DATA SOURCE=") Then
            myservername = Replace(myservername, "DATA SOURCE=", "", , , CompareMethod.Text)
        End If

        Return myservername
    End Function


    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip.Equals(String.Empty) Then

            End If

            Return mvarLongTooltip
        End Get
    End Property
End Class
