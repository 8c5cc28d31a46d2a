' Declares the numeric codes used to tag object kinds, server products, element kinds, connection
' sources and states, storage modes, protocol formats and member search settings. It also declares
' a localization reset interface and two collection change delegates. SearchConditionTypeEnum and
' SearchOperatorTypeEnum are the types MemberSearchCondition stores as its comparison kind and its
' operator. Most enums add alias names that share existing values, and ToString on such a value
' may return any of its names, so code should compare values. Values that follow declaration order
' shift when members are inserted, so add new members at the end or give them explicit numbers.
Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' BaseObject -2 and BaseCollection -1 come first, so Servers gets 0 and the count continues from
''' there. Most kinds appear as a collection followed by its item (Cubes 4, Cube 5), though
''' MemberProperty 20 precedes MemberProperties 21.
''' </summary>
Public Enum ObjectTypeEnum

    BaseObject = -2
    BaseCollection = -1

    Servers
    Server
    Databases
    Database
    Cubes
    Cube
    Measures
    Measure
    NamedSets
    NamedSet
    Actions
    Action
    Dimensions
    Dimension
    Heirarchies
    Hierarchy
    Levels
    Level
    Members
    Member
    MemberProperty
    MemberProperties
    KPIs
    KPI
    MemberCache
    LocalCalculatedMemberDefinitions
    LocalCalculatedMemberDefinition
    LocalCalculatedSetDefinitions
    LocalCalculatedSetDefinition
    Cellset
    Axes
    Axis
    Tuples
    Tuple
    Cells
    Cell
    LevelProperty
    LevelProperties
    Connections
    Connection
    HierarchyGroup
    HierarchyGroups
    KPIGroup
    KPIGroups
    KPIResult
    MemberCaches
    MeasureDisplayFolders
    CPMeasureGroups
    NamedSetGroups

End Enum



''' <summary>
''' The nine named servers run 0 to 8, and the explicit numbers 9 to 30 continue without gaps. Every
''' name after LocalCube is an alias, so a cast integer may print as any of them.
''' </summary>
Public Enum OlapServerType
    MSOLAPServer_2000
    MSOLAPServer_2005
    MSOLAPServer_2008
    MSOLAPServer_2012
    MSOLAPServer_2014
    ORACLE
    MONDRIAN
    ESSBASE
    TM1COGNOS
    ' Servers the upper parts name that had no value here; each gets its own.
    None = 9
    Relational = 10
    ProClarity = 11
    Teradata_GA_LoadIt_Server = 12
    Teradata_EG_Server = 13
    Teradata_ACME_Server = 14
    SAPBW = 15
    PowerPivot = 16
    PerformancePoint_Server = 17
    Olapserver_TypeAPS = 18
    Olapserver_TypeFoundation = 19
    Devart = 20
    Bsp = 21
    SAPHana = 22
    PQSServer = 23
    PALO = 24
    EXCEL_OLAP = 25
    OEBUCube = 26
    BI_Server = 27
    Atoti2008 = 28
    Parallel = 29
    LocalCube = 30
    ' Names the upper parts use for the same servers: the unversioned Analysis Services ones take 2005, the later versions the code tests for.
    Microsoft_SQL_Server_2000_Analysis_Services_DM = MSOLAPServer_2000
    Microsoft_SQL_Server_2000_Analysis_Services = MSOLAPServer_2000
    Microsoft_SQL_Server_2000_Analysis_Service = MSOLAPServer_2000
    MS_SQL_Server_2000_Proclarity_For_XML = MSOLAPServer_2000
    ServerType_SqlServer2000 = MSOLAPServer_2000
    OlapServerType_Server2000 = MSOLAPServer_2000
    OS_SAPPHIRE_ANALYSIS_SERVICES_2000 = MSOLAPServer_2000
    OS_ORION_ANALYSIS_SERVICES_2000 = MSOLAPServer_2000
    OS_CUBESPROXY_ANALYSIS_SERVICES_2000 = MSOLAPServer_2000
    OS_ANALYSIS_SERVICES_2000 = MSOLAPServer_2000
    OLAP_2000_Server = MSOLAPServer_2000
    MSAS2000 = MSOLAPServer_2000
    Msas80W2k = MSOLAPServer_2000
    AnalysisServices2000 = MSOLAPServer_2000
    AnalysisServer_2000 = MSOLAPServer_2000
    Analysis2000 = MSOLAPServer_2000
    SqlServerAnalysisService2003 = MSOLAPServer_2000
    Sql2000OlapServer = MSOLAPServer_2000
    Sql2000 = MSOLAPServer_2000
    SSAS_8_0 = MSOLAPServer_2000
    SSAS2000 = MSOLAPServer_2000
    SQLSERVER_2000 = MSOLAPServer_2000
    OlapTypeAnalysisServices2000 = MSOLAPServer_2000
    Olap2000 = MSOLAPServer_2000
    OLAP_UNSELECTED2000 = MSOLAPServer_2000
    MSOLAP80 = MSOLAPServer_2000
    Microsoft_SQL_Server_OLAP_Services = MSOLAPServer_2000
    Analisis_Services_2000 = MSOLAPServer_2000
    ServerType_SqlServer2005 = MSOLAPServer_2005
    Microsoft_SQL_Server_2005_Analysis_Services_DM = MSOLAPServer_2005
    AnalysisServices2005 = MSOLAPServer_2005
    Analysis2005 = MSOLAPServer_2005
    OlapServerType_Server2005 = MSOLAPServer_2005
    SqlServerAnalysisService2005 = MSOLAPServer_2005
    Sql2005 = MSOLAPServer_2005
    Mssql2005 = MSOLAPServer_2005
    MSOLAP90 = MSOLAPServer_2005
    MSAS2005 = MSOLAPServer_2005
    AnalysisServer_2005 = MSOLAPServer_2005
    Yukon = MSOLAPServer_2005
    SSAS2005 = MSOLAPServer_2005
    SQLSERVER_2005 = MSOLAPServer_2005
    OlapTypeAnalysisServices2005 = MSOLAPServer_2005
    OlapServerType_SQL_2005 = MSOLAPServer_2005
    ServerType2005 = MSOLAPServer_2005
    OLAP_90 = MSOLAPServer_2005
    AS2K5 = MSOLAPServer_2005
    Microsoft_SQL_Server_Analysis_Service = MSOLAPServer_2005
    ServerType_MicrosoftAnalysisServices = MSOLAPServer_2005
    stOlapServer = MSOLAPServer_2005
    Xmla = MSOLAPServer_2005
    SSAS = MSOLAPServer_2005
    fcSsasOlapServer = MSOLAPServer_2005
    Msolap = MSOLAPServer_2005
    MSAS = MSOLAPServer_2005
    oltAnalysisServices = MSOLAPServer_2005
    SQLServer = MSOLAPServer_2005
    SQLAnalysisServices = MSOLAPServer_2005
    OlapTypeServer = MSOLAPServer_2005
    Microsoft = MSOLAPServer_2005
    MSOLAP_Server = MSOLAPServer_2005
    CPAdomdServerXmla = MSOLAPServer_2005
    CPAdomdServerLocal = MSOLAPServer_2005
    CPAdomdServerHttp = MSOLAPServer_2005
    CPAdomdServer = MSOLAPServer_2005
    AnalysisServices = MSOLAPServer_2005
    Analysis = MSOLAPServer_2005
    esType_AnalysisServices = MSOLAPServer_2005
    olapServerTypeAnalysisServices = MSOLAPServer_2005
    adXmla = MSOLAPServer_2005
    SsasAmo = MSOLAPServer_2005
    SQLServerAnalysisServer = MSOLAPServer_2005
    SQLAS = MSOLAPServer_2005
    OlapSqlServer = MSOLAPServer_2005
    MultidimensionalServer = MSOLAPServer_2005
    MicrosoftAnalysisServices = MSOLAPServer_2005
    AdomdNet = MSOLAPServer_2005
    AdomdClientServiceLocal = MSOLAPServer_2005
    AdomdClientServiceHTTP = MSOLAPServer_2005
    AdomdClientService = MSOLAPServer_2005
    AnalysisServer = MSOLAPServer_2005
    Native = MSOLAPServer_2005
    MsmdPmd = MSOLAPServer_2005
    MsmdPmdHm = MSOLAPServer_2005
    Olapserver_TypeSSASMiningModel = MSOLAPServer_2005
    Olapserver_TypeSSASCube = MSOLAPServer_2005
    ServerType_SqlServer2008 = MSOLAPServer_2008
    ServerType_MicrosoftAnalysisServices2008 = MSOLAPServer_2008
    MSOLAP100 = MSOLAPServer_2008
    AnalysisServer_2008r2 = MSOLAPServer_2008
    AnalysisServer_2008 = MSOLAPServer_2008
    SqlServerAnalysisService2008 = MSOLAPServer_2008
    MicrosoftSQL2008SSAS = MSOLAPServer_2008
    OlapTypeAnalysisServices2008 = MSOLAPServer_2008
    OlapServerType_SQL_2008R2 = MSOLAPServer_2008
    OlapServerType_SQL_2008 = MSOLAPServer_2008
    AnalysisService2008 = MSOLAPServer_2008
    SQLServer_2012 = MSOLAPServer_2012
    MSOLAP110 = MSOLAPServer_2012
    OlapServerType_SQL_2012 = MSOLAPServer_2012
    SSAS_Tabular = MSOLAPServer_2012
    MSOLAP120 = MSOLAPServer_2014
    OlapServerType_SQL_2014 = MSOLAPServer_2014
    Oracle_Server = ORACLE
    OracleOLAP = ORACLE
    cpOlapMondrian = MONDRIAN
    Hyperion = ESSBASE
    HyperionEssbase = ESSBASE
    Essbase_Olap = ESSBASE
    Essbase21 = ESSBASE
    ESSBASE_SERVER_9 = ESSBASE
    ESSBASE_SERVER = ESSBASE
    ESSBASE_PROVIDER = ESSBASE
    ESSBASE71 = ESSBASE
    ESSBASE7 = ESSBASE
    TM1 = TM1COGNOS
    Cognos = TM1COGNOS
    RelationalOLAP = Relational
    ASRelationOlap = Relational
    SapBW_Server = SAPBW
    SapBwServer = SAPBW
    Olapserver_TypeSAPBW31 = SAPBW
    GeminiType = PowerPivot
    SapHanaServer = SAPHana
    OlapTypeExcelService = EXCEL_OLAP
End Enum


''' <summary>
''' Undefined is -1, so Dimension is 0 and MeasureGroup is 9. Members is an alias of Member, which
''' is 4.
''' </summary>
Public Enum OlapType
    Undefined = -1
    Dimension
    Hierarchy
    Level
    Measure
    Member
    ChildMember
    CalculatedMember
    NamedSet
    MemberProperty
    MeasureGroup
    ' Name the upper parts use for the same kind.
    Members = Member
End Enum

''' <summary>
''' These are bit flags. All is 63, the sum of the six values from 1 to 32, while ConnectionString
''' is 64 and lies outside it, so (All And ConnectionString) is 0.
''' </summary>
Public Enum OlapOriginTypeEnum
    None = 0
    RegisteredServers = 1
    RegisteredCubeFiles = 2
    NetworkServers = 4
    NetworkCubeFiles = 8
    RepositoryServers = 16
    RepositoryCubeFiles = 32
    All = 63
    ' Name the upper parts use for a server connection.
    MultiDimensionOnlineAnalyticsProcessor = RegisteredServers
    ' An origin given by a plain connection string (queries built in a designer).
    ConnectionString = 64
End Enum

Public Enum ActionPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    ACTION_NAME
    ACTION_TYPE
    COORDINATE
    COORDINATE_TYPE
    ACTION_CAPTION
    DESCRIPTION
    CONTENT
    APPLICATION
    INVOCATION
End Enum

''' <summary>
''' Unknown is -1, then Connecting 0 through DisconnectionFailed 6.
''' </summary>
Public Enum ConnectionEnum
    Unknown = -1
    Connecting
    Connected
    Disconnected
    ConnectionFailed
    ConnectionBroken
    ObjectDisposed
    DisconnectionFailed

