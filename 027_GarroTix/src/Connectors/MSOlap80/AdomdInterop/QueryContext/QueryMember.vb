Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    ''' <summary>
    ''' A member of a result axis. QueryTableResult.ShowQueryResultsSubTotals_test declares its
    ''' row and column locals with this type and calls nothing on them.
    ''' </summary>
    Public Class QueryMember
    End Class

End Namespace
