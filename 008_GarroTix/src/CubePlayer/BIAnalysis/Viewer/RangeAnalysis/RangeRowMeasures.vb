' Holds the per-row measure values and finds one by its measure name with a linear scan.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeRowMeasures
        Inherits System.Collections.Generic.List(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure)
        ''' <summary>
        ''' Reports whether any item's UniqueName equals the key, using a case-sensitive ordinal
        ''' match; an empty list gives False.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim i As Integer
            If Me.Count <= 0 Then
                Return False
            End If
            Dim myValue As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
            For i = 0 To Me.Count - 1
                myValue = Me.Item(i)
                If myValue.UniqueName.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns the first item whose UniqueName matches, or Nothing when none does, so callers
        ''' that read a property of the result depend on the name being present.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
            Get
                If Me.Count <= 0 Then
                    Return Nothing
                End If
                Dim myValue As CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMeasure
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

End Namespace
