''' <summary>
''' The kind of a WITH definition of a query. QWT_UNKNOWN is the value of a definition not yet
''' classified.
''' </summary>
Public Enum QueryWithTypeEnum
    QWT_UNKNOWN
    QWT_MEASURE
    QWT_MEMBER
    QWT_SET
    QWT_CACHE
    QWT_CELL_CALCULATION
    ' A kind the upper parts set that had no value here.
    ViewType = 6
    ' Names the upper parts use for the same values.
    qwtMeasure = QWT_MEASURE
    Measure = QWT_MEASURE
    qwtCalculatedMember = QWT_MEMBER
    CalculatedMember = QWT_MEMBER
    AddingQueryWithMember = QWT_MEMBER
    [Set] = QWT_SET
    NamedSet = QWT_SET
    Cache = QWT_CACHE
    Cell = QWT_CELL_CALCULATION
    qwtCalculationPeriod = QWT_CELL_CALCULATION
End Enum

Public Enum SortModeEnum
    Undefined
    Ascending
    Descending
    ' Sorts on both axes that the upper parts set and had no value here; each gets its own.
    XDESCYASC = 3
    XASCYASC = 4
    ' Names the upper parts use for the same values.
    modeDescending = Descending
    adomdSortDesc = Descending
    Desc = Descending
    SortModeDescending = Descending
    ColumnDesc = Descending
    modeAscending = Ascending
    adomdSortAsc = Ascending
    Asc = Ascending
    SortModeAscending = Ascending
    ColumnAsc = Ascending
    None = Undefined
    NoSort = Undefined
    modeNone = Undefined
    Unsorted = Undefined
    SortModeNone = Undefined
End Enum

