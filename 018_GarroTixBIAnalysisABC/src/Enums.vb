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
    OnMoveChart
    OnMoveDown
    OnMoveLeft
    OnSliceColumns
    OnSliceReset
    OnSliceRows
    OnViewBarChart
    OnViewLineChart
    ' The names the result window handles the control's switches under.
    OnViewAsTable = SwitchToResultTableWindow
    OnPrint = SwitchToPrint
    OnConnecteABC = SwitchToABCAnalysisControl
    OnConnecteABCExpected = SwitchToABCExpectedControl
    OnConnecteABCFound = SwitchToABCFoundControl
    OnConnectABCAsDashboard = SwitchToABCAnalysisDashboard
    OnConnectABCExpectedAsDashboard = SwitchToABCExpectedDashboard
    OnConnectABCFoundAsDashboard = SwitchToABCFoundDashboard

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
