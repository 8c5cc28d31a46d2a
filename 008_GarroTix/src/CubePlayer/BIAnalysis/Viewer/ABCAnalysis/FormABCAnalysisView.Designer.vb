Imports GarroTix.Controls.ControlBase
Imports GarroTix.CubePlayer.Viewer
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Class FormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    Friend WithEvents CPRibbon As C1.Win.C1Ribbon.C1Ribbon
    Friend WithEvents RibbonApplicationMenu1 As C1.Win.C1Ribbon.RibbonApplicationMenu
    Friend WithEvents RibbonConfigToolBar1 As C1.Win.C1Ribbon.RibbonConfigToolBar
    Friend WithEvents RibbonQat1 As C1.Win.C1Ribbon.RibbonQat
    Friend WithEvents RibbonTab1 As C1.Win.C1Ribbon.RibbonTab
    Friend WithEvents RibbonGroup1 As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RLMinimum As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RLMaximum As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RLAverage As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RMSelectedMeasure As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents CPStatusbar As C1.Win.C1Ribbon.C1StatusBar
    Friend WithEvents SBPanelProgressBar As C1.Win.C1Ribbon.RibbonProgressBar
    Friend WithEvents RibbonSeparator5 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator6 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator7 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator8 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RLStdDev As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator4 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RLReferenceValue As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents TabLeft As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPSimulationSource As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage3 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage4 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GBAvailableStyles As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents CydalioCaptionBar1 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ChartControl3D As C1.Win.C1Chart3D.C1Chart3D
    Friend WithEvents RibbonGroup2 As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBRun As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SuperTabPage5 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents RMAnalysisType As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RTGAnalysisType As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBAnalysisABC As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBAnalysisABCExpected As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBAnalysisABCFound As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents SuperTabPage2 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SPGABCFound As GarroTix.Controls.ControlBase.SuperTabPage
    Protected WithEvents SmartPanelGrouper1 As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Protected WithEvents SPGABCExpected As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Friend WithEvents SuperTabPage7 As GarroTix.Controls.ControlBase.SuperTabPage
    Protected WithEvents SPGABC As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Friend WithEvents SuperTabPage6 As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents Graph2DSeriesX As C1.Win.C1Chart.C1Chart
    Protected Friend WithEvents GridSegmentData As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SPVTableABC As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPABCTable As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPVGraphABC As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPABCGraph2D As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPVTableABCExpected As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPABCExpectedTable As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPVGraphABCExpected As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPABCExpectedGraph2D As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPVTableABCFound As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPABCFoundTable As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SPVGraph2DABCFound As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPABCFoundGraph2D As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents SuperTabPage1 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents PanelRangeSettings As System.Windows.Forms.Panel
    Friend WithEvents ButtonApplyRange As System.Windows.Forms.Button
    Friend WithEvents ButtonSelectForeColor As CydalioButton
    Friend WithEvents ButtonSelectBackColor As CydalioButton
    Friend WithEvents ButtonSelectFont As CydalioButton
    Friend WithEvents TextBoxMinimumForeColorHeader As System.Windows.Forms.TextBox
End Class
End Namespace
