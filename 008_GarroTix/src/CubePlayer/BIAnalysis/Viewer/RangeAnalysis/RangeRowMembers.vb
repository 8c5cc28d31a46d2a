' Ordered list of the members identifying one range row.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Public Class RangeRowMembers
        Inherits System.Collections.Generic.List(Of CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeRowMember)

    End Class
End Namespace
