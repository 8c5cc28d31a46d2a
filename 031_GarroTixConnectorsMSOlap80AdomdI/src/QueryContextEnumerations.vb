Namespace Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' How a query's table results are laid out. The query files store the member name, and the
    ''' readers map each name back to its member.
    ''' </summary>
    Public Enum GridResultsModeEnum
        ' The result views' query kinds: their values are kept as the result views number them.
        LabelQuery = 0
        TableQuery = 1
        TrendingQuery = 2
        CorrelationQuery = 3
        KpiQuery = 4
        DecompositionQuery = 5
        HistogramQuery = 6
        ''' <summary>
        ''' ParetoQuery is 14, out of declaration order, and Generic is 16. Values are compared
        ''' directly, so never renumber them by position.
        ''' </summary>
        ParetoQuery = 14
        PieGraph = 7
        VerticalBars = 8
        HorizontalBars = 9
        ' Use this enumeration for SELECT statement transformation
        Generic = 16
        ' A new result's mode (a query's default) is the plain view, normal.
        ModeFlat = 1
        ModeMDXFlat = Generic + 2
        ModeMDXGrid
        ModeHierarchical
        ModeTree
        ModeProfile
        ModeProfileGrid
        ModeTable
        ModeSummary
        ModeCubePlayerText
        ModeCubePlayerPivot
        ModeGridOld
        ModeGrid
        ModeFlatOld
        ModeFlatOldWithLevels
        ModeTreeOld
        ModeXML
        ModeXMLOutput
        ModeMiniGraphText
        PIVOT_GRID
        RealValue
        Cells
        GridMeasureSelectedOnRightAndBottom
        GridMeasureSelectedOnBottom
        GridMeasureSelectedOnRight
        DesignMeasureAllSetOnBottom
        DesignMeasureAllSetOnRight
        GridOneExceptionMeasureAllSetSelectionOnBottom
        GridOneExceptionMeasureAllSetSelectionOnRight
        GridExceptionMeasureAllSetOnBottom
        GridExceptionMeasureAllSetOnRight
        GridMeasuresOnColumns
        ' A history item's default (ResultsMatrix) is the mode its query had by default, ModeFlat.
        ResultsMatrix = ModeFlat
        ResultsOnlyMatrixWithTotals = GridMeasuresOnColumns + 2
        ResultsFilteringQuery
        ResultsDrillDown
        ResultsFlattened
        ResultsRowName
        ResultsGridAxisMatrix
        ResultsGridMeasureCaption
        ResultsGridMeasureNameCaption
        ResultsGridMeasureMinMaxCaption
        ResultsGridMeasureStatistic
        Classic
        Pivot
        PivotWithTotals
        MultiHeader
        MultiHeaderNew
        FlexiGrid
        TranspondedFlexiGrid
        FlexiGrid_MonthHeader
        FlexiGridExceptions
        MonthAndDayHeader
        TranspondedMonthAndDayHeader
        TranspondedZoomRevealPackMonths
        IndikatorTrending
        ' Names the result views' files use.
        GridResultsMode_Table
        ' The plain view: QueryTableResult.SetTableResultsModeFast draws it (and its colours) for 1.
        normal = ModeFlat
        From_Query = GridResultsMode_Table + 2
        LargeNumbers
        OlapResult
        Value
        OlapNavigator
        ResultsPerMeasure
        NoMember
        GarroTix_Extended
        GridModeGrid
        GridModeNormalPlusSubTotals
        GridModeSummaryRight
        GridModeSummaryBottom
        GridModeSummaryBoth
        GridModePercentInSet
        GridModePercentInSeries
        GridModeMaxMin
        GridModeDifference
        GridModeAverage
        GridModeRank
        GridModeDissipation
        Decompositon
        Rows
        PeriodicalResults
        Query
        ComparativeResults
        SqlQueryString
        Spider
        Tube
        Motion
        MiniGraph
        Donut
        PartOfSum
        RowHeatMap
        TableHeatMap
        ColumnHeatMap
        MiniBars
        SideBySideBars
        ColumnStackedBars
        StaticHeatMap
        RowStackedBars
        ColumnScreeNote
        RowScreeNote
        RowTreeMap
        ColumnTreeMap
        AssociationChart
        gridresModeUnknown
        gridresModeValue
        ' The sums-at-the-bottom command's mode: SetTableResultsMode shows it as SummaryInColumns, SetTableResultsModeFast for 10.
        ' The table's other result commands are joined at the end of the enum.
        Sums_Bottom = 10
        GridTable = 134
        sumbottom = 10
        ' QueryTableResult.SetTableResultsModeFast shows the subtotal view for 14.
        normalplussubtotals = 14
        ' Show As > Normal's plain view (QueryResults): SetTableResultsMode draws it as DATA, SetTableResultsModeFast for 1.
        Data = normal
        KPIvalue = 144
        General
        ResultsTotals = 147
        ResultsDifferences
        ResultsMaxMin
        ResultsPercentages
        ResultsPercentagesInSetOnly
        ResultsRank
        ResultsSumsBottomOnly
        ResultsSubTotalsBottomOnly
        ResultsLeafsBottomOnly
        SummaryInColumns = 10
        None = 162
        DatatableMode
        ' The static report's plain view: its panel reads the mode back as Classic, and its displays pass that on.
        _RegularSets = Classic
        _RegularSumRow = DatatableMode + 2
        _RegularSumColumn
        Both
        _PercentInSet
        PercentInSelection
        _MaxMin
        _Difference
        _Average
        DissipationSet
        SubTotal
        FlatDatatableMode
        modeExtended
        modeNone
        FastQueryTableResult
        RegularGrid
        ModeSumRows
        FullView
        Table
        Cell
        DataPrintPreview
        PlanView
        GridSubtotalsNormal
        CelDocument
        ' The static table's plain view (Show As > Normal), the mode its mini graphs are drawn in.
        GridQueryResults = Data
        GridSumsRight = CelDocument + 2
        GridSumsBottom
        GridSumsBoth
        GridPercentSet
        GridPercentSeries
        GridMaxMin
        GridDifference
        GridAverage
        GridRank
        GridDissipationInSet
        DRILL_THROUGH = 203
        Collapsed
        Expanded
        SetGridStyle
        SummaryRight = 208
        SummaryBottom
        SummaryBoth
        PivotGridForRelationship
        SimpleperformanceOLAP
        OLAP
        ModeRegular
        NormalGrid
        NormalGrid_GroupMeasures
        Percentage_In_Series
        Percentage_In_Set
        Sum
        Movement
        Movement_GroupMeasures
        Min_Max
        Times
        DifferenceInPercent
        MarginAndDifferencePercentInSet
        DifferencePercentInSet
        adomdResultsRowSets
        eCompactReport
        InterpretAsCube
        NormalResults = normal
        Original = InterpretAsCube + 2
        TableView
        NormalPlusSubTotal = 14
        ShowALL = 234
        RawData
        ExcelMode
        ResultsActiveXMSChart
        gremGraphic
        ' The main window's result modes; QueryResult, which the static report's mini
        ' graph handler compares, is the mode the static table puts its result in for its plain view.
        DrillMembers
        Array
        QueryResult = normal
        ' The modes the Excel export reads.
        Cube = Array + 2
        LogicalResultsView
        Banding
        MeasuresWorkflow
        PropertyWorkflow
        DimesionMeasureWorkflow
        ' The result modes the application's designer and result windows show a status for.
        AverageField
        DifferenceField
        MaxMinField
        NormalField
        PercInSeriesField
        PercSetField
        RankField
        ThisSetField
        WithSetField
        InsertSetField
        NoneField
        SumInRows
        SumInSeries
        ' The configuration's top and bottom row filters (008 CPConfiguration).
        TOP_25
        TOP_100
        TOP_1000
        TOP_10_Percent
        TOP_25_Percent
        BOTTOM_25
        BOTTOM_100
        BOTTOM_1000
        BOTTOM_10_Percent
        ' The table's result commands (027 CubePlayerTableSource) and their replays raise these
        ' names; QueryTableResult.SetTableResultsMode draws a view under its joined name, and
        ' SetTableResultsModeFast (used when a result is shown again) by the number given here.
        QueryResults = Data
        Sums_Right = 9
        SumsRight = 9
        SummaryInRows = 9
        sumright = 9
        Sums_Both = 2
        SumsBoth = 2
        SummaryInRowsAndColumns = 2
        sumboth = 2
        SumsBottom = Sums_Bottom
        PercentSet = 11
        PercentInSet = 11
        PercentageInSet = 11
        percent_in_set = 11
        PercentSeries = 4
        PercentInSeries = 4
        percent_in_series = 4
        MaxMin = 5
        Max_Min = 5
        Difference = 6
        Average = 7
        rank = 8
        RankSeries = 8
        dissipation = 13
        DispersionInSet = 13
        DissipationInSet = 13
        NormalSubTotal = NormalPlusSubTotal
    End Enum

    ''' <summary>
    ''' The name a query file is given for a table results mode. The table's commands share their
    ''' numbers with the views they are drawn as, and Mono may name such a number by any of its
    ''' names, so these are written under the name the table sets them by.
    ''' </summary>
    Public Module GridResultsModeNames
        Public Function WrittenName(ByVal Value As GridResultsModeEnum) As String
            Select Case Value
                Case GridResultsModeEnum.ModeFlat : Return "ModeFlat"
                Case GridResultsModeEnum.Sums_Right : Return "Sums_Right"
                Case GridResultsModeEnum.Sums_Both : Return "Sums_Both"
                Case GridResultsModeEnum.Sums_Bottom : Return "Sums_Bottom"
                Case GridResultsModeEnum.PercentSet : Return "PercentSet"
                Case GridResultsModeEnum.PercentSeries : Return "PercentSeries"
                Case GridResultsModeEnum.MaxMin : Return "MaxMin"
                Case GridResultsModeEnum.DispersionInSet : Return "DispersionInSet"
                Case GridResultsModeEnum.Rank : Return "rank"
                Case GridResultsModeEnum.Average : Return "Average"
                Case GridResultsModeEnum.Difference : Return "Difference"
                Case GridResultsModeEnum.NormalPlusSubTotal : Return "NormalPlusSubTotal"
            End Select
            Return Value.ToString
        End Function
    End Module

    ''' <summary>
    ''' The name a query file is given for a table display mode. Dynamic shares its number with the
    ''' result table's partial grid (and a history item's Mixed), and Mono may name that number by
    ''' any of its names, so it is written under the name the query sets it by; a history item's
    ''' None and MemberIdMemberCaption (the simple and full grids) under the names its reader reads.
    ''' </summary>
    Public Module DisplayModeNames
        Public Function WrittenName(ByVal Value As DisplayModeEnum) As String
            If Value = DisplayModeEnum.Dynamic Then Return NameOf(DisplayModeEnum.Dynamic)
            If Value = DisplayModeEnum.None Then Return NameOf(DisplayModeEnum.None)
            If Value = DisplayModeEnum.MemberIdMemberCaption Then Return NameOf(DisplayModeEnum.MemberIdMemberCaption)
            Return [Enum].GetName(GetType(DisplayModeEnum), Value)
        End Function
        ' A designer's file (QueryBase) keeps the simple and full grids under the names its
        ' reader reads, Static and Transpose.
        Public Function DesignerName(ByVal Value As DisplayModeEnum) As String
            If Value = DisplayModeEnum.Static Then Return NameOf(DisplayModeEnum.Static)
            If Value = DisplayModeEnum.Transpose Then Return NameOf(DisplayModeEnum.Transpose)
            Return WrittenName(Value)
        End Function
    End Module

End Namespace
