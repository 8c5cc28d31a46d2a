' Exposes the table's row and column counts, fixed-area sizes and measure settings through private
' members that are reached only via an ITableResult reference. Each member forwards to the
' matching base value unchanged, except MeasureSpecified, which inverts its base flag.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' The ITableResult members whose values QueryTableResult keeps in its base QueryResult.
    ''' </summary>
    Partial Public Class QueryTableResult

        ''' <summary>
        ''' Read-only through the interface, so a caller holding ITableResult cannot change the data
        ''' row or column counts.
        ''' </summary>
        Private ReadOnly Property ITableResult_RowCount() As Integer Implements ITableResult.RowCount
            Get
                Return MyBase.RowCount
            End Get
        End Property

        Private ReadOnly Property ITableResult_ColumnCount() As Integer Implements ITableResult.ColumnCount
            Get
                Return MyBase.ColumnCount
            End Get
        End Property

        ''' <summary>
        ''' The two fixed counts are the only writable members here. A set writes straight to the
        ''' base, so later reads of the base FixedRowCount see the new value.
        ''' </summary>
        Private Property ITableResult_FixedRowCount() As Integer Implements ITableResult.FixedRowCount
            Get
                Return MyBase.FixedRowCount
            End Get
            Set(ByVal value As Integer)
                MyBase.FixedRowCount = value
            End Set
        End Property

        Private Property ITableResult_FixedColumnCount() As Integer Implements ITableResult.FixedColumnCount
            Get
                Return MyBase.FixedColumnCount
            End Get
            Set(ByVal value As Integer)
                MyBase.FixedColumnCount = value
            End Set
        End Property

        Private ReadOnly Property ITableResult_QueryMeasures() As QueryMeasures Implements ITableResult.QueryMeasures
            Get
                Return MyBase.QueryMeasures
            End Get
        End Property

        Private ReadOnly Property ITableResult_MeasureInFilter() As Boolean Implements ITableResult.MeasureInFilter
            Get
                Return MyBase.MeasureInFilter
            End Get
        End Property

        Private ReadOnly Property ITableResult_MeasureSpecified() As Boolean Implements ITableResult.MeasureSpecified
            Get
                ' The base keeps the negative flag, so it is inverted here: MeasureNotSpecified
                ' True gives MeasureSpecified False.
                Return Not MyBase.MeasureNotSpecified
            End Get
        End Property

        ''' <summary>
        ''' The index of the axis that holds the measures (0 columns, 1 rows).
        ''' </summary>
        Private ReadOnly Property ITableResult_MeasureAxisPosition() As Integer Implements ITableResult.MeasureAxisPosition
            Get
                Return MyBase.MeasuresAxisPosition
            End Get
        End Property

    End Class
End Namespace
