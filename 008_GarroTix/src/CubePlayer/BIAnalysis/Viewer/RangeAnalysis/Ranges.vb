' Holds Range objects in a plain List(Of Range) without adding any members of its own.
Imports System
Imports System.Collections.Generic
Imports CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Public Class Ranges
    Inherits List(Of Range)

#Region "Constructors"

    Sub New()
    End Sub

#End Region

End Class

End Namespace
