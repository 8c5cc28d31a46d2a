Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
  Public Enum DisplayModeEnum
    Normal = 0
    Master = 1
    Detailed = 2
    FilterView = 3 'for cube ranges it expands extra columns (the same as in 'Excel' mode), for other ranges HIDES existing behaviour - shows only newly clicked slice and tops
  End Enum
  Public Enum GridResultsModeEnum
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
  End Enum
End Namespace
