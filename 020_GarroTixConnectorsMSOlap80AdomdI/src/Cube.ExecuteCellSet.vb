' Runs MDX text against this cube's database and returns the ADOMD.NET CellSet. The ByRef
' HasErrors and ErrorInfo arguments report the outcome. Each entry point first takes the Oracle
' variant when ServerType is ORACLE. It then resolves the connection string from the Database and
' builds a Session.Command through the DataService. When no DataService exists, it uses one from a
' cube rebuilt through Client.Cube. Each run overwrites the shared mvarQueryStartTime,
' mvarQueryEndTime and mvarQueryExecutionTime fields. After a session error,
' ExecuteInternalCellSet and its Oracle twin probe the cube's metadata, then either rerun once
' through the "2" variants or hand off to ExecuteInternalCellSet3.
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Aggregates
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Filters
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Utility.ErrorInfo
Imports GarroTix.Utility.Logging
Imports GarroTix.Connectors.MSOlap80.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports System.Data.SqlClient
Imports GarroTix.Connectors.MSOlap80.Localization

Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization

    ''' <summary>
    ''' Single-attempt execution used by the session-error recovery paths and by
    ''' ExecuteInternalCellSet2 for Oracle servers. It never retries, so a session error here is
    ''' only reported through HasErrors and ErrorInfo.
    ''' </summary>
    Private Function ExecuteInternalCellSet2_Oracle(ByVal MDXCommandText As String, _
                                            Optional ByVal ConnectionString As String = "", _
                                            Optional ByRef HasErrors As Boolean = False, _
                                            Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                                            Optional ByVal CommandTimeout As Integer = 300, _
                                            Optional ByRef UseTransaction As Boolean = False, _
                                            Optional ByVal ConnectionLifetime As Integer = 300) As CellSet

        Dim LocalCS As CellSet
        Dim LocalCommand As Session.Command
        Dim LocalConnectionString As String

        ' An empty Database.ConnectionString makes the database build one through
        ' SetCurrentDatabaseConnectString. Otherwise the stored string is used as is.
        If Me.Database.ConnectionString = "" Then
            LocalConnectionString = Me.Database.SetCurrentDatabaseConnectString
        Else
            LocalConnectionString = Me.Database.ConnectionString
        End If

        ' Any exception in the rebuild branch, including one from Execute, is passed on to the
        ' caller. Control does not fall through to the ordinary DataService path below.
        Try
            ' With no DataService, the command is built on a freshly obtained cube instead. Its
            ' network name is OracleNetworkName for Oracle servers and NetworkName otherwise.
            If Me.DataService Is Nothing Then
                Dim ErrInfo As New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.ParameterValueError, GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Exclamation, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                Dim NetworkName As String = Me.Server.NetworkName
                If ServerType = OlapServerType.ORACLE Then
                    NetworkName = Me.Server.OracleNetworkName
                End If
                Dim DependentObjectConnection As AdomdConnection = GetAsyncQueryConnection()
                Dim DependentCube As Cube = Me.Client.Cube(NetworkName, Me.Database.Name, Me.Name, ErrInfo, True, Nothing)
                Try
                    ' Removing the old server from Client.Servers is best effort. The empty Catch
                    ' lets execution continue on the new cube's server even if the removal throws.
                    Me.Client.Servers.Remove(Me.Server)
                Catch ex As Exception
                End Try
                ' The command runs on the rebuilt cube's DataService but keeps this cube's
                ' Database.SessionID and the connection string resolved above.
                LocalCommand = DependentCube.Server.DataService.CreateCommand(Me.Database.SessionID, DependentCube.Server.DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
                ' The counters are zeroed before the start stamp is taken. If Execute throws, the
                ' end time and elapsed time stay at 0 while the start time holds the attempt's
                ' ticks.
                mvarQueryStartTime = 0
                mvarQueryEndTime = 0
                mvarQueryExecutionTime = 0
                mvarQueryStartTime = Now.Ticks
                LocalCS = CType(LocalCommand.Execute(Session.Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), CellSet)
                mvarQueryEndTime = Now.Ticks
                ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds. For
                ' example, a start of 1,000,000,000 and an end of 1,035,000,000 gives 3.5.
                mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000
                ' Errors from Execute are read back from the command here. A failing query can
                ' therefore return a CellSet value alongside HasErrors = True.
                HasErrors = LocalCommand.HasErrors
                ErrorInfo = LocalCommand.LastError
                Return LocalCS
            End If
        Catch ex As Exception
            Throw
        End Try

        ' This ordinary path is reached only when DataService already exists, because the rebuild
        ' branch above always returns or throws.
        LocalCommand = DataService.CreateCommand(Me.Database.SessionID, DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)

        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0
        mvarQueryStartTime = Now.Ticks
        LocalCS = CType(LocalCommand.Execute(Session.Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), CellSet)
        mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

        HasErrors = LocalCommand.HasErrors
        ErrorInfo = LocalCommand.LastError

        Return LocalCS
    End Function

    ''' <summary>
    ''' Non-Oracle single attempt with no rebuild branch and no session-error recovery. It needs
    ''' DataService to be set, since CreateCommand is called on it directly.
    ''' </summary>
    Private Function ExecuteInternalCellSet2(ByVal MDXCommandText As String, _
                                            Optional ByVal ConnectionString As String = "", _
                                            Optional ByRef HasErrors As Boolean = False, _
                                            Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                                            Optional ByVal CommandTimeout As Integer = 300, _
                                            Optional ByRef UseTransaction As Boolean = False, _
                                            Optional ByVal ConnectionLifetime As Integer = 300) As CellSet

        Dim LocalCS As CellSet
        Dim LocalCommand As Session.Command
        Dim LocalConnectionString As String
        ' The Oracle check comes before the connection string is resolved, so the Oracle variant
        ' does its own resolution.
        If ServerType = OlapServerType.ORACLE Then
            Return ExecuteInternalCellSet2_Oracle(MDXCommandText, ConnectionString, HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
        End If

        If Me.Database.ConnectionString = "" Then
            LocalConnectionString = Me.Database.SetCurrentDatabaseConnectString
        Else
            LocalConnectionString = Me.Database.ConnectionString
        End If

        LocalCommand = DataService.CreateCommand(Me.Database.SessionID, DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)

        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0
        mvarQueryStartTime = Now.Ticks
        LocalCS = CType(LocalCommand.Execute(Session.Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), CellSet)
        mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

        HasErrors = LocalCommand.HasErrors
        ErrorInfo = LocalCommand.LastError

        Return LocalCS
    End Function

    ''' <summary>
    ''' Main execution path with session-error recovery. RunInNewThread is the only setting it
    ''' forwards to Execute that the "2" variants fix at False.
    ''' </summary>
    Private Function ExecuteInternalCellSet(ByVal MDXCommandText As String, _
                                            Optional ByVal ConnectionString As String = "", _
                                            Optional ByRef HasErrors As Boolean = False, _
                                            Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                                            Optional ByVal CommandTimeout As Integer = 300, _
                                            Optional ByRef UseTransaction As Boolean = False, _
                                            Optional ByVal ConnectionLifetime As Integer = 300, _
                                            Optional ByVal RunInNewThread As Boolean = False) As CellSet

        Dim LocalCS As CellSet
        Dim LocalConnectionString As String

        ' Oracle servers take the twin method, which also re-registers the rebuilt server with
        ' Client.Servers.
        If ServerType = OlapServerType.ORACLE Then
            Return ExecuteInternalCellSet_Oracle(MDXCommandText, ConnectionString, HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime, RunInNewThread)
        End If

        If Me.Database.ConnectionString = "" Then
            LocalConnectionString = Me.Database.SetCurrentDatabaseConnectString
        Else
            LocalConnectionString = Me.Database.ConnectionString
        End If
        Dim MyLocalCommand As Session.Command

        ' The rebuild here removes the old server from Client.Servers but does not add
        ' DependentCube.Server. ExecuteInternalCellSet_Oracle does both.
        If Me.DataService Is Nothing Then
            Dim ErrInfo As New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.ParameterValueError, GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Exclamation, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
            Dim NetworkName As String = Me.Server.NetworkName
            If ServerType = OlapServerType.ORACLE Then
                NetworkName = Me.Server.OracleNetworkName
            End If
            Dim DependentCube As Cube = Me.Client.Cube(NetworkName, Me.Database.Name, Me.Name, ErrInfo, True, Nothing)
            Try
                Me.Client.Servers.Remove(Me.Server)
            Catch ex As Exception
            End Try
            MyLocalCommand = DependentCube.Server.DataService.CreateCommand(Me.Database.SessionID, DependentCube.Server.DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
        Else
            MyLocalCommand = DataService.CreateCommand(Me.Database.SessionID, DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
        End If

        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0
        mvarQueryStartTime = Now.Ticks
        ' The CType assumes Execute returns a CellSet (or Nothing) for ExecuteCellset; any other
        ' object type makes the cast throw.
        LocalCS = CType(MyLocalCommand.Execute(Session.Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, RunInNewThread), CellSet)
        mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000
        ' Recovery is attempted only when the command both has errors and flags them as a session
        ' error. Other errors fall through to the ByRef outputs below with the first result.
        If Not MyLocalCommand Is Nothing Then
            If MyLocalCommand.HasErrors Then
                If MyLocalCommand.IsSessionError Then
                    Dim bTryOlap As Boolean = False
                    Dim localConnection As AdomdConnection
                    Try
                        ' The probe checks four things in turn: the connection exists, it is open,
                        ' the cube is found by name after a metadata refresh, and the cube has at
                        ' least one dimension. For example, an open connection whose cube reports
                        ' 4 dimensions leads to a rerun. A cube with 0 dimensions sets bTryOlap
                        ' instead.
                        localConnection = Me.GetOlapConnection
                        If localConnection Is Nothing Then
                            bTryOlap = True
                        Else
                            If Not localConnection.State = ConnectionState.Open Then
                                bTryOlap = True
                            Else
                                ' Metadata is refreshed before the lookup, so Cubes reflects the
                                ' server's current state rather than what was cached when the
                                ' session broke.
                                localConnection.RefreshMetadata()
                                ' If the name lookup throws instead of returning Nothing, the
                                ' Catch below treats it the same way and sets bTryOlap.
                                Dim MyCube As CubeDef = localConnection.Cubes(Me.Name)
                                If MyCube Is Nothing Then
                                    bTryOlap = True
                                Else
                                    If MyCube.Dimensions Is Nothing Then
                                        bTryOlap = True
                                    Else
                                        If MyCube.Dimensions.Count <= 0 Then
                                            bTryOlap = True
                                        Else
                                            ' The retry passes the caller's HasErrors, ErrorInfo,
                                            ' timeout, transaction and lifetime through, with an
                                            ' empty connection string.
                                            If ServerType = OlapServerType.ORACLE Then
                                                Return ExecuteInternalCellSet2_Oracle(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
                                            Else
                                                ' When the probe succeeds, the first CellSet is
                                                ' discarded and the caller receives the rerun's
                                                ' result and error outputs.
                                                Return ExecuteInternalCellSet2(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex2 As Exception
                        ' Any exception during the probe counts as a failed probe rather than
                        ' propagating to the caller.
                        bTryOlap = True
                    End Try
                    ' This is reached only when the probe failed. It passes the same caller
                    ' arguments as the rerun above.
                    If bTryOlap Then
                        Return ExecuteInternalCellSet3(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
                    End If
                End If
            End If
        End If

        ' Reached after a successful run, a non-session error, or a session error whose recovery
        ' did not return. In each case the first execution's errors are reported.
        HasErrors = MyLocalCommand.HasErrors
        ErrorInfo = MyLocalCommand.LastError

        Return LocalCS
    End Function

    ''' <summary>
    ''' Oracle twin of ExecuteInternalCellSet, with the same session-error recovery. It differs in
    ''' the rebuild branch, which takes an async query connection and registers the rebuilt server
    ''' with Client.Servers.
    ''' </summary>
    Private Function ExecuteInternalCellSet_Oracle(ByVal MDXCommandText As String, _
                                            Optional ByVal ConnectionString As String = "", _
                                            Optional ByRef HasErrors As Boolean = False, _
                                            Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                                            Optional ByVal CommandTimeout As Integer = 300, _
                                            Optional ByRef UseTransaction As Boolean = False, _
                                            Optional ByVal ConnectionLifetime As Integer = 300, _
                                            Optional ByVal RunInNewThread As Boolean = False) As CellSet

        Dim LocalCS As CellSet
        Dim LocalConnectionString As String


        If Me.Database.ConnectionString = "" Then
            LocalConnectionString = Me.Database.SetCurrentDatabaseConnectString
        Else
            LocalConnectionString = Me.Database.ConnectionString
        End If
        Dim MyLocalCommand As Session.Command
        Dim TempConnection As AdomdConnection
        If Me.DataService Is Nothing Then
            Dim ErrInfo As New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.ParameterValueError, GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Exclamation, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
            Dim NetworkName As String = Me.Server.NetworkName
            If ServerType = OlapServerType.ORACLE Then
                NetworkName = Me.Server.OracleNetworkName
            End If
            TempConnection = Me.GetAsyncQueryConnection()
            Dim DependentCube As Cube = Me.Client.Cube(NetworkName, Me.Database.Name, Me.Name, ErrInfo, True, Nothing)
            Try
                Me.Client.Servers.Remove(Me.Server)
            Catch ex As Exception
            End Try
            ' The add follows the remove, so Client.Servers ends up holding the rebuilt server. If
            ' the remove threw and was swallowed, the old and new servers are both in the
            ' collection.
            Me.Client.Servers.Add(DependentCube.Server)
            ' As in the other rebuild branches, the new server's DataService is paired with this
            ' cube's SessionID and resolved connection string.
            MyLocalCommand = DependentCube.Server.DataService.CreateCommand(Me.Database.SessionID, DependentCube.Server.DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
        Else
            MyLocalCommand = DataService.CreateCommand(Me.Database.SessionID, DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
        End If

        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0
        mvarQueryStartTime = Now.Ticks
        ' RunInNewThread is forwarded to Execute, but the timing below still brackets the Execute
        ' call on the calling thread.
        LocalCS = CType(MyLocalCommand.Execute(Session.Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, RunInNewThread), CellSet)
        mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000
        ' The session-error handling matches ExecuteInternalCellSet. The probe runs on
        ' GetOlapConnection, then the query either reruns once or goes to
        ' ExecuteInternalCellSet3 with the caller's settings.
        If Not MyLocalCommand Is Nothing Then
            If MyLocalCommand.HasErrors Then
                If MyLocalCommand.IsSessionError Then
                    Dim bTryOlap As Boolean = False
                    Dim localConnection As AdomdConnection
                    Try
                        localConnection = Me.GetOlapConnection
                        If localConnection Is Nothing Then
                            bTryOlap = True
                        Else
                            If Not localConnection.State = ConnectionState.Open Then
                                bTryOlap = True
                            Else
                                localConnection.RefreshMetadata()
                                Dim MyCube As CubeDef = localConnection.Cubes(Me.Name)
                                If MyCube Is Nothing Then
                                    bTryOlap = True
                                Else
                                    If MyCube.Dimensions Is Nothing Then
                                        bTryOlap = True
                                    Else
                                        If MyCube.Dimensions.Count <= 0 Then
                                            bTryOlap = True
                                        Else
                                            If ServerType = OlapServerType.ORACLE Then
                                                Return ExecuteInternalCellSet2_Oracle(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
                                            Else
                                                Return ExecuteInternalCellSet2(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex2 As Exception
                        bTryOlap = True
                    End Try
                    If bTryOlap Then
                        Return ExecuteInternalCellSet3(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime)
                    End If
                End If
            End If
        End If

        ' For the first run's errors to reach the caller, execution must get here, which requires
        ' no session-error recovery path to have returned.
        HasErrors = MyLocalCommand.HasErrors
        ErrorInfo = MyLocalCommand.LastError

        Return LocalCS
    End Function

    ''' <summary>
    ''' Public entry point. It passes only the MDX text and the ByRef error info, so the defaults
    ''' apply: a timeout of 300, a connection lifetime of 300, no transaction, and execution on the
    ''' calling thread. HasErrors is not exposed, so callers inspect MyErrorInfo after the call.
    ''' </summary>
    Public Function ExecuteCellSet(ByVal MDXCommandText As String, Optional ByRef MyErrorInfo As VirtualErrorInfoBase = Nothing) As CellSet
        Return ExecuteInternalCellSet(MDXCommandText, ErrorInfo:=MyErrorInfo)
    End Function

    ''' <summary>
    ''' Parameterised single attempt. It has no rebuild branch and no session-error recovery, and it
    ''' delegates to ExecuteInternalCellSetWithParameters3_Oracle for Oracle servers.
    ''' </summary>
    Private Function ExecuteInternalCellSetWithParameters3(ByVal MDXCommandText As String, _
                                            Optional ByVal ConnectionString As String = "", _
                                            Optional ByRef HasErrors As Boolean = False, _
                                            Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                                            Optional ByVal CommandTimeout As Integer = 300, _
                                            Optional ByRef UseTransaction As Boolean = False, _
                                            Optional ByVal ConnectionLifetime As Integer = 300, _
                                            Optional ByRef MyParameters As Parameters = Nothing) As CellSet

        Dim LocalCS As CellSet
        Dim LocalCommand As Session.Command
        Dim LocalConnectionString As String

        If ServerType = OlapServerType.ORACLE Then
            Return ExecuteInternalCellSetWithParameters3_Oracle(MDXCommandText, ConnectionString, HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime, MyParameters)
        End If

        If Me.Database.ConnectionString = "" Then
            LocalConnectionString = Me.Database.SetCurrentDatabaseConnectString
        Else
            LocalConnectionString = Me.Database.ConnectionString
        End If

        Try
            ' One connection is added to the pool for this session, with the requested lifetime,
            ' before the command is created. A failure here is ignored so command creation is
            ' still attempted.
            DataService.ConnectionPool.AddConnections(Me.Database.SessionID, LocalConnectionString, 1, False, ConnectionLifetime)
        Catch ex As Exception
        End Try
        LocalCommand = DataService.CreateCommand(Me.Database.SessionID, DataService, LocalConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
        ' Parameters are attached only when supplied. A Nothing argument runs the MDX text without
        ' parameters.
        If Not MyParameters Is Nothing Then
            LocalCommand.AddParameters(MyParameters)
        End If

        mvarQueryStartTime = 0
        mvarQueryEndTime = 0
        mvarQueryExecutionTime = 0
        mvarQueryStartTime = Now.Ticks
        ' Execution here stays on the calling thread, as the final Execute argument is False.
        LocalCS = CType(LocalCommand.Execute(Session.Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), CellSet)
        mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

        ' The outputs come from the single execution, since this method has no retry that could
        ' replace them.
        HasErrors = LocalCommand.HasErrors
        ErrorInfo = LocalCommand.LastError

        Return LocalCS
    End Function

End Class
