' Keeps the list of measures a range analysis works with and sorts rows by the value that one of
' those measures takes in each row. Lookup by name is a linear scan over the list. The two row
' comparers share the same extraction steps and differ only in the direction of the final
' comparison. Each comparer is built around one measure and reads it from every row it compares
' through the row's own name-keyed measure list.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeMeasures
        Inherits System.Collections.Generic.List(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure)

        ''' <summary>
        ''' Returns the first measure whose UniqueName matches the key by case-sensitive ordinal
        ''' comparison, or Nothing for an empty list or no match. The integer Item inherited from
        ''' List still serves positional access, as the loop below uses it.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
            Get
                If Me.Count <= 0 Then
                    Return Nothing
                End If
                Dim myValue As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
                Dim i As Integer
                For i = 0 To Me.Count - 1
                    myValue = Me.Item(i)
                    If myValue.UniqueName.Equals(Mykey) Then
                        Return myValue
                    End If
                Next

                Return Nothing
            End Get
        End Property
    End Class

    Public Class RangRowGenericComparerAsc
        Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow)

        ''' <summary>
        ''' Measure whose value decides the order; fixed at construction.
        ''' </summary>
        Private mvarRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure

        Public Sub New(ByRef MyRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure)
            Me.mvarRangeMeasure = MyRangeMeasure
        End Sub

        Public ReadOnly Property RangeMeasure() As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
            Get
                Return Me.mvarRangeMeasure

            End Get
        End Property

        ''' <summary>
        ''' Orders rows by the chosen measure in ascending order. A row with no measures counts as
        ''' 0, so it sorts among rows whose value is 0. A row that has measures is expected to
        ''' contain one named like the chosen measure, since the looked-up item's Value is read
        ''' without a Nothing check. Rows valued 2 and 7 give a negative result, keeping 2 first.
        ''' </summary>
        Public Function Compare(ByVal x As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow, ByVal y As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow) As Integer Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow).Compare
            Dim myXDoubleValue As Double = 0
            Dim myYDoubleValue As Double = 0

            If x.RangeRowMeasures.Count > 0 Then
                Dim myXRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
                myXRangeMeasure = x.RangeRowMeasures(Me.RangeMeasure.UniqueName)
                myXDoubleValue = myXRangeMeasure.Value
            End If
            If y.RangeRowMeasures.Count > 0 Then
                Dim myYRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
                myYRangeMeasure = y.RangeRowMeasures(Me.RangeMeasure.UniqueName)
                myYDoubleValue = myYRangeMeasure.Value
            End If

            Return myXDoubleValue.CompareTo(myYDoubleValue)
        End Function

    End Class

    Public Class RangRowGenericComparerDesc
        Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow)

        Private mvarRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure

        Public Sub New(ByRef MyRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure)
            Me.mvarRangeMeasure = MyRangeMeasure
        End Sub

        Public ReadOnly Property RangeMeasure() As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure
            Get
                Return Me.mvarRangeMeasure

            End Get
        End Property

        ''' <summary>
        ''' Same extraction as the ascending comparer, but the final comparison is reversed, so rows
        ''' valued 2 and 7 give a positive result and 7 is placed first.
        ''' </summary>
        Public Function Compare(ByVal x As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow, ByVal y As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow) As Integer Implements System.Collections.Generic.IComparer(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRow).Compare
            Dim myXDoubleValue As Double = 0
            Dim myYDoubleValue As Double = 0

            If x.RangeRowMeasures.Count > 0 Then
                Dim myXRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
                myXRangeMeasure = x.RangeRowMeasures(Me.RangeMeasure.UniqueName)
                myXDoubleValue = myXRangeMeasure.Value
            End If
            If y.RangeRowMeasures.Count > 0 Then
                Dim myYRangeMeasure As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
                myYRangeMeasure = y.RangeRowMeasures(Me.RangeMeasure.UniqueName)
                myYDoubleValue = myYRangeMeasure.Value
            End If

            Return myYDoubleValue.CompareTo(myXDoubleValue)
        End Function

    End Class

End Namespace
