' Runs MDX queries against this cube and reads the actions defined for member or level
' coordinates. When DataService is unset, the Oracle-aware executor builds a query cube from
' Client with its own one-connection pool for this session; otherwise it reuses DataService.
' Either way it runs the command as a cell set, stores elapsed seconds in mvarQueryStartTime,
' mvarQueryEndTime and mvarQueryExecutionTime, and on a session error reruns the query through
' ExecuteInternalCellSetWithParameters2 or ExecuteInternalCellSetWithParameters3, depending on
' whether GetOlapConnection can still read the cube's metadata. GetCellSet skips that layer and
' uses the plain AdomdConnection kept in mvarConnection, which QueryConnection also hands out;
' GetCellSet opens it on demand and closes it after each query. The two action properties query
' the Actions schema rowset once per coordinate name through Database.ActiveConnection and turn
' each returned row into an Action.
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization


#Region " Member Variables and Auto-Properties "

#Region "MultiThreading Members"

#End Region

#End Region

#Region "MultiThreading"

    ''' <summary>
    ''' Returns the cell set for MDXCommandText and, through the ByRef HasErrors and ErrorInfo, the
    ''' error state of whichever command or rerun produced it. RunInNewThread is honoured only on
    ''' the DataService path further down.
    ''' </summary>
    Private Function ExecuteInternalCellSetWithParameters_Oracle(ByVal MDXCommandText As String, _
                         Optional ByVal ConnectionString As String = "", _
                         Optional ByRef HasErrors As Boolean = False, _
                         Optional ByRef ErrorInfo As VirtualErrorInfoBase = Nothing, _
                         Optional ByVal CommandTimeout As Integer = 300, _
                         Optional ByRef UseTransaction As Boolean = False, _
                         Optional ByVal ConnectionLifetime As Integer = 300, _
                         Optional ByVal RunInNewThread As Boolean = False, _
                         Optional ByRef MyParameters As Parameters = Nothing) As CellSet

        Dim QueryCube As Cube
        Dim MyCellSet As CellSet = Nothing
        Dim MyCommand As Command
        Dim MyDataService As Service

        ' The same tmpConnectionString feeds both the pool connection and the command on either
        ' path, so both target the same database.
        Dim tmpConnectionString As String
        Dim tmpErrorInfo As VirtualErrorInfoBase
        Dim NetName As String


        'BEGIN - Use internal Query connection
        If Me.Database.ConnectionString = "" Then
            ' An empty database ConnectionString falls back to SetCurrentDatabaseConnectString;
            ' QueryConnection, GetAsyncQueryConnection and GetCellSet follow the same rule.
            tmpConnectionString = Me.Database.SetCurrentDatabaseConnectString
        Else
            tmpConnectionString = Me.Database.ConnectionString
        End If
        'END - Use internal Query connection

        Try
            ' With no DataService yet, the query runs on a cube obtained from Client, and this
            ' branch returns from inside itself unless one of its steps throws.
            If DataService Is Nothing Then
                'Eroare de aplicatie noneroare..e doar pentru tracking..
                tmpErrorInfo = New ApplicationError(ErrorTypeEnum.Information, ErrorSeverityEnum.Warning, 1000, "GetOlapConenction DataService Empty on Cube (2152)", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection")
                ' Oracle servers are reached by OracleNetworkName instead of NetworkName; the
                ' chosen name, with the database and cube names, locates QueryCube.
                NetName = Me.Server.NetworkName
                If ServerType = OlapServerType.ORACLE Then NetName = Me.Server.OracleNetworkName

                ' From here on, QueryCube's Server.DataService carries the query, not Me's
                ' DataService, which stays Nothing in this branch.
                QueryCube = Me.Client.Cube(NetName, Me.Database.Name, Me.Name, tmpErrorInfo, True, Nothing)

                'Curatam Collectiile..reinit inchid Database si Server 
                Try
                    ' Any failure to remove Me.Server from Client.Servers is ignored so that the
                    ' query still goes ahead on QueryCube.
                    Me.Client.Servers.Remove(Me.Server)
                Catch ex As Exception
                End Try

                'Vom Adauga Conexiunea de Query
                QueryCube.Server.DataService.ConnectionPool.AddConnections(Me.Database.SessionID, _
                                          tmpConnectionString, _
                                          1, _
                                          False, _
                                          ConnectionLifetime)
                'Creez comanda noi temporara pe Conexiunea unica direct in Sesiunea existenta
                MyDataService = QueryCube.Server.DataService
                ' The command is keyed by Database.SessionID, the same key under which one pool
                ' connection was just added, so it runs on that single connection.
                MyCommand = QueryCube.Server.DataService.CreateCommand( _
                                                            Me.Database.SessionID, _
                                                            MyDataService, _
                                                            tmpConnectionString, _
                                                            MDXCommandText, _
                                                            CommandType.Text, _
                                                            False, _
                                                            CommandTimeout, _
                                                            250, _
                                                            False, _
                                                            UpdateRowSource.None, _
                                                            UseTransaction, _
                                                            True, _
                                                            Nothing, _
                                                            Nothing)

                ' Parameters are attached only when supplied; with Nothing the MDX runs without
                ' any.
                If MyParameters IsNot Nothing Then
                    MyCommand.AddParameters(MyParameters)
                End If

                ' Resetting the timing fields first means that if Execute throws,
                ' mvarQueryExecutionTime reads 0 instead of the previous query's value.
                mvarQueryStartTime = 0.0#
                mvarQueryEndTime = 0.0#
                mvarQueryExecutionTime = 0.0#

                Me.mvarQueryStartTime = Now.Ticks

                ' On this path the last Execute argument is fixed at False, so RunInNewThread has
                ' no effect here.
                MyCellSet = CType(MyCommand.Execute( _
                                            Command.OlapExecuteTypeEnum.ExecuteCellset, _
                                            CommandTimeout, _
                                            False, _
                                            False, _
                                            True, _
                                            ConnectionLifetime, _
                                            False), CellSet)

                Me.mvarQueryEndTime = Now.Ticks
                ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds: a start
                ' of 5,000,000 and an end of 30,000,000 give 2.5.
                mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000.0#

                If Not MyCommand Is Nothing Then
                    If MyCommand.HasErrors Then
                        ' Only a session error triggers a rerun; any other error falls through and
                        ' is reported with the cell set Execute returned.
                        If MyCommand.IsSessionError Then
                            Dim asyncError As Boolean = False
                            Try
                                ' GetOlapConnection serves as a probe: if it is open and, after
                                ' RefreshMetadata, still finds this cube with at least one
                                ' dimension, the query reruns through
                                ' ExecuteInternalCellSetWithParameters2; each failed check jumps
                                ' to runasync instead.
                                Dim MyCon As AdomdConnection = Me.GetOlapConnection
                                If MyCon Is Nothing Then
                                    asyncError = True
                                    GoTo runasync
                                End If
                                If MyCon.State <> ConnectionState.Open Then
                                    asyncError = True
                                    GoTo runasync
                                End If
                                MyCon.RefreshMetadata()
                                Dim MyCube As CubeDef = MyCon.Cubes.Item(Me.Name)
                                If MyCube Is Nothing Then
                                    asyncError = True
                                    GoTo runasync
                                End If
                                If MyCube.Dimensions Is Nothing Then
                                    asyncError = True
                                    GoTo runasync
                                End If
                                If MyCube.Dimensions.Count <= 0 Then
                                    asyncError = True
                                    GoTo runasync
                                End If
                                ' Both reruns pass the caller's HasErrors, ErrorInfo, timeout,
                                ' transaction and lifetime, with an empty connection string.
                                ' RunInNewThread is not carried over.
                                Return ExecuteInternalCellSetWithParameters2(MDXCommandText, _
                                                        "", _
                                                        HasErrors, _
                                                        ErrorInfo, _
                                                        CommandTimeout, _
                                                        UseTransaction, _
                                                        ConnectionLifetime, _
                                                        MyParameters _
                                                    )
                            Catch
                                ' The Return above sits inside this Try, so an exception thrown
                                ' from within the ExecuteInternalCellSetWithParameters2 rerun also
                                ' lands here and leads to the
                                ' ExecuteInternalCellSetWithParameters3 rerun.
                                asyncError = True
                            End Try
runasync:
                            ' Every path that reaches this label has set asyncError, so a failed
                            ' probe always ends in the ExecuteInternalCellSetWithParameters3
                            ' rerun.
                            If asyncError Then
                                Return ExecuteInternalCellSetWithParameters3(MDXCommandText, _
                                                        "", _
                                                        HasErrors, _
                                                        ErrorInfo, _
                                                        CommandTimeout, _
                                                        UseTransaction, _
                                                        ConnectionLifetime, _
                                                        MyParameters _
                                                    )
                            End If
                        End If
                    End If
                End If

                ' Without a session error, the command's own error state is copied to the ByRef
                ' arguments for the caller.
                HasErrors = MyCommand.HasErrors
                ErrorInfo = MyCommand.LastError
                Return MyCellSet

            End If
        Catch ex As Exception
            If DataService Is Nothing Then Throw
        End Try

        ' Reached when DataService was already set, or when any step of the branch above
        ' threw. In that second case, if DataService is set by then, the exception is dropped
        ' and the query is built and executed again here; otherwise it is rethrown.
        MyDataService = DataService
        ' This path uses the cube's own DataService and adds no pool connection; apart from that
        ' and RunInNewThread it matches the branch above step for step.
        MyCommand = DataService.CreateCommand( _
                                                    Me.Database.SessionID, _
                                                    MyDataService, _
                                                    tmpConnectionString, _
                                                    MDXCommandText, _
                                                    CommandType.Text, _
                                                    False, _
                                                    CommandTimeout, _
                                                    250, _
                                                    False, _
                                                    UpdateRowSource.None, _
                                                    UseTransaction, _
                                                    True, _
                                                    Nothing, _
                                                    Nothing)

        If MyParameters IsNot Nothing Then
            MyCommand.AddParameters(MyParameters)
        End If

        mvarQueryStartTime = 0.0#
        mvarQueryEndTime = 0.0#
        mvarQueryExecutionTime = 0.0#

        Me.mvarQueryStartTime = Now.Ticks

        ' Here RunInNewThread is passed through, so the caller decides whether Execute runs on a
        ' new thread.
        MyCellSet = CType(MyCommand.Execute(Command.OlapExecuteTypeEnum.ExecuteCellset, _
                        CommandTimeout, _
                        False, _
                        False, _
                        True, _
                        ConnectionLifetime, _
                        RunInNewThread), CellSet)

        Me.mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000.0#

        If Not MyCommand Is Nothing Then
            If MyCommand.HasErrors Then
                ' Same session-error probe as above, with its own label runasync2, since a label
                ' name may appear only once in a method.
                If MyCommand.IsSessionError Then
                    Dim asyncError As Boolean = False
                    Try
                        Dim MyCon As AdomdConnection = Me.GetOlapConnection
                        If MyCon Is Nothing Then
                            asyncError = True
                            GoTo runasync2
                        End If
                        If MyCon.State <> ConnectionState.Open Then
                            asyncError = True
                            GoTo runasync2
                        End If
                        MyCon.RefreshMetadata()
                        Dim MyCube As CubeDef = MyCon.Cubes.Item(Me.Name)
                        If MyCube Is Nothing Then
                            asyncError = True
                            GoTo runasync2
                        End If
                        If MyCube.Dimensions Is Nothing Then
                            asyncError = True
                            GoTo runasync2
                        End If
                        If MyCube.Dimensions.Count <= 0 Then
                            asyncError = True
                            GoTo runasync2
                        End If
                        ' Both reruns receive the ByRef HasErrors and ErrorInfo, so their results,
                        ' not MyCommand's, reach the caller.
                        Return ExecuteInternalCellSetWithParameters2(MDXCommandText, _
                                                "", _
                                                HasErrors, _
                                                ErrorInfo, _
                                                CommandTimeout, _
                                                UseTransaction, _
                                                ConnectionLifetime, _
                                                MyParameters _
                                            )
                    Catch
                        asyncError = True
                    End Try
runasync2:
                    If asyncError Then
                        Return ExecuteInternalCellSetWithParameters3(MDXCommandText, _
                                                "", _
                                                HasErrors, _
                                                ErrorInfo, _
                                                CommandTimeout, _
                                                UseTransaction, _
                                                ConnectionLifetime, _
                                                MyParameters _
                                            )
                    End If
                End If
            End If
        End If

        ' Reached only when there was no error or the error was not a session error.
        HasErrors = MyCommand.HasErrors
        ErrorInfo = MyCommand.LastError
        Return MyCellSet

    End Function

#End Region

#Region "Query"


    ''' <summary>
    ''' Public entry point with fixed settings: empty connection string, timeout 300, no
    ''' transaction, lifetime 300 and no new thread. The literal False goes to a ByRef HasErrors, so
    ''' the error flag is not returned and callers must read MyErrorInfo instead.
    ''' </summary>
    Public Overloads Function ExecuteCellSetWithParameters( _
                                ByVal MDXCommandText As String, _
                                Optional ByRef MyErrorInfo As VirtualErrorInfoBase = Nothing, _
                                Optional ByRef MyParameters As Parameters = Nothing _
                                ) As CellSet
        Return ExecuteInternalCellSetWithParameters(MDXCommandText, _
                                                    "", _
                                                    False, _
                                                    MyErrorInfo, _
                                                    300, _
                                                    False, _
                                                    300, _
                                                    False, _
                                                    MyParameters)
    End Function

    ''' <summary>
    ''' Lazily creates the shared mvarConnection with the database's connection string but never
    ''' opens it. GetCellSet opens and closes this same instance, so its state depends on whether a
    ''' query is running. Errors are swallowed and the current field value, possibly Nothing, is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property QueryConnection() As AdomdConnection
        Get
            Try
                If mvarConnection Is Nothing Then
                    mvarConnection = New AdomdConnection()
                    If Me.Database.ConnectionString = "" Then
                        mvarConnection.ConnectionString = Me.Database.SetCurrentDatabaseConnectString
                    Else
                        mvarConnection.ConnectionString = Me.Database.ConnectionString
                    End If
                End If
            Catch ex As Exception
            End Try
            Return mvarConnection
        End Get
    End Property

    ''' <summary>
    ''' Builds a new, unopened connection on every call, separate from mvarConnection, so the caller
    ''' owns it and must open and dispose it. If setting the connection string throws, the
    ''' connection is returned without one; if the constructor throws, Nothing is returned.
    ''' </summary>
    Public Function GetAsyncQueryConnection() As AdomdConnection
        Dim ObjOleDBcon As AdomdConnection = Nothing
        Try
            ObjOleDBcon = New AdomdConnection()
            If Me.Database.ConnectionString = "" Then
                ObjOleDBcon.ConnectionString = Me.Database.SetCurrentDatabaseConnectString
            Else
                ObjOleDBcon.ConnectionString = Me.Database.ConnectionString
            End If
        Catch ex As Exception
        End Try
        Return ObjOleDBcon
    End Function

    ''' <summary>
    ''' Runs MDX directly over ADOMD.NET on mvarConnection, bypassing DataService, and records
    ''' timing in the same fields as the executors above. Failures never throw out of here: they
    ''' yield Nothing and set MyErrorInfo.
    ''' </summary>
    Public Function GetCellSet(ByVal MyMDXCommandText As String, _
                Optional ByRef MyErrorInfo As VirtualErrorInfoBase = Nothing) As CellSet

        Dim MyCelLSet As CellSet = Nothing
        Dim MyCommand As AdomdCommand = Nothing

        ' The start time is taken before the connection opens, so the measured seconds include
        ' connect time, and the end time is stamped even when the query fails.
        mvarQueryStartTime = Now.Ticks
        Try
            If mvarConnection Is Nothing Then
                mvarConnection = New AdomdConnection()
                If Me.Database.ConnectionString = "" Then
                    mvarConnection.ConnectionString = Me.Database.SetCurrentDatabaseConnectString
                Else
                    mvarConnection.ConnectionString = Me.Database.ConnectionString
                End If
                mvarConnection.Open()
            End If
            ' A connection left closed by the previous call, or one that is broken, is reopened
            ' here; because of the Close at the end, every call after the first takes this path.
            If (mvarConnection.State = ConnectionState.Closed) OrElse (mvarConnection.State = ConnectionState.Broken) Then
                mvarConnection.Open()
            End If
            ' If the connection is still not open, nothing runs, and the method returns Nothing
            ' with MyErrorInfo untouched.
            If mvarConnection.State = ConnectionState.Open Then
                MyCommand = New AdomdCommand(MyMDXCommandText, mvarConnection)
                MyCommand.CommandType = CommandType.Text
                ' A timeout of 0 lets the command wait without a time limit.
                MyCommand.CommandTimeout = 0
                MyCelLSet = MyCommand.ExecuteCellSet()
            End If
        Catch cex As AdomdErrorResponseException
            ' Every case builds the same warning-level ApplicationError from the server exception,
            ' so the listed codes lead to the same result as any other code.
            Select Case cex.ErrorCode
                Case -2001073920
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Information, ErrorSeverityEnum.Warning, cex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                Case -2147217900
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Information, ErrorSeverityEnum.Warning, cex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
                Case Else
                    MyErrorInfo = New ApplicationError(ErrorTypeEnum.Information, ErrorSeverityEnum.Warning, cex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
            End Select
        Catch ex As Exception
            ' Any other exception, such as a failed Open, keeps only its message, under code 1000.
            MyErrorInfo = New ApplicationError(ErrorTypeEnum.Information, ErrorSeverityEnum.Warning, 1000, ex.Message, "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command", "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Service.Command")
        End Try
        Me.mvarQueryEndTime = Now.Ticks
        mvarQueryExecutionTime = (mvarQueryEndTime - mvarQueryStartTime) / 10000000.0#
        ' Cleanup runs after both success and failure: the command is disposed and the shared
        ' connection closed, so no connection stays open between calls.
        If Not MyCommand Is Nothing Then
            MyCommand.Dispose()
        End If
        If Not mvarConnection Is Nothing Then
            If mvarConnection.State = ConnectionState.Open Then
                mvarConnection.Close()
            End If
        End If
        Return MyCelLSet

    End Function

#End Region

#Region "Cube Actions"

    ''' <summary>
    ''' Collects the actions the server defines for each member coordinate name, querying the
    ''' Actions schema rowset once per name. A failure for one name is swallowed and the loop moves
    ''' on to the next, so the result holds whatever could be read.
    ''' </summary>
    Public ReadOnly Property ActionsByMemberCoordinate( _
                ByVal MyMembers As GarroTix.Strings.CPStrings _
            ) As Actions
        Get

            Dim MyReturnActions As New Actions(Me)
            Dim MyAction As Action
            Dim MySchemaDataTable As DataTable
            Dim MySchemaRow As DataRow
            ' Dim MyParameters(7) gives eight slots, 0 through 7, one per restriction passed to
            ' GetSchemaDataSet; every slot is rewritten on each pass, so no value carries over
            ' between names, and the Nothing slots leave schema, action name and action type
            ' unrestricted.
            Dim MyParameters(7) As String
            For Each MyCoordinateName As String In MyMembers
                Try
                    MyParameters(0) = Me.Database.Name 'catalog name
                    MyParameters(1) = Nothing 'schemaName
                    MyParameters(2) = Me.Name 'cubeName
                    MyParameters(3) = Nothing 'actionName
                    MyParameters(4) = Nothing 'actionType
                    MyParameters(5) = MyCoordinateName 'coordinate name
                    ' The enum's numeric code is sent as the restriction text, so renaming
                    ' the member does not change what the server receives. The invocation
                    ' code comes from ActionInvocationType2000Enum, where Interactive is 1.
                    MyParameters(6) = CInt(ActionCoordinateTypeEnum.Member).ToString 'coordinateType
                    MyParameters(7) = CInt(ActionInvocationType2000Enum.Interactive).ToString 'invocation
                    ' A missing ActiveConnection ends the whole property, returning the actions
                    ' already gathered for earlier names, which is an empty collection on the
                    ' first name.
                    If Me.Database.ActiveConnection Is Nothing Then Return MyReturnActions
                    ' Tables(0) throws on a result with no tables, and the Catch below turns that
                    ' into skipping this name.
                    MySchemaDataTable = Me.Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, MyParameters).Tables(0)
                    If MySchemaDataTable Is Nothing Then Continue For
                    If MySchemaDataTable.Rows Is Nothing Then Continue For
                    If MySchemaDataTable.Rows.Count <= 0 Then Continue For
                    ' Each row becomes one Action: CoordinateName keeps the requested name, while
                    ' Coordinate holds the row's own column. Null columns leave the Action's
                    ' default value in place.
                    For Each MySchemaRow In MySchemaDataTable.Rows
                        MyAction = New Action(Me)
                        MyAction.CoordinateName = MyCoordinateName
                        If Not IsDBNull(MySchemaRow("ACTION_NAME")) Then
                            MyAction.Name = CStr(MySchemaRow("ACTION_NAME"))
                        End If
                        If Not IsDBNull(MySchemaRow("ACTION_CAPTION")) Then
                            MyAction.Caption = CStr(MySchemaRow("ACTION_CAPTION"))
                        End If
                        If Not IsDBNull(MySchemaRow("DESCRIPTION")) Then
                            MyAction.Description = CStr(MySchemaRow("DESCRIPTION"))
                        End If
                        If Not IsDBNull(MySchemaRow("CONTENT")) Then
                            MyAction.Content = CStr(MySchemaRow("CONTENT"))
                        End If
                        If Not IsDBNull(MySchemaRow("COORDINATE_TYPE")) Then
                            ' Numeric columns are read as text and then parsed; a value that is
                            ' not an integer throws, which drops this row and the remaining rows
                            ' for the same name, while actions already added stay in the result.
                            MyAction.CoordinateType = CType(CInt(CStr(MySchemaRow("COORDINATE_TYPE"))), ActionCoordinateTypeEnum)
                        End If
                        If Not IsDBNull(MySchemaRow("COORDINATE")) Then
                            MyAction.Coordinate = CStr(MySchemaRow("COORDINATE"))
                        End If
                        If Not IsDBNull(MySchemaRow("ACTION_TYPE")) Then
                            MyAction.Type = CType(CInt(CStr(MySchemaRow("ACTION_TYPE"))), ActionTypeEnum)
                        End If
                        If Not IsDBNull(MySchemaRow("INVOCATION")) Then
                            MyAction.InvocationType = CType(CInt(CStr(MySchemaRow("INVOCATION"))), ActionInvocationTypeEnum)
                        End If
                        If Not IsDBNull(MySchemaRow("APPLICATION")) Then
                            MyAction.ApplicationName = CStr(MySchemaRow("APPLICATION"))
                        End If
                        MyReturnActions.Add(MyAction)
                    Next
                Catch ex As Exception
                End Try
            Next
            Return MyReturnActions
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as ActionsByMemberCoordinate, but each string in MyMembers is sent with the
    ''' Level coordinate type. Rows are mapped the same way and failures are handled identically.
    ''' </summary>
    Public ReadOnly Property ActionsByLevelCoordinate( _
                ByVal MyMembers As GarroTix.Strings.CPStrings _
            ) As Actions
        Get

            Dim MyReturnActions As New Actions(Me)
            Dim MyAction As Action
            Dim MySchemaDataTable As DataTable
            Dim MySchemaRow As DataRow
            Dim MyParameters(7) As String
            For Each MyCoordinateName As String In MyMembers
                Try
                    MyParameters(0) = Me.Database.Name 'catalog name
                    MyParameters(1) = Nothing 'schemaName
                    MyParameters(2) = Me.Name 'cubeName
                    MyParameters(3) = Nothing 'actionName
                    MyParameters(4) = Nothing 'actionType
                    MyParameters(5) = MyCoordinateName 'coordinate name
                    ' This slot is the only restriction that differs from the member version.
                    MyParameters(6) = CInt(ActionCoordinateTypeEnum.Level).ToString 'coordinateType
                    MyParameters(7) = CInt(ActionInvocationType2000Enum.Interactive).ToString 'invocation
                    ' As in the member version, a missing ActiveConnection returns early with the
                    ' actions gathered so far.
                    If Me.Database.ActiveConnection Is Nothing Then Return MyReturnActions
                    MySchemaDataTable = Me.Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Actions, MyParameters).Tables(0)
                    If MySchemaDataTable Is Nothing Then Continue For
                    If MySchemaDataTable.Rows Is Nothing Then Continue For
                    If MySchemaDataTable.Rows.Count <= 0 Then Continue For
                    ' Each row is mapped the same way as in ActionsByMemberCoordinate; a parse
                    ' failure likewise drops this row and any later rows for the same name.
                    For Each MySchemaRow In MySchemaDataTable.Rows
                        MyAction = New Action(Me)
                        MyAction.CoordinateName = MyCoordinateName
                        If Not IsDBNull(MySchemaRow("ACTION_NAME")) Then
                            MyAction.Name = CStr(MySchemaRow("ACTION_NAME"))
                        End If
                        If Not IsDBNull(MySchemaRow("ACTION_CAPTION")) Then
                            MyAction.Caption = CStr(MySchemaRow("ACTION_CAPTION"))
                        End If
                        If Not IsDBNull(MySchemaRow("DESCRIPTION")) Then
                            MyAction.Description = CStr(MySchemaRow("DESCRIPTION"))
                        End If
                        If Not IsDBNull(MySchemaRow("CONTENT")) Then
                            MyAction.Content = CStr(MySchemaRow("CONTENT"))
                        End If
                        If Not IsDBNull(MySchemaRow("COORDINATE_TYPE")) Then
                            MyAction.CoordinateType = CType(CInt(CStr(MySchemaRow("COORDINATE_TYPE"))), ActionCoordinateTypeEnum)
                        End If
                        If Not IsDBNull(MySchemaRow("COORDINATE")) Then
                            MyAction.Coordinate = CStr(MySchemaRow("COORDINATE"))
                        End If
                        If Not IsDBNull(MySchemaRow("ACTION_TYPE")) Then
                            MyAction.Type = CType(CInt(CStr(MySchemaRow("ACTION_TYPE"))), ActionTypeEnum)
                        End If
                        If Not IsDBNull(MySchemaRow("INVOCATION")) Then
                            MyAction.InvocationType = CType(CInt(CStr(MySchemaRow("INVOCATION"))), ActionInvocationTypeEnum)
                        End If
                        If Not IsDBNull(MySchemaRow("APPLICATION")) Then
                            MyAction.ApplicationName = CStr(MySchemaRow("APPLICATION"))
                        End If
                        MyReturnActions.Add(MyAction)
                    Next
                Catch ex As Exception
                End Try
            Next
            Return MyReturnActions
        End Get
    End Property

#End Region

End Class
