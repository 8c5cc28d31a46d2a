Namespace Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' How a query's table results are laid out. The query files store the member name, and the
    ''' readers map each name back to its member.
    ''' </summary>
    Public Enum GridResultsModeEnum
        ' The result views' query kinds (part 027): their values are kept as they were there.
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
        ModeFlat = 17
        ModeMDXFlat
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
        ResultsMatrix
        ResultsOnlyMatrixWithTotals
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
        ' Names part 027's files use for its result views.
        GridResultsMode_Table
        normal
        From_Query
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
        Average
        Difference
        DispersionInSet
        MaxMin
        QueryResults
        PercentSeries
        PercentSet
        RankSeries
        NormalSubTotal
        Sums_Both
        ' The sums-at-the-bottom command's mode: SetTableResultsMode shows it as SummaryInColumns, SetTableResultsModeFast for 10.
        Sums_Bottom = 10
        Sums_Right = 133
        GridTable
        sumboth
        sumbottom = 10
        sumright = 137
        ' QueryTableResult.SetTableResultsModeFast shows the subtotal view for 14.
        normalplussubtotals = 14
        percent_in_series = 139
        percent_in_set
        rank
        dissipation
        Data
        KPIvalue
        General
        QUERY_TABLE_RESULTS
        ResultsTotals
        ResultsDifferences
        ResultsMaxMin
        ResultsPercentages
        ResultsPercentagesInSetOnly
        ResultsRank
        ResultsSumsBottomOnly
        ResultsSubTotalsBottomOnly
        ResultsLeafsBottomOnly
        SummaryInRowsAndColumns
        SummaryInColumns = 10
        SummaryInRows = 158
        PercentageInSet
        PercentInSeries
        Max_Min
        None
        DatatableMode
        _RegularSets
        _RegularSumRow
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
        GridQueryResults
        GridSumsRight
        GridSumsBottom
        GridSumsBoth
        GridPercentSet
        GridPercentSeries
        GridMaxMin
        GridDifference
        GridAverage
        GridRank
        GridDissipationInSet
        DissipationInSet
        SumsBoth
        SumsBottom
        SumsRight
        DRILL_THROUGH
        Collapsed
        Expanded
        SetGridStyle
        PercentInSet
        SummaryRight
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
        NormalResults
        Original
        TableView
        NormalPlusSubTotal = 14
        ShowALL = 234
        RawData
        ExcelMode
        ResultsActiveXMSChart
        gremGraphic
        ' The main window's result modes (part 008).
        DrillMembers
        Array
        QueryResult
        ' The modes the Excel export (part 008) reads.
        Cube
        LogicalResultsView
        Banding
        MeasuresWorkflow
        PropertyWorkflow
        DimesionMeasureWorkflow
        ' The result modes the application's designer and result windows (part 008) show a status for.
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
    End Enum

End Namespace
