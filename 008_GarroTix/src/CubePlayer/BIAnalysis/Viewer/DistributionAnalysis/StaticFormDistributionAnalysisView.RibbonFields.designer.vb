Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Friend WithEvents CPRibbon As C1.Win.C1Ribbon.C1Ribbon
    Friend WithEvents RibbonApplicationMenu1 As C1.Win.C1Ribbon.RibbonApplicationMenu
    Friend WithEvents RibbonConfigToolBar1 As C1.Win.C1Ribbon.RibbonConfigToolBar
    Friend WithEvents RibbonQat1 As C1.Win.C1Ribbon.RibbonQat
    Friend WithEvents RibbonTab1 As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents RibbonGroup1 As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RLMinimum As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RGLowArea As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RLMaximum As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RLAverage As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RMSelectedMeasure As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RGReferencePoint As C1.Win.C1Ribbon.RibbonGroup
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
    Friend WithEvents RTLASegments As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLLowSegments As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator1 As C1.Win.C1Ribbon.RibbonSeparator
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
    Friend WithEvents RibbonSeparator11 As C1.Win.C1Ribbon.RibbonSeparator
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
End Class
End Namespace
