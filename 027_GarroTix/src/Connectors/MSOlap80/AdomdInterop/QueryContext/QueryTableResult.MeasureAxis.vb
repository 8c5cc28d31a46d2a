Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        ''' <summary>
        ''' The values of MeasuresAxisPosition (the index of the axis that holds the measures),
        ''' named for the grid line the measure captions lie along: a header row when the measures
        ''' are on columns (0), a header column when they are on rows (1).
        ''' </summary>
        Public Enum enumMeasureAxisPosition
            Row = 0
            Column = 1
        End Enum
    End Class
End Namespace