End Enum

''' <summary>
''' AggsMolapIndex takes 0 as the first member, and MolapIndex is also set to 0, so the two names
''' share that value.
''' </summary>
Public Enum StorageMode
    AggsMolapIndex
    MolapIndex = 0
    HybridIndex = 1
    AggsRolap = 3
    Rolap = 15
End Enum

Public Enum DSOActivationEnum
    None
    OnObjectCreation
    InAnotherThread
End Enum

Public Interface ILocalization
    Sub ResetLocalization()
End Interface


''' <summary>
''' CollectionChange takes an index and the affected object, while CollectionClear takes nothing.
''' </summary>
Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As Object)
Public Delegate Sub CollectionClear()

''' <summary>
''' None is -1, so Default is 0, XML 1 and Binary 2.
''' </summary>
Public Enum ProtocolFormat
    None = -1
    [Default]
    XML
    Binary
End Enum


Public Enum SearchConditionTypeEnum
    ''' <summary>
    ''' Unlimited 0 through Greater 7 follow declared order. After GreaterOrEqual's 11, First resets
    ''' the count to 8 and Last takes 9, so sorting by value does not match declared order.
    ''' </summary>
    Unlimited
    Equals
    BeginsWith
    EndsWith
    Contains
    Smaller
    SmallerOrEqual
    Greater
    ' A value of its own (10 is MemberKeyClass), so the searches write ">=" for it.
    GreaterOrEqual = 11
    First = 8
    Last
    ' A search by the member's key, which had no value here.
    MemberKeyClass = 10
    ' Names the upper parts use for the same values.
    ExactMatchingByMemberName = Equals
    ''' <summary>
    ''' HasAnyCharacter is 4, the same as Contains.
    ''' </summary>
    HasAnyCharacter = Contains
End Enum

''' <summary>
''' MemberSearchCondition stores one of these as OperatorType, which only its constructors set. The
''' values are None 0, And 1, Or 2, AndNot 3 and OrNot 4.
''' </summary>
Public Enum SearchOperatorTypeEnum
    OperatorNone
    OperatorAnd
    OperatorOr
    OperatorAndNot
    OperatorOrNot
    ' Names the upper parts use: the first condition takes no connector.
    [Is] = OperatorNone
    Equal = OperatorNone
    [And] = OperatorAnd
End Enum
