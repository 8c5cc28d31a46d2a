Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Threading

Namespace Session

    ''' <summary>
    ''' Wraps one AdomdCommand for one session. It runs the command synchronously or on its own
    ''' background thread, keeps the last result and error, and reports progress through events.
    ''' </summary>
    Public Class Command

#Region " Declarations "

#Region " Enums "

        Enum OlapExecuteTypeEnum
            [ExecuteNonQuery] = 0
            [ExecuteScalar] = 1
            [ExecuteReader] = 2
            [ExecuteXMLReader] = 3
            [ExecuteCellset] = 4
            [ExecuteDataset] = 5
            [ExecuteXMLData] = 6
        End Enum

#End Region

#Region " Constants "

        Public ERROR_CODE_COMMAND_UNDEFINED As Integer = 1
        Public ERROR_CODE_COMMAND_CANNOT_ADD_PARAMETER As Integer = 2
        Public ERROR_CODE_COMMAND_CANNOT_ASSIGN_COMMAND As Integer = 3
        Public ERROR_CODE_COMMAND_THREAD_STILL_EXECUTING As Integer = 4

        Public ERROR_DESCRIPTION_COMMAND_UNDEFINED As String = "Unspecified error"
        Public ERROR_DESCRIPTION_COMMAND_CANNOT_ADD_PARAMETER As String = "Cannot add new parameter"
        Public ERROR_DESCRIPTION_COMMAND_CANNOT_ASSIGN_COMMAND As String = "Cannot assign command"
        Public ERROR_DESCRIPTION_COMMAND_THREAD_STILL_EXECUTING As String = "Cannot execute command. Another thread is still running"

        'ODBCERR_Base
        Private SQL_ERROR_ATTEMPTING_TO_UNLOCK_UNOWNED_RESOURCE As Integer = 1203
        Private SQL_ERROR_CANNOT_OBTAIN_LOCK As Integer = 1204
        Private SQL_ERROR_DEADLOCK As Integer = 1205
        Private SQL_ERROR_NO_MORE_LOCK_CLASSES As Integer = 1220
        Private SQL_ERROR_INVALID_LOCK_CLASS_FOR_RELEASE_CALL As Integer = 1221
        Private SQL_ERROR_LOCK_TIMEOUT As Integer = 1222
        Private SQL_ERROR_BAD_LOCK_RELEASE As Integer = 1223
        Private SQL_ERROR_SORT_FAILED_OUT_OF_LOCK_SPACE As Integer = 1510
        Private SQL_ERROR_CANNOT_OBTAIN_EXCLUSIVE_LOCK As Integer = 1807

        'ADOERR_Base
        Private SQL_ERROR_UNEXPECTED_AQUISITION_LOCK_FAILURE As Integer = 21414
        Private SQL_ERROR_UNEXPECTED_RELEASE_LOCK_FAILURE As Integer = 21415

#End Region

#Region " Events "

        ''' <summary>
        ''' IsThreadActive is passed as ExecutedOnNewThread, so handlers can tell whether they run
        ''' on the background thread.
        ''' </summary>
        Public Event ExecuteStart(ByRef Command As Command, ByVal ExecutedOnNewThread As Boolean)
        Public Event ExecuteResults(ByRef Command As Command, ByRef Results As Object, ByVal ExecutedOnNewThread As Boolean)
        Public Event ExecuteError(ByRef Command As Command, ByVal ExecutedOnNewThread As Boolean, ByVal LastError As VirtualErrorInfoBase)
        Public Event ExecuteCancelled(ByRef Command As Command, ByVal ExecutedOnNewThread As Boolean)
        Public Event IdleStateChange(ByRef Command As Command, ByVal ExecutedOnNewThread As Boolean, ByVal IsIdle As Boolean, ByVal IdleFrom As DateTime)

#End Region

