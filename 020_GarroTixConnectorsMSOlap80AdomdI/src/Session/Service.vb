' Holds one process-wide data service that creates OLAP command objects and keeps a collection of
' commands for each session ID. Callers get the shared instance through CreateInstance, which
' builds it on first use and registers an empty Commands collection for the caller's session.
' CreateCommand, GetCommand, RemoveCommand and ClearCommands then find a session's collection by
' comparing its Name with the session ID. These methods all lock one shared object with
' Monitor.TryEnter, so calls for different sessions also wait on each other, and each call gives
' up after its own timeout. The instance derives from MarshalByRefObject and asks for an infinite
' remoting lease.
Imports System.Threading
Imports System.Collections.Specialized

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session

Namespace Session
	Public Class Service
		Inherits MarshalByRefObject

        Public Const SERVICE_GROUP_NAME As String = "Data services"

        Public Const SERVICE_NAME As String = "OlapMicrosoftAdoNET8DataService"
        Public Const SERVICE_DISPLAY_NAME As String = "Microsoft OlapNET data service (ver. 8.0)"

        ''' <summary>
        ''' Shared singleton that stays Nothing until the first successful CreateInstance; each
        ''' later successful call returns this same object.
        ''' </summary>
        Friend Shared mvarService As Service

        ''' <summary>
        ''' Shared map from session ID to that session's Commands collection. CommandCacheSize reads
        ''' it by key, while the other methods scan it and compare each collection's Name. It is
        ''' Nothing until the first Service is constructed.
        ''' </summary>
        Friend Shared mvarServiceCommandCollections As HybridDictionary

        ''' <summary>
        ''' Per-instance pool created in InitializeService, given to friend code through
        ''' ConnectionPool and measured through ConnectionPoolSize.
        ''' </summary>
        Private mvarConnectionPool As ConnectionPool

        Private mvarCreationTime As Date

        '**********************************************************************************************************
        'Error codes and descriptions
        '**********************************************************************************************************
        Private Shared ERROR_CODE_SERVICE_UNSPECIFIED As Integer = 1
        Private Shared ERROR_CODE_SERVICE_CLOSED As Integer = 2
        Private Shared ERROR_CODE_SERVICE_BUSY As Integer = 3
        ''' <summary>
        ''' Reported with its description whenever Monitor.TryEnter gives up in CreateInstance,
        ''' CreateCommand or ClearCommands; GetCommand and RemoveCommand report no error on timeout.
        ''' </summary>
        Private Shared ERROR_CODE_SERVICE_THREAD_TIMEOUT As Integer = 4

        Private Shared ERROR_CODE_SERVICE_CANNOT_ADD_COMMAND As Integer = 11

        Private Shared ERROR_DESCRIPTION_SERVICE_CLOSED As String = "Service is closed"
        Private Shared ERROR_DESCRIPTION_SERVICE_BUSY As String = "Service is busy"
        Private Shared ERROR_DESCRIPTION_SERVICE_THREAD_TIMEOUT As String = "Timeout expired. Current thread did not acquire requested lock within the specified time."

        Private Shared ERROR_DESCRIPTION_SERVICE_CANNOT_ADD_COMMAND As String = "Cannot create new Command object"

        '**********************************************************************************************************
        '** Don't let anyone do a "New Service"
        '**********************************************************************************************************
		Private Sub New(ByRef Parent As Object, _
                        ByVal Timeout As Integer, _
                        ByRef ErrorInfo As VirtualErrorInfoBase)

            ' Because the argument is ByRef, a LastError the caller passed into CreateInstance is
            ' reset to Nothing when the singleton is first built.
            ErrorInfo = Nothing

            ' This replaces the shared command map as well as creating the pool, so it must run
            ' only once. CreateInstance ensures that by constructing only while mvarService is
            ' Nothing and the lock is held.
            Me.InitializeService()

        End Sub

		Public ReadOnly Property ConnectionPoolSize() As Integer
			Get
				' When no pool exists the getter falls through and returns the Integer default, 0.
				If mvarConnectionPool Is Nothing = False Then
					Return mvarConnectionPool.PoolSize
				End If
			End Get
		End Property

		'**********************************************************************************************************
		'*** CommandCollection size
		'**********************************************************************************************************
		Default Public ReadOnly Property CommandCacheSize(ByVal SessionID As String) As Integer
			Get
				' Reads the map without taking the shared lock and returns one of three kinds of
				' value: the session's command count, 0 when the session ID is not a key
				' (HybridDictionary.Item yields Nothing for a missing key), or -1 on any
				' exception, such as a Nothing SessionID, which HybridDictionary rejects as a key.
				Try
                    Dim CommandCollection As Commands = CType(mvarServiceCommandCollections.Item(SessionID), Commands)
                    If CommandCollection Is Nothing = False Then
                        Return CommandCollection.Count
                    Else
                        Return 0
                    End If
				Catch ex As Exception
					Return -1
				End Try
			End Get
		End Property

		Friend ReadOnly Property ConnectionPool() As ConnectionPool
			Get
				Return mvarConnectionPool
			End Get
		End Property

		''' <summary>
		''' Timeout is in milliseconds for Monitor.TryEnter: 0 makes a single attempt and
		''' Timeout.Infinite (-1) waits forever. Any other negative value throws
		''' ArgumentOutOfRangeException before the Try, so that exception reaches the caller instead
		''' of LastError. On success the method returns the shared Service; on failure it returns
		''' Nothing and LastError describes the exception or the timeout.
		''' </summary>
		Public Shared Function CreateInstance(ByVal SessionID As String, ByRef Parent As Object, ByVal Timeout As Integer, ByRef LastError As VirtualErrorInfoBase) As Service

            Dim CommandCollectionExists As Boolean
            Dim CommandCollection As Commands
            Dim ServiceCommandCollection As DictionaryEntry
            Dim EnumeratorServiceCommandCollections As IEnumerator

            Dim Result As Boolean
            Dim CurrentSynchronizationObject As SynchronizingObject

			Result = False

            ' Locking on a separate shared object rather than on mvarService lets this code run
            ' before the singleton exists.
            CurrentSynchronizationObject = SynchronizingObject.CreateInstance()
            If Monitor.TryEnter(CurrentSynchronizationObject, Timeout) Then
                Try
                    ' Both branches then run the same scan, so a session gets its collection
                    ' whether its caller builds the singleton or finds it already built.
                    If mvarService Is Nothing Then
                        mvarService = New Service(Parent, Timeout, LastError)
                        ' The scan compares Name instead of using the key and stops at the first
                        ' match. For example, with sessions "A" and "B" registered, a call for "B"
                        ' finds it and adds nothing, while a call for "C" falls through and adds a
                        ' new Commands("C") under key "C".
                        EnumeratorServiceCommandCollections = mvarServiceCommandCollections.GetEnumerator()
                        While (EnumeratorServiceCommandCollections.MoveNext)
                            ServiceCommandCollection = CType(EnumeratorServiceCommandCollections.Current(), DictionaryEntry)
                            CommandCollection = CType(ServiceCommandCollection.Value(), Commands)
                            If CommandCollection.Name = SessionID Then
                                CommandCollectionExists = True
                                Exit While
                            End If
                        End While
                        If CommandCollectionExists = False Then
                            CommandCollection = New Commands(SessionID)
                            ' HybridDictionary.Add throws ArgumentException for an existing key;
                            ' the scan above avoids that as long as each collection's Name matches
                            ' its key.
                            mvarServiceCommandCollections.Add(SessionID, CommandCollection)
                        End If
                    Else
                        EnumeratorServiceCommandCollections = mvarServiceCommandCollections.GetEnumerator()
                        While (EnumeratorServiceCommandCollections.MoveNext)
                            ServiceCommandCollection = CType(EnumeratorServiceCommandCollections.Current(), DictionaryEntry)
                            CommandCollection = CType(ServiceCommandCollection.Value(), Commands)
                            If CommandCollection.Name = SessionID Then
                                CommandCollectionExists = True
                                Exit While
                            End If
                        End While
                        If CommandCollectionExists = False Then
                            CommandCollection = New Commands(SessionID)
                            mvarServiceCommandCollections.Add(SessionID, CommandCollection)
                        End If
                    End If
                    ' This is set only after the map is updated, so an exception at any earlier
                    ' step makes the method return Nothing even if the singleton was already
                    ' built.
                    Result = True
                Catch ex As Exception
                    ' Failures from construction, the scan or Add are reported through LastError
                    ' as a critical service error rather than thrown.
                    LastError = New ApplicationError(ErrorTypeEnum.ServiceError, ErrorSeverityEnum.Critical, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Service")
                Finally
                    ' PulseAll must run while the lock is still held, or Monitor raises
                    ' SynchronizationLockException, so it comes before Exit. Putting both in
                    ' Finally releases the lock on every path.
                    Monitor.PulseAll(CurrentSynchronizationObject)
                    Monitor.Exit(CurrentSynchronizationObject)
                    CurrentSynchronizationObject = Nothing
                End Try
            Else
                ' Reached when the lock is not acquired within Timeout; no instance is created or
                ' returned.
                LastError = New ApplicationError(ErrorTypeEnum.ServiceError, ErrorSeverityEnum.Critical, ERROR_CODE_SERVICE_THREAD_TIMEOUT, ERROR_DESCRIPTION_SERVICE_THREAD_TIMEOUT, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Service", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Service")
            End If
			If Result Then
				Return mvarService
			Else
				Return Nothing
			End If
		End Function

		'***************************************************************************************************************
		'*** Create a new command
		'***************************************************************************************************************
		Public Function CreateCommand(ByVal SessionID As String, _
                                      ByRef DataService As Service, _
                                      ByVal ConnectionString As String, _
                                      ByVal CommandText As String, _
                                      Optional ByVal CommandType As System.Data.CommandType = System.Data.CommandType.Text, _
                                      Optional ByVal FireEvents As Boolean = True, _
                                      Optional ByVal CommandTimeout As Integer = 30, _
                                      Optional ByVal WaitForRetry As Integer = 250, _
                                      Optional ByVal PrepareOnServer As Boolean = False, _
                                      Optional ByVal UpdateRowSourceType As System.Data.UpdateRowSource = UpdateRowSource.Both, _
                                      Optional ByVal UseTransactions As Boolean = False, _
                                      Optional ByVal KeepInCache As Boolean = True, _
                                      Optional ByRef SqlErrors As System.Data.SqlClient.SqlErrorCollection = Nothing, _
                                      Optional ByRef LastError As VirtualErrorInfoBase = Nothing) As Command

            Dim CommandCollection As Commands
            Dim ServiceCommandCollection As DictionaryEntry
            Dim EnumeratorServiceCommandCollections As IEnumerator
            Dim CurrentSynchronizationObject As SynchronizingObject

            ' Waits up to one second for the shared lock, then passes the session ID and all
            ' command settings to Command.CreateInstance. Returns that command, or Nothing with
            ' LastError set on timeout or when creation throws.
            CurrentSynchronizationObject = SynchronizingObject.CreateInstance()
            CreateCommand = Nothing
            If Monitor.TryEnter(CurrentSynchronizationObject, 1000) Then
                Try
                    CreateCommand = Command.CreateInstance(Me, SessionID, ConnectionString, CommandText, CommandType, FireEvents, CommandTimeout, WaitForRetry, PrepareOnServer, UpdateRowSourceType, UseTransactions)
                    KeepInCache = False
                    If KeepInCache Then
                        EnumeratorServiceCommandCollections = mvarServiceCommandCollections.GetEnumerator()
                        While (EnumeratorServiceCommandCollections.MoveNext)
                            ServiceCommandCollection = CType(EnumeratorServiceCommandCollections.Current(), DictionaryEntry)
                            CommandCollection = CType(ServiceCommandCollection.Value(), Commands)
                            If CommandCollection.Name = SessionID Then
                                CommandCollection.Add(CreateCommand)
                                Exit While
                            End If
                        End While
                    End If
                Catch ex As Exception
                    LastError = New ApplicationError(ErrorTypeEnum.ServiceError, ErrorSeverityEnum.Critical, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Service")
                Finally
                    Monitor.PulseAll(CurrentSynchronizationObject)
                    Monitor.Exit(CurrentSynchronizationObject)
                    CurrentSynchronizationObject = Nothing
                End Try
            Else
                LastError = New ApplicationError(ErrorTypeEnum.ServiceError, ErrorSeverityEnum.Critical, ERROR_CODE_SERVICE_THREAD_TIMEOUT, ERROR_DESCRIPTION_SERVICE_THREAD_TIMEOUT, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool")
                CreateCommand = Nothing
            End If
		End Function


		''' <summary>
		''' Empties the matching session's collection and returns True. Returns False with LastError
		''' set when the lock is not obtained within one second. When no collection has that Name
		''' the function falls off the end and yields its Boolean default, False. Exceptions from
		''' the scan or Clear are rethrown after Finally releases the lock.
		''' </summary>
		Public Function ClearCommands(ByVal SessionID As String, _
                                      Optional ByRef LastError As VirtualErrorInfoBase = Nothing) As Boolean

            Dim CommandCollection As Commands
            Dim ServiceCommandCollection As DictionaryEntry
            Dim EnumeratorCommandCollections As IEnumerator

            Dim CurrentSynchronizationObject As SynchronizingObject
            CurrentSynchronizationObject = SynchronizingObject.CreateInstance()

            If Monitor.TryEnter(CurrentSynchronizationObject, 1000) Then
                Try

                    EnumeratorCommandCollections = mvarServiceCommandCollections.GetEnumerator()
                    While (EnumeratorCommandCollections.MoveNext)
                        ServiceCommandCollection = CType(EnumeratorCommandCollections.Current(), DictionaryEntry)
                        CommandCollection = CType(ServiceCommandCollection.Value(), Commands)
                        If CommandCollection.Name = SessionID Then
                            CommandCollection.Clear()
                            ' Returning from inside Try still runs Finally, so the lock is
                            ' released on this path too.
                            Return True
                        End If
                    End While

                Catch ex As Exception
                    Throw ex
                Finally
                    Monitor.PulseAll(CurrentSynchronizationObject)
                    Monitor.Exit(CurrentSynchronizationObject)
                    CurrentSynchronizationObject = Nothing
                End Try
            Else
                LastError = New ApplicationError(ErrorTypeEnum.ServiceError, ErrorSeverityEnum.Critical, ERROR_CODE_SERVICE_THREAD_TIMEOUT, ERROR_DESCRIPTION_SERVICE_THREAD_TIMEOUT, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.ConnectionPool")
                Return False
            End If
		End Function

		''' <summary>
		''' Looks up CommandID through the default indexer of the matching session's collection,
		''' waiting only 250 ms for the lock. Returns Nothing, with no error reported, when the lock
		''' times out or no collection matches the session. What happens for an unknown CommandID
		''' depends on that indexer. Exceptions are rethrown to the caller.
		''' </summary>
		Public Function GetCommand(ByVal SessionID As String, _
                                   ByVal CommandID As String) As Command

            Dim CommandCollection As Commands
            Dim ServiceCommandCollection As DictionaryEntry
            Dim EnumeratorServiceCommandCollections As IEnumerator
            Dim CurrentSynchronizationObject As SynchronizingObject

            CurrentSynchronizationObject = SynchronizingObject.CreateInstance()

			GetCommand = Nothing
            If Monitor.TryEnter(CurrentSynchronizationObject, 250) Then
                Try
                    EnumeratorServiceCommandCollections = mvarServiceCommandCollections.GetEnumerator()
                    While (EnumeratorServiceCommandCollections.MoveNext)
                        ServiceCommandCollection = CType(EnumeratorServiceCommandCollections.Current(), DictionaryEntry)
                        CommandCollection = CType(ServiceCommandCollection.Value(), Commands)
                        If CommandCollection.Name = SessionID Then
                            GetCommand = CommandCollection(CommandID)
                            Exit While
                        End If
                    End While
                Catch ex As Exception
                    Throw ex
                Finally
                    Monitor.PulseAll(CurrentSynchronizationObject)
                    Monitor.Exit(CurrentSynchronizationObject)
                    CurrentSynchronizationObject = Nothing
                End Try
            End If
		End Function

		''' <summary>
		''' Returns True only when the session's collection exists and GetCommand found the command.
		''' It returns False on lock timeout, an unknown session or an unknown command.
		''' </summary>
		Public Function RemoveCommand(ByVal SessionID As String, _
                                      ByVal CommandID As String) As Boolean

            Dim CommandCollection As Commands
            Dim ServiceCommandCollection As DictionaryEntry
            Dim EnumeratorServiceCommandCollections As IEnumerator
            Dim CurrentSynchronizationObject As SynchronizingObject
            CurrentSynchronizationObject = SynchronizingObject.CreateInstance()

            ' GetCommand takes and releases the same lock itself before this method enters it, so
            ' the lookup and the removal run under two separate acquisitions.
            Dim SelectedCommand As Command = GetCommand(SessionID, CommandID)

            If Monitor.TryEnter(CurrentSynchronizationObject, 250) Then
                Try
                    EnumeratorServiceCommandCollections = mvarServiceCommandCollections.GetEnumerator()
                    While (EnumeratorServiceCommandCollections.MoveNext)
                        ServiceCommandCollection = CType(EnumeratorServiceCommandCollections.Current(), DictionaryEntry)
                        CommandCollection = CType(ServiceCommandCollection.Value(), Commands)
                        If CommandCollection.Name = SessionID Then
                            If SelectedCommand Is Nothing = False Then
                                CommandCollection.Remove(SelectedCommand)
                                Return True
                            End If
                            ' A matching session without the command ends the scan and reaches the
                            ' final Return False.
                            Exit While
                        End If
                    End While
                Catch ex As Exception
                    Throw ex
                Finally
                    Monitor.PulseAll(CurrentSynchronizationObject)
                    Monitor.Exit(CurrentSynchronizationObject)
                    CurrentSynchronizationObject = Nothing
                End Try
            Else
                Return False
            End If
            Return False
		End Function

		Private Sub InitializeService()

			mvarConnectionPool = ConnectionPool.CreateInstance

			' This assigns the shared map, so building a second Service would discard every
			' session's cached commands.
			mvarServiceCommandCollections = New HybridDictionary

        End Sub

        '*********************************************************************************************
        '*	Infinite lease time
        '*********************************************************************************************
        Public Overrides Function InitializeLifetimeService() As Object
            Dim lease As System.Runtime.Remoting.Lifetime.ILease
            ' An initial lease time of TimeSpan.Zero gives the remoting object an infinite
            ' lifetime, so the shared instance is not disconnected while idle. The lease can be
            ' changed only while it is in the Initial state, which is why the state is checked
            ' first.
            lease = CType(MyBase.InitializeLifetimeService(), System.Runtime.Remoting.Lifetime.ILease)
            If (lease.CurrentState = System.Runtime.Remoting.Lifetime.LeaseState.Initial) Then
                lease.InitialLeaseTime = TimeSpan.Zero
            End If
            Return lease
        End Function

        '#### Private class for Synchronization
        Private Class SynchronizingObject
            ''' <summary>
            ''' This one shared instance is the lock for every Service method, so all sessions
            ''' contend on a single monitor. CreateInstance just returns it, and the private
            ''' constructor stops any other instance from being made.
            ''' </summary>
            Private Shared s_instance As SynchronizingObject = New SynchronizingObject()
            '******************************************************************************************
            '* Constructor of the singleton - will do nothing
            '******************************************************************************************
            Private Sub New()
            End Sub
            '******************************************************************************************
            '* Return the singleton object
            '******************************************************************************************
            Public Shared Function CreateInstance() As SynchronizingObject
                '** Return the instance object
                Return s_instance
            End Function
        End Class
	End Class
End Namespace
