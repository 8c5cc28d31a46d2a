Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisViewStatic
  Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Component Designer generated code "

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
  'using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRangeAnalysisViewStatic))
    Me.CPRibbon = New C1.Win.C1Ribbon.C1Ribbon()
    Me.RibbonApplicationMenu1 = New C1.Win.C1Ribbon.RibbonApplicationMenu()
    Me.RibbonConfigToolBar1 = New C1.Win.C1Ribbon.RibbonConfigToolBar()
    Me.RibbonQat1 = New C1.Win.C1Ribbon.RibbonQat()
    Me.RibbonTab1 = New C1.Win.C1Ribbon.RibbonTab()
    Me.RGActiveMeasure = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RMSelectedMeasure = New C1.Win.C1Ribbon.RibbonMenu()
    Me.RGRange = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RBAddRange = New C1.Win.C1Ribbon.RibbonButton()
    Me.RBDeleteRange = New C1.Win.C1Ribbon.RibbonButton()
    Me.RBAutoRange = New C1.Win.C1Ribbon.RibbonButton()
    Me.RibbonSeparator10 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RBCheckAll = New C1.Win.C1Ribbon.RibbonButton()
    Me.RBUncheckAll = New C1.Win.C1Ribbon.RibbonButton()
    Me.RBRangeSettings = New C1.Win.C1Ribbon.RibbonMenu()
    Me.RibbonToggleGroup1 = New C1.Win.C1Ribbon.RibbonToggleGroup()
    Me.RBRangeSettings1 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBRangeSettings2 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RGRun = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RBRun = New C1.Win.C1Ribbon.RibbonButton()
    Me.RGLowArea = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RTLASegments = New C1.Win.C1Ribbon.RibbonToolBar()
    Me.RLLowSegments = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator11 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RTGLASegments = New C1.Win.C1Ribbon.RibbonToggleGroup()
    Me.RTBLASegments_5 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBLASegments_10 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBLASegments_15 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBLASegments_20 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBLASegments_25 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTLAColor = New C1.Win.C1Ribbon.RibbonToolBar()
    Me.RibbonLabel6 = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator2 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RCPLAColor = New C1.Win.C1Ribbon.RibbonColorPicker()
    Me.RGHighArea = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RTHASegments = New C1.Win.C1Ribbon.RibbonToolBar()
    Me.RLHASegments = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator111 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RTGHASegments = New C1.Win.C1Ribbon.RibbonToggleGroup()
    Me.RTBHASegments_5 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBHASegments_10 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBHASegments_15 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBHASegments_20 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBHASegments_25 = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTHAColor = New C1.Win.C1Ribbon.RibbonToolBar()
    Me.RLHAColor = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator21 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RCPHAColor = New C1.Win.C1Ribbon.RibbonColorPicker()
    Me.RGReferencePoint = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RTBParameter = New C1.Win.C1Ribbon.RibbonToolBar()
    Me.RLParameters = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator3 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RMParameters = New C1.Win.C1Ribbon.RibbonMenu()
    Me.RTGParameters = New C1.Win.C1Ribbon.RibbonToggleGroup()
    Me.RBParameters_Mean = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_Median = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_0315_Average = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_1685_Average = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_005_Average = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_195Average = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_Average_STdDev = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_Average_And_StdDev = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_Average_3_StdDev = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_Average_And_3_StdDev = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_20_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_40_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_60_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RBParameters_80_Maximum = New C1.Win.C1Ribbon.RibbonToggleButton()
    Me.RTBReferenceColor = New C1.Win.C1Ribbon.RibbonToolBar()
    Me.RLReferenceColor = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator211 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RCPReferenceColor = New C1.Win.C1Ribbon.RibbonColorPicker()
    Me.RGExport = New C1.Win.C1Ribbon.RibbonGroup()
    Me.RBExportExcel = New C1.Win.C1Ribbon.RibbonButton()
    Me.RLMinimum = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RLMaximum = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RLAverage = New C1.Win.C1Ribbon.RibbonLabel()
    Me.CPStatusbar = New C1.Win.C1Ribbon.C1StatusBar()
    Me.SBPanelStatus = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator12 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.SBPanelProgressBar = New C1.Win.C1Ribbon.RibbonProgressBar()
    Me.RibbonSeparator5 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RibbonSeparator6 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RibbonSeparator7 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RibbonSeparator8 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RLStdDev = New C1.Win.C1Ribbon.RibbonLabel()
    Me.RibbonSeparator4 = New C1.Win.C1Ribbon.RibbonSeparator()
    Me.RLReferenceValue = New C1.Win.C1Ribbon.RibbonLabel()
    Me.TabLeft = New GarroTix.Controls.ControlBase.SuperTabStandard()
    Me.STPSimulationSource = New GarroTix.Controls.ControlBase.SuperTabPage()
    Me.PanelRangeData = New System.Windows.Forms.Panel()
    Me.GridRange = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.CydalioCaptionBar3 = New GarroTix.Controls.ControlBase.CydalioCaptionBar()
    Me.PanelRangeSettings = New System.Windows.Forms.Panel()
    Me.txtGroupName = New System.Windows.Forms.TextBox()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.ButtonApplyRange = New System.Windows.Forms.Button()
    Me.ButtonSelectForeColor = New GarroTix.CubePlayer.Viewer.CydalioButton()
    Me.ButtonSelectBackColor = New GarroTix.CubePlayer.Viewer.CydalioButton()
    Me.ButtonSelectFont = New GarroTix.CubePlayer.Viewer.CydalioButton()
    Me.TextBoxMinimumForeColorHeader = New System.Windows.Forms.TextBox()
    Me.TextBoxMinimumBackColorHeader = New System.Windows.Forms.TextBox()
    Me.TextBoxMinimumFontHeader = New System.Windows.Forms.TextBox()
    Me.LabelMinForeColor = New System.Windows.Forms.Label()
    Me.LabelMinBackColor = New System.Windows.Forms.Label()
    Me.LabelMinFont = New System.Windows.Forms.Label()
    Me.CydalioCaptionBar2 = New GarroTix.Controls.ControlBase.CydalioCaptionBar()
    Me.C1MaximumValue = New C1.Win.C1Input.C1NumericEdit()
    Me.LabelMaxValue = New System.Windows.Forms.Label()
    Me.C1MinimumValue = New C1.Win.C1Input.C1NumericEdit()
    Me.LabelMinValue = New System.Windows.Forms.Label()
    Me.SuperTabPage6 = New GarroTix.Controls.ControlBase.SuperTabPage()
    Me.GridRangeSelected = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.SuperTabPage5 = New GarroTix.Controls.ControlBase.SuperTabPage()
    Me.Graph2DSeriesX = New C1.Win.C1Chart.C1Chart()
    Me.Splitter1 = New System.Windows.Forms.Splitter()
    Me.TabMain = New GarroTix.Controls.ControlBase.SuperTabStandard()
    Me.SuperTabPage3 = New GarroTix.Controls.ControlBase.SuperTabPage()
    Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid()
    Me.GBAvailableStyles = New GarroTix.Controls.ControlBase.CydalioCaptionBar()
    Me.SuperTabPage4 = New GarroTix.Controls.ControlBase.SuperTabPage()
    Me.ChartControl3D = New C1.Win.C1Chart3D.C1Chart3D()
    Me.CydalioCaptionBar1 = New GarroTix.Controls.ControlBase.CydalioCaptionBar()
    Me.DialogSelectColor = New System.Windows.Forms.ColorDialog()
    Me.DialogSelectFont = New System.Windows.Forms.FontDialog()
    CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.CPStatusbar, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.STPSimulationSource.SuspendLayout()
    Me.PanelRangeData.SuspendLayout()
    CType(Me.GridRange, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PanelRangeSettings.SuspendLayout()
    CType(Me.C1MaximumValue, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.C1MinimumValue, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuperTabPage6.SuspendLayout()
    CType(Me.GridRangeSelected, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuperTabPage5.SuspendLayout()
    CType(Me.Graph2DSeriesX, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuperTabPage3.SuspendLayout()
    CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuperTabPage4.SuspendLayout()
    CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'CPRibbon
    '
    Me.CPRibbon.ApplicationMenuHolder = Me.RibbonApplicationMenu1
    Me.CPRibbon.ConfigToolBarHolder = Me.RibbonConfigToolBar1
    Me.CPRibbon.Location = New System.Drawing.Point(0, 0)
    Me.CPRibbon.Name = "CPRibbon"
    Me.CPRibbon.QatHolder = Me.RibbonQat1
    Me.CPRibbon.Size = New System.Drawing.Size(887, 141)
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
    Me.RibbonTab1.Groups.Add(Me.RGActiveMeasure)
    Me.RibbonTab1.Groups.Add(Me.RGRange)
    Me.RibbonTab1.Groups.Add(Me.RGRun)
    Me.RibbonTab1.Groups.Add(Me.RGLowArea)
    Me.RibbonTab1.Groups.Add(Me.RGHighArea)
    Me.RibbonTab1.Groups.Add(Me.RGReferencePoint)
    Me.RibbonTab1.Groups.Add(Me.RGExport)
    Me.RibbonTab1.ID = "RibbonTab1"
    Me.RibbonTab1.Text = "Home"
    '
    'RGActiveMeasure
    '
    Me.RGActiveMeasure.ID = "RGActiveMeasure"
    Me.RGActiveMeasure.Items.Add(Me.RMSelectedMeasure)
    Me.RGActiveMeasure.Text = "Active"
    '
    'RMSelectedMeasure
    '
    Me.RMSelectedMeasure.ID = "RMSelectedMeasure"
    Me.RMSelectedMeasure.Text = "Measure"
    Me.RMSelectedMeasure.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.Overlay
    '
    'RGRange
    '
    Me.RGRange.ID = "RGRange"
    Me.RGRange.Items.Add(Me.RBAddRange)
    Me.RGRange.Items.Add(Me.RBDeleteRange)
    Me.RGRange.Items.Add(Me.RBAutoRange)
    Me.RGRange.Items.Add(Me.RibbonSeparator10)
    Me.RGRange.Items.Add(Me.RBCheckAll)
    Me.RGRange.Items.Add(Me.RBUncheckAll)
    Me.RGRange.Items.Add(Me.RBRangeSettings)
    Me.RGRange.Text = "Range"
    '
    'RBAddRange
    '
    Me.RBAddRange.ID = "RBAddRange"
    Me.RBAddRange.Text = "Add"
    '
    'RBDeleteRange
    '
    Me.RBDeleteRange.Enabled = False
    Me.RBDeleteRange.ID = "RBDeleteRange"
    Me.RBDeleteRange.Text = "Delete"
    '
    'RBAutoRange
    '
    Me.RBAutoRange.ID = "RBAutoRange"
    Me.RBAutoRange.Text = "Auto"
    '
    'RibbonSeparator10
    '
    Me.RibbonSeparator10.ID = "RibbonSeparator10"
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
    'RBRangeSettings
    '
    Me.RBRangeSettings.ID = "RBRangeSettings"
    Me.RBRangeSettings.Items.Add(Me.RibbonToggleGroup1)
    Me.RBRangeSettings.Text = "Calculation"
    '
    'RibbonToggleGroup1
    '
    Me.RibbonToggleGroup1.ID = "RibbonToggleGroup1"
    Me.RibbonToggleGroup1.Items.Add(Me.RBRangeSettings1)
    Me.RibbonToggleGroup1.Items.Add(Me.RBRangeSettings2)
    '
    'RBRangeSettings1
    '
    Me.RBRangeSettings1.ID = "RBRangeSettings1"
    Me.RBRangeSettings1.Pressed = True
    Me.RBRangeSettings1.Text = "<= X <"
    '
    'RBRangeSettings2
    '
    Me.RBRangeSettings2.ID = "RBRangeSettings2"
    Me.RBRangeSettings2.Text = "< X <="
    '
    'RGRun
    '
    Me.RGRun.ID = "RGRun"
    Me.RGRun.Items.Add(Me.RBRun)
    Me.RGRun.Text = "Options"
    '
    'RBRun
    '
    Me.RBRun.ID = "RBRun"
    Me.RBRun.Text = "Run"
    Me.RBRun.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.Overlay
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
    Me.RTLASegments.Items.Add(Me.RibbonSeparator11)
    Me.RTLASegments.Items.Add(Me.RTGLASegments)
    '
    'RLLowSegments
    '
    Me.RLLowSegments.ID = "RLLowSegments"
    Me.RLLowSegments.Text = "Segments"
    '
    'RibbonSeparator11
    '
    Me.RibbonSeparator11.ID = "RibbonSeparator11"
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
    Me.RCPLAColor.Color = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(180, Byte), Integer))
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
    Me.RTHASegments.Items.Add(Me.RibbonSeparator111)
    Me.RTHASegments.Items.Add(Me.RTGHASegments)
    '
    'RLHASegments
    '
    Me.RLHASegments.ID = "RLHASegments"
    Me.RLHASegments.Text = "Segments"
    '
    'RibbonSeparator111
    '
    Me.RibbonSeparator111.ID = "RibbonSeparator111"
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
    Me.RCPHAColor.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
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
    Me.RCPReferenceColor.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.RCPReferenceColor.ID = "RCPReferenceColor"
    Me.RCPReferenceColor.SmallImage = CType(resources.GetObject("RCPReferenceColor.SmallImage"), System.Drawing.Image)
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
    Me.RBExportExcel.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.Overlay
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
    Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator12)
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
    'RibbonSeparator12
    '
    Me.RibbonSeparator12.ID = "RibbonSeparator12"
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
    Me.TabLeft.Location = New System.Drawing.Point(0, 141)
    Me.TabLeft.Name = "TabLeft"
    Me.TabLeft.PositionTop = False
    Me.TabLeft.RecordFocus = True
    Me.TabLeft.SelectedPageIndex = 2
    Me.TabLeft.SelectedTabPage = Me.STPSimulationSource
    Me.TabLeft.ShrinkPagesToFit = True
    Me.TabLeft.Size = New System.Drawing.Size(230, 519)
    Me.TabLeft.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.UseHeaderStartAndEndColors
    Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage6)
    Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage5)
    Me.TabLeft.SuperTabPages.Add(Me.STPSimulationSource)
    Me.TabLeft.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
    Me.TabLeft.TabBoxInnerColor = System.Drawing.Color.White
    Me.TabLeft.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
    Me.TabLeft.TabIndex = 23
    Me.TabLeft.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.None
    Me.TabLeft.TextAlignment = System.Drawing.StringAlignment.Near
    Me.TabLeft.TextColor = System.Drawing.Color.Black
    Me.TabLeft.TextInactiveColor = System.Drawing.Color.Black
    '
    'STPSimulationSource
    '
    Me.STPSimulationSource.BackColor = System.Drawing.SystemColors.Control
    Me.STPSimulationSource.BackColor1 = System.Drawing.SystemColors.Control
    Me.STPSimulationSource.BackColor2 = System.Drawing.SystemColors.Control
    Me.STPSimulationSource.Control = Nothing
    Me.STPSimulationSource.Controls.Add(Me.PanelRangeData)
    Me.STPSimulationSource.Controls.Add(Me.PanelRangeSettings)
    Me.STPSimulationSource.DrawBounds = New System.Drawing.Rectangle(1, 427, 228, 23)
    Me.STPSimulationSource.Image = Nothing
    Me.STPSimulationSource.ImageList = Nothing
    Me.STPSimulationSource.Location = New System.Drawing.Point(0, 0)
    Me.STPSimulationSource.Name = "STPSimulationSource"
    Me.STPSimulationSource.Selected = True
    Me.STPSimulationSource.Size = New System.Drawing.Size(228, 395)
    Me.STPSimulationSource.StartFocus = Nothing
    Me.STPSimulationSource.TabIndex = 1
    Me.STPSimulationSource.Title = "Options"
    Me.STPSimulationSource.ToolTip = ""
    '
    'PanelRangeData
    '
    Me.PanelRangeData.Controls.Add(Me.GridRange)
    Me.PanelRangeData.Controls.Add(Me.CydalioCaptionBar3)
    Me.PanelRangeData.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PanelRangeData.Location = New System.Drawing.Point(0, 215)
    Me.PanelRangeData.Name = "PanelRangeData"
    Me.PanelRangeData.Size = New System.Drawing.Size(228, 180)
    Me.PanelRangeData.TabIndex = 1
    '
    'GridRange
    '
    Me.GridRange.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.GridRange.AllowEditing = False
    Me.GridRange.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.GridRange.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
    Me.GridRange.ColumnInfo = "0,0,0,0,0,90,Columns:"
    Me.GridRange.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GridRange.Location = New System.Drawing.Point(0, 20)
    Me.GridRange.Name = "GridRange"
    Me.GridRange.Rows.Count = 0
    Me.GridRange.Rows.DefaultSize = 18
    Me.GridRange.Rows.Fixed = 0
    Me.GridRange.ShowSort = False
    Me.GridRange.Size = New System.Drawing.Size(228, 160)
    Me.GridRange.StyleInfo = resources.GetString("GridRange.StyleInfo")
    Me.GridRange.TabIndex = 52
    '
    'CydalioCaptionBar3
    '
    Me.CydalioCaptionBar3.BackColor = System.Drawing.Color.DarkGray
    Me.CydalioCaptionBar3.BackColor1 = System.Drawing.Color.DarkGray
    Me.CydalioCaptionBar3.BackColor2 = System.Drawing.Color.DarkGray
    Me.CydalioCaptionBar3.Caption = "Range Data"
    Me.CydalioCaptionBar3.Dock = System.Windows.Forms.DockStyle.Top
    Me.CydalioCaptionBar3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.CydalioCaptionBar3.ForeColor = System.Drawing.Color.MidnightBlue
    Me.CydalioCaptionBar3.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
    Me.CydalioCaptionBar3.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.CydalioCaptionBar3.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.CydalioCaptionBar3.img = Nothing
    Me.CydalioCaptionBar3.Location = New System.Drawing.Point(0, 0)
    Me.CydalioCaptionBar3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.CydalioCaptionBar3.Name = "CydalioCaptionBar3"
    Me.CydalioCaptionBar3.Size = New System.Drawing.Size(228, 20)
    Me.CydalioCaptionBar3.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.UseBackColors
    Me.CydalioCaptionBar3.TabIndex = 51
    Me.CydalioCaptionBar3.TextAlign = System.Drawing.ContentAlignment.TopCenter
    Me.CydalioCaptionBar3.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
    Me.CydalioCaptionBar3.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
    '
    'PanelRangeSettings
    '
    Me.PanelRangeSettings.BackColor = System.Drawing.Color.WhiteSmoke
    Me.PanelRangeSettings.Controls.Add(Me.txtGroupName)
    Me.PanelRangeSettings.Controls.Add(Me.Label1)
    Me.PanelRangeSettings.Controls.Add(Me.ButtonApplyRange)
    Me.PanelRangeSettings.Controls.Add(Me.ButtonSelectForeColor)
    Me.PanelRangeSettings.Controls.Add(Me.ButtonSelectBackColor)
    Me.PanelRangeSettings.Controls.Add(Me.ButtonSelectFont)
    Me.PanelRangeSettings.Controls.Add(Me.TextBoxMinimumForeColorHeader)
    Me.PanelRangeSettings.Controls.Add(Me.TextBoxMinimumBackColorHeader)
    Me.PanelRangeSettings.Controls.Add(Me.TextBoxMinimumFontHeader)
    Me.PanelRangeSettings.Controls.Add(Me.LabelMinForeColor)
    Me.PanelRangeSettings.Controls.Add(Me.LabelMinBackColor)
    Me.PanelRangeSettings.Controls.Add(Me.LabelMinFont)
    Me.PanelRangeSettings.Controls.Add(Me.CydalioCaptionBar2)
    Me.PanelRangeSettings.Controls.Add(Me.C1MaximumValue)
    Me.PanelRangeSettings.Controls.Add(Me.LabelMaxValue)
    Me.PanelRangeSettings.Controls.Add(Me.C1MinimumValue)
    Me.PanelRangeSettings.Controls.Add(Me.LabelMinValue)
    Me.PanelRangeSettings.Dock = System.Windows.Forms.DockStyle.Top
    Me.PanelRangeSettings.Location = New System.Drawing.Point(0, 0)
    Me.PanelRangeSettings.Name = "PanelRangeSettings"
    Me.PanelRangeSettings.Size = New System.Drawing.Size(228, 215)
    Me.PanelRangeSettings.TabIndex = 0
    '
    'txtGroupName
    '
    Me.txtGroupName.Location = New System.Drawing.Point(44, 25)
    Me.txtGroupName.Name = "txtGroupName"
    Me.txtGroupName.Size = New System.Drawing.Size(150, 21)
    Me.txtGroupName.TabIndex = 89
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(5, 25)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(34, 13)
    Me.Label1.TabIndex = 88
    Me.Label1.Text = "Name"
    '
    'ButtonApplyRange
    '
    Me.ButtonApplyRange.Location = New System.Drawing.Point(116, 188)
    Me.ButtonApplyRange.Name = "ButtonApplyRange"
    Me.ButtonApplyRange.Size = New System.Drawing.Size(68, 23)
    Me.ButtonApplyRange.TabIndex = 87
    Me.ButtonApplyRange.Text = "Apply"
    Me.ButtonApplyRange.UseVisualStyleBackColor = True
    '
    'ButtonSelectForeColor
    '
    Me.ButtonSelectForeColor.AutoSize = True
    Me.ButtonSelectForeColor.BackColor = System.Drawing.Color.Transparent
    Me.ButtonSelectForeColor.Checked = False
    Me.ButtonSelectForeColor.Cursor = System.Windows.Forms.Cursors.Hand
    Me.ButtonSelectForeColor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.ButtonSelectForeColor.ForeColor = System.Drawing.Color.Black
    Me.ButtonSelectForeColor.Image = Nothing
    Me.ButtonSelectForeColor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonSelectForeColor.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.ButtonSelectForeColor.img_back = Nothing
    Me.ButtonSelectForeColor.img_click = Nothing
    Me.ButtonSelectForeColor.img_on = Nothing
    Me.ButtonSelectForeColor.Location = New System.Drawing.Point(178, 162)
    Me.ButtonSelectForeColor.Name = "ButtonSelectForeColor"
    Me.ButtonSelectForeColor.Size = New System.Drawing.Size(16, 13)
    Me.ButtonSelectForeColor.TabIndex = 86
    Me.ButtonSelectForeColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonSelectForeColor.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
    Me.ButtonSelectForeColor.TextMargin = New System.Windows.Forms.Padding(0)
    '
    'ButtonSelectBackColor
    '
    Me.ButtonSelectBackColor.AutoSize = True
    Me.ButtonSelectBackColor.BackColor = System.Drawing.Color.Transparent
    Me.ButtonSelectBackColor.Checked = False
    Me.ButtonSelectBackColor.Cursor = System.Windows.Forms.Cursors.Hand
    Me.ButtonSelectBackColor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.ButtonSelectBackColor.ForeColor = System.Drawing.Color.Black
    Me.ButtonSelectBackColor.Image = Nothing
    Me.ButtonSelectBackColor.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonSelectBackColor.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.ButtonSelectBackColor.img_back = Nothing
    Me.ButtonSelectBackColor.img_click = Nothing
    Me.ButtonSelectBackColor.img_on = Nothing
    Me.ButtonSelectBackColor.Location = New System.Drawing.Point(177, 138)
    Me.ButtonSelectBackColor.Name = "ButtonSelectBackColor"
    Me.ButtonSelectBackColor.Size = New System.Drawing.Size(16, 13)
    Me.ButtonSelectBackColor.TabIndex = 85
    Me.ButtonSelectBackColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonSelectBackColor.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
    Me.ButtonSelectBackColor.TextMargin = New System.Windows.Forms.Padding(0)
    '
    'ButtonSelectFont
    '
    Me.ButtonSelectFont.AutoSize = True
    Me.ButtonSelectFont.BackColor = System.Drawing.Color.Transparent
    Me.ButtonSelectFont.Checked = False
    Me.ButtonSelectFont.Cursor = System.Windows.Forms.Cursors.Hand
    Me.ButtonSelectFont.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.ButtonSelectFont.ForeColor = System.Drawing.Color.Black
    Me.ButtonSelectFont.Image = Nothing
    Me.ButtonSelectFont.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonSelectFont.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.ButtonSelectFont.img_back = Nothing
    Me.ButtonSelectFont.img_click = Nothing
    Me.ButtonSelectFont.img_on = Nothing
    Me.ButtonSelectFont.Location = New System.Drawing.Point(177, 111)
    Me.ButtonSelectFont.Name = "ButtonSelectFont"
    Me.ButtonSelectFont.Size = New System.Drawing.Size(16, 16)
    Me.ButtonSelectFont.TabIndex = 84
    Me.ButtonSelectFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonSelectFont.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
    Me.ButtonSelectFont.TextMargin = New System.Windows.Forms.Padding(0)
    '
    'TextBoxMinimumForeColorHeader
    '
    Me.TextBoxMinimumForeColorHeader.BackColor = System.Drawing.SystemColors.ControlText
    Me.TextBoxMinimumForeColorHeader.Location = New System.Drawing.Point(82, 162)
    Me.TextBoxMinimumForeColorHeader.Name = "TextBoxMinimumForeColorHeader"
    Me.TextBoxMinimumForeColorHeader.ReadOnly = True
    Me.TextBoxMinimumForeColorHeader.Size = New System.Drawing.Size(90, 21)
    Me.TextBoxMinimumForeColorHeader.TabIndex = 83
    '
    'TextBoxMinimumBackColorHeader
    '
    Me.TextBoxMinimumBackColorHeader.BackColor = System.Drawing.Color.Bisque
    Me.TextBoxMinimumBackColorHeader.Location = New System.Drawing.Point(82, 135)
    Me.TextBoxMinimumBackColorHeader.Name = "TextBoxMinimumBackColorHeader"
    Me.TextBoxMinimumBackColorHeader.ReadOnly = True
    Me.TextBoxMinimumBackColorHeader.Size = New System.Drawing.Size(90, 21)
    Me.TextBoxMinimumBackColorHeader.TabIndex = 82
    '
    'TextBoxMinimumFontHeader
    '
    Me.TextBoxMinimumFontHeader.BackColor = System.Drawing.SystemColors.ControlLightLight
    Me.TextBoxMinimumFontHeader.Location = New System.Drawing.Point(82, 109)
    Me.TextBoxMinimumFontHeader.Name = "TextBoxMinimumFontHeader"
    Me.TextBoxMinimumFontHeader.ReadOnly = True
    Me.TextBoxMinimumFontHeader.Size = New System.Drawing.Size(90, 21)
    Me.TextBoxMinimumFontHeader.TabIndex = 81
    Me.TextBoxMinimumFontHeader.Text = "CubePlayer"
    '
    'LabelMinForeColor
    '
    Me.LabelMinForeColor.AutoSize = True
    Me.LabelMinForeColor.Location = New System.Drawing.Point(8, 162)
    Me.LabelMinForeColor.Name = "LabelMinForeColor"
    Me.LabelMinForeColor.Size = New System.Drawing.Size(54, 13)
    Me.LabelMinForeColor.TabIndex = 80
    Me.LabelMinForeColor.Text = "ForeColor"
    '
    'LabelMinBackColor
    '
    Me.LabelMinBackColor.AutoSize = True
    Me.LabelMinBackColor.Location = New System.Drawing.Point(8, 138)
    Me.LabelMinBackColor.Name = "LabelMinBackColor"
    Me.LabelMinBackColor.Size = New System.Drawing.Size(54, 13)
    Me.LabelMinBackColor.TabIndex = 79
    Me.LabelMinBackColor.Text = "BackColor"
    '
    'LabelMinFont
    '
    Me.LabelMinFont.AutoSize = True
    Me.LabelMinFont.Location = New System.Drawing.Point(8, 114)
    Me.LabelMinFont.Name = "LabelMinFont"
    Me.LabelMinFont.Size = New System.Drawing.Size(29, 13)
    Me.LabelMinFont.TabIndex = 78
    Me.LabelMinFont.Text = "Font"
    '
    'CydalioCaptionBar2
    '
    Me.CydalioCaptionBar2.BackColor = System.Drawing.Color.DarkGray
    Me.CydalioCaptionBar2.BackColor1 = System.Drawing.Color.DarkGray
    Me.CydalioCaptionBar2.BackColor2 = System.Drawing.Color.DarkGray
    Me.CydalioCaptionBar2.Caption = "Settings"
    Me.CydalioCaptionBar2.Dock = System.Windows.Forms.DockStyle.Top
    Me.CydalioCaptionBar2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.CydalioCaptionBar2.ForeColor = System.Drawing.Color.MidnightBlue
    Me.CydalioCaptionBar2.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
    Me.CydalioCaptionBar2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.CydalioCaptionBar2.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.CydalioCaptionBar2.img = Nothing
    Me.CydalioCaptionBar2.Location = New System.Drawing.Point(0, 0)
    Me.CydalioCaptionBar2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.CydalioCaptionBar2.Name = "CydalioCaptionBar2"
    Me.CydalioCaptionBar2.Size = New System.Drawing.Size(228, 20)
    Me.CydalioCaptionBar2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.UseBackColors
    Me.CydalioCaptionBar2.TabIndex = 50
    Me.CydalioCaptionBar2.TextAlign = System.Drawing.ContentAlignment.TopCenter
    Me.CydalioCaptionBar2.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
    Me.CydalioCaptionBar2.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
    '
    'C1MaximumValue
    '
    Me.C1MaximumValue.DataType = GetType(Double)
    Me.C1MaximumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.StandardNumber
    Me.C1MaximumValue.Location = New System.Drawing.Point(44, 82)
    Me.C1MaximumValue.Name = "C1MaximumValue"
    Me.C1MaximumValue.Size = New System.Drawing.Size(150, 21)
    Me.C1MaximumValue.TabIndex = 48
    Me.C1MaximumValue.Tag = Nothing
    Me.C1MaximumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    Me.C1MaximumValue.Value = 0
    Me.C1MaximumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.UpDown
    '
    'LabelMaxValue
    '
    Me.LabelMaxValue.AutoSize = True
    Me.LabelMaxValue.Location = New System.Drawing.Point(8, 87)
    Me.LabelMaxValue.Name = "LabelMaxValue"
    Me.LabelMaxValue.Size = New System.Drawing.Size(19, 13)
    Me.LabelMaxValue.TabIndex = 47
    Me.LabelMaxValue.Text = "To"
    '
    'C1MinimumValue
    '
    Me.C1MinimumValue.DataType = GetType(Double)
    Me.C1MinimumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.StandardNumber
    Me.C1MinimumValue.Location = New System.Drawing.Point(44, 52)
    Me.C1MinimumValue.Name = "C1MinimumValue"
    Me.C1MinimumValue.Size = New System.Drawing.Size(150, 21)
    Me.C1MinimumValue.TabIndex = 46
    Me.C1MinimumValue.Tag = Nothing
    Me.C1MinimumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    Me.C1MinimumValue.Value = 0
    Me.C1MinimumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.UpDown
    '
    'LabelMinValue
    '
    Me.LabelMinValue.AutoSize = True
    Me.LabelMinValue.Location = New System.Drawing.Point(8, 56)
    Me.LabelMinValue.Name = "LabelMinValue"
    Me.LabelMinValue.Size = New System.Drawing.Size(31, 13)
    Me.LabelMinValue.TabIndex = 45
    Me.LabelMinValue.Text = "From"
    '
    'SuperTabPage6
    '
    Me.SuperTabPage6.BackColor = System.Drawing.SystemColors.Control
    Me.SuperTabPage6.BackColor1 = System.Drawing.SystemColors.Control
    Me.SuperTabPage6.BackColor2 = System.Drawing.SystemColors.Control
    Me.SuperTabPage6.Control = Nothing
    Me.SuperTabPage6.Controls.Add(Me.GridRangeSelected)
    Me.SuperTabPage6.DrawBounds = New System.Drawing.Rectangle(1, 473, 228, 23)
    Me.SuperTabPage6.Image = Nothing
    Me.SuperTabPage6.ImageList = Nothing
    Me.SuperTabPage6.Location = New System.Drawing.Point(0, 0)
    Me.SuperTabPage6.Name = "SuperTabPage6"
    Me.SuperTabPage6.Selected = False
    Me.SuperTabPage6.Size = New System.Drawing.Size(228, 395)
    Me.SuperTabPage6.StartFocus = Nothing
    Me.SuperTabPage6.TabIndex = 3
    Me.SuperTabPage6.Title = "Selected Range Data"
    Me.SuperTabPage6.ToolTip = ""
    '
    'GridRangeSelected
    '
    Me.GridRangeSelected.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
    Me.GridRangeSelected.AllowEditing = False
    Me.GridRangeSelected.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
    Me.GridRangeSelected.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
    Me.GridRangeSelected.ColumnInfo = "0,0,0,0,0,90,Columns:"
    Me.GridRangeSelected.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GridRangeSelected.Location = New System.Drawing.Point(0, 0)
    Me.GridRangeSelected.Name = "GridRangeSelected"
    Me.GridRangeSelected.Rows.Count = 0
    Me.GridRangeSelected.Rows.DefaultSize = 18
    Me.GridRangeSelected.Rows.Fixed = 0
    Me.GridRangeSelected.ShowSort = False
    Me.GridRangeSelected.Size = New System.Drawing.Size(228, 395)
    Me.GridRangeSelected.StyleInfo = resources.GetString("GridRangeSelected.StyleInfo")
    Me.GridRangeSelected.TabIndex = 21
    '
    'SuperTabPage5
    '
    Me.SuperTabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.SuperTabPage5.BackColor1 = System.Drawing.SystemColors.Control
    Me.SuperTabPage5.BackColor2 = System.Drawing.SystemColors.Control
    Me.SuperTabPage5.Control = Nothing
    Me.SuperTabPage5.Controls.Add(Me.Graph2DSeriesX)
    Me.SuperTabPage5.DrawBounds = New System.Drawing.Rectangle(1, 450, 228, 23)
    Me.SuperTabPage5.Image = Nothing
    Me.SuperTabPage5.ImageList = Nothing
    Me.SuperTabPage5.Location = New System.Drawing.Point(0, 0)
    Me.SuperTabPage5.Name = "SuperTabPage5"
    Me.SuperTabPage5.Selected = False
    Me.SuperTabPage5.Size = New System.Drawing.Size(228, 395)
    Me.SuperTabPage5.StartFocus = Nothing
    Me.SuperTabPage5.TabIndex = 2
    Me.SuperTabPage5.Title = "Selected Range Graph"
    Me.SuperTabPage5.ToolTip = ""
    '
    'Graph2DSeriesX
    '
    Me.Graph2DSeriesX.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Graph2DSeriesX.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Graph2DSeriesX.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
    Me.Graph2DSeriesX.ForeColor = System.Drawing.Color.Black
    Me.Graph2DSeriesX.Location = New System.Drawing.Point(0, 0)
    Me.Graph2DSeriesX.Name = "Graph2DSeriesX"
    Me.Graph2DSeriesX.PropBag = resources.GetString("Graph2DSeriesX.PropBag")
    Me.Graph2DSeriesX.Size = New System.Drawing.Size(228, 395)
    Me.Graph2DSeriesX.TabIndex = 21
    '
    'Splitter1
    '
    Me.Splitter1.BackColor = System.Drawing.Color.SteelBlue
    Me.Splitter1.Location = New System.Drawing.Point(230, 141)
    Me.Splitter1.Name = "Splitter1"
    Me.Splitter1.Size = New System.Drawing.Size(4, 519)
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
    Me.TabMain.Location = New System.Drawing.Point(234, 141)
    Me.TabMain.Name = "TabMain"
    Me.TabMain.PositionTop = False
    Me.TabMain.RecordFocus = True
    Me.TabMain.SelectedPageIndex = 0
    Me.TabMain.SelectedTabPage = Me.SuperTabPage3
    Me.TabMain.ShrinkPagesToFit = True
    Me.TabMain.Size = New System.Drawing.Size(653, 519)
    Me.TabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.UseHeaderStartAndEndColors
    Me.TabMain.SuperTabPages.Add(Me.SuperTabPage3)
    Me.TabMain.SuperTabPages.Add(Me.SuperTabPage4)
    Me.TabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
    Me.TabMain.TabBoxInnerColor = System.Drawing.Color.White
    Me.TabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
    Me.TabMain.TabIndex = 25
    Me.TabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Tabbed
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
    Me.SuperTabPage3.DrawBounds = New System.Drawing.Rectangle(3, 496, 35, 23)
    Me.SuperTabPage3.Image = Nothing
    Me.SuperTabPage3.ImageList = Nothing
    Me.SuperTabPage3.Location = New System.Drawing.Point(0, 0)
    Me.SuperTabPage3.Name = "SuperTabPage3"
    Me.SuperTabPage3.Selected = True
    Me.SuperTabPage3.Size = New System.Drawing.Size(651, 494)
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
    Me.GridQueryResults.Size = New System.Drawing.Size(651, 472)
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
    Me.GBAvailableStyles.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
    Me.GBAvailableStyles.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.GBAvailableStyles.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.GBAvailableStyles.img = Nothing
    Me.GBAvailableStyles.Location = New System.Drawing.Point(0, 0)
    Me.GBAvailableStyles.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.GBAvailableStyles.Name = "GBAvailableStyles"
    Me.GBAvailableStyles.Size = New System.Drawing.Size(651, 22)
    Me.GBAvailableStyles.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.UseHeaderStartAndEndColors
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
    Me.SuperTabPage4.DrawBounds = New System.Drawing.Rectangle(39, 496, 55, 23)
    Me.SuperTabPage4.Image = Nothing
    Me.SuperTabPage4.ImageList = Nothing
    Me.SuperTabPage4.Location = New System.Drawing.Point(0, 0)
    Me.SuperTabPage4.Name = "SuperTabPage4"
    Me.SuperTabPage4.Selected = False
    Me.SuperTabPage4.Size = New System.Drawing.Size(651, 494)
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
    Me.ChartControl3D.Size = New System.Drawing.Size(651, 472)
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
    Me.CydalioCaptionBar1.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
    Me.CydalioCaptionBar1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
    Me.CydalioCaptionBar1.ImageMargin = New System.Windows.Forms.Padding(0)
    Me.CydalioCaptionBar1.img = Nothing
    Me.CydalioCaptionBar1.Location = New System.Drawing.Point(0, 0)
    Me.CydalioCaptionBar1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.CydalioCaptionBar1.Name = "CydalioCaptionBar1"
    Me.CydalioCaptionBar1.Size = New System.Drawing.Size(651, 22)
    Me.CydalioCaptionBar1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.UseHeaderStartAndEndColors
    Me.CydalioCaptionBar1.TabIndex = 3
    Me.CydalioCaptionBar1.TextAlign = System.Drawing.ContentAlignment.TopCenter
    Me.CydalioCaptionBar1.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
    Me.CydalioCaptionBar1.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
    '
    'FormRangeAnalysisViewStatic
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
    Me.Name = "FormRangeAnalysisView"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "CubePlayer 2008 - Range Analysis View"
    CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.CPStatusbar, System.ComponentModel.ISupportInitialize).EndInit()
    Me.STPSimulationSource.ResumeLayout(False)
    Me.PanelRangeData.ResumeLayout(False)
    CType(Me.GridRange, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PanelRangeSettings.ResumeLayout(False)
    Me.PanelRangeSettings.PerformLayout()
    CType(Me.C1MaximumValue, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.C1MinimumValue, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SuperTabPage6.ResumeLayout(False)
    CType(Me.GridRangeSelected, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SuperTabPage5.ResumeLayout(False)
    CType(Me.Graph2DSeriesX, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SuperTabPage3.ResumeLayout(False)
    CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SuperTabPage4.ResumeLayout(False)
    CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

#End Region
End Class
End Namespace
