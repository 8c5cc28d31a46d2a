' The layout of FormDistributionAnalysisView: the same controls, names and layout as
' StaticFormDistributionAnalysisView.Designer.vb (whose form name is FormDistributionAnalysisView), so it reads that form's resources.
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Class FormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StaticFormDistributionAnalysisView))
        Me.CPRibbon = New C1.Win.C1Ribbon.C1Ribbon
        Me.RibbonApplicationMenu1 = New C1.Win.C1Ribbon.RibbonApplicationMenu
        Me.RibbonConfigToolBar1 = New C1.Win.C1Ribbon.RibbonConfigToolBar
        Me.RibbonQat1 = New C1.Win.C1Ribbon.RibbonQat
        Me.RibbonTab1 = New C1.Win.C1Ribbon.RibbonTab
        Me.RibbonGroup1 = New C1.Win.C1Ribbon.RibbonGroup
        Me.RMSelectedMeasure = New C1.Win.C1Ribbon.RibbonMenu
        Me.RGLowArea = New C1.Win.C1Ribbon.RibbonGroup
        Me.RTLASegments = New C1.Win.C1Ribbon.RibbonToolBar
        Me.RLLowSegments = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator1 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RTGLASegments = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.RTBLASegments_5 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBLASegments_10 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBLASegments_15 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBLASegments_20 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBLASegments_25 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTLAColor = New C1.Win.C1Ribbon.RibbonToolBar
        Me.RibbonLabel6 = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator2 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RCPLAColor = New C1.Win.C1Ribbon.RibbonColorPicker
        Me.RGHighArea = New C1.Win.C1Ribbon.RibbonGroup
        Me.RTHASegments = New C1.Win.C1Ribbon.RibbonToolBar
        Me.RLHASegments = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator11 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RTGHASegments = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.RTBHASegments_5 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBHASegments_10 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBHASegments_15 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBHASegments_20 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBHASegments_25 = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTHAColor = New C1.Win.C1Ribbon.RibbonToolBar
        Me.RLHAColor = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator21 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RCPHAColor = New C1.Win.C1Ribbon.RibbonColorPicker
        Me.RGReferencePoint = New C1.Win.C1Ribbon.RibbonGroup
        Me.RTBParameter = New C1.Win.C1Ribbon.RibbonToolBar
        Me.RLParameters = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator3 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RMParameters = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTGParameters = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.RBParameters_Mean = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_Median = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_0315_Average = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_1685_Average = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_005_Average = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_195Average = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_Average_STdDev = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_Average_And_StdDev = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_Average_3_StdDev = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_Average_And_3_StdDev = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_20_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_40_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_60_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RBParameters_80_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBReferenceColor = New C1.Win.C1Ribbon.RibbonToolBar
        Me.RLReferenceColor = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator211 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RCPReferenceColor = New C1.Win.C1Ribbon.RibbonColorPicker
        Me.RGRangeGraph = New C1.Win.C1Ribbon.RibbonGroup
        Me.RibbonToggleGroup11 = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.RTBGraph2DBarX = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBGraph2DLineX = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBGraph2DAreaX = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RGExport = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBExportExcel = New C1.Win.C1Ribbon.RibbonButton
        Me.RGOptions = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBCheckAll = New C1.Win.C1Ribbon.RibbonButton
        Me.RBUncheckAll = New C1.Win.C1Ribbon.RibbonButton
        Me.RibbonSeparator9 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RBRun = New C1.Win.C1Ribbon.RibbonButton
        Me.RLMinimum = New C1.Win.C1Ribbon.RibbonLabel
        Me.RLMaximum = New C1.Win.C1Ribbon.RibbonLabel
        Me.RLAverage = New C1.Win.C1Ribbon.RibbonLabel
        Me.CPStatusbar = New C1.Win.C1Ribbon.C1StatusBar
        Me.SBPanelStatus = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator10 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelProgressBar = New C1.Win.C1Ribbon.RibbonProgressBar
        Me.RibbonSeparator5 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonSeparator6 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonSeparator7 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonSeparator8 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RLStdDev = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator4 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RLReferenceValue = New C1.Win.C1Ribbon.RibbonLabel
        Me.TabLeft = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.SuperTabPage2 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GridRange = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SuperTabPage5 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Graph2DRange = New C1.Win.C1Chart.C1Chart
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.TabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.SuperTabPage3 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.GBAvailableStyles = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.SuperTabPage4 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ChartControl3D = New C1.Win.C1Chart3D.C1Chart3D
        Me.CydalioCaptionBar1 = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.SuperTabPage1 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.MainPanelGroup = New GarroTix.Controls.SmartPanel.SmartPanelGrouper
        Me.SPVTable = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPTable = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.GridRangeAnalysis = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.CydalioCaptionBar2 = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.SPVGraph = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPGraph = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.Graph2DRangeAnalysis = New C1.Win.C1Chart.C1Chart
        Me.CydalioCaptionBar3 = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CPStatusbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage2.SuspendLayout()
        CType(Me.GridRange, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage5.SuspendLayout()
        CType(Me.Graph2DRange, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage3.SuspendLayout()
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage4.SuspendLayout()
        CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage1.SuspendLayout()
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanelGroup.SuspendLayout()
        CType(Me.SPVTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVTable.SuspendLayout()
        Me.SPTable.SuspendLayout()
        CType(Me.GridRangeAnalysis, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SPVGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVGraph.SuspendLayout()
        Me.SPGraph.SuspendLayout()
        CType(Me.Graph2DRangeAnalysis, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CPRibbon
        '
        Me.CPRibbon.ApplicationMenuHolder = Me.RibbonApplicationMenu1
        Me.CPRibbon.ConfigToolBarHolder = Me.RibbonConfigToolBar1
        Me.CPRibbon.Location = New System.Drawing.Point(0, 0)
        Me.CPRibbon.Name = "CPRibbon"
        Me.CPRibbon.QatHolder = Me.RibbonQat1
        Me.CPRibbon.Size = New System.Drawing.Size(887, 142)
        Me.CPRibbon.TabIndex = 21
        Me.CPRibbon.Tabs.Add(Me.RibbonTab1)
        '
        'RibbonApplicationMenu1
        '
        Me.RibbonApplicationMenu1.ID = "RibbonApplicationMenu1"
        Me.RibbonApplicationMenu1.Visible = False
        '
        'RibbonConfigToolBar1
        '
        Me.RibbonConfigToolBar1.ID = "RibbonConfigToolBar1"
        '
        'RibbonQat1
        '
        Me.RibbonQat1.ID = "RibbonQat1"
        '
        'RibbonTab1
        '
        Me.RibbonTab1.Groups.Add(Me.RibbonGroup1)
        Me.RibbonTab1.Groups.Add(Me.RGLowArea)
        Me.RibbonTab1.Groups.Add(Me.RGHighArea)
        Me.RibbonTab1.Groups.Add(Me.RGReferencePoint)
        Me.RibbonTab1.Groups.Add(Me.RGRangeGraph)
        Me.RibbonTab1.Groups.Add(Me.RGExport)
        Me.RibbonTab1.Groups.Add(Me.RGOptions)
        Me.RibbonTab1.ID = "RibbonTab1"
        Me.RibbonTab1.Text = "Home"
        '
        'RibbonGroup1
        '
        Me.RibbonGroup1.ID = "RibbonGroup1"
        Me.RibbonGroup1.Items.Add(Me.RMSelectedMeasure)
        Me.RibbonGroup1.Text = "Select"
        '
        'RMSelectedMeasure
        '
        Me.RMSelectedMeasure.ID = "RMSelectedMeasure"
        Me.RMSelectedMeasure.Text = "Measure"
        Me.RMSelectedMeasure.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RGLowArea
        '
        Me.RGLowArea.ID = "RGLowArea"
        Me.RGLowArea.Items.Add(Me.RTLASegments)
        Me.RGLowArea.Items.Add(Me.RTLAColor)
        Me.RGLowArea.Text = "Low Area"
        '
        'RTLASegments
        '
        Me.RTLASegments.ID = "RTLASegments"
        Me.RTLASegments.Items.Add(Me.RLLowSegments)
        Me.RTLASegments.Items.Add(Me.RibbonSeparator1)
        Me.RTLASegments.Items.Add(Me.RTGLASegments)
        '
        'RLLowSegments
        '
        Me.RLLowSegments.ID = "RLLowSegments"
        Me.RLLowSegments.Text = "Segments"
        '
        'RibbonSeparator1
        '
        Me.RibbonSeparator1.ID = "RibbonSeparator1"
        '
        'RTGLASegments
        '
        Me.RTGLASegments.ID = "RTGLASegments"
        Me.RTGLASegments.Items.Add(Me.RTBLASegments_5)
        Me.RTGLASegments.Items.Add(Me.RTBLASegments_10)
        Me.RTGLASegments.Items.Add(Me.RTBLASegments_15)
        Me.RTGLASegments.Items.Add(Me.RTBLASegments_20)
        Me.RTGLASegments.Items.Add(Me.RTBLASegments_25)
        '
        'RTBLASegments_5
        '
        Me.RTBLASegments_5.ID = "RTBLASegments_5"
        Me.RTBLASegments_5.Pressed = True
        Me.RTBLASegments_5.Text = "5"
        '
        'RTBLASegments_10
        '
        Me.RTBLASegments_10.ID = "RTBLASegments_10"
        Me.RTBLASegments_10.Text = "10"
        '
        'RTBLASegments_15
        '
        Me.RTBLASegments_15.ID = "RTBLASegments_15"
        Me.RTBLASegments_15.Text = "15"
        '
        'RTBLASegments_20
        '
        Me.RTBLASegments_20.ID = "RTBLASegments_20"
        Me.RTBLASegments_20.Text = "20"
        '
        'RTBLASegments_25
        '
        Me.RTBLASegments_25.ID = "RTBLASegments_25"
        Me.RTBLASegments_25.Text = "25"
        '
        'RTLAColor
        '
        Me.RTLAColor.ID = "RTLAColor"
        Me.RTLAColor.Items.Add(Me.RibbonLabel6)
        Me.RTLAColor.Items.Add(Me.RibbonSeparator2)
        Me.RTLAColor.Items.Add(Me.RCPLAColor)
        '
        'RibbonLabel6
        '
        Me.RibbonLabel6.ID = "RibbonLabel6"
        Me.RibbonLabel6.Text = "End Color"
        '
        'RibbonSeparator2
        '
        Me.RibbonSeparator2.ID = "RibbonSeparator2"
        '
        'RCPLAColor
        '
        Me.RCPLAColor.Color = System.Drawing.Color.SteelBlue
        Me.RCPLAColor.ID = "RCPLAColor"
        Me.RCPLAColor.SmallImage = CType(resources.GetObject("RCPLAColor.SmallImage"), System.Drawing.Image)
        '
        'RGHighArea
        '
        Me.RGHighArea.ID = "RGHighArea"
        Me.RGHighArea.Items.Add(Me.RTHASegments)
        Me.RGHighArea.Items.Add(Me.RTHAColor)
        Me.RGHighArea.Text = "High Area"
        '
        'RTHASegments
        '
        Me.RTHASegments.ID = "RTHASegments"
        Me.RTHASegments.Items.Add(Me.RLHASegments)
        Me.RTHASegments.Items.Add(Me.RibbonSeparator11)
        Me.RTHASegments.Items.Add(Me.RTGHASegments)
        '
        'RLHASegments
        '
        Me.RLHASegments.ID = "RLHASegments"
        Me.RLHASegments.Text = "Segments"
        '
        'RibbonSeparator11
        '
        Me.RibbonSeparator11.ID = "RibbonSeparator11"
        '
        'RTGHASegments
        '
        Me.RTGHASegments.ID = "RTGHASegments"
        Me.RTGHASegments.Items.Add(Me.RTBHASegments_5)
        Me.RTGHASegments.Items.Add(Me.RTBHASegments_10)
        Me.RTGHASegments.Items.Add(Me.RTBHASegments_15)
        Me.RTGHASegments.Items.Add(Me.RTBHASegments_20)
        Me.RTGHASegments.Items.Add(Me.RTBHASegments_25)
        '
        'RTBHASegments_5
        '
        Me.RTBHASegments_5.ID = "RTBHASegments_5"
        Me.RTBHASegments_5.Pressed = True
        Me.RTBHASegments_5.Text = "5"
        '
        'RTBHASegments_10
        '
        Me.RTBHASegments_10.ID = "RTBHASegments_10"
        Me.RTBHASegments_10.Text = "10"
        '
        'RTBHASegments_15
        '
        Me.RTBHASegments_15.ID = "RTBHASegments_15"
        Me.RTBHASegments_15.Text = "15"
        '
        'RTBHASegments_20
        '
        Me.RTBHASegments_20.ID = "RTBHASegments_20"
        Me.RTBHASegments_20.Text = "20"
        '
        'RTBHASegments_25
        '
        Me.RTBHASegments_25.ID = "RTBHASegments_25"
        Me.RTBHASegments_25.Text = "25"
        '
        'RTHAColor
        '
        Me.RTHAColor.ID = "RTHAColor"
        Me.RTHAColor.Items.Add(Me.RLHAColor)
        Me.RTHAColor.Items.Add(Me.RibbonSeparator21)
        Me.RTHAColor.Items.Add(Me.RCPHAColor)
        '
        'RLHAColor
        '
        Me.RLHAColor.ID = "RLHAColor"
        Me.RLHAColor.Text = "End Color"
        '
        'RibbonSeparator21
        '
        Me.RibbonSeparator21.ID = "RibbonSeparator21"
        '
        'RCPHAColor
        '
        Me.RCPHAColor.Color = System.Drawing.Color.Red
        Me.RCPHAColor.ID = "RCPHAColor"
        Me.RCPHAColor.SmallImage = CType(resources.GetObject("RCPHAColor.SmallImage"), System.Drawing.Image)
        '
        'RGReferencePoint
        '
        Me.RGReferencePoint.ID = "RGReferencePoint"
        Me.RGReferencePoint.Items.Add(Me.RTBParameter)
        Me.RGReferencePoint.Items.Add(Me.RTBReferenceColor)
        Me.RGReferencePoint.Text = "Reference Point"
        '
        'RTBParameter
        '
        Me.RTBParameter.ID = "RTBParameter"
        Me.RTBParameter.Items.Add(Me.RLParameters)
        Me.RTBParameter.Items.Add(Me.RibbonSeparator3)
        Me.RTBParameter.Items.Add(Me.RMParameters)
        '
        'RLParameters
        '
        Me.RLParameters.ID = "RLParameters"
        Me.RLParameters.Text = "Parameter"
        '
        'RibbonSeparator3
        '
        Me.RibbonSeparator3.ID = "RibbonSeparator3"
        '
        'RMParameters
        '
        Me.RMParameters.ID = "RMParameters"
        Me.RMParameters.Items.Add(Me.RTGParameters)
        Me.RMParameters.Text = "Mean"
        '
        'RTGParameters
        '
        Me.RTGParameters.ID = "RTGParameters"
        Me.RTGParameters.Items.Add(Me.RBParameters_Mean)
        Me.RTGParameters.Items.Add(Me.RBParameters_Median)
        Me.RTGParameters.Items.Add(Me.RBParameters_0315_Average)
        Me.RTGParameters.Items.Add(Me.RBParameters_1685_Average)
        Me.RTGParameters.Items.Add(Me.RBParameters_005_Average)
        Me.RTGParameters.Items.Add(Me.RBParameters_195Average)
        Me.RTGParameters.Items.Add(Me.RBParameters_Average_STdDev)
        Me.RTGParameters.Items.Add(Me.RBParameters_Average_And_StdDev)
        Me.RTGParameters.Items.Add(Me.RBParameters_Average_3_StdDev)
        Me.RTGParameters.Items.Add(Me.RBParameters_Average_And_3_StdDev)
        Me.RTGParameters.Items.Add(Me.RBParameters_20_Maximum)
        Me.RTGParameters.Items.Add(Me.RBParameters_40_Maximum)
        Me.RTGParameters.Items.Add(Me.RBParameters_60_Maximum)
        Me.RTGParameters.Items.Add(Me.RBParameters_80_Maximum)
        '
        'RBParameters_Mean
        '
        Me.RBParameters_Mean.ID = "RBParameters_Mean"
        Me.RBParameters_Mean.Pressed = True
        Me.RBParameters_Mean.Text = "Mean"
        '
        'RBParameters_Median
        '
        Me.RBParameters_Median.ID = "RBParameters_Median"
        Me.RBParameters_Median.Text = "Median"
        '
        'RBParameters_0315_Average
        '
        Me.RBParameters_0315_Average.ID = "RBParameters_0315_Average"
        Me.RBParameters_0315_Average.Text = "0.315 average"
        '
        'RBParameters_1685_Average
        '
        Me.RBParameters_1685_Average.ID = "RBParameters_1685_Average"
        Me.RBParameters_1685_Average.Text = "1.685 average"
        '
        'RBParameters_005_Average
        '
        Me.RBParameters_005_Average.ID = "RBParameters_005_Average"
        Me.RBParameters_005_Average.Text = "0.05 average"
        '
        'RBParameters_195Average
        '
        Me.RBParameters_195Average.ID = "RBParameters_195Average"
        Me.RBParameters_195Average.Text = "1.95 average"
        '
        'RBParameters_Average_STdDev
        '
        Me.RBParameters_Average_STdDev.ID = "RBParameters_Average_STdDev"
        Me.RBParameters_Average_STdDev.Text = "Average - StdDev"
        '
        'RBParameters_Average_And_StdDev
        '
        Me.RBParameters_Average_And_StdDev.ID = "RBParameters_Average_And_StdDev"
        Me.RBParameters_Average_And_StdDev.Text = "Average + StdDev"
        '
        'RBParameters_Average_3_StdDev
        '
        Me.RBParameters_Average_3_StdDev.ID = "RBParameters_Average_3_StdDev"
        Me.RBParameters_Average_3_StdDev.Text = "Average - 3 StdDev"
        '
        'RBParameters_Average_And_3_StdDev
        '
        Me.RBParameters_Average_And_3_StdDev.ID = "RBParameters_Average_And_3_StdDev"
        Me.RBParameters_Average_And_3_StdDev.Text = "Average + 3 StdDev"
        '
        'RBParameters_20_Maximum
        '
        Me.RBParameters_20_Maximum.ID = "RBParameters_20_Maximum"
        Me.RBParameters_20_Maximum.Text = "20% maximum"
        '
        'RBParameters_40_Maximum
        '
        Me.RBParameters_40_Maximum.ID = "RBParameters_40_Maximum"
        Me.RBParameters_40_Maximum.Text = "40% maximum"
        '
        'RBParameters_60_Maximum
        '
        Me.RBParameters_60_Maximum.ID = "RBParameters_60_Maximum"
        Me.RBParameters_60_Maximum.Text = "60% maximum"
        '
        'RBParameters_80_Maximum
        '
        Me.RBParameters_80_Maximum.ID = "RBParameters_80_Maximum"
        Me.RBParameters_80_Maximum.Text = "80% maximum"
        '
        'RTBReferenceColor
        '
        Me.RTBReferenceColor.ID = "RTBReferenceColor"
        Me.RTBReferenceColor.Items.Add(Me.RLReferenceColor)
        Me.RTBReferenceColor.Items.Add(Me.RibbonSeparator211)
        Me.RTBReferenceColor.Items.Add(Me.RCPReferenceColor)
        '
        'RLReferenceColor
        '
        Me.RLReferenceColor.ID = "RLReferenceColor"
        Me.RLReferenceColor.Text = "Color"
        '
        'RibbonSeparator211
        '
        Me.RibbonSeparator211.ID = "RibbonSeparator211"
        '
        'RCPReferenceColor
        '
        Me.RCPReferenceColor.Color = System.Drawing.Color.LightYellow
        Me.RCPReferenceColor.ID = "RCPReferenceColor"
        Me.RCPReferenceColor.SmallImage = CType(resources.GetObject("RCPReferenceColor.SmallImage"), System.Drawing.Image)
        '
        'RGRangeGraph
        '
        Me.RGRangeGraph.ID = "RGRangeGraph"
        Me.RGRangeGraph.Items.Add(Me.RibbonToggleGroup11)
        Me.RGRangeGraph.Text = "Range Graph"
        '
        'RibbonToggleGroup11
        '
        Me.RibbonToggleGroup11.ID = "RibbonToggleGroup11"
        Me.RibbonToggleGroup11.Items.Add(Me.RTBGraph2DBarX)
        Me.RibbonToggleGroup11.Items.Add(Me.RTBGraph2DLineX)
        Me.RibbonToggleGroup11.Items.Add(Me.RTBGraph2DAreaX)
        '
        'RTBGraph2DBarX
        '
        Me.RTBGraph2DBarX.ID = "RTBGraph2DBarX"
        Me.RTBGraph2DBarX.Text = "Bar"
        Me.RTBGraph2DBarX.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RTBGraph2DLineX
        '
        Me.RTBGraph2DLineX.ID = "RTBGraph2DLineX"
        Me.RTBGraph2DLineX.Pressed = True
        Me.RTBGraph2DLineX.Text = "Plot/ Line"
        Me.RTBGraph2DLineX.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RTBGraph2DAreaX
        '
        Me.RTBGraph2DAreaX.ID = "RTBGraph2DAreaX"
        Me.RTBGraph2DAreaX.Text = "Area"
        Me.RTBGraph2DAreaX.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RGExport
        '
        Me.RGExport.ID = "RGExport"
        Me.RGExport.Items.Add(Me.RBExportExcel)
        Me.RGExport.Text = "Export"
        '
        'RBExportExcel
        '
        Me.RBExportExcel.ID = "RBExportExcel"
        Me.RBExportExcel.Text = "Excel"
        Me.RBExportExcel.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RGOptions
        '
        Me.RGOptions.ID = "RGOptions"
        Me.RGOptions.Items.Add(Me.RBCheckAll)
        Me.RGOptions.Items.Add(Me.RBUncheckAll)
        Me.RGOptions.Items.Add(Me.RibbonSeparator9)
        Me.RGOptions.Items.Add(Me.RBRun)
        Me.RGOptions.Text = "Options"
        '
        'RBCheckAll
        '
        Me.RBCheckAll.ID = "RBCheckAll"
        Me.RBCheckAll.Text = "Check All"
        '
        'RBUncheckAll
        '
        Me.RBUncheckAll.ID = "RBUncheckAll"
        Me.RBUncheckAll.Text = "Uncheck All"
        '
        'RibbonSeparator9
        '
        Me.RibbonSeparator9.ID = "RibbonSeparator9"
        '
        'RBRun
        '
        Me.RBRun.ID = "RBRun"
        Me.RBRun.Text = "Run"
        Me.RBRun.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.ImageAboveText
        '
        'RLMinimum
        '
        Me.RLMinimum.ID = "RLMinimum"
        Me.RLMinimum.Text = "Minimum"
        '
        'RLMaximum
        '
        Me.RLMaximum.ID = "RLMaximum"
        Me.RLMaximum.Text = "Maximum"
        '
        'RLAverage
        '
        Me.RLAverage.ID = "RLAverage"
        Me.RLAverage.Text = "Average"
        '
        'CPStatusbar
        '
        Me.CPStatusbar.LeftPaneItems.Add(Me.SBPanelStatus)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator10)
        Me.CPStatusbar.LeftPaneItems.Add(Me.SBPanelProgressBar)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator5)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RLMinimum)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator6)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RLMaximum)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator7)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RLAverage)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator8)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RLStdDev)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator4)
        Me.CPStatusbar.LeftPaneItems.Add(Me.RLReferenceValue)
        Me.CPStatusbar.Location = New System.Drawing.Point(0, 660)
        Me.CPStatusbar.Name = "CPStatusbar"
        Me.CPStatusbar.Size = New System.Drawing.Size(887, 22)
        Me.CPStatusbar.TabIndex = 22
        '
        'SBPanelStatus
        '
        Me.SBPanelStatus.ID = "SBPanelStatus"
        Me.SBPanelStatus.Text = "Ready"
        '
        'RibbonSeparator10
        '
        Me.RibbonSeparator10.ID = "RibbonSeparator10"
        '
        'SBPanelProgressBar
        '
        Me.SBPanelProgressBar.ID = "SBPanelProgressBar"
        '
        'RibbonSeparator5
        '
        Me.RibbonSeparator5.ID = "RibbonSeparator5"
        '
        'RibbonSeparator6
        '
        Me.RibbonSeparator6.ID = "RibbonSeparator6"
        '
        'RibbonSeparator7
        '
        Me.RibbonSeparator7.ID = "RibbonSeparator7"
        '
        'RibbonSeparator8
        '
        Me.RibbonSeparator8.ID = "RibbonSeparator8"
        '
        'RLStdDev
        '
        Me.RLStdDev.ID = "RLStdDev"
        Me.RLStdDev.Text = "StdDev"
        '
        'RibbonSeparator4
        '
        Me.RibbonSeparator4.ID = "RibbonSeparator4"
        '
        'RLReferenceValue
        '
        Me.RLReferenceValue.ID = "RLReferenceValue"
        Me.RLReferenceValue.Text = "Value"
        '
        'TabLeft
        '
        Me.TabLeft.BackColor = System.Drawing.SystemColors.Control
        Me.TabLeft.BoldSelected = True
        Me.TabLeft.ControlBottomOffset = 0
        Me.TabLeft.ControlLeftOffset = 0
        Me.TabLeft.ControlRightOffset = 0
        Me.TabLeft.ControlTopOffset = 0
        Me.TabLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.TabLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.TabLeft.DrawBorder = False
        Me.TabLeft.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.TabLeft.DrawSeperator = True
        Me.TabLeft.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabLeft.HeaderEndColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.TabLeft.HeaderForeColor = System.Drawing.Color.Black
        Me.TabLeft.HeaderStartColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TabLeft.HideTabs = False
        Me.TabLeft.ImageList = Nothing
        Me.TabLeft.Location = New System.Drawing.Point(0, 142)
        Me.TabLeft.Name = "TabLeft"
        Me.TabLeft.PositionTop = False
        Me.TabLeft.RecordFocus = True
        Me.TabLeft.SelectedPageIndex = 1
        Me.TabLeft.SelectedTabPage = Me.SuperTabPage2
        Me.TabLeft.ShrinkPagesToFit = True
        Me.TabLeft.Size = New System.Drawing.Size(250, 518)
        Me.TabLeft.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.VS2005
        Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage5)
        Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage2)
        Me.TabLeft.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.TabLeft.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabLeft.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabLeft.TabIndex = 23
        Me.TabLeft.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.SMONotebook
        Me.TabLeft.TextAlignment = System.Drawing.StringAlignment.Near
        Me.TabLeft.TextColor = System.Drawing.Color.Black
        Me.TabLeft.TextInactiveColor = System.Drawing.Color.Black
        '
        'SuperTabPage2
        '
        Me.SuperTabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.Control = Nothing
        Me.SuperTabPage2.Controls.Add(Me.GridRange)
        Me.SuperTabPage2.DrawBounds = New System.Drawing.Rectangle(1, 449, 248, 23)
        Me.SuperTabPage2.Image = Nothing
        Me.SuperTabPage2.ImageList = Nothing
        Me.SuperTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage2.Name = "SuperTabPage2"
        Me.SuperTabPage2.Selected = True
        Me.SuperTabPage2.Size = New System.Drawing.Size(248, 417)
        Me.SuperTabPage2.StartFocus = Nothing
        Me.SuperTabPage2.TabIndex = 1
        Me.SuperTabPage2.Title = "Options"
        Me.SuperTabPage2.ToolTip = ""
        '
        'GridRange
        '
        Me.GridRange.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridRange.AllowEditing = False
        Me.GridRange.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridRange.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridRange.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridRange.Location = New System.Drawing.Point(0, 0)
        Me.GridRange.Name = "GridRange"
        Me.GridRange.Rows.Count = 0
        Me.GridRange.Rows.DefaultSize = 18
        Me.GridRange.Rows.Fixed = 0
        Me.GridRange.ShowSort = False
        Me.GridRange.Size = New System.Drawing.Size(248, 417)
        Me.GridRange.StyleInfo = resources.GetString("GridRange.StyleInfo")
        Me.GridRange.TabIndex = 19
        '
        'SuperTabPage5
        '
        Me.SuperTabPage5.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage5.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage5.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage5.Control = Nothing
        Me.SuperTabPage5.Controls.Add(Me.Graph2DRange)
        Me.SuperTabPage5.DrawBounds = New System.Drawing.Rectangle(1, 472, 248, 23)
        Me.SuperTabPage5.Image = Nothing
        Me.SuperTabPage5.ImageList = Nothing
        Me.SuperTabPage5.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage5.Name = "SuperTabPage5"
        Me.SuperTabPage5.Selected = False
        Me.SuperTabPage5.Size = New System.Drawing.Size(248, 417)
        Me.SuperTabPage5.StartFocus = Nothing
        Me.SuperTabPage5.TabIndex = 2
        Me.SuperTabPage5.Title = "Ranges Graph"
        Me.SuperTabPage5.ToolTip = ""
        '
        'Graph2DRange
        '
        Me.Graph2DRange.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Graph2DRange.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Graph2DRange.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.Graph2DRange.ForeColor = System.Drawing.Color.Black
        Me.Graph2DRange.Location = New System.Drawing.Point(0, 0)
        Me.Graph2DRange.Name = "Graph2DRange"
        Me.Graph2DRange.PropBag = resources.GetString("Graph2DRange.PropBag")
        Me.Graph2DRange.Size = New System.Drawing.Size(248, 417)
        Me.Graph2DRange.TabIndex = 21
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.Color.SteelBlue
        Me.Splitter1.Location = New System.Drawing.Point(250, 142)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 518)
        Me.Splitter1.TabIndex = 24
        Me.Splitter1.TabStop = False
        '
        'TabMain
        '
        Me.TabMain.BackColor = System.Drawing.SystemColors.Control
        Me.TabMain.BoldSelected = False
        Me.TabMain.ControlBottomOffset = 0
        Me.TabMain.ControlLeftOffset = 0
        Me.TabMain.ControlRightOffset = 0
        Me.TabMain.ControlTopOffset = 0
        Me.TabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMain.DrawBorder = False
        Me.TabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.TabMain.DrawSeperator = False
        Me.TabMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabMain.HeaderEndColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.TabMain.HeaderForeColor = System.Drawing.Color.White
        Me.TabMain.HeaderStartColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TabMain.HideTabs = False
        Me.TabMain.ImageList = Nothing
        Me.TabMain.Location = New System.Drawing.Point(254, 142)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.PositionTop = False
        Me.TabMain.RecordFocus = True
        Me.TabMain.SelectedPageIndex = 0
        Me.TabMain.SelectedTabPage = Me.SuperTabPage3
        Me.TabMain.ShrinkPagesToFit = True
        Me.TabMain.Size = New System.Drawing.Size(633, 518)
        Me.TabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.VS2005
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage3)
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage4)
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage1)
        Me.TabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.TabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMain.TabIndex = 25
        Me.TabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.SMONotebook2
        Me.TabMain.TextAlignment = System.Drawing.StringAlignment.Near
        Me.TabMain.TextColor = System.Drawing.Color.Black
        Me.TabMain.TextInactiveColor = System.Drawing.Color.Black
        '
        'SuperTabPage3
        '
        Me.SuperTabPage3.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage3.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage3.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage3.Control = Nothing
        Me.SuperTabPage3.Controls.Add(Me.GridQueryResults)
        Me.SuperTabPage3.Controls.Add(Me.GBAvailableStyles)
        Me.SuperTabPage3.DrawBounds = New System.Drawing.Rectangle(3, 495, 35, 23)
        Me.SuperTabPage3.Image = Nothing
        Me.SuperTabPage3.ImageList = Nothing
        Me.SuperTabPage3.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage3.Name = "SuperTabPage3"
        Me.SuperTabPage3.Selected = True
        Me.SuperTabPage3.Size = New System.Drawing.Size(631, 493)
        Me.SuperTabPage3.StartFocus = Nothing
        Me.SuperTabPage3.TabIndex = 0
        Me.SuperTabPage3.Title = "Table"
        Me.SuperTabPage3.ToolTip = ""
        '
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridQueryResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridQueryResults.Location = New System.Drawing.Point(0, 22)
        Me.GridQueryResults.Name = "GridQueryResults"
        Me.GridQueryResults.Rows.Count = 0
        Me.GridQueryResults.Rows.DefaultSize = 18
        Me.GridQueryResults.Rows.Fixed = 0
        Me.GridQueryResults.ShowSort = False
        Me.GridQueryResults.Size = New System.Drawing.Size(631, 471)
        Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
        Me.GridQueryResults.TabIndex = 17
        '
        'GBAvailableStyles
        '
        Me.GBAvailableStyles.BackColor = System.Drawing.Color.SteelBlue
        Me.GBAvailableStyles.BackColor1 = System.Drawing.Color.SteelBlue
        Me.GBAvailableStyles.BackColor2 = System.Drawing.Color.SteelBlue
        Me.GBAvailableStyles.Caption = "Table"
        Me.GBAvailableStyles.Dock = System.Windows.Forms.DockStyle.Top
        Me.GBAvailableStyles.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.GBAvailableStyles.ForeColor = System.Drawing.Color.Black
        Me.GBAvailableStyles.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.GBAvailableStyles.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.GBAvailableStyles.ImageMargin = New System.Windows.Forms.Padding(0)
        Me.GBAvailableStyles.img = Nothing
        Me.GBAvailableStyles.Location = New System.Drawing.Point(0, 0)
        Me.GBAvailableStyles.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GBAvailableStyles.Name = "GBAvailableStyles"
        Me.GBAvailableStyles.Size = New System.Drawing.Size(631, 22)
        Me.GBAvailableStyles.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.VS2005
        Me.GBAvailableStyles.TabIndex = 2
        Me.GBAvailableStyles.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.GBAvailableStyles.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.GBAvailableStyles.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'SuperTabPage4
        '
        Me.SuperTabPage4.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage4.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage4.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage4.Control = Nothing
        Me.SuperTabPage4.Controls.Add(Me.ChartControl3D)
        Me.SuperTabPage4.Controls.Add(Me.CydalioCaptionBar1)
        Me.SuperTabPage4.DrawBounds = New System.Drawing.Rectangle(39, 495, 55, 23)
        Me.SuperTabPage4.Image = Nothing
        Me.SuperTabPage4.ImageList = Nothing
        Me.SuperTabPage4.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage4.Name = "SuperTabPage4"
        Me.SuperTabPage4.Selected = False
        Me.SuperTabPage4.Size = New System.Drawing.Size(631, 493)
        Me.SuperTabPage4.StartFocus = Nothing
        Me.SuperTabPage4.TabIndex = 1
        Me.SuperTabPage4.Title = "Graph 3D"
        Me.SuperTabPage4.ToolTip = ""
        '
        'ChartControl3D
        '
        Me.ChartControl3D.BackColor = System.Drawing.Color.White
        Me.ChartControl3D.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartControl3D.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.ChartControl3D.ForeColor = System.Drawing.Color.Black
        Me.ChartControl3D.Location = New System.Drawing.Point(0, 22)
        Me.ChartControl3D.Name = "ChartControl3D"
        Me.ChartControl3D.PropBag = resources.GetString("ChartControl3D.PropBag")
        Me.ChartControl3D.Size = New System.Drawing.Size(631, 471)
        Me.ChartControl3D.TabIndex = 4
        '
        'CydalioCaptionBar1
        '
        Me.CydalioCaptionBar1.BackColor = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar1.BackColor1 = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar1.BackColor2 = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar1.Caption = "Graph"
        Me.CydalioCaptionBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.CydalioCaptionBar1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.CydalioCaptionBar1.ForeColor = System.Drawing.Color.Black
        Me.CydalioCaptionBar1.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.CydalioCaptionBar1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar1.ImageMargin = New System.Windows.Forms.Padding(0)
        Me.CydalioCaptionBar1.img = Nothing
        Me.CydalioCaptionBar1.Location = New System.Drawing.Point(0, 0)
        Me.CydalioCaptionBar1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CydalioCaptionBar1.Name = "CydalioCaptionBar1"
        Me.CydalioCaptionBar1.Size = New System.Drawing.Size(631, 22)
        Me.CydalioCaptionBar1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.VS2005
        Me.CydalioCaptionBar1.TabIndex = 3
        Me.CydalioCaptionBar1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar1.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.CydalioCaptionBar1.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'SuperTabPage1
        '
        Me.SuperTabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.Control = Nothing
        Me.SuperTabPage1.Controls.Add(Me.MainPanelGroup)
        Me.SuperTabPage1.DrawBounds = New System.Drawing.Rectangle(95, 495, 39, 23)
        Me.SuperTabPage1.Image = Nothing
        Me.SuperTabPage1.ImageList = Nothing
        Me.SuperTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage1.Name = "SuperTabPage1"
        Me.SuperTabPage1.Selected = False
        Me.SuperTabPage1.Size = New System.Drawing.Size(631, 493)
        Me.SuperTabPage1.StartFocus = Nothing
        Me.SuperTabPage1.TabIndex = 2
        Me.SuperTabPage1.Title = "Range"
        Me.SuperTabPage1.ToolTip = ""
        '
        'MainPanelGroup
        '
        Me.MainPanelGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MainPanelGroup.ControlBottomOffset = 0
        Me.MainPanelGroup.ControlLeftOffset = 0
        Me.MainPanelGroup.ControlRightOffset = 0
        Me.MainPanelGroup.ControlTopOffset = 0
        Me.MainPanelGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanelGroup.DrawBorder = False
        Me.MainPanelGroup.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.MainPanelGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainPanelGroup.Name = "MainPanelGroup"
        Me.MainPanelGroup.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Vertical
        Me.MainPanelGroup.Size = New System.Drawing.Size(631, 493)
        Me.MainPanelGroup.SmartPanelGroups.Add(Me.SPVTable)
        Me.MainPanelGroup.SmartPanelGroups.Add(Me.SPVGraph)
        Me.MainPanelGroup.SplitterBackColor = System.Drawing.Color.SteelBlue
        Me.MainPanelGroup.SplitterbarSize = 4
        Me.MainPanelGroup.TabIndex = 4
        '
        'SPVTable
        '
        Me.SPVTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVTable.ControlBottomOffset = 0
        Me.SPVTable.ControlLeftOffset = 0
        Me.SPVTable.ControlRightOffset = 0
        Me.SPVTable.ControlTopOffset = 0
        Me.SPVTable.DrawBorder = False
        Me.SPVTable.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVTable.Lag = 0
        Me.SPVTable.Location = New System.Drawing.Point(1, 1)
        Me.SPVTable.Name = "SPVTable"
        Me.SPVTable.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        Me.SPVTable.PanelPercent = New Decimal(New Integer() {5010, 0, 0, 131072})
        Me.SPVTable.Size = New System.Drawing.Size(629, 244)
        Me.SPVTable.SmartPanels.Add(Me.SPTable)
        Me.SPVTable.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVTable.SplitterbarSize = 4
        Me.SPVTable.TabIndex = 0
        Me.SPVTable.Text = "SmartPanelViewer1"
        '
        'SPTable
        '
        Me.SPTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPTable.Controls.Add(Me.GridRangeAnalysis)
        Me.SPTable.Controls.Add(Me.CydalioCaptionBar2)
        Me.SPTable.Lag = 0
        Me.SPTable.Location = New System.Drawing.Point(1, 1)
        Me.SPTable.Name = "SPTable"
        Me.SPTable.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPTable.Size = New System.Drawing.Size(627, 242)
        Me.SPTable.SmartPanelViewer = Me.SPVTable
        Me.SPTable.TabIndex = 0
        '
        'GridRangeAnalysis
        '
        Me.GridRangeAnalysis.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridRangeAnalysis.AllowEditing = False
        Me.GridRangeAnalysis.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridRangeAnalysis.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridRangeAnalysis.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridRangeAnalysis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridRangeAnalysis.Location = New System.Drawing.Point(0, 22)
        Me.GridRangeAnalysis.Name = "GridRangeAnalysis"
        Me.GridRangeAnalysis.Rows.Count = 0
        Me.GridRangeAnalysis.Rows.DefaultSize = 18
        Me.GridRangeAnalysis.Rows.Fixed = 0
        Me.GridRangeAnalysis.ShowSort = False
        Me.GridRangeAnalysis.Size = New System.Drawing.Size(627, 220)
        Me.GridRangeAnalysis.StyleInfo = resources.GetString("GridRangeAnalysis.StyleInfo")
        Me.GridRangeAnalysis.TabIndex = 20
        '
        'CydalioCaptionBar2
        '
        Me.CydalioCaptionBar2.BackColor = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar2.BackColor1 = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar2.BackColor2 = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar2.Caption = "Table"
        Me.CydalioCaptionBar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.CydalioCaptionBar2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.CydalioCaptionBar2.ForeColor = System.Drawing.Color.Black
        Me.CydalioCaptionBar2.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.CydalioCaptionBar2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar2.ImageMargin = New System.Windows.Forms.Padding(0)
        Me.CydalioCaptionBar2.img = Nothing
        Me.CydalioCaptionBar2.Location = New System.Drawing.Point(0, 0)
        Me.CydalioCaptionBar2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CydalioCaptionBar2.Name = "CydalioCaptionBar2"
        Me.CydalioCaptionBar2.Size = New System.Drawing.Size(627, 22)
        Me.CydalioCaptionBar2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.VS2005
        Me.CydalioCaptionBar2.TabIndex = 4
        Me.CydalioCaptionBar2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar2.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.CydalioCaptionBar2.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'SPVGraph
        '
        Me.SPVGraph.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVGraph.ControlBottomOffset = 0
        Me.SPVGraph.ControlLeftOffset = 0
        Me.SPVGraph.ControlRightOffset = 0
        Me.SPVGraph.ControlTopOffset = 0
        Me.SPVGraph.DrawBorder = False
        Me.SPVGraph.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVGraph.Lag = 0
        Me.SPVGraph.Location = New System.Drawing.Point(1, 249)
        Me.SPVGraph.Name = "SPVGraph"
        Me.SPVGraph.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        Me.SPVGraph.PanelPercent = New Decimal(New Integer() {4990, 0, 0, 131072})
        Me.SPVGraph.Size = New System.Drawing.Size(629, 243)
        Me.SPVGraph.SmartPanels.Add(Me.SPGraph)
        Me.SPVGraph.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVGraph.SplitterbarSize = 4
        Me.SPVGraph.TabIndex = 2
        Me.SPVGraph.Text = "SmartPanelViewer2"
        '
        'SPGraph
        '
        Me.SPGraph.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPGraph.Controls.Add(Me.Graph2DRangeAnalysis)
        Me.SPGraph.Controls.Add(Me.CydalioCaptionBar3)
        Me.SPGraph.Lag = 0
        Me.SPGraph.Location = New System.Drawing.Point(1, 1)
        Me.SPGraph.Name = "SPGraph"
        Me.SPGraph.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPGraph.Size = New System.Drawing.Size(627, 241)
        Me.SPGraph.SmartPanelViewer = Me.SPVGraph
        Me.SPGraph.TabIndex = 0
        '
        'Graph2DRangeAnalysis
        '
        Me.Graph2DRangeAnalysis.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Graph2DRangeAnalysis.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Graph2DRangeAnalysis.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.Graph2DRangeAnalysis.ForeColor = System.Drawing.Color.Black
        Me.Graph2DRangeAnalysis.Location = New System.Drawing.Point(0, 22)
        Me.Graph2DRangeAnalysis.Name = "Graph2DRangeAnalysis"
        Me.Graph2DRangeAnalysis.PropBag = resources.GetString("Graph2DRangeAnalysis.PropBag")
        Me.Graph2DRangeAnalysis.Size = New System.Drawing.Size(627, 219)
        Me.Graph2DRangeAnalysis.TabIndex = 21
        '
        'CydalioCaptionBar3
        '
        Me.CydalioCaptionBar3.BackColor = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar3.BackColor1 = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar3.BackColor2 = System.Drawing.Color.SteelBlue
        Me.CydalioCaptionBar3.Caption = "Graph"
        Me.CydalioCaptionBar3.Dock = System.Windows.Forms.DockStyle.Top
        Me.CydalioCaptionBar3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.CydalioCaptionBar3.ForeColor = System.Drawing.Color.Black
        Me.CydalioCaptionBar3.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.CydalioCaptionBar3.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar3.ImageMargin = New System.Windows.Forms.Padding(0)
        Me.CydalioCaptionBar3.img = Nothing
        Me.CydalioCaptionBar3.Location = New System.Drawing.Point(0, 0)
        Me.CydalioCaptionBar3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CydalioCaptionBar3.Name = "CydalioCaptionBar3"
        Me.CydalioCaptionBar3.Size = New System.Drawing.Size(627, 22)
        Me.CydalioCaptionBar3.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.VS2005
        Me.CydalioCaptionBar3.TabIndex = 4
        Me.CydalioCaptionBar3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar3.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.CydalioCaptionBar3.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'FormDistributionAnalysisView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(887, 682)
        Me.Controls.Add(Me.TabMain)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.TabLeft)
        Me.Controls.Add(Me.CPStatusbar)
        Me.Controls.Add(Me.CPRibbon)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormDistributionAnalysisView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CubePlayer 2008 - Distribution Analysis View"
        CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CPStatusbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage2.ResumeLayout(False)
        CType(Me.GridRange, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage5.ResumeLayout(False)
        CType(Me.Graph2DRange, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage3.ResumeLayout(False)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage4.ResumeLayout(False)
        CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage1.ResumeLayout(False)
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanelGroup.ResumeLayout(False)
        CType(Me.SPVTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVTable.ResumeLayout(False)
        Me.SPTable.ResumeLayout(False)
        CType(Me.GridRangeAnalysis, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SPVGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVGraph.ResumeLayout(False)
        Me.SPGraph.ResumeLayout(False)
        CType(Me.Graph2DRangeAnalysis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
