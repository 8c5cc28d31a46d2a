' Models one OLAP cube that belongs to a Database and gives access to its named sets and its ADOMD
' metadata. The constructor sets every field to a neutral default and creates empty owned
' collections. Later property reads fill those collections lazily. Default named sets come from
' the active connection's CubeDef, with a fallback to the Sets schema rowset. User named sets come
' from the client's registered server, database and cube entries. The ADOMD lookups form a chain:
' AdomdMember calls AdomdLevel, which calls AdomdHeirarchy, which calls AdomdDimension, which uses
' GetOlapConnection. Each step returns Nothing as soon as any link is missing or throws.
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Partial Public Class Cube
    Inherits BaseOlapElement
    Implements ILocalization

    Private mvarDescription As String
    ' Identificira vrstu kocke, ipak P sam jer u prvotnoj ideji će biti dvije vrste kocka
    ' da se razina borja kocki i da se brzina kocki koje se nadogradjuju ili novonastalih
    Private mvarType As CubeType
    ' Vrijeme nastanka kocke
    Private mvarCreatedOn, mvarLastShemaUpdate, mvarLastDataUpdate As Date
    ' Korisnik koji je updejtao SHEMU, korisnik kojem je vlasništvo nad kockom

    Private mvarShemaUpdatedBy, mvarDataUpdatedBy As String
    ' Datum i vrijeme zadnje procesiranja kocke
    Private mvarLastProcessed As Date
    ' Datum i vrijeme zadnje izmjene na kocki. Obrisane dimenzije, novi indikator.. jes nove mjere
    Private mvarLastUpdated As Date
    ' Tip Cube's Storage Mode-a
    Private mvarDefaultMeasureName As String
    ''' <summary>
    ''' Storage mode of the cube; the constructor starts it at StorageMode.AggsMolapIndex.
    ''' </summary>
    Private mvarOlapMode As StorageMode
    ' Ako je kocka dohvacena s udaljenog poslužitelja, naziv poslužitelja
    Private mvarRemoteServer As String
    Private mvarFactTable As String
    Private mvarFactTableSize As Integer
    ''' <summary>
    ''' Source table name, alias and filter; the constructor sets all three to empty strings.
    ''' </summary>
    Private mvarSourceTable, mvarSourceTableAlias, mvarSourceTableFilter As String
    Private mvarFromClause As String
    Private mvarWhere As String
    Private mvarDrillThroughColumns As String
    Private mvarDrillThroughFrom As String
    Private mvarDrillThroughJoins As String
    Private mvarDrillThroughFilter As String
    ' Ako se radi optimizacija aggregacija, ovdje zapisujem postotak optimizacijskog posla
    Private mvarLazyOptimizationProgress As Integer
    ' Koliko se pretpostavlja maksimalan broj redaka u kocki
    Private mvarEstimatedRows As Double
    ' Koliko mjesta se pretpostavlja da æe kocka zauzimati
    Private mvarEstimatedSize As Double
    ' Iz vrijednosti se prepoznaje da li je ukljuèena optimizacija aggregacija ili ne
    Private mvarProcessOptimizationMode As CubeProcessOptimization

    Private mvarIsDefault As Boolean
    Private mvarIsReadWrite As Boolean
    Private mvarIsActivated As Boolean
    Private mvarAggregationPrefix As String
    Private mvarEnableRealTimeUpdates As Boolean
    Private mvarIsLinkable As Boolean
    Private mvarIsDrillThroughEnabled As Boolean
    Private mvarIsWriteEnabled As Boolean
    Private mvarIsSqlEnabled As Boolean
    Private mvarDSOPropertiesEnabled As Boolean

    Private mvarParentCubeName As String


    ''' <summary>
    ''' The constructor sets this to True; ParentCube resolves a parent only while IsCube reports
    ''' True.
    ''' </summary>
    Private mvarIsCube As Boolean

    ' ovaj dio se vezuje za proces kreiranja query-ja za ovu kocku

    Private mvarQueryStartTime As Double
    Private mvarQueryEndTime As Double
    Private mvarQueryExecutionTime As Double

    ' Ovaj objekat nadovezuje cube na parent objekat baza podataka
    Private mvarDatabase As Database

    Private mvarDimensions As Dimensions
    ''' <summary>
    ''' Default groups are loaded from the server, user groups from the registered client
    ''' configuration. Both are filled lazily and kept once they hold at least one group.
    ''' </summary>
    Private mvarDefaultNamedSetGroups As NamedSetGroups
    Private mvarUserNamedSetGroups As NamedSetGroups

    Private mvarDefaultMeasure As Measure
    Private mvarNamedSets As NamedSets

    ''' <summary>
    ''' The constructor leaves this Nothing, and AdomdCube returns it as stored without querying the
    ''' server.
    ''' </summary>
    Private mvarAdomdCube As Microsoft.AnalysisServices.AdomdClient.CubeDef

    Private mvarKPIGroups As KPIGroups
    Private mvarKPIs As KPIs

    Private mvarDefaultMeasureFormat As String


    Private mvarCubeAllDimensions As String
    Private mvarCubeAllLevels As String
    Private mvarCubeAllHierarchies As String
    Private mvarCubeSessionID As String


    Private mvarAdoMDMjere As Microsoft.AnalysisServices.AdomdClient.MeasureCollection
    Private mvarAdoMDKPIc As Microsoft.AnalysisServices.AdomdClient.KpiCollection

    Private mvarMjereStringovi As GarroTix.Strings.CPStrings

    Private mvarMeasureGroups As MeasureGroups
    Private mvarCubeViews As CubeViews
    ''' <summary>
    ''' The language starts as English for every new cube.
    ''' </summary>
    Private mvarSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = LanguageEnum.English
    Private mvarCulture As System.Globalization.CultureInfo
    ' Objekat koji drži odabrani connection lokalno u adomd formatu.

    Public ErrorMemberRetrieve As String = ""
    Private mvarConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
    ''' <summary>
    ''' Field initializers run before the constructor body, so Actions is already bound to this cube
    ''' when New starts.
    ''' </summary>
    Private myActions As New Actions(Me)
    Private mvarInvisibleDimensions As Dimensions
    Private mvarCPInnerQueryGroups As CPInnerQueryGroups

    Public Property MjereStringovi() As GarroTix.Strings.CPStrings
        Get
            Return mvarMjereStringovi
        End Get
        Set(ByVal Value As GarroTix.Strings.CPStrings)
            mvarMjereStringovi = Value
        End Set
    End Property

    ''' <summary>
    ''' These measure and KPI collections are plain storage set by callers; the constructor clears
    ''' both to Nothing.
    ''' </summary>
    Public Property AdoMDMjere() As Microsoft.AnalysisServices.AdomdClient.MeasureCollection
        Get
            Return mvarAdoMDMjere
        End Get
        Set(ByVal Value As Microsoft.AnalysisServices.AdomdClient.MeasureCollection)
            mvarAdoMDMjere = Value
        End Set
    End Property

    Public Property AdoMDKPIc() As Microsoft.AnalysisServices.AdomdClient.KpiCollection
        Get
            Return mvarAdoMDKPIc
        End Get
        Set(ByVal Value As Microsoft.AnalysisServices.AdomdClient.KpiCollection)
            mvarAdoMDKPIc = Value
        End Set
    End Property
    ''' <summary>
    ''' These cube-wide strings are plain storage; the constructor starts each one as an empty
    ''' string.
    ''' </summary>
    Public Property CubeAllDimensions() As String
        Get
            Return mvarCubeAllDimensions
        End Get
        Set(ByVal Value As String)
            mvarCubeAllDimensions = Value
        End Set
    End Property

    Public Property CubeAllHierarchies() As String
        Get
            Return mvarCubeAllHierarchies
        End Get
        Set(ByVal Value As String)
            mvarCubeAllHierarchies = Value
        End Set
    End Property

    Public Property CubeAllLevels() As String
        Get
            Return mvarCubeAllLevels
        End Get
        Set(ByVal Value As String)
            mvarCubeAllLevels = Value
        End Set
    End Property

    Public Property CubeSessionID() As String
        Get
            Return mvarCubeSessionID
        End Get
        Set(ByVal Value As String)
            mvarCubeSessionID = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets every field to a known default. It creates empty Dimensions and NamedSetGroups owned
    ''' by this cube, so the named set getters usually find a non-null but empty collection, and
    ''' that empty state triggers their first load.
    ''' </summary>
    Public Sub New(ByRef MyDatabase As Database)
        mvarDatabase = MyDatabase
        mvarName = ""
        mvarDescription = ""
        Me.Caption = ""
        mvarCreatedOn = Nothing
        mvarLastShemaUpdate = Nothing
        mvarLastDataUpdate = Nothing
        mvarLastDataUpdate = Nothing
        mvarShemaUpdatedBy = ""
        mvarDataUpdatedBy = ""
        mvarLastProcessed = Nothing
        mvarLastUpdated = Nothing
        mvarOlapMode = StorageMode.AggsMolapIndex
        mvarRemoteServer = ""
        mvarFactTable = ""
        mvarFactTableSize = 0
        mvarSourceTable = ""
        mvarSourceTableAlias = ""
        mvarSourceTableFilter = ""
        mvarFromClause = ""
        mvarWhere = ""
        mvarDrillThroughColumns = ""
        mvarDrillThroughFrom = ""
        mvarDrillThroughJoins = ""
        mvarDrillThroughFilter = ""
        mvarDefaultMeasureName = ""
        mvarLazyOptimizationProgress = 0
        mvarEstimatedRows = 0.0
        mvarEstimatedSize = 0.0
        mvarProcessOptimizationMode = CubeProcessOptimization.RegularOptimizations
        mvarIsDefault = False
        mvarIsReadWrite = False
        mvarIsActivated = False
        mvarAggregationPrefix = ""
        mvarEnableRealTimeUpdates = False
        mvarIsLinkable = False
        mvarIsDrillThroughEnabled = False
        mvarDSOPropertiesEnabled = False
        mvarParentCubeName = String.Empty
        mvarType = CubeType.Standard
        mvarIsCube = True
        mvarIsWriteEnabled = False
        mvarQueryStartTime = 0.0
        mvarQueryEndTime = 0.0
        mvarQueryExecutionTime = 0.0
        mvarDefaultMeasure = Nothing
        mvarAdomdCube = Nothing

        ' Each owned collection receives Me as its parent, so items added later can reach this
        ' cube.
        mvarDimensions = New Dimensions(Me)
        mvarDefaultNamedSetGroups = New NamedSetGroups(Me)
        mvarUserNamedSetGroups = New NamedSetGroups(Me)
        mvarDefaultMeasureFormat = ""
        mvarCubeAllDimensions = ""
        mvarCubeAllHierarchies = ""
        mvarCubeAllLevels = ""
        mvarCubeSessionID = ""
        mvarAdoMDMjere = Nothing
        mvarMjereStringovi = Nothing
        mvarAdoMDKPIc = Nothing
        ' Debug.Print is compiled only into debug builds, so release builds emit nothing here.
        Debug.Print("Nova - kreirana kocka 1")

    End Sub

    ''' <summary>
    ''' Runs the full default initialization first, then overwrites the empty name set there with
    ''' MyName.
    ''' </summary>
    Public Sub New(ByRef MyDatabase As Database, ByVal MyName As String)
        Me.New(MyDatabase)
        mvarName = MyName
        Debug.Print("Nova kreirana kocka i baza 2 " & MyName)
    End Sub

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Cube
        End Get
    End Property

    ''' <summary>
    ''' Returns the runtime type name, so a derived class reports its own name rather than Cube.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property


    Public Property DefaultMeasureFormat() As String
        Get
            Return mvarDefaultMeasureFormat
        End Get
        Set(ByVal Value As String)
            mvarDefaultMeasureFormat = Value
        End Set
    End Property

    Public Property ParentCubeName() As String
        Get
            Return mvarParentCubeName
        End Get
        Set(ByVal Value As String)
            mvarParentCubeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when this is not a cube or when ParentCubeName is empty. Otherwise the
    ''' parent is looked up by name in the owning database's Cubes collection. For example,
    ''' ParentCubeName "" gives Nothing without touching Cubes.
    ''' </summary>
    Public ReadOnly Property ParentCube() As Cube
        Get
            If IsCube Then
                If ParentCubeName.Equals(String.Empty) Then Return Nothing
                Return Me.Database.Cubes.Item(ParentCubeName)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the server object, so the value follows whatever server this cube hangs under.
    ''' </summary>
    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Me.Server.ServerType
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property. It searches only the first default group, then each user group in
    ''' order, and returns the first set whose unique name matches. For example, "[Top10]" missing
    ''' from the default group but present in the second user group returns that user set. Any
    ''' exception yields Nothing.
    ''' </summary>
    Public ReadOnly Default Property NamedSetFromUniqueName(ByVal MyUniqueName As String) As NamedSet
        Get
            Try
                ' Nije potrebno utraživati preko baze podataka. To ne može biti jer
                ' NameSetsd imaju vezu na odreðenu KOCKU
                Dim CurrentNamedSet As NamedSet
                Dim i As Integer

                ' Reading the DefaultNamedSetGroups property rather than the field triggers the
                ' lazy load, so mvarDefaultNamedSetGroups is populated before it is read below.
                If Me.DefaultNamedSetGroups Is Nothing Then Return Nothing

                CurrentNamedSet = Nothing
                ' Prvo traži kroz defaultne setove
                If mvarDefaultNamedSetGroups.Count > 0 Then
                    ' Only Item(0) is searched, because the default loader builds at most one
                    ' group.
                    CurrentNamedSet = mvarDefaultNamedSetGroups.Item(0).NamedSets.ItembyUniqueName(MyUniqueName)
                End If

                If CurrentNamedSet Is Nothing Then
                    ' The UserNamedSetGroups getter also loads lazily, so this check may first
                    ' build the user groups from the registry.
                    If Not Me.UserNamedSetGroups Is Nothing Then
                        If Me.UserNamedSetGroups.Count > 0 Then
                            For i = 0 To Me.UserNamedSetGroups.Count - 1
                                CurrentNamedSet = Me.UserNamedSetGroups.Item(i).NamedSets.ItembyUniqueName(MyUniqueName)
                                If Not CurrentNamedSet Is Nothing Then Return CurrentNamedSet
                            Next
                        End If
                    End If
                End If
                Return CurrentNamedSet

            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' NameSetName is matched as a unique name. The default group is searched regardless of
    ''' NamedSetGroup. User groups are searched only when their unique name equals NamedSetGroup,
    ''' ignoring case.
    ''' </summary>
    Public Function NamedSetFromGroupAndUniqueName(ByVal NameSetName As String, ByVal NamedSetGroup As String) As NamedSet
        Try
            ' Nije potrebno utraživati preko baze podataka. To ne može biti jer
            ' NameSetsd imaju vezu na odreðenu KOCKU
            Dim CurrentNamedSet As NamedSet
            Dim i As Integer

            If Me.DefaultNamedSetGroups Is Nothing Then Return Nothing

            CurrentNamedSet = Nothing
            ' Prvo traži kroz defaultne setove
            If mvarDefaultNamedSetGroups.Count > 0 Then
                CurrentNamedSet = mvarDefaultNamedSetGroups.Item(0).NamedSets.ItembyUniqueName(NameSetName)
            End If

            If CurrentNamedSet Is Nothing Then
                If Not Me.UserNamedSetGroups Is Nothing Then
                    If Me.UserNamedSetGroups.Count > 0 Then
                        For i = 0 To Me.UserNamedSetGroups.Count - 1
                            ' User group unique names are stored in brackets, so callers must pass
                            ' the bracketed form. For example, "[sales sets]" and "[Sales Sets]"
                            ' both uppercase to "[SALES SETS]" and match. If NamedSetGroup is
                            ' Nothing once this loop is reached, ToUpper throws and the catch
                            ' returns Nothing.
                            If Me.UserNamedSetGroups.Item(i).UniqueName.ToUpper = NamedSetGroup.ToUpper Then
                                CurrentNamedSet = Me.UserNamedSetGroups.Item(i).NamedSets.ItembyUniqueName(NameSetName)
                                If Not CurrentNamedSet Is Nothing Then Return CurrentNamedSet
                            End If
                        Next
                    End If
                End If
            End If
            Return CurrentNamedSet

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds user named set groups from the client registry. It follows the path from server (by
    ''' NetworkName) to database (by name) to cube (by name). Each missing link returns the
    ''' collection unchanged. An empty result is not cached, so the lookup runs again on the next
    ''' read. Errors are swallowed, but groups already added are kept.
    ''' </summary>
    Public ReadOnly Property UserNamedSetGroups() As NamedSetGroups
        Get
            If mvarUserNamedSetGroups Is Nothing Then
                mvarUserNamedSetGroups = New NamedSetGroups(Me)
            End If

            ' Da li je lokalno popunjena kolekcija namedset grupa. Ostavlja mogænost restartanja i ponovne inicijalizacije koji æe popuniti cijelu kolekciju
            If mvarUserNamedSetGroups.Count > 0 Then
                Return mvarUserNamedSetGroups
            End If

            Try
                ' Pokrenuti user defined propertise...
                If Me.Client.RegisteredClient.RegisteredServers Is Nothing Then Return mvarUserNamedSetGroups
                If Me.Client.RegisteredClient.RegisteredServers.Count <= 0 Then Return mvarUserNamedSetGroups
                Dim CurrentServer As RegisteredServer = Me.Client.RegisteredClient.RegisteredServers.Item(Me.Server.NetworkName)
                If CurrentServer Is Nothing Then Return mvarUserNamedSetGroups
                Dim CurrentDatabase As RegisteredDatabase = CurrentServer.RegisteredDatabases.Item(Me.Database.Name)
                If CurrentDatabase Is Nothing Then Return mvarUserNamedSetGroups
                Dim CurrentCube As RegisteredCube = CurrentDatabase.RegisteredCubes.Item(Me.Name)
                If CurrentCube Is Nothing Then Return mvarUserNamedSetGroups
                If CurrentCube.RegisteredNamedSetGroups Is Nothing Then Return mvarUserNamedSetGroups
                If CurrentCube.RegisteredNamedSetGroups.Count <= 0 Then Return mvarUserNamedSetGroups

                Dim CurrentRegisteredNamedSetGroup As RegisteredNamedSetGroup
                Dim NewNamedSetGroup As NamedSetGroup
                Dim CurrentNamedSet As NamedSet
                Dim RegisteredNameSet As RegisteredNamedSet

                For Each CurrentRegisteredNamedSetGroup In CurrentCube.RegisteredNamedSetGroups

                    ' Only registered groups flagged as valid documents become groups; invalid
                    ' ones are skipped silently.
                    If CurrentRegisteredNamedSetGroup.IsValidDocument = True Then

                        ' Formiranje grupe parametara
                        NewNamedSetGroup = New NamedSetGroup(Me, NamedSetGroupEnum.UserDefinedGroup)
                        NewNamedSetGroup.Name = CurrentRegisteredNamedSetGroup.Name
                        ' The group unique name is the plain name wrapped in brackets, which is
                        ' the form NamedSetFromGroupAndUniqueName compares against.
                        NewNamedSetGroup.UniqueName = "[" & CurrentRegisteredNamedSetGroup.Name & "]"

                        ' A registered group with no sets, or a Nothing set list, still becomes an
                        ' empty group and is added below.
                        If CurrentRegisteredNamedSetGroup.RegisteredNamedSets Is Nothing Then
                        ElseIf CurrentRegisteredNamedSetGroup.RegisteredNamedSets.Count <= 0 Then
                        Else
                            ' Prodji kroz kolekciju i napravi user defined parametre sa nazivima.
                            For Each RegisteredNameSet In CurrentRegisteredNamedSetGroup.RegisteredNamedSets
                                CurrentNamedSet = New NamedSet(NewNamedSetGroup)
                                CurrentNamedSet.Name = RegisteredNameSet.Name
                                CurrentNamedSet.UniqueName = "[" & RegisteredNameSet.Name & "]"
                                ' The registered MDX text becomes the set expression; no
                                ' validation happens here.
                                CurrentNamedSet.SetExpression = RegisteredNameSet.MdxCommand
                                CurrentNamedSet.SetDimensions = RegisteredNameSet.SetDimensions
                                ' User sets are the client's own, declared in each query that uses them
                                ' (the parser writes WITH SET only for this scope).
                                CurrentNamedSet.SetScope = NamedSetScopeType.LocalCalculated
                                NewNamedSetGroup.NamedSets.Add(CurrentNamedSet)
                            Next
                        End If

                        ' Each group is added only after all its sets are built, so an exception
                        ' mid-group loses that whole group.
                        mvarUserNamedSetGroups.Add(NewNamedSetGroup)
                    End If

                Next

            Catch ex As Exception

            End Try

            Return mvarUserNamedSetGroups
        End Get
    End Property

    ''' <summary>
    ''' Reads the field directly, so unlike DefaultNamedSetGroups it never triggers a load.
    ''' </summary>
    Friend ReadOnly Property IsDefaultNamedSetGroupPresent() As Boolean
        Get
            If mvarDefaultNamedSetGroups Is Nothing Then Return False
            If mvarDefaultNamedSetGroups.Count > 0 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Loads the default group in two stages. First it reads NamedSets from the active connection's
    ''' CubeDef. If there is no connection, cube or set, or if that stage throws (the empty Catch
    ''' lets execution fall through to nemaconn), it queries the Sets schema rowset instead. An
    ''' empty result is not cached, so the next read tries again.
    ''' </summary>
    Public ReadOnly Property DefaultNamedSetGroups() As NamedSetGroups
        Get
            ' Da li je lokalno popunjena kolekcija namedset grupa. Ostavlja mogænost restartanja i ponovne inicijalizacije koji æe popuniti cijelu kolekciju
            If mvarDefaultNamedSetGroups Is Nothing Then
                mvarDefaultNamedSetGroups = New NamedSetGroups(Me)
            End If

            If mvarDefaultNamedSetGroups.Count > 0 Then Return mvarDefaultNamedSetGroups

            Dim CurrentNamedSetGroup As NamedSetGroup = Nothing
            Dim CurrentNamedSet As NamedSet

            Try
                ' With no active connection the first stage is skipped; the fallback below then
                ' also finds no connection and returns the empty collection.
                If Me.Database.ActiveConnection Is Nothing Then GoTo nemaconn
                Dim CurrentCubeDef As Microsoft.AnalysisServices.AdomdClient.CubeDef
                CurrentCubeDef = Me.Database.ActiveConnection.Cubes(Name)
                If CurrentCubeDef Is Nothing Then GoTo nemaconn
                If CurrentCubeDef.NamedSets Is Nothing Then GoTo nemaconn
                If CurrentCubeDef.NamedSets.Count <= 0 Then GoTo nemaconn
                Dim CurrentAdomdNamedSet As Microsoft.AnalysisServices.AdomdClient.NamedSet
                Dim CurrentProperty As Microsoft.AnalysisServices.AdomdClient.Property


                ' This is always true here, since a non-empty collection already returned above;
                ' it keeps the single-group invariant explicit.
                If mvarDefaultNamedSetGroups.Count = 0 Then
                    CurrentNamedSetGroup = New NamedSetGroup(Me, NamedSetGroupEnum.DefaultGroup)
                    CurrentNamedSetGroup.Name = "Default Group"
                    For Each CurrentAdomdNamedSet In CurrentCubeDef.NamedSets
                        CurrentNamedSet = New NamedSet(CurrentNamedSetGroup)
                        CurrentNamedSet.Name = CurrentAdomdNamedSet.Name
                        ' The caption comes from SET_CAPTION when the provider supplies it,
                        ' otherwise it falls back to the set name.
                        CurrentProperty = CurrentAdomdNamedSet.Properties.Find("SET_CAPTION")
                        If Not CurrentProperty Is Nothing Then
                            CurrentNamedSet.Caption = CurrentProperty.Value.ToString
                        Else
                            CurrentNamedSet.Caption = CurrentNamedSet.Name
                        End If
                        CurrentNamedSet.UniqueName = "[" & CurrentAdomdNamedSet.Name & "]"
                        CurrentNamedSet.SetExpression = CurrentAdomdNamedSet.Expression
                        ' Dimensions and scope are read by position in the property collection
                        ' rather than by name, so they depend on the order the provider returns
                        ' properties in.
                        CurrentNamedSet.SetDimensions = CurrentAdomdNamedSet.Properties.Item(7).Value
                        CurrentNamedSet.SetScope = CurrentAdomdNamedSet.Properties.Item(4).Value

                        ' The display folder is read only for the 2005 server type, and DBNull
                        ' values are skipped so DisplayFolder keeps its previous value.
                        If ServerType = OlapServerType.MSOLAPServer_2005 Then
                            If Not CurrentAdomdNamedSet.Properties Is Nothing Then
                                If CurrentAdomdNamedSet.Properties.Count > 0 Then
                                    Dim CP As Microsoft.AnalysisServices.AdomdClient.Property
                                    For Each CP In CurrentAdomdNamedSet.Properties
                                        If CP.Name = "SET_DISPLAY_FOLDER" Then
                                            If Not IsDBNull(CP.Value) Then
                                                CurrentNamedSet.DisplayFolder = CP.Value
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If

                        CurrentNamedSetGroup.NamedSets.Add(CurrentNamedSet)
                    Next
                    mvarDefaultNamedSetGroups.Add(CurrentNamedSetGroup)
                End If

                ' Returning inside Try still runs Finally before the caller gets the collection.
                Return mvarDefaultNamedSetGroups
            Catch ex As System.Exception
            Finally
                ' Finally guarantees the field is never left Nothing, whichever way the block
                ' exits.
                If mvarDefaultNamedSetGroups Is Nothing Then
                    mvarDefaultNamedSetGroups = New NamedSetGroups(Me)
                End If
            End Try
