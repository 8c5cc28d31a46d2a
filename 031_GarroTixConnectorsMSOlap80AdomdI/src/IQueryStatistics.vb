''' <summary>
''' The times, in seconds, that parsing, executing, preparing and displaying a query took.
''' </summary>
Public Interface IQueryStatistics
    Property QueryParseTime() As Double
    Property QueryExecutionTime() As Double
    Property QueryPrepareDataTime() As Double
    Property QueryPrepareGridTime() As Double
    Property QueryDisplayTime() As Double
End Interface
