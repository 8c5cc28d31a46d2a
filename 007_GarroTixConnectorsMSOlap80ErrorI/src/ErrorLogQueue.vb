Imports System.IO
Imports System.Threading

''' <summary>
''' Thread-safe queue of errors with an interval setting.
''' </summary>
''' <remarks>The shared VirtualErrorInfoBase.ErrorLogQueue property holds the standard queue used by all error objects. If you choose (or need) to instantiate the queue yourself rather than use the standard one, unregister the standard queue (VirtualErrorInfoBase.ErrorLogQueue = Nothing).</remarks>
<Serializable()> _
Partial Public Class ErrorLogQueue
    Implements IDisposable

    ' Declared module name values
    Private Const DECLARED_MODULE_NAME As String = "GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorLogQueue"

    ' Constants
    Private Const DEFAULT_QUEUE_LENGTH As Integer = 20
    ''' <summary>
    ''' Seconds. The constructors substitute this value for a non-positive Interval.
    ''' </summary>
    Private Const DEFAULT_INTERVAL As Long = 60
    Private Const AUTO_WRITE_QUEUE_LENGTH As Integer = 5 'auto-save with less-than-initial length queue

    ''' <summary>
    ''' Raised while Add holds the lock, on the adding thread. Monitor is re-entrant, so a handler
    ''' may call Add or ResetQueue on the same thread.
    ''' </summary>
    Public Event QueueChanged()
    ''' <summary>
    ''' Raised after a successful write and before the queue is replaced.
    ''' </summary>
    Public Event LogChanged()

    'mvarLogFilename - used with ErrorLogTargetEnum.File, defines the output filename for the error file.
    'mvarLogConnectionString - history table connection string used with ErrorLogTargetEnum.Database
    'mvarLogUserID - optional user identifier for logging purposes
    'mvarInterval - number of seconds between automatic logs
    'mvarErrorQueue - the error queue
    'mvarLogTarget - define the output target type for the error logging
    Private mvarInterval As Long
    ''' <summary>
    ''' Fixed at construction. It decides which Parameters the constructor reads and which writer
    ''' WriteQueuedMessages uses.
    ''' </summary>
    Private mvarLogTarget As ErrorLogTargetEnum
    Private mvarLogFilename As String
    ''' <summary>
    ''' Used both as the event log name and as its event source name.
    ''' </summary>
    Private mvarLogName As String
    Private mvarLogConnectionString As String
    Private mvarLogUserID As String
    Private mvarLogSqlProcedureName As String
    Private mvarLogDataService As IErrorLogDataService
    Private mvarLogApplication As IErrorLogApplication
    ''' <summary>
    ''' ResetQueue replaces this object rather than clearing it. A reference taken earlier through
    ''' ErrorQueue keeps the old entries.
    ''' </summary>
    Private mvarErrorQueue As Queue
    ''' <summary>
    ''' Only the File target reads this. The Windows log always uses ToText, and the Database and
    ''' Application targets receive the raw queue.
    ''' </summary>
    Private mvarErrorLogFormat As ErrorLogFormatEnum

    ' Constructor parameters by target:
    ' [File]: One parameter: FilePath
    ' [Windows]: One parameter: LogName
    ' [Database]: 4 parameters: DataService (IErrorLogDataService), Database Connect String, UserID, SQL procedure name
    ' [Application]: One parameter (IErrorLogApplication)
#Region "options"
    ''' <summary>
    ''' Returns the type of target that the error log queue services
    ''' </summary>
    Public ReadOnly Property LogTarget() As ErrorLogTargetEnum
        Get
            Return mvarLogTarget
        End Get
    End Property

    ''' <summary>
    ''' The interval at which the application will commit the contents of the error stack to target
    ''' </summary>
    Public Property Interval() As Long
        Get
            Return mvarInterval
        End Get
        Set(ByVal value As Long)
            ' Unlike the constructors, this setter accepts zero or negative values unchanged.
            mvarInterval = value
        End Set
    End Property
#End Region

#Region "queue state"
    ''' <summary>
    ''' Error queue object - queue of error information.
    ''' </summary>
    ''' <remarks>
    ''' It is recommended that you do NOT directly modify the *members* of this object (calling .Clear, etc).
    ''' Use .ResetQueue() method instead, as this method also implements the Thread/Lock functionality.
    ''' </remarks>
    Public ReadOnly Property ErrorQueue() As Queue
        Get
            Return mvarErrorQueue
        End Get
    End Property