#Region " Private Members "

        Private mvarService As Service
        Private mvarConnection As Connection
        Private mvarOlapCommand As AdomdCommand

        Private mvarSessionID As String
        Private mvarCommandID As String
        Private mvarConnectionString As String
        Private mvarCommandText As String
        Private mvarCommandType As CommandType
        Private mvarUpdateRowSourceType As Data.UpdateRowSource
        Private mvarCommandTimeout As Integer
        Private mvarWaitOnRetry As Integer
        Private mvarFireEvents As Boolean
        Private mvarUseTransaction As Boolean

        Private mvarLastExecutionTime As Double
        Private mvarExecutionType As OlapExecuteTypeEnum
        Private mvarExecuteThread As ExecuteThread
        Private mvarIsActive As Boolean
        Private mvarIdleFrom As DateTime

        Private mvarLastError As VirtualErrorInfoBase
        Private mvarLastResult As Object
        Private mvarLastExecutionType As OlapExecuteTypeEnum
        Private mvarIsSessionError As Boolean
        Private mvarIsTimeoutError As Boolean

#End Region

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Private, so instances are created only through CreateInstance. The constructor builds
        ''' the AdomdCommand without a connection, and a connection is attached from the pool at
        ''' execution time.
        ''' </summary>
        Private Sub New(ByRef DataService As Service, _
                        ByVal SessionID As String, _
                        ByVal ConnectionString As String, _
                        ByVal CommandText As String, _
                        Optional ByVal CommandType As CommandType = System.Data.CommandType.Text, _
                        Optional ByVal FireEvents As Boolean = True, _
                        Optional ByVal CommandTimeout As Integer = 30, _
                        Optional ByVal WaitOnRetry As Integer = 250, _
                        Optional ByVal PrepareOnServer As Boolean = False, _
                        Optional ByVal UpdateRowSourceType As Data.UpdateRowSource = System.Data.UpdateRowSource.Both, _
                        Optional ByVal UseTransaction As Boolean = False)
            ResetErrors()
            mvarSessionID = SessionID
            ' CommandID is a fresh GUID for every instance, while SessionID is shared with the
            ' caller's session.
            mvarCommandID = GarroTix.Strings.GuidHelper.GetGUID(False, False)
            mvarService = DataService
            mvarConnectionString = ConnectionString
            mvarCommandText = CommandText
            mvarCommandType = CommandType
            mvarFireEvents = FireEvents
            mvarCommandTimeout = CommandTimeout
            mvarWaitOnRetry = WaitOnRetry
            mvarUpdateRowSourceType = UpdateRowSourceType
            ' Initialize the underlying Olap Command
            mvarOlapCommand = New AdomdCommand(mvarCommandText)
            mvarOlapCommand.CommandType = mvarCommandType
            mvarOlapCommand.CommandTimeout = mvarCommandTimeout
            mvarUseTransaction = UseTransaction
            If (CommandType = System.Data.CommandType.StoredProcedure And PrepareOnServer) Then
                ' Adomd assumes the connection is ready and therefore throws if the provider requires initialization.
                ' Therefore we create the command without a connection and only prepare it while there is no real connection
                Try
                    mvarOlapCommand.Prepare() ' This will create an extra connection which we discard immediately (we have no connection available) 
                                              ' We use this stage to make sure an execute is possible and don't quibble with eventual logon issues.
                Catch ex As Exception
                    ' Do nothing. If the connection cannot be prepared, then we don't care at this stage
                End Try
            End If
            ' Initialize the execute thread
            mvarExecuteThread = New ExecuteThread(Me)
        End Sub

#End Region

#Region " Properties "

        Friend ReadOnly Property OlapConnection() As AdomdConnection
            Get
                If mvarConnection IsNot Nothing Then
                    ' Returns Nothing while no connection has been allocated.
                    Return mvarConnection.OlapConnection
                End If
            End Get
        End Property

        Friend ReadOnly Property OlapCommand() As AdomdCommand
            Get
                Return mvarOlapCommand
            End Get
        End Property

        Public ReadOnly Property IsSessionError() As Boolean
            Get
                Return mvarIsSessionError
            End Get
        End Property

        Public ReadOnly Property CommandID() As String
            Get
                Return mvarCommandID
            End Get
        End Property

        Public ReadOnly Property IsActive() As Boolean
            Get
                Return mvarIsActive
            End Get
        End Property

        Public ReadOnly Property IsThreadActive() As Boolean
            Get
                ' True while a background execution is running. It is also True inside handlers
                ' raised from that thread.
                Return mvarExecuteThread.IsAlive
            End Get
        End Property

        Public ReadOnly Property IdleFrom() As DateTime
            Get
                Return mvarIdleFrom
            End Get
        End Property

        Public ReadOnly Property ConnectionString() As String
            Get
                Return mvarConnectionString
            End Get
        End Property

        Public ReadOnly Property ExecutionType() As OlapExecuteTypeEnum
            Get
                Return mvarExecutionType
            End Get
        End Property

        Public ReadOnly Property CommandText() As String
            Get
                Return mvarCommandText
            End Get
        End Property

        Public ReadOnly Property CommandType() As CommandType
            Get
                Return mvarCommandType
            End Get
        End Property

        Public ReadOnly Property CommandTimeout() As Integer
            Get
                Return mvarCommandTimeout
            End Get
        End Property

        Public ReadOnly Property UseTransaction() As Boolean
            Get
                Return mvarUseTransaction
            End Get
        End Property

        Public ReadOnly Property UpdateRowSourceType() As System.Data.UpdateRowSource
            Get
                Return mvarUpdateRowSourceType
            End Get
        End Property

        Public ReadOnly Property LastError() As VirtualErrorInfoBase
            Get
                Return mvarLastError
            End Get
        End Property

        Public ReadOnly Property HasErrors() As Boolean
            Get
                ' Falls through to the default False when no error is recorded.
                If mvarLastError IsNot Nothing Then
                    Return True
                End If
            End Get
        End Property

        Public ReadOnly Property LastResult() As Object
            Get
                Return mvarLastResult
            End Get
        End Property

        Public ReadOnly Property LastExecutionTime() As Double
            Get
                Return mvarLastExecutionTime
            End Get
        End Property

        Public Property FireEvents() As Boolean
            Get
                Return mvarFireEvents
            End Get
            Set(ByVal Value As Boolean)
                mvarFireEvents = Value
            End Set
        End Property

        Public ReadOnly Property WaitOnRetry() As Integer
            Get
                Return mvarWaitOnRetry
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' With RunInNewThread this returns Nothing at once, and callers get the result only
        ''' through ExecuteResults or ExecuteError. Without it, the command runs on the calling
        ''' thread unless a background run is still alive. In that case an error event is raised and
        ''' Nothing is returned.
        ''' </summary>
        Public Function Execute(ByVal ExecutionType As OlapExecuteTypeEnum, _
                                ByVal CommandTimeout As Integer, _
                                ByVal FireEvents As Boolean, _
                                ByVal CloseOlapConnection As Boolean, _
                                ByVal ReleaseOlapConnection As Boolean, _
                                ByVal LifetimeInMinutes As Integer, _
                                ByVal RunInNewThread As Boolean) As Object

            ' Set the execution type
            mvarExecutionType = ExecutionType
            ' Are we running in a new thread?
            If RunInNewThread Then
                ' Since we run the command in its own thread, throwing events is forced
                mvarFireEvents = True
                ' Terminate running execute command thread
                If mvarExecuteThread.IsAlive Then mvarExecuteThread.CancelThread()
                mvarCommandTimeout = CommandTimeout
                ' Run Command thread
                mvarExecuteThread.RunThread(CloseOlapConnection, ReleaseOlapConnection, LifetimeInMinutes)
            Else
                ' Are we already executing a command on a separate thread?
                If Not mvarExecuteThread.IsAlive Then
                    ' Run the command without a separate thread
                    Return ExecuteCommand(ExecutionType, CommandTimeout, FireEvents, CloseOlapConnection, ReleaseOlapConnection, LifetimeInMinutes)
                Else
                    ' Are we throwing events?
                    If Me.mvarFireEvents Then
                        ' This error is only passed to the event. LastError is left unchanged.
                        Dim NewError As New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, "Could not connect to the server", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                        RaiseEvent ExecuteError(Me, Me.IsThreadActive, NewError)
                    End If
                    Return Nothing
                End If
            End If

            Return Nothing

        End Function

        Public Function Cancel(ByVal CloseOlapConnection As Boolean) As Boolean

            ' Returns True only when a synchronous command was cancelled and no exception
            ' occurred. The threaded path always returns False, even though it raises
            ' ExecuteCancelled.
            Cancel = False

            ' Check if we are executing a command inthe context of a different thread:
            If Not mvarExecuteThread.IsAlive Then

                ' We can cancel the current call to the underlying OLEDB command:
                Try
                    ' Cancel is called on the same AdomdCommand instance that a synchronous
                    ' execute on another caller's thread may be using.
                    mvarOlapCommand.Cancel()
                    ReleaseConnection(CloseOlapConnection)
                    If mvarFireEvents Then
                        RaiseEvent ExecuteCancelled(Me, Me.IsThreadActive)
                    End If
                    Cancel = True
                Catch ex As AdomdException
                    ' We won't set the LastError since chances are that the 2nd attempt to execute the same command was blocked.
                    ' However we surely want to inform the code on the other side of the events.
                    If mvarFireEvents Then
                        RaiseEvent ExecuteError(Me, Me.IsThreadActive, mvarLastError)
                    End If
                Catch ex As Exception
                    mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                    If mvarFireEvents Then
                        RaiseEvent ExecuteError(Me, Me.IsThreadActive, mvarLastError)
                    End If
                End Try

            Else

                ' We need to terminate the thread, which in turn will cancel the underlying OLEDB command:
                mvarExecuteThread.CancelThread()
                ReleaseConnection(CloseOlapConnection)
                ' CancelThread joins the aborted thread first, so IsThreadActive is False when
                ' this event is raised.
                If mvarFireEvents Then
                    RaiseEvent ExecuteCancelled(Me, Me.IsThreadActive)
                End If

            End If

        End Function

        ''' <summary>
        ''' Returns False while the execute thread is alive and the call comes from another
        ''' thread. Calls made from inside the background run itself release the connection.
        ''' </summary>
        Public Function ReleaseConnection(ByVal CloseOlapConnection As Boolean) As Boolean

            ' Check the thread first:
            If mvarExecuteThread.IsAlive AndAlso Not mvarExecuteThread.IsCurrentThread Then
                Return False
            Else
                If mvarConnection IsNot Nothing Then
                    ' Do we need to close the connection in the underlying OLEDB command before freeing it?
                    If CloseOlapConnection Then
                        ' Closing is optional. The connection is handed back either way.
                        mvarConnection.OlapConnection.Close(False)
                    End If
                    ' mvarConnection is kept after release. Repeated calls therefore return True
                    ' again and raise IdleStateChange again.
                    mvarConnection.IsAvailable = True
                    mvarIdleFrom = Now
                    mvarIsActive = False
                    ' Are we throwing events?
                    If mvarFireEvents Then
                        RaiseEvent IdleStateChange(Me, Me.IsThreadActive, True, mvarIdleFrom)
                    End If
                    Return True
                Else
                    ' Already idle
                    Return False
                End If
            End If

        End Function

        ''' <summary>
        ''' WaitForRetry is stored as WaitOnRetry.
        ''' </summary>
        Friend Shared Function CreateInstance(ByRef DataService As Service, _
                                          ByVal SessionID As String, _
                                          ByVal ConnectionString As String, _
                                          ByVal CommandText As String, _
                                          Optional ByVal CommandType As CommandType = System.Data.CommandType.Text, _
                                          Optional ByVal FireEvents As Boolean = True, _
                                          Optional ByVal CommandTimeout As Integer = 30, _
                                          Optional ByVal WaitForRetry As Integer = 250, _
                                          Optional ByVal PrepareOnServer As Boolean = False, _
                                          Optional ByVal UpdateRowSourceType As Data.UpdateRowSource = System.Data.UpdateRowSource.Both, _
                                          Optional ByVal UseTransaction As Boolean = False) As Command
            Dim NewCommand As Command
            ' Instantiate the new Command and return it to the caller
            NewCommand = New Command(DataService, SessionID, ConnectionString, CommandText, CommandType, FireEvents, CommandTimeout, WaitForRetry, PrepareOnServer, UpdateRowSourceType, UseTransaction)
            Return NewCommand

        End Function

        Friend Function ExecuteCommand(ByVal ExecutionType As OlapExecuteTypeEnum, _
                                    ByVal CommandTimeout As Integer, _
                                    ByVal FireEvents As Boolean, _
                                    ByVal CloseOlapConnection As Boolean, _
                                    ByVal ReleaseOlapConnection As Boolean, _
                                    ByVal LifetimeInMinutes As Integer) As Object

            ' Used for calculation of LastExecutionTime:
            Dim START_TICKS As Double = Now.Ticks

            ' We do know that at this point we no longer have the adminLock and are not interested in ADO connection pooling.
            ' Therefore we shouldn't hesitate to set the OLE DB command as active and throw the corresponding event if necessary.
            mvarIsActive = True
            ' Set the FireEvents on the current command
            mvarFireEvents = FireEvents

            ' We already set IsActive at this stage. This means that the execution will throw IdleStateChange and
            ' ExecutionResults. Calls to Release() will fail (because the thread is considered active), but Cancel() is possible.
            ' See comment in ConnectionPool.FreeUnavailable().
            ' Are we throwing events?
            If mvarFireEvents Then
                RaiseEvent ExecuteStart(Me, Me.IsThreadActive) ' even though the true execution will only start with the retrieval of the ADO connection,
                                                               ' we consider the execute thread to be started here.
                                                               ' Raise the event on the OLEDB command._Execute
                RaiseEvent IdleStateChange(Me, Me.IsThreadActive, False, mvarIdleFrom)
            End If
            ' Reset the error flags:
            mvarIsSessionError = False
            mvarIsTimeoutError = False
            ' Clean up any errors
            ResetErrors()
            ' ResetResults must run before LastExecutionType is overwritten. It uses the previous
            ' type to decide whether the previous result is an open reader that has to be closed.
            ResetResults()
            mvarLastExecutionTime = 0
            ' Set the LastExecutionType
            mvarLastExecutionType = ExecutionType
            ' Set the OLE DB command timeout
            mvarCommandTimeout = CommandTimeout
            ' Get the admin connection
            mvarConnection = GetOlapConnection(-1)
            ' Validate the connection
            If mvarConnection IsNot Nothing Then
                ' Set the OLE DB command timeout
                mvarOlapCommand.CommandTimeout = mvarCommandTimeout
                ' Clean up previous error
                ResetErrors()
                ' Execute the query
                Try
                    Select Case ExecutionType

                        Case OlapExecuteTypeEnum.ExecuteNonQuery
                            mvarLastResult = mvarOlapCommand.ExecuteNonQuery()

                        Case OlapExecuteTypeEnum.ExecuteScalar
                            mvarLastResult = mvarOlapCommand.ExecuteScalar()

                        Case OlapExecuteTypeEnum.ExecuteReader
                            mvarLastResult = mvarOlapCommand.ExecuteReader()

                        Case OlapExecuteTypeEnum.ExecuteCellset
                            mvarLastResult = mvarOlapCommand.ExecuteCellSet()

                        Case OlapExecuteTypeEnum.ExecuteXMLData
                            ' This path takes its own connection through GetOlapConnection, which
                            ' overwrites mvarConnection. It also releases that connection itself.
                            ' An AdomdException during Fill is recorded there as LastError.
                            Dim Dataset As Data.DataSet = CreateDatasetWithSelectDataAdapter(CloseOlapConnection, LifetimeInMinutes)
                            If Not Me.HasErrors Then
                                mvarLastResult = Dataset.GetXml()
                            End If

                    End Select

                Catch ex As AdomdErrorResponseException
                    ' Check for Session Error:
                    If ex.ErrorCode = -2001073920 Then
                        mvarIsSessionError = True
                        mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                        Dim LastExecutionTicks As Double = Now.Ticks
                        ' LastExecutionTime is in seconds. For example, a difference of 25,000,000
                        ' ticks gives 2.5. Every exit path sets it the same way, so it also holds
                        ' for failed runs.
                        mvarLastExecutionTime = (LastExecutionTicks - START_TICKS) / 10 ^ 7 ' 1 sec = 10000000 ticks
                    ElseIf ex.ErrorCode = -2147217900 Then
                        mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                        Dim LastExecutionTicks As Double = Now.Ticks
                        mvarLastExecutionTime = (LastExecutionTicks - START_TICKS) / 10 ^ 7 ' 1 sec = 10000000 ticks
                        'resuming with the execution with CommandTimeout = 0 = infinite
                        mvarIsTimeoutError = True
                        mvarOlapCommand.CommandTimeout = 0
                        Try
                            If ExecutionType = OlapExecuteTypeEnum.ExecuteCellset Then
                                mvarLastResult = mvarOlapCommand.ExecuteCellSet()
                                ResetErrors()
                            End If
                        Catch ex2 As Exception
                            mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, ex2, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                            Dim LastExecutionTickss As Double = Now.Ticks
                            mvarLastExecutionTime = (LastExecutionTickss - START_TICKS) / 10 ^ 7 ' 1 sec = 10000000 ticks
                        End Try
                    Else
                        mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                        Dim LastExecutionTicks As Double = Now.Ticks
                        mvarLastExecutionTime = (LastExecutionTicks - START_TICKS) / 10 ^ 7 ' 1 sec = 10000000 ticks
                    End If
                Catch ex As Exception
                    mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                    Dim LastExecutionTicks As Double = Now.Ticks
                    mvarLastExecutionTime = (LastExecutionTicks - START_TICKS) / 10 ^ 7 ' 1 sec = 10000000 ticks
                End Try

                ' A recorded error always wins: any partial result is dropped before ExecuteError
                ' is raised.
                If Me.HasErrors Then
                    mvarLastResult = Nothing
                    ' Are we throwing events?
                    If mvarFireEvents Then
                        RaiseEvent ExecuteError(Me, Me.IsThreadActive, mvarLastError)
                    End If
                Else
                    Dim LastExecutionTicks As Double = Now.Ticks
                    mvarLastExecutionTime = (LastExecutionTicks - START_TICKS) / 10 ^ 7 ' 1 sec = 10000000 ticks
                    ' Are we throwing events?
                    If mvarFireEvents Then
                        RaiseEvent ExecuteResults(Me, mvarLastResult, Me.IsThreadActive)
                    End If
                End If

                ' ExecuteXMLReader and ExecuteDataset have no case here, so their connection is
                ' neither closed nor released.
                Select Case ExecutionType
                    ' Mind defining a behaviour for the cases handled explicitly
                    Case OlapExecuteTypeEnum.ExecuteNonQuery,
                         OlapExecuteTypeEnum.ExecuteScalar,
                         OlapExecuteTypeEnum.ExecuteReader,
                         OlapExecuteTypeEnum.ExecuteCellset,
                         OlapExecuteTypeEnum.ExecuteXMLData
                        ' The former types of execution request an ADO connection from the Connections pool and ...
                        ' ... the release of the current ADO connections must be decided at the call of the Execute method
                        If CloseOlapConnection Then
                            'The client does not expect to execute another command using the same Session ID.
                            'Therefore, an application can release the ADO connection to the pool, if allowed by the caller.
                            mvarConnection.OlapConnection.Close(False)
                        End If
                        ' ReleaseConnection also works from inside the background thread, so a
                        ' threaded run hands its connection back when it finishes.
                        If ReleaseOlapConnection Then
                            ' The caller can require that we release the connection locked by this instance.
                            ' However we may want to throw an error if requesting to close the Olap Connection and release it from the pool at a single stroke.
                            ReleaseConnection(CloseOlapConnection)
                        End If
                End Select

            Else
                mvarIsActive = False
                If mvarLastError Is Nothing Then
                    mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, "Could not connect to the server", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                End If
                ' Are we throwing events?
                If mvarFireEvents Then
                    RaiseEvent ExecuteError(Me, Me.IsThreadActive, mvarLastError)
                End If
            End If

            ' Release resources
            Try
                ' The AdomdCommand is disposed at the end of every execution, whether it
                ' succeeded, failed or had no connection. It is then replaced by a new command
                ' with the same text, type and timeout.
                If mvarOlapCommand IsNot Nothing Then
                    mvarOlapCommand.Dispose()
                    mvarOlapCommand = New AdomdCommand(mvarCommandText)
                    mvarOlapCommand.CommandType = mvarCommandType
                    mvarOlapCommand.CommandTimeout = mvarCommandTimeout
                End If
            Catch ex As Exception
            End Try

            Return mvarLastResult

        End Function

        Friend Sub AddParameters(ByRef MyParameters As Parameters)

            Dim OlapParameter As AdomdParameter
            Dim MyParameter As Parameter

            Try
                ' Check if MyParameters is validly initialized:
                If MyParameters Is Nothing Then Exit Sub
                ' Check Command:
                If OlapCommand Is Nothing Then Exit Sub
                ' Clear current parameters from the ado.net command
                OlapCommand.Parameters.Clear()
                ' Add new parameters
                For Each MyParameter In MyParameters
                    ' Existing parameters are cleared first. An exception stops the loop silently,
                    ' leaving only the parameters added so far.
                    OlapParameter = OlapCommand.Parameters.Add(New AdomdParameter)
                    OlapParameter.ParameterName = MyParameter.ParameterName
                    OlapParameter.Value = MyParameter.Value
                Next
            Catch ex As Exception
            End Try

        End Sub

