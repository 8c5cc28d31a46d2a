' Holds the measures shared by range rows and finds one by unique name with a case-sensitive
' linear scan. It returns Nothing when the list is empty or no name matches.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Public Class RangeMeasuresStatic
Inherits List(Of RangeMeasureStatic)

#Region "   Public   "

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As RangeMeasureStatic
        Get
            If Count <= 0 Then
                Return Nothing
            End If
            For I As Integer = 0 To Count - 1
                Dim X As RangeMeasureStatic = Me(I)
                If X.UniqueName.Equals(Mykey) Then
                    Return X
                End If
            Next
            Return Nothing
        End Get
    End Property

#End Region

End Class

End Namespace