' Reached by GoTo when the CubeDef path finds nothing, or by falling through after an exception in
' that path.
nemaconn:
            Try
                'Retstrictions: [Catalog Name]; [Schema Name]; [Cube Name]; [Set Name]; [Scope]
                Dim CurrentRestrictions() As String = New String() {Me.Database.Name, Nothing, Name, Nothing, Nothing}
                Dim CurrentNamedSetDataTable As DataTable
                If Me.Database.ActiveConnection Is Nothing Then GoTo izadji
                CurrentNamedSetDataTable = Me.Database.ActiveConnection.GetSchemaDataSet(Microsoft.AnalysisServices.AdomdClient.AdomdSchemaGuid.Sets, CurrentRestrictions).Tables(0)
                If mvarDefaultNamedSetGroups Is Nothing Then
                    mvarDefaultNamedSetGroups = New NamedSetGroups(Me)
                Else
                    ' Starts from an empty collection so the fallback never adds a second default
                    ' group.
                    mvarDefaultNamedSetGroups.Clear()
                End If

                If Not CurrentNamedSetDataTable Is Nothing Then
                    If CurrentNamedSetDataTable.Rows Is Nothing Then GoTo izadji
                    ' An empty rowset leaves the collection empty, so the next read tries both
                    ' stages again.
                    If CurrentNamedSetDataTable.Rows.Count <= 0 Then GoTo izadji
                    CurrentNamedSetGroup = New NamedSetGroup(Me, NamedSetGroupEnum.DefaultGroup)

                    CurrentNamedSetGroup.Name = "Default Group"
                    Dim CurrentNamedSetRow As DataRow
                    For Each CurrentNamedSetRow In CurrentNamedSetDataTable.Rows
                        CurrentNamedSet = New NamedSet(CurrentNamedSetGroup)
                        ' Columns are read by ordinal. Index 3 supplies both Name and the
                        ' bracketed UniqueName, and the caption stays unset on this path.
                        CurrentNamedSet.Name = CurrentNamedSetRow(3)
                        CurrentNamedSet.UniqueName = "[" & CStr(CurrentNamedSetRow(3)) & "]"
                        CurrentNamedSet.SetExpression = CurrentNamedSetRow(6)

                        CurrentNamedSet.SetDimensions = CurrentNamedSetRow(7)
                        CurrentNamedSet.SetScope = CurrentNamedSetRow(4)

                        CurrentNamedSetGroup.NamedSets.Add(CurrentNamedSet)


                    Next
                    mvarDefaultNamedSetGroups.Add(CurrentNamedSetGroup)
                End If


            Catch ex As System.Exception
            Finally
                If mvarDefaultNamedSetGroups Is Nothing Then
                    mvarDefaultNamedSetGroups = New NamedSetGroups(Me)
                End If
            End Try
