' Keeps one process-wide pool of Connection objects so that a request whose connection string is
' equivalent to a pooled one reuses that connection and its session instead of opening a new one.
' CreateInstance hands out the single ConnectionPool. AddConnections opens connections ahead of
' time. GetConnection tries the first pooled connection that IsEquivalentConnection accepts,
' reopens it with its current SessionID, and otherwise opens and adds a new one.
' ConnectionExpiredHandler, attached to every connection the pool adds, drops expired connections
' while the pool is larger than MIN_POOL_SIZE; it and GetConnection share the one
' SynchronizingObject lock. Connections stores the entries and keeps ConnectionIDs unique.
Imports System.Threading
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.ConnectStringBuilder

Namespace Session

    Friend Class ConnectionPool

        ''' <summary>
        ''' Lifetimes are in seconds, and -1 means no expiry; AddConnections and GetConnection raise
        ''' any lower value to -1, so -5 behaves as infinite while 0 is passed on unchanged.
        ''' </summary>
        Public Const DEFAULT_CONNECTION_LIFETIME_IN_SECONDS As Integer = 5 * 60
        Public Const INFINITE_CONNECTION_LIFETIME_IN_SECONDS As Integer = -1

        ''' <summary>
        ''' The expiry handler stops removing at MIN_POOL_SIZE connections, and both ways of adding
        ''' connections refuse to grow the pool past MAX_POOL_SIZE.
        ''' </summary>
        Friend Const MIN_POOL_SIZE As Integer = 5
        Friend Const MAX_POOL_SIZE As Integer = 1000

        Friend Const DEFAULT_POOL_SIZE As Integer = 3

        ''ERROR HANDLING

        Private Shared ERROR_CODE_POOL_UNDEFINED As Integer = 1
        ''' <summary>
        ''' Code and text pairs passed to ApplicationError by GetConnection: 1 for an unexpected
        ''' exception, 2 when the pool is full, 3 when the lock isn't acquired within 250 ms.
        ''' </summary>
        Private Shared ERROR_CODE_POOL_NO_FREE_CONNECTION As Integer = 2
        Private Shared ERROR_CODE_POOL_THREAD_TIMEOUT As Integer = 3

        Private Shared ERROR_DESCRIPTION_POOL_UNDEFINED As String = "Unspecified error"
        Private Shared ERROR_DESCRIPTION_POOL_NO_FREE_CONNECTION As String = "All connections in the pool are currently busy"
        Private Shared ERROR_DESCRIPTION_POOL_THREAD_TIMEOUT As String = "Timeout expired. Current thread did not acquire requested lock within the specified time."


        ''' <summary>
        ''' Holds every pooled connection, whether free or handed out, so PoolSize counts both.
        ''' </summary>
        Private mvarConnections As New Connections

        ' ********************************************************
        ' NAME		: PoolSize
        ' ********************************************************
        Public ReadOnly Property PoolSize() As Integer
            Get
                Return mvarConnections.Count
            End Get
        End Property


        ''' <summary>
        ''' Set once by CreateInstance; because it is Friend Shared, other code in the assembly can
        ''' also read or replace it directly.
        ''' </summary>
        Friend Shared mvarConnectionPool As ConnectionPool


        ' ***************************************************
        ' NAME		:  CreateInstance
        ' PURPOSE	:  Returns singleton instance of Pool object
        ' INPUT	    :	none
        ' RETURNS	:	ConnectionPool
        ' NOTES		:  none
        ' ***************************************************
        Public Shared Function CreateInstance() As ConnectionPool

            ' Locking on the type object keeps two threads making the first call at the same
            ' moment from both constructing a pool; later calls only return the stored instance.
            SyncLock GetType(ConnectionPool)
                If mvarConnectionPool Is Nothing Then
                    mvarConnectionPool = New ConnectionPool

                End If
            End SyncLock

            Return mvarConnectionPool

        End Function

        ' ***************************************************
        ' NAME		:  Constructor
        ' PURPOSE	:  Prevents instantiation of Pool object
        ' INPUT	    :	none
        ' RETURNS	:	none
        ' NOTES		:  none
        ' ***************************************************
        Private Sub New()
            MyBase.New()

        End Sub
        ' ********************************************************
        ' NAME: AddConnections
        ' PURPOSE: ADOMD.NET connections are created and added to the pool
        ' IN: SessionID, ConnectionString, ConnectionCount, FireEvents, LifetimeInSeconds
        ' OUT: Number of connections added to the pool
        ' ********************************************************
        Friend Function AddConnections(ByVal SessionID As String, ByVal ConnectionString As String, ByVal ConnectionCount As Integer, ByVal FireEvents As Boolean, ByVal LifetimeInSeconds As Integer) As Integer
            Dim mvarConnection As Connection
            Dim ConnectionCounter As Integer

            ' first, check if specified lifetime is valid; if not, then treat it as infinite
            If LifetimeInSeconds < INFINITE_CONNECTION_LIFETIME_IN_SECONDS Then LifetimeInSeconds = INFINITE_CONNECTION_LIFETIME_IN_SECONDS
            ConnectionCounter = 0

            ' A ConnectionCount of zero or less adds nothing and returns 0.
            If ConnectionCount > 0 Then

                ' Each pass creates at most one connection, and the loop ends once PoolSize
                ' reaches MAX_POOL_SIZE; for example, with 998 pooled and ConnectionCount 5, at
                ' most 2 are added.
                For i = 1 To ConnectionCount

                    ' prova: Maksimalni broj konekcija dozvoljenih u poolu
                    If PoolSize < MAX_POOL_SIZE Then

                        mvarConnection = New Connection(SessionID, ConnectionString, FireEvents, LifetimeInSeconds)
                        AddHandler mvarConnection.ConnectionExpired, New Connection.ConnectionExpiredEventHandler(AddressOf ConnectionExpiredHandler)

                        ' A connection whose ConnectionString property is empty is neither opened
                        ' nor pooled, and it isn't counted.
                        If mvarConnection.ConnectionString.Length > 0 Then
                            Try
                                ' If Open throws, the Catch drops this connection uncounted and
                                ' the loop moves on; only connections that opened are marked
                                ' available, added and counted.
                                mvarConnection.Open("", "")

                                mvarConnection.IsAvailable = True
                                mvarConnections.Add(mvarConnection)

                                ConnectionCounter = ConnectionCounter + 1
                            Catch ex As Exception
                                ' nista: connections sa nevalidnim connection stringom ne ulaze u pool
                            End Try
                        End If

                    Else
                        Exit For

                    End If

                Next i

            End If

            ' Counts only connections that opened and were added, so the result can be below
            ' ConnectionCount.
            AddConnections = ConnectionCounter

        End Function


        ' ********************************************************
        ' NAME	: GetConnection
        ' PURPOSE	: Fetches a connection
        ' IN	: SessionID
        ' OUT	: Connection
        ' ********************************************************
        Friend Function GetConnection(ByVal SessionID As String, ByVal ConnectionString As String, ByVal FireEvents As Boolean, ByVal LifetimeInSeconds As Integer, ByRef ErrorInfo As VirtualErrorInfoBase) As Connection
            Dim mvarConnection As Connection

            If LifetimeInSeconds < INFINITE_CONNECTION_LIFETIME_IN_SECONDS Then LifetimeInSeconds = INFINITE_CONNECTION_LIFETIME_IN_SECONDS

            ' ErrorInfo is ByRef and starts as Nothing; the block after the search creates a new
            ' connection only while it is still Nothing.
            ErrorInfo = Nothing
            mvarConnection = Nothing

            ' The same lock object that ConnectionExpiredHandler takes, so expiry cannot remove a
            ' connection while this method is scanning or reopening it.
            Dim objSync = SynchronizingObject.CreateInstance()

            ' Waits at most 250 ms for the lock; on timeout the Else branch sets error code 3 and
            ' returns Nothing.
            If Monitor.TryEnter(objSync, 250) Then

                Dim bGotConnection As Boolean

                Try
                    Debug.Print("Tražim konekciju po stringu ...")
                    Debug.Print(String.Format("Seaching for connection string '{0}' and existingConnection.IsAvailable=True", ConnectionString))
                    Debug.Print(String.Format("Tražim > '{0}' and existingConnection.IsAvailable=True", ConnectionString))

                    Dim bError As Boolean = False

                    ' The Exit For at the end of the match block ends the loop after the first
                    ' connection that IsEquivalentConnection accepts, whichever branch ran, so
                    ' only that one is tried; its IsAvailable flag plays no part in the choice.
                    For Each mvarConnection In mvarConnections
                        If mvarConnections.Count > 0 Then

                            ' provera 1.
                            If IsEquivalentConnection(mvarConnection, ConnectionString) Then

                                ' A connection that isn't open is reopened with its current
                                ' SessionID; a Broken one is closed first so that Open starts from
                                ' the closed state.
                                If Not mvarConnection.State = ConnectionState.Open Then

                                    If mvarConnection.State = ConnectionState.Broken Then
                                        mvarConnection.Close()
                                    End If


                                    Try
                                        ' When Open returns False, ErrorInfo takes LastError and
                                        ' the loop exits. The "no error" block below is then
                                        ' skipped, so no replacement is opened.
                                        If mvarConnection.Open("", mvarConnection.OlapConnection.SessionID, ErrorInfo) Then
                                            bGotConnection = True
                                            Debug.Print(String.Format("Našao 1 >>> SessID= {3}; > connectionid={2}; isavailable={1}", mvarConnection.ConnectionString, mvarConnection.IsAvailable, mvarConnection.ConnectionID, mvarConnection.OlapConnection.SessionID))

                                        Else
                                            ErrorInfo = mvarConnection.LastError
                                            bError = True
                                            Exit For

                                        End If

                                    Catch ex As Exception
                                        ' If Open threw without setting ErrorInfo, bError is True,
                                        ' and the block below removes this connection and opens a
                                        ' replacement.
                                        bGotConnection = False
                                        bError = True
                                    End Try

                                Else
                                    Try
                                        mvarConnection.OlapConnection.Close(False) ' NE UNIŠTAVAMO SESIJU !

                                        ' The open connection was closed above and is reopened
                                        ' with the SessionID it already had, so the caller gets a
                                        ' newly opened connection on the existing session.
                                        If mvarConnection.Open("", mvarConnection.OlapConnection.SessionID, ErrorInfo) Then
                                            bGotConnection = True
                                            Debug.Print(String.Format("Našao 1 >>> SessID= {3}; > connectionid={2}; isavailable={1}", mvarConnection.ConnectionString, mvarConnection.IsAvailable, mvarConnection.ConnectionID, mvarConnection.OlapConnection.SessionID))

                                        Else
                                            ErrorInfo = mvarConnection.LastError
                                            bError = True
                                            Exit For

                                        End If

                                    Catch ex As Exception
                                        bGotConnection = False
                                        bError = True
                                    End Try

                                    If Not bError Then
                                        Debug.Print(String.Format("Našao 2 >>> SessID= {3}; > connectionid={2}; isavailable={1}", mvarConnection.ConnectionString, mvarConnection.IsAvailable, mvarConnection.ConnectionID, mvarConnection.OlapConnection.SessionID))
                                    End If
                                End If

                                Exit For

                            End If


                        End If
                    Next mvarConnection

                    ' ako nema greške
                    If ErrorInfo Is Nothing Then

                        ' Reached when no pooled connection matched, or when the match threw; with
                        ' an empty pool, for example, a new Connection is built from the given
                        ' SessionID, string, FireEvents and lifetime.
                        If Not bGotConnection Then

                            If bError Then
                                Try
                                    ' CollectionBase's List.Remove throws ArgumentException when
                                    ' the item is not in the list; the empty Catch absorbs that.
                                    mvarConnections.Remove(mvarConnection)
                                Catch ex As Exception
                                    'nista
                                End Try
                            End If

                            mvarConnection = Nothing

                            ' A pool already at MAX_POOL_SIZE gets error code 2 instead of a new
                            ' connection; a new connection that fails to open is not added, and
                            ' its error remains in ErrorInfo.
                            If (mvarConnections.Count < MAX_POOL_SIZE) Then

                                mvarConnection = New Connection(SessionID, ConnectionString, FireEvents, LifetimeInSeconds)

                                If mvarConnection.Open("", "", ErrorInfo) Then
                                    mvarConnections.Add(mvarConnection)
                                    ' The handler is attached only once the connection is pooled,
                                    ' so every pooled connection can report its expiry by ID.
                                    AddHandler mvarConnection.ConnectionExpired, New Connection.ConnectionExpiredEventHandler(AddressOf ConnectionExpiredHandler)

                                    bGotConnection = True
                                End If
                            Else
                                ErrorInfo = New ApplicationError(ErrorTypeEnum.General, ErrorSeverityEnum.Severe, ERROR_CODE_POOL_NO_FREE_CONNECTION, ERROR_DESCRIPTION_POOL_NO_FREE_CONNECTION, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool")

                            End If

                        End If

                    End If

                Catch ex As Exception
                    ' On an unexpected exception, ErrorInfo comes from the connection in hand if
                    ' there is one, otherwise it is code 1; either way Nothing is returned.
                    If mvarConnection Is Nothing Then
                        ErrorInfo = New ApplicationError(ErrorTypeEnum.General, ErrorSeverityEnum.Severe, ERROR_CODE_POOL_UNDEFINED, ERROR_DESCRIPTION_POOL_UNDEFINED, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool")
                    Else
                        ErrorInfo = mvarConnection.LastError
                    End If
                    mvarConnection = Nothing

                Finally

                End Try

                If bGotConnection Then
                    Debug.Print("Koristim konekciju")
                    Debug.Print("---------------------")
                Else
                    Debug.Print("*****************************************")
                    Debug.Print("**** No available unlocked connection ***")
                    Debug.Print("*****************************************")
                End If

                If bGotConnection Then
                    If Not mvarConnection Is Nothing Then
                        ' Only a connection that was actually obtained is flagged IsAvailable =
                        ' False before it is returned.
                        mvarConnection.IsAvailable = False

                    End If
                End If

                ' PulseAll wakes any thread blocked in Monitor.Wait on this object before Exit
                ' releases the lock; the lock is released on every path here because the Try above
                ' catches all exceptions.
                Monitor.PulseAll(objSync)
                Monitor.Exit(objSync)

            Else
                ErrorInfo = New ApplicationError(ErrorTypeEnum.General, ErrorSeverityEnum.Severe, ERROR_CODE_POOL_THREAD_TIMEOUT, ERROR_DESCRIPTION_POOL_THREAD_TIMEOUT, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool")
                mvarConnection = Nothing

            End If

            objSync = Nothing

            ' Check ErrorInfo as well as this value: a pooled match that failed to reopen is
            ' returned together with its error.
            Return mvarConnection


        End Function

        Private Function IsEquivalentConnection(ByVal Connection As Connection, ByVal ConnectionString As String) As Boolean

            ' Compares the pooled string with the requested one element by element, parsing each
            ' afresh. Provider, Data Source, User ID and Integrated Security are compared without
            ' regard to case, and Password is compared ordinally, so it is case-sensitive. A
            ' missing element reads as empty on both sides and so matches. For example, pooled
            ' "Provider=X;Data Source=srv" matches a request for "provider=x;data source=SRV".
            IsEquivalentConnection = (GetConnectionStringElementValue(Connection.ConnectionString, CS_PROVIDER_NAME).ToUpper() = GetConnectionStringElementValue(ConnectionString, CS_PROVIDER_NAME).ToUpper())
            IsEquivalentConnection = IsEquivalentConnection And (GetConnectionStringElementValue(Connection.ConnectionString, CS_DATA_SOURCE).ToUpper() = GetConnectionStringElementValue(ConnectionString, CS_DATA_SOURCE).ToUpper())

            ' CS_USER_NAME
            IsEquivalentConnection = IsEquivalentConnection And (GetConnectionStringElementValue(Connection.ConnectionString, CS_USER_NAME).ToUpper() = GetConnectionStringElementValue(ConnectionString, CS_USER_NAME).ToUpper())

            ' CS_PASSWORD
            IsEquivalentConnection = IsEquivalentConnection And String.Equals(GetConnectionStringElementValue(Connection.ConnectionString, CS_PASSWORD), GetConnectionStringElementValue(ConnectionString, CS_PASSWORD), StringComparison.Ordinal)

            ' CS_INTEGRATED_SECURITY
            IsEquivalentConnection = IsEquivalentConnection And (GetConnectionStringElementValue(Connection.ConnectionString, CS_INTEGRATED_SECURITY).ToUpper() = GetConnectionStringElementValue(ConnectionString, CS_INTEGRATED_SECURITY).ToUpper())

            ' CS_LOCALE_IDENTIFIER
            If Not (GetConnectionStringElementValue(ConnectionString, CS_LOCALE_IDENTIFIER) = "") Then
                ' Locale Identifier counts only when the request names one; a request without it
                ' matches a pooled connection with any locale.
                IsEquivalentConnection = IsEquivalentConnection And (GetConnectionStringElementValue(Connection.ConnectionString, CS_LOCALE_IDENTIFIER).ToUpper() = GetConnectionStringElementValue(ConnectionString, CS_LOCALE_IDENTIFIER).ToUpper())
            End If

            ' CS_INITIAL_CATALOG
            If Not (GetConnectionStringElementValue(ConnectionString, CS_INITIAL_CATALOG) = "") Then
                ' Likewise for Initial Catalog: pooled "Provider=X;Data Source=s;Initial
                ' Catalog=A" matches a request "Provider=X;Data Source=s" that names no catalog,
                ' but not one asking for Initial Catalog=B.
                IsEquivalentConnection = IsEquivalentConnection And (GetConnectionStringElementValue(Connection.ConnectionString, CS_INITIAL_CATALOG).ToUpper() = GetConnectionStringElementValue(ConnectionString, CS_INITIAL_CATALOG).ToUpper())
            End If


        End Function

        ' ********************************************************
        ' NAME: ConnectionExpiredHandler
        ' PURPOSE: Expired connection is removed from the pool (random removal, from that moment on the pool shrinks until MIN_POOL_SIZE is reached)
        ' IN:ConnectionID:
        ' OUT: none
        ' ********************************************************
        Private Sub ConnectionExpiredHandler(ByVal ConnectionID As String)
            Dim mvarConnection As Connection

            ' Takes the same lock as GetConnection, but Monitor.Enter waits with no timeout,
            ' unlike GetConnection's 250 ms.
            Dim objSync = SynchronizingObject.CreateInstance()

            Monitor.Enter(objSync)
            Try
                ' if connection exists in the pool...
                mvarConnection = mvarConnections(ConnectionID)

                If Not mvarConnection Is Nothing Then

                    ' Example: with 6 pooled connections an expired one is removed, leaving 5; at
                    ' 5, which is MIN_POOL_SIZE, a further expiry only calls SetAlive, and the
                    ' connection stays.
                    If mvarConnections.Count > MIN_POOL_SIZE Then
                        ' ..and if the pool is larger than its minimum size...
                        RemoveHandler mvarConnection.ConnectionExpired, New Connection.ConnectionExpiredEventHandler(AddressOf ConnectionExpiredHandler)

                        ' The handler was detached just before this; VB matches the new delegate
                        ' by method and target, so the removed connection no longer calls back
                        ' into the pool.
                        mvarConnections.Remove(mvarConnection)
                    Else
                        ' ...otherwise, mark it as alive at least
                        mvarConnection.SetAlive()
                    End If
                End If

            Catch ex As Exception
                ' continue execution
            End Try

            ' Exceptions are swallowed above, so these lines always run and the lock is always
            ' released.
            Monitor.PulseAll(objSync)
            Monitor.Exit(objSync)
            objSync = Nothing

        End Sub


        <Serializable()> _
        Private Class SynchronizingObject
            ' privatni konstruktor blokira kreiranje 
            Private Sub New()
            End Sub

            ''' <summary>
            ''' A Static local in a Shared function is created once for the process, and VB guards
            ''' its initialization across threads, so every caller locks on the same object.
            ''' </summary>
            Public Shared Function CreateInstance() As SynchronizingObject
                Static objInstance As SynchronizingObject = New SynchronizingObject

                Return objInstance
            End Function

        End Class

    End Class


    ''' <summary>
    ''' An ordered list of Connection objects built on CollectionBase, with lookup by ConnectionID
    ''' done by linear scan; IDs are compared with String.Equals, so case-sensitively.
    ''' </summary>
    Friend Class Connections
        Inherits CollectionBase
        ' ************************************************************
        ' NAME	: Add()
        ' PURPOSE	: adds Connection object
        ' IN		: Connection
        ' OUT		: Integer, index of the item
        ' NOTES	: an item with an existing ConnectionID is not added again
        ' ************************************************************
        Public Function Add(ByVal MyCategory As Connection) As Integer
            ' A Connection whose ConnectionID is already present is not inserted; the call then
            ' returns IndexOf for the argument.
            If CheckingExistingItem(MyCategory.ConnectionID) = False Then
                ' Inserting at List.Count appends, so the new item's index is Count - 1.
                Insert(List.Count, MyCategory)
                Return (List.Count - 1)

            Else
                Return IndexOf(MyCategory)

            End If

        End Function

        ' ************************************************************
        ' NAME	: Insert()
        ' PURPOSE	: inserts Connection item
        ' IN		: Connection item
        ' OUT		: void
        ' NOTES	:
        ' ************************************************************
        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Connection)
            List.Insert(MyIndex, MyCategory)
        End Sub

        ' ************************************************************
        ' NAME	: Item(ByVal Index As Integer) As Connection
        ' PURPOSE	: items indexing
        ' IN		: non-negative integer
        ' OUT		: Connection
        ' NOTES	: default property
        ' ************************************************************
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Connection
            Get
                ' CollectionBase throws ArgumentOutOfRangeException for an index outside 0 to
                ' Count - 1.
                Return (CType(List.Item(Index), Connection))

            End Get

        End Property

        ' ************************************************************
        ' NAME	: Item(ByVal Mykey As String) As Connection
        ' PURPOSE	: Item indexing through Key value
        ' IN		: String, unique item identifier
        ' OUT		: Connection
        ' NOTES	: default property
        ' ************************************************************
        Default Public ReadOnly Property Item(ByVal Mykey As String) As Connection
            Get
                Dim mvarConnection As Connection

                ' Returns Nothing for an empty collection or an unknown key, and never throws for
                ' a missing key.
                If Count <= 0 Then Return Nothing

                For i As Integer = 0 To Count - 1
                    mvarConnection = Item(i)

                    If mvarConnection.ConnectionID.Equals(Mykey) = True Then
                        Return mvarConnection
                    End If
                Next i

                Return Nothing

            End Get

        End Property


        ' ************************************************************
        ' NAME	: Remove()
        ' PURPOSE	: removes Connection item 
        ' IN		: Connection
        ' OUT		: void
        ' NOTES	:
        ' ************************************************************
        Public Sub Remove(ByVal Category As Connection)
            ' Throws ArgumentException when the Connection isn't in the list, so callers that may
            ' pass an item already removed wrap the call in Try.
            List.Remove(Category)
        End Sub

        ' ************************************************************
        ' NAME	: Contains()
        ' PURPOSE	: checks whether the item is in the collection
        ' IN		: Connection
        ' OUT		: Boolean
        ' NOTES	:
        ' ************************************************************
        Public Function Contains(ByVal Category As Connection) As Boolean
            Return List.Contains(Category)
        End Function

        ' ************************************************************
        ' NAME	: IndexOf()
        ' PURPOSE	: offer index for Connection item
        ' IN		: Connection
        ' OUT		: Integer
        ' NOTES	: 
        ' ************************************************************
        Public Function IndexOf(ByVal Category As Connection) As Integer
            Return List.IndexOf(Category)
        End Function

        ' ************************************************************
        ' NAME	: CheckingExistingItem()
        ' PURPOSE	: 
        ' IN		: String
        ' OUT		: Boolean
        ' NOTES	:
        ' ************************************************************
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim mvarConnection As Connection

            ' Same scan as the string indexer, returning True on the first exact ConnectionID
            ' match; each Add therefore costs up to Count comparisons, at most MAX_POOL_SIZE when
            ' used by the pool.
            If Count <= 0 Then Return False

            For i As Integer = 0 To Count - 1
                mvarConnection = Item(i)

                If mvarConnection.ConnectionID.Equals(Key) = True Then
                    Return True
                End If
            Next i

            Return False

        End Function

    End Class

End Namespace
