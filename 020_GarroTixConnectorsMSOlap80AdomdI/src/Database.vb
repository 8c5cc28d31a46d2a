' Database represents one catalog on an OLAP server, reached through an ADOMD.NET AdomdConnection.
' It keeps the catalog's descriptive and drill-through settings as plain properties and its cubes
' in a Cubes collection. Connect builds a connection string from the owning Server's active
' string, with Initial Catalog set to this database's name, then opens it and marks the database
' available; ReConnect closes the connection first. IsConnected is the check behind
' ActiveConnection and ActiveConnectionString. If the connection is unusable and the database was
' once available, it fetches a pooled connection from the Server's data service and then pushes
' fresh cube definitions into the matching Cube objects through Refresh. After the connection
' raises Disposed, the object reports not connected and Disconnect does nothing.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session

Public Class Database
	Inherits BaseOlapElement

	''' <summary>
	''' Key name that SetCurrentDatabaseConnectString drops case-insensitively from the server's
	''' string and then appends with this database's name.
	''' </summary>
	Const INITIAL_CATALOG As String = "Initial Catalog"

#Region "Private variable declarations"

	Private mvarDescription As String
	Private mvarRemoteServer As String
	Private mvarSourceTable As String
	Private mvarSourceTableAlias As String
	Private mvarSourceTableFilter As String
	Private mvarFromClause As String
	Private mvarJoinClause As String
	Private mvarDrillThroughColumns As String
	Private mvarDrillThroughFrom As String
	Private mvarDrillThroughJoins As String
	Private mvarDrillThroughFilter As String

	Private mvarDefaultMeasure As String
	Private mvarOlapMode As StorageMode
	Private mvarLastUpdated As DateTime
	Private mvarAggregationPrefix As String
	Private mvarEstimatedRows As Double
	Private mvarEstimatedSize As Double
	Private mvarProcessOptimizationMode As CubeProcessOptimization
	Private mvarLazyOptimizationProgress As Integer
	Private mvarEnableRealTimeUpdates As Boolean
	Private mvarAllowDrillThrough As Boolean

	Private mvarIsReadWrite As Boolean
	Private mvarCommitted As Boolean
	Private mvarDSOPropertiesEnabled As Boolean

	Private mvarIsDisposed As Boolean

	Private mvarConnectionString As String
	''' <summary>
	''' Starts as "0" and is passed to Server.GetOlapConnection as the session key when
	''' RefreshConnection asks the pool for a connection; nothing in this class changes it.
	''' </summary>
	Private mvarSessionID As String
	''' <summary>
	''' Set only by Connect after a successful open, and nothing here clears it. After a later drop,
	''' IsConnected therefore keeps trying to reopen through the pool.
	''' </summary>
	Private mvarIsAvaliable As Boolean

	Private mvarServer As Server
	Private mvarCubes As Cubes

#End Region

