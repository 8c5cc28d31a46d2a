' Runs an MDX or XMLA command against an Analysis Services cube through ADOMD.NET, either on the
' caller's thread or on a BackgroundWorker, and reports the outcome through events. ExecuteQuery
' is the entry point: it checks that a cube or a ready cellset exists and raises ExecuteStart. It
' then either calls ExecuteCommand directly or starts the worker, whose DoWork handler runs
' GetCellSet and whose completion handler stores the result in Cellset. Both paths share one
' connection field that is opened on demand, closed after every run and kept for reuse, plus a
' command rebuilt on each run. Failures and, for XMLA commands, the raw response are left in
' LastError, and HasErrors decides whether ExecuteError or ExecuteComplete follows. CancelQuery,
' CancelThread and disposal of the worker release the command, and while a run is in progress they
' close the connection only for 2005-type servers.
#Region "Imports"

Imports System.ComponentModel
Imports Microsoft.AnalysisServices.AdomdClient

#End Region

''' <summary>
''' One instance serves one cube and is reused across runs; Dispose must be called to release the
''' worker and, through its Disposed handler, the command and the connection.
''' </summary>
Public Class CPAsynQuery
    Implements System.IDisposable

    ''' <summary>
    ''' Shared by both execution paths and kept between runs. ExecuteQuery may replace it with a
    ''' caller's connection, and ExecuteCommand and GetCellSet create it from the cube's database
    ''' only when it is Nothing. Every run closes it without discarding it, so the next run reopens
    ''' it through the Closed-state check. Disposal of the worker may dispose it, including a
    ''' connection that came from a caller.
    ''' </summary>
    Private mvarConnection As AdomdConnection
    ''' <summary>
    ''' Built fresh for each run from MdxCommand and disposed at the end of that run. The cancel
    ''' methods reach a command that is executing on the worker thread through this field.
    ''' </summary>
    Private mvarCommand As AdomdCommand

    'Multi cellset
    Private mvarCellset As Microsoft.AnalysisServices.AdomdClient.CellSet
    Private mvarCellset_1 As Microsoft.AnalysisServices.AdomdClient.CellSet
    Private mvarCellset_2 As Microsoft.AnalysisServices.AdomdClient.CellSet
    Private mvarCellset_3 As Microsoft.AnalysisServices.AdomdClient.CellSet
    'Multi cellset ends

    Private mvarCube As Cube
    ''' <summary>
    ''' Sent as the command text without changes; when the trimmed text starts with &lt; and ends
    ''' with &gt; and the database reports itself connected, the background path sends it as XMLA
    ''' rather than as a cellset query.
    ''' </summary>
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Chooses the path taken by ExecuteQuery: True runs GetCellSet on the BackgroundWorker, False
    ''' runs ExecuteCommand on the calling thread.
    ''' </summary>
    Private mvarExecuteInNewThread As Boolean
    ''' <summary>
    ''' Start and end hold raw DateTime.Now tick counts (100-nanosecond units) in Doubles; only the
    ''' execution time is converted to seconds.
    ''' </summary>
    Private mvarQueryStartTime As Double
    Private mvarQueryEndTime As Double
    Private mvarQueryExecutionTime As Double
    ''' <summary>
    ''' Holds both real failures and, after an XMLA command, an informational entry carrying the
    ''' server's response. Any non-Nothing value makes HasErrors True, so the completion code raises
    ''' ExecuteError in both cases.
    ''' </summary>
    Private mvarErrorInfo As ErrorInfo.VirtualErrorInfoBase

    ''' <summary>
    ''' Copied into AdomdParameters by name and value each time a command is built; Nothing or an
    ''' empty collection adds no parameters.
    ''' </summary>
    Private mvarParameters As Parameters

    Private mvarIsInternalQuery As Boolean

    Private WithEvents mvarBackgroundWorker As BackgroundWorker
    ''' <summary>
    ''' Set only by CancelQuery while the worker is busy, and reset by ExecuteQuery once a run
    ''' passes the cube check.
    ''' </summary>
    Private mvarIsCancelled As Boolean

    ''' <summary>
    ''' ExecuteStart comes from ExecuteQuery. ExecuteError comes from ExecuteQuery's cube check,
    ''' from CancelQuery failures, from ExecuteCommand, or from OnRunWorkerCompleted.
    ''' ExecuteComplete comes from ExecuteCommand on the calling thread or from OnRunWorkerCompleted
    ''' for worker runs. ExecuteCancelled comes from CancelQuery, and from OnRunWorkerCompleted when
    ''' GetCellSet saw a pending cancellation.
    ''' </summary>
    Public Event ExecuteStart(ByRef MyCPAsynQuery As CPAsynQuery)
    Public Event ExecuteError(ByRef MyCPAsynQuery As CPAsynQuery)
    Public Event ExecuteComplete(ByRef MyCPAsynQuery As CPAsynQuery)
    Public Event ExecuteCancelled(ByRef MyCPAsynQuery As CPAsynQuery)
    Public Event ExecuteCancelling(ByRef MyCPAsynQuery As CPAsynQuery)

    ''' <summary>
    ''' Only the cube comes from the caller. The worker is created once here and reused for every
    ''' background run. Cancellation is enabled because CancelQuery, ExecuteQuery and the Disposed
    ''' handler call CancelAsync after checking this flag.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube)

        mvarIsDisposed = False

        mvarConnection = Nothing
        mvarCommand = Nothing
        mvarCellset = Nothing
        mvarParameters = Nothing
        mvarIsInternalQuery = False
        mvarIsCancelled = False
        mvarCube = MyCube
        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0
        mvarMdxCommand = ""
        mvarExecuteInNewThread = False
        mvarErrorInfo = Nothing

        mvarBackgroundWorker = New BackgroundWorker()
        mvarBackgroundWorker.WorkerSupportsCancellation = True
        mvarBackgroundWorker.WorkerReportsProgress = True

    End Sub

