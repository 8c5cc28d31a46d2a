''' <summary>
''' Holds integer codes for OLAP metadata. The *PropertyEnum types number the schema columns of
''' cubes, dimensions, hierarchies, levels, measures, members, named sets and KPIs from 0 in
''' declared order; the other enums name kinds of dimensions, hierarchies, levels, measures, axes,
''' logons and cubes. Many enums add alias names that share an existing value, so casting an integer
''' back and calling ToString may give any name with that value; compare values, not names. Because
''' most values follow declaration order, inserting or reordering a member changes the number of
''' every member after it.
''' </summary>
Public Enum CubePropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    CUBE_TYPE
    CUBE_GUID
    CREATED_ON
    LAST_SCHEMA_UPDATE
    SCHEMA_UPDATED_BY
    LAST_DATA_UPDATE
    DATA_UPDATED_BY
    DESCRIPTION
    IS_DRILLTHROUGH_ENABLED
    IS_LINKABLE
    IS_WRITE_ENABLED
    IS_SQL_ENABLED

    ''' <summary>
    ''' This is still 15, one after IS_SQL_ENABLED; the blank line above does not affect numbering.
    ''' </summary>
    CUBE_CAPTION
    BASE_CUBE_NAME
    CUBE_SOURCE
End Enum

''' <summary>
''' Value 4 is skipped: Other is 3 and Quantitative jumps to 5, after which Accounts is 6 and so on
''' up to Geography at 17.
''' </summary>
Public Enum DimensionTypeEnum
    Unknown
    Time
    Measure
    Other
    Quantitative = 5
    Accounts
    Customers
    Products
    Scenario
    Utility
    Currency
    Rates
    Channel
    Promotion
    Organization
    BillOfMaterials
    Geography
    ' Names the upper parts use for the same values.
    TimeDimension = Time
    MSOLAP_DIM_TIME = Time
    DimMeasures = Measure
    Measures = Measure
    MeasureDimension = Measure
    msmMeasure = Measure
    adDimMeasures = Measure
    MeasuresDimension = Measure
    MD_DIMTYPE_MEASURE = Measure
    Dimension_Measure = Measure
End Enum

Public Enum DimensionPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    DIMENSION_NAME
    DIMENSION_UNIQUE_NAME
    DIMENSION_GUID
    DIMENSION_CAPTION
    DIMENSION_ORDINAL
    DIMENSION_TYPE
    DIMENSION_CARDINALITY
    DEFAULT_HIERARCHY
    DESCRIPTION
    IS_VIRTUAL
    IS_READWRITE
    DIMENSION_UNIQUE_SETTINGS
    DIMENSION_MASTER_UNIQUE_NAME
    DIMENSION_IS_VISIBLE
End Enum

Public Enum HierarchyPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    DIMENSION_UNIQUE_NAME
    HIERARCHY_NAME
    HIERARCHY_UNIQUE_NAME
    HIERARCHY_GUID
    HIERARCHY_CAPTION
    DIMENSION_TYPE
    HIERARCHY_CARDINALITY
    DEFAULT_MEMBER
    ALL_MEMBER
    DESCRIPTION
    ''' <summary>
    ''' Bracketed because Structure is a Visual Basic keyword; its value is 13.
    ''' </summary>
    [STRUCTURE]
    IS_VIRTUAL
    IS_READWRITE
    DIMENSION_UNIQUE_SETTINGS
    DIMENSION_MASTER_UNIQUE_NAME
    DIMENSION_IS_VISIBLE
    HIERARCHY_ORDINAL
    DIMENSION_IS_SHARED
    HIEARARCHY_IS_VISIBLE
    HIERARCHY_ORIGIN
    HIERARCHY_DISPLAY_FOLDER
    INSTANCE_SELECTION
End Enum

''' <summary>
''' Values run from FullyBalanced 0 to Network 3, and both parent-child aliases give 2.
''' </summary>
Public Enum HierarchyStructureEnum
    FullyBalanced
    RaggedBalanced
    UnBalanced
    Network
    ' Names the upper parts use for parent-child hierarchies, which are unbalanced.
    ParentDimensionStructure = UnBalanced
    Parent_Child = UnBalanced
End Enum