#Region "Constructor"

	''' <summary>
	''' Every string field starts as "" rather than Nothing, so the string properties never return
	''' Nothing until a caller assigns it. The new AdomdConnection starts Closed, which the first
	''' Connect call requires.
	''' </summary>
	Public Sub New(ByRef MyServer As Server)
		mvarServer = MyServer

		mvarName = ""

		mvarDescription = ""
		mvarRemoteServer = ""

		mvarSourceTable = ""
		mvarSourceTableAlias = ""
		mvarSourceTableFilter = ""

		mvarFromClause = ""
		mvarJoinClause = ""

		mvarDrillThroughColumns = ""
		mvarDrillThroughFrom = ""
		mvarDrillThroughJoins = ""
		mvarDrillThroughFilter = ""

		mvarDefaultMeasure = ""
		mvarOlapMode = StorageMode.AggsMolapIndex
		mvarLastUpdated = New DateTime
		mvarAggregationPrefix = ""
		mvarEstimatedRows = 0
		mvarEstimatedSize = 0
		mvarProcessOptimizationMode = CubeProcessOptimization.RegularOptimizations
		mvarEnableRealTimeUpdates = False
		mvarAllowDrillThrough = False

		mvarIsReadWrite = False
		mvarCommitted = False
		mvarDSOPropertiesEnabled = False

		mvarSessionID = "0"

		' init connection object
		mvarConnection = New AdomdConnection

		mvarCubes = New Cubes(Me)
	End Sub

	''' <summary>
	''' The name becomes the Initial Catalog of the connection string. A leading "*" makes
	''' IsServerConnected report connected without checking the state.
	''' </summary>
	Public Sub New(ByRef MyServer As Server, ByVal MyName As String)
		Me.New(MyServer)

		mvarName = MyName
	End Sub

#End Region

#Region "Public properties"

	Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
		Get
			Return ObjectTypeEnum.Database
		End Get
	End Property

	Public Overrides ReadOnly Property ModuleName As String
		Get
			Return Me.GetType().Name
		End Get
	End Property

	''' <summary>
	''' Delegated to the owning Server; this database stores no server type of its own.
	''' </summary>
	Public ReadOnly Property ServerType() As OlapServerType
		Get
			Return Server.ServerType
		End Get
	End Property

	''' <summary>
	''' Return True wheter that database exist and is ready to be used.
	''' </summary>
	Public ReadOnly Property IsAvaliable() As Boolean
		Get
			Return mvarIsAvaliable
		End Get
	End Property

	''' <summary>
	''' Reading this can reconnect as a side effect, because IsConnected may reopen through the
	''' pool. It returns Nothing when the connection is disposed, missing or still unusable.
	''' </summary>
	Public ReadOnly Property ActiveConnection() As AdomdConnection
		Get
			If mvarIsDisposed Then Return Nothing
			If mvarConnection IsNot Nothing Then
				If IsConnected = True Then
					Return mvarConnection
				Else
					Return Nothing
				End If
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Also goes through IsConnected, so reading it can trigger a reconnect. When the live
	''' connection reports no string, the one stored by SetCurrentDatabaseConnectString is used
	''' instead.
	''' </summary>
	Public ReadOnly Property ActiveConnectionString() As String
		Get
			If IsConnected = True Then

				Dim FullConnectionString As String = Me.mvarConnection.ConnectionString

				If FullConnectionString Is Nothing Then
					FullConnectionString = mvarConnectionString
				End If

				' Server.PassWordstring is appended only when it is non-empty and not already a
				' substring. For example, "Data Source=srv;Initial Catalog=Sales;" with a
				' PassWordstring of "Password=p;" is returned as the two joined, while a string
				' that already contains it is returned unchanged.
				If (Server.PassWordstring <> "") AndAlso (FullConnectionString.Contains(Server.PassWordstring) = False) Then
					FullConnectionString = FullConnectionString + Server.PassWordstring
					Return FullConnectionString
				Else
					Return FullConnectionString
				End If

			Else
				Return "(not connected)"
			End If
		End Get
	End Property

	Public ReadOnly Property Server() As Server
		Get
			Return mvarServer
		End Get
	End Property

	Public ReadOnly Property Client() As Client
		Get
			Return mvarServer.Client
		End Get
	End Property

	Public ReadOnly Property Cubes As Cubes
		Get
			' The collection is recreated on demand, so this never returns Nothing.
			If mvarCubes Is Nothing Then mvarCubes = New Cubes(Me)
			Return mvarCubes
		End Get
	End Property

	''' <summary>
	''' A new collection is built and filtered by IsMemory on every read, so a caller that loops
	''' should read it once.
	''' </summary>
	Public ReadOnly Property MemoryCubes As Cubes
		Get

			Dim Result As Cubes = New Cubes(Me)

			For Each t As Cube In Me.Cubes
				If t.IsMemory Then Result.Add(t)
			Next
			Return Result

		End Get
	End Property

	''' <summary>
	''' Same pattern as MemoryCubes, filtered by IsStandard and rebuilt on each read.
	''' </summary>
	Public ReadOnly Property StandardCubes As Cubes
		Get
			Dim Result As Cubes = New Cubes(Me)

			For Each t As Cube In Me.Cubes
				If t.IsStandard Then Result.Add(t)
			Next
			Return Result
		End Get
	End Property

	''' <summary>
	''' Same pattern again, filtered by IsVirtual.
	''' </summary>
	Public ReadOnly Property VirtualCubes As Cubes
		Get
			Dim Result As Cubes = New Cubes(Me)

			For Each t As Cube In Me.Cubes
				If t.IsVirtual Then Result.Add(t)
			Next

			Return Result
		End Get
	End Property

	''' <summary>
	''' Order matters. First the current connection is tested. Then, only if Connect once succeeded,
	''' a pooled connection is fetched and tested, and after that cube definitions are refreshed. A
	''' disposed connection short-circuits to False without any reconnect attempt.
	''' </summary>
	Public ReadOnly Property IsConnected() As Boolean
		Get
			If mvarIsDisposed = False Then
				If IsServerConnected(mvarConnection) Then
					Return True
				End If

				' try reopening connection and retest
				If IsAvaliable = True Then
					' RefreshConnection swallows its own exceptions, so a failed reconnect simply
					' falls through to False.
					RefreshConnection()
					If IsServerConnected(mvarConnection) Then
						' Runs only after a successful reconnect, so the Cube objects get
						' definitions from the new connection.
						Refresh()
						Return True
					End If
				End If
			Else
				Return False
			End If

			Return False
		End Get
	End Property

	Public ReadOnly Property ConnectionString() As String
		Get
			Return mvarConnectionString
		End Get
	End Property

	Public Property Description() As String
		Get
			Return mvarDescription
		End Get
		Set(ByVal Value As String)
			mvarDescription = Value
		End Set
	End Property

	Public Property SourceTable() As String
		Get
			Return mvarSourceTable
		End Get
		Set(ByVal Value As String)
			mvarSourceTable = Value
		End Set
	End Property

	Public Property SourceTableAlias() As String
		Get
			Return mvarSourceTableAlias
		End Get
		Set(ByVal Value As String)
			mvarSourceTableAlias = Value
		End Set
	End Property

	Public Property SourceTableFilter() As String
		Get
			Return mvarSourceTableFilter
		End Get
		Set(ByVal Value As String)
			mvarSourceTableFilter = Value
		End Set
	End Property

	Public Property FromClause() As String
		Get
			Return mvarFromClause
		End Get
		Set(ByVal Value As String)
			mvarFromClause = Value
		End Set
	End Property

	Public Property JoinClause() As String
		Get
			Return mvarJoinClause
		End Get
		Set(ByVal Value As String)
			mvarJoinClause = Value
		End Set
	End Property

	Public Property DrillThroughColumns() As String
		Get
			Return mvarDrillThroughColumns
		End Get
		Set(ByVal Value As String)
			mvarDrillThroughColumns = Value
		End Set
	End Property

	Public Property DrillThroughFrom() As String
		Get
			Return mvarDrillThroughFrom
		End Get
		Set(ByVal Value As String)
			mvarDrillThroughFrom = Value
		End Set
	End Property

	Public Property DrillThroughJoins() As String
		Get
			Return mvarDrillThroughJoins
		End Get
		Set(ByVal Value As String)
			mvarDrillThroughJoins = Value
		End Set
	End Property

	Public Property DrillThroughFilter() As String
		Get
			Return mvarDrillThroughFilter
		End Get
		Set(ByVal Value As String)
			mvarDrillThroughFilter = Value
		End Set
	End Property

	Public Property DefaultMeasure() As String
		Get
			Return mvarDefaultMeasure
		End Get
		Set(ByVal Value As String)
			mvarDefaultMeasure = Value
		End Set
	End Property

	Public Property OlapMode() As StorageMode
		Get
			Return mvarOlapMode
		End Get
		Set(ByVal Value As StorageMode)
			mvarOlapMode = Value
		End Set
	End Property

	Public Property LastUpdated() As DateTime
		Get
			Return mvarLastUpdated
		End Get
		Set(ByVal Value As DateTime)
			mvarLastUpdated = Value
		End Set
	End Property

	Public Property AggregationPrefix() As String
		Get
			Return mvarAggregationPrefix
		End Get
		Set(ByVal Value As String)
			mvarAggregationPrefix = Value
		End Set
	End Property

	Public Property EstimatedRows() As Double
		Get
			Return mvarEstimatedRows
		End Get
		Set(ByVal Value As Double)
			mvarEstimatedRows = Value
		End Set
	End Property

	Public Property EstimatedSize() As Double
		Get
			Return mvarEstimatedSize
		End Get
		Set(ByVal Value As Double)
			mvarEstimatedSize = Value
		End Set
	End Property

	Public Property ProcessOptimizationMode() As CubeProcessOptimization
		Get
			Return mvarProcessOptimizationMode
		End Get
		Set(ByVal Value As CubeProcessOptimization)
			mvarProcessOptimizationMode = Value
		End Set
	End Property

	Public Property LazyOptimizationProgress() As Integer
		Get
			Return mvarLazyOptimizationProgress
		End Get
		Set(ByVal Value As Integer)
			mvarLazyOptimizationProgress = Value
		End Set
	End Property

	Public Property EnableRealTimeUpdates() As Boolean
		Get
			Return mvarEnableRealTimeUpdates
		End Get
		Set(ByVal Value As Boolean)
			mvarEnableRealTimeUpdates = Value
		End Set
	End Property

	Public Property AllowDrillThrough() As Boolean
		Get
			Return mvarAllowDrillThrough
		End Get
		Set(ByVal Value As Boolean)
			mvarAllowDrillThrough = Value
		End Set
	End Property

	Public Property IsReadWrite() As Boolean
		Get
			Return mvarIsReadWrite
		End Get
		Set(ByVal Value As Boolean)
			mvarIsReadWrite = Value
		End Set
	End Property

	Public Property Committed() As Boolean
		Get
			Return mvarCommitted
		End Get
		Set(ByVal Value As Boolean)
			mvarCommitted = Value
		End Set
	End Property

	''' <summary>
	''' Delegated to Server; RefreshConnection does nothing when this is Nothing.
	''' </summary>
	Public ReadOnly Property DataService() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Service
		Get
			Return Server.DataService
		End Get
	End Property

	Public ReadOnly Property SessionID As String
		Get
			Return mvarSessionID
		End Get
	End Property

