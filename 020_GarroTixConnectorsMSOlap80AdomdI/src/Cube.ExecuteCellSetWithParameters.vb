' Runs an MDX query with optional parameters against this cube and returns an ADOMD CellSet,
' recording start, end and elapsed seconds in the shared mvarQueryStartTime, mvarQueryEndTime and
' mvarQueryExecutionTime fields. ExecuteInternalCellSetWithParameters is the entry point: on an
' Oracle server it hands off to an Oracle routine, otherwise it runs a Command from DataService.
' When that command reports a session error, it probes the connection and cube metadata and then
' retries through ExecuteInternalCellSetWithParameters2 or ExecuteInternalCellSetWithParameters3.
' The Oracle variants first try a fresh cube built through Client when this cube has no
' DataService, then fall back to DataService. Every path that runs its own command takes the
' connection string from Database the same way and copies the command's HasErrors and LastError
' into the caller's ByRef arguments.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session
Imports GarroTix.Connectors.MSOlap80.DataServer.Catalogs
Imports GarroTix.Connectors.MSOlap80.DataServer.Commands
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SessionFactory
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Connectors.MSOlap80.Enums

Imports GarroTix.Utility.BackgroundTaskTimers

Imports GarroTix.Connectors.Adomd.Constants

Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient

Partial Public Class Cube
  Inherits BaseOlapElement
  Implements ILocalization

#Region "Private Declarations: Performance Counter"
#End Region

