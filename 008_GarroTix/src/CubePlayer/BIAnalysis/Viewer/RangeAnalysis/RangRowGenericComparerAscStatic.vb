' Two comparers sort RangeRowStatic rows by the value of one measure, one ascending and one
' descending. Each takes the measure at construction and finds the row's RangeRowMeasureStatic by
' that measure's unique name. It then compares the Double values. A row with no measures counts as
' 0.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangRowGenericComparerAscStatic
    Implements IComparer(Of RangeRowStatic)

#Region "   Class variables   "

    ''' <summary>
    ''' Measure whose unique name picks the value compared in each row.
    ''' </summary>
    Private mvarRangeMeasureStatic As RangeMeasureStatic

#End Region

#Region "   Constructors   "

    Public Sub New(ByRef MyRangeMeasure As RangeMeasureStatic)
        Me.mvarRangeMeasureStatic = MyRangeMeasure
    End Sub

#End Region

#Region "   Class properties   "

    Public ReadOnly Property RangeMeasureStatic() As RangeMeasureStatic
        Get
            Return mvarRangeMeasureStatic
        End Get
    End Property

#End Region

#Region "   Class methods   "
    Public Function Compare(ByVal x As RangeRowStatic, ByVal y As RangeRowStatic) As Integer Implements System.Collections.Generic.IComparer(Of RangeRowStatic).Compare
        'Criterio
        'Valuto la prima riga Y è minore di X

        Dim RowValueY As Double = 0
        Dim RowValueX As Double = 0
        ' RowValueY receives x's value and RowValueX receives y's. The lookup gives Nothing when
        ' no measure matches, so each row with measures needs one named like this comparer's
        ' measure.
        If x.RangeRowMeasuresStatic.Count > 0 Then
            Dim MyRowMeasure As RangeRowMeasureStatic = x.RangeRowMeasuresStatic(Me.RangeMeasureStatic.UniqueName)
            RowValueY = MyRowMeasure.Value
        End If
        If y.RangeRowMeasuresStatic.Count > 0 Then
            Dim MyRowMeasure As RangeRowMeasureStatic = y.RangeRowMeasuresStatic(Me.RangeMeasureStatic.UniqueName)
            RowValueX = MyRowMeasure.Value
        End If
        ' Compares x's value to y's, giving ascending order: x at 2 and y at 9 returns -1, so x
        ' comes first.
        Return RowValueY.CompareTo(RowValueX)
    End Function

#End Region

End Class

Public Class RangRowGenericComparerDescStatic
    Implements IComparer(Of RangeRowStatic)

#Region "   Class variables   "

    Private mvarRangeMeasure As RangeMeasureStatic

#End Region

#Region "   Constructors   "

    Public Sub New(ByRef MyRangeMeasure As RangeMeasureStatic)

        Me.mvarRangeMeasure = MyRangeMeasure

    End Sub

#End Region

#Region "   Class properties   "

    Public ReadOnly Property RangeMeasure() As RangeMeasureStatic
        Get
            Return mvarRangeMeasure
        End Get
    End Property

#End Region

#Region "   Class methods   "
    Public Function Compare(ByVal x As RangeRowStatic, ByVal y As RangeRowStatic) As Integer Implements System.Collections.Generic.IComparer(Of RangeRowStatic).Compare
        'Criterio
        'Valuto la prima riga Y è minore di X

        Dim RowValueY As Double = 0
        Dim RowValueX As Double = 0
        ' As in the ascending comparer, RowValueY receives x's value and RowValueX receives y's.
        If x.RangeRowMeasuresStatic.Count > 0 Then
            Dim MyRowMeasure As RangeRowMeasureStatic = x.RangeRowMeasuresStatic(Me.RangeMeasure.UniqueName)
            RowValueY = MyRowMeasure.Value
        End If
        If y.RangeRowMeasuresStatic.Count > 0 Then
            Dim MyRowMeasure As RangeRowMeasureStatic = y.RangeRowMeasuresStatic(Me.RangeMeasure.UniqueName)
            RowValueX = MyRowMeasure.Value
        End If

        ' Compares y's value to x's, reversing the order: x at 2 and y at 9 returns 1, so the
        ' larger value comes first.
        Return RowValueX.CompareTo(RowValueY)

    End Function

#End Region

End Class

End Namespace