#End Region

#Region "Public methods"

	Public Function SetCurrentDatabaseConnectString() As String
		Dim Result As String = ""

		' The server's current string is the template, so credentials and other options follow
		' whatever the Server connected with.
		Dim TempConnectionParams As Hashtable = Session.ConnectStringBuilder.ParseConnectionString(Server.ActiveConnectionString)
		' Keys are compared case-insensitively, so any spelling of Initial Catalog from the
		' server is dropped. The other pairs come out in Hashtable order, not source order.
		' For example, "Data Source=srv;Initial Catalog=Other" becomes "Data
		' Source=srv;Initial Catalog=Sales;" for a database named Sales. An opened connection
		' gives its values in single quotes (Data Source='srv'); they are written without them,
		' as the program's readers of connection strings take them.
		For Each de As DictionaryEntry In TempConnectionParams
			' we ignore initial catalog
			If UCase(de.Key.ToString) = UCase(INITIAL_CATALOG) Then Continue For

			Result = Result + de.Key.ToString + "=" + de.Value.ToString.Trim("'"c) + ";"
		Next

		' assign initial catalog
		Result = Result + "Initial Catalog=" + Me.Name + ";"

		' Stored so that RefreshConnection later asks the pool for a connection with the same
		' catalog-specific string.
		mvarConnectionString = Result

		Return Result
	End Function

	''' <summary>
	''' Function returns datatable with requested cubes
	''' </summary>
	''' <param name="MyConnection">Command connection</param>
	''' <param name="MyCatalogName">Catalog name</param>
	''' <param name="MySchemaName">Schema name</param>
	''' <param name="MyCubeName">Cube name</param>
	''' <returns>Result table</returns>
	Private Function GetSchemaDataSetCubes(ByRef MyConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection, Optional ByVal MyCatalogName As String = Nothing, Optional ByVal MySchemaName As String = Nothing, Optional ByVal MyCubeName As String = Nothing) As DataTable
		Dim Result As DataTable

		' Ensure that the connection object is valid and open.
		If IsServerConnected(MyConnection) = False Then
			' Because IsServerConnected accepts any connection when this database's name starts
			' with "*", that check passes for such names whatever the state is.
			Throw New ArgumentException("A valid, active AdomdConnection object must be supplied.", "connection")
		End If

		' The three slots map in order to catalog, schema and cube name. A Nothing slot places no
		' restriction on that column of the Cubes schema rowset.
		Dim restrictions As String() = New String(2) {}
		restrictions(0) = MyCatalogName
		restrictions(1) = MySchemaName
		restrictions(2) = MyCubeName

		Result = MyConnection.GetSchemaDataSet(AdomdSchemaGuid.Cubes, restrictions).Tables(0)

		Return Result
	End Function

	''' <summary>
	''' Nothing returned as Boolean is False, so a Nothing, Broken or Closed connection yields
	''' False. The "*" name test comes before the state tests, so for such names only a Nothing
	''' connection gives False.
	''' </summary>
	Public Function IsServerConnected(ByRef MyConnection As AdomdConnection) As Boolean

		If MyConnection Is Nothing Then Return Nothing
		If Name.StartsWith("*") Then Return True
		If MyConnection.State = ConnectionState.Broken Then Return Nothing
		If MyConnection.State = ConnectionState.Closed Then Return Nothing

		' Reached only for a non-Nothing connection that is neither Broken nor Closed, so this
		' evaluates to True for states such as Open, Connecting, Executing or Fetching.
		Return ((MyConnection IsNot Nothing) AndAlso (MyConnection.State <> ConnectionState.Broken) AndAlso (MyConnection.State <> ConnectionState.Closed))

	End Function

	''' <summary>
	''' Does nothing while the connection is usable. Otherwise it needs a data service and a
	''' connection pool, and any exception is swallowed so callers only see the result through
	''' IsConnected.
	''' </summary>
	Private Sub RefreshConnection()

		If IsServerConnected(mvarConnection) = False Then

			Try
				If DataService Is Nothing Then Exit Sub

				Dim MySess As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Session.Connection = Nothing
				Dim Err As VirtualErrorInfoBase = Nothing

				If (Server.DataService.ConnectionPool IsNot Nothing) Then
					' The session ID and the stored connection string select the pooled
					' connection; 300 is passed through unchanged to Server.GetOlapConnection.
					MySess = Server.GetOlapConnection(mvarSessionID, mvarConnectionString, 300, Err)
				End If

				If MySess IsNot Nothing Then
					mvarConnection = MySess.OlapConnection
					' Only a pooled connection that exists and is Closed gets opened here.
					' An unusable one is replaced, so mvarConnection is never left
					' Nothing.
					If ((mvarConnection Is Nothing) OrElse (mvarConnection.State <> ConnectionState.Closed)) = False Then
						mvarConnection.Open()
					ElseIf IsServerConnected(mvarConnection) = False Then
						mvarConnection = New AdomdConnection
					End If
				End If

			Catch Ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' Refresh cube definitions
	''' </summary>
	Friend Sub Refresh()
		' Only an Open connection is used. Cubes are matched by name against the local collection,
		' so cubes the server has but the collection lacks are ignored, and an empty local
		' collection means nothing is refreshed.
		If mvarConnection.State = ConnectionState.Open Then
			Try
				Dim CurrentCube As CubeDef

				If mvarCubes Is Nothing Then Exit Sub
				If mvarCubes.Count <= 0 Then Exit Sub

				If mvarConnection.Cubes Is Nothing Then Exit Sub
				If mvarConnection.Cubes.Count < 0 Then Exit Sub

				For Each CurrentCube In mvarConnection.Cubes
					If mvarCubes IsNot Nothing Then
						If mvarCubes.Count > 0 Then
							' Only cubes that the collection finds under the server's cube name
							' receive the new CubeDef.
							If mvarCubes(CurrentCube.Name) IsNot Nothing Then mvarCubes(CurrentCube.Name).SetAdomdDefinition(CurrentCube)
						End If
					End If
				Next

			Catch Ex As Exception
			End Try
		End If
	End Sub

	Public Function ReConnect(ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
		' Connect proceeds only from Closed, so the current connection is closed first.
		' Disconnect closes one that IsServerConnected reports as open, or one that is Broken.
		Disconnect()
		Return Connect(MyErrorInfo)
	End Function

	Public Function Connect(ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
		' If the state is anything but Closed, no branch returns, so the function yields False,
		' its Boolean default, and MyErrorInfo is left unchanged.
		If mvarConnection.State = ConnectionState.Closed Then
			Try
				' set connection string
				mvarConnection.ConnectionString = SetCurrentDatabaseConnectString()

				' open it
				mvarConnection.Open()

				' A name starting with "*" makes this True regardless of the state after Open.
				If IsServerConnected(mvarConnection) = True Then
					mvarIsAvaliable = True
				Else
					Return False
				End If

				Return True
			Catch Ex As Exception
				' Only an exception fills MyErrorInfo. An open that completes but leaves the
				' connection unusable returns False with MyErrorInfo unchanged.
				MyErrorInfo = New ApplicationError(ErrorTypeEnum.Fatal, ErrorSeverityEnum.Critical, 1000, "Could not connect to the server", Me.GetType.FullName, "Connection")
				Return False
			End Try
		Else
		End If
	End Function

	Public Sub Disconnect()
		Try
			If mvarIsDisposed = True Then Exit Sub
			' A Broken connection is closed too, even though IsServerConnected reports it as not
			' connected, so that ReConnect finds it Closed.
			If IsServerConnected(mvarConnection) = True OrElse mvarConnection.State = ConnectionState.Broken Then mvarConnection.Close()

		Catch Ex As Exception
			Dim Err As New ApplicationError(ErrorTypeEnum.Fatal, ErrorSeverityEnum.Critical, Ex, Me.GetType.FullName)
		End Try
	End Sub

	''' <summary>
	''' Once this flag is set nothing resets it. From then on IsConnected is False, ActiveConnection
	''' is Nothing and Disconnect does nothing, even if RefreshConnection could supply another
	''' connection.
	''' </summary>
	Private Sub OnConnectionDisposed(sender As Object, e As EventArgs) Handles mvarConnection.Disposed
		mvarIsDisposed = True
	End Sub

