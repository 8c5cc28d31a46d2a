#Region " Enums "

''' <summary>
''' Values follow declaration order, so inserting a member renumbers every member after it.
''' </summary>
Public Enum ABCAnalysisProperty

    Analysing
    Executing
    Displaying
    Preparing

    Analysed
    Executed
    Displayed
    Prepared

    NoResults
    ShowSegments
    ShowGraph2DSegments
    ShowGraph2DPareto
    ErrorOccured
    PrintPicture

    ConnectABC
    ConnectABCExpected
    ConnectABCFound
    ConnectABCAsDashboard
    ConnectABCExpectedAsDashboard
    ConnectABCFoundAsDashboard

    ' The steps, switches and commands the control and the result window report.
    ReloadingDataCollection
    DoneReloadingDataCollection
    PreparingExecution
    DoneExecutingPreparation
    ErrorPreparingExecution
    ExecutingAbcAnalysis
    DoneExecutingAbcAnalysis
    ErrorExecuteAbcAnalysis
    SwitchToResultTableWindow
    SwitchToParetoChart
    SwitchToSegmentsChart
    SwitchToPrint
    SwitchToABCAnalysisControl
    SwitchToABCExpectedControl
    SwitchToABCFoundControl
    SwitchToABCAnalysisDashboard
    SwitchToABCExpectedDashboard
    SwitchToABCFoundDashboard
    OnAttachCube
    OnImportCube
    OnChangeChartFont
    OnToggleChartFont
    OnMoveDown
    OnMoveLeft
    OnSliceColumns
    OnSliceReset
    OnSliceRows
    OnViewBarChart
    OnViewLineChart
    DisplayedChart
    ' The names the result window handles the control's switches under.
    OnViewAsTable = SwitchToResultTableWindow
    OnPrint = SwitchToPrint
    OnConnecteABC = SwitchToABCAnalysisControl
    OnConnecteABCExpected = SwitchToABCExpectedControl
    OnConnecteABCFound = SwitchToABCFoundControl
    OnConnectABCAsDashboard = SwitchToABCAnalysisDashboard
    OnConnectABCExpectedAsDashboard = SwitchToABCExpectedDashboard
    OnConnectABCFoundAsDashboard = SwitchToABCFoundDashboard
    ' The tree's data array reloaded for a drilled node: the result window redraws its tables and charts.
    OnMoveChart = DoneReloadingDataCollection
    ' The names the designer window handles the same steps and switches under.
    Calculated = DoneExecutingAbcAnalysis
    Pareto2D = SwitchToParetoChart
    Segments2D = SwitchToSegmentsChart
    DisplayingData = Displaying
    DisplayedData = Displayed

End Enum

''' <summary>
''' ABCSegment_None takes 0, so segments A to F are 1 to 6.
''' </summary>
Public Enum ABCSegmentTypeEnum

    ABCSegment_None
    ABCSegment_A
    ABCSegment_B
    ABCSegment_C
    ABCSegment_D
    ABCSegment_E
    ABCSegment_F
    ' The names the result tables, charts and cells test for the same segments; a cell's segment
    ' stays Unknown (None) until the analysis assigns it.
    None = ABCSegment_None
    Unknown = ABCSegment_None
    A = ABCSegment_A
    SegmentA = ABCSegment_A
    AType = ABCSegment_A
    atypeA = ABCSegment_A
    ABCSegmentType_A = ABCSegment_A
    SegmentTypeA = ABCSegment_A
    Type_A = ABCSegment_A
    B = ABCSegment_B
    SegmentB = ABCSegment_B
    BType = ABCSegment_B
    atypeB = ABCSegment_B
    ABCSegmentType_B = ABCSegment_B
    SegmentTypeB = ABCSegment_B
    Type_B = ABCSegment_B
    C = ABCSegment_C
    SegmentC = ABCSegment_C
    [CType] = ABCSegment_C
    atypeC = ABCSegment_C
    ABCSegmentType_C = ABCSegment_C
    SegmentTypeC = ABCSegment_C
    Type_C = ABCSegment_C
    D = ABCSegment_D
    SegmentD = ABCSegment_D
    DType = ABCSegment_D
    atypeD = ABCSegment_D
    ABCSegmentType_D = ABCSegment_D
    SegmentTypeD = ABCSegment_D
    Type_D = ABCSegment_D
    E = ABCSegment_E
    SegmentE = ABCSegment_E
    EType = ABCSegment_E
    atypeE = ABCSegment_E
    ABCSegmentType_E = ABCSegment_E
    SegmentTypeE = ABCSegment_E
    Type_E = ABCSegment_E
    F = ABCSegment_F
    SegmentF = ABCSegment_F
    FType = ABCSegment_F
    atypeF = ABCSegment_F
    ABCSegmentType_F = ABCSegment_F
    SegmentTypeF = ABCSegment_F
    Type_F = ABCSegment_F

End Enum

