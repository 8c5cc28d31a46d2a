' Holds one measure value per cell for range analysis, tied to its RangeMeasure and optionally to
' the Range it falls in. Two comparers sort cells by value, and a plain list type holds them.
' Every constructor chains through the measure-only form, and the formatted text depends on
' whether the measure is a percentage.
Imports CubePlayer.BSCAnalysis.Cube.Grid

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Public Class RangeCell
    Implements IComparable(Of Double)


#Region "Properties and Variables"

    Private mvarRange As Range

    Private mvarCellValue As Double
    Private mvarRangeMeasure As RangeMeasure

#End Region

    ''' <summary>
    ''' This is the base constructor the others chain to. Range starts as Nothing and the value as 0
    ''' until a richer overload overwrites them.
    ''' </summary>
    Public Sub New(ByRef MyRangeMeasure As RangeMeasure)
        mvarRangeMeasure = MyRangeMeasure
        mvarRange = Nothing
        mvarCellValue = 0
    End Sub

    Public Sub New(ByRef MyRangeMeasure As RangeMeasure, ByVal MyCellValue As Double)
        Me.New(MyRangeMeasure)
        Me.mvarCellValue = MyCellValue
    End Sub

    Public Sub New(ByRef MyRangeMeasure As RangeMeasure, ByRef MyRange As Range, ByVal MyCellValue As Double)
        Me.New(MyRangeMeasure)
        Me.mvarRange = MyRange
        Me.mvarCellValue = MyCellValue
    End Sub

#Region "Public Properties"

    ReadOnly Property RangeMeasure() As RangeMeasure
        Get
            Return mvarRangeMeasure
        End Get
    End Property

    ReadOnly Property Value() As Double
        Get
            Return mvarCellValue
        End Get
    End Property

    Property Range() As Range
        Get
            Return mvarRange
        End Get
        Set(ByVal value As Range)
            mvarRange = value
        End Set
    End Property

#End Region

#Region "Public Functions"

    ReadOnly Property FormmatedValue() As String
        Get
            If Me.RangeMeasure.IsPercent = True Then
                ' Percent measures store fractions, so 0.125 is scaled to 12.5 and shown as
                ' "12.50%".
                Return FormatNumber(Value * 100D, 2, TriState.True, TriState.False, TriState.True) & "%"
            Else
                Return FormatNumber(Value, 2, TriState.True, TriState.False, TriState.True)

            End If
        End Get

    End Property

    ''' <summary>
    ''' Compares the cell's value to a bare number. A value of 5 against 3 gives a positive result.
    ''' </summary>
    Public Function CompareTo(ByVal other As Double) As Integer Implements System.IComparable(Of Double).CompareTo
        Return Me.Value.CompareTo(other)
    End Function


#End Region


End Class

Public Class RangCellComparerAsc
    Implements IComparer(Of RangeCell)

    Public Function Compare(ByVal x As RangeCell, ByVal y As RangeCell) As Integer Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell).Compare
        ' Compares y to x, so List.Sort puts larger values first: cells of 4 and 9 end up ordered
        ' 9, 4.
        Return y.Value.CompareTo(x.Value)
    End Function
End Class

Public Class RangCellComparerDesc
    Implements IComparer(Of RangeCell)

    Public Function Compare(ByVal x As RangeCell, ByVal y As RangeCell) As Integer Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeCell).Compare
        ' Compares x to y, so List.Sort puts smaller values first: 9 and 4 become 4, 9.
        Return x.Value.CompareTo(y.Value)
    End Function
End Class

Public Class RangeCells
    Inherits List(Of RangeCell)

    Sub New()
    End Sub

End Class

End Namespace