#End Region

#Region "Private variables"

	''' <summary>
	''' WithEvents is needed for the Disposed handler. Assigning a new object here, as
	''' RefreshConnection does, moves the handler to that object.
	''' </summary>
	Private WithEvents mvarConnection As AdomdConnection

#End Region

#Region "UI properties"

	Public Overrides ReadOnly Property ShortTooltip() As String
		Get
			' The text is built once while the cached tooltip is empty, so the cube count shown is
			' the one at the first read. mvarShortTooltip must not be Nothing here, or Equals
			' cannot be called.
			If mvarShortTooltip.Equals(String.Empty) = True Then
				' populate tooltip
				mvarShortTooltip = mvarShortTooltip + "Server name: " + Server.DisplayName + vbNewLine

				mvarShortTooltip = mvarShortTooltip + "Database name: " + Name + vbNewLine
				mvarShortTooltip = mvarShortTooltip + "Cubes: " + Cubes.Count.ToString

			End If

			Return mvarShortTooltip
		End Get
	End Property

	Public Overrides ReadOnly Property LongTooltip() As String
		Get
			' The empty branch builds nothing, so whatever the base class holds in mvarLongTooltip
			' is returned as it is.
			If mvarLongTooltip.Equals(String.Empty) = True Then

			End If

			Return mvarLongTooltip
		End Get
	End Property

#End Region

End Class
