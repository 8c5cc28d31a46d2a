Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' ITableResult members of the static result that QueryTableResult has under the same names
    ''' and rules.
    ''' </summary>
    Partial Public Class QueryStaticResult

        ''' <summary>
        ''' The direction of the last sort; sorting the same column again reverses it.
        ''' </summary>
        Public Property SortMode() As SortModeEnum Implements ITableResult.SortMode
            Get
                Return mvarSortMode
            End Get
            Set(ByVal value As SortModeEnum)
                mvarSortMode = value
            End Set
        End Property

        ''' <summary>
        ''' True only for row header lengths 1 through 1000 inclusive.
        ''' </summary>
        Public ReadOnly Property IsCheckRowLength() As Boolean Implements ITableResult.IsCheckRowLength
            Get
                Return mvarTableRowHeaderLength > 0 AndAlso mvarTableRowHeaderLength <= 1000
            End Get
        End Property

        ''' <summary>
        ''' Same 1 to 1000 range, applied to the column header length.
        ''' </summary>
        Public ReadOnly Property IsCheckColumnLength() As Boolean Implements ITableResult.IsCheckColumnLength
            Get
                Return mvarTableColumnHeaderLength > 0 AndAlso mvarTableColumnHeaderLength <= 1000
            End Get
        End Property

    End Class
End Namespace
