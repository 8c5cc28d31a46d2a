Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Friend WithEvents RTGLASegments As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBLASegments_5 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBLASegments_10 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBLASegments_15 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBLASegments_20 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBLASegments_25 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTLAColor As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RibbonLabel6 As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator2 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RCPLAColor As C1.Win.C1Ribbon.RibbonColorPicker
    Friend WithEvents RGHighArea As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RTHASegments As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLHASegments As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator111 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RTGHASegments As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBHASegments_5 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBHASegments_10 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBHASegments_15 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBHASegments_20 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBHASegments_25 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTHAColor As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLHAColor As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator21 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RCPHAColor As C1.Win.C1Ribbon.RibbonColorPicker
    Friend WithEvents RGReferencePoint As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RTBParameter As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLParameters As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator3 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RMParameters As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RTGParameters As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RBParameters_Mean As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_Median As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_0315_Average As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_1685_Average As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_005_Average As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_195Average As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_Average_STdDev As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_Average_And_StdDev As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_Average_3_StdDev As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_Average_And_3_StdDev As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_20_Maximum As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_40_Maximum As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_60_Maximum As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBParameters_80_Maximum As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBReferenceColor As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLReferenceColor As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator211 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RCPReferenceColor As C1.Win.C1Ribbon.RibbonColorPicker
    Friend WithEvents RBAutoRange As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator10 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBCheckAll As C1.Win.C1Ribbon.RibbonButton

End Class
End Namespace
