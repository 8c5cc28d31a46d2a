''' <summary>
''' The scrolling base of ABCAnalysisControl and ABCAnalysisContainer: the same custom scroll area,
''' zero-or-negative scroll position and scroll bars as the dimension tree (SuperTree).
''' </summary>
Public Class ABCAnalysisScrollableControl
    Inherits Cydalio.SuperLibrary.Controls.DimensionTree.ScrollableControl
End Class