#End Region

#Region "destination"
    ''' <summary>
    ''' Filename for a text output file (if output type is File)
    ''' </summary>
    Public ReadOnly Property LogFilename() As String
        Get
            Return mvarLogFilename
        End Get
    End Property

    ''' <summary>
    ''' Connection string to use to insert records into the history table (if output target is Database)
    ''' </summary>
    Public ReadOnly Property LogConnectionString() As String
        Get
            Return mvarLogConnectionString
        End Get
    End Property

    ''' <summary>
    ''' The UserID (if output is database target)
    ''' </summary>
    Public ReadOnly Property LogUserID() As String
        Get
            Return mvarLogUserID
        End Get
    End Property

    ''' <summary>
    ''' Object to use to persist the errorinfo to the database
    ''' </summary>
    Public ReadOnly Property LogDataService() As IErrorLogDataService
        Get
            Return mvarLogDataService
        End Get
    End Property

    ''' <summary>
    ''' Instance of an application to which the calling error object will directly send error information.
    ''' </summary>
    ''' <remarks>
    ''' You must implement IErrorLogApplication to interface with your main application in order to use this functionality.
    ''' </remarks>
    Public ReadOnly Property LogApplication() As IErrorLogApplication
        Get
            Return mvarLogApplication
        End Get
    End Property
#End Region

#Region "format"
    ''' <summary>
    ''' Output text format for output (if output as text is set)
    ''' </summary>
    Public Property LogFormat() As ErrorLogFormatEnum
        Get
            Return mvarErrorLogFormat
        End Get
        Set(ByVal Value As ErrorLogFormatEnum)
            mvarErrorLogFormat = Value
        End Set
    End Property
#End Region

#Region "thread-variables"
    ''' <summary>
    ''' One writer per queue, created last in every constructor because Add calls into it.
    ''' </summary>
    Private mvarLogWriter As LogWriter

    'separates thread functionality from the queue
    Partial Private Class LogWriter
        Private mvarThread As Thread
        Private mvarParent As ErrorLogQueue
        Private mvarIsCancelled As Boolean

        Public Sub New(ByRef Parent As ErrorLogQueue)
            mvarParent = Parent
        End Sub

        Public ReadOnly Property IsAlive() As Boolean
            Get
                ' False until a thread has been assigned.
                Return Not mvarThread Is Nothing AndAlso mvarThread.IsAlive
            End Get
        End Property

        Public ReadOnly Property IsCancelled() As Boolean
            Get
                Return mvarIsCancelled
            End Get
        End Property

        ''' <summary>
        ''' Returns True only after a live thread was aborted and joined. A failed abort leaves the
        ''' flag as it was.
        ''' </summary>
        Public Function CancelThread() As Boolean
            Try
                ' With no live thread nothing happens, and the current flag is returned.
                If Not mvarThread Is Nothing AndAlso mvarThread.IsAlive Then
                    mvarThread.Abort()
                    ' Waits for the aborted thread to finish unwinding before the flag is set.
                    mvarThread.Join()
                    mvarIsCancelled = True
                End If
            Catch oException As Exception
                'do nothing with canceled thread
            End Try
            Return mvarIsCancelled
        End Function
    End Class
#End Region

