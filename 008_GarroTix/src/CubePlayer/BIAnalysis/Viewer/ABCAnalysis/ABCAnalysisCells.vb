Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

''' <summary>
''' The cells of an ABC analysis measure, found by their row and column in the source grid.
''' </summary>
Public Class ABCAnalysisCells
    Inherits List(Of ABCAnalysisCell)

    ''' <summary>The first cell at MyRow and MyCol; Nothing when there is none.</summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyRow As Integer, ByVal MyCol As Integer) As ABCAnalysisCell
        Get
            For Each cell As ABCAnalysisCell In Me
                If cell.Row = MyRow AndAlso cell.Column = MyCol Then Return cell
            Next
            Return Nothing
        End Get
    End Property

End Class

End Namespace