''' <summary>
''' How a query result lays out its grid: read from the cell set axes (fast, full), through the
''' table parsers (table), or as a pivot.
''' </summary>
Public Enum DisplayModeEnum
    Undefined = -1
    ' The result table's modes, with the values its files gave them.
    Normal = 0
    Master = 1
    Detailed = 2
    FilterView = 3 'for cube ranges it expands extra columns (the same as in 'Excel' mode), for other ranges HIDES existing behaviour - shows only newly clicked slice and tops
    dmFastMode = 24
    dmFullMode
    dmTableMode
    ' The names QueryResult's Extract...Dimensions read: the query result's hierarchies in the
    ' two modes that build no table parsers, the parsers in the one that builds them (full).
    dmPivot_AxisSet = dmFastMode
    dmPivot_AxisAttributeSet = dmTableMode
    dmPivot_manual = dmFullMode
    dmPivot_ResultSet = 30

    ' Names the files of this part use for the same modes: the first two kinds read the cell
    ' set axes, the last the table parsers.
    SimpleGrid = dmFastMode
    SimpleData = dmFastMode
    OptimizedSimpleData = dmFastMode
    DisplayOptimalData = dmFastMode
    ' Optimal, filtered and full data are the simple, partial and full grids of the result table.
    DisplayFilteredData = dmTableMode
    DisplayModeStandard = dmFastMode
    CubeBrowser = dmFastMode
    MiniGraph = dmFastMode
    Preview = dmFastMode
    FullGrid = dmFullMode
    Full = dmFullMode
    TableFlat = dmFullMode
    DisplayFullData = dmFullMode
    DisplayModePivotTable = dmFullMode
    GridBrowser = dmFullMode
    PreviewAll = dmFullMode
    ' Names the application's analysis views use: the first of each pair reads the grid's cell set
    ' cells (fast mode; Matrix the partial grid's indented rows), the second its QueryTableCell
    ' objects (full mode).
    Personalized = dmFastMode
    DisplayModeNormalized = dmFastMode
    DisplayModeOriginal = dmFastMode
    DisplayModeNoFilters = dmFullMode
    TwoWay = dmFastMode
    Classic = dmFastMode
    Matrix = dmTableMode
    Live = dmFullMode
    PivotTable = dmFastMode
    CrossJoin = dmFullMode
    ' The static range analysis reads the rows of the static table's partial grid (indented,
    ' as Matrix) and simple one (as Classic).
    PropertiesOnColumns = dmTableMode
    PropertiesOnColumnsAndProperties = dmFastMode
    Standart = dmFastMode
    NoTopNII = dmFullMode
    AdomdValues = dmFastMode
    BothAdomdValuesAndGarroTixFormattedValues = dmFastMode
    GarroTixOriginalValues = dmFullMode
    DisplayValues = dmFastMode
    DisplayValuesPercentInRowHierarchy = dmFastMode
    DisplayValuesPercentInColumnHierarchy = dmFastMode
    DisplayPercentValues = dmFullMode
    PartialGrid = dmTableMode
    ' GetDimensionMembers reads the cell set's members for FullCellSet and MiniGraph, and the table
    ' parsers for TableFlat: the partial grid builds no parsers, the full one does.
    FullCellSet = dmTableMode
    ComplexData = dmTableMode
    DisplayModeTable = dmTableMode
    QueryTable = dmTableMode
    Rendering = dmTableMode
    ' How the solutions code shows members in a query's table; its query files store the
    ' member name. A history item's default (Mixed, QueryHistory) is the mode its query had by
    ' default, Dynamic: the result table's partial grid. Its reader reads None and MemberIdMemberCaption
    ' too: the simple and full grids its window is set to (Display > Simple / Full). A designer's
    ' reader (QueryBase) reads Static and Transpose for the same two grids.
    Mixed = Dynamic
    [Static] = DisplayMode_Simple
    Transpose = Full
    Unknown = 11
    None = DisplayMode_Simple
    DISPLAY_TABLE = 13
    TableCellProperty = 14
    MemberIdMemberCaption = Full
    Automatic = 16
    GraphColumns = 17
    NamePlusSize = 18
    Name = 19
    Caption = 20
    ' A static report panel's modes are the result table's partial (its default), simple
    ' and full grids it was saved from.
    DimensionInRows = PartialGrid
    MeasureInRows = SimpleGrid
    GridWithCascadingCaptions = FullGrid
    Unkown = Unknown
    ' Names the result views' files use.
    Table_B = 31
    Table_A
    ' The static report table's simple, partial and full displays are the result table's
    ' grids, whose mode its panels keep.
    PartialMember = PartialGrid
    MembersOnly = SimpleGrid
    FullMember = FullGrid
    Full_FlatDrilled = Table_A + 4
    WaterFall
    Total
    FormatedWithExcelColor
    TwoDimensionalGridPivoted
    DoNotDisplayCellResults
    TableOnly
    Values
    ElementsOnly
    DataInRows
    DataInColumns
    DataInPageColumns
    ' The result table's simple and partial grids, whose header cells hold their members (the
    ' static report panel is copied from them).
    SingleFlat = dmFastMode
    SingleTree = dmTableMode
    eMixedLayout = 51
    eVariableLayout
    eFullLayout
    Standard
    ' The result graph's tooltip reads the grid's cell set cells in the partial and simple
    ' grids, and the QueryTableCell objects of the data array in the full one.
    ModeGridAndGraph = PartialGrid
    ModeNone = SimpleGrid
    ModeGraph = FullGrid
    ' The analyses' and the result's fast readers read the cell set cells of the
    ' partial grid (Fast) and of the simple one (Color).
    Fast = dmTableMode
    Fast_Teoriman = Standard + 5
    FULL_VIEW
    ' The static result's column colours paint the static table's simple and partial
    ' displays, as its row colours (TopLevelRowsLandscape, CompactPivot) do.
    DrillRowsMembersByIndex = SimpleGrid
    DrillRowsMembersUniqueName = PartialGrid
    Datatable = FULL_VIEW + 3
    StripesCross
    StripesCurrentAndHierarchy
    StripesCurrentOnly
    FastQueryResultSet
    CubePlayer1
    FlatTwoDimensional
    Classical
    FullView
    TreeView
    Tabular
    Pivot_Table
    DISPLAY_SIMPLE
    DISPLAY_PARTIAL
    DISPLAY_NORMAL
    MultiQuery
    [Text]
    ChartAndNormal
    DMProgressiv
    ' The static result's row colours paint the static table's simple and partial displays,
    ' whose header cells hold the row hierarchies and their members.
    TopLevelRowsLandscape = SimpleGrid
    CompactPivot = PartialGrid
    ecdsmNONE = DMProgressiv + 3
    ecdsmGrid
    ' The result table's row and column colours paint the full grid (its parser members,
    ' Flattened), the partial and the simple one (their header cells' members, Columns and Classic).
    Flattened = dmFullMode
    Columns = dmTableMode
    DisplayMemberWithParents = ecdsmGrid + 3
    Flattened2D
    DisplayFull
    Display_Topdown
    Display_Bottomup
    Display_columnsTotal
    ' The static result's chart groups are made in its simple, partial and full displays.
    Members = SimpleDisplay
    UniqueNames = PartialDisplay
    MembersAndUniqueNames = FullDisplay
    TotalOnly = Display_columnsTotal + 4
    ' The static result's measure reader reads the simple grid's cells under this name.
    FastOnDemand = dmFastMode
    FastDisplay = TotalOnly + 2
    BasicMultiCube
    PivotGrid
    Designer
    ' The static result's displays of the same three grids.
    SimpleDisplay = SimpleGrid
    PartialDisplay = PartialGrid
    FullDisplay = FullGrid
    RowsAsSets = Designer + 4
    TableAndChart
    Chart
    BrowserControl
    GraphModeTable
    Value
    Current_Level
    ' The subtotal view (QueryTableResult) lays out the result tables' simple and partial grids,
    ' and the full one (its tree in the first column, the row headers from the second).
    ShowHierarchicalMeasureRows = dmFastMode
    ShowAllMeasureRows = dmTableMode
    ShowColumnMeasuresAsDataColumns = Full
    RelationalMode = 120
    NormalMode
    UsingQueryTableParserMemberExcVListChange
    ADMS_FULL
    ADMS_FAST
    ADMS_FASTDIM
    DisplayMode_None = ADMS_FASTDIM + 4
    Color = dmFastMode
    displayUndefined = DisplayMode_None + 5
    displayTABLE
    RelationalTable
    StandardReportView
    ShowAll
    OLAPOnly
    ' The static result's header layouts.
    ClassicModeWithLongCaption
    ClassicModeWithOutCaption
    ModernMode1
    ModernMode2
    ModernMode3
    ' The main window's modes: a line-wise OLAP view, a result with its pivot hidden, and
    ' the two views that show the measures tab: a static table's partial (its default) and simple
    ' grids, whose cells its mini graphs are drawn over.
    ModeLineOLAP
    DoNotShowPivot
    DisplayMeasures = PartialGrid
    DisplayMeasuresMembers = SimpleGrid
    ' The result grid's kinds the application's results window sizes report columns for.
    ResultsGridCubes = DoNotShowPivot + 3
    ResultsGridDimensions
    ResultsGridParameters
    ' The configuration's table layouts (CPConfiguration): the corners the row and column headers take.
    TopLeft_TopRight
    TopLeft_BottomRight
    BottomLeft_TopRight
    BottomLeft_BottomRight
    ' The table settings dialog's modes whose sample style is the displayed one.
    Code
    Calculations
    ' The multidimensional results grid the main window locks, under both names it uses.
    GridMDResults
    DisplayResults = GridMDResults
    ' The dashboard's column-width measure tells a relational table and an Excel view.
    AccessDB
    Excel
    ' A query's default mode is the result table's own default layout, the partial one.
    Dynamic = Table_B
    ' The modes the result tables give their query result are the ones it prepares a grid for.
    Simple = SimpleGrid
    [Partial] = PartialGrid
    ' The result table's three displays under the names its display commands, its display
    ' and its right-click handler use: simple, partial (the default, Dynamic) and full.
    DisplayMode_Simple = Table_A
    PrintMode = Table_A
    DisplayMode_Partial = Table_B
    FastMode = Table_B
    Table_C = Full
    FullMode = Full
    ' The full display lays its grid out as the table (parser) view: a hidden first column, the row
    ' headers from the second.
    Table = Full
End Enum