#Region "constructors"
    ''' <summary>
    ''' Instantiate a standard error log queue within your calling object to minimize errors with persistence before object destruction and other issues.
    ''' </summary>
    ''' <param name="LogTarget"></param>
    ''' <param name="Parameters"></param>
    Public Sub New(ByVal LogTarget As ErrorLogTargetEnum, ByVal ParamArray Parameters() As Object)
        ' Parameters are read by position for the target. Too few throw IndexOutOfRangeException,
        ' and an object of the wrong type for an interface throws InvalidCastException.
        mvarLogTarget = LogTarget

        mvarInterval = DEFAULT_INTERVAL
        mvarErrorLogFormat = ErrorLogFormatEnum.Text

        ' The queue must exist before the handlers are attached, because the application may raise
        ' RequestQueueMembers as soon as AddHandler runs.
        ResetQueue()

        Select Case mvarLogTarget
            Case ErrorLogTargetEnum.File
                mvarLogFilename = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.WindowsLog
                mvarLogName = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.Database 'database
                mvarLogDataService = CType(Parameters(0), IErrorLogDataService)
                mvarLogConnectionString = CType(Parameters(1), String)
                mvarLogUserID = CType(Parameters(2), String)
                mvarLogSqlProcedureName = CType(Parameters(3), String)
            Case ErrorLogTargetEnum.Application
                mvarLogApplication = CType(Parameters(0), IErrorLogApplication)
                ' Once subscribed, the application holds a reference to this queue and keeps it
                ' alive until UnregisterListener is raised.
                AddHandler mvarLogApplication.RequestQueueMembers, AddressOf WriteQueueToApplicationHandler
                AddHandler mvarLogApplication.UnregisterListener, AddressOf UnregisterLogApplication
        End Select

        mvarLogWriter = New LogWriter(Me)
    End Sub

    ''' <summary>
    ''' Like the first constructor, but with an explicit Interval. Zero or negative falls back to
    ''' 60.
    ''' </summary>
    Public Sub New(ByVal LogTarget As ErrorLogTargetEnum, ByVal Interval As Long, ByVal ParamArray Parameters() As Object)
        If Interval <= 0 Then Interval = DEFAULT_INTERVAL

        mvarLogTarget = LogTarget
        mvarInterval = Interval
        mvarErrorLogFormat = ErrorLogFormatEnum.Text

        ResetQueue()

        Select Case mvarLogTarget
            Case ErrorLogTargetEnum.File
                mvarLogFilename = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.WindowsLog
                mvarLogName = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.Database 'database
                mvarLogDataService = CType(Parameters(0), IErrorLogDataService)
                mvarLogConnectionString = CType(Parameters(1), String)
                mvarLogUserID = CType(Parameters(2), String)
                mvarLogSqlProcedureName = CType(Parameters(3), String)
            Case ErrorLogTargetEnum.Application
                mvarLogApplication = CType(Parameters(0), IErrorLogApplication)
                AddHandler mvarLogApplication.RequestQueueMembers, AddressOf WriteQueueToApplicationHandler
                AddHandler mvarLogApplication.UnregisterListener, AddressOf UnregisterLogApplication
        End Select

        mvarLogWriter = New LogWriter(Me)
    End Sub

    ''' <summary>
    ''' Like the first constructor, but with an explicit output format.
    ''' </summary>
    Public Sub New(ByVal LogTarget As ErrorLogTargetEnum, ByVal ErrorLogFormat As ErrorLogFormatEnum, ByVal ParamArray Parameters() As Object)
        mvarLogTarget = LogTarget

        mvarInterval = DEFAULT_INTERVAL
        mvarErrorLogFormat = ErrorLogFormat

        ResetQueue()

        Select Case mvarLogTarget
            Case ErrorLogTargetEnum.File
                mvarLogFilename = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.WindowsLog
                mvarLogName = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.Database 'database
                mvarLogDataService = CType(Parameters(0), IErrorLogDataService)
                mvarLogConnectionString = CType(Parameters(1), String)
                mvarLogUserID = CType(Parameters(2), String)
                mvarLogSqlProcedureName = CType(Parameters(3), String)
            Case ErrorLogTargetEnum.Application
                mvarLogApplication = CType(Parameters(0), IErrorLogApplication)
                AddHandler mvarLogApplication.RequestQueueMembers, AddressOf WriteQueueToApplicationHandler
                AddHandler mvarLogApplication.UnregisterListener, AddressOf UnregisterLogApplication
        End Select

        mvarLogWriter = New LogWriter(Me)
    End Sub

    ''' <summary>
    ''' Explicit format and Interval. A non-positive Interval falls back to 60.
    ''' </summary>
    Public Sub New(ByVal LogTarget As ErrorLogTargetEnum, ByVal ErrorLogFormat As ErrorLogFormatEnum, ByVal Interval As Long, ByVal ParamArray Parameters() As Object)
        If Interval <= 0 Then Interval = DEFAULT_INTERVAL

        mvarLogTarget = LogTarget
        mvarInterval = Interval
        mvarErrorLogFormat = ErrorLogFormat

        ResetQueue()

        Select Case mvarLogTarget
            Case ErrorLogTargetEnum.File
                mvarLogFilename = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.WindowsLog
                mvarLogName = CType(Parameters(0), String)
            Case ErrorLogTargetEnum.Database 'database
                mvarLogDataService = CType(Parameters(0), IErrorLogDataService)
                mvarLogConnectionString = CType(Parameters(1), String)
                mvarLogUserID = CType(Parameters(2), String)
                mvarLogSqlProcedureName = CType(Parameters(3), String)
            Case ErrorLogTargetEnum.Application
                mvarLogApplication = CType(Parameters(0), IErrorLogApplication)
                AddHandler mvarLogApplication.RequestQueueMembers, AddressOf WriteQueueToApplicationHandler
                AddHandler mvarLogApplication.UnregisterListener, AddressOf UnregisterLogApplication
        End Select

        mvarLogWriter = New LogWriter(Me)
    End Sub
#End Region

#Region "read/write"
    ''' <summary>
    ''' Resets the standard errorQueue - needed in the case that you use the standard queue as a class-instantiated object
    ''' </summary>
    Public Sub ResetQueue()
        'lock the object to prevent add code from executing before we complete reset
        Monitor.Enter(Me)

        ' The initial capacity is 20 and grows as needed. A new object is assigned so that holders
        ' of the old one are unaffected.
        mvarErrorQueue = New Queue(DEFAULT_QUEUE_LENGTH)

        ' Pulse wakes only threads blocked in Monitor.Wait on this object and does not release the
        ' lock; Exit does.
        Monitor.Pulse(Me)
        Monitor.Exit(Me)
    End Sub

    ''' <summary>
    ''' Adds the selected error object to the calling error queue
    ''' </summary>
    ''' <param name="ErrorObject"></param>
    ''' <remarks>
    ''' If the error queue is set to NOTHING, this function will operate without notice. Use .IsLogEnabled static property to verify availability of the callstack.
    ''' </remarks>
    Public Sub Add(ByRef ErrorObject As VirtualErrorInfoBase)
        ' Returns silently, with no exception, if there is no queue.
        If mvarErrorQueue Is Nothing Then Exit Sub
        ' Records of type None or Information are dropped here and never reach any target.
        If Not ErrorObject.IsError Then Exit Sub 'only add entries flagged as errors

        ' The structure is built before the lock is taken, so other adders are not held up while
        ' it is built.
        Dim current As IErrorInfoBase

        'store the serializable structure rather than the virtual class
        current = ErrorObject.ToStructure

        'block access to the queue -> this will be a blocking operator.
        Monitor.Enter(Me)

        mvarErrorQueue.Enqueue(current)

        RaiseEvent QueueChanged()

        ' Called while this thread still holds the lock. The write methods wait at most 500 ms for
        ' it.
        mvarLogWriter.RunThread()

        Monitor.Pulse(Me)
        Monitor.Exit(Me)
    End Sub
#End Region

#Region "write"
    ''' <summary>
    ''' The queue is replaced only after a write reports success. On failure the entries stay for
    ''' the next attempt.
    ''' </summary>
    Friend Sub WriteQueuedMessages()
        Select Case mvarLogTarget
            Case ErrorLogTargetEnum.File
                If WriteQueueToFile() Then
                    RaiseEvent LogChanged()
                    ResetQueue()
                End If
            Case ErrorLogTargetEnum.WindowsLog
                If WriteQueueToWindowsLog() Then
                    RaiseEvent LogChanged()
                    ResetQueue()
                End If
            Case ErrorLogTargetEnum.Database
                If WriteQueueToDatabase() Then
                    RaiseEvent LogChanged()
                    ResetQueue()
                End If
            Case ErrorLogTargetEnum.Application
                If WriteQueueToApplication() Then
                    RaiseEvent LogChanged()
                    ResetQueue()
                End If
        End Select
    End Sub

#Region "errorlog targets"
    ' Write - as method rather than object output - directs the serializable error to a file via the selected input params.
    Private Function WriteQueueToFile() As Boolean
        Dim oException As ApplicationError
        ' In VB a Nothing string equals "", so both empty and Nothing return False and keep the
        ' queue.
        If mvarLogFilename = "" Then Return False 'ending condition - no filename to write to

        ' If the lock is not obtained within 500 ms, the result stays False and the queue is kept.
        If Monitor.TryEnter(Me, 500) Then
            Try
                Dim streamWriter As StreamWriter

                Dim data As String

                data = PrepareFileData()
                ' An empty queue yields empty data and still returns True, so the queue is reset
                ' without touching the file.
                If data <> "" Then
                    'create text file for line to be entered :
                    streamWriter = File.AppendText(mvarLogFilename)
                    Try
                        streamWriter.Write(data)
                        streamWriter.Flush()
                    Finally
                        streamWriter.Close()
                    End Try
                End If

                WriteQueueToFile = True
            Catch oEx As Exception
                ' Any failure leaves the result False, so the entries stay queued.
                oException = New ApplicationError(ErrorTypeEnum.Exception, _
                                ErrorSeverityEnum.High, oEx, DECLARED_MODULE_NAME)
            End Try
            ' Runs after success or a caught failure, releasing the lock taken by TryEnter.
            Monitor.Pulse(Me)
            Monitor.Exit(Me)
        End If
    End Function

    Private Function WriteQueueToWindowsLog() As Boolean
        Dim oException As ApplicationError
        Dim LogEntryType As Diagnostics.EventLogEntryType
        Dim strLogEntry As String
        Dim pstrComputerName As String
        Dim current As IErrorInfoBase

        ' An empty or Nothing log name returns False and keeps the queue.
        If mvarLogName = "" Then Return False 'ending condition - no log name to write to

        If Monitor.TryEnter(Me, 500) Then
            Try
                pstrComputerName = Environment.MachineName
                ' An empty queue never sets the result, so it returns False and nothing is reset.
                For Each current In mvarErrorQueue
                    Select Case current.Type
                        Case ErrorTypeEnum.None, ErrorTypeEnum.Information
                            LogEntryType = Diagnostics.EventLogEntryType.Information
                        Case ErrorTypeEnum.Warning
                            LogEntryType = Diagnostics.EventLogEntryType.Warning
                        Case Else
                            LogEntryType = Diagnostics.EventLogEntryType.Error
                    End Select

                    strLogEntry = current.ToText(LogTarget)

                    Try
                        ' Creation is attempted for every entry. Once the source exists,
                        ' CreateEventSource throws and the error is ignored.
                        Dim oEventSource As New EventSourceCreationData(mvarLogName, mvarLogName)
                        oEventSource.MachineName = pstrComputerName
                        EventLog.CreateEventSource(oEventSource)
                    Catch oEx As Exception 'likely that the eventsource has been previously made
                    End Try

                    ' The source name equals the log name, matching the source registered above.
                    Using oLog As New EventLog(mvarLogName, pstrComputerName, _
                                             mvarLogName)
                        ' Every entry is written with event ID 1; only the entry type differs.
                        oLog.WriteEntry(strLogEntry, LogEntryType, 1)
                    End Using

                    WriteQueueToWindowsLog = True
                Next
            Catch oEx As Exception
                WriteQueueToWindowsLog = False
                oException = New ApplicationError(ErrorTypeEnum.Exception, _
                                ErrorSeverityEnum.High, oEx, DECLARED_MODULE_NAME)
            End Try
            Monitor.Pulse(Me)
            Monitor.Exit(Me)
        End If
    End Function

    Private Function WriteQueueToDatabase() As Boolean
        Dim oException As ApplicationError = Nothing
        ' Without a data service the result is False and the queue is kept.
        If mvarLogDataService Is Nothing Then Return False 'ending condition - no data service provided

        If Monitor.TryEnter(Me, 500) Then
            Try
                WriteQueueToDatabase = (mvarLogDataService.WriteErrorMessages(mvarLogConnectionString, _
                                                                                 mvarLogUserID, mvarErrorQueue, oException) _
                                       AndAlso oException Is Nothing)
            Catch oEx As Exception
                oException = New ApplicationError(ErrorTypeEnum.Exception, _
                                ErrorSeverityEnum.High, oEx, DECLARED_MODULE_NAME)
            End Try
            Monitor.Pulse(Me)
            Monitor.Exit(Me)
        End If
    End Function

    Private Function WriteQueueToApplication() As Boolean
        Dim oException As ApplicationError

        If mvarLogApplication Is Nothing Then Return False 'ending condition - no application to address
        If Monitor.TryEnter(Me, 500) Then
            Try
                ' A non-operational application returns False without building an error, so the
                ' queue is kept.
                If mvarLogApplication.IsOperational Then
                    ' The application receives this queue object itself. ResetQueue then assigns a
                    ' new one, so the object handed over keeps its entries.
                    If mvarLogApplication.AddQueueMembers(mvarErrorQueue) Then
                        WriteQueueToApplication = True
                    Else
                        'the queued errors could not be handed to the target application
                        oException = New ApplicationError("Error log queue", _
                                                          Environment.UserName, _
                                                          Environment.MachineName, _
                                                          mvarLogUserID, _
                                                          ErrorTypeEnum.Exception, _
                                                          ErrorSeverityEnum.High, _
                                                          Err.Number, _
                                                          "Could not add queued errors to the target application", _
                                                          DECLARED_MODULE_NAME, DECLARED_MODULE_NAME)
                    End If
                End If
            Catch oEx As Exception
                oException = New ApplicationError(ErrorTypeEnum.Exception, ErrorSeverityEnum.High, oEx, DECLARED_MODULE_NAME)
            End Try
            Monitor.Pulse(Me)
            Monitor.Exit(Me)
        End If
    End Function
#End Region

    Private Function PrepareFileData() As String
        Dim current As IErrorInfoBase
        ' The initial capacity is 32000 characters and grows as needed.
        Dim data As New Text.StringBuilder(32000)

        ' Records are concatenated with nothing between them. Any separator or enclosing element
        ' must come from ToText, ToXML or ToHtml.
        Select Case mvarErrorLogFormat
            Case ErrorLogFormatEnum.Text
                For Each current In mvarErrorQueue
                    data.Append(current.ToText(LogTarget))
                Next
            Case ErrorLogFormatEnum.XML
                For Each current In mvarErrorQueue
                    data.Append(current.ToXML)
                Next
            Case ErrorLogFormatEnum.Html
                For Each current In mvarErrorQueue
                    data.Append(current.ToHtml)
                Next
        End Select

        Return data.ToString
    End Function

    ''' <summary>
    ''' Disables the link between the LogApplication object and this object manually
    ''' </summary>
    Private Sub UnregisterLogApplication()
        ' A second call returns at once because the reference is already Nothing.
        If mvarLogApplication Is Nothing Then Exit Sub

        ' AddressOf the same method on this instance matches the delegate added in the
        ' constructor, so the right handler is removed.
        RemoveHandler mvarLogApplication.RequestQueueMembers, AddressOf WriteQueueToApplicationHandler
        RemoveHandler mvarLogApplication.UnregisterListener, AddressOf UnregisterLogApplication
        mvarLogApplication = Nothing
    End Sub

    ''' <summary>
    ''' Handler for RequestQueueMembers. Resets on success but, unlike WriteQueuedMessages, raises
    ''' no LogChanged.
    ''' </summary>
    Private Sub WriteQueueToApplicationHandler()
        If WriteQueueToApplication() Then ResetQueue()
    End Sub
#End Region

#Region "destructors"
    ''' <summary>
    ''' Makes one write attempt to the target. A failed write leaves the entries in memory; the
    ''' writer and the application link are not touched here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WriteQueuedMessages()
    End Sub

#End Region
End Class
