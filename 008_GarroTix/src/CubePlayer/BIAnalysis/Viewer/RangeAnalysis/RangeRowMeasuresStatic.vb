' Holds a row's per-measure values and finds one by unique name with a case-sensitive linear scan.
' It returns the first match or Nothing.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangeRowMeasuresStatic
Inherits List(Of RangeRowMeasureStatic)


#Region "   Private   "

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim Mycount As Integer
        Mycount = Me.Count
        ' Return Nothing in a Boolean function yields False, so an empty list reports no match.
        If Mycount <= 0 Then Return Nothing
        For Myindex As Integer = 0 To Mycount - 1
            If Me(Myindex).UniqueName.Equals(Key) = True Then
                Return True
            End If
        Next
        Return False

    End Function

#End Region

#Region "   Public   "

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As RangeRowMeasureStatic
        Get
            Dim Mycount As Integer
            Mycount = Me.Count
            ' An empty list or an unmatched key gives Nothing. With duplicate names, the earliest
            ' item wins.
            If Mycount <= 0 Then Return Nothing
            For Myindex As Integer = 0 To Mycount - 1
                Dim X As RangeRowMeasureStatic = Me(Myindex)
                If X.UniqueName.Equals(Mykey) Then
                    Return Me(Myindex)
                End If
            Next
            Return Nothing
        End Get
    End Property

#End Region

End Class

End Namespace
