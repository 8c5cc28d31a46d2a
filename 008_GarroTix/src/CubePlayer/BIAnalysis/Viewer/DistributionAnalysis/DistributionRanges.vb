' Ordered band list; its order sets first-match priority in SetStyle.
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Public Class DistributionRanges
        Inherits List(Of DistributionRange)
    End Class
End Namespace
