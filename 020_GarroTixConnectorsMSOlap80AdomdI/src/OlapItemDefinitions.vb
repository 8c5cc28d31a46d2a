Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' BaseObject and BaseCollection are -2 and -1 so that Servers starts at 0. Every later value
''' depends on position, so adding a name anywhere but the end shifts values already in use.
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
End Enum


''' <summary>
''' Undefined is -1, so an unset field of this type reads as Dimension, not Undefined.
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
End Enum

''' <summary>
''' Flags that combine. All is 63, the sum 1 + 2 + 4 + 8 + 16 + 32 of every source.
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
''' Unknown is -1, so Connecting is 0 and is also the value of an unset field of this type.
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


Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As Object)
Public Delegate Sub CollectionClear()

''' <summary>
''' None is -1, so Default is 0 and is also the value of an unset field.
''' </summary>
Public Enum ProtocolFormat
    None = -1
    [Default]
    XML
    Binary
End Enum


Public Enum SearchConditionTypeEnum
    Unlimited
    Equals
    BeginsWith
    EndsWith
    Contains
    Smaller
    SmallerOrEqual
    Greater
    GreaterOrEqual = 7
    First
    Last
End Enum

Public Enum SearchOperatorTypeEnum
    OperatorNone
    OperatorAnd
    OperatorOr
    OperatorAndNot
    OperatorOrNot
End Enum