''' <summary>
''' Values 1 to 18 are all distinct, and every name after them is an alias of one of those. For
''' example, Normal is 2 and HierarchyOriginCalculationFormula is 14.
''' </summary>
Public Enum HierarchyOriginEnum
    User = 1
    Attribute = 2
    ParentChild = 3
    ' Kinds the upper parts name that had no value here; each gets its own.
    NotSet = 4
    Cohort = 5
    Time = 6
    Standard = 7
    Derived = 8
    FullHierarchy = 9
    UserInvisibleHierarchy = 10
    dimHeirarchyOriginEmployee = 11
    dimHeirarchyOriginAccount = 12
    Origin_DimensionReference = 13
    Origin_DimensionCalculatedMember = 14
    OLAP_VIRTUAL_DIMENSION = 15
    OLAP_SHARED_DIMENSION = 16
    OLAP_LOCAL_DIMENSION = 17
    HierarchyOriginCubeDimension = 18
    ' Names the upper parts use for the same values.
    USER_DEFINED = User
    UserDefined = User
    oltUserDefinedHierarchy = User
    enumMultiLevelHierarchy = User
    enumNaturalHierarchy = User
    Natural = User
    MULTILEVEL_HIERARCHY = User
    adhiOriginUserDefined = User
    adhiOriginUnnatural = User
    User_Hierarchy = User
    UserHierarchy = User
    HierarchyOriginUserDefined = User
    oltAttributeHierarchy = Attribute
    enumAttributeHierarchy = Attribute
    ATTRIBUTE_HIERARCHY = Attribute
    adhiOriginAttribute = Attribute
    AttributeHierarchy = Attribute
    User_Attribute = Attribute
    AttributeOrNamedSet = Attribute
    oltPropertyHierarchy = Attribute
    Parent = User
    Parent_Child = ParentChild
    TimeRelated = Time
    Normal = Attribute
    Origin_StandardDimension = Standard
    dimHeirarchyOriginRegular = Standard
    USER_DERIVED = Derived
    FULLY_EXPANDED_LEVEL_HIERARCHY = FullHierarchy
    HierarchyOriginCalculationFormula = Origin_DimensionCalculatedMember
End Enum

Public Enum LevelPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    DIMENSION_UNIQUE_NAME
    HIERARCHY_UNIQUE_NAME
    LEVEL_NAME
    LEVEL_UNIQUE_NAME
    LEVEL_GUID
    LEVEL_CAPTION
    LEVEL_NUMBER
    LEVEL_CARDINALITY
    LEVEL_TYPE
    DESCRIPTION
    CUSTOM_ROLLUP_SETTINGS
    LEVEL_UNIQUE_SETTINGS
    LEVEL_IS_VISIBLE
    LEVEL_ORDERING_PROPERTY
    LEVEL_DB_TYPE
    LEVEL_MASTER_UNIQUE_NAME
    LEVEL_NAME_SQL_COLUMN_NAME
    LEVEL_KEY_SQL_COLUMN_NAME
    LEVEL_UNIQUE_NAME_SQL_COLUMN_NAME
    LEVEL_ATTRIBUTE_HIERARCHY_NAME
    LEVEL_KEY_CARDINALITY
    LEVEL_ORIGIN
End Enum

