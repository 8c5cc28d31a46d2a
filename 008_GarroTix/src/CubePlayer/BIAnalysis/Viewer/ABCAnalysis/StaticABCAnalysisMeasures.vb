' Keeps the ABC measures in a list and adds lookup by measure name, alongside the index lookup
' inherited from the list.
Imports GarroTix.BIAnalysis

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class StaticABCAnalysisMeasures
        Inherits List(Of StaticABCAnalysisMeasure)

        ''' <summary>
        ''' Scans the list in order and compares UniqueName exactly, case included. Returns the
        ''' first match, or Nothing when the list is empty or no name matches.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As StaticABCAnalysisMeasure
            Get
                If Me.Count <= 0 Then Return Nothing
                For i As Integer = 0 To Me.Count - 1
                    Dim MyItem As StaticABCAnalysisMeasure = Me.Item(i)
                    If MyItem.UniqueName.Equals(Mykey) Then
                        Return MyItem
                    End If
                Next
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
