Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' The result of a 2D graph run as the designer's progress report names it
    ''' (FormQueryDesignerSource.ReportToProgressBar), which leaves the status text empty for it.
    ''' The graph sources of this project hold a QueryTableResult and report no graph result yet.
    ''' </summary>
    Public Class QueryGraph2DResult
    End Class
End Namespace
