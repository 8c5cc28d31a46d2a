Option Explicit On

Imports System.Collections.Generic

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Static distribution range list class
''' </summary>
Public Class StaticDistributionRanges

    Inherits List(Of StaticDistributionRange)


End Class
End Namespace