#Region " Private Methods "

        ''' <summary>
        ''' Callers pass -1 or the requested lifetime through to the connection pool unchanged.
        ''' </summary>
        Private Function GetOlapConnection(ByVal LifetimeInMinutes As Integer) As Connection

            Dim AllocatedConnection As Connection = Nothing

            Try
                ' Get a connection from the pool
                AllocatedConnection = mvarService.ConnectionPool.GetConnection(mvarSessionID, mvarConnectionString, mvarFireEvents, LifetimeInMinutes, mvarLastError)
                ' Assign the connection to the OLE DB command
                If AllocatedConnection IsNot Nothing Then
                    ' The pooled connection is attached to the command before opening. Only a
                    ' Closed connection is opened, and any other state is used as it is.
                    mvarOlapCommand.Connection = AllocatedConnection.OlapConnection
                    ' Try to open the connection
                    If mvarOlapCommand.Connection.State = ConnectionState.Closed Then mvarOlapCommand.Connection.Open()
                End If
            Catch ex As Exception
                ' Sth happened in MSOlap80. Could not connect to database
                mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
            End Try

            Return AllocatedConnection

        End Function

        ' this method only relies on the olapCommand and doesn't explicitly call adoConnection methods or properties!
        Private Function CreateDataAdapter(ByVal LifetimeInMinutes As Integer) As AdomdDataAdapter

            Dim DA As AdomdDataAdapter

            ' Clearing here means an error recorded while getting the connection belongs to this
            ' call only.
            ResetErrors() ' <- this instruction prevents errors after the command execution to cascade to other
            ' execution requests from the same session with a different command ID!

            Try
                mvarConnection = GetOlapConnection(LifetimeInMinutes)
                ' Instantiate the DataAdapter
                DA = New AdomdDataAdapter(mvarOlapCommand)
            Catch ex As AdomdException
                ' nop: the behaviour for ADO and ADOMD.net is different here: calls to the FIll method with an active connection throw no errors.
            Catch ex As Exception
                ' Port the exception  
                mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
            End Try

            Return DA

        End Function

        Private Function CreateDatasetWithSelectDataAdapter(ByVal CloseOlapConnection As Boolean _
                                                         , ByVal LifetimeInMinutes As Integer) As DataSet

            Dim DA As AdomdDataAdapter

            ' Errors recorded before this call are discarded here, so HasErrors afterwards
            ' reflects only this fill.
            ResetErrors() ' <- this instruction prevents errors after the command execution to cascade to other
            ' execution requests from the same session with a different command ID!

            Dim DS As DataSet = New DataSet()
            Try
                mvarConnection = GetOlapConnection(LifetimeInMinutes)
                ' Instantiate the DataAdapter
                DA = New AdomdDataAdapter(mvarOlapCommand)
                ' Fill runs on the connection attached by GetOlapConnection. ReleaseConnection is
                ' reached when Fill succeeds or throws an AdomdException.
                DA.Fill(DS)
                ' Release the connection
                ReleaseConnection(CloseOlapConnection)
            Catch ex As AdomdException
                mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                ReleaseConnection(CloseOlapConnection)
            Catch ex As Exception
                ' Port the exception  
                mvarLastError = New ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.High, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
            End Try

            Return DS

        End Function

        Private Sub ResetResults()
            Try
                ' If LastResult is Nothing, the cast yields Nothing and the member call throws.
                ' The catch swallows this, since there is nothing to close.
                Select Case mvarLastExecutionType
                    Case OlapExecuteTypeEnum.ExecuteReader
                        ' Check if reader is closed:
                        If Not CType(mvarLastResult, AdomdDataReader).IsClosed Then
                            ' Close the reader
                            CType(mvarLastResult, AdomdDataReader).Close()
                        End If
                    Case OlapExecuteTypeEnum.ExecuteXMLReader
                        ' Close reader
                        CType(mvarLastResult, System.Xml.XmlReader).Close()
                End Select
                ' Only reached when closing did not throw.
                mvarLastResult = Nothing
            Catch ex As Exception
                ' nop
            End Try
        End Sub

        Private Sub ResetErrors()
            mvarLastError = Nothing
        End Sub

#End Region

#End Region

#Region " Execute Thread "

        ''' <summary>
        ''' Holds the arguments for one background execution and the thread that runs it. Each
        ''' Command owns exactly one instance, created in the constructor.
        ''' </summary>
        <Serializable()> _
        Private Class ExecuteThread

            Private mvarCommand As Command
            Private mvarCloseOlapConnection As Boolean
            Private mvarReleaseOlapConnection As Boolean
            Private mvarLifetimeInMilliseconds As Integer
            Private mvarThread As Thread
            Private mvarIsCancelled As Boolean

            Friend Sub New(ByRef Command As Command)
                mvarCommand = Command
            End Sub

            Friend ReadOnly Property IsAlive() As Boolean
                Get
                    If mvarThread IsNot Nothing Then
                        Return mvarThread.IsAlive
                    Else
                        Return False
                    End If
                End Get
            End Property

            Friend ReadOnly Property IsCurrentThread() As Boolean
                Get
                    Return mvarThread IsNot Nothing AndAlso mvarThread Is Thread.CurrentThread
                End Get
            End Property

            Friend ReadOnly Property IsCancelled() As Boolean
                Get
                    Return mvarIsCancelled
                End Get
            End Property

            Friend Sub RunThread(ByVal CloseOlapConnection As Boolean, _
                                 ByVal ReleaseOlapConnection As Boolean, _
                                 ByVal LifetimeInMilliseconds As Integer)
                ' Starting a new run aborts any previous one, so one ExecuteThread never drives
                ' two executions at once.
                If mvarThread IsNot Nothing Then CancelThread()
                mvarThread = New Thread(AddressOf RunCommand)
                mvarCloseOlapConnection = CloseOlapConnection
                mvarReleaseOlapConnection = ReleaseOlapConnection
                mvarLifetimeInMilliseconds = LifetimeInMilliseconds
                ' A background thread does not keep the process alive on shutdown.
                mvarThread.IsBackground = True
                mvarThread.Start()
            End Sub

            Friend Sub CancelThread()
                Try
                    If mvarThread IsNot Nothing Then
                        If mvarThread.IsAlive Then
                            ' Abort raises ThreadAbortException inside ExecuteCommand. Join waits
                            ' until the thread has fully ended before the method returns.
                            mvarThread.Abort()
                            mvarThread.Join()
                            ' Set only when a live thread was aborted. No shown code resets it.
                            mvarIsCancelled = True
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Sub

            Private Sub RunCommand()
                ' The background thread reads the stored ExecutionType, CommandTimeout and
                ' FireEvents. Execute stores its CommandTimeout argument before starting the
                ' thread, and forces FireEvents to True.
                mvarCommand.ExecuteCommand(mvarCommand.ExecutionType, mvarCommand.CommandTimeout, mvarCommand.FireEvents, mvarCloseOlapConnection, mvarReleaseOlapConnection, mvarLifetimeInMilliseconds)
            End Sub

        End Class

#End Region

    End Class

End Namespace
