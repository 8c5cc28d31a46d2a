Namespace Orion.Core
    ''' <summary>
    ''' Where a result's measures lie, as QueryResult.MeasuresAxisPosition gives it: the index of
    ''' the axis that holds them (0 the columns, 1 the rows).
    ''' </summary>
    Public Enum MeasuresPositionEnum
        MeasuresAreOnColumns = 0
        MeasuresAreOnRows = 1
    End Enum
End Namespace
