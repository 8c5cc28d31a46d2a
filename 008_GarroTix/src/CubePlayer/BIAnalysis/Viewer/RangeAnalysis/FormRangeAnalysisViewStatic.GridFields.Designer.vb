Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Class FormRangeAnalysisViewStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents Graph2DSeriesX As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents GridRangeSelected As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents GridRange As C1.Win.C1FlexGrid.C1FlexGrid
End Class
End Namespace
