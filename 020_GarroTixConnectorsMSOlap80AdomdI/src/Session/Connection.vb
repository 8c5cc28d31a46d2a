Imports System.Threading
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Namespace Session

    ''' <summary>
    ''' One pooled ADOMD.NET connection of the ConnectionPool. It keeps its connection string, an
    ''' ID the pool finds it by, whether a command may take it, and its lifetime: when that runs
    ''' out it raises ConnectionExpired (when events are on), and SetAlive starts the lifetime anew.
    ''' A lifetime of -1 never runs out.
    ''' </summary>
    Friend Class Connection

        Public Delegate Sub ConnectionExpiredEventHandler(ByVal ConnectionID As String)
        Public Event ConnectionExpired As ConnectionExpiredEventHandler

        Private ReadOnly mvarConnectionID As String = Guid.NewGuid().ToString()
        Private ReadOnly mvarSessionID As String
        Private ReadOnly mvarConnectionString As String
        Private ReadOnly mvarFireEvents As Boolean
        Private ReadOnly mvarLifetimeInSeconds As Integer
        Private mvarOlapConnection As AdomdConnection
        Private mvarLastError As VirtualErrorInfoBase
        Private mvarTimer As Timer
        Private mvarIsAvailable As Boolean

        Public Sub New(ByVal SessionID As String, ByVal ConnectionString As String, ByVal FireEvents As Boolean, ByVal LifetimeInSeconds As Integer)
            mvarSessionID = SessionID
            mvarConnectionString = If(ConnectionString, "")
            mvarFireEvents = FireEvents
            mvarLifetimeInSeconds = LifetimeInSeconds
            mvarOlapConnection = New AdomdConnection()
        End Sub

        Public ReadOnly Property ConnectionID() As String
            Get
                Return mvarConnectionID
            End Get
        End Property

        Public ReadOnly Property ConnectionString() As String
            Get
                Return mvarConnectionString
            End Get
        End Property

        Public ReadOnly Property OlapConnection() As AdomdConnection
            Get
                Return mvarOlapConnection
            End Get
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return mvarOlapConnection.State
            End Get
        End Property

        Public Property IsAvailable() As Boolean
            Get
                Return mvarIsAvailable
            End Get
            Set(ByVal Value As Boolean)
                mvarIsAvailable = Value
            End Set
        End Property

        Public ReadOnly Property LastError() As VirtualErrorInfoBase
            Get
                Return mvarLastError
            End Get
        End Property

        ''' <summary>
        ''' Opens the connection with its own connection string, or with MyConnectionString when
        ''' that is not empty. A non-empty MySessionID rejoins that server session. On failure the
        ''' error is kept in LastError, handed back in ErrorInfo, and the result is False.
        ''' </summary>
        Public Function Open(ByVal MyConnectionString As String, ByVal MySessionID As String, Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing) As Boolean
            mvarLastError = Nothing
            Try
                If mvarOlapConnection.State <> ConnectionState.Closed Then mvarOlapConnection.Close(False)
                mvarOlapConnection.ConnectionString = If(String.IsNullOrEmpty(MyConnectionString), mvarConnectionString, MyConnectionString)
                If Not String.IsNullOrEmpty(MySessionID) Then mvarOlapConnection.SessionID = MySessionID
                mvarOlapConnection.Open()
                SetAlive()
                Return True
            Catch ex As Exception
                mvarLastError = New ApplicationError(ErrorTypeEnum.Connecting, ErrorSeverityEnum.Err, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection", ex.Source)
                ErrorInfo = mvarLastError
                Return False
            End Try
        End Function

        Public Sub Close()
            StopTimer()
            mvarOlapConnection.Close()
        End Sub

        ''' <summary>
        ''' Starts the lifetime again from now.
        ''' </summary>
        Public Sub SetAlive()
            StopTimer()
            If mvarLifetimeInSeconds > 0 Then
                mvarTimer = New Timer(AddressOf OnLifetimeEnd, Nothing, mvarLifetimeInSeconds * 1000L, Timeout.Infinite)
            End If
        End Sub

        Private Sub StopTimer()
            If mvarTimer IsNot Nothing Then
                mvarTimer.Dispose()
                mvarTimer = Nothing
            End If
        End Sub

        Private Sub OnLifetimeEnd(ByVal state As Object)
            If mvarFireEvents Then RaiseEvent ConnectionExpired(mvarConnectionID)
        End Sub

    End Class

End Namespace
