' A list of ABC measures with an added string indexer that returns the first measure whose
' UniqueName matches the key, or Nothing when no measure matches or the list is empty.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
  Public Class ABCAnalysisMeasures
    Inherits System.Collections.Generic.List(Of ABCAnalysisMeasure)

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As ABCAnalysisMeasure
      Get
        If Me.Count <= 0 Then Return Nothing


        Dim myABCAnalysisMeasure As ABCAnalysisMeasure

        For i As Integer = 0 To Me.Count - 1
          myABCAnalysisMeasure = Me.Item(i)
          ' String.Equals compares ordinally and is case-sensitive.
          If myABCAnalysisMeasure.UniqueName.Equals(Mykey) Then
            Return myABCAnalysisMeasure
          End If
        Next
        Return Nothing
      End Get
    End Property

  End Class
End Namespace