''' <summary>
''' Each time-level value carries the Time bit, as in TimeYears 20 = 16 + 4. Non-time values such as
''' Account 4116 and GeographyStateOrProvince 8196 carry it too. TimeHours 772 also contains every
''' bit of TimeDays 516, so compare whole values instead of masking.
''' </summary>
Public Enum LevelTypeEnum
    Regular = 0
    All = 1
    Calculated = 2
    Time = 4
    Reserved_1 = 8
    TimeYears = 20
    TimeHalfYears = 36
    TimeQuarters = 68
    TimeMonths = 132
    TimeWeeks = 260
    TimeDays = 516
    TimeHours = 772
    TimeMinutes = 1028
    TimeSeconds = 2052
    TimeUndefined = 4100
    OrganizationUnit = 4113
    BillOfMaterialsResource = 4114
    Quantitative = 4115
    Account = 4116
    Scenario = 4117
    Utility = 4118
    Customer = 4129
    CustomerGroup = 4130
    CustomerHouseHold = 4131
    Product = 4145
    ProductGroup = 4146
    Person = 4161
    Company = 4162
    CurrencySource = 4177
    CurrencyDestination = 4178
    Channel = 4193
    Representative = 4194
    Promotion = 4209
    GeographyContinent = 8193
    GeographyRegion = 8194
    GeographyCountry = 8195
    GeographyStateOrProvince = 8196
    GeographyCity = 8198
    GeographyPostalCode = 8199
    GeographyPoint = 8200
    ' Names the upper parts use for the same values.
    tlYear = TimeYears
    MDLEVEL_TYPE_TIME_YEARS = TimeYears
    tlQuarter = TimeQuarters
    MDLEVEL_TYPE_TIME_QUARTERS = TimeQuarters
    tlHalfYear = TimeHalfYears
    MDLEVEL_TYPE_TIME_HALF_YEAR = TimeHalfYears
    tlAll = All
    MDLEVEL_TYPE_TIME_WEEKS = TimeWeeks
    MDLEVEL_TYPE_TIME_SECONDS = TimeSeconds
    MDLEVEL_TYPE_TIME_MONTHS = TimeMonths
    MDLEVEL_TYPE_TIME_MINUTES = TimeMinutes
    MDLEVEL_TYPE_TIME_HOURS = TimeHours
    MDLEVEL_TYPE_TIME_DAYS = TimeDays
End Enum

''' <summary>
''' Numbered 0 to 4 in declared order.
''' </summary>
Public Enum LevelHideIf
    HideNever
    HideIfOnlyChildAndBlankName
    HideIfOnlyChildAndParentsName
    HideIfBlankName
    HideIfParentsName
End Enum

''' <summary>
''' These are flags: the combined value 7 is 1 Or 2 Or 4, so (x And ParentIsSelf) &lt;&gt; 0 also
''' holds for it.
''' </summary>
Public Enum LevelRootIf
    ParentIsBlank = 1
    ParentIsMissing = 2
    ParentIsSelf = 4
    ParentIsBlankOrSelfOrMissing = 7
End Enum

''' <summary>
''' The values are Undefined 0, Server 1, UserDefined 2 and IncompatibleMeasureWith 3, and every
''' alias maps to 1 or 2.
''' </summary>
Public Enum MeasureScopeEnum
    Undefined
    Server
    UserDefined
    ' A measure whose related WITH expression must come before the others (ABC analysis MDX).
    IncompatibleMeasureWith
    ' Names the upper parts use for the same scopes: cube measures are the server's, the calculated ones the user's.
    GlobalDefault = Server
    msCube = Server
    RegularMeasure = Server
    MeasureScopeGlobal = Server
    Cube = Server
    BUILT_IN = Server
    msGlobal = Server
    ServerCube = Server
    LocalCube = Server
    Calculation = UserDefined
    MeasureTemplate_QueryMeasure = UserDefined
    Local = UserDefined
    Calculated = UserDefined
    WITH_MEMBER = UserDefined
    NamePlusMDX = UserDefined
    LocalCalculatedMeasure = UserDefined
    CalcMeasure = UserDefined
    Session = UserDefined
    MESURE_SCOPE_MEMORY_ = UserDefined
    CalculatedMember = UserDefined
    CalculatedMeasure = UserDefined
    CPMeasure = UserDefined
    CPDeclaredMeasure = UserDefined
    msCrossPlan = UserDefined
    NamedSet = UserDefined
End Enum

