Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        ''' <summary>
        ''' The values of MeasuresAxisPosition: the index of the axis that holds the measures.
        ''' </summary>
        Public Enum enumMeasureAxisPosition
            Column = 0
            Row = 1
        End Enum
    End Class
End Namespace