#Region "Private Method: ExecuteInternalCellSetWithParameters"
  ''' <summary>
  ''' Oracle path. When this cube has no DataService, it first builds a new cube through Client
  ''' and runs the query there. Otherwise, or if that fails once this cube has a DataService,
  ''' it runs the query on this cube's DataService; a failure with none is passed on.
  ''' </summary>
  Private Function ExecuteInternalCellSetWithParameters3_Oracle( _
                     ByVal MDXCommandText As String, _
                     Optional ByVal ConnectionString As String = "", _
                     Optional ByRef HasErrors As Boolean = False, _
                     Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                     Optional ByVal CommandTimeout As Integer = 300, _
                     Optional ByRef UseTransaction As Boolean = False, _
                     Optional ByVal ConnectionLifetime As Integer = 300, _
                     Optional ByRef MyParameters As Parameters = Nothing _
                   ) _
                   As AdomdClient.CellSet
    Dim ReturnValue As AdomdClient.CellSet
    Dim oCmd As Command
    Dim CurrentConnectionString As String
    Dim CubeObject As Cube

    ' Database.ConnectionString takes precedence; only when it is empty is
    ' SetCurrentDatabaseConnectString called to build one.
    If Database.ConnectionString = "" Then
      CurrentConnectionString = Database.SetCurrentDatabaseConnectString()
    Else
      CurrentConnectionString = Database.ConnectionString
    End If

    ' An exception in this block is swallowed only when this cube has a DataService by then, and
    ' execution falls through to the attempt below. Otherwise the exception is passed on.
    Try
      If DataService Is Nothing Then
        ' This error object is handed to Client.Cube as its error argument; the caller's ErrorInfo
        ' is later set from the command, not from this object.
        Dim MyLastError As VirtualErrorInfoBase = New ApplicationError(ErrorTypeEnum.ettApplicationError, ErrorSeverityEnum.essCritical, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")

        Dim NewServerName As String
        NewServerName = Server.NetworkName

        ' Oracle servers are reached by OracleNetworkName instead of NetworkName.
        If ServerType = OlapServerType.ORACLE Then
          NewServerName = Server.OracleNetworkName
        End If

        ' Client.Cube builds a separate cube object for the same server, database and cube name;
        ' the rest of this block works only through that object's server and DataService and does
        ' not assign this cube's DataService.
        CubeObject = Client.Cube(NewServerName, Database.Name, Me.Name, MyLastError, True, Nothing)

        Try
          ' Removing this cube's Server from Client.Servers is attempted and any failure is
          ' ignored, so the query still runs on the new cube.
          Client.Servers.Remove(Server)
        Catch MyError As Exception
        End Try

        With CubeObject
          ' One pooled connection for this database session is added before the command is
          ' created, passing ConnectionLifetime along.
          .Server.DataService.ConnectionPool.AddConnections(Database.SessionID, CurrentConnectionString, 1, False, ConnectionLifetime)
          oCmd = .Server.DataService.CreateCommand(Database.SessionID, .Server.DataService, CurrentConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
          If Not MyParameters Is Nothing Then
            oCmd.AddParameters(MyParameters)
          End If

          ' The three timing fields are reset before the start tick is taken, so a failing Execute
          ' leaves the end and elapsed values at zero rather than values from an earlier query.
          mvarQueryStartTime = 0
          mvarQueryEndTime = 0
          mvarQueryExecutionTime = 0
          mvarQueryStartTime = Now.Ticks

          ' The last argument, which the entry method fills with RunInNewThread, is fixed to False
          ' here.
          ReturnValue = DirectCast(oCmd.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), AdomdClient.CellSet)

          mvarQueryEndTime = Now.Ticks

          ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds: a start of
          ' 630,000,000,000 and an end of 630,025,000,000 differ by 25,000,000 ticks, which is 2.5
          ' seconds.
          mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

          ' The cellset is returned even when the command reports errors, so callers must check
          ' HasErrors and ErrorInfo.
          HasErrors = oCmd.HasErrors
          ErrorInfo = oCmd.LastError

          Return ReturnValue
        End With
      End If
    Catch When DataService IsNot Nothing
    End Try

    ' Reaching here means DataService was set before the block, or was set by the time an
    ' exception was filtered. Failures while adding the pooled connection are ignored and the
    ' command is still created.
    Try
      DataService.ConnectionPool.AddConnections(Database.SessionID, CurrentConnectionString, 1, False, ConnectionLifetime)
    Catch
    End Try

    oCmd = DataService.CreateCommand(Database.SessionID, DataService, CurrentConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
    If Not MyParameters Is Nothing Then oCmd.AddParameters(MyParameters)

    mvarQueryStartTime = 0
    mvarQueryEndTime = 0
    mvarQueryExecutionTime = 0
    mvarQueryStartTime = Now.Ticks

    ReturnValue = DirectCast(oCmd.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), AdomdClient.CellSet)

    mvarQueryEndTime = Now.Ticks

    mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

    HasErrors = oCmd.HasErrors
    ErrorInfo = oCmd.LastError

    Return ReturnValue

  End Function

  ''' <summary>
  ''' The entry method calls this as a retry when a session error occurred but the connection still
  ''' lists this cube with dimensions.
  ''' </summary>
  Private Function ExecuteInternalCellSetWithParameters2( _
                      ByVal MDXCommandText As String, _
                      Optional ByVal ConnectionString As String = "", _
                      Optional ByRef HasErrors As Boolean = False, _
                      Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                      Optional ByVal CommandTimeout As Integer = 300, _
                      Optional ByRef UseTransaction As Boolean = False, _
                      Optional ByVal ConnectionLifetime As Integer = 300, _
                      Optional ByRef MyParameters As Parameters = Nothing _
                    ) _
                    As AdomdClient.CellSet
    Dim ReturnValue As AdomdClient.CellSet
    Dim oCmd As Command
    Dim CurrentConnectionString As String

    ' Oracle servers take the fresh-cube route; other servers run directly on DataService with no
    ' pooled connection added.
    If ServerType = OlapServerType.ORACLE Then
      Return ExecuteInternalCellSetWithParameters2_Oracle(MDXCommandText, ConnectionString, HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime, MyParameters)
    Else
      If Database.ConnectionString = "" Then
        CurrentConnectionString = Database.SetCurrentDatabaseConnectString()
      Else
        CurrentConnectionString = Database.ConnectionString
      End If

      oCmd = DataService.CreateCommand(Database.SessionID, DataService, CurrentConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
      If Not MyParameters Is Nothing Then
        oCmd.AddParameters(MyParameters)
      End If

      mvarQueryStartTime = 0
      mvarQueryEndTime = 0
      mvarQueryExecutionTime = 0
      mvarQueryStartTime = Now.Ticks

      ' Session errors are not inspected here, so this method never leads back into the entry
      ' method's recovery.
      ReturnValue = DirectCast(oCmd.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), AdomdClient.CellSet)

      mvarQueryEndTime = Now.Ticks

      mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

      HasErrors = oCmd.HasErrors
      ErrorInfo = oCmd.LastError

      Return ReturnValue
    End If
  End Function

  ''' <summary>
  ''' This is the Oracle counterpart that ExecuteInternalCellSetWithParameters2 calls when
  ''' ServerType is ORACLE.
  ''' </summary>
  Private Function ExecuteInternalCellSetWithParameters2_Oracle( _
                    ByVal MDXCommandText As String, _
                    Optional ByVal ConnectionString As String = "", _
                    Optional ByRef HasErrors As Boolean = False, _
                    Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                    Optional ByVal CommandTimeout As Integer = 300, _
                    Optional ByRef UseTransaction As Boolean = False, _
                    Optional ByVal ConnectionLifetime As Integer = 300, _
                    Optional ByRef MyParameters As Parameters = Nothing _
                  ) _
                  As AdomdClient.CellSet
    Dim ReturnValue As AdomdClient.CellSet
    Dim oCmd As Command
    Dim CurrentConnectionString As String
    Dim CubeObject As Cube

    If Database.ConnectionString = "" Then
      CurrentConnectionString = Database.SetCurrentDatabaseConnectString()
    Else
      CurrentConnectionString = Database.ConnectionString
    End If

    Try
      ' This is the same fresh-cube attempt as in ExecuteInternalCellSetWithParameters3_Oracle;
      ' the only difference is the fallback below, which adds no pooled connection.
      If DataService Is Nothing Then
        Dim MyLastError As VirtualErrorInfoBase = New ApplicationError(ErrorTypeEnum.ettApplicationError, ErrorSeverityEnum.essCritical, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")

        Dim NewServerName As String
        NewServerName = Server.NetworkName

        ' When reached from ExecuteInternalCellSetWithParameters2, ServerType is ORACLE, so on
        ' that path OracleNetworkName is always chosen.
        If ServerType = OlapServerType.ORACLE Then
          NewServerName = Server.OracleNetworkName
        End If

        CubeObject = Client.Cube(NewServerName, Database.Name, Me.Name, MyLastError, True, Nothing)

        Try
          Client.Servers.Remove(Server)
        Catch MyError As Exception
        End Try

        With CubeObject
          .Server.DataService.ConnectionPool.AddConnections(Database.SessionID, CurrentConnectionString, 1, False, ConnectionLifetime)
          oCmd = .Server.DataService.CreateCommand(Database.SessionID, .Server.DataService, CurrentConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
          If Not MyParameters Is Nothing Then
            oCmd.AddParameters(MyParameters)
          End If

          mvarQueryStartTime = 0
          mvarQueryEndTime = 0
          mvarQueryExecutionTime = 0
          mvarQueryStartTime = Now.Ticks

          ReturnValue = DirectCast(oCmd.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), AdomdClient.CellSet)

          mvarQueryEndTime = Now.Ticks

          mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

          HasErrors = oCmd.HasErrors
          ErrorInfo = oCmd.LastError

          Return ReturnValue
        End With
      End If
    Catch When DataService IsNot Nothing
    End Try

    ' Here DataService is used without AddConnections, and any exception from CreateCommand or
    ' Execute propagates to the caller.
    oCmd = DataService.CreateCommand(Database.SessionID, DataService, CurrentConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
    If Not MyParameters Is Nothing Then oCmd.AddParameters(MyParameters)

    mvarQueryStartTime = 0
    mvarQueryEndTime = 0
    mvarQueryExecutionTime = 0
    mvarQueryStartTime = Now.Ticks

    ReturnValue = DirectCast(oCmd.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, False), AdomdClient.CellSet)

    mvarQueryEndTime = Now.Ticks

    mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

    HasErrors = oCmd.HasErrors
    ErrorInfo = oCmd.LastError

    Return ReturnValue

  End Function
  ''' <summary>
  ''' Errors other than session errors are not thrown but returned through HasErrors and ErrorInfo;
  ''' whichever retry routine runs overwrites those ByRef values itself.
  ''' </summary>
  Private Function ExecuteInternalCellSetWithParameters( _
                     ByVal MDXCommandText As String, _
                     Optional ByVal ConnectionString As String = "", _
                     Optional ByRef HasErrors As Boolean = False, _
                     Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                     Optional ByVal CommandTimeout As Integer = 300, _
                     Optional ByRef UseTransaction As Boolean = False, _
                     Optional ByVal ConnectionLifetime As Integer = 300, _
                     Optional ByVal RunInNewThread As Boolean = False, _
                     Optional ByRef MyParameters As Parameters = Nothing _
                   ) _
                   As AdomdClient.CellSet
    ' oCmdValue holds the first attempt's cellset and becomes the result only when no
    ' session-error retry returns first.
    Dim ReturnValue As AdomdClient.CellSet
    Dim oCmdValue As AdomdClient.CellSet
    Dim oCmd As Command
    Dim CurrentConnectionString As String

    Dim cdef As AdomdClient.CubeDef
    Dim oAdomdConnection As AdomdClient.AdomdConnection

    ' Oracle servers skip this method's session-error recovery and are handled entirely by the
    ' Oracle routine, which also receives RunInNewThread.
    If ServerType = OlapServerType.ORACLE Then
      Return ExecuteInternalCellSetWithParameters_Oracle(MDXCommandText, ConnectionString, HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime, RunInNewThread, MyParameters)
    Else
      If Database.ConnectionString = "" Then
        CurrentConnectionString = Database.SetCurrentDatabaseConnectString()
      Else
        CurrentConnectionString = Database.ConnectionString
      End If

      ' Unlike the Oracle paths, DataService is used here with no null check and no pooled
      ' connection added.
      oCmd = DataService.CreateCommand(Database.SessionID, DataService, CurrentConnectionString, MDXCommandText, CommandType.Text, False, CommandTimeout, 250, False, UpdateRowSource.None, UseTransaction, True, Nothing, Nothing)
      If Not MyParameters Is Nothing Then oCmd.AddParameters(MyParameters)

      mvarQueryStartTime = 0
      mvarQueryEndTime = 0
      mvarQueryExecutionTime = 0
      mvarQueryStartTime = Now.Ticks

      ' RunInNewThread is forwarded only on this first attempt; both retry routines pass False in
      ' that position.
      oCmdValue = DirectCast(oCmd.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, CommandTimeout, False, False, True, ConnectionLifetime, RunInNewThread), AdomdClient.CellSet)

      mvarQueryEndTime = Now.Ticks

      mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000

      ' Recovery runs only when the command both has errors and flags them as a session error. Any
      ' other error falls through and is reported through HasErrors and ErrorInfo with whatever
      ' cellset Execute returned.
      If Not oCmd Is Nothing Then
        If oCmd.HasErrors Then
          If oCmd.IsSessionError Then
            ' Már Disposed a Session!!!
            Dim ReinitializeCube As Boolean = False
            Try
              ' The connection counts as usable only if it exists, is Open, and after
              ' RefreshMetadata still lists this cube with at least one dimension; failing any of
              ' these tests sets ReinitializeCube.
              oAdomdConnection = Me.GetOlapConnection()
              If DirectCast(oAdomdConnection, Object) Is Nothing Then
                ReinitializeCube = True
              Else
                If oAdomdConnection.State <> ConnectionState.Open Then
                  ReinitializeCube = True
                Else
                  ' RefreshMetadata makes the Cubes lookup reflect the server's current schema
                  ' rather than metadata cached before the session was lost.
                  oAdomdConnection.RefreshMetadata()
                  cdef = oAdomdConnection.Cubes(Me.Name)
                  If DirectCast(cdef, Object) Is Nothing Then
                    ReinitializeCube = True
                  Else
                    If DirectCast(cdef.Dimensions, Object) Is Nothing Then
                      ReinitializeCube = True
                    Else
                      If cdef.Dimensions.Count <= 0 Then
                        ReinitializeCube = True
                      Else
                        ' The connection still serves this cube, so the query is simply run
                        ' again. This call passes the caller's HasErrors, ErrorInfo, timeout,
                        ' transaction and lifetime through.
                        ReturnValue = ExecuteInternalCellSetWithParameters2(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime, MyParameters)
                        Return ReturnValue
                      End If
                    End If
                  End If
                End If
              End If
            Catch mye As Exception
              ' Any exception in the probe, including one thrown by the
              ' ExecuteInternalCellSetWithParameters2 retry, lands here. Every exit from the Try
              ' other than its Return leaves ReinitializeCube True, so a failed rerun still falls
              ' through to ExecuteInternalCellSetWithParameters3.
              ReinitializeCube = True
            End Try

            ' This call passes the same caller arguments as the one above.
            If ReinitializeCube Then
              '' Próbáljunk meg újat kérni és vele megpróbálni!! Bad Idea!
              ReturnValue = ExecuteInternalCellSetWithParameters3(MDXCommandText, "", HasErrors, ErrorInfo, CommandTimeout, UseTransaction, ConnectionLifetime, MyParameters)
              Return ReturnValue
            End If
          End If
        End If
      End If
      ' This is reached only when the command raised no session error, since every session-error
      ' path returns above.
      HasErrors = oCmd.HasErrors
      ErrorInfo = oCmd.LastError
      ReturnValue = oCmdValue

    End If
    Return ReturnValue
  End Function


#End Region

End Class