Public Enum MeasureGroupEnum
    ''' <summary>
    ''' DefaultGroup is 0 and UserDefinedGroup is 1; every alias below maps to one of these two.
    ''' </summary>
    [DefaultGroup]
    [UserDefinedGroup]
    ' Names the upper parts use: the cube's own groups are the default, calculated and query groups the user's.
    Measure = DefaultGroup
    Standard = DefaultGroup
    Data = DefaultGroup
    Dimension = DefaultGroup
    MeasureGroupNotSet = DefaultGroup
    CalculatedMeasureGroup = UserDefinedGroup
    mgCalculated = UserDefinedGroup
    VirtualMeasureGroup = UserDefinedGroup
    Query = UserDefinedGroup
End Enum

Public Enum MeasurePropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    MEASURE_NAME
    MEASURE_UNIQUE_NAME
    MEASURE_CAPTION
    MEASURE_GUID
    MEASURE_AGGREGATOR
    DATA_TYPE
    NUMERIC_PRECISION
    NUMERIC_SCALE
    MEASURE_UNITS
    DESCRIPTION
    EXPRESSION
    MEASURE_IS_VISIBLE
    LEVELS_LIST
    MEASURE_NAME_SQL_COLUMN_NAME
    MEASURE_UNQUALIFIED_CAPTION
    MEASURE_GROUP_NAME
    MEASURE_DISPLAY_FOLDER
    DEFAULT_FORMAT_STRING
End Enum

Public Enum MemberPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    DIMENSION_UNIQUE_NAME
    HIERARCHY_UNIQUE_NAME
    LEVEL_UNIQUE_NAME
    LEVEL_NUMBER
    MEMBER_ORDINAL
    MEMBER_NAME
    MEMBER_UNIQUE_NAME
    MEMBER_TYPE
    MEMBER_GUID
    MEMBER_CAPTION
    CHILDREN_CARDINALITY
    PARENT_LEVEL
    PARENT_UNIQUE_NAME
    PARENT_COUNT
    DESCRIPTION
    EXPRESSION
    MEMBER_KEY
    IS_PLACEHOLDERMEMBER
    IS_DATAMEMBER
End Enum

''' <summary>
''' LeafMembersOnly and NonLeafMembersHidden are both 0, so a stored 0 cannot show which of the two
''' was set.
''' </summary>
Public Enum MembersWithDataMode
    LeafMembersOnly = 0
    NonLeafMembersVisible = 1
    NonLeafMembersHidden = 0
End Enum

Public Enum NamedSetPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    SET_NAME
    SCOPE
    DESCRIPTION
    EXPRESSION
    DIMENSIONS
    SET_CAPTION
    SET_DISPLAY_FOLDER
End Enum

Public Enum NamedSetGroupEnum
    [DefaultGroup]
    [UserDefinedGroup]
    ' Name the upper parts use for the same group.
    UserDefined = UserDefinedGroup
End Enum

''' <summary>
''' [Global] is bracketed because Global is a keyword. The values are Undefined 0, Global 1 and
''' Session 2.
''' </summary>
Public Enum NamedSetScopeType
    Undefined
    [Global]
    Session
    ' Names the upper parts use for the same values.
    NamedSetSharedScope = [Global]
    LocalCalculated = Session
    MDXQuery = Session
End Enum

Public Enum AggregationUsage
    Standard = 0
    TopOnly = 1
    DetailsOnly = 2
    Custom = 3
End Enum

''' <summary>
''' Numbering starts at -1, so the first real axis, columns, is 0 and filter is 2.
''' </summary>
Public Enum AxisIndexEnum
    AxisIndexUndefined = -1
    AxisIndexColumn = 0
    AxisIndexRow = 1
    AxisIndexFilter = 2
    ' Names the upper parts use for the same values.
    RowAxisIndex = AxisIndexRow
    PageAxisIndex = AxisIndexFilter
    FilterAxisIndex = AxisIndexFilter
    ' Names the solutions code uses for the same values.
    AXIS0 = AxisIndexColumn
    xAxisEnum = AxisIndexColumn
    FilterAxisEnum = AxisIndexFilter
End Enum

Public Enum KpiPropertyEnum
    CATALOG_NAME
    SCHEMA_NAME
    CUBE_NAME
    MEASURE_GROUP_NAME
    KPI_NAME
    KPI_CAPTION
    KPI_DESCRIPTION
    KPI_DISPLAY_FOLDER
    KPI_VALUE
    KPI_GOAL
    KPI_STATUS
    KPI_TREND
    KPI_STATUS_GRAPHIC
    KPI_TREND_GRAPHIC
    KPI_WEIGHT
    KPI_CURRENT_TIME_MEMBER
    KPI_PARENT_KPI_NAME
    KPI_ANNOTATIONS
End Enum

''' <summary>
''' Default and Integrated are both 0, and Standard follows Integrated as 1.
''' </summary>
Public Enum LogonModeEnum
    [Default] = 0
    Integrated = 0
    Standard
End Enum

''' <summary>
''' Value 2 has no name: Standard is 0, Virtual 1, Memory 3 and Dimension 4.
''' </summary>
Public Enum CubeType
    Standard
    Virtual
    Memory = 3
    Dimension
End Enum
