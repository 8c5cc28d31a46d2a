' Holds one numeric cell value, the measure it belongs to and, optionally, the range band it falls
' in, and formats that value for display. Every constructor sets the measure. The band may be left
' Nothing and assigned later through the RangeStatic property. Two comparers order RangeCell items
' by their Value, and RangeCellsStatic is a plain list of such cells.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeCellStatic
        Implements IComparable(Of Double)


        ''' <summary>
        ''' Band the value was placed in; Nothing until a constructor or the RangeStatic setter
        ''' supplies one.
        ''' </summary>
        Private mvarRange As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeStatic
        Private mvarCellValue As Double
        Private mvarRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic

        ''' <summary>
        ''' Base constructor that the other two chain to with MyClass.New, so the measure reference
        ''' is always stored first and the cell starts at 0 with no band.
        ''' </summary>
        Public Sub New(ByRef MyRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic)
            Me.mvarRangeMeasure = MyRangeMeasure
            Me.mvarRange = Nothing
            Me.mvarCellValue = 0

        End Sub
        Public Sub New(ByRef MyRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic _
                       , ByVal MyCellValue As Double)
            MyClass.New(MyRangeMeasure)
            Me.mvarCellValue = MyCellValue
        End Sub

        Public Sub New(ByRef MyRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic _
                        , ByRef MyRange As RangeStatic _
                        , ByVal MyCellValue As Double)
            MyClass.New(MyRangeMeasure)
            Me.mvarRange = MyRange
            Me.mvarCellValue = MyCellValue
        End Sub

        Public ReadOnly Property RangeMeasure() As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasureStatic
            Get
                Return Me.mvarRangeMeasure
            End Get
        End Property

        Public ReadOnly Property Value() As Double
            Get
                Return Me.mvarCellValue
            End Get
        End Property

        Public Property RangeStatic() As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeStatic
            Get
                Return Me.mvarRange
            End Get
            Set(ByVal value As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeStatic)
                Me.mvarRange = value
            End Set
        End Property

        ''' <summary>
        ''' Formats to two decimals with a leading zero, grouped digits and a minus sign rather than
        ''' parentheses for negatives. When the measure is a percentage the value is first scaled by
        ''' 100, so 0.1234 gives 12.34% and 1234.5 gives 1,234.50 under an en-US culture.
        ''' </summary>
        Public ReadOnly Property FormmatedValue() As String
            Get
                If Me.RangeMeasure.IsPercent Then
                    Return FormatNumber(Me.Value * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                End If
                Return FormatNumber(Me.Value, 2, TriState.True, TriState.False, TriState.True)
            End Get
        End Property

        ''' <summary>
        ''' Compares this cell's value with a raw Double, so a cell can be tested against a bound
        ''' without wrapping the number; a negative result means the cell is smaller.
        ''' </summary>
        Public Function CompareTo(ByVal other As Double) As Integer Implements System.IComparable(Of Double).CompareTo
            Return Me.Value.CompareTo(other)
        End Function

    End Class


    Public Class RangCellComparerAscStatic
        Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell)

        ''' <summary>
        ''' Compares y against x, so larger values sort first: for 3 and 5 the result is positive
        ''' and 5 is placed ahead of 3.
        ''' </summary>
        Public Function Compare(ByVal x As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell, ByVal y As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell) As Integer Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell).Compare
            Return y.Value.CompareTo(x.Value)
        End Function


    End Class

    Public Class RangCellComparerDescStatic
        Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell)

        ''' <summary>
        ''' Compares x against y, so smaller values sort first: for 3 and 5 the result is negative
        ''' and 3 stays ahead of 5.
        ''' </summary>
        Public Function Compare(ByVal x As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell, ByVal y As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell) As Integer Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell).Compare
            Return x.Value.CompareTo(y.Value)
        End Function


    End Class


    Public Class RangeCellsStatic
        Inherits System.Collections.Generic.List(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell)
    End Class

End Namespace
