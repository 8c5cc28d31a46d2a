Namespace Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' How a query's table results are laid out. The query files store the member name, and the
    ''' readers map each name back to its member.
    ''' </summary>
    Public Enum GridResultsModeEnum
        ModeFlat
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
    End Enum

End Namespace