#Region "Disposable Pattern Implimentation"
    Private mvarIsDisposed As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.mvarIsDisposed Then
            If disposing Then
                If Not mvarBackgroundWorker Is Nothing Then
                    mvarBackgroundWorker.Dispose()
                End If
            End If
        End If
        ' Set outside the disposing check, so a call with disposing False also marks the object
        ' disposed without releasing the worker.
        Me.mvarIsDisposed = True
    End Sub
#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.mvarIsDisposed
        End Get
    End Property
    ''' <summary>
    ''' True only after CancelQuery found the worker busy; a cancel made through CancelThread or
    ''' through disposal does not set it.
    ''' </summary>
    ReadOnly Property IsCancelled() As Boolean
        Get
            Return mvarIsCancelled
        End Get
    End Property
#End Region

    Public ReadOnly Property Connection() As AdomdConnection
        Get
            Return mvarConnection
        End Get
    End Property
    Public ReadOnly Property BackgroundWorker() As BackgroundWorker
        Get
            Return mvarBackgroundWorker
        End Get
    End Property

    Public ReadOnly Property Command() As AdomdCommand
        Get
            Return mvarCommand
        End Get
    End Property

    ''' <summary>
    ''' Reflects the background worker only. A synchronous ExecuteCommand run leaves it False, so
    ''' CancelQuery does nothing for such a run.
    ''' </summary>
    Public ReadOnly Property IsBusy() As Boolean
        Get
            Return mvarBackgroundWorker.IsBusy
        End Get
    End Property

    ''' <summary>
    ''' Raw tick count taken from DateTime.Now at the start of the last run, not a time in seconds;
    ''' ExecuteQuery resets it to 0.
    ''' </summary>
    Public ReadOnly Property QueryStartTime() As Double
        Get
            Return mvarQueryStartTime
        End Get
    End Property

    Public ReadOnly Property QueryEndTime() As Double
        Get
            Return mvarQueryEndTime
        End Get
    End Property

    Public ReadOnly Property LastError() As ErrorInfo.VirtualErrorInfoBase
        Get
            Return mvarErrorInfo
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    ''' <summary>
    ''' Seconds as a Double. For example, a start of 10,000,000 ticks and an end of 35,000,000 ticks
    ''' give 25,000,000 / TicksPerSecond (10,000,000) = 2.5.
    ''' </summary>
    Public ReadOnly Property QueryExecutionTime() As Double
        Get
            Return mvarQueryExecutionTime
        End Get
    End Property

    Public Property MdxCommand() As String
        Set(ByVal Value As String)
            mvarMdxCommand = Value
        End Set
        Get
            Return mvarMdxCommand
        End Get
    End Property

    Public Property ExecuteInNewThread() As Boolean
        Set(ByVal Value As Boolean)
            mvarExecuteInNewThread = Value
        End Set
        Get
            Return mvarExecuteInNewThread
        End Get
    End Property

    ''' <summary>
    ''' True whenever LastError holds anything, including the informational entry left by a
    ''' successful XMLA command, so handlers must inspect LastError rather than treat this as a
    ''' plain failure flag.
    ''' </summary>
    ReadOnly Property HasErrors() As Boolean
        Get
            If mvarErrorInfo Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    'Multicellset
    Public Property Cellset() As CellSet
        Set(ByVal Value As CellSet)
            ' A cellset set before a background run makes GetCellSet return it without querying,
            ' which is why ExecuteQuery accepts a Nothing cube when this is set. GetCellSet never
            ' clears it, so it must be set to Nothing before a new background query.
            mvarCellset = Value
        End Set
        Get
            Return mvarCellset
        End Get
    End Property

    Public Property Cellset_1() As CellSet
        Set(ByVal Value As CellSet)
            mvarCellset_1 = Value
        End Set
        Get
            Return mvarCellset_1
        End Get
    End Property

    Public Property Cellset_2() As CellSet
        Set(ByVal Value As CellSet)
            mvarCellset_2 = Value
        End Set
        Get
            Return mvarCellset_2
        End Get
    End Property

    Public Property Cellset_3() As CellSet
        Set(ByVal Value As CellSet)
            mvarCellset_3 = Value
        End Set
        Get
            Return mvarCellset_3
        End Get
    End Property
    'Multicellset ends

    Public Property Parameters() As Parameters
        Set(ByVal Value As Parameters)
            mvarParameters = Value
        End Set
        Get
            Return mvarParameters
        End Get
    End Property

    Public Property IsInternalQuery() As Boolean
        Set(ByVal Value As Boolean)
            mvarIsInternalQuery = Value
        End Set
        Get
            Return mvarIsInternalQuery
        End Get
    End Property

    ''' <summary>
    ''' Precondition: Cube or Cellset must be set; otherwise ExecuteError is raised with code 1000
    ''' and nothing runs. A Nothing connection argument keeps the stored connection, so the one from
    ''' an earlier run is reused.
    ''' </summary>
    Public Sub ExecuteQuery(ByRef MyConnection As AdomdConnection)
        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0

        Try

            ' Cleared before the cube check, so LastError after this call refers only to this run.
            mvarErrorInfo = Nothing

            If Me.Cube Is Nothing AndAlso Me.Cellset Is Nothing Then
                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.UseInterface, _
                                            ErrorInfo.ErrorSeverityEnum.Severe, _
                                            1000, _
                                            "Could not find the cube", Me.GetType.Name, "CubePlayer")
                RaiseEvent ExecuteError(Me)
                Exit Sub
            End If

            RaiseEvent ExecuteStart(Me)

            mvarIsCancelled = False

            If Not MyConnection Is Nothing Then
                mvarConnection = MyConnection
            End If

            ' RunWorkerAsync resets CancellationPending, so the CancelAsync just before it does
            ' not cancel the run being started. When the worker is still busy, RunWorkerAsync
            ' throws InvalidOperationException, which the Catch below discards without raising any
            ' further event.
            If ExecuteInNewThread Then
                If Me.BackgroundWorker.WorkerSupportsCancellation Then
                    Me.BackgroundWorker.CancelAsync()
                End If
                Me.BackgroundWorker.RunWorkerAsync()
            Else
                ' The synchronous run is skipped while a worker run is in progress; ExecuteStart
                ' has already been raised in either case.
                If Not Me.IsBusy Then
                    ExecuteCommand()
                End If
            End If

        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' Acts only while the worker is busy. It cancels the shared command from the calling thread
    ''' while the worker thread may be executing it, and then raises ExecuteCancelled without
    ''' waiting for the worker.
    ''' </summary>
    Public Sub CancelQuery()

        If Me.IsBusy Then
            If Me.BackgroundWorker.WorkerSupportsCancellation Then
                Me.BackgroundWorker.CancelAsync()
            End If
            mvarIsCancelled = True

            Try

                ' Only 2005-type servers have their connection closed here; for other server types
                ' the connection stays open until GetCellSet closes it at the end of its run.
                If Me.Cube.ServerType = OlapServerType.MSOLAPServer_2005 Then

                    If Not mvarCommand Is Nothing Then
                        mvarCommand.Cancel()
                        mvarCommand.Dispose()
                        mvarCommand = Nothing
                    End If

                    If Not mvarConnection Is Nothing AndAlso Me.mvarConnection.State = ConnectionState.Open Then
                        mvarConnection.Close()
                    End If

                Else

                    If Not mvarCommand Is Nothing Then
                        mvarCommand.Cancel()
                        mvarCommand.Dispose()
                        mvarCommand = Nothing
                    End If

                    'Do not close the connection in MSSQL 2000

                End If

                ' Raised right away, before the worker finishes. OnRunWorkerCompleted later raises
                ' ExecuteError or ExecuteComplete from whatever GetCellSet recorded, or raises
                ' ExecuteCancelled again only if GetCellSet itself saw the pending cancellation.
                RaiseEvent ExecuteCancelled(Me)

            Catch ae As Microsoft.AnalysisServices.AdomdClient.AdomdException
                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.UseInterface, _
                                            ErrorInfo.ErrorSeverityEnum.Severe, _
                                            ae, Me.GetType.Name)
                RaiseEvent ExecuteError(Me)
            Catch ex As System.Exception
                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.UseInterface, _
                                            ErrorInfo.ErrorSeverityEnum.Severe, _
                                            ex, Me.GetType.Name)
                RaiseEvent ExecuteError(Me)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Unlike CancelQuery, it does not call CancelAsync, set IsCancelled or raise any event. With
    ''' no worker run active, it disposes the command and closes the connection for any server type.
    ''' During a run, it cancels and closes only for 2005-type servers and otherwise does nothing.
    ''' Every exception is discarded.
    ''' </summary>
    Public Sub CancelThread()
        Try

            If Not Me.IsBusy Then

                If Not mvarCommand Is Nothing Then
                    mvarCommand.Dispose()
                    mvarCommand = Nothing
                End If

                If Not mvarConnection Is Nothing AndAlso Me.mvarConnection.State = ConnectionState.Open Then
                    mvarConnection.Close()
                End If

            Else

                If Me.Cube.ServerType = OlapServerType.MSOLAPServer_2005 Then

                    If Not mvarCommand Is Nothing Then
                        mvarCommand.Cancel()
                        mvarCommand.Dispose()
                        mvarCommand = Nothing
                    End If

                    If Not mvarConnection Is Nothing AndAlso Me.mvarConnection.State = ConnectionState.Open Then
                        mvarConnection.Close()
                    End If

                End If

            End If

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the calling thread and always queries: it clears Cellset first instead of returning
    ''' a preset one. It has no XMLA branch, so the command text is always executed as a cellset
    ''' query. Its events are raised on the calling thread.
    ''' </summary>
    Friend Sub ExecuteCommand()

        mvarCommand = Nothing
        mvarCellset = Nothing
        mvarErrorInfo = Nothing

        mvarQueryStartTime = Now.Ticks

        Try

            ' The connection string comes from the cube's database; when that ConnectionString is
            ' empty, SetCurrentDatabaseConnectString is used instead.
            If mvarConnection Is Nothing Then
                mvarConnection = New AdomdConnection()
                If Me.Cube.Database.ConnectionString = "" Then
                    mvarConnection.ConnectionString = Me.Cube.Database.SetCurrentDatabaseConnectString
                Else
                    mvarConnection.ConnectionString = Me.Cube.Database.ConnectionString
                End If

                mvarConnection.Open()

            End If

            ' Needed for reuse: every run closes the connection at its end, so a later run finds
            ' it Closed and reopens it here with the same connection string.
            If mvarConnection.State = ConnectionState.Closed OrElse _
                mvarConnection.State = ConnectionState.Broken Then
                mvarConnection.Open()
            End If

            If Not mvarConnection.State = ConnectionState.Open Then
                'Error not connected
            Else

                mvarCommand = New AdomdCommand(MdxCommand, mvarConnection)
                mvarCommand.CommandType = CommandType.Text
                ' A CommandTimeout of 0 gives the query no time limit, so only CancelQuery or
                ' CancelThread can stop a long run.
                mvarCommand.CommandTimeout = 0

                If Not Me.Parameters Is Nothing AndAlso Me.Parameters.Count > 0 Then
                    Dim myParameter As AdomdParameter
                    Dim myIQueryParameter As Parameter

                    For Each myIQueryParameter In Me.Parameters
                        ' Each query parameter becomes a new AdomdParameter carrying the same name
                        ' and value.
                        myParameter = mvarCommand.Parameters.Add(New AdomdParameter)
                        myParameter.ParameterName = myIQueryParameter.ParameterName
                        myParameter.Value = myIQueryParameter.Value
                    Next
                End If

                ' When the database reports itself not connected, the connection is reopened if
                ' needed before executing; when it reports itself connected, the open state
                ' checked above is relied on.
                If Me.Cube.Database.IsConnected Then
                    mvarCellset = mvarCommand.ExecuteCellSet()
                Else
                    If mvarConnection.State <> ConnectionState.Open Then
                        mvarConnection.Open()
                    End If
                    mvarCellset = mvarCommand.ExecuteCellSet()
                End If
            End If

        Catch ae As AdomdErrorResponseException
            ' Every branch records the same severe error built from the exception, so the listed
            ' error codes do not change the outcome.
            Select Case ae.ErrorCode
                Case -2001073920
                    mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                                ErrorInfo.ErrorTypeEnum.UseInterface, _
                                                ErrorInfo.ErrorSeverityEnum.Severe, _
                                                ae, Me.GetType.Name)
                Case -2147217900
                    mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                                ErrorInfo.ErrorTypeEnum.UseInterface, _
                                                ErrorInfo.ErrorSeverityEnum.Severe, _
                                                ae, Me.GetType.Name)
                Case Else
                    mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                                ErrorInfo.ErrorTypeEnum.UseInterface, _
                                                ErrorInfo.ErrorSeverityEnum.Severe, _
                                                ae, Me.GetType.Name)
            End Select
        Catch ex As System.Exception
            ' Other exceptions keep only their message, under code 1000, the same code
            ' ExecuteQuery uses for a missing cube.
            mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                        ErrorInfo.ErrorTypeEnum.UseInterface, _
                                        ErrorInfo.ErrorSeverityEnum.Severe, _
                                        1000, _
                                        ex.Message, Me.GetType.Name, "CubePlayer")
        End Try

        ' Timing is taken for failed runs as well, so QueryExecutionTime is set whatever the
        ' outcome.
        mvarQueryEndTime = Now.Ticks

        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / _
                    TimeSpan.TicksPerSecond

        ' The field still references the disposed command after this, until the next run replaces
        ' it.
        If Not mvarCommand Is Nothing Then
            mvarCommand.Dispose()
        End If

        'Always close the connection, also
        'if any exceptions are thrown by XMLA method call

        If Not mvarConnection Is Nothing AndAlso Me.mvarConnection.State = ConnectionState.Open Then
            mvarConnection.Close()
        End If

        ' Raised after cleanup, so handlers see a closed connection and the final timing values.
        If HasErrors Then
            RaiseEvent ExecuteError(Me)
        Else
            RaiseEvent ExecuteComplete(Me)
        End If

    End Sub

    ''' <summary>
    ''' Runs when Dispose disposes the worker. Each step has its own Try, so a failure in one step
    ''' does not skip the later ones.
    ''' </summary>
    Private Sub OnBackgroundWorkerDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarBackgroundWorker.Disposed

        Dim BackgroundWorkerWasCancelled As Boolean = False

        Try
            ' The flag decides below whether the connection is disposed: while a run is in
            ' progress, only 2005-type connections are disposed.
            If Me.IsBusy AndAlso Me.BackgroundWorker.WorkerSupportsCancellation Then
                BackgroundWorkerWasCancelled = True
                BackgroundWorker.CancelAsync()
            End If
        Catch ex As System.Exception
            'Do not do anything here.  Unable to write code here in the event the server was shut down
            'through the ODBO Client.
        End Try

        Try
            If Not mvarCommand Is Nothing Then
                mvarCommand.Cancel()
                mvarCommand.Dispose()
                mvarCommand = Nothing
            End If
        Catch ex As System.Exception
            'Do not do anything here.  Unable to write code here in the event the server was shut down
            'through the ODBO Client.
        End Try

        Try

            ' Cases: with an idle worker, a 2005-type connection is closed if open, and the
            ' connection is then disposed for any server type. With a busy worker, a 2005-type
            ' connection is closed and disposed, and any other connection is left as it is. A
            ' connection passed into ExecuteQuery is treated the same way as one created by this
            ' class.
            If Not mvarConnection Is Nothing Then
                'Do not close the connection in MSSQL 2000
                If mvarConnection.State = ConnectionState.Open AndAlso _
                Me.Cube.ServerType = OlapServerType.MSOLAPServer_2005 Then
                    mvarConnection.Close()
                End If
                If BackgroundWorkerWasCancelled Then
                    If Me.Cube.ServerType = OlapServerType.MSOLAPServer_2005 Then
                        mvarConnection.Dispose()
                        mvarConnection = Nothing
                    End If
                Else
                    mvarConnection.Dispose()
                    mvarConnection = Nothing
                End If

            End If
        Catch ex As System.Exception
            'Do not do anything here.  Unable to write code here in the event the server was shut down
            'through the ODBO Client.
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread through OnDoWork and returns the cellset as the worker's result;
    ''' it never writes Cellset itself and leaves that to OnRunWorkerCompleted. Setting e.Cancel and
    ''' returning Nothing makes the completion handler raise ExecuteCancelled.
    ''' </summary>
    Private Function GetCellSet(ByVal e As DoWorkEventArgs) As CellSet

        Dim myCellSet As CellSet

        ' Cancellation is checked only here, at the start. Once the query is sent, stopping it
        ' relies on CancelQuery or CancelThread cancelling the shared command.
        If BackgroundWorker.CancellationPending Then
            If Not mvarCommand Is Nothing Then
                mvarCommand.Cancel()
                mvarCommand.Dispose()
                mvarCommand = Nothing
            End If

            e.Cancel = True
            Return Nothing
        End If

        If BackgroundWorker.CancellationPending Then
            e.Cancel = True
            Return Nothing
        End If

        mvarCommand = Nothing
        myCellSet = Nothing
        mvarErrorInfo = Nothing
        ' Timing starts even when a preset Cellset is returned, so QueryExecutionTime then covers
        ' only this method's own work.
        mvarQueryStartTime = Now.Ticks

        ' A preset Cellset is returned without any query. Nothing here clears it, so a second
        ' background run returns the same cellset unless the caller sets Cellset to Nothing first.
        If Not Cellset Is Nothing Then
            myCellSet = Cellset
        Else

            Try

                If mvarConnection Is Nothing Then
                    mvarConnection = New AdomdConnection()
                    If Me.Cube.Database.ConnectionString = "" Then
                        mvarConnection.ConnectionString = Me.Cube.Database.SetCurrentDatabaseConnectString
                    Else
                        mvarConnection.ConnectionString = Me.Cube.Database.ConnectionString
                    End If
                    mvarConnection.Open()
                End If

                If mvarConnection.State = ConnectionState.Closed OrElse _
                    mvarConnection.State = ConnectionState.Broken Then
                    mvarConnection.Open()
                End If

                If Not mvarConnection.State = ConnectionState.Open Then
                    'Error not connected
                Else

                    mvarCommand = New AdomdCommand(MdxCommand, mvarConnection)
                    mvarCommand.CommandType = CommandType.Text
                    mvarCommand.CommandTimeout = 0

                    If Not Me.Parameters Is Nothing AndAlso Me.Parameters.Count > 0 Then
                        Dim myParameter As AdomdParameter
                        Dim myIQueryParameter As Parameter

                        For Each myIQueryParameter In Me.Parameters
                            myParameter = mvarCommand.Parameters.Add(New AdomdParameter)
                            myParameter.ParameterName = myIQueryParameter.ParameterName
                            myParameter.Value = myIQueryParameter.Value
                        Next
                    End If

                    If Me.Cube.Database.IsConnected Then

                        ' Trimmed text that starts with < and ends with > is sent as XMLA through
                        ' ExecuteXmlReader. For example, " <Batch>...</Batch> " goes this way,
                        ' while a SELECT statement runs as a cellset query. This branch returns no
                        ' cellset.
                        If Me.MdxCommand.Trim.StartsWith("<") AndAlso _
                            Me.MdxCommand.Trim.EndsWith(">") Then

                            Dim myXmlReader As System.Xml.XmlReader
                            Dim myXmlResponse As String

                            Try
                                myXmlReader = Me.mvarCommand.ExecuteXmlReader
                                myXmlResponse = myXmlReader.ReadOuterXml

                                ' The response is stored as an informational entry with code 0 and
                                ' the XML as its last argument. Because LastError is then
                                ' non-Nothing, HasErrors is True and OnRunWorkerCompleted raises
                                ' ExecuteError, so handlers read the response from LastError.
                                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.None, _
                                            ErrorInfo.ErrorSeverityEnum.Information, _
                                            0, "RESPONSE OK FROM XMLA COMMAND", "CPAsynQuery.vb.GetCellSet()", myXmlResponse)
                            Catch ae As AdomdErrorResponseException
                                ' A server error response is stored the same way, with code -1 and
                                ' the exception text. It is caught here, so it never reaches the
                                ' outer severe-error handlers.
                                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.None, _
                                            ErrorInfo.ErrorSeverityEnum.Information, _
                                            -1, "RESPONSE ERROR FROM XMLA COMMAND", "CPAsynQuery.vb.GetCellSet()", GarroTix.Utility.Ostalo.ExceptionToString(ae))
                            End Try


                        Else
                            myCellSet = mvarCommand.ExecuteCellSet()
                        End If

                    Else
                        If mvarConnection.State <> ConnectionState.Open Then
                            mvarConnection.Open()
                        End If
                        myCellSet = mvarCommand.ExecuteCellSet()
                    End If
                End If

            Catch ae As AdomdErrorResponseException
                ' Every branch records the same severe error built from the exception, and the
                ' result is set to Nothing.
                Select Case ae.ErrorCode
                    Case -2001073920
                        mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                                    ErrorInfo.ErrorTypeEnum.UseInterface, _
                                                    ErrorInfo.ErrorSeverityEnum.Severe, _
                                                    ae, Me.GetType.Name)
                    Case -2147217900
                        mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                                    ErrorInfo.ErrorTypeEnum.UseInterface, _
                                                    ErrorInfo.ErrorSeverityEnum.Severe, _
                                                    ae, Me.GetType.Name)
                    Case Else
                        mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                                    ErrorInfo.ErrorTypeEnum.UseInterface, _
                                                    ErrorInfo.ErrorSeverityEnum.Severe, _
                                                    ae, Me.GetType.Name)
                End Select
                myCellSet = Nothing
            Catch ace As AdomdConnectionException
                ' The more specific ADOMD exception types are caught before AdomdException, which
                ' would otherwise take them first; each handler records a severe error and returns
                ' Nothing.
                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.UseInterface, _
                                            ErrorInfo.ErrorSeverityEnum.Severe, _
                                            ace, Me.GetType.Name)
                myCellSet = Nothing
            Catch ae As AdomdException
                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.UseInterface, _
                                            ErrorInfo.ErrorSeverityEnum.Severe, _
                                            ae, Me.GetType.Name)
                myCellSet = Nothing
            Catch ex As System.Exception
                mvarErrorInfo = New ErrorInfo.ApplicationError( _
                                            ErrorInfo.ErrorTypeEnum.UseInterface, _
                                            ErrorInfo.ErrorSeverityEnum.Severe, _
                                            ex, Me.GetType.Name)
                myCellSet = Nothing
            End Try
        End If

        ' Timing and cleanup run for every outcome, including a preset cellset. The connection is
        ' closed but kept in the field, so the next run reopens it.
        mvarQueryEndTime = Now.Ticks

        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / _
                    TimeSpan.TicksPerSecond

        If Not mvarCommand Is Nothing Then
            mvarCommand.Dispose()
        End If

        'Always close the connection, also
        'if any exceptions are thrown by XMLA method call

        If Not mvarConnection Is Nothing AndAlso Me.mvarConnection.State = ConnectionState.Open Then
            mvarConnection.Close()
        End If

        Return myCellSet

    End Function

    ''' <summary>
    ''' The returned cellset, or Nothing, becomes e.Result for OnRunWorkerCompleted; an exception
    ''' escaping GetCellSet arrives there as e.Error instead.
    ''' </summary>
    Private Sub OnDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mvarBackgroundWorker.DoWork
        e.Result = GetCellSet(e)
    End Sub

    Private Sub OnProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles mvarBackgroundWorker.ProgressChanged

    End Sub

    ''' <summary>
    ''' Runs after the worker finishes; a worker started from a UI thread reports here on that
    ''' thread. The order matters because reading e.Result throws when Error is set or Cancelled is
    ''' True. An escaped exception comes first, then cancellation, then any recorded LastError; only
    ''' after these is the result stored and ExecuteComplete raised.
    ''' </summary>
    Private Sub OnRunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mvarBackgroundWorker.RunWorkerCompleted

        If Not e.Error Is Nothing Then

            mvarErrorInfo = New ErrorInfo.ApplicationError( _
                        ErrorInfo.ErrorTypeEnum.UseInterface, _
                        ErrorInfo.ErrorSeverityEnum.Severe, _
                        e.Error, Me.GetType.Name)

            RaiseEvent ExecuteError(Me)

        ElseIf e.Cancelled Then

            RaiseEvent ExecuteCancelled(Me)

        Else

            If HasErrors Then
                RaiseEvent ExecuteError(Me)
            Else

                ' The result is kept only when it is exactly a CellSet and Cellset is still empty.
                ' When Cellset was preset, GetCellSet returned that same object, so nothing
                ' changes. ExecuteComplete is raised even when the result is Nothing.
                If Not e.Result Is Nothing AndAlso _
                            e.Result.GetType Is GetType(CellSet) Then
                    If mvarCellset Is Nothing Then
                        mvarCellset = e.Result
                    Else
                        If mvarCellset Is Nothing Then
                            mvarCellset_1 = e.Result
                        Else
                            If mvarCellset Is Nothing Then
                                mvarCellset_2 = e.Result
                            Else
                                If mvarCellset Is Nothing Then
                                    mvarCellset_3 = e.Result
                                End If
                            End If
                        End If
                    End If
                End If

                RaiseEvent ExecuteComplete(Me)

            End If
        End If

    End Sub

End Class
