' Holds a row's identifying members, in order, as a plain list.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Public Class RangeRowMembersStatic
Inherits List(Of RangeRowMemberStatic)


End Class

End Namespace
