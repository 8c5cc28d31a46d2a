Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Partial Class FormRangeAnalysisViewStatic
        Inherits C1.Win.C1Ribbon.C1RibbonForm

    End Class
End Namespace
