' Declares a private holder pairing a row and column index with a double value, all defaulting to
' zero.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    Private Class DifferenceSetter
        Property Row() As Integer = 0
        Property Column() As Integer = 0
        Property Value() As Double = 0
    End Class

End Class
End Namespace
