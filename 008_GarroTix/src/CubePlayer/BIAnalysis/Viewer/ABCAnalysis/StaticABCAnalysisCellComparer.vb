' Sorts ABC analysis cells by Value in descending order, because y is compared with x, so the
' largest values come first after a sort.
Option Explicit On

Imports System.Collections.Generic

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Static ABC analysis cell comparer
''' </summary>
Public Class StaticABCAnalysisCellComparer

    Implements IComparer(Of StaticABCAnalysisCell)


    Public Function Compare(ByVal x As StaticABCAnalysisCell, ByVal y As StaticABCAnalysisCell) As Integer Implements System.Collections.Generic.IComparer(Of StaticABCAnalysisCell).Compare
        Return y.Value.CompareTo(x.Value)
    End Function


End Class
End Namespace
