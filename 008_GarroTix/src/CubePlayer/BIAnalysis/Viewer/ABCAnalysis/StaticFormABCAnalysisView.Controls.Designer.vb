Imports C1.Win.C1Ribbon
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.SmartPanel
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Class StaticFormABCAnalysisView
    Inherits C1RibbonForm

    Friend WithEvents CPRibbon As C1Ribbon
    Friend WithEvents RibbonApplicationMenu1 As RibbonApplicationMenu
    Friend WithEvents RibbonConfigToolBar1 As RibbonConfigToolBar
    Friend WithEvents RibbonQat1 As RibbonQat
    Friend WithEvents RibbonTab1 As RibbonTab
    Friend WithEvents RibbonGroup1 As RibbonGroup
    Friend WithEvents RLMinimum As RibbonLabel
    Friend WithEvents RLMaximum As RibbonLabel
    Friend WithEvents RLAverage As RibbonLabel
    Friend WithEvents RMSelectedMeasure As RibbonMenu
    Friend WithEvents CPStatusbar As C1StatusBar
    Friend WithEvents SBPanelProgressBar As RibbonProgressBar
    Friend WithEvents RibbonSeparator5 As RibbonSeparator
    Friend WithEvents RibbonSeparator6 As RibbonSeparator
    Friend WithEvents RibbonSeparator7 As RibbonSeparator
    Friend WithEvents RibbonSeparator8 As RibbonSeparator
    Friend WithEvents RLStdDev As RibbonLabel
    Friend WithEvents RibbonSeparator4 As RibbonSeparator
    Friend WithEvents RLReferenceValue As RibbonLabel
    Friend WithEvents TabLeft As SuperTabStandard
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents TabMain As SuperTabStandard
    Friend WithEvents STPSimulationSource As SuperTabPage
    Friend WithEvents SuperTabPage3 As SuperTabPage
    Friend WithEvents SuperTabPage4 As SuperTabPage
    Friend WithEvents GBAvailableStyles As CydalioCaptionBar
    Friend WithEvents CydalioCaptionBar1 As CydalioCaptionBar
    Protected Friend WithEvents GridQueryResults As C1FlexGrid
    Friend WithEvents ChartControl3D As C1Chart3D
    Friend WithEvents RibbonGroup2 As RibbonGroup
    Friend WithEvents RBRun As RibbonButton
    Friend WithEvents SuperTabPage5 As SuperTabPage
    Friend WithEvents RMAnalysisType As RibbonMenu
    Friend WithEvents RTGAnalysisType As RibbonToggleGroup
    Friend WithEvents RTBAnalysisABC As RibbonToggleButton
    Friend WithEvents RTBAnalysisABCExpected As RibbonToggleButton
    Friend WithEvents RTBAnalysisABCFound As RibbonToggleButton
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents SuperTabPage2 As SuperTabPage
    Friend WithEvents SPGABCFound As SuperTabPage
    Protected WithEvents SmartPanelGrouper1 As SmartPanelGrouper
    Protected WithEvents SPGABCExpected As SmartPanelGrouper
    Friend WithEvents SuperTabPage7 As SuperTabPage
    Protected WithEvents SPGABC As SmartPanelGrouper
    Friend WithEvents SuperTabPage6 As SuperTabPage
    Protected Friend WithEvents Graph2DSeriesX As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents GridSegmentData As C1FlexGrid
    Friend WithEvents SPVTableABC As SmartPanelViewer
    Friend WithEvents SPABCTable As SmartPanel
    Friend WithEvents SPVGraphABC As SmartPanelViewer
    Friend WithEvents SPABCGraph2D As SmartPanel
    Friend WithEvents SPVTableABCExpected As SmartPanelViewer
    Friend WithEvents SPABCExpectedTable As SmartPanel
    Friend WithEvents SPVGraphABCExpected As SmartPanelViewer
    Friend WithEvents SPABCExpectedGraph2D As SmartPanel
    Friend WithEvents SPVTableABCFound As SmartPanelViewer
    Friend WithEvents SPABCFoundTable As SmartPanel
    Friend WithEvents SPVGraph2DABCFound As SmartPanelViewer
    Friend WithEvents SPABCFoundGraph2D As SmartPanel
    Friend WithEvents SuperTabPage1 As SuperTabPage
    Friend WithEvents PanelRangeSettings As System.Windows.Forms.Panel
    Friend WithEvents ButtonApplyRange As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectForeColor As GarroTix.CubePlayer.Viewer.CydalioButton
    Friend WithEvents ButtonSelectBackColor As GarroTix.CubePlayer.Viewer.CydalioButton
    Friend WithEvents ButtonSelectFont As GarroTix.CubePlayer.Viewer.CydalioButton
    Friend WithEvents TextBoxMinimumForeColorHeader As System.Windows.Forms.TextBox
End Class
End Namespace
