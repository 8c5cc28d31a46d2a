Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Input
Imports C1.Win.C1Chart
Imports GarroTix.Controls.ControlBase

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Partial Class FormRangeAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm


#Region "Variables"

        Friend WithEvents CPRibbon As C1.Win.C1Ribbon.C1Ribbon
        Friend WithEvents RibbonApplicationMenu1 As C1.Win.C1Ribbon.RibbonApplicationMenu
        Friend WithEvents RibbonConfigToolBar1 As C1.Win.C1Ribbon.RibbonConfigToolBar
        Friend WithEvents RibbonQat1 As C1.Win.C1Ribbon.RibbonQat
        Friend WithEvents RibbonTab1 As C1.Win.C1Ribbon.RibbonTab
        Friend WithEvents RGActiveMeasure As C1.Win.C1Ribbon.RibbonGroup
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
        Friend WithEvents Splitter1 As Splitter
        Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
        Friend WithEvents STPSimulationSource As GarroTix.Controls.ControlBase.SuperTabPage
        Friend WithEvents SuperTabPage3 As GarroTix.Controls.ControlBase.SuperTabPage
        Friend WithEvents SuperTabPage4 As GarroTix.Controls.ControlBase.SuperTabPage
        Friend WithEvents GBAvailableStyles As GarroTix.Controls.ControlBase.CydalioCaptionBar
        Friend WithEvents CydalioCaptionBar1 As GarroTix.Controls.ControlBase.CydalioCaptionBar
        Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
        Friend WithEvents ChartControl3D As C1.Win.C1Chart3D.C1Chart3D
        Friend WithEvents RGRun As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents RBRun As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents SuperTabPage5 As GarroTix.Controls.ControlBase.SuperTabPage
        Friend WithEvents DialogSelectColor As ColorDialog
        Friend WithEvents DialogSelectFont As FontDialog
        Friend WithEvents SuperTabPage6 As GarroTix.Controls.ControlBase.SuperTabPage
        Protected Friend WithEvents Graph2DSeriesX As C1.Win.C1Chart.C1Chart
        Protected Friend WithEvents GridRangeSelected As C1.Win.C1FlexGrid.C1FlexGrid
        Friend WithEvents PanelRangeSettings As System.Windows.Forms.Panel
        Friend WithEvents RGRange As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents RBAddRange As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents C1MaximumValue As C1.Win.C1Input.C1NumericEdit
        Friend WithEvents LabelMaxValue As System.Windows.Forms.Label
        Friend WithEvents C1MinimumValue As C1.Win.C1Input.C1NumericEdit
        Friend WithEvents LabelMinValue As System.Windows.Forms.Label
        Friend WithEvents CydalioCaptionBar2 As GarroTix.Controls.ControlBase.CydalioCaptionBar
        Friend WithEvents ButtonSelectForeColor As GarroTix.CubePlayer.Viewer.CydalioButton
        Friend WithEvents ButtonSelectBackColor As GarroTix.CubePlayer.Viewer.CydalioButton
        Friend WithEvents ButtonSelectFont As GarroTix.CubePlayer.Viewer.CydalioButton
        Friend WithEvents TextBoxMinimumForeColorHeader As System.Windows.Forms.TextBox
        Friend WithEvents TextBoxMinimumBackColorHeader As System.Windows.Forms.TextBox
        Friend WithEvents TextBoxMinimumFontHeader As System.Windows.Forms.TextBox
        Friend WithEvents LabelMinForeColor As System.Windows.Forms.Label
        Friend WithEvents LabelMinBackColor As System.Windows.Forms.Label
        Friend WithEvents LabelMinFont As System.Windows.Forms.Label
        Friend WithEvents ButtonApplyRange As System.Windows.Forms.Button
        Friend WithEvents RBDeleteRange As C1.Win.C1Ribbon.RibbonButton
        Friend WithEvents txtGroupName As System.Windows.Forms.TextBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents PanelRangeData As System.Windows.Forms.Panel
        Friend WithEvents CydalioCaptionBar3 As GarroTix.Controls.ControlBase.CydalioCaptionBar
        Protected Friend WithEvents GridRange As C1.Win.C1FlexGrid.C1FlexGrid
        Friend WithEvents RGLowArea As C1.Win.C1Ribbon.RibbonGroup
        Friend WithEvents RTLASegments As C1.Win.C1Ribbon.RibbonToolBar
        Friend WithEvents RLLowSegments As C1.Win.C1Ribbon.RibbonLabel
        Friend WithEvents RibbonSeparator11 As C1.Win.C1Ribbon.RibbonSeparator
#End Region

    End Class
End Namespace
