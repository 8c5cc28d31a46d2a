#Region " QueryPanelTypeEnum "

''' <summary>
''' Unknown is 0, so an unset panel type reads as Unknown.
''' </summary>
Public Enum QueryPanelTypeEnum
    Unknown = 0
    Table = 1
    Graph2D = 2
    ''' <summary>
    ''' An older grid type that the dashboard stores back as PivotTable.
    ''' </summary>
    PivotGrid = 3
    ''' <summary>
    ''' The generic static report type, a new report panel's (Unknown, as CreateXMLNode writes it),
    ''' that the report view stores back as QueryStaticReportGrid.
    ''' </summary>
    QueryStaticReport = Unknown
    ''' <summary>
    ''' Other names the callers use for the types above.
    ''' </summary>
    NONE = Unknown
    Grid = Table
    PivotTable = Table
    QueryTableResults = Table
    QueryStaticReportGrid = Table
    QueryGraph2D = Graph2D
    QueryStaticReportGraph2D = Graph2D
    QueryPanelType2DGraph = Graph2D
    PanelTypeChart = Graph2D
    CubePlayerGraph2DDashBoardPanel = Graph2D
End Enum

#End Region