''' <summary>
''' The explicit values keep member, measure and filter numbers fixed if entries are reordered;
''' Undefined sits outside them at -1.
''' </summary>
Public Enum DataTypeEnum
    Undefined = -1
    MemberData = 0
    MeasureData = 1
    FilterData = 2
    ' The names the data source tests for the same lists; BIAStatic marks a list that takes no
    ' drops.
    Dimension = MemberData
    Measure = MeasureData
    Filter = FilterData
    BIAStatic = 3
End Enum

Public Enum NodeTypeEnum

    None
    Header
    Root
    Parent
    Data
    Summary
    ' The other node kinds the control and the node styles test.
    Separator
    Member
    Heirarchy
    DrilldownLevel
    InterLevelMember
    IntraLevelMember
    GrandTotalMember
    TotalMember
End Enum

Public Enum NodeSizeEnum

    Small
    Medium
    Large

End Enum

Public Enum ObjectTypeEnum

    ABCAnalysis_BaseObject
    ABCAnalysis_BaseCollectionSObject
    ABCAnalysis_Client
    ABCAnalysis_Group
    ABCAnalysis_Groups
    ABCAnalysis_Parameters
    ABCAnalysis_Parameter
    ABCAnalysis_Members
    ABCAnalysis_Member
    ABCAnalysis_Measures
    ABCAnalysis_Measure
    ABCAnalysis_FilterMembers
    ABCAnalysis_FilterMember
    ABCAnalysis_DescendantLevels
    ABCAnalysis_DescendantLevel

End Enum

Public Enum SelectionEnum

    None
    Member
    Level

End Enum

Public Enum ImagePosition
    Left
    Top
    Right
    Bottom
    Up = Top
    Down = Bottom
End Enum

Public Enum LevelTypeEnum

    None
    Root
    Header
    Data

End Enum

''' <summary>
''' Within this namespace an unqualified LinearGradientMode means this enum, not the
''' System.Drawing one.
''' </summary>
Public Enum LinearGradientMode
    Horizontal
    Vertical
    ForwardDiagonal
    BackwardDiagonal
    None
End Enum


''' <summary>
''' Values run 0 to 3, and each step adds one segment letter: Simulation_ABC has three segments,
''' Simulation_ABCDEF six.
''' </summary>
Public Enum SimulationType
    Simulation_ABC
    Simulation_ABCD
    Simulation_ABCDE
    Simulation_ABCDEF
    ' The short names the tables test.
    ABC = Simulation_ABC
    ABCD = Simulation_ABCD
    ABCDE = Simulation_ABCDE
    ABCDEF = Simulation_ABCDEF
    ' The names the simulation panel, tables and charts test: each group has three to six
    ' segments in turn (SimulationA sizes A and B and leaves C the rest; NormaLity colours A to C,
    ' Pareto_Light A to D, Pareto_Medium A to E, Pareto_Heavy A to F).
    A_B_C = Simulation_ABC
    by3 = Simulation_ABC
    TwoClasses_ABC = Simulation_ABC
    SimulationA = Simulation_ABC
    NormaLity = Simulation_ABC
    A_B_C_D = Simulation_ABCD
    by4 = Simulation_ABCD
    FourClasses_ABCD = Simulation_ABCD
    SimulationAB = Simulation_ABCD
    Pareto_Light = Simulation_ABCD
    A_B_C_D_E = Simulation_ABCDE
    by5 = Simulation_ABCDE
    FiveClasses_ABCDE = Simulation_ABCDE
    SimulationABC = Simulation_ABCDE
    Pareto_Medium = Simulation_ABCDE
    A_B_C_D_E_F = Simulation_ABCDEF
    by6 = Simulation_ABCDEF
    SixClasses_ABCDEF = Simulation_ABCDEF
    SimulationABCD = Simulation_ABCDEF
    Pareto_Heavy = Simulation_ABCDEF
    ' The names the ABC view's run tests: one to four sized segments, the last the rest.
    OneA = Simulation_ABC
    TwoAB = Simulation_ABCD
    TwoABC = Simulation_ABCDE
    TwoABCD = Simulation_ABCDEF
End Enum

#End Region

#Region " Delegates "

Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyValue As Object)
Public Delegate Sub CollectionClear()

Public Delegate Sub LevelCollectionChange(ByVal MyIndex As Integer, ByVal MyValue As ABCAnalysisLevel)
Public Delegate Sub LevelCollectionClear()

Public Delegate Sub NodeCollectionChange(ByVal MyIndex As Integer, ByVal MyValue As ABCAnalysisNode)
Public Delegate Sub NodeCollectionClear()

Public Delegate Sub ScrollPositionChangedEventHandler(ByVal sender As Object, ByVal e As ScrollPositionChangedEventArgs)

#End Region

''' <summary>
''' The columns of the ABC result tables: the subtotal column first, then segment, caption,
''' value and percentage at 1 to 4.
''' </summary>
Public Enum ABCSubtotalTypeEnum
    ABCSubTotal
    ABCSegment
    ABCCaption
    ABCValue
    ABCPercentage
End Enum
