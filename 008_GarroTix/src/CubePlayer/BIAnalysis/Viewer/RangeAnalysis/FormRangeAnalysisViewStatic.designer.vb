Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRangeAnalysisViewStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPSimulationSource As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage3 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage4 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GBAvailableStyles As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents CydalioCaptionBar1 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents ChartControl3D As C1.Win.C1Chart3D.C1Chart3D
    Friend WithEvents RGRun As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBRun As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SuperTabPage5 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents SuperTabPage6 As GarroTix.Controls.ControlBase.SuperTabPage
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
    Friend WithEvents RGLowArea As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RTLASegments As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLLowSegments As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator11 As C1.Win.C1Ribbon.RibbonSeparator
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
    Friend WithEvents RBUncheckAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SBPanelStatus As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator12 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RGExport As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBExportExcel As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBRangeSettings As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonToggleGroup1 As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RBRangeSettings1 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBRangeSettings2 As C1.Win.C1Ribbon.RibbonToggleButton
End Class
End Namespace
