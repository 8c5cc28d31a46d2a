''' <summary>
''' Gives each kind of drill, navigation or query-history step an Integer code, plus many other
''' names for the same codes. The first block counts up from DrillDownCell at 0 to PivotIsolate at
''' 44. The second block runs from 45 to px_Calculation at 155. The alias block at the end adds no
''' new codes, only extra names bound to existing members, and UnKnown at -1 means no drill.
''' </summary>
Public Enum InternalDrillTypeEnum
    ''' <summary>
    ''' UnKnown is -1, so the default value 0 is DrillDownCell.
    ''' </summary>
    UnKnown = -1
    ''' <summary>
    ''' Its 0 is given explicitly, so it stays 0 even if a member is added before it; without the
    ''' explicit value it would be 0 only because it follows -1.
    ''' </summary>
    DrillDownCell = 0
    ''' <summary>
    ''' Members after DrillDownCell count up implicitly from 1. Inserting one shifts every value
    ''' after it.
    ''' </summary>
    DrillDownSet
    ''' <summary>
    ''' Codes here come from position alone: DrillDownSet is 1 and this member is 2, so each
    ''' member's code is its place after DrillDownCell, for example ChangeAxis is 24.
    ''' </summary>
    DrillDownSetMore
    DrillDownLevel
    DrillDownLevelMore
    DrillDownLevelExtended
    DrillDownLevelExtendedMore
    DrillDownMember
    DrillDownMemberMore
    DrillDownMemberExtended
    DrillDownMemberExtendedMore
    DrillUpCell
    DrillUpLevel
    DrillUpLevelMore
    DrillUpMember
    DrillUpMemberMore
    DrillUpSet
    DrillUpSetMore
    FilterMember
    FilterFastMember
    FilterMemberMore
    IsolateMember
    IsolateFastMember
    IsolateMemberMore
    ChangeAxis
    Refresh
    AddRemoveMembers
    AddLevel
    AddDimension
    PasteSpecial
    ''' <summary>
    ''' This member is 30 and ExceptionAki below is 33; both are plain enum codes, not error types.
    ''' </summary>
    Exception
    EmptyCellSet
    SameAsParent
    ExceptionAki
    PushToFilter
    ReplaceDimensionAndPushToFilter
    GoFirst
    GoLast
    GoNext
    GoPrevious
    PivotDrillDown
    PivotDrillUp
    PivotDrillLevel
    PivotRemove
    ''' <summary>
    ''' PivotIsolate is 44, so AddFilter, the first member of the next block, gets 45.
    ''' </summary>
    PivotIsolate
    ''' <summary>
    ''' Further operations recorded in a query's history; they follow the members above so no
    ''' earlier value moves.
    ''' </summary>
    AddFilter
    ''' <summary>
    ''' This member is 46, and every code from here to px_Calculation comes from position alone.
    ''' Sorting, removing or inserting a name renumbers every member below it; for example,
    ''' OlapTableSumRight is 124 only while it stays where it is.
    ''' </summary>
    Add_Calculated_Measure
    AllMeasuresCPTable
    Base
    CalculatedMeasure
    CalculationMethod
    CellProperties
    ChartMdxOnAverage
    ClearSumAndAverage
    ClipBoard_DataMember
    CustomFunction
    DDLEVELBS_Behavior
    DDLEVELWS_Behavior
    DDMember
    DD_CELL
    DD_TABLE_MORE
    DD_WORST_DESCENDANT_RV_Behavior
    DifferentialComparison
    DoGainLostMemberAnalysis
    DoParent
    DoReRunFromParent
    DoTableChooseColumns
    DoTableChooseRows
    DoTopFlopMemberAnalysis
    DrillAddRemoveMeasures
    DrillDownLevelOptions
    DrillDownMemberOptions
    DrillDownMoreOptions
    DrillDownMulti
    DrillDownSetOptions
    DrillDownUpSet
    DrillDown_NextLevel
    DrillQueryAddMeasure
    DrillUpMemberOptions
    DrillUpSetMoreOps
    DrillUpSetOptions
    DrillUpTableMember
    Element_Property
    Enumerate
    Exclude
    ExecuteFunction
    Expand
    Filter
    FilterMemberOptions
    FilterParent
    Filter_More
    FilteredComboSearchRequest
    FreeType
    INTERNAL_QUERY
    InstantSearch
    InternalDrillCustomMeasureLeftNonEmptyRight
    InternalDrillDownLevelDefaultMeasure
    InternalDrillDownLevelSpecificMeasures
    InternalDrillDownMemberDefaultMeasure
    InternalDrillDownMemberSpecificMeasures
    InternalDrillFilterRemoveMember
    InternalDrillIsolateRemoveMember
    InternalDrillTypeMeasureSumAllCalculation
    InternalDrillUpLevelDefaultMeasure
    InternalDrillUpLevelSpecificMeasures
    InternalDrillUpMemberDefaultMeasure
    InternalDrillUpMemberSpecificMeasures
    InternalDrill_Average
    InternalQueryMeasureAddDiffFromSetPerc
    Isolate
    IsolateCell
    IsolateMemberOptions
    IsolateMembers
    IsolateParent
    Isolates
    LevelExtendedNextHistory
    LevelExtendedPrecedingHistory
    MeasureAverage
    MeasureDifferenceCalculations
    MeasureLevelPercentInSeries
    MeasureRankCalculations
    MoveToAxis
    NewQueryResultOrExceptions
    NonEmpty
    OlapTableSumRight
    Order
    OrganizeMembers
    PIVOT_TABLE
    PctOfParent
    PivotCalculateMeasure
    RemoveFilter
    RemoveMember
    RemoveMemberProperty
    ReplaceDimension
    ReplaceFilter
    RexecuteBase
    SUMATION_EMBDD
    ShowSpecificMeasure
    SimpleDrillIsolateCommand
    SumBottomCalculation
    TableOperations_Calculations
    TransformMove
    UserReport
    alaCPIsolateAnalysisMember
    cpBestWorst
    cpDescendantBest
    cpIsolateWorstSubset
    drttosPercentInSet
    eMoveDimension
    eOrganizeMembers
    idQueryInternal
    idtFlushDown
    idtMeasurePercentInSeriesCalculation
    idtRowFunction
    ildtPaste
    ''' <summary>
    ''' This is 155, the highest code in the enum.
    ''' </summary>
    px_Calculation
    ''' <summary>
    ''' Other names the callers use for the drills above.
    ''' </summary>
    AddRemoveMember = AddRemoveMembers
    ''' <summary>
    ''' Each alias is bound to its target's name, so it keeps the target's code if the target is
    ''' renumbered. Two names share one value, so equality and Select Case cannot tell them apart.
    ''' ToString on such a value returns one of the names with no guaranteed choice, while
    ''' Enum.Parse accepts either name.
    ''' </summary>
    DrillDownOnCell = DrillDownCell
    DrillUpOnCell = DrillUpCell
    DrillUp_Cell = DrillUpCell
    DrillUp_Set = DrillUpSet
    FilterByFastMember = FilterFastMember
    FilterMemberFast = FilterFastMember
    IdtAddDimension = AddDimension
    IdtAddRemoveMembers = AddRemoveMembers
    InternalDrillDownCell = DrillDownCell
    InternalDrillDownLevel = DrillDownLevel
    InternalDrillDownLevelMoreOptions = DrillDownLevelMore
    InternalDrillDownMember = DrillDownMember
    InternalDrillDownMemberMoreOptions = DrillDownMemberMore
    InternalDrillDownSet = DrillDownSet
    InternalDrillDownSetMoreOptions = DrillDownSetMore
    InternalDrillFilterFastMember = FilterFastMember
    InternalDrillFilterMember = FilterMember
    InternalDrillFilterPushDimension = PushToFilter
    InternalDrillIsolateFastMember = IsolateFastMember
    InternalDrillIsolateMember = IsolateMember
    InternalDrillNone = UnKnown
    InternalDrillUpCell = DrillUpCell
    InternalDrillUpLevel = DrillUpLevel
    InternalDrillUpLevelMoreOptions = DrillUpLevelMore
    InternalDrillUpMember = DrillUpMember
    InternalDrillUpMemberMoreOptions = DrillUpMemberMore
    InternalDrillUpSet = DrillUpSet
    InternalDrillUpSetMoreOptions = DrillUpSetMore
    InternalIsolateMember = IsolateMember
    IsolateByFastMember = IsolateFastMember
    ''' <summary>
    ''' None, Undefined, InternalDrillNone and INTERNAL_DRILL_NONE all equal UnKnown, which is -1.
    ''' </summary>
    None = UnKnown
    Undefined = UnKnown
    idtDrillUpMemberMore = DrillUpMemberMore
    idtGoToBeginning = GoFirst
    idtGoToEnd = GoLast
    idtGoToNext = GoNext
    idtGoToPrevious = GoPrevious
    ''' <summary>
    ''' ReplaceResults is 36 like GoFirst. DownLastHistory below is 39 like GoPrevious, and
    ''' RollupLastHistory is 37 like GoLast.
    ''' </summary>
    ReplaceResults = GoFirst
    DownLastHistory = GoPrevious
    RollupLastHistory = GoLast
    INTERNAL_DRILL_NONE = UnKnown
    INTERNAL_DRILL_MOVE_FIRST = GoFirst
    INTERNAL_DRILL_MOVE_LAST = GoLast
    INTERNAL_DRILL_MOVE_NEXT = GoNext
    ''' <summary>
    ''' A member added after this line without a value would count on from GoPrevious, take 40 and
    ''' collide with PivotDrillDown.
    ''' </summary>
    INTERNAL_DRILL_MOVE_PREVIOUS = GoPrevious
End Enum