izadji:
            ' Shared exit for both stages; the collection may be empty but is not Nothing unless a
            ' branch skipped both Finally blocks.
            Return mvarDefaultNamedSetGroups
        End Get
    End Property

    Public ReadOnly Property AdomdCube() As Microsoft.AnalysisServices.AdomdClient.CubeDef
        Get
            Return mvarAdomdCube
        End Get
    End Property

    ''' <summary>
    ''' Looks the dimension up afresh on every call through GetOlapConnection. It requires the
    ''' connection to be Open and this cube to exist on it. Otherwise, or on any exception, it
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property AdomdDimension(ByVal MyDimensionName As String) As Microsoft.AnalysisServices.AdomdClient.Dimension
        Get

            Dim ReturnValue As Microsoft.AnalysisServices.AdomdClient.Dimension = Nothing
            Try

                Dim CurrentOlapConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                Dim CurrentCubeDef As Microsoft.AnalysisServices.AdomdClient.CubeDef

                CurrentOlapConnection = Me.GetOlapConnection
                If CurrentOlapConnection Is Nothing Then
                    Return Nothing
                Else
                    If CurrentOlapConnection.State <> ConnectionState.Open Then
                        Return Nothing
                    End If
                End If

                CurrentCubeDef = CurrentOlapConnection.Cubes(Me.Name)
                If CurrentCubeDef Is Nothing Then Return Nothing
                If CurrentCubeDef.Dimensions Is Nothing Then Return Nothing
                If CurrentCubeDef.Dimensions.Count <= 0 Then Return Nothing

                ReturnValue = CurrentCubeDef.Dimensions.Item(MyDimensionName)

                Return ReturnValue
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Resolves the dimension through AdomdDimension, then the hierarchy by name; any missing link
    ''' or exception gives Nothing.
    ''' </summary>
    Public ReadOnly Property AdomdHeirarchy(ByVal MyDimensionName As String, ByVal MyHierarchyName As String) As Microsoft.AnalysisServices.AdomdClient.Hierarchy
        Get
            Dim ReturnValue As Microsoft.AnalysisServices.AdomdClient.Hierarchy = Nothing
            Dim CurrentDimension As Microsoft.AnalysisServices.AdomdClient.Dimension
            Try
                CurrentDimension = Me.AdomdDimension(MyDimensionName)

                If CurrentDimension Is Nothing Then Return Nothing
                If CurrentDimension.Hierarchies Is Nothing Then Return Nothing
                If CurrentDimension.Hierarchies.Count <= 0 Then Return Nothing

                ReturnValue = CurrentDimension.Hierarchies.Item(MyHierarchyName)

                Return ReturnValue

            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Builds on AdomdHeirarchy, so it inherits the open-connection requirement; a missing level
    ''' name or an exception returns Nothing.
    ''' </summary>
    Public ReadOnly Property AdomdLevel(ByVal MyDimensionName As String, ByVal MyHierarchyName As String, ByVal MyLevelName As String) As Microsoft.AnalysisServices.AdomdClient.Level
        Get
            Dim ReturnValue As Microsoft.AnalysisServices.AdomdClient.Level = Nothing
            Dim CurrentHierarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy
            Try
                CurrentHierarchy = Me.AdomdHeirarchy(MyDimensionName, MyHierarchyName)
                If CurrentHierarchy Is Nothing Then Return Nothing
                If CurrentHierarchy.Levels Is Nothing Then Return Nothing
                If CurrentHierarchy.Levels.Count <= 0 Then Return Nothing

                ReturnValue = CurrentHierarchy.Levels.Item(MyLevelName)

                Return ReturnValue
            Catch ex As Exception

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Resolves the level through the lookup chain, then asks the server for members matching an
    ''' exact name filter. A level reporting zero members returns Nothing before any member query is
    ''' sent.
    ''' </summary>
    Public ReadOnly Property AdomdMember(ByVal MyDimensionName As String, ByVal MyHierarchyName As String, ByVal MyLevelName As String, ByVal MyMemberName As String) As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            Dim ReturnValue As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            Dim CurrentLevel As Microsoft.AnalysisServices.AdomdClient.Level = Nothing
            Dim CurrentMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing

            Try

                CurrentLevel = Me.AdomdLevel(MyDimensionName, MyHierarchyName, MyLevelName)

                If CurrentLevel Is Nothing Then Return Nothing
                If CurrentLevel.MemberCount <= 0 Then Return Nothing

                ' A single Name filter of type Equals, so only a member whose name matches
                ' exactly is returned. "Ja" does not match "January".
                Dim Filter As Microsoft.AnalysisServices.AdomdClient.MemberFilter() = New Microsoft.AnalysisServices.AdomdClient.MemberFilter(0) {}
                Filter(0) = New Microsoft.AnalysisServices.AdomdClient.MemberFilter("Name", MyMemberName)
                Filter(0).FilterType = Microsoft.AnalysisServices.AdomdClient.MemberFilterType.Equals

                Dim CurrentMemberCollection As Microsoft.AnalysisServices.AdomdClient.MemberCollection
                ' Start index 0 and count 1 fetch at most one member, so if two members share the
                ' name "Total", only the first one the server returns comes back.
                CurrentMemberCollection = CurrentLevel.GetMembers(0, 1, Filter)

                If CurrentMemberCollection Is Nothing Then
                    ' Jumps to the shared exit, which falls through to Return Nothing below.
                    GoTo izadji
                ElseIf CurrentMemberCollection.Count <= 0 Then
                    GoTo izadji
                End If

                CurrentMember = CurrentMemberCollection.Item(0)
                ReturnValue = CurrentMember
                Return ReturnValue
izadji:
            Catch ex As Exception

            Finally

            End Try
            Return Nothing

        End Get
    End Property
End Class
